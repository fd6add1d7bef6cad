<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmPrint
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
        Me.cmdPrint = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.PrintPreviewControl1 = New System.Windows.Forms.PrintPreviewControl
        Me.grbPage = New System.Windows.Forms.GroupBox
        Me.grbMargins = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtMarginsRight = New System.Windows.Forms.TextBox
        Me.txtMarginsLeft = New System.Windows.Forms.TextBox
        Me.txtMarginsBottom = New System.Windows.Forms.TextBox
        Me.txtMarginsTop = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblOrientation = New System.Windows.Forms.Label
        Me.txtOrientation = New System.Windows.Forms.TextBox
        Me.lblSize = New System.Windows.Forms.Label
        Me.txtSize = New System.Windows.Forms.TextBox
        Me.lblName = New System.Windows.Forms.Label
        Me.txtName = New System.Windows.Forms.TextBox
        Me.cbPrinters = New System.Windows.Forms.ComboBox
        Me.lblPrinter = New System.Windows.Forms.Label
        Me.btnPage = New System.Windows.Forms.Button
        Me.TableLayoutPanel1.SuspendLayout()
        Me.grbPage.SuspendLayout()
        Me.grbMargins.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmdPrint, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdCancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(547, 309)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(144, 31)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'cmdPrint
        '
        Me.cmdPrint.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdPrint.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPrint.Location = New System.Drawing.Point(3, 4)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.Size = New System.Drawing.Size(66, 23)
        Me.cmdPrint.TabIndex = 1
        Me.cmdPrint.Text = "Tisk"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.Location = New System.Drawing.Point(75, 4)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(66, 23)
        Me.cmdCancel.TabIndex = 0
        Me.cmdCancel.Text = "Zavřít"
        '
        'PrintPreviewControl1
        '
        Me.PrintPreviewControl1.Location = New System.Drawing.Point(12, 12)
        Me.PrintPreviewControl1.Name = "PrintPreviewControl1"
        Me.PrintPreviewControl1.Size = New System.Drawing.Size(409, 328)
        Me.PrintPreviewControl1.TabIndex = 1
        '
        'grbPage
        '
        Me.grbPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grbPage.Controls.Add(Me.grbMargins)
        Me.grbPage.Controls.Add(Me.GroupBox1)
        Me.grbPage.Controls.Add(Me.cbPrinters)
        Me.grbPage.Controls.Add(Me.lblPrinter)
        Me.grbPage.Controls.Add(Me.btnPage)
        Me.grbPage.Location = New System.Drawing.Point(430, 12)
        Me.grbPage.Name = "grbPage"
        Me.grbPage.Size = New System.Drawing.Size(261, 287)
        Me.grbPage.TabIndex = 4
        Me.grbPage.TabStop = False
        Me.grbPage.Text = "Tiskárna a vzhled stránky"
        '
        'grbMargins
        '
        Me.grbMargins.Controls.Add(Me.Label1)
        Me.grbMargins.Controls.Add(Me.txtMarginsRight)
        Me.grbMargins.Controls.Add(Me.txtMarginsLeft)
        Me.grbMargins.Controls.Add(Me.txtMarginsBottom)
        Me.grbMargins.Controls.Add(Me.txtMarginsTop)
        Me.grbMargins.Location = New System.Drawing.Point(9, 165)
        Me.grbMargins.Name = "grbMargins"
        Me.grbMargins.Size = New System.Drawing.Size(242, 85)
        Me.grbMargins.TabIndex = 17
        Me.grbMargins.TabStop = False
        Me.grbMargins.Text = "Hranice kresby"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(106, 39)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(29, 13)
        Me.Label1.TabIndex = 26
        Me.Label1.Text = "[mm]"
        '
        'txtMarginsRight
        '
        Me.txtMarginsRight.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMarginsRight.Enabled = False
        Me.txtMarginsRight.Location = New System.Drawing.Point(153, 35)
        Me.txtMarginsRight.Name = "txtMarginsRight"
        Me.txtMarginsRight.Size = New System.Drawing.Size(50, 20)
        Me.txtMarginsRight.TabIndex = 25
        '
        'txtMarginsLeft
        '
        Me.txtMarginsLeft.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMarginsLeft.Enabled = False
        Me.txtMarginsLeft.Location = New System.Drawing.Point(41, 35)
        Me.txtMarginsLeft.Name = "txtMarginsLeft"
        Me.txtMarginsLeft.Size = New System.Drawing.Size(50, 20)
        Me.txtMarginsLeft.TabIndex = 24
        '
        'txtMarginsBottom
        '
        Me.txtMarginsBottom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMarginsBottom.Enabled = False
        Me.txtMarginsBottom.Location = New System.Drawing.Point(97, 55)
        Me.txtMarginsBottom.Name = "txtMarginsBottom"
        Me.txtMarginsBottom.Size = New System.Drawing.Size(50, 20)
        Me.txtMarginsBottom.TabIndex = 23
        '
        'txtMarginsTop
        '
        Me.txtMarginsTop.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMarginsTop.Enabled = False
        Me.txtMarginsTop.Location = New System.Drawing.Point(97, 16)
        Me.txtMarginsTop.Name = "txtMarginsTop"
        Me.txtMarginsTop.Size = New System.Drawing.Size(50, 20)
        Me.txtMarginsTop.TabIndex = 22
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblOrientation)
        Me.GroupBox1.Controls.Add(Me.txtOrientation)
        Me.GroupBox1.Controls.Add(Me.lblSize)
        Me.GroupBox1.Controls.Add(Me.txtSize)
        Me.GroupBox1.Controls.Add(Me.lblName)
        Me.GroupBox1.Controls.Add(Me.txtName)
        Me.GroupBox1.Location = New System.Drawing.Point(9, 59)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(242, 100)
        Me.GroupBox1.TabIndex = 16
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Formát výstupního papíru"
        '
        'lblOrientation
        '
        Me.lblOrientation.AutoSize = True
        Me.lblOrientation.Location = New System.Drawing.Point(6, 73)
        Me.lblOrientation.Name = "lblOrientation"
        Me.lblOrientation.Size = New System.Drawing.Size(56, 13)
        Me.lblOrientation.TabIndex = 24
        Me.lblOrientation.Text = "Orientace:"
        '
        'txtOrientation
        '
        Me.txtOrientation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtOrientation.Enabled = False
        Me.txtOrientation.Location = New System.Drawing.Point(88, 71)
        Me.txtOrientation.Name = "txtOrientation"
        Me.txtOrientation.Size = New System.Drawing.Size(148, 20)
        Me.txtOrientation.TabIndex = 23
        '
        'lblSize
        '
        Me.lblSize.AutoSize = True
        Me.lblSize.Location = New System.Drawing.Point(6, 47)
        Me.lblSize.Name = "lblSize"
        Me.lblSize.Size = New System.Drawing.Size(51, 13)
        Me.lblSize.TabIndex = 22
        Me.lblSize.Text = "Rozměry:"
        '
        'txtSize
        '
        Me.txtSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSize.Enabled = False
        Me.txtSize.Location = New System.Drawing.Point(88, 45)
        Me.txtSize.Name = "txtSize"
        Me.txtSize.Size = New System.Drawing.Size(148, 20)
        Me.txtSize.TabIndex = 21
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(6, 21)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(41, 13)
        Me.lblName.TabIndex = 20
        Me.lblName.Text = "Název:"
        '
        'txtName
        '
        Me.txtName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtName.Enabled = False
        Me.txtName.Location = New System.Drawing.Point(88, 19)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(148, 20)
        Me.txtName.TabIndex = 19
        '
        'cbPrinters
        '
        Me.cbPrinters.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbPrinters.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbPrinters.FormattingEnabled = True
        Me.cbPrinters.Location = New System.Drawing.Point(9, 32)
        Me.cbPrinters.Name = "cbPrinters"
        Me.cbPrinters.Size = New System.Drawing.Size(242, 21)
        Me.cbPrinters.TabIndex = 15
        '
        'lblPrinter
        '
        Me.lblPrinter.AutoSize = True
        Me.lblPrinter.Location = New System.Drawing.Point(6, 16)
        Me.lblPrinter.Name = "lblPrinter"
        Me.lblPrinter.Size = New System.Drawing.Size(85, 13)
        Me.lblPrinter.TabIndex = 10
        Me.lblPrinter.Text = "Tiskárna/plotter:"
        '
        'btnPage
        '
        Me.btnPage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPage.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPage.Location = New System.Drawing.Point(9, 256)
        Me.btnPage.Name = "btnPage"
        Me.btnPage.Size = New System.Drawing.Size(242, 25)
        Me.btnPage.TabIndex = 8
        Me.btnPage.Text = "Nastavení vzhledu stránky a tiskárny"
        Me.btnPage.UseVisualStyleBackColor = True
        '
        'unEdFrmPrint
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(703, 352)
        Me.Controls.Add(Me.PrintPreviewControl1)
        Me.Controls.Add(Me.grbPage)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmPrint"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Náhled tisku"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.grbPage.ResumeLayout(False)
        Me.grbPage.PerformLayout()
        Me.grbMargins.ResumeLayout(False)
        Me.grbMargins.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdPrint As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents PrintPreviewControl1 As System.Windows.Forms.PrintPreviewControl
    Friend WithEvents grbPage As System.Windows.Forms.GroupBox
    Friend WithEvents btnPage As System.Windows.Forms.Button
    Friend WithEvents lblPrinter As System.Windows.Forms.Label
    Friend WithEvents cbPrinters As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblSize As System.Windows.Forms.Label
    Friend WithEvents txtSize As System.Windows.Forms.TextBox
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents grbMargins As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtMarginsRight As System.Windows.Forms.TextBox
    Friend WithEvents txtMarginsLeft As System.Windows.Forms.TextBox
    Friend WithEvents txtMarginsBottom As System.Windows.Forms.TextBox
    Friend WithEvents txtMarginsTop As System.Windows.Forms.TextBox
    Friend WithEvents lblOrientation As System.Windows.Forms.Label
    Friend WithEvents txtOrientation As System.Windows.Forms.TextBox
End Class
