<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmLayoutEdit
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.cmdApply = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.grbLayout = New System.Windows.Forms.GroupBox
        Me.lblLayoutGrid = New System.Windows.Forms.Label
        Me.cmbLayoutGrid = New System.Windows.Forms.ComboBox
        Me.lblLayoutType = New System.Windows.Forms.Label
        Me.cmbLayoutType = New System.Windows.Forms.ComboBox
        Me.lblLayoutName = New System.Windows.Forms.Label
        Me.txtLayoutName = New System.Windows.Forms.TextBox
        Me.grbPage = New System.Windows.Forms.GroupBox
        Me.chkPageLandscape = New System.Windows.Forms.CheckBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtPageHeight = New System.Windows.Forms.TextBox
        Me.lblPageSize = New System.Windows.Forms.Label
        Me.txtPageWidth = New System.Windows.Forms.TextBox
        Me.lblPageName = New System.Windows.Forms.Label
        Me.txtPageName = New System.Windows.Forms.TextBox
        Me.grbMargins = New System.Windows.Forms.GroupBox
        Me.chkMarginsShow = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtMarginsRight = New System.Windows.Forms.TextBox
        Me.txtMarginsLeft = New System.Windows.Forms.TextBox
        Me.txtMarginsBottom = New System.Windows.Forms.TextBox
        Me.txtMarginsTop = New System.Windows.Forms.TextBox
        Me.grbFoldingMark = New System.Windows.Forms.GroupBox
        Me.chkFoldingMarkShow = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtFoldingMarkHeight = New System.Windows.Forms.TextBox
        Me.lblFoldingMark = New System.Windows.Forms.Label
        Me.txtFoldingMarkWidth = New System.Windows.Forms.TextBox
        Me.cmdPage = New System.Windows.Forms.Button
        Me.grbPrinterPage = New System.Windows.Forms.GroupBox
        Me.cbPrinters = New System.Windows.Forms.ComboBox
        Me.TableLayoutPanel1.SuspendLayout()
        Me.grbLayout.SuspendLayout()
        Me.grbPage.SuspendLayout()
        Me.grbMargins.SuspendLayout()
        Me.grbFoldingMark.SuspendLayout()
        Me.grbPrinterPage.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(233, 336)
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
        'grbLayout
        '
        Me.grbLayout.Controls.Add(Me.lblLayoutGrid)
        Me.grbLayout.Controls.Add(Me.cmbLayoutGrid)
        Me.grbLayout.Controls.Add(Me.lblLayoutType)
        Me.grbLayout.Controls.Add(Me.cmbLayoutType)
        Me.grbLayout.Controls.Add(Me.lblLayoutName)
        Me.grbLayout.Controls.Add(Me.txtLayoutName)
        Me.grbLayout.Location = New System.Drawing.Point(12, 3)
        Me.grbLayout.Name = "grbLayout"
        Me.grbLayout.Size = New System.Drawing.Size(368, 102)
        Me.grbLayout.TabIndex = 1
        Me.grbLayout.TabStop = False
        '
        'lblLayoutGrid
        '
        Me.lblLayoutGrid.AutoSize = True
        Me.lblLayoutGrid.Location = New System.Drawing.Point(14, 70)
        Me.lblLayoutGrid.Name = "lblLayoutGrid"
        Me.lblLayoutGrid.Size = New System.Drawing.Size(52, 13)
        Me.lblLayoutGrid.TabIndex = 22
        Me.lblLayoutGrid.Text = "Klad listů:"
        '
        'cmbLayoutGrid
        '
        Me.cmbLayoutGrid.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLayoutGrid.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbLayoutGrid.FormattingEnabled = True
        Me.cmbLayoutGrid.Location = New System.Drawing.Point(90, 67)
        Me.cmbLayoutGrid.Name = "cmbLayoutGrid"
        Me.cmbLayoutGrid.Size = New System.Drawing.Size(261, 21)
        Me.cmbLayoutGrid.TabIndex = 21
        '
        'lblLayoutType
        '
        Me.lblLayoutType.AutoSize = True
        Me.lblLayoutType.Location = New System.Drawing.Point(13, 43)
        Me.lblLayoutType.Name = "lblLayoutType"
        Me.lblLayoutType.Size = New System.Drawing.Size(28, 13)
        Me.lblLayoutType.TabIndex = 20
        Me.lblLayoutType.Text = "Typ:"
        '
        'cmbLayoutType
        '
        Me.cmbLayoutType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLayoutType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbLayoutType.FormattingEnabled = True
        Me.cmbLayoutType.Location = New System.Drawing.Point(90, 40)
        Me.cmbLayoutType.Name = "cmbLayoutType"
        Me.cmbLayoutType.Size = New System.Drawing.Size(261, 21)
        Me.cmbLayoutType.TabIndex = 19
        '
        'lblLayoutName
        '
        Me.lblLayoutName.AutoSize = True
        Me.lblLayoutName.Location = New System.Drawing.Point(13, 16)
        Me.lblLayoutName.Name = "lblLayoutName"
        Me.lblLayoutName.Size = New System.Drawing.Size(41, 13)
        Me.lblLayoutName.TabIndex = 18
        Me.lblLayoutName.Text = "Název:"
        '
        'txtLayoutName
        '
        Me.txtLayoutName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLayoutName.Location = New System.Drawing.Point(90, 14)
        Me.txtLayoutName.Name = "txtLayoutName"
        Me.txtLayoutName.Size = New System.Drawing.Size(261, 20)
        Me.txtLayoutName.TabIndex = 17
        '
        'grbPage
        '
        Me.grbPage.Controls.Add(Me.chkPageLandscape)
        Me.grbPage.Controls.Add(Me.Label4)
        Me.grbPage.Controls.Add(Me.Label3)
        Me.grbPage.Controls.Add(Me.txtPageHeight)
        Me.grbPage.Controls.Add(Me.lblPageSize)
        Me.grbPage.Controls.Add(Me.txtPageWidth)
        Me.grbPage.Controls.Add(Me.lblPageName)
        Me.grbPage.Controls.Add(Me.txtPageName)
        Me.grbPage.Location = New System.Drawing.Point(12, 111)
        Me.grbPage.Name = "grbPage"
        Me.grbPage.Size = New System.Drawing.Size(181, 124)
        Me.grbPage.TabIndex = 2
        Me.grbPage.TabStop = False
        Me.grbPage.Text = "Formát výstupního papíru"
        '
        'chkPageLandscape
        '
        Me.chkPageLandscape.AutoSize = True
        Me.chkPageLandscape.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkPageLandscape.Location = New System.Drawing.Point(16, 97)
        Me.chkPageLandscape.Name = "chkPageLandscape"
        Me.chkPageLandscape.Size = New System.Drawing.Size(112, 17)
        Me.chkPageLandscape.TabIndex = 28
        Me.chkPageLandscape.Text = "Orientace na šířku"
        Me.chkPageLandscape.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(72, 73)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(12, 13)
        Me.Label4.TabIndex = 25
        Me.Label4.Text = "x"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(146, 73)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(29, 13)
        Me.Label3.TabIndex = 24
        Me.Label3.Text = "[mm]"
        '
        'txtPageHeight
        '
        Me.txtPageHeight.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPageHeight.Location = New System.Drawing.Point(90, 71)
        Me.txtPageHeight.Name = "txtPageHeight"
        Me.txtPageHeight.Size = New System.Drawing.Size(50, 20)
        Me.txtPageHeight.TabIndex = 23
        '
        'lblPageSize
        '
        Me.lblPageSize.AutoSize = True
        Me.lblPageSize.Location = New System.Drawing.Point(13, 55)
        Me.lblPageSize.Name = "lblPageSize"
        Me.lblPageSize.Size = New System.Drawing.Size(51, 13)
        Me.lblPageSize.TabIndex = 22
        Me.lblPageSize.Text = "Rozměry:"
        '
        'txtPageWidth
        '
        Me.txtPageWidth.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPageWidth.Location = New System.Drawing.Point(16, 71)
        Me.txtPageWidth.Name = "txtPageWidth"
        Me.txtPageWidth.Size = New System.Drawing.Size(50, 20)
        Me.txtPageWidth.TabIndex = 21
        '
        'lblPageName
        '
        Me.lblPageName.AutoSize = True
        Me.lblPageName.Location = New System.Drawing.Point(13, 16)
        Me.lblPageName.Name = "lblPageName"
        Me.lblPageName.Size = New System.Drawing.Size(41, 13)
        Me.lblPageName.TabIndex = 20
        Me.lblPageName.Text = "Název:"
        '
        'txtPageName
        '
        Me.txtPageName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPageName.Location = New System.Drawing.Point(16, 32)
        Me.txtPageName.Name = "txtPageName"
        Me.txtPageName.Size = New System.Drawing.Size(148, 20)
        Me.txtPageName.TabIndex = 19
        '
        'grbMargins
        '
        Me.grbMargins.Controls.Add(Me.chkMarginsShow)
        Me.grbMargins.Controls.Add(Me.Label1)
        Me.grbMargins.Controls.Add(Me.txtMarginsRight)
        Me.grbMargins.Controls.Add(Me.txtMarginsLeft)
        Me.grbMargins.Controls.Add(Me.txtMarginsBottom)
        Me.grbMargins.Controls.Add(Me.txtMarginsTop)
        Me.grbMargins.Location = New System.Drawing.Point(199, 111)
        Me.grbMargins.Name = "grbMargins"
        Me.grbMargins.Size = New System.Drawing.Size(181, 124)
        Me.grbMargins.TabIndex = 3
        Me.grbMargins.TabStop = False
        Me.grbMargins.Text = "Nastavení hranice kresby"
        '
        'chkMarginsShow
        '
        Me.chkMarginsShow.AutoSize = True
        Me.chkMarginsShow.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkMarginsShow.Location = New System.Drawing.Point(16, 97)
        Me.chkMarginsShow.Name = "chkMarginsShow"
        Me.chkMarginsShow.Size = New System.Drawing.Size(133, 17)
        Me.chkMarginsShow.TabIndex = 27
        Me.chkMarginsShow.Text = "Zobrazit hranice kresby"
        Me.chkMarginsShow.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(75, 47)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(29, 13)
        Me.Label1.TabIndex = 26
        Me.Label1.Text = "[mm]"
        '
        'txtMarginsRight
        '
        Me.txtMarginsRight.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMarginsRight.Location = New System.Drawing.Point(114, 45)
        Me.txtMarginsRight.Name = "txtMarginsRight"
        Me.txtMarginsRight.Size = New System.Drawing.Size(50, 20)
        Me.txtMarginsRight.TabIndex = 25
        '
        'txtMarginsLeft
        '
        Me.txtMarginsLeft.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMarginsLeft.Location = New System.Drawing.Point(16, 45)
        Me.txtMarginsLeft.Name = "txtMarginsLeft"
        Me.txtMarginsLeft.Size = New System.Drawing.Size(50, 20)
        Me.txtMarginsLeft.TabIndex = 24
        '
        'txtMarginsBottom
        '
        Me.txtMarginsBottom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMarginsBottom.Location = New System.Drawing.Point(65, 71)
        Me.txtMarginsBottom.Name = "txtMarginsBottom"
        Me.txtMarginsBottom.Size = New System.Drawing.Size(50, 20)
        Me.txtMarginsBottom.TabIndex = 23
        '
        'txtMarginsTop
        '
        Me.txtMarginsTop.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMarginsTop.Location = New System.Drawing.Point(65, 19)
        Me.txtMarginsTop.Name = "txtMarginsTop"
        Me.txtMarginsTop.Size = New System.Drawing.Size(50, 20)
        Me.txtMarginsTop.TabIndex = 22
        '
        'grbFoldingMark
        '
        Me.grbFoldingMark.Controls.Add(Me.chkFoldingMarkShow)
        Me.grbFoldingMark.Controls.Add(Me.Label2)
        Me.grbFoldingMark.Controls.Add(Me.Label5)
        Me.grbFoldingMark.Controls.Add(Me.txtFoldingMarkHeight)
        Me.grbFoldingMark.Controls.Add(Me.lblFoldingMark)
        Me.grbFoldingMark.Controls.Add(Me.txtFoldingMarkWidth)
        Me.grbFoldingMark.Location = New System.Drawing.Point(12, 241)
        Me.grbFoldingMark.Name = "grbFoldingMark"
        Me.grbFoldingMark.Size = New System.Drawing.Size(181, 88)
        Me.grbFoldingMark.TabIndex = 4
        Me.grbFoldingMark.TabStop = False
        Me.grbFoldingMark.Text = "Nastavení skládacích značek"
        '
        'chkFoldingMarkShow
        '
        Me.chkFoldingMarkShow.AutoSize = True
        Me.chkFoldingMarkShow.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkFoldingMarkShow.Location = New System.Drawing.Point(16, 63)
        Me.chkFoldingMarkShow.Name = "chkFoldingMarkShow"
        Me.chkFoldingMarkShow.Size = New System.Drawing.Size(142, 17)
        Me.chkFoldingMarkShow.TabIndex = 31
        Me.chkFoldingMarkShow.Text = "Zobrazit skládací značky"
        Me.chkFoldingMarkShow.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(72, 39)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(12, 13)
        Me.Label2.TabIndex = 30
        Me.Label2.Text = "x"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(146, 39)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(29, 13)
        Me.Label5.TabIndex = 29
        Me.Label5.Text = "[mm]"
        '
        'txtFoldingMarkHeight
        '
        Me.txtFoldingMarkHeight.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFoldingMarkHeight.Location = New System.Drawing.Point(90, 37)
        Me.txtFoldingMarkHeight.Name = "txtFoldingMarkHeight"
        Me.txtFoldingMarkHeight.Size = New System.Drawing.Size(50, 20)
        Me.txtFoldingMarkHeight.TabIndex = 28
        '
        'lblFoldingMark
        '
        Me.lblFoldingMark.AutoSize = True
        Me.lblFoldingMark.Location = New System.Drawing.Point(13, 21)
        Me.lblFoldingMark.Name = "lblFoldingMark"
        Me.lblFoldingMark.Size = New System.Drawing.Size(51, 13)
        Me.lblFoldingMark.TabIndex = 27
        Me.lblFoldingMark.Text = "Rozměry:"
        '
        'txtFoldingMarkWidth
        '
        Me.txtFoldingMarkWidth.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFoldingMarkWidth.Location = New System.Drawing.Point(16, 37)
        Me.txtFoldingMarkWidth.Name = "txtFoldingMarkWidth"
        Me.txtFoldingMarkWidth.Size = New System.Drawing.Size(50, 20)
        Me.txtFoldingMarkWidth.TabIndex = 26
        '
        'cmdPage
        '
        Me.cmdPage.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdPage.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPage.Location = New System.Drawing.Point(6, 57)
        Me.cmdPage.Name = "cmdPage"
        Me.cmdPage.Size = New System.Drawing.Size(169, 23)
        Me.cmdPage.TabIndex = 18
        Me.cmdPage.Text = "Dialog nastavení stránky"
        '
        'grbPrinterPage
        '
        Me.grbPrinterPage.Controls.Add(Me.cbPrinters)
        Me.grbPrinterPage.Controls.Add(Me.cmdPage)
        Me.grbPrinterPage.Location = New System.Drawing.Point(199, 241)
        Me.grbPrinterPage.Name = "grbPrinterPage"
        Me.grbPrinterPage.Size = New System.Drawing.Size(181, 87)
        Me.grbPrinterPage.TabIndex = 19
        Me.grbPrinterPage.TabStop = False
        Me.grbPrinterPage.Text = "Nastavení stránky dle tiskárny"
        '
        'cbPrinters
        '
        Me.cbPrinters.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbPrinters.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbPrinters.FormattingEnabled = True
        Me.cbPrinters.Location = New System.Drawing.Point(6, 19)
        Me.cbPrinters.Name = "cbPrinters"
        Me.cbPrinters.Size = New System.Drawing.Size(169, 21)
        Me.cbPrinters.TabIndex = 0
        '
        'unEdFrmLayoutEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(391, 377)
        Me.Controls.Add(Me.grbPrinterPage)
        Me.Controls.Add(Me.grbFoldingMark)
        Me.Controls.Add(Me.grbMargins)
        Me.Controls.Add(Me.grbPage)
        Me.Controls.Add(Me.grbLayout)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmLayoutEdit"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "unEdFrmLayoutEdit"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.grbLayout.ResumeLayout(False)
        Me.grbLayout.PerformLayout()
        Me.grbPage.ResumeLayout(False)
        Me.grbPage.PerformLayout()
        Me.grbMargins.ResumeLayout(False)
        Me.grbMargins.PerformLayout()
        Me.grbFoldingMark.ResumeLayout(False)
        Me.grbFoldingMark.PerformLayout()
        Me.grbPrinterPage.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents grbLayout As System.Windows.Forms.GroupBox
    Friend WithEvents lblLayoutName As System.Windows.Forms.Label
    Friend WithEvents txtLayoutName As System.Windows.Forms.TextBox
    Friend WithEvents lblLayoutType As System.Windows.Forms.Label
    Friend WithEvents cmbLayoutType As System.Windows.Forms.ComboBox
    Friend WithEvents lblLayoutGrid As System.Windows.Forms.Label
    Friend WithEvents cmbLayoutGrid As System.Windows.Forms.ComboBox
    Friend WithEvents grbPage As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtPageHeight As System.Windows.Forms.TextBox
    Friend WithEvents lblPageSize As System.Windows.Forms.Label
    Friend WithEvents txtPageWidth As System.Windows.Forms.TextBox
    Friend WithEvents lblPageName As System.Windows.Forms.Label
    Friend WithEvents txtPageName As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents grbMargins As System.Windows.Forms.GroupBox
    Friend WithEvents chkMarginsShow As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtMarginsRight As System.Windows.Forms.TextBox
    Friend WithEvents txtMarginsLeft As System.Windows.Forms.TextBox
    Friend WithEvents txtMarginsBottom As System.Windows.Forms.TextBox
    Friend WithEvents txtMarginsTop As System.Windows.Forms.TextBox
    Friend WithEvents grbFoldingMark As System.Windows.Forms.GroupBox
    Friend WithEvents chkFoldingMarkShow As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtFoldingMarkHeight As System.Windows.Forms.TextBox
    Friend WithEvents lblFoldingMark As System.Windows.Forms.Label
    Friend WithEvents txtFoldingMarkWidth As System.Windows.Forms.TextBox
    Friend WithEvents cmdPage As System.Windows.Forms.Button
    Friend WithEvents chkPageLandscape As System.Windows.Forms.CheckBox
    Friend WithEvents grbPrinterPage As System.Windows.Forms.GroupBox
    Friend WithEvents cbPrinters As System.Windows.Forms.ComboBox
End Class
