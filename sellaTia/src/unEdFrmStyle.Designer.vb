<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmStyle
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
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.lstUnEdPenStyle = New System.Windows.Forms.ListBox
        Me.rbPenStyleUnED = New System.Windows.Forms.RadioButton
        Me.gbPenStyle = New System.Windows.Forms.GroupBox
        Me.gbPen = New System.Windows.Forms.GroupBox
        Me.lblPenColor = New System.Windows.Forms.Label
        Me.picPenColor = New System.Windows.Forms.PictureBox
        Me.lblPenWidth = New System.Windows.Forms.Label
        Me.numPenWidth = New System.Windows.Forms.NumericUpDown
        Me.lstWinPenStyle = New System.Windows.Forms.ListBox
        Me.rbPenStyleWin = New System.Windows.Forms.RadioButton
        Me.gbBrushStyle = New System.Windows.Forms.GroupBox
        Me.chkTransparent = New System.Windows.Forms.CheckBox
        Me.picBrushStyleBackColor = New System.Windows.Forms.PictureBox
        Me.lblBrushStyleBackColor = New System.Windows.Forms.Label
        Me.lstBrushStyle = New System.Windows.Forms.ListBox
        Me.picBrushStyleForeColor = New System.Windows.Forms.PictureBox
        Me.lblBrushStyleForeColor = New System.Windows.Forms.Label
        Me.gbFontStyle = New System.Windows.Forms.GroupBox
        Me.lblAligment = New System.Windows.Forms.Label
        Me.lblFont = New System.Windows.Forms.Label
        Me.numFontOrientation = New System.Windows.Forms.NumericUpDown
        Me.numTextSymbolSize = New System.Windows.Forms.NumericUpDown
        Me.lblFontOrientation = New System.Windows.Forms.Label
        Me.picFontColor = New System.Windows.Forms.PictureBox
        Me.lblTextSymbolSize = New System.Windows.Forms.Label
        Me.lblFontColor = New System.Windows.Forms.Label
        Me.txtTextSymbolPoint = New System.Windows.Forms.TextBox
        Me.gbUnEdMarkStyle = New System.Windows.Forms.GroupBox
        Me.numPointSize = New System.Windows.Forms.NumericUpDown
        Me.lstUnEdMarkStyle = New System.Windows.Forms.ListBox
        Me.lblPointSize = New System.Windows.Forms.Label
        Me.gbDefaultDiam = New System.Windows.Forms.GroupBox
        Me.numDefaultDiam = New System.Windows.Forms.NumericUpDown
        Me.chkDefaultDiam = New System.Windows.Forms.CheckBox
        Me.TableLayoutPanel1.SuspendLayout()
        Me.gbPenStyle.SuspendLayout()
        Me.gbPen.SuspendLayout()
        CType(Me.picPenColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numPenWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbBrushStyle.SuspendLayout()
        CType(Me.picBrushStyleBackColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBrushStyleForeColor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbFontStyle.SuspendLayout()
        CType(Me.numFontOrientation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numTextSymbolSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picFontColor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbUnEdMarkStyle.SuspendLayout()
        CType(Me.numPointSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbDefaultDiam.SuspendLayout()
        CType(Me.numDefaultDiam, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmdOK, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdCancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(653, 281)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.Location = New System.Drawing.Point(3, 3)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(67, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "Použít"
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
        'lstUnEdPenStyle
        '
        Me.lstUnEdPenStyle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstUnEdPenStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstUnEdPenStyle.FormattingEnabled = True
        Me.lstUnEdPenStyle.ItemHeight = 32
        Me.lstUnEdPenStyle.Location = New System.Drawing.Point(142, 85)
        Me.lstUnEdPenStyle.Name = "lstUnEdPenStyle"
        Me.lstUnEdPenStyle.Size = New System.Drawing.Size(130, 162)
        Me.lstUnEdPenStyle.TabIndex = 6
        '
        'rbPenStyleUnED
        '
        Me.rbPenStyleUnED.AutoSize = True
        Me.rbPenStyleUnED.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.rbPenStyleUnED.Location = New System.Drawing.Point(142, 64)
        Me.rbPenStyleUnED.Name = "rbPenStyleUnED"
        Me.rbPenStyleUnED.Size = New System.Drawing.Size(98, 17)
        Me.rbPenStyleUnED.TabIndex = 1
        Me.rbPenStyleUnED.TabStop = True
        Me.rbPenStyleUnED.Text = "Pero stylu unEd"
        Me.rbPenStyleUnED.UseVisualStyleBackColor = True
        '
        'gbPenStyle
        '
        Me.gbPenStyle.Controls.Add(Me.gbPen)
        Me.gbPenStyle.Controls.Add(Me.lstUnEdPenStyle)
        Me.gbPenStyle.Controls.Add(Me.lstWinPenStyle)
        Me.gbPenStyle.Controls.Add(Me.rbPenStyleWin)
        Me.gbPenStyle.Controls.Add(Me.rbPenStyleUnED)
        Me.gbPenStyle.Location = New System.Drawing.Point(375, 12)
        Me.gbPenStyle.Name = "gbPenStyle"
        Me.gbPenStyle.Size = New System.Drawing.Size(279, 254)
        Me.gbPenStyle.TabIndex = 1
        Me.gbPenStyle.TabStop = False
        Me.gbPenStyle.Text = "Nastavení pera:"
        '
        'gbPen
        '
        Me.gbPen.Controls.Add(Me.lblPenColor)
        Me.gbPen.Controls.Add(Me.picPenColor)
        Me.gbPen.Controls.Add(Me.lblPenWidth)
        Me.gbPen.Controls.Add(Me.numPenWidth)
        Me.gbPen.Location = New System.Drawing.Point(6, 15)
        Me.gbPen.Name = "gbPen"
        Me.gbPen.Size = New System.Drawing.Size(266, 41)
        Me.gbPen.TabIndex = 16
        Me.gbPen.TabStop = False
        '
        'lblPenColor
        '
        Me.lblPenColor.AutoSize = True
        Me.lblPenColor.Location = New System.Drawing.Point(6, 15)
        Me.lblPenColor.Name = "lblPenColor"
        Me.lblPenColor.Size = New System.Drawing.Size(38, 13)
        Me.lblPenColor.TabIndex = 1
        Me.lblPenColor.Text = "Barva:"
        '
        'picPenColor
        '
        Me.picPenColor.BackColor = System.Drawing.SystemColors.Desktop
        Me.picPenColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picPenColor.Location = New System.Drawing.Point(77, 15)
        Me.picPenColor.Name = "picPenColor"
        Me.picPenColor.Size = New System.Drawing.Size(40, 16)
        Me.picPenColor.TabIndex = 2
        Me.picPenColor.TabStop = False
        '
        'lblPenWidth
        '
        Me.lblPenWidth.AutoSize = True
        Me.lblPenWidth.Location = New System.Drawing.Point(133, 17)
        Me.lblPenWidth.Name = "lblPenWidth"
        Me.lblPenWidth.Size = New System.Drawing.Size(72, 13)
        Me.lblPenWidth.TabIndex = 3
        Me.lblPenWidth.Text = "Tloušťka [px]:"
        '
        'numPenWidth
        '
        Me.numPenWidth.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.numPenWidth.Location = New System.Drawing.Point(219, 15)
        Me.numPenWidth.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.numPenWidth.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numPenWidth.Name = "numPenWidth"
        Me.numPenWidth.Size = New System.Drawing.Size(41, 20)
        Me.numPenWidth.TabIndex = 4
        Me.numPenWidth.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lstWinPenStyle
        '
        Me.lstWinPenStyle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstWinPenStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstWinPenStyle.FormattingEnabled = True
        Me.lstWinPenStyle.ItemHeight = 32
        Me.lstWinPenStyle.Location = New System.Drawing.Point(6, 85)
        Me.lstWinPenStyle.Name = "lstWinPenStyle"
        Me.lstWinPenStyle.Size = New System.Drawing.Size(130, 162)
        Me.lstWinPenStyle.TabIndex = 5
        '
        'rbPenStyleWin
        '
        Me.rbPenStyleWin.AutoSize = True
        Me.rbPenStyleWin.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.rbPenStyleWin.Location = New System.Drawing.Point(6, 62)
        Me.rbPenStyleWin.Name = "rbPenStyleWin"
        Me.rbPenStyleWin.Size = New System.Drawing.Size(117, 17)
        Me.rbPenStyleWin.TabIndex = 0
        Me.rbPenStyleWin.TabStop = True
        Me.rbPenStyleWin.Text = "Pero stylu Windows"
        Me.rbPenStyleWin.UseVisualStyleBackColor = True
        '
        'gbBrushStyle
        '
        Me.gbBrushStyle.Controls.Add(Me.chkTransparent)
        Me.gbBrushStyle.Controls.Add(Me.picBrushStyleBackColor)
        Me.gbBrushStyle.Controls.Add(Me.lblBrushStyleBackColor)
        Me.gbBrushStyle.Controls.Add(Me.lstBrushStyle)
        Me.gbBrushStyle.Controls.Add(Me.picBrushStyleForeColor)
        Me.gbBrushStyle.Controls.Add(Me.lblBrushStyleForeColor)
        Me.gbBrushStyle.Location = New System.Drawing.Point(660, 12)
        Me.gbBrushStyle.Name = "gbBrushStyle"
        Me.gbBrushStyle.Size = New System.Drawing.Size(142, 254)
        Me.gbBrushStyle.TabIndex = 0
        Me.gbBrushStyle.TabStop = False
        Me.gbBrushStyle.Text = "Nastavení štětce:"
        '
        'chkTransparent
        '
        Me.chkTransparent.AutoSize = True
        Me.chkTransparent.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkTransparent.Location = New System.Drawing.Point(9, 63)
        Me.chkTransparent.Name = "chkTransparent"
        Me.chkTransparent.Size = New System.Drawing.Size(90, 17)
        Me.chkTransparent.TabIndex = 11
        Me.chkTransparent.Text = "Transparentní"
        Me.chkTransparent.UseVisualStyleBackColor = True
        '
        'picBrushStyleBackColor
        '
        Me.picBrushStyleBackColor.BackColor = System.Drawing.SystemColors.Desktop
        Me.picBrushStyleBackColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picBrushStyleBackColor.Location = New System.Drawing.Point(96, 41)
        Me.picBrushStyleBackColor.Name = "picBrushStyleBackColor"
        Me.picBrushStyleBackColor.Size = New System.Drawing.Size(40, 16)
        Me.picBrushStyleBackColor.TabIndex = 10
        Me.picBrushStyleBackColor.TabStop = False
        '
        'lblBrushStyleBackColor
        '
        Me.lblBrushStyleBackColor.AutoSize = True
        Me.lblBrushStyleBackColor.Location = New System.Drawing.Point(6, 41)
        Me.lblBrushStyleBackColor.Name = "lblBrushStyleBackColor"
        Me.lblBrushStyleBackColor.Size = New System.Drawing.Size(74, 13)
        Me.lblBrushStyleBackColor.TabIndex = 9
        Me.lblBrushStyleBackColor.Text = "Barva pozadí:"
        '
        'lstBrushStyle
        '
        Me.lstBrushStyle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstBrushStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstBrushStyle.FormattingEnabled = True
        Me.lstBrushStyle.ItemHeight = 32
        Me.lstBrushStyle.Location = New System.Drawing.Point(6, 86)
        Me.lstBrushStyle.Name = "lstBrushStyle"
        Me.lstBrushStyle.Size = New System.Drawing.Size(130, 162)
        Me.lstBrushStyle.TabIndex = 8
        '
        'picBrushStyleForeColor
        '
        Me.picBrushStyleForeColor.BackColor = System.Drawing.SystemColors.Desktop
        Me.picBrushStyleForeColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picBrushStyleForeColor.Location = New System.Drawing.Point(96, 19)
        Me.picBrushStyleForeColor.Name = "picBrushStyleForeColor"
        Me.picBrushStyleForeColor.Size = New System.Drawing.Size(40, 16)
        Me.picBrushStyleForeColor.TabIndex = 7
        Me.picBrushStyleForeColor.TabStop = False
        '
        'lblBrushStyleForeColor
        '
        Me.lblBrushStyleForeColor.AutoSize = True
        Me.lblBrushStyleForeColor.Location = New System.Drawing.Point(6, 19)
        Me.lblBrushStyleForeColor.Name = "lblBrushStyleForeColor"
        Me.lblBrushStyleForeColor.Size = New System.Drawing.Size(73, 13)
        Me.lblBrushStyleForeColor.TabIndex = 6
        Me.lblBrushStyleForeColor.Text = "Přední barva:"
        '
        'gbFontStyle
        '
        Me.gbFontStyle.Controls.Add(Me.lblAligment)
        Me.gbFontStyle.Controls.Add(Me.lblFont)
        Me.gbFontStyle.Controls.Add(Me.numFontOrientation)
        Me.gbFontStyle.Controls.Add(Me.numTextSymbolSize)
        Me.gbFontStyle.Controls.Add(Me.lblFontOrientation)
        Me.gbFontStyle.Controls.Add(Me.picFontColor)
        Me.gbFontStyle.Controls.Add(Me.lblTextSymbolSize)
        Me.gbFontStyle.Controls.Add(Me.lblFontColor)
        Me.gbFontStyle.Controls.Add(Me.txtTextSymbolPoint)
        Me.gbFontStyle.Location = New System.Drawing.Point(12, 12)
        Me.gbFontStyle.Name = "gbFontStyle"
        Me.gbFontStyle.Size = New System.Drawing.Size(209, 254)
        Me.gbFontStyle.TabIndex = 3
        Me.gbFontStyle.TabStop = False
        Me.gbFontStyle.Text = "Text/symbol (Windows):"
        '
        'lblAligment
        '
        Me.lblAligment.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblAligment.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblAligment.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblAligment.Location = New System.Drawing.Point(132, 69)
        Me.lblAligment.Name = "lblAligment"
        Me.lblAligment.Size = New System.Drawing.Size(70, 70)
        Me.lblAligment.TabIndex = 14
        Me.lblAligment.Text = "Q"
        Me.lblAligment.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFont
        '
        Me.lblFont.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFont.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblFont.Location = New System.Drawing.Point(6, 20)
        Me.lblFont.Name = "lblFont"
        Me.lblFont.Size = New System.Drawing.Size(196, 40)
        Me.lblFont.TabIndex = 13
        Me.lblFont.Text = "Size [m]:"
        Me.lblFont.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'numFontOrientation
        '
        Me.numFontOrientation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.numFontOrientation.Location = New System.Drawing.Point(86, 94)
        Me.numFontOrientation.Maximum = New Decimal(New Integer() {359, 0, 0, 0})
        Me.numFontOrientation.Minimum = New Decimal(New Integer() {1, 0, 0, -2147483648})
        Me.numFontOrientation.Name = "numFontOrientation"
        Me.numFontOrientation.Size = New System.Drawing.Size(41, 20)
        Me.numFontOrientation.TabIndex = 9
        '
        'numTextSymbolSize
        '
        Me.numTextSymbolSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.numTextSymbolSize.DecimalPlaces = 1
        Me.numTextSymbolSize.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numTextSymbolSize.Location = New System.Drawing.Point(86, 119)
        Me.numTextSymbolSize.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.numTextSymbolSize.Name = "numTextSymbolSize"
        Me.numTextSymbolSize.Size = New System.Drawing.Size(41, 20)
        Me.numTextSymbolSize.TabIndex = 12
        Me.numTextSymbolSize.Value = New Decimal(New Integer() {5, 0, 0, 65536})
        '
        'lblFontOrientation
        '
        Me.lblFontOrientation.AutoSize = True
        Me.lblFontOrientation.Location = New System.Drawing.Point(6, 99)
        Me.lblFontOrientation.Name = "lblFontOrientation"
        Me.lblFontOrientation.Size = New System.Drawing.Size(56, 13)
        Me.lblFontOrientation.TabIndex = 8
        Me.lblFontOrientation.Text = "Orientace:"
        '
        'picFontColor
        '
        Me.picFontColor.BackColor = System.Drawing.SystemColors.Desktop
        Me.picFontColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picFontColor.Location = New System.Drawing.Point(86, 69)
        Me.picFontColor.Name = "picFontColor"
        Me.picFontColor.Size = New System.Drawing.Size(40, 20)
        Me.picFontColor.TabIndex = 7
        Me.picFontColor.TabStop = False
        '
        'lblTextSymbolSize
        '
        Me.lblTextSymbolSize.AutoSize = True
        Me.lblTextSymbolSize.Location = New System.Drawing.Point(6, 124)
        Me.lblTextSymbolSize.Name = "lblTextSymbolSize"
        Me.lblTextSymbolSize.Size = New System.Drawing.Size(56, 13)
        Me.lblTextSymbolSize.TabIndex = 9
        Me.lblTextSymbolSize.Text = "Výška [m]:"
        '
        'lblFontColor
        '
        Me.lblFontColor.AutoSize = True
        Me.lblFontColor.Location = New System.Drawing.Point(6, 74)
        Me.lblFontColor.Name = "lblFontColor"
        Me.lblFontColor.Size = New System.Drawing.Size(38, 13)
        Me.lblFontColor.TabIndex = 6
        Me.lblFontColor.Text = "Barva:"
        '
        'txtTextSymbolPoint
        '
        Me.txtTextSymbolPoint.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTextSymbolPoint.Location = New System.Drawing.Point(5, 149)
        Me.txtTextSymbolPoint.Multiline = True
        Me.txtTextSymbolPoint.Name = "txtTextSymbolPoint"
        Me.txtTextSymbolPoint.Size = New System.Drawing.Size(197, 98)
        Me.txtTextSymbolPoint.TabIndex = 15
        '
        'gbUnEdMarkStyle
        '
        Me.gbUnEdMarkStyle.Controls.Add(Me.numPointSize)
        Me.gbUnEdMarkStyle.Controls.Add(Me.lstUnEdMarkStyle)
        Me.gbUnEdMarkStyle.Controls.Add(Me.lblPointSize)
        Me.gbUnEdMarkStyle.Location = New System.Drawing.Point(227, 12)
        Me.gbUnEdMarkStyle.Name = "gbUnEdMarkStyle"
        Me.gbUnEdMarkStyle.Size = New System.Drawing.Size(142, 254)
        Me.gbUnEdMarkStyle.TabIndex = 2
        Me.gbUnEdMarkStyle.TabStop = False
        Me.gbUnEdMarkStyle.Text = "Znak stylu unEd:"
        '
        'numPointSize
        '
        Me.numPointSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.numPointSize.DecimalPlaces = 1
        Me.numPointSize.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.numPointSize.Location = New System.Drawing.Point(83, 21)
        Me.numPointSize.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.numPointSize.Minimum = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.numPointSize.Name = "numPointSize"
        Me.numPointSize.Size = New System.Drawing.Size(41, 20)
        Me.numPointSize.TabIndex = 16
        Me.numPointSize.Value = New Decimal(New Integer() {5, 0, 0, 65536})
        '
        'lstUnEdMarkStyle
        '
        Me.lstUnEdMarkStyle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstUnEdMarkStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstUnEdMarkStyle.FormattingEnabled = True
        Me.lstUnEdMarkStyle.ItemHeight = 32
        Me.lstUnEdMarkStyle.Location = New System.Drawing.Point(6, 54)
        Me.lstUnEdMarkStyle.Name = "lstUnEdMarkStyle"
        Me.lstUnEdMarkStyle.Size = New System.Drawing.Size(130, 194)
        Me.lstUnEdMarkStyle.TabIndex = 9
        '
        'lblPointSize
        '
        Me.lblPointSize.AutoSize = True
        Me.lblPointSize.Location = New System.Drawing.Point(6, 25)
        Me.lblPointSize.Name = "lblPointSize"
        Me.lblPointSize.Size = New System.Drawing.Size(64, 13)
        Me.lblPointSize.TabIndex = 15
        Me.lblPointSize.Text = "Výška [mm]:"
        '
        'gbDefaultDiam
        '
        Me.gbDefaultDiam.Controls.Add(Me.numDefaultDiam)
        Me.gbDefaultDiam.Controls.Add(Me.chkDefaultDiam)
        Me.gbDefaultDiam.Location = New System.Drawing.Point(12, 272)
        Me.gbDefaultDiam.Name = "gbDefaultDiam"
        Me.gbDefaultDiam.Size = New System.Drawing.Size(142, 45)
        Me.gbDefaultDiam.TabIndex = 15
        Me.gbDefaultDiam.TabStop = False
        Me.gbDefaultDiam.Text = "Obdélník/elipsa"
        '
        'numDefaultDiam
        '
        Me.numDefaultDiam.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.numDefaultDiam.DecimalPlaces = 1
        Me.numDefaultDiam.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.numDefaultDiam.Location = New System.Drawing.Point(95, 16)
        Me.numDefaultDiam.Minimum = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.numDefaultDiam.Name = "numDefaultDiam"
        Me.numDefaultDiam.Size = New System.Drawing.Size(41, 20)
        Me.numDefaultDiam.TabIndex = 13
        Me.numDefaultDiam.Value = New Decimal(New Integer() {5, 0, 0, 65536})
        '
        'chkDefaultDiam
        '
        Me.chkDefaultDiam.AutoSize = True
        Me.chkDefaultDiam.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkDefaultDiam.Location = New System.Drawing.Point(6, 16)
        Me.chkDefaultDiam.Name = "chkDefaultDiam"
        Me.chkDefaultDiam.Size = New System.Drawing.Size(73, 17)
        Me.chkDefaultDiam.TabIndex = 12
        Me.chkDefaultDiam.Text = "Průměr [m]"
        Me.chkDefaultDiam.UseVisualStyleBackColor = True
        '
        'unEdFrmStyle
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(811, 322)
        Me.Controls.Add(Me.gbDefaultDiam)
        Me.Controls.Add(Me.gbFontStyle)
        Me.Controls.Add(Me.gbPenStyle)
        Me.Controls.Add(Me.gbBrushStyle)
        Me.Controls.Add(Me.gbUnEdMarkStyle)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmStyle"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "unEdFrmStyle"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.gbPenStyle.ResumeLayout(False)
        Me.gbPenStyle.PerformLayout()
        Me.gbPen.ResumeLayout(False)
        Me.gbPen.PerformLayout()
        CType(Me.picPenColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numPenWidth, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbBrushStyle.ResumeLayout(False)
        Me.gbBrushStyle.PerformLayout()
        CType(Me.picBrushStyleBackColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBrushStyleForeColor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbFontStyle.ResumeLayout(False)
        Me.gbFontStyle.PerformLayout()
        CType(Me.numFontOrientation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numTextSymbolSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picFontColor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbUnEdMarkStyle.ResumeLayout(False)
        Me.gbUnEdMarkStyle.PerformLayout()
        CType(Me.numPointSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbDefaultDiam.ResumeLayout(False)
        Me.gbDefaultDiam.PerformLayout()
        CType(Me.numDefaultDiam, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents rbPenStyleWin As System.Windows.Forms.RadioButton
    Friend WithEvents rbPenStyleUnED As System.Windows.Forms.RadioButton
    Friend WithEvents gbPenStyle As System.Windows.Forms.GroupBox
    Friend WithEvents picPenColor As System.Windows.Forms.PictureBox
    Friend WithEvents lblPenColor As System.Windows.Forms.Label
    Friend WithEvents numPenWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblPenWidth As System.Windows.Forms.Label
    Friend WithEvents lstUnEdPenStyle As System.Windows.Forms.ListBox
    Friend WithEvents lstWinPenStyle As System.Windows.Forms.ListBox
    Friend WithEvents gbBrushStyle As System.Windows.Forms.GroupBox
    Friend WithEvents lstBrushStyle As System.Windows.Forms.ListBox
    Friend WithEvents picBrushStyleForeColor As System.Windows.Forms.PictureBox
    Friend WithEvents lblBrushStyleForeColor As System.Windows.Forms.Label
    Friend WithEvents gbUnEdMarkStyle As System.Windows.Forms.GroupBox
    Friend WithEvents lstUnEdMarkStyle As System.Windows.Forms.ListBox
    Friend WithEvents lblTextSymbolSize As System.Windows.Forms.Label
    Friend WithEvents numTextSymbolSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblAligment As System.Windows.Forms.Label
    Friend WithEvents gbFontStyle As System.Windows.Forms.GroupBox
    Friend WithEvents numFontOrientation As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblFontOrientation As System.Windows.Forms.Label
    Friend WithEvents picFontColor As System.Windows.Forms.PictureBox
    Friend WithEvents lblFontColor As System.Windows.Forms.Label
    Friend WithEvents picBrushStyleBackColor As System.Windows.Forms.PictureBox
    Friend WithEvents lblBrushStyleBackColor As System.Windows.Forms.Label
    Friend WithEvents lblFont As System.Windows.Forms.Label
    Friend WithEvents txtTextSymbolPoint As System.Windows.Forms.TextBox
    Friend WithEvents chkTransparent As System.Windows.Forms.CheckBox
    Friend WithEvents gbDefaultDiam As System.Windows.Forms.GroupBox
    Friend WithEvents numDefaultDiam As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkDefaultDiam As System.Windows.Forms.CheckBox
    Friend WithEvents numPointSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblPointSize As System.Windows.Forms.Label
    Friend WithEvents gbPen As System.Windows.Forms.GroupBox
End Class
