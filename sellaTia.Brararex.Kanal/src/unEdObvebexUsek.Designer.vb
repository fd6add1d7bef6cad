Partial Class sellaTiaObvebexUsek
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(sellaTiaObvebexUsek))
        Me.TableLayoutPanel1 = New TableLayoutPanel
        Me.btnApply = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnSewer = New System.Windows.Forms.Button
        Me.btnMaterial = New System.Windows.Forms.Button
        Me.btnToNode = New System.Windows.Forms.Button
        Me.btnFromNode = New System.Windows.Forms.Button
        Me.txtNote = New System.Windows.Forms.TextBox
        Me.lblNote = New System.Windows.Forms.Label
        Me.txtSewer = New System.Windows.Forms.TextBox
        Me.lblSewer = New System.Windows.Forms.Label
        Me.txtMaterial = New System.Windows.Forms.TextBox
        Me.lblMaterial = New System.Windows.Forms.Label
        Me.cbSystem = New System.Windows.Forms.ComboBox
        Me.lblSystem = New System.Windows.Forms.Label
        Me.gbProfile = New System.Windows.Forms.GroupBox
        Me.btnProfileName = New System.Windows.Forms.Button
        Me.txtProfileHeight = New System.Windows.Forms.TextBox
        Me.lblProfileHeight = New System.Windows.Forms.Label
        Me.txtProfileWidth = New System.Windows.Forms.TextBox
        Me.lblProfileWidth = New System.Windows.Forms.Label
        Me.txtProfileName = New System.Windows.Forms.TextBox
        Me.lblProfileName = New System.Windows.Forms.Label
        Me.cbProfileType = New System.Windows.Forms.ComboBox
        Me.lblProfiletype = New System.Windows.Forms.Label
        Me.cbSubType = New System.Windows.Forms.ComboBox
        Me.lblSubType = New System.Windows.Forms.Label
        Me.txtSellaTiaID = New System.Windows.Forms.TextBox
        Me.lblName = New System.Windows.Forms.Label
        Me.txtCLength = New System.Windows.Forms.TextBox
        Me.txtLength = New System.Windows.Forms.TextBox
        Me.lblLength = New System.Windows.Forms.Label
        Me.txtCSlope = New System.Windows.Forms.TextBox
        Me.txtSlope = New System.Windows.Forms.TextBox
        Me.lblSlope = New System.Windows.Forms.Label
        Me.txtDwnLevel = New System.Windows.Forms.TextBox
        Me.lblDwnLevel = New System.Windows.Forms.Label
        Me.txtUpLevel = New System.Windows.Forms.TextBox
        Me.lblUpLevel = New System.Windows.Forms.Label
        Me.txtToNode = New System.Windows.Forms.TextBox
        Me.lblToNode = New System.Windows.Forms.Label
        Me.txtFromNode = New System.Windows.Forms.TextBox
        Me.lblFromNode = New System.Windows.Forms.Label
        Me.DataGrid = New System.Windows.Forms.DataGridView
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.toolFce = New System.Windows.Forms.ToolStripSplitButton
        Me.toolDataIn = New System.Windows.Forms.ToolStripMenuItem
        Me.toolDataOut = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.toolRename = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.toolRecomputeLS = New System.Windows.Forms.ToolStripMenuItem
        Me.toolRecomputeQV = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.toolSumCapacity = New System.Windows.Forms.ToolStripMenuItem
        Me.toolFillVertexesByInvert = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.toolQuery = New System.Windows.Forms.ToolStripButton
        Me.toolSelect = New System.Windows.Forms.ToolStripButton
        Me.gbDesign = New System.Windows.Forms.GroupBox
        Me.txtDesignProfileHydraulicRadius = New System.Windows.Forms.TextBox
        Me.lblDesignProfileHydraulicRadius = New System.Windows.Forms.Label
        Me.txtDesignProfileWaterDepth = New System.Windows.Forms.TextBox
        Me.lblDesignProfileWaterDepth = New System.Windows.Forms.Label
        Me.bDesign = New System.Windows.Forms.Button
        Me.txtDesignProfileArea = New System.Windows.Forms.TextBox
        Me.lblDesignProfileArea = New System.Windows.Forms.Label
        Me.txtDesignProfileVelocity = New System.Windows.Forms.TextBox
        Me.lblDesignProfileVelocity = New System.Windows.Forms.Label
        Me.txtDesignProfileVkap = New System.Windows.Forms.TextBox
        Me.lblDesignProfileVkap = New System.Windows.Forms.Label
        Me.txtDesignProfileQkap = New System.Windows.Forms.TextBox
        Me.lblDesignProfileQmax = New System.Windows.Forms.Label
        Me.txtDesignProfileName = New System.Windows.Forms.TextBox
        Me.lblDesignProfileName = New System.Windows.Forms.Label
        Me.txtDesignProfileSize = New System.Windows.Forms.TextBox
        Me.lblDesignProfileSize = New System.Windows.Forms.Label
        Me.gbPresent = New System.Windows.Forms.GroupBox
        Me.txtFr = New System.Windows.Forms.TextBox
        Me.lblFr = New System.Windows.Forms.Label
        Me.txtTu = New System.Windows.Forms.TextBox
        Me.lblTu = New System.Windows.Forms.Label
        Me.lblComputed = New System.Windows.Forms.Label
        Me.bPresentCapacity = New System.Windows.Forms.Button
        Me.bPresentH = New System.Windows.Forms.Button
        Me.txtH = New System.Windows.Forms.TextBox
        Me.lblR = New System.Windows.Forms.Label
        Me.txtR = New System.Windows.Forms.TextBox
        Me.lblH = New System.Windows.Forms.Label
        Me.txtS = New System.Windows.Forms.TextBox
        Me.lblS = New System.Windows.Forms.Label
        Me.bPresentQ = New System.Windows.Forms.Button
        Me.txtImin = New System.Windows.Forms.TextBox
        Me.lblImin = New System.Windows.Forms.Label
        Me.txtVkap = New System.Windows.Forms.TextBox
        Me.lblVkap = New System.Windows.Forms.Label
        Me.txtVmax = New System.Windows.Forms.TextBox
        Me.lblVmax = New System.Windows.Forms.Label
        Me.txtQkap = New System.Windows.Forms.TextBox
        Me.lblQkap = New System.Windows.Forms.Label
        Me.txtQmax = New System.Windows.Forms.TextBox
        Me.lblQmax = New System.Windows.Forms.Label
        Me.bLength = New System.Windows.Forms.Button
        Me.bSlope = New System.Windows.Forms.Button
        Me.tcPanel = New System.Windows.Forms.TabControl
        Me.tpBasic = New System.Windows.Forms.TabPage
        Me.txtToNodeLevelInfo = New System.Windows.Forms.TextBox
        Me.txtFromNodeLevelInfo = New System.Windows.Forms.TextBox
        Me.txtToNodeDwnDepth = New System.Windows.Forms.TextBox
        Me.txtFromNodeUpDepth = New System.Windows.Forms.TextBox
        Me.lblState = New System.Windows.Forms.Label
        Me.cbState = New System.Windows.Forms.ComboBox
        Me.btnCatchment = New System.Windows.Forms.Button
        Me.txtCatchment = New System.Windows.Forms.TextBox
        Me.lblCatchment = New System.Windows.Forms.Label
        Me.tpHydraulicValues = New System.Windows.Forms.TabPage
        Me.tcCharacteristics = New System.Windows.Forms.TabPage
        Me.cbHWSPR = New System.Windows.Forms.ComboBox
        Me.bCharGraph = New System.Windows.Forms.Button
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer
        Me.gHWSPR = New System.Windows.Forms.DataGridView
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.zgHWSPR = New ZedGraph.ZedGraphControl
        Me.scMain = New System.Windows.Forms.SplitContainer
        Me.toolRecomputeSfromL = New System.Windows.Forms.ToolStripMenuItem
        Me.TableLayoutPanel1.SuspendLayout()
        Me.gbProfile.SuspendLayout()
        CType(Me.DataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.gbDesign.SuspendLayout()
        Me.gbPresent.SuspendLayout()
        Me.tcPanel.SuspendLayout()
        Me.tpBasic.SuspendLayout()
        Me.tpHydraulicValues.SuspendLayout()
        Me.tcCharacteristics.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        CType(Me.gHWSPR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scMain.Panel1.SuspendLayout()
        Me.scMain.Panel2.SuspendLayout()
        Me.scMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.btnApply, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(353, 483)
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
        'btnSewer
        '
        Me.btnSewer.FlatAppearance.BorderSize = 0
        Me.btnSewer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSewer.Image = CType(resources.GetObject("btnSewer.Image"), System.Drawing.Image)
        Me.btnSewer.Location = New System.Drawing.Point(440, 245)
        Me.btnSewer.Margin = New System.Windows.Forms.Padding(0)
        Me.btnSewer.Name = "btnSewer"
        Me.btnSewer.Size = New System.Drawing.Size(20, 20)
        Me.btnSewer.TabIndex = 30
        Me.btnSewer.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.btnSewer.UseVisualStyleBackColor = True
        '
        'btnMaterial
        '
        Me.btnMaterial.FlatAppearance.BorderSize = 0
        Me.btnMaterial.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMaterial.Image = CType(resources.GetObject("btnMaterial.Image"), System.Drawing.Image)
        Me.btnMaterial.Location = New System.Drawing.Point(221, 245)
        Me.btnMaterial.Margin = New System.Windows.Forms.Padding(0)
        Me.btnMaterial.Name = "btnMaterial"
        Me.btnMaterial.Size = New System.Drawing.Size(20, 20)
        Me.btnMaterial.TabIndex = 27
        Me.btnMaterial.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.btnMaterial.UseVisualStyleBackColor = True
        '
        'btnToNode
        '
        Me.btnToNode.FlatAppearance.BorderSize = 0
        Me.btnToNode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnToNode.Image = CType(resources.GetObject("btnToNode.Image"), System.Drawing.Image)
        Me.btnToNode.Location = New System.Drawing.Point(193, 29)
        Me.btnToNode.Margin = New System.Windows.Forms.Padding(0)
        Me.btnToNode.Name = "btnToNode"
        Me.btnToNode.Size = New System.Drawing.Size(20, 20)
        Me.btnToNode.TabIndex = 7
        Me.btnToNode.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.btnToNode.UseVisualStyleBackColor = True
        '
        'btnFromNode
        '
        Me.btnFromNode.FlatAppearance.BorderSize = 0
        Me.btnFromNode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnFromNode.Image = CType(resources.GetObject("btnFromNode.Image"), System.Drawing.Image)
        Me.btnFromNode.Location = New System.Drawing.Point(193, 4)
        Me.btnFromNode.Margin = New System.Windows.Forms.Padding(0)
        Me.btnFromNode.Name = "btnFromNode"
        Me.btnFromNode.Size = New System.Drawing.Size(20, 20)
        Me.btnFromNode.TabIndex = 2
        Me.btnFromNode.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnFromNode.UseVisualStyleBackColor = True
        '
        'txtNote
        '
        Me.txtNote.Location = New System.Drawing.Point(93, 271)
        Me.txtNote.Name = "txtNote"
        Me.txtNote.Size = New System.Drawing.Size(375, 20)
        Me.txtNote.TabIndex = 34
        '
        'lblNote
        '
        Me.lblNote.AutoSize = True
        Me.lblNote.Location = New System.Drawing.Point(6, 274)
        Me.lblNote.Name = "lblNote"
        Me.lblNote.Size = New System.Drawing.Size(60, 13)
        Me.lblNote.TabIndex = 33
        Me.lblNote.Text = "Poznámka:"
        '
        'txtSewer
        '
        Me.txtSewer.Location = New System.Drawing.Point(348, 245)
        Me.txtSewer.Name = "txtSewer"
        Me.txtSewer.Size = New System.Drawing.Size(92, 20)
        Me.txtSewer.TabIndex = 29
        '
        'lblSewer
        '
        Me.lblSewer.AutoSize = True
        Me.lblSewer.Location = New System.Drawing.Point(250, 248)
        Me.lblSewer.Name = "lblSewer"
        Me.lblSewer.Size = New System.Drawing.Size(38, 13)
        Me.lblSewer.TabIndex = 28
        Me.lblSewer.Text = "Stoka:"
        '
        'txtMaterial
        '
        Me.txtMaterial.Location = New System.Drawing.Point(93, 245)
        Me.txtMaterial.Name = "txtMaterial"
        Me.txtMaterial.Size = New System.Drawing.Size(128, 20)
        Me.txtMaterial.TabIndex = 26
        '
        'lblMaterial
        '
        Me.lblMaterial.AutoSize = True
        Me.lblMaterial.Location = New System.Drawing.Point(6, 248)
        Me.lblMaterial.Name = "lblMaterial"
        Me.lblMaterial.Size = New System.Drawing.Size(47, 13)
        Me.lblMaterial.TabIndex = 25
        Me.lblMaterial.Text = "Materiál:"
        '
        'cbSystem
        '
        Me.cbSystem.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSystem.FormattingEnabled = True
        Me.cbSystem.Location = New System.Drawing.Point(93, 82)
        Me.cbSystem.Name = "cbSystem"
        Me.cbSystem.Size = New System.Drawing.Size(100, 21)
        Me.cbSystem.TabIndex = 23
        '
        'lblSystem
        '
        Me.lblSystem.AutoSize = True
        Me.lblSystem.Location = New System.Drawing.Point(6, 85)
        Me.lblSystem.Name = "lblSystem"
        Me.lblSystem.Size = New System.Drawing.Size(44, 13)
        Me.lblSystem.TabIndex = 22
        Me.lblSystem.Text = "Systém:"
        '
        'gbProfile
        '
        Me.gbProfile.Controls.Add(Me.btnProfileName)
        Me.gbProfile.Controls.Add(Me.txtProfileHeight)
        Me.gbProfile.Controls.Add(Me.lblProfileHeight)
        Me.gbProfile.Controls.Add(Me.txtProfileWidth)
        Me.gbProfile.Controls.Add(Me.lblProfileWidth)
        Me.gbProfile.Controls.Add(Me.txtProfileName)
        Me.gbProfile.Controls.Add(Me.lblProfileName)
        Me.gbProfile.Controls.Add(Me.cbProfileType)
        Me.gbProfile.Controls.Add(Me.lblProfiletype)
        Me.gbProfile.Location = New System.Drawing.Point(6, 136)
        Me.gbProfile.Name = "gbProfile"
        Me.gbProfile.Size = New System.Drawing.Size(462, 76)
        Me.gbProfile.TabIndex = 24
        Me.gbProfile.TabStop = False
        Me.gbProfile.Text = "Specifikace profilu:"
        '
        'btnProfileName
        '
        Me.btnProfileName.FlatAppearance.BorderSize = 0
        Me.btnProfileName.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnProfileName.Image = CType(resources.GetObject("btnProfileName.Image"), System.Drawing.Image)
        Me.btnProfileName.Location = New System.Drawing.Point(215, 46)
        Me.btnProfileName.Margin = New System.Windows.Forms.Padding(0)
        Me.btnProfileName.Name = "btnProfileName"
        Me.btnProfileName.Size = New System.Drawing.Size(20, 20)
        Me.btnProfileName.TabIndex = 7
        Me.btnProfileName.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.btnProfileName.UseVisualStyleBackColor = True
        '
        'txtProfileHeight
        '
        Me.txtProfileHeight.Location = New System.Drawing.Point(342, 45)
        Me.txtProfileHeight.Name = "txtProfileHeight"
        Me.txtProfileHeight.Size = New System.Drawing.Size(57, 20)
        Me.txtProfileHeight.TabIndex = 5
        '
        'lblProfileHeight
        '
        Me.lblProfileHeight.AutoSize = True
        Me.lblProfileHeight.Location = New System.Drawing.Point(244, 48)
        Me.lblProfileHeight.Name = "lblProfileHeight"
        Me.lblProfileHeight.Size = New System.Drawing.Size(56, 13)
        Me.lblProfileHeight.TabIndex = 8
        Me.lblProfileHeight.Text = "Výška [m]:"
        '
        'txtProfileWidth
        '
        Me.txtProfileWidth.Location = New System.Drawing.Point(342, 19)
        Me.txtProfileWidth.Name = "txtProfileWidth"
        Me.txtProfileWidth.Size = New System.Drawing.Size(57, 20)
        Me.txtProfileWidth.TabIndex = 3
        '
        'lblProfileWidth
        '
        Me.lblProfileWidth.AutoSize = True
        Me.lblProfileWidth.Location = New System.Drawing.Point(244, 22)
        Me.lblProfileWidth.Name = "lblProfileWidth"
        Me.lblProfileWidth.Size = New System.Drawing.Size(54, 13)
        Me.lblProfileWidth.TabIndex = 2
        Me.lblProfileWidth.Text = "Šířka [m]:"
        '
        'txtProfileName
        '
        Me.txtProfileName.Location = New System.Drawing.Point(87, 46)
        Me.txtProfileName.Name = "txtProfileName"
        Me.txtProfileName.Size = New System.Drawing.Size(128, 20)
        Me.txtProfileName.TabIndex = 6
        '
        'lblProfileName
        '
        Me.lblProfileName.AutoSize = True
        Me.lblProfileName.Location = New System.Drawing.Point(6, 49)
        Me.lblProfileName.Name = "lblProfileName"
        Me.lblProfileName.Size = New System.Drawing.Size(41, 13)
        Me.lblProfileName.TabIndex = 4
        Me.lblProfileName.Text = "Název:"
        '
        'cbProfileType
        '
        Me.cbProfileType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbProfileType.FormattingEnabled = True
        Me.cbProfileType.Location = New System.Drawing.Point(87, 19)
        Me.cbProfileType.Name = "cbProfileType"
        Me.cbProfileType.Size = New System.Drawing.Size(100, 21)
        Me.cbProfileType.TabIndex = 1
        '
        'lblProfiletype
        '
        Me.lblProfiletype.AutoSize = True
        Me.lblProfiletype.Location = New System.Drawing.Point(6, 22)
        Me.lblProfiletype.Name = "lblProfiletype"
        Me.lblProfiletype.Size = New System.Drawing.Size(28, 13)
        Me.lblProfiletype.TabIndex = 0
        Me.lblProfiletype.Text = "Typ:"
        '
        'cbSubType
        '
        Me.cbSubType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSubType.FormattingEnabled = True
        Me.cbSubType.Location = New System.Drawing.Point(93, 218)
        Me.cbSubType.Name = "cbSubType"
        Me.cbSubType.Size = New System.Drawing.Size(128, 21)
        Me.cbSubType.TabIndex = 18
        '
        'lblSubType
        '
        Me.lblSubType.AutoSize = True
        Me.lblSubType.Location = New System.Drawing.Point(6, 221)
        Me.lblSubType.Name = "lblSubType"
        Me.lblSubType.Size = New System.Drawing.Size(28, 13)
        Me.lblSubType.TabIndex = 17
        Me.lblSubType.Text = "Typ:"
        '
        'txtSellaTiaID
        '
        Me.txtSellaTiaID.Location = New System.Drawing.Point(93, 56)
        Me.txtSellaTiaID.Name = "txtSellaTiaID"
        Me.txtSellaTiaID.Size = New System.Drawing.Size(100, 20)
        Me.txtSellaTiaID.TabIndex = 13
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(6, 59)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(41, 13)
        Me.lblName.TabIndex = 12
        Me.lblName.Text = "Název:"
        '
        'txtCLength
        '
        Me.txtCLength.Enabled = False
        Me.txtCLength.Location = New System.Drawing.Point(411, 109)
        Me.txtCLength.Name = "txtCLength"
        Me.txtCLength.Size = New System.Drawing.Size(57, 20)
        Me.txtCLength.TabIndex = 21
        Me.txtCLength.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtLength
        '
        Me.txtLength.Location = New System.Drawing.Point(348, 109)
        Me.txtLength.Name = "txtLength"
        Me.txtLength.Size = New System.Drawing.Size(57, 20)
        Me.txtLength.TabIndex = 20
        '
        'lblLength
        '
        Me.lblLength.AutoSize = True
        Me.lblLength.Location = New System.Drawing.Point(237, 112)
        Me.lblLength.Name = "lblLength"
        Me.lblLength.Size = New System.Drawing.Size(55, 13)
        Me.lblLength.TabIndex = 19
        Me.lblLength.Text = "Délka [m]:"
        '
        'txtCSlope
        '
        Me.txtCSlope.Enabled = False
        Me.txtCSlope.Location = New System.Drawing.Point(411, 88)
        Me.txtCSlope.Name = "txtCSlope"
        Me.txtCSlope.Size = New System.Drawing.Size(57, 20)
        Me.txtCSlope.TabIndex = 16
        Me.txtCSlope.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtSlope
        '
        Me.txtSlope.Location = New System.Drawing.Point(348, 88)
        Me.txtSlope.Name = "txtSlope"
        Me.txtSlope.Size = New System.Drawing.Size(57, 20)
        Me.txtSlope.TabIndex = 15
        '
        'lblSlope
        '
        Me.lblSlope.AutoSize = True
        Me.lblSlope.Location = New System.Drawing.Point(237, 91)
        Me.lblSlope.Name = "lblSlope"
        Me.lblSlope.Size = New System.Drawing.Size(57, 13)
        Me.lblSlope.TabIndex = 14
        Me.lblSlope.Text = "Sklon [‰]:"
        '
        'txtDwnLevel
        '
        Me.txtDwnLevel.Location = New System.Drawing.Point(348, 46)
        Me.txtDwnLevel.Name = "txtDwnLevel"
        Me.txtDwnLevel.Size = New System.Drawing.Size(57, 20)
        Me.txtDwnLevel.TabIndex = 10
        '
        'lblDwnLevel
        '
        Me.lblDwnLevel.AutoSize = True
        Me.lblDwnLevel.Location = New System.Drawing.Point(237, 48)
        Me.lblDwnLevel.Name = "lblDwnLevel"
        Me.lblDwnLevel.Size = New System.Drawing.Size(98, 13)
        Me.lblDwnLevel.TabIndex = 9
        Me.lblDwnLevel.Text = "Dolní napojení [m]:"
        '
        'txtUpLevel
        '
        Me.txtUpLevel.Location = New System.Drawing.Point(348, 4)
        Me.txtUpLevel.Name = "txtUpLevel"
        Me.txtUpLevel.Size = New System.Drawing.Size(57, 20)
        Me.txtUpLevel.TabIndex = 4
        '
        'lblUpLevel
        '
        Me.lblUpLevel.AutoSize = True
        Me.lblUpLevel.Location = New System.Drawing.Point(237, 7)
        Me.lblUpLevel.Name = "lblUpLevel"
        Me.lblUpLevel.Size = New System.Drawing.Size(99, 13)
        Me.lblUpLevel.TabIndex = 3
        Me.lblUpLevel.Text = "Horní napojení [m]:"
        '
        'txtToNode
        '
        Me.txtToNode.Enabled = False
        Me.txtToNode.Location = New System.Drawing.Point(93, 30)
        Me.txtToNode.Name = "txtToNode"
        Me.txtToNode.Size = New System.Drawing.Size(100, 20)
        Me.txtToNode.TabIndex = 8
        '
        'lblToNode
        '
        Me.lblToNode.AutoSize = True
        Me.lblToNode.Location = New System.Drawing.Point(6, 33)
        Me.lblToNode.Name = "lblToNode"
        Me.lblToNode.Size = New System.Drawing.Size(71, 13)
        Me.lblToNode.TabIndex = 6
        Me.lblToNode.Text = "Dolní šachta:"
        '
        'txtFromNode
        '
        Me.txtFromNode.Enabled = False
        Me.txtFromNode.Location = New System.Drawing.Point(93, 4)
        Me.txtFromNode.Name = "txtFromNode"
        Me.txtFromNode.Size = New System.Drawing.Size(100, 20)
        Me.txtFromNode.TabIndex = 1
        '
        'lblFromNode
        '
        Me.lblFromNode.AutoSize = True
        Me.lblFromNode.Location = New System.Drawing.Point(6, 7)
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
        Me.DataGrid.Size = New System.Drawing.Size(486, 130)
        Me.DataGrid.TabIndex = 35
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolFce, Me.ToolStripSeparator1, Me.toolQuery, Me.toolSelect})
        Me.ToolStrip1.Location = New System.Drawing.Point(11, 487)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(241, 25)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'toolFce
        '
        Me.toolFce.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.toolFce.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolDataIn, Me.toolDataOut, Me.ToolStripSeparator2, Me.toolRename, Me.ToolStripSeparator3, Me.toolRecomputeSfromL, Me.toolRecomputeLS, Me.toolRecomputeQV, Me.ToolStripSeparator4, Me.toolSumCapacity, Me.toolFillVertexesByInvert})
        Me.toolFce.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolFce.Name = "toolFce"
        Me.toolFce.Size = New System.Drawing.Size(61, 22)
        Me.toolFce.Text = "Funkce"
        '
        'toolDataIn
        '
        Me.toolDataIn.Image = CType(resources.GetObject("toolDataIn.Image"), System.Drawing.Image)
        Me.toolDataIn.Name = "toolDataIn"
        Me.toolDataIn.Size = New System.Drawing.Size(271, 22)
        Me.toolDataIn.Text = "Vybraná data do dialogu"
        Me.toolDataIn.ToolTipText = "Vybraná data do dialogu"
        '
        'toolDataOut
        '
        Me.toolDataOut.Image = CType(resources.GetObject("toolDataOut.Image"), System.Drawing.Image)
        Me.toolDataOut.Name = "toolDataOut"
        Me.toolDataOut.Size = New System.Drawing.Size(271, 22)
        Me.toolDataOut.Text = "Nastavit data jako vybraná"
        Me.toolDataOut.ToolTipText = "Nastavit data jako vybraná"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(268, 6)
        '
        'toolRename
        '
        Me.toolRename.Name = "toolRename"
        Me.toolRename.Size = New System.Drawing.Size(271, 22)
        Me.toolRename.Text = "Přejmenovat vše"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(268, 6)
        '
        'toolRecomputeLS
        '
        Me.toolRecomputeLS.Name = "toolRecomputeLS"
        Me.toolRecomputeLS.Size = New System.Drawing.Size(271, 22)
        Me.toolRecomputeLS.Text = "Přepočítat délku a sklon"
        '
        'toolRecomputeQV
        '
        Me.toolRecomputeQV.Name = "toolRecomputeQV"
        Me.toolRecomputeQV.Size = New System.Drawing.Size(271, 22)
        Me.toolRecomputeQV.Text = "Přepočítat kapacitní průtok a rychlost"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(268, 6)
        '
        'toolSumCapacity
        '
        Me.toolSumCapacity.Name = "toolSumCapacity"
        Me.toolSumCapacity.Size = New System.Drawing.Size(271, 22)
        Me.toolSumCapacity.Text = "Suma trubní kapacity"
        '
        'toolFillVertexesByInvert
        '
        Me.toolFillVertexesByInvert.Name = "toolFillVertexesByInvert"
        Me.toolFillVertexesByInvert.Size = New System.Drawing.Size(271, 22)
        Me.toolFillVertexesByInvert.Text = "Doplnit výšky vrcholů"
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
        'gbDesign
        '
        Me.gbDesign.Controls.Add(Me.txtDesignProfileHydraulicRadius)
        Me.gbDesign.Controls.Add(Me.lblDesignProfileHydraulicRadius)
        Me.gbDesign.Controls.Add(Me.txtDesignProfileWaterDepth)
        Me.gbDesign.Controls.Add(Me.lblDesignProfileWaterDepth)
        Me.gbDesign.Controls.Add(Me.bDesign)
        Me.gbDesign.Controls.Add(Me.txtDesignProfileArea)
        Me.gbDesign.Controls.Add(Me.lblDesignProfileArea)
        Me.gbDesign.Controls.Add(Me.txtDesignProfileVelocity)
        Me.gbDesign.Controls.Add(Me.lblDesignProfileVelocity)
        Me.gbDesign.Controls.Add(Me.txtDesignProfileVkap)
        Me.gbDesign.Controls.Add(Me.lblDesignProfileVkap)
        Me.gbDesign.Controls.Add(Me.txtDesignProfileQkap)
        Me.gbDesign.Controls.Add(Me.lblDesignProfileQmax)
        Me.gbDesign.Controls.Add(Me.txtDesignProfileName)
        Me.gbDesign.Controls.Add(Me.lblDesignProfileName)
        Me.gbDesign.Controls.Add(Me.txtDesignProfileSize)
        Me.gbDesign.Controls.Add(Me.lblDesignProfileSize)
        Me.gbDesign.Location = New System.Drawing.Point(290, 6)
        Me.gbDesign.Name = "gbDesign"
        Me.gbDesign.Size = New System.Drawing.Size(177, 261)
        Me.gbDesign.TabIndex = 47
        Me.gbDesign.TabStop = False
        Me.gbDesign.Text = "Návrh profilu na průtok Qmax"
        '
        'txtDesignProfileHydraulicRadius
        '
        Me.txtDesignProfileHydraulicRadius.Location = New System.Drawing.Point(115, 175)
        Me.txtDesignProfileHydraulicRadius.Name = "txtDesignProfileHydraulicRadius"
        Me.txtDesignProfileHydraulicRadius.Size = New System.Drawing.Size(56, 20)
        Me.txtDesignProfileHydraulicRadius.TabIndex = 60
        '
        'lblDesignProfileHydraulicRadius
        '
        Me.lblDesignProfileHydraulicRadius.AutoSize = True
        Me.lblDesignProfileHydraulicRadius.Location = New System.Drawing.Point(6, 178)
        Me.lblDesignProfileHydraulicRadius.Name = "lblDesignProfileHydraulicRadius"
        Me.lblDesignProfileHydraulicRadius.Size = New System.Drawing.Size(83, 13)
        Me.lblDesignProfileHydraulicRadius.TabIndex = 59
        Me.lblDesignProfileHydraulicRadius.Text = "Hydr. radius [m]:"
        '
        'txtDesignProfileWaterDepth
        '
        Me.txtDesignProfileWaterDepth.Location = New System.Drawing.Point(115, 123)
        Me.txtDesignProfileWaterDepth.Name = "txtDesignProfileWaterDepth"
        Me.txtDesignProfileWaterDepth.Size = New System.Drawing.Size(56, 20)
        Me.txtDesignProfileWaterDepth.TabIndex = 58
        '
        'lblDesignProfileWaterDepth
        '
        Me.lblDesignProfileWaterDepth.AutoSize = True
        Me.lblDesignProfileWaterDepth.Location = New System.Drawing.Point(6, 126)
        Me.lblDesignProfileWaterDepth.Name = "lblDesignProfileWaterDepth"
        Me.lblDesignProfileWaterDepth.Size = New System.Drawing.Size(67, 13)
        Me.lblDesignProfileWaterDepth.TabIndex = 57
        Me.lblDesignProfileWaterDepth.Text = "Hloubka [m]:"
        '
        'bDesign
        '
        Me.bDesign.BackColor = System.Drawing.SystemColors.Control
        Me.bDesign.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bDesign.Image = CType(resources.GetObject("bDesign.Image"), System.Drawing.Image)
        Me.bDesign.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.bDesign.Location = New System.Drawing.Point(10, 227)
        Me.bDesign.Margin = New System.Windows.Forms.Padding(0)
        Me.bDesign.Name = "bDesign"
        Me.bDesign.Size = New System.Drawing.Size(161, 23)
        Me.bDesign.TabIndex = 48
        Me.bDesign.Text = "Návrhové parametry"
        Me.bDesign.UseVisualStyleBackColor = False
        '
        'txtDesignProfileArea
        '
        Me.txtDesignProfileArea.Location = New System.Drawing.Point(115, 149)
        Me.txtDesignProfileArea.Name = "txtDesignProfileArea"
        Me.txtDesignProfileArea.Size = New System.Drawing.Size(56, 20)
        Me.txtDesignProfileArea.TabIndex = 56
        '
        'lblDesignProfileArea
        '
        Me.lblDesignProfileArea.AutoSize = True
        Me.lblDesignProfileArea.Location = New System.Drawing.Point(6, 152)
        Me.lblDesignProfileArea.Name = "lblDesignProfileArea"
        Me.lblDesignProfileArea.Size = New System.Drawing.Size(72, 13)
        Me.lblDesignProfileArea.TabIndex = 55
        Me.lblDesignProfileArea.Text = "Plocha [m^2]:"
        '
        'txtDesignProfileVelocity
        '
        Me.txtDesignProfileVelocity.Location = New System.Drawing.Point(115, 201)
        Me.txtDesignProfileVelocity.Name = "txtDesignProfileVelocity"
        Me.txtDesignProfileVelocity.Size = New System.Drawing.Size(56, 20)
        Me.txtDesignProfileVelocity.TabIndex = 54
        '
        'lblDesignProfileVelocity
        '
        Me.lblDesignProfileVelocity.AutoSize = True
        Me.lblDesignProfileVelocity.Location = New System.Drawing.Point(6, 204)
        Me.lblDesignProfileVelocity.Name = "lblDesignProfileVelocity"
        Me.lblDesignProfileVelocity.Size = New System.Drawing.Size(78, 13)
        Me.lblDesignProfileVelocity.TabIndex = 53
        Me.lblDesignProfileVelocity.Text = "Rychlost [m/s]:"
        '
        'txtDesignProfileVkap
        '
        Me.txtDesignProfileVkap.Location = New System.Drawing.Point(115, 97)
        Me.txtDesignProfileVkap.Name = "txtDesignProfileVkap"
        Me.txtDesignProfileVkap.Size = New System.Drawing.Size(56, 20)
        Me.txtDesignProfileVkap.TabIndex = 52
        '
        'lblDesignProfileVkap
        '
        Me.lblDesignProfileVkap.AutoSize = True
        Me.lblDesignProfileVkap.Location = New System.Drawing.Point(7, 100)
        Me.lblDesignProfileVkap.Name = "lblDesignProfileVkap"
        Me.lblDesignProfileVkap.Size = New System.Drawing.Size(62, 13)
        Me.lblDesignProfileVkap.TabIndex = 51
        Me.lblDesignProfileVkap.Text = "Vkap [m/s]:"
        '
        'txtDesignProfileQkap
        '
        Me.txtDesignProfileQkap.Location = New System.Drawing.Point(115, 71)
        Me.txtDesignProfileQkap.Name = "txtDesignProfileQkap"
        Me.txtDesignProfileQkap.Size = New System.Drawing.Size(56, 20)
        Me.txtDesignProfileQkap.TabIndex = 50
        '
        'lblDesignProfileQmax
        '
        Me.lblDesignProfileQmax.AutoSize = True
        Me.lblDesignProfileQmax.Location = New System.Drawing.Point(6, 74)
        Me.lblDesignProfileQmax.Name = "lblDesignProfileQmax"
        Me.lblDesignProfileQmax.Size = New System.Drawing.Size(69, 13)
        Me.lblDesignProfileQmax.TabIndex = 49
        Me.lblDesignProfileQmax.Text = "Qkap [m3/s]:"
        '
        'txtDesignProfileName
        '
        Me.txtDesignProfileName.Location = New System.Drawing.Point(76, 19)
        Me.txtDesignProfileName.Name = "txtDesignProfileName"
        Me.txtDesignProfileName.Size = New System.Drawing.Size(95, 20)
        Me.txtDesignProfileName.TabIndex = 47
        '
        'lblDesignProfileName
        '
        Me.lblDesignProfileName.AutoSize = True
        Me.lblDesignProfileName.Location = New System.Drawing.Point(6, 22)
        Me.lblDesignProfileName.Name = "lblDesignProfileName"
        Me.lblDesignProfileName.Size = New System.Drawing.Size(41, 13)
        Me.lblDesignProfileName.TabIndex = 46
        Me.lblDesignProfileName.Text = "Název:"
        '
        'txtDesignProfileSize
        '
        Me.txtDesignProfileSize.Location = New System.Drawing.Point(76, 45)
        Me.txtDesignProfileSize.Name = "txtDesignProfileSize"
        Me.txtDesignProfileSize.Size = New System.Drawing.Size(95, 20)
        Me.txtDesignProfileSize.TabIndex = 43
        '
        'lblDesignProfileSize
        '
        Me.lblDesignProfileSize.AutoSize = True
        Me.lblDesignProfileSize.Location = New System.Drawing.Point(6, 48)
        Me.lblDesignProfileSize.Name = "lblDesignProfileSize"
        Me.lblDesignProfileSize.Size = New System.Drawing.Size(68, 13)
        Me.lblDesignProfileSize.TabIndex = 42
        Me.lblDesignProfileSize.Text = "Rozměry [m]:"
        '
        'gbPresent
        '
        Me.gbPresent.Controls.Add(Me.txtFr)
        Me.gbPresent.Controls.Add(Me.lblFr)
        Me.gbPresent.Controls.Add(Me.txtTu)
        Me.gbPresent.Controls.Add(Me.lblTu)
        Me.gbPresent.Controls.Add(Me.lblComputed)
        Me.gbPresent.Controls.Add(Me.bPresentCapacity)
        Me.gbPresent.Controls.Add(Me.bPresentH)
        Me.gbPresent.Controls.Add(Me.txtH)
        Me.gbPresent.Controls.Add(Me.lblR)
        Me.gbPresent.Controls.Add(Me.txtR)
        Me.gbPresent.Controls.Add(Me.lblH)
        Me.gbPresent.Controls.Add(Me.txtS)
        Me.gbPresent.Controls.Add(Me.lblS)
        Me.gbPresent.Controls.Add(Me.bPresentQ)
        Me.gbPresent.Controls.Add(Me.txtImin)
        Me.gbPresent.Controls.Add(Me.lblImin)
        Me.gbPresent.Controls.Add(Me.txtVkap)
        Me.gbPresent.Controls.Add(Me.lblVkap)
        Me.gbPresent.Controls.Add(Me.txtVmax)
        Me.gbPresent.Controls.Add(Me.lblVmax)
        Me.gbPresent.Controls.Add(Me.txtQkap)
        Me.gbPresent.Controls.Add(Me.lblQkap)
        Me.gbPresent.Controls.Add(Me.txtQmax)
        Me.gbPresent.Controls.Add(Me.lblQmax)
        Me.gbPresent.Location = New System.Drawing.Point(6, 6)
        Me.gbPresent.Name = "gbPresent"
        Me.gbPresent.Size = New System.Drawing.Size(278, 261)
        Me.gbPresent.TabIndex = 46
        Me.gbPresent.TabStop = False
        Me.gbPresent.Text = "Stávající hydraulické poměry"
        '
        'txtFr
        '
        Me.txtFr.Location = New System.Drawing.Point(215, 178)
        Me.txtFr.Name = "txtFr"
        Me.txtFr.Size = New System.Drawing.Size(57, 20)
        Me.txtFr.TabIndex = 71
        '
        'lblFr
        '
        Me.lblFr.AutoSize = True
        Me.lblFr.Location = New System.Drawing.Point(147, 181)
        Me.lblFr.Name = "lblFr"
        Me.lblFr.Size = New System.Drawing.Size(61, 13)
        Me.lblFr.TabIndex = 70
        Me.lblFr.Text = "Froude no.:"
        '
        'txtTu
        '
        Me.txtTu.Location = New System.Drawing.Point(215, 204)
        Me.txtTu.Name = "txtTu"
        Me.txtTu.Size = New System.Drawing.Size(57, 20)
        Me.txtTu.TabIndex = 69
        '
        'lblTu
        '
        Me.lblTu.AutoSize = True
        Me.lblTu.Location = New System.Drawing.Point(147, 207)
        Me.lblTu.Name = "lblTu"
        Me.lblTu.Size = New System.Drawing.Size(45, 13)
        Me.lblTu.TabIndex = 68
        Me.lblTu.Text = "Tu [Pa]:"
        '
        'lblComputed
        '
        Me.lblComputed.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblComputed.Location = New System.Drawing.Point(9, 74)
        Me.lblComputed.Name = "lblComputed"
        Me.lblComputed.Size = New System.Drawing.Size(263, 15)
        Me.lblComputed.TabIndex = 67
        Me.lblComputed.Text = "---------- Výpočty ----------"
        Me.lblComputed.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'bPresentCapacity
        '
        Me.bPresentCapacity.BackColor = System.Drawing.SystemColors.Control
        Me.bPresentCapacity.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bPresentCapacity.Image = CType(resources.GetObject("bPresentCapacity.Image"), System.Drawing.Image)
        Me.bPresentCapacity.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.bPresentCapacity.Location = New System.Drawing.Point(9, 147)
        Me.bPresentCapacity.Margin = New System.Windows.Forms.Padding(0)
        Me.bPresentCapacity.Name = "bPresentCapacity"
        Me.bPresentCapacity.Size = New System.Drawing.Size(129, 23)
        Me.bPresentCapacity.TabIndex = 66
        Me.bPresentCapacity.Text = "Přepočet kapacity"
        Me.bPresentCapacity.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.bPresentCapacity.UseVisualStyleBackColor = False
        '
        'bPresentH
        '
        Me.bPresentH.BackColor = System.Drawing.SystemColors.Control
        Me.bPresentH.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bPresentH.Image = CType(resources.GetObject("bPresentH.Image"), System.Drawing.Image)
        Me.bPresentH.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.bPresentH.Location = New System.Drawing.Point(9, 121)
        Me.bPresentH.Margin = New System.Windows.Forms.Padding(0)
        Me.bPresentH.Name = "bPresentH"
        Me.bPresentH.Size = New System.Drawing.Size(129, 23)
        Me.bPresentH.TabIndex = 65
        Me.bPresentH.Text = "Výpočet podle H"
        Me.bPresentH.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.bPresentH.UseVisualStyleBackColor = False
        '
        'txtH
        '
        Me.txtH.Location = New System.Drawing.Point(215, 97)
        Me.txtH.Name = "txtH"
        Me.txtH.Size = New System.Drawing.Size(57, 20)
        Me.txtH.TabIndex = 63
        '
        'lblR
        '
        Me.lblR.AutoSize = True
        Me.lblR.Location = New System.Drawing.Point(147, 155)
        Me.lblR.Name = "lblR"
        Me.lblR.Size = New System.Drawing.Size(35, 13)
        Me.lblR.TabIndex = 64
        Me.lblR.Text = "R [m]:"
        '
        'txtR
        '
        Me.txtR.Location = New System.Drawing.Point(215, 152)
        Me.txtR.Name = "txtR"
        Me.txtR.Size = New System.Drawing.Size(57, 20)
        Me.txtR.TabIndex = 59
        '
        'lblH
        '
        Me.lblH.AutoSize = True
        Me.lblH.Location = New System.Drawing.Point(147, 100)
        Me.lblH.Name = "lblH"
        Me.lblH.Size = New System.Drawing.Size(35, 13)
        Me.lblH.TabIndex = 58
        Me.lblH.Text = "H [m]:"
        '
        'txtS
        '
        Me.txtS.Location = New System.Drawing.Point(215, 123)
        Me.txtS.Name = "txtS"
        Me.txtS.Size = New System.Drawing.Size(57, 20)
        Me.txtS.TabIndex = 61
        '
        'lblS
        '
        Me.lblS.AutoSize = True
        Me.lblS.Location = New System.Drawing.Point(147, 126)
        Me.lblS.Name = "lblS"
        Me.lblS.Size = New System.Drawing.Size(46, 13)
        Me.lblS.TabIndex = 60
        Me.lblS.Text = "S [m^2]:"
        '
        'bPresentQ
        '
        Me.bPresentQ.BackColor = System.Drawing.SystemColors.Control
        Me.bPresentQ.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bPresentQ.Image = CType(resources.GetObject("bPresentQ.Image"), System.Drawing.Image)
        Me.bPresentQ.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.bPresentQ.Location = New System.Drawing.Point(9, 95)
        Me.bPresentQ.Margin = New System.Windows.Forms.Padding(0)
        Me.bPresentQ.Name = "bPresentQ"
        Me.bPresentQ.Size = New System.Drawing.Size(129, 23)
        Me.bPresentQ.TabIndex = 57
        Me.bPresentQ.Text = "Výpočet podle Q"
        Me.bPresentQ.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.bPresentQ.UseVisualStyleBackColor = False
        '
        'txtImin
        '
        Me.txtImin.Location = New System.Drawing.Point(215, 230)
        Me.txtImin.Name = "txtImin"
        Me.txtImin.Size = New System.Drawing.Size(57, 20)
        Me.txtImin.TabIndex = 56
        '
        'lblImin
        '
        Me.lblImin.AutoSize = True
        Me.lblImin.Location = New System.Drawing.Point(147, 233)
        Me.lblImin.Name = "lblImin"
        Me.lblImin.Size = New System.Drawing.Size(49, 13)
        Me.lblImin.TabIndex = 55
        Me.lblImin.Text = "Imin [‰]:"
        '
        'txtVkap
        '
        Me.txtVkap.Location = New System.Drawing.Point(215, 19)
        Me.txtVkap.Name = "txtVkap"
        Me.txtVkap.Size = New System.Drawing.Size(57, 20)
        Me.txtVkap.TabIndex = 43
        '
        'lblVkap
        '
        Me.lblVkap.AutoSize = True
        Me.lblVkap.Location = New System.Drawing.Point(147, 22)
        Me.lblVkap.Name = "lblVkap"
        Me.lblVkap.Size = New System.Drawing.Size(62, 13)
        Me.lblVkap.TabIndex = 42
        Me.lblVkap.Text = "Vkap [m/s]:"
        '
        'txtVmax
        '
        Me.txtVmax.Location = New System.Drawing.Point(215, 45)
        Me.txtVmax.Name = "txtVmax"
        Me.txtVmax.Size = New System.Drawing.Size(57, 20)
        Me.txtVmax.TabIndex = 45
        '
        'lblVmax
        '
        Me.lblVmax.AutoSize = True
        Me.lblVmax.Location = New System.Drawing.Point(147, 48)
        Me.lblVmax.Name = "lblVmax"
        Me.lblVmax.Size = New System.Drawing.Size(63, 13)
        Me.lblVmax.TabIndex = 44
        Me.lblVmax.Text = "Vmax [m/s]:"
        '
        'txtQkap
        '
        Me.txtQkap.Location = New System.Drawing.Point(81, 19)
        Me.txtQkap.Name = "txtQkap"
        Me.txtQkap.Size = New System.Drawing.Size(57, 20)
        Me.txtQkap.TabIndex = 39
        '
        'lblQkap
        '
        Me.lblQkap.AutoSize = True
        Me.lblQkap.Location = New System.Drawing.Point(6, 22)
        Me.lblQkap.Name = "lblQkap"
        Me.lblQkap.Size = New System.Drawing.Size(69, 13)
        Me.lblQkap.TabIndex = 38
        Me.lblQkap.Text = "Qkap [m3/s]:"
        '
        'txtQmax
        '
        Me.txtQmax.Location = New System.Drawing.Point(81, 45)
        Me.txtQmax.Name = "txtQmax"
        Me.txtQmax.Size = New System.Drawing.Size(57, 20)
        Me.txtQmax.TabIndex = 41
        '
        'lblQmax
        '
        Me.lblQmax.AutoSize = True
        Me.lblQmax.Location = New System.Drawing.Point(6, 48)
        Me.lblQmax.Name = "lblQmax"
        Me.lblQmax.Size = New System.Drawing.Size(70, 13)
        Me.lblQmax.TabIndex = 40
        Me.lblQmax.Text = "Qmax [m3/s]:"
        '
        'bLength
        '
        Me.bLength.FlatAppearance.BorderSize = 0
        Me.bLength.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bLength.Image = CType(resources.GetObject("bLength.Image"), System.Drawing.Image)
        Me.bLength.Location = New System.Drawing.Point(325, 110)
        Me.bLength.Margin = New System.Windows.Forms.Padding(0)
        Me.bLength.Name = "bLength"
        Me.bLength.Size = New System.Drawing.Size(20, 20)
        Me.bLength.TabIndex = 37
        Me.bLength.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.bLength.UseVisualStyleBackColor = True
        '
        'bSlope
        '
        Me.bSlope.FlatAppearance.BorderSize = 0
        Me.bSlope.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bSlope.Image = CType(resources.GetObject("bSlope.Image"), System.Drawing.Image)
        Me.bSlope.Location = New System.Drawing.Point(325, 90)
        Me.bSlope.Margin = New System.Windows.Forms.Padding(0)
        Me.bSlope.Name = "bSlope"
        Me.bSlope.Size = New System.Drawing.Size(20, 20)
        Me.bSlope.TabIndex = 36
        Me.bSlope.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.bSlope.UseVisualStyleBackColor = True
        '
        'tcPanel
        '
        Me.tcPanel.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.tcPanel.Controls.Add(Me.tpBasic)
        Me.tcPanel.Controls.Add(Me.tpHydraulicValues)
        Me.tcPanel.Controls.Add(Me.tcCharacteristics)
        Me.tcPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcPanel.Location = New System.Drawing.Point(0, 0)
        Me.tcPanel.Name = "tcPanel"
        Me.tcPanel.SelectedIndex = 0
        Me.tcPanel.Size = New System.Drawing.Size(486, 331)
        Me.tcPanel.TabIndex = 3
        '
        'tpBasic
        '
        Me.tpBasic.Controls.Add(Me.txtToNodeLevelInfo)
        Me.tpBasic.Controls.Add(Me.txtFromNodeLevelInfo)
        Me.tpBasic.Controls.Add(Me.txtToNodeDwnDepth)
        Me.tpBasic.Controls.Add(Me.txtFromNodeUpDepth)
        Me.tpBasic.Controls.Add(Me.lblState)
        Me.tpBasic.Controls.Add(Me.cbState)
        Me.tpBasic.Controls.Add(Me.btnCatchment)
        Me.tpBasic.Controls.Add(Me.txtCatchment)
        Me.tpBasic.Controls.Add(Me.lblCatchment)
        Me.tpBasic.Controls.Add(Me.lblFromNode)
        Me.tpBasic.Controls.Add(Me.bLength)
        Me.tpBasic.Controls.Add(Me.lblName)
        Me.tpBasic.Controls.Add(Me.bSlope)
        Me.tpBasic.Controls.Add(Me.txtSellaTiaID)
        Me.tpBasic.Controls.Add(Me.btnSewer)
        Me.tpBasic.Controls.Add(Me.txtCLength)
        Me.tpBasic.Controls.Add(Me.lblSubType)
        Me.tpBasic.Controls.Add(Me.btnMaterial)
        Me.tpBasic.Controls.Add(Me.txtLength)
        Me.tpBasic.Controls.Add(Me.cbSubType)
        Me.tpBasic.Controls.Add(Me.btnToNode)
        Me.tpBasic.Controls.Add(Me.lblLength)
        Me.tpBasic.Controls.Add(Me.txtFromNode)
        Me.tpBasic.Controls.Add(Me.gbProfile)
        Me.tpBasic.Controls.Add(Me.btnFromNode)
        Me.tpBasic.Controls.Add(Me.txtCSlope)
        Me.tpBasic.Controls.Add(Me.lblToNode)
        Me.tpBasic.Controls.Add(Me.lblSystem)
        Me.tpBasic.Controls.Add(Me.txtNote)
        Me.tpBasic.Controls.Add(Me.txtSlope)
        Me.tpBasic.Controls.Add(Me.txtToNode)
        Me.tpBasic.Controls.Add(Me.cbSystem)
        Me.tpBasic.Controls.Add(Me.lblNote)
        Me.tpBasic.Controls.Add(Me.lblSlope)
        Me.tpBasic.Controls.Add(Me.lblUpLevel)
        Me.tpBasic.Controls.Add(Me.lblMaterial)
        Me.tpBasic.Controls.Add(Me.txtUpLevel)
        Me.tpBasic.Controls.Add(Me.lblDwnLevel)
        Me.tpBasic.Controls.Add(Me.txtMaterial)
        Me.tpBasic.Controls.Add(Me.txtSewer)
        Me.tpBasic.Controls.Add(Me.txtDwnLevel)
        Me.tpBasic.Controls.Add(Me.lblSewer)
        Me.tpBasic.Location = New System.Drawing.Point(4, 25)
        Me.tpBasic.Name = "tpBasic"
        Me.tpBasic.Padding = New System.Windows.Forms.Padding(3)
        Me.tpBasic.Size = New System.Drawing.Size(478, 302)
        Me.tpBasic.TabIndex = 0
        Me.tpBasic.Text = "Základní data"
        Me.tpBasic.UseVisualStyleBackColor = True
        '
        'txtToNodeLevelInfo
        '
        Me.txtToNodeLevelInfo.Enabled = False
        Me.txtToNodeLevelInfo.Location = New System.Drawing.Point(348, 67)
        Me.txtToNodeLevelInfo.Name = "txtToNodeLevelInfo"
        Me.txtToNodeLevelInfo.Size = New System.Drawing.Size(120, 20)
        Me.txtToNodeLevelInfo.TabIndex = 46
        Me.txtToNodeLevelInfo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtFromNodeLevelInfo
        '
        Me.txtFromNodeLevelInfo.Enabled = False
        Me.txtFromNodeLevelInfo.Location = New System.Drawing.Point(348, 25)
        Me.txtFromNodeLevelInfo.Name = "txtFromNodeLevelInfo"
        Me.txtFromNodeLevelInfo.Size = New System.Drawing.Size(120, 20)
        Me.txtFromNodeLevelInfo.TabIndex = 45
        Me.txtFromNodeLevelInfo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtToNodeDwnDepth
        '
        Me.txtToNodeDwnDepth.Enabled = False
        Me.txtToNodeDwnDepth.Location = New System.Drawing.Point(411, 46)
        Me.txtToNodeDwnDepth.Name = "txtToNodeDwnDepth"
        Me.txtToNodeDwnDepth.Size = New System.Drawing.Size(57, 20)
        Me.txtToNodeDwnDepth.TabIndex = 44
        Me.txtToNodeDwnDepth.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtFromNodeUpDepth
        '
        Me.txtFromNodeUpDepth.Enabled = False
        Me.txtFromNodeUpDepth.Location = New System.Drawing.Point(411, 4)
        Me.txtFromNodeUpDepth.Name = "txtFromNodeUpDepth"
        Me.txtFromNodeUpDepth.Size = New System.Drawing.Size(57, 20)
        Me.txtFromNodeUpDepth.TabIndex = 43
        Me.txtFromNodeUpDepth.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblState
        '
        Me.lblState.AutoSize = True
        Me.lblState.Location = New System.Drawing.Point(6, 112)
        Me.lblState.Name = "lblState"
        Me.lblState.Size = New System.Drawing.Size(32, 13)
        Me.lblState.TabIndex = 41
        Me.lblState.Text = "Stav:"
        '
        'cbState
        '
        Me.cbState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbState.FormattingEnabled = True
        Me.cbState.Location = New System.Drawing.Point(93, 109)
        Me.cbState.Name = "cbState"
        Me.cbState.Size = New System.Drawing.Size(100, 21)
        Me.cbState.TabIndex = 42
        '
        'btnCatchment
        '
        Me.btnCatchment.FlatAppearance.BorderSize = 0
        Me.btnCatchment.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCatchment.Image = CType(resources.GetObject("btnCatchment.Image"), System.Drawing.Image)
        Me.btnCatchment.Location = New System.Drawing.Point(440, 218)
        Me.btnCatchment.Margin = New System.Windows.Forms.Padding(0)
        Me.btnCatchment.Name = "btnCatchment"
        Me.btnCatchment.Size = New System.Drawing.Size(20, 20)
        Me.btnCatchment.TabIndex = 40
        Me.btnCatchment.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.btnCatchment.UseVisualStyleBackColor = True
        '
        'txtCatchment
        '
        Me.txtCatchment.Location = New System.Drawing.Point(348, 218)
        Me.txtCatchment.Name = "txtCatchment"
        Me.txtCatchment.Size = New System.Drawing.Size(92, 20)
        Me.txtCatchment.TabIndex = 39
        '
        'lblCatchment
        '
        Me.lblCatchment.AutoSize = True
        Me.lblCatchment.Location = New System.Drawing.Point(250, 221)
        Me.lblCatchment.Name = "lblCatchment"
        Me.lblCatchment.Size = New System.Drawing.Size(92, 13)
        Me.lblCatchment.TabIndex = 38
        Me.lblCatchment.Text = "Připojené povodí:"
        '
        'tpHydraulicValues
        '
        Me.tpHydraulicValues.Controls.Add(Me.gbPresent)
        Me.tpHydraulicValues.Controls.Add(Me.gbDesign)
        Me.tpHydraulicValues.Location = New System.Drawing.Point(4, 25)
        Me.tpHydraulicValues.Name = "tpHydraulicValues"
        Me.tpHydraulicValues.Padding = New System.Windows.Forms.Padding(3)
        Me.tpHydraulicValues.Size = New System.Drawing.Size(478, 302)
        Me.tpHydraulicValues.TabIndex = 1
        Me.tpHydraulicValues.Text = "Hydraulika profilu - hodnoty"
        Me.tpHydraulicValues.UseVisualStyleBackColor = True
        '
        'tcCharacteristics
        '
        Me.tcCharacteristics.Controls.Add(Me.cbHWSPR)
        Me.tcCharacteristics.Controls.Add(Me.bCharGraph)
        Me.tcCharacteristics.Controls.Add(Me.SplitContainer2)
        Me.tcCharacteristics.Location = New System.Drawing.Point(4, 25)
        Me.tcCharacteristics.Name = "tcCharacteristics"
        Me.tcCharacteristics.Padding = New System.Windows.Forms.Padding(3)
        Me.tcCharacteristics.Size = New System.Drawing.Size(478, 302)
        Me.tcCharacteristics.TabIndex = 2
        Me.tcCharacteristics.Text = "Charakteristiky"
        Me.tcCharacteristics.UseVisualStyleBackColor = True
        '
        'cbHWSPR
        '
        Me.cbHWSPR.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbHWSPR.FormattingEnabled = True
        Me.cbHWSPR.Location = New System.Drawing.Point(169, 2)
        Me.cbHWSPR.Name = "cbHWSPR"
        Me.cbHWSPR.Size = New System.Drawing.Size(287, 21)
        Me.cbHWSPR.TabIndex = 59
        '
        'bCharGraph
        '
        Me.bCharGraph.BackColor = System.Drawing.SystemColors.Control
        Me.bCharGraph.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bCharGraph.Image = CType(resources.GetObject("bCharGraph.Image"), System.Drawing.Image)
        Me.bCharGraph.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.bCharGraph.Location = New System.Drawing.Point(3, 2)
        Me.bCharGraph.Margin = New System.Windows.Forms.Padding(0)
        Me.bCharGraph.Name = "bCharGraph"
        Me.bCharGraph.Size = New System.Drawing.Size(162, 23)
        Me.bCharGraph.TabIndex = 58
        Me.bCharGraph.Text = "Zobrazit charakteristiku"
        Me.bCharGraph.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.bCharGraph.UseVisualStyleBackColor = False
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer2.Location = New System.Drawing.Point(3, 29)
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.gHWSPR)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.zgHWSPR)
        Me.SplitContainer2.Size = New System.Drawing.Size(472, 271)
        Me.SplitContainer2.SplitterDistance = 163
        Me.SplitContainer2.TabIndex = 1
        '
        'gHWSPR
        '
        Me.gHWSPR.AllowUserToAddRows = False
        Me.gHWSPR.AllowUserToDeleteRows = False
        Me.gHWSPR.AllowUserToResizeColumns = False
        Me.gHWSPR.AllowUserToResizeRows = False
        Me.gHWSPR.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.gHWSPR.BackgroundColor = System.Drawing.SystemColors.ButtonFace
        Me.gHWSPR.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.gHWSPR.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.gHWSPR.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gHWSPR.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn5, Me.DataGridViewTextBoxColumn6})
        Me.gHWSPR.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gHWSPR.Location = New System.Drawing.Point(0, 0)
        Me.gHWSPR.Name = "gHWSPR"
        Me.gHWSPR.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.gHWSPR.RowHeadersWidth = 15
        Me.gHWSPR.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.gHWSPR.RowTemplate.Height = 18
        Me.gHWSPR.Size = New System.Drawing.Size(163, 271)
        Me.gHWSPR.TabIndex = 8
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewTextBoxColumn5.HeaderText = "? [?]"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn5.Width = 60
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewTextBoxColumn6.HeaderText = "H [m]"
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn6.Width = 60
        '
        'zgHWSPR
        '
        Me.zgHWSPR.Dock = System.Windows.Forms.DockStyle.Fill
        Me.zgHWSPR.Location = New System.Drawing.Point(0, 0)
        Me.zgHWSPR.Name = "zgHWSPR"
        Me.zgHWSPR.ScrollGrace = 0
        Me.zgHWSPR.ScrollMaxX = 0
        Me.zgHWSPR.ScrollMaxY = 0
        Me.zgHWSPR.ScrollMaxY2 = 0
        Me.zgHWSPR.ScrollMinX = 0
        Me.zgHWSPR.ScrollMinY = 0
        Me.zgHWSPR.ScrollMinY2 = 0
        Me.zgHWSPR.Size = New System.Drawing.Size(305, 271)
        Me.zgHWSPR.TabIndex = 0
        Me.zgHWSPR.UseExtendedPrintDialog = True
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
        Me.scMain.Panel1.Controls.Add(Me.tcPanel)
        '
        'scMain.Panel2
        '
        Me.scMain.Panel2.Controls.Add(Me.DataGrid)
        Me.scMain.Size = New System.Drawing.Size(486, 465)
        Me.scMain.SplitterDistance = 331
        Me.scMain.TabIndex = 36
        '
        'toolRecomputeSfromL
        '
        Me.toolRecomputeSfromL.Name = "toolRecomputeSfromL"
        Me.toolRecomputeSfromL.Size = New System.Drawing.Size(271, 22)
        Me.toolRecomputeSfromL.Text = "Přepočítat sklon podle zadané délky"
        '
        'sellaTiaObvebexUsek
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(507, 517)
        Me.Controls.Add(Me.scMain)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "sellaTiaObvebexUsek"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Editor úseku"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.gbProfile.ResumeLayout(False)
        Me.gbProfile.PerformLayout()
        CType(Me.DataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.gbDesign.ResumeLayout(False)
        Me.gbDesign.PerformLayout()
        Me.gbPresent.ResumeLayout(False)
        Me.gbPresent.PerformLayout()
        Me.tcPanel.ResumeLayout(False)
        Me.tpBasic.ResumeLayout(False)
        Me.tpBasic.PerformLayout()
        Me.tpHydraulicValues.ResumeLayout(False)
        Me.tcCharacteristics.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        CType(Me.gHWSPR, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scMain.Panel1.ResumeLayout(False)
        Me.scMain.Panel2.ResumeLayout(False)
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scMain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
