<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmSubTypeEdit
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
    Me.lstList = New System.Windows.Forms.ListBox()
    Me.gbSubType = New System.Windows.Forms.GroupBox()
    Me.cmdStyle = New System.Windows.Forms.Button()
    Me.txtShowColumn = New System.Windows.Forms.TextBox()
    Me.lblRelColumn = New System.Windows.Forms.Label()
    Me.lblShowColumn = New System.Windows.Forms.Label()
    Me.txtRelColumn = New System.Windows.Forms.TextBox()
    Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
    Me.ctxNew = New System.Windows.Forms.ToolStripMenuItem()
    Me.ctxDelete = New System.Windows.Forms.ToolStripMenuItem()
    Me.TableLayoutPanel1.SuspendLayout()
    Me.gbSubType.SuspendLayout()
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
    Me.TableLayoutPanel1.Location = New System.Drawing.Point(167, 385)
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
    'lstList
    '
    Me.lstList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.lstList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
    Me.lstList.FormattingEnabled = True
    Me.lstList.ItemHeight = 35
    Me.lstList.Location = New System.Drawing.Point(12, 12)
    Me.lstList.Name = "lstList"
    Me.lstList.Size = New System.Drawing.Size(302, 282)
    Me.lstList.TabIndex = 17
    '
    'gbSubType
    '
    Me.gbSubType.Controls.Add(Me.cmdStyle)
    Me.gbSubType.Controls.Add(Me.txtShowColumn)
    Me.gbSubType.Controls.Add(Me.lblRelColumn)
    Me.gbSubType.Controls.Add(Me.lblShowColumn)
    Me.gbSubType.Controls.Add(Me.txtRelColumn)
    Me.gbSubType.Location = New System.Drawing.Point(12, 300)
    Me.gbSubType.Name = "gbSubType"
    Me.gbSubType.Size = New System.Drawing.Size(302, 75)
    Me.gbSubType.TabIndex = 22
    Me.gbSubType.TabStop = False
    Me.gbSubType.Text = "Hodnoty sub-typu"
    '
    'cmdStyle
    '
    Me.cmdStyle.Anchor = System.Windows.Forms.AnchorStyles.None
    Me.cmdStyle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.cmdStyle.Location = New System.Drawing.Point(186, 16)
    Me.cmdStyle.Name = "cmdStyle"
    Me.cmdStyle.Size = New System.Drawing.Size(107, 23)
    Me.cmdStyle.TabIndex = 26
    Me.cmdStyle.Text = "Úprava stylu"
    '
    'txtShowColumn
    '
    Me.txtShowColumn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.txtShowColumn.Location = New System.Drawing.Point(114, 45)
    Me.txtShowColumn.Name = "txtShowColumn"
    Me.txtShowColumn.ReadOnly = True
    Me.txtShowColumn.Size = New System.Drawing.Size(180, 20)
    Me.txtShowColumn.TabIndex = 25
    '
    'lblRelColumn
    '
    Me.lblRelColumn.AutoSize = True
    Me.lblRelColumn.Location = New System.Drawing.Point(7, 21)
    Me.lblRelColumn.Name = "lblRelColumn"
    Me.lblRelColumn.Size = New System.Drawing.Size(90, 13)
    Me.lblRelColumn.TabIndex = 22
    Me.lblRelColumn.Text = "Relační hodnota:"
    '
    'lblShowColumn
    '
    Me.lblShowColumn.AutoSize = True
    Me.lblShowColumn.Location = New System.Drawing.Point(7, 47)
    Me.lblShowColumn.Name = "lblShowColumn"
    Me.lblShowColumn.Size = New System.Drawing.Size(101, 13)
    Me.lblShowColumn.TabIndex = 24
    Me.lblShowColumn.Text = "Hodnota zobrazení:"
    '
    'txtRelColumn
    '
    Me.txtRelColumn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.txtRelColumn.Location = New System.Drawing.Point(114, 19)
    Me.txtRelColumn.Name = "txtRelColumn"
    Me.txtRelColumn.ReadOnly = True
    Me.txtRelColumn.Size = New System.Drawing.Size(66, 20)
    Me.txtRelColumn.TabIndex = 23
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
    'unEdFrmSubTypeEdit
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.cmdCancel
    Me.ClientSize = New System.Drawing.Size(325, 426)
    Me.Controls.Add(Me.gbSubType)
    Me.Controls.Add(Me.lstList)
    Me.Controls.Add(Me.TableLayoutPanel1)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "unEdFrmSubTypeEdit"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Editace sub-typů"
    Me.TableLayoutPanel1.ResumeLayout(False)
    Me.gbSubType.ResumeLayout(False)
    Me.gbSubType.PerformLayout()
    Me.ContextMenuStrip1.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents cmdApply As System.Windows.Forms.Button
  Friend WithEvents cmdCancel As System.Windows.Forms.Button
  Friend WithEvents lstList As System.Windows.Forms.ListBox
  Friend WithEvents gbSubType As System.Windows.Forms.GroupBox
  Friend WithEvents txtShowColumn As System.Windows.Forms.TextBox
  Friend WithEvents lblRelColumn As System.Windows.Forms.Label
  Friend WithEvents lblShowColumn As System.Windows.Forms.Label
  Friend WithEvents txtRelColumn As System.Windows.Forms.TextBox
  Friend WithEvents cmdStyle As System.Windows.Forms.Button
  Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
  Friend WithEvents ctxNew As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ctxDelete As System.Windows.Forms.ToolStripMenuItem
End Class
