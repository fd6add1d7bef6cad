<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmDataRelation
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.grbTarget = New System.Windows.Forms.GroupBox()
        Me.lstList = New System.Windows.Forms.ListBox()
        Me.grbRel = New System.Windows.Forms.GroupBox()
        Me.lblOrderColumnDesc = New System.Windows.Forms.Label()
        Me.lblShowColumnDesc = New System.Windows.Forms.Label()
        Me.lblRelColumnDesc = New System.Windows.Forms.Label()
        Me.lblRelTableDesc = New System.Windows.Forms.Label()
        Me.cmbOrderColumn = New System.Windows.Forms.ComboBox()
        Me.lblOrderColumn = New System.Windows.Forms.Label()
        Me.cmbShowColumn = New System.Windows.Forms.ComboBox()
        Me.lblShowColumn = New System.Windows.Forms.Label()
        Me.cmbRelTable = New System.Windows.Forms.ComboBox()
        Me.lblRelTable = New System.Windows.Forms.Label()
        Me.cmbRelColumn = New System.Windows.Forms.ComboBox()
        Me.lblRelColumn = New System.Windows.Forms.Label()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctxNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.grbTarget.SuspendLayout()
        Me.grbRel.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(468, 343)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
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
        'grbTarget
        '
        Me.grbTarget.Controls.Add(Me.lstList)
        Me.grbTarget.Location = New System.Drawing.Point(12, 12)
        Me.grbTarget.Name = "grbTarget"
        Me.grbTarget.Size = New System.Drawing.Size(298, 323)
        Me.grbTarget.TabIndex = 6
        Me.grbTarget.TabStop = False
        Me.grbTarget.Text = "Cílová tabulka"
        '
        'lstList
        '
        Me.lstList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstList.FormattingEnabled = True
        Me.lstList.ItemHeight = 32
        Me.lstList.Location = New System.Drawing.Point(14, 19)
        Me.lstList.Name = "lstList"
        Me.lstList.Size = New System.Drawing.Size(270, 290)
        Me.lstList.TabIndex = 6
        '
        'grbRel
        '
        Me.grbRel.Controls.Add(Me.lblOrderColumnDesc)
        Me.grbRel.Controls.Add(Me.lblShowColumnDesc)
        Me.grbRel.Controls.Add(Me.lblRelColumnDesc)
        Me.grbRel.Controls.Add(Me.lblRelTableDesc)
        Me.grbRel.Controls.Add(Me.cmbOrderColumn)
        Me.grbRel.Controls.Add(Me.lblOrderColumn)
        Me.grbRel.Controls.Add(Me.cmbShowColumn)
        Me.grbRel.Controls.Add(Me.lblShowColumn)
        Me.grbRel.Controls.Add(Me.cmbRelTable)
        Me.grbRel.Controls.Add(Me.lblRelTable)
        Me.grbRel.Controls.Add(Me.cmbRelColumn)
        Me.grbRel.Controls.Add(Me.lblRelColumn)
        Me.grbRel.Location = New System.Drawing.Point(316, 12)
        Me.grbRel.Name = "grbRel"
        Me.grbRel.Size = New System.Drawing.Size(298, 323)
        Me.grbRel.TabIndex = 7
        Me.grbRel.TabStop = False
        Me.grbRel.Text = "Propojená data"
        '
        'lblOrderColumnDesc
        '
        Me.lblOrderColumnDesc.AutoSize = True
        Me.lblOrderColumnDesc.Location = New System.Drawing.Point(15, 269)
        Me.lblOrderColumnDesc.Name = "lblOrderColumnDesc"
        Me.lblOrderColumnDesc.Size = New System.Drawing.Size(49, 13)
        Me.lblOrderColumnDesc.TabIndex = 15
        Me.lblOrderColumnDesc.Text = "Tabulka:"
        '
        'lblShowColumnDesc
        '
        Me.lblShowColumnDesc.AutoSize = True
        Me.lblShowColumnDesc.Location = New System.Drawing.Point(15, 200)
        Me.lblShowColumnDesc.Name = "lblShowColumnDesc"
        Me.lblShowColumnDesc.Size = New System.Drawing.Size(49, 13)
        Me.lblShowColumnDesc.TabIndex = 14
        Me.lblShowColumnDesc.Text = "Tabulka:"
        '
        'lblRelColumnDesc
        '
        Me.lblRelColumnDesc.AutoSize = True
        Me.lblRelColumnDesc.Location = New System.Drawing.Point(15, 132)
        Me.lblRelColumnDesc.Name = "lblRelColumnDesc"
        Me.lblRelColumnDesc.Size = New System.Drawing.Size(49, 13)
        Me.lblRelColumnDesc.TabIndex = 13
        Me.lblRelColumnDesc.Text = "Tabulka:"
        '
        'lblRelTableDesc
        '
        Me.lblRelTableDesc.AutoSize = True
        Me.lblRelTableDesc.Location = New System.Drawing.Point(15, 65)
        Me.lblRelTableDesc.Name = "lblRelTableDesc"
        Me.lblRelTableDesc.Size = New System.Drawing.Size(49, 13)
        Me.lblRelTableDesc.TabIndex = 12
        Me.lblRelTableDesc.Text = "Tabulka:"
        '
        'cmbOrderColumn
        '
        Me.cmbOrderColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOrderColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbOrderColumn.FormattingEnabled = True
        Me.cmbOrderColumn.Location = New System.Drawing.Point(14, 245)
        Me.cmbOrderColumn.Name = "cmbOrderColumn"
        Me.cmbOrderColumn.Size = New System.Drawing.Size(270, 21)
        Me.cmbOrderColumn.TabIndex = 11
        '
        'lblOrderColumn
        '
        Me.lblOrderColumn.AutoSize = True
        Me.lblOrderColumn.Location = New System.Drawing.Point(11, 229)
        Me.lblOrderColumn.Name = "lblOrderColumn"
        Me.lblOrderColumn.Size = New System.Drawing.Size(113, 13)
        Me.lblOrderColumn.TabIndex = 10
        Me.lblOrderColumn.Text = "Seřadit podle sloupce:"
        '
        'cmbShowColumn
        '
        Me.cmbShowColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbShowColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbShowColumn.FormattingEnabled = True
        Me.cmbShowColumn.Location = New System.Drawing.Point(14, 176)
        Me.cmbShowColumn.Name = "cmbShowColumn"
        Me.cmbShowColumn.Size = New System.Drawing.Size(270, 21)
        Me.cmbShowColumn.TabIndex = 9
        '
        'lblShowColumn
        '
        Me.lblShowColumn.AutoSize = True
        Me.lblShowColumn.Location = New System.Drawing.Point(11, 160)
        Me.lblShowColumn.Name = "lblShowColumn"
        Me.lblShowColumn.Size = New System.Drawing.Size(111, 13)
        Me.lblShowColumn.TabIndex = 8
        Me.lblShowColumn.Text = "Sloupec cílových dat:"
        '
        'cmbRelTable
        '
        Me.cmbRelTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRelTable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbRelTable.FormattingEnabled = True
        Me.cmbRelTable.Location = New System.Drawing.Point(14, 41)
        Me.cmbRelTable.Name = "cmbRelTable"
        Me.cmbRelTable.Size = New System.Drawing.Size(270, 21)
        Me.cmbRelTable.TabIndex = 6
        '
        'lblRelTable
        '
        Me.lblRelTable.AutoSize = True
        Me.lblRelTable.Location = New System.Drawing.Point(11, 22)
        Me.lblRelTable.Name = "lblRelTable"
        Me.lblRelTable.Size = New System.Drawing.Size(49, 13)
        Me.lblRelTable.TabIndex = 4
        Me.lblRelTable.Text = "Tabulka:"
        '
        'cmbRelColumn
        '
        Me.cmbRelColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRelColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbRelColumn.FormattingEnabled = True
        Me.cmbRelColumn.Location = New System.Drawing.Point(14, 108)
        Me.cmbRelColumn.Name = "cmbRelColumn"
        Me.cmbRelColumn.Size = New System.Drawing.Size(270, 21)
        Me.cmbRelColumn.TabIndex = 7
        '
        'lblRelColumn
        '
        Me.lblRelColumn.AutoSize = True
        Me.lblRelColumn.Location = New System.Drawing.Point(11, 92)
        Me.lblRelColumn.Name = "lblRelColumn"
        Me.lblRelColumn.Size = New System.Drawing.Size(88, 13)
        Me.lblRelColumn.TabIndex = 5
        Me.lblRelColumn.Text = "Relační sloupec:"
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
        'unEdFrmDataRelation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(626, 384)
        Me.Controls.Add(Me.grbTarget)
        Me.Controls.Add(Me.grbRel)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmDataRelation"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Datové vztahy (relace)"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.grbTarget.ResumeLayout(False)
        Me.grbRel.ResumeLayout(False)
        Me.grbRel.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents grbTarget As System.Windows.Forms.GroupBox
    Friend WithEvents grbRel As System.Windows.Forms.GroupBox
    Friend WithEvents cmbRelTable As System.Windows.Forms.ComboBox
    Friend WithEvents lblRelTable As System.Windows.Forms.Label
    Friend WithEvents cmbRelColumn As System.Windows.Forms.ComboBox
    Friend WithEvents lblRelColumn As System.Windows.Forms.Label
    Friend WithEvents cmbOrderColumn As System.Windows.Forms.ComboBox
    Friend WithEvents lblOrderColumn As System.Windows.Forms.Label
    Friend WithEvents cmbShowColumn As System.Windows.Forms.ComboBox
    Friend WithEvents lblShowColumn As System.Windows.Forms.Label
    Friend WithEvents lstList As System.Windows.Forms.ListBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblOrderColumnDesc As System.Windows.Forms.Label
    Friend WithEvents lblShowColumnDesc As System.Windows.Forms.Label
    Friend WithEvents lblRelColumnDesc As System.Windows.Forms.Label
    Friend WithEvents lblRelTableDesc As System.Windows.Forms.Label
End Class
