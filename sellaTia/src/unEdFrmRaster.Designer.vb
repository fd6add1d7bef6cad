<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmRaster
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
        Me.grbCoordinates = New System.Windows.Forms.GroupBox()
        Me.lblLRCY = New System.Windows.Forms.Label()
        Me.lblULCY = New System.Windows.Forms.Label()
        Me.lblLRCX = New System.Windows.Forms.Label()
        Me.lblULCX = New System.Windows.Forms.Label()
        Me.lblLRC = New System.Windows.Forms.Label()
        Me.txtLRCY = New System.Windows.Forms.TextBox()
        Me.txtLRCX = New System.Windows.Forms.TextBox()
        Me.txtULCX = New System.Windows.Forms.TextBox()
        Me.lblULC = New System.Windows.Forms.Label()
        Me.txtULCY = New System.Windows.Forms.TextBox()
        Me.grbRasterInfo = New System.Windows.Forms.GroupBox()
        Me.txtBitmapInfo = New System.Windows.Forms.TextBox()
        Me.txtPixelInfo = New System.Windows.Forms.TextBox()
        Me.lblPixelInfo = New System.Windows.Forms.Label()
        Me.lblBitmapInfo = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.txtSource = New System.Windows.Forms.TextBox()
        Me.lblSource = New System.Windows.Forms.Label()
        Me.lblName = New System.Windows.Forms.Label()
        Me.cbDataType = New System.Windows.Forms.ComboBox()
        Me.lblDataType = New System.Windows.Forms.Label()
        Me.grbData = New System.Windows.Forms.GroupBox()
        Me.lblMinValue = New System.Windows.Forms.Label()
        Me.lblMaxValue = New System.Windows.Forms.Label()
        Me.txtMaxValue = New System.Windows.Forms.TextBox()
        Me.txtMinValue = New System.Windows.Forms.TextBox()
        Me.lblNoData = New System.Windows.Forms.Label()
        Me.txtNoData = New System.Windows.Forms.TextBox()
        Me.grbColor = New System.Windows.Forms.GroupBox()
        Me.gridColorTable = New System.Windows.Forms.DataGridView()
        Me.colValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colColor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRGB = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.picMinValueColor = New System.Windows.Forms.PictureBox()
        Me.picMaxValueColor = New System.Windows.Forms.PictureBox()
        Me.lblMinValueColor = New System.Windows.Forms.Label()
        Me.lblMaxValueColor = New System.Windows.Forms.Label()
        Me.lbList = New System.Windows.Forms.ListBox()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.grbCoordinates.SuspendLayout()
        Me.grbRasterInfo.SuspendLayout()
        Me.grbData.SuspendLayout()
        Me.grbColor.SuspendLayout()
        CType(Me.gridColorTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picMinValueColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picMaxValueColor, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(764, 574)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 1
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
        'grbCoordinates
        '
        Me.grbCoordinates.Controls.Add(Me.lblLRCY)
        Me.grbCoordinates.Controls.Add(Me.lblULCY)
        Me.grbCoordinates.Controls.Add(Me.lblLRCX)
        Me.grbCoordinates.Controls.Add(Me.lblULCX)
        Me.grbCoordinates.Controls.Add(Me.lblLRC)
        Me.grbCoordinates.Controls.Add(Me.txtLRCY)
        Me.grbCoordinates.Controls.Add(Me.txtLRCX)
        Me.grbCoordinates.Controls.Add(Me.txtULCX)
        Me.grbCoordinates.Controls.Add(Me.lblULC)
        Me.grbCoordinates.Controls.Add(Me.txtULCY)
        Me.grbCoordinates.Location = New System.Drawing.Point(566, 280)
        Me.grbCoordinates.Name = "grbCoordinates"
        Me.grbCoordinates.Size = New System.Drawing.Size(271, 110)
        Me.grbCoordinates.TabIndex = 24
        Me.grbCoordinates.TabStop = False
        Me.grbCoordinates.Text = "Souřadnice osazení"
        '
        'lblLRCY
        '
        Me.lblLRCY.AutoSize = True
        Me.lblLRCY.Location = New System.Drawing.Point(158, 78)
        Me.lblLRCY.Name = "lblLRCY"
        Me.lblLRCY.Size = New System.Drawing.Size(17, 13)
        Me.lblLRCY.TabIndex = 31
        Me.lblLRCY.Text = "Y:"
        '
        'lblULCY
        '
        Me.lblULCY.AutoSize = True
        Me.lblULCY.Location = New System.Drawing.Point(158, 34)
        Me.lblULCY.Name = "lblULCY"
        Me.lblULCY.Size = New System.Drawing.Size(17, 13)
        Me.lblULCY.TabIndex = 30
        Me.lblULCY.Text = "Y:"
        '
        'lblLRCX
        '
        Me.lblLRCX.AutoSize = True
        Me.lblLRCX.Location = New System.Drawing.Point(47, 78)
        Me.lblLRCX.Name = "lblLRCX"
        Me.lblLRCX.Size = New System.Drawing.Size(17, 13)
        Me.lblLRCX.TabIndex = 29
        Me.lblLRCX.Text = "X:"
        '
        'lblULCX
        '
        Me.lblULCX.AutoSize = True
        Me.lblULCX.Location = New System.Drawing.Point(47, 34)
        Me.lblULCX.Name = "lblULCX"
        Me.lblULCX.Size = New System.Drawing.Size(17, 13)
        Me.lblULCX.TabIndex = 28
        Me.lblULCX.Text = "X:"
        '
        'lblLRC
        '
        Me.lblLRC.AutoSize = True
        Me.lblLRC.Location = New System.Drawing.Point(10, 60)
        Me.lblLRC.Name = "lblLRC"
        Me.lblLRC.Size = New System.Drawing.Size(82, 13)
        Me.lblLRC.TabIndex = 27
        Me.lblLRC.Text = "Pravý dolní roh:"
        '
        'txtLRCY
        '
        Me.txtLRCY.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLRCY.Location = New System.Drawing.Point(181, 76)
        Me.txtLRCY.Name = "txtLRCY"
        Me.txtLRCY.Size = New System.Drawing.Size(80, 20)
        Me.txtLRCY.TabIndex = 25
        '
        'txtLRCX
        '
        Me.txtLRCX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLRCX.Location = New System.Drawing.Point(70, 76)
        Me.txtLRCX.Name = "txtLRCX"
        Me.txtLRCX.Size = New System.Drawing.Size(80, 20)
        Me.txtLRCX.TabIndex = 24
        '
        'txtULCX
        '
        Me.txtULCX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtULCX.Location = New System.Drawing.Point(70, 32)
        Me.txtULCX.Name = "txtULCX"
        Me.txtULCX.Size = New System.Drawing.Size(80, 20)
        Me.txtULCX.TabIndex = 23
        '
        'lblULC
        '
        Me.lblULC.AutoSize = True
        Me.lblULC.Location = New System.Drawing.Point(10, 16)
        Me.lblULC.Name = "lblULC"
        Me.lblULC.Size = New System.Drawing.Size(79, 13)
        Me.lblULC.TabIndex = 22
        Me.lblULC.Text = "Levý horní roh:"
        '
        'txtULCY
        '
        Me.txtULCY.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtULCY.Location = New System.Drawing.Point(181, 32)
        Me.txtULCY.Name = "txtULCY"
        Me.txtULCY.Size = New System.Drawing.Size(80, 20)
        Me.txtULCY.TabIndex = 21
        '
        'grbRasterInfo
        '
        Me.grbRasterInfo.Controls.Add(Me.txtBitmapInfo)
        Me.grbRasterInfo.Controls.Add(Me.txtPixelInfo)
        Me.grbRasterInfo.Controls.Add(Me.lblPixelInfo)
        Me.grbRasterInfo.Controls.Add(Me.lblBitmapInfo)
        Me.grbRasterInfo.Controls.Add(Me.txtName)
        Me.grbRasterInfo.Controls.Add(Me.txtSource)
        Me.grbRasterInfo.Controls.Add(Me.lblSource)
        Me.grbRasterInfo.Controls.Add(Me.lblName)
        Me.grbRasterInfo.Location = New System.Drawing.Point(566, 146)
        Me.grbRasterInfo.Name = "grbRasterInfo"
        Me.grbRasterInfo.Size = New System.Drawing.Size(271, 128)
        Me.grbRasterInfo.TabIndex = 32
        Me.grbRasterInfo.TabStop = False
        Me.grbRasterInfo.Text = "Základní informace"
        '
        'txtBitmapInfo
        '
        Me.txtBitmapInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBitmapInfo.Location = New System.Drawing.Point(74, 71)
        Me.txtBitmapInfo.Name = "txtBitmapInfo"
        Me.txtBitmapInfo.ReadOnly = True
        Me.txtBitmapInfo.Size = New System.Drawing.Size(187, 20)
        Me.txtBitmapInfo.TabIndex = 21
        '
        'txtPixelInfo
        '
        Me.txtPixelInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPixelInfo.Location = New System.Drawing.Point(74, 97)
        Me.txtPixelInfo.Name = "txtPixelInfo"
        Me.txtPixelInfo.ReadOnly = True
        Me.txtPixelInfo.Size = New System.Drawing.Size(187, 20)
        Me.txtPixelInfo.TabIndex = 23
        '
        'lblPixelInfo
        '
        Me.lblPixelInfo.AutoSize = True
        Me.lblPixelInfo.Location = New System.Drawing.Point(10, 99)
        Me.lblPixelInfo.Name = "lblPixelInfo"
        Me.lblPixelInfo.Size = New System.Drawing.Size(32, 13)
        Me.lblPixelInfo.TabIndex = 24
        Me.lblPixelInfo.Text = "Pixel:"
        '
        'lblBitmapInfo
        '
        Me.lblBitmapInfo.AutoSize = True
        Me.lblBitmapInfo.Location = New System.Drawing.Point(10, 73)
        Me.lblBitmapInfo.Name = "lblBitmapInfo"
        Me.lblBitmapInfo.Size = New System.Drawing.Size(48, 13)
        Me.lblBitmapInfo.TabIndex = 22
        Me.lblBitmapInfo.Text = "Bitmapa:"
        '
        'txtName
        '
        Me.txtName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtName.Location = New System.Drawing.Point(74, 19)
        Me.txtName.Name = "txtName"
        Me.txtName.ReadOnly = True
        Me.txtName.Size = New System.Drawing.Size(187, 20)
        Me.txtName.TabIndex = 17
        '
        'txtSource
        '
        Me.txtSource.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSource.Location = New System.Drawing.Point(74, 45)
        Me.txtSource.Name = "txtSource"
        Me.txtSource.ReadOnly = True
        Me.txtSource.Size = New System.Drawing.Size(187, 20)
        Me.txtSource.TabIndex = 19
        Me.txtSource.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblSource
        '
        Me.lblSource.AutoSize = True
        Me.lblSource.Location = New System.Drawing.Point(10, 47)
        Me.lblSource.Name = "lblSource"
        Me.lblSource.Size = New System.Drawing.Size(34, 13)
        Me.lblSource.TabIndex = 20
        Me.lblSource.Text = "Zdroj:"
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(10, 21)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(41, 13)
        Me.lblName.TabIndex = 18
        Me.lblName.Text = "Název:"
        '
        'cbDataType
        '
        Me.cbDataType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDataType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbDataType.FormattingEnabled = True
        Me.cbDataType.Location = New System.Drawing.Point(74, 19)
        Me.cbDataType.Name = "cbDataType"
        Me.cbDataType.Size = New System.Drawing.Size(187, 21)
        Me.cbDataType.TabIndex = 25
        '
        'lblDataType
        '
        Me.lblDataType.AutoSize = True
        Me.lblDataType.Location = New System.Drawing.Point(10, 22)
        Me.lblDataType.Name = "lblDataType"
        Me.lblDataType.Size = New System.Drawing.Size(46, 13)
        Me.lblDataType.TabIndex = 26
        Me.lblDataType.Text = "Typ dat:"
        '
        'grbData
        '
        Me.grbData.Controls.Add(Me.lblDataType)
        Me.grbData.Controls.Add(Me.cbDataType)
        Me.grbData.Controls.Add(Me.lblMinValue)
        Me.grbData.Controls.Add(Me.lblMaxValue)
        Me.grbData.Controls.Add(Me.txtMaxValue)
        Me.grbData.Controls.Add(Me.txtMinValue)
        Me.grbData.Controls.Add(Me.lblNoData)
        Me.grbData.Controls.Add(Me.txtNoData)
        Me.grbData.Location = New System.Drawing.Point(566, 12)
        Me.grbData.Name = "grbData"
        Me.grbData.Size = New System.Drawing.Size(271, 128)
        Me.grbData.TabIndex = 33
        Me.grbData.TabStop = False
        Me.grbData.Text = "Data rastru"
        '
        'lblMinValue
        '
        Me.lblMinValue.AutoSize = True
        Me.lblMinValue.Location = New System.Drawing.Point(10, 100)
        Me.lblMinValue.Name = "lblMinValue"
        Me.lblMinValue.Size = New System.Drawing.Size(97, 13)
        Me.lblMinValue.TabIndex = 28
        Me.lblMinValue.Text = "Minimální hodnota:"
        '
        'lblMaxValue
        '
        Me.lblMaxValue.AutoSize = True
        Me.lblMaxValue.Location = New System.Drawing.Point(10, 74)
        Me.lblMaxValue.Name = "lblMaxValue"
        Me.lblMaxValue.Size = New System.Drawing.Size(100, 13)
        Me.lblMaxValue.TabIndex = 27
        Me.lblMaxValue.Text = "Maximální hodnota:"
        '
        'txtMaxValue
        '
        Me.txtMaxValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMaxValue.Location = New System.Drawing.Point(181, 72)
        Me.txtMaxValue.Name = "txtMaxValue"
        Me.txtMaxValue.ReadOnly = True
        Me.txtMaxValue.Size = New System.Drawing.Size(80, 20)
        Me.txtMaxValue.TabIndex = 25
        '
        'txtMinValue
        '
        Me.txtMinValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMinValue.Location = New System.Drawing.Point(181, 98)
        Me.txtMinValue.Name = "txtMinValue"
        Me.txtMinValue.ReadOnly = True
        Me.txtMinValue.Size = New System.Drawing.Size(80, 20)
        Me.txtMinValue.TabIndex = 23
        '
        'lblNoData
        '
        Me.lblNoData.AutoSize = True
        Me.lblNoData.Location = New System.Drawing.Point(10, 48)
        Me.lblNoData.Name = "lblNoData"
        Me.lblNoData.Size = New System.Drawing.Size(118, 13)
        Me.lblNoData.TabIndex = 22
        Me.lblNoData.Text = "Hodnota pro ""no data"":"
        '
        'txtNoData
        '
        Me.txtNoData.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNoData.Location = New System.Drawing.Point(181, 46)
        Me.txtNoData.Name = "txtNoData"
        Me.txtNoData.ReadOnly = True
        Me.txtNoData.Size = New System.Drawing.Size(80, 20)
        Me.txtNoData.TabIndex = 21
        '
        'grbColor
        '
        Me.grbColor.Controls.Add(Me.gridColorTable)
        Me.grbColor.Controls.Add(Me.picMinValueColor)
        Me.grbColor.Controls.Add(Me.picMaxValueColor)
        Me.grbColor.Controls.Add(Me.lblMinValueColor)
        Me.grbColor.Controls.Add(Me.lblMaxValueColor)
        Me.grbColor.Location = New System.Drawing.Point(168, 40)
        Me.grbColor.Name = "grbColor"
        Me.grbColor.Size = New System.Drawing.Size(271, 334)
        Me.grbColor.TabIndex = 34
        Me.grbColor.TabStop = False
        Me.grbColor.Text = "Barvy zobrazení"
        '
        'gridColorTable
        '
        Me.gridColorTable.AllowUserToAddRows = False
        Me.gridColorTable.AllowUserToDeleteRows = False
        Me.gridColorTable.AllowUserToResizeColumns = False
        Me.gridColorTable.AllowUserToResizeRows = False
        Me.gridColorTable.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridColorTable.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.gridColorTable.BackgroundColor = System.Drawing.SystemColors.ButtonFace
        Me.gridColorTable.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.gridColorTable.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.gridColorTable.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colValue, Me.colColor, Me.colRGB})
        Me.gridColorTable.Location = New System.Drawing.Point(6, 72)
        Me.gridColorTable.Name = "gridColorTable"
        Me.gridColorTable.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.gridColorTable.RowHeadersVisible = False
        Me.gridColorTable.RowHeadersWidth = 15
        Me.gridColorTable.RowTemplate.Height = 18
        Me.gridColorTable.Size = New System.Drawing.Size(259, 256)
        Me.gridColorTable.TabIndex = 31
        '
        'colValue
        '
        Me.colValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colValue.HeaderText = "Hodnota"
        Me.colValue.Name = "colValue"
        Me.colValue.ReadOnly = True
        Me.colValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colValue.Width = 70
        '
        'colColor
        '
        Me.colColor.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colColor.HeaderText = "Barva"
        Me.colColor.Name = "colColor"
        Me.colColor.ReadOnly = True
        Me.colColor.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colColor.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colColor.Width = 40
        '
        'colRGB
        '
        Me.colRGB.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colRGB.HeaderText = "RGB"
        Me.colRGB.Name = "colRGB"
        Me.colRGB.ReadOnly = True
        Me.colRGB.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colRGB.Width = 110
        '
        'picMinValueColor
        '
        Me.picMinValueColor.BackColor = System.Drawing.SystemColors.Desktop
        Me.picMinValueColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picMinValueColor.Location = New System.Drawing.Point(225, 46)
        Me.picMinValueColor.Name = "picMinValueColor"
        Me.picMinValueColor.Size = New System.Drawing.Size(40, 20)
        Me.picMinValueColor.TabIndex = 30
        Me.picMinValueColor.TabStop = False
        '
        'picMaxValueColor
        '
        Me.picMaxValueColor.BackColor = System.Drawing.SystemColors.Desktop
        Me.picMaxValueColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picMaxValueColor.Location = New System.Drawing.Point(225, 19)
        Me.picMaxValueColor.Name = "picMaxValueColor"
        Me.picMaxValueColor.Size = New System.Drawing.Size(40, 21)
        Me.picMaxValueColor.TabIndex = 29
        Me.picMaxValueColor.TabStop = False
        '
        'lblMinValueColor
        '
        Me.lblMinValueColor.AutoSize = True
        Me.lblMinValueColor.Location = New System.Drawing.Point(10, 47)
        Me.lblMinValueColor.Name = "lblMinValueColor"
        Me.lblMinValueColor.Size = New System.Drawing.Size(97, 13)
        Me.lblMinValueColor.TabIndex = 28
        Me.lblMinValueColor.Text = "Minimální hodnota:"
        '
        'lblMaxValueColor
        '
        Me.lblMaxValueColor.AutoSize = True
        Me.lblMaxValueColor.Location = New System.Drawing.Point(10, 21)
        Me.lblMaxValueColor.Name = "lblMaxValueColor"
        Me.lblMaxValueColor.Size = New System.Drawing.Size(100, 13)
        Me.lblMaxValueColor.TabIndex = 27
        Me.lblMaxValueColor.Text = "Maximální hodnota:"
        '
        'lbList
        '
        Me.lbList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lbList.FormattingEnabled = True
        Me.lbList.ItemHeight = 30
        Me.lbList.Location = New System.Drawing.Point(12, 12)
        Me.lbList.Name = "lbList"
        Me.lbList.Size = New System.Drawing.Size(150, 362)
        Me.lbList.TabIndex = 36
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.SystemColors.ButtonShadow
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblTitle.Location = New System.Drawing.Point(168, 12)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(271, 25)
        Me.lblTitle.TabIndex = 35
        Me.lblTitle.Text = "Whatever"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'unEdFrmRaster
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(922, 615)
        Me.Controls.Add(Me.lbList)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.grbColor)
        Me.Controls.Add(Me.grbData)
        Me.Controls.Add(Me.grbRasterInfo)
        Me.Controls.Add(Me.grbCoordinates)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmRaster"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Vlastnosti rastru"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.grbCoordinates.ResumeLayout(False)
        Me.grbCoordinates.PerformLayout()
        Me.grbRasterInfo.ResumeLayout(False)
        Me.grbRasterInfo.PerformLayout()
        Me.grbData.ResumeLayout(False)
        Me.grbData.PerformLayout()
        Me.grbColor.ResumeLayout(False)
        Me.grbColor.PerformLayout()
        CType(Me.gridColorTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picMinValueColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picMaxValueColor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents grbCoordinates As System.Windows.Forms.GroupBox
    Friend WithEvents lblLRCY As System.Windows.Forms.Label
    Friend WithEvents lblULCY As System.Windows.Forms.Label
    Friend WithEvents lblLRCX As System.Windows.Forms.Label
    Friend WithEvents lblULCX As System.Windows.Forms.Label
    Friend WithEvents lblLRC As System.Windows.Forms.Label
    Friend WithEvents txtLRCY As System.Windows.Forms.TextBox
    Friend WithEvents txtLRCX As System.Windows.Forms.TextBox
    Friend WithEvents txtULCX As System.Windows.Forms.TextBox
    Friend WithEvents lblULC As System.Windows.Forms.Label
    Friend WithEvents txtULCY As System.Windows.Forms.TextBox
    Friend WithEvents grbRasterInfo As System.Windows.Forms.GroupBox
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents txtSource As System.Windows.Forms.TextBox
    Friend WithEvents lblSource As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtBitmapInfo As System.Windows.Forms.TextBox
    Friend WithEvents txtPixelInfo As System.Windows.Forms.TextBox
    Friend WithEvents lblPixelInfo As System.Windows.Forms.Label
    Friend WithEvents lblBitmapInfo As System.Windows.Forms.Label
    Friend WithEvents lblDataType As System.Windows.Forms.Label
    Friend WithEvents cbDataType As System.Windows.Forms.ComboBox
    Friend WithEvents grbData As System.Windows.Forms.GroupBox
    Friend WithEvents lblMinValue As System.Windows.Forms.Label
    Friend WithEvents lblMaxValue As System.Windows.Forms.Label
    Friend WithEvents txtMaxValue As System.Windows.Forms.TextBox
    Friend WithEvents txtMinValue As System.Windows.Forms.TextBox
    Friend WithEvents lblNoData As System.Windows.Forms.Label
    Friend WithEvents txtNoData As System.Windows.Forms.TextBox
    Friend WithEvents grbColor As System.Windows.Forms.GroupBox
    Friend WithEvents lblMinValueColor As System.Windows.Forms.Label
    Friend WithEvents lblMaxValueColor As System.Windows.Forms.Label
    Friend WithEvents picMinValueColor As System.Windows.Forms.PictureBox
    Friend WithEvents picMaxValueColor As System.Windows.Forms.PictureBox
    Friend WithEvents gridColorTable As System.Windows.Forms.DataGridView
    Friend WithEvents lbList As System.Windows.Forms.ListBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents colValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colColor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRGB As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
