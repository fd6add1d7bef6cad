<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmPolylineEdit
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.lstVertexes = New System.Windows.Forms.ListBox()
        Me.gbStartCoor = New System.Windows.Forms.GroupBox()
        Me.lblStartX = New System.Windows.Forms.Label()
        Me.txtStartZ = New System.Windows.Forms.TextBox()
        Me.lblStartY = New System.Windows.Forms.Label()
        Me.txtStartY = New System.Windows.Forms.TextBox()
        Me.lblStartZ = New System.Windows.Forms.Label()
        Me.txtStartX = New System.Windows.Forms.TextBox()
        Me.gbEndCoor = New System.Windows.Forms.GroupBox()
        Me.lblEndX = New System.Windows.Forms.Label()
        Me.txtEndZ = New System.Windows.Forms.TextBox()
        Me.lblEndY = New System.Windows.Forms.Label()
        Me.txtEndY = New System.Windows.Forms.TextBox()
        Me.lblEndZ = New System.Windows.Forms.Label()
        Me.txtEndX = New System.Windows.Forms.TextBox()
        Me.lblLength = New System.Windows.Forms.Label()
        Me.txtLength = New System.Windows.Forms.TextBox()
        Me.rbStartCoor = New System.Windows.Forms.RadioButton()
        Me.rbEndCoor = New System.Windows.Forms.RadioButton()
        Me.rbAttrib = New System.Windows.Forms.RadioButton()
        Me.gbAttrib = New System.Windows.Forms.GroupBox()
        Me.nudAngle = New System.Windows.Forms.NumericUpDown()
        Me.lblAngle = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.gbStartCoor.SuspendLayout()
        Me.gbEndCoor.SuspendLayout()
        Me.gbAttrib.SuspendLayout()
        CType(Me.nudAngle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 49.38272!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.61728!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmdCancel, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdApply, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(161, 348)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(148, 29)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.Location = New System.Drawing.Point(77, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(67, 23)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Zavřít"
        '
        'cmdApply
        '
        Me.cmdApply.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdApply.Location = New System.Drawing.Point(3, 3)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(67, 23)
        Me.cmdApply.TabIndex = 0
        Me.cmdApply.Text = "Použít"
        '
        'lstVertexes
        '
        Me.lstVertexes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstVertexes.FormattingEnabled = True
        Me.lstVertexes.Location = New System.Drawing.Point(12, 12)
        Me.lstVertexes.Name = "lstVertexes"
        Me.lstVertexes.Size = New System.Drawing.Size(296, 119)
        Me.lstVertexes.TabIndex = 15
        '
        'gbStartCoor
        '
        Me.gbStartCoor.Controls.Add(Me.lblStartX)
        Me.gbStartCoor.Controls.Add(Me.txtStartZ)
        Me.gbStartCoor.Controls.Add(Me.lblStartY)
        Me.gbStartCoor.Controls.Add(Me.txtStartY)
        Me.gbStartCoor.Controls.Add(Me.lblStartZ)
        Me.gbStartCoor.Controls.Add(Me.txtStartX)
        Me.gbStartCoor.Location = New System.Drawing.Point(12, 150)
        Me.gbStartCoor.Name = "gbStartCoor"
        Me.gbStartCoor.Size = New System.Drawing.Size(296, 42)
        Me.gbStartCoor.TabIndex = 19
        Me.gbStartCoor.TabStop = False
        '
        'lblStartX
        '
        Me.lblStartX.AutoSize = True
        Me.lblStartX.Location = New System.Drawing.Point(11, 16)
        Me.lblStartX.Name = "lblStartX"
        Me.lblStartX.Size = New System.Drawing.Size(17, 13)
        Me.lblStartX.TabIndex = 11
        Me.lblStartX.Text = "X:"
        '
        'txtStartZ
        '
        Me.txtStartZ.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtStartZ.Location = New System.Drawing.Point(236, 13)
        Me.txtStartZ.Name = "txtStartZ"
        Me.txtStartZ.Size = New System.Drawing.Size(50, 20)
        Me.txtStartZ.TabIndex = 17
        Me.txtStartZ.Text = "1"
        '
        'lblStartY
        '
        Me.lblStartY.AutoSize = True
        Me.lblStartY.Location = New System.Drawing.Point(112, 16)
        Me.lblStartY.Name = "lblStartY"
        Me.lblStartY.Size = New System.Drawing.Size(17, 13)
        Me.lblStartY.TabIndex = 13
        Me.lblStartY.Text = "Y:"
        '
        'txtStartY
        '
        Me.txtStartY.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtStartY.Location = New System.Drawing.Point(135, 13)
        Me.txtStartY.Name = "txtStartY"
        Me.txtStartY.Size = New System.Drawing.Size(72, 20)
        Me.txtStartY.TabIndex = 16
        Me.txtStartY.Text = "1"
        '
        'lblStartZ
        '
        Me.lblStartZ.AutoSize = True
        Me.lblStartZ.Location = New System.Drawing.Point(213, 16)
        Me.lblStartZ.Name = "lblStartZ"
        Me.lblStartZ.Size = New System.Drawing.Size(17, 13)
        Me.lblStartZ.TabIndex = 14
        Me.lblStartZ.Text = "Z:"
        '
        'txtStartX
        '
        Me.txtStartX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtStartX.Location = New System.Drawing.Point(34, 14)
        Me.txtStartX.Name = "txtStartX"
        Me.txtStartX.Size = New System.Drawing.Size(72, 20)
        Me.txtStartX.TabIndex = 15
        Me.txtStartX.Text = "1"
        '
        'gbEndCoor
        '
        Me.gbEndCoor.Controls.Add(Me.lblEndX)
        Me.gbEndCoor.Controls.Add(Me.txtEndZ)
        Me.gbEndCoor.Controls.Add(Me.lblEndY)
        Me.gbEndCoor.Controls.Add(Me.txtEndY)
        Me.gbEndCoor.Controls.Add(Me.lblEndZ)
        Me.gbEndCoor.Controls.Add(Me.txtEndX)
        Me.gbEndCoor.Location = New System.Drawing.Point(12, 211)
        Me.gbEndCoor.Name = "gbEndCoor"
        Me.gbEndCoor.Size = New System.Drawing.Size(296, 42)
        Me.gbEndCoor.TabIndex = 20
        Me.gbEndCoor.TabStop = False
        '
        'lblEndX
        '
        Me.lblEndX.AutoSize = True
        Me.lblEndX.Location = New System.Drawing.Point(11, 16)
        Me.lblEndX.Name = "lblEndX"
        Me.lblEndX.Size = New System.Drawing.Size(17, 13)
        Me.lblEndX.TabIndex = 11
        Me.lblEndX.Text = "X:"
        '
        'txtEndZ
        '
        Me.txtEndZ.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEndZ.Location = New System.Drawing.Point(236, 13)
        Me.txtEndZ.Name = "txtEndZ"
        Me.txtEndZ.Size = New System.Drawing.Size(50, 20)
        Me.txtEndZ.TabIndex = 17
        Me.txtEndZ.Text = "1"
        '
        'lblEndY
        '
        Me.lblEndY.AutoSize = True
        Me.lblEndY.Location = New System.Drawing.Point(112, 16)
        Me.lblEndY.Name = "lblEndY"
        Me.lblEndY.Size = New System.Drawing.Size(17, 13)
        Me.lblEndY.TabIndex = 13
        Me.lblEndY.Text = "Y:"
        '
        'txtEndY
        '
        Me.txtEndY.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEndY.Location = New System.Drawing.Point(135, 14)
        Me.txtEndY.Name = "txtEndY"
        Me.txtEndY.Size = New System.Drawing.Size(72, 20)
        Me.txtEndY.TabIndex = 16
        Me.txtEndY.Text = "1"
        '
        'lblEndZ
        '
        Me.lblEndZ.AutoSize = True
        Me.lblEndZ.Location = New System.Drawing.Point(213, 16)
        Me.lblEndZ.Name = "lblEndZ"
        Me.lblEndZ.Size = New System.Drawing.Size(17, 13)
        Me.lblEndZ.TabIndex = 14
        Me.lblEndZ.Text = "Z:"
        '
        'txtEndX
        '
        Me.txtEndX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEndX.Location = New System.Drawing.Point(34, 14)
        Me.txtEndX.Name = "txtEndX"
        Me.txtEndX.Size = New System.Drawing.Size(72, 20)
        Me.txtEndX.TabIndex = 15
        Me.txtEndX.Text = "1"
        '
        'lblLength
        '
        Me.lblLength.AutoSize = True
        Me.lblLength.Location = New System.Drawing.Point(11, 16)
        Me.lblLength.Name = "lblLength"
        Me.lblLength.Size = New System.Drawing.Size(204, 13)
        Me.lblLength.TabIndex = 21
        Me.lblLength.Text = "Délka úseku od počátečního vrcholu [m]:"
        '
        'txtLength
        '
        Me.txtLength.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLength.Location = New System.Drawing.Point(236, 14)
        Me.txtLength.Name = "txtLength"
        Me.txtLength.Size = New System.Drawing.Size(50, 20)
        Me.txtLength.TabIndex = 22
        Me.txtLength.Text = "1"
        '
        'rbStartCoor
        '
        Me.rbStartCoor.AutoSize = True
        Me.rbStartCoor.Location = New System.Drawing.Point(12, 137)
        Me.rbStartCoor.Name = "rbStartCoor"
        Me.rbStartCoor.Size = New System.Drawing.Size(185, 17)
        Me.rbStartCoor.TabIndex = 23
        Me.rbStartCoor.TabStop = True
        Me.rbStartCoor.Text = "Souřadnice počátečního vrcholu:"
        Me.rbStartCoor.UseVisualStyleBackColor = True
        '
        'rbEndCoor
        '
        Me.rbEndCoor.AutoSize = True
        Me.rbEndCoor.Location = New System.Drawing.Point(12, 198)
        Me.rbEndCoor.Name = "rbEndCoor"
        Me.rbEndCoor.Size = New System.Drawing.Size(178, 17)
        Me.rbEndCoor.TabIndex = 24
        Me.rbEndCoor.TabStop = True
        Me.rbEndCoor.Text = "Souřadnice koncového vrcholu:"
        Me.rbEndCoor.UseVisualStyleBackColor = True
        '
        'rbAttrib
        '
        Me.rbAttrib.AutoSize = True
        Me.rbAttrib.Checked = True
        Me.rbAttrib.Location = New System.Drawing.Point(12, 259)
        Me.rbAttrib.Name = "rbAttrib"
        Me.rbAttrib.Size = New System.Drawing.Size(63, 17)
        Me.rbAttrib.TabIndex = 26
        Me.rbAttrib.TabStop = True
        Me.rbAttrib.Text = "Atributy:"
        Me.rbAttrib.UseVisualStyleBackColor = True
        '
        'gbAttrib
        '
        Me.gbAttrib.Controls.Add(Me.nudAngle)
        Me.gbAttrib.Controls.Add(Me.lblAngle)
        Me.gbAttrib.Controls.Add(Me.txtLength)
        Me.gbAttrib.Controls.Add(Me.lblLength)
        Me.gbAttrib.Location = New System.Drawing.Point(12, 272)
        Me.gbAttrib.Name = "gbAttrib"
        Me.gbAttrib.Size = New System.Drawing.Size(296, 68)
        Me.gbAttrib.TabIndex = 25
        Me.gbAttrib.TabStop = False
        '
        'nudAngle
        '
        Me.nudAngle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.nudAngle.DecimalPlaces = 1
        Me.nudAngle.Location = New System.Drawing.Point(236, 40)
        Me.nudAngle.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.nudAngle.Name = "nudAngle"
        Me.nudAngle.Size = New System.Drawing.Size(50, 20)
        Me.nudAngle.TabIndex = 27
        '
        'lblAngle
        '
        Me.lblAngle.AutoSize = True
        Me.lblAngle.Location = New System.Drawing.Point(11, 42)
        Me.lblAngle.Name = "lblAngle"
        Me.lblAngle.Size = New System.Drawing.Size(137, 13)
        Me.lblAngle.TabIndex = 23
        Me.lblAngle.Text = "Úhel - od předchozí line [°]:"
        '
        'unEdFrmPolylineEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(321, 389)
        Me.Controls.Add(Me.rbAttrib)
        Me.Controls.Add(Me.rbEndCoor)
        Me.Controls.Add(Me.gbAttrib)
        Me.Controls.Add(Me.rbStartCoor)
        Me.Controls.Add(Me.gbEndCoor)
        Me.Controls.Add(Me.gbStartCoor)
        Me.Controls.Add(Me.lstVertexes)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmPolylineEdit"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Polyline editor"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.gbStartCoor.ResumeLayout(False)
        Me.gbStartCoor.PerformLayout()
        Me.gbEndCoor.ResumeLayout(False)
        Me.gbEndCoor.PerformLayout()
        Me.gbAttrib.ResumeLayout(False)
        Me.gbAttrib.PerformLayout()
        CType(Me.nudAngle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents lstVertexes As System.Windows.Forms.ListBox
    Friend WithEvents gbStartCoor As System.Windows.Forms.GroupBox
    Friend WithEvents lblStartX As System.Windows.Forms.Label
    Friend WithEvents txtStartZ As System.Windows.Forms.TextBox
    Friend WithEvents lblStartY As System.Windows.Forms.Label
    Friend WithEvents txtStartY As System.Windows.Forms.TextBox
    Friend WithEvents lblStartZ As System.Windows.Forms.Label
    Friend WithEvents txtStartX As System.Windows.Forms.TextBox
    Friend WithEvents gbEndCoor As System.Windows.Forms.GroupBox
    Friend WithEvents lblEndX As System.Windows.Forms.Label
    Friend WithEvents txtEndZ As System.Windows.Forms.TextBox
    Friend WithEvents lblEndY As System.Windows.Forms.Label
    Friend WithEvents txtEndY As System.Windows.Forms.TextBox
    Friend WithEvents lblEndZ As System.Windows.Forms.Label
    Friend WithEvents txtEndX As System.Windows.Forms.TextBox
    Friend WithEvents lblLength As System.Windows.Forms.Label
    Friend WithEvents txtLength As System.Windows.Forms.TextBox
    Friend WithEvents rbStartCoor As System.Windows.Forms.RadioButton
    Friend WithEvents rbEndCoor As System.Windows.Forms.RadioButton
    Friend WithEvents rbAttrib As System.Windows.Forms.RadioButton
    Friend WithEvents gbAttrib As System.Windows.Forms.GroupBox
    Friend WithEvents lblAngle As System.Windows.Forms.Label
    Friend WithEvents nudAngle As System.Windows.Forms.NumericUpDown
End Class
