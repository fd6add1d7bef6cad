' Implements the form's selection commands: each routine gets features from one table of the
' service, or from a helper list, tests each against a network rule and marks matches by setting
' Selected to True. Every routine runs the same sequence: status text, StartProgress, a loop that
' reports percentage progress, EndProgress, a finished status and Redraw, all inside a Try whose
' Catch passes the exception to GlobalWriteError. Selection only ever adds: nothing here sets
' Selected to False, so results pile up on top of whatever was already selected. Thresholds and
' subtype filters are read from the form's controls each time a routine runs.
Imports sellaTia.TypeLib

Partial Class sellaTiaObvebexSelection
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Selects enabled nodes that sit lower than all of their usable neighbours. A node qualifies
    ''' only if it has at least one pipe leading in and one leading out, and its terrain level is
    ''' not Integer.MaxValue. Each neighbour must then be higher than the node by at least the
    ''' minimum depth from the text box. Neighbours are the upstream node of each incoming pipe and
    ''' the downstream node of each outgoing pipe. A neighbour whose level is Integer.MaxValue is
    ''' skipped rather than failing the node.
    ''' </summary>
    Private Sub SelectNodeDeadVolume()
        Try
            Dim IsFlooded As Boolean
            Dim NodeLevel As Double
            Dim PipesDownstream, PipesUpstream As List(Of IFeature)
            Dim OtherNodeLevel As Double
            Dim LevelConstraint As Single
            ' The status is shown and progress started before anything is read, so the user sees
            ' activity even when the table yields no nodes.
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selecting_nodes_dead_volume"))
            sellaTiaObvebexMain.sellaTiaService.StartProgress()
            Dim NodeTable As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel")
            Dim Nodes As List(Of IFeature) = NodeTable.SelectFeatures("ENABLED=True")
            If Nodes.Count > 0 Then
                PipesDownstream = Nothing
                PipesUpstream = Nothing
                OtherNodeLevel = 0
                NodeLevel = 0
                Dim ID As Integer
                ' LastID is Count - 1, so LastID + 1 in the progress formula is the item count and
                ' the division is never by zero inside the loop.
                Dim LastID As Integer = Nodes.Count - 1
                Dim ProgressValue As Integer = 0
                IsFlooded = False
                ' Unparsable input falls back to 0 and is written back to the text box, so the
                ' user sees the threshold actually used. With 0, any strictly higher neighbour
                ' passes.
                If Not Single.TryParse(sellaTiaObvebexMain.StringToNumber(txtSelectNodeDeadVolume_MinDepth.Text), LevelConstraint) Then
                    LevelConstraint = 0
                    txtSelectNodeDeadVolume_MinDepth.Text = LevelConstraint.ToString
                End If
                sellaTiaObvebexMain.sellaTiaService.ProgressValue(ProgressValue)
                For ID = 0 To LastID
                    ' Percentage of items already processed: for 4 nodes this gives 0, 25, 50 and
                    ' 75. CInt rounds, so 3 items give 0, 33 and 67. The loop never reports 100;
                    ' EndProgress closes the bar.
                    ProgressValue = CInt((100.0R * ID) / (LastID + 1))
                    sellaTiaObvebexMain.sellaTiaService.ProgressValue(ProgressValue)
                    NodeLevel = sellaTiaObvebexAttributes.GetNodeTerrainLevel(Nodes(ID))
                    PipesUpstream = unEdObvebexFindSelect.GetNodeConnectedPipesLeadingIn(Nodes(ID))
                    PipesDownstream = unEdObvebexFindSelect.GetNodeConnectedPipesLeadingOut(Nodes(ID))
                    ' Nodes with no inflow or no outflow, or an unusable own level, are never
                    ' selected. Their IsFlooded value is not consulted because the selection step
                    ' below is nested inside this If.
                    If Not (PipesUpstream Is Nothing) AndAlso PipesUpstream.Count > 0 AndAlso
                        Not (PipesDownstream Is Nothing) AndAlso PipesDownstream.Count > 0 AndAlso
                        NodeLevel <> Integer.MaxValue Then
                        ' Starts optimistic and is cleared on the first neighbour that fails. If
                        ' every neighbour has an unusable level, the flag stays True and the node
                        ' is selected.
                        IsFlooded = True
                        For OtherID = 0 To PipesUpstream.Count - 1
                            OtherNodeLevel = sellaTiaObvebexAttributes.GetNodeTerrainLevel(sellaTiaObvebexAttributes.GetPipeUpstreamNode(PipesUpstream(OtherID)))
                            If OtherNodeLevel <> Integer.MaxValue Then
                                ' Worked example with a threshold of 0.5 and a node at 100.0: a
                                ' neighbour at 100.8 gives a difference of 0.8, 0.5 > 0.8 is
                                ' False, so the neighbour passes. A neighbour at 100.3 gives 0.3
                                ' and fails. A neighbour at exactly 100.0 is not higher and fails
                                ' in the Else branch.
                                If OtherNodeLevel > NodeLevel Then
                                    If Not (LevelConstraint > OtherNodeLevel - NodeLevel) Then
                                        'OK
                                    Else
                                        IsFlooded = False
                                        Exit For
                                    End If
                                Else
                                    IsFlooded = False
                                    Exit For
                                End If
                            End If
                        Next
                        ' Downstream neighbours are checked only when all upstream ones passed,
                        ' saving lookups for nodes already ruled out. The test is identical, so a
                        ' node must clear the threshold on both sides.
                        If IsFlooded Then
                            For OtherID = 0 To PipesDownstream.Count - 1
                                OtherNodeLevel = sellaTiaObvebexAttributes.GetNodeTerrainLevel(sellaTiaObvebexAttributes.GetPipeDownstreamNode(PipesDownstream(OtherID)))
                                If OtherNodeLevel <> Integer.MaxValue Then
                                    If OtherNodeLevel > NodeLevel Then
                                        If Not (LevelConstraint > OtherNodeLevel - NodeLevel) Then
                                            'OK
                                        Else
                                            IsFlooded = False
                                            Exit For
                                        End If
                                    Else
                                        IsFlooded = False
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                        If IsFlooded Then
                            Nodes(ID).Selected = True
                        End If
                    End If
                Next
            End If
            ' EndProgress, the finished status and Redraw sit inside the Try, so an exception
            ' jumps straight to the Catch and skips them.
            sellaTiaObvebexMain.sellaTiaService.EndProgress()
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"))
            sellaTiaObvebexMain.sellaTiaService.Redraw()
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexSelection:SelectNodeFloodedFromOutlet", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Selects enabled pipes that carry a catchment reference, either all of them or only those
    ''' whose catchment is currently selected, as the user answers in a Yes/No prompt.
    ''' </summary>
    Private Sub SelectPipesConnectedToCatchment()
        Try
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selecting_pipes_connected_to_catchm"))
            sellaTiaObvebexMain.sellaTiaService.StartProgress()
            Dim OnlySelectedCatchments As Boolean = False
            Dim Prompt As String = sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_for_selected_catchm_only")
            ' The dialog is shown after StartProgress, so the progress indicator is already
            ' running while the user decides. Answering No, or closing the box, keeps
            ' OnlySelectedCatchments False and selects every pipe with a catchment.
            Dim Result As DialogResult = MessageBox.Show(Prompt, sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If Result = Windows.Forms.DialogResult.Yes Then
                OnlySelectedCatchments = True
            End If
            Dim PipeTable As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_usek")
            Dim CatchmentTable As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("povodi")
            Dim Catchment As IFeature = Nothing
            ' The filter already drops pipes with a null c_povodi. The per-pipe length check below
            ' also skips those whose catchment value comes back empty.
            Dim Pipes As List(Of IFeature) = PipeTable.SelectFeatures("ENABLED=True AND (not c_povodi is null)")
            If Not (Pipes Is Nothing) AndAlso Pipes.Count > 0 Then
                Dim ID As Integer
                Dim LastID As Integer = Pipes.Count - 1
                Dim ProgressValue As Integer = 0
                sellaTiaObvebexMain.sellaTiaService.ProgressValue(ProgressValue)
                For ID = 0 To LastID
                    ProgressValue = CInt((100.0R * ID) / (LastID + 1))
                    sellaTiaObvebexMain.sellaTiaService.ProgressValue(ProgressValue)
                    ' Prompt is reused here to hold the catchment identifier returned for the
                    ' pipe, not a message text.
                    Prompt = sellaTiaObvebexAttributes.GetPipeConnectedCatchment(Pipes(ID))
                    If Prompt.Length > 0 Then
                        If OnlySelectedCatchments Then
                            ' The identifier is looked up in the catchment table. If no catchment
                            ' matches, the Nothing check leaves the pipe unselected in this mode,
                            ' whereas the all-catchments branch would select it.
                            Catchment = CatchmentTable.Feature(Prompt)
                            If Catchment IsNot Nothing AndAlso Catchment.Selected Then
                                Pipes(ID).Selected = True
                            End If
                        Else
                            Pipes(ID).Selected = True
                        End If
                    End If
                Next
            End If
            sellaTiaObvebexMain.sellaTiaService.EndProgress()
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"))
            sellaTiaObvebexMain.sellaTiaService.Redraw()
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexSelection:SelectPipesConnectedToCatchment", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Adds to the selection every pipe leading into or out of each enabled, selected node.
    ''' </summary>
    Private Sub SelectPipesConectedToSelectedNodes()
        Try
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selecting_pipes_connected_to_selected_manholes"))
            sellaTiaObvebexMain.sellaTiaService.StartProgress()

            Dim NodeTable As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel")
            ' The query is deferred: Count and each indexed NodeIDs(ID) walk NodeTable.Features
            ' again. The results stay consistent because the loop changes only pipe selection,
            ' which this node filter does not read.
            Dim NodeIDs As IEnumerable(Of String) = (From s As IFeature In NodeTable.Features Where s.Enabled AndAlso s.Selected Select s.sellaTiaID)
            If NodeIDs.Count > 0 Then
                Dim Pipes As List(Of IFeature)
                Dim ID As Integer
                Dim LastID As Integer = NodeIDs.Count - 1
                Dim ProgressValue As Integer = 0
                sellaTiaObvebexMain.sellaTiaService.ProgressValue(ProgressValue)
                For ID = 0 To LastID
                    ProgressValue = CInt((100.0R * ID) / (LastID + 1))
                    sellaTiaObvebexMain.sellaTiaService.ProgressValue(ProgressValue)
                    ' Each identifier is resolved back to its feature through the table before the
                    ' connected pipes are asked for. The same lookup is repeated below for the
                    ' outgoing pipes.
                    Pipes = unEdObvebexFindSelect.GetNodeConnectedPipesLeadingIn(NodeTable.Feature(NodeIDs(ID)))
                    If Not (Pipes Is Nothing) AndAlso Pipes.Count > 0 Then
                        For PipeID = 0 To Pipes.Count - 1
                            ' Pipes already selected, for example ones shared by two selected
                            ' nodes, are left untouched rather than set again.
                            If Not Pipes(PipeID).Selected Then
                                Pipes(PipeID).Selected = True
                            End If
                        Next
                    End If
                    Pipes = unEdObvebexFindSelect.GetNodeConnectedPipesLeadingOut(NodeTable.Feature(NodeIDs(ID)))
                    If Not (Pipes Is Nothing) AndAlso Pipes.Count > 0 Then
                        For PipeID = 0 To Pipes.Count - 1
                            If Not Pipes(PipeID).Selected Then
                                Pipes(PipeID).Selected = True
                            End If
                        Next
                    End If
                Next
            End If
            sellaTiaObvebexMain.sellaTiaService.EndProgress()
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"))
            sellaTiaObvebexMain.sellaTiaService.Redraw()
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexSelection:SelectPipesConectedToSelectedNodes", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Selects enabled pipes of net type 1 or 3 whose profile height and depth both reach the
    ''' thresholds in the two text boxes.
    ''' </summary>
    Private Sub SelectPipesForRiders()
        Try
            Dim DepthConstraint, HeightConstraint As Single
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selecting_pipes_for_riders"))
            sellaTiaObvebexMain.sellaTiaService.StartProgress()
            Dim PipeTable As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_usek")
            Dim Pipes As List(Of IFeature) = PipeTable.SelectFeatures("ENABLED=True")
            If Not (Pipes Is Nothing) AndAlso Pipes.Count > 0 Then
                ' A bad depth entry falls back to 3 and a bad height entry to 0.5. Each default is
                ' written back to its text box so the form shows the value used.
                If Not Single.TryParse(sellaTiaObvebexMain.StringToNumber(txtSelectPipesForRiders_MinDepth.Text), DepthConstraint) Then
                    DepthConstraint = 3
                    txtSelectPipesForRiders_MinDepth.Text = DepthConstraint.ToString
                End If
                If Not Single.TryParse(sellaTiaObvebexMain.StringToNumber(txtSelectPipesForRiders_MaxHeight.Text), HeightConstraint) Then
                    HeightConstraint = 0.5F
                    txtSelectPipesForRiders_MaxHeight.Text = HeightConstraint.ToString
                End If
                Dim ID As Integer
                Dim LastID As Integer = Pipes.Count - 1
                Dim ProgressValue As Integer = 0
                Dim NetType As Integer = 0
                sellaTiaObvebexMain.sellaTiaService.ProgressValue(ProgressValue)
                For ID = 0 To LastID
                    ProgressValue = CInt((100.0R * ID) / (LastID + 1))
                    sellaTiaObvebexMain.sellaTiaService.ProgressValue(ProgressValue)
                    NetType = sellaTiaObvebexAttributes.GetPipeNetType(Pipes(ID))
                    ' Pipes of any other net type are never selected, whatever their size or
                    ' depth.
                    If NetType = 1 OrElse NetType = 3 Then
                        ' Both values act as lower bounds, including the one read from the
                        ' MaxHeight box. With the defaults, a pipe with height 0.6 and depth 3.2
                        ' is selected, while one with height 0.4 and depth 5 is not. AndAlso skips
                        ' the depth call when the height already fails.
                        If (sellaTiaObvebexAttributes.GetPipeProfileHeight(Pipes(ID)) >= HeightConstraint) AndAlso (sellaTiaObvebexAttributes.GetPipeDepth(Pipes(ID), Integer.MaxValue) >= DepthConstraint) Then
                            Pipes(ID).Selected = True
                        End If
                    End If
                Next
            End If
            sellaTiaObvebexMain.sellaTiaService.EndProgress()
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"))
            sellaTiaObvebexMain.sellaTiaService.Redraw()
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexSelection:SelectPipesForRiders", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Selects one line feature per enabled sewer of the c_stoka table: for each sewer it asks for
    ''' that sewer's line features, in the order the helper returns them, and selects the first.
    ''' </summary>
    Private Sub SelectPipesFirstLineOfSewer()
        Try
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selecting_first_pipes_of_sewers"))
            sellaTiaObvebexMain.sellaTiaService.StartProgress()
            Dim TableNames As List(Of String)
            Dim FeatureCollection As List(Of IFeature)
            Dim SewerTable As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("c_stoka")
            ' Rows are read straight from the underlying DataTable, taking enabled sewers sorted
            ' by nazev ascending. The loop below does not update the progress value, so only start
            ' and end are reported.
            Dim Rows() As DataRow = SewerTable.DataTable.Select("ENABLED=True", "nazev asc")
            If Not (Rows Is Nothing) AndAlso Rows.Length > 0 Then
                TableNames = unEdObvebexFindSelect.GetListOfLineSystemFeatureTableNames("kanal")
                FeatureCollection = Nothing
                For ID = 0 To Rows.Length - 1
                    ' Single quotes in the sewer name are doubled so the name stays a valid string
                    ' literal inside the filter expression. For example, a name containing O'Brien
                    ' becomes O''Brien in the query.
                    FeatureCollection = sellaTiaObvebexLongitudinalSection.GetLineFeaturesByQueryInTheRightOrder(TableNames, String.Format("ENABLED=True and c_stoka='{0}'", Rows(ID)("nazev").ToString.Replace("'", "''")))
                    If Not (FeatureCollection Is Nothing) AndAlso FeatureCollection.Count > 0 Then
                        ' Which feature counts as first is decided entirely by the helper's
                        ' ordering. A sewer with no matching enabled lines selects nothing.
                        FeatureCollection(0).Selected = True
                    End If
                Next
            End If
            sellaTiaObvebexMain.sellaTiaService.EndProgress()
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"))
            sellaTiaObvebexMain.sellaTiaService.Redraw()
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexSelection:SelectPipesFirstLineOfSewer", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Selects the nodes returned by GetListOfNotConnectedNodes. They can be narrowed to one
    ''' subtype when the check box is ticked and a subtype is chosen in the combo box.
    ''' </summary>
    Private Sub SelectNotConnectedManholes()
        Try
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selecting_not_connected_manholes"))
            sellaTiaObvebexMain.sellaTiaService.StartProgress()
            Dim Nodes As List(Of IFeature) = unEdObvebexFindSelect.GetListOfNotConnectedNodes(True)
            If Not (Nodes Is Nothing) AndAlso Nodes.Count > 0 Then
                Dim ID As Integer
                Dim LastID As Integer = Nodes.Count - 1
                Dim ProgressValue As Integer = 0
                ' -100 marks the case where no subtype was chosen. It is never compared, because
                ' the subtype test below also requires a chosen item. CInt on SelectedValue
                ' requires the combo box value to convert to an integer, or the Catch logs the
                ' error and nothing more is selected.
                Dim SubType As Integer = -100
                If Me.cbSelectNotConnectedFeatures_SubType.SelectedIndex > -1 Then
                    SubType = CInt(Me.cbSelectNotConnectedFeatures_SubType.SelectedValue)
                End If
                sellaTiaObvebexMain.sellaTiaService.ProgressValue(ProgressValue)
                For ID = 0 To LastID
                    ProgressValue = CInt((100.0R * ID) / (LastID + 1))
                    sellaTiaObvebexMain.sellaTiaService.ProgressValue(ProgressValue)
                    ' The controls are reread on every pass, but they do not change during the
                    ' loop, so each node sees the same filter decision. With the box unchecked, or
                    ' no subtype chosen, every listed node is selected.
                    If Me.chkbSelectNotConnectedFeatures.Checked AndAlso Me.cbSelectNotConnectedFeatures_SubType.SelectedIndex > -1 Then
                        If Nodes(ID).SubType = SubType Then
                            Nodes(ID).Selected = True
                        End If
                    Else
                        Nodes(ID).Selected = True
                    End If
                Next
            End If
            sellaTiaObvebexMain.sellaTiaService.EndProgress()
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"))
            sellaTiaObvebexMain.sellaTiaService.Redraw()
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexSelection:SelectNotConnectedManholes", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Selects enabled pipes where either end is unconnected, meaning the from or to connection is
    ''' Nothing or reports itself invalid. The same optional subtype filter as for nodes applies.
    ''' </summary>
    Private Sub SelectNotConnectedPipes()
        Try
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selecting_not_connected_pipes"))
            sellaTiaObvebexMain.sellaTiaService.StartProgress()
            Dim PipeTable As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_usek")
            ' OrElse short-circuits, so IsValid is read only after the Nothing test for that end
            ' has passed. A pipe with a valid from-end but a missing to-end still qualifies.
            Dim PipeIDs As IEnumerable(Of String) = (From s As IFeature In PipeTable.Features
                                                Where s.Enabled AndAlso (s.FromConnection Is Nothing OrElse s.ToConnection Is Nothing OrElse
                                                    (Not s.FromConnection.IsValid) OrElse (Not s.ToConnection.IsValid))
                                                Select s.sellaTiaID)
            If PipeIDs.Count > 0 Then
                Dim ID As Integer
                Dim LastID As Integer = PipeIDs.Count - 1
                Dim ProgressValue As Integer = 0
                Dim SubType As Integer = -100
                If Me.cbSelectNotConnectedFeatures_SubType.SelectedIndex > -1 Then
                    SubType = CInt(Me.cbSelectNotConnectedFeatures_SubType.SelectedValue)
                End If
                sellaTiaObvebexMain.sellaTiaService.ProgressValue(ProgressValue)
                For ID = 0 To LastID
                    ProgressValue = CInt((100.0R * ID) / (LastID + 1))
                    sellaTiaObvebexMain.sellaTiaService.ProgressValue(ProgressValue)
                    If Me.chkbSelectNotConnectedFeatures.Checked AndAlso Me.cbSelectNotConnectedFeatures_SubType.SelectedIndex > -1 Then
                        ' Identifiers are turned back into features through the table. The
                        ' deferred query is re-run on each index, which is stable because
                        ' selecting a pipe does not change its connections.
                        If PipeTable.Feature(PipeIDs(ID)).SubType = SubType Then
                            PipeTable.Feature(PipeIDs(ID)).Selected = True
                        End If
                    Else
                        PipeTable.Feature(PipeIDs(ID)).Selected = True
                    End If
                Next
            End If
            sellaTiaObvebexMain.sellaTiaService.EndProgress()
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"))
            sellaTiaObvebexMain.sellaTiaService.Redraw()
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexSelection:SelectNotConnectedPipes", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Selects enabled catchments whose outgoing connection is missing or invalid. Only
    ''' ToConnection is examined, and the optional subtype filter applies as before.
    ''' </summary>
    Private Sub SelectNotConnectedCatchmentsToNodes()
        Try
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selecting_catchm_not_connected_to_manhole"))
            sellaTiaObvebexMain.sellaTiaService.StartProgress()
            Dim CatchmentTable As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("povodi")
            Dim CatchmentIDs As IEnumerable(Of String) = (From s As IFeature In CatchmentTable.Features
                                                Where s.Enabled AndAlso (s.ToConnection Is Nothing OrElse (Not s.ToConnection.IsValid))
                                                Select s.sellaTiaID)
            If CatchmentIDs.Count > 0 Then
                Dim ID As Integer
                Dim LastID As Integer = CatchmentIDs.Count - 1
                Dim ProgressValue As Integer = 0
                Dim SubType As Integer = -100
                If Me.cbSelectNotConnectedFeatures_SubType.SelectedIndex > -1 Then
                    SubType = CInt(Me.cbSelectNotConnectedFeatures_SubType.SelectedValue)
                End If
                sellaTiaObvebexMain.sellaTiaService.ProgressValue(ProgressValue)
                For ID = 0 To LastID
                    ProgressValue = CInt((100.0R * ID) / (LastID + 1))
                    sellaTiaObvebexMain.sellaTiaService.ProgressValue(ProgressValue)
                    If Me.chkbSelectNotConnectedFeatures.Checked AndAlso Me.cbSelectNotConnectedFeatures_SubType.SelectedIndex > -1 Then
                        ' Both the subtype test and the selection resolve the feature from its
                        ' identifier separately, so each candidate is looked up twice when the
                        ' filter is active.
                        If CatchmentTable.Feature(CatchmentIDs(ID)).SubType = SubType Then
                            CatchmentTable.Feature(CatchmentIDs(ID)).Selected = True
                        End If
                    Else
                        CatchmentTable.Feature(CatchmentIDs(ID)).Selected = True
                    End If
                Next
            End If
            sellaTiaObvebexMain.sellaTiaService.EndProgress()
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"))
            sellaTiaObvebexMain.sellaTiaService.Redraw()
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexSelection:SelectNotConnectedCatchmentsToNodes", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Selects enabled catchments that no enabled pipe refers to through its c_povodi field. This
    ''' is found by querying the pipe table once per catchment rather than through connection
    ''' objects.
    ''' </summary>
    Private Sub SelectNotConnectedCatchmentsToPipes()
        Try
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selecting_catchm_not_connected_to_pipe"))
            sellaTiaObvebexMain.sellaTiaService.StartProgress()
            Dim CatchmentTable As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("povodi")
            Dim Catchments As List(Of IFeature) = CatchmentTable.SelectFeatures("ENABLED=True")
            ' Unlike most routines here, this one does not test Catchments for Nothing before
            ' reading Count, so a Nothing result ends in the Catch.
            If Catchments.Count > 0 Then
                Dim Pipes As List(Of IFeature) = Nothing
                Dim ID As Integer
                Dim LastID As Integer = Catchments.Count - 1
                Dim ProgressValue As Integer = 0
                Dim SubType As Integer = -100
                If Me.cbSelectNotConnectedFeatures_SubType.SelectedIndex > -1 Then
                    SubType = CInt(Me.cbSelectNotConnectedFeatures_SubType.SelectedValue)
                End If
                sellaTiaObvebexMain.sellaTiaService.ProgressValue(ProgressValue)
                For ID = 0 To LastID
                    ProgressValue = CInt((100.0R * ID) / (LastID + 1))
                    sellaTiaObvebexMain.sellaTiaService.ProgressValue(ProgressValue)
                    ' The catchment identifier has its single quotes doubled before going into the
                    ' filter, so an identifier containing a quote still matches exactly. One query
                    ' runs per catchment, so the cost grows with the number of catchments.
                    Pipes = sellaTiaObvebexMain.sellaTiaService.Table("k_usek").SelectFeatures(String.Format("ENABLED=True AND c_povodi='{0}'", Replace(Catchments(ID).sellaTiaID, "'", "''")))
                    ' A catchment is a candidate only when the query returns Nothing or no rows. A
                    ' single enabled pipe pointing at it keeps it unselected.
                    If Pipes Is Nothing OrElse Pipes.Count = 0 Then
                        If Me.chkbSelectNotConnectedFeatures.Checked AndAlso Me.cbSelectNotConnectedFeatures_SubType.SelectedIndex > -1 Then
                            If Catchments(ID).SubType = SubType Then
                                Catchments(ID).Selected = True
                            End If
                        Else
                            Catchments(ID).Selected = True
                        End If
                    End If
                Next
            End If
            sellaTiaObvebexMain.sellaTiaService.EndProgress()
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"))
            sellaTiaObvebexMain.sellaTiaService.Redraw()
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexSelection:SelectNotConnectedCatchmentsToNodes", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Selects enabled node inflows from the uzlovy_vtok table whose outgoing connection is missing
    ''' or invalid. The optional subtype filter and the rest of the flow match the catchment check
    ''' above.
    ''' </summary>
    Private Sub SelectNotConnectedNodeInflows()
        Try
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selecting_not_connected_node_inflows"))
            sellaTiaObvebexMain.sellaTiaService.StartProgress()
            Dim NodeInflowTable As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("uzlovy_vtok")
            Dim InflowIDs As IEnumerable(Of String) = (From s As IFeature In NodeInflowTable.Features
                                                Where s.Enabled AndAlso (s.ToConnection Is Nothing OrElse (Not s.ToConnection.IsValid))
                                                Select s.sellaTiaID)
            If InflowIDs.Count > 0 Then
                Dim ID As Integer
                Dim LastID As Integer = InflowIDs.Count - 1
                Dim ProgressValue As Integer = 0
                Dim SubType As Integer = -100
                If Me.cbSelectNotConnectedFeatures_SubType.SelectedIndex > -1 Then
                    SubType = CInt(Me.cbSelectNotConnectedFeatures_SubType.SelectedValue)
                End If
                sellaTiaObvebexMain.sellaTiaService.ProgressValue(ProgressValue)
                For ID = 0 To LastID
                    ProgressValue = CInt((100.0R * ID) / (LastID + 1))
                    sellaTiaObvebexMain.sellaTiaService.ProgressValue(ProgressValue)
                    ' With the check box ticked and a subtype chosen, only inflows of that subtype
                    ' are selected. Otherwise every unconnected inflow is.
                    If Me.chkbSelectNotConnectedFeatures.Checked AndAlso Me.cbSelectNotConnectedFeatures_SubType.SelectedIndex > -1 Then
                        If NodeInflowTable.Feature(InflowIDs(ID)).SubType = SubType Then
                            NodeInflowTable.Feature(InflowIDs(ID)).Selected = True
                        End If
                    Else
                        NodeInflowTable.Feature(InflowIDs(ID)).Selected = True
                    End If
                Next
            End If
            sellaTiaObvebexMain.sellaTiaService.EndProgress()
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"))
            sellaTiaObvebexMain.sellaTiaService.Redraw()
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexSelection:SelectNotConnectedNodeInflows", ex, "")
        End Try
    End Sub


End Class
