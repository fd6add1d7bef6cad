<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sellaTiaObvebexObjektOK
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(sellaTiaObvebexObjektOK))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.toolQH = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolFce = New System.Windows.Forms.ToolStripSplitButton()
        Me.toolDataIn = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolDataOut = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolRename = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolQuery = New System.Windows.Forms.ToolStripButton()
        Me.toolSelect = New System.Windows.Forms.ToolStripButton()
        Me.cbSystem = New System.Windows.Forms.ComboBox()
        Me.lblSystem = New System.Windows.Forms.Label()
        Me.btn_QH = New System.Windows.Forms.Button()
        Me.cbCalcType = New System.Windows.Forms.ComboBox()
        Me.txt_QH = New System.Windows.Forms.TextBox()
        Me.lbl_QH = New System.Windows.Forms.Label()
        Me.gbWeir = New System.Windows.Forms.GroupBox()
        Me.txtCrestHeight = New System.Windows.Forms.TextBox()
        Me.btnProfileName = New System.Windows.Forms.Button()
        Me.txtProfileName = New System.Windows.Forms.TextBox()
        Me.lblProfileName = New System.Windows.Forms.Label()
        Me.txtCrestLevel = New System.Windows.Forms.TextBox()
        Me.lblCrestLevel = New System.Windows.Forms.Label()
        Me.txtHeight = New System.Windows.Forms.TextBox()
        Me.lblHeight = New System.Windows.Forms.Label()
        Me.txtWidth = New System.Windows.Forms.TextBox()
        Me.lblWidth = New System.Windows.Forms.Label()
        Me.cbOverflowShape = New System.Windows.Forms.ComboBox()
        Me.lblOverflowShape = New System.Windows.Forms.Label()
        Me.cbSubType = New System.Windows.Forms.ComboBox()
        Me.lblSubType = New System.Windows.Forms.Label()
        Me.btnSewer = New System.Windows.Forms.Button()
        Me.btnToNode = New System.Windows.Forms.Button()
        Me.btnFromNode = New System.Windows.Forms.Button()
        Me.txtNote = New System.Windows.Forms.TextBox()
        Me.lblNote = New System.Windows.Forms.Label()
        Me.txtSewer = New System.Windows.Forms.TextBox()
        Me.lblSewer = New System.Windows.Forms.Label()
        Me.txtSellaTiaID = New System.Windows.Forms.TextBox()
        Me.lblName = New System.Windows.Forms.Label()
        Me.txtCalcValue = New System.Windows.Forms.TextBox()
        Me.lblCalcValue = New System.Windows.Forms.Label()
        Me.lblCalcType = New System.Windows.Forms.Label()
        Me.txtToNode = New System.Windows.Forms.TextBox()
        Me.lblToNode = New System.Windows.Forms.Label()
        Me.txtFromNode = New System.Windows.Forms.TextBox()
        Me.lblFromNode = New System.Windows.Forms.Label()
        Me.DataGrid = New System.Windows.Forms.DataGridView()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.scMain = New System.Windows.Forms.SplitContainer()
        Me.lblState = New System.Windows.Forms.Label()
        Me.cbState = New System.Windows.Forms.ComboBox()
        Me.ToolStrip1.SuspendLayout()
        Me.gbWeir.SuspendLayout()
        CType(Me.DataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scMain.Panel1.SuspendLayout()
        Me.scMain.Panel2.SuspendLayout()
        Me.scMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolQH, Me.ToolStripSeparator2, Me.toolFce, Me.ToolStripSeparator1, Me.toolQuery, Me.toolSelect})
        Me.ToolStrip1.Location = New System.Drawing.Point(9, 418)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(279, 25)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'toolQH
        '
        Me.toolQH.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.toolQH.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolQH.Name = "toolQH"
        Me.toolQH.Size = New System.Drawing.Size(63, 22)
        Me.toolQH.Text = "QH křivka"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'toolFce
        '
        Me.toolFce.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.toolFce.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolDataIn, Me.toolDataOut, Me.toolRename})
        Me.toolFce.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolFce.Name = "toolFce"
        Me.toolFce.Size = New System.Drawing.Size(61, 22)
        Me.toolFce.Text = "Funkce"
        '
        'toolDataIn
        '
        Me.toolDataIn.Image = CType(resources.GetObject("toolDataIn.Image"), System.Drawing.Image)
        Me.toolDataIn.Name = "toolDataIn"
        Me.toolDataIn.Size = New System.Drawing.Size(213, 22)
        Me.toolDataIn.Text = "Vybraná data do dialogu"
        Me.toolDataIn.ToolTipText = "Vybraná data do dialogu"
        '
        'toolDataOut
        '
        Me.toolDataOut.Image = CType(resources.GetObject("toolDataOut.Image"), System.Drawing.Image)
        Me.toolDataOut.Name = "toolDataOut"
        Me.toolDataOut.Size = New System.Drawing.Size(213, 22)
        Me.toolDataOut.Text = "Nastavit data jako vybraná"
        Me.toolDataOut.ToolTipText = "Nastavit data jako vybraná"
        '
        'toolRename
        '
        Me.toolRename.Name = "toolRename"
        Me.toolRename.Size = New System.Drawing.Size(213, 22)
        Me.toolRename.Text = "Přejmenovat vše"
        Me.toolRename.ToolTipText = "Přejmenovat vše"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'toolQuery
        '
        Me.toolQuery.Image = CType(resources.GetObject("toolQuery.Image"), System.Drawing.Image)
        Me.toolQuery.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.toolQuery.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolQuery.Name = "toolQuery"
        Me.toolQuery.Size = New System.Drawing.Size(49, 22)
        Me.toolQuery.Text = "QBE"
        Me.toolQuery.ToolTipText = "Nastavit dialog pro dotaz"
        '
        'toolSelect
        '
        Me.toolSelect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.toolSelect.Image = CType(resources.GetObject("toolSelect.Image"), System.Drawing.Image)
        Me.toolSelect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSelect.Name = "toolSelect"
        Me.toolSelect.Size = New System.Drawing.Size(82, 22)
        Me.toolSelect.Text = "Provést dotaz"
        '
        'cbSystem
        '
        Me.cbSystem.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSystem.FormattingEnabled = True
        Me.cbSystem.Location = New System.Drawing.Point(89, 81)
        Me.cbSystem.Name = "cbSystem"
        Me.cbSystem.Size = New System.Drawing.Size(100, 21)
        Me.cbSystem.TabIndex = 31
        '
        'lblSystem
        '
        Me.lblSystem.AutoSize = True
        Me.lblSystem.Location = New System.Drawing.Point(3, 85)
        Me.lblSystem.Name = "lblSystem"
        Me.lblSystem.Size = New System.Drawing.Size(44, 13)
        Me.lblSystem.TabIndex = 30
        Me.lblSystem.Text = "Systém:"
        '
        'btn_QH
        '
        Me.btn_QH.FlatAppearance.BorderSize = 0
        Me.btn_QH.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn_QH.Image = CType(resources.GetObject("btn_QH.Image"), System.Drawing.Image)
        Me.btn_QH.Location = New System.Drawing.Point(434, 56)
        Me.btn_QH.Margin = New System.Windows.Forms.Padding(0)
        Me.btn_QH.Name = "btn_QH"
        Me.btn_QH.Size = New System.Drawing.Size(20, 20)
        Me.btn_QH.TabIndex = 28
        Me.btn_QH.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.btn_QH.UseVisualStyleBackColor = True
        '
        'cbCalcType
        '
        Me.cbCalcType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCalcType.FormattingEnabled = True
        Me.cbCalcType.Location = New System.Drawing.Point(301, 3)
        Me.cbCalcType.Name = "cbCalcType"
        Me.cbCalcType.Size = New System.Drawing.Size(133, 21)
        Me.cbCalcType.TabIndex = 17
        '
        'txt_QH
        '
        Me.txt_QH.Location = New System.Drawing.Point(311, 56)
        Me.txt_QH.Name = "txt_QH"
        Me.txt_QH.Size = New System.Drawing.Size(123, 20)
        Me.txt_QH.TabIndex = 27
        '
        'lbl_QH
        '
        Me.lbl_QH.AutoSize = True
        Me.lbl_QH.Location = New System.Drawing.Point(220, 58)
        Me.lbl_QH.Name = "lbl_QH"
        Me.lbl_QH.Size = New System.Drawing.Size(62, 13)
        Me.lbl_QH.TabIndex = 26
        Me.lbl_QH.Text = "Q-H křivka:"
        '
        'gbWeir
        '
        Me.gbWeir.Controls.Add(Me.txtCrestHeight)
        Me.gbWeir.Controls.Add(Me.btnProfileName)
        Me.gbWeir.Controls.Add(Me.txtProfileName)
        Me.gbWeir.Controls.Add(Me.lblProfileName)
        Me.gbWeir.Controls.Add(Me.txtCrestLevel)
        Me.gbWeir.Controls.Add(Me.lblCrestLevel)
        Me.gbWeir.Controls.Add(Me.txtHeight)
        Me.gbWeir.Controls.Add(Me.lblHeight)
        Me.gbWeir.Controls.Add(Me.txtWidth)
        Me.gbWeir.Controls.Add(Me.lblWidth)
        Me.gbWeir.Controls.Add(Me.cbOverflowShape)
        Me.gbWeir.Controls.Add(Me.lblOverflowShape)
        Me.gbWeir.Controls.Add(Me.cbSubType)
        Me.gbWeir.Controls.Add(Me.lblSubType)
        Me.gbWeir.Location = New System.Drawing.Point(0, 135)
        Me.gbWeir.Name = "gbWeir"
        Me.gbWeir.Size = New System.Drawing.Size(454, 100)
        Me.gbWeir.TabIndex = 29
        Me.gbWeir.TabStop = False
        Me.gbWeir.Text = "Specifikace přelivu/odlehčení"
        '
        'txtCrestHeight
        '
        Me.txtCrestHeight.Enabled = False
        Me.txtCrestHeight.Location = New System.Drawing.Point(403, 72)
        Me.txtCrestHeight.Name = "txtCrestHeight"
        Me.txtCrestHeight.Size = New System.Drawing.Size(45, 20)
        Me.txtCrestHeight.TabIndex = 29
        '
        'btnProfileName
        '
        Me.btnProfileName.FlatAppearance.BorderSize = 0
        Me.btnProfileName.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnProfileName.Image = CType(resources.GetObject("btnProfileName.Image"), System.Drawing.Image)
        Me.btnProfileName.Location = New System.Drawing.Point(189, 70)
        Me.btnProfileName.Margin = New System.Windows.Forms.Padding(0)
        Me.btnProfileName.Name = "btnProfileName"
        Me.btnProfileName.Size = New System.Drawing.Size(20, 20)
        Me.btnProfileName.TabIndex = 28
        Me.btnProfileName.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.btnProfileName.UseVisualStyleBackColor = True
        '
        'txtProfileName
        '
        Me.txtProfileName.Location = New System.Drawing.Point(89, 72)
        Me.txtProfileName.Name = "txtProfileName"
        Me.txtProfileName.Size = New System.Drawing.Size(100, 20)
        Me.txtProfileName.TabIndex = 27
        '
        'lblProfileName
        '
        Me.lblProfileName.AutoSize = True
        Me.lblProfileName.Location = New System.Drawing.Point(6, 75)
        Me.lblProfileName.Name = "lblProfileName"
        Me.lblProfileName.Size = New System.Drawing.Size(68, 13)
        Me.lblProfileName.TabIndex = 26
        Me.lblProfileName.Text = "Profil přelivu:"
        '
        'txtCrestLevel
        '
        Me.txtCrestLevel.Location = New System.Drawing.Point(340, 72)
        Me.txtCrestLevel.Name = "txtCrestLevel"
        Me.txtCrestLevel.Size = New System.Drawing.Size(57, 20)
        Me.txtCrestLevel.TabIndex = 25
        '
        'lblCrestLevel
        '
        Me.lblCrestLevel.AutoSize = True
        Me.lblCrestLevel.Location = New System.Drawing.Point(220, 75)
        Me.lblCrestLevel.Name = "lblCrestLevel"
        Me.lblCrestLevel.Size = New System.Drawing.Size(114, 13)
        Me.lblCrestLevel.TabIndex = 24
        Me.lblCrestLevel.Text = "Úroveň hrany [m n.m.]:"
        '
        'txtHeight
        '
        Me.txtHeight.Location = New System.Drawing.Point(377, 46)
        Me.txtHeight.Name = "txtHeight"
        Me.txtHeight.Size = New System.Drawing.Size(57, 20)
        Me.txtHeight.TabIndex = 23
        '
        'lblHeight
        '
        Me.lblHeight.AutoSize = True
        Me.lblHeight.Location = New System.Drawing.Point(220, 48)
        Me.lblHeight.Name = "lblHeight"
        Me.lblHeight.Size = New System.Drawing.Size(89, 13)
        Me.lblHeight.TabIndex = 22
        Me.lblHeight.Text = "Výška otvoru [m]:"
        '
        'txtWidth
        '
        Me.txtWidth.Location = New System.Drawing.Point(377, 19)
        Me.txtWidth.Name = "txtWidth"
        Me.txtWidth.Size = New System.Drawing.Size(57, 20)
        Me.txtWidth.TabIndex = 21
        '
        'lblWidth
        '
        Me.lblWidth.AutoSize = True
        Me.lblWidth.Location = New System.Drawing.Point(220, 21)
        Me.lblWidth.Name = "lblWidth"
        Me.lblWidth.Size = New System.Drawing.Size(83, 13)
        Me.lblWidth.TabIndex = 20
        Me.lblWidth.Text = "Šířka hrany [m]:"
        '
        'cbOverflowShape
        '
        Me.cbOverflowShape.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbOverflowShape.FormattingEnabled = True
        Me.cbOverflowShape.Location = New System.Drawing.Point(89, 46)
        Me.cbOverflowShape.Name = "cbOverflowShape"
        Me.cbOverflowShape.Size = New System.Drawing.Size(100, 21)
        Me.cbOverflowShape.TabIndex = 19
        '
        'lblOverflowShape
        '
        Me.lblOverflowShape.AutoSize = True
        Me.lblOverflowShape.Location = New System.Drawing.Point(6, 49)
        Me.lblOverflowShape.Name = "lblOverflowShape"
        Me.lblOverflowShape.Size = New System.Drawing.Size(67, 13)
        Me.lblOverflowShape.TabIndex = 18
        Me.lblOverflowShape.Text = "Tvar přelivu:"
        '
        'cbSubType
        '
        Me.cbSubType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSubType.FormattingEnabled = True
        Me.cbSubType.Location = New System.Drawing.Point(88, 19)
        Me.cbSubType.Name = "cbSubType"
        Me.cbSubType.Size = New System.Drawing.Size(100, 21)
        Me.cbSubType.TabIndex = 15
        '
        'lblSubType
        '
        Me.lblSubType.AutoSize = True
        Me.lblSubType.Location = New System.Drawing.Point(6, 22)
        Me.lblSubType.Name = "lblSubType"
        Me.lblSubType.Size = New System.Drawing.Size(28, 13)
        Me.lblSubType.TabIndex = 14
        Me.lblSubType.Text = "Typ:"
        '
        'btnSewer
        '
        Me.btnSewer.FlatAppearance.BorderSize = 0
        Me.btnSewer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSewer.Image = CType(resources.GetObject("btnSewer.Image"), System.Drawing.Image)
        Me.btnSewer.Location = New System.Drawing.Point(434, 82)
        Me.btnSewer.Margin = New System.Windows.Forms.Padding(0)
        Me.btnSewer.Name = "btnSewer"
        Me.btnSewer.Size = New System.Drawing.Size(20, 20)
        Me.btnSewer.TabIndex = 23
        Me.btnSewer.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.btnSewer.UseVisualStyleBackColor = True
        '
        'btnToNode
        '
        Me.btnToNode.FlatAppearance.BorderSize = 0
        Me.btnToNode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnToNode.Image = CType(resources.GetObject("btnToNode.Image"), System.Drawing.Image)
        Me.btnToNode.Location = New System.Drawing.Point(189, 28)
        Me.btnToNode.Margin = New System.Windows.Forms.Padding(0)
        Me.btnToNode.Name = "btnToNode"
        Me.btnToNode.Size = New System.Drawing.Size(20, 20)
        Me.btnToNode.TabIndex = 6
        Me.btnToNode.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.btnToNode.UseVisualStyleBackColor = True
        '
        'btnFromNode
        '
        Me.btnFromNode.FlatAppearance.BorderSize = 0
        Me.btnFromNode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnFromNode.Image = CType(resources.GetObject("btnFromNode.Image"), System.Drawing.Image)
        Me.btnFromNode.Location = New System.Drawing.Point(189, 3)
        Me.btnFromNode.Margin = New System.Windows.Forms.Padding(0)
        Me.btnFromNode.Name = "btnFromNode"
        Me.btnFromNode.Size = New System.Drawing.Size(20, 20)
        Me.btnFromNode.TabIndex = 2
        Me.btnFromNode.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnFromNode.UseVisualStyleBackColor = True
        '
        'txtNote
        '
        Me.txtNote.Location = New System.Drawing.Point(88, 241)
        Me.txtNote.Name = "txtNote"
        Me.txtNote.Size = New System.Drawing.Size(367, 20)
        Me.txtNote.TabIndex = 27
        '
        'lblNote
        '
        Me.lblNote.AutoSize = True
        Me.lblNote.Location = New System.Drawing.Point(1, 244)
        Me.lblNote.Name = "lblNote"
        Me.lblNote.Size = New System.Drawing.Size(60, 13)
        Me.lblNote.TabIndex = 26
        Me.lblNote.Text = "Poznámka:"
        '
        'txtSewer
        '
        Me.txtSewer.Location = New System.Drawing.Point(311, 82)
        Me.txtSewer.Name = "txtSewer"
        Me.txtSewer.Size = New System.Drawing.Size(123, 20)
        Me.txtSewer.TabIndex = 22
        '
        'lblSewer
        '
        Me.lblSewer.AutoSize = True
        Me.lblSewer.Location = New System.Drawing.Point(220, 85)
        Me.lblSewer.Name = "lblSewer"
        Me.lblSewer.Size = New System.Drawing.Size(38, 13)
        Me.lblSewer.TabIndex = 21
        Me.lblSewer.Text = "Stoka:"
        '
        'txtSellaTiaID
        '
        Me.txtSellaTiaID.Location = New System.Drawing.Point(89, 55)
        Me.txtSellaTiaID.Name = "txtSellaTiaID"
        Me.txtSellaTiaID.Size = New System.Drawing.Size(100, 20)
        Me.txtSellaTiaID.TabIndex = 11
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(2, 58)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(41, 13)
        Me.lblName.TabIndex = 10
        Me.lblName.Text = "Název:"
        '
        'txtCalcValue
        '
        Me.txtCalcValue.Location = New System.Drawing.Point(377, 30)
        Me.txtCalcValue.Name = "txtCalcValue"
        Me.txtCalcValue.Size = New System.Drawing.Size(57, 20)
        Me.txtCalcValue.TabIndex = 9
        '
        'lblCalcValue
        '
        Me.lblCalcValue.AutoSize = True
        Me.lblCalcValue.Location = New System.Drawing.Point(220, 32)
        Me.lblCalcValue.Name = "lblCalcValue"
        Me.lblCalcValue.Size = New System.Drawing.Size(110, 13)
        Me.lblCalcValue.TabIndex = 8
        Me.lblCalcValue.Text = "Hodnota pro výpočet:"
        '
        'lblCalcType
        '
        Me.lblCalcType.AutoSize = True
        Me.lblCalcType.Location = New System.Drawing.Point(220, 6)
        Me.lblCalcType.Name = "lblCalcType"
        Me.lblCalcType.Size = New System.Drawing.Size(69, 13)
        Me.lblCalcType.TabIndex = 3
        Me.lblCalcType.Text = "Typ výpočtu:"
        '
        'txtToNode
        '
        Me.txtToNode.Enabled = False
        Me.txtToNode.Location = New System.Drawing.Point(89, 29)
        Me.txtToNode.Name = "txtToNode"
        Me.txtToNode.Size = New System.Drawing.Size(100, 20)
        Me.txtToNode.TabIndex = 7
        '
        'lblToNode
        '
        Me.lblToNode.AutoSize = True
        Me.lblToNode.Location = New System.Drawing.Point(2, 32)
        Me.lblToNode.Name = "lblToNode"
        Me.lblToNode.Size = New System.Drawing.Size(71, 13)
        Me.lblToNode.TabIndex = 5
        Me.lblToNode.Text = "Dolní šachta:"
        '
        'txtFromNode
        '
        Me.txtFromNode.Enabled = False
        Me.txtFromNode.Location = New System.Drawing.Point(89, 3)
        Me.txtFromNode.Name = "txtFromNode"
        Me.txtFromNode.Size = New System.Drawing.Size(100, 20)
        Me.txtFromNode.TabIndex = 1
        '
        'lblFromNode
        '
        Me.lblFromNode.AutoSize = True
        Me.lblFromNode.Location = New System.Drawing.Point(2, 6)
        Me.lblFromNode.Name = "lblFromNode"
        Me.lblFromNode.Size = New System.Drawing.Size(72, 13)
        Me.lblFromNode.TabIndex = 0
        Me.lblFromNode.Text = "Horní šachta:"
        '
        'DataGrid
        '
        Me.DataGrid.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.DataGrid.AllowUserToAddRows = False
        Me.DataGrid.AllowUserToDeleteRows = False
        Me.DataGrid.AllowUserToResizeRows = False
        Me.DataGrid.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.DataGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.DataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DataGrid.Location = New System.Drawing.Point(0, 0)
        Me.DataGrid.Name = "DataGrid"
        Me.DataGrid.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.DataGrid.RowHeadersWidth = 20
        Me.DataGrid.RowTemplate.Height = 18
        Me.DataGrid.Size = New System.Drawing.Size(460, 119)
        Me.DataGrid.TabIndex = 28
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.btnApply, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(325, 414)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'btnApply
        '
        Me.btnApply.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnApply.Location = New System.Drawing.Point(3, 3)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(67, 23)
        Me.btnApply.TabIndex = 0
        Me.btnApply.Text = "Použít"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Location = New System.Drawing.Point(76, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(67, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Zavřít"
        '
        'scMain
        '
        Me.scMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.scMain.Location = New System.Drawing.Point(12, 12)
        Me.scMain.Name = "scMain"
        Me.scMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'scMain.Panel1
        '
        Me.scMain.Panel1.Controls.Add(Me.lblState)
        Me.scMain.Panel1.Controls.Add(Me.cbState)
        Me.scMain.Panel1.Controls.Add(Me.cbSystem)
        Me.scMain.Panel1.Controls.Add(Me.lblFromNode)
        Me.scMain.Panel1.Controls.Add(Me.lblSystem)
        Me.scMain.Panel1.Controls.Add(Me.txtFromNode)
        Me.scMain.Panel1.Controls.Add(Me.btn_QH)
        Me.scMain.Panel1.Controls.Add(Me.lblToNode)
        Me.scMain.Panel1.Controls.Add(Me.cbCalcType)
        Me.scMain.Panel1.Controls.Add(Me.txtToNode)
        Me.scMain.Panel1.Controls.Add(Me.txt_QH)
        Me.scMain.Panel1.Controls.Add(Me.lblCalcType)
        Me.scMain.Panel1.Controls.Add(Me.lbl_QH)
        Me.scMain.Panel1.Controls.Add(Me.lblCalcValue)
        Me.scMain.Panel1.Controls.Add(Me.gbWeir)
        Me.scMain.Panel1.Controls.Add(Me.txtCalcValue)
        Me.scMain.Panel1.Controls.Add(Me.btnSewer)
        Me.scMain.Panel1.Controls.Add(Me.lblName)
        Me.scMain.Panel1.Controls.Add(Me.btnToNode)
        Me.scMain.Panel1.Controls.Add(Me.txtSellaTiaID)
        Me.scMain.Panel1.Controls.Add(Me.btnFromNode)
        Me.scMain.Panel1.Controls.Add(Me.lblSewer)
        Me.scMain.Panel1.Controls.Add(Me.txtNote)
        Me.scMain.Panel1.Controls.Add(Me.txtSewer)
        Me.scMain.Panel1.Controls.Add(Me.lblNote)
        '
        'scMain.Panel2
        '
        Me.scMain.Panel2.Controls.Add(Me.DataGrid)
        Me.scMain.Size = New System.Drawing.Size(460, 392)
        Me.scMain.SplitterDistance = 269
        Me.scMain.TabIndex = 3
        '
        'lblState
        '
        Me.lblState.AutoSize = True
        Me.lblState.Location = New System.Drawing.Point(3, 111)
        Me.lblState.Name = "lblState"
        Me.lblState.Size = New System.Drawing.Size(32, 13)
        Me.lblState.TabIndex = 45
        Me.lblState.Text = "Stav:"
        '
        'cbState
        '
        Me.cbState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbState.FormattingEnabled = True
        Me.cbState.Location = New System.Drawing.Point(89, 108)
        Me.cbState.Name = "cbState"
        Me.cbState.Size = New System.Drawing.Size(100, 21)
        Me.cbState.TabIndex = 46
        '
        'sellaTiaObvebexObjektOK
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(481, 452)
        Me.Controls.Add(Me.scMain)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "sellaTiaObvebexObjektOK"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Editor přelivu"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.gbWeir.ResumeLayout(False)
        Me.gbWeir.PerformLayout()
        CType(Me.DataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.scMain.Panel1.ResumeLayout(False)
        Me.scMain.Panel1.PerformLayout()
        Me.scMain.Panel2.ResumeLayout(False)
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scMain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents toolQH As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolQuery As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolSelect As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSewer As System.Windows.Forms.Button
    Friend WithEvents btnToNode As System.Windows.Forms.Button
    Friend WithEvents btnFromNode As System.Windows.Forms.Button
    Friend WithEvents txtNote As System.Windows.Forms.TextBox
    Friend WithEvents lblNote As System.Windows.Forms.Label
    Friend WithEvents txtSewer As System.Windows.Forms.TextBox
    Friend WithEvents lblSewer As System.Windows.Forms.Label
    Friend WithEvents cbCalcType As System.Windows.Forms.ComboBox
    Friend WithEvents cbSubType As System.Windows.Forms.ComboBox
    Friend WithEvents lblSubType As System.Windows.Forms.Label
    Friend WithEvents txtSellaTiaID As System.Windows.Forms.TextBox
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtCalcValue As System.Windows.Forms.TextBox
    Friend WithEvents lblCalcValue As System.Windows.Forms.Label
    Friend WithEvents lblCalcType As System.Windows.Forms.Label
    Friend WithEvents txtToNode As System.Windows.Forms.TextBox
    Friend WithEvents lblToNode As System.Windows.Forms.Label
    Friend WithEvents txtFromNode As System.Windows.Forms.TextBox
    Friend WithEvents lblFromNode As System.Windows.Forms.Label
    Friend WithEvents DataGrid As System.Windows.Forms.DataGridView
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents gbWeir As System.Windows.Forms.GroupBox
    Friend WithEvents txtCrestLevel As System.Windows.Forms.TextBox
    Friend WithEvents lblCrestLevel As System.Windows.Forms.Label
    Friend WithEvents txtHeight As System.Windows.Forms.TextBox
    Friend WithEvents lblHeight As System.Windows.Forms.Label
    Friend WithEvents txtWidth As System.Windows.Forms.TextBox
    Friend WithEvents lblWidth As System.Windows.Forms.Label
    Friend WithEvents cbOverflowShape As System.Windows.Forms.ComboBox
    Friend WithEvents lblOverflowShape As System.Windows.Forms.Label
    Friend WithEvents btn_QH As System.Windows.Forms.Button
    Friend WithEvents txt_QH As System.Windows.Forms.TextBox
    Friend WithEvents lbl_QH As System.Windows.Forms.Label
    Friend WithEvents cbSystem As System.Windows.Forms.ComboBox
    Friend WithEvents lblSystem As System.Windows.Forms.Label
    Friend WithEvents btnProfileName As System.Windows.Forms.Button
    Friend WithEvents txtProfileName As System.Windows.Forms.TextBox
    Friend WithEvents lblProfileName As System.Windows.Forms.Label
    Friend WithEvents toolFce As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents toolDataIn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolDataOut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolRename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents scMain As System.Windows.Forms.SplitContainer
    Friend WithEvents txtCrestHeight As System.Windows.Forms.TextBox
    Friend WithEvents lblState As System.Windows.Forms.Label
    Friend WithEvents cbState As System.Windows.Forms.ComboBox
End Class
