' Links hydraulic network features to one another and passes a network type between them: inflows
' go to their nearest node, pipe network types go to their end nodes and node types go to their
' connected catchments. House-connection pipes (SUB_TYPE 50) attach their downstream node to a
' pipe. Helper functions pick the pipes whose centroid falls inside a catchment and narrow node or
' pipe lists to the catchment's network type. The tools that write types read them back through
' GetNodeNetType, so the order that keeps values current is NetworkTypeFromPipeToNode, then
' NetworkTypeFromNodeToCatchment, then the filters. Each interactive tool asks Yes/No questions,
' drives the shared progress bar and status line, and stores the edited table back on
' sellaTiaService.
#Region "Imports"
Imports sellaTia
Imports sellaTia.TypeLib
Imports sellaTia.Common
Imports System.Data
Imports HydraVyp.Profile

#End Region

Partial Friend Class sellaTiaObvebexTools
    Inherits System.Windows.Forms.Form

#Region "Linq nastroje"

    ''' <summary>
    ''' Keeps the nodes whose network type equals the catchment's, using LINQ. If none match and the
    ''' catchment type is 1 or 2, it falls back to nodes whose c_system_odvodneni column holds 3. A
    ''' null or empty list comes back unchanged.
    ''' </summary>
    Private Function FilterListOfNodesByCatchmentSubtype_Linq(ByVal catchment As IFeature, ByVal lstOfNodes As List(Of IFeature)) As List(Of IFeature)
        Try
            If lstOfNodes IsNot Nothing AndAlso lstOfNodes.Count > 0 Then
                'pro prvek catchment urci jeho typ site (-1  jinak o typz povodi je jasny)
                Dim intCatchmentNetType As Integer = -1
                ' GetCatchmentNetType may return Int32.MaxValue, which is folded into -1 so that
                ' it shares the unknown-type path. With type -1 the first query then matches nodes
                ' whose own type is -1.
                intCatchmentNetType = GetCatchmentNetType(catchment)
                If intCatchmentNetType = Int32.MaxValue Then intCatchmentNetType = -1

                'Zpracovani dle typu sitetypu
                Dim qr = From f As IFeature In lstOfNodes.AsEnumerable() _
                         Where GetNodeNetType(f) = intCatchmentNetType _
                         Select f

                ' The query is lazy: Count runs it once and ToList runs it again, so
                ' GetNodeNetType is called twice for each node when there is a match.
                If qr IsNot Nothing AndAlso qr.Count > 0 Then Return qr.ToList()

                'dalsi moznost - smiseny system, sjednoceny
                Select Case intCatchmentNetType
                    ' Types -1, 0 and 3, and any value not listed, leave the Select and end at the
                    ' final Return, which hands back the whole input list unfiltered.
                    Case -1
                        Exit Select
                    Case 0
                        Exit Select
                    Case 3
                        Exit Select
                    ' For catchment types 1 and 2 the fallback reads c_system_odvodneni straight
                    ' from each DataRow. The DBNull check comes before CInt because converting
                    ' DBNull would throw. Example: catchment type 1, no type-1 nodes, two nodes
                    ' with column value 3, so those two are returned.
                    Case 1

                        '1. Fekalni kanaliy
                        qr = From f As IFeature In lstOfNodes.AsEnumerable() _
                         Where f.DataRow("c_system_odvodneni").GetType() IsNot GetType(DBNull) AndAlso CInt(f.DataRow("c_system_odvodneni")) = 3 _
                         Select f
                        If qr IsNot Nothing AndAlso qr.Count > 0 Then Return qr.ToList()

                        ' Here the result is Nothing rather than the input list, so a caller must
                        ' handle both a null and a full list.
                        Return Nothing
                    Case 2

                        '1. Fekalni kanaliy
                        qr = From f As IFeature In lstOfNodes.AsEnumerable() _
                         Where f.DataRow("c_system_odvodneni").GetType() IsNot GetType(DBNull) AndAlso CInt(f.DataRow("c_system_odvodneni")) = 3 _
                         Select f
                        If qr IsNot Nothing AndAlso qr.Count > 0 Then Return qr.ToList()

                        Return Nothing
                End Select
            End If

        Catch ex As Exception
            ' On any exception the error is logged and execution reaches the final Return, so the
            ' caller gets the original list.
            GlobalWriteError("sellaTiaObvebexTools:FilterListOfNodesByCatchmentSubtype_Linq", ex, "")
        End Try
        Return lstOfNodes

    End Function
#End Region

    ''' <summary>
    ''' Does the same job as the LINQ variant with plain loops, except that the fallback tests
    ''' GetNodeNetType for 3 rather than reading the c_system_odvodneni column.
    ''' </summary>
    Private Function FilterListOfNodesByCatchmentSubtype(ByVal catchment As IFeature, ByVal lstOfNodes As List(Of IFeature)) As List(Of IFeature)
        Try
            If lstOfNodes IsNot Nothing AndAlso lstOfNodes.Count > 0 Then
                Dim lstReturn As New List(Of IFeature)
                'pro prvek catchment urci jeho typ site (-1 bud typ neni jasny nebo jinak o typz povodi je jasny)
                Dim intCatchmentNetType As Integer = -1
                intCatchmentNetType = GetCatchmentNetType(catchment)
                If intCatchmentNetType = Int32.MaxValue Then intCatchmentNetType = -1

                'Zpracovani dle typu sitetypu
                Dim i As Integer
                ' Example: catchment type 2 and node types {2, 3, 2} give the first and third
                ' nodes.
                For i = 0 To lstOfNodes.Count - 1
                    If GetNodeNetType(lstOfNodes(i)) = intCatchmentNetType Then lstReturn.Add(lstOfNodes(i))
                Next
                'vratit uzly stejneho typu jako hledany zdroj
                If lstReturn.Count > 0 Then Return lstReturn

                'dalsi moznost - smiseny system, sjednoceny
                Select Case intCatchmentNetType
                    Case -1
                        Exit Select
                    Case 0
                        Exit Select
                    Case 3
                        Exit Select
                    ' lstReturn is still empty at this point, because a non-empty first pass has
                    ' already returned, so it collects only the type-3 nodes.
                    Case 1

                        '1. Fekalni kanaliy

                        For i = 0 To lstOfNodes.Count - 1
                            If GetNodeNetType(lstOfNodes(i)) = 3 Then lstReturn.Add(lstOfNodes(i))
                        Next
                        If lstReturn.Count > 0 Then Return lstReturn
                        ' Returns Nothing when even the type-3 fallback finds no node.
                        Return Nothing
                    Case 2

                        '1. Fekalni kanaliy
                        For i = 0 To lstOfNodes.Count - 1
                            If GetNodeNetType(lstOfNodes(i)) = 3 Then lstReturn.Add(lstOfNodes(i))
                        Next
                        If lstReturn.Count > 0 Then Return lstReturn
                        Return Nothing
                End Select
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexTools:FilterListOfNodesByCatchmentSubtype", ex, "")
        End Try
        Return lstOfNodes

    End Function


    ''' <summary>
    ''' Collects enabled pipes from table k_usek whose polyline centroid lies inside the catchment
    ''' polygon. Returns Nothing when no pipe qualifies.
    ''' </summary>
    Private Function GetListOfPipesWithCentroidInsideCatchment(ByVal catchment As IFeature) As List(Of IFeature)
        Dim lstReturn As List(Of IFeature) = Nothing
        Try
            Dim tblPipes As IFeatureTable = sellaTiaService.Table("k_usek")
            If tblPipes.Features.Count > 0 Then
                Dim intPipes As Integer = tblPipes.Features.Count - 1
                Dim extCatchment As IExtends = catchment.GraphicObject.Extends
                Dim polyCatchment As List(Of unEdPoint) = catchment.GraphicObject.Vertexes

                Dim polyPipeCurrent As List(Of unEdPoint)
                Dim pointCentroid As unEdPoint = Nothing
                For i As Integer = 0 To intPipes
                    If tblPipes.Features(i) IsNot Nothing AndAlso tblPipes.Features(i).Enabled Then
                        polyPipeCurrent = tblPipes.Features(i).GraphicObject.Vertexes
                        pointCentroid = sellaTiaObvebexMath.GetCentroidOfPolyline(polyPipeCurrent)
                        ' The cheap bounding-box test runs first, and AndAlso skips PointInPolygon
                        ' for centroids outside the extent.
                        If (extCatchment.Xmin <= pointCentroid.X AndAlso pointCentroid.X <= extCatchment.Xmax AndAlso _
                          extCatchment.Ymin <= pointCentroid.Y AndAlso pointCentroid.Y <= extCatchment.Ymax AndAlso _
                          sellaTiaObvebexMath.PointInPolygon(polyCatchment, pointCentroid, False)) Then
                            ' The list is created only on the first hit, which is why a catchment
                            ' with no pipes yields Nothing rather than an empty list.
                            If lstReturn Is Nothing Then lstReturn = New List(Of IFeature)
                            lstReturn.Add(tblPipes.Features(i))
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexTools:GetListOfPipesWithCentroidInsideCatchment", ex, "")
        End Try
        ' lstReturn is declared outside the Try, so after an exception the pipes found so far are
        ' still returned.
        Return lstReturn
    End Function

#Region "Linq nastroje"

    ''' <summary>
    ''' Pipe counterpart of the LINQ node filter. The first pass compares each pipe's type as read
    ''' by GetNodeNetType, and the fallback reads c_system_odvodneni.
    ''' </summary>
    Private Function FilterListOfPipesByCatchmentSubtype_Linq(ByVal catchment As IFeature, ByVal lstOfPipes As List(Of IFeature)) As List(Of IFeature)
        Try
            If lstOfPipes IsNot Nothing AndAlso lstOfPipes.Count > 0 Then
                'pro prvek catchment urci jeho typ site (-1 bud typ neni jasny nebo jinak o typz povodi je jasny)
                Dim intCatchmentNetType As Integer = -1
                intCatchmentNetType = GetCatchmentNetType(catchment)
                If intCatchmentNetType = Int32.MaxValue Then intCatchmentNetType = -1

                'Zpracovani dle typu sitetypu
                Dim qr = From f As IFeature In lstOfPipes.AsEnumerable() _
                         Where GetNodeNetType(f) = intCatchmentNetType _
                         Select f

                ' A query expression is never Nothing, so Count is safe here without a null test.
                If qr.Count > 0 Then Return qr.ToList()


                'vratit uzly stejneho typu jako hledany zdroj

                'dalsi moznost - smiseny system, sjednoceny
                Select Case intCatchmentNetType
                    Case -1
                        Exit Select
                    Case 0
                        Exit Select
                    Case 3
                        Exit Select
                    ' For catchment types 1 and 2, pipes whose c_system_odvodneni column is 3 are
                    ' accepted when no pipe matched exactly. Null column values are skipped.
                    Case 1

                        '1. Fekalni kanaliy
                        qr = From f As IFeature In lstOfPipes.AsEnumerable() _
                             Where f.DataRow("c_system_odvodneni").GetType() IsNot GetType(DBNull) AndAlso CInt(f.DataRow("c_system_odvodneni")) = 3 _
                             Select f
                        If qr.Count > 0 Then Return qr.ToList()

                        Return Nothing
                    Case 2
                        '1. Fekalni kanaliy
                        qr = From f As IFeature In lstOfPipes.AsEnumerable() _
                             Where f.DataRow("c_system_odvodneni").GetType() IsNot GetType(DBNull) AndAlso CInt(f.DataRow("c_system_odvodneni")) = 3 _
                             Select f
                        If qr.Count > 0 Then Return qr.ToList()
                        Return Nothing
                End Select
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexTools:FilterListOfPipesByCatchmentSubtype_Linq", ex, "")
        End Try
        Return lstOfPipes

    End Function
#End Region


    ''' <summary>
    ''' Loop version of the pipe filter. It reads types through GetPipeNetType both for the exact
    ''' match and for the type-3 fallback. Other catchment types return the full list.
    ''' </summary>
    Private Function FilterListOfPipesByCatchmentSubtype(ByVal catchment As IFeature, ByVal lstOfPipes As List(Of IFeature)) As List(Of IFeature)
        Try
            If lstOfPipes IsNot Nothing AndAlso lstOfPipes.Count > 0 Then
                Dim lstReturn As New List(Of IFeature)
                'pro prvek catchment urci jeho typ site (-1 bud typ neni jasny nebo jinak o typz povodi je jasny)
                Dim intCatchmentNetType As Integer = -1
                intCatchmentNetType = GetCatchmentNetType(catchment)
                If intCatchmentNetType = Int32.MaxValue Then intCatchmentNetType = -1

                'Zpracovani dle typu sitetypu
                Dim i As Integer
                For i = 0 To lstOfPipes.Count - 1
                    If GetPipeNetType(lstOfPipes(i)) = intCatchmentNetType Then lstReturn.Add(lstOfPipes(i))
                Next
                If lstReturn.Count > 0 Then Return lstReturn

                'vratit uzly stejneho typu jako hledany zdroj

                'dalsi moznost - smiseny system, sjednoceny
                Select Case intCatchmentNetType
                    Case -1
                        Exit Select
                    Case 0
                        Exit Select
                    Case 3
                        Exit Select
                    ' lstReturn is empty on entry here, so the result holds only pipes of type 3,
                    ' or is Nothing.
                    Case 1

                        '1. Fekalni kanaliy
                        For i = 0 To lstOfPipes.Count - 1
                            If GetPipeNetType(lstOfPipes(i)) = 3 Then lstReturn.Add(lstOfPipes(i))
                        Next
                        If lstReturn.Count > 0 Then Return lstReturn
                        Return Nothing
                    Case 2
                        '1. Fekalni kanaliy
                        For i = 0 To lstOfPipes.Count - 1
                            If GetPipeNetType(lstOfPipes(i)) = 3 Then lstReturn.Add(lstOfPipes(i))
                        Next
                        If lstReturn.Count > 0 Then Return lstReturn
                        Return Nothing
                End Select
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexTools:FilterListOfPipesByCatchmentSubtype", ex, "")
        End Try
        Return lstOfPipes

    End Function




    ''' <summary>
    ''' Gives each chosen node inflow (table uzlovy_vtok) a connection to the nearest chosen node in
    ''' k_uzel whose SubType is below 300.
    ''' </summary>
    Private Sub NodeInflowAssignmentToClosestNode()
        Dim bolSelectedOnly As Boolean = False
        Try
            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_connecting_node_inflows"))

            sellaTiaService.StartProgress()
            '1. Ptani se
            Dim strPrompt As String
            strPrompt = UpdateLanguageOfTextItem("prompt_for_selected_node_inlows_only")
            ' The Yes/No answer picks the filter text for SelectFeatures.
            If MessageBox.Show(strPrompt, UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then bolSelectedOnly = True

            Dim tblInflow As IFeatureTable = sellaTiaService.Table("uzlovy_vtok"), tblNodes As IFeatureTable = sellaTiaService.Table("k_uzel")
            Dim lstInflow As List(Of IFeature)
            If bolSelectedOnly Then
                strPrompt = "ENABLED=True and SELECTED=True"
            Else
                strPrompt = "ENABLED=True"
            End If
            lstInflow = tblInflow.SelectFeatures(strPrompt)
            If lstInflow IsNot Nothing AndAlso lstInflow.Count > 0 Then
                ' The flag is reused for the second question, so it is cleared first. Otherwise a
                ' Yes for inflows would force selected-only nodes.
                bolSelectedOnly = False
                strPrompt = UpdateLanguageOfTextItem("prompt_for_selected_manholes_only")
                If MessageBox.Show(strPrompt, UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    bolSelectedOnly = True
                End If
                If bolSelectedOnly Then
                    strPrompt = "ENABLED=True and SELECTED=True"
                Else
                    strPrompt = "ENABLED=True"
                End If

                Dim lstNodes As List(Of IFeature)
                lstNodes = tblNodes.SelectFeatures(strPrompt)


                If lstNodes IsNot Nothing AndAlso lstNodes.Count > 0 Then
                    Dim h As Integer = lstInflow.Count - 1
                    Dim hNodes As Integer = lstNodes.Count - 1

                    Dim progress As Integer = 0
                    Dim bestIndex As Integer
                    Dim bestDistance As Double
                    For i As Integer = 0 To h
                        ' Example: 4 inflows give 0, 25, 50 and 75, so the bar never shows 100
                        ' inside the loop.
                        progress = CInt(100 * i / (h + 1))
                        sellaTiaService.ProgressValue(progress)

                        ' Clears any earlier link first, so an inflow with no qualifying node ends
                        ' up unconnected rather than keeping a stale one.
                        lstInflow(i).ToConnection = Nothing

                        bestIndex = -1
                        For jj As Integer = 0 To hNodes

                            Dim dbDistance = sellaTiaObvebexMath.PointToPointDistance(lstInflow(i).GraphicObject.Vertex(0), lstNodes(jj).GraphicObject.Vertex(0), False)
                            ' Distances use the first vertex of each geometry. A node with SubType
                            ' 300 or more is never taken, and bestIndex stays -1 until a
                            ' qualifying node is seen, so that node is then accepted whatever its
                            ' distance.
                            If bestIndex = -1 OrElse dbDistance < bestDistance Then
                                If lstNodes(jj).SubType < 300 Then
                                    bestIndex = jj
                                    bestDistance = dbDistance
                                End If
                            End If
                        Next

                        ' bestIndex is still -1 only when no node with SubType below 300 was
                        ' found.
                        If bestIndex > -1 Then

                            lstInflow(i).ToConnection = objFactory.GetNewFeatureConnection("k_uzel", lstNodes(bestIndex).sellaTiaID)
                        End If

                    Next i
                End If
            End If
            ' Stores the edited inflow table back on the service.
            sellaTiaService.Table("uzlovy_vtok") = tblInflow
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexTools:NodeInflowAssignmentToClosestNode", ex, "")
        Finally
            ' Finally always ends the progress bar and reports completion, even after a logged
            ' error.
            sellaTiaService.EndProgress()
            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_node_inflows_connected"))
        End Try

    End Sub


    ''' <summary>
    ''' Copies network types from pipes onto their end nodes. Type 3 outranks 1 and 2 whenever pipes
    ''' of different types meet at a node.
    ''' </summary>
    Private Sub NetworkTypeFromPipeToNode()
        Dim bolSelectedOnly As Boolean = False
        sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_assigning_network_type"))
        sellaTiaService.StartProgress()
        '1. Ptani se
        Dim strPrompt As String
        strPrompt = UpdateLanguageOfTextItem("prompt_for_selected_pipes_only")
        If MessageBox.Show(strPrompt, UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then bolSelectedOnly = True

        Dim tblPipes As IFeatureTable = sellaTiaService.Table("k_usek"), tblNodes As IFeatureTable = sellaTiaService.Table("k_uzel")
        Dim lstPipes As List(Of IFeature)
        If bolSelectedOnly Then
            strPrompt = "ENABLED=True and SELECTED=True"
        Else
            strPrompt = "ENABLED=True"
        End If
        lstPipes = tblPipes.SelectFeatures(strPrompt)

        If lstPipes IsNot Nothing AndAlso lstPipes.Count > 0 Then

            Dim h As Integer = lstPipes.Count - 1
            Dim progress As Integer = 0

            Dim netPipeType As Integer = -1
            Dim netNode1 As Integer = -1
            Dim nodUpstream As IFeature = Nothing
            Dim nodDownstream As IFeature = Nothing

            'Vymazat vsechny sitove typy u uzlu - jsou prazdne jako vychozi stav
            netPipeType = -1
            For i As Integer = 0 To h
                progress = CInt(100 * i / (h + 1))
                sellaTiaService.ProgressValue(progress)

                nodUpstream = GetPipeUpstreamNode(lstPipes(i))
                SetNodeNetType(nodUpstream, netPipeType)

                nodDownstream = GetPipeDownstreamNode(lstPipes(i))
                SetNodeNetType(nodDownstream, netPipeType)
            Next

            ' Second pass: the progress bar runs from 0 again.
            For i As Integer = 0 To h
                progress = CInt(100 * i / (h + 1))
                sellaTiaService.ProgressValue(progress)

                netPipeType = GetPipeNetType(lstPipes(i))
                nodUpstream = GetPipeUpstreamNode(lstPipes(i))
                netNode1 = GetNodeNetType(nodUpstream)
                ' An unset node takes the pipe's type. A node of type 1 or 2 changes only to 3,
                ' and type 3 is never changed. Example: pipes of types 2, 1 and 3 in that order
                ' give -1, then 2, then 2 again, then 3. Pipes 1 then 2 leave 1, so the result
                ' depends on pipe order. A node set to 0 matches no branch and stays 0.
                If netNode1 = -1 Then
                    SetNodeNetType(nodUpstream, netPipeType)
                ElseIf netNode1 = 2 Then
                    If netPipeType = 3 Then
                        SetNodeNetType(nodUpstream, netPipeType)
                    End If
                ElseIf netNode1 = 1 Then

                    If netPipeType = 3 Then
                        SetNodeNetType(nodUpstream, netPipeType)
                    End If

                ElseIf netNode1 = 3 Then
                    'nic - je to horsi typ podle moznosti
                End If

                ' The downstream node follows the same rules as the upstream node.
                nodDownstream = GetPipeDownstreamNode(lstPipes(i))
                netNode1 = GetNodeNetType(nodDownstream)
                If netNode1 = -1 Then
                    SetNodeNetType(nodDownstream, netPipeType)
                ElseIf netNode1 = 2 Then
                    If netPipeType = 3 Then
                        SetNodeNetType(nodDownstream, netPipeType)
                    End If
                ElseIf netNode1 = 1 Then

                    If netPipeType = 3 Then
                        SetNodeNetType(nodDownstream, netPipeType)
                    End If
                ElseIf netNode1 = 3 Then
                    'nic - je to horsi typ podle moznosti
                End If
            Next
        End If
        ' Stores the node table back on the service. This Sub has no Try, so an exception leaves
        ' the progress bar running.
        sellaTiaService.Table("k_uzel") = tblNodes
        sellaTiaService.EndProgress()
        sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_network_type_assigned"))
    End Sub

    ''' <summary>
    ''' Copies each chosen node's network type onto every catchment linked to it through
    ''' GetNodeConnectedCatchments.
    ''' </summary>
    Private Sub NetworkTypeFromNodeToCatchment()
        Dim bolSelectedOnly As Boolean = False
        sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_assigning_network_type"))
        sellaTiaService.StartProgress()
        '1. Ptani se
        Dim strPrompt As String
        strPrompt = UpdateLanguageOfTextItem("prompt_for_selected_manholes_only")
        If MessageBox.Show(strPrompt, UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            bolSelectedOnly = True
        End If
        Dim tblNodes As IFeatureTable = sellaTiaService.Table("k_uzel"), tblCatchments As IFeatureTable = sellaTiaService.Table("povodi")
        Dim lstNodes As List(Of IFeature)
        If bolSelectedOnly Then
            strPrompt = "ENABLED=True and SELECTED=True"
        Else
            strPrompt = "ENABLED=True"
        End If

        lstNodes = tblNodes.SelectFeatures(strPrompt)

        If lstNodes IsNot Nothing AndAlso lstNodes.Count > 0 Then
            Dim h As Integer = lstNodes.Count - 1
            Dim progress As Integer = 0

            Dim netNodeType As Integer = -1
            Dim lstCatchmentsForNode As List(Of IFeature) = Nothing
            For i As Integer = 0 To h
                progress = CInt(100 * i / (h + 1))
                sellaTiaService.ProgressValue(progress)

                netNodeType = GetNodeNetType(lstNodes(i))
                ' A catchment linked to several nodes ends with the type of the node processed
                ' last.
                lstCatchmentsForNode = GetNodeConnectedCatchments(lstNodes(i))
                If lstCatchmentsForNode IsNot Nothing AndAlso lstCatchmentsForNode.Count > 0 Then
                    For j As Integer = 0 To lstCatchmentsForNode.Count - 1
                        SetCatchmentNetType(lstCatchmentsForNode(j), netNodeType)
                    Next

                End If

            Next
        End If

        ' Stores the catchment table back on the service.
        sellaTiaService.Table("povodi") = tblCatchments
        sellaTiaService.EndProgress()
        sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_network_type_assigned"))


    End Sub

    ''' <summary>
    ''' For house-connection pipes (SUB_TYPE 50), takes the downstream node and links it to the
    ''' first non-house pipe that passes within 0.1 of the node's first vertex.
    ''' </summary>
    Private Sub HouseConnectionToNodeToConnection()
        sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_assigning_house_connection"))
        sellaTiaService.StartProgress()
        Dim tblPipes As IFeatureTable = sellaTiaService.Table("k_usek")
        Dim lstHouses As List(Of IFeature)
        If tblPipes.Features.Count > 0 Then
            Dim strPrompt As String = UpdateLanguageOfTextItem("prompt_for_selected_pipes_only")

            If MessageBox.Show(strPrompt, UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' The house-connection filter is SUB_TYPE = 50. A Yes also limits it to selected
                ' pipes.
                strPrompt = "SUB_TYPE = 50 AND ENABLED = True AND SELECTED = True"
            Else
                strPrompt = "SUB_TYPE = 50 AND ENABLED = True"
            End If

            lstHouses = tblPipes.SelectFeatures(strPrompt)
            If lstHouses IsNot Nothing AndAlso lstHouses.Count > 0 Then

                Dim hshPolygonCurrent As unEdPoint = Nothing
                Dim hshPointFoundOnFirstGeometry As unEdPoint = Nothing
                Dim hshPointFoundOnSecondGeometry As unEdPoint = New unEdPoint
                Dim dbDistance As Double = Nothing
                Dim snnDistance As Single = 0
                Dim nodDownstream As IFeature = Nothing
                Dim bestFeature As IFeature = Nothing


                Dim h As Integer = lstHouses.Count - 1
                Dim h2 As Integer = tblPipes.Features.Count - 1
                Dim progress As Integer = 0

                For i As Integer = 0 To h

                    progress = CInt(100 * i / (h + 1))
                    sellaTiaService.ProgressValue(progress)

                    nodDownstream = GetPipeDownstreamNode(lstHouses(i))
                    If nodDownstream IsNot Nothing AndAlso nodDownstream.Enabled Then

                        ' The downstream node's SubType is set to 199 even when it already has a
                        ' connection.
                        If nodDownstream.SubType <> 199 Then nodDownstream.SubType = 199
                        ' An existing connection is kept. Only unconnected nodes are searched.
                        If nodDownstream.ToConnection Is Nothing Then

                            hshPolygonCurrent = nodDownstream.GraphicObject.Vertexes(0)

                            hshPointFoundOnFirstGeometry = New unEdPoint
                            Dim netNodeType = GetNodeNetType(nodDownstream)
                            bestFeature = Nothing
                            For j As Integer = 0 To h2
                                ' Candidate targets are enabled pipes from the whole table that
                                ' are not house connections themselves.
                                If tblPipes.Features(j) IsNot Nothing AndAlso tblPipes.Features(j).Enabled AndAlso tblPipes.Features(j).SubType <> 50 Then
                                    ' The loop stops at the first pipe under the 0.1 threshold, in
                                    ' table order, which need not be the closest one.
                                    If sellaTiaObvebexMath.PointToPolylineDistance(tblPipes.Features(j).GraphicObject.Vertexes, hshPolygonCurrent, hshPointFoundOnSecondGeometry, dbDistance, True) < 0.1 Then
                                        snnDistance = CSng(dbDistance)
                                        hshPointFoundOnFirstGeometry.Copy(hshPointFoundOnSecondGeometry)
                                        bestFeature = tblPipes.Features(j)
                                        Exit For
                                    End If
                                End If
                            Next
                            If bestFeature IsNot Nothing Then
                                ' The connection stores the pipe table name, the pipe ID, and the
                                ' dbDistance value left by the call, cast to Single.
                                nodDownstream.ToConnection = objFactory.GetNewFeatureConnection(tblPipes.Name, bestFeature.sellaTiaID, snnDistance)
                            End If
                        End If
                    End If
                Next
            End If
        End If
        ' Runs even when no house connection was found. This Sub has no Try, so an exception skips
        ' it.
        sellaTiaService.EndProgress()
        sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_house_connection_assigned"))
    End Sub

End Class
