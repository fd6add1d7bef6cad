<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmMultiEdit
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
        Me.chkSelectedOnly = New System.Windows.Forms.CheckBox()
        Me.grbValue = New System.Windows.Forms.GroupBox()
        Me.cmbValue = New System.Windows.Forms.ComboBox()
        Me.btnTransfer = New System.Windows.Forms.Button()
        Me.lblValue = New System.Windows.Forms.Label()
        Me.lblColumn = New System.Windows.Forms.Label()
        Me.txtValue = New System.Windows.Forms.TextBox()
        Me.lstDef = New System.Windows.Forms.ListBox()
        Me.cmbColumn = New System.Windows.Forms.ComboBox()
        Me.cmbTable = New System.Windows.Forms.ComboBox()
        Me.lblTable = New System.Windows.Forms.Label()
        Me.cbSystemTablesOnly = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.grbValue.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(157, 359)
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
        'chkSelectedOnly
        '
        Me.chkSelectedOnly.AutoSize = True
        Me.chkSelectedOnly.Checked = True
        Me.chkSelectedOnly.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSelectedOnly.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkSelectedOnly.Location = New System.Drawing.Point(12, 301)
        Me.chkSelectedOnly.Name = "chkSelectedOnly"
        Me.chkSelectedOnly.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSelectedOnly.Size = New System.Drawing.Size(171, 17)
        Me.chkSelectedOnly.TabIndex = 8
        Me.chkSelectedOnly.Text = "Vyplnit pouze vybrané záznamy"
        Me.chkSelectedOnly.UseVisualStyleBackColor = True
        '
        'grbValue
        '
        Me.grbValue.Controls.Add(Me.cmbValue)
        Me.grbValue.Controls.Add(Me.btnTransfer)
        Me.grbValue.Controls.Add(Me.lblValue)
        Me.grbValue.Controls.Add(Me.lblColumn)
        Me.grbValue.Controls.Add(Me.txtValue)
        Me.grbValue.Controls.Add(Me.lstDef)
        Me.grbValue.Controls.Add(Me.cmbColumn)
        Me.grbValue.Location = New System.Drawing.Point(12, 33)
        Me.grbValue.Name = "grbValue"
        Me.grbValue.Size = New System.Drawing.Size(292, 260)
        Me.grbValue.TabIndex = 12
        Me.grbValue.TabStop = False
        Me.grbValue.Text = "Specifikace hodnot"
        '
        'cmbValue
        '
        Me.cmbValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbValue.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbValue.FormattingEnabled = True
        Me.cmbValue.Location = New System.Drawing.Point(66, 55)
        Me.cmbValue.Name = "cmbValue"
        Me.cmbValue.Size = New System.Drawing.Size(190, 21)
        Me.cmbValue.TabIndex = 23
        '
        'btnTransfer
        '
        Me.btnTransfer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTransfer.Font = New System.Drawing.Font("Symbol", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.btnTransfer.Location = New System.Drawing.Point(134, 70)
        Me.btnTransfer.Name = "btnTransfer"
        Me.btnTransfer.Size = New System.Drawing.Size(28, 26)
        Me.btnTransfer.TabIndex = 22
        Me.btnTransfer.Text = "ß"
        Me.btnTransfer.UseVisualStyleBackColor = True
        '
        'lblValue
        '
        Me.lblValue.AutoSize = True
        Me.lblValue.Location = New System.Drawing.Point(9, 46)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Size = New System.Drawing.Size(51, 13)
        Me.lblValue.TabIndex = 21
        Me.lblValue.Text = "Hodnota:"
        '
        'lblColumn
        '
        Me.lblColumn.AutoSize = True
        Me.lblColumn.Location = New System.Drawing.Point(9, 20)
        Me.lblColumn.Name = "lblColumn"
        Me.lblColumn.Size = New System.Drawing.Size(49, 13)
        Me.lblColumn.TabIndex = 20
        Me.lblColumn.Text = "Sloupec:"
        '
        'txtValue
        '
        Me.txtValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtValue.Location = New System.Drawing.Point(90, 44)
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Size = New System.Drawing.Size(190, 20)
        Me.txtValue.TabIndex = 18
        '
        'lstDef
        '
        Me.lstDef.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstDef.FormattingEnabled = True
        Me.lstDef.Location = New System.Drawing.Point(12, 102)
        Me.lstDef.Name = "lstDef"
        Me.lstDef.Size = New System.Drawing.Size(268, 145)
        Me.lstDef.TabIndex = 14
        '
        'cmbColumn
        '
        Me.cmbColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbColumn.FormattingEnabled = True
        Me.cmbColumn.Location = New System.Drawing.Point(90, 17)
        Me.cmbColumn.Name = "cmbColumn"
        Me.cmbColumn.Size = New System.Drawing.Size(190, 21)
        Me.cmbColumn.TabIndex = 3
        '
        'cmbTable
        '
        Me.cmbTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbTable.FormattingEnabled = True
        Me.cmbTable.Location = New System.Drawing.Point(102, 6)
        Me.cmbTable.Name = "cmbTable"
        Me.cmbTable.Size = New System.Drawing.Size(190, 21)
        Me.cmbTable.TabIndex = 11
        '
        'lblTable
        '
        Me.lblTable.AutoSize = True
        Me.lblTable.Location = New System.Drawing.Point(21, 9)
        Me.lblTable.Name = "lblTable"
        Me.lblTable.Size = New System.Drawing.Size(49, 13)
        Me.lblTable.TabIndex = 10
        Me.lblTable.Text = "Tabulka:"
        '
        'cbSystemTablesOnly
        '
        Me.cbSystemTablesOnly.AutoSize = True
        Me.cbSystemTablesOnly.Checked = True
        Me.cbSystemTablesOnly.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSystemTablesOnly.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbSystemTablesOnly.Location = New System.Drawing.Point(12, 324)
        Me.cbSystemTablesOnly.Name = "cbSystemTablesOnly"
        Me.cbSystemTablesOnly.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbSystemTablesOnly.Size = New System.Drawing.Size(188, 17)
        Me.cbSystemTablesOnly.TabIndex = 13
        Me.cbSystemTablesOnly.Text = "Používat pouze systémové tabulky"
        Me.cbSystemTablesOnly.UseVisualStyleBackColor = True
        '
        'unEdFrmMultiEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(315, 400)
        Me.Controls.Add(Me.cbSystemTablesOnly)
        Me.Controls.Add(Me.grbValue)
        Me.Controls.Add(Me.cmbTable)
        Me.Controls.Add(Me.lblTable)
        Me.Controls.Add(Me.chkSelectedOnly)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmMultiEdit"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Hromadné vyplnění dat"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.grbValue.ResumeLayout(False)
        Me.grbValue.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents chkSelectedOnly As System.Windows.Forms.CheckBox
    Friend WithEvents grbValue As System.Windows.Forms.GroupBox
    Friend WithEvents btnTransfer As System.Windows.Forms.Button
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend WithEvents lblColumn As System.Windows.Forms.Label
    Friend WithEvents txtValue As System.Windows.Forms.TextBox
    Friend WithEvents lstDef As System.Windows.Forms.ListBox
    Friend WithEvents cmbColumn As System.Windows.Forms.ComboBox
    Friend WithEvents cmbTable As System.Windows.Forms.ComboBox
    Friend WithEvents lblTable As System.Windows.Forms.Label
    Friend WithEvents cmbValue As System.Windows.Forms.ComboBox
    Friend WithEvents cbSystemTablesOnly As System.Windows.Forms.CheckBox
End Class
