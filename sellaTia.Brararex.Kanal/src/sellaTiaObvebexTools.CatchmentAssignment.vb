' Repairs invert levels between nodes of table k_uzel and pipes of table k_usek, and links
' catchments of table povodi to nodes and pipes. Each routine follows the same frame. It shows a
' status text and starts progress, asks whether to work on selected features only, and selects
' features with an ENABLED/SELECTED filter string. It then loops while reporting a percentage,
' logs any exception through GlobalWriteError and ends progress in Finally. Catchment-to-node
' links are kept in the catchment's ToConnection as a k_uzel connection, and pipe-to-catchment
' links are written by SetPipeConnectedCatchment with the catchment's sellaTiaID. Integer.MaxValue
' marks a missing level or net type: getter results are compared with it, and setters write it to
' clear a pipe end level.
Imports sellaTia.Common
Imports sellaTia.TypeLib

Partial Friend Class sellaTiaObvebexTools
  Inherits System.Windows.Forms.Form

#Region "Other functions"

  ''' <summary>
  ''' Regeneration of 'Invert_down' or 'Invert_up' levels for selected pipes
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub PipeLevelAndNodeInvertRegeneration()
    ' For every node, finds the lowest level among its connected pipe ends and lowers the node
    ' invert to it. It then clears the pipe end levels that lie at or below that invert. Example:
    ' invert 250.5, outgoing pipe upstream end 250.2 and incoming pipe downstream end 250.8 give a
    ' minimum of 250.2. The invert becomes 250.2, the outgoing end is set to Integer.MaxValue and
    ' the incoming end keeps 250.8.
    Dim PipeEndLevel As Double
    Dim MinPipeEndLevel As Double
    Dim NodeInvertLevel As Double
    Dim SelectedNodes As List(Of IFeature)
    Dim UpstrPipeList As List(Of IFeature)
    Dim DownstrPipeList As List(Of IFeature)
    Dim UpstrNode As IFeature
    Dim tblNodes As IFeatureTable
    Dim SelectString As String
    Dim i, j, pb_value, n As Integer

    Try
      sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_restoring_connection_pipes_to_manhole_invert"))
      sellaTiaService.StartProgress()

      SelectString = UpdateLanguageOfTextItem("prompt_for_selected_manholes_only")
      ' Answering Yes restricts the run to selected nodes; No processes every enabled node.
      If MessageBox.Show(SelectString, UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
        SelectString = "ENABLED = True AND SELECTED = True"
      Else
        SelectString = "ENABLED = True"
      End If

      tblNodes = sellaTiaService.Table("k_uzel")
      SelectedNodes = tblNodes.SelectFeatures(SelectString)

      ' Exit Sub inside Try still runs Finally, so progress is ended and the completion status is
      ' shown even when nothing matched.
      If SelectedNodes Is Nothing OrElse SelectedNodes.Count < 1 Then Exit Sub
      n = SelectedNodes.Count - 1
      pb_value = 0

      For i = 0 To n
        ' Percentage of items done before this one: with 4 items the bar shows 0, 25, 50 and 75,
        ' and the loop never sends 100.
        pb_value = CInt(100 * i / (n + 1))
        sellaTiaService.ProgressValue(pb_value)

        UpstrNode = SelectedNodes(i)
        If UpstrNode Is Nothing OrElse Not UpstrNode.Enabled Then
          Continue For
        End If

        ' Double.MaxValue means no pipe end level has been found yet; pipe ends that read
        ' Integer.MaxValue carry no level and are skipped.
        MinPipeEndLevel = Double.MaxValue
        NodeInvertLevel = GetNodeInvertLevel(UpstrNode)

        UpstrPipeList = GetNodeConnectedPipesLeadingOut(UpstrNode)
        If UpstrPipeList IsNot Nothing AndAlso UpstrPipeList.Count > 0 Then
          For j = 0 To UpstrPipeList.Count - 1
            PipeEndLevel = GetPipeUpstreamLevel(UpstrPipeList.Item(j), True)
            If PipeEndLevel <> Integer.MaxValue Then
              If MinPipeEndLevel > PipeEndLevel Then MinPipeEndLevel = PipeEndLevel
            End If
          Next
        End If

        DownstrPipeList = GetNodeConnectedPipesLeadingIn(UpstrNode)
        If DownstrPipeList IsNot Nothing AndAlso DownstrPipeList.Count > 0 Then
          For j = 0 To DownstrPipeList.Count - 1
            PipeEndLevel = GetPipeDownstreamLevel(DownstrPipeList.Item(j), True)
            If PipeEndLevel <> Integer.MaxValue Then
              If MinPipeEndLevel > PipeEndLevel Then MinPipeEndLevel = PipeEndLevel
            End If
          Next
        End If

        ' The invert is replaced only when some pipe end had a level, and then only if the node
        ' had no invert or its invert lay above the minimum.
        If MinPipeEndLevel <> Double.MaxValue Then
          If NodeInvertLevel = Integer.MaxValue OrElse NodeInvertLevel > MinPipeEndLevel Then NodeInvertLevel = MinPipeEndLevel
        End If
        ' The invert is written back on every pass, including when it did not change.
        SetNodeInvertLevel(UpstrNode, NodeInvertLevel)

        ' Levels are read again and compared with the final invert. After lowering, every end
        ' equal to the minimum is cleared. When an invert strictly below all ends was kept, no end
        ' qualifies.
        If UpstrPipeList IsNot Nothing AndAlso UpstrPipeList.Count > 0 Then
          For j = 0 To UpstrPipeList.Count - 1
            PipeEndLevel = GetPipeUpstreamLevel(UpstrPipeList.Item(j), True)
            If PipeEndLevel <> Integer.MaxValue AndAlso PipeEndLevel <= NodeInvertLevel Then
              SetPipeUpstreamLevel(UpstrPipeList.Item(j), Integer.MaxValue)
            End If
          Next
        End If

        If DownstrPipeList IsNot Nothing AndAlso DownstrPipeList.Count > 0 Then
          For j = 0 To DownstrPipeList.Count - 1
            PipeEndLevel = GetPipeDownstreamLevel(DownstrPipeList.Item(j), True)
            If PipeEndLevel <> Integer.MaxValue AndAlso PipeEndLevel <= NodeInvertLevel Then
              SetPipeDownstreamLevel(DownstrPipeList.Item(j), Integer.MaxValue)
            End If
          Next
        End If
      Next

    Catch ex As Exception
      GlobalWriteError("sellaTiaObvebexTools:PipeLevelAndNodeInvertRegeneration", ex, "")
    Finally
      sellaTiaService.EndProgress()
      sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_connection_pipes_to_manhole_invert_restored"))
    End Try

  End Sub

  ''' <summary>
  ''' Regeneration of 'Invert_down' or 'Invert_up' levels for selected pipes
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub PipeLevelByConnectedStructureInvert()
    ' Checks both ends of each pipe against the invert of the node at that end, and clears the
    ' pipe end level wherever the node invert lies above it. An end is left alone when either
    ' level is missing or no node is found there. Example: upstream end 250.6 with node invert
    ' 251.0 clears the upstream end.
    Dim SelectedPipes As List(Of IFeature)
    Dim PipeInvertLevel As Double
    Dim NodeInvertLevel As Double
    Dim ConnectedNode As IFeature
    Dim tblKanal As IFeatureTable
    Dim SelectString As String
    Dim i, pb_value, n As Integer

    Try
      sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_restoring_connection_pipes_to_manhole_invert"))
      sellaTiaService.StartProgress()

      SelectString = UpdateLanguageOfTextItem("prompt_for_selected_pipes_only")
      If MessageBox.Show(SelectString, UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
        SelectString = "ENABLED = True AND SELECTED = True"
      Else
        SelectString = "ENABLED = True"
      End If

      tblKanal = sellaTiaService.Table("k_usek")
      SelectedPipes = tblKanal.SelectFeatures(SelectString)

      ' Exit Sub inside Try still runs Finally, so the progress bar is closed on an empty
      ' selection.
      If SelectedPipes Is Nothing OrElse SelectedPipes.Count < 1 Then Exit Sub
      n = SelectedPipes.Count - 1
      pb_value = 0

      For i = 0 To n
        pb_value = CInt(100 * i / (n + 1))
        sellaTiaService.ProgressValue(pb_value)

        If SelectedPipes(i) Is Nothing Then Continue For

        PipeInvertLevel = GetPipeUpstreamLevel(SelectedPipes.Item(i), True)
        If PipeInvertLevel <> Integer.MaxValue Then
          ConnectedNode = GetPipeUpstreamNode(SelectedPipes.Item(i))
          If ConnectedNode IsNot Nothing Then
            NodeInvertLevel = GetNodeInvertLevel(ConnectedNode)
            If NodeInvertLevel <> Integer.MaxValue Then
              If NodeInvertLevel > PipeInvertLevel Then
                SetPipeUpstreamLevel(SelectedPipes.Item(i), Integer.MaxValue)
                ' Each cleared end flips the pipe's Selected flag. A pipe with one cleared end
                ' changes its selection, while a pipe with both ends cleared ends up as it
                ' started.
                SelectedPipes.Item(i).Selected = Not SelectedPipes.Item(i).Selected
              End If
            End If
          End If
        End If

        ' The downstream end is checked regardless of what happened at the upstream end.
        PipeInvertLevel = GetPipeDownstreamLevel(SelectedPipes.Item(i), True)
        If PipeInvertLevel <> Integer.MaxValue Then
          ConnectedNode = GetPipeDownstreamNode(SelectedPipes.Item(i))
          If ConnectedNode IsNot Nothing Then
            NodeInvertLevel = GetNodeInvertLevel(ConnectedNode)
            If NodeInvertLevel <> Integer.MaxValue Then
              If NodeInvertLevel > PipeInvertLevel Then
                SetPipeDownstreamLevel(SelectedPipes.Item(i), Integer.MaxValue)
                SelectedPipes.Item(i).Selected = Not SelectedPipes.Item(i).Selected
              End If
            End If
          End If
        End If

      Next

    Catch ex As Exception
      GlobalWriteError("sellaTiaObvebexTools:PipeLevelByConnectedStructureInvert", ex, "")
    Finally
      sellaTiaService.EndProgress()
      sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_connection_pipes_to_manhole_invert_restored"))
    End Try
  End Sub

  ''' <summary>
  ''' Do catchment to node connection oriented on subtype
  ''' </summary>
  ''' <param name="IsUpstrNode">Is catchment connected to upstream node of pipe</param>
  ''' <remarks></remarks>
  Private Sub CatchmentAssignmentToNodeOfPipeBySuptype(ByVal IsUpstrNode As Boolean)
    ' Links each catchment to one node and then to one pipe at that node. Candidates are the nodes
    ' inside the catchment that pass the subtype filter; if there are none, pipes whose centroid
    ' lies in the catchment are used instead. IsUpstrNode decides whether a pipe's upstream or
    ' downstream node is taken. It also decides whether outgoing or incoming pipes of the chosen
    ' node receive the catchment ID.
    Dim CatchmentList As List(Of IFeature)
    Dim PipeList, PipeListSingle As List(Of IFeature)
    Dim NodeList As List(Of IFeature)
    Dim CatchmentTable, PipeTable As IFeatureTable
    Dim str As String
    Dim i, j, n, k, l As Integer
    Dim bAllCatchments As Boolean
    Dim pb_value As Integer
    Dim connectedNode As IFeature

    Try
      sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_connecting_catchments"))
      sellaTiaService.StartProgress()

      bAllCatchments = False
      str = UpdateLanguageOfTextItem("prompt_for_selected_catchm_only")
      ' Yes sets bAllCatchments, which restricts the catchment selection below to selected
      ' catchments.
      If MessageBox.Show(str, UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
        bAllCatchments = True
      End If

      PipeTable = sellaTiaService.Table("k_usek")
      CatchmentTable = sellaTiaService.Table("povodi")

      ' Every enabled pipe loses its catchment link first, whatever the prompt answer. In a
      ' selected-only run, pipes belonging to unselected catchments therefore end up unlinked.
      PipeList = PipeTable.SelectFeatures("ENABLED=True")
      If PipeList IsNot Nothing AndAlso PipeList.Count > 0 Then
        For i = 0 To PipeList.Count - 1
          SetPipeConnectedCatchment(PipeList(i), "")
        Next
      End If

      If bAllCatchments Then
        str = "ENABLED=True and SELECTED=True"
      Else
        str = "ENABLED=True"
      End If
      CatchmentList = CatchmentTable.SelectFeatures(str)

      If CatchmentList IsNot Nothing AndAlso CatchmentList.Count > 0 Then
        n = CatchmentList.Count - 1
        pb_value = 0
        l = 0

        For i = 0 To n
          pb_value = CInt(100 * i / (n + 1))
          sellaTiaService.ProgressValue(pb_value)

          'Ziskame uzel, ktery vyhovuje parametrum vyberu
          CatchmentList.Item(i).ToConnection = Nothing
          ' ToConnection was cleared just above, so a catchment for which no candidate qualifies
          ' ends the pass unlinked.
          NodeList = GetListOfNodesInsideCatchment(CatchmentList.Item(i))
          NodeList = FilterListOfNodesByCatchmentSubtype_Linq(CatchmentList.Item(i), NodeList)

          If NodeList IsNot Nothing AndAlso NodeList.Count > 0 Then

            'Pokud je nalezen pouze jeden uzel - odpadni krok overeni smerovani usku a pouziti centroidu povodi
            If NodeList.Count = 1 Then

              ' A node with SubType 200 or more is never linked, so a lone node of that kind
              ' leaves the catchment unlinked.
              If NodeList.Item(0) IsNot Nothing AndAlso NodeList.Item(0).SubType < 200 Then
                CatchmentList.Item(i).ToConnection = objFactory.GetNewFeatureConnection("k_uzel", NodeList.Item(0).sellaTiaID)
              End If

            Else

              ' PipeList is reused as scratch space; it now collects every pipe leading out of the
              ' candidate nodes.
              If PipeList Is Nothing Then PipeList = New List(Of IFeature)
              PipeList.Clear()

              For j = 0 To NodeList.Count - 1

                PipeListSingle = GetNodeConnectedPipesLeadingOut(NodeList.Item(j))
                If PipeListSingle IsNot Nothing AndAlso PipeListSingle.Count > 0 Then PipeList.AddRange(PipeListSingle)
              Next

              If PipeList.Count > 0 Then

                ' Removing each candidate that is the downstream node of one of these pipes keeps
                ' only candidates not fed from another candidate. Example: nodes A, B and C with
                ' pipes A->B and B->C leave only A.
                For j = 0 To PipeList.Count - 1
                  connectedNode = GetPipeDownstreamNode(PipeList.Item(j))
                  If connectedNode IsNot Nothing AndAlso NodeList.Contains(connectedNode) Then NodeList.Remove(connectedNode)
                Next

                If NodeList.Count > 0 Then

                  ' l is fixed here; the matching loop below does not change NodeList.
                  l = NodeList.Count - 1

                  For j = 0 To PipeList.Count - 1
                    connectedNode = GetPipeUpstreamNode(PipeList.Item(j))

                    ' Only nodes that survived the removal above are matched, and they are
                    ' compared by sellaTiaID. The first pipe in PipeList order whose upstream node
                    ' matches wins.
                    For k = 0 To l
                      If connectedNode IsNot Nothing AndAlso String.Equals(connectedNode.sellaTiaID, NodeList.Item(k).sellaTiaID) Then
                        ' With IsUpstrNode the matching node itself is linked, and a SubType of
                        ' 200 or more moves on to the next candidate. Otherwise the pipe's
                        ' downstream node is linked, even though that node may have been removed
                        ' as a candidate above.
                        If IsUpstrNode Then
                          If connectedNode.SubType < 200 Then
                            CatchmentList.Item(i).ToConnection = objFactory.GetNewFeatureConnection("k_uzel", connectedNode.sellaTiaID)
                            Exit For
                          Else
                            Continue For
                          End If
                        Else
                          connectedNode = GetPipeDownstreamNode(PipeList.Item(j))
                          If connectedNode IsNot Nothing AndAlso connectedNode.SubType < 200 Then
                            CatchmentList.Item(i).ToConnection = objFactory.GetNewFeatureConnection("k_uzel", connectedNode.sellaTiaID)
                            Exit For
                          End If
                        End If
                      End If
                    Next

                    ' Scanning stops once a link is made, so the first matching pipe in PipeList
                    ' order decides.
                    If CatchmentList.Item(i).ToConnection IsNot Nothing Then
                      Exit For
                    End If

                  Next

                End If

              End If
            End If

          Else

            'ZJISTIME JESTLI MA POVODI SPECIFICKE TROUBY
            PipeList = GetListOfPipesWithCentroidInsideCatchment(CatchmentList.Item(i))
            ' Fallback when no node qualifies. Only the first filtered pipe is used, and its node
            ' is linked without the SubType check applied to nodes above.
            PipeList = FilterListOfPipesByCatchmentSubtype_Linq(CatchmentList.Item(i), PipeList)

            If PipeList IsNot Nothing AndAlso PipeList.Count > 0 Then

              If IsUpstrNode Then
                connectedNode = GetPipeUpstreamNode(PipeList.Item(0))
              Else
                connectedNode = GetPipeDownstreamNode(PipeList.Item(0))
              End If

              If connectedNode IsNot Nothing Then CatchmentList.Item(i).ToConnection = objFactory.GetNewFeatureConnection("k_uzel", connectedNode.sellaTiaID)

            End If

          End If

          ' A pipe of the chosen node now receives the catchment ID: outgoing pipes for upstream
          ' linking, incoming pipes otherwise. The other direction is tried only when the first
          ' call returns Nothing, not when it returns an empty list.
          If CatchmentList.Item(i).ToConnection IsNot Nothing Then

            'Pouze za predpokldu ze je nalezen node dosud connect
            connectedNode = sellaTiaService.Table("k_uzel").Feature(CatchmentList.Item(i).ToConnection.FeatureID)
            If IsUpstrNode Then
              PipeList = GetNodeConnectedPipesLeadingOut(connectedNode)
              If PipeList Is Nothing Then PipeList = GetNodeConnectedPipesLeadingIn(connectedNode)
            Else
              PipeList = GetNodeConnectedPipesLeadingIn(connectedNode)
              If PipeList Is Nothing Then PipeList = GetNodeConnectedPipesLeadingOut(connectedNode)
            End If

            PipeList = FilterListOfPipesByCatchmentSubtype_Linq(CatchmentList.Item(i), PipeList)
            ' Only the first pipe left after filtering gets the link.
            If PipeList IsNot Nothing AndAlso PipeList.Count > 0 Then SetPipeConnectedCatchment(PipeList.Item(0), CatchmentList.Item(i).sellaTiaID)

          End If
        Next
      End If

      ' The catchment table is assigned back to the service after all ToConnection changes.
      sellaTiaService.Table("povodi") = CatchmentTable

    Catch ex As Exception
      GlobalWriteError("sellaTiaObvebexTools:CatchmentAssignmentToNodeOfPipeBySuptype", ex, "")
    Finally
      sellaTiaService.EndProgress()
      sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_catchments_connected"))
    End Try

  End Sub

  ''' <summary>
  ''' Attacment of catchments to closest node
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub CatchmentAssignmentToClosestNode(Optional SubTypeIsImportant As Boolean = False)
    ' Works like the subtype routine, linking each catchment to a node and then to a pipe. When
    ' several nodes qualify, it picks the one nearest the catchment centroid. SubTypeIsImportant
    ' switches on the node and pipe subtype filters; when it is False, every node inside the
    ' catchment is a candidate.
    Dim CatchmentList As List(Of IFeature)
    Dim PipeList As List(Of IFeature)
    Dim NodeList As List(Of IFeature)
    Dim CatchmentTable, KanalTable As IFeatureTable
    Dim str As String
    Dim i, j, n, NearestNode_index As Integer
    Dim bAllCatchments As Boolean
    Dim pb_value As Integer
    Dim CentPoint As unEdPoint
    Dim connectedNode As IFeature
    Dim distance, nearest_distance As Double

    Try
      sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_connecting_catchments"))
      sellaTiaService.StartProgress()

      bAllCatchments = False
      str = UpdateLanguageOfTextItem("prompt_for_selected_catchm_only")
      If MessageBox.Show(str, UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
        bAllCatchments = True
      End If

      KanalTable = sellaTiaService.Table("k_usek")
      CatchmentTable = sellaTiaService.Table("povodi")

      ' All enabled pipes lose their catchment link before any catchment is processed.
      PipeList = KanalTable.SelectFeatures("ENABLED=True")
      If PipeList IsNot Nothing AndAlso PipeList.Count > 0 Then
        For i = 0 To PipeList.Count - 1
          SetPipeConnectedCatchment(PipeList(i), "")
        Next
      End If

      If bAllCatchments Then
        str = "ENABLED=True and SELECTED=True"
      Else
        str = "ENABLED=True"
      End If
      CatchmentList = CatchmentTable.SelectFeatures(str)

      If CatchmentList IsNot Nothing AndAlso CatchmentList.Count > 0 Then
        n = CatchmentList.Count - 1
        pb_value = 0
        NearestNode_index = 0
        nearest_distance = 0

        For i = 0 To n
          pb_value = CInt(100 * i / (n + 1))
          sellaTiaService.ProgressValue(pb_value)

          'Ziskame uzel, ktery vyhovuje parametrum vyberu
          CatchmentList.Item(i).ToConnection = Nothing
          NodeList = GetListOfNodesInsideCatchment(CatchmentList.Item(i))
          If SubTypeIsImportant Then NodeList = FilterListOfNodesByCatchmentSubtype_Linq(CatchmentList.Item(i), NodeList)
          If NodeList IsNot Nothing AndAlso NodeList.Count > 0 Then

            'Pokud je nalezen pouze jeden uzel - odpadni krok overeni smerovani usku a pouziti centroidu povodi
            If NodeList.Count = 1 Then
              If NodeList.Item(0) IsNot Nothing AndAlso NodeList.Item(0).SubType < 200 Then
                CatchmentList.Item(i).ToConnection = objFactory.GetNewFeatureConnection("k_uzel", NodeList.Item(0).sellaTiaID)
              End If
            Else

              CentPoint = GetCentroidOfPolygon(CatchmentList.Item(i).GraphicObject.Vertexes)
              ' NearestNode_index -1 means no candidate has been accepted yet. The first node with
              ' SubType below 200 is taken whatever its distance, and later ones only if strictly
              ' closer, so ties keep the earlier node. Example: distances 5 (SubType 210), 8
              ' (SubType 100) and 3 (SubType 120) choose the third node.
              NearestNode_index = -1
              For j = 0 To NodeList.Count - 1
                distance = PointToPointDistance(CentPoint, NodeList.Item(j).GraphicObject.Vertex(0), False)
                If NearestNode_index = -1 OrElse distance < nearest_distance Then
                  If NodeList.Item(j).SubType < 200 Then
                    NearestNode_index = j
                    nearest_distance = distance
                  End If
                End If
              Next

              ' If every candidate has SubType 200 or more, the index stays -1 and the catchment
              ' remains unlinked.
              If NearestNode_index > -1 Then CatchmentList.Item(i).ToConnection = objFactory.GetNewFeatureConnection("k_uzel", NodeList.Item(NearestNode_index).sellaTiaID)

            End If

          Else

            'ZJISTIME JESTLI MA POVODI SPECIFICKE TROUBY
            PipeList = GetListOfPipesWithCentroidInsideCatchment(CatchmentList.Item(i))
            If SubTypeIsImportant Then PipeList = FilterListOfPipesByCatchmentSubtype_Linq(CatchmentList.Item(i), PipeList)

            If PipeList IsNot Nothing AndAlso PipeList.Count > 0 Then

              ' No node lies inside the catchment, so the candidates become the distinct upstream
              ' and downstream nodes of pipes whose centroid lies in it. Only nodes with SubType
              ' below 200 are kept.
              If NodeList Is Nothing Then NodeList = New List(Of IFeature)
              NodeList.Clear()

              For j = 0 To PipeList.Count - 1
                'Pridam novy element pokud vyhovuje jak napojeni nahore tak i dole
                connectedNode = GetPipeUpstreamNode(PipeList.Item(j))
                If connectedNode IsNot Nothing AndAlso connectedNode.SubType < 200 AndAlso Not NodeList.Contains(connectedNode) Then NodeList.Add(connectedNode)

                connectedNode = GetPipeDownstreamNode(PipeList.Item(j))
                If connectedNode IsNot Nothing AndAlso connectedNode.SubType < 200 AndAlso Not NodeList.Contains(connectedNode) Then NodeList.Add(connectedNode)
              Next

              If NodeList.Count > 0 Then
                CentPoint = GetCentroidOfPolygon(CatchmentList.Item(i).GraphicObject.Vertexes)

                ' SubType was already checked while collecting, so the nearest node to the
                ' centroid wins outright here.
                NearestNode_index = -1
                For j = 0 To NodeList.Count - 1
                  distance = PointToPointDistance(CentPoint, NodeList.Item(j).GraphicObject.Vertex(0), False)
                  If NearestNode_index = -1 OrElse distance < nearest_distance Then
                    NearestNode_index = j
                    nearest_distance = distance
                  End If
                Next

                If NearestNode_index > -1 Then CatchmentList.Item(i).ToConnection = objFactory.GetNewFeatureConnection("k_uzel", NodeList.Item(NearestNode_index).sellaTiaID)
              End If

            End If

          End If

          If CatchmentList.Item(i).ToConnection IsNot Nothing Then

            'Pouze za predpokldu ze je nalezen node dosud connect
            connectedNode = sellaTiaService.Table("k_uzel").Feature(CatchmentList.Item(i).ToConnection.FeatureID)

            ' Unlike the subtype routine, incoming pipes are tried first, and outgoing pipes only
            ' when the incoming call returns Nothing.
            PipeList = GetNodeConnectedPipesLeadingIn(connectedNode)
            If PipeList Is Nothing Then PipeList = GetNodeConnectedPipesLeadingOut(connectedNode)
            If SubTypeIsImportant Then PipeList = FilterListOfPipesByCatchmentSubtype_Linq(CatchmentList.Item(i), PipeList)

            If PipeList IsNot Nothing AndAlso PipeList.Count > 0 Then
              'zda najde element k pripojeni, provede se aktualce atributu u kolektoru.
              SetPipeConnectedCatchment(PipeList.Item(0), CatchmentList.Item(i).sellaTiaID)
            End If

          End If
        Next
      End If

      ' The catchment table is written back after its ToConnection values changed.
      sellaTiaService.Table("povodi") = CatchmentTable

    Catch ex As Exception
      GlobalWriteError("sellaTiaObvebexTools:CatchmentAssignmentToClosestNode", ex, "")
    Finally
      sellaTiaService.EndProgress()
      sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_catchments_connected"))
    End Try

  End Sub

  ''' <summary>
  ''' Attacment of catchments to sewer or water pipes by subtype
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub CatchmentAssignmentCrossingPipesBySubtype()
    ' Links pipes to catchments directly, without a node. An enabled pipe gets a catchment's ID
    ' when it has no catchment link yet, its net type fits the catchment's and it lies inside the
    ' catchment. Links are not cleared first, so pipes linked earlier keep their catchment. Within
    ' a run, the first fitting catchment in list order claims a pipe.
    Dim CatchmentList As List(Of IFeature)
    Dim PipeList As List(Of IFeature)
    Dim CatchmentTable, KanalTable As IFeatureTable
    Dim str As String
    Dim n As Integer
    Dim bAllCatchments As Boolean
    Dim pb_value As Integer
    Dim catchmentSubtype, pipeSubtype, countOfIntersections, i, j As Integer
    Dim FlowProfile As String
    Dim CanConnectPipe As Boolean

    Try
      sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_connecting_catchments"))
      sellaTiaService.StartProgress()

      bAllCatchments = False
      str = UpdateLanguageOfTextItem("prompt_for_selected_catchm_only")
      If MessageBox.Show(str, UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
        bAllCatchments = True
      End If

      KanalTable = sellaTiaService.Table("k_usek")
      CatchmentTable = sellaTiaService.Table("povodi")

      PipeList = KanalTable.SelectFeatures("ENABLED=True")

      If bAllCatchments Then
        str = "ENABLED=True and SELECTED=True"
      Else
        str = "ENABLED=True"
      End If
      CatchmentList = CatchmentTable.SelectFeatures(str)

      If CatchmentList IsNot Nothing AndAlso CatchmentList.Count > 0 Then
        n = CatchmentList.Count - 1
        pb_value = 0
        catchmentSubtype = 0
        pipeSubtype = 0
        countOfIntersections = 0
        FlowProfile = String.Empty
        CanConnectPipe = False

        For i = 0 To n
          pb_value = CInt(100 * i / (n + 1))
          sellaTiaService.ProgressValue(pb_value)

          'Ziskame typ povodi
          catchmentSubtype = GetCatchmentNetType(CatchmentList.Item(i))
          ' A missing net type becomes -1, which only matches pipes whose net type is also
          ' missing.
          If catchmentSubtype = Integer.MaxValue Then catchmentSubtype = -1

          If PipeList IsNot Nothing AndAlso PipeList.Count > 0 Then

            For j = 0 To PipeList.Count - 1

              If GetPipeConnectedCatchment(PipeList(j)).Length < 1 Then

                'zjisteni o jake potrubi se jedna
                pipeSubtype = GetPipeNetType(PipeList(j))
                If pipeSubtype = Integer.MaxValue Then pipeSubtype = -1

                'zjisteni zdali ma povodi typ odpovidajici potrubi
                CanConnectPipe = False
                ' Matching rules: catchment 1 takes pipes 1 or 3, catchment 2 takes 2 or 3, and
                ' catchment 3 takes only 3. Any other catchment value takes nothing.
                If catchmentSubtype = -1 Then
                  If pipeSubtype = -1 Then CanConnectPipe = True
                ElseIf catchmentSubtype = 1 Then
                  'Pokud je povodi typu Deste
                  If pipeSubtype = 1 OrElse pipeSubtype = 3 Then CanConnectPipe = True
                ElseIf catchmentSubtype = 2 Then
                  'Pokud je povodi typu Fekalie
                  If pipeSubtype = 2 OrElse pipeSubtype = 3 Then CanConnectPipe = True
                ElseIf catchmentSubtype = 3 Then
                  'Pokud je povodi typu Mix
                  If pipeSubtype = 3 Then CanConnectPipe = True
                End If

                ' Geometry is tested only for pipes whose type fits.
                If CanConnectPipe Then
                  If IsPipeInsideCatchment(CatchmentList.Item(i), PipeList.Item(j)) Then SetPipeConnectedCatchment(PipeList.Item(j), CatchmentList.Item(i).sellaTiaID)
                End If

              End If
            Next
          End If
        Next
      End If

      ' The pipe table is assigned back to the service since pipe links changed here.
      sellaTiaService.Table("k_usek") = KanalTable

    Catch ex As Exception
      GlobalWriteError("sellaTiaObvebexTools:CatchmentAssignmentCrossingPipesBySubtype", ex, "")
    Finally
      sellaTiaService.EndProgress()
      sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_catchments_connected"))
    End Try

  End Sub

  ''' <summary>
  ''' Attacment of catchments to sewer or water pipes by its manhole or node
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub CatchmentAssignmentPipeByManhole()
    ' Copies existing catchment-to-node links onto pipes: every pipe leading out of the node in a
    ' catchment's valid ToConnection gets that catchment's ID. Nothing is cleared first. When two
    ' catchments point to the same node, the later one in list order overwrites the pipes.
    Dim ConnectedNode As IFeature
    Dim OutPipeList As List(Of IFeature)
    Dim CatchmentList As List(Of IFeature)
    Dim CatchmentTable As IFeatureTable
    Dim str As String
    Dim i, j, n As Integer
    Dim bAllCatchments As Boolean
    Dim pb_value As Integer

    Try
      sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_connecting_catchments"))
      sellaTiaService.StartProgress()

      bAllCatchments = False
      str = UpdateLanguageOfTextItem("prompt_for_selected_catchm_only")
      If MessageBox.Show(str, UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
        bAllCatchments = True
      End If

      CatchmentTable = sellaTiaService.Table("povodi")

      If bAllCatchments Then
        str = "ENABLED=True and SELECTED=True"
      Else
        str = "ENABLED=True"
      End If
      CatchmentList = CatchmentTable.SelectFeatures(str)

      ' Exit Sub inside Try still runs Finally, so progress ends on an empty selection.
      If CatchmentList Is Nothing OrElse CatchmentList.Count < 1 Then Exit Sub
      n = CatchmentList.Count - 1
      pb_value = 0

      ConnectedNode = Nothing
      OutPipeList = Nothing

      For i = 0 To n
        pb_value = CInt(100 * i / (n + 1))
        sellaTiaService.ProgressValue(pb_value)

        ' Catchments without a valid ToConnection are skipped, so this routine only acts on links
        ' set earlier, for example by the node assignment routines.
        If CatchmentList.Item(i).ToConnection IsNot Nothing AndAlso CatchmentList.Item(i).ToConnection.IsValid Then

          ConnectedNode = GetCatchmentConnectedNode(CatchmentList.Item(i))
          If ConnectedNode IsNot Nothing Then
            OutPipeList = GetNodeConnectedPipesLeadingOut(ConnectedNode)

            If OutPipeList IsNot Nothing AndAlso OutPipeList.Count > 0 Then
              For j = 0 To OutPipeList.Count - 1
                SetPipeConnectedCatchment(OutPipeList.Item(j), CatchmentList.Item(i).sellaTiaID)
              Next
            End If
          End If
        End If

      Next

    Catch ex As Exception
      GlobalWriteError("sellaTiaObvebexTools:CatchmentAssignmentPipeByManhole", ex, "")
    Finally
      sellaTiaService.EndProgress()
      sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_catchments_connected"))
    End Try

  End Sub

  ''' <summary>
  ''' Return list of nodes which are fully inside follow catchment feature
  ''' </summary>
  ''' <param name="catchment">catchment IFeature</param>
  ''' <returns>List of IFeature</returns>
  ''' <remarks></remarks>
  Private Function GetListOfNodesInsideCatchment(catchment As IFeature) As List(Of IFeature)
    ' The result stays Nothing until the first hit, so callers get Nothing rather than an empty
    ' list when no node lies inside. Nodes of every SubType are returned, and if an error is
    ' logged, the nodes found before it are still returned.
    Dim ResultFeaturelist As List(Of IFeature) = Nothing
    Dim i As Integer
    Dim ptItem As unEdPoint
    Dim PolygonExtendsCatchment As IExtends
    Dim PolygonVertexes As List(Of sellaTia.TypeLib.unEdPoint)
    Dim NodeTable As IFeatureTable = Nothing
    Dim j As Integer

    Try

      PolygonExtendsCatchment = Nothing
      PolygonVertexes = Nothing

      ' Every node of the table is scanned; missing and disabled nodes and nodes without vertices
      ' are skipped.
      NodeTable = sellaTiaService.Table("k_uzel")
      If NodeTable.Features.Count > 0 Then

        j = NodeTable.Features.Count - 1
        PolygonExtendsCatchment = catchment.GraphicObject.Extends
        PolygonVertexes = catchment.GraphicObject.Vertexes
        ptItem = Nothing

        For i = 0 To j

          If NodeTable.Features.Item(i) Is Nothing OrElse Not NodeTable.Features.Item(i).Enabled OrElse NodeTable.Features.Item(i).GraphicObject Is Nothing OrElse NodeTable.Features.Item(i).GraphicObject.NumberOfVertexes < 1 Then Continue For

          ' Only the node's first vertex is tested against the catchment.
          ptItem = NodeTable.Features.Item(i).GraphicObject.Vertexes.Item(0)
          ' The catchment's extent rejects nodes outside it before the full PointInPolygon test
          ' runs.
          If PolygonExtendsCatchment.Xmin <= ptItem.X AndAlso ptItem.X <= PolygonExtendsCatchment.Xmax AndAlso
            PolygonExtendsCatchment.Ymin <= ptItem.Y AndAlso ptItem.Y <= PolygonExtendsCatchment.Ymax Then

            If PointInPolygon(PolygonVertexes, ptItem, True) Then

              If ResultFeaturelist Is Nothing Then ResultFeaturelist = New List(Of IFeature)
              ResultFeaturelist.Add(NodeTable.Features.Item(i))

            End If
          End If

        Next

      End If

    Catch ex As Exception
      GlobalWriteError("sellaTiaObvebexTools:GetListOfNodesInsideCatchment", ex, "")
    End Try

    Return ResultFeaturelist
  End Function

#End Region

End Class
