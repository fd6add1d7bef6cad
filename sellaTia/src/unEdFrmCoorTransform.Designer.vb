<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmCoorTransform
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
        Me.cmbSourceTable = New System.Windows.Forms.ComboBox()
        Me.txtZTransform = New System.Windows.Forms.TextBox()
        Me.chbZTransform = New System.Windows.Forms.CheckBox()
        Me.txtYTransform = New System.Windows.Forms.TextBox()
        Me.chbYTransform = New System.Windows.Forms.CheckBox()
        Me.txtXTransform = New System.Windows.Forms.TextBox()
        Me.chbXTransform = New System.Windows.Forms.CheckBox()
        Me.chbSwapCoord = New System.Windows.Forms.CheckBox()
        Me.gbSource = New System.Windows.Forms.GroupBox()
        Me.gbTransformSettings = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.chbSelectedOnly = New System.Windows.Forms.CheckBox()
        Me.gbTransform = New System.Windows.Forms.GroupBox()
        Me.rgCoordsShift = New System.Windows.Forms.RadioButton()
        Me.rgCoordsScale = New System.Windows.Forms.RadioButton()
        Me.rgCoordsTransform = New System.Windows.Forms.RadioButton()
        Me.gbSpatialReferenceSettings = New System.Windows.Forms.GroupBox()
        Me.cbSourceEPSG = New System.Windows.Forms.ComboBox()
        Me.lblSourceEPSG = New System.Windows.Forms.Label()
        Me.cbTargetEPSG = New System.Windows.Forms.ComboBox()
        Me.lblTargetEPSG = New System.Windows.Forms.Label()
        Me.gbSource.SuspendLayout()
        Me.gbTransformSettings.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.gbTransform.SuspendLayout()
        Me.gbSpatialReferenceSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmbSourceTable
        '
        Me.cmbSourceTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSourceTable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbSourceTable.FormattingEnabled = True
        Me.cmbSourceTable.Location = New System.Drawing.Point(6, 19)
        Me.cmbSourceTable.Name = "cmbSourceTable"
        Me.cmbSourceTable.Size = New System.Drawing.Size(222, 21)
        Me.cmbSourceTable.TabIndex = 8
        '
        'txtZTransform
        '
        Me.txtZTransform.Location = New System.Drawing.Point(147, 93)
        Me.txtZTransform.Name = "txtZTransform"
        Me.txtZTransform.Size = New System.Drawing.Size(81, 20)
        Me.txtZTransform.TabIndex = 15
        Me.txtZTransform.Text = "1"
        '
        'chbZTransform
        '
        Me.chbZTransform.AutoSize = True
        Me.chbZTransform.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chbZTransform.Location = New System.Drawing.Point(7, 94)
        Me.chbZTransform.Name = "chbZTransform"
        Me.chbZTransform.Size = New System.Drawing.Size(115, 17)
        Me.chbZTransform.TabIndex = 14
        Me.chbZTransform.Text = "Z-ová transformace"
        Me.chbZTransform.UseVisualStyleBackColor = True
        '
        'txtYTransform
        '
        Me.txtYTransform.Location = New System.Drawing.Point(147, 67)
        Me.txtYTransform.Name = "txtYTransform"
        Me.txtYTransform.Size = New System.Drawing.Size(81, 20)
        Me.txtYTransform.TabIndex = 13
        Me.txtYTransform.Text = "1"
        '
        'chbYTransform
        '
        Me.chbYTransform.AutoSize = True
        Me.chbYTransform.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chbYTransform.Location = New System.Drawing.Point(7, 68)
        Me.chbYTransform.Name = "chbYTransform"
        Me.chbYTransform.Size = New System.Drawing.Size(115, 17)
        Me.chbYTransform.TabIndex = 12
        Me.chbYTransform.Text = "Y-ová transformace"
        Me.chbYTransform.UseVisualStyleBackColor = True
        '
        'txtXTransform
        '
        Me.txtXTransform.Location = New System.Drawing.Point(147, 41)
        Me.txtXTransform.Name = "txtXTransform"
        Me.txtXTransform.Size = New System.Drawing.Size(81, 20)
        Me.txtXTransform.TabIndex = 11
        Me.txtXTransform.Text = "1"
        '
        'chbXTransform
        '
        Me.chbXTransform.AutoSize = True
        Me.chbXTransform.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chbXTransform.Location = New System.Drawing.Point(7, 42)
        Me.chbXTransform.Name = "chbXTransform"
        Me.chbXTransform.Size = New System.Drawing.Size(115, 17)
        Me.chbXTransform.TabIndex = 10
        Me.chbXTransform.Text = "X-ová transformace"
        Me.chbXTransform.UseVisualStyleBackColor = True
        '
        'chbSwapCoord
        '
        Me.chbSwapCoord.AutoSize = True
        Me.chbSwapCoord.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chbSwapCoord.Location = New System.Drawing.Point(6, 19)
        Me.chbSwapCoord.Name = "chbSwapCoord"
        Me.chbSwapCoord.Size = New System.Drawing.Size(155, 17)
        Me.chbSwapCoord.TabIndex = 9
        Me.chbSwapCoord.Text = "Zaměnit souřadnice X <-> Y"
        Me.chbSwapCoord.UseVisualStyleBackColor = True
        '
        'gbSource
        '
        Me.gbSource.Controls.Add(Me.cmbSourceTable)
        Me.gbSource.Location = New System.Drawing.Point(12, 12)
        Me.gbSource.Name = "gbSource"
        Me.gbSource.Size = New System.Drawing.Size(237, 49)
        Me.gbSource.TabIndex = 16
        Me.gbSource.TabStop = False
        Me.gbSource.Text = "Zdrojová tabulka"
        '
        'gbTransformSettings
        '
        Me.gbTransformSettings.Controls.Add(Me.chbSwapCoord)
        Me.gbTransformSettings.Controls.Add(Me.chbXTransform)
        Me.gbTransformSettings.Controls.Add(Me.txtZTransform)
        Me.gbTransformSettings.Controls.Add(Me.txtXTransform)
        Me.gbTransformSettings.Controls.Add(Me.chbZTransform)
        Me.gbTransformSettings.Controls.Add(Me.chbYTransform)
        Me.gbTransformSettings.Controls.Add(Me.txtYTransform)
        Me.gbTransformSettings.Location = New System.Drawing.Point(12, 163)
        Me.gbTransformSettings.Name = "gbTransformSettings"
        Me.gbTransformSettings.Size = New System.Drawing.Size(237, 125)
        Me.gbTransformSettings.TabIndex = 17
        Me.gbTransformSettings.TabStop = False
        Me.gbTransformSettings.Text = "Nastavení transformace"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmdApply, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdCancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(443, 320)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 18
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
        Me.cmdCancel.Text = "Zavřít"
        '
        'chbSelectedOnly
        '
        Me.chbSelectedOnly.AutoSize = True
        Me.chbSelectedOnly.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chbSelectedOnly.Location = New System.Drawing.Point(12, 294)
        Me.chbSelectedOnly.Name = "chbSelectedOnly"
        Me.chbSelectedOnly.Size = New System.Drawing.Size(112, 17)
        Me.chbSelectedOnly.TabIndex = 19
        Me.chbSelectedOnly.Text = "Pouze pro vybrané"
        Me.chbSelectedOnly.UseVisualStyleBackColor = True
        '
        'gbTransform
        '
        Me.gbTransform.Controls.Add(Me.rgCoordsTransform)
        Me.gbTransform.Controls.Add(Me.rgCoordsShift)
        Me.gbTransform.Controls.Add(Me.rgCoordsScale)
        Me.gbTransform.Location = New System.Drawing.Point(12, 67)
        Me.gbTransform.Name = "gbTransform"
        Me.gbTransform.Size = New System.Drawing.Size(237, 90)
        Me.gbTransform.TabIndex = 18
        Me.gbTransform.TabStop = False
        Me.gbTransform.Text = "Způsob transformace"
        '
        'rgCoordsShift
        '
        Me.rgCoordsShift.AutoSize = True
        Me.rgCoordsShift.Location = New System.Drawing.Point(6, 42)
        Me.rgCoordsShift.Name = "rgCoordsShift"
        Me.rgCoordsShift.Size = New System.Drawing.Size(105, 17)
        Me.rgCoordsShift.TabIndex = 1
        Me.rgCoordsShift.Text = "Posun souřadnic"
        Me.rgCoordsShift.UseVisualStyleBackColor = True
        '
        'rgCoordsScale
        '
        Me.rgCoordsScale.AutoSize = True
        Me.rgCoordsScale.Checked = True
        Me.rgCoordsScale.Location = New System.Drawing.Point(6, 19)
        Me.rgCoordsScale.Name = "rgCoordsScale"
        Me.rgCoordsScale.Size = New System.Drawing.Size(148, 17)
        Me.rgCoordsScale.TabIndex = 0
        Me.rgCoordsScale.TabStop = True
        Me.rgCoordsScale.Text = "Změna měřítka souřadnic"
        Me.rgCoordsScale.UseVisualStyleBackColor = True
        '
        'rgCoordsTransform
        '
        Me.rgCoordsTransform.AutoSize = True
        Me.rgCoordsTransform.Location = New System.Drawing.Point(6, 65)
        Me.rgCoordsTransform.Name = "rgCoordsTransform"
        Me.rgCoordsTransform.Size = New System.Drawing.Size(162, 17)
        Me.rgCoordsTransform.TabIndex = 2
        Me.rgCoordsTransform.Text = "Prostorový referenční systém"
        Me.rgCoordsTransform.UseVisualStyleBackColor = True
        '
        'gbSpatialReferenceSettings
        '
        Me.gbSpatialReferenceSettings.Controls.Add(Me.cbTargetEPSG)
        Me.gbSpatialReferenceSettings.Controls.Add(Me.lblTargetEPSG)
        Me.gbSpatialReferenceSettings.Controls.Add(Me.cbSourceEPSG)
        Me.gbSpatialReferenceSettings.Controls.Add(Me.lblSourceEPSG)
        Me.gbSpatialReferenceSettings.Location = New System.Drawing.Point(312, 163)
        Me.gbSpatialReferenceSettings.Name = "gbSpatialReferenceSettings"
        Me.gbSpatialReferenceSettings.Size = New System.Drawing.Size(237, 125)
        Me.gbSpatialReferenceSettings.TabIndex = 20
        Me.gbSpatialReferenceSettings.TabStop = False
        Me.gbSpatialReferenceSettings.Text = "Nastavení transformace"
        '
        'cbSourceEPSG
        '
        Me.cbSourceEPSG.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSourceEPSG.FormattingEnabled = True
        Me.cbSourceEPSG.Location = New System.Drawing.Point(6, 35)
        Me.cbSourceEPSG.Name = "cbSourceEPSG"
        Me.cbSourceEPSG.Size = New System.Drawing.Size(222, 21)
        Me.cbSourceEPSG.TabIndex = 24
        '
        'lblSourceEPSG
        '
        Me.lblSourceEPSG.AutoSize = True
        Me.lblSourceEPSG.Location = New System.Drawing.Point(6, 19)
        Me.lblSourceEPSG.Name = "lblSourceEPSG"
        Me.lblSourceEPSG.Size = New System.Drawing.Size(138, 13)
        Me.lblSourceEPSG.TabIndex = 23
        Me.lblSourceEPSG.Text = "Zdrojový referenční systém:"
        '
        'cbTargetEPSG
        '
        Me.cbTargetEPSG.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTargetEPSG.FormattingEnabled = True
        Me.cbTargetEPSG.Location = New System.Drawing.Point(6, 83)
        Me.cbTargetEPSG.Name = "cbTargetEPSG"
        Me.cbTargetEPSG.Size = New System.Drawing.Size(222, 21)
        Me.cbTargetEPSG.TabIndex = 26
        '
        'lblTargetEPSG
        '
        Me.lblTargetEPSG.AutoSize = True
        Me.lblTargetEPSG.Location = New System.Drawing.Point(6, 67)
        Me.lblTargetEPSG.Name = "lblTargetEPSG"
        Me.lblTargetEPSG.Size = New System.Drawing.Size(127, 13)
        Me.lblTargetEPSG.TabIndex = 25
        Me.lblTargetEPSG.Text = "Cílový referenční systém:"
        '
        'unEdFrmCoorTransform
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(601, 361)
        Me.Controls.Add(Me.gbSpatialReferenceSettings)
        Me.Controls.Add(Me.gbTransform)
        Me.Controls.Add(Me.chbSelectedOnly)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.gbTransformSettings)
        Me.Controls.Add(Me.gbSource)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmCoorTransform"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Transformace souřadnic"
        Me.gbSource.ResumeLayout(False)
        Me.gbTransformSettings.ResumeLayout(False)
        Me.gbTransformSettings.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.gbTransform.ResumeLayout(False)
        Me.gbTransform.PerformLayout()
        Me.gbSpatialReferenceSettings.ResumeLayout(False)
        Me.gbSpatialReferenceSettings.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmbSourceTable As System.Windows.Forms.ComboBox
    Friend WithEvents txtZTransform As System.Windows.Forms.TextBox
    Friend WithEvents chbZTransform As System.Windows.Forms.CheckBox
    Friend WithEvents txtYTransform As System.Windows.Forms.TextBox
    Friend WithEvents chbYTransform As System.Windows.Forms.CheckBox
    Friend WithEvents txtXTransform As System.Windows.Forms.TextBox
    Friend WithEvents chbXTransform As System.Windows.Forms.CheckBox
    Friend WithEvents chbSwapCoord As System.Windows.Forms.CheckBox
    Friend WithEvents gbSource As System.Windows.Forms.GroupBox
    Friend WithEvents gbTransformSettings As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents chbSelectedOnly As System.Windows.Forms.CheckBox
    Friend WithEvents gbTransform As System.Windows.Forms.GroupBox
    Friend WithEvents rgCoordsShift As System.Windows.Forms.RadioButton
    Friend WithEvents rgCoordsScale As System.Windows.Forms.RadioButton
    Friend WithEvents rgCoordsTransform As System.Windows.Forms.RadioButton
    Friend WithEvents gbSpatialReferenceSettings As System.Windows.Forms.GroupBox
    Friend WithEvents cbTargetEPSG As System.Windows.Forms.ComboBox
    Friend WithEvents lblTargetEPSG As System.Windows.Forms.Label
    Friend WithEvents cbSourceEPSG As System.Windows.Forms.ComboBox
    Friend WithEvents lblSourceEPSG As System.Windows.Forms.Label
End Class
