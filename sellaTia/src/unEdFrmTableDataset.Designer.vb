<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmTableDataset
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
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lblTableGraphicType = New System.Windows.Forms.Label()
        Me.cbTableGraphicType = New System.Windows.Forms.ComboBox()
        Me.lblTableName = New System.Windows.Forms.Label()
        Me.tbTableName = New System.Windows.Forms.TextBox()
        Me.gbTable = New System.Windows.Forms.GroupBox()
        Me.tbTableDescription = New System.Windows.Forms.TextBox()
        Me.lblTableDescription = New System.Windows.Forms.Label()
        Me.lblTableDataset = New System.Windows.Forms.Label()
        Me.cbTableDataset = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.gbTable.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 49.38272!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.61728!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmdCancel, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdOK, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(194, 141)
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
        'cmdOK
        '
        Me.cmdOK.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.Location = New System.Drawing.Point(3, 3)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(67, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK"
        '
        'lblTableGraphicType
        '
        Me.lblTableGraphicType.AutoSize = True
        Me.lblTableGraphicType.Location = New System.Drawing.Point(6, 43)
        Me.lblTableGraphicType.Name = "lblTableGraphicType"
        Me.lblTableGraphicType.Size = New System.Drawing.Size(66, 13)
        Me.lblTableGraphicType.TabIndex = 24
        Me.lblTableGraphicType.Text = "Grafický typ:"
        '
        'cbTableGraphicType
        '
        Me.cbTableGraphicType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTableGraphicType.FormattingEnabled = True
        Me.cbTableGraphicType.Location = New System.Drawing.Point(140, 40)
        Me.cbTableGraphicType.Name = "cbTableGraphicType"
        Me.cbTableGraphicType.Size = New System.Drawing.Size(187, 21)
        Me.cbTableGraphicType.TabIndex = 23
        '
        'lblTableName
        '
        Me.lblTableName.AutoSize = True
        Me.lblTableName.Location = New System.Drawing.Point(6, 16)
        Me.lblTableName.Name = "lblTableName"
        Me.lblTableName.Size = New System.Drawing.Size(41, 13)
        Me.lblTableName.TabIndex = 22
        Me.lblTableName.Text = "Název:"
        '
        'tbTableName
        '
        Me.tbTableName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbTableName.Location = New System.Drawing.Point(140, 14)
        Me.tbTableName.Name = "tbTableName"
        Me.tbTableName.Size = New System.Drawing.Size(187, 20)
        Me.tbTableName.TabIndex = 21
        '
        'gbTable
        '
        Me.gbTable.Controls.Add(Me.tbTableDescription)
        Me.gbTable.Controls.Add(Me.lblTableDescription)
        Me.gbTable.Controls.Add(Me.lblTableDataset)
        Me.gbTable.Controls.Add(Me.cbTableDataset)
        Me.gbTable.Controls.Add(Me.lblTableGraphicType)
        Me.gbTable.Controls.Add(Me.tbTableName)
        Me.gbTable.Controls.Add(Me.lblTableName)
        Me.gbTable.Controls.Add(Me.cbTableGraphicType)
        Me.gbTable.Location = New System.Drawing.Point(12, 12)
        Me.gbTable.Name = "gbTable"
        Me.gbTable.Size = New System.Drawing.Size(333, 121)
        Me.gbTable.TabIndex = 25
        Me.gbTable.TabStop = False
        '
        'tbTableDescription
        '
        Me.tbTableDescription.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbTableDescription.Location = New System.Drawing.Point(90, 94)
        Me.tbTableDescription.Name = "tbTableDescription"
        Me.tbTableDescription.Size = New System.Drawing.Size(237, 20)
        Me.tbTableDescription.TabIndex = 28
        '
        'lblTableDescription
        '
        Me.lblTableDescription.AutoSize = True
        Me.lblTableDescription.Location = New System.Drawing.Point(6, 96)
        Me.lblTableDescription.Name = "lblTableDescription"
        Me.lblTableDescription.Size = New System.Drawing.Size(36, 13)
        Me.lblTableDescription.TabIndex = 29
        Me.lblTableDescription.Text = "Popis:"
        '
        'lblTableDataset
        '
        Me.lblTableDataset.AutoSize = True
        Me.lblTableDataset.Location = New System.Drawing.Point(6, 70)
        Me.lblTableDataset.Name = "lblTableDataset"
        Me.lblTableDataset.Size = New System.Drawing.Size(47, 13)
        Me.lblTableDataset.TabIndex = 25
        Me.lblTableDataset.Text = "Dataset:"
        '
        'cbTableDataset
        '
        Me.cbTableDataset.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTableDataset.FormattingEnabled = True
        Me.cbTableDataset.Location = New System.Drawing.Point(140, 67)
        Me.cbTableDataset.Name = "cbTableDataset"
        Me.cbTableDataset.Size = New System.Drawing.Size(187, 21)
        Me.cbTableDataset.TabIndex = 24
        '
        'unEdFrmTableDataset
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(354, 182)
        Me.Controls.Add(Me.gbTable)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmTableDataset"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "unEdFrmNewTable"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.gbTable.ResumeLayout(False)
        Me.gbTable.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lblTableGraphicType As System.Windows.Forms.Label
    Friend WithEvents cbTableGraphicType As System.Windows.Forms.ComboBox
    Friend WithEvents lblTableName As System.Windows.Forms.Label
    Friend WithEvents tbTableName As System.Windows.Forms.TextBox
    Friend WithEvents gbTable As System.Windows.Forms.GroupBox
    Friend WithEvents cbTableDataset As System.Windows.Forms.ComboBox
    Friend WithEvents lblTableDataset As System.Windows.Forms.Label
    Friend WithEvents tbTableDescription As System.Windows.Forms.TextBox
    Friend WithEvents lblTableDescription As System.Windows.Forms.Label
End Class
