<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmJoin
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
        Me.gbJoinSettings = New System.Windows.Forms.GroupBox()
        Me.rbJoinByAttribute = New System.Windows.Forms.RadioButton()
        Me.rbJoinByLocation = New System.Windows.Forms.RadioButton()
        Me.gbTargetTable = New System.Windows.Forms.GroupBox()
        Me.cbTargetTable = New System.Windows.Forms.ComboBox()
        Me.cbTargetJoinColumn = New System.Windows.Forms.ComboBox()
        Me.lblTargetJoinColumn = New System.Windows.Forms.Label()
        Me.lblTargetFillColumn = New System.Windows.Forms.Label()
        Me.cbTargetFillColumn = New System.Windows.Forms.ComboBox()
        Me.chbTargetJoinUnEdID = New System.Windows.Forms.CheckBox()
        Me.gbConnectedTable = New System.Windows.Forms.GroupBox()
        Me.lblConnectedFillColumn = New System.Windows.Forms.Label()
        Me.cbConnectedFillColumn = New System.Windows.Forms.ComboBox()
        Me.lblConnectedJoinColumn = New System.Windows.Forms.Label()
        Me.cbConnectedJoinColumn = New System.Windows.Forms.ComboBox()
        Me.cbConnectedTable = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.gbJoinSettings.SuspendLayout()
        Me.gbTargetTable.SuspendLayout()
        Me.gbConnectedTable.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbJoinSettings
        '
        Me.gbJoinSettings.Controls.Add(Me.rbJoinByAttribute)
        Me.gbJoinSettings.Controls.Add(Me.rbJoinByLocation)
        Me.gbJoinSettings.Location = New System.Drawing.Point(12, 12)
        Me.gbJoinSettings.Name = "gbJoinSettings"
        Me.gbJoinSettings.Size = New System.Drawing.Size(235, 66)
        Me.gbJoinSettings.TabIndex = 25
        Me.gbJoinSettings.TabStop = False
        Me.gbJoinSettings.Text = "Propojení podle"
        '
        'rbJoinByAttribute
        '
        Me.rbJoinByAttribute.AutoSize = True
        Me.rbJoinByAttribute.Checked = true
        Me.rbJoinByAttribute.Location = New System.Drawing.Point(6, 19)
        Me.rbJoinByAttribute.Name = "rbJoinByAttribute"
        Me.rbJoinByAttribute.Size = New System.Drawing.Size(91, 17)
        Me.rbJoinByAttribute.TabIndex = 22
        Me.rbJoinByAttribute.TabStop = true
        Me.rbJoinByAttribute.Text = "shody atributu"
        Me.rbJoinByAttribute.UseVisualStyleBackColor = true
        '
        'rbJoinByLocation
        '
        Me.rbJoinByLocation.AutoSize = True
        Me.rbJoinByLocation.Location = New System.Drawing.Point(6, 42)
        Me.rbJoinByLocation.Name = "rbJoinByLocation"
        Me.rbJoinByLocation.Size = New System.Drawing.Size(147, 17)
        Me.rbJoinByLocation.TabIndex = 21
        Me.rbJoinByLocation.Text = "pozice (poloha v prostoru)"
        Me.rbJoinByLocation.UseVisualStyleBackColor = True
        '
        'gbTargetTable
        '
        Me.gbTargetTable.Controls.Add(Me.chbTargetJoinUnEdID)
        Me.gbTargetTable.Controls.Add(Me.lblTargetFillColumn)
        Me.gbTargetTable.Controls.Add(Me.cbTargetFillColumn)
        Me.gbTargetTable.Controls.Add(Me.lblTargetJoinColumn)
        Me.gbTargetTable.Controls.Add(Me.cbTargetJoinColumn)
        Me.gbTargetTable.Controls.Add(Me.cbTargetTable)
        Me.gbTargetTable.Location = New System.Drawing.Point(12, 84)
        Me.gbTargetTable.Name = "gbTargetTable"
        Me.gbTargetTable.Size = New System.Drawing.Size(237, 151)
        Me.gbTargetTable.TabIndex = 26
        Me.gbTargetTable.TabStop = False
        Me.gbTargetTable.Text = "Cílová tabulka"
        '
        'cbTargetTable
        '
        Me.cbTargetTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTargetTable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbTargetTable.FormattingEnabled = True
        Me.cbTargetTable.Location = New System.Drawing.Point(6, 19)
        Me.cbTargetTable.Name = "cbTargetTable"
        Me.cbTargetTable.Size = New System.Drawing.Size(222, 21)
        Me.cbTargetTable.TabIndex = 8
        '
        'cbTargetJoinColumn
        '
        Me.cbTargetJoinColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTargetJoinColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbTargetJoinColumn.FormattingEnabled = True
        Me.cbTargetJoinColumn.Location = New System.Drawing.Point(6, 59)
        Me.cbTargetJoinColumn.Name = "cbTargetJoinColumn"
        Me.cbTargetJoinColumn.Size = New System.Drawing.Size(222, 21)
        Me.cbTargetJoinColumn.TabIndex = 24
        '
        'lblTargetJoinColumn
        '
        Me.lblTargetJoinColumn.AutoSize = True
        Me.lblTargetJoinColumn.Location = New System.Drawing.Point(6, 43)
        Me.lblTargetJoinColumn.Name = "lblTargetJoinColumn"
        Me.lblTargetJoinColumn.Size = New System.Drawing.Size(97, 13)
        Me.lblTargetJoinColumn.TabIndex = 25
        Me.lblTargetJoinColumn.Text = "Propojovací atribut"
        '
        'lblTargetFillColumn
        '
        Me.lblTargetFillColumn.AutoSize = True
        Me.lblTargetFillColumn.Location = New System.Drawing.Point(6, 83)
        Me.lblTargetFillColumn.Name = "lblTargetFillColumn"
        Me.lblTargetFillColumn.Size = New System.Drawing.Size(122, 13)
        Me.lblTargetFillColumn.TabIndex = 27
        Me.lblTargetFillColumn.Text = "Cílový atribut k vyplnění"
        '
        'cbTargetFillColumn
        '
        Me.cbTargetFillColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTargetFillColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbTargetFillColumn.FormattingEnabled = True
        Me.cbTargetFillColumn.Location = New System.Drawing.Point(6, 99)
        Me.cbTargetFillColumn.Name = "cbTargetFillColumn"
        Me.cbTargetFillColumn.Size = New System.Drawing.Size(222, 21)
        Me.cbTargetFillColumn.TabIndex = 26
        '
        'chbTargetJoinUnEdID
        '
        Me.chbTargetJoinUnEdID.AutoSize = True
        Me.chbTargetJoinUnEdID.Location = New System.Drawing.Point(9, 126)
        Me.chbTargetJoinUnEdID.Name = "chbTargetJoinUnEdID"
        Me.chbTargetJoinUnEdID.Size = New System.Drawing.Size(182, 17)
        Me.chbTargetJoinUnEdID.TabIndex = 28
        Me.chbTargetJoinUnEdID.Text = "Vyplnit atribut UNEDID propojení"
        Me.chbTargetJoinUnEdID.UseVisualStyleBackColor = True
        '
        'gbConnectedTable
        '
        Me.gbConnectedTable.Controls.Add(Me.lblConnectedFillColumn)
        Me.gbConnectedTable.Controls.Add(Me.cbConnectedFillColumn)
        Me.gbConnectedTable.Controls.Add(Me.lblConnectedJoinColumn)
        Me.gbConnectedTable.Controls.Add(Me.cbConnectedJoinColumn)
        Me.gbConnectedTable.Controls.Add(Me.cbConnectedTable)
        Me.gbConnectedTable.Location = New System.Drawing.Point(10, 241)
        Me.gbConnectedTable.Name = "gbConnectedTable"
        Me.gbConnectedTable.Size = New System.Drawing.Size(237, 130)
        Me.gbConnectedTable.TabIndex = 29
        Me.gbConnectedTable.TabStop = False
        Me.gbConnectedTable.Text = "Propojovaná tabulka"
        '
        'lblConnectedFillColumn
        '
        Me.lblConnectedFillColumn.AutoSize = True
        Me.lblConnectedFillColumn.Location = New System.Drawing.Point(6, 83)
        Me.lblConnectedFillColumn.Name = "lblConnectedFillColumn"
        Me.lblConnectedFillColumn.Size = New System.Drawing.Size(80, 13)
        Me.lblConnectedFillColumn.TabIndex = 27
        Me.lblConnectedFillColumn.Text = "Zdrojový atribut"
        '
        'cbConnectedFillColumn
        '
        Me.cbConnectedFillColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbConnectedFillColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbConnectedFillColumn.FormattingEnabled = True
        Me.cbConnectedFillColumn.Location = New System.Drawing.Point(6, 99)
        Me.cbConnectedFillColumn.Name = "cbConnectedFillColumn"
        Me.cbConnectedFillColumn.Size = New System.Drawing.Size(222, 21)
        Me.cbConnectedFillColumn.TabIndex = 26
        '
        'lblConnectedJoinColumn
        '
        Me.lblConnectedJoinColumn.AutoSize = True
        Me.lblConnectedJoinColumn.Location = New System.Drawing.Point(6, 43)
        Me.lblConnectedJoinColumn.Name = "lblConnectedJoinColumn"
        Me.lblConnectedJoinColumn.Size = New System.Drawing.Size(97, 13)
        Me.lblConnectedJoinColumn.TabIndex = 25
        Me.lblConnectedJoinColumn.Text = "Propojovací atribut"
        '
        'cbConnectedJoinColumn
        '
        Me.cbConnectedJoinColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbConnectedJoinColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbConnectedJoinColumn.FormattingEnabled = True
        Me.cbConnectedJoinColumn.Location = New System.Drawing.Point(6, 59)
        Me.cbConnectedJoinColumn.Name = "cbConnectedJoinColumn"
        Me.cbConnectedJoinColumn.Size = New System.Drawing.Size(222, 21)
        Me.cbConnectedJoinColumn.TabIndex = 24
        '
        'cbConnectedTable
        '
        Me.cbConnectedTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbConnectedTable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbConnectedTable.FormattingEnabled = True
        Me.cbConnectedTable.Location = New System.Drawing.Point(6, 19)
        Me.cbConnectedTable.Name = "cbConnectedTable"
        Me.cbConnectedTable.Size = New System.Drawing.Size(222, 21)
        Me.cbConnectedTable.TabIndex = 8
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmdApply, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdCancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(100, 382)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 30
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
        'unEdFrmJoin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(258, 423)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.gbConnectedTable)
        Me.Controls.Add(Me.gbTargetTable)
        Me.Controls.Add(Me.gbJoinSettings)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "unEdFrmJoin"
        Me.ShowInTaskbar = false
        Me.Text = "Propojení tabulek"
        Me.gbJoinSettings.ResumeLayout(false)
        Me.gbJoinSettings.PerformLayout
        Me.gbTargetTable.ResumeLayout(false)
        Me.gbTargetTable.PerformLayout
        Me.gbConnectedTable.ResumeLayout(false)
        Me.gbConnectedTable.PerformLayout
        Me.TableLayoutPanel1.ResumeLayout(false)
        Me.ResumeLayout(false)

