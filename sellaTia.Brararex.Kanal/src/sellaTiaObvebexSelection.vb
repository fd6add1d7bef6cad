' Sets up a selection dialog whose option controls start disabled and whose drop-down lists are
' filled with localized entries. Load runs first: it passes the form to UpdateLanguageOfForm, then
' disables eight controls. Shown runs later, when the form is first displayed, and fills three
' combo boxes in a fixed order, preselecting the first entry of each.
Partial Friend Class sellaTiaObvebexSelection
    Inherits System.Windows.Forms.Form

    Private WithEvents chkbSelectNotConnectedFeatures As System.Windows.Forms.CheckBox

    Private Sub sellaTiaObvebexSelection_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Call UpdateLanguageOfForm(Me)

        ' These controls start disabled, and nothing in this file enables them again.
        Me.cbSelectNodesConectedToSelectedPipesWeirsPumps.Enabled = False
        Me.txtSelectNodeDeadVolume_MinDepth.Enabled = False
        Me.txtSelectPipesForRiders_MinDepth.Enabled = False
        Me.txtSelectPipesForRiders_MaxHeight.Enabled = False
        Me.cbSelectNotConnectedFeatures.Enabled = False
        Me.cbSelectNotConnectedFeatures_SubType.Enabled = False
        Me.cbSaveSelectionByUniqueValue_Tables.Enabled = False
        Me.cbSaveSelectionByUniqueValue_Columns.Enabled = False
    End Sub

    ''' <summary>
    ''' Each list is cleared before it is filled, so it holds exactly the keys added below, in that
    ''' order.
    ''' </summary>
    Private Sub sellaTiaObvebexSelection_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        With Me.cbSelectNotConnectedFeatures.Items
            .Clear()
            .Add(UpdateLanguageOfTextItem("select_manholes"))
            .Add(UpdateLanguageOfTextItem("select_pipes"))
            .Add(UpdateLanguageOfTextItem("select_catchments_to_manhole"))
            .Add(UpdateLanguageOfTextItem("select_catchments_to_pipes"))
            .Add(UpdateLanguageOfTextItem("select_node_inflow"))
        End With
        ' SelectedIndex is set only after the entries are added, because index 0 on an empty list
        ' would throw; here index 0 is the "select_manholes" entry.
        Me.cbSelectNotConnectedFeatures.SelectedIndex = 0

        With Me.cbSelectNodesConectedToSelectedPipesWeirsPumps.Items
            .Clear()
            .Add(UpdateLanguageOfTextItem("select_all"))
            .Add(UpdateLanguageOfTextItem("select_upstream"))
            .Add(UpdateLanguageOfTextItem("select_downstream"))
        End With
        Me.cbSelectNodesConectedToSelectedPipesWeirsPumps.SelectedIndex = 0

        With Me.cbSaveSelectionByUniqueValue_Tables.Items
            .Clear()
            .Add(UpdateLanguageOfTextItem("select_manholes"))
            .Add(UpdateLanguageOfTextItem("select_pipes"))
            .Add(UpdateLanguageOfTextItem("select_catchments"))
        End With
        ' Indexes 0 and 1 here use the same "select_manholes" and "select_pipes" keys as the first
        ' list, but index 2 is "select_catchments".
        Me.cbSaveSelectionByUniqueValue_Tables.SelectedIndex = 0

    End Sub
End Class
