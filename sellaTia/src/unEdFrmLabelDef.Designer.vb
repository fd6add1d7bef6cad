<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmLabelDef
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(unEdFrmLabelDef))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.grbSource = New System.Windows.Forms.GroupBox()
        Me.lblSourceColumn = New System.Windows.Forms.Label()
        Me.cmbSourceColumn = New System.Windows.Forms.ComboBox()
        Me.txtValue = New System.Windows.Forms.TextBox()
        Me.grbTarget = New System.Windows.Forms.GroupBox()
        Me.txtExisting = New System.Windows.Forms.TextBox()
        Me.rabNew = New System.Windows.Forms.RadioButton()
        Me.rabExisting = New System.Windows.Forms.RadioButton()
        Me.txtNew = New System.Windows.Forms.TextBox()
        Me.lblTextSymbolSize = New System.Windows.Forms.Label()
        Me.lblFontOrientation = New System.Windows.Forms.Label()
        Me.numTextSymbolSize = New System.Windows.Forms.NumericUpDown()
        Me.numFontOrientation = New System.Windows.Forms.NumericUpDown()
        Me.lblFont = New System.Windows.Forms.Label()
        Me.lblAligment = New System.Windows.Forms.Label()
        Me.gbFontStyle = New System.Windows.Forms.GroupBox()
        Me.grbOffset = New System.Windows.Forms.GroupBox()
        Me.txtOffsetY = New System.Windows.Forms.TextBox()
        Me.lblOffsetY = New System.Windows.Forms.Label()
        Me.txtOffsetX = New System.Windows.Forms.TextBox()
        Me.lblOffsetX = New System.Windows.Forms.Label()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCreate = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUpdate = New System.Windows.Forms.ToolStripMenuItem()
        Me.miUpdateJustLabel = New System.Windows.Forms.ToolStripMenuItem()
        Me.miUpdateIncludingCoor = New System.Windows.Forms.ToolStripMenuItem()
        Me.grbTable = New System.Windows.Forms.GroupBox()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.lstList = New System.Windows.Forms.ListBox()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctxNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.chkSelectedOnly = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.grbSource.SuspendLayout()
        Me.grbTarget.SuspendLayout()
        CType(Me.numTextSymbolSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numFontOrientation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbFontStyle.SuspendLayout()
        Me.grbOffset.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.grbTable.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 7.964602!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 92.0354!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 74.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmdCancel, 2, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(492, 362)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(84, 29)
        Me.TableLayoutPanel1.TabIndex = 9
        '
        'cmdCancel
        '
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.Location = New System.Drawing.Point(9, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(67, 23)
        Me.cmdCancel.TabIndex = 0
        Me.cmdCancel.Text = "Zavřít"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'grbSource
        '
        Me.grbSource.Controls.Add(Me.lblSourceColumn)
        Me.grbSource.Controls.Add(Me.cmbSourceColumn)
        Me.grbSource.Controls.Add(Me.txtValue)
        Me.grbSource.Location = New System.Drawing.Point(258, 63)
        Me.grbSource.Name = "grbSource"
        Me.grbSource.Size = New System.Drawing.Size(318, 69)
        Me.grbSource.TabIndex = 4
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
        'grbTarget
        '
        Me.grbTarget.Controls.Add(Me.txtExisting)
        Me.grbTarget.Controls.Add(Me.rabNew)
        Me.grbTarget.Controls.Add(Me.rabExisting)
        Me.grbTarget.Controls.Add(Me.txtNew)
        Me.grbTarget.Location = New System.Drawing.Point(258, 138)
        Me.grbTarget.Name = "grbTarget"
        Me.grbTarget.Size = New System.Drawing.Size(318, 76)
        Me.grbTarget.TabIndex = 5
        Me.grbTarget.TabStop = False
        Me.grbTarget.Text = "Uložit data v:"
        '
        'txtExisting
        '
        Me.txtExisting.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtExisting.Location = New System.Drawing.Point(127, 18)
        Me.txtExisting.Name = "txtExisting"
        Me.txtExisting.ReadOnly = True
        Me.txtExisting.Size = New System.Drawing.Size(180, 20)
        Me.txtExisting.TabIndex = 1
        '
        'rabNew
        '
        Me.rabNew.AutoSize = True
        Me.rabNew.Location = New System.Drawing.Point(12, 47)
        Me.rabNew.Name = "rabNew"
        Me.rabNew.Size = New System.Drawing.Size(92, 17)
        Me.rabNew.TabIndex = 2
        Me.rabNew.TabStop = True
        Me.rabNew.Text = "Nová tabulka:"
        Me.rabNew.UseVisualStyleBackColor = True
        '
        'rabExisting
        '
        Me.rabExisting.AutoSize = True
        Me.rabExisting.Location = New System.Drawing.Point(12, 20)
        Me.rabExisting.Name = "rabExisting"
        Me.rabExisting.Size = New System.Drawing.Size(115, 17)
        Me.rabExisting.TabIndex = 0
        Me.rabExisting.TabStop = True
        Me.rabExisting.Text = "Existujíxcí tabulka:"
        Me.rabExisting.UseVisualStyleBackColor = True
        '
        'txtNew
        '
        Me.txtNew.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNew.Location = New System.Drawing.Point(127, 44)
        Me.txtNew.Name = "txtNew"
        Me.txtNew.Size = New System.Drawing.Size(180, 20)
        Me.txtNew.TabIndex = 3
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
        'lblFontOrientation
        '
        Me.lblFontOrientation.AutoSize = True
        Me.lblFontOrientation.Location = New System.Drawing.Point(139, 50)
        Me.lblFontOrientation.Name = "lblFontOrientation"
        Me.lblFontOrientation.Size = New System.Drawing.Size(56, 13)
        Me.lblFontOrientation.TabIndex = 3
        Me.lblFontOrientation.Text = "Orientace:"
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
        'gbFontStyle
        '
        Me.gbFontStyle.Controls.Add(Me.lblAligment)
        Me.gbFontStyle.Controls.Add(Me.lblFont)
        Me.gbFontStyle.Controls.Add(Me.numFontOrientation)
        Me.gbFontStyle.Controls.Add(Me.numTextSymbolSize)
        Me.gbFontStyle.Controls.Add(Me.lblFontOrientation)
        Me.gbFontStyle.Controls.Add(Me.lblTextSymbolSize)
        Me.gbFontStyle.Location = New System.Drawing.Point(257, 220)
        Me.gbFontStyle.Name = "gbFontStyle"
        Me.gbFontStyle.Size = New System.Drawing.Size(318, 77)
        Me.gbFontStyle.TabIndex = 6
        Me.gbFontStyle.TabStop = False
        Me.gbFontStyle.Text = "Definice písma:"
        '
        'grbOffset
        '
        Me.grbOffset.Controls.Add(Me.txtOffsetY)
        Me.grbOffset.Controls.Add(Me.lblOffsetY)
        Me.grbOffset.Controls.Add(Me.txtOffsetX)
        Me.grbOffset.Controls.Add(Me.lblOffsetX)
        Me.grbOffset.Location = New System.Drawing.Point(256, 303)
        Me.grbOffset.Name = "grbOffset"
        Me.grbOffset.Size = New System.Drawing.Size(318, 51)
        Me.grbOffset.TabIndex = 7
        Me.grbOffset.TabStop = False
        Me.grbOffset.Text = "Posun od středu objektu:"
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
        'lblDescription
        '
        Me.lblDescription.AutoSize = True
        Me.lblDescription.Location = New System.Drawing.Point(257, 39)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(36, 13)
        Me.lblDescription.TabIndex = 2
        Me.lblDescription.Text = "Popis:"
        '
        'txtDescription
        '
        Me.txtDescription.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDescription.Location = New System.Drawing.Point(343, 37)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(232, 20)
        Me.txtDescription.TabIndex = 3
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSave, Me.mnuCreate, Me.mnuUpdate})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(588, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'mnuSave
        '
        Me.mnuSave.Name = "mnuSave"
        Me.mnuSave.Size = New System.Drawing.Size(91, 20)
        Me.mnuSave.Text = "Uložit definici"
        '
        'mnuCreate
        '
        Me.mnuCreate.Name = "mnuCreate"
        Me.mnuCreate.Size = New System.Drawing.Size(103, 20)
        Me.mnuCreate.Text = "Vytvořit tabulku"
        '
        'mnuUpdate
        '
        Me.mnuUpdate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miUpdateJustLabel, Me.miUpdateIncludingCoor})
        Me.mnuUpdate.Name = "mnuUpdate"
        Me.mnuUpdate.Size = New System.Drawing.Size(127, 20)
        Me.mnuUpdate.Text = "Aktualizovat tabulku"
        '
        'miUpdateJustLabel
        '
        Me.miUpdateJustLabel.Name = "miUpdateJustLabel"
        Me.miUpdateJustLabel.Size = New System.Drawing.Size(164, 22)
        Me.miUpdateJustLabel.Text = "Pouze text"
        '
        'miUpdateIncludingCoor
        '
        Me.miUpdateIncludingCoor.Name = "miUpdateIncludingCoor"
        Me.miUpdateIncludingCoor.Size = New System.Drawing.Size(164, 22)
        Me.miUpdateIncludingCoor.Text = "Včetně souřadnic"
        '
        'grbTable
        '
        Me.grbTable.Controls.Add(Me.btnDelete)
        Me.grbTable.Controls.Add(Me.btnNew)
        Me.grbTable.Controls.Add(Me.lstList)
        Me.grbTable.Location = New System.Drawing.Point(12, 33)
        Me.grbTable.Name = "grbTable"
        Me.grbTable.Size = New System.Drawing.Size(234, 356)
        Me.grbTable.TabIndex = 1
        Me.grbTable.TabStop = False
        Me.grbTable.Text = "Cílová tabulka"
        '
        'btnDelete
        '
        Me.btnDelete.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDelete.Image = CType(resources.GetObject("btnDelete.Image"), System.Drawing.Image)
        Me.btnDelete.Location = New System.Drawing.Point(165, 325)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(25, 25)
        Me.btnDelete.TabIndex = 1
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnNew
        '
        Me.btnNew.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnNew.Image = CType(resources.GetObject("btnNew.Image"), System.Drawing.Image)
        Me.btnNew.Location = New System.Drawing.Point(196, 325)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(25, 25)
        Me.btnNew.TabIndex = 2
        Me.btnNew.UseVisualStyleBackColor = True
        '
        'lstList
        '
        Me.lstList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstList.FormattingEnabled = True
        Me.lstList.ItemHeight = 20
        Me.lstList.Location = New System.Drawing.Point(14, 19)
        Me.lstList.Name = "lstList"
        Me.lstList.Size = New System.Drawing.Size(207, 302)
        Me.lstList.TabIndex = 0
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctxNew, Me.ctxDelete})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(158, 48)
        '
        'ctxNew
        '
        Me.ctxNew.Name = "ctxNew"
        Me.ctxNew.Size = New System.Drawing.Size(157, 22)
        Me.ctxNew.Text = "Vytvořit nový"
        '
        'ctxDelete
        '
        Me.ctxDelete.Name = "ctxDelete"
        Me.ctxDelete.Size = New System.Drawing.Size(157, 22)
        Me.ctxDelete.Text = "Smazat vybraný"
        '
        'chkSelectedOnly
        '
        Me.chkSelectedOnly.AutoSize = True
        Me.chkSelectedOnly.Checked = True
        Me.chkSelectedOnly.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSelectedOnly.Location = New System.Drawing.Point(256, 366)
        Me.chkSelectedOnly.Name = "chkSelectedOnly"
        Me.chkSelectedOnly.Size = New System.Drawing.Size(139, 17)
        Me.chkSelectedOnly.TabIndex = 8
        Me.chkSelectedOnly.Text = "Jen pro vybrané objekty"
        Me.chkSelectedOnly.UseVisualStyleBackColor = True
        '
        'unEdFrmLabelDef
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(588, 403)
        Me.Controls.Add(Me.chkSelectedOnly)
        Me.Controls.Add(Me.grbTable)
        Me.Controls.Add(Me.grbSource)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.grbTarget)
        Me.Controls.Add(Me.grbOffset)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.gbFontStyle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmLabelDef"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Definice popisky objektu"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.grbSource.ResumeLayout(False)
        Me.grbSource.PerformLayout()
        Me.grbTarget.ResumeLayout(False)
        Me.grbTarget.PerformLayout()
        CType(Me.numTextSymbolSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numFontOrientation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbFontStyle.ResumeLayout(False)
        Me.gbFontStyle.PerformLayout()
        Me.grbOffset.ResumeLayout(False)
        Me.grbOffset.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.grbTable.ResumeLayout(False)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents grbSource As System.Windows.Forms.GroupBox
    Friend WithEvents lblSourceColumn As System.Windows.Forms.Label
    Friend WithEvents cmbSourceColumn As System.Windows.Forms.ComboBox
    Friend WithEvents txtValue As System.Windows.Forms.TextBox
    Friend WithEvents grbTarget As System.Windows.Forms.GroupBox
    Friend WithEvents txtNew As System.Windows.Forms.TextBox
    Friend WithEvents rabNew As System.Windows.Forms.RadioButton
    Friend WithEvents rabExisting As System.Windows.Forms.RadioButton
    Friend WithEvents lblTextSymbolSize As System.Windows.Forms.Label
    Friend WithEvents lblFontOrientation As System.Windows.Forms.Label
    Friend WithEvents numTextSymbolSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents numFontOrientation As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblFont As System.Windows.Forms.Label
    Friend WithEvents lblAligment As System.Windows.Forms.Label
    Friend WithEvents gbFontStyle As System.Windows.Forms.GroupBox
    Friend WithEvents grbOffset As System.Windows.Forms.GroupBox
    Friend WithEvents txtOffsetY As System.Windows.Forms.TextBox
    Friend WithEvents lblOffsetY As System.Windows.Forms.Label
    Friend WithEvents txtOffsetX As System.Windows.Forms.TextBox
    Friend WithEvents lblOffsetX As System.Windows.Forms.Label
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCreate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUpdate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtExisting As System.Windows.Forms.TextBox
    Friend WithEvents grbTable As System.Windows.Forms.GroupBox
    Friend WithEvents lstList As System.Windows.Forms.ListBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents miUpdateJustLabel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miUpdateIncludingCoor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chkSelectedOnly As System.Windows.Forms.CheckBox
End Class
