<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdImportTXT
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

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.gbxDelimer = New System.Windows.Forms.GroupBox
        Me.rbnDelimSpace = New System.Windows.Forms.RadioButton
        Me.rbnDelimOther = New System.Windows.Forms.RadioButton
        Me.rbnDelimComa = New System.Windows.Forms.RadioButton
        Me.rbnDelimSemiColon = New System.Windows.Forms.RadioButton
        Me.rbnDelimTab = New System.Windows.Forms.RadioButton
        Me.txtDelimOther = New System.Windows.Forms.TextBox
        Me.gbxData = New System.Windows.Forms.GroupBox
        Me.cmbText = New System.Windows.Forms.ComboBox
        Me.lblText = New System.Windows.Forms.Label
        Me.chkFirstLine = New System.Windows.Forms.CheckBox
        Me.lblDataPreview = New System.Windows.Forms.Label
        Me.gridDataPreview = New System.Windows.Forms.DataGridView
        Me.gbSpecificDataFormat = New System.Windows.Forms.GroupBox
        Me.cbTopologySurveyData = New System.Windows.Forms.ComboBox
        Me.chbTopologySurveyData = New System.Windows.Forms.CheckBox
        Me.TableLayoutPanel1.SuspendLayout()
        Me.gbxDelimer.SuspendLayout()
        Me.gbxData.SuspendLayout()
        CType(Me.gridDataPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbSpecificDataFormat.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(277, 372)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'gbxDelimer
        '
        Me.gbxDelimer.Controls.Add(Me.rbnDelimSpace)
        Me.gbxDelimer.Controls.Add(Me.rbnDelimOther)
        Me.gbxDelimer.Controls.Add(Me.rbnDelimComa)
        Me.gbxDelimer.Controls.Add(Me.rbnDelimSemiColon)
        Me.gbxDelimer.Controls.Add(Me.rbnDelimTab)
        Me.gbxDelimer.Controls.Add(Me.txtDelimOther)
        Me.gbxDelimer.Location = New System.Drawing.Point(12, 12)
        Me.gbxDelimer.Name = "gbxDelimer"
        Me.gbxDelimer.Size = New System.Drawing.Size(191, 96)
        Me.gbxDelimer.TabIndex = 1
        Me.gbxDelimer.TabStop = False
        Me.gbxDelimer.Text = "Select appropriate column delimiter"
        '
        'rbnDelimSpace
        '
        Me.rbnDelimSpace.AutoSize = True
        Me.rbnDelimSpace.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.rbnDelimSpace.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbnDelimSpace.Location = New System.Drawing.Point(101, 20)
        Me.rbnDelimSpace.Name = "rbnDelimSpace"
        Me.rbnDelimSpace.Size = New System.Drawing.Size(55, 17)
        Me.rbnDelimSpace.TabIndex = 10
        Me.rbnDelimSpace.TabStop = True
        Me.rbnDelimSpace.Text = "Space"
        Me.rbnDelimSpace.UseVisualStyleBackColor = True
        '
        'rbnDelimOther
        '
        Me.rbnDelimOther.AutoSize = True
        Me.rbnDelimOther.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.rbnDelimOther.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbnDelimOther.Location = New System.Drawing.Point(101, 41)
        Me.rbnDelimOther.Name = "rbnDelimOther"
        Me.rbnDelimOther.Size = New System.Drawing.Size(50, 17)
        Me.rbnDelimOther.TabIndex = 9
        Me.rbnDelimOther.TabStop = True
        Me.rbnDelimOther.Text = "Other"
        Me.rbnDelimOther.UseVisualStyleBackColor = True
        '
        'rbnDelimComa
        '
        Me.rbnDelimComa.AutoSize = True
        Me.rbnDelimComa.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.rbnDelimComa.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbnDelimComa.Location = New System.Drawing.Point(15, 64)
        Me.rbnDelimComa.Name = "rbnDelimComa"
        Me.rbnDelimComa.Size = New System.Drawing.Size(59, 17)
        Me.rbnDelimComa.TabIndex = 8
        Me.rbnDelimComa.TabStop = True
        Me.rbnDelimComa.Text = "Comma"
        Me.rbnDelimComa.UseVisualStyleBackColor = True
        '
        'rbnDelimSemiColon
        '
        Me.rbnDelimSemiColon.AutoSize = True
        Me.rbnDelimSemiColon.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.rbnDelimSemiColon.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbnDelimSemiColon.Location = New System.Drawing.Point(15, 41)
        Me.rbnDelimSemiColon.Name = "rbnDelimSemiColon"
        Me.rbnDelimSemiColon.Size = New System.Drawing.Size(73, 17)
        Me.rbnDelimSemiColon.TabIndex = 7
        Me.rbnDelimSemiColon.TabStop = True
        Me.rbnDelimSemiColon.Text = "Semicolon"
        Me.rbnDelimSemiColon.UseVisualStyleBackColor = True
        '
        'rbnDelimTab
        '
        Me.rbnDelimTab.AutoSize = True
        Me.rbnDelimTab.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.rbnDelimTab.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbnDelimTab.Location = New System.Drawing.Point(15, 20)
        Me.rbnDelimTab.Name = "rbnDelimTab"
        Me.rbnDelimTab.Size = New System.Drawing.Size(43, 17)
        Me.rbnDelimTab.TabIndex = 6
        Me.rbnDelimTab.TabStop = True
        Me.rbnDelimTab.Text = "Tab"
        Me.rbnDelimTab.UseVisualStyleBackColor = True
        '
        'txtDelimOther
        '
        Me.txtDelimOther.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDelimOther.Location = New System.Drawing.Point(101, 66)
        Me.txtDelimOther.Name = "txtDelimOther"
        Me.txtDelimOther.Size = New System.Drawing.Size(54, 20)
        Me.txtDelimOther.TabIndex = 5
        Me.txtDelimOther.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'gbxData
        '
        Me.gbxData.Controls.Add(Me.cmbText)
        Me.gbxData.Controls.Add(Me.lblText)
        Me.gbxData.Controls.Add(Me.chkFirstLine)
        Me.gbxData.Location = New System.Drawing.Point(209, 12)
        Me.gbxData.Name = "gbxData"
        Me.gbxData.Size = New System.Drawing.Size(214, 96)
        Me.gbxData.TabIndex = 2
        Me.gbxData.TabStop = False
        Me.gbxData.Text = "Data organisation"
        '
        'cmbText
        '
        Me.cmbText.BackColor = System.Drawing.SystemColors.Window
        Me.cmbText.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbText.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbText.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmbText.FormattingEnabled = True
        Me.cmbText.Location = New System.Drawing.Point(132, 41)
        Me.cmbText.Name = "cmbText"
        Me.cmbText.Size = New System.Drawing.Size(63, 21)
        Me.cmbText.TabIndex = 2
        '
        'lblText
        '
        Me.lblText.AutoSize = True
        Me.lblText.Location = New System.Drawing.Point(12, 45)
        Me.lblText.Name = "lblText"
        Me.lblText.Size = New System.Drawing.Size(70, 13)
        Me.lblText.TabIndex = 1
        Me.lblText.Text = "Text qualifier:"
        '
        'chkFirstLine
        '
        Me.chkFirstLine.AutoSize = True
        Me.chkFirstLine.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkFirstLine.Location = New System.Drawing.Point(15, 21)
        Me.chkFirstLine.Name = "chkFirstLine"
        Me.chkFirstLine.Size = New System.Drawing.Size(180, 17)
        Me.chkFirstLine.TabIndex = 0
        Me.chkFirstLine.Text = "First line consist of column names"
        Me.chkFirstLine.UseVisualStyleBackColor = True
        '
        'lblDataPreview
        '
        Me.lblDataPreview.AutoSize = True
        Me.lblDataPreview.Location = New System.Drawing.Point(9, 171)
        Me.lblDataPreview.Name = "lblDataPreview"
        Me.lblDataPreview.Size = New System.Drawing.Size(73, 13)
        Me.lblDataPreview.TabIndex = 3
        Me.lblDataPreview.Text = "Data preview:"
        '
        'gridDataPreview
        '
        Me.gridDataPreview.AllowUserToAddRows = False
        Me.gridDataPreview.AllowUserToDeleteRows = False
        Me.gridDataPreview.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.gridDataPreview.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridDataPreview.ColumnHeadersVisible = False
        Me.gridDataPreview.Location = New System.Drawing.Point(12, 187)
        Me.gridDataPreview.Name = "gridDataPreview"
        Me.gridDataPreview.ReadOnly = True
        Me.gridDataPreview.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.gridDataPreview.Size = New System.Drawing.Size(411, 169)
        Me.gridDataPreview.TabIndex = 4
        '
        'gbSpecificDataFormat
        '
        Me.gbSpecificDataFormat.Controls.Add(Me.cbTopologySurveyData)
        Me.gbSpecificDataFormat.Controls.Add(Me.chbTopologySurveyData)
        Me.gbSpecificDataFormat.Location = New System.Drawing.Point(12, 114)
        Me.gbSpecificDataFormat.Name = "gbSpecificDataFormat"
        Me.gbSpecificDataFormat.Size = New System.Drawing.Size(408, 54)
        Me.gbSpecificDataFormat.TabIndex = 5
        Me.gbSpecificDataFormat.TabStop = False
        Me.gbSpecificDataFormat.Text = "Specific data format"
        '
        'cbTopologySurveyData
        '
        Me.cbTopologySurveyData.BackColor = System.Drawing.SystemColors.Window
        Me.cbTopologySurveyData.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTopologySurveyData.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbTopologySurveyData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cbTopologySurveyData.FormattingEnabled = True
        Me.cbTopologySurveyData.Location = New System.Drawing.Point(212, 21)
        Me.cbTopologySurveyData.Name = "cbTopologySurveyData"
        Me.cbTopologySurveyData.Size = New System.Drawing.Size(179, 21)
        Me.cbTopologySurveyData.TabIndex = 2
        '
        'chbTopologySurveyData
        '
        Me.chbTopologySurveyData.AutoSize = True
        Me.chbTopologySurveyData.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chbTopologySurveyData.Location = New System.Drawing.Point(15, 21)
        Me.chbTopologySurveyData.Name = "chbTopologySurveyData"
        Me.chbTopologySurveyData.Size = New System.Drawing.Size(128, 17)
        Me.chbTopologySurveyData.TabIndex = 0
        Me.chbTopologySurveyData.Text = "Topology survey data:"
        Me.chbTopologySurveyData.UseVisualStyleBackColor = True
        '
        'unEdImportTXT
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(435, 413)
        Me.Controls.Add(Me.gbSpecificDataFormat)
        Me.Controls.Add(Me.gridDataPreview)
        Me.Controls.Add(Me.lblDataPreview)
        Me.Controls.Add(Me.gbxData)
        Me.Controls.Add(Me.gbxDelimer)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdImportTXT"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "unEdImportTXT"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.gbxDelimer.ResumeLayout(False)
        Me.gbxDelimer.PerformLayout()
        Me.gbxData.ResumeLayout(False)
        Me.gbxData.PerformLayout()
        CType(Me.gridDataPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbSpecificDataFormat.ResumeLayout(False)
        Me.gbSpecificDataFormat.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents gbxDelimer As System.Windows.Forms.GroupBox
    Friend WithEvents txtDelimOther As System.Windows.Forms.TextBox
    Friend WithEvents gbxData As System.Windows.Forms.GroupBox
    Friend WithEvents lblText As System.Windows.Forms.Label
    Friend WithEvents chkFirstLine As System.Windows.Forms.CheckBox
    Friend WithEvents rbnDelimSemiColon As System.Windows.Forms.RadioButton
    Friend WithEvents rbnDelimTab As System.Windows.Forms.RadioButton
    Friend WithEvents cmbText As System.Windows.Forms.ComboBox
    Friend WithEvents rbnDelimSpace As System.Windows.Forms.RadioButton
    Friend WithEvents rbnDelimOther As System.Windows.Forms.RadioButton
    Friend WithEvents rbnDelimComa As System.Windows.Forms.RadioButton
    Friend WithEvents lblDataPreview As System.Windows.Forms.Label
    Friend WithEvents gridDataPreview As System.Windows.Forms.DataGridView
    Friend WithEvents gbSpecificDataFormat As System.Windows.Forms.GroupBox
    Friend WithEvents cbTopologySurveyData As System.Windows.Forms.ComboBox
    Friend WithEvents chbTopologySurveyData As System.Windows.Forms.CheckBox
End Class
