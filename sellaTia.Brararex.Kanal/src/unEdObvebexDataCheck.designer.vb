<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdObvebexDataCheck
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
        Me.tcTab = New System.Windows.Forms.TabControl()
        Me.tpNodes = New System.Windows.Forms.TabPage()
        Me.cbNodeState = New System.Windows.Forms.CheckBox()
        Me.cbNodeOutletOnePipe = New System.Windows.Forms.CheckBox()
        Me.cbNodeGeometry = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtNodeTerrainMax = New System.Windows.Forms.TextBox()
        Me.txtNodeInvertMax = New System.Windows.Forms.TextBox()
        Me.txtNodeTerrainMin = New System.Windows.Forms.TextBox()
        Me.txtNodeInvertMin = New System.Windows.Forms.TextBox()
        Me.cbNodeInvertToTerrain = New System.Windows.Forms.CheckBox()
        Me.cbNodeTerrain = New System.Windows.Forms.CheckBox()
        Me.cbNodeInvert = New System.Windows.Forms.CheckBox()
        Me.cbNodeNetType = New System.Windows.Forms.CheckBox()
        Me.cbNodeSubType = New System.Windows.Forms.CheckBox()
        Me.tpPipes = New System.Windows.Forms.TabPage()
        Me.cbPipeState = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtPipeSlopeMax = New System.Windows.Forms.TextBox()
        Me.txtPipeLengthMax = New System.Windows.Forms.TextBox()
        Me.txtPipeSlopeMin = New System.Windows.Forms.TextBox()
        Me.txtPipeLengthMin = New System.Windows.Forms.TextBox()
        Me.cbPipeSlope = New System.Windows.Forms.CheckBox()
        Me.cbPipeLength = New System.Windows.Forms.CheckBox()
        Me.cbPipeConnectivity = New System.Windows.Forms.CheckBox()
        Me.cbPipeUserProfile = New System.Windows.Forms.CheckBox()
        Me.cbPipeProfileTypeWidthHeight = New System.Windows.Forms.CheckBox()
        Me.cbPipeNetType = New System.Windows.Forms.CheckBox()
        Me.cbPipeSubType = New System.Windows.Forms.CheckBox()
        Me.cbPipeMaterial = New System.Windows.Forms.CheckBox()
        Me.tpPumps = New System.Windows.Forms.TabPage()
        Me.cbPumpState = New System.Windows.Forms.CheckBox()
        Me.cbPumpNetType = New System.Windows.Forms.CheckBox()
        Me.cbPumpConnectivity = New System.Windows.Forms.CheckBox()
        Me.cbPumpQHCurve = New System.Windows.Forms.CheckBox()
        Me.cbPumpConstantFlow = New System.Windows.Forms.CheckBox()
        Me.cbPumpComputationType = New System.Windows.Forms.CheckBox()
        Me.cbPumpStartStopLevelCompare = New System.Windows.Forms.CheckBox()
        Me.cbPumpStartStopLevelSet = New System.Windows.Forms.CheckBox()
        Me.cbPumpSubType = New System.Windows.Forms.CheckBox()
        Me.cbPumpOnePipe = New System.Windows.Forms.CheckBox()
        Me.tpWeirs = New System.Windows.Forms.TabPage()
        Me.cbWeirState = New System.Windows.Forms.CheckBox()
        Me.cbWeirNetType = New System.Windows.Forms.CheckBox()
        Me.cbWeirConnectivity = New System.Windows.Forms.CheckBox()
        Me.cbWeirOverflowWidthHeight = New System.Windows.Forms.CheckBox()
        Me.cbWeirCrestLevel = New System.Windows.Forms.CheckBox()
        Me.cbWeirOverflowShape = New System.Windows.Forms.CheckBox()
        Me.cbWeirCompValue = New System.Windows.Forms.CheckBox()
        Me.cbWeirComputation = New System.Windows.Forms.CheckBox()
        Me.cbWeirSubType = New System.Windows.Forms.CheckBox()
        Me.cbWeirOnePipe = New System.Windows.Forms.CheckBox()
        Me.tpCatchments = New System.Windows.Forms.TabPage()
        Me.cbCatchmentTypeOfWaterDemnad = New System.Windows.Forms.CheckBox()
        Me.cbCatchmentState = New System.Windows.Forms.CheckBox()
        Me.cbCatchmentPipeConnection = New System.Windows.Forms.CheckBox()
        Me.cbCatchmentNetType = New System.Windows.Forms.CheckBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.txtCatchmentWaterDemandMax = New System.Windows.Forms.TextBox()
        Me.txtCatchmentWaterDemandMin = New System.Windows.Forms.TextBox()
        Me.cbCatchmentWaterDemand = New System.Windows.Forms.CheckBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txtCatchmentInhabitantMax = New System.Windows.Forms.TextBox()
        Me.txtCatchmentInhabitantMin = New System.Windows.Forms.TextBox()
        Me.cbCatchmentInhabitant = New System.Windows.Forms.CheckBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtCatchmentCoeffMax = New System.Windows.Forms.TextBox()
        Me.txtCatchmentAreaMax = New System.Windows.Forms.TextBox()
        Me.txtCatchmentCoeffMin = New System.Windows.Forms.TextBox()
        Me.txtCatchmentAreaMin = New System.Windows.Forms.TextBox()
        Me.cbCatchmentCoeff = New System.Windows.Forms.CheckBox()
        Me.cbCatchmentArea = New System.Windows.Forms.CheckBox()
        Me.cbCatchmentSubType = New System.Windows.Forms.CheckBox()
        Me.cbCatchmentConnectivity = New System.Windows.Forms.CheckBox()
        Me.tpConnections = New System.Windows.Forms.TabPage()
        Me.cbConnectionsDiameter = New System.Windows.Forms.CheckBox()
        Me.cbConnectionsInflowOutflow = New System.Windows.Forms.CheckBox()
        Me.cbConnectionsInvertOutflow = New System.Windows.Forms.CheckBox()
        Me.cbConnectionsInvertInflow = New System.Windows.Forms.CheckBox()
        Me.cbPipeArchBelowTerrain = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.tcTab.SuspendLayout()
        Me.tpNodes.SuspendLayout()
        Me.tpPipes.SuspendLayout()
        Me.tpPumps.SuspendLayout()
        Me.tpWeirs.SuspendLayout()
        Me.tpCatchments.SuspendLayout()
        Me.tpConnections.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(332, 299)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 2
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
        Me.tcTab.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.tcTab.Controls.Add(Me.tpNodes)
        Me.tcTab.Controls.Add(Me.tpPipes)
        Me.tcTab.Controls.Add(Me.tpPumps)
        Me.tcTab.Controls.Add(Me.tpWeirs)
        Me.tcTab.Controls.Add(Me.tpCatchments)
        Me.tcTab.Controls.Add(Me.tpConnections)
        Me.tcTab.Location = New System.Drawing.Point(5, 5)
        Me.tcTab.Name = "tcTab"
        Me.tcTab.SelectedIndex = 0
        Me.tcTab.Size = New System.Drawing.Size(478, 287)
        Me.tcTab.TabIndex = 3
        '
        'tpNodes
        '
        Me.tpNodes.Controls.Add(Me.cbNodeState)
        Me.tpNodes.Controls.Add(Me.cbNodeOutletOnePipe)
        Me.tpNodes.Controls.Add(Me.cbNodeGeometry)
        Me.tpNodes.Controls.Add(Me.Label5)
        Me.tpNodes.Controls.Add(Me.Label6)
        Me.tpNodes.Controls.Add(Me.Label3)
        Me.tpNodes.Controls.Add(Me.Label4)
        Me.tpNodes.Controls.Add(Me.Label2)
        Me.tpNodes.Controls.Add(Me.Label1)
        Me.tpNodes.Controls.Add(Me.txtNodeTerrainMax)
        Me.tpNodes.Controls.Add(Me.txtNodeInvertMax)
        Me.tpNodes.Controls.Add(Me.txtNodeTerrainMin)
        Me.tpNodes.Controls.Add(Me.txtNodeInvertMin)
        Me.tpNodes.Controls.Add(Me.cbNodeInvertToTerrain)
        Me.tpNodes.Controls.Add(Me.cbNodeTerrain)
        Me.tpNodes.Controls.Add(Me.cbNodeInvert)
        Me.tpNodes.Controls.Add(Me.cbNodeNetType)
        Me.tpNodes.Controls.Add(Me.cbNodeSubType)
        Me.tpNodes.Location = New System.Drawing.Point(4, 25)
        Me.tpNodes.Name = "tpNodes"
        Me.tpNodes.Padding = New System.Windows.Forms.Padding(3)
        Me.tpNodes.Size = New System.Drawing.Size(470, 258)
        Me.tpNodes.TabIndex = 0
        Me.tpNodes.Text = "Šachty"
        Me.tpNodes.UseVisualStyleBackColor = True
        '
        'cbNodeState
        '
        Me.cbNodeState.AutoSize = True
        Me.cbNodeState.Location = New System.Drawing.Point(6, 52)
        Me.cbNodeState.Name = "cbNodeState"
        Me.cbNodeState.Size = New System.Drawing.Size(139, 17)
        Me.cbNodeState.TabIndex = 41
        Me.cbNodeState.Text = "Stav zadán a definován"
        Me.cbNodeState.UseVisualStyleBackColor = True
        '
        'cbNodeOutletOnePipe
        '
        Me.cbNodeOutletOnePipe.AutoSize = True
        Me.cbNodeOutletOnePipe.Location = New System.Drawing.Point(6, 167)
        Me.cbNodeOutletOnePipe.Name = "cbNodeOutletOnePipe"
        Me.cbNodeOutletOnePipe.Size = New System.Drawing.Size(198, 17)
        Me.cbNodeOutletOnePipe.TabIndex = 18
        Me.cbNodeOutletOnePipe.Text = "Na výust napojeno jen jedno potrubí"
        Me.cbNodeOutletOnePipe.UseVisualStyleBackColor = True
        '
        'cbNodeGeometry
        '
        Me.cbNodeGeometry.AutoSize = True
        Me.cbNodeGeometry.Location = New System.Drawing.Point(6, 144)
        Me.cbNodeGeometry.Name = "cbNodeGeometry"
        Me.cbNodeGeometry.Size = New System.Drawing.Size(315, 17)
        Me.cbNodeGeometry.TabIndex = 15
        Me.cbNodeGeometry.Text = "Definice geometrie objektu pro libovolný typ nádrže je zadána"
        Me.cbNodeGeometry.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label5.Location = New System.Drawing.Point(375, 99)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(11, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "-"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label6.Location = New System.Drawing.Point(375, 76)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(11, 13)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "-"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(449, 99)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(13, 13)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = ">"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(449, 76)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(13, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = ">"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(301, 99)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(13, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "<"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(301, 76)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(13, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "<"
        '
        'txtNodeTerrainMax
        '
        Me.txtNodeTerrainMax.Location = New System.Drawing.Point(387, 96)
        Me.txtNodeTerrainMax.Name = "txtNodeTerrainMax"
        Me.txtNodeTerrainMax.Size = New System.Drawing.Size(60, 20)
        Me.txtNodeTerrainMax.TabIndex = 12
        Me.txtNodeTerrainMax.Text = "500"
        '
        'txtNodeInvertMax
        '
        Me.txtNodeInvertMax.Location = New System.Drawing.Point(387, 73)
        Me.txtNodeInvertMax.Name = "txtNodeInvertMax"
        Me.txtNodeInvertMax.Size = New System.Drawing.Size(60, 20)
        Me.txtNodeInvertMax.TabIndex = 6
        Me.txtNodeInvertMax.Text = "500"
        '
        'txtNodeTerrainMin
        '
        Me.txtNodeTerrainMin.Location = New System.Drawing.Point(315, 96)
        Me.txtNodeTerrainMin.Name = "txtNodeTerrainMin"
        Me.txtNodeTerrainMin.Size = New System.Drawing.Size(60, 20)
        Me.txtNodeTerrainMin.TabIndex = 10
        Me.txtNodeTerrainMin.Text = "100"
        '
        'txtNodeInvertMin
        '
        Me.txtNodeInvertMin.Location = New System.Drawing.Point(315, 73)
        Me.txtNodeInvertMin.Name = "txtNodeInvertMin"
        Me.txtNodeInvertMin.Size = New System.Drawing.Size(60, 20)
        Me.txtNodeInvertMin.TabIndex = 4
        Me.txtNodeInvertMin.Text = "100"
        '
        'cbNodeInvertToTerrain
        '
        Me.cbNodeInvertToTerrain.AutoSize = True
        Me.cbNodeInvertToTerrain.Location = New System.Drawing.Point(6, 121)
        Me.cbNodeInvertToTerrain.Name = "cbNodeInvertToTerrain"
        Me.cbNodeInvertToTerrain.Size = New System.Drawing.Size(82, 17)
        Me.cbNodeInvertToTerrain.TabIndex = 14
        Me.cbNodeInvertToTerrain.Text = "Dno < terén"
        Me.cbNodeInvertToTerrain.UseVisualStyleBackColor = True
        '
        'cbNodeTerrain
        '
        Me.cbNodeTerrain.AutoSize = True
        Me.cbNodeTerrain.Location = New System.Drawing.Point(6, 98)
        Me.cbNodeTerrain.Name = "cbNodeTerrain"
        Me.cbNodeTerrain.Size = New System.Drawing.Size(199, 17)
        Me.cbNodeTerrain.TabIndex = 8
        Me.cbNodeTerrain.Text = "Hodnota terénu zadána a v rozmezí:"
        Me.cbNodeTerrain.UseVisualStyleBackColor = True
        '
        'cbNodeInvert
        '
        Me.cbNodeInvert.AutoSize = True
        Me.cbNodeInvert.Location = New System.Drawing.Point(6, 75)
        Me.cbNodeInvert.Name = "cbNodeInvert"
        Me.cbNodeInvert.Size = New System.Drawing.Size(187, 17)
        Me.cbNodeInvert.TabIndex = 2
        Me.cbNodeInvert.Text = "Hodnota dna zadána a v rozmezí:"
        Me.cbNodeInvert.UseVisualStyleBackColor = True
        '
        'cbNodeNetType
        '
        Me.cbNodeNetType.AutoSize = True
        Me.cbNodeNetType.Location = New System.Drawing.Point(6, 29)
        Me.cbNodeNetType.Name = "cbNodeNetType"
        Me.cbNodeNetType.Size = New System.Drawing.Size(190, 17)
        Me.cbNodeNetType.TabIndex = 1
        Me.cbNodeNetType.Text = "Typ odvodnění zadán a definován"
        Me.cbNodeNetType.UseVisualStyleBackColor = True
        '
        'cbNodeSubType
        '
        Me.cbNodeSubType.AutoSize = True
        Me.cbNodeSubType.Location = New System.Drawing.Point(6, 6)
        Me.cbNodeSubType.Name = "cbNodeSubType"
        Me.cbNodeSubType.Size = New System.Drawing.Size(169, 17)
        Me.cbNodeSubType.TabIndex = 0
        Me.cbNodeSubType.Text = "Typ šachty zadán a definován"
        Me.cbNodeSubType.UseVisualStyleBackColor = True
        '
        'tpPipes
        '
        Me.tpPipes.Controls.Add(Me.cbPipeArchBelowTerrain)
        Me.tpPipes.Controls.Add(Me.cbPipeState)
        Me.tpPipes.Controls.Add(Me.Label7)
        Me.tpPipes.Controls.Add(Me.Label8)
        Me.tpPipes.Controls.Add(Me.Label9)
        Me.tpPipes.Controls.Add(Me.Label10)
        Me.tpPipes.Controls.Add(Me.Label11)
        Me.tpPipes.Controls.Add(Me.Label12)
        Me.tpPipes.Controls.Add(Me.txtPipeSlopeMax)
        Me.tpPipes.Controls.Add(Me.txtPipeLengthMax)
        Me.tpPipes.Controls.Add(Me.txtPipeSlopeMin)
        Me.tpPipes.Controls.Add(Me.txtPipeLengthMin)
        Me.tpPipes.Controls.Add(Me.cbPipeSlope)
        Me.tpPipes.Controls.Add(Me.cbPipeLength)
        Me.tpPipes.Controls.Add(Me.cbPipeConnectivity)
        Me.tpPipes.Controls.Add(Me.cbPipeUserProfile)
        Me.tpPipes.Controls.Add(Me.cbPipeProfileTypeWidthHeight)
        Me.tpPipes.Controls.Add(Me.cbPipeNetType)
        Me.tpPipes.Controls.Add(Me.cbPipeSubType)
        Me.tpPipes.Controls.Add(Me.cbPipeMaterial)
        Me.tpPipes.Location = New System.Drawing.Point(4, 25)
        Me.tpPipes.Name = "tpPipes"
        Me.tpPipes.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPipes.Size = New System.Drawing.Size(470, 258)
        Me.tpPipes.TabIndex = 3
        Me.tpPipes.Text = "Potrubí"
        Me.tpPipes.UseVisualStyleBackColor = True
        '
        'cbPipeState
        '
        Me.cbPipeState.AutoSize = True
        Me.cbPipeState.Location = New System.Drawing.Point(6, 75)
        Me.cbPipeState.Name = "cbPipeState"
        Me.cbPipeState.Size = New System.Drawing.Size(139, 17)
        Me.cbPipeState.TabIndex = 41
        Me.cbPipeState.Text = "Stav zadán a definován"
        Me.cbPipeState.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label7.Location = New System.Drawing.Point(375, 191)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(11, 13)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "-"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label8.Location = New System.Drawing.Point(375, 168)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(11, 13)
        Me.Label8.TabIndex = 10
        Me.Label8.Text = "-"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(449, 191)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(13, 13)
        Me.Label9.TabIndex = 18
        Me.Label9.Text = ">"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(449, 168)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(13, 13)
        Me.Label10.TabIndex = 12
        Me.Label10.Text = ">"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(301, 191)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(13, 13)
        Me.Label11.TabIndex = 14
        Me.Label11.Text = "<"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(301, 168)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(13, 13)
        Me.Label12.TabIndex = 8
        Me.Label12.Text = "<"
        '
        'txtPipeSlopeMax
        '
        Me.txtPipeSlopeMax.Location = New System.Drawing.Point(387, 188)
        Me.txtPipeSlopeMax.Name = "txtPipeSlopeMax"
        Me.txtPipeSlopeMax.Size = New System.Drawing.Size(60, 20)
        Me.txtPipeSlopeMax.TabIndex = 17
        Me.txtPipeSlopeMax.Text = "35"
        '
        'txtPipeLengthMax
        '
        Me.txtPipeLengthMax.Location = New System.Drawing.Point(387, 165)
        Me.txtPipeLengthMax.Name = "txtPipeLengthMax"
        Me.txtPipeLengthMax.Size = New System.Drawing.Size(60, 20)
        Me.txtPipeLengthMax.TabIndex = 11
        Me.txtPipeLengthMax.Text = "200"
        '
        'txtPipeSlopeMin
        '
        Me.txtPipeSlopeMin.Location = New System.Drawing.Point(315, 188)
        Me.txtPipeSlopeMin.Name = "txtPipeSlopeMin"
        Me.txtPipeSlopeMin.Size = New System.Drawing.Size(60, 20)
        Me.txtPipeSlopeMin.TabIndex = 15
        Me.txtPipeSlopeMin.Text = "1"
        '
        'txtPipeLengthMin
        '
        Me.txtPipeLengthMin.Location = New System.Drawing.Point(315, 165)
        Me.txtPipeLengthMin.Name = "txtPipeLengthMin"
        Me.txtPipeLengthMin.Size = New System.Drawing.Size(60, 20)
        Me.txtPipeLengthMin.TabIndex = 9
        Me.txtPipeLengthMin.Text = "5"
        '
        'cbPipeSlope
        '
        Me.cbPipeSlope.AutoSize = True
        Me.cbPipeSlope.Location = New System.Drawing.Point(6, 190)
        Me.cbPipeSlope.Name = "cbPipeSlope"
        Me.cbPipeSlope.Size = New System.Drawing.Size(200, 17)
        Me.cbPipeSlope.TabIndex = 13
        Me.cbPipeSlope.Text = "Hodnota sklonu zadána a v rozmezí:"
        Me.cbPipeSlope.UseVisualStyleBackColor = True
        '
        'cbPipeLength
        '
        Me.cbPipeLength.AutoSize = True
        Me.cbPipeLength.Location = New System.Drawing.Point(6, 167)
        Me.cbPipeLength.Name = "cbPipeLength"
        Me.cbPipeLength.Size = New System.Drawing.Size(194, 17)
        Me.cbPipeLength.TabIndex = 7
        Me.cbPipeLength.Text = "Hodnota délky zadána a v rozmezí:"
        Me.cbPipeLength.UseVisualStyleBackColor = True
        '
        'cbPipeConnectivity
        '
        Me.cbPipeConnectivity.AutoSize = True
        Me.cbPipeConnectivity.Checked = True
        Me.cbPipeConnectivity.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbPipeConnectivity.Enabled = False
        Me.cbPipeConnectivity.Location = New System.Drawing.Point(6, 6)
        Me.cbPipeConnectivity.Name = "cbPipeConnectivity"
        Me.cbPipeConnectivity.Size = New System.Drawing.Size(257, 17)
        Me.cbPipeConnectivity.TabIndex = 0
        Me.cbPipeConnectivity.Text = "Potrubí napojeno na šachty (existující propojení)"
        Me.cbPipeConnectivity.UseVisualStyleBackColor = True
        '
        'cbPipeUserProfile
        '
        Me.cbPipeUserProfile.AutoSize = True
        Me.cbPipeUserProfile.Location = New System.Drawing.Point(6, 144)
        Me.cbPipeUserProfile.Name = "cbPipeUserProfile"
        Me.cbPipeUserProfile.Size = New System.Drawing.Size(274, 17)
        Me.cbPipeUserProfile.TabIndex = 5
        Me.cbPipeUserProfile.Text = "Uživatelský profil zadán a definován v tabulce profilů"
        Me.cbPipeUserProfile.UseVisualStyleBackColor = True
        '
        'cbPipeProfileTypeWidthHeight
        '
        Me.cbPipeProfileTypeWidthHeight.AutoSize = True
        Me.cbPipeProfileTypeWidthHeight.Location = New System.Drawing.Point(6, 121)
        Me.cbPipeProfileTypeWidthHeight.Name = "cbPipeProfileTypeWidthHeight"
        Me.cbPipeProfileTypeWidthHeight.Size = New System.Drawing.Size(338, 17)
        Me.cbPipeProfileTypeWidthHeight.TabIndex = 4
        Me.cbPipeProfileTypeWidthHeight.Text = "Typ profilu zadán a definován, včetně zadání šířky a výšky profilu"
        Me.cbPipeProfileTypeWidthHeight.UseVisualStyleBackColor = True
        '
        'cbPipeNetType
        '
        Me.cbPipeNetType.AutoSize = True
        Me.cbPipeNetType.Location = New System.Drawing.Point(6, 52)
        Me.cbPipeNetType.Name = "cbPipeNetType"
        Me.cbPipeNetType.Size = New System.Drawing.Size(190, 17)
        Me.cbPipeNetType.TabIndex = 2
        Me.cbPipeNetType.Text = "Typ odvodnění zadán a definován"
        Me.cbPipeNetType.UseVisualStyleBackColor = True
        '
        'cbPipeSubType
        '
        Me.cbPipeSubType.AutoSize = True
        Me.cbPipeSubType.Location = New System.Drawing.Point(6, 29)
        Me.cbPipeSubType.Name = "cbPipeSubType"
        Me.cbPipeSubType.Size = New System.Drawing.Size(172, 17)
        Me.cbPipeSubType.TabIndex = 1
        Me.cbPipeSubType.Text = "Typ potrubí zadán a definován"
        Me.cbPipeSubType.UseVisualStyleBackColor = True
        '
        'cbPipeMaterial
        '
        Me.cbPipeMaterial.AutoSize = True
        Me.cbPipeMaterial.Location = New System.Drawing.Point(6, 98)
        Me.cbPipeMaterial.Name = "cbPipeMaterial"
        Me.cbPipeMaterial.Size = New System.Drawing.Size(247, 17)
        Me.cbPipeMaterial.TabIndex = 3
        Me.cbPipeMaterial.Text = "Materiál vyplněn a existuje i v tabulce materiálů"
        Me.cbPipeMaterial.UseVisualStyleBackColor = True
        '
        'tpPumps
        '
        Me.tpPumps.Controls.Add(Me.cbPumpState)
        Me.tpPumps.Controls.Add(Me.cbPumpNetType)
        Me.tpPumps.Controls.Add(Me.cbPumpConnectivity)
        Me.tpPumps.Controls.Add(Me.cbPumpQHCurve)
        Me.tpPumps.Controls.Add(Me.cbPumpConstantFlow)
        Me.tpPumps.Controls.Add(Me.cbPumpComputationType)
        Me.tpPumps.Controls.Add(Me.cbPumpStartStopLevelCompare)
        Me.tpPumps.Controls.Add(Me.cbPumpStartStopLevelSet)
        Me.tpPumps.Controls.Add(Me.cbPumpSubType)
        Me.tpPumps.Controls.Add(Me.cbPumpOnePipe)
        Me.tpPumps.Location = New System.Drawing.Point(4, 25)
        Me.tpPumps.Name = "tpPumps"
        Me.tpPumps.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPumps.Size = New System.Drawing.Size(470, 258)
        Me.tpPumps.TabIndex = 1
        Me.tpPumps.Text = "Čerpadla"
        Me.tpPumps.UseVisualStyleBackColor = True
        '
        'cbPumpState
        '
        Me.cbPumpState.AutoSize = True
        Me.cbPumpState.Location = New System.Drawing.Point(6, 75)
        Me.cbPumpState.Name = "cbPumpState"
        Me.cbPumpState.Size = New System.Drawing.Size(139, 17)
        Me.cbPumpState.TabIndex = 41
        Me.cbPumpState.Text = "Stav zadán a definován"
        Me.cbPumpState.UseVisualStyleBackColor = True
        '
        'cbPumpNetType
        '
        Me.cbPumpNetType.AutoSize = True
        Me.cbPumpNetType.Location = New System.Drawing.Point(6, 52)
        Me.cbPumpNetType.Name = "cbPumpNetType"
        Me.cbPumpNetType.Size = New System.Drawing.Size(190, 17)
        Me.cbPumpNetType.TabIndex = 8
        Me.cbPumpNetType.Text = "Typ odvodnění zadán a definován"
        Me.cbPumpNetType.UseVisualStyleBackColor = True
        '
        'cbPumpConnectivity
        '
        Me.cbPumpConnectivity.AutoSize = True
        Me.cbPumpConnectivity.Checked = True
        Me.cbPumpConnectivity.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbPumpConnectivity.Enabled = False
        Me.cbPumpConnectivity.Location = New System.Drawing.Point(6, 6)
        Me.cbPumpConnectivity.Name = "cbPumpConnectivity"
        Me.cbPumpConnectivity.Size = New System.Drawing.Size(432, 17)
        Me.cbPumpConnectivity.TabIndex = 0
        Me.cbPumpConnectivity.Text = "Čerpání napojeno napojeno na čerpací jímku a šachtu (existující propojení, ne výus" & _
            "t)"
        Me.cbPumpConnectivity.UseVisualStyleBackColor = True
        '
        'cbPumpQHCurve
        '
        Me.cbPumpQHCurve.AutoSize = True
        Me.cbPumpQHCurve.Location = New System.Drawing.Point(6, 213)
        Me.cbPumpQHCurve.Name = "cbPumpQHCurve"
        Me.cbPumpQHCurve.Size = New System.Drawing.Size(332, 17)
        Me.cbPumpQHCurve.TabIndex = 7
        Me.cbPumpQHCurve.Text = "Pro typ výpočtu 'Q-H' nebo 'Q-dH' je křivka zadána a definována"
        Me.cbPumpQHCurve.UseVisualStyleBackColor = True
        '
        'cbPumpConstantFlow
        '
        Me.cbPumpConstantFlow.AutoSize = True
        Me.cbPumpConstantFlow.Location = New System.Drawing.Point(6, 190)
        Me.cbPumpConstantFlow.Name = "cbPumpConstantFlow"
        Me.cbPumpConstantFlow.Size = New System.Drawing.Size(305, 17)
        Me.cbPumpConstantFlow.TabIndex = 6
        Me.cbPumpConstantFlow.Text = "Pro typ výpočtu 'konstantní průtok' je zadána jeho hodnota"
        Me.cbPumpConstantFlow.UseVisualStyleBackColor = True
        '
        'cbPumpComputationType
        '
        Me.cbPumpComputationType.AutoSize = True
        Me.cbPumpComputationType.Location = New System.Drawing.Point(6, 167)
        Me.cbPumpComputationType.Name = "cbPumpComputationType"
        Me.cbPumpComputationType.Size = New System.Drawing.Size(176, 17)
        Me.cbPumpComputationType.TabIndex = 5
        Me.cbPumpComputationType.Text = "Typ výpočtu zadán a definován"
        Me.cbPumpComputationType.UseVisualStyleBackColor = True
        '
        'cbPumpStartStopLevelCompare
        '
        Me.cbPumpStartStopLevelCompare.AutoSize = True
        Me.cbPumpStartStopLevelCompare.Location = New System.Drawing.Point(6, 144)
        Me.cbPumpStartStopLevelCompare.Name = "cbPumpStartStopLevelCompare"
        Me.cbPumpStartStopLevelCompare.Size = New System.Drawing.Size(199, 17)
        Me.cbPumpStartStopLevelCompare.TabIndex = 4
        Me.cbPumpStartStopLevelCompare.Text = "Vypínací hladina < zapínací hladina"
        Me.cbPumpStartStopLevelCompare.UseVisualStyleBackColor = True
        '
        'cbPumpStartStopLevelSet
        '
        Me.cbPumpStartStopLevelSet.AutoSize = True
        Me.cbPumpStartStopLevelSet.Location = New System.Drawing.Point(6, 121)
        Me.cbPumpStartStopLevelSet.Name = "cbPumpStartStopLevelSet"
        Me.cbPumpStartStopLevelSet.Size = New System.Drawing.Size(389, 17)
        Me.cbPumpStartStopLevelSet.TabIndex = 3
        Me.cbPumpStartStopLevelSet.Text = "Zapínací a vypínací hladiny jsou zadány a v rozmezí daném čerpací jímkou"
        Me.cbPumpStartStopLevelSet.UseVisualStyleBackColor = True
        '
        'cbPumpSubType
        '
        Me.cbPumpSubType.AutoSize = True
        Me.cbPumpSubType.Location = New System.Drawing.Point(6, 29)
        Me.cbPumpSubType.Name = "cbPumpSubType"
        Me.cbPumpSubType.Size = New System.Drawing.Size(179, 17)
        Me.cbPumpSubType.TabIndex = 1
        Me.cbPumpSubType.Text = "Typ čerpadla zadán a definován"
        Me.cbPumpSubType.UseVisualStyleBackColor = True
        '
        'cbPumpOnePipe
        '
        Me.cbPumpOnePipe.AutoSize = True
        Me.cbPumpOnePipe.Location = New System.Drawing.Point(6, 98)
        Me.cbPumpOnePipe.Name = "cbPumpOnePipe"
        Me.cbPumpOnePipe.Size = New System.Drawing.Size(271, 17)
        Me.cbPumpOnePipe.TabIndex = 2
        Me.cbPumpOnePipe.Text = "Na objekt nádrže je napojeno alespoň jedno potrubí"
        Me.cbPumpOnePipe.UseVisualStyleBackColor = True
        '
        'tpWeirs
        '
        Me.tpWeirs.Controls.Add(Me.cbWeirState)
        Me.tpWeirs.Controls.Add(Me.cbWeirNetType)
        Me.tpWeirs.Controls.Add(Me.cbWeirConnectivity)
        Me.tpWeirs.Controls.Add(Me.cbWeirOverflowWidthHeight)
        Me.tpWeirs.Controls.Add(Me.cbWeirCrestLevel)
        Me.tpWeirs.Controls.Add(Me.cbWeirOverflowShape)
        Me.tpWeirs.Controls.Add(Me.cbWeirCompValue)
        Me.tpWeirs.Controls.Add(Me.cbWeirComputation)
        Me.tpWeirs.Controls.Add(Me.cbWeirSubType)
        Me.tpWeirs.Controls.Add(Me.cbWeirOnePipe)
        Me.tpWeirs.Location = New System.Drawing.Point(4, 25)
        Me.tpWeirs.Name = "tpWeirs"
        Me.tpWeirs.Padding = New System.Windows.Forms.Padding(3)
        Me.tpWeirs.Size = New System.Drawing.Size(470, 258)
        Me.tpWeirs.TabIndex = 4
        Me.tpWeirs.Text = "Přelivy"
        Me.tpWeirs.UseVisualStyleBackColor = True
        '
        'cbWeirState
        '
        Me.cbWeirState.AutoSize = True
        Me.cbWeirState.Location = New System.Drawing.Point(6, 75)
        Me.cbWeirState.Name = "cbWeirState"
        Me.cbWeirState.Size = New System.Drawing.Size(139, 17)
        Me.cbWeirState.TabIndex = 41
        Me.cbWeirState.Text = "Stav zadán a definován"
        Me.cbWeirState.UseVisualStyleBackColor = True
        '
        'cbWeirNetType
        '
        Me.cbWeirNetType.AutoSize = True
        Me.cbWeirNetType.Location = New System.Drawing.Point(6, 52)
        Me.cbWeirNetType.Name = "cbWeirNetType"
        Me.cbWeirNetType.Size = New System.Drawing.Size(190, 17)
        Me.cbWeirNetType.TabIndex = 9
        Me.cbWeirNetType.Text = "Typ odvodnění zadán a definován"
        Me.cbWeirNetType.UseVisualStyleBackColor = True
        '
        'cbWeirConnectivity
        '
        Me.cbWeirConnectivity.AutoSize = True
        Me.cbWeirConnectivity.Checked = True
        Me.cbWeirConnectivity.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbWeirConnectivity.Enabled = False
        Me.cbWeirConnectivity.Location = New System.Drawing.Point(6, 6)
        Me.cbWeirConnectivity.Name = "cbWeirConnectivity"
        Me.cbWeirConnectivity.Size = New System.Drawing.Size(429, 17)
        Me.cbWeirConnectivity.TabIndex = 0
        Me.cbWeirConnectivity.Text = "Odlehčení napojeno na odlehčovací komoru a šachtu (existující propojení, ne výust" & _
            ")"
        Me.cbWeirConnectivity.UseVisualStyleBackColor = True
        '
        'cbWeirOverflowWidthHeight
        '
        Me.cbWeirOverflowWidthHeight.AutoSize = True
        Me.cbWeirOverflowWidthHeight.Location = New System.Drawing.Point(6, 213)
        Me.cbWeirOverflowWidthHeight.Name = "cbWeirOverflowWidthHeight"
        Me.cbWeirOverflowWidthHeight.Size = New System.Drawing.Size(232, 17)
        Me.cbWeirOverflowWidthHeight.TabIndex = 8
        Me.cbWeirOverflowWidthHeight.Text = "Šířka a výška hrany odlehčení jsou zadány"
        Me.cbWeirOverflowWidthHeight.UseVisualStyleBackColor = True
        '
        'cbWeirCrestLevel
        '
        Me.cbWeirCrestLevel.AutoSize = True
        Me.cbWeirCrestLevel.Location = New System.Drawing.Point(6, 190)
        Me.cbWeirCrestLevel.Name = "cbWeirCrestLevel"
        Me.cbWeirCrestLevel.Size = New System.Drawing.Size(405, 17)
        Me.cbWeirCrestLevel.TabIndex = 7
        Me.cbWeirCrestLevel.Text = "Úroveň hrany odlehčení zadána a v rozmezí daném nádrží odlehčovací komory"
        Me.cbWeirCrestLevel.UseVisualStyleBackColor = True
        '
        'cbWeirOverflowShape
        '
        Me.cbWeirOverflowShape.AutoSize = True
        Me.cbWeirOverflowShape.Location = New System.Drawing.Point(6, 167)
        Me.cbWeirOverflowShape.Name = "cbWeirOverflowShape"
        Me.cbWeirOverflowShape.Size = New System.Drawing.Size(174, 17)
        Me.cbWeirOverflowShape.TabIndex = 6
        Me.cbWeirOverflowShape.Text = "Tvar přelivu zadán a definován"
        Me.cbWeirOverflowShape.UseVisualStyleBackColor = True
        '
        'cbWeirCompValue
        '
        Me.cbWeirCompValue.AutoSize = True
        Me.cbWeirCompValue.Location = New System.Drawing.Point(6, 144)
        Me.cbWeirCompValue.Name = "cbWeirCompValue"
        Me.cbWeirCompValue.Size = New System.Drawing.Size(211, 17)
        Me.cbWeirCompValue.TabIndex = 4
        Me.cbWeirCompValue.Text = "Pro návrh zadána hodnota pro výpočet"
        Me.cbWeirCompValue.UseVisualStyleBackColor = True
        '
        'cbWeirComputation
        '
        Me.cbWeirComputation.AutoSize = True
        Me.cbWeirComputation.Location = New System.Drawing.Point(6, 121)
        Me.cbWeirComputation.Name = "cbWeirComputation"
        Me.cbWeirComputation.Size = New System.Drawing.Size(176, 17)
        Me.cbWeirComputation.TabIndex = 3
        Me.cbWeirComputation.Text = "Typ výpočtu zadán a definován"
        Me.cbWeirComputation.UseVisualStyleBackColor = True
        '
        'cbWeirSubType
        '
        Me.cbWeirSubType.AutoSize = True
        Me.cbWeirSubType.Location = New System.Drawing.Point(6, 29)
        Me.cbWeirSubType.Name = "cbWeirSubType"
        Me.cbWeirSubType.Size = New System.Drawing.Size(186, 17)
        Me.cbWeirSubType.TabIndex = 1
        Me.cbWeirSubType.Text = "Typ odlehčení zadán a definován"
        Me.cbWeirSubType.UseVisualStyleBackColor = True
        '
        'cbWeirOnePipe
        '
        Me.cbWeirOnePipe.AutoSize = True
        Me.cbWeirOnePipe.Location = New System.Drawing.Point(6, 98)
        Me.cbWeirOnePipe.Name = "cbWeirOnePipe"
        Me.cbWeirOnePipe.Size = New System.Drawing.Size(271, 17)
        Me.cbWeirOnePipe.TabIndex = 2
        Me.cbWeirOnePipe.Text = "Na objekt nádrže je napojeno alespoň jedno potrubí"
        Me.cbWeirOnePipe.UseVisualStyleBackColor = True
        '
        'tpCatchments
        '
        Me.tpCatchments.Controls.Add(Me.cbCatchmentTypeOfWaterDemnad)
        Me.tpCatchments.Controls.Add(Me.cbCatchmentState)
        Me.tpCatchments.Controls.Add(Me.cbCatchmentPipeConnection)
        Me.tpCatchments.Controls.Add(Me.cbCatchmentNetType)
        Me.tpCatchments.Controls.Add(Me.Label25)
        Me.tpCatchments.Controls.Add(Me.Label27)
        Me.tpCatchments.Controls.Add(Me.Label29)
        Me.tpCatchments.Controls.Add(Me.txtCatchmentWaterDemandMax)
        Me.tpCatchments.Controls.Add(Me.txtCatchmentWaterDemandMin)
        Me.tpCatchments.Controls.Add(Me.cbCatchmentWaterDemand)
        Me.tpCatchments.Controls.Add(Me.Label19)
        Me.tpCatchments.Controls.Add(Me.Label21)
        Me.tpCatchments.Controls.Add(Me.Label23)
        Me.tpCatchments.Controls.Add(Me.txtCatchmentInhabitantMax)
        Me.tpCatchments.Controls.Add(Me.txtCatchmentInhabitantMin)
        Me.tpCatchments.Controls.Add(Me.cbCatchmentInhabitant)
        Me.tpCatchments.Controls.Add(Me.Label13)
        Me.tpCatchments.Controls.Add(Me.Label14)
        Me.tpCatchments.Controls.Add(Me.Label15)
        Me.tpCatchments.Controls.Add(Me.Label16)
        Me.tpCatchments.Controls.Add(Me.Label17)
        Me.tpCatchments.Controls.Add(Me.Label18)
        Me.tpCatchments.Controls.Add(Me.txtCatchmentCoeffMax)
        Me.tpCatchments.Controls.Add(Me.txtCatchmentAreaMax)
        Me.tpCatchments.Controls.Add(Me.txtCatchmentCoeffMin)
        Me.tpCatchments.Controls.Add(Me.txtCatchmentAreaMin)
        Me.tpCatchments.Controls.Add(Me.cbCatchmentCoeff)
        Me.tpCatchments.Controls.Add(Me.cbCatchmentArea)
        Me.tpCatchments.Controls.Add(Me.cbCatchmentSubType)
        Me.tpCatchments.Controls.Add(Me.cbCatchmentConnectivity)
        Me.tpCatchments.Location = New System.Drawing.Point(4, 25)
        Me.tpCatchments.Name = "tpCatchments"
        Me.tpCatchments.Padding = New System.Windows.Forms.Padding(3)
        Me.tpCatchments.Size = New System.Drawing.Size(470, 258)
        Me.tpCatchments.TabIndex = 5
        Me.tpCatchments.Text = "Povodí"
        Me.tpCatchments.UseVisualStyleBackColor = True
        '
        'cbCatchmentTypeOfWaterDemnad
        '
        Me.cbCatchmentTypeOfWaterDemnad.AutoSize = True
        Me.cbCatchmentTypeOfWaterDemnad.Location = New System.Drawing.Point(6, 121)
        Me.cbCatchmentTypeOfWaterDemnad.Name = "cbCatchmentTypeOfWaterDemnad"
        Me.cbCatchmentTypeOfWaterDemnad.Size = New System.Drawing.Size(200, 17)
        Me.cbCatchmentTypeOfWaterDemnad.TabIndex = 41
        Me.cbCatchmentTypeOfWaterDemnad.Text = "Typ potřeby vody zadán a definován"
        Me.cbCatchmentTypeOfWaterDemnad.UseVisualStyleBackColor = True
        '
        'cbCatchmentState
        '
        Me.cbCatchmentState.AutoSize = True
        Me.cbCatchmentState.Location = New System.Drawing.Point(6, 98)
        Me.cbCatchmentState.Name = "cbCatchmentState"
        Me.cbCatchmentState.Size = New System.Drawing.Size(139, 17)
        Me.cbCatchmentState.TabIndex = 40
        Me.cbCatchmentState.Text = "Stav zadán a definován"
        Me.cbCatchmentState.UseVisualStyleBackColor = True
        '
        'cbCatchmentPipeConnection
        '
        Me.cbCatchmentPipeConnection.AutoSize = True
        Me.cbCatchmentPipeConnection.Location = New System.Drawing.Point(6, 29)
        Me.cbCatchmentPipeConnection.Name = "cbCatchmentPipeConnection"
        Me.cbCatchmentPipeConnection.Size = New System.Drawing.Size(111, 17)
        Me.cbCatchmentPipeConnection.TabIndex = 39
        Me.cbCatchmentPipeConnection.Text = "Napojení na úsek"
        Me.cbCatchmentPipeConnection.UseVisualStyleBackColor = True
        '
        'cbCatchmentNetType
        '
        Me.cbCatchmentNetType.AutoSize = True
        Me.cbCatchmentNetType.Location = New System.Drawing.Point(6, 75)
        Me.cbCatchmentNetType.Name = "cbCatchmentNetType"
        Me.cbCatchmentNetType.Size = New System.Drawing.Size(190, 17)
        Me.cbCatchmentNetType.TabIndex = 38
        Me.cbCatchmentNetType.Text = "Typ odvodnění zadán a definován"
        Me.cbCatchmentNetType.UseVisualStyleBackColor = True
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label25.Location = New System.Drawing.Point(375, 223)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(11, 13)
        Me.Label25.TabIndex = 35
        Me.Label25.Text = "-"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(449, 223)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(13, 13)
        Me.Label27.TabIndex = 37
        Me.Label27.Text = ">"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(301, 223)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(13, 13)
        Me.Label29.TabIndex = 33
        Me.Label29.Text = "<"
        '
        'txtCatchmentWaterDemandMax
        '
        Me.txtCatchmentWaterDemandMax.Location = New System.Drawing.Point(387, 220)
        Me.txtCatchmentWaterDemandMax.Name = "txtCatchmentWaterDemandMax"
        Me.txtCatchmentWaterDemandMax.Size = New System.Drawing.Size(60, 20)
        Me.txtCatchmentWaterDemandMax.TabIndex = 36
        Me.txtCatchmentWaterDemandMax.Text = "500"
        '
        'txtCatchmentWaterDemandMin
        '
        Me.txtCatchmentWaterDemandMin.Location = New System.Drawing.Point(315, 220)
        Me.txtCatchmentWaterDemandMin.Name = "txtCatchmentWaterDemandMin"
        Me.txtCatchmentWaterDemandMin.Size = New System.Drawing.Size(60, 20)
        Me.txtCatchmentWaterDemandMin.TabIndex = 34
        Me.txtCatchmentWaterDemandMin.Text = "0"
        '
        'cbCatchmentWaterDemand
        '
        Me.cbCatchmentWaterDemand.AutoSize = True
        Me.cbCatchmentWaterDemand.Location = New System.Drawing.Point(6, 222)
        Me.cbCatchmentWaterDemand.Name = "cbCatchmentWaterDemand"
        Me.cbCatchmentWaterDemand.Size = New System.Drawing.Size(231, 17)
        Me.cbCatchmentWaterDemand.TabIndex = 32
        Me.cbCatchmentWaterDemand.Text = "Hodnota potřeby vody zadána a v rozmezí:"
        Me.cbCatchmentWaterDemand.UseVisualStyleBackColor = True
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label19.Location = New System.Drawing.Point(375, 197)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(11, 13)
        Me.Label19.TabIndex = 23
        Me.Label19.Text = "-"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(449, 197)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(13, 13)
        Me.Label21.TabIndex = 25
        Me.Label21.Text = ">"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(301, 197)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(13, 13)
        Me.Label23.TabIndex = 21
        Me.Label23.Text = "<"
        '
        'txtCatchmentInhabitantMax
        '
        Me.txtCatchmentInhabitantMax.Location = New System.Drawing.Point(387, 194)
        Me.txtCatchmentInhabitantMax.Name = "txtCatchmentInhabitantMax"
        Me.txtCatchmentInhabitantMax.Size = New System.Drawing.Size(60, 20)
        Me.txtCatchmentInhabitantMax.TabIndex = 24
        Me.txtCatchmentInhabitantMax.Text = "1000"
        '
        'txtCatchmentInhabitantMin
        '
        Me.txtCatchmentInhabitantMin.Location = New System.Drawing.Point(315, 194)
        Me.txtCatchmentInhabitantMin.Name = "txtCatchmentInhabitantMin"
        Me.txtCatchmentInhabitantMin.Size = New System.Drawing.Size(60, 20)
        Me.txtCatchmentInhabitantMin.TabIndex = 22
        Me.txtCatchmentInhabitantMin.Text = "0"
        '
        'cbCatchmentInhabitant
        '
        Me.cbCatchmentInhabitant.AutoSize = True
        Me.cbCatchmentInhabitant.Location = New System.Drawing.Point(6, 196)
        Me.cbCatchmentInhabitant.Name = "cbCatchmentInhabitant"
        Me.cbCatchmentInhabitant.Size = New System.Drawing.Size(239, 17)
        Me.cbCatchmentInhabitant.TabIndex = 20
        Me.cbCatchmentInhabitant.Text = "Hodnota počtu obyvatel zadána a v rozmezí:"
        Me.cbCatchmentInhabitant.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label13.Location = New System.Drawing.Point(375, 171)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(11, 13)
        Me.Label13.TabIndex = 11
        Me.Label13.Text = "-"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label14.Location = New System.Drawing.Point(375, 145)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(11, 13)
        Me.Label14.TabIndex = 5
        Me.Label14.Text = "-"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(449, 171)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(13, 13)
        Me.Label15.TabIndex = 13
        Me.Label15.Text = ">"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(449, 145)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(13, 13)
        Me.Label16.TabIndex = 7
        Me.Label16.Text = ">"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(301, 171)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(13, 13)
        Me.Label17.TabIndex = 9
        Me.Label17.Text = "<"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(301, 145)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(13, 13)
        Me.Label18.TabIndex = 3
        Me.Label18.Text = "<"
        '
        'txtCatchmentCoeffMax
        '
        Me.txtCatchmentCoeffMax.Location = New System.Drawing.Point(387, 168)
        Me.txtCatchmentCoeffMax.Name = "txtCatchmentCoeffMax"
        Me.txtCatchmentCoeffMax.Size = New System.Drawing.Size(60, 20)
        Me.txtCatchmentCoeffMax.TabIndex = 12
        Me.txtCatchmentCoeffMax.Text = "1"
        '
        'txtCatchmentAreaMax
        '
        Me.txtCatchmentAreaMax.Location = New System.Drawing.Point(387, 142)
        Me.txtCatchmentAreaMax.Name = "txtCatchmentAreaMax"
        Me.txtCatchmentAreaMax.Size = New System.Drawing.Size(60, 20)
        Me.txtCatchmentAreaMax.TabIndex = 6
        Me.txtCatchmentAreaMax.Text = "100000"
        '
        'txtCatchmentCoeffMin
        '
        Me.txtCatchmentCoeffMin.Location = New System.Drawing.Point(315, 168)
        Me.txtCatchmentCoeffMin.Name = "txtCatchmentCoeffMin"
        Me.txtCatchmentCoeffMin.Size = New System.Drawing.Size(60, 20)
        Me.txtCatchmentCoeffMin.TabIndex = 10
        Me.txtCatchmentCoeffMin.Text = "0"
        '
        'txtCatchmentAreaMin
        '
        Me.txtCatchmentAreaMin.Location = New System.Drawing.Point(315, 142)
        Me.txtCatchmentAreaMin.Name = "txtCatchmentAreaMin"
        Me.txtCatchmentAreaMin.Size = New System.Drawing.Size(60, 20)
        Me.txtCatchmentAreaMin.TabIndex = 4
        Me.txtCatchmentAreaMin.Text = "1"
        '
        'cbCatchmentCoeff
        '
        Me.cbCatchmentCoeff.AutoSize = True
        Me.cbCatchmentCoeff.Location = New System.Drawing.Point(6, 170)
        Me.cbCatchmentCoeff.Name = "cbCatchmentCoeff"
        Me.cbCatchmentCoeff.Size = New System.Drawing.Size(281, 17)
        Me.cbCatchmentCoeff.TabIndex = 8
        Me.cbCatchmentCoeff.Text = "Hodnota odtokového koeficientu zadána a v rozmezí:"
        Me.cbCatchmentCoeff.UseVisualStyleBackColor = True
        '
        'cbCatchmentArea
        '
        Me.cbCatchmentArea.AutoSize = True
        Me.cbCatchmentArea.Location = New System.Drawing.Point(6, 144)
        Me.cbCatchmentArea.Name = "cbCatchmentArea"
        Me.cbCatchmentArea.Size = New System.Drawing.Size(200, 17)
        Me.cbCatchmentArea.TabIndex = 2
        Me.cbCatchmentArea.Text = "Hodnota plochy zadána a v rozmezí:"
        Me.cbCatchmentArea.UseVisualStyleBackColor = True
        '
        'cbCatchmentSubType
        '
        Me.cbCatchmentSubType.AutoSize = True
        Me.cbCatchmentSubType.Location = New System.Drawing.Point(6, 52)
        Me.cbCatchmentSubType.Name = "cbCatchmentSubType"
        Me.cbCatchmentSubType.Size = New System.Drawing.Size(217, 17)
        Me.cbCatchmentSubType.TabIndex = 1
        Me.cbCatchmentSubType.Text = "Typ zástavby povodí zadán a definován"
        Me.cbCatchmentSubType.UseVisualStyleBackColor = True
        '
        'cbCatchmentConnectivity
        '
        Me.cbCatchmentConnectivity.AutoSize = True
        Me.cbCatchmentConnectivity.Location = New System.Drawing.Point(6, 6)
        Me.cbCatchmentConnectivity.Name = "cbCatchmentConnectivity"
        Me.cbCatchmentConnectivity.Size = New System.Drawing.Size(315, 17)
        Me.cbCatchmentConnectivity.TabIndex = 0
        Me.cbCatchmentConnectivity.Text = "Napojení do šachty (existující propojení, ne výust, ne objekt)"
        Me.cbCatchmentConnectivity.UseVisualStyleBackColor = True
        '
        'tpConnections
        '
        Me.tpConnections.Controls.Add(Me.cbConnectionsDiameter)
        Me.tpConnections.Controls.Add(Me.cbConnectionsInflowOutflow)
        Me.tpConnections.Controls.Add(Me.cbConnectionsInvertOutflow)
        Me.tpConnections.Controls.Add(Me.cbConnectionsInvertInflow)
        Me.tpConnections.Location = New System.Drawing.Point(4, 25)
        Me.tpConnections.Name = "tpConnections"
        Me.tpConnections.Padding = New System.Windows.Forms.Padding(3)
        Me.tpConnections.Size = New System.Drawing.Size(470, 258)
        Me.tpConnections.TabIndex = 6
        Me.tpConnections.Text = "Propojení"
        Me.tpConnections.UseVisualStyleBackColor = True
        '
        'cbConnectionsDiameter
        '
        Me.cbConnectionsDiameter.AutoSize = True
        Me.cbConnectionsDiameter.Location = New System.Drawing.Point(6, 75)
        Me.cbConnectionsDiameter.Name = "cbConnectionsDiameter"
        Me.cbConnectionsDiameter.Size = New System.Drawing.Size(411, 17)
        Me.cbConnectionsDiameter.TabIndex = 10
        Me.cbConnectionsDiameter.Text = "Výška profilu potrubí odtoku je větší než nebo rovna výšce profilu potrubí přítok" & _
            "u"
        Me.cbConnectionsDiameter.UseVisualStyleBackColor = True
        '
        'cbConnectionsInflowOutflow
        '
        Me.cbConnectionsInflowOutflow.AutoSize = True
        Me.cbConnectionsInflowOutflow.Location = New System.Drawing.Point(6, 52)
        Me.cbConnectionsInflowOutflow.Name = "cbConnectionsInflowOutflow"
        Me.cbConnectionsInflowOutflow.Size = New System.Drawing.Size(451, 17)
        Me.cbConnectionsInflowOutflow.TabIndex = 9
        Me.cbConnectionsInflowOutflow.Text = "Úroveň napojení potrubí odtoku je menší než nebo rovna úrovni napojení potrubí př" & _
            "ítoku"
        Me.cbConnectionsInflowOutflow.UseVisualStyleBackColor = True
        '
        'cbConnectionsInvertOutflow
        '
        Me.cbConnectionsInvertOutflow.AutoSize = True
        Me.cbConnectionsInvertOutflow.Location = New System.Drawing.Point(6, 29)
        Me.cbConnectionsInvertOutflow.Name = "cbConnectionsInvertOutflow"
        Me.cbConnectionsInvertOutflow.Size = New System.Drawing.Size(386, 17)
        Me.cbConnectionsInvertOutflow.TabIndex = 8
        Me.cbConnectionsInvertOutflow.Text = "Úroveň dna šachty je menší než nebo rovna úrovni napojení potrubí odtoku"
        Me.cbConnectionsInvertOutflow.UseVisualStyleBackColor = True
        '
        'cbConnectionsInvertInflow
        '
        Me.cbConnectionsInvertInflow.AutoSize = True
        Me.cbConnectionsInvertInflow.Location = New System.Drawing.Point(6, 6)
        Me.cbConnectionsInvertInflow.Name = "cbConnectionsInvertInflow"
        Me.cbConnectionsInvertInflow.Size = New System.Drawing.Size(388, 17)
        Me.cbConnectionsInvertInflow.TabIndex = 7
        Me.cbConnectionsInvertInflow.Text = "Úroveň dna šachty je menší než nebo rovna úrovni napojení potrubí přítoku"
        Me.cbConnectionsInvertInflow.UseVisualStyleBackColor = True
        '
        'cbPipeArchBelowTerrain
        '
        Me.cbPipeArchBelowTerrain.AutoSize = True
        Me.cbPipeArchBelowTerrain.Location = New System.Drawing.Point(6, 213)
        Me.cbPipeArchBelowTerrain.Name = "cbPipeArchBelowTerrain"
        Me.cbPipeArchBelowTerrain.Size = New System.Drawing.Size(292, 17)
        Me.cbPipeArchBelowTerrain.TabIndex = 44
        Me.cbPipeArchBelowTerrain.Text = "Horní záklenek je pod úrovní terénu horní i dolní šachty"
        Me.cbPipeArchBelowTerrain.UseVisualStyleBackColor = True
        '
        'unEdObvebexDataCheck
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(490, 340)
        Me.Controls.Add(Me.tcTab)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdObvebexDataCheck"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Kontrola dat"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.tcTab.ResumeLayout(False)
        Me.tpNodes.ResumeLayout(False)
        Me.tpNodes.PerformLayout()
        Me.tpPipes.ResumeLayout(False)
        Me.tpPipes.PerformLayout()
        Me.tpPumps.ResumeLayout(False)
        Me.tpPumps.PerformLayout()
        Me.tpWeirs.ResumeLayout(False)
        Me.tpWeirs.PerformLayout()
        Me.tpCatchments.ResumeLayout(False)
        Me.tpCatchments.PerformLayout()
        Me.tpConnections.ResumeLayout(False)
        Me.tpConnections.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents tcTab As System.Windows.Forms.TabControl
    Friend WithEvents tpNodes As System.Windows.Forms.TabPage
    Friend WithEvents tpPipes As System.Windows.Forms.TabPage
    Friend WithEvents tpPumps As System.Windows.Forms.TabPage
    Friend WithEvents cbNodeSubType As System.Windows.Forms.CheckBox
    Friend WithEvents cbNodeInvertToTerrain As System.Windows.Forms.CheckBox
    Friend WithEvents cbNodeTerrain As System.Windows.Forms.CheckBox
    Friend WithEvents cbNodeInvert As System.Windows.Forms.CheckBox
    Friend WithEvents cbNodeNetType As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtNodeTerrainMax As System.Windows.Forms.TextBox
    Friend WithEvents txtNodeInvertMax As System.Windows.Forms.TextBox
    Friend WithEvents txtNodeTerrainMin As System.Windows.Forms.TextBox
    Friend WithEvents txtNodeInvertMin As System.Windows.Forms.TextBox
    Friend WithEvents cbNodeGeometry As System.Windows.Forms.CheckBox
    Friend WithEvents cbPipeUserProfile As System.Windows.Forms.CheckBox
    Friend WithEvents cbPipeProfileTypeWidthHeight As System.Windows.Forms.CheckBox
    Friend WithEvents cbPipeNetType As System.Windows.Forms.CheckBox
    Friend WithEvents cbPipeSubType As System.Windows.Forms.CheckBox
    Friend WithEvents cbPipeMaterial As System.Windows.Forms.CheckBox
    Friend WithEvents cbPipeConnectivity As System.Windows.Forms.CheckBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtPipeSlopeMax As System.Windows.Forms.TextBox
    Friend WithEvents txtPipeLengthMax As System.Windows.Forms.TextBox
    Friend WithEvents txtPipeSlopeMin As System.Windows.Forms.TextBox
    Friend WithEvents txtPipeLengthMin As System.Windows.Forms.TextBox
    Friend WithEvents cbPipeSlope As System.Windows.Forms.CheckBox
    Friend WithEvents cbPipeLength As System.Windows.Forms.CheckBox
    Friend WithEvents cbPumpOnePipe As System.Windows.Forms.CheckBox
    Friend WithEvents cbPumpSubType As System.Windows.Forms.CheckBox
    Friend WithEvents cbPumpStartStopLevelCompare As System.Windows.Forms.CheckBox
    Friend WithEvents cbPumpStartStopLevelSet As System.Windows.Forms.CheckBox
    Friend WithEvents cbPumpQHCurve As System.Windows.Forms.CheckBox
    Friend WithEvents cbPumpConstantFlow As System.Windows.Forms.CheckBox
    Friend WithEvents cbPumpComputationType As System.Windows.Forms.CheckBox
    Friend WithEvents cbNodeOutletOnePipe As System.Windows.Forms.CheckBox
    Friend WithEvents tpWeirs As System.Windows.Forms.TabPage
    Friend WithEvents cbWeirComputation As System.Windows.Forms.CheckBox
    Friend WithEvents cbWeirSubType As System.Windows.Forms.CheckBox
    Friend WithEvents cbWeirOnePipe As System.Windows.Forms.CheckBox
    Friend WithEvents cbWeirCrestLevel As System.Windows.Forms.CheckBox
    Friend WithEvents cbWeirOverflowShape As System.Windows.Forms.CheckBox
    Friend WithEvents cbWeirCompValue As System.Windows.Forms.CheckBox
    Friend WithEvents cbWeirOverflowWidthHeight As System.Windows.Forms.CheckBox
    Friend WithEvents cbPumpConnectivity As System.Windows.Forms.CheckBox
    Friend WithEvents cbWeirConnectivity As System.Windows.Forms.CheckBox
    Friend WithEvents tpCatchments As System.Windows.Forms.TabPage
    Friend WithEvents cbCatchmentSubType As System.Windows.Forms.CheckBox
    Friend WithEvents cbCatchmentConnectivity As System.Windows.Forms.CheckBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents txtCatchmentWaterDemandMax As System.Windows.Forms.TextBox
    Friend WithEvents txtCatchmentWaterDemandMin As System.Windows.Forms.TextBox
    Friend WithEvents cbCatchmentWaterDemand As System.Windows.Forms.CheckBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents txtCatchmentInhabitantMax As System.Windows.Forms.TextBox
    Friend WithEvents txtCatchmentInhabitantMin As System.Windows.Forms.TextBox
    Friend WithEvents cbCatchmentInhabitant As System.Windows.Forms.CheckBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents txtCatchmentCoeffMax As System.Windows.Forms.TextBox
    Friend WithEvents txtCatchmentAreaMax As System.Windows.Forms.TextBox
    Friend WithEvents txtCatchmentCoeffMin As System.Windows.Forms.TextBox
    Friend WithEvents txtCatchmentAreaMin As System.Windows.Forms.TextBox
    Friend WithEvents cbCatchmentCoeff As System.Windows.Forms.CheckBox
    Friend WithEvents cbCatchmentArea As System.Windows.Forms.CheckBox
    Friend WithEvents cbPumpNetType As System.Windows.Forms.CheckBox
    Friend WithEvents cbWeirNetType As System.Windows.Forms.CheckBox
    Friend WithEvents cbCatchmentNetType As System.Windows.Forms.CheckBox
    Friend WithEvents cbCatchmentPipeConnection As System.Windows.Forms.CheckBox
    Friend WithEvents cbCatchmentTypeOfWaterDemnad As System.Windows.Forms.CheckBox
    Friend WithEvents cbCatchmentState As System.Windows.Forms.CheckBox
    Friend WithEvents cbNodeState As System.Windows.Forms.CheckBox
    Friend WithEvents cbPipeState As System.Windows.Forms.CheckBox
    Friend WithEvents cbPumpState As System.Windows.Forms.CheckBox
    Friend WithEvents cbWeirState As System.Windows.Forms.CheckBox
    Friend WithEvents tpConnections As System.Windows.Forms.TabPage
    Friend WithEvents cbConnectionsInvertInflow As System.Windows.Forms.CheckBox
    Friend WithEvents cbConnectionsInvertOutflow As System.Windows.Forms.CheckBox
    Friend WithEvents cbConnectionsInflowOutflow As System.Windows.Forms.CheckBox
    Friend WithEvents cbConnectionsDiameter As System.Windows.Forms.CheckBox
    Friend WithEvents cbPipeArchBelowTerrain As System.Windows.Forms.CheckBox
End Class
