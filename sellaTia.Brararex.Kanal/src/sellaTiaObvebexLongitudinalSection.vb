Imports sellaTia.TypeLib
Imports sellaTia.Common
Imports sellaTia.LongProfile

Module sellaTiaObvebexLongitudinalSection

#Region "SHOW LONGITUDINAL PROFILE OF SELECTED LINE"
    ''' <summary>
    ''' Generates line type of selection with checking and determining of the order of line and ending shows longitudinal profile
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ShowLongProfileOfSelection()
        ' Builds the ordered run from all sewer line tables and shows it in the profile form of
        ' the configured version. Progress and status are cleared in Finally, after an error as
        ' well.
        Try
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_creating_selection_long_prof"))
            sellaTiaObvebexMain.sellaTiaService.StartProgress()

            ' Ziskani seznamu objektu ze systemove tabulky
            Dim TableNames As List(Of String) = unEdObvebexFindSelect.GetListOfLineSystemFeatureTableNames("kanal")
            Dim ListOfFeatures As List(Of IFeature) = GetLineFeaturesSelectionInTheRightOrder(TableNames)

            ' Nothing comes back for an empty, broken or branched selection; the inconsistent case
            ' has already shown its own message.
            If ListOfFeatures IsNot Nothing Then
                ' Vytvoření nového příslušného objektu
                Dim frm As Form = Nothing
                ' Only versions 5 and 6 create a form.
                If sellaTiaObvebexMain.LongProfVersion = 5 Then
                    frm = New sellaTiaObvebexLongProf()
                ElseIf sellaTiaObvebexMain.LongProfVersion = 6 Then
                    frm = New sellaTiaObvebexLongProfDLL()
                End If

                frm.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("selection")

                ' Zpracování dat a přenos inforamce do objektu pro zobrazení
                If sellaTiaObvebexMain.LongProfVersion = 5 Then
                    CType(frm, sellaTiaObvebexLongProf).OpenLongProf(ListOfFeatures)
                ElseIf sellaTiaObvebexMain.LongProfVersion = 6 Then
                    CType(frm, sellaTiaObvebexLongProfDLL).OpenLongProf(ListOfFeatures)
                End If

                ' Zobrazí se příslušný objekt
                frm.Show(sellaTiaObvebexMain.sellaTiaService.GetMainForm())
            ElseIf TableNames Is Nothing OrElse Not TableNames.Any(Function(t) sellaTiaObvebexMain.sellaTiaService.Table(t).Features.AsEnumerable().Any(Function(ft) ft.Enabled AndAlso ft.Selected)) Then
                MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_no_selection_in_line_feature_table"), sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:ShowLongProfileOfSelection", ex, "")
        Finally
            sellaTiaObvebexMain.sellaTiaService.EndProgress()
            sellaTiaObvebexMain.sellaTiaService.ClearStatus()
        End Try
    End Sub

    ''' <summary>
    ''' Rozřadí objekty podle ID_OD, ID_DO odpovídajících napojeným uzlům
    ''' </summary>
    ''' <param name="table_name"></param>
    ''' <param name="filter"></param>
    ''' <returns></returns>
    Friend Function GetTableFeaturesByQueryInTheRightOrder(ByVal table_name As String, ByVal filter As String) As List(Of IFeature)
        ' For k_usek the filter runs on all sewer line tables, so links such as pumps or weirs
        ' keep the chain connected; only k_usek features are returned, in chain order. Point
        ' tables come back unordered and polyline tables ordered. Empty tables and other feature
        ' types give Nothing.
        Try
            If String.Equals(table_name, "k_usek") Then
                ' SELECT TABULKY kanal
                Dim ListOfFeatures As List(Of IFeature) = GetLineFeaturesByQueryInTheRightOrder(unEdObvebexFindSelect.GetListOfLineSystemFeatureTableNames("kanal"), filter)

                If ListOfFeatures IsNot Nothing Then
                    Return (From f As IFeature In ListOfFeatures Where String.Equals(f.Parent.Name, "k_usek") Select f).ToList
                End If
            Else
                ' SELECT TABULKY NEGEOMETRICKE
                Dim feature_table As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table(table_name) 'Tabulka kde se ma hledat pomoci Filtru

                If feature_table.Features.Count > 0 Then
                    If feature_table.FeatureType = enumFeatureType.Point Then
                        Return feature_table.SelectFeatures(filter)
                    ElseIf feature_table.FeatureType = enumFeatureType.Edge Then
                        Dim fs As IEnumerable(Of IFeature) = feature_table.SelectFeatures(filter)
                        If fs IsNot Nothing AndAlso fs.Count > 0 Then
                            ' Serazeni podle toho odkud - kam
                            Dim ls As List(Of IFeature) = Nothing
                            If Not GetEnumerableInTheRightOrder(fs, ls) Then
                                MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_selection_not_consistent"), sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                sellaTiaObvebexMain.GlobalWriteError(String.Empty, Nothing, String.Format(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_selection_not_consistent_table_filter"), table_name, filter))
                            End If
                            ' On an inconsistent result the unordered list is still returned after
                            ' the message.
                            Return ls
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:GetTableFeaturesByQueryInTheRightOrder", ex, "")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Fce vrací linie z vybrané linie podle SystemLayer
    ''' </summary>
    ''' <param name="table_name">Jméno tabulky</param>
    ''' <returns>Lis objektů které jsou v selectu</returns>
    ''' <remarks>Nelze pouzit pro vsechny tabulky linií - jsou tam i liniove prvky k_hranice, k_poloha, k_opevneni atp.</remarks>
    Friend Function GetListOfSelectedFeatures(ByVal table_name As String) As List(Of IFeature)
        Try
            ' An empty table name gives Nothing; a table with features but no selection gives an
            ' empty list. Disabled features are skipped even when selected.
            If table_name.Length > 0 Then
                Dim feature_table As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table(table_name)
                If feature_table.Features.Count > 0 Then
                    Dim ls_of_sort As New List(Of IFeature)
                    For i As Int32 = 0 To feature_table.Features.Count - 1
                        If feature_table.Features(i) IsNot Nothing Then
                            If feature_table.Features(i).Enabled AndAlso feature_table.Features(i).Selected Then
                                ls_of_sort.Add(feature_table.Features(i))
                            End If
                        End If
                    Next i

                    Return ls_of_sort
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:GetListOfSelectedFeatures", ex, "")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Zjištění vybraných liniových prvků z více tabulek v jeden výběr.
    ''' ROZŘAZENÍ PRVKŮ PODLE ID_OD, ID_DO PODLE SOUVISLOSTI UNREAL PŘÍČKA
    ''' </summary>
    ''' <returns>List(Of IFeature) of selected features in line layers or Nothing</returns>
    ''' <remarks>Selekce musí být souvislá a všechny prvky musí patřit do stejného kanálového systému</remarks>
    Friend Function GetLineFeaturesSelectionInTheRightOrder(ByVal table_names As List(Of String)) As List(Of IFeature)
        Try
            ' Enabled, selected features of every listed table are merged before ordering, so the
            ' run may cross table boundaries.
            If table_names.Count > 0 Then
                Dim feature_table As IFeatureTable = Nothing
                Dim sort_features As IEnumerable(Of IFeature) = Nothing
                Dim ls_of_sort_features As New List(Of IFeature)

                For i As Int32 = 0 To table_names.Count - 1
                    feature_table = sellaTiaObvebexMain.sellaTiaService.Table(table_names(i))

                    If feature_table.Features.Count > 0 Then
                        sort_features = (From ft As IFeature In feature_table.Features.AsEnumerable() Where ft.Enabled AndAlso ft.Selected Select ft)

                        If sort_features.Count > 0 Then
                            ' pridani do listu
                            ls_of_sort_features.AddRange(sort_features)
                        End If
                    End If
                Next i

                ' serazeni prvniho a posledniho uzlu
                Dim list_of_features As List(Of IFeature) = Nothing

                ' An empty combined list also fails here and shows this message.
                If GetEnumerableInTheRightOrder(ls_of_sort_features, list_of_features) Then
                    Return list_of_features
                Else
                    MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_selection_not_consistent"), sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    sellaTiaObvebexMain.GlobalWriteError(String.Empty, Nothing, String.Format(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_selection_not_consistent_tables"), String.Join("', '", table_names)))
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:GetTableFeaturesSelectionInTheRightOrder", ex, "")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Zjištění vybraných liniových prvků z více tabulek v jeden výběr pomocí dotazu filter
    ''' </summary>
    ''' <param name="filter">podmínka dotazu v SQL</param>
    ''' <returns></returns>
    ''' <remarks>Prvky musí patřit do stejného kanálového systému</remarks>
    Friend Function GetLineFeaturesByQueryInTheRightOrder(ByVal table_names As List(Of String), ByVal filter As String) As List(Of IFeature)
        Try
            If table_names.Count > 0 Then
                Dim feature_table As IFeatureTable = Nothing
                Dim sort_features As IEnumerable(Of IFeature) = Nothing
                Dim ls_of_sort_features As New List(Of IFeature)

                For i As Int32 = 0 To table_names.Count - 1
                    sort_features = sellaTiaObvebexMain.sellaTiaService.Table(table_names(i)).SelectFeatures(filter)

                    ' Tables whose query returns Nothing are skipped.
                    If sort_features IsNot Nothing AndAlso sort_features.Count > 0 Then
                        ' pridani do listu
                        ls_of_sort_features.AddRange(sort_features)
                    End If
                Next i

                ' serazeni prvniho a posledniho uzlu
                Dim list_of_features As List(Of IFeature) = Nothing

                ' Unlike the selection variant, the unordered list is returned after the message;
                ' Nothing comes back only on empty input or an error.
                If Not GetEnumerableInTheRightOrder(ls_of_sort_features, list_of_features) Then
                    MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_selection_not_consistent"), sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    sellaTiaObvebexMain.GlobalWriteError(String.Empty, Nothing, String.Format(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_selection_not_consistent_tables_filters"), String.Join("', '", table_names), filter))
                End If
                Return list_of_features
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:GetLineFeaturesByQueryInTheRightOrder", ex, "")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Ze vstupního seznamu (např. výběr) rozřadí objekty podle ID_OD, ID_DO podle souvislosti UNREAL PŘÍČKA
    ''' </summary>
    ''' <param name="fs"></param>
    ''' <param name="ListOfFeatures"></param>
    ''' <returns></returns>
    Private Function GetEnumerableInTheRightOrder(ByVal fs As IEnumerable(Of IFeature), ByRef ListOfFeatures As List(Of IFeature)) As Boolean
        Try
            If fs.Count > 0 Then
                Dim features As IEnumerable(Of IFeature) = Nothing
                ' Odfiltrovani neplatnych uzlu
                Dim ls_of_sort As New List(Of IFeature)
                ls_of_sort.Add(fs(0))
                Dim notfinished As Boolean = True
                ' Loops until neither end can be extended in a pass; each pass adds at most one
                ' feature per end.
                While notfinished
                    notfinished = False
                    ' Grows the chain at its tail by finding the feature whose ToConnection (table
                    ' and ID) matches the FromConnection of the last element. That feature is the
                    ' one flowing into the start of the last one, so the tail runs upstream and
                    ' index 0 ends as the most downstream feature. Only the first match is taken,
                    ' so at a junction the other branch stays outside the chain.
                    features = (From ft As IFeature In fs Where ls_of_sort(ls_of_sort.Count - 1).FromConnection IsNot Nothing AndAlso ls_of_sort(ls_of_sort.Count - 1).FromConnection.IsValid Select ft).Where(Function(ft) Not ls_of_sort.Contains(ft) AndAlso ft.ToConnection IsNot Nothing AndAlso ft.ToConnection.IsValid AndAlso String.Equals(ft.ToConnection.FeatureTable, ls_of_sort(ls_of_sort.Count - 1).FromConnection.FeatureTable)).Where(Function(ft) String.Equals(ft.ToConnection.FeatureID, ls_of_sort(ls_of_sort.Count - 1).FromConnection.FeatureID)).Select(Function(ft) ft)

                    If features.Count > 0 Then
                        ls_of_sort.Add(features(0))
                        notfinished = True
                    End If

                    ' Grows the head the other way. A feature whose FromConnection matches the
                    ' ToConnection of the first element is the next one downstream, so it is
                    ' inserted at index 0.
                    features = (From ft As IFeature In fs Where ls_of_sort(0).ToConnection IsNot Nothing AndAlso ls_of_sort(0).ToConnection.IsValid Select ft).Where(Function(ft) Not ls_of_sort.Contains(ft) AndAlso ft.FromConnection IsNot Nothing AndAlso ft.FromConnection.IsValid AndAlso String.Equals(ft.FromConnection.FeatureTable, ls_of_sort(0).ToConnection.FeatureTable)).Where(Function(ft) String.Equals(ft.FromConnection.FeatureID, ls_of_sort(0).ToConnection.FeatureID)).Select(Function(ft) ft)

                    If features.Count > 0 Then
                        ls_of_sort.Insert(0, features(0))
                        notfinished = True
                    End If
                End While

                ' The run is accepted only if every input feature was reached from the start
                ' feature. A gap, a second branch or a feature of another system leaves the count
                ' short. The caller then gets the input in its original order together with False.
                If ls_of_sort.Count = fs.Count Then
                    ListOfFeatures = ls_of_sort
                    Return True
                Else
                    ListOfFeatures = fs.ToList
                    Return False
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexMain:GetEnumerableInTheRightOrder", ex, "")
        End Try
        ' Reached on empty input and after an exception. The output is then Nothing, not an empty
        ' list.
        ListOfFeatures = Nothing
        Return False
    End Function
