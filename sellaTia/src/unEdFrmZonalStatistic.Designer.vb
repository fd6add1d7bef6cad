<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmZonalStatistic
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
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.gbSource = New System.Windows.Forms.GroupBox()
        Me.lblHY = New System.Windows.Forms.Label()
        Me.lblWX = New System.Windows.Forms.Label()
        Me.txtWX = New System.Windows.Forms.TextBox()
        Me.txtHY = New System.Windows.Forms.TextBox()
        Me.rbSourceVectorPoint = New System.Windows.Forms.RadioButton()
        Me.rbSourceGrid = New System.Windows.Forms.RadioButton()
        Me.lblSourceColumn = New System.Windows.Forms.Label()
        Me.cbSourceColumn = New System.Windows.Forms.ComboBox()
        Me.lblSourceTable = New System.Windows.Forms.Label()
        Me.cbSourceTable = New System.Windows.Forms.ComboBox()
        Me.gbTarget = New System.Windows.Forms.GroupBox()
        Me.lblTargetTable = New System.Windows.Forms.Label()
        Me.cbTargetTable = New System.Windows.Forms.ComboBox()
        Me.chkTargetSelectedOnly = New System.Windows.Forms.CheckBox()
        Me.lblNoDataValue = New System.Windows.Forms.Label()
        Me.txtNoDataValue = New System.Windows.Forms.TextBox()
        Me.cbAddBasicStatistic = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.gbSource.SuspendLayout
        Me.gbTarget.SuspendLayout
        Me.SuspendLayout
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmdApply, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdCancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(231, 293)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 1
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
        'cmdCancel
        '
        Me.cmdCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.Location = New System.Drawing.Point(76, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(67, 23)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel"
        '
        'gbSource
        '
        Me.gbSource.Controls.Add(Me.cbAddBasicStatistic)
        Me.gbSource.Controls.Add(Me.lblNoDataValue)
        Me.gbSource.Controls.Add(Me.txtNoDataValue)
        Me.gbSource.Controls.Add(Me.lblHY)
        Me.gbSource.Controls.Add(Me.lblWX)
        Me.gbSource.Controls.Add(Me.txtWX)
        Me.gbSource.Controls.Add(Me.txtHY)
        Me.gbSource.Controls.Add(Me.rbSourceVectorPoint)
        Me.gbSource.Controls.Add(Me.rbSourceGrid)
        Me.gbSource.Controls.Add(Me.lblSourceColumn)
        Me.gbSource.Controls.Add(Me.cbSourceColumn)
        Me.gbSource.Controls.Add(Me.lblSourceTable)
        Me.gbSource.Controls.Add(Me.cbSourceTable)
        Me.gbSource.Location = New System.Drawing.Point(12, 12)
        Me.gbSource.Name = "gbSource"
        Me.gbSource.Size = New System.Drawing.Size(366, 195)
        Me.gbSource.TabIndex = 19
        Me.gbSource.TabStop = false
        Me.gbSource.Text = "Zdrojová tabulka"
        '
        'lblHY
        '
        Me.lblHY.AutoSize = true
        Me.lblHY.Location = New System.Drawing.Point(190, 121)
        Me.lblHY.Name = "lblHY"
        Me.lblHY.Size = New System.Drawing.Size(130, 13)
        Me.lblHY.TabIndex = 34
        Me.lblHY.Text = "Výška čtverce mřížky [m]:"
        '
        'lblWX
        '
        Me.lblWX.AutoSize = true
        Me.lblWX.Location = New System.Drawing.Point(6, 121)
        Me.lblWX.Name = "lblWX"
        Me.lblWX.Size = New System.Drawing.Size(128, 13)
        Me.lblWX.TabIndex = 33
        Me.lblWX.Text = "Šířka čtverce mřížky [m]:"
        '
        'txtWX
        '
        Me.txtWX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWX.Location = New System.Drawing.Point(140, 119)
        Me.txtWX.Name = "txtWX"
        Me.txtWX.Size = New System.Drawing.Size(30, 20)
        Me.txtWX.TabIndex = 32
        Me.txtWX.Text = "50"
        '
        'txtHY
        '
        Me.txtHY.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtHY.Location = New System.Drawing.Point(326, 119)
        Me.txtHY.Name = "txtHY"
        Me.txtHY.Size = New System.Drawing.Size(30, 20)
        Me.txtHY.TabIndex = 31
        Me.txtHY.Text = "50"
        '
        'rbSourceVectorPoint
        '
        Me.rbSourceVectorPoint.AutoSize = true
        Me.rbSourceVectorPoint.Location = New System.Drawing.Point(75, 19)
        Me.rbSourceVectorPoint.Name = "rbSourceVectorPoint"
        Me.rbSourceVectorPoint.Size = New System.Drawing.Size(139, 17)
        Me.rbSourceVectorPoint.TabIndex = 15
        Me.rbSourceVectorPoint.TabStop = true
        Me.rbSourceVectorPoint.Text = "Vektorová tabulka - bod"
        Me.rbSourceVectorPoint.UseVisualStyleBackColor = true
        '
        'rbSourceGrid
        '
        Me.rbSourceGrid.AutoSize = true
        Me.rbSourceGrid.Location = New System.Drawing.Point(75, 42)
        Me.rbSourceGrid.Name = "rbSourceGrid"
        Me.rbSourceGrid.Size = New System.Drawing.Size(100, 17)
        Me.rbSourceGrid.TabIndex = 14
        Me.rbSourceGrid.TabStop = true
        Me.rbSourceGrid.Text = "Gridová tabulka"
        Me.rbSourceGrid.UseVisualStyleBackColor = true
        '
        'lblSourceColumn
        '
        Me.lblSourceColumn.AutoSize = true
        Me.lblSourceColumn.Location = New System.Drawing.Point(6, 95)
        Me.lblSourceColumn.Name = "lblSourceColumn"
        Me.lblSourceColumn.Size = New System.Drawing.Size(49, 13)
        Me.lblSourceColumn.TabIndex = 12
        Me.lblSourceColumn.Text = "Sloupec:"
        '
        'cbSourceColumn
        '
        Me.cbSourceColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSourceColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbSourceColumn.FormattingEnabled = true
        Me.cbSourceColumn.Location = New System.Drawing.Point(75, 92)
        Me.cbSourceColumn.Name = "cbSourceColumn"
        Me.cbSourceColumn.Size = New System.Drawing.Size(281, 21)
        Me.cbSourceColumn.TabIndex = 11
        '
        'lblSourceTable
        '
        Me.lblSourceTable.AutoSize = true
        Me.lblSourceTable.Location = New System.Drawing.Point(6, 68)
        Me.lblSourceTable.Name = "lblSourceTable"
        Me.lblSourceTable.Size = New System.Drawing.Size(49, 13)
        Me.lblSourceTable.TabIndex = 10
        Me.lblSourceTable.Text = "Tabulka:"
        '
        'cbSourceTable
        '
        Me.cbSourceTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSourceTable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbSourceTable.FormattingEnabled = true
        Me.cbSourceTable.Location = New System.Drawing.Point(75, 65)
        Me.cbSourceTable.Name = "cbSourceTable"
        Me.cbSourceTable.Size = New System.Drawing.Size(281, 21)
        Me.cbSourceTable.TabIndex = 4
        '
        'gbTarget
        '
        Me.gbTarget.Controls.Add(Me.lblTargetTable)
        Me.gbTarget.Controls.Add(Me.cbTargetTable)
        Me.gbTarget.Controls.Add(Me.chkTargetSelectedOnly)
        Me.gbTarget.Location = New System.Drawing.Point(12, 213)
        Me.gbTarget.Name = "gbTarget"
        Me.gbTarget.Size = New System.Drawing.Size(366, 72)
        Me.gbTarget.TabIndex = 20
        Me.gbTarget.TabStop = false
        Me.gbTarget.Text = "Cílová tabulka (vektor - polygon)"
        '
        'lblTargetTable
        '
        Me.lblTargetTable.AutoSize = true
        Me.lblTargetTable.Location = New System.Drawing.Point(6, 22)
        Me.lblTargetTable.Name = "lblTargetTable"
        Me.lblTargetTable.Size = New System.Drawing.Size(49, 13)
        Me.lblTargetTable.TabIndex = 10
        Me.lblTargetTable.Text = "Tabulka:"
        '
        'cbTargetTable
        '
        Me.cbTargetTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTargetTable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbTargetTable.FormattingEnabled = true
        Me.cbTargetTable.Location = New System.Drawing.Point(75, 19)
        Me.cbTargetTable.Name = "cbTargetTable"
        Me.cbTargetTable.Size = New System.Drawing.Size(281, 21)
        Me.cbTargetTable.TabIndex = 4
        '
        'chkTargetSelectedOnly
        '
        Me.chkTargetSelectedOnly.AutoSize = true
        Me.chkTargetSelectedOnly.Checked = true
        Me.chkTargetSelectedOnly.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkTargetSelectedOnly.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkTargetSelectedOnly.Location = New System.Drawing.Point(75, 46)
        Me.chkTargetSelectedOnly.Name = "chkTargetSelectedOnly"
        Me.chkTargetSelectedOnly.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkTargetSelectedOnly.Size = New System.Drawing.Size(187, 17)
        Me.chkTargetSelectedOnly.TabIndex = 9
        Me.chkTargetSelectedOnly.Text = "Provést pouze pro vybrané objekty"
        Me.chkTargetSelectedOnly.UseVisualStyleBackColor = true
        '
        'lblNoDataValue
        '
        Me.lblNoDataValue.AutoSize = true
        Me.lblNoDataValue.Location = New System.Drawing.Point(6, 147)
        Me.lblNoDataValue.Name = "lblNoDataValue"
        Me.lblNoDataValue.Size = New System.Drawing.Size(176, 13)
        Me.lblNoDataValue.TabIndex = 36
        Me.lblNoDataValue.Text = "Hodnota pro prostor nepokrytý daty:"
        '
        'txtNoDataValue
        '
        Me.txtNoDataValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNoDataValue.Location = New System.Drawing.Point(295, 145)
        Me.txtNoDataValue.Name = "txtNoDataValue"
        Me.txtNoDataValue.Size = New System.Drawing.Size(61, 20)
        Me.txtNoDataValue.TabIndex = 35
        Me.txtNoDataValue.Text = "0"
        '
        'cbAddBasicStatistic
        '
        Me.cbAddBasicStatistic.AutoSize = true
        Me.cbAddBasicStatistic.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbAddBasicStatistic.Location = New System.Drawing.Point(75, 170)
        Me.cbAddBasicStatistic.Name = "cbAddBasicStatistic"
        Me.cbAddBasicStatistic.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbAddBasicStatistic.Size = New System.Drawing.Size(261, 17)
        Me.cbAddBasicStatistic.TabIndex = 37
        Me.cbAddBasicStatistic.Text = "Včetně základní statistiky dat (min/max/avrg/sum)"
        Me.cbAddBasicStatistic.UseVisualStyleBackColor = true
        '
        'unEdFrmZonalStatistic
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(389, 334)
        Me.Controls.Add(Me.gbTarget)
        Me.Controls.Add(Me.gbSource)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "unEdFrmZonalStatistic"
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Zonální statistika"
        Me.TableLayoutPanel1.ResumeLayout(false)
        Me.gbSource.ResumeLayout(false)
        Me.gbSource.PerformLayout
        Me.gbTarget.ResumeLayout(false)
        Me.gbTarget.PerformLayout
        Me.ResumeLayout(false)

End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents gbSource As System.Windows.Forms.GroupBox
    Friend WithEvents lblSourceColumn As System.Windows.Forms.Label
    Friend WithEvents cbSourceColumn As System.Windows.Forms.ComboBox
    Friend WithEvents lblSourceTable As System.Windows.Forms.Label
    Friend WithEvents cbSourceTable As System.Windows.Forms.ComboBox
    Friend WithEvents rbSourceVectorPoint As System.Windows.Forms.RadioButton
    Friend WithEvents rbSourceGrid As System.Windows.Forms.RadioButton
    Friend WithEvents lblHY As System.Windows.Forms.Label
    Friend WithEvents lblWX As System.Windows.Forms.Label
    Friend WithEvents txtWX As System.Windows.Forms.TextBox
    Friend WithEvents txtHY As System.Windows.Forms.TextBox
    Friend WithEvents gbTarget As System.Windows.Forms.GroupBox
    Friend WithEvents lblTargetTable As System.Windows.Forms.Label
    Friend WithEvents cbTargetTable As System.Windows.Forms.ComboBox
    Friend WithEvents chkTargetSelectedOnly As System.Windows.Forms.CheckBox
    Friend WithEvents lblNoDataValue As System.Windows.Forms.Label
    Friend WithEvents txtNoDataValue As System.Windows.Forms.TextBox
    Friend WithEvents cbAddBasicStatistic As System.Windows.Forms.CheckBox
End Class
