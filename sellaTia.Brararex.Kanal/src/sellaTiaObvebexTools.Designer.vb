<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sellaTiaObvebexTools
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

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
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents tcTab As System.Windows.Forms.TabControl
    Friend WithEvents tpRegFunc As System.Windows.Forms.TabPage
    Friend WithEvents tpSelectionTools As System.Windows.Forms.TabPage
    Friend WithEvents rbProfileRegenerationByProfileName As System.Windows.Forms.RadioButton
    Friend WithEvents rbSelectionShowLongProfile As System.Windows.Forms.RadioButton
    Friend WithEvents rbShowTableLongProfileOfSelection As System.Windows.Forms.RadioButton
    Friend WithEvents rbSewerNameRegeneration As System.Windows.Forms.RadioButton
    Friend WithEvents rbMaterialRegeneration As System.Windows.Forms.RadioButton
    Friend WithEvents rbPipeLevelAndNodeInvertRegeneration As System.Windows.Forms.RadioButton
    Friend WithEvents rbNodeInvertRegeneration As System.Windows.Forms.RadioButton
    Friend WithEvents rbSwapSelectedPipesConnections As System.Windows.Forms.RadioButton
    Friend WithEvents tpSimplification As System.Windows.Forms.TabPage
    Friend WithEvents lblSimplificationTitle As System.Windows.Forms.Label
    Friend WithEvents chkSimplificationProfileMaterial As System.Windows.Forms.CheckBox
    Friend WithEvents chkSimplificationFictiveOnly As System.Windows.Forms.CheckBox
    Friend WithEvents txtSimplificationSlope As System.Windows.Forms.TextBox
    Friend WithEvents chkSimplificationSelectedLongProf As System.Windows.Forms.CheckBox
    Friend WithEvents lblSimplificationSlope As System.Windows.Forms.Label
    Friend WithEvents rbSelectionTableOfCharacteristic As System.Windows.Forms.RadioButton
    Friend WithEvents rbCatchmentAssignmentToDwnstrNodeOfLastPipeBySuptype As System.Windows.Forms.RadioButton
    Friend WithEvents tpFillFunc As System.Windows.Forms.TabPage
    Friend WithEvents rbAddGeometryToObjects As System.Windows.Forms.RadioButton
    Friend WithEvents rbAddWeirCrestData As System.Windows.Forms.RadioButton
    Friend WithEvents rbAddPumpCurve As System.Windows.Forms.RadioButton
    Friend WithEvents rbAddPumpLevels As System.Windows.Forms.RadioButton
    Friend WithEvents rbAddWeirCurve As System.Windows.Forms.RadioButton
    Friend WithEvents rbCatchmentAssignmentToClosestNode As System.Windows.Forms.RadioButton
    Friend WithEvents rbCatchmentAssignmentToClosestNodeBySubtype As System.Windows.Forms.RadioButton
    Friend WithEvents rbCatchmentAssignmentToUpstrNodeOfLastPipeBySuptype As System.Windows.Forms.RadioButton
    Friend WithEvents rbSelectedPipesCutByNodeInDistance As System.Windows.Forms.RadioButton
    Friend WithEvents txtSelectedPipesCutByNodeInDistance As System.Windows.Forms.TextBox
    Friend WithEvents rbNodeInflow As System.Windows.Forms.RadioButton
    Friend WithEvents rbAddNodeWidthByPipeProfile As System.Windows.Forms.RadioButton
    Friend WithEvents rbSelectedPipesCutByNodeInVertexes As System.Windows.Forms.RadioButton
    Friend WithEvents rbSelectedPipesCutInVertexes As System.Windows.Forms.RadioButton
    Friend WithEvents rbShowWaterLevelTableLongProfileOfSelection As System.Windows.Forms.RadioButton
    Friend WithEvents rbChangeSelectedPipesDirection As System.Windows.Forms.RadioButton
    Friend WithEvents txtChangeSelectedPipesSetLength As System.Windows.Forms.TextBox
    Friend WithEvents rbChangeSelectedPipesSetLength As System.Windows.Forms.RadioButton
    Friend WithEvents cbSelectionShowLongProfile As System.Windows.Forms.ComboBox
    Friend WithEvents rbAddElevationHouseConnection As System.Windows.Forms.RadioButton
    Friend WithEvents rbFromSelectedManholesAddHouseConnection As System.Windows.Forms.RadioButton
    Friend WithEvents lblHCDefaultDN As System.Windows.Forms.Label
    Friend WithEvents txtHCDefaultDN As System.Windows.Forms.TextBox
    Friend WithEvents lblHCSlope As System.Windows.Forms.Label
    Friend WithEvents txtHCMinSlope As System.Windows.Forms.TextBox
    Friend WithEvents lblFromSelectedManholesAddHouseConnection_MaxDepth As System.Windows.Forms.Label
    Friend WithEvents txtFromSelectedManholesAddHouseConnection_MaxDepth As System.Windows.Forms.TextBox
    Friend WithEvents lblFromSelectedManholesAddHouseConnection_MaxDist As System.Windows.Forms.Label
    Friend WithEvents txtFromSelectedManholesAddHouseConnection_MaxDist As System.Windows.Forms.TextBox
    Friend WithEvents chkFromSelectedManholesAddHouseConnection As System.Windows.Forms.CheckBox
    Friend WithEvents lblFromSelectedManholesAddHouseConnection_MaxHeight As System.Windows.Forms.Label
    Friend WithEvents txtFromSelectedManholesAddHouseConnection_MaxHeight As System.Windows.Forms.TextBox
    Friend WithEvents rbAddRiders As System.Windows.Forms.RadioButton
    Friend WithEvents cbSwapSelectedPipesConnections As System.Windows.Forms.ComboBox
    Friend WithEvents lblRiderDN As System.Windows.Forms.Label
    Friend WithEvents txtRiderDN As System.Windows.Forms.TextBox
    Friend WithEvents lblRidersMinDepth As System.Windows.Forms.Label
    Friend WithEvents txtRidersMinDepth As System.Windows.Forms.TextBox
    Friend WithEvents lblRidersMinSlope As System.Windows.Forms.Label
    Friend WithEvents txtRidersMinSlope As System.Windows.Forms.TextBox
    Friend WithEvents btnRiderMaterial As System.Windows.Forms.Button
    Friend WithEvents lblRiderMaterial As System.Windows.Forms.Label
    Friend WithEvents txtRiderMaterial As System.Windows.Forms.TextBox
    Friend WithEvents tpAutoCSO As System.Windows.Forms.TabPage
    Friend WithEvents gbCSOAutoInvertDrop As System.Windows.Forms.GroupBox
    Friend WithEvents tbCSOAutoInvertValue As System.Windows.Forms.TextBox
    Friend WithEvents rbCSOAutoInvertRatio As System.Windows.Forms.RadioButton
    Friend WithEvents tbCSOAutoInvertRatio As System.Windows.Forms.TextBox
    Friend WithEvents rbCSOAutoInvertValue As System.Windows.Forms.RadioButton
    Friend WithEvents gbCSOAutoCrestLevel As System.Windows.Forms.GroupBox
    Friend WithEvents tbCSOAutoCrestLevelValue As System.Windows.Forms.TextBox
    Friend WithEvents rbCSOAutoCrestLevelRatio As System.Windows.Forms.RadioButton
    Friend WithEvents tbCSOAutoCrestLevelRatio As System.Windows.Forms.TextBox
    Friend WithEvents rbCSOAutoCrestLevelValue As System.Windows.Forms.RadioButton
    Friend WithEvents rbCSOAutoCrestLevelInflow As System.Windows.Forms.RadioButton
    Friend WithEvents lblCSOAutoMinLength As System.Windows.Forms.Label
    Friend WithEvents tbCSOAutoMinLength As System.Windows.Forms.TextBox
    Friend WithEvents lblCSOAutoMinWidth As System.Windows.Forms.Label
    Friend WithEvents tbCSOAutoMinWidth As System.Windows.Forms.TextBox
    Friend WithEvents lblCSOAutoCreationDivider As System.Windows.Forms.Label
    Friend WithEvents cbCSOAutoCreationDivider As System.Windows.Forms.ComboBox
    Friend WithEvents lblCSOAutoCreationComposition As System.Windows.Forms.Label
    Friend WithEvents cbCSOAutoCreationComposition As System.Windows.Forms.ComboBox
    Friend WithEvents rbCSOAutoInvertNoDrop As System.Windows.Forms.RadioButton
    Friend WithEvents gbCSOAutoOverflowDimensions As System.Windows.Forms.GroupBox
    Friend WithEvents lblCSOAutoOverflowShape As System.Windows.Forms.Label
    Friend WithEvents cbCSOAutoOverflowShape As System.Windows.Forms.ComboBox
    Friend WithEvents lblCSOAutoOverflowWidth As System.Windows.Forms.Label
    Friend WithEvents lblCSOAutoOverflowHeight As System.Windows.Forms.Label
    Friend WithEvents tbCSOAutoOverflowWidth As System.Windows.Forms.TextBox
    Friend WithEvents tbCSOAutoOverflowHeight As System.Windows.Forms.TextBox
    Friend WithEvents cbCSOAutoOverflowShapeEqualToInflow As System.Windows.Forms.CheckBox
    Friend WithEvents rbPipeLevelByConnectedStructureInvert As System.Windows.Forms.RadioButton
    Friend WithEvents txtSelectedPipesCutInVertexes As System.Windows.Forms.TextBox
    Friend WithEvents chkSelectedPipesCutInVertexes As System.Windows.Forms.CheckBox
    Friend WithEvents rbCatchmentAssignmentCrossingPipesBySubtype As System.Windows.Forms.RadioButton
    Friend WithEvents rbNetworkTypeFromNodeToCatchment As System.Windows.Forms.RadioButton
    Friend WithEvents rbNetworkTypeFromPipeToNode As System.Windows.Forms.RadioButton
    Friend WithEvents rbHouseConnectionToNodeToConnection As System.Windows.Forms.RadioButton
    Friend WithEvents lblHCMaxSlope As System.Windows.Forms.Label
    Friend WithEvents txtHCMaxSlope As System.Windows.Forms.TextBox
    Friend WithEvents lblHCMinSlope As System.Windows.Forms.Label
    Friend WithEvents rbCatchmentAssignmentPipeByManhole As System.Windows.Forms.RadioButton
    Friend WithEvents rbAddFictiveRetentionTank As System.Windows.Forms.RadioButton
    Friend WithEvents lblFictiveTankRainIntensity As Label
    Friend WithEvents txtFictiveTankRainIntensity As TextBox
    Friend WithEvents lblFictiveTankRainDuration As Label
    Friend WithEvents txtFictiveTankRainDuration As TextBox
    Friend WithEvents lblFictiveTankRegDischarge As Label
    Friend WithEvents txtFictiveTankRegDischarge As TextBox
End Class