#End Region

#Region "LONGITUDINAL SECTION DATA TRANSFER TO LONGITUDINAL PROFILE"
#Region "Pipe and nodes data transfer"
    Friend Sub LongSectDataTransferProcedure(ByRef sellaTiaLP As sellaTiaLongProfile, _
                                             ByVal ListOfUsek As List(Of IFeature), _
                                             ByVal is_it_update As Boolean, _
                                             Optional ByVal Stationing As Single = 0)
        Dim is_it_added As Boolean = False
        Dim node As IFeature
        Dim list_to_connectd As List(Of IFeature) = Nothing
        Dim list_from_connectd As List(Of IFeature) = Nothing
        Dim tabUsek As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_usek")
        Dim crossing_points_indexes As List(Of Integer) = Nothing
        Dim list_of_area_style_table_names As List(Of String) = Nothing
        Dim list_of_area_style_attribute_names As List(Of String) = Nothing
        ' Zjištění seznamu popisovaných vrstev
        sellaTiaLP.GetAreaStyleTablesDefinition(list_of_area_style_table_names, list_of_area_style_attribute_names)

        ' ListOfUsek must be ordered as GetEnumerableInTheRightOrder returns it: index 0
        ' downstream, and each next pipe ending where the previous one starts. The upstream node
        ' of pipe i is then the downstream node of pipe i+1, so every shared node is handled
        ' exactly once.
        For i As Int32 = 0 To ListOfUsek.Count - 1
            ' ---------------
            ' NODES
            ' ---------------
            If i = 0 Then ' Downstream node of the first pipe
                ' Only the first pipe contributes its downstream node. For later pipes that node
                ' was already handled as the upstream node of the previous pipe.
                node = GetPipeDownstreamNode(ListOfUsek(i))
                If node IsNot Nothing Then
                    ' Apostrophes in the ID are doubled so the filter stays a single string
                    ' literal; for example O'B becomes 'O''B'.
                    list_to_connectd = tabUsek.SelectFeatures("TO_FEATURE_ID='" & Replace(node.sellaTiaID, "'", "''") & "'")
                    If list_to_connectd IsNot Nothing AndAlso list_to_connectd.Count > 0 Then
                        ' Pokud obsahuje pripojene uzly, odstrani se ten, ktery je soucasti applikace
                        list_to_connectd.Remove(ListOfUsek(i))
                    End If
                    ' Pipes leaving the outlet node are not filtered, since the first pipe ends
                    ' there and cannot be among them.
                    list_from_connectd = tabUsek.SelectFeatures("FROM_FEATURE_ID='" & Replace(node.sellaTiaID, "'", "''") & "'")
                    If is_it_update Then
                        is_it_added = UpdateNodeToLongProfile(sellaTiaLP, node, list_to_connectd, list_from_connectd)
                    Else
                        is_it_added = AddNodeToLongProfile(sellaTiaLP, node, list_to_connectd, list_from_connectd)
                    End If

                    If is_it_added Then
                        ' Doplni vyska
                        If list_from_connectd IsNot Nothing AndAlso list_from_connectd.Count > 0 Then
                            ' The arguments are (node, pipe leaving it, pipe entering it). The
                            ' first downstream pipe, if any, supplies the outlet levels, and the
                            ' first pipe of the run supplies the inlet levels.
                            UpdateNodeData(sellaTiaLP, node, list_from_connectd(0), ListOfUsek(i), True)
                        Else
                            UpdateNodeData(sellaTiaLP, node, Nothing, ListOfUsek(i), True)
                        End If
                    End If
                End If
            End If
            node = GetPipeUpstreamNode(ListOfUsek(i))
            If node IsNot Nothing Then
                list_to_connectd = tabUsek.SelectFeatures("TO_FEATURE_ID='" & Replace(node.sellaTiaID, "'", "''") & "'")
                ' The last pipe has no i+1, so for it every pipe ending at its upstream node stays
                ' in the list as a side branch.
                If list_to_connectd IsNot Nothing AndAlso list_to_connectd.Count > 0 AndAlso i <> ListOfUsek.Count - 1 Then
                    ' Pokud obsahuje pripojene uzly, odstrani se ten, ktery je soucasti applikace
                    list_to_connectd.Remove(ListOfUsek(i + 1))
                End If
                list_from_connectd = tabUsek.SelectFeatures("FROM_FEATURE_ID='" & Replace(node.sellaTiaID, "'", "''") & "'")
                ' Pipe i starts at this node and is removed so it is not added again as a side
                ' branch.
                If list_from_connectd IsNot Nothing AndAlso list_from_connectd.Count > 0 Then
                    ' Pokud obsahuje pripojene uzly, odstrani se ten, ktery je soucasti applikace
                    list_from_connectd.Remove(ListOfUsek(i))
                End If

                If is_it_update Then
                    is_it_added = UpdateNodeToLongProfile(sellaTiaLP, node, list_to_connectd, list_from_connectd)
                Else
                    is_it_added = AddNodeToLongProfile(sellaTiaLP, node, list_to_connectd, list_from_connectd)
                End If

                If is_it_added Then
                    ' Doplni vyska - hleda maximalni hladinu v navazujicich potrubich
                    If i < ListOfUsek.Count - 1 Then ' Pokud to neni posledni usek - cekuje se dole, jestli je dalsi usek v seznamu
                        ' Pipe i leaves this node and pipe i+1 enters it, so they supply the
                        ' outlet and inlet levels. For the last pipe, the first remaining incoming
                        ' side pipe stands in for i+1.
                        UpdateNodeData(sellaTiaLP, node, ListOfUsek(i), ListOfUsek(i + 1), True)
                    ElseIf list_to_connectd IsNot Nothing AndAlso list_to_connectd.Count > 0 Then
                        'To samé směrem doprava
                        UpdateNodeData(sellaTiaLP, node, ListOfUsek(i), list_to_connectd(0), True)
                    Else
                        UpdateNodeData(sellaTiaLP, node, ListOfUsek(i), Nothing, True)
                    End If
                End If
            End If
            ' ---------------
            ' LINK
            ' ---------------
            If is_it_update Then
                ' The pipe is written after both its end nodes, so both node IDs have gone to
                ' NodeAdd or NodeUpdate before the link refers to them.
                is_it_added = UpdatePipeToLongProfile(sellaTiaLP, ListOfUsek(i))
            Else
                is_it_added = AddPipeToLongProfile(sellaTiaLP, ListOfUsek(i))
            End If
            ' ================
            ' pipe data
            ' ================
            UpdatePipeData(sellaTiaLP, ListOfUsek(i))

            ' ----------------------------
            ' CONNECTED OBJECTS
            ' ----------------------------
            If is_it_update Then
                ' In update mode crossings are not re-added and connected objects only get their
                ' optional data refreshed. AddSectionLink is called only when adding.
                UpdateConnectedObjectsToLongProfile(sellaTiaLP, ListOfUsek(i))
            Else
                ' ----------------------------
                ' CROSSING POINTS
                ' ----------------------------
                crossing_points_indexes = sellaTiaObvebexMain.GetIndexesOfCrossingPointsOnLine(ListOfUsek(i))
                If crossing_points_indexes IsNot Nothing AndAlso crossing_points_indexes.Count > 0 Then
                    For j As Int32 = 0 To crossing_points_indexes.Count - 1
                        ' The index into ListOfCrossingPoints is passed along to make the crossing
                        ' ID unique.
                        AddCrossingToLongProfile(sellaTiaLP, sellaTiaObvebexMain.ListOfCrossingPoints(crossing_points_indexes(j)), crossing_points_indexes(j))
                    Next j
                End If
                ' ----------------------------
                ' CONNECTED OBJECTS
                ' ----------------------------
                sellaTiaLP.AddSectionLink(ListOfUsek(i).sellaTiaID)
                AddConnectedObjectsToLongProfile(sellaTiaLP, ListOfUsek(i))
            End If
            ' Zero or a negative value leaves the start stationing unchanged. Otherwise the same
            ' value is set again after each pipe.
            If Stationing > 0 Then
                sellaTiaLP.SetStartStationing(Stationing)
            End If

            ' ----------------------------
            ' PIPE LAYER POINTS
            ' ----------------------------
            If list_of_area_style_table_names IsNot Nothing AndAlso list_of_area_style_table_names.Count > 0 Then
                ' Area attributes are added in both modes.
                AddAreaTableDataOfPipe(sellaTiaLP, ListOfUsek(i), list_of_area_style_table_names, list_of_area_style_attribute_names)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' ADD NODE INTO LONG PROFILE
    ''' </summary>
    ''' <param name="sellaTiaLP">LongProfile object</param>
    ''' <param name="uzel">Pointer to the node feature</param>
    ''' <param name="lst_of_to_connected"></param>
    ''' <param name="lst_of_from_connected"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function AddNodeToLongProfile(ByRef sellaTiaLP As sellaTiaLongProfile, _
                                          ByVal uzel As IFeature, _
                                          ByVal lst_of_to_connected As List(Of IFeature), _
                                          ByVal lst_of_from_connected As List(Of IFeature)) As Boolean
        ' Adds the node and then, one level deep, every side pipe in the two lists together with
        ' its far end node. The recursive call passes no lists, so branches of branches are not
        ' followed. Returns the result of NodeAdd, and side pipes are added only when their far
        ' node was added.
        Dim is_it_added As Boolean = False
        If uzel IsNot Nothing Then
            Dim nodeTerrainLevel As Double = GetNodeTerrainLevel(uzel)
            Dim nodeInvertLevel As Double = GetNodeInvertLevel(uzel)
            Dim nodeWidth As Double = GetNodeWidth(uzel)
            ' Nodes outside k_uzel get a length of 1.0 and shape 0, because length and shape are
            ' read only for k_uzel.
            Dim nodeLength As Double = 1.0
            If uzel.Parent.Name.Equals("k_uzel") Then
                nodeLength = GetNodeLength(uzel)
            End If

            ' Of the source shapes only 2 is kept; 1 and every other value become 0.
            Dim nodeShape As Integer = 0
            If uzel.Parent.Name.Equals("k_uzel") Then
                nodeShape = GetNodeShape(uzel)
            End If
            ' Ted je tvar uzlu 0 = BOD, 1 = JAM
            If nodeShape = 1 Then
                ' TERRAIN Node
                nodeShape = 0
            ElseIf nodeShape = 2 Then
                ' Vodorovná hrana
                nodeShape = 2
            Else
                ' BOD
                nodeShape = 0
            End If
            Dim nodeNote As String = GetNodeNote(uzel)

            ' The depth sent is terrain minus invert, e.g. 251.40 - 248.90 = 2.50. The position is
            ' the node's first vertex.
            is_it_added = sellaTiaLP.NodeAdd(uzel.sellaTiaID, _
                                         uzel.GraphicObject.Vertexes(0).X, _
                                         uzel.GraphicObject.Vertexes(0).Y, _
                                         nodeTerrainLevel, _
                                         CSng(nodeTerrainLevel - nodeInvertLevel), _
                                         nodeLength, _
                                         nodeShape, _
                                         nodeNote, uzel.Parent.Name, -1)
            If is_it_added Then
                ' Pridani úseků spojených s uzlem
                Dim node As IFeature = Nothing
                If lst_of_to_connected IsNot Nothing AndAlso lst_of_to_connected.Count > 0 Then
                    For Each usek As IFeature In lst_of_to_connected
                        ' A pipe entering this node is drawn with its upstream node as the far
                        ' end.
                        node = GetPipeUpstreamNode(usek)
                        If AddNodeToLongProfile(sellaTiaLP, node, Nothing, Nothing) Then
                            AddPipeToLongProfile(sellaTiaLP, usek)
                            UpdatePipeData(sellaTiaLP, usek)
                        End If
                    Next
                End If
                If lst_of_from_connected IsNot Nothing AndAlso lst_of_from_connected.Count > 0 Then
                    For Each usek As IFeature In lst_of_from_connected
                        ' A pipe leaving this node is drawn with its downstream node as the far
                        ' end.
                        node = GetPipeDownstreamNode(usek)
                        If AddNodeToLongProfile(sellaTiaLP, node, Nothing, Nothing) Then
                            AddPipeToLongProfile(sellaTiaLP, usek)
                            UpdatePipeData(sellaTiaLP, usek)
                        End If
                    Next
                End If
            End If
        End If
        Return is_it_added
    End Function

    ''' <summary>
    ''' UPDATE NODE DATA IN LONG PROFILE
    ''' </summary>
    ''' <param name="sellaTiaLP"></param>
    ''' <param name="uzel"></param>
    ''' <param name="lst_of_to_connected"></param>
    ''' <param name="lst_of_from_connected"></param>
    ''' <returns></returns>
    Private Function UpdateNodeToLongProfile(ByRef sellaTiaLP As sellaTiaLongProfile, _
                                             ByVal uzel As IFeature, _
                                             ByVal lst_of_to_connected As List(Of IFeature), _
                                             ByVal lst_of_from_connected As List(Of IFeature)) As Boolean
        ' Mirrors AddNodeToLongProfile through NodeUpdate, and both must compute node values the
        ' same way, or an updated profile differs from a newly built one. Side pipes are updated
        ' only when NodeUpdate succeeds for their far node.
        Dim is_it_updated As Boolean = False
        If uzel IsNot Nothing Then
            Dim nodeTerrainLevel As Double = GetNodeTerrainLevel(uzel)
            Dim nodeInvertLevel As Double = GetNodeInvertLevel(uzel)
            Dim nodeWidth As Double = GetNodeWidth(uzel)
            Dim nodeLength As Double = 1.0
            If uzel.Parent.Name.Equals("k_uzel") Then
                nodeLength = GetNodeLength(uzel)
            End If

            Dim nodeShape As Integer = 0
            If uzel.Parent.Name.Equals("k_uzel") Then
                nodeShape = GetNodeShape(uzel)
            End If
            ' Ted je tvar uzlu 0 = BOD, 1 = JAM
            If nodeShape = 1 Then
                ' TERRAIN Node
                nodeShape = 0
            ElseIf nodeShape = 2 Then
                ' Vodorovná hrana
                nodeShape = 2
            Else
                ' BOD
                nodeShape = 0
            End If
            Dim nodeNote As String = GetNodeNote(uzel)

            is_it_updated = sellaTiaLP.NodeUpdate(uzel.sellaTiaID, _
                                              uzel.GraphicObject.Vertexes(0).X, _
                                              uzel.GraphicObject.Vertexes(0).Y, _
                                              nodeTerrainLevel, _
                                              CSng(nodeTerrainLevel - nodeInvertLevel), _
                                              nodeLength, _
                                              nodeShape, _
                                              nodeNote, uzel.Parent.Name, -1)
            If is_it_updated Then
                Dim node As IFeature = Nothing
                If lst_of_to_connected IsNot Nothing AndAlso lst_of_to_connected.Count > 0 Then
                    For Each usek As IFeature In lst_of_to_connected
                        node = GetPipeUpstreamNode(usek)
                        If UpdateNodeToLongProfile(sellaTiaLP, node, Nothing, Nothing) Then
                            UpdatePipeToLongProfile(sellaTiaLP, usek)
                            UpdatePipeData(sellaTiaLP, usek)
                        End If
                    Next
                End If
                If lst_of_from_connected IsNot Nothing AndAlso lst_of_from_connected.Count > 0 Then
                    For Each usek As IFeature In lst_of_from_connected
                        node = GetPipeDownstreamNode(usek)
                        If UpdateNodeToLongProfile(sellaTiaLP, node, Nothing, Nothing) Then
                            UpdatePipeToLongProfile(sellaTiaLP, usek)
                            UpdatePipeData(sellaTiaLP, usek)
                        End If
                    Next
                End If
            End If
        End If
        Return is_it_updated
    End Function

    ''' <summary>
    ''' UPDATE NODE DATA IN LONG PROFILE
    ''' </summary>
    ''' <param name="sellaTiaLP">LongProfile object</param>
    ''' <param name="uzel">Pointer to the node feature</param>
    ''' <param name="from_link"></param>
    ''' <param name="to_link"></param>
    ''' <returns></returns>
    ''' <remarks>Aktualizuje se seznam atributu, které nejsou načítány.
    ''' Pokud nemá uzel vyplněnou hodu, vezme se hodnota min. výšky ze sousedního záznamu</remarks>
    Private Function UpdateNodeData(ByRef sellaTiaLP As sellaTiaLongProfile, _
                                    ByVal uzel As IFeature, _
                                    ByVal from_link As IFeature, _
                                    ByVal to_link As IFeature, _
                                    Optional ByVal update_subtype As Boolean = True) As Boolean
        ' Only k_uzel nodes get optional data. For each optional attribute the inlet and outlet
        ' values are looked up separately, with 2147483647 marking "not found yet". The returned
        ' result is that of the last attribute only.
        Dim is_updated As Boolean = False
        If uzel IsNot Nothing AndAlso uzel.Parent.Name.Equals("k_uzel") Then
            Dim node_level_in As Single = 0
            Dim node_level_out As Single = 0
            Dim att_in As String = String.Empty
            Dim att_out As String = String.Empty
            Dim list_of_optional_node_attributes As New List(Of String)
            sellaTiaLP.GetListOfOptionalAttributes_Nodes(list_of_optional_node_attributes)

            If list_of_optional_node_attributes IsNot Nothing AndAlso list_of_optional_node_attributes.Count > 0 Then
                For i As Int32 = 0 To list_of_optional_node_attributes.Count - 1
                    ' Any stored value equal to 2147483647 is treated as missing.
                    node_level_in = Integer.MaxValue
                    att_in = sellaTiaLP.GetNodeOptionalAttributName_In(list_of_optional_node_attributes(i))
                    ' In.
                    If att_in.Length > 0 Then
                        ' First choice is the incoming link's own column named by the inlet
                        ' mapping. A DBNull there leaves the marker in place.
                        If to_link IsNot Nothing AndAlso to_link.Parent.DataTable.Columns.Contains(att_in) Then
                            If to_link.DataRow(att_in).GetType IsNot GetType(System.DBNull) Then
                                node_level_in = Convert.ToSingle(to_link.DataRow(att_in))
                            End If
                        End If
                    End If
                    ' if node_level_in is NOT updated - try to find the water levell in the node attributes
                    If node_level_in = Integer.MaxValue Then
                        ' Second choice is the node's own column named like the optional attribute
                        ' itself.
                        If uzel.Parent.DataTable.Columns.Contains(list_of_optional_node_attributes(i)) Then
                            If uzel.DataRow(list_of_optional_node_attributes(i)).GetType IsNot GetType(System.DBNull) Then
                                node_level_in = Convert.ToSingle(uzel.DataRow(list_of_optional_node_attributes(i)))
                            End If
                        End If
                    End If
                    ' If node_level_in is NOT updated - maybe there is no water level in the node attributes - Set the downstream bottom level
                    If node_level_in = Integer.MaxValue Then
                        ' The last choice depends on the incoming link's table: a pipe gives its
                        ' downstream invert, a pump gives this node's invert, and a weir or
                        ' opening gives its crest level. Links from other tables leave the marker
                        ' in place.
                        If to_link IsNot Nothing Then
                            If to_link.Parent.Name.Equals("k_usek") Then
                                ' Pokud jde na dolni uzel - bere na vstupu cih
                                node_level_in = Convert.ToSingle(GetPipeDownstreamLevel(to_link, False))
                            ElseIf to_link.Parent.Name.Equals("k_cerpadlo") Then
                                ' Pokud jde na uzel cerpadla - bere se na vstupu
                                node_level_in = Convert.ToSingle(GetNodeInvertLevel(uzel))
                            ElseIf to_link.Parent.Name.Equals("k_preliv") OrElse to_link.Parent.Name.Equals("k_otvor") Then
                                ' Pokud jde na uzel Preliv, nebo Otvor, pak se bere na vstupu
                                node_level_in = Convert.ToSingle(GetWeirCrestLevel(to_link))
                            End If
                        End If
                    End If

                    node_level_out = Integer.MaxValue
                    att_out = sellaTiaLP.GetNodeOptionalAttributName_Out(list_of_optional_node_attributes(i))
                    ' Out.
                    If att_out.Length > 0 Then
                        ' The outlet side follows the same order, using the outgoing link and the
                        ' outlet mapping; a pipe here gives its upstream invert.
                        If from_link IsNot Nothing AndAlso from_link.Parent.DataTable.Columns.Contains(att_out) Then
                            If from_link.DataRow(att_out).GetType IsNot GetType(System.DBNull) Then
                                node_level_out = Convert.ToSingle(from_link.DataRow(att_out))
                            End If
                        End If
                    End If
                    ' if node_level_out is NOT updated - try to find the water levell in the node attributes
                    If node_level_out = Integer.MaxValue Then
                        If uzel.Parent.DataTable.Columns.Contains(list_of_optional_node_attributes(i)) Then
                            If uzel.DataRow(list_of_optional_node_attributes(i)).GetType IsNot GetType(System.DBNull) Then
                                node_level_out = Convert.ToSingle(uzel.DataRow(list_of_optional_node_attributes(i)))
                            End If
                        End If
                    End If
                    ' If node_level_out is NOT updated - maybe there is no water level in the node attributes - Set the upstream bottom level
                    If node_level_out = Integer.MaxValue Then
                        If from_link IsNot Nothing Then
                            If from_link.Parent.Name.Equals("k_usek") Then
                                ' Pokud jde na dolni uzel - bere na vstupu cih
                                node_level_out = Convert.ToSingle(GetPipeUpstreamLevel(from_link, False))
                            ElseIf from_link.Parent.Name.Equals("k_cerpadlo") Then
                                ' Pokud jde na uzel cerpadla - bere se na vstupu
                                node_level_out = Convert.ToSingle(GetNodeInvertLevel(uzel))
                            ElseIf from_link.Parent.Name.Equals("k_preliv") OrElse from_link.Parent.Name.Equals("k_otvor") Then
                                ' Pokud jde na uzel Preliv, nebo Otvor, pak se bere na vstupu
                                node_level_out = Convert.ToSingle(GetWeirCrestLevel(from_link))
                            End If
                        End If
                    End If

                    ' With nothing found on either side, both values become the node invert. With
                    ' one side found, it is copied to the other, e.g. inlet missing and outlet
                    ' 245.30 gives 245.30 for both.
                    If node_level_in = Integer.MaxValue AndAlso node_level_out = Integer.MaxValue Then
                        node_level_in = Convert.ToSingle(GetNodeInvertLevel(uzel))
                        node_level_out = node_level_in
                    ElseIf node_level_in = Integer.MaxValue AndAlso node_level_out <> Integer.MaxValue Then
                        node_level_in = node_level_out
                    ElseIf node_level_in <> Integer.MaxValue AndAlso node_level_out = Integer.MaxValue Then
                        node_level_out = node_level_in
                    End If

                    is_updated = sellaTiaLP.NodeDataUpdate(uzel.sellaTiaID, list_of_optional_node_attributes(i), node_level_in, node_level_out)
                    ' The subtype is written inside the attribute loop, so with no optional
                    ' attributes configured it is never set. Callers handling house connections
                    ' pass False to keep their subtype.
                    If update_subtype Then
                        ' Subtypes below 200 map to pump (110), discharge (151), water level (152)
                        ' or plain point. Subtypes 200 to 299 become unlinked, and 300 and above
                        ' are left unchanged.
                        If uzel.SubType < 200 Then
                            ' Hladiny na uzlech
                            If uzel.SubType = 110 Then ' uzel čerpadla
                                sellaTiaLP.NodeSubTypeUpdate(uzel.sellaTiaID, eNodeSubType.SewerChamber)
                            ElseIf uzel.SubType = 151 Then 'PRŮTOK CENTROVÝM BODEM
                                sellaTiaLP.NodeSubTypeUpdate(uzel.sellaTiaID, eNodeSubType.SewerManholeWithDischargeValve)
                            ElseIf uzel.SubType = 152 Then '======================== TERÉNNÍ VÝŠKA =============================
                                sellaTiaLP.NodeSubTypeUpdate(uzel.sellaTiaID, eNodeSubType.SewerManhole)
                            Else
                                sellaTiaLP.NodeSubTypeUpdate(uzel.sellaTiaID, eNodeSubType.SewerManhole)
                            End If
                        ElseIf uzel.SubType > 199 AndAlso uzel.SubType < 300 Then
                            sellaTiaLP.NodeSubTypeUpdate(uzel.sellaTiaID, eNodeSubType.SewerChamber)
                        End If
                    End If
                Next i
            End If
        End If
        Return is_updated
    End Function

    ''' <summary>
    ''' ADD LINK INTO LONG PROFILE
    ''' </summary>
    ''' <param name="sellaTiaLP">LongProfile object</param>
    ''' <param name="link">Pointer to the link feature</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function AddPipeToLongProfile(ByRef sellaTiaLP As sellaTiaLongProfile, ByVal link As IFeature) As Boolean
        ' Needs both end nodes. If either is missing, nothing is sent and False is returned.
        Dim is_it_uspesny As Boolean = False

        If link IsNot Nothing Then
            Dim upstream_node As IFeature = GetPipeUpstreamNode(link)
            Dim downstream_node As IFeature = GetPipeDownstreamNode(link)
            If upstream_node IsNot Nothing AndAlso downstream_node IsNot Nothing Then
                Dim upstreamTerrainLevel As Double = GetNodeTerrainLevel(upstream_node)
                Dim downstreamTerrainLevel As Double = GetNodeTerrainLevel(downstream_node)
                Dim upstreamInvertLevel As Double = 0
                Dim downstreamInvertLevel As Double = 0
                Dim profileHeight As Double = 0
                Dim profileWidth As Double = 0
                Dim profileType As Integer = 0
                Dim linkSubtype As Integer = -1
                If link.Parent.Name.Equals("k_usek") Then
                    upstreamInvertLevel = GetPipeUpstreamLevel(link, False)
                    downstreamInvertLevel = GetPipeDownstreamLevel(link, False)
                    profileHeight = GetPipeProfileHeight(link)
                    profileWidth = GetPipeProfileWidth(link)
                    profileType = GetPipeProfileType(link)
                Else
                    ' Recalculating the terrain level, when the link is not a pipe
                    upstreamInvertLevel = GetNodeInvertLevel(upstream_node)
                    downstreamInvertLevel = GetNodeInvertLevel(downstream_node)
                    ' For pumps, weirs and other non-pipe links both inverts come from the end
                    ' nodes. The profile height is the upstream node's depth, e.g. 250.00 - 247.20
                    ' = 2.80, and the width is the upstream node width.
                    profileHeight = upstreamTerrainLevel - upstreamInvertLevel
                    profileWidth = GetNodeWidth(upstream_node)
                    profileType = 0
                End If

                ' Maps source profile types to profile codes: 1 to 0, 2 and 3 to 1, 4 to 2, and
                ' anything else to 0. UpdatePipeToLongProfile holds the same table and must stay
                ' in step.
                If profileType = 1 Then
                    ' PRAVOUHLÝ
                    profileType = 0
                ElseIf profileType = 2 Then
                    ' KRUH
                    profileType = 1
                ElseIf profileType = 3 Then
                    ' VEJCE
                    profileType = 1
                ElseIf profileType = 4 Then
                    ' PATKA
                    profileType = 2
                Else
                    ' DEFAULT
                    profileType = 0
                End If

                ' Only k_usek subtype 50, the house connection, is flagged as such a link; every non-pipe link is sent
                ' with subtype 1.
                If link.Parent.Name.Equals("k_usek") Then
                    If link.SubType = 50 Then
                        linkSubtype = 3 ' HouseConnection of the LongProfile's eLinkType
                    Else
                        linkSubtype = 0 ' Duct
                    End If
                Else
                    linkSubtype = 1
                End If

                ' The depth at each end is terrain minus invert of that end, e.g. upstream 250.00
                ' - 247.50 = 2.50.
                is_it_uspesny = sellaTiaLP.LinkAdd(link.sellaTiaID, _
                                               upstream_node.sellaTiaID, _
                                               downstream_node.sellaTiaID, _
                                               CSng(upstreamTerrainLevel - upstreamInvertLevel), _
                                               CSng(downstreamTerrainLevel - downstreamInvertLevel), _
                                               CSng(profileHeight), _
                                               CSng(profileWidth), _
                                               profileType, _
                                               link.Parent.Name, linkSubtype)

                ' MODIFICATION OF BOLLARDS PERMANENTLY DONE
                ' Je pridano, protoze bolardovy usek neni v herni ani v Podel. profilu
                If linkSubtype = 3 Then
                    ' For pump links the pipe's note is written onto the downstream node so it
                    ' shows at that node.
                    Dim note As String = GetPipeNote(link)
                    sellaTiaLP.NodeUpdate(downstream_node.sellaTiaID, Nothing, Nothing, Nothing, Single.NaN, Single.NaN, -1, note, String.Empty, -1)
                End If

                ' ROUTE VERTEXES
                If link.GraphicObject.Vertexes.Count > 2 Then
                    Dim vertexes As New List(Of cPoint3D)
                    Dim vertex As cPoint3D
                    For i As Int32 = 0 To link.GraphicObject.Vertexes.Count - 1
                        vertex = New cPoint3D(link.GraphicObject.Vertexes(i).X, link.GraphicObject.Vertexes(i).Y, CSng(link.GraphicObject.Vertexes(i).Z))
                        vertexes.Add(vertex)
                    Next
                    ' When a route is sent, the returned value is the route update result, not
                    ' that of LinkAdd.
                    is_it_uspesny = sellaTiaLP.LinkRouteUpdate(link.sellaTiaID, vertexes)
                End If
            End If
        End If
        Return is_it_uspesny
    End Function

    ''' <summary>
    ''' UPDATE LINK DATA IN LONG PROFILE
    ''' </summary>
    ''' <param name="sellaTiaLP">LongProfile object</param>
    ''' <param name="link">Pointer to the link feature</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function UpdatePipeToLongProfile(ByRef sellaTiaLP As sellaTiaLongProfile, ByVal link As IFeature) As Boolean
        ' Same computation as AddPipeToLongProfile, sent through LinkUpdate; the two must change
        ' together.
        Dim is_it_updated As Boolean = False

        If link IsNot Nothing Then
            Dim upstream_node As IFeature = GetPipeUpstreamNode(link)
            Dim downstream_node As IFeature = GetPipeDownstreamNode(link)
            If upstream_node IsNot Nothing AndAlso downstream_node IsNot Nothing Then
                Dim upstreamTerrainLevel As Double = GetNodeTerrainLevel(upstream_node)
                Dim downstreamTerrainLevel As Double = GetNodeTerrainLevel(downstream_node)
                Dim upstreamInvertLevel As Double = 0
                Dim downstreamInvertLevel As Double = 0
                Dim profileHeight As Double = 0
                Dim profileWidth As Double = 0
                Dim profileType As Integer = 0
                Dim linkSubtype As Integer = -1
                If link.Parent.Name.Equals("k_usek") Then
                    upstreamInvertLevel = GetPipeUpstreamLevel(link, False)
                    downstreamInvertLevel = GetPipeDownstreamLevel(link, False)
                    profileHeight = GetPipeProfileHeight(link)
                    profileWidth = GetPipeProfileWidth(link)
                    profileType = GetPipeProfileType(link)
                Else
                    ' Recalculating the terrain level, when the link is not a pipe
                    upstreamInvertLevel = GetNodeInvertLevel(upstream_node)
                    downstreamInvertLevel = GetNodeInvertLevel(downstream_node)
                    profileHeight = upstreamTerrainLevel - upstreamInvertLevel
                    profileWidth = GetNodeWidth(upstream_node)
                    profileType = 0
                End If

                If profileType = 1 Then
                    ' PRAVOUHLÝ
                    profileType = 0
                ElseIf profileType = 2 Then
                    ' KRUH
                    profileType = 1
                ElseIf profileType = 3 Then
                    ' VEJCE
                    profileType = 1
                ElseIf profileType = 4 Then
                    ' PATKA
                    profileType = 2
                Else
                    ' DEFAULT
                    profileType = 0
                End If

                If link.Parent.Name.Equals("k_usek") Then
                    If link.SubType = 50 Then
                        linkSubtype = 3 ' HouseConnection of the LongProfile's eLinkType
                    Else
                        linkSubtype = 0 ' Duct
                    End If
                Else
                    linkSubtype = 1
                End If

                is_it_updated = sellaTiaLP.LinkUpdate(link.sellaTiaID, _
                                                  upstream_node.sellaTiaID, _
                                                  downstream_node.sellaTiaID, _
                                                  CSng(upstreamTerrainLevel - upstreamInvertLevel), _
                                                  CSng(downstreamTerrainLevel - downstreamInvertLevel), _
                                                  CSng(profileHeight), _
                                                  CSng(profileWidth), _
                                                  profileType, _
                                                  link.Parent.Name, linkSubtype)

                ' MODIFICATION OF BOLLARDS PERMANENTLY DONE
                ' Je pridano, protoze bolardovy usek neni v herni ani v Podel. profilu
                If linkSubtype = 3 Then
                    Dim note As String = GetPipeNote(link)
                    sellaTiaLP.NodeUpdate(downstream_node.sellaTiaID, Nothing, Nothing, Nothing, Single.NaN, Single.NaN, -1, note, String.Empty, -1)
                End If

                ' ROUTE VERTEXES
                If link.GraphicObject.Vertexes.Count > 2 Then
                    Dim vertexes As New List(Of cPoint3D)
                    Dim vertex As cPoint3D
                    For i As Int32 = 0 To link.GraphicObject.Vertexes.Count - 1
                        vertex = New cPoint3D(link.GraphicObject.Vertexes(i).X, link.GraphicObject.Vertexes(i).Y, CSng(link.GraphicObject.Vertexes(i).Z))
                        vertexes.Add(vertex)
                    Next
                    is_it_updated = sellaTiaLP.LinkRouteUpdate(link.sellaTiaID, vertexes)
                End If
            End If
        End If
        Return is_it_updated
    End Function

    ''' <summary>
    ''' UPDATE LINK DATA IN LONG PROFILE
    ''' </summary>
    ''' <param name="sellaTiaLP">LongProfile object</param>
    ''' <param name="link">Pointer to the link feature</param>
    ''' <returns></returns>
    ''' <remarks>Aktualizuje se seznam atributů, které nejsou načítány</remarks>
    Private Function UpdatePipeData(ByRef sellaTiaLP As sellaTiaLongProfile, ByVal link As IFeature) As Boolean
        ' Only k_usek features carry optional attributes here. Columns missing from the table and
        ' DBNull values are not sent. The return reflects the last attribute sent, or False if
        ' none was sent.
        Dim is_updated As Boolean = False
        If link IsNot Nothing AndAlso link.Parent.Name.Equals("k_usek") Then
            Dim att_value As Object = Nothing
            Dim list_of_optional_link_attributes As New List(Of String)
            sellaTiaLP.GetListOfOptionalAttributes_Links(list_of_optional_link_attributes)
            If list_of_optional_link_attributes IsNot Nothing AndAlso list_of_optional_link_attributes.Count > 0 Then
                For i As Int32 = 0 To list_of_optional_link_attributes.Count - 1
                    If link.Parent.DataTable.Columns.Contains(list_of_optional_link_attributes(i)) Then
                        If link.DataRow(list_of_optional_link_attributes(i)).GetType IsNot GetType(DBNull) Then
                            att_value = link.DataRow(list_of_optional_link_attributes(i))
                            is_updated = sellaTiaLP.LinkDataUpdate(link.sellaTiaID, list_of_optional_link_attributes(i), att_value)
                        End If
                    End If
                Next i
            End If
        End If
        Return is_updated
    End Function

    ''' <summary>
    ''' Complex update of layer parameters along the pipe
    ''' </summary>
    ''' <param name="sellaTiaLP"></param>
    ''' <param name="usek"></param>
    ''' <remarks>PRO KAZDY USEK se vyhleda protinajici body s oblastmi, pak s oblastmi se vyhleda bod uprostred mezi protinajicimi body
    ''' Pokud je seznam oblasti prazdny, pak oblasti listu jsou prazdne</remarks>
    Private Sub AddAreaTableDataOfPipe(ByRef sellaTiaLP As sellaTiaLongProfile, ByVal usek As IFeature, ByVal list_of_area_style_table_names As List(Of String), ByVal list_of_area_style_attribute_names As List(Of String))
        ' The two name lists are parallel: table i is described by attribute i. A table is used
        ' only if it exists, is a polygon table and has that column.
        Dim tb As IFeatureTable = Nothing
        Dim areas As List(Of IFeature) = Nothing
        Dim intersection_point_list As List(Of unEdPoint) = Nothing
        Dim dist_to_next As Double = 0
        Dim dist_from_previous As Double = 0
        Dim pt As New unEdPoint
        Dim pt3d As New cPoint3D
        Dim pt_idx As Integer = 0
        Dim value_of_attribute As String = String.Empty
        Dim last_idx As Integer = 0

        ' Pro kazdy user popisovanou tabulku
        For i As Integer = 0 To list_of_area_style_table_names.Count - 1
            ' Najde se prislusna tabulka
            If sellaTiaObvebexMain.sellaTiaService.Tables.ContainsKey(list_of_area_style_table_names(i)) Then
                tb = sellaTiaObvebexMain.sellaTiaService.Table(list_of_area_style_table_names(i))
                If tb.FeatureType = enumFeatureType.Region Then
                    If tb.DataTable IsNot Nothing AndAlso tb.DataTable.Columns.Contains(list_of_area_style_attribute_names(i)) Then
                        ' Najdou se popisovane oblasti v tabulce
                        areas = tb.SelectFeatures("ENABLED=true")

                        ' najdou se protinajici body s jednotlivymi popisy - musi se najit primerene tolerance (nejblizsi bod k neaktivni topologii)
                        intersection_point_list = GetPipeIntersectionPointsWithAreaTable(areas, usek)

                        ' vyhleda se hodnota v oblasti a bod se prida do slovniku, pokud v danem bode vapdá hodnota
                        If intersection_point_list IsNot Nothing AndAlso intersection_point_list.Count > 0 Then
                            ' Each intersection is paired with its distance along the pipe so the
                            ' points can be walked from the pipe start.
                            Dim ls_of_ds_of_pts As New List(Of strDistanceOfPoint)
                            dist_from_previous = 0
                            For j As Integer = 0 To intersection_point_list.Count - 1
                                Call PointToPolylineDistance(usek.GraphicObject.Vertexes, intersection_point_list(j), pt, dist_to_next, False)
                                Dim ds_of_pt As New strDistanceOfPoint
                                ds_of_pt.distance = dist_to_next
                                ds_of_pt.pt = intersection_point_list(j)
                                ls_of_ds_of_pts.Add(ds_of_pt)
                            Next
                            ' Sorting puts the intersections in pipe order, whatever polygon order
                            ' produced them.
                            Dim sorted_ds_of_pts As List(Of strDistanceOfPoint) = ls_of_ds_of_pts.OrderBy(Function(dpt) dpt.distance).ToList
                            dist_from_previous = 0
                            For j As Integer = 0 To intersection_point_list.Count - 1
                                ' Each point gets the value found halfway between it and the
                                ' previous point, i.e. the area of the stretch that ends at it.
                                ' With points at 12 m and 30 m, the first takes the value at 6 m
                                ' and the second the value at 21 m.
                                dist_to_next = sorted_ds_of_pts(j).distance
                                ' Najde se bod uprostred - bod na ose uzlu a pozice v seznamu vrcholu potrubí
                                pt = PointOnPolylineFromDistance(usek.GraphicObject.Vertexes, (dist_to_next + dist_from_previous) / 2, pt_idx, False)

                                ' Ziskani hodnoty prechazejici plochy v tomto bode
                                value_of_attribute = GetPointValueInAreaTable(areas, pt, list_of_area_style_attribute_names(i))
                                ' Pridani bodu do longitudinalniho profilu
                                pt3d.x = sorted_ds_of_pts(j).pt.X
                                pt3d.y = sorted_ds_of_pts(j).pt.Y
                                pt3d.z = Convert.ToSingle(sorted_ds_of_pts(j).pt.Z)

                                sellaTiaLP.LinkAreaTableDataAdd(usek.sellaTiaID, list_of_area_style_table_names(i), pt3d, value_of_attribute)

                                dist_from_previous = dist_to_next
                            Next
                        End If

                        ' Posledni bod
                        last_idx = usek.GraphicObject.Vertexes.Count - 1
                        ' The pipe end is always added, even without intersections, and carries
                        ' the value at the last vertex, which covers the stretch after the last
                        ' intersection. A pipe lying wholly in one area gets only this entry.
                        value_of_attribute = GetPointValueInAreaTable(areas, usek.GraphicObject.Vertexes.Item(last_idx), list_of_area_style_attribute_names(i))
                        pt3d.x = usek.GraphicObject.Vertexes(last_idx).X
                        pt3d.y = usek.GraphicObject.Vertexes(last_idx).Y
                        pt3d.z = CSng(usek.GraphicObject.Vertexes(last_idx).Z)

                        sellaTiaLP.LinkAreaTableDataAdd(usek.sellaTiaID, list_of_area_style_table_names(i), pt3d, value_of_attribute)
                    End If
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Najde intersection point a vrátí seznam bodů
    ''' </summary>
    ''' <param name="list_of_areas">Seznam ploch úseku</param>
    ''' <param name="usek">kanalizacni usek</param>
    ''' <returns></returns>
    ''' <remarks>V seznamu nejsou duplicitní body, nehlásí chybu</remarks>
    Private Function GetPipeIntersectionPointsWithAreaTable(ByRef list_of_areas As List(Of IFeature), ByVal usek As IFeature) As List(Of unEdPoint)
        ' Returns Nothing when no polygon crosses the pipe. Polygons with fewer than three
        ' vertices are skipped.
        Dim pipe_intersection_points As List(Of unEdPoint) = Nothing

        Dim pipe_vertexes As List(Of unEdPoint) = usek.GraphicObject.Vertexes
        Dim polygon As List(Of unEdPoint) = Nothing
        Dim intersection_list As List(Of unEdPoint) = Nothing
        Dim param_list As List(Of Double) = Nothing
        For i As Int32 = 0 To list_of_areas.Count - 1
            If list_of_areas(i) IsNot Nothing AndAlso list_of_areas(i).GraphicObject.Vertexes.Count > 2 Then
                polygon = list_of_areas(i).GraphicObject.Vertexes
                ' Adds the last point at the end of the polygon list
                If PointToPointDistance(polygon(0), polygon(polygon.Count - 1), False) > 0.1 Then
                    polygon.Add(New unEdPoint(polygon(0)))
                End If

                Call IntersectionOfTwoPolylines(usek.GraphicObject.Vertexes, polygon, intersection_list, param_list, True, True)

                If intersection_list IsNot Nothing AndAlso intersection_list.Count > 0 Then
                    If pipe_intersection_points Is Nothing Then
                        pipe_intersection_points = New List(Of unEdPoint)
                    End If

                    ' The first non-empty result is taken whole. Later results are checked point
                    ' by point against everything already collected.
                    If pipe_intersection_points.Count > 0 Then
                        ' Pouze jedinecne body se pridavaji do seeznamu
                        Dim Add As Boolean = False
                        For j As Int32 = 0 To intersection_list.Count - 1
                            Add = True
                            For k As Int32 = 0 To pipe_intersection_points.Count - 1
                                ' Points closer than 0.01 to one already collected count as the
                                ' same crossing, e.g. where the pipe passes a vertex shared by two
                                ' adjacent areas.
                                If PointToPointDistance(intersection_list(j), pipe_intersection_points(k), False) < 0.01 Then
                                    Add = False
                                    Exit For
                                End If
                            Next
                            If Add Then
                                pipe_intersection_points.Add(intersection_list(j))
                            End If
                        Next
                    Else
                        ' Pokud je seznam prazdny, prida se primo
                        pipe_intersection_points.AddRange(intersection_list)
                    End If
                End If
            End If
        Next i
        Return pipe_intersection_points
    End Function

    ''' <summary>
    ''' Najde default value popisovaneho atributu v poly
    ''' </summary>
    ''' <param name="list_of_areas">seznam ploch tabulky</param>
    ''' <param name="pt">bod nad kterym se hleda hodnota</param>
    ''' <returns></returns>
    ''' <remarks>Vraci hodnotu prvního vyhovujícího bodu polygonu</remarks>
    Private Function GetPointValueInAreaTable(ByRef list_of_areas As List(Of IFeature), ByVal pt As unEdPoint, ByVal str_attribute As String) As String
        ' The first polygon in list order that contains the point and has a non-null value wins,
        ' so overlaps are resolved by that order. Returns an empty string when none matches.
        For i As Int32 = 0 To list_of_areas.Count - 1
            If list_of_areas(i) IsNot Nothing AndAlso list_of_areas(i).GraphicObject.Vertexes.Count > 2 Then
                If PointInPolygon(list_of_areas(i).GraphicObject.Vertexes, pt, False) Then
                    ' If point '(pt)' is in polygon, write the attribute value
                    If list_of_areas(i).DataRow(str_attribute).GetType IsNot GetType(DBNull) Then
                        Return list_of_areas(i).DataRow(str_attribute).ToString
                    End If
                End If
            End If
        Next i
        Return String.Empty
    End Function
#End Region

#Region "Connected objects data transfer"
    ''' <summary>
    ''' Add node crossing data to longitudial profile
    ''' </summary>
    ''' <param name="sellaTiaLP"></param>
    ''' <param name="cs"></param>
    ''' <remarks></remarks>
    Private Sub AddCrossingToLongProfile(ByRef sellaTiaLP As sellaTiaLongProfile, ByVal cs As sellaTiaObvebexMain.structCrossingPoint, ByVal unique_id As Integer)
        ' A crossing with equal, positive height and width is drawn as a pipe (type 0); all others
        ' as a bridge structure (type 2).
        Dim typ_prekazky As Int32 = 2 ' Mostni objekt
        If cs.vyska > 0 AndAlso cs.vyska = cs.sirka Then
            typ_prekazky = 0 ' Trubka
        End If

        ' The list index is appended so one crossing feature met several times gets distinct IDs,
        ' e.g. K7 at index 3 becomes K7_3.
        sellaTiaLP.CrossingAdd(cs.sellatia_id & "_" & unique_id.ToString, cs.point.X, cs.point.Y, CSng(cs.point.Z), cs.vyska, cs.sirka, typ_prekazky, cs.description)
    End Sub

    ''' <summary>
    ''' Add the house connection into Long Profile
    ''' </summary>
    ''' <param name="sellaTiaLP"></param>
    ''' <param name="usek"></param>
    ''' <remarks></remarks>
    Private Sub AddConnectedObjectsToLongProfile(ByRef sellaTiaLP As sellaTiaLongProfile, ByVal usek As IFeature)
        ' House connections are k_uzel nodes of subtype 199 whose valid ToConnection names this
        ' pipe's ID; the connection's table name is not compared. The whole node table is scanned
        ' once per pipe.
        Dim uzly As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel")
        ' Najde body na tabulkach k_uzel
        For i As Int32 = 0 To uzly.Features.Count - 1
            If uzly.Features(i).SubType = 199 AndAlso uzly.Features(i).ToConnection IsNot Nothing AndAlso uzly.Features(i).ToConnection.IsValid AndAlso String.Equals(usek.sellaTiaID, uzly.Features(i).ToConnection.FeatureID) Then
                ' nasteveni uzlu do longitudinalniho profilu vcerne celeho useku, ktery ze vcetne prislusenstvi vypustuje
                Call DataOfConnectedObject(sellaTiaLP, usek, uzly.Features(i))
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Prida data connected objektu
    ''' </summary>
    ''' <param name="sellaTiaLP"></param>
    ''' <param name="usek"></param>
    ''' <param name="to_feature_node"></param>
    ''' <remarks></remarks>
    Private Sub DataOfConnectedObject(ByRef sellaTiaLP As sellaTiaLongProfile, ByVal usek As IFeature, ByVal to_feature_node As IFeature)
        ' Adds one house connection. Missing terrain or invert levels are interpolated along the
        ' pipe. The connection is drawn together with its leading-in pipe and that pipe's upstream
        ' node, one level deep.
        Dim linked_usek As IFeature = Nothing ' usek který na uzel houževnatě navazuje. Průměr se bere z něho
        Dim connected_to_usek As List(Of IFeature) = Nothing
        Dim ups_point_elev As Double = 0
        Dim dws_point_elev As Double = 0
        Dim house_conn_length As Double = 0
        Dim point_elevation As Double = 0 ' Zemni vyska bodu
        Dim house_conn_invert As Double = 0 ' Vyska dna pripojky
        Dim note As String = String.Empty
        Dim structure_type As String = "house_connection"
        Dim is_added As Boolean = True

        ' pokud je to bod, - je v objektu daná jeho výška
        point_elevation = GetNodeTerrainLevel(to_feature_node)
        ' 2147483647 means the node has no terrain level. It is then interpolated between the
        ' pipe's end nodes at FeatureAddress percent of the pipe length. Example: length 40,
        ' address 25 and end levels 250.00 and 248.00 give 249.50 at 10 m.
        If point_elevation = Integer.MaxValue Then ' In case in point connected object is not the terrain level in attributes
            ' Pokud není v uzlovém prvku informace o výšce najde se na roubli
            ups_point_elev = GetNodeTerrainLevel(GetPipeUpstreamNode(usek))
            dws_point_elev = GetNodeTerrainLevel(GetPipeDownstreamNode(usek))

            house_conn_length = GetPipeLength(usek, False) ' So far use only actually defined length of the pipe, otherwise Use Length 3D
            ' The stored length is preferred; the geometric 3D length is used only when no length
            ' is stored.
            If house_conn_length = Integer.MaxValue Then house_conn_length = GetPipeLength(usek, True)

            point_elevation = LinearInterpolation(0, ups_point_elev, house_conn_length, dws_point_elev, house_conn_length * to_feature_node.ToConnection.FeatureAddress / 100)
        End If

        house_conn_invert = GetNodeInvertLevel(to_feature_node)
        ' The same fallback applies to the invert, interpolated between the pipe's upstream and
        ' downstream inverts.
        If house_conn_invert = Integer.MaxValue Then ' In case in point connected object is not the terrain level in attributes
            ' Pokud není v uzlovém prvku informace o výšce najde se na roubli
            ups_point_elev = GetPipeUpstreamLevel(usek, False)
            dws_point_elev = GetPipeDownstreamLevel(usek, False)

            house_conn_length = GetPipeLength(usek, False) ' So far use only actually defined length of the pipe, otherwise Use Length 3D
            If house_conn_length = Integer.MaxValue Then house_conn_length = GetPipeLength(usek, True)

            house_conn_invert = LinearInterpolation(0, ups_point_elev, house_conn_length, dws_point_elev, house_conn_length * to_feature_node.ToConnection.FeatureAddress / 100)
        End If

        ' Pokud neni v uzlu definovan diameter - pak se bere z napojeného úseku
        connected_to_usek = GetNodeConnectedPipesLeadingIn(to_feature_node)

        ' The flag sent to ConnectedObjectAdd is true only when exactly one pipe leads in and that
        ' pipe's start lies on side 1 of the chord from this pipe's first to its last vertex. In
        ' every other case it is false.
        If connected_to_usek IsNot Nothing AndAlso connected_to_usek.Count = 1 Then
            'Pokud je to napojen8 na podelne potrubi
            If DirectionOfPointFromLineSegment(usek.GraphicObject.Vertexes(0), usek.GraphicObject.Vertexes(usek.GraphicObject.Vertexes.Count - 1), connected_to_usek(0).GraphicObject.Vertexes(0)) = 1 Then
                is_added = True
            Else
                is_added = False
            End If
        Else
            ' Pokud je to napojeno delší zákres
            is_added = False
        End If

        If connected_to_usek IsNot Nothing AndAlso connected_to_usek.Count = 1 Then
            ' Pokud pripojene trubky, ktere vypunstuji = 1, pak se bere prumer z prislusneho useku
            note = GetPipeNote(connected_to_usek(0))
        End If
        ' Pokud neni disatnce definovana, nebo je vice navazujicich trubek - poznamka se napise manualne
        If note.Length < 1 Then
            note = GetNodeNote(to_feature_node)
        End If
        ' Pokud nema uzel poznamku, pak se nastavi ID uzlu
        If note.Length < 1 Then
            note = to_feature_node.sellaTiaID
        End If

        ' Depth is terrain minus invert, e.g. 249.50 - 247.10 = 2.40. The return value replaces
        ' the side flag and decides whether the leading-in pipe is added.
        is_added = sellaTiaLP.ConnectedObjectAdd(to_feature_node.sellaTiaID, to_feature_node.GraphicObject.Vertexes(0).X, to_feature_node.GraphicObject.Vertexes(0).Y, CSng(point_elevation), CSng(point_elevation - house_conn_invert), structure_type, is_added, note)
        If is_added Then
            If connected_to_usek IsNot Nothing AndAlso connected_to_usek.Count = 1 Then

                ' Passing False keeps the house connection's own subtype.
                UpdateNodeData(sellaTiaLP, to_feature_node, Nothing, connected_to_usek(0), False)

                Dim upstream_node As IFeature = GetPipeUpstreamNode(connected_to_usek(0))
                If AddNodeToLongProfile(sellaTiaLP, upstream_node, Nothing, Nothing) Then
                    AddPipeToLongProfile(sellaTiaLP, connected_to_usek(0))
                    UpdatePipeData(sellaTiaLP, connected_to_usek(0))
                End If
            Else
                UpdateNodeData(sellaTiaLP, to_feature_node, Nothing, Nothing, False)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Update (or add new) the house connection INTO the Long Profile
    ''' </summary>
    ''' <param name="sellaTiaLP"></param>
    ''' <param name="usek"></param>
    ''' <remarks></remarks>
    Private Sub UpdateConnectedObjectsToLongProfile(ByRef sellaTiaLP As sellaTiaLongProfile, ByVal usek As IFeature)
        ' Refreshes only optional node and pipe data of this pipe's house connections. Position,
        ' depth and note sent when adding are not resent, and no new connection is created here.
        Dim connected_to_usek As List(Of IFeature) = Nothing
        Dim uzly As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel")
        ' Najde body na tabulkach k_uzel
        For i As Int32 = 0 To uzly.Features.Count - 1
            If uzly.Features(i).SubType = 199 AndAlso uzly.Features(i).ToConnection IsNot Nothing AndAlso uzly.Features(i).ToConnection.IsValid AndAlso String.Equals(usek.sellaTiaID, uzly.Features(i).ToConnection.FeatureID) Then
                ' nasteveni uzlu do longitudinalniho profilu vcerne celeho useku, ktery ze vcetne prislusenstvi vypustuje
                ' PRO TYTO UZLY SE MUSI DAT NAJIT CELE NAVAZUJICI LINIE TAK, ABY SE TAKE NAHRADILA VSTUPNI DATA
                connected_to_usek = GetNodeConnectedPipesLeadingIn(uzly.Features(i))
                If connected_to_usek IsNot Nothing AndAlso connected_to_usek.Count = 1 Then
                    UpdateNodeData(sellaTiaLP, uzly.Features(i), Nothing, connected_to_usek(0), False)
                    UpdatePipeData(sellaTiaLP, connected_to_usek(0))
                Else
                    UpdateNodeData(sellaTiaLP, uzly.Features(i), Nothing, Nothing, False)
                End If
            End If
        Next i
    End Sub
