Imports sellaTia.TypeLib

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmTableCopy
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
        Me.lstList = New System.Windows.Forms.ListBox()
        Me.lblSourceTable = New System.Windows.Forms.Label()
        Me.tbSourceTable = New System.Windows.Forms.TextBox()
        Me.lblTargetTable = New System.Windows.Forms.Label()
        Me.cbTargetTable = New System.Windows.Forms.ComboBox()
        Me.cbCopyData = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(432, 225)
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
        'lstList
        '
        Me.lstList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstList.FormattingEnabled = True
        Me.lstList.ItemHeight = 30
        Me.lstList.Location = New System.Drawing.Point(12, 12)
        Me.lstList.Name = "lstList"
        Me.lstList.Size = New System.Drawing.Size(321, 242)
        Me.lstList.TabIndex = 4
        '
        'lblSourceTable
        '
        Me.lblSourceTable.AutoSize = True
        Me.lblSourceTable.Location = New System.Drawing.Point(336, 12)
        Me.lblSourceTable.Name = "lblSourceTable"
        Me.lblSourceTable.Size = New System.Drawing.Size(90, 13)
        Me.lblSourceTable.TabIndex = 5
        Me.lblSourceTable.Text = "Zdrojová tabulka:"
        '
        'tbSourceTable
        '
        Me.tbSourceTable.Location = New System.Drawing.Point(339, 28)
        Me.tbSourceTable.Name = "tbSourceTable"
        Me.tbSourceTable.ReadOnly = True
        Me.tbSourceTable.Size = New System.Drawing.Size(238, 20)
        Me.tbSourceTable.TabIndex = 6
        '
        'lblTargetTable
        '
        Me.lblTargetTable.AutoSize = True
        Me.lblTargetTable.Location = New System.Drawing.Point(336, 54)
        Me.lblTargetTable.Name = "lblTargetTable"
        Me.lblTargetTable.Size = New System.Drawing.Size(79, 13)
        Me.lblTargetTable.TabIndex = 7
        Me.lblTargetTable.Text = "Cílová tabulka:"
        '
        'cbTargetTable
        '
        Me.cbTargetTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTargetTable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbTargetTable.FormattingEnabled = True
        Me.cbTargetTable.Location = New System.Drawing.Point(339, 70)
        Me.cbTargetTable.Name = "cbTargetTable"
        Me.cbTargetTable.Size = New System.Drawing.Size(238, 21)
        Me.cbTargetTable.TabIndex = 8
        '
        'cbCopyData
        '
        Me.cbCopyData.AutoSize = True
        Me.cbCopyData.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbCopyData.Location = New System.Drawing.Point(339, 97)
        Me.cbCopyData.Name = "cbCopyData"
        Me.cbCopyData.Size = New System.Drawing.Size(100, 17)
        Me.cbCopyData.TabIndex = 9
        Me.cbCopyData.Text = "Zkopírovat data"
        Me.cbCopyData.UseVisualStyleBackColor = True
        '
        'unEdFrmTableCopy
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(592, 266)
        Me.Controls.Add(Me.cbCopyData)
        Me.Controls.Add(Me.cbTargetTable)
        Me.Controls.Add(Me.lblTargetTable)
        Me.Controls.Add(Me.tbSourceTable)
        Me.Controls.Add(Me.lblSourceTable)
        Me.Controls.Add(Me.lstList)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmTableCopy"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Zkopírovat výběry z tabulek"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lstList As System.Windows.Forms.ListBox
    Friend WithEvents lblSourceTable As System.Windows.Forms.Label
    Friend WithEvents tbSourceTable As System.Windows.Forms.TextBox
    Friend WithEvents lblTargetTable As System.Windows.Forms.Label
    Friend WithEvents cbTargetTable As System.Windows.Forms.ComboBox
    Friend WithEvents cbCopyData As System.Windows.Forms.CheckBox
End Class
