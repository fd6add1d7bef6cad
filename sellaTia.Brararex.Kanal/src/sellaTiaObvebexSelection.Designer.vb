<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class sellaTiaObvebexSelection
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents cmbApply As Button
    Friend WithEvents cmbCancel As Button
    Friend WithEvents tcTab As TabControl
    Friend WithEvents tpLoadSelection As TabPage
    Friend WithEvents tpSaveSelection As TabPage
    Friend WithEvents lstFileIn As ListBox
    Friend WithEvents chkSetSelected As CheckBox
    Friend WithEvents chkSetName As CheckBox
    Friend WithEvents gbSetName As GroupBox
    Friend WithEvents txtSetName As TextBox
    Friend WithEvents btnFileOut As Button
    Friend WithEvents btnFileIn As Button
    Friend WithEvents rbSetNameNew As RadioButton
    Friend WithEvents rbSetNamePoznamka As RadioButton
    Friend WithEvents tpSelection_Manholes As TabPage
    Friend WithEvents rbSelectOutputDownstreamManholes As RadioButton
    Friend WithEvents rbSelectInputUpstreamManholes As RadioButton
    Friend WithEvents rbSetNameLongProf As RadioButton
    Friend WithEvents rbSaveSelectionUsek As RadioButton
    Friend WithEvents rbSaveSelectionUzel As RadioButton
    Friend WithEvents rbSaveSelectionPovodi As RadioButton
    Friend WithEvents rbSaveSelectionSewer As RadioButton
    Friend WithEvents rbSelectNodesConectedToCatchments As RadioButton
    Friend WithEvents rbSelectNodesConectedToSelectedLineFeatures As RadioButton
    Friend WithEvents rbSaveSelectionAll As RadioButton
    Friend WithEvents cbSelectNodesConectedToSelectedPipesWeirsPumps As ComboBox
    Friend WithEvents rbSelectInputUpstreamRoofManholes As RadioButton
    Friend WithEvents rbSelectNodeFloodedFromOutlet As RadioButton
    Friend WithEvents tpSelection_Pipes As TabPage
    Friend WithEvents tpSelection_Other As TabPage
    Friend WithEvents cbSelectNotConnectedFeatures_SubType As ComboBox
    Friend WithEvents cbSelectNotConnectedFeatures As ComboBox
    Friend WithEvents rbSelectNotConnectedFeatures As RadioButton
    Friend WithEvents lblSelectPipesForRiders_MinHeight As Label
    Friend WithEvents txtSelectPipesForRiders_MaxHeight As TextBox
    Friend WithEvents lblSelectPipesForRiders_MinDepth As Label
    Friend WithEvents txtSelectPipesForRiders_MinDepth As TextBox
    Friend WithEvents rbSelectPipesForRiders As RadioButton
    Friend WithEvents rbSelectPipesConectedToSelectedNodes As RadioButton
    Friend WithEvents rbSelectPipesConectedToCatchments As RadioButton
    Friend WithEvents rbSelectNodeInflowsConectedToSelectedNodes As RadioButton
    Friend WithEvents rbSelectWeirsOrificesPumpsConectedToSelectedNodes As RadioButton
    Friend WithEvents rbSelectCatchmentConectedToSelectedNodes As RadioButton
    Friend WithEvents rbSelectNodeDeadVolume As RadioButton
    Friend WithEvents lblSelectNodeDeadVolume_MinDepth As Label
    Friend WithEvents txtSelectNodeDeadVolume_MinDepth As TextBox
    Friend WithEvents rbSaveSelectionByUniqueValue As RadioButton
    Friend WithEvents cbSaveSelectionByUniqueValue_Columns As ComboBox
    Friend WithEvents cbSaveSelectionByUniqueValue_Tables As ComboBox
    Friend WithEvents rbSelectPipesFirstLineOfSewer As RadioButton
End Class