#End Region
#End Region

#Region "MORE PRIVATE FUNCTIONS FOR READING MORE CALC AND MORE INVERT ELEVATIONS"

    ''' <summary>
    ''' get_DownstreamWaterLevel
    ''' </summary>
    ''' <param name="uzel"></param>
    ''' <param name="upstr_usek"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetNodeUpstreamWaterLevel(ByVal uzel As IFeature, ByVal upstr_usek As IFeature) As Double
        ' Takes the higher of the incoming pipe's maximum downstream water level (or its real one
        ' when no maximum exists) and the node's maximum, e.g. 246.10 and 246.40 give 246.40.
        ' Without either, it falls back to the pipe's downstream invert and then to the node
        ' invert.
        Dim max_dwn_wtr_lev As Double = Integer.MaxValue
        If upstr_usek IsNot Nothing AndAlso String.Equals(upstr_usek.Parent.Name, "k_usek") Then
            max_dwn_wtr_lev = GetPipeMaxDownstreamWaterLevel(upstr_usek)
            If max_dwn_wtr_lev = Integer.MaxValue Then
                max_dwn_wtr_lev = GetPipeRealDownstreamWaterLevel(upstr_usek)
            End If
        End If
        Dim max_node_wtr_lev As Double = GetNodeMaxWaterLevel(uzel)
        If max_dwn_wtr_lev <> Integer.MaxValue AndAlso max_node_wtr_lev <> Integer.MaxValue Then
            If max_dwn_wtr_lev > max_node_wtr_lev Then
                Return max_dwn_wtr_lev
            Else
                Return max_node_wtr_lev
            End If
        ElseIf max_dwn_wtr_lev <> Integer.MaxValue Then
            Return max_dwn_wtr_lev
        ElseIf max_node_wtr_lev <> Integer.MaxValue Then
            Return max_node_wtr_lev
        ElseIf upstr_usek IsNot Nothing AndAlso String.Equals(upstr_usek.Parent.Name, "k_usek") Then
            ' Pokud jde o usek
            Return GetPipeDownstreamLevel(upstr_usek, False)
        End If
        Return GetNodeInvertLevel(uzel)
    End Function

    ''' <summary>
    ''' get_UpstreamWaterLevel
    ''' </summary>
    ''' <param name="uzel"></param>
    ''' <param name="dwnstr_usek"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetNodeDownstreamWaterLevel(ByVal uzel As IFeature, ByVal dwnstr_usek As IFeature) As Double
        ' Mirror for the pipe leaving the node, using its upstream-end water levels and its
        ' upstream invert.
        Dim max_ups_wtr_lev As Double = Integer.MaxValue
        If dwnstr_usek IsNot Nothing AndAlso String.Equals(dwnstr_usek.Parent.Name, "k_usek") Then
            max_ups_wtr_lev = GetPipeMaxUpstreamWaterLevel(dwnstr_usek)
            If max_ups_wtr_lev = Integer.MaxValue Then
                max_ups_wtr_lev = GetPipeRealUpstreamWaterLevel(dwnstr_usek)
            End If
        End If
        Dim max_node_wtr_lev As Double = GetNodeMaxWaterLevel(uzel)
        If max_ups_wtr_lev <> Integer.MaxValue AndAlso max_node_wtr_lev <> Integer.MaxValue Then
            If max_ups_wtr_lev > max_node_wtr_lev Then
                Return max_ups_wtr_lev
            Else
                Return max_node_wtr_lev
            End If
        ElseIf max_ups_wtr_lev <> Integer.MaxValue Then
            Return max_ups_wtr_lev
        ElseIf max_node_wtr_lev <> Integer.MaxValue Then
            Return max_node_wtr_lev
        ElseIf dwnstr_usek IsNot Nothing AndAlso String.Equals(dwnstr_usek.Parent.Name, "k_usek") Then
            ' Pokud jde o usek
            Return GetPipeUpstreamLevel(dwnstr_usek, False)
        End If
        Return GetNodeInvertLevel(uzel)
    End Function
