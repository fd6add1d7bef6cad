<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmDataToFeature
    Inherits System.Windows.Forms.Form

    'Notifikuje, ?e formul?? je odstra?ov?n a vol? Dispose.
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

    'Po?adovan? Instal?tor Formul??ov?ch prvk?
    Private components As System.ComponentModel.IContainer

    'POZNMKA: N?sleduj?c? procedura je vy?adov?na Instal?torem Formul??ov?ch prvk?
    'Instal?tor m?e b?t pou?it k jej?mu dopln?n?.
    'Neupravujte prosm in?m editorem K?du. 
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.grbTransferDef = New System.Windows.Forms.GroupBox()
        Me.chkSelectedOnly = New System.Windows.Forms.CheckBox()
        Me.cmbSourceTable = New System.Windows.Forms.ComboBox()
        Me.lblSourceTable = New System.Windows.Forms.Label()
        Me.cmbTargetTable = New System.Windows.Forms.ComboBox()
        Me.lblTargetTable = New System.Windows.Forms.Label()
        Me.grbDataFlowDef = New System.Windows.Forms.GroupBox()
        Me.lstDataFlowDef = New System.Windows.Forms.ListBox()
        Me.btnTransfer = New System.Windows.Forms.Button()
        Me.cmbSourceColumn = New System.Windows.Forms.ComboBox()
        Me.lblSourceColumn = New System.Windows.Forms.Label()
        Me.cmbTargetColumn = New System.Windows.Forms.ComboBox()
        Me.lblTargetColumn = New System.Windows.Forms.Label()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctxMenuValue = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMenuCase = New System.Windows.Forms.ToolStripMenuItem()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.grbTransferDef.SuspendLayout()
        Me.grbDataFlowDef.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmdApply, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdCancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(208, 359)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 2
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
        'grbTransferDef
        '
        Me.grbTransferDef.Controls.Add(Me.chkSelectedOnly)
        Me.grbTransferDef.Controls.Add(Me.cmbSourceTable)
        Me.grbTransferDef.Controls.Add(Me.lblSourceTable)
        Me.grbTransferDef.Controls.Add(Me.cmbTargetTable)
        Me.grbTransferDef.Controls.Add(Me.lblTargetTable)
        Me.grbTransferDef.Location = New System.Drawing.Point(12, 12)
        Me.grbTransferDef.Name = "grbTransferDef"
        Me.grbTransferDef.Size = New System.Drawing.Size(341, 100)
        Me.grbTransferDef.TabIndex = 0
        Me.grbTransferDef.TabStop = False
        Me.grbTransferDef.Text = "Definice přenosu objektů"
        '
        'chkSelectedOnly
        '
        Me.chkSelectedOnly.AutoSize = True
        Me.chkSelectedOnly.Checked = True
        Me.chkSelectedOnly.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSelectedOnly.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkSelectedOnly.Location = New System.Drawing.Point(14, 73)
        Me.chkSelectedOnly.Name = "chkSelectedOnly"
        Me.chkSelectedOnly.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSelectedOnly.Size = New System.Drawing.Size(266, 17)
        Me.chkSelectedOnly.TabIndex = 4
        Me.chkSelectedOnly.Text = "Převést pouze objekty vybrané ve zdrojové tabulce"
        Me.chkSelectedOnly.UseVisualStyleBackColor = True
        '
        'cmbSourceTable
        '
        Me.cmbSourceTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSourceTable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbSourceTable.FormattingEnabled = True
        Me.cmbSourceTable.Location = New System.Drawing.Point(150, 46)
        Me.cmbSourceTable.Name = "cmbSourceTable"
        Me.cmbSourceTable.Size = New System.Drawing.Size(180, 21)
        Me.cmbSourceTable.TabIndex = 3
        '
        'lblSourceTable
        '
        Me.lblSourceTable.AutoSize = True
        Me.lblSourceTable.Location = New System.Drawing.Point(11, 49)
        Me.lblSourceTable.Name = "lblSourceTable"
        Me.lblSourceTable.Size = New System.Drawing.Size(90, 13)
        Me.lblSourceTable.TabIndex = 2
        Me.lblSourceTable.Text = "Zdrojová tabulka:"
        '
        'cmbTargetTable
        '
        Me.cmbTargetTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTargetTable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbTargetTable.FormattingEnabled = True
        Me.cmbTargetTable.Location = New System.Drawing.Point(150, 19)
        Me.cmbTargetTable.Name = "cmbTargetTable"
        Me.cmbTargetTable.Size = New System.Drawing.Size(180, 21)
        Me.cmbTargetTable.TabIndex = 1
        '
        'lblTargetTable
        '
        Me.lblTargetTable.AutoSize = True
        Me.lblTargetTable.Location = New System.Drawing.Point(11, 22)
        Me.lblTargetTable.Name = "lblTargetTable"
        Me.lblTargetTable.Size = New System.Drawing.Size(79, 13)
        Me.lblTargetTable.TabIndex = 0
        Me.lblTargetTable.Text = "Cílová tabulka:"
        '
        'grbDataFlowDef
        '
        Me.grbDataFlowDef.Controls.Add(Me.lstDataFlowDef)
        Me.grbDataFlowDef.Controls.Add(Me.btnTransfer)
        Me.grbDataFlowDef.Controls.Add(Me.cmbSourceColumn)
        Me.grbDataFlowDef.Controls.Add(Me.lblSourceColumn)
        Me.grbDataFlowDef.Controls.Add(Me.cmbTargetColumn)
        Me.grbDataFlowDef.Controls.Add(Me.lblTargetColumn)
        Me.grbDataFlowDef.Location = New System.Drawing.Point(14, 122)
        Me.grbDataFlowDef.Name = "grbDataFlowDef"
        Me.grbDataFlowDef.Size = New System.Drawing.Size(339, 227)
        Me.grbDataFlowDef.TabIndex = 1
        Me.grbDataFlowDef.TabStop = False
        Me.grbDataFlowDef.Text = "Nastavení přenosu dat"
        '
        'lstDataFlowDef
        '
        Me.lstDataFlowDef.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstDataFlowDef.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstDataFlowDef.FormattingEnabled = True
        Me.lstDataFlowDef.ItemHeight = 20
        Me.lstDataFlowDef.Location = New System.Drawing.Point(12, 69)
        Me.lstDataFlowDef.Name = "lstDataFlowDef"
        Me.lstDataFlowDef.Size = New System.Drawing.Size(316, 142)
        Me.lstDataFlowDef.TabIndex = 5
        '
        'btnTransfer
        '
        Me.btnTransfer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTransfer.Location = New System.Drawing.Point(158, 37)
        Me.btnTransfer.Name = "btnTransfer"
        Me.btnTransfer.Size = New System.Drawing.Size(24, 26)
        Me.btnTransfer.TabIndex = 3
        Me.btnTransfer.Text = "="
        Me.btnTransfer.UseVisualStyleBackColor = True
        '
        'cmbSourceColumn
        '
        Me.cmbSourceColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSourceColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbSourceColumn.FormattingEnabled = True
        Me.cmbSourceColumn.Location = New System.Drawing.Point(188, 41)
        Me.cmbSourceColumn.Name = "cmbSourceColumn"
        Me.cmbSourceColumn.Size = New System.Drawing.Size(140, 21)
        Me.cmbSourceColumn.TabIndex = 4
        '
        'lblSourceColumn
        '
        Me.lblSourceColumn.AutoSize = True
        Me.lblSourceColumn.Location = New System.Drawing.Point(185, 25)
        Me.lblSourceColumn.Name = "lblSourceColumn"
        Me.lblSourceColumn.Size = New System.Drawing.Size(91, 13)
        Me.lblSourceColumn.TabIndex = 1
        Me.lblSourceColumn.Text = "Zdrojový sloupec:"
        '
        'cmbTargetColumn
        '
        Me.cmbTargetColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTargetColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbTargetColumn.FormattingEnabled = True
        Me.cmbTargetColumn.Location = New System.Drawing.Point(12, 41)
        Me.cmbTargetColumn.Name = "cmbTargetColumn"
        Me.cmbTargetColumn.Size = New System.Drawing.Size(140, 21)
        Me.cmbTargetColumn.TabIndex = 2
        '
        'lblTargetColumn
        '
        Me.lblTargetColumn.AutoSize = True
        Me.lblTargetColumn.Location = New System.Drawing.Point(9, 25)
        Me.lblTargetColumn.Name = "lblTargetColumn"
        Me.lblTargetColumn.Size = New System.Drawing.Size(80, 13)
        Me.lblTargetColumn.TabIndex = 0
        Me.lblTargetColumn.Text = "Cílový sloupec:"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctxMenuValue, Me.ctxMenuCase})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(246, 48)
        '
        'ctxMenuValue
        '
        Me.ctxMenuValue.Name = "ctxMenuValue"
        Me.ctxMenuValue.Size = New System.Drawing.Size(245, 22)
        Me.ctxMenuValue.Text = "Pouze přenos hodnot (VALUE)"
        '
        'ctxMenuCase
        '
        Me.ctxMenuCase.Name = "ctxMenuCase"
        Me.ctxMenuCase.Size = New System.Drawing.Size(245, 22)
        Me.ctxMenuCase.Text = "Definice převodu hodnot (CASE)"
        '
        'unEdFrmDataToFeature
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(366, 400)
        Me.Controls.Add(Me.grbDataFlowDef)
        Me.Controls.Add(Me.grbTransferDef)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmDataToFeature"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Převod dat do tabulky features"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.grbTransferDef.ResumeLayout(False)
        Me.grbTransferDef.PerformLayout()
        Me.grbDataFlowDef.ResumeLayout(False)
        Me.grbDataFlowDef.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents grbTransferDef As System.Windows.Forms.GroupBox
    Friend WithEvents cmbSourceTable As System.Windows.Forms.ComboBox
    Friend WithEvents lblSourceTable As System.Windows.Forms.Label
    Friend WithEvents cmbTargetTable As System.Windows.Forms.ComboBox
    Friend WithEvents lblTargetTable As System.Windows.Forms.Label
    Friend WithEvents chkSelectedOnly As System.Windows.Forms.CheckBox
    Friend WithEvents grbDataFlowDef As System.Windows.Forms.GroupBox
    Friend WithEvents cmbSourceColumn As System.Windows.Forms.ComboBox
    Friend WithEvents lblSourceColumn As System.Windows.Forms.Label
    Friend WithEvents cmbTargetColumn As System.Windows.Forms.ComboBox
    Friend WithEvents lblTargetColumn As System.Windows.Forms.Label
    Friend WithEvents lstDataFlowDef As System.Windows.Forms.ListBox
    Friend WithEvents btnTransfer As System.Windows.Forms.Button
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxMenuValue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxMenuCase As System.Windows.Forms.ToolStripMenuItem
End Class
