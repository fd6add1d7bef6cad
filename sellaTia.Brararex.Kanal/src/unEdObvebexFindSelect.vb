''' <summary>
''' Queries the sellaTia service for the "kanal" network: it clears selections, collects the
''' features attached upstream or downstream of one node by the name of their parent table, and
''' scans every enabled "k_uzel" feature to find nodes with no Edge-type neighbour upstream,
''' downstream or on either side. The named per-table lookups all delegate to two generic filters,
''' and the watershed variant builds on the upstream scan plus the outgoing "k_usek" lookup. All
''' state is read through sellaTiaObvebexMain.sellaTiaService, and the whole-network scans can also
''' push progress percentages to it. Methods with a Try block log failures through GlobalWriteError
''' under their own name and then return Nothing, which usually also means "nothing found", so
''' callers should test for Nothing rather than for an empty list.
''' </summary>
Module unEdObvebexFindSelect
    ''' <summary>
    ''' Clear selection of brararex structure data before new selection is made by evaluation tasks.
    ''' </summary>
    Friend Sub ClearSelectionOfBrararexStructureData()
        ' If fetching the table list throws, the Catch logs it and Redraw is skipped; otherwise
        ' Redraw runs even when the list is Nothing or empty.
        Try
            ' Selection is cleared table by table, so only tables the service lists as system
            ' feature tables of "kanal" are affected.
            Dim strListOfTables As List(Of String) = sellaTiaObvebexMain.sellaTiaService.GetListOfSystemFeatureTableNames("kanal")
            If strListOfTables IsNot Nothing AndAlso strListOfTables.Count > 0 Then
                For i As Integer = 0 To strListOfTables.Count - 1
                    sellaTiaObvebexMain.sellaTiaService.ClearSelection(strListOfTables.Item(i))
                Next
            End If
            sellaTiaObvebexMain.sellaTiaService.Redraw()
        Catch ex As Exception
            GlobalWriteError("unEdObvebexFindSelect:ClearSelectionOfBrararexStructureData", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Returns the upstream neighbours of uzel whose parent table name matches
    ''' line_feature_table_name exactly; String.Equals on two strings is an ordinal, case-sensitive
    ''' comparison.
    ''' </summary>
    Friend Function GetNodeConnectedLineFeatureLeadingIn(ByVal uzel As sellaTia.TypeLib.IFeature, ByVal line_feature_table_name As String) As Generic.List(Of sellaTia.TypeLib.IFeature)
        Try
            ' The filter works on whatever the service reports as upstream of uzel; the parent
            ' table's feature type is not checked here, only its name.
            Dim connected_features As List(Of sellaTia.TypeLib.IFeature) = sellaTiaObvebexMain.sellaTiaService.GetListOfUpstreamFeatures(uzel)
            If connected_features IsNot Nothing AndAlso connected_features.Count > 0 Then
                ' The list is created lazily on the first match, so a node with neighbours but
                ' none in the requested table yields Nothing, not an empty list.
                Dim list_of_line_features As List(Of sellaTia.TypeLib.IFeature) = Nothing
                For i As Integer = 0 To connected_features.Count - 1
                    If String.Equals(connected_features.Item(i).Parent.Name, line_feature_table_name) Then
                        If list_of_line_features Is Nothing Then list_of_line_features = New List(Of sellaTia.TypeLib.IFeature)
                        list_of_line_features.Add(connected_features.Item(i))
                    End If
                Next
                Return list_of_line_features
            End If
        Catch ex As Exception
            GlobalWriteError("unEdObvebexFindSelect:GetNodeConnectedLineFeatureLeadingIn", ex, "")
        End Try
        ' Reached when uzel has no upstream features or when an exception was logged, so both
        ' cases look the same to the caller.
        Return Nothing
    End Function
    ''' <summary>
    ''' Mirror of GetNodeConnectedLineFeatureLeadingIn that reads downstream neighbours instead; the
    ''' same exact-name match, lazy list and Nothing-on-no-match rules apply.
    ''' </summary>
    Friend Function GetNodeConnectedLineFeatureLeadingOut(ByVal uzel As sellaTia.TypeLib.IFeature, ByVal line_feature_table_name As String) As Generic.List(Of sellaTia.TypeLib.IFeature)
        Try
            Dim connected_features As List(Of sellaTia.TypeLib.IFeature) = sellaTiaObvebexMain.sellaTiaService.GetListOfDownstreamFeatures(uzel)
            If connected_features IsNot Nothing AndAlso connected_features.Count > 0 Then
                Dim list_of_line_features As List(Of sellaTia.TypeLib.IFeature) = Nothing
                For i As Integer = 0 To connected_features.Count - 1
                    If String.Equals(connected_features.Item(i).Parent.Name, line_feature_table_name) Then
                        If list_of_line_features Is Nothing Then list_of_line_features = New List(Of sellaTia.TypeLib.IFeature)
                        list_of_line_features.Add(connected_features.Item(i))
                    End If
                Next
                Return list_of_line_features
            End If
        Catch ex As Exception
            GlobalWriteError("unEdObvebexFindSelect:GetNodeConnectedLineFeatureLeadingOut", ex, "")
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' This lookup and the other named In/Out wrappers below fix the table name ("k_usek",
    ''' "k_cerpadlo", "k_preliv" or "k_otvor") and add no handling of their own; errors are logged
    ''' inside the generic filter.
    ''' </summary>
    Friend Function GetNodeConnectedPipesLeadingIn(ByVal uzel As sellaTia.TypeLib.IFeature) As Generic.List(Of sellaTia.TypeLib.IFeature)
        Return GetNodeConnectedLineFeatureLeadingIn(uzel, "k_usek")
    End Function
    Friend Function GetNodeConnectedPipesLeadingOut(ByVal uzel As sellaTia.TypeLib.IFeature) As Generic.List(Of sellaTia.TypeLib.IFeature)
        Return GetNodeConnectedLineFeatureLeadingOut(uzel, "k_usek")
    End Function
    Friend Function GetNodeConnectedPumpsLeadingIn(ByVal uzel As sellaTia.TypeLib.IFeature) As Generic.List(Of sellaTia.TypeLib.IFeature)
        Return GetNodeConnectedLineFeatureLeadingIn(uzel, "k_cerpadlo")
    End Function
    Friend Function GetNodeConnectedPumpsLeadingOut(ByVal uzel As sellaTia.TypeLib.IFeature) As Generic.List(Of sellaTia.TypeLib.IFeature)
        Return GetNodeConnectedLineFeatureLeadingOut(uzel, "k_cerpadlo")
    End Function
    Friend Function GetNodeConnectedWeirsLeadingIn(ByVal uzel As sellaTia.TypeLib.IFeature) As Generic.List(Of sellaTia.TypeLib.IFeature)
        Return GetNodeConnectedLineFeatureLeadingIn(uzel, "k_preliv")
    End Function
    Friend Function GetNodeConnectedWeirsLeadingOut(ByVal uzel As sellaTia.TypeLib.IFeature) As Generic.List(Of sellaTia.TypeLib.IFeature)
        Return GetNodeConnectedLineFeatureLeadingOut(uzel, "k_preliv")
    End Function
    Friend Function GetNodeConnectedOrificesLeadingIn(ByVal uzel As sellaTia.TypeLib.IFeature) As Generic.List(Of sellaTia.TypeLib.IFeature)
        Return GetNodeConnectedLineFeatureLeadingIn(uzel, "k_otvor")
    End Function
    Friend Function GetNodeConnectedOrificesLeadingOut(ByVal uzel As sellaTia.TypeLib.IFeature) As Generic.List(Of sellaTia.TypeLib.IFeature)
        Return GetNodeConnectedLineFeatureLeadingOut(uzel, "k_otvor")
    End Function
    ''' <summary>
    ''' Same pattern as the upstream line filter, hard-wired to the "povodi" table, so it returns
    ''' Nothing when no upstream neighbour belongs to that table.
    ''' </summary>
    Friend Function GetNodeConnectedCatchments(ByVal uzel As sellaTia.TypeLib.IFeature) As Generic.List(Of sellaTia.TypeLib.IFeature)
        Try
            Dim connected_features As List(Of sellaTia.TypeLib.IFeature) = sellaTiaObvebexMain.sellaTiaService.GetListOfUpstreamFeatures(uzel)
            If connected_features IsNot Nothing AndAlso connected_features.Count > 0 Then
                Dim list_of_cathments As List(Of sellaTia.TypeLib.IFeature) = Nothing
                For i As Integer = 0 To connected_features.Count - 1
                    If String.Equals(connected_features.Item(i).Parent.Name, "povodi") Then
                        If list_of_cathments Is Nothing Then list_of_cathments = New List(Of sellaTia.TypeLib.IFeature)
                        list_of_cathments.Add(connected_features.Item(i))
                    End If
                Next
                Return list_of_cathments
            End If
        Catch ex As Exception
            GlobalWriteError("unEdObvebexFindSelect:GetNodeConnectedCatchments", ex, "")
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Same upstream filter hard-wired to "uzlovy_vtok"; a separate copy, so a change to the
    ''' generic filter does not reach it.
    ''' </summary>
    Friend Function GetNodeConnectedNodeInflows(ByVal uzel As sellaTia.TypeLib.IFeature) As Generic.List(Of sellaTia.TypeLib.IFeature)
        Try
            Dim connected_features As List(Of sellaTia.TypeLib.IFeature) = sellaTiaObvebexMain.sellaTiaService.GetListOfUpstreamFeatures(uzel)
            If connected_features IsNot Nothing AndAlso connected_features.Count > 0 Then
                Dim list_of_inflows As List(Of sellaTia.TypeLib.IFeature) = Nothing
                For i As Integer = 0 To connected_features.Count - 1
                    If String.Equals(connected_features.Item(i).Parent.Name, "uzlovy_vtok") Then
                        If list_of_inflows Is Nothing Then list_of_inflows = New List(Of sellaTia.TypeLib.IFeature)
                        list_of_inflows.Add(connected_features.Item(i))
                    End If
                Next
                Return list_of_inflows
            End If
        Catch ex As Exception
            GlobalWriteError("unEdObvebexFindSelect:GetNodeConnectedNodeInflows", ex, "")
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' With IsWatershedDividingNode False this just returns the result of
    ''' GetListOfInputUpstreamNodes; with True it keeps only those nodes having more than one
    ''' outgoing "k_usek" feature.
    ''' </summary>
    Friend Function GetInputUpstreamNodes_AsListOfIFeature(Optional ByVal IsWatershedDividingNode As Boolean = False, Optional ByVal boolShowProgress As Boolean = True) As List(Of sellaTia.TypeLib.IFeature)
        Try
            Dim MyUzly As List(Of sellaTia.TypeLib.IFeature) = GetListOfInputUpstreamNodes(boolShowProgress)
            ' Progress is reported only by the scan above; the filtering loop below sends no
            ' progress updates.
            If IsWatershedDividingNode = False Then Return MyUzly
            If MyUzly IsNot Nothing AndAlso MyUzly.Count > 0 Then
                ' Unlike the other functions this list is created up front, so when input nodes
                ' exist but none qualify the result is an empty list rather than Nothing.
                Dim MyDelici_uzly As New List(Of sellaTia.TypeLib.IFeature)
                Dim MyOdtoky As List(Of sellaTia.TypeLib.IFeature) = Nothing
                For i As Integer = 0 To MyUzly.Count - 1
                    MyOdtoky = GetNodeConnectedPipesLeadingOut(MyUzly.Item(i))
                    ' A count of exactly one outgoing "k_usek" feature does not qualify; for
                    ' example, counts of 0, 1 and 2 give exclude, exclude, include.
                    If MyOdtoky IsNot Nothing AndAlso MyOdtoky.Count > 1 Then
                        MyDelici_uzly.Add(MyUzly.Item(i))
                    End If
                Next
                Return MyDelici_uzly
            End If
        Catch ex As Exception
            GlobalWriteError("unEdObvebexSelections:GetInputUpstreamNodes_AsListOfIFeature", ex, "")
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' A node counts as an input when nothing is upstream of it or when none of its upstream
    ''' features belongs to a table whose FeatureType is Edge.
    ''' </summary>
    Friend Function GetListOfInputUpstreamNodes(Optional ByVal boolShowProgress As Boolean = True) As List(Of sellaTia.TypeLib.IFeature)
        Try
            ' Only features matching the filter "ENABLED=True" are scanned; disabled nodes are
            ' never returned.
            Dim uzly As List(Of sellaTia.TypeLib.IFeature) = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel").SelectFeatures("ENABLED=True") 'all nodes
            If uzly IsNot Nothing AndAlso uzly.Count > 0 Then
                Dim Vstupy As List(Of sellaTia.TypeLib.IFeature) = Nothing
                Dim list_of_input_nodes As List(Of sellaTia.TypeLib.IFeature) = Nothing
                Dim BOOLvstup As Boolean = False
                Dim MAX As Integer = uzly.Count - 1
                Dim PROGRESS As Integer = 0
                If boolShowProgress Then sellaTiaObvebexMain.sellaTiaService.ProgressValue(PROGRESS)
                For i As Integer = 0 To MAX
                    ' One service call per node, so the scan costs one upstream query for each
                    ' enabled node.
                    list_of_input_nodes = sellaTiaObvebexMain.sellaTiaService.GetListOfUpstreamFeatures(uzly.Item(i))
                    If list_of_input_nodes IsNot Nothing AndAlso list_of_input_nodes.Count > 0 Then
                        ' Assume the node is an input until an Edge-type upstream neighbour is
                        ' found; the inner loop stops at the first such neighbour.
                        BOOLvstup = True
                        For j As Integer = 0 To list_of_input_nodes.Count - 1
                            If list_of_input_nodes.Item(j).Parent.FeatureType = sellaTia.TypeLib.enumFeatureType.Edge Then
                                BOOLvstup = False
                                Exit For
                            End If
                        Next j
                        If BOOLvstup Then
                            If Vstupy Is Nothing Then Vstupy = New List(Of sellaTia.TypeLib.IFeature)
                            Vstupy.Add(uzly.Item(i))
                        End If
                    Else
                        ' A node with no upstream features at all is added directly as an input.
                        If Vstupy Is Nothing Then Vstupy = New List(Of sellaTia.TypeLib.IFeature)
                        Vstupy.Add(uzly.Item(i))
                    End If
                    If boolShowProgress Then
                        ' Progress uses the zero-based index, so the loop never reports 100; with
                        ' 3 nodes, 100*i/3 gives 0, 33.3 and 66.7, which CInt rounds to 0, 33 and
                        ' 67.
                        PROGRESS = CInt((100 * i) / (MAX + 1))
                        sellaTiaObvebexMain.sellaTiaService.ProgressValue(PROGRESS)
                    End If
                Next i
                ' Vstupy is created only when a node is added, so no inputs falls through to
                ' Return Nothing.
                If Vstupy IsNot Nothing Then Return Vstupy
            End If
        Catch ex As Exception
            GlobalWriteError("unEdObvebexSelections:GetListOfInputUpstreamNodes", ex, "")
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Thin wrapper that passes progress display through and returns the downstream scan result, or
    ''' Nothing.
    ''' </summary>
    Friend Function GetOutputDownstreamNodes_AsListOfIFeature(Optional ByVal boolShowProgress As Boolean = True) As List(Of sellaTia.TypeLib.IFeature)
        Try
            Dim List_of_all_output_nodes As List(Of sellaTia.TypeLib.IFeature) = GetListOfOutputDownstreamNodes(boolShowProgress)
            If List_of_all_output_nodes IsNot Nothing Then Return List_of_all_output_nodes
        Catch ex As Exception
            GlobalWriteError("unEdObvebexSelections:GetOutputDownstreamNodes_AsListOfIFeature", ex, "")
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Mirror of GetListOfInputUpstreamNodes using downstream neighbours: a node is an output when
    ''' nothing is downstream or no downstream feature belongs to an Edge-type table.
    ''' </summary>
    Friend Function GetListOfOutputDownstreamNodes(Optional ByVal boolShowProgress As Boolean = True) As List(Of sellaTia.TypeLib.IFeature)
        Try
            Dim uzly As List(Of sellaTia.TypeLib.IFeature) = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel").SelectFeatures("ENABLED=True") 'all nodes
            If uzly IsNot Nothing AndAlso uzly.Count > 0 Then
                Dim Vystupy As List(Of sellaTia.TypeLib.IFeature) = Nothing
                Dim list_of_output_nodes As List(Of sellaTia.TypeLib.IFeature) = Nothing
                Dim boolVystup As Boolean = False
                Dim MAX As Integer = uzly.Count - 1
                Dim PROGRESS As Integer = 0
                If boolShowProgress Then sellaTiaObvebexMain.sellaTiaService.ProgressValue(PROGRESS)
                For i As Integer = 0 To MAX
                    list_of_output_nodes = sellaTiaObvebexMain.sellaTiaService.GetListOfDownstreamFeatures(uzly.Item(i))
                    If list_of_output_nodes IsNot Nothing AndAlso list_of_output_nodes.Count > 0 Then
                        ' Assume the node is an output until an Edge-type downstream neighbour
                        ' turns up; Exit For stops the check at the first one.
                        boolVystup = True
                        For j As Integer = 0 To list_of_output_nodes.Count - 1
                            If list_of_output_nodes.Item(j).Parent.FeatureType = sellaTia.TypeLib.enumFeatureType.Edge Then
                                boolVystup = False
                                Exit For
                            End If
                        Next j
                        If boolVystup Then
                            If Vystupy Is Nothing Then Vystupy = New List(Of sellaTia.TypeLib.IFeature)
                            Vystupy.Add(uzly.Item(i))
                        End If
                    Else
                        If Vystupy Is Nothing Then Vystupy = New List(Of sellaTia.TypeLib.IFeature)
                        Vystupy.Add(uzly.Item(i))
                    End If
                    If boolShowProgress Then
                        ' Same progress formula as the upstream scan: with 4 nodes it reports 0,
                        ' 25, 50 and 75.
                        PROGRESS = CInt((100 * i) / (MAX + 1))
                        sellaTiaObvebexMain.sellaTiaService.ProgressValue(PROGRESS)
                    End If
                Next i
                If Vystupy IsNot Nothing Then Return Vystupy
            End If
        Catch ex As Exception
            GlobalWriteError("unEdObvebexSelections:GetListOfOutputDownstreamNodes", ex, "")
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' A node is reported only when neither its upstream nor its downstream features include one
    ''' from an Edge-type table; a node with no neighbours at all qualifies.
    ''' </summary>
    Friend Function GetListOfNotConnectedNodes(Optional ByVal boolShowProgress As Boolean = True) As List(Of sellaTia.TypeLib.IFeature)
        Try
            Dim uzly As List(Of sellaTia.TypeLib.IFeature) = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel").SelectFeatures("ENABLED=True") 'all nodes
            If uzly IsNot Nothing AndAlso uzly.Count > 0 Then
                Dim list_of_not_connected_nodes As List(Of sellaTia.TypeLib.IFeature) = Nothing
                Dim Vstupy As List(Of sellaTia.TypeLib.IFeature) = Nothing
                Dim BOOLvstup As Boolean = False
                Dim MAX As Integer = uzly.Count - 1
                Dim PROGRESS As Integer = 0
                If boolShowProgress Then sellaTiaObvebexMain.sellaTiaService.ProgressValue(PROGRESS)
                For i As Integer = 0 To MAX
                    ' The flag is reset for each node because it is shared across iterations.
                    BOOLvstup = True
                    ' Vstupy is reused for both the upstream and the downstream result, so its
                    ' value after the loop means nothing.
                    Vstupy = sellaTiaObvebexMain.sellaTiaService.GetListOfUpstreamFeatures(uzly.Item(i))
                    If Vstupy IsNot Nothing AndAlso Vstupy.Count > 0 Then
                        For j As Integer = 0 To Vstupy.Count - 1
                            If Vstupy.Item(j).Parent.FeatureType = sellaTia.TypeLib.enumFeatureType.Edge Then
                                BOOLvstup = False
                                Exit For
                            End If
                        Next j
                    End If
                    ' The downstream query runs only if the upstream check passed, which skips one
                    ' service call for every node that has an incoming Edge feature.
                    If BOOLvstup Then
                        Vstupy = sellaTiaObvebexMain.sellaTiaService.GetListOfDownstreamFeatures(uzly.Item(i))
                        If Vstupy IsNot Nothing AndAlso Vstupy.Count > 0 Then
                            For j As Integer = 0 To Vstupy.Count - 1
                                If Vstupy.Item(j).Parent.FeatureType = sellaTia.TypeLib.enumFeatureType.Edge Then
                                    BOOLvstup = False
                                    Exit For
                                End If
                            Next j
                        End If
                        If BOOLvstup Then
                            If list_of_not_connected_nodes Is Nothing Then list_of_not_connected_nodes = New List(Of sellaTia.TypeLib.IFeature)
                            list_of_not_connected_nodes.Add(uzly.Item(i))
                        End If
                    End If
                    If boolShowProgress Then
                        ' Progress follows the same index-based formula as the other scans and
                        ' stays below 100.
                        PROGRESS = CInt((100 * i) / (MAX + 1))
                        sellaTiaObvebexMain.sellaTiaService.ProgressValue(PROGRESS)
                    End If
                Next i
                If list_of_not_connected_nodes IsNot Nothing Then Return list_of_not_connected_nodes
            End If
        Catch ex As Exception
            GlobalWriteError("unEdObvebexSelections:GetListOfNotConnectedNodes", ex, "")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the names of system feature tables in the dataset whose table FeatureType is Edge,
    ''' or Nothing when there are none.
    ''' </summary>
    Friend Function GetListOfLineSystemFeatureTableNames(Optional ByVal dataset_name As String = "kanal") As Generic.List(Of String)
        ' There is no Try here, so an exception from the service or from Tables.Item for a listed
        ' name reaches the caller.
        Dim tablenames As List(Of String) = sellaTiaObvebexMain.sellaTiaService.GetListOfSystemFeatureTableNames(dataset_name)
        If tablenames IsNot Nothing AndAlso tablenames.Count > 0 Then
            Dim FTnames As List(Of String) = Nothing
            For i As Integer = 0 To tablenames.Count - 1
                If sellaTiaObvebexMain.sellaTiaService.Tables.Item(tablenames.Item(i)).FeatureType = sellaTia.TypeLib.enumFeatureType.Edge Then
                    If FTnames Is Nothing Then FTnames = New List(Of String)
                    FTnames.Add(tablenames.Item(i))
                End If
            Next i
            ' FTnames is Nothing whenever nothing was added, so the Count test only guards that
            ' case.
            If FTnames IsNot Nothing AndAlso FTnames.Count > 0 Then Return FTnames
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Searches the links in order and stops at the first one whose ToConnection or FromConnection
    ''' FeatureID equals node_name.
    ''' </summary>
    Friend Function GetNodeFromListOfLinksByName(ByVal list_of_links As List(Of sellaTia.TypeLib.IFeature), node_name As String) As sellaTia.TypeLib.IFeature
        Dim node As sellaTia.TypeLib.IFeature = Nothing
        If list_of_links IsNot Nothing AndAlso list_of_links.Count > 0 Then
            For i As Integer = 0 To list_of_links.Count - 1
                ' ToConnection is tested before FromConnection, so a link matching on both ends
                ' goes to GetPipeDownstreamNode.
                If list_of_links.Item(i).ToConnection.FeatureID.Equals(node_name) Then
                    node = GetPipeDownstreamNode(list_of_links.Item(i))
                    Exit For
                ElseIf list_of_links.Item(i).FromConnection.FeatureID.Equals(node_name) Then
                    node = GetPipeUpstreamNode(list_of_links.Item(i))
                    Exit For
                End If
            Next
        End If
        ' Nothing when the list is Nothing or empty, or when no link's connection IDs match
        ' node_name.
        Return node
    End Function

End Module
