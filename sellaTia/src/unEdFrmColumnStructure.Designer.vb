<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmColumnStructure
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
        Me.grbOrigColumn = New System.Windows.Forms.GroupBox()
        Me.txtOrigDefaultValue = New System.Windows.Forms.TextBox()
        Me.lblOrigDefaultValue = New System.Windows.Forms.Label()
        Me.chkOrigAuto = New System.Windows.Forms.CheckBox()
        Me.chkOrigUnique = New System.Windows.Forms.CheckBox()
        Me.txtOrigMaxLength = New System.Windows.Forms.TextBox()
        Me.lblOrigMaxLength = New System.Windows.Forms.Label()
        Me.cmbOrigDataType = New System.Windows.Forms.ComboBox()
        Me.lblOrigDataType = New System.Windows.Forms.Label()
        Me.txtOrigCaption = New System.Windows.Forms.TextBox()
        Me.lblOrigCaption = New System.Windows.Forms.Label()
        Me.txtOrigName = New System.Windows.Forms.TextBox()
        Me.lblOrigName = New System.Windows.Forms.Label()
        Me.grbAdjColumn = New System.Windows.Forms.GroupBox()
        Me.txtAdjDefaultValue = New System.Windows.Forms.TextBox()
        Me.lblAdjDefaultValue = New System.Windows.Forms.Label()
        Me.chkAdjAuto = New System.Windows.Forms.CheckBox()
        Me.chkAdjUnique = New System.Windows.Forms.CheckBox()
        Me.txtAdjMaxLength = New System.Windows.Forms.TextBox()
        Me.lblAdjMaxLength = New System.Windows.Forms.Label()
        Me.cmbAdjDataType = New System.Windows.Forms.ComboBox()
        Me.lblAdjDataType = New System.Windows.Forms.Label()
        Me.txtAdjCaption = New System.Windows.Forms.TextBox()
        Me.lblAdjCaption = New System.Windows.Forms.Label()
        Me.txtAdjName = New System.Windows.Forms.TextBox()
        Me.lblAdjName = New System.Windows.Forms.Label()
        Me.txtOrigDecimals = New System.Windows.Forms.TextBox()
        Me.lblOrigDecimals = New System.Windows.Forms.Label()
        Me.txtAdjDecimals = New System.Windows.Forms.TextBox()
        Me.lblAdjDecimals = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.grbOrigColumn.SuspendLayout()
        Me.grbAdjColumn.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(366, 203)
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
        Me.cmdApply.Text = "OK"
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
        'grbOrigColumn
        '
        Me.grbOrigColumn.Controls.Add(Me.txtOrigDecimals)
        Me.grbOrigColumn.Controls.Add(Me.lblOrigDecimals)
        Me.grbOrigColumn.Controls.Add(Me.txtOrigDefaultValue)
        Me.grbOrigColumn.Controls.Add(Me.lblOrigDefaultValue)
        Me.grbOrigColumn.Controls.Add(Me.chkOrigAuto)
        Me.grbOrigColumn.Controls.Add(Me.chkOrigUnique)
        Me.grbOrigColumn.Controls.Add(Me.txtOrigMaxLength)
        Me.grbOrigColumn.Controls.Add(Me.lblOrigMaxLength)
        Me.grbOrigColumn.Controls.Add(Me.cmbOrigDataType)
        Me.grbOrigColumn.Controls.Add(Me.lblOrigDataType)
        Me.grbOrigColumn.Controls.Add(Me.txtOrigCaption)
        Me.grbOrigColumn.Controls.Add(Me.lblOrigCaption)
        Me.grbOrigColumn.Controls.Add(Me.txtOrigName)
        Me.grbOrigColumn.Controls.Add(Me.lblOrigName)
        Me.grbOrigColumn.Location = New System.Drawing.Point(12, 12)
        Me.grbOrigColumn.Name = "grbOrigColumn"
        Me.grbOrigColumn.Size = New System.Drawing.Size(247, 182)
        Me.grbOrigColumn.TabIndex = 1
        Me.grbOrigColumn.TabStop = False
        Me.grbOrigColumn.Text = "Původní definice sloupce"
        '
        'txtOrigDefaultValue
        '
        Me.txtOrigDefaultValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtOrigDefaultValue.Enabled = False
        Me.txtOrigDefaultValue.Location = New System.Drawing.Point(86, 150)
        Me.txtOrigDefaultValue.Name = "txtOrigDefaultValue"
        Me.txtOrigDefaultValue.Size = New System.Drawing.Size(150, 20)
        Me.txtOrigDefaultValue.TabIndex = 13
        '
        'lblOrigDefaultValue
        '
        Me.lblOrigDefaultValue.AutoSize = True
        Me.lblOrigDefaultValue.Location = New System.Drawing.Point(11, 153)
        Me.lblOrigDefaultValue.Name = "lblOrigDefaultValue"
        Me.lblOrigDefaultValue.Size = New System.Drawing.Size(51, 13)
        Me.lblOrigDefaultValue.TabIndex = 12
        Me.lblOrigDefaultValue.Text = "Hodnota:"
        '
        'chkOrigAuto
        '
        Me.chkOrigAuto.AutoSize = True
        Me.chkOrigAuto.Enabled = False
        Me.chkOrigAuto.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkOrigAuto.Location = New System.Drawing.Point(86, 209)
        Me.chkOrigAuto.Name = "chkOrigAuto"
        Me.chkOrigAuto.Size = New System.Drawing.Size(94, 17)
        Me.chkOrigAuto.TabIndex = 11
        Me.chkOrigAuto.Text = "Auto increment"
        Me.chkOrigAuto.UseVisualStyleBackColor = True
        '
        'chkOrigUnique
        '
        Me.chkOrigUnique.AutoSize = True
        Me.chkOrigUnique.Enabled = False
        Me.chkOrigUnique.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkOrigUnique.Location = New System.Drawing.Point(86, 186)
        Me.chkOrigUnique.Name = "chkOrigUnique"
        Me.chkOrigUnique.Size = New System.Drawing.Size(57, 17)
        Me.chkOrigUnique.TabIndex = 10
        Me.chkOrigUnique.Text = "Unique"
        Me.chkOrigUnique.UseVisualStyleBackColor = True
        '
        'txtOrigMaxLength
        '
        Me.txtOrigMaxLength.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtOrigMaxLength.Enabled = False
        Me.txtOrigMaxLength.Location = New System.Drawing.Point(176, 98)
        Me.txtOrigMaxLength.Name = "txtOrigMaxLength"
        Me.txtOrigMaxLength.Size = New System.Drawing.Size(60, 20)
        Me.txtOrigMaxLength.TabIndex = 9
        '
        'lblOrigMaxLength
        '
        Me.lblOrigMaxLength.AutoSize = True
        Me.lblOrigMaxLength.Location = New System.Drawing.Point(11, 101)
        Me.lblOrigMaxLength.Name = "lblOrigMaxLength"
        Me.lblOrigMaxLength.Size = New System.Drawing.Size(62, 13)
        Me.lblOrigMaxLength.TabIndex = 8
        Me.lblOrigMaxLength.Text = "Max. délka:"
        '
        'cmbOrigDataType
        '
        Me.cmbOrigDataType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOrigDataType.Enabled = False
        Me.cmbOrigDataType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbOrigDataType.FormattingEnabled = True
        Me.cmbOrigDataType.Location = New System.Drawing.Point(86, 71)
        Me.cmbOrigDataType.Name = "cmbOrigDataType"
        Me.cmbOrigDataType.Size = New System.Drawing.Size(150, 21)
        Me.cmbOrigDataType.TabIndex = 7
        '
        'lblOrigDataType
        '
        Me.lblOrigDataType.AutoSize = True
        Me.lblOrigDataType.Location = New System.Drawing.Point(11, 74)
        Me.lblOrigDataType.Name = "lblOrigDataType"
        Me.lblOrigDataType.Size = New System.Drawing.Size(61, 13)
        Me.lblOrigDataType.TabIndex = 4
        Me.lblOrigDataType.Text = "Datový typ:"
        '
        'txtOrigCaption
        '
        Me.txtOrigCaption.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtOrigCaption.Enabled = False
        Me.txtOrigCaption.Location = New System.Drawing.Point(86, 45)
        Me.txtOrigCaption.Name = "txtOrigCaption"
        Me.txtOrigCaption.Size = New System.Drawing.Size(150, 20)
        Me.txtOrigCaption.TabIndex = 3
        '
        'lblOrigCaption
        '
        Me.lblOrigCaption.AutoSize = True
        Me.lblOrigCaption.Location = New System.Drawing.Point(11, 48)
        Me.lblOrigCaption.Name = "lblOrigCaption"
        Me.lblOrigCaption.Size = New System.Drawing.Size(48, 13)
        Me.lblOrigCaption.TabIndex = 2
        Me.lblOrigCaption.Text = "Popiska:"
        '
        'txtOrigName
        '
        Me.txtOrigName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtOrigName.Enabled = False
        Me.txtOrigName.Location = New System.Drawing.Point(86, 19)
        Me.txtOrigName.Name = "txtOrigName"
        Me.txtOrigName.Size = New System.Drawing.Size(150, 20)
        Me.txtOrigName.TabIndex = 1
        '
        'lblOrigName
        '
        Me.lblOrigName.AutoSize = True
        Me.lblOrigName.Location = New System.Drawing.Point(11, 22)
        Me.lblOrigName.Name = "lblOrigName"
        Me.lblOrigName.Size = New System.Drawing.Size(41, 13)
        Me.lblOrigName.TabIndex = 0
        Me.lblOrigName.Text = "Jméno:"
        '
        'grbAdjColumn
        '
        Me.grbAdjColumn.Controls.Add(Me.txtAdjDecimals)
        Me.grbAdjColumn.Controls.Add(Me.lblAdjDecimals)
        Me.grbAdjColumn.Controls.Add(Me.txtAdjDefaultValue)
        Me.grbAdjColumn.Controls.Add(Me.lblAdjDefaultValue)
        Me.grbAdjColumn.Controls.Add(Me.chkAdjAuto)
        Me.grbAdjColumn.Controls.Add(Me.chkAdjUnique)
        Me.grbAdjColumn.Controls.Add(Me.txtAdjMaxLength)
        Me.grbAdjColumn.Controls.Add(Me.lblAdjMaxLength)
        Me.grbAdjColumn.Controls.Add(Me.cmbAdjDataType)
        Me.grbAdjColumn.Controls.Add(Me.lblAdjDataType)
        Me.grbAdjColumn.Controls.Add(Me.txtAdjCaption)
        Me.grbAdjColumn.Controls.Add(Me.lblAdjCaption)
        Me.grbAdjColumn.Controls.Add(Me.txtAdjName)
        Me.grbAdjColumn.Controls.Add(Me.lblAdjName)
        Me.grbAdjColumn.Location = New System.Drawing.Point(265, 12)
        Me.grbAdjColumn.Name = "grbAdjColumn"
        Me.grbAdjColumn.Size = New System.Drawing.Size(247, 182)
        Me.grbAdjColumn.TabIndex = 2
        Me.grbAdjColumn.TabStop = False
        Me.grbAdjColumn.Text = "Upravená definice sloupce:"
        '
        'txtAdjDefaultValue
        '
        Me.txtAdjDefaultValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAdjDefaultValue.Location = New System.Drawing.Point(86, 150)
        Me.txtAdjDefaultValue.Name = "txtAdjDefaultValue"
        Me.txtAdjDefaultValue.Size = New System.Drawing.Size(150, 20)
        Me.txtAdjDefaultValue.TabIndex = 13
        '
        'lblAdjDefaultValue
        '
        Me.lblAdjDefaultValue.AutoSize = True
        Me.lblAdjDefaultValue.Location = New System.Drawing.Point(11, 153)
        Me.lblAdjDefaultValue.Name = "lblAdjDefaultValue"
        Me.lblAdjDefaultValue.Size = New System.Drawing.Size(51, 13)
        Me.lblAdjDefaultValue.TabIndex = 12
        Me.lblAdjDefaultValue.Text = "Hodnota:"
        '
        'chkAdjAuto
        '
        Me.chkAdjAuto.AutoSize = True
        Me.chkAdjAuto.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkAdjAuto.Location = New System.Drawing.Point(86, 209)
        Me.chkAdjAuto.Name = "chkAdjAuto"
        Me.chkAdjAuto.Size = New System.Drawing.Size(94, 17)
        Me.chkAdjAuto.TabIndex = 11
        Me.chkAdjAuto.Text = "Auto increment"
        Me.chkAdjAuto.UseVisualStyleBackColor = True
        '
        'chkAdjUnique
        '
        Me.chkAdjUnique.AutoSize = True
        Me.chkAdjUnique.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkAdjUnique.Location = New System.Drawing.Point(86, 186)
        Me.chkAdjUnique.Name = "chkAdjUnique"
        Me.chkAdjUnique.Size = New System.Drawing.Size(57, 17)
        Me.chkAdjUnique.TabIndex = 10
        Me.chkAdjUnique.Text = "Unique"
        Me.chkAdjUnique.UseVisualStyleBackColor = True
        '
        'txtAdjMaxLength
        '
        Me.txtAdjMaxLength.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAdjMaxLength.Location = New System.Drawing.Point(176, 98)
        Me.txtAdjMaxLength.Name = "txtAdjMaxLength"
        Me.txtAdjMaxLength.Size = New System.Drawing.Size(60, 20)
        Me.txtAdjMaxLength.TabIndex = 9
        '
        'lblAdjMaxLength
        '
        Me.lblAdjMaxLength.AutoSize = True
        Me.lblAdjMaxLength.Location = New System.Drawing.Point(11, 101)
        Me.lblAdjMaxLength.Name = "lblAdjMaxLength"
        Me.lblAdjMaxLength.Size = New System.Drawing.Size(62, 13)
        Me.lblAdjMaxLength.TabIndex = 8
        Me.lblAdjMaxLength.Text = "Max. délka:"
        '
        'cmbAdjDataType
        '
        Me.cmbAdjDataType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAdjDataType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbAdjDataType.FormattingEnabled = True
        Me.cmbAdjDataType.Location = New System.Drawing.Point(86, 71)
        Me.cmbAdjDataType.Name = "cmbAdjDataType"
        Me.cmbAdjDataType.Size = New System.Drawing.Size(150, 21)
        Me.cmbAdjDataType.TabIndex = 7
        '
        'lblAdjDataType
        '
        Me.lblAdjDataType.AutoSize = True
        Me.lblAdjDataType.Location = New System.Drawing.Point(11, 74)
        Me.lblAdjDataType.Name = "lblAdjDataType"
        Me.lblAdjDataType.Size = New System.Drawing.Size(61, 13)
        Me.lblAdjDataType.TabIndex = 4
        Me.lblAdjDataType.Text = "Datový typ:"
        '
        'txtAdjCaption
        '
        Me.txtAdjCaption.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAdjCaption.Location = New System.Drawing.Point(86, 45)
        Me.txtAdjCaption.Name = "txtAdjCaption"
        Me.txtAdjCaption.Size = New System.Drawing.Size(150, 20)
        Me.txtAdjCaption.TabIndex = 3
        '
        'lblAdjCaption
        '
        Me.lblAdjCaption.AutoSize = True
        Me.lblAdjCaption.Location = New System.Drawing.Point(11, 48)
        Me.lblAdjCaption.Name = "lblAdjCaption"
        Me.lblAdjCaption.Size = New System.Drawing.Size(48, 13)
        Me.lblAdjCaption.TabIndex = 2
        Me.lblAdjCaption.Text = "Popiska:"
        '
        'txtAdjName
        '
        Me.txtAdjName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAdjName.Location = New System.Drawing.Point(86, 19)
        Me.txtAdjName.Name = "txtAdjName"
        Me.txtAdjName.Size = New System.Drawing.Size(150, 20)
        Me.txtAdjName.TabIndex = 1
        '
        'lblAdjName
        '
        Me.lblAdjName.AutoSize = True
        Me.lblAdjName.Location = New System.Drawing.Point(11, 22)
        Me.lblAdjName.Name = "lblAdjName"
        Me.lblAdjName.Size = New System.Drawing.Size(41, 13)
        Me.lblAdjName.TabIndex = 0
        Me.lblAdjName.Text = "Jméno:"
        '
        'txtOrigDecimals
        '
        Me.txtOrigDecimals.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtOrigDecimals.Enabled = False
        Me.txtOrigDecimals.Location = New System.Drawing.Point(176, 124)
        Me.txtOrigDecimals.Name = "txtOrigDecimals"
        Me.txtOrigDecimals.Size = New System.Drawing.Size(60, 20)
        Me.txtOrigDecimals.TabIndex = 15
        '
        'lblOrigDecimals
        '
        Me.lblOrigDecimals.AutoSize = True
        Me.lblOrigDecimals.Location = New System.Drawing.Point(11, 127)
        Me.lblOrigDecimals.Name = "lblOrigDecimals"
        Me.lblOrigDecimals.Size = New System.Drawing.Size(53, 13)
        Me.lblOrigDecimals.TabIndex = 14
        Me.lblOrigDecimals.Text = "Decimals:"
        '
        'txtAdjDecimals
        '
        Me.txtAdjDecimals.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAdjDecimals.Location = New System.Drawing.Point(176, 124)
        Me.txtAdjDecimals.Name = "txtAdjDecimals"
        Me.txtAdjDecimals.Size = New System.Drawing.Size(60, 20)
        Me.txtAdjDecimals.TabIndex = 15
        '
        'lblAdjDecimals
        '
        Me.lblAdjDecimals.AutoSize = True
        Me.lblAdjDecimals.Location = New System.Drawing.Point(11, 127)
        Me.lblAdjDecimals.Name = "lblAdjDecimals"
        Me.lblAdjDecimals.Size = New System.Drawing.Size(124, 13)
        Me.lblAdjDecimals.TabIndex = 14
        Me.lblAdjDecimals.Text = "Počet desetinných čísel:"
        '
        'unEdFrmColumnStructure
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(524, 244)
        Me.Controls.Add(Me.grbAdjColumn)
        Me.Controls.Add(Me.grbOrigColumn)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmColumnStructure"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Změna atributů sloupce"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.grbOrigColumn.ResumeLayout(False)
        Me.grbOrigColumn.PerformLayout()
        Me.grbAdjColumn.ResumeLayout(False)
        Me.grbAdjColumn.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents grbOrigColumn As System.Windows.Forms.GroupBox
    Friend WithEvents txtOrigName As System.Windows.Forms.TextBox
    Friend WithEvents lblOrigName As System.Windows.Forms.Label
    Friend WithEvents lblOrigDataType As System.Windows.Forms.Label
    Friend WithEvents txtOrigCaption As System.Windows.Forms.TextBox
    Friend WithEvents lblOrigCaption As System.Windows.Forms.Label
    Friend WithEvents cmbOrigDataType As System.Windows.Forms.ComboBox
    Friend WithEvents chkOrigUnique As System.Windows.Forms.CheckBox
    Friend WithEvents txtOrigMaxLength As System.Windows.Forms.TextBox
    Friend WithEvents lblOrigMaxLength As System.Windows.Forms.Label
    Friend WithEvents chkOrigAuto As System.Windows.Forms.CheckBox
    Friend WithEvents grbAdjColumn As System.Windows.Forms.GroupBox
    Friend WithEvents chkAdjAuto As System.Windows.Forms.CheckBox
    Friend WithEvents chkAdjUnique As System.Windows.Forms.CheckBox
    Friend WithEvents txtAdjMaxLength As System.Windows.Forms.TextBox
    Friend WithEvents lblAdjMaxLength As System.Windows.Forms.Label
    Friend WithEvents cmbAdjDataType As System.Windows.Forms.ComboBox
    Friend WithEvents lblAdjDataType As System.Windows.Forms.Label
    Friend WithEvents txtAdjCaption As System.Windows.Forms.TextBox
    Friend WithEvents lblAdjCaption As System.Windows.Forms.Label
    Friend WithEvents txtAdjName As System.Windows.Forms.TextBox
    Friend WithEvents lblAdjName As System.Windows.Forms.Label
    Friend WithEvents txtOrigDefaultValue As System.Windows.Forms.TextBox
    Friend WithEvents lblOrigDefaultValue As System.Windows.Forms.Label
    Friend WithEvents txtAdjDefaultValue As System.Windows.Forms.TextBox
    Friend WithEvents lblAdjDefaultValue As System.Windows.Forms.Label
    Friend WithEvents txtOrigDecimals As System.Windows.Forms.TextBox
    Friend WithEvents lblOrigDecimals As System.Windows.Forms.Label
    Friend WithEvents txtAdjDecimals As System.Windows.Forms.TextBox
    Friend WithEvents lblAdjDecimals As System.Windows.Forms.Label
End Class
