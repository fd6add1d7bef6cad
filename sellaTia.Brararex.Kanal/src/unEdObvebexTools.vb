' Fills in missing hydraulic input for a sewer network model: structure geometry records, pump
' curves and switch levels, weir curves and crest data, and manhole sizes derived from the pipes
' connected to them. Each Add routine takes its feature tables from sellaTiaService, reports
' progress per feature and treats Int32.MaxValue from a getter as "value not set". Missing values
' are replaced by fixed defaults or by levels of the node at the feature's upstream end. Results
' go back through feature setters or CommonData.SetRelationData. The two geometry helpers at the
' top test whether a pipe lies inside a catchment polygon.
Imports System.Data
Imports System.Math

Imports sellaTia.TypeLib
Imports sellaTia.Common
Imports SpreadsheetGear

Partial Friend Class sellaTiaObvebexTools
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A pipe counts as inside only when its polyline centroid lies strictly inside the catchment
    ''' and at least one end vertex lies inside or on the border; if the centroid test fails, the
    ''' endpoints are never checked.
    ''' </summary>
    Private Function IsPipeInsideCatchment(ByVal catchment As IFeature, ByVal pipe As IFeature) As Boolean
        Dim CenterOfGravity As unEdPoint = GetCentroidOfPolyline(pipe.GraphicObject.Vertexes)
        If IsVertexInsideCatchmentPolygon(catchment, CenterOfGravity, False) Then
            ' Either end is enough, and touching the border counts, so a pipe that ends exactly on
            ' the catchment edge is still accepted.
            If IsVertexInsideCatchmentPolygon(catchment, pipe.GraphicObject.Vertexes(0), True) Then Return True
            If IsVertexInsideCatchmentPolygon(catchment, pipe.GraphicObject.Vertexes(pipe.GraphicObject.Vertexes.Count - 1), True) Then Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' The extent test is only a cheap pre-filter: points outside the bounding box are rejected
    ''' without the full polygon test. It uses &lt;=, so border points always reach PointInPolygon,
    ''' which alone decides whether a border counts.
    ''' </summary>
    Private Function IsVertexInsideCatchmentPolygon(ByVal catchment As IFeature, ByVal vertex As unEdPoint, Optional ByVal including_borders As Boolean = False) As Boolean
        Dim ExtendsOfPolygon As IExtends = catchment.GraphicObject.Extends
        If ExtendsOfPolygon.Xmin <= vertex.X And _
            vertex.X <= ExtendsOfPolygon.Xmax And _
            ExtendsOfPolygon.Ymin <= vertex.Y And _
            vertex.Y <= ExtendsOfPolygon.Ymax Then
            If sellaTiaObvebexMath.PointInPolygon(catchment.GraphicObject.Vertexes, vertex, including_borders) Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Creates geometry relation data for nodes whose SubType is 200 to 299. A structure gets a new
    ''' record when c_data has no row of type 1 under its ID, or when the user chose to overwrite.
    ''' Missing levels and sizes are replaced by defaults before the record is built.
    ''' </summary>
    Private Sub AddGeometryToObjects()
        Try
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_filling_structure_geometry"))
            sellaTiaObvebexMain.sellaTiaService.StartProgress()
            Dim nodeTab As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel")
            Dim dataTab As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("c_data")
            Dim dataQuery = From fr As IFeature In nodeTab.Features _
                    Where (fr.SubType > 199 AndAlso fr.SubType < 300) _
                    Select fr
            If dataQuery IsNot Nothing Then
                If dataQuery.Count > 0 Then
                    ' The answer is asked once and applies to every structure; No keeps any
                    ' geometry record that already exists.
                    Dim iresult As DialogResult = MessageBox.Show(UpdateLanguageOfTextItem("prompt_rewrite_existing_records"), _
                                                  UpdateLanguageOfTextItem("prompt_attention"), _
                                                  MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    Dim max_index As Integer = dataQuery.Count - 1
                    Dim progress As Integer = 0
                    For i As Integer = 0 To max_index
                        ' Progress is the share of items already passed, e.g. with 4 items it goes
                        ' 0, 25, 50, 75; EndProgress in Finally closes the bar.
                        progress = CInt(100 * i / (max_index + 1))
                        sellaTiaObvebexMain.sellaTiaService.ProgressValue(progress)
                        ' Apostrophes are doubled so an ID containing one still gives a valid
                        ' DataTable.Select filter literal.
                        If dataTab.DataTable.Select(String.Format("nazev='{0}' and typ={1}", dataQuery(i).sellaTiaID.Replace("'", "''"), 1)).Length = 0 OrElse iresult = DialogResult.Yes Then
                            Dim invertLev As Double = GetNodeInvertLevel(dataQuery(i))
                            ' A missing invert level becomes 0 and a missing terrain level becomes
                            ' 2, so a node with neither gets depth 2.
                            If invertLev = Int32.MaxValue Then invertLev = 0
                            Dim terainLev As Double = GetNodeTerrainLevel(dataQuery(i))
                            If terainLev = Int32.MaxValue Then terainLev = 2
                            ' Keeps terrain above invert so the depth passed below is positive.
                            ' Example: invert 5, terrain 3 are swapped to invert 3, terrain 5
                            ' (depth 2); invert 4, terrain 4 gives terrain 6 (depth 2).
                            If terainLev < invertLev Then
                                Dim cross As Double = invertLev
                                invertLev = terainLev : terainLev = cross
                            ElseIf terainLev = invertLev Then
                                terainLev = invertLev + 2
                            End If
                            Dim width As Double = GetNodeWidth(dataQuery(i))
                            ' Default sizes are also written back to the node, so the node
                            ' attributes match the geometry record built from them.
                            If width = Int32.MaxValue Then
                                width = 2
                                SetNodeWidth(dataQuery(i), width)
                            End If
                            Dim length As Double = GetNodeLength(dataQuery(i))
                            If length = Int32.MaxValue Then
                                length = 2
                                SetNodeLength(dataQuery(i), length)
                            End If
                            ' Depth is terrain minus invert, passed together with the invert
                            ' level, width and length.
                            Dim lst As List(Of List(Of Double)) = sellaTiaObvebexMain.CommonData.CreateNewObjectGeometryData(terainLev - invertLev, invertLev, width, length)
                            sellaTiaObvebexMain.CommonData.SetRelationData(dataQuery(i).sellaTiaID, enumDataType.enumObjectGeometry, lst)
                        End If
                    Next i
                End If
            End If
        Catch ex As Exception
            ' Any exception stops the loop and is logged under the method name; the Finally block
            ' still ends progress and shows the completion status.
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexTools:AddGeometryToObjects", ex, "")
        Finally
            sellaTiaObvebexMain.sellaTiaService.EndProgress()
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_structure_geometry_filled"))
        End Try
    End Sub
    ''' <summary>
    ''' Creates a relation data record for each pump selected by c_vypocet_typ=3 and links it by
    ''' name to the pump. A record is created only when none with the same name and type exists, so
    ''' existing curves are never overwritten.
    ''' </summary>
    Private Sub AddPumpCurve()
        Try
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_filling_pump_curves"))
            sellaTiaObvebexMain.sellaTiaService.StartProgress()
            Dim pumpTab As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_cerpadlo")
            Dim dataTab As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("c_data")
            Dim pumpQuery As List(Of IFeature) = pumpTab.SelectFeatures("c_vypocet_typ=3")
            If pumpQuery IsNot Nothing Then
                If pumpQuery.Count > 0 Then
                    Dim max_index As Integer = pumpQuery.Count - 1
                    Dim progress As Integer = 0
                    Dim new_name As String = String.Empty
                    Dim new_comp_type As Integer = 0
                    Dim const_delivery As Double = 0
                    For i As Integer = 0 To max_index
                        progress = CInt(100 * i / (max_index + 1))
                        sellaTiaObvebexMain.sellaTiaService.ProgressValue(progress)
                        ' An empty curve name means the pump has none yet, so a name is generated
                        ' from the pump ID and the next data table object id.
                        new_name = GetPumpCurveName(pumpQuery(i))
                        If new_name.Length < 1 Then
                            new_name = String.Format("{0}_pump_{1}", pumpQuery(i).sellaTiaID, sellaTiaObvebexMain.CommonData.GetNextObjectIdOfDataTable)
                            ' Generated names are cut to 40 characters.
                            If new_name.Length > 40 Then new_name = new_name.Substring(0, 40)
                        End If
                        new_comp_type = GetPumpComputationType(pumpQuery(i))
                        ' Type 3 is kept only for SubType 1 pumps and becomes 2 otherwise; every
                        ' other computation type passes through unchanged.
                        If new_comp_type = 3 Then
                            If pumpQuery(i).SubType = 1 Then
                                new_comp_type = 3
                            Else
                                new_comp_type = 2
                            End If
                        End If
                        If dataTab.DataTable.Select(String.Format("nazev='{0}' and typ={1}", new_name.Replace("'", "''"), new_comp_type)).Length = 0 Then
                            Dim invert_level As Double = 0
                            ' The base level is looked up only for type 3; it stays 0 when the
                            ' pump has no upstream node or that node has no invert level.
                            If new_comp_type = 3 Then
                                Dim upstreamNode As IFeature = GetPipeUpstreamNode(pumpQuery(i))
                                If upstreamNode IsNot Nothing Then
                                    invert_level = GetNodeInvertLevel(upstreamNode)
                                    If invert_level = Int32.MaxValue Then invert_level = 0
                                End If
                            End If
                            const_delivery = GetPumpConstantFlow(pumpQuery(i))
                            ' A missing constant flow defaults to 0.01.
                            If const_delivery = Int32.MaxValue Then const_delivery = 0.01
                            ' The same fixed argument 10 is also used for the weir curves in
                            ' AddWeirCurve.
                            Dim new_data As List(Of List(Of Double)) = sellaTiaObvebexMain.CommonData.CreateNewRelationData(new_comp_type, 10, invert_level, const_delivery)
                            sellaTiaObvebexMain.CommonData.SetRelationData(new_name, new_comp_type, new_data)				'//fill new data ...
                            ' The name is stored on the pump only after the data exists, so the
                            ' pump never references a record that was not created.
                            SetPumpCurveName(pumpQuery(i), new_name)
                        End If
                    Next i
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexTools:AddPumpCurve", ex, "")
        Finally
            sellaTiaObvebexMain.sellaTiaService.EndProgress()
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_pump_curves_filled"))
        End Try
    End Sub
    ''' <summary>
    ''' For every enabled pump lacking a start or stop level, derives both from the invert level of
    ''' the node at the pump's from connection: start is invert + 1 and stop is invert + 0.5.
    ''' Example: invert 102.3 gives start 103.3 and stop 102.8.
    ''' </summary>
    Private Sub AddPumpLevels()
        Try
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_filling_pump_levels"))
            sellaTiaObvebexMain.sellaTiaService.StartProgress()
            Dim nodeTab As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel")
            Dim pumpTab As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_cerpadlo")
            If pumpTab.Features IsNot Nothing Then
                If pumpTab.Features.Count > 0 Then
                    Dim max_index As Integer = pumpTab.Features.Count - 1
                    Dim progress As Integer = 0
                    Dim pumpFeature As IFeature = Nothing
                    Dim linkedNode As IFeature = Nothing
                    Dim start_lvl As Double = 0
                    Dim stop_lvl As Double = 0
                    Dim invert_lvl As Double = 0
                    For i As Integer = 0 To max_index
                        progress = CInt(100 * i / (max_index + 1))
                        sellaTiaObvebexMain.sellaTiaService.ProgressValue(progress)
                        pumpFeature = pumpTab.Features(i)
                        If pumpFeature IsNot Nothing AndAlso pumpFeature.Enabled Then
                            start_lvl = GetPumpStartLevel(pumpFeature) : stop_lvl = GetPumpStopLevel(pumpFeature)
                            ' If either level is missing, both are rewritten, so a start level
                            ' that was already set is also replaced.
                            If start_lvl = Int32.MaxValue OrElse stop_lvl = Int32.MaxValue Then
                                If pumpFeature.FromConnection IsNot Nothing Then
                                    ' The from-connection FeatureID is looked up in the node
                                    ' table; without that node or its invert level the pump is
                                    ' left unchanged.
                                    linkedNode = nodeTab.Feature(pumpFeature.FromConnection.FeatureID)
                                    If linkedNode IsNot Nothing Then
                                        invert_lvl = GetNodeInvertLevel(linkedNode)
                                        If invert_lvl <> Int32.MaxValue Then
                                            start_lvl = invert_lvl + 1
                                            stop_lvl = invert_lvl + 0.5
                                            SetPumpStartLevel(pumpFeature, start_lvl)						'//Start
                                            SetPumpStopLevel(pumpFeature, stop_lvl)							'//Stop
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next i
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexTools:AddPumpLevels", ex, "")
        Finally
            sellaTiaObvebexMain.sellaTiaService.EndProgress()
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_pump_levels_filled"))
        End Try
    End Sub

	''' <summary>
	''' Creates an HQ relation record for each weir selected by c_vypocet_typ=4 and links it to the
	''' weir by name, unless c_data already holds a type 3 row under that name.
	''' </summary>
	Private Sub AddWeirCurve()
        Try
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_filling_cso_qh_curves"))
            sellaTiaObvebexMain.sellaTiaService.StartProgress()
            Dim weirTab As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_preliv")
            Dim dataTab As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("c_data")
            Dim weirQuery As List(Of IFeature) = weirTab.SelectFeatures("c_vypocet_typ=4")
            If weirQuery IsNot Nothing Then
                If weirQuery.Count > 0 Then
                    Dim max_index As Integer = weirQuery.Count - 1
                    Dim progress As Integer = 0
                    Dim new_name As String = String.Empty
                    For i As Integer = 0 To max_index
                        progress = CInt(100 * i / (max_index + 1))
                        sellaTiaObvebexMain.sellaTiaService.ProgressValue(progress)
                        new_name = GetWeirCurveName(weirQuery(i))
                        If new_name.Length < 1 Then
                            ' Names are generated the same way as pump curve names, with "_weir_"
                            ' in place of "_pump_", and the same 40 character limit.
                            new_name = String.Format("{0}_weir_{1}", weirQuery(i).sellaTiaID, sellaTiaObvebexMain.CommonData.GetNextObjectIdOfDataTable)
                            If new_name.Length > 40 Then new_name = new_name.Substring(0, 40)
                        End If
                        If dataTab.DataTable.Select(String.Format("nazev='{0}' and typ={1}", new_name.Replace("'", "''"), 3)).Length = 0 Then
                            Dim crest_level As Double = GetWeirCrestLevel(weirQuery(i))
                            ' Without a crest level no curve is built and no name is stored on the
                            ' weir, so a later run will try that weir again.
                            If crest_level <> Int32.MaxValue Then
                                Dim new_data As List(Of List(Of Double)) = sellaTiaObvebexMain.CommonData.CreateNewRelationData(enumDataType.HQ, 10, crest_level, 0)
                                sellaTiaObvebexMain.CommonData.SetRelationData(new_name, enumDataType.HQ, new_data)				'//fill new data ...
                                SetWeirCurveName(weirQuery(i), new_name)
                            End If
                        End If
                    Next i
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexTools:AddWeirCurve", ex, "")
        Finally
            sellaTiaObvebexMain.sellaTiaService.EndProgress()
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_cso_qh_curves_filled"))
        End Try
    End Sub
    ''' <summary>
    ''' Completes weir attributes for every enabled weir: a missing overflow width becomes 2, a
    ''' missing crest level becomes upstream node invert + 0.5, and a missing overflow height
    ''' becomes upstream node terrain minus crest level. Example: invert 100 and terrain 103 give
    ''' crest 100.5 and height 2.5.
    ''' </summary>
    Private Sub AddWeirCrestData()
        Try
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_filling_cso_weir_data"))
            sellaTiaObvebexMain.sellaTiaService.StartProgress()
            Dim nodeTab As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel")
            Dim weirTab As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_preliv")
            If weirTab.Features IsNot Nothing Then
                If weirTab.Features.Count > 0 Then
                    Dim max_index As Integer = weirTab.Features.Count - 1
                    Dim progress As Integer = 0
                    Dim weirFeature As IFeature = Nothing
                    Dim linkedNode As IFeature = Nothing
                    Dim crest_level As Double = 0
                    Dim overf_width As Double = 0
                    Dim overf_height As Double = 0
                    Dim node_level As Double = 0
                    For i As Integer = 0 To max_index
                        progress = CInt(100 * i / (max_index + 1))
                        sellaTiaObvebexMain.sellaTiaService.ProgressValue(progress)
                        weirFeature = weirTab.Features(i)
                        If weirFeature IsNot Nothing AndAlso weirFeature.Enabled Then
                            overf_width = GetWeirOverflowWidth(weirFeature)
                            If overf_width = Int32.MaxValue Then
                                SetWeirOverflowWidth(weirFeature, 2)
                            End If

                            ' Both values are read before any derivation, and the node is looked
                            ' up only when at least one of them is missing.
                            crest_level = GetWeirCrestLevel(weirFeature) : overf_height = GetWeirOverflowHeight(weirFeature)
                            If crest_level = Int32.MaxValue OrElse overf_height = Int32.MaxValue Then
                                If weirFeature.FromConnection IsNot Nothing Then
                                    linkedNode = nodeTab.Feature(weirFeature.FromConnection.FeatureID)
                                    If linkedNode IsNot Nothing Then
                                        ' The crest is derived before the height on purpose, so a
                                        ' freshly derived crest can be used for the height in the
                                        ' same pass.
                                        If crest_level = Int32.MaxValue Then
                                            node_level = GetNodeInvertLevel(linkedNode)
                                            If node_level <> Int32.MaxValue Then
                                                crest_level = node_level + 0.5
                                                SetWeirCrestLevel(weirFeature, crest_level)
                                            End If
                                        End If
                                        If overf_height = Int32.MaxValue Then
                                            node_level = GetNodeTerrainLevel(linkedNode)
                                            ' When the crest could not be derived because the node
                                            ' has no invert level, it is still MaxValue and the
                                            ' height is left unset.
                                            If node_level <> Int32.MaxValue AndAlso crest_level <> Int32.MaxValue Then
                                                overf_height = node_level - crest_level
                                                SetWeirOverflowHeight(weirFeature, overf_height)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next i
                End If
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexTools:AddWeirCrestData", ex, "")
        Finally
            sellaTiaObvebexMain.sellaTiaService.EndProgress()
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_cso_weir_data_filled"))
        End Try
    End Sub

	''' <summary>
	''' Sets manhole width and length from the widest connected pipe. The user chooses between
	''' selected nodes only or all enabled nodes, and whether to overwrite. Each node gets the same
	''' value for width and length, so the result is a square plan.
	''' </summary>
	Private Sub AddNodeWidthByPipeProfile()
		Try
			sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_filling_manholes_width"))
			sellaTiaObvebexMain.sellaTiaService.StartProgress()

			Dim nodeTab As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel")
			If nodeTab.Features.Count > 0 Then
				Dim query As String = sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_for_selected_manholes_only")
				Dim ret As DialogResult = MessageBox.Show(query, sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question)
				If ret = DialogResult.Yes Then
					' These are filter strings for SelectFeatures, not display text, so the query
					' variable is reused for them.
					query = "ENABLED = True AND SELECTED = True"
				Else
					query = "ENABLED = True"
				End If
				Dim lstNodes As List(Of IFeature) = nodeTab.SelectFeatures(query)
				If lstNodes IsNot Nothing Then
					If lstNodes.Count > 0 Then
						Dim bRewrite As Boolean = False
						If MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_rewrite_existing_records"), _
									  sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_attention"), _
									  MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then bRewrite = True

                        Dim newWidth As Double = 0
						Dim nodeFeature As IFeature
						Dim lstOutPipes As List(Of IFeature)
						Dim lstInPipes As List(Of IFeature)

						Dim max_index As Integer = lstNodes.Count - 1
						Dim progress As Integer = 0
						For i As Integer = 0 To max_index
							progress = CInt(100 * i / (max_index + 1))
							sellaTiaObvebexMain.sellaTiaService.ProgressValue(progress)
							nodeFeature = lstNodes(i)

							If nodeFeature IsNot Nothing AndAlso nodeFeature.Enabled Then
                                lstOutPipes = unEdObvebexFindSelect.GetNodeConnectedPipesLeadingOut(nodeFeature)
								' Outgoing pipes are measured first with a floor of 0; that result
								' is the floor for the incoming pipes, so newWidth ends as the
								' maximum over both sets. A node with no pipes on one side gets
								' MaxValue from the helper, which is reset to 0 here.
								newWidth = GetWidthFromListOfPipes(lstOutPipes, 0)
                                If newWidth = Int32.MaxValue Then newWidth = 0
                                lstInPipes = unEdObvebexFindSelect.GetNodeConnectedPipesLeadingIn(nodeFeature)
								newWidth = GetWidthFromListOfPipes(lstInPipes, newWidth)
								If newWidth = Int32.MaxValue Then newWidth = 0
                                ' Example: a profile of 0.3 with wall thickness 0.05 gives an
                                ' outer width of 0.4; adding 0.4 makes 0.8, which rounds up to
                                ' 1.0.
                                newWidth = GetNodeWithFromPipeOuterDiameterWidth(newWidth)

                                ' Overwrite replaces both dimensions; otherwise each is written
                                ' only when it is currently unset, so one dimension can be filled
                                ' while the other is kept.
                                If bRewrite Then
									SetNodeWidth(nodeFeature, newWidth)
                                    SetNodeLength(nodeFeature, newWidth)
                                Else
                                    If GetNodeWidth(nodeFeature) = Int32.MaxValue Then
                                        SetNodeWidth(nodeFeature, newWidth)
                                    End If
                                    If GetNodeLength(nodeFeature) = Int32.MaxValue Then
                                        SetNodeLength(nodeFeature, newWidth)
                                    End If
                                End If
							End If
						Next i
					End If
				End If
			End If
		Catch ex As Exception
			sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexTools:AddNodeWidthByPipeProfile", ex, "")
		Finally
			sellaTiaObvebexMain.sellaTiaService.EndProgress()
			sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_manholes_width_filled"))
		End Try
	End Sub
	''' <summary>
	''' Returns the largest outer pipe width, or min_width when it is larger, so the result is never
	''' below min_width. A null or empty list returns Int32.MaxValue, which the caller treats as "no
	''' width".
	''' </summary>
	Private Function GetWidthFromListOfPipes(ByVal lst_of_pipes As List(Of IFeature), Optional ByVal min_width As Double = 0) As Double
		Dim width As Double = Int32.MaxValue
		If lst_of_pipes IsNot Nothing AndAlso lst_of_pipes.Count > 0 Then
			Dim material_name As String = String.Empty
			Dim profile_width As Double = 0
			Dim thickness As Double = 0
            width = min_width
			For i As Integer = 0 To lst_of_pipes.Count - 1
                ' Pipes without a profile width are skipped; a pipe with no material name or an
                ' unknown thickness counts with its bare profile width.
                profile_width = GetPipeProfileWidth(lst_of_pipes(i))
                If profile_width <> Int32.MaxValue Then
                    material_name = GetPipeMaterialName(lst_of_pipes(i))
                    If material_name.Length > 0 Then
                        thickness = GetMaterialThickness(material_name)
                        If thickness <> Int32.MaxValue Then profile_width += 2 * thickness        '//add both sides of sewer thickness ...
                    End If
                End If
				If profile_width <> Int32.MaxValue AndAlso profile_width > width Then width = profile_width     '//find max width ...
			Next i
		End If
		Return width
	End Function
	''' <summary>
	''' Adds 0.4 to the outer pipe width and rounds the sum up to the next step of 0.8, 1.0, 1.2 or
	''' 1.5. Sums of 1.5 and more pass through unchanged. Examples: 0 gives 0.4, then 0.8; 0.7 gives
	''' 1.1, then 1.2; 1.3 gives 1.7, which is kept.
	''' </summary>
	Private Function GetNodeWithFromPipeOuterDiameterWidth(ByVal pipe_outer_width As Double) As Double
		Dim node_width As Double = pipe_outer_width

        node_width += 0.4			   '//add sewer wall
		If node_width < 0.8 Then
			node_width = 0.8			 '//minimal width 80x80x100 for DN100 (Dn300 = 500x500x1500 PVC)
		ElseIf node_width < 1.0 Then
            node_width = 1.0             '//big step ...
        ElseIf node_width < 1.2 Then
			node_width = 1.2			 '//small step ...     120x120x120 for DN150
		ElseIf node_width < 1.5 Then
			node_width = 1.5
		End If
		Return node_width	 '//return node width ...
    End Function


End Class
