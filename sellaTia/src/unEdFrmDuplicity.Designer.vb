<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmDuplicity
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
        Me.gbTable = New System.Windows.Forms.GroupBox()
        Me.cbTable = New System.Windows.Forms.ComboBox()
        Me.rbDuplicityByLocation = New System.Windows.Forms.RadioButton()
        Me.rbDuplicityByAttribute = New System.Windows.Forms.RadioButton()
        Me.cbColumn = New System.Windows.Forms.ComboBox()
        Me.gbOption = New System.Windows.Forms.GroupBox()
        Me.gbColumn = New System.Windows.Forms.GroupBox()
        Me.chbDuplicityOnly = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.gbTable.SuspendLayout()
        Me.gbOption.SuspendLayout()
        Me.gbColumn.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(103, 217)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 19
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
        'gbTable
        '
        Me.gbTable.Controls.Add(Me.cbTable)
        Me.gbTable.Location = New System.Drawing.Point(12, 12)
        Me.gbTable.Name = "gbTable"
        Me.gbTable.Size = New System.Drawing.Size(237, 49)
        Me.gbTable.TabIndex = 20
        Me.gbTable.TabStop = False
        Me.gbTable.Text = "Zdrojová tabulka"
        '
        'cbTable
        '
        Me.cbTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbTable.FormattingEnabled = True
        Me.cbTable.Location = New System.Drawing.Point(6, 19)
        Me.cbTable.Name = "cbTable"
        Me.cbTable.Size = New System.Drawing.Size(222, 21)
        Me.cbTable.TabIndex = 8
        '
        'rbDuplicityByLocation
        '
        Me.rbDuplicityByLocation.AutoSize = True
        Me.rbDuplicityByLocation.Location = New System.Drawing.Point(6, 42)
        Me.rbDuplicityByLocation.Name = "rbDuplicityByLocation"
        Me.rbDuplicityByLocation.Size = New System.Drawing.Size(147, 17)
        Me.rbDuplicityByLocation.TabIndex = 21
        Me.rbDuplicityByLocation.Text = "pozice (poloha v prostoru)"
        Me.rbDuplicityByLocation.UseVisualStyleBackColor = True
        '
        'rbDuplicityByAttribute
        '
        Me.rbDuplicityByAttribute.AutoSize = True
        Me.rbDuplicityByAttribute.Checked = True
        Me.rbDuplicityByAttribute.Location = New System.Drawing.Point(6, 19)
        Me.rbDuplicityByAttribute.Name = "rbDuplicityByAttribute"
        Me.rbDuplicityByAttribute.Size = New System.Drawing.Size(91, 17)
        Me.rbDuplicityByAttribute.TabIndex = 22
        Me.rbDuplicityByAttribute.TabStop = True
        Me.rbDuplicityByAttribute.Text = "shody atributu"
        Me.rbDuplicityByAttribute.UseVisualStyleBackColor = True
        '
        'cbColumn
        '
        Me.cbColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbColumn.FormattingEnabled = True
        Me.cbColumn.Location = New System.Drawing.Point(6, 19)
        Me.cbColumn.Name = "cbColumn"
        Me.cbColumn.Size = New System.Drawing.Size(222, 21)
        Me.cbColumn.TabIndex = 23
        '
        'gbOption
        '
        Me.gbOption.Controls.Add(Me.rbDuplicityByAttribute)
        Me.gbOption.Controls.Add(Me.rbDuplicityByLocation)
        Me.gbOption.Location = New System.Drawing.Point(12, 67)
        Me.gbOption.Name = "gbOption"
        Me.gbOption.Size = New System.Drawing.Size(235, 66)
        Me.gbOption.TabIndex = 24
        Me.gbOption.TabStop = False
        Me.gbOption.Text = "Duplicity podle"
        '
        'gbColumn
        '
        Me.gbColumn.Controls.Add(Me.cbColumn)
        Me.gbColumn.Location = New System.Drawing.Point(12, 139)
        Me.gbColumn.Name = "gbColumn"
        Me.gbColumn.Size = New System.Drawing.Size(237, 49)
        Me.gbColumn.TabIndex = 25
        Me.gbColumn.TabStop = False
        Me.gbColumn.Text = "Zdrojový sloupec"
        '
        'chbDuplicityOnly
        '
        Me.chbDuplicityOnly.AutoSize = True
        Me.chbDuplicityOnly.Location = New System.Drawing.Point(12, 194)
        Me.chbDuplicityOnly.Name = "chbDuplicityOnly"
        Me.chbDuplicityOnly.Size = New System.Drawing.Size(179, 17)
        Me.chbDuplicityOnly.TabIndex = 26
        Me.chbDuplicityOnly.Text = "Vybrat jen duplicitu (ke smazání)"
        Me.chbDuplicityOnly.UseVisualStyleBackColor = True
        '
        'unEdFrmDuplicity
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(261, 258)
        Me.Controls.Add(Me.chbDuplicityOnly)
        Me.Controls.Add(Me.gbColumn)
        Me.Controls.Add(Me.gbOption)
        Me.Controls.Add(Me.gbTable)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmDuplicity"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Nalezení duplicit"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.gbTable.ResumeLayout(False)
        Me.gbOption.ResumeLayout(False)
        Me.gbOption.PerformLayout()
        Me.gbColumn.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents gbTable As System.Windows.Forms.GroupBox
    Friend WithEvents cbTable As System.Windows.Forms.ComboBox
    Friend WithEvents rbDuplicityByLocation As System.Windows.Forms.RadioButton
    Friend WithEvents rbDuplicityByAttribute As System.Windows.Forms.RadioButton
    Friend WithEvents cbColumn As System.Windows.Forms.ComboBox
    Friend WithEvents gbOption As System.Windows.Forms.GroupBox
    Friend WithEvents gbColumn As System.Windows.Forms.GroupBox
    Friend WithEvents chbDuplicityOnly As System.Windows.Forms.CheckBox
End Class
