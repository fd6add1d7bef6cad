Partial Class sellaTiaObvebexTools
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(sellaTiaObvebexTools))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.tcTab = New System.Windows.Forms.TabControl()
        Me.tpRegFunc = New System.Windows.Forms.TabPage()
        Me.rbCatchmentAssignmentPipeByManhole = New System.Windows.Forms.RadioButton()
        Me.rbHouseConnectionToNodeToConnection = New System.Windows.Forms.RadioButton()
        Me.rbNetworkTypeFromNodeToCatchment = New System.Windows.Forms.RadioButton()
        Me.rbNetworkTypeFromPipeToNode = New System.Windows.Forms.RadioButton()
        Me.rbCatchmentAssignmentCrossingPipesBySubtype = New System.Windows.Forms.RadioButton()
        Me.rbPipeLevelByConnectedStructureInvert = New System.Windows.Forms.RadioButton()
        Me.rbNodeInflow = New System.Windows.Forms.RadioButton()
        Me.rbCatchmentAssignmentToUpstrNodeOfLastPipeBySuptype = New System.Windows.Forms.RadioButton()
        Me.rbCatchmentAssignmentToClosestNode = New System.Windows.Forms.RadioButton()
        Me.rbCatchmentAssignmentToClosestNodeBySubtype = New System.Windows.Forms.RadioButton()
        Me.rbCatchmentAssignmentToDwnstrNodeOfLastPipeBySuptype = New System.Windows.Forms.RadioButton()
        Me.rbNodeInvertRegeneration = New System.Windows.Forms.RadioButton()
        Me.rbPipeLevelAndNodeInvertRegeneration = New System.Windows.Forms.RadioButton()
        Me.rbSewerNameRegeneration = New System.Windows.Forms.RadioButton()
        Me.rbMaterialRegeneration = New System.Windows.Forms.RadioButton()
        Me.rbProfileRegenerationByProfileName = New System.Windows.Forms.RadioButton()
        Me.tpFillFunc = New System.Windows.Forms.TabPage()
        Me.lblFictiveTankRegDischarge = New System.Windows.Forms.Label()
        Me.txtFictiveTankRegDischarge = New System.Windows.Forms.TextBox()
        Me.lblFictiveTankRainDuration = New System.Windows.Forms.Label()
        Me.txtFictiveTankRainDuration = New System.Windows.Forms.TextBox()
        Me.lblFictiveTankRainIntensity = New System.Windows.Forms.Label()
        Me.txtFictiveTankRainIntensity = New System.Windows.Forms.TextBox()
        Me.rbAddFictiveRetentionTank = New System.Windows.Forms.RadioButton()
        Me.lblHCMinSlope = New System.Windows.Forms.Label()
        Me.lblHCMaxSlope = New System.Windows.Forms.Label()
        Me.txtHCMaxSlope = New System.Windows.Forms.TextBox()
        Me.btnRiderMaterial = New System.Windows.Forms.Button()
        Me.lblRiderMaterial = New System.Windows.Forms.Label()
        Me.txtRiderMaterial = New System.Windows.Forms.TextBox()
        Me.lblRidersMinSlope = New System.Windows.Forms.Label()
        Me.txtRidersMinSlope = New System.Windows.Forms.TextBox()
        Me.lblRiderDN = New System.Windows.Forms.Label()
        Me.txtRiderDN = New System.Windows.Forms.TextBox()
        Me.lblRidersMinDepth = New System.Windows.Forms.Label()
        Me.txtRidersMinDepth = New System.Windows.Forms.TextBox()
        Me.rbAddRiders = New System.Windows.Forms.RadioButton()
        Me.lblHCDefaultDN = New System.Windows.Forms.Label()
        Me.txtHCDefaultDN = New System.Windows.Forms.TextBox()
        Me.lblHCSlope = New System.Windows.Forms.Label()
        Me.txtHCMinSlope = New System.Windows.Forms.TextBox()
        Me.rbAddElevationHouseConnection = New System.Windows.Forms.RadioButton()
        Me.rbAddNodeWidthByPipeProfile = New System.Windows.Forms.RadioButton()
        Me.rbAddWeirCurve = New System.Windows.Forms.RadioButton()
        Me.rbAddPumpLevels = New System.Windows.Forms.RadioButton()
        Me.rbAddWeirCrestData = New System.Windows.Forms.RadioButton()
        Me.rbAddPumpCurve = New System.Windows.Forms.RadioButton()
        Me.rbAddGeometryToObjects = New System.Windows.Forms.RadioButton()
        Me.tpSelectionTools = New System.Windows.Forms.TabPage()
        Me.txtSelectedPipesCutInVertexes = New System.Windows.Forms.TextBox()
        Me.chkSelectedPipesCutInVertexes = New System.Windows.Forms.CheckBox()
        Me.cbSwapSelectedPipesConnections = New System.Windows.Forms.ComboBox()
        Me.lblFromSelectedManholesAddHouseConnection_MaxHeight = New System.Windows.Forms.Label()
        Me.txtFromSelectedManholesAddHouseConnection_MaxHeight = New System.Windows.Forms.TextBox()
        Me.lblFromSelectedManholesAddHouseConnection_MaxDepth = New System.Windows.Forms.Label()
        Me.txtFromSelectedManholesAddHouseConnection_MaxDepth = New System.Windows.Forms.TextBox()
        Me.lblFromSelectedManholesAddHouseConnection_MaxDist = New System.Windows.Forms.Label()
        Me.txtFromSelectedManholesAddHouseConnection_MaxDist = New System.Windows.Forms.TextBox()
        Me.chkFromSelectedManholesAddHouseConnection = New System.Windows.Forms.CheckBox()
        Me.rbFromSelectedManholesAddHouseConnection = New System.Windows.Forms.RadioButton()
        Me.cbSelectionShowLongProfile = New System.Windows.Forms.ComboBox()
        Me.txtChangeSelectedPipesSetLength = New System.Windows.Forms.TextBox()
        Me.rbChangeSelectedPipesSetLength = New System.Windows.Forms.RadioButton()
        Me.rbChangeSelectedPipesDirection = New System.Windows.Forms.RadioButton()
        Me.rbShowWaterLevelTableLongProfileOfSelection = New System.Windows.Forms.RadioButton()
        Me.rbSelectedPipesCutInVertexes = New System.Windows.Forms.RadioButton()
        Me.rbSelectedPipesCutByNodeInVertexes = New System.Windows.Forms.RadioButton()
        Me.txtSelectedPipesCutByNodeInDistance = New System.Windows.Forms.TextBox()
        Me.rbSelectedPipesCutByNodeInDistance = New System.Windows.Forms.RadioButton()
        Me.rbSelectionTableOfCharacteristic = New System.Windows.Forms.RadioButton()
        Me.rbSwapSelectedPipesConnections = New System.Windows.Forms.RadioButton()
        Me.rbShowTableLongProfileOfSelection = New System.Windows.Forms.RadioButton()
        Me.rbSelectionShowLongProfile = New System.Windows.Forms.RadioButton()
        Me.tpAutoCSO = New System.Windows.Forms.TabPage()
        Me.gbCSOAutoOverflowDimensions = New System.Windows.Forms.GroupBox()
        Me.cbCSOAutoOverflowShapeEqualToInflow = New System.Windows.Forms.CheckBox()
        Me.lblCSOAutoOverflowShape = New System.Windows.Forms.Label()
        Me.cbCSOAutoOverflowShape = New System.Windows.Forms.ComboBox()
        Me.lblCSOAutoOverflowWidth = New System.Windows.Forms.Label()
        Me.lblCSOAutoOverflowHeight = New System.Windows.Forms.Label()
        Me.tbCSOAutoOverflowWidth = New System.Windows.Forms.TextBox()
        Me.tbCSOAutoOverflowHeight = New System.Windows.Forms.TextBox()
        Me.gbCSOAutoInvertDrop = New System.Windows.Forms.GroupBox()
        Me.rbCSOAutoInvertNoDrop = New System.Windows.Forms.RadioButton()
        Me.tbCSOAutoInvertValue = New System.Windows.Forms.TextBox()
        Me.rbCSOAutoInvertRatio = New System.Windows.Forms.RadioButton()
        Me.tbCSOAutoInvertRatio = New System.Windows.Forms.TextBox()
        Me.rbCSOAutoInvertValue = New System.Windows.Forms.RadioButton()
        Me.gbCSOAutoCrestLevel = New System.Windows.Forms.GroupBox()
        Me.tbCSOAutoCrestLevelValue = New System.Windows.Forms.TextBox()
        Me.rbCSOAutoCrestLevelRatio = New System.Windows.Forms.RadioButton()
        Me.tbCSOAutoCrestLevelRatio = New System.Windows.Forms.TextBox()
        Me.rbCSOAutoCrestLevelValue = New System.Windows.Forms.RadioButton()
        Me.rbCSOAutoCrestLevelInflow = New System.Windows.Forms.RadioButton()
        Me.lblCSOAutoMinLength = New System.Windows.Forms.Label()
        Me.tbCSOAutoMinLength = New System.Windows.Forms.TextBox()
        Me.lblCSOAutoMinWidth = New System.Windows.Forms.Label()
        Me.tbCSOAutoMinWidth = New System.Windows.Forms.TextBox()
        Me.lblCSOAutoCreationDivider = New System.Windows.Forms.Label()
        Me.cbCSOAutoCreationDivider = New System.Windows.Forms.ComboBox()
        Me.lblCSOAutoCreationComposition = New System.Windows.Forms.Label()
        Me.cbCSOAutoCreationComposition = New System.Windows.Forms.ComboBox()
        Me.tpSimplification = New System.Windows.Forms.TabPage()
        Me.lblSimplificationSlope = New System.Windows.Forms.Label()
        Me.chkSimplificationSelectedLongProf = New System.Windows.Forms.CheckBox()
        Me.chkSimplificationFictiveOnly = New System.Windows.Forms.CheckBox()
        Me.txtSimplificationSlope = New System.Windows.Forms.TextBox()
        Me.chkSimplificationProfileMaterial = New System.Windows.Forms.CheckBox()
        Me.lblSimplificationTitle = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.tcTab.SuspendLayout()
        Me.tpRegFunc.SuspendLayout()
        Me.tpFillFunc.SuspendLayout()
        Me.tpSelectionTools.SuspendLayout()
        Me.tpAutoCSO.SuspendLayout()
        Me.gbCSOAutoOverflowDimensions.SuspendLayout()
        Me.gbCSOAutoInvertDrop.SuspendLayout()
        Me.gbCSOAutoCrestLevel.SuspendLayout()
        Me.tpSimplification.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(318, 429)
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
        'tcTab
        '
        Me.tcTab.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tcTab.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.tcTab.Controls.Add(Me.tpRegFunc)
        Me.tcTab.Controls.Add(Me.tpFillFunc)
        Me.tcTab.Controls.Add(Me.tpSelectionTools)
        Me.tcTab.Controls.Add(Me.tpAutoCSO)
        Me.tcTab.Controls.Add(Me.tpSimplification)
        Me.tcTab.Location = New System.Drawing.Point(5, 5)
        Me.tcTab.Name = "tcTab"
        Me.tcTab.SelectedIndex = 0
        Me.tcTab.Size = New System.Drawing.Size(464, 418)
        Me.tcTab.TabIndex = 0
        '
        'tpRegFunc
        '
        Me.tpRegFunc.Controls.Add(Me.rbCatchmentAssignmentPipeByManhole)
        Me.tpRegFunc.Controls.Add(Me.rbHouseConnectionToNodeToConnection)
        Me.tpRegFunc.Controls.Add(Me.rbNetworkTypeFromNodeToCatchment)
        Me.tpRegFunc.Controls.Add(Me.rbNetworkTypeFromPipeToNode)
        Me.tpRegFunc.Controls.Add(Me.rbCatchmentAssignmentCrossingPipesBySubtype)
        Me.tpRegFunc.Controls.Add(Me.rbPipeLevelByConnectedStructureInvert)
        Me.tpRegFunc.Controls.Add(Me.rbNodeInflow)
        Me.tpRegFunc.Controls.Add(Me.rbCatchmentAssignmentToUpstrNodeOfLastPipeBySuptype)
        Me.tpRegFunc.Controls.Add(Me.rbCatchmentAssignmentToClosestNode)
        Me.tpRegFunc.Controls.Add(Me.rbCatchmentAssignmentToClosestNodeBySubtype)
        Me.tpRegFunc.Controls.Add(Me.rbCatchmentAssignmentToDwnstrNodeOfLastPipeBySuptype)
        Me.tpRegFunc.Controls.Add(Me.rbNodeInvertRegeneration)
        Me.tpRegFunc.Controls.Add(Me.rbPipeLevelAndNodeInvertRegeneration)
        Me.tpRegFunc.Controls.Add(Me.rbSewerNameRegeneration)
        Me.tpRegFunc.Controls.Add(Me.rbMaterialRegeneration)
        Me.tpRegFunc.Controls.Add(Me.rbProfileRegenerationByProfileName)
        Me.tpRegFunc.Location = New System.Drawing.Point(4, 25)
        Me.tpRegFunc.Name = "tpRegFunc"
        Me.tpRegFunc.Padding = New System.Windows.Forms.Padding(3)
        Me.tpRegFunc.Size = New System.Drawing.Size(456, 389)
        Me.tpRegFunc.TabIndex = 0
        Me.tpRegFunc.Text = "Regenerační funkce"
        Me.tpRegFunc.UseVisualStyleBackColor = True
        '
        'rbCatchmentAssignmentPipeByManhole
        '
        Me.rbCatchmentAssignmentPipeByManhole.AutoSize = True
        Me.rbCatchmentAssignmentPipeByManhole.Location = New System.Drawing.Point(6, 259)
        Me.rbCatchmentAssignmentPipeByManhole.Name = "rbCatchmentAssignmentPipeByManhole"
        Me.rbCatchmentAssignmentPipeByManhole.Size = New System.Drawing.Size(373, 17)
        Me.rbCatchmentAssignmentPipeByManhole.TabIndex = 16
        Me.rbCatchmentAssignmentPipeByManhole.Text = "Přiřazení povodí (podle přiřazené šachty, dolní úsek - racionální metoda)"
        Me.rbCatchmentAssignmentPipeByManhole.UseVisualStyleBackColor = True
        '
        'rbHouseConnectionToNodeToConnection
        '
        Me.rbHouseConnectionToNodeToConnection.AutoSize = True
        Me.rbHouseConnectionToNodeToConnection.Location = New System.Drawing.Point(6, 351)
        Me.rbHouseConnectionToNodeToConnection.Name = "rbHouseConnectionToNodeToConnection"
        Me.rbHouseConnectionToNodeToConnection.Size = New System.Drawing.Size(303, 17)
        Me.rbHouseConnectionToNodeToConnection.TabIndex = 15
        Me.rbHouseConnectionToNodeToConnection.Text = "Přiřazení domovní přípojky (dolní fiktivní šachta => stoka)"
        Me.rbHouseConnectionToNodeToConnection.UseVisualStyleBackColor = True
        '
        'rbNetworkTypeFromNodeToCatchment
        '
        Me.rbNetworkTypeFromNodeToCatchment.AutoSize = True
        Me.rbNetworkTypeFromNodeToCatchment.Location = New System.Drawing.Point(6, 328)
        Me.rbNetworkTypeFromNodeToCatchment.Name = "rbNetworkTypeFromNodeToCatchment"
        Me.rbNetworkTypeFromNodeToCatchment.Size = New System.Drawing.Size(305, 17)
        Me.rbNetworkTypeFromNodeToCatchment.TabIndex = 14
        Me.rbNetworkTypeFromNodeToCatchment.Text = "Přiřazení systému odvodnění (šachta => napojené povodí)"
        Me.rbNetworkTypeFromNodeToCatchment.UseVisualStyleBackColor = True
        '
        'rbNetworkTypeFromPipeToNode
        '
        Me.rbNetworkTypeFromPipeToNode.AutoSize = True
        Me.rbNetworkTypeFromPipeToNode.Location = New System.Drawing.Point(6, 305)
        Me.rbNetworkTypeFromPipeToNode.Name = "rbNetworkTypeFromPipeToNode"
        Me.rbNetworkTypeFromPipeToNode.Size = New System.Drawing.Size(293, 17)
        Me.rbNetworkTypeFromPipeToNode.TabIndex = 13
        Me.rbNetworkTypeFromPipeToNode.Text = "Přiřazení systému odvodnění (úsek => napojené šachty)"
        Me.rbNetworkTypeFromPipeToNode.UseVisualStyleBackColor = True
        '
        'rbCatchmentAssignmentCrossingPipesBySubtype
        '
        Me.rbCatchmentAssignmentCrossingPipesBySubtype.AutoSize = True
        Me.rbCatchmentAssignmentCrossingPipesBySubtype.Location = New System.Drawing.Point(6, 236)
        Me.rbCatchmentAssignmentCrossingPipesBySubtype.Name = "rbCatchmentAssignmentCrossingPipesBySubtype"
        Me.rbCatchmentAssignmentCrossingPipesBySubtype.Size = New System.Drawing.Size(382, 17)
        Me.rbCatchmentAssignmentCrossingPipesBySubtype.TabIndex = 12
        Me.rbCatchmentAssignmentCrossingPipesBySubtype.Text = "Přiřazení povodí (podle typu povodí, protínající úseky - racionální metoda)"
        Me.rbCatchmentAssignmentCrossingPipesBySubtype.UseVisualStyleBackColor = True
        '
        'rbPipeLevelByConnectedStructureInvert
        '
        Me.rbPipeLevelByConnectedStructureInvert.AutoSize = True
        Me.rbPipeLevelByConnectedStructureInvert.Location = New System.Drawing.Point(6, 121)
        Me.rbPipeLevelByConnectedStructureInvert.Name = "rbPipeLevelByConnectedStructureInvert"
        Me.rbPipeLevelByConnectedStructureInvert.Size = New System.Drawing.Size(336, 17)
        Me.rbPipeLevelByConnectedStructureInvert.TabIndex = 11
        Me.rbPipeLevelByConnectedStructureInvert.Text = "Úprava výšky vtoku/výtoku úseků podle dna napojeného objektu"
        Me.rbPipeLevelByConnectedStructureInvert.UseVisualStyleBackColor = True
        '
        'rbNodeInflow
        '
        Me.rbNodeInflow.AutoSize = True
        Me.rbNodeInflow.Location = New System.Drawing.Point(6, 282)
        Me.rbNodeInflow.Name = "rbNodeInflow"
        Me.rbNodeInflow.Size = New System.Drawing.Size(227, 17)
        Me.rbNodeInflow.TabIndex = 10
        Me.rbNodeInflow.Text = "Přiřazení uzlového vtoku (nejbližší šachta)"
        Me.rbNodeInflow.UseVisualStyleBackColor = True
        '
        'rbCatchmentAssignmentToUpstrNodeOfLastPipeBySuptype
        '
        Me.rbCatchmentAssignmentToUpstrNodeOfLastPipeBySuptype.AutoSize = True
        Me.rbCatchmentAssignmentToUpstrNodeOfLastPipeBySuptype.Location = New System.Drawing.Point(6, 167)
        Me.rbCatchmentAssignmentToUpstrNodeOfLastPipeBySuptype.Name = "rbCatchmentAssignmentToUpstrNodeOfLastPipeBySuptype"
        Me.rbCatchmentAssignmentToUpstrNodeOfLastPipeBySuptype.Size = New System.Drawing.Size(349, 17)
        Me.rbCatchmentAssignmentToUpstrNodeOfLastPipeBySuptype.TabIndex = 9
        Me.rbCatchmentAssignmentToUpstrNodeOfLastPipeBySuptype.Text = "Přiřazení povodí (podle typu povodí, poslední úsek -> horní šachta)"
        Me.rbCatchmentAssignmentToUpstrNodeOfLastPipeBySuptype.UseVisualStyleBackColor = True
        '
        'rbCatchmentAssignmentToClosestNode
        '
        Me.rbCatchmentAssignmentToClosestNode.AutoSize = True
        Me.rbCatchmentAssignmentToClosestNode.Location = New System.Drawing.Point(6, 213)
        Me.rbCatchmentAssignmentToClosestNode.Name = "rbCatchmentAssignmentToClosestNode"
        Me.rbCatchmentAssignmentToClosestNode.Size = New System.Drawing.Size(300, 17)
        Me.rbCatchmentAssignmentToClosestNode.TabIndex = 8
        Me.rbCatchmentAssignmentToClosestNode.Text = "Přiřazení povodí (šachta nejblíže centroidu -> horní úsek)"
        Me.rbCatchmentAssignmentToClosestNode.UseVisualStyleBackColor = True
        '
        'rbCatchmentAssignmentToClosestNodeBySubtype
        '
        Me.rbCatchmentAssignmentToClosestNodeBySubtype.AutoSize = True
        Me.rbCatchmentAssignmentToClosestNodeBySubtype.Location = New System.Drawing.Point(6, 190)
        Me.rbCatchmentAssignmentToClosestNodeBySubtype.Name = "rbCatchmentAssignmentToClosestNodeBySubtype"
        Me.rbCatchmentAssignmentToClosestNodeBySubtype.Size = New System.Drawing.Size(392, 17)
        Me.rbCatchmentAssignmentToClosestNodeBySubtype.TabIndex = 7
        Me.rbCatchmentAssignmentToClosestNodeBySubtype.Text = "Přiřazení povodí (podle typu povodí, šachta nejblíže centroidu -> horní úsek)"
        Me.rbCatchmentAssignmentToClosestNodeBySubtype.UseVisualStyleBackColor = True
        '
        'rbCatchmentAssignmentToDwnstrNodeOfLastPipeBySuptype
        '
        Me.rbCatchmentAssignmentToDwnstrNodeOfLastPipeBySuptype.AutoSize = True
        Me.rbCatchmentAssignmentToDwnstrNodeOfLastPipeBySuptype.Location = New System.Drawing.Point(6, 144)
        Me.rbCatchmentAssignmentToDwnstrNodeOfLastPipeBySuptype.Name = "rbCatchmentAssignmentToDwnstrNodeOfLastPipeBySuptype"
        Me.rbCatchmentAssignmentToDwnstrNodeOfLastPipeBySuptype.Size = New System.Drawing.Size(348, 17)
        Me.rbCatchmentAssignmentToDwnstrNodeOfLastPipeBySuptype.TabIndex = 6
        Me.rbCatchmentAssignmentToDwnstrNodeOfLastPipeBySuptype.Text = "Přiřazení povodí (podle typu povodí, poslední úsek -> dolní šachta)"
        Me.rbCatchmentAssignmentToDwnstrNodeOfLastPipeBySuptype.UseVisualStyleBackColor = True
        '
        'rbNodeInvertRegeneration
        '
        Me.rbNodeInvertRegeneration.AutoSize = True
        Me.rbNodeInvertRegeneration.Location = New System.Drawing.Point(6, 75)
        Me.rbNodeInvertRegeneration.Name = "rbNodeInvertRegeneration"
        Me.rbNodeInvertRegeneration.Size = New System.Drawing.Size(336, 17)
        Me.rbNodeInvertRegeneration.TabIndex = 3
        Me.rbNodeInvertRegeneration.Text = "Doplnění dna šachty na základě vtoku/výtoku napojených úseků"
        Me.rbNodeInvertRegeneration.UseVisualStyleBackColor = True
        '
        'rbPipeLevelAndNodeInvertRegeneration
        '
        Me.rbPipeLevelAndNodeInvertRegeneration.AutoSize = True
        Me.rbPipeLevelAndNodeInvertRegeneration.Location = New System.Drawing.Point(6, 98)
        Me.rbPipeLevelAndNodeInvertRegeneration.Name = "rbPipeLevelAndNodeInvertRegeneration"
        Me.rbPipeLevelAndNodeInvertRegeneration.Size = New System.Drawing.Size(341, 17)
        Me.rbPipeLevelAndNodeInvertRegeneration.TabIndex = 4
        Me.rbPipeLevelAndNodeInvertRegeneration.Text = "Přiřazení a korekce dna šachty a vtoku/výtoku napojených úseků"
        Me.rbPipeLevelAndNodeInvertRegeneration.UseVisualStyleBackColor = True
        '
        'rbSewerNameRegeneration
        '
        Me.rbSewerNameRegeneration.AutoSize = True
        Me.rbSewerNameRegeneration.Location = New System.Drawing.Point(6, 52)
        Me.rbSewerNameRegeneration.Name = "rbSewerNameRegeneration"
        Me.rbSewerNameRegeneration.Size = New System.Drawing.Size(183, 17)
        Me.rbSewerNameRegeneration.TabIndex = 2
        Me.rbSewerNameRegeneration.Text = "Přiřazení a doplnění názvu stoky"
        Me.rbSewerNameRegeneration.UseVisualStyleBackColor = True
        '
        'rbMaterialRegeneration
        '
        Me.rbMaterialRegeneration.AutoSize = True
        Me.rbMaterialRegeneration.Location = New System.Drawing.Point(6, 29)
        Me.rbMaterialRegeneration.Name = "rbMaterialRegeneration"
        Me.rbMaterialRegeneration.Size = New System.Drawing.Size(168, 17)
        Me.rbMaterialRegeneration.TabIndex = 1
        Me.rbMaterialRegeneration.Text = "Přiřazení a doplnění materiálu"
        Me.rbMaterialRegeneration.UseVisualStyleBackColor = True
        '
        'rbProfileRegenerationByProfileName
        '
        Me.rbProfileRegenerationByProfileName.AutoSize = True
        Me.rbProfileRegenerationByProfileName.Location = New System.Drawing.Point(6, 6)
        Me.rbProfileRegenerationByProfileName.Name = "rbProfileRegenerationByProfileName"
        Me.rbProfileRegenerationByProfileName.Size = New System.Drawing.Size(218, 17)
        Me.rbProfileRegenerationByProfileName.TabIndex = 0
        Me.rbProfileRegenerationByProfileName.Text = "Přiřazení profilu na základě názvu profilu"
        Me.rbProfileRegenerationByProfileName.UseVisualStyleBackColor = True
        '
        'tpFillFunc
        '
        Me.tpFillFunc.Controls.Add(Me.lblFictiveTankRegDischarge)
        Me.tpFillFunc.Controls.Add(Me.txtFictiveTankRegDischarge)
        Me.tpFillFunc.Controls.Add(Me.lblFictiveTankRainDuration)
        Me.tpFillFunc.Controls.Add(Me.txtFictiveTankRainDuration)
        Me.tpFillFunc.Controls.Add(Me.lblFictiveTankRainIntensity)
        Me.tpFillFunc.Controls.Add(Me.txtFictiveTankRainIntensity)
        Me.tpFillFunc.Controls.Add(Me.rbAddFictiveRetentionTank)
        Me.tpFillFunc.Controls.Add(Me.lblHCMinSlope)
        Me.tpFillFunc.Controls.Add(Me.lblHCMaxSlope)
        Me.tpFillFunc.Controls.Add(Me.txtHCMaxSlope)
        Me.tpFillFunc.Controls.Add(Me.btnRiderMaterial)
        Me.tpFillFunc.Controls.Add(Me.lblRiderMaterial)
        Me.tpFillFunc.Controls.Add(Me.txtRiderMaterial)
        Me.tpFillFunc.Controls.Add(Me.lblRidersMinSlope)
        Me.tpFillFunc.Controls.Add(Me.txtRidersMinSlope)
        Me.tpFillFunc.Controls.Add(Me.lblRiderDN)
        Me.tpFillFunc.Controls.Add(Me.txtRiderDN)
        Me.tpFillFunc.Controls.Add(Me.lblRidersMinDepth)
        Me.tpFillFunc.Controls.Add(Me.txtRidersMinDepth)
        Me.tpFillFunc.Controls.Add(Me.rbAddRiders)
        Me.tpFillFunc.Controls.Add(Me.lblHCDefaultDN)
        Me.tpFillFunc.Controls.Add(Me.txtHCDefaultDN)
        Me.tpFillFunc.Controls.Add(Me.lblHCSlope)
        Me.tpFillFunc.Controls.Add(Me.txtHCMinSlope)
        Me.tpFillFunc.Controls.Add(Me.rbAddElevationHouseConnection)
        Me.tpFillFunc.Controls.Add(Me.rbAddNodeWidthByPipeProfile)
        Me.tpFillFunc.Controls.Add(Me.rbAddWeirCurve)
        Me.tpFillFunc.Controls.Add(Me.rbAddPumpLevels)
        Me.tpFillFunc.Controls.Add(Me.rbAddWeirCrestData)
        Me.tpFillFunc.Controls.Add(Me.rbAddPumpCurve)
        Me.tpFillFunc.Controls.Add(Me.rbAddGeometryToObjects)
        Me.tpFillFunc.Location = New System.Drawing.Point(4, 25)
        Me.tpFillFunc.Name = "tpFillFunc"
        Me.tpFillFunc.Padding = New System.Windows.Forms.Padding(3)
        Me.tpFillFunc.Size = New System.Drawing.Size(456, 389)
        Me.tpFillFunc.TabIndex = 3
        Me.tpFillFunc.Text = "Doplnění dat"
        Me.tpFillFunc.UseVisualStyleBackColor = True
        '
        'lblFictiveTankRegDischarge
        '
        Me.lblFictiveTankRegDischarge.Location = New System.Drawing.Point(266, 293)
        Me.lblFictiveTankRegDischarge.Name = "lblFictiveTankRegDischarge"
        Me.lblFictiveTankRegDischarge.Size = New System.Drawing.Size(144, 16)
        Me.lblFictiveTankRegDischarge.TabIndex = 39
        Me.lblFictiveTankRegDischarge.Text = "Regulovaný odtok [l/s/ha]"
        '
        'txtFictiveTankRegDischarge
        '
        Me.txtFictiveTankRegDischarge.Location = New System.Drawing.Point(410, 290)
        Me.txtFictiveTankRegDischarge.Name = "txtFictiveTankRegDischarge"
        Me.txtFictiveTankRegDischarge.Size = New System.Drawing.Size(40, 20)
        Me.txtFictiveTankRegDischarge.TabIndex = 40
        Me.txtFictiveTankRegDischarge.Text = "3"
        '
        'lblFictiveTankRainDuration
        '
        Me.lblFictiveTankRainDuration.Location = New System.Drawing.Point(23, 320)
        Me.lblFictiveTankRainDuration.Name = "lblFictiveTankRainDuration"
        Me.lblFictiveTankRainDuration.Size = New System.Drawing.Size(144, 16)
        Me.lblFictiveTankRainDuration.TabIndex = 37
        Me.lblFictiveTankRainDuration.Text = "Doba trvání srážky [min]:"
        '
        'txtFictiveTankRainDuration
        '
        Me.txtFictiveTankRainDuration.Location = New System.Drawing.Point(167, 317)
        Me.txtFictiveTankRainDuration.Name = "txtFictiveTankRainDuration"
        Me.txtFictiveTankRainDuration.Size = New System.Drawing.Size(40, 20)
        Me.txtFictiveTankRainDuration.TabIndex = 38
        Me.txtFictiveTankRainDuration.Text = "60"
        '
        'lblFictiveTankRainIntensity
        '
        Me.lblFictiveTankRainIntensity.Location = New System.Drawing.Point(23, 294)
        Me.lblFictiveTankRainIntensity.Name = "lblFictiveTankRainIntensity"
        Me.lblFictiveTankRainIntensity.Size = New System.Drawing.Size(144, 16)
        Me.lblFictiveTankRainIntensity.TabIndex = 35
        Me.lblFictiveTankRainIntensity.Text = "Intenzita srážky  [l/s/ha]:"
        '
        'txtFictiveTankRainIntensity
        '
        Me.txtFictiveTankRainIntensity.Location = New System.Drawing.Point(167, 291)
        Me.txtFictiveTankRainIntensity.Name = "txtFictiveTankRainIntensity"
        Me.txtFictiveTankRainIntensity.Size = New System.Drawing.Size(40, 20)
        Me.txtFictiveTankRainIntensity.TabIndex = 36
        Me.txtFictiveTankRainIntensity.Text = "76"
        '
        'rbAddFictiveRetentionTank
        '
        Me.rbAddFictiveRetentionTank.AutoSize = True
        Me.rbAddFictiveRetentionTank.Location = New System.Drawing.Point(6, 268)
        Me.rbAddFictiveRetentionTank.Name = "rbAddFictiveRetentionTank"
        Me.rbAddFictiveRetentionTank.Size = New System.Drawing.Size(280, 17)
        Me.rbAddFictiveRetentionTank.TabIndex = 34
        Me.rbAddFictiveRetentionTank.Text = "Doplnění fiktivní retenční nádrže u vybraných povodí"
        Me.rbAddFictiveRetentionTank.UseVisualStyleBackColor = True
        '
        'lblHCMinSlope
        '
        Me.lblHCMinSlope.Location = New System.Drawing.Point(137, 170)
        Me.lblHCMinSlope.Name = "lblHCMinSlope"
        Me.lblHCMinSlope.Size = New System.Drawing.Size(30, 13)
        Me.lblHCMinSlope.TabIndex = 33
        Me.lblHCMinSlope.Text = "min"
        Me.lblHCMinSlope.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblHCMaxSlope
        '
        Me.lblHCMaxSlope.Location = New System.Drawing.Point(207, 170)
        Me.lblHCMaxSlope.Name = "lblHCMaxSlope"
        Me.lblHCMaxSlope.Size = New System.Drawing.Size(30, 13)
        Me.lblHCMaxSlope.TabIndex = 31
        Me.lblHCMaxSlope.Text = "max"
        Me.lblHCMaxSlope.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtHCMaxSlope
        '
        Me.txtHCMaxSlope.Location = New System.Drawing.Point(237, 167)
        Me.txtHCMaxSlope.Name = "txtHCMaxSlope"
        Me.txtHCMaxSlope.Size = New System.Drawing.Size(40, 20)
        Me.txtHCMaxSlope.TabIndex = 32
        Me.txtHCMaxSlope.Text = "400"
        '
        'btnRiderMaterial
        '
        Me.btnRiderMaterial.FlatAppearance.BorderSize = 0
        Me.btnRiderMaterial.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRiderMaterial.Image = CType(resources.GetObject("btnRiderMaterial.Image"), System.Drawing.Image)
        Me.btnRiderMaterial.Location = New System.Drawing.Point(288, 241)
        Me.btnRiderMaterial.Margin = New System.Windows.Forms.Padding(0)
        Me.btnRiderMaterial.Name = "btnRiderMaterial"
        Me.btnRiderMaterial.Size = New System.Drawing.Size(20, 20)
        Me.btnRiderMaterial.TabIndex = 30
        Me.btnRiderMaterial.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.btnRiderMaterial.UseVisualStyleBackColor = True
        '
        'lblRiderMaterial
        '
        Me.lblRiderMaterial.Location = New System.Drawing.Point(223, 245)
        Me.lblRiderMaterial.Name = "lblRiderMaterial"
        Me.lblRiderMaterial.Size = New System.Drawing.Size(62, 13)
        Me.lblRiderMaterial.TabIndex = 28
        Me.lblRiderMaterial.Text = "Materiál:"
        '
        'txtRiderMaterial
        '
        Me.txtRiderMaterial.Location = New System.Drawing.Point(309, 242)
        Me.txtRiderMaterial.Name = "txtRiderMaterial"
        Me.txtRiderMaterial.ReadOnly = True
        Me.txtRiderMaterial.Size = New System.Drawing.Size(141, 20)
        Me.txtRiderMaterial.TabIndex = 29
        '
        'lblRidersMinSlope
        '
        Me.lblRidersMinSlope.Location = New System.Drawing.Point(23, 245)
        Me.lblRidersMinSlope.Name = "lblRidersMinSlope"
        Me.lblRidersMinSlope.Size = New System.Drawing.Size(108, 16)
        Me.lblRidersMinSlope.TabIndex = 17
        Me.lblRidersMinSlope.Text = "Minimální sklon [‰]:"
        '
        'txtRidersMinSlope
        '
        Me.txtRidersMinSlope.Location = New System.Drawing.Point(167, 242)
        Me.txtRidersMinSlope.Name = "txtRidersMinSlope"
        Me.txtRidersMinSlope.Size = New System.Drawing.Size(40, 20)
        Me.txtRidersMinSlope.TabIndex = 18
        Me.txtRidersMinSlope.Text = "10"
        '
        'lblRiderDN
        '
        Me.lblRiderDN.Location = New System.Drawing.Point(309, 219)
        Me.lblRiderDN.Name = "lblRiderDN"
        Me.lblRiderDN.Size = New System.Drawing.Size(97, 16)
        Me.lblRiderDN.TabIndex = 15
        Me.lblRiderDN.Text = "DN rideru:"
        '
        'txtRiderDN
        '
        Me.txtRiderDN.Location = New System.Drawing.Point(410, 216)
        Me.txtRiderDN.Name = "txtRiderDN"
        Me.txtRiderDN.Size = New System.Drawing.Size(40, 20)
        Me.txtRiderDN.TabIndex = 16
        Me.txtRiderDN.Text = "150"
        '
        'lblRidersMinDepth
        '
        Me.lblRidersMinDepth.Location = New System.Drawing.Point(23, 219)
        Me.lblRidersMinDepth.Name = "lblRidersMinDepth"
        Me.lblRidersMinDepth.Size = New System.Drawing.Size(144, 16)
        Me.lblRidersMinDepth.TabIndex = 13
        Me.lblRidersMinDepth.Text = "Minimální hloubka [m]:"
        '
        'txtRidersMinDepth
        '
        Me.txtRidersMinDepth.Location = New System.Drawing.Point(167, 216)
        Me.txtRidersMinDepth.Name = "txtRidersMinDepth"
        Me.txtRidersMinDepth.Size = New System.Drawing.Size(40, 20)
        Me.txtRidersMinDepth.TabIndex = 14
        Me.txtRidersMinDepth.Text = "1.35"
        '
        'rbAddRiders
        '
        Me.rbAddRiders.AutoSize = True
        Me.rbAddRiders.Location = New System.Drawing.Point(6, 193)
        Me.rbAddRiders.Name = "rbAddRiders"
        Me.rbAddRiders.Size = New System.Drawing.Size(286, 17)
        Me.rbAddRiders.TabIndex = 12
        Me.rbAddRiders.Text = "Doplnění riders (pomocných stok) nad vybranými úseky"
        Me.rbAddRiders.UseVisualStyleBackColor = True
        '
        'lblHCDefaultDN
        '
        Me.lblHCDefaultDN.Location = New System.Drawing.Point(309, 172)
        Me.lblHCDefaultDN.Name = "lblHCDefaultDN"
        Me.lblHCDefaultDN.Size = New System.Drawing.Size(91, 13)
        Me.lblHCDefaultDN.TabIndex = 10
        Me.lblHCDefaultDN.Text = "DN přípojky:"
        '
        'txtHCDefaultDN
        '
        Me.txtHCDefaultDN.Location = New System.Drawing.Point(410, 169)
        Me.txtHCDefaultDN.Name = "txtHCDefaultDN"
        Me.txtHCDefaultDN.Size = New System.Drawing.Size(40, 20)
        Me.txtHCDefaultDN.TabIndex = 11
        Me.txtHCDefaultDN.Text = "100"
        '
        'lblHCSlope
        '
        Me.lblHCSlope.Location = New System.Drawing.Point(23, 170)
        Me.lblHCSlope.Name = "lblHCSlope"
        Me.lblHCSlope.Size = New System.Drawing.Size(118, 13)
        Me.lblHCSlope.TabIndex = 8
        Me.lblHCSlope.Text = "Sklon přípojky [‰]:"
        '
        'txtHCMinSlope
        '
        Me.txtHCMinSlope.Location = New System.Drawing.Point(167, 167)
        Me.txtHCMinSlope.Name = "txtHCMinSlope"
        Me.txtHCMinSlope.Size = New System.Drawing.Size(40, 20)
        Me.txtHCMinSlope.TabIndex = 9
        Me.txtHCMinSlope.Text = "20"
        '
        'rbAddElevationHouseConnection
        '
        Me.rbAddElevationHouseConnection.AutoSize = True
        Me.rbAddElevationHouseConnection.Location = New System.Drawing.Point(6, 144)
        Me.rbAddElevationHouseConnection.Name = "rbAddElevationHouseConnection"
        Me.rbAddElevationHouseConnection.Size = New System.Drawing.Size(245, 17)
        Me.rbAddElevationHouseConnection.TabIndex = 7
        Me.rbAddElevationHouseConnection.Text = "Doplnění výšek napojení domovních přípojek"
        Me.rbAddElevationHouseConnection.UseVisualStyleBackColor = True
        '
        'rbAddNodeWidthByPipeProfile
        '
        Me.rbAddNodeWidthByPipeProfile.AutoSize = True
        Me.rbAddNodeWidthByPipeProfile.Location = New System.Drawing.Point(6, 121)
        Me.rbAddNodeWidthByPipeProfile.Name = "rbAddNodeWidthByPipeProfile"
        Me.rbAddNodeWidthByPipeProfile.Size = New System.Drawing.Size(285, 17)
        Me.rbAddNodeWidthByPipeProfile.TabIndex = 6
        Me.rbAddNodeWidthByPipeProfile.Text = "Doplnění šířky šachty podle profilu připojených potrubí"
        Me.rbAddNodeWidthByPipeProfile.UseVisualStyleBackColor = True
        '
        'rbAddWeirCurve
        '
        Me.rbAddWeirCurve.AutoSize = True
        Me.rbAddWeirCurve.Location = New System.Drawing.Point(6, 75)
        Me.rbAddWeirCurve.Name = "rbAddWeirCurve"
        Me.rbAddWeirCurve.Size = New System.Drawing.Size(219, 17)
        Me.rbAddWeirCurve.TabIndex = 5
        Me.rbAddWeirCurve.Text = "Doplnění Q/H křivky v objektech přelivů"
        Me.rbAddWeirCurve.UseVisualStyleBackColor = True
        '
        'rbAddPumpLevels
        '
        Me.rbAddPumpLevels.AutoSize = True
        Me.rbAddPumpLevels.Location = New System.Drawing.Point(6, 52)
        Me.rbAddPumpLevels.Name = "rbAddPumpLevels"
        Me.rbAddPumpLevels.Size = New System.Drawing.Size(302, 17)
        Me.rbAddPumpLevels.TabIndex = 4
        Me.rbAddPumpLevels.Text = "Doplnění zapínací/vypínací hladiny v objektech čerpadel"
        Me.rbAddPumpLevels.UseVisualStyleBackColor = True
        '
        'rbAddWeirCrestData
        '
        Me.rbAddWeirCrestData.AutoSize = True
        Me.rbAddWeirCrestData.Location = New System.Drawing.Point(6, 98)
        Me.rbAddWeirCrestData.Name = "rbAddWeirCrestData"
        Me.rbAddWeirCrestData.Size = New System.Drawing.Size(224, 17)
        Me.rbAddWeirCrestData.TabIndex = 3
        Me.rbAddWeirCrestData.Text = "Doplnění dat přepadu v objektech přelivů"
        Me.rbAddWeirCrestData.UseVisualStyleBackColor = True
        '
        'rbAddPumpCurve
        '
        Me.rbAddPumpCurve.AutoSize = True
        Me.rbAddPumpCurve.Location = New System.Drawing.Point(6, 29)
        Me.rbAddPumpCurve.Name = "rbAddPumpCurve"
        Me.rbAddPumpCurve.Size = New System.Drawing.Size(244, 17)
        Me.rbAddPumpCurve.TabIndex = 2
        Me.rbAddPumpCurve.Text = "Doplnění křivky čerpání v objektech čerpadel"
        Me.rbAddPumpCurve.UseVisualStyleBackColor = True
        '
        'rbAddGeometryToObjects
        '
        Me.rbAddGeometryToObjects.AutoSize = True
        Me.rbAddGeometryToObjects.Location = New System.Drawing.Point(6, 6)
        Me.rbAddGeometryToObjects.Name = "rbAddGeometryToObjects"
        Me.rbAddGeometryToObjects.Size = New System.Drawing.Size(156, 17)
        Me.rbAddGeometryToObjects.TabIndex = 1
        Me.rbAddGeometryToObjects.Text = "Doplnění geometrie objektů"
        Me.rbAddGeometryToObjects.UseVisualStyleBackColor = True
        '
        'tpSelectionTools
        '
        Me.tpSelectionTools.Controls.Add(Me.txtSelectedPipesCutInVertexes)
        Me.tpSelectionTools.Controls.Add(Me.chkSelectedPipesCutInVertexes)
        Me.tpSelectionTools.Controls.Add(Me.cbSwapSelectedPipesConnections)
        Me.tpSelectionTools.Controls.Add(Me.lblFromSelectedManholesAddHouseConnection_MaxHeight)
        Me.tpSelectionTools.Controls.Add(Me.txtFromSelectedManholesAddHouseConnection_MaxHeight)
        Me.tpSelectionTools.Controls.Add(Me.lblFromSelectedManholesAddHouseConnection_MaxDepth)
        Me.tpSelectionTools.Controls.Add(Me.txtFromSelectedManholesAddHouseConnection_MaxDepth)
        Me.tpSelectionTools.Controls.Add(Me.lblFromSelectedManholesAddHouseConnection_MaxDist)
        Me.tpSelectionTools.Controls.Add(Me.txtFromSelectedManholesAddHouseConnection_MaxDist)
        Me.tpSelectionTools.Controls.Add(Me.chkFromSelectedManholesAddHouseConnection)
        Me.tpSelectionTools.Controls.Add(Me.rbFromSelectedManholesAddHouseConnection)
        Me.tpSelectionTools.Controls.Add(Me.cbSelectionShowLongProfile)
        Me.tpSelectionTools.Controls.Add(Me.txtChangeSelectedPipesSetLength)
        Me.tpSelectionTools.Controls.Add(Me.rbChangeSelectedPipesSetLength)
        Me.tpSelectionTools.Controls.Add(Me.rbChangeSelectedPipesDirection)
        Me.tpSelectionTools.Controls.Add(Me.rbShowWaterLevelTableLongProfileOfSelection)
        Me.tpSelectionTools.Controls.Add(Me.rbSelectedPipesCutInVertexes)
        Me.tpSelectionTools.Controls.Add(Me.rbSelectedPipesCutByNodeInVertexes)
        Me.tpSelectionTools.Controls.Add(Me.txtSelectedPipesCutByNodeInDistance)
        Me.tpSelectionTools.Controls.Add(Me.rbSelectedPipesCutByNodeInDistance)
        Me.tpSelectionTools.Controls.Add(Me.rbSelectionTableOfCharacteristic)
        Me.tpSelectionTools.Controls.Add(Me.rbSwapSelectedPipesConnections)
        Me.tpSelectionTools.Controls.Add(Me.rbShowTableLongProfileOfSelection)
        Me.tpSelectionTools.Controls.Add(Me.rbSelectionShowLongProfile)
        Me.tpSelectionTools.Location = New System.Drawing.Point(4, 25)
        Me.tpSelectionTools.Name = "tpSelectionTools"
        Me.tpSelectionTools.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSelectionTools.Size = New System.Drawing.Size(456, 389)
        Me.tpSelectionTools.TabIndex = 1
        Me.tpSelectionTools.Text = "Práce s výběrem"
        Me.tpSelectionTools.UseVisualStyleBackColor = True
        '
        'txtSelectedPipesCutInVertexes
        '
        Me.txtSelectedPipesCutInVertexes.Location = New System.Drawing.Point(406, 262)
        Me.txtSelectedPipesCutInVertexes.Name = "txtSelectedPipesCutInVertexes"
        Me.txtSelectedPipesCutInVertexes.Size = New System.Drawing.Size(40, 20)
        Me.txtSelectedPipesCutInVertexes.TabIndex = 28
        Me.txtSelectedPipesCutInVertexes.Text = "2"
        '
        'chkSelectedPipesCutInVertexes
        '
        Me.chkSelectedPipesCutInVertexes.AutoSize = True
        Me.chkSelectedPipesCutInVertexes.Enabled = False
        Me.chkSelectedPipesCutInVertexes.Location = New System.Drawing.Point(23, 264)
        Me.chkSelectedPipesCutInVertexes.Name = "chkSelectedPipesCutInVertexes"
        Me.chkSelectedPipesCutInVertexes.Size = New System.Drawing.Size(351, 17)
        Me.chkSelectedPipesCutInVertexes.TabIndex = 26
        Me.chkSelectedPipesCutInVertexes.Text = "Pouze ve vrcholech vzdálené od sousedního vrcholu minimálně  [m]:"
        Me.chkSelectedPipesCutInVertexes.UseVisualStyleBackColor = True
        '
        'cbSwapSelectedPipesConnections
        '
        Me.cbSwapSelectedPipesConnections.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSwapSelectedPipesConnections.FormattingEnabled = True
        Me.cbSwapSelectedPipesConnections.Location = New System.Drawing.Point(225, 75)
        Me.cbSwapSelectedPipesConnections.Name = "cbSwapSelectedPipesConnections"
        Me.cbSwapSelectedPipesConnections.Size = New System.Drawing.Size(221, 21)
        Me.cbSwapSelectedPipesConnections.TabIndex = 25
        '
        'lblFromSelectedManholesAddHouseConnection_MaxHeight
        '
        Me.lblFromSelectedManholesAddHouseConnection_MaxHeight.Location = New System.Drawing.Point(201, 362)
        Me.lblFromSelectedManholesAddHouseConnection_MaxHeight.Name = "lblFromSelectedManholesAddHouseConnection_MaxHeight"
        Me.lblFromSelectedManholesAddHouseConnection_MaxHeight.Size = New System.Drawing.Size(201, 14)
        Me.lblFromSelectedManholesAddHouseConnection_MaxHeight.TabIndex = 23
        Me.lblFromSelectedManholesAddHouseConnection_MaxHeight.Text = "Maximální výška profilu stoky [m]:"
        Me.lblFromSelectedManholesAddHouseConnection_MaxHeight.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtFromSelectedManholesAddHouseConnection_MaxHeight
        '
        Me.txtFromSelectedManholesAddHouseConnection_MaxHeight.Location = New System.Drawing.Point(406, 359)
        Me.txtFromSelectedManholesAddHouseConnection_MaxHeight.Name = "txtFromSelectedManholesAddHouseConnection_MaxHeight"
        Me.txtFromSelectedManholesAddHouseConnection_MaxHeight.Size = New System.Drawing.Size(40, 20)
        Me.txtFromSelectedManholesAddHouseConnection_MaxHeight.TabIndex = 24
        Me.txtFromSelectedManholesAddHouseConnection_MaxHeight.Text = "1.6"
        '
        'lblFromSelectedManholesAddHouseConnection_MaxDepth
        '
        Me.lblFromSelectedManholesAddHouseConnection_MaxDepth.Location = New System.Drawing.Point(201, 336)
        Me.lblFromSelectedManholesAddHouseConnection_MaxDepth.Name = "lblFromSelectedManholesAddHouseConnection_MaxDepth"
        Me.lblFromSelectedManholesAddHouseConnection_MaxDepth.Size = New System.Drawing.Size(201, 14)
        Me.lblFromSelectedManholesAddHouseConnection_MaxDepth.TabIndex = 21
        Me.lblFromSelectedManholesAddHouseConnection_MaxDepth.Text = "Maximální hloubka stoky [m]:"
        Me.lblFromSelectedManholesAddHouseConnection_MaxDepth.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtFromSelectedManholesAddHouseConnection_MaxDepth
        '
        Me.txtFromSelectedManholesAddHouseConnection_MaxDepth.Location = New System.Drawing.Point(406, 333)
        Me.txtFromSelectedManholesAddHouseConnection_MaxDepth.Name = "txtFromSelectedManholesAddHouseConnection_MaxDepth"
        Me.txtFromSelectedManholesAddHouseConnection_MaxDepth.Size = New System.Drawing.Size(40, 20)
        Me.txtFromSelectedManholesAddHouseConnection_MaxDepth.TabIndex = 22
        Me.txtFromSelectedManholesAddHouseConnection_MaxDepth.Text = "5"
        '
        'lblFromSelectedManholesAddHouseConnection_MaxDist
        '
        Me.lblFromSelectedManholesAddHouseConnection_MaxDist.Location = New System.Drawing.Point(201, 310)
        Me.lblFromSelectedManholesAddHouseConnection_MaxDist.Name = "lblFromSelectedManholesAddHouseConnection_MaxDist"
        Me.lblFromSelectedManholesAddHouseConnection_MaxDist.Size = New System.Drawing.Size(201, 14)
        Me.lblFromSelectedManholesAddHouseConnection_MaxDist.TabIndex = 19
        Me.lblFromSelectedManholesAddHouseConnection_MaxDist.Text = "Maximální vzdálenost ke stoce [m]:"
        Me.lblFromSelectedManholesAddHouseConnection_MaxDist.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtFromSelectedManholesAddHouseConnection_MaxDist
        '
        Me.txtFromSelectedManholesAddHouseConnection_MaxDist.Location = New System.Drawing.Point(406, 307)
        Me.txtFromSelectedManholesAddHouseConnection_MaxDist.Name = "txtFromSelectedManholesAddHouseConnection_MaxDist"
        Me.txtFromSelectedManholesAddHouseConnection_MaxDist.Size = New System.Drawing.Size(40, 20)
        Me.txtFromSelectedManholesAddHouseConnection_MaxDist.TabIndex = 20
        Me.txtFromSelectedManholesAddHouseConnection_MaxDist.Text = "30"
        '
        'chkFromSelectedManholesAddHouseConnection
        '
        Me.chkFromSelectedManholesAddHouseConnection.AutoSize = True
        Me.chkFromSelectedManholesAddHouseConnection.Checked = True
        Me.chkFromSelectedManholesAddHouseConnection.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFromSelectedManholesAddHouseConnection.Enabled = False
        Me.chkFromSelectedManholesAddHouseConnection.Location = New System.Drawing.Point(23, 309)
        Me.chkFromSelectedManholesAddHouseConnection.Name = "chkFromSelectedManholesAddHouseConnection"
        Me.chkFromSelectedManholesAddHouseConnection.Size = New System.Drawing.Size(153, 17)
        Me.chkFromSelectedManholesAddHouseConnection.TabIndex = 18
        Me.chkFromSelectedManholesAddHouseConnection.Text = "Dodržet systém odvodnění"
        Me.chkFromSelectedManholesAddHouseConnection.UseVisualStyleBackColor = True
        '
        'rbFromSelectedManholesAddHouseConnection
        '
        Me.rbFromSelectedManholesAddHouseConnection.AutoSize = True
        Me.rbFromSelectedManholesAddHouseConnection.Location = New System.Drawing.Point(6, 287)
        Me.rbFromSelectedManholesAddHouseConnection.Name = "rbFromSelectedManholesAddHouseConnection"
        Me.rbFromSelectedManholesAddHouseConnection.Size = New System.Drawing.Size(314, 17)
        Me.rbFromSelectedManholesAddHouseConnection.TabIndex = 17
        Me.rbFromSelectedManholesAddHouseConnection.Text = "Z vybraných šachet vést domovní přípojku do nejbližší stoky"
        Me.rbFromSelectedManholesAddHouseConnection.UseVisualStyleBackColor = True
        '
        'cbSelectionShowLongProfile
        '
        Me.cbSelectionShowLongProfile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSelectionShowLongProfile.FormattingEnabled = True
        Me.cbSelectionShowLongProfile.Location = New System.Drawing.Point(225, 102)
        Me.cbSelectionShowLongProfile.Name = "cbSelectionShowLongProfile"
        Me.cbSelectionShowLongProfile.Size = New System.Drawing.Size(221, 21)
        Me.cbSelectionShowLongProfile.TabIndex = 15
        '
        'txtChangeSelectedPipesSetLength
        '
        Me.txtChangeSelectedPipesSetLength.Location = New System.Drawing.Point(406, 28)
        Me.txtChangeSelectedPipesSetLength.Name = "txtChangeSelectedPipesSetLength"
        Me.txtChangeSelectedPipesSetLength.Size = New System.Drawing.Size(40, 20)
        Me.txtChangeSelectedPipesSetLength.TabIndex = 14
        Me.txtChangeSelectedPipesSetLength.Text = "50"
        '
        'rbChangeSelectedPipesSetLength
        '
        Me.rbChangeSelectedPipesSetLength.AutoSize = True
        Me.rbChangeSelectedPipesSetLength.Location = New System.Drawing.Point(6, 29)
        Me.rbChangeSelectedPipesSetLength.Name = "rbChangeSelectedPipesSetLength"
        Me.rbChangeSelectedPipesSetLength.Size = New System.Drawing.Size(211, 17)
        Me.rbChangeSelectedPipesSetLength.TabIndex = 13
        Me.rbChangeSelectedPipesSetLength.Text = "U vybraných potrubí nastavit délku [m]:"
        Me.rbChangeSelectedPipesSetLength.UseVisualStyleBackColor = True
        '
        'rbChangeSelectedPipesDirection
        '
        Me.rbChangeSelectedPipesDirection.AutoSize = True
        Me.rbChangeSelectedPipesDirection.Location = New System.Drawing.Point(6, 6)
        Me.rbChangeSelectedPipesDirection.Name = "rbChangeSelectedPipesDirection"
        Me.rbChangeSelectedPipesDirection.Size = New System.Drawing.Size(226, 17)
        Me.rbChangeSelectedPipesDirection.TabIndex = 12
        Me.rbChangeSelectedPipesDirection.Text = "U vybraných potrubí změnit směr proudění"
        Me.rbChangeSelectedPipesDirection.UseVisualStyleBackColor = True
        '
        'rbShowWaterLevelTableLongProfileOfSelection
        '
        Me.rbShowWaterLevelTableLongProfileOfSelection.AutoSize = True
        Me.rbShowWaterLevelTableLongProfileOfSelection.Location = New System.Drawing.Point(6, 149)
        Me.rbShowWaterLevelTableLongProfileOfSelection.Name = "rbShowWaterLevelTableLongProfileOfSelection"
        Me.rbShowWaterLevelTableLongProfileOfSelection.Size = New System.Drawing.Size(266, 17)
        Me.rbShowWaterLevelTableLongProfileOfSelection.TabIndex = 8
        Me.rbShowWaterLevelTableLongProfileOfSelection.Text = "Zobrazit výpis staničení a hladin v podélném profilu"
        Me.rbShowWaterLevelTableLongProfileOfSelection.UseVisualStyleBackColor = True
        '
        'rbSelectedPipesCutInVertexes
        '
        Me.rbSelectedPipesCutInVertexes.AutoSize = True
        Me.rbSelectedPipesCutInVertexes.Location = New System.Drawing.Point(6, 241)
        Me.rbSelectedPipesCutInVertexes.Name = "rbSelectedPipesCutInVertexes"
        Me.rbSelectedPipesCutInVertexes.Size = New System.Drawing.Size(335, 17)
        Me.rbSelectedPipesCutInVertexes.TabIndex = 7
        Me.rbSelectedPipesCutInVertexes.Text = "Rozdělit vybrané lomené úseky ve vrcholech (vytvořením šachet)"
        Me.rbSelectedPipesCutInVertexes.UseVisualStyleBackColor = True
        '
        'rbSelectedPipesCutByNodeInVertexes
        '
        Me.rbSelectedPipesCutByNodeInVertexes.AutoSize = True
        Me.rbSelectedPipesCutByNodeInVertexes.Location = New System.Drawing.Point(6, 218)
        Me.rbSelectedPipesCutByNodeInVertexes.Name = "rbSelectedPipesCutByNodeInVertexes"
        Me.rbSelectedPipesCutByNodeInVertexes.Size = New System.Drawing.Size(338, 17)
        Me.rbSelectedPipesCutByNodeInVertexes.TabIndex = 6
        Me.rbSelectedPipesCutByNodeInVertexes.Text = "Rozdělit vybrané lomené úseky existujícími šachtami ve vrcholech"
        Me.rbSelectedPipesCutByNodeInVertexes.UseVisualStyleBackColor = True
        '
        'txtSelectedPipesCutByNodeInDistance
        '
        Me.txtSelectedPipesCutByNodeInDistance.Location = New System.Drawing.Point(406, 194)
        Me.txtSelectedPipesCutByNodeInDistance.Name = "txtSelectedPipesCutByNodeInDistance"
        Me.txtSelectedPipesCutByNodeInDistance.Size = New System.Drawing.Size(40, 20)
        Me.txtSelectedPipesCutByNodeInDistance.TabIndex = 5
        Me.txtSelectedPipesCutByNodeInDistance.Text = "50"
        '
        'rbSelectedPipesCutByNodeInDistance
        '
        Me.rbSelectedPipesCutByNodeInDistance.AutoSize = True
        Me.rbSelectedPipesCutByNodeInDistance.Location = New System.Drawing.Point(6, 195)
        Me.rbSelectedPipesCutByNodeInDistance.Name = "rbSelectedPipesCutByNodeInDistance"
        Me.rbSelectedPipesCutByNodeInDistance.Size = New System.Drawing.Size(291, 17)
        Me.rbSelectedPipesCutByNodeInDistance.TabIndex = 4
        Me.rbSelectedPipesCutByNodeInDistance.Text = "Rozdělit vybrané úseky vytvořením šachet do délce [m]:"
        Me.rbSelectedPipesCutByNodeInDistance.UseVisualStyleBackColor = True
        '
        'rbSelectionTableOfCharacteristic
        '
        Me.rbSelectionTableOfCharacteristic.AutoSize = True
        Me.rbSelectionTableOfCharacteristic.Location = New System.Drawing.Point(6, 172)
        Me.rbSelectionTableOfCharacteristic.Name = "rbSelectionTableOfCharacteristic"
        Me.rbSelectionTableOfCharacteristic.Size = New System.Drawing.Size(167, 17)
        Me.rbSelectionTableOfCharacteristic.TabIndex = 3
        Me.rbSelectionTableOfCharacteristic.Text = "Zobrazit tabulku charakteristik"
        Me.rbSelectionTableOfCharacteristic.UseVisualStyleBackColor = True
        '
        'rbSwapSelectedPipesConnections
        '
        Me.rbSwapSelectedPipesConnections.AutoSize = True
        Me.rbSwapSelectedPipesConnections.Location = New System.Drawing.Point(6, 52)
        Me.rbSwapSelectedPipesConnections.Name = "rbSwapSelectedPipesConnections"
        Me.rbSwapSelectedPipesConnections.Size = New System.Drawing.Size(273, 17)
        Me.rbSwapSelectedPipesConnections.TabIndex = 1
        Me.rbSwapSelectedPipesConnections.Text = "U vybraných potrubí zaměnit horní a dolní napojení:"
        Me.rbSwapSelectedPipesConnections.UseVisualStyleBackColor = True
        '
        'rbShowTableLongProfileOfSelection
        '
        Me.rbShowTableLongProfileOfSelection.AutoSize = True
        Me.rbShowTableLongProfileOfSelection.Location = New System.Drawing.Point(6, 126)
        Me.rbShowTableLongProfileOfSelection.Name = "rbShowTableLongProfileOfSelection"
        Me.rbShowTableLongProfileOfSelection.Size = New System.Drawing.Size(159, 17)
        Me.rbShowTableLongProfileOfSelection.TabIndex = 2
        Me.rbShowTableLongProfileOfSelection.Text = "Zobrazit psaný podélný profil"
        Me.rbShowTableLongProfileOfSelection.UseVisualStyleBackColor = True
        '
        'rbSelectionShowLongProfile
        '
        Me.rbSelectionShowLongProfile.AutoSize = True
        Me.rbSelectionShowLongProfile.Location = New System.Drawing.Point(6, 103)
        Me.rbSelectionShowLongProfile.Name = "rbSelectionShowLongProfile"
        Me.rbSelectionShowLongProfile.Size = New System.Drawing.Size(131, 17)
        Me.rbSelectionShowLongProfile.TabIndex = 0
        Me.rbSelectionShowLongProfile.Text = "Zobrazit podélný profil:"
        Me.rbSelectionShowLongProfile.UseVisualStyleBackColor = True
        '
        'tpAutoCSO
        '
        Me.tpAutoCSO.Controls.Add(Me.gbCSOAutoOverflowDimensions)
        Me.tpAutoCSO.Controls.Add(Me.gbCSOAutoInvertDrop)
        Me.tpAutoCSO.Controls.Add(Me.gbCSOAutoCrestLevel)
        Me.tpAutoCSO.Controls.Add(Me.lblCSOAutoMinLength)
        Me.tpAutoCSO.Controls.Add(Me.tbCSOAutoMinLength)
        Me.tpAutoCSO.Controls.Add(Me.lblCSOAutoMinWidth)
        Me.tpAutoCSO.Controls.Add(Me.tbCSOAutoMinWidth)
        Me.tpAutoCSO.Controls.Add(Me.lblCSOAutoCreationDivider)
        Me.tpAutoCSO.Controls.Add(Me.cbCSOAutoCreationDivider)
        Me.tpAutoCSO.Controls.Add(Me.lblCSOAutoCreationComposition)
        Me.tpAutoCSO.Controls.Add(Me.cbCSOAutoCreationComposition)
        Me.tpAutoCSO.Location = New System.Drawing.Point(4, 25)
        Me.tpAutoCSO.Name = "tpAutoCSO"
        Me.tpAutoCSO.Padding = New System.Windows.Forms.Padding(3)
        Me.tpAutoCSO.Size = New System.Drawing.Size(456, 389)
        Me.tpAutoCSO.TabIndex = 4
        Me.tpAutoCSO.Text = "Tvorba OK"
        Me.tpAutoCSO.UseVisualStyleBackColor = True
        '
        'gbCSOAutoOverflowDimensions
        '
        Me.gbCSOAutoOverflowDimensions.Controls.Add(Me.cbCSOAutoOverflowShapeEqualToInflow)
        Me.gbCSOAutoOverflowDimensions.Controls.Add(Me.lblCSOAutoOverflowShape)
        Me.gbCSOAutoOverflowDimensions.Controls.Add(Me.cbCSOAutoOverflowShape)
        Me.gbCSOAutoOverflowDimensions.Controls.Add(Me.lblCSOAutoOverflowWidth)
        Me.gbCSOAutoOverflowDimensions.Controls.Add(Me.lblCSOAutoOverflowHeight)
        Me.gbCSOAutoOverflowDimensions.Controls.Add(Me.tbCSOAutoOverflowWidth)
        Me.gbCSOAutoOverflowDimensions.Controls.Add(Me.tbCSOAutoOverflowHeight)
        Me.gbCSOAutoOverflowDimensions.Location = New System.Drawing.Point(6, 241)
        Me.gbCSOAutoOverflowDimensions.Name = "gbCSOAutoOverflowDimensions"
        Me.gbCSOAutoOverflowDimensions.Size = New System.Drawing.Size(444, 72)
        Me.gbCSOAutoOverflowDimensions.TabIndex = 46
        Me.gbCSOAutoOverflowDimensions.TabStop = False
        Me.gbCSOAutoOverflowDimensions.Text = "Rozměry otvoru přelivu"
        '
        'cbCSOAutoOverflowShapeEqualToInflow
        '
        Me.cbCSOAutoOverflowShapeEqualToInflow.AutoSize = True
        Me.cbCSOAutoOverflowShapeEqualToInflow.Location = New System.Drawing.Point(6, 46)
        Me.cbCSOAutoOverflowShapeEqualToInflow.Name = "cbCSOAutoOverflowShapeEqualToInflow"
        Me.cbCSOAutoOverflowShapeEqualToInflow.Size = New System.Drawing.Size(199, 17)
        Me.cbCSOAutoOverflowShapeEqualToInflow.TabIndex = 50
        Me.cbCSOAutoOverflowShapeEqualToInflow.Text = "Shodný s profilem potrubí na přítoku"
        Me.cbCSOAutoOverflowShapeEqualToInflow.UseVisualStyleBackColor = True
        '
        'lblCSOAutoOverflowShape
        '
        Me.lblCSOAutoOverflowShape.Location = New System.Drawing.Point(6, 21)
        Me.lblCSOAutoOverflowShape.Name = "lblCSOAutoOverflowShape"
        Me.lblCSOAutoOverflowShape.Size = New System.Drawing.Size(89, 13)
        Me.lblCSOAutoOverflowShape.TabIndex = 49
        Me.lblCSOAutoOverflowShape.Text = "Tvar přelivu:"
        '
        'cbCSOAutoOverflowShape
        '
        Me.cbCSOAutoOverflowShape.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCSOAutoOverflowShape.FormattingEnabled = True
        Me.cbCSOAutoOverflowShape.Location = New System.Drawing.Point(101, 19)
        Me.cbCSOAutoOverflowShape.Name = "cbCSOAutoOverflowShape"
        Me.cbCSOAutoOverflowShape.Size = New System.Drawing.Size(196, 21)
        Me.cbCSOAutoOverflowShape.TabIndex = 48
        '
        'lblCSOAutoOverflowWidth
        '
        Me.lblCSOAutoOverflowWidth.Location = New System.Drawing.Point(303, 21)
        Me.lblCSOAutoOverflowWidth.Name = "lblCSOAutoOverflowWidth"
        Me.lblCSOAutoOverflowWidth.Size = New System.Drawing.Size(89, 13)
        Me.lblCSOAutoOverflowWidth.TabIndex = 47
        Me.lblCSOAutoOverflowWidth.Text = "Šířka [m]:"
        '
        'lblCSOAutoOverflowHeight
        '
        Me.lblCSOAutoOverflowHeight.Location = New System.Drawing.Point(303, 47)
        Me.lblCSOAutoOverflowHeight.Name = "lblCSOAutoOverflowHeight"
        Me.lblCSOAutoOverflowHeight.Size = New System.Drawing.Size(89, 13)
        Me.lblCSOAutoOverflowHeight.TabIndex = 46
        Me.lblCSOAutoOverflowHeight.Text = "Výška [m]:"
        '
        'tbCSOAutoOverflowWidth
        '
        Me.tbCSOAutoOverflowWidth.Location = New System.Drawing.Point(398, 18)
        Me.tbCSOAutoOverflowWidth.Name = "tbCSOAutoOverflowWidth"
        Me.tbCSOAutoOverflowWidth.Size = New System.Drawing.Size(40, 20)
        Me.tbCSOAutoOverflowWidth.TabIndex = 45
        Me.tbCSOAutoOverflowWidth.Text = "1"
        '
        'tbCSOAutoOverflowHeight
        '
        Me.tbCSOAutoOverflowHeight.Location = New System.Drawing.Point(398, 44)
        Me.tbCSOAutoOverflowHeight.Name = "tbCSOAutoOverflowHeight"
        Me.tbCSOAutoOverflowHeight.Size = New System.Drawing.Size(40, 20)
        Me.tbCSOAutoOverflowHeight.TabIndex = 43
        Me.tbCSOAutoOverflowHeight.Text = "1"
        '
        'gbCSOAutoInvertDrop
        '
        Me.gbCSOAutoInvertDrop.Controls.Add(Me.rbCSOAutoInvertNoDrop)
        Me.gbCSOAutoInvertDrop.Controls.Add(Me.tbCSOAutoInvertValue)
        Me.gbCSOAutoInvertDrop.Controls.Add(Me.rbCSOAutoInvertRatio)
        Me.gbCSOAutoInvertDrop.Controls.Add(Me.tbCSOAutoInvertRatio)
        Me.gbCSOAutoInvertDrop.Controls.Add(Me.rbCSOAutoInvertValue)
        Me.gbCSOAutoInvertDrop.Location = New System.Drawing.Point(6, 86)
        Me.gbCSOAutoInvertDrop.Name = "gbCSOAutoInvertDrop"
        Me.gbCSOAutoInvertDrop.Size = New System.Drawing.Size(444, 71)
        Me.gbCSOAutoInvertDrop.TabIndex = 37
        Me.gbCSOAutoInvertDrop.TabStop = False
        Me.gbCSOAutoInvertDrop.Text = "Snížení dna (ve vztahu k úrovni potrubí přítoku)"
        '
        'rbCSOAutoInvertNoDrop
        '
        Me.rbCSOAutoInvertNoDrop.AutoSize = True
        Me.rbCSOAutoInvertNoDrop.Location = New System.Drawing.Point(6, 19)
        Me.rbCSOAutoInvertNoDrop.Name = "rbCSOAutoInvertNoDrop"
        Me.rbCSOAutoInvertNoDrop.Size = New System.Drawing.Size(56, 17)
        Me.rbCSOAutoInvertNoDrop.TabIndex = 42
        Me.rbCSOAutoInvertNoDrop.Text = "Žádné"
        Me.rbCSOAutoInvertNoDrop.UseVisualStyleBackColor = True
        '
        'tbCSOAutoInvertValue
        '
        Me.tbCSOAutoInvertValue.Location = New System.Drawing.Point(398, 18)
        Me.tbCSOAutoInvertValue.Name = "tbCSOAutoInvertValue"
        Me.tbCSOAutoInvertValue.Size = New System.Drawing.Size(40, 20)
        Me.tbCSOAutoInvertValue.TabIndex = 41
        Me.tbCSOAutoInvertValue.Text = "0.5"
        '
        'rbCSOAutoInvertRatio
        '
        Me.rbCSOAutoInvertRatio.AutoSize = True
        Me.rbCSOAutoInvertRatio.Location = New System.Drawing.Point(6, 45)
        Me.rbCSOAutoInvertRatio.Name = "rbCSOAutoInvertRatio"
        Me.rbCSOAutoInvertRatio.Size = New System.Drawing.Size(235, 17)
        Me.rbCSOAutoInvertRatio.TabIndex = 40
        Me.rbCSOAutoInvertRatio.Text = "Poměr výšky potrubí pokračujícího na ČOV:"
        Me.rbCSOAutoInvertRatio.UseVisualStyleBackColor = True
        '
        'tbCSOAutoInvertRatio
        '
        Me.tbCSOAutoInvertRatio.Location = New System.Drawing.Point(398, 44)
        Me.tbCSOAutoInvertRatio.Name = "tbCSOAutoInvertRatio"
        Me.tbCSOAutoInvertRatio.Size = New System.Drawing.Size(40, 20)
        Me.tbCSOAutoInvertRatio.TabIndex = 39
        Me.tbCSOAutoInvertRatio.Text = "1"
        '
        'rbCSOAutoInvertValue
        '
        Me.rbCSOAutoInvertValue.AutoSize = True
        Me.rbCSOAutoInvertValue.Location = New System.Drawing.Point(225, 19)
        Me.rbCSOAutoInvertValue.Name = "rbCSOAutoInvertValue"
        Me.rbCSOAutoInvertValue.Size = New System.Drawing.Size(124, 17)
        Me.rbCSOAutoInvertValue.TabIndex = 4
        Me.rbCSOAutoInvertValue.Text = "Zadaná hodnota [m]:"
        Me.rbCSOAutoInvertValue.UseVisualStyleBackColor = True
        '
        'gbCSOAutoCrestLevel
        '
        Me.gbCSOAutoCrestLevel.Controls.Add(Me.tbCSOAutoCrestLevelValue)
        Me.gbCSOAutoCrestLevel.Controls.Add(Me.rbCSOAutoCrestLevelRatio)
        Me.gbCSOAutoCrestLevel.Controls.Add(Me.tbCSOAutoCrestLevelRatio)
        Me.gbCSOAutoCrestLevel.Controls.Add(Me.rbCSOAutoCrestLevelValue)
        Me.gbCSOAutoCrestLevel.Controls.Add(Me.rbCSOAutoCrestLevelInflow)
        Me.gbCSOAutoCrestLevel.Location = New System.Drawing.Point(6, 163)
        Me.gbCSOAutoCrestLevel.Name = "gbCSOAutoCrestLevel"
        Me.gbCSOAutoCrestLevel.Size = New System.Drawing.Size(444, 72)
        Me.gbCSOAutoCrestLevel.TabIndex = 36
        Me.gbCSOAutoCrestLevel.TabStop = False
        Me.gbCSOAutoCrestLevel.Text = "Výška hrany odlehčení"
        '
        'tbCSOAutoCrestLevelValue
        '
        Me.tbCSOAutoCrestLevelValue.Location = New System.Drawing.Point(398, 18)
        Me.tbCSOAutoCrestLevelValue.Name = "tbCSOAutoCrestLevelValue"
        Me.tbCSOAutoCrestLevelValue.Size = New System.Drawing.Size(40, 20)
        Me.tbCSOAutoCrestLevelValue.TabIndex = 45
        Me.tbCSOAutoCrestLevelValue.Text = "0.5"
        '
        'rbCSOAutoCrestLevelRatio
        '
        Me.rbCSOAutoCrestLevelRatio.AutoSize = True
        Me.rbCSOAutoCrestLevelRatio.Location = New System.Drawing.Point(6, 45)
        Me.rbCSOAutoCrestLevelRatio.Name = "rbCSOAutoCrestLevelRatio"
        Me.rbCSOAutoCrestLevelRatio.Size = New System.Drawing.Size(235, 17)
        Me.rbCSOAutoCrestLevelRatio.TabIndex = 44
        Me.rbCSOAutoCrestLevelRatio.Text = "Poměr výšky potrubí pokračujícího na ČOV:"
        Me.rbCSOAutoCrestLevelRatio.UseVisualStyleBackColor = True
        '
        'tbCSOAutoCrestLevelRatio
        '
        Me.tbCSOAutoCrestLevelRatio.Location = New System.Drawing.Point(398, 44)
        Me.tbCSOAutoCrestLevelRatio.Name = "tbCSOAutoCrestLevelRatio"
        Me.tbCSOAutoCrestLevelRatio.Size = New System.Drawing.Size(40, 20)
        Me.tbCSOAutoCrestLevelRatio.TabIndex = 43
        Me.tbCSOAutoCrestLevelRatio.Text = "1"
        '
        'rbCSOAutoCrestLevelValue
        '
        Me.rbCSOAutoCrestLevelValue.AutoSize = True
        Me.rbCSOAutoCrestLevelValue.Location = New System.Drawing.Point(225, 18)
        Me.rbCSOAutoCrestLevelValue.Name = "rbCSOAutoCrestLevelValue"
        Me.rbCSOAutoCrestLevelValue.Size = New System.Drawing.Size(124, 17)
        Me.rbCSOAutoCrestLevelValue.TabIndex = 42
        Me.rbCSOAutoCrestLevelValue.Text = "Zadaná hodnota [m]:"
        Me.rbCSOAutoCrestLevelValue.UseVisualStyleBackColor = True
        '
        'rbCSOAutoCrestLevelInflow
        '
        Me.rbCSOAutoCrestLevelInflow.AutoSize = True
        Me.rbCSOAutoCrestLevelInflow.Location = New System.Drawing.Point(6, 19)
        Me.rbCSOAutoCrestLevelInflow.Name = "rbCSOAutoCrestLevelInflow"
        Me.rbCSOAutoCrestLevelInflow.Size = New System.Drawing.Size(146, 17)
        Me.rbCSOAutoCrestLevelInflow.TabIndex = 3
        Me.rbCSOAutoCrestLevelInflow.Text = "Na úrovni potrubí přítoku"
        Me.rbCSOAutoCrestLevelInflow.UseVisualStyleBackColor = True
        '
        'lblCSOAutoMinLength
        '
        Me.lblCSOAutoMinLength.Location = New System.Drawing.Point(228, 63)
        Me.lblCSOAutoMinLength.Name = "lblCSOAutoMinLength"
        Me.lblCSOAutoMinLength.Size = New System.Drawing.Size(176, 13)
        Me.lblCSOAutoMinLength.TabIndex = 34
        Me.lblCSOAutoMinLength.Text = "Min. rozměr objektů - délka [m]:"
        '
        'tbCSOAutoMinLength
        '
        Me.tbCSOAutoMinLength.Location = New System.Drawing.Point(410, 60)
        Me.tbCSOAutoMinLength.Name = "tbCSOAutoMinLength"
        Me.tbCSOAutoMinLength.Size = New System.Drawing.Size(40, 20)
        Me.tbCSOAutoMinLength.TabIndex = 35
        Me.tbCSOAutoMinLength.Text = "3"
        '
        'lblCSOAutoMinWidth
        '
        Me.lblCSOAutoMinWidth.Location = New System.Drawing.Point(6, 63)
        Me.lblCSOAutoMinWidth.Name = "lblCSOAutoMinWidth"
        Me.lblCSOAutoMinWidth.Size = New System.Drawing.Size(170, 13)
        Me.lblCSOAutoMinWidth.TabIndex = 32
        Me.lblCSOAutoMinWidth.Text = "Min. rozměr objektů - šířka [m]:"
        '
        'tbCSOAutoMinWidth
        '
        Me.tbCSOAutoMinWidth.Location = New System.Drawing.Point(182, 60)
        Me.tbCSOAutoMinWidth.Name = "tbCSOAutoMinWidth"
        Me.tbCSOAutoMinWidth.Size = New System.Drawing.Size(40, 20)
        Me.tbCSOAutoMinWidth.TabIndex = 33
        Me.tbCSOAutoMinWidth.Text = "2"
        '
        'lblCSOAutoCreationDivider
        '
        Me.lblCSOAutoCreationDivider.Location = New System.Drawing.Point(6, 36)
        Me.lblCSOAutoCreationDivider.Name = "lblCSOAutoCreationDivider"
        Me.lblCSOAutoCreationDivider.Size = New System.Drawing.Size(219, 13)
        Me.lblCSOAutoCreationDivider.TabIndex = 31
        Me.lblCSOAutoCreationDivider.Text = "Objekt odlehčení:"
        '
        'cbCSOAutoCreationDivider
        '
        Me.cbCSOAutoCreationDivider.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCSOAutoCreationDivider.FormattingEnabled = True
        Me.cbCSOAutoCreationDivider.Location = New System.Drawing.Point(231, 33)
        Me.cbCSOAutoCreationDivider.Name = "cbCSOAutoCreationDivider"
        Me.cbCSOAutoCreationDivider.Size = New System.Drawing.Size(219, 21)
        Me.cbCSOAutoCreationDivider.TabIndex = 30
        '
        'lblCSOAutoCreationComposition
        '
        Me.lblCSOAutoCreationComposition.Location = New System.Drawing.Point(6, 9)
        Me.lblCSOAutoCreationComposition.Name = "lblCSOAutoCreationComposition"
        Me.lblCSOAutoCreationComposition.Size = New System.Drawing.Size(145, 13)
        Me.lblCSOAutoCreationComposition.TabIndex = 29
        Me.lblCSOAutoCreationComposition.Text = "Kontrola sestavy potrubí:"
        '
        'cbCSOAutoCreationComposition
        '
        Me.cbCSOAutoCreationComposition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCSOAutoCreationComposition.FormattingEnabled = True
        Me.cbCSOAutoCreationComposition.Location = New System.Drawing.Point(157, 6)
        Me.cbCSOAutoCreationComposition.Name = "cbCSOAutoCreationComposition"
        Me.cbCSOAutoCreationComposition.Size = New System.Drawing.Size(293, 21)
        Me.cbCSOAutoCreationComposition.TabIndex = 26
        '
        'tpSimplification
        '
        Me.tpSimplification.Controls.Add(Me.lblSimplificationSlope)
        Me.tpSimplification.Controls.Add(Me.chkSimplificationSelectedLongProf)
        Me.tpSimplification.Controls.Add(Me.chkSimplificationFictiveOnly)
        Me.tpSimplification.Controls.Add(Me.txtSimplificationSlope)
        Me.tpSimplification.Controls.Add(Me.chkSimplificationProfileMaterial)
        Me.tpSimplification.Controls.Add(Me.lblSimplificationTitle)
        Me.tpSimplification.Location = New System.Drawing.Point(4, 25)
        Me.tpSimplification.Name = "tpSimplification"
        Me.tpSimplification.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSimplification.Size = New System.Drawing.Size(456, 389)
        Me.tpSimplification.TabIndex = 2
        Me.tpSimplification.Text = "Simplifikace"
        Me.tpSimplification.UseVisualStyleBackColor = True
        '
        'lblSimplificationSlope
        '
        Me.lblSimplificationSlope.Location = New System.Drawing.Point(26, 29)
        Me.lblSimplificationSlope.Name = "lblSimplificationSlope"
        Me.lblSimplificationSlope.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSimplificationSlope.Size = New System.Drawing.Size(348, 13)
        Me.lblSimplificationSlope.TabIndex = 1
        Me.lblSimplificationSlope.Text = "Maximální změna sklonu [‰]:"
        Me.lblSimplificationSlope.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'chkSimplificationSelectedLongProf
        '
        Me.chkSimplificationSelectedLongProf.AutoSize = True
        Me.chkSimplificationSelectedLongProf.Checked = True
        Me.chkSimplificationSelectedLongProf.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSimplificationSelectedLongProf.Location = New System.Drawing.Point(6, 75)
        Me.chkSimplificationSelectedLongProf.Name = "chkSimplificationSelectedLongProf"
        Me.chkSimplificationSelectedLongProf.Size = New System.Drawing.Size(260, 17)
        Me.chkSimplificationSelectedLongProf.TabIndex = 4
        Me.chkSimplificationSelectedLongProf.Text = "Pouze pro výběr (úseky musí na sebe navazovat)"
        Me.chkSimplificationSelectedLongProf.UseVisualStyleBackColor = True
        '
        'chkSimplificationFictiveOnly
        '
        Me.chkSimplificationFictiveOnly.AutoSize = True
        Me.chkSimplificationFictiveOnly.Location = New System.Drawing.Point(6, 52)
        Me.chkSimplificationFictiveOnly.Name = "chkSimplificationFictiveOnly"
        Me.chkSimplificationFictiveOnly.Size = New System.Drawing.Size(125, 17)
        Me.chkSimplificationFictiveOnly.TabIndex = 3
        Me.chkSimplificationFictiveOnly.Text = "Pouze fiktivní šachty"
        Me.chkSimplificationFictiveOnly.UseVisualStyleBackColor = True
        '
        'txtSimplificationSlope
        '
        Me.txtSimplificationSlope.Location = New System.Drawing.Point(381, 26)
        Me.txtSimplificationSlope.Name = "txtSimplificationSlope"
        Me.txtSimplificationSlope.Size = New System.Drawing.Size(63, 20)
        Me.txtSimplificationSlope.TabIndex = 2
        '
        'chkSimplificationProfileMaterial
        '
        Me.chkSimplificationProfileMaterial.AutoSize = True
        Me.chkSimplificationProfileMaterial.Checked = True
        Me.chkSimplificationProfileMaterial.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSimplificationProfileMaterial.Enabled = False
        Me.chkSimplificationProfileMaterial.Location = New System.Drawing.Point(6, 6)
        Me.chkSimplificationProfileMaterial.Name = "chkSimplificationProfileMaterial"
        Me.chkSimplificationProfileMaterial.Size = New System.Drawing.Size(135, 17)
        Me.chkSimplificationProfileMaterial.TabIndex = 0
        Me.chkSimplificationProfileMaterial.Text = "Shodný profil a materiál"
        Me.chkSimplificationProfileMaterial.UseVisualStyleBackColor = True
        '
        'lblSimplificationTitle
        '
        Me.lblSimplificationTitle.Location = New System.Drawing.Point(2, 206)
        Me.lblSimplificationTitle.Name = "lblSimplificationTitle"
        Me.lblSimplificationTitle.Size = New System.Drawing.Size(406, 29)
        Me.lblSimplificationTitle.TabIndex = 5
        Me.lblSimplificationTitle.Text = "Funkce provádí propojení úseků se stejnou charakteristikou. Neprovádí jejich odst" & _
            "raňování ve smyslu nahrazování objemu."
        '
        'sellaTiaObvebexTools
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(476, 470)
        Me.Controls.Add(Me.tcTab)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "sellaTiaObvebexTools"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Dialog funkcí"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.tcTab.ResumeLayout(False)
        Me.tpRegFunc.ResumeLayout(False)
        Me.tpRegFunc.PerformLayout()
        Me.tpFillFunc.ResumeLayout(False)
        Me.tpFillFunc.PerformLayout()
        Me.tpSelectionTools.ResumeLayout(False)
        Me.tpSelectionTools.PerformLayout()
        Me.tpAutoCSO.ResumeLayout(False)
        Me.tpAutoCSO.PerformLayout()
        Me.gbCSOAutoOverflowDimensions.ResumeLayout(False)
        Me.gbCSOAutoOverflowDimensions.PerformLayout()
        Me.gbCSOAutoInvertDrop.ResumeLayout(False)
        Me.gbCSOAutoInvertDrop.PerformLayout()
        Me.gbCSOAutoCrestLevel.ResumeLayout(False)
        Me.gbCSOAutoCrestLevel.PerformLayout()
        Me.tpSimplification.ResumeLayout(False)
        Me.tpSimplification.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