#End Region

#Region "TERRAIN POINTS ADD TO LONG PROFILE"
    ''' <summary>
    ''' FIND TERRAIN BREAKES ALONG THE LIST OF PIPES AND ADD IT TO LONG PROFILE
    ''' </summary>
    ''' <param name="sellaTiaLP">LongProfile object</param>
    ''' <param name="ListOfUsek">List of the link features</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function FindAndInsertTerrainBreakes(ByRef sellaTiaLP As sellaTiaLongProfile, ByVal ListOfUsek As List(Of IFeature)) As Boolean
        ' Returns False when the list is empty, the DEM plugin is not loaded or it reports no
        ' terrain. Returns True once every segment was queried, even if no break was found.
        FindAndInsertTerrainBreakes = False
        If ListOfUsek IsNot Nothing AndAlso ListOfUsek.Count > 0 Then
            Dim plugin_dem As IPlugin = sellaTiaObvebexMain.sellaTiaService.GetPlugIn("sellaTia.DMT.dll")
            If plugin_dem IsNot Nothing AndAlso plugin_dem.RunFunction("is_dmt") Then
                Dim terrain_points As New List(Of unEdPoint)
                Dim node_counter As Int32 = 0
                For i As Int32 = 0 To ListOfUsek.Count - 1
                    ' Breaks are queried per polyline segment, so bends of the pipe are followed
                    ' as well.
                    For j As Int32 = 0 To ListOfUsek(i).GraphicObject.Vertexes.Count - 2
                        terrain_points.Clear()
                        plugin_dem.RunFunction("get_terrain_breaks", ListOfUsek(i).GraphicObject.Vertexes(j), ListOfUsek(i).GraphicObject.Vertexes(j + 1), terrain_points)
                        If terrain_points.Count > 0 Then
                            ' pridani uzlu
                            AddTerrainNodesToLongProfile(sellaTiaLP, terrain_points, node_counter)
                            ' The counter runs across all pipes so terrain node IDs stay unique
                            ' within one call; a later call starts again at T0.
                            node_counter = node_counter + terrain_points.Count
                        End If
                    Next j
                Next i

                FindAndInsertTerrainBreakes = True
            End If
        End If
    End Function

    ''' <summary>
    ''' ADD TERRAIN NODES INTO LONG PROFILE
    ''' </summary>
    ''' <param name="sellaTiaLP">LongProfile object</param>
    ''' <remarks></remarks>
    Private Sub AddTerrainNodesToLongProfile(ByRef sellaTiaLP As sellaTiaLongProfile, ByVal list_of_points As List(Of unEdPoint), ByVal index As Integer)
        ' index is passed ByVal, so the caller advances its own counter. Example: counter 5 with
        ' three points gives T5, T6 and T7, and the caller moves on to 8.
        For i As Integer = 0 To list_of_points.Count - 1
            ' Terrain nodes carry only position and terrain level; depth and length are NaN.
            sellaTiaLP.NodeAdd("T" & index, list_of_points(i).X, list_of_points(i).Y, CSng(list_of_points(i).Z), Single.NaN, Single.NaN, -1, String.Empty, String.Empty, -1)
            index = index + 1
        Next i
    End Sub
#End Region

    ''' <summary>
    ''' Pairs an intersection point with its distance along the pipe for sorting.
    ''' </summary>
    Private Structure strDistanceOfPoint
        Public distance As Double
        Public pt As unEdPoint
    End Structure

End Module
