<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmTextTableLabel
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdApply = New System.Windows.Forms.Button
        Me.chkSelectedOnly = New System.Windows.Forms.CheckBox
        Me.grbSource = New System.Windows.Forms.GroupBox
        Me.lblSourceColumn = New System.Windows.Forms.Label
        Me.cmbSourceColumn = New System.Windows.Forms.ComboBox
        Me.txtValue = New System.Windows.Forms.TextBox
        Me.grbOffset = New System.Windows.Forms.GroupBox
        Me.txtOffsetY = New System.Windows.Forms.TextBox
        Me.lblOffsetY = New System.Windows.Forms.Label
        Me.txtOffsetX = New System.Windows.Forms.TextBox
        Me.lblOffsetX = New System.Windows.Forms.Label
        Me.gbFontStyle = New System.Windows.Forms.GroupBox
        Me.lblAligment = New System.Windows.Forms.Label
        Me.lblFont = New System.Windows.Forms.Label
        Me.numFontOrientation = New System.Windows.Forms.NumericUpDown
        Me.numTextSymbolSize = New System.Windows.Forms.NumericUpDown
        Me.lblFontOrientation = New System.Windows.Forms.Label
        Me.lblTextSymbolSize = New System.Windows.Forms.Label
        Me.chkUpdateFont = New System.Windows.Forms.CheckBox
        Me.chkUpdateOffset = New System.Windows.Forms.CheckBox
        Me.TableLayoutPanel1.SuspendLayout()
        Me.grbSource.SuspendLayout()
        Me.grbOffset.SuspendLayout()
        Me.gbFontStyle.SuspendLayout()
        CType(Me.numFontOrientation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numTextSymbolSize, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(180, 264)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(148, 29)
        Me.TableLayoutPanel1.TabIndex = 3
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
        'chkSelectedOnly
        '
        Me.chkSelectedOnly.AutoSize = True
        Me.chkSelectedOnly.Checked = True
        Me.chkSelectedOnly.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSelectedOnly.Location = New System.Drawing.Point(11, 273)
        Me.chkSelectedOnly.Name = "chkSelectedOnly"
        Me.chkSelectedOnly.Size = New System.Drawing.Size(139, 17)
        Me.chkSelectedOnly.TabIndex = 12
        Me.chkSelectedOnly.Text = "Jen pro vybrané objekty"
        Me.chkSelectedOnly.UseVisualStyleBackColor = True
        '
        'grbSource
        '
        Me.grbSource.Controls.Add(Me.lblSourceColumn)
        Me.grbSource.Controls.Add(Me.cmbSourceColumn)
        Me.grbSource.Controls.Add(Me.txtValue)
        Me.grbSource.Location = New System.Drawing.Point(12, 12)
        Me.grbSource.Name = "grbSource"
        Me.grbSource.Size = New System.Drawing.Size(318, 69)
        Me.grbSource.TabIndex = 9
        Me.grbSource.TabStop = False
        Me.grbSource.Text = "Zdrojová data:"
        '
        'lblSourceColumn
        '
        Me.lblSourceColumn.AutoSize = True
        Me.lblSourceColumn.Location = New System.Drawing.Point(9, 16)
        Me.lblSourceColumn.Name = "lblSourceColumn"
        Me.lblSourceColumn.Size = New System.Drawing.Size(49, 13)
        Me.lblSourceColumn.TabIndex = 0
        Me.lblSourceColumn.Text = "Sloupec:"
        '
        'cmbSourceColumn
        '
        Me.cmbSourceColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSourceColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbSourceColumn.FormattingEnabled = True
        Me.cmbSourceColumn.Location = New System.Drawing.Point(127, 13)
        Me.cmbSourceColumn.Name = "cmbSourceColumn"
        Me.cmbSourceColumn.Size = New System.Drawing.Size(180, 21)
        Me.cmbSourceColumn.TabIndex = 1
        '
        'txtValue
        '
        Me.txtValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtValue.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txtValue.Location = New System.Drawing.Point(12, 40)
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Size = New System.Drawing.Size(295, 21)
        Me.txtValue.TabIndex = 2
        '
        'grbOffset
        '
        Me.grbOffset.Controls.Add(Me.txtOffsetY)
        Me.grbOffset.Controls.Add(Me.lblOffsetY)
        Me.grbOffset.Controls.Add(Me.txtOffsetX)
        Me.grbOffset.Controls.Add(Me.lblOffsetX)
        Me.grbOffset.Location = New System.Drawing.Point(11, 170)
        Me.grbOffset.Name = "grbOffset"
        Me.grbOffset.Size = New System.Drawing.Size(318, 51)
        Me.grbOffset.TabIndex = 11
        Me.grbOffset.TabStop = False
        Me.grbOffset.Text = "Posun od středu objektu (offset):"
        '
        'txtOffsetY
        '
        Me.txtOffsetY.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtOffsetY.Location = New System.Drawing.Point(217, 19)
        Me.txtOffsetY.Name = "txtOffsetY"
        Me.txtOffsetY.Size = New System.Drawing.Size(90, 20)
        Me.txtOffsetY.TabIndex = 2
        '
        'lblOffsetY
        '
        Me.lblOffsetY.AutoSize = True
        Me.lblOffsetY.Location = New System.Drawing.Point(169, 21)
        Me.lblOffsetY.Name = "lblOffsetY"
        Me.lblOffsetY.Size = New System.Drawing.Size(34, 13)
        Me.lblOffsetY.TabIndex = 0
        Me.lblOffsetY.Text = "Y [m]:"
        '
        'txtOffsetX
        '
        Me.txtOffsetX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtOffsetX.Location = New System.Drawing.Point(59, 20)
        Me.txtOffsetX.Name = "txtOffsetX"
        Me.txtOffsetX.Size = New System.Drawing.Size(90, 20)
        Me.txtOffsetX.TabIndex = 3
        '
        'lblOffsetX
        '
        Me.lblOffsetX.AutoSize = True
        Me.lblOffsetX.Location = New System.Drawing.Point(11, 22)
        Me.lblOffsetX.Name = "lblOffsetX"
        Me.lblOffsetX.Size = New System.Drawing.Size(34, 13)
        Me.lblOffsetX.TabIndex = 1
        Me.lblOffsetX.Text = "X [m]:"
        '
        'gbFontStyle
        '
        Me.gbFontStyle.Controls.Add(Me.lblAligment)
        Me.gbFontStyle.Controls.Add(Me.lblFont)
        Me.gbFontStyle.Controls.Add(Me.numFontOrientation)
        Me.gbFontStyle.Controls.Add(Me.numTextSymbolSize)
        Me.gbFontStyle.Controls.Add(Me.lblFontOrientation)
        Me.gbFontStyle.Controls.Add(Me.lblTextSymbolSize)
        Me.gbFontStyle.Location = New System.Drawing.Point(12, 87)
        Me.gbFontStyle.Name = "gbFontStyle"
        Me.gbFontStyle.Size = New System.Drawing.Size(318, 77)
        Me.gbFontStyle.TabIndex = 10
        Me.gbFontStyle.TabStop = False
        Me.gbFontStyle.Text = "Definice písma:"
        '
        'lblAligment
        '
        Me.lblAligment.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblAligment.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblAligment.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblAligment.Location = New System.Drawing.Point(257, 16)
        Me.lblAligment.Name = "lblAligment"
        Me.lblAligment.Size = New System.Drawing.Size(50, 50)
        Me.lblAligment.TabIndex = 5
        Me.lblAligment.Text = "Q"
        Me.lblAligment.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFont
        '
        Me.lblFont.BackColor = System.Drawing.SystemColors.Window
        Me.lblFont.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFont.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblFont.Location = New System.Drawing.Point(12, 16)
        Me.lblFont.Name = "lblFont"
        Me.lblFont.Size = New System.Drawing.Size(235, 20)
        Me.lblFont.TabIndex = 0
        Me.lblFont.Text = "Size [mm]:"
        Me.lblFont.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'numFontOrientation
        '
        Me.numFontOrientation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.numFontOrientation.Location = New System.Drawing.Point(206, 46)
        Me.numFontOrientation.Maximum = New Decimal(New Integer() {359, 0, 0, 0})
        Me.numFontOrientation.Minimum = New Decimal(New Integer() {1, 0, 0, -2147483648})
        Me.numFontOrientation.Name = "numFontOrientation"
        Me.numFontOrientation.Size = New System.Drawing.Size(41, 20)
        Me.numFontOrientation.TabIndex = 4
        Me.numFontOrientation.Value = New Decimal(New Integer() {1, 0, 0, -2147483648})
        '
        'numTextSymbolSize
        '
        Me.numTextSymbolSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.numTextSymbolSize.DecimalPlaces = 1
        Me.numTextSymbolSize.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.numTextSymbolSize.Location = New System.Drawing.Point(79, 46)
        Me.numTextSymbolSize.Minimum = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.numTextSymbolSize.Name = "numTextSymbolSize"
        Me.numTextSymbolSize.Size = New System.Drawing.Size(41, 20)
        Me.numTextSymbolSize.TabIndex = 2
        Me.numTextSymbolSize.Value = New Decimal(New Integer() {5, 0, 0, 65536})
        '
        'lblFontOrientation
        '
        Me.lblFontOrientation.AutoSize = True
        Me.lblFontOrientation.Location = New System.Drawing.Point(139, 50)
        Me.lblFontOrientation.Name = "lblFontOrientation"
        Me.lblFontOrientation.Size = New System.Drawing.Size(56, 13)
        Me.lblFontOrientation.TabIndex = 3
        Me.lblFontOrientation.Text = "Orientace:"
        '
        'lblTextSymbolSize
        '
        Me.lblTextSymbolSize.AutoSize = True
        Me.lblTextSymbolSize.Location = New System.Drawing.Point(9, 50)
        Me.lblTextSymbolSize.Name = "lblTextSymbolSize"
        Me.lblTextSymbolSize.Size = New System.Drawing.Size(64, 13)
        Me.lblTextSymbolSize.TabIndex = 1
        Me.lblTextSymbolSize.Text = "Výška [mm]:"
        '
        'chkUpdateFont
        '
        Me.chkUpdateFont.AutoSize = True
        Me.chkUpdateFont.Location = New System.Drawing.Point(11, 227)
        Me.chkUpdateFont.Name = "chkUpdateFont"
        Me.chkUpdateFont.Size = New System.Drawing.Size(126, 17)
        Me.chkUpdateFont.TabIndex = 13
        Me.chkUpdateFont.Text = "Změnit definici písma"
        Me.chkUpdateFont.UseVisualStyleBackColor = True
        '
        'chkUpdateOffset
        '
        Me.chkUpdateOffset.AutoSize = True
        Me.chkUpdateOffset.Location = New System.Drawing.Point(11, 250)
        Me.chkUpdateOffset.Name = "chkUpdateOffset"
        Me.chkUpdateOffset.Size = New System.Drawing.Size(87, 17)
        Me.chkUpdateOffset.TabIndex = 14
        Me.chkUpdateOffset.Text = "Změnit offset"
        Me.chkUpdateOffset.UseVisualStyleBackColor = True
        '
        'unEdFrmTextTableLabel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(340, 305)
        Me.Controls.Add(Me.chkUpdateOffset)
        Me.Controls.Add(Me.chkUpdateFont)
        Me.Controls.Add(Me.chkSelectedOnly)
        Me.Controls.Add(Me.grbSource)
        Me.Controls.Add(Me.grbOffset)
        Me.Controls.Add(Me.gbFontStyle)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmTextTableLabel"
        Me.Text = "Editace popisky"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.grbSource.ResumeLayout(False)
        Me.grbSource.PerformLayout()
        Me.grbOffset.ResumeLayout(False)
        Me.grbOffset.PerformLayout()
        Me.gbFontStyle.ResumeLayout(False)
        Me.gbFontStyle.PerformLayout()
        CType(Me.numFontOrientation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numTextSymbolSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents chkSelectedOnly As System.Windows.Forms.CheckBox
    Friend WithEvents grbSource As System.Windows.Forms.GroupBox
    Friend WithEvents lblSourceColumn As System.Windows.Forms.Label
    Friend WithEvents cmbSourceColumn As System.Windows.Forms.ComboBox
    Friend WithEvents txtValue As System.Windows.Forms.TextBox
    Friend WithEvents grbOffset As System.Windows.Forms.GroupBox
    Friend WithEvents txtOffsetY As System.Windows.Forms.TextBox
    Friend WithEvents lblOffsetY As System.Windows.Forms.Label
    Friend WithEvents txtOffsetX As System.Windows.Forms.TextBox
    Friend WithEvents lblOffsetX As System.Windows.Forms.Label
    Friend WithEvents gbFontStyle As System.Windows.Forms.GroupBox
    Friend WithEvents lblAligment As System.Windows.Forms.Label
    Friend WithEvents lblFont As System.Windows.Forms.Label
    Friend WithEvents numFontOrientation As System.Windows.Forms.NumericUpDown
    Friend WithEvents numTextSymbolSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblFontOrientation As System.Windows.Forms.Label
    Friend WithEvents lblTextSymbolSize As System.Windows.Forms.Label
    Friend WithEvents chkUpdateFont As System.Windows.Forms.CheckBox
    Friend WithEvents chkUpdateOffset As System.Windows.Forms.CheckBox
End Class