End Sub

    Friend WithEvents gbJoinSettings As System.Windows.Forms.GroupBox
    Friend WithEvents rbJoinByAttribute As System.Windows.Forms.RadioButton
    Friend WithEvents rbJoinByLocation As System.Windows.Forms.RadioButton
    Friend WithEvents gbTargetTable As System.Windows.Forms.GroupBox
    Friend WithEvents cbTargetTable As System.Windows.Forms.ComboBox
    Friend WithEvents lblTargetJoinColumn As System.Windows.Forms.Label
    Friend WithEvents cbTargetJoinColumn As System.Windows.Forms.ComboBox
    Friend WithEvents lblTargetFillColumn As System.Windows.Forms.Label
    Friend WithEvents cbTargetFillColumn As System.Windows.Forms.ComboBox
    Friend WithEvents chbTargetJoinUnEdID As CheckBox
    Friend WithEvents gbConnectedTable As GroupBox
    Friend WithEvents lblConnectedFillColumn As Label
    Friend WithEvents cbConnectedFillColumn As ComboBox
    Friend WithEvents lblConnectedJoinColumn As Label
    Friend WithEvents cbConnectedJoinColumn As ComboBox
    Friend WithEvents cbConnectedTable As ComboBox
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents cmdApply As Button
    Friend WithEvents cmdCancel As Button
End Class
