' Implements the event handlers of a selection dialog and the routines that mark map features as
' selected for the manholes tab. Apply dispatches on the active tab page and then on the checked
' radio button, and each selection routine reports through sellaTiaService: status text, then
' StartProgress, ProgressValue per feature, EndProgress, a final status and Redraw. Selection is
' applied by setting Selected on IFeature objects taken from the service's feature tables, so
' results add to any selection already present. Several CheckedChanged and SelectedIndexChanged
' handlers keep dependent inputs enabled or filled only while their owning option is active.
' Exceptions are caught per routine and passed to GlobalWriteError with a tag naming the routine.
Imports sellaTia.TypeLib

Partial Friend Class sellaTiaObvebexSelection
    Inherits System.Windows.Forms.Form

#Region "Main form events"

    ''' <summary>
    ''' Only one branch runs per click: the selected tab page picks the group, and within it the
    ''' first checked radio button in this order wins. If no radio button in the group is checked,
    ''' nothing is selected, but the property grid is still refreshed.
    ''' </summary>
    Private Sub cmbApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbApply.Click
        Try
            If Me.tcTab.SelectedTab Is Me.tpSelection_Manholes Then
                If Me.rbSelectInputUpstreamManholes.Checked = True Then
                    SelectInputUpstreamManholes(False)
                ElseIf Me.rbSelectInputUpstreamRoofManholes.Checked = True Then
                    SelectInputUpstreamManholes(True)
                ElseIf Me.rbSelectOutputDownstreamManholes.Checked = True Then
                    SelectOutputDownstreamManholes()
                ElseIf Me.rbSelectNodesConectedToCatchments.Checked = True Then
                    SelectNodesConnectedToCatchment()
                ElseIf Me.rbSelectNodesConectedToSelectedLineFeatures.Checked Then
                    SelectNodesConectedToSelectedLinearFeatures()
                ElseIf Me.rbSelectNodeFloodedFromOutlet.Checked Then
                    SelectNodeFloodedFromOutlet()
                ElseIf Me.rbSelectNodeDeadVolume.Checked Then
                    SelectNodeDeadVolume()
                End If

            ElseIf Me.tcTab.SelectedTab Is Me.tpSelection_Pipes Then
                If Me.rbSelectPipesConectedToCatchments.Checked = True Then
                    SelectPipesConnectedToCatchment()
                ElseIf Me.rbSelectPipesConectedToSelectedNodes.Checked = True Then
                    SelectPipesConectedToSelectedNodes()
                ElseIf Me.rbSelectPipesForRiders.Checked = True Then
                    SelectPipesForRiders()
                ElseIf Me.rbSelectPipesFirstLineOfSewer.Checked = True Then
                    SelectPipesFirstLineOfSewer()
                End If

            ElseIf Me.tcTab.SelectedTab Is Me.tpSelection_Other Then
                If Me.rbSelectNotConnectedFeatures.Checked = True Then
                    ' Combo indexes 0 to 4 map to the five "not connected" routines; index -1 (no
                    ' item chosen) runs none of them.
                    Select Case Me.cbSelectNotConnectedFeatures.SelectedIndex
                        Case 0 : SelectNotConnectedManholes()
                        Case 1 : SelectNotConnectedPipes()
                        Case 2 : SelectNotConnectedCatchmentsToNodes()
                        Case 3 : SelectNotConnectedCatchmentsToPipes()
                        Case 4 : SelectNotConnectedNodeInflows()
                    End Select
                ElseIf Me.rbSelectWeirsOrificesPumpsConectedToSelectedNodes.Checked = True Then
                    SelectWeirsOrificesPumpsConectedToSelectedNodes()
                ElseIf Me.rbSelectCatchmentConectedToSelectedNodes.Checked = True Then
                    SelectCatchmentConectedToSelectedNodes()
                ElseIf Me.rbSelectNodeInflowsConectedToSelectedNodes.Checked = True Then
                    SelectNodeInflowsConectedToSelectedNodes()
                End If

            ElseIf Me.tcTab.SelectedTab Is Me.tpLoadSelection Then
                LoadSelection()
            ElseIf Me.tcTab.SelectedTab Is Me.tpSaveSelection Then
                SaveSelection()
            End If

            ' Runs after every dispatch branch, including load and save, so the property grid
            ' reflects the selection just changed.
            sellaTiaService.UpdatePropertyGrid()

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:cmbApply_Click", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Setting DialogResult before Close lets a caller that showed the form modally read Cancel
    ''' afterwards.
    ''' </summary>
    Private Sub cmbCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnFileIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFileIn.Click
        ' The list box is cleared before the result is checked, so a call that returns no files
        ' leaves the list empty rather than keeping the previous files.
        Dim list_to_add As List(Of String) = sellaTiaObvebexMain.ShowOpenFileDialogue(0, True)
        Me.lstFileIn.Items.Clear()
        If list_to_add.Count > 0 Then
            For item = 0 To list_to_add.Count - 1
                Me.lstFileIn.Items.Add(list_to_add(item))
            Next
            ' Only the first file's extension is tested, upper-cased so that ".lpf" and ".LPF"
            ' both match; a match ticks the naming check box and the long-profile naming option.
            If String.Equals(My.Computer.FileSystem.GetFileInfo(list_to_add(0)).Extension.ToUpper, ".LPF") Then
                Me.chkSetName.Checked = True
                Me.rbSetNameLongProf.Checked = True
            End If
        End If
    End Sub

    Private Sub btnFileOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFileOut.Click
        ' ListBox.SelectedItem returns the first selected item, so each pass removes one item and
        ' the loop ends once no item is selected, which also covers multi-selection.
        While Me.lstFileIn.SelectedItems.Count > 0
            Me.lstFileIn.Items.Remove(Me.lstFileIn.SelectedItem)
        End While
    End Sub

    ''' <summary>
    ''' Owner-draw handler for the file list; e.Index is -1 when there is no item to draw, which the
    ''' outer check skips.
    ''' </summary>
    Private Sub lstFileIn_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstFileIn.DrawItem
        If e.Index >= 0 Then
            Try
                e.DrawBackground()
                Dim r As RectangleF = CType(e.Bounds, RectangleF)
                ' Makes the ractangle slighly smaller 
                r.Inflate(-1.0F, -1.0F)
                ' Paint every other background in light gray 
                If e.Index Mod 2 <> 0 Then
                    ' Even indexes get light gray and odd indexes white, so the first row (index
                    ' 0) is gray.
                    e.Graphics.FillRectangle(Brushes.White, r)
                Else
                    e.Graphics.FillRectangle(Brushes.LightGray, r)
                End If
                ' Create the text to be displayed 
                Dim text As String = Me.lstFileIn.Items(e.Index).ToString
                If text.Length > 0 Then
                    ' Calculates the rectangle in which the text has to be put 
                    Dim rectText As SizeF
                    rectText = e.Graphics.MeasureString(text, Me.Font)
                    ' The text box is inset 5 pixels from the left and right edges and 2 pixels
                    ' from the top, and is exactly as tall as the measured text, so long paths are
                    ' trimmed rather than wrapped.
                    r = RectangleF.FromLTRB(e.Bounds.Left + 5, e.Bounds.Top + 2, e.Bounds.Right - 5, e.Bounds.Top + 2 + rectText.Height)
                    ' Defines a StringFormatObject in order to apply the EllipsisPath Trimming type 
                    Dim sf As New StringFormat()
                    ' EllipsisPath keeps the start and the end of the path, typically the file
                    ' name, and replaces the middle with an ellipsis when it does not fit.
                    sf.Trimming = StringTrimming.EllipsisPath
                    ' Draws the main text 
                    e.Graphics.DrawString(text, Me.Font, Brushes.Black, r, sf)
                    ' The StringFormat is disposed right after drawing because a new one is
                    ' created for every item.
                    sf.Dispose()
                End If
                ' If the ListBox has focus, draw a focus rectangle around the selected item. 
                If (e.State And DrawItemState.Focus) = DrawItemState.Focus OrElse (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                    ' The rectangle is drawn for selected items as well as the focused one, so a
                    ' selection stays outlined even when the list has no focus.
                    e.DrawFocusRectangle()
                End If
            Catch ex As Exception
                sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:lstFileIn_DrawItem", ex, "")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' These CheckedChanged handlers also fire when their radio button loses its check, so the
    ''' linked inputs are disabled as soon as another option in the group is chosen.
    ''' </summary>
    Private Sub rbSelectNodesConectedToSelectedLineFeatures_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbSelectNodesConectedToSelectedLineFeatures.CheckedChanged
        Me.cbSelectNodesConectedToSelectedPipesWeirsPumps.Enabled = rbSelectNodesConectedToSelectedLineFeatures.Checked
    End Sub

    Private Sub rbSelectNodeDeadVolume_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbSelectNodeDeadVolume.CheckedChanged
        Me.txtSelectNodeDeadVolume_MinDepth.Enabled = rbSelectNodeDeadVolume.Checked
    End Sub

    Private Sub rbSelectPipesForRiders_CheckedChanged_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbSelectPipesForRiders.CheckedChanged
        Me.txtSelectPipesForRiders_MinDepth.Enabled = Me.rbSelectPipesForRiders.Checked
        Me.txtSelectPipesForRiders_MaxHeight.Enabled = Me.rbSelectPipesForRiders.Checked
    End Sub

    Private Sub cbSelectNotConnectedFeatures_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbSelectNotConnectedFeatures.SelectedIndexChanged
        Dim table_name As String = String.Empty
        ' Indexes 2 and 3 both map to "povodi", so both catchment options show the same sub-type
        ' list; any other index leaves the name empty.
        Select Case cbSelectNotConnectedFeatures.SelectedIndex
            Case 0 : table_name = "k_uzel"
            Case 1 : table_name = "k_usek"
            Case 2 : table_name = "povodi"
            Case 3 : table_name = "povodi"
            Case 4 : table_name = "uzlovy_vtok"
        End Select

        If table_name.Length > 0 Then
            Dim TableSubType As String = String.Empty
            Dim binding_member As String = String.Empty
            Dim dispaly_member As String = String.Empty
            ' The service fills TableSubType, binding_member and dispaly_member by reference, and
            ' these three values drive the binding of the sub-type combo below.
            sellaTiaObvebexMain.sellaTiaService.GetRelationDefinitionForFeatureTableSubType(table_name, TableSubType, binding_member, dispaly_member)
            ' The DataSource is set before ValueMember and DisplayMember so that both member names
            ' are resolved against the bound DataTable.
            Me.cbSelectNotConnectedFeatures_SubType.DataSource = sellaTiaObvebexMain.sellaTiaService.Table(TableSubType).DataTable
            Me.cbSelectNotConnectedFeatures_SubType.ValueMember = binding_member
            Me.cbSelectNotConnectedFeatures_SubType.DisplayMember = dispaly_member
            ' Preselects the first sub-type only when the bound table has rows, because setting
            ' SelectedIndex to 0 on an empty combo would throw.
            If Me.cbSelectNotConnectedFeatures_SubType.Items.Count > 0 Then Me.cbSelectNotConnectedFeatures_SubType.SelectedIndex = 0
        Else
            ' The DataSource must be released before Items.Clear, because a data-bound combo box
            ' does not allow its Items collection to be changed.
            Me.cbSelectNotConnectedFeatures_SubType.DataSource = Nothing
            Me.cbSelectNotConnectedFeatures_SubType.Items.Clear()
        End If

    End Sub

    Private Sub rbSelectNotConnectedFeatures_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSelectNotConnectedFeatures.CheckedChanged
        Me.cbSelectNotConnectedFeatures.Enabled = Me.rbSelectNotConnectedFeatures.Checked
        Me.cbSelectNotConnectedFeatures_SubType.Enabled = Me.rbSelectNotConnectedFeatures.Checked
    End Sub

    Private Sub cbSaveSelectionByUniqueValue_Tables_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSaveSelectionByUniqueValue_Tables.SelectedIndexChanged
        Dim table_name As String = String.Empty
        Select Case Me.cbSaveSelectionByUniqueValue_Tables.SelectedIndex
            Case 0 : table_name = "k_uzel"
            Case 1 : table_name = "k_usek"
            Case 2 : table_name = "povodi"
        End Select

        ' Columns are cleared first so that switching tables replaces the list instead of
        ' appending to it; an index outside 0 to 2 leaves it empty.
        Me.cbSaveSelectionByUniqueValue_Columns.Items.Clear()
        If table_name.Length > 0 Then
            ' Each attribute name returned for the chosen table becomes one entry of the column
            ' combo, in the order the service returns them.
            Dim attribute_list As List(Of String) = sellaTiaObvebexMain.sellaTiaService.GetListOfTableAttributes(table_name, False)
            For item = 0 To attribute_list.Count - 1
                Me.cbSaveSelectionByUniqueValue_Columns.Items.Add(attribute_list(item))
            Next
            If Me.cbSaveSelectionByUniqueValue_Columns.Items.Count > 0 Then Me.cbSaveSelectionByUniqueValue_Columns.SelectedIndex = 0
        End If

    End Sub

    Private Sub rbSaveSelectionByUniqueValue_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSaveSelectionByUniqueValue.CheckedChanged
        Me.cbSaveSelectionByUniqueValue_Tables.Enabled = Me.rbSaveSelectionByUniqueValue.Checked
        Me.cbSaveSelectionByUniqueValue_Columns.Enabled = Me.rbSaveSelectionByUniqueValue.Checked
    End Sub

#End Region

#Region "Selection of manholes"

    ''' <summary>
    ''' The flag is passed straight through to the finder as its first argument; Apply passes True
    ''' only for the roof-manhole option.
    ''' </summary>
    Private Sub SelectInputUpstreamManholes(Optional ByVal IsWatershedDividingNode As Boolean = False)
        Try
            sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selecting_manholes"))
            sellaTiaService.StartProgress()

            ' Progress is computed as CInt(100 * index / count); for 4 nodes it reports 0, 25, 50
            ' and 75, never reaching 100 inside the loop, and EndProgress closes the bar.
            Dim Nodes = unEdObvebexFindSelect.GetInputUpstreamNodes_AsListOfIFeature(IsWatershedDividingNode, True)
            If Nodes IsNot Nothing AndAlso Nodes.Count > 0 Then
                Dim max As Integer = Nodes.Count - 1
                Dim val As Integer = 0
                sellaTiaService.ProgressValue(val)
                For index = 0 To max
                    val = CInt(100 * index / (max + 1))
                    sellaTiaService.ProgressValue(val)
                    Nodes(index).Selected = True
                Next
            End If

            sellaTiaService.EndProgress()
            sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"))
            sellaTiaService.Redraw()

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SelectInputUpstreamManholes", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the upstream routine, but the finder is called only with True and has no
    ''' first flag argument.
    ''' </summary>
    Private Sub SelectOutputDownstreamManholes()
        Try
            sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selecting_manholes"))
            sellaTiaService.StartProgress()

            Dim Nodes = unEdObvebexFindSelect.GetOutputDownstreamNodes_AsListOfIFeature(True)
            If Nodes.Count > 0 Then
                Dim max As Integer = Nodes.Count - 1
                Dim val As Integer = 0
                sellaTiaService.ProgressValue(val)
                For index = 0 To max
                    val = CInt(100 * index / (max + 1))
                    sellaTiaService.ProgressValue(val)
                    Nodes(index).Selected = True
                Next
            End If

            sellaTiaService.EndProgress()
            sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"))
            sellaTiaService.Redraw()

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SelectOutputDownstreamManholes", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Selects enabled "k_uzel" features that are the target of at least one enabled "povodi"
    ''' connection, optionally limited to selected "povodi" features.
    ''' </summary>
    Private Sub SelectNodesConnectedToCatchment()
        Try
            sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selecting_manholes_connected_to_catchm"))
            sellaTiaService.StartProgress()

            Dim only_selected_catchment As Boolean = False
            ' Answering Yes restricts the search to catchments that are already selected; No uses
            ' every enabled catchment.
            If MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_for_selected_catchm_only"), sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                only_selected_catchment = True
            End If

            Dim nodes_table As IFeatureTable = sellaTiaService.Table("k_uzel")
            Dim catchm_table As IFeatureTable = sellaTiaService.Table("povodi")
            Dim nodes_id_list As IEnumerable(Of String) = From s In nodes_table.Features Where s.Enabled Select s.sellaTiaID
            Dim catchm_id_list As IEnumerable(Of String) = Nothing
            If only_selected_catchment Then
                ' A catchment contributes only when its ToConnection exists, points at the
                ' "k_uzel" table and carries a non-empty FeatureID, so connections to other tables
                ' are ignored here.
                catchm_id_list = From s In catchm_table.Features Where s.Enabled AndAlso s.Selected AndAlso s.ToConnection IsNot Nothing AndAlso String.Equals(s.ToConnection.FeatureTable, "k_uzel") AndAlso s.ToConnection.FeatureID.Length > 0 Select s.ToConnection.FeatureID
            Else
                catchm_id_list = From s In catchm_table.Features Where s.Enabled AndAlso s.ToConnection IsNot Nothing AndAlso String.Equals(s.ToConnection.FeatureTable, "k_uzel") AndAlso s.ToConnection.FeatureID.Length > 0 Select s.ToConnection.FeatureID
            End If
            ' Intersect keeps each node ID once, in the node table's order; for example nodes A,
            ' B, C with catchments pointing at C, A, A yields A and C.
            nodes_id_list = nodes_id_list.Intersect(catchm_id_list.Distinct)
            If nodes_id_list.Count > 0 Then
                Dim max As Integer = nodes_id_list.Count - 1
                Dim val As Integer = 0
                sellaTiaService.ProgressValue(val)
                For index = 0 To max
                    val = CInt(100 * index / (max + 1))
                    sellaTiaService.ProgressValue(val)
                    ' The node is looked up by ID in the same table that supplied the ID list, so
                    ' every ID in the intersection resolves to a feature of that table.
                    nodes_table.Feature(nodes_id_list(index)).Selected = True
                Next
            End If
            ' The table whose features were just marked is written back to the service under the
            ' same name.
            sellaTiaService.Table("k_uzel") = nodes_table

            sellaTiaService.EndProgress()
            sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"))
            sellaTiaService.Redraw()

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SelectNodesConnectedToCatchment", ex, "")
        End Try
    End Sub

    Private Sub SelectNodesConectedToSelectedLinearFeatures()
        Try
            ' The combo index decides which end of each selected link is used: 0 both ends, 1
            ' upstream only, 2 downstream only; with no item chosen (-1) the routine does nothing
            ' and shows no status.
            Dim index As Integer = Me.cbSelectNodesConectedToSelectedPipesWeirsPumps.SelectedIndex
            If index > -1 Then
                sellaTiaService.StartProgress()
                sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selecting_manholes_connected_to_selected_pipes"))
                sellaTiaService.ProgressValue(0)
                ' The four link tables are processed in sequence, each restarting the progress bar
                ' at 0, and their results add up on the node table.
                SelectNodesConectedToSelectedPolylineFeature("k_usek", index)
                sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selecting_manholes_connected_to_selected_orifices"))
                sellaTiaService.ProgressValue(0)
                SelectNodesConectedToSelectedPolylineFeature("k_otvor", index)
                sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selecting_manholes_connected_to_selected_overflows"))
                sellaTiaService.ProgressValue(0)
                SelectNodesConectedToSelectedPolylineFeature("k_preliv", index)
                sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selecting_manholes_connected_to_selected_pumps"))
                sellaTiaService.ProgressValue(0)
                SelectNodesConectedToSelectedPolylineFeature("k_cerpadlo", index)

                sellaTiaService.EndProgress()
                sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"))
                sellaTiaService.Redraw()
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SelectNodesConectedToSelectedLinearFeatures", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' For every enabled, selected feature of table_name, selects its upstream and/or downstream
    ''' node as chosen by what_to_select; values other than 0, 1 or 2 loop without selecting
    ''' anything.
    ''' </summary>
    Private Sub SelectNodesConectedToSelectedPolylineFeature(ByVal table_name As String, ByVal what_to_select As Integer)
        Try
            Dim table As IFeatureTable = sellaTiaService.Table(table_name)
            ' The filter reads Selected on the link table, not on nodes, so marking nodes inside
            ' the loop does not change which links are visited.
            Dim id_list As IEnumerable(Of String) = From s In table.Features Where s.Enabled AndAlso s.Selected Select s.sellaTiaID
            If id_list.Count > 0 Then
                Dim max As Integer = id_list.Count - 1
                Dim val As Integer = 0
                sellaTiaService.ProgressValue(val)
                Dim node As IFeature
                For index = 0 To max
                    val = CInt(100 * index / (max + 1))
                    sellaTiaService.ProgressValue(val)
                    If what_to_select = 0 OrElse what_to_select = 1 Then
                        node = sellaTiaObvebexAttributes.GetPipeUpstreamNode(table.Feature(id_list(index)))
                        ' A link for which the lookup returns Nothing is skipped, so links lacking
                        ' a resolvable end node add nothing.
                        If node IsNot Nothing Then node.Selected = True
                    End If
                    If what_to_select = 0 OrElse what_to_select = 2 Then
                        node = sellaTiaObvebexAttributes.GetPipeDownstreamNode(table.Feature(id_list(index)))
                        If node IsNot Nothing Then node.Selected = True
                    End If
                Next
            End If
            ' Redraws after each table, so the caller's sequence of four tables refreshes the view
            ' four times before its own final Redraw.
            sellaTiaService.Redraw()
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SelectNodesConectedToSelectedPolylineFeature", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Starts from enabled "k_uzel" features whose SUB_TYPE is 300 to 399 inclusive and selects the
    ''' upstream nodes whose terrain lies below that start node's maximum water level.
    ''' </summary>
    Private Sub SelectNodeFloodedFromOutlet()
        Try
            sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selecting_nodes_flooded_from_outlets"))
            sellaTiaService.StartProgress()

            Dim nodes_with_outlets As List(Of IFeature) = sellaTiaService.Table("k_uzel").SelectFeatures("ENABLED=True AND SUB_TYPE>299 AND SUB_TYPE<400")
            If nodes_with_outlets.Count > 0 Then
                Dim dHmax As Double = 0.0
                Dim max As Integer = nodes_with_outlets.Count - 1
                Dim val As Integer = 0
                sellaTiaService.ProgressValue(val)
                For index = 0 To max
                    val = CInt(100 * index / (max + 1))
                    sellaTiaService.ProgressValue(val)
                    dHmax = sellaTiaObvebexAttributes.GetNodeMaxWaterLevel(nodes_with_outlets(index))
                    ' A maximum level equal to Integer.MaxValue is taken as "no value", and such a
                    ' start node is neither traced nor selected.
                    If dHmax <> Integer.MaxValue Then
                        ' Each start node is traced with its own level, so nodes reached from
                        ' several starts are selected if any of those levels exceeds their
                        ' terrain.
                        SelectNodeFloodedFromOutlet_TraceUpstream(nodes_with_outlets(index), dHmax)
                    End If
                Next
            End If

            sellaTiaService.EndProgress()
            sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"))
            sellaTiaService.Redraw()

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SelectNodeFloodedFromOutlet", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Recursive step: the node is selected when dHmax is strictly above its terrain level; for
    ''' dHmax 245.3, terrain 244.8 selects it and continues upward, while terrain 245.3 stops the
    ''' trace at this node.
    ''' </summary>
    Private Sub SelectNodeFloodedFromOutlet_TraceUpstream(ByVal uzel As IFeature, ByVal dHmax As Double)
        Try
            Dim ugl As Double = sellaTiaObvebexAttributes.GetNodeTerrainLevel(uzel)
            ' Integer.MaxValue is treated as "no terrain level", so such
            ' nodes are neither selected nor traced past.
            If ugl <> Integer.MaxValue AndAlso dHmax > ugl Then
                uzel.Selected = True
                ' Tracing moves up only through the node selected just above; a node that is not
                ' flooded ends its branch, so nodes beyond a higher node are not reached even if
                ' they lie lower.
                Dim next_list As List(Of IFeature) = sellaTiaService.GetListOfNextUpstreamFeatures(uzel)
                If next_list IsNot Nothing AndAlso next_list.Count > 0 Then
                    Dim next2_list As List(Of IFeature) = Nothing
                    For item = 0 To next_list.Count - 1
                        ' Only upstream features from the "k_usek" table are followed, and from
                        ' them only "k_uzel" features recurse, so links held in other tables do
                        ' not carry the trace.
                        If String.Equals(next_list(item).Parent.Name, "k_usek") Then
                            next2_list = sellaTiaService.GetListOfNextUpstreamFeatures(next_list(item))
                            If next2_list IsNot Nothing AndAlso next2_list.Count > 0 Then
                                For item2 = 0 To next2_list.Count - 1
                                    If String.Equals(next2_list(item2).Parent.Name, "k_uzel") Then
                                        ' Each recursive call catches its own exceptions, so an
                                        ' error in one upstream branch is logged and the remaining
                                        ' sibling branches are still traced.
                                        SelectNodeFloodedFromOutlet_TraceUpstream(next2_list(item2), dHmax)
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaFeatures:TraceAndSelectUpstream", ex, "")
        End Try
    End Sub

#End Region

End Class
