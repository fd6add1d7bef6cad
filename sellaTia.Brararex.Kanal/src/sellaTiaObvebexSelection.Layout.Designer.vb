Partial Class sellaTiaObvebexSelection
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmbApply = New System.Windows.Forms.Button()
        Me.cmbCancel = New System.Windows.Forms.Button()
        Me.tcTab = New System.Windows.Forms.TabControl()
        Me.tpSelection_Manholes = New System.Windows.Forms.TabPage()
        Me.lblSelectNodeDeadVolume_MinDepth = New System.Windows.Forms.Label()
        Me.txtSelectNodeDeadVolume_MinDepth = New System.Windows.Forms.TextBox()
        Me.rbSelectNodeDeadVolume = New System.Windows.Forms.RadioButton()
        Me.rbSelectNodeFloodedFromOutlet = New System.Windows.Forms.RadioButton()
        Me.rbSelectInputUpstreamRoofManholes = New System.Windows.Forms.RadioButton()
        Me.cbSelectNodesConectedToSelectedPipesWeirsPumps = New System.Windows.Forms.ComboBox()
        Me.rbSelectNodesConectedToSelectedLineFeatures = New System.Windows.Forms.RadioButton()
        Me.rbSelectNodesConectedToCatchments = New System.Windows.Forms.RadioButton()
        Me.rbSelectOutputDownstreamManholes = New System.Windows.Forms.RadioButton()
        Me.rbSelectInputUpstreamManholes = New System.Windows.Forms.RadioButton()
        Me.tpSelection_Pipes = New System.Windows.Forms.TabPage()
        Me.lblSelectPipesForRiders_MinHeight = New System.Windows.Forms.Label()
        Me.txtSelectPipesForRiders_MaxHeight = New System.Windows.Forms.TextBox()
        Me.lblSelectPipesForRiders_MinDepth = New System.Windows.Forms.Label()
        Me.txtSelectPipesForRiders_MinDepth = New System.Windows.Forms.TextBox()
        Me.rbSelectPipesForRiders = New System.Windows.Forms.RadioButton()
        Me.rbSelectPipesConectedToSelectedNodes = New System.Windows.Forms.RadioButton()
        Me.rbSelectPipesConectedToCatchments = New System.Windows.Forms.RadioButton()
        Me.tpSelection_Other = New System.Windows.Forms.TabPage()
        Me.rbSelectNodeInflowsConectedToSelectedNodes = New System.Windows.Forms.RadioButton()
        Me.rbSelectWeirsOrificesPumpsConectedToSelectedNodes = New System.Windows.Forms.RadioButton()
        Me.rbSelectCatchmentConectedToSelectedNodes = New System.Windows.Forms.RadioButton()
        Me.cbSelectNotConnectedFeatures_SubType = New System.Windows.Forms.ComboBox()
        Me.chkbSelectNotConnectedFeatures = New System.Windows.Forms.CheckBox()
        Me.cbSelectNotConnectedFeatures = New System.Windows.Forms.ComboBox()
        Me.rbSelectNotConnectedFeatures = New System.Windows.Forms.RadioButton()
        Me.tpLoadSelection = New System.Windows.Forms.TabPage()
        Me.btnFileOut = New System.Windows.Forms.Button()
        Me.btnFileIn = New System.Windows.Forms.Button()
        Me.chkSetSelected = New System.Windows.Forms.CheckBox()
        Me.gbSetName = New System.Windows.Forms.GroupBox()
        Me.rbSetNameLongProf = New System.Windows.Forms.RadioButton()
        Me.rbSetNameNew = New System.Windows.Forms.RadioButton()
        Me.chkSetName = New System.Windows.Forms.CheckBox()
        Me.rbSetNamePoznamka = New System.Windows.Forms.RadioButton()
        Me.txtSetName = New System.Windows.Forms.TextBox()
        Me.lstFileIn = New System.Windows.Forms.ListBox()
        Me.tpSaveSelection = New System.Windows.Forms.TabPage()
        Me.cbSaveSelectionByUniqueValue_Columns = New System.Windows.Forms.ComboBox()
        Me.cbSaveSelectionByUniqueValue_Tables = New System.Windows.Forms.ComboBox()
        Me.rbSaveSelectionByUniqueValue = New System.Windows.Forms.RadioButton()
        Me.rbSaveSelectionAll = New System.Windows.Forms.RadioButton()
        Me.rbSaveSelectionUzel = New System.Windows.Forms.RadioButton()
        Me.rbSaveSelectionPovodi = New System.Windows.Forms.RadioButton()
        Me.rbSaveSelectionSewer = New System.Windows.Forms.RadioButton()
        Me.rbSaveSelectionUsek = New System.Windows.Forms.RadioButton()
        Me.rbSelectPipesFirstLineOfSewer = New System.Windows.Forms.RadioButton()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.tcTab.SuspendLayout()
        Me.tpSelection_Manholes.SuspendLayout()
        Me.tpSelection_Pipes.SuspendLayout()
        Me.tpSelection_Other.SuspendLayout()
        Me.tpLoadSelection.SuspendLayout()
        Me.gbSetName.SuspendLayout()
        Me.tpSaveSelection.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmbApply, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmbCancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(277, 332)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'cmbApply
        '
        Me.cmbApply.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmbApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbApply.Location = New System.Drawing.Point(3, 3)
        Me.cmbApply.Name = "cmbApply"
        Me.cmbApply.Size = New System.Drawing.Size(67, 23)
        Me.cmbApply.TabIndex = 0
        Me.cmbApply.Text = "Použít"
        '
        'cmbCancel
        '
        Me.cmbCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmbCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmbCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbCancel.Location = New System.Drawing.Point(76, 3)
        Me.cmbCancel.Name = "cmbCancel"
        Me.cmbCancel.Size = New System.Drawing.Size(67, 23)
        Me.cmbCancel.TabIndex = 1
        Me.cmbCancel.Text = "Zavřít"
        '
        'tcTab
        '
        Me.tcTab.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.tcTab.Controls.Add(Me.tpSelection_Manholes)
        Me.tcTab.Controls.Add(Me.tpSelection_Pipes)
        Me.tcTab.Controls.Add(Me.tpSelection_Other)
        Me.tcTab.Controls.Add(Me.tpLoadSelection)
        Me.tcTab.Controls.Add(Me.tpSaveSelection)
        Me.tcTab.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.tcTab.ItemSize = New System.Drawing.Size(86, 20)
        Me.tcTab.Location = New System.Drawing.Point(5, 5)
        Me.tcTab.Name = "tcTab"
        Me.tcTab.SelectedIndex = 0
        Me.tcTab.Size = New System.Drawing.Size(418, 324)
        Me.tcTab.TabIndex = 0
        '
        'tpSelection_Manholes
        '
        Me.tpSelection_Manholes.Controls.Add(Me.lblSelectNodeDeadVolume_MinDepth)
        Me.tpSelection_Manholes.Controls.Add(Me.txtSelectNodeDeadVolume_MinDepth)
        Me.tpSelection_Manholes.Controls.Add(Me.rbSelectNodeDeadVolume)
        Me.tpSelection_Manholes.Controls.Add(Me.rbSelectNodeFloodedFromOutlet)
        Me.tpSelection_Manholes.Controls.Add(Me.rbSelectInputUpstreamRoofManholes)
        Me.tpSelection_Manholes.Controls.Add(Me.cbSelectNodesConectedToSelectedPipesWeirsPumps)
        Me.tpSelection_Manholes.Controls.Add(Me.rbSelectNodesConectedToSelectedLineFeatures)
        Me.tpSelection_Manholes.Controls.Add(Me.rbSelectNodesConectedToCatchments)
        Me.tpSelection_Manholes.Controls.Add(Me.rbSelectOutputDownstreamManholes)
        Me.tpSelection_Manholes.Controls.Add(Me.rbSelectInputUpstreamManholes)
        Me.tpSelection_Manholes.Location = New System.Drawing.Point(4, 24)
        Me.tpSelection_Manholes.Name = "tpSelection_Manholes"
        Me.tpSelection_Manholes.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSelection_Manholes.Size = New System.Drawing.Size(410, 296)
        Me.tpSelection_Manholes.TabIndex = 0
        Me.tpSelection_Manholes.Text = "Šachty"
        Me.tpSelection_Manholes.UseVisualStyleBackColor = True
        '
        'lblSelectNodeDeadVolume_MinDepth
        '
        Me.lblSelectNodeDeadVolume_MinDepth.Location = New System.Drawing.Point(121, 170)
        Me.lblSelectNodeDeadVolume_MinDepth.Name = "lblSelectNodeDeadVolume_MinDepth"
        Me.lblSelectNodeDeadVolume_MinDepth.Size = New System.Drawing.Size(231, 13)
        Me.lblSelectNodeDeadVolume_MinDepth.TabIndex = 32
        Me.lblSelectNodeDeadVolume_MinDepth.Text = "Minimální hloubka [m]:"
        Me.lblSelectNodeDeadVolume_MinDepth.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtSelectNodeDeadVolume_MinDepth
        '
        Me.txtSelectNodeDeadVolume_MinDepth.Location = New System.Drawing.Point(359, 167)
        Me.txtSelectNodeDeadVolume_MinDepth.Name = "txtSelectNodeDeadVolume_MinDepth"
        Me.txtSelectNodeDeadVolume_MinDepth.Size = New System.Drawing.Size(44, 20)
        Me.txtSelectNodeDeadVolume_MinDepth.TabIndex = 33
        Me.txtSelectNodeDeadVolume_MinDepth.Text = "0"
        '
        'rbSelectNodeDeadVolume
        '
        Me.rbSelectNodeDeadVolume.AutoSize = True
        Me.rbSelectNodeDeadVolume.Location = New System.Drawing.Point(6, 144)
        Me.rbSelectNodeDeadVolume.Name = "rbSelectNodeDeadVolume"
        Me.rbSelectNodeDeadVolume.Size = New System.Drawing.Size(336, 17)
        Me.rbSelectNodeDeadVolume.TabIndex = 14
        Me.rbSelectNodeDeadVolume.Text = "Šachty potenciálně zaplavené z terénu (mrtvý objem nad šachtou)"
        Me.rbSelectNodeDeadVolume.UseVisualStyleBackColor = True
        '
        'rbSelectNodeFloodedFromOutlet
        '
        Me.rbSelectNodeFloodedFromOutlet.AutoSize = True
        Me.rbSelectNodeFloodedFromOutlet.Location = New System.Drawing.Point(6, 121)
        Me.rbSelectNodeFloodedFromOutlet.Name = "rbSelectNodeFloodedFromOutlet"
        Me.rbSelectNodeFloodedFromOutlet.Size = New System.Drawing.Size(301, 17)
        Me.rbSelectNodeFloodedFromOutlet.TabIndex = 13
        Me.rbSelectNodeFloodedFromOutlet.Text = "Šachty zaplavené z výustí (Hmax ve výusti > terén šachty)"
        Me.rbSelectNodeFloodedFromOutlet.UseVisualStyleBackColor = True
        '
        'rbSelectInputUpstreamRoofManholes
        '
        Me.rbSelectInputUpstreamRoofManholes.AutoSize = True
        Me.rbSelectInputUpstreamRoofManholes.Location = New System.Drawing.Point(6, 29)
        Me.rbSelectInputUpstreamRoofManholes.Name = "rbSelectInputUpstreamRoofManholes"
        Me.rbSelectInputUpstreamRoofManholes.Size = New System.Drawing.Size(321, 17)
        Me.rbSelectInputUpstreamRoofManholes.TabIndex = 10
        Me.rbSelectInputUpstreamRoofManholes.Text = "Horní vstupní vrcholové šachty (horní okrajové s více odtoky)"
        Me.rbSelectInputUpstreamRoofManholes.UseVisualStyleBackColor = True
        '
        'cbSelectNodesConectedToSelectedPipesWeirsPumps
        '
        Me.cbSelectNodesConectedToSelectedPipesWeirsPumps.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSelectNodesConectedToSelectedPipesWeirsPumps.FormattingEnabled = True
        Me.cbSelectNodesConectedToSelectedPipesWeirsPumps.Location = New System.Drawing.Point(321, 97)
        Me.cbSelectNodesConectedToSelectedPipesWeirsPumps.Name = "cbSelectNodesConectedToSelectedPipesWeirsPumps"
        Me.cbSelectNodesConectedToSelectedPipesWeirsPumps.Size = New System.Drawing.Size(82, 21)
        Me.cbSelectNodesConectedToSelectedPipesWeirsPumps.TabIndex = 9
        '
        'rbSelectNodesConectedToSelectedLineFeatures
        '
        Me.rbSelectNodesConectedToSelectedLineFeatures.AutoSize = True
        Me.rbSelectNodesConectedToSelectedLineFeatures.Location = New System.Drawing.Point(6, 98)
        Me.rbSelectNodesConectedToSelectedLineFeatures.Name = "rbSelectNodesConectedToSelectedLineFeatures"
        Me.rbSelectNodesConectedToSelectedLineFeatures.Size = New System.Drawing.Size(226, 17)
        Me.rbSelectNodesConectedToSelectedLineFeatures.TabIndex = 6
        Me.rbSelectNodesConectedToSelectedLineFeatures.Text = "Šachty připojené na vybrané liniové prvky:"
        Me.rbSelectNodesConectedToSelectedLineFeatures.UseVisualStyleBackColor = True
        '
        'rbSelectNodesConectedToCatchments
        '
        Me.rbSelectNodesConectedToCatchments.AutoSize = True
        Me.rbSelectNodesConectedToCatchments.Location = New System.Drawing.Point(6, 75)
        Me.rbSelectNodesConectedToCatchments.Name = "rbSelectNodesConectedToCatchments"
        Me.rbSelectNodesConectedToCatchments.Size = New System.Drawing.Size(157, 17)
        Me.rbSelectNodesConectedToCatchments.TabIndex = 5
        Me.rbSelectNodesConectedToCatchments.Text = "Šachty připojené na povodí"
        Me.rbSelectNodesConectedToCatchments.UseVisualStyleBackColor = True
        '
        'rbSelectOutputDownstreamManholes
        '
        Me.rbSelectOutputDownstreamManholes.AutoSize = True
        Me.rbSelectOutputDownstreamManholes.Location = New System.Drawing.Point(6, 52)
        Me.rbSelectOutputDownstreamManholes.Name = "rbSelectOutputDownstreamManholes"
        Me.rbSelectOutputDownstreamManholes.Size = New System.Drawing.Size(210, 17)
        Me.rbSelectOutputDownstreamManholes.TabIndex = 1
        Me.rbSelectOutputDownstreamManholes.Text = "Dolní odtokové šachty (dolní okrajové)"
        Me.rbSelectOutputDownstreamManholes.UseVisualStyleBackColor = True
        '
        'rbSelectInputUpstreamManholes
        '
        Me.rbSelectInputUpstreamManholes.AutoSize = True
        Me.rbSelectInputUpstreamManholes.Checked = True
        Me.rbSelectInputUpstreamManholes.Location = New System.Drawing.Point(6, 6)
        Me.rbSelectInputUpstreamManholes.Name = "rbSelectInputUpstreamManholes"
        Me.rbSelectInputUpstreamManholes.Size = New System.Drawing.Size(203, 17)
        Me.rbSelectInputUpstreamManholes.TabIndex = 0
        Me.rbSelectInputUpstreamManholes.TabStop = True
        Me.rbSelectInputUpstreamManholes.Text = "Horní vstupní šachty (horní okrajové)"
        Me.rbSelectInputUpstreamManholes.UseVisualStyleBackColor = True
        '
        'tpSelection_Pipes
        '
        Me.tpSelection_Pipes.Controls.Add(Me.rbSelectPipesFirstLineOfSewer)
        Me.tpSelection_Pipes.Controls.Add(Me.lblSelectPipesForRiders_MinHeight)
        Me.tpSelection_Pipes.Controls.Add(Me.txtSelectPipesForRiders_MaxHeight)
        Me.tpSelection_Pipes.Controls.Add(Me.lblSelectPipesForRiders_MinDepth)
        Me.tpSelection_Pipes.Controls.Add(Me.txtSelectPipesForRiders_MinDepth)
        Me.tpSelection_Pipes.Controls.Add(Me.rbSelectPipesForRiders)
        Me.tpSelection_Pipes.Controls.Add(Me.rbSelectPipesConectedToSelectedNodes)
        Me.tpSelection_Pipes.Controls.Add(Me.rbSelectPipesConectedToCatchments)
        Me.tpSelection_Pipes.Location = New System.Drawing.Point(4, 24)
        Me.tpSelection_Pipes.Name = "tpSelection_Pipes"
        Me.tpSelection_Pipes.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSelection_Pipes.Size = New System.Drawing.Size(410, 296)
        Me.tpSelection_Pipes.TabIndex = 3
        Me.tpSelection_Pipes.Text = "Úseky"
        Me.tpSelection_Pipes.UseVisualStyleBackColor = True
        '
        'lblSelectPipesForRiders_MinHeight
        '
        Me.lblSelectPipesForRiders_MinHeight.Location = New System.Drawing.Point(121, 101)
        Me.lblSelectPipesForRiders_MinHeight.Name = "lblSelectPipesForRiders_MinHeight"
        Me.lblSelectPipesForRiders_MinHeight.Size = New System.Drawing.Size(231, 13)
        Me.lblSelectPipesForRiders_MinHeight.TabIndex = 32
        Me.lblSelectPipesForRiders_MinHeight.Text = "Minimální výška profilu stoky [m]:"
        Me.lblSelectPipesForRiders_MinHeight.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtSelectPipesForRiders_MaxHeight
        '
        Me.txtSelectPipesForRiders_MaxHeight.Location = New System.Drawing.Point(359, 98)
        Me.txtSelectPipesForRiders_MaxHeight.Name = "txtSelectPipesForRiders_MaxHeight"
        Me.txtSelectPipesForRiders_MaxHeight.Size = New System.Drawing.Size(44, 20)
        Me.txtSelectPipesForRiders_MaxHeight.TabIndex = 33
        Me.txtSelectPipesForRiders_MaxHeight.Text = "0.5"
        '
        'lblSelectPipesForRiders_MinDepth
        '
        Me.lblSelectPipesForRiders_MinDepth.Location = New System.Drawing.Point(121, 75)
        Me.lblSelectPipesForRiders_MinDepth.Name = "lblSelectPipesForRiders_MinDepth"
        Me.lblSelectPipesForRiders_MinDepth.Size = New System.Drawing.Size(231, 13)
        Me.lblSelectPipesForRiders_MinDepth.TabIndex = 30
        Me.lblSelectPipesForRiders_MinDepth.Text = "Minimální hloubka stoky [m]:"
        Me.lblSelectPipesForRiders_MinDepth.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtSelectPipesForRiders_MinDepth
        '
        Me.txtSelectPipesForRiders_MinDepth.Location = New System.Drawing.Point(359, 72)
        Me.txtSelectPipesForRiders_MinDepth.Name = "txtSelectPipesForRiders_MinDepth"
        Me.txtSelectPipesForRiders_MinDepth.Size = New System.Drawing.Size(44, 20)
        Me.txtSelectPipesForRiders_MinDepth.TabIndex = 31
        Me.txtSelectPipesForRiders_MinDepth.Text = "3"
        '
        'rbSelectPipesForRiders
        '
        Me.rbSelectPipesForRiders.AutoSize = True
        Me.rbSelectPipesForRiders.Location = New System.Drawing.Point(6, 52)
        Me.rbSelectPipesForRiders.Name = "rbSelectPipesForRiders"
        Me.rbSelectPipesForRiders.Size = New System.Drawing.Size(299, 17)
        Me.rbSelectPipesForRiders.TabIndex = 29
        Me.rbSelectPipesForRiders.Text = "Úseky neumožňující přímé napojení domovních přípojek"
        Me.rbSelectPipesForRiders.UseVisualStyleBackColor = True
        '
        'rbSelectPipesConectedToSelectedNodes
        '
        Me.rbSelectPipesConectedToSelectedNodes.AutoSize = True
        Me.rbSelectPipesConectedToSelectedNodes.Location = New System.Drawing.Point(6, 29)
        Me.rbSelectPipesConectedToSelectedNodes.Name = "rbSelectPipesConectedToSelectedNodes"
        Me.rbSelectPipesConectedToSelectedNodes.Size = New System.Drawing.Size(192, 17)
        Me.rbSelectPipesConectedToSelectedNodes.TabIndex = 17
        Me.rbSelectPipesConectedToSelectedNodes.Text = "Úseky připojené na vybrané šachty"
        Me.rbSelectPipesConectedToSelectedNodes.UseVisualStyleBackColor = True
        '
        'rbSelectPipesConectedToCatchments
        '
        Me.rbSelectPipesConectedToCatchments.AutoSize = True
        Me.rbSelectPipesConectedToCatchments.Location = New System.Drawing.Point(6, 6)
        Me.rbSelectPipesConectedToCatchments.Name = "rbSelectPipesConectedToCatchments"
        Me.rbSelectPipesConectedToCatchments.Size = New System.Drawing.Size(154, 17)
        Me.rbSelectPipesConectedToCatchments.TabIndex = 16
        Me.rbSelectPipesConectedToCatchments.Text = "Úseky připojené na povodí"
        Me.rbSelectPipesConectedToCatchments.UseVisualStyleBackColor = True
        '
        'tpSelection_Other
        '
        Me.tpSelection_Other.Controls.Add(Me.rbSelectNodeInflowsConectedToSelectedNodes)
        Me.tpSelection_Other.Controls.Add(Me.rbSelectWeirsOrificesPumpsConectedToSelectedNodes)
        Me.tpSelection_Other.Controls.Add(Me.rbSelectCatchmentConectedToSelectedNodes)
        Me.tpSelection_Other.Controls.Add(Me.cbSelectNotConnectedFeatures_SubType)
        Me.tpSelection_Other.Controls.Add(Me.chkbSelectNotConnectedFeatures)
        Me.tpSelection_Other.Controls.Add(Me.cbSelectNotConnectedFeatures)
        Me.tpSelection_Other.Controls.Add(Me.rbSelectNotConnectedFeatures)
        Me.tpSelection_Other.Location = New System.Drawing.Point(4, 24)
        Me.tpSelection_Other.Name = "tpSelection_Other"
        Me.tpSelection_Other.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSelection_Other.Size = New System.Drawing.Size(410, 296)
        Me.tpSelection_Other.TabIndex = 4
        Me.tpSelection_Other.Text = "Ostatní"
        Me.tpSelection_Other.UseVisualStyleBackColor = True
        '
        'rbSelectNodeInflowsConectedToSelectedNodes
        '
        Me.rbSelectNodeInflowsConectedToSelectedNodes.AutoSize = True
        Me.rbSelectNodeInflowsConectedToSelectedNodes.Location = New System.Drawing.Point(6, 101)
        Me.rbSelectNodeInflowsConectedToSelectedNodes.Name = "rbSelectNodeInflowsConectedToSelectedNodes"
        Me.rbSelectNodeInflowsConectedToSelectedNodes.Size = New System.Drawing.Size(224, 17)
        Me.rbSelectNodeInflowsConectedToSelectedNodes.TabIndex = 37
        Me.rbSelectNodeInflowsConectedToSelectedNodes.Text = "Uzlové vtoky připojené na vybrané šachty"
        Me.rbSelectNodeInflowsConectedToSelectedNodes.UseVisualStyleBackColor = True
        '
        'rbSelectWeirsOrificesPumpsConectedToSelectedNodes
        '
        Me.rbSelectWeirsOrificesPumpsConectedToSelectedNodes.AutoSize = True
        Me.rbSelectWeirsOrificesPumpsConectedToSelectedNodes.Location = New System.Drawing.Point(6, 55)
        Me.rbSelectWeirsOrificesPumpsConectedToSelectedNodes.Name = "rbSelectWeirsOrificesPumpsConectedToSelectedNodes"
        Me.rbSelectWeirsOrificesPumpsConectedToSelectedNodes.Size = New System.Drawing.Size(282, 17)
        Me.rbSelectWeirsOrificesPumpsConectedToSelectedNodes.TabIndex = 36
        Me.rbSelectWeirsOrificesPumpsConectedToSelectedNodes.Text = "Přelivy, otvory a čerpadla připojené na vybrané šachty"
        Me.rbSelectWeirsOrificesPumpsConectedToSelectedNodes.UseVisualStyleBackColor = True
        '
        'rbSelectCatchmentConectedToSelectedNodes
        '
        Me.rbSelectCatchmentConectedToSelectedNodes.AutoSize = True
        Me.rbSelectCatchmentConectedToSelectedNodes.Location = New System.Drawing.Point(6, 78)
        Me.rbSelectCatchmentConectedToSelectedNodes.Name = "rbSelectCatchmentConectedToSelectedNodes"
        Me.rbSelectCatchmentConectedToSelectedNodes.Size = New System.Drawing.Size(197, 17)
        Me.rbSelectCatchmentConectedToSelectedNodes.TabIndex = 35
        Me.rbSelectCatchmentConectedToSelectedNodes.Text = "Povodí připojené na vybrané šachty"
        Me.rbSelectCatchmentConectedToSelectedNodes.UseVisualStyleBackColor = True
        '
        'cbSelectNotConnectedFeatures_SubType
        '
        Me.cbSelectNotConnectedFeatures_SubType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSelectNotConnectedFeatures_SubType.FormattingEnabled = True
        Me.cbSelectNotConnectedFeatures_SubType.Location = New System.Drawing.Point(215, 28)
        Me.cbSelectNotConnectedFeatures_SubType.Name = "cbSelectNotConnectedFeatures_SubType"
        Me.cbSelectNotConnectedFeatures_SubType.Size = New System.Drawing.Size(188, 21)
        Me.cbSelectNotConnectedFeatures_SubType.TabIndex = 33
        '
        'chkbSelectNotConnectedFeatures
        '
        Me.chkbSelectNotConnectedFeatures.AutoSize = True
        Me.chkbSelectNotConnectedFeatures.Location = New System.Drawing.Point(194, 30)
        Me.chkbSelectNotConnectedFeatures.Name = "chkbSelectNotConnectedFeatures"
        Me.chkbSelectNotConnectedFeatures.Size = New System.Drawing.Size(15, 14)
        Me.chkbSelectNotConnectedFeatures.TabIndex = 34
        Me.chkbSelectNotConnectedFeatures.UseVisualStyleBackColor = True
        '
        'cbSelectNotConnectedFeatures
        '
        Me.cbSelectNotConnectedFeatures.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSelectNotConnectedFeatures.FormattingEnabled = True
        Me.cbSelectNotConnectedFeatures.Location = New System.Drawing.Point(215, 5)
        Me.cbSelectNotConnectedFeatures.Name = "cbSelectNotConnectedFeatures"
        Me.cbSelectNotConnectedFeatures.Size = New System.Drawing.Size(188, 21)
        Me.cbSelectNotConnectedFeatures.TabIndex = 32
        '
        'rbSelectNotConnectedFeatures
        '
        Me.rbSelectNotConnectedFeatures.AutoSize = True
        Me.rbSelectNotConnectedFeatures.Location = New System.Drawing.Point(6, 6)
        Me.rbSelectNotConnectedFeatures.Name = "rbSelectNotConnectedFeatures"
        Me.rbSelectNotConnectedFeatures.Size = New System.Drawing.Size(123, 17)
        Me.rbSelectNotConnectedFeatures.TabIndex = 31
        Me.rbSelectNotConnectedFeatures.Text = "Nepřipojené objekty:"
        Me.rbSelectNotConnectedFeatures.UseVisualStyleBackColor = True
        '
        'tpLoadSelection
        '
        Me.tpLoadSelection.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpLoadSelection.Controls.Add(Me.btnFileOut)
        Me.tpLoadSelection.Controls.Add(Me.btnFileIn)
        Me.tpLoadSelection.Controls.Add(Me.chkSetSelected)
        Me.tpLoadSelection.Controls.Add(Me.gbSetName)
        Me.tpLoadSelection.Controls.Add(Me.lstFileIn)
        Me.tpLoadSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tpLoadSelection.Location = New System.Drawing.Point(4, 24)
        Me.tpLoadSelection.Name = "tpLoadSelection"
        Me.tpLoadSelection.Padding = New System.Windows.Forms.Padding(3)
        Me.tpLoadSelection.Size = New System.Drawing.Size(410, 296)
        Me.tpLoadSelection.TabIndex = 1
        Me.tpLoadSelection.Text = "Načtení výběrů"
        Me.tpLoadSelection.UseVisualStyleBackColor = True
        '
        'btnFileOut
        '
        Me.btnFileOut.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnFileOut.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnFileOut.Location = New System.Drawing.Point(199, 35)
        Me.btnFileOut.Name = "btnFileOut"
        Me.btnFileOut.Size = New System.Drawing.Size(203, 23)
        Me.btnFileOut.TabIndex = 2
        Me.btnFileOut.Text = "Odstranit označené výběry"
        '
        'btnFileIn
        '
        Me.btnFileIn.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnFileIn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnFileIn.Location = New System.Drawing.Point(199, 6)
        Me.btnFileIn.Name = "btnFileIn"
        Me.btnFileIn.Size = New System.Drawing.Size(203, 23)
        Me.btnFileIn.TabIndex = 1
        Me.btnFileIn.Text = "Otevřít soubory výběrů"
        '
        'chkSetSelected
        '
        Me.chkSetSelected.AutoSize = True
        Me.chkSetSelected.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkSetSelected.Location = New System.Drawing.Point(206, 144)
        Me.chkSetSelected.Name = "chkSetSelected"
        Me.chkSetSelected.Size = New System.Drawing.Size(155, 17)
        Me.chkSetSelected.TabIndex = 3
        Me.chkSetSelected.Text = "Nastavit prvky jako vybrané"
        Me.chkSetSelected.UseVisualStyleBackColor = True
        '
        'gbSetName
        '
        Me.gbSetName.Controls.Add(Me.rbSetNameLongProf)
        Me.gbSetName.Controls.Add(Me.rbSetNameNew)
        Me.gbSetName.Controls.Add(Me.chkSetName)
        Me.gbSetName.Controls.Add(Me.rbSetNamePoznamka)
        Me.gbSetName.Controls.Add(Me.txtSetName)
        Me.gbSetName.Location = New System.Drawing.Point(199, 167)
        Me.gbSetName.Name = "gbSetName"
        Me.gbSetName.Size = New System.Drawing.Size(203, 121)
        Me.gbSetName.TabIndex = 4
        Me.gbSetName.TabStop = False
        '
        'rbSetNameLongProf
        '
        Me.rbSetNameLongProf.AutoSize = True
        Me.rbSetNameLongProf.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbSetNameLongProf.Location = New System.Drawing.Point(6, 23)
        Me.rbSetNameLongProf.Name = "rbSetNameLongProf"
        Me.rbSetNameLongProf.Size = New System.Drawing.Size(124, 17)
        Me.rbSetNameLongProf.TabIndex = 0
        Me.rbSetNameLongProf.Text = "... jako definice stoky"
        Me.rbSetNameLongProf.UseVisualStyleBackColor = True
        '
        'rbSetNameNew
        '
        Me.rbSetNameNew.AutoSize = True
        Me.rbSetNameNew.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbSetNameNew.Location = New System.Drawing.Point(6, 69)
        Me.rbSetNameNew.Name = "rbSetNameNew"
        Me.rbSetNameNew.Size = New System.Drawing.Size(113, 17)
        Me.rbSetNameNew.TabIndex = 2
        Me.rbSetNameNew.Text = "... do nového pole:"
        Me.rbSetNameNew.UseVisualStyleBackColor = True
        '
        'chkSetName
        '
        Me.chkSetName.AutoSize = True
        Me.chkSetName.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkSetName.Location = New System.Drawing.Point(3, 4)
        Me.chkSetName.Name = "chkSetName"
        Me.chkSetName.Size = New System.Drawing.Size(135, 17)
        Me.chkSetName.TabIndex = 5
        Me.chkSetName.Text = "Zapsat název výběru ..."
        Me.chkSetName.UseVisualStyleBackColor = True
        '
        'rbSetNamePoznamka
        '
        Me.rbSetNamePoznamka.AutoSize = True
        Me.rbSetNamePoznamka.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbSetNamePoznamka.Location = New System.Drawing.Point(6, 46)
        Me.rbSetNamePoznamka.Name = "rbSetNamePoznamka"
        Me.rbSetNamePoznamka.Size = New System.Drawing.Size(134, 17)
        Me.rbSetNamePoznamka.TabIndex = 1
        Me.rbSetNamePoznamka.Text = "... do pole ""Poznámka"""
        Me.rbSetNamePoznamka.UseVisualStyleBackColor = True
        '
        'txtSetName
        '
        Me.txtSetName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSetName.Location = New System.Drawing.Point(5, 92)
        Me.txtSetName.Name = "txtSetName"
        Me.txtSetName.Size = New System.Drawing.Size(192, 20)
        Me.txtSetName.TabIndex = 3
        '
        'lstFileIn
        '
        Me.lstFileIn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstFileIn.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstFileIn.FormattingEnabled = True
        Me.lstFileIn.ItemHeight = 20
        Me.lstFileIn.Location = New System.Drawing.Point(6, 6)
        Me.lstFileIn.Name = "lstFileIn"
        Me.lstFileIn.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstFileIn.Size = New System.Drawing.Size(187, 282)
        Me.lstFileIn.TabIndex = 0
        '
        'tpSaveSelection
        '
        Me.tpSaveSelection.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpSaveSelection.Controls.Add(Me.cbSaveSelectionByUniqueValue_Columns)
        Me.tpSaveSelection.Controls.Add(Me.cbSaveSelectionByUniqueValue_Tables)
        Me.tpSaveSelection.Controls.Add(Me.rbSaveSelectionByUniqueValue)
        Me.tpSaveSelection.Controls.Add(Me.rbSaveSelectionAll)
        Me.tpSaveSelection.Controls.Add(Me.rbSaveSelectionUzel)
        Me.tpSaveSelection.Controls.Add(Me.rbSaveSelectionPovodi)
        Me.tpSaveSelection.Controls.Add(Me.rbSaveSelectionSewer)
        Me.tpSaveSelection.Controls.Add(Me.rbSaveSelectionUsek)
        Me.tpSaveSelection.Location = New System.Drawing.Point(4, 24)
        Me.tpSaveSelection.Name = "tpSaveSelection"
        Me.tpSaveSelection.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSaveSelection.Size = New System.Drawing.Size(410, 296)
        Me.tpSaveSelection.TabIndex = 2
        Me.tpSaveSelection.Text = "Uložení výběrů"
        Me.tpSaveSelection.UseVisualStyleBackColor = True
        '
        'cbSaveSelectionByUniqueValue_Columns
        '
        Me.cbSaveSelectionByUniqueValue_Columns.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSaveSelectionByUniqueValue_Columns.FormattingEnabled = True
        Me.cbSaveSelectionByUniqueValue_Columns.Location = New System.Drawing.Point(249, 143)
        Me.cbSaveSelectionByUniqueValue_Columns.Name = "cbSaveSelectionByUniqueValue_Columns"
        Me.cbSaveSelectionByUniqueValue_Columns.Size = New System.Drawing.Size(153, 21)
        Me.cbSaveSelectionByUniqueValue_Columns.TabIndex = 35
        '
        'cbSaveSelectionByUniqueValue_Tables
        '
        Me.cbSaveSelectionByUniqueValue_Tables.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSaveSelectionByUniqueValue_Tables.FormattingEnabled = True
        Me.cbSaveSelectionByUniqueValue_Tables.Location = New System.Drawing.Point(249, 120)
        Me.cbSaveSelectionByUniqueValue_Tables.Name = "cbSaveSelectionByUniqueValue_Tables"
        Me.cbSaveSelectionByUniqueValue_Tables.Size = New System.Drawing.Size(153, 21)
        Me.cbSaveSelectionByUniqueValue_Tables.TabIndex = 34
        '
        'rbSaveSelectionByUniqueValue
        '
        Me.rbSaveSelectionByUniqueValue.AutoSize = True
        Me.rbSaveSelectionByUniqueValue.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbSaveSelectionByUniqueValue.Location = New System.Drawing.Point(6, 121)
        Me.rbSaveSelectionByUniqueValue.Name = "rbSaveSelectionByUniqueValue"
        Me.rbSaveSelectionByUniqueValue.Size = New System.Drawing.Size(221, 17)
        Me.rbSaveSelectionByUniqueValue.TabIndex = 5
        Me.rbSaveSelectionByUniqueValue.Text = "sestava výběrů podle jedinečných hodnot"
        Me.rbSaveSelectionByUniqueValue.UseVisualStyleBackColor = True
        '
        'rbSaveSelectionAll
        '
        Me.rbSaveSelectionAll.AutoSize = True
        Me.rbSaveSelectionAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbSaveSelectionAll.Location = New System.Drawing.Point(6, 75)
        Me.rbSaveSelectionAll.Name = "rbSaveSelectionAll"
        Me.rbSaveSelectionAll.Size = New System.Drawing.Size(308, 17)
        Me.rbSaveSelectionAll.TabIndex = 4
        Me.rbSaveSelectionAll.Text = "kompletní výběr (včetně přelivů a čerpadel, uzlových vtoků)"
        Me.rbSaveSelectionAll.UseVisualStyleBackColor = True
        '
        'rbSaveSelectionUzel
        '
        Me.rbSaveSelectionUzel.AutoSize = True
        Me.rbSaveSelectionUzel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbSaveSelectionUzel.Location = New System.Drawing.Point(6, 6)
        Me.rbSaveSelectionUzel.Name = "rbSaveSelectionUzel"
        Me.rbSaveSelectionUzel.Size = New System.Drawing.Size(55, 17)
        Me.rbSaveSelectionUzel.TabIndex = 3
        Me.rbSaveSelectionUzel.Text = "šachty"
        Me.rbSaveSelectionUzel.UseVisualStyleBackColor = True
        '
        'rbSaveSelectionPovodi
        '
        Me.rbSaveSelectionPovodi.AutoSize = True
        Me.rbSaveSelectionPovodi.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbSaveSelectionPovodi.Location = New System.Drawing.Point(6, 52)
        Me.rbSaveSelectionPovodi.Name = "rbSaveSelectionPovodi"
        Me.rbSaveSelectionPovodi.Size = New System.Drawing.Size(58, 17)
        Me.rbSaveSelectionPovodi.TabIndex = 2
        Me.rbSaveSelectionPovodi.Text = "povodí"
        Me.rbSaveSelectionPovodi.UseVisualStyleBackColor = True
        '
        'rbSaveSelectionSewer
        '
        Me.rbSaveSelectionSewer.AutoSize = True
        Me.rbSaveSelectionSewer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbSaveSelectionSewer.Location = New System.Drawing.Point(6, 98)
        Me.rbSaveSelectionSewer.Name = "rbSaveSelectionSewer"
        Me.rbSaveSelectionSewer.Size = New System.Drawing.Size(84, 17)
        Me.rbSaveSelectionSewer.TabIndex = 1
        Me.rbSaveSelectionSewer.Text = "definice stok"
        Me.rbSaveSelectionSewer.UseVisualStyleBackColor = True
        '
        'rbSaveSelectionUsek
        '
        Me.rbSaveSelectionUsek.AutoSize = True
        Me.rbSaveSelectionUsek.Checked = True
        Me.rbSaveSelectionUsek.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbSaveSelectionUsek.Location = New System.Drawing.Point(6, 29)
        Me.rbSaveSelectionUsek.Name = "rbSaveSelectionUsek"
        Me.rbSaveSelectionUsek.Size = New System.Drawing.Size(58, 17)
        Me.rbSaveSelectionUsek.TabIndex = 0
        Me.rbSaveSelectionUsek.TabStop = True
        Me.rbSaveSelectionUsek.Text = "potrubí"
        Me.rbSaveSelectionUsek.UseVisualStyleBackColor = True
        '
        'rbSelectPipesFirstLineOfSewer
        '
        Me.rbSelectPipesFirstLineOfSewer.AutoSize = True
        Me.rbSelectPipesFirstLineOfSewer.Location = New System.Drawing.Point(6, 117)
        Me.rbSelectPipesFirstLineOfSewer.Name = "rbSelectPipesFirstLineOfSewer"
        Me.rbSelectPipesFirstLineOfSewer.Size = New System.Drawing.Size(172, 17)
        Me.rbSelectPipesFirstLineOfSewer.TabIndex = 34
        Me.rbSelectPipesFirstLineOfSewer.Text = "První úseky definovaných stok"
        Me.rbSelectPipesFirstLineOfSewer.UseVisualStyleBackColor = True
        '
        'sellaTiaObvebexSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmbCancel
        Me.ClientSize = New System.Drawing.Size(435, 373)
        Me.Controls.Add(Me.tcTab)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "sellaTiaObvebexSelection"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Výběry dat"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.tcTab.ResumeLayout(False)
        Me.tpSelection_Manholes.ResumeLayout(False)
        Me.tpSelection_Manholes.PerformLayout()
        Me.tpSelection_Pipes.ResumeLayout(False)
        Me.tpSelection_Pipes.PerformLayout()
        Me.tpSelection_Other.ResumeLayout(False)
        Me.tpSelection_Other.PerformLayout()
        Me.tpLoadSelection.ResumeLayout(False)
        Me.tpLoadSelection.PerformLayout()
        Me.gbSetName.ResumeLayout(False)
        Me.gbSetName.PerformLayout()
        Me.tpSaveSelection.ResumeLayout(False)
        Me.tpSaveSelection.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
