' Provides selection-driven editing and reporting actions for the tools form. Each action shows a
' status text and progress, works on features from named tables such as "k_usek" and "k_uzel", and
' ends in a Finally block that stops the progress display. Errors are passed to GlobalWriteError
' rather than rethrown. Three actions read the ordered selection from
' GetLineFeaturesSelectionInTheRightOrder and send it to a long profile file or a docked sheet.
' The others cut pipes, swap level connections or add house connections.
' FromSelectedManholesAddHouseConnection relies on UpdateConnectionAddressOfHouseConnection to
' snap a connection point onto a pipe end node when it falls too close to it.
Imports sellaTia.TypeLib
Imports sellaTia.Common

Partial Friend Class sellaTiaObvebexTools
  Inherits System.Windows.Forms.Form


  '*** Prohodi se spojeni v trubach
  Private Sub SwapSelectedPipesConnections()
    Try
      'informace o prubehu akce
      sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_swapping_connection_elevation_selected_pipes"))
      sellaTiaService.StartProgress()

      'seznam vybranych linii
      Dim selectedPipes As List(Of IFeature) = GetListOfSelectedFeatures("k_usek")
      ' A Nothing list shows the warning below, but an empty list passes this test and the loop
      ' simply runs zero times.
      If selectedPipes IsNot Nothing Then
        ' Integer.MaxValue is used as a "no value" marker here. It is written when a level cannot
        ' be taken over, and in the relative mode any input equal to it skips the calculation.
        Dim pipeLevelFrom As Double = 0.0
        Dim pipeLevelTo As Double = 0.0
        Dim pipeInvertLevelFrom As Double = 0.0
        Dim pipeInvertLevelTo As Double = 0.0
        Dim pipeTerrainLevelFrom As Double = 0.0
        Dim pipeTerrainLevelTo As Double = 0.0
        Dim lngCount As Integer = selectedPipes.Count - 1
        Dim i As Integer = 0
        Dim intPercent As Integer = 0
        For i = 0 To lngCount
          'procentualni vyjadreni prubehu akce
          intPercent = CInt(100 * i / (lngCount + 1))
          sellaTiaService.ProgressValue(intPercent)

          'vysky hladiny - podbehu
          pipeLevelFrom = GetPipeUpstreamLevel(selectedPipes(i), False)
          pipeLevelTo = GetPipeDownstreamLevel(selectedPipes(i), False)

          'vysky terenu v ulicich na danych uzlech
          Dim node As IFeature = GetPipeUpstreamNode(selectedPipes(i))
          pipeTerrainLevelFrom = GetNodeTerrainLevel(node)
          pipeInvertLevelFrom = GetNodeInvertLevel(node)
          node = GetPipeDownstreamNode(selectedPipes(i))
          pipeTerrainLevelTo = GetNodeTerrainLevel(node)
          pipeInvertLevelTo = GetNodeInvertLevel(node)

          ' Index 0 swaps absolute levels and index 1 carries the depth below terrain across. Any
          ' other index only reads the levels and writes nothing.
          If cbSwapSelectedPipesConnections.SelectedIndex = 0 Then
            'nyni se jedna o calkovou vysku trub
            'pokud by hrozilo prylnuti
            If pipeLevelTo > pipeInvertLevelFrom Then
              'prohodim
              SetPipeUpstreamLevel(selectedPipes(i), pipeLevelTo)
            Else
              ' The swapped value is accepted only if it lies above the invert level of the node
              ' it is moved to. Otherwise the level is cleared to the marker.
              SetPipeUpstreamLevel(selectedPipes(i), Integer.MaxValue)
            End If

            If pipeLevelFrom > pipeInvertLevelTo Then
              'prohodim
              SetPipeDownstreamLevel(selectedPipes(i), pipeLevelFrom)
            Else
              SetPipeDownstreamLevel(selectedPipes(i), Integer.MaxValue)
            End If
          ElseIf cbSwapSelectedPipesConnections.SelectedIndex = 1 Then
            'pokracuju s relativnimi koty
            If pipeTerrainLevelFrom <> Integer.MaxValue AndAlso pipeLevelFrom <> Integer.MaxValue AndAlso pipeTerrainLevelTo <> Integer.MaxValue AndAlso pipeInvertLevelTo <> Integer.MaxValue Then
              'relativni navaznost podbehu
              'prevod z absolutni navaznosti na relativni
              pipeLevelFrom = pipeTerrainLevelFrom - pipeLevelFrom
              'prevedu ji do blizsi jine vysky
              pipeLevelFrom = pipeTerrainLevelTo - pipeLevelFrom
              'prohodim
              If pipeLevelFrom > pipeInvertLevelTo Then
                SetPipeDownstreamLevel(selectedPipes(i), pipeLevelFrom)
              Else
                SetPipeDownstreamLevel(selectedPipes(i), Integer.MaxValue)
              End If
            Else
              SetPipeDownstreamLevel(selectedPipes(i), Integer.MaxValue)
            End If

            ' This mirrors the block above in the other direction: the downstream depth is moved
            ' to the upstream node and checked against that node's invert level.
            If pipeTerrainLevelTo <> Integer.MaxValue AndAlso pipeLevelTo <> Integer.MaxValue AndAlso pipeTerrainLevelFrom <> Integer.MaxValue AndAlso pipeInvertLevelFrom <> Integer.MaxValue Then
              'relativni navaznost podbehu
              'prevod z absolutni navaznosti na relativni
              pipeLevelTo = pipeTerrainLevelTo - pipeLevelTo
              'prevedu ji do blizsi jine vysky
              pipeLevelTo = pipeTerrainLevelFrom - pipeLevelTo
              'prohodim
              If pipeLevelTo > pipeInvertLevelFrom Then
                SetPipeUpstreamLevel(selectedPipes(i), pipeLevelTo)
              Else
                SetPipeUpstreamLevel(selectedPipes(i), Integer.MaxValue)
              End If
            Else
              SetPipeUpstreamLevel(selectedPipes(i), Integer.MaxValue)
            End If

          End If
        Next
      Else
        MessageBox.Show(String.Format(UpdateLanguageOfTextItem("prompt_no_selection_in_table"), "k_usek"), UpdateLanguageOfTextItem("prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
      End If
    Catch ex As Exception
      GlobalWriteError("sellaTiaObvebexTools:SwapSelectedPipesConnections", ex, "")
    Finally
      ' Finally also runs after a caught error, so the progress bar and status never stay active.
      sellaTiaService.EndProgress()
      sellaTiaService.ClearStatus()
    End Try
  End Sub
  '*** Zobrazi podelny profil selekce
  Private Sub ShowLongProfileOfSelectionInWinplanModule()
    Try
      'informace o prubehu akce
      sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_creating_selection_long_prof"))
      sellaTiaService.StartProgress()

      'seznam linii
      Dim listOfLineFeature As List(Of IFeature) = GetLineFeaturesSelectionInTheRightOrder(GetListOfLineSystemFeatureTableNames("kanal"))
      If listOfLineFeature IsNot Nothing Then
        'ulozim tento stav jako xml
        SaveAndOpenLongProfFile(listOfLineFeature, "Long-Prof-Of-Selection", My.Computer.FileSystem.GetFileInfo(sellaTiaService.GetProjectName()).DirectoryName, True)
      Else
        MessageBox.Show(UpdateLanguageOfTextItem("prompt_no_selection_in_line_tables"), UpdateLanguageOfTextItem("prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
      End If
    Catch ex As Exception
      GlobalWriteError("sellaTiaObvebexTools:ShowLongProfileOfSelectionInWinplanModule", ex, "")
    Finally
      sellaTiaService.EndProgress()
      sellaTiaService.ClearStatus()
    End Try
  End Sub
  '*** Zobrazi podelny profil selekce tabulkove
  Private Sub ShowTableLongProfileOfSelection()
    Try
      'informace o prubehu akce
      sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_creating_selection_table_long_prof"))
      sellaTiaService.StartProgress()

      'seznam linii
      Dim listOfLineFeature As List(Of IFeature) = GetLineFeaturesSelectionInTheRightOrder(GetListOfLineSystemFeatureTableNames("kanal"))
      If listOfLineFeature IsNot Nothing Then
        'jedna se o koncove linie -> budu vypisovat
        'ziskani from formulare
        Dim frmTable As unEdSheet = CommonData.ShowFreeDockedSheetForm()
        If frmTable IsNot Nothing Then
          frmTable.Cursor = Cursors.WaitCursor
          frmTable.Text = UpdateLanguageOfTextItem("table_long_prof")
          'ziskani gridu
          Dim gridTables As SpreadsheetGear.Windows.Forms.WorkbookView = CType(frmTable.Controls("dataGrid"), SpreadsheetGear.Windows.Forms.WorkbookView)
          ' The cursor is reset to default only after the fill returns normally.
          FillGridBySelectionList_LongProfileTable(gridTables, listOfLineFeature)
          frmTable.Cursor = Cursors.Default
        End If
      Else
        MessageBox.Show(UpdateLanguageOfTextItem("prompt_no_selection_in_line_tables"), UpdateLanguageOfTextItem("prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
      End If
    Catch ex As Exception
      GlobalWriteError("sellaTiaObvebexTools:ShowTableLongProfileOfSelection", ex, "")
    Finally
      sellaTiaService.EndProgress()
      sellaTiaService.ClearStatus()
    End Try
  End Sub

  '*** Zobrazi tabulku staniceni, hladin v podelnom profilu
  Private Sub ShowWaterLevelTableLongProfileOfSelection()
    Try
      'informace o prubehu akce
      sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_extracting_stationing_water_level_long_prof"))
      sellaTiaService.StartProgress()

      'seznam linii
      Dim listOfLineFeature As List(Of IFeature) = GetLineFeaturesSelectionInTheRightOrder(GetListOfLineSystemFeatureTableNames("kanal"))
      If listOfLineFeature IsNot Nothing Then
        'jedna se o koncove linie -> budu vypisovat
        'ziskani from formulare
        Dim frmTable As unEdSheet = CommonData.ShowFreeDockedSheetForm()
        If frmTable IsNot Nothing Then
          frmTable.Cursor = Cursors.WaitCursor
          ' This title is set as a fixed text and does not go through UpdateLanguageOfTextItem
          ' like the other sheet titles.
          frmTable.Text = "Výpis staničení a hladin v podélném profilu"
          'ziskani gridu
          Dim gridTables As SpreadsheetGear.Windows.Forms.WorkbookView = CType(frmTable.Controls("dataGrid"), SpreadsheetGear.Windows.Forms.WorkbookView)
          ' Same flow as the long profile table, but the grid is filled with stationing and water
          ' levels of the ordered selection.
          FillGridBySelectionList_StationingAndWaterLevel(gridTables, listOfLineFeature)
          frmTable.Cursor = Cursors.Default
        End If
      Else
        MessageBox.Show(UpdateLanguageOfTextItem("prompt_no_selection_in_line_tables"), UpdateLanguageOfTextItem("prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
      End If
    Catch ex As Exception
      GlobalWriteError("sellaTiaObvebexTools:ShowWaterLevelTableLongProfileOfSelection", ex, "")
    Finally
      sellaTiaService.EndProgress()
      sellaTiaService.ClearStatus()
    End Try
  End Sub

  '*** Zobrazeni tabulky charakteristiky
  Private Sub ShowTableOfCharacteristic()
    Try
      'informace o prubehu akce
      sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_creating_character_table_selection"))
      sellaTiaService.StartProgress()

      'report pres tabulky
      Dim reportFolder As String = My.Computer.FileSystem.CombinePath(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal), "BraraRex 4.x\Report")
      Dim reportFile As String = My.Computer.FileSystem.CombinePath(reportFolder, TableOfCharactericticsDataReport)
      CommonData.OpenSpreadsheetReportTable(reportFile)
    Catch ex As Exception
      GlobalWriteError("sellaTiaObvebexTools:ShowTableOfCharacteristic", ex, "")
    Finally
      sellaTiaService.EndProgress()
      sellaTiaService.ClearStatus()
    End Try
  End Sub

  '*** Rozreze vybrane trouby ve vzdalenosti
  Private Sub CutSelectedPipesByNodeInDistance()
    Try
      'informace o prubehu akce
      sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_dividing_selected_pipes"))
      sellaTiaService.StartProgress()


      'delka na kterou se to bude stihat
      Dim intPipeLength As Double = 0.0
      ' The text is normalised by StringToNumber before parsing. Exit Sub inside Try still runs
      ' the Finally block, so the progress display is closed as well.
      If Not Double.TryParse(StringToNumber(txtSelectedPipesCutByNodeInDistance.Text), intPipeLength) Then
        MessageBox.Show(String.Format(UpdateLanguageOfTextItem("prompt_length_not_numeric"), txtSelectedPipesCutByNodeInDistance.Text), UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Exit Sub
      End If
      ' Segment lengths below 10 are rejected. Example: "7.5" stops with a message, while "25"
      ' cuts each selected pipe every 25 units.
      If intPipeLength < 10 Then
        MessageBox.Show(String.Format(UpdateLanguageOfTextItem("prompt_length_too_small"), intPipeLength), UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Exit Sub
      End If


      'ziskam seznam vybranych  trub
      Dim listOfPipes As List(Of IFeature) = GetListOfSelectedFeatures("k_usek")
      ' An empty or missing selection skips the cutting silently. The view is still redrawn.
      If listOfPipes IsNot Nothing AndAlso listOfPipes.Count > 0 Then
        Dim i As Integer = 0
        For i = 0 To listOfPipes.Count - 1
          CutPipeInDistanceByInsertingNewNodes(listOfPipes(i), intPipeLength)
        Next
      End If
      sellaTiaService.Redraw()

    Catch ex As Exception
      GlobalWriteError("sellaTiaObvebexTools:CutSelectedPipesByNodeInDistance", ex, "")
    Finally
      sellaTiaService.EndProgress()
      sellaTiaService.ClearStatus()
    End Try
  End Sub

  '*** Rozreze vybrane trouby uzlem
  Private Sub CutSelectedPipesByNodeInVertexes(boolCreateNewNodeInVertex As Boolean)
    Try
      'informace o prubehu akce
      sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_dividing_selected_pipes"))
      sellaTiaService.StartProgress()

      'ziskam seznam vybranych  trub
      Dim listOfPipes As List(Of IFeature) = GetListOfSelectedFeatures("k_usek")
      If listOfPipes IsNot Nothing AndAlso listOfPipes.Count > 0 Then
        Dim pipeFeatureTable As IFeatureTable = sellaTiaService.Table("k_usek")
        Dim nodeFeatureTable As IFeatureTable = sellaTiaService.Table("k_uzel")
        'ziskam vsichni povolene uzly
        Dim listOfNodes As List(Of IFeature) = nodeFeatureTable.SelectFeatures("ENABLED=True")
        If listOfNodes IsNot Nothing AndAlso listOfNodes.Count > 0 Then
          Dim floatVertexLength As Single = 0.0
          ' The vertex length is parsed only when new nodes are to be created and the checkbox is
          ' ticked. Otherwise it stays 0. Unlike the other inputs, this text is not passed through
          ' StringToNumber first.
          If boolCreateNewNodeInVertex AndAlso chkSelectedPipesCutInVertexes.Checked AndAlso Not Single.TryParse(txtSelectedPipesCutInVertexes.Text, floatVertexLength) Then
            floatVertexLength = 0.0
          End If

          Dim i As Integer = 0
          For i = 0 To listOfPipes.Count - 1
            CutPipesByNodesInVertexes(listOfPipes(i), listOfNodes, pipeFeatureTable, boolCreateNewNodeInVertex, floatVertexLength)
          Next
        End If
      End If
      sellaTiaService.Redraw()
    Catch ex As Exception
      GlobalWriteError("sellaTiaObvebexTools:CutSelectedPipesByNodeInVertexes", ex, "")
    Finally
      sellaTiaService.EndProgress()
      sellaTiaService.ClearStatus()
    End Try
  End Sub

  '*** Vytvori pripojky z vybranych sachet v definovanych vzdalenostech
  Private Sub FromSelectedManholesAddHouseConnection()
    Try
      'informace o prubehu akce
      sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_creating_house_connection"))
      sellaTiaService.StartProgress()

      'zpracuju vybrane uzly
      Dim nodeFeatureTable As IFeatureTable = sellaTiaService.Table("k_uzel")
      ' Only nodes that are both enabled and selected are connected. Target pipes must also be
      ' enabled and selected, and both lists are read once before any feature is added.
      Dim listOfNodes As List(Of IFeature) = nodeFeatureTable.SelectFeatures("ENABLED = True AND SELECTED = True")
      If listOfNodes IsNot Nothing AndAlso listOfNodes.Count > 0 Then
        Dim pipeFeatureTable As IFeatureTable = sellaTiaService.Table("k_usek")
        Dim listOfPipes As List(Of IFeature) = pipeFeatureTable.SelectFeatures("ENABLED = True AND SELECTED = True")
        If listOfPipes IsNot Nothing AndAlso listOfPipes.Count > 0 Then
          Dim boolSameNetwork As Boolean = chkFromSelectedManholesAddHouseConnection.Checked

          'maximalni vzdalenost mezi ulozenim souradnic a trubou
          Dim floatMaxDist As Single = 0.0
          ' If a limit cannot be parsed, a default of 1000, 100 or 10 is used and written back
          ' into its text box, so the form shows the values that were actually applied.
          If Not Single.TryParse(StringToNumber(txtFromSelectedManholesAddHouseConnection_MaxDist.Text), floatMaxDist) Then
            'kvuli tisku
            floatMaxDist = 1000.0
            txtFromSelectedManholesAddHouseConnection_MaxDist.Text = floatMaxDist.ToString
          End If
          'maximalni hloubka 
          Dim floatMaxDepth As Single = 0.0
          If Not Single.TryParse(StringToNumber(txtFromSelectedManholesAddHouseConnection_MaxDepth.Text), floatMaxDepth) Then
            'kvuli tisku
            floatMaxDepth = 100.0
            txtFromSelectedManholesAddHouseConnection_MaxDepth.Text = floatMaxDepth.ToString
          End If
          'maximalni vyska
          Dim floatMaxHeight As Single = 0.0
          If Not Single.TryParse(StringToNumber(txtFromSelectedManholesAddHouseConnection_MaxHeight.Text), floatMaxHeight) Then
            'kvuli tisku
            floatMaxHeight = 10.0
            txtFromSelectedManholesAddHouseConnection_MaxHeight.Text = floatMaxHeight.ToString
          End If
          Dim newPipeFeature As IFeature = Nothing
          Dim floatDist As Double = 0
          Dim floatHeight As Double = 0
          Dim floatAddress As Single = 0

          Dim floatVertexDist As Double = 0
          Dim floatDepth As Double = 0
          Dim nodeFrom As unEdPoint = Nothing
          Dim nodeTo As unEdPoint = Nothing
          ' nodePoint receives the nearest point on each tested pipe. The best one is copied into
          ' nodeTo, so later candidates cannot overwrite the chosen point.
          Dim nodePoint As New unEdPoint
          Dim nodeNetType As Integer = 0
          Dim pipeNetType As Integer = 0

          Dim lngCount As Integer = listOfNodes.Count - 1
          Dim lngCount2 As Integer = listOfPipes.Count - 1
          Dim intPercent As Integer = 0
          Dim j As Integer = 0
          Dim i As Integer = 0
          For i = 0 To lngCount
            'procentualni vyjadreni prubehu akce
            intPercent = CInt(100 * i / (lngCount + 1))
            sellaTiaService.ProgressValue(intPercent)

            ' The first vertex of the node geometry is taken as the manhole position and becomes
            ' the start of the new connection.
            nodeFrom = listOfNodes(i).GraphicObject.Vertexes(0)
            ' A fresh nodeTo is created for each manhole because Copy and
            ' UpdateConnectionAddressOfHouseConnection write into it.
            nodeTo = New unEdPoint
            nodeNetType = GetNodeNetType(listOfNodes(i))
            newPipeFeature = Nothing
            ' The best distance starts at the maximum allowed distance, so a pipe only wins if it
            ' is within the limit and closer than any earlier candidate.
            floatDist = floatMaxDist
            For j = 0 To lngCount2
              'pokud uz se nejedna o pripojku
              If listOfPipes(j).SubType <> 50 Then
                pipeNetType = GetPipeNetType(listOfPipes(j))
                'pokud se jedna o stejnou soustavu
                If Not boolSameNetwork OrElse nodeNetType = pipeNetType OrElse pipeNetType = 3 Then
                  'spadaji z hlediska vysky trouby do hloubky pridani trub
                  floatHeight = GetPipeProfileHeight(listOfPipes(j))
                  ' The profile height check runs before the more expensive distance search.
                  ' floatHeight is then reused to hold the distance.
                  If floatMaxHeight >= floatHeight Then
                    'pripojka povolena
                    'vzdalenost uzlu od trouby
                    floatHeight = PointToPolylineDistance(listOfPipes(j).GraphicObject.Vertexes, nodeFrom, nodePoint, floatVertexDist, True)
                    'jedna se o hledanu trubu
                    If floatMaxDist >= floatHeight Then
                      If j = 0 OrElse floatDist > floatHeight Then
                        'jedna se o prvni trubu nebo lepsi trubu
                        'zjisteni hloubky
                        floatDepth = GetPipeDepth(listOfPipes(j), floatVertexDist)
                        ' A candidate is taken only if its depth at that position is known, that
                        ' is, not Integer.MaxValue, and within the maximum depth.
                        If floatDepth <> Integer.MaxValue AndAlso floatMaxDepth >= floatDepth Then
                          'trouba ok
                          floatDist = floatHeight
                          newPipeFeature = listOfPipes(j)
                          'bod
                          nodeTo.Copy(nodePoint)
                          'upravim adresu
                          floatVertexDist = UpdateConnectionAddressOfHouseConnection(newPipeFeature, nodeTo, floatVertexDist)
                          ' floatAddress changes only together with newPipeFeature, so after the
                          ' search it always belongs to the chosen pipe.
                          floatAddress = CSng(floatVertexDist)
                        End If
                      End If
                    End If
                  End If
                End If
              End If
            Next

            'pokud existuje potrubi
            If newPipeFeature IsNot Nothing Then
              Dim newPipeNodeFrom As IFeature = Nothing
              Dim newConnectionPipe As IFeature = Nothing
              'jedna se o zacatek
              If floatAddress = 0 Then
                newPipeNodeFrom = GetPipeUpstreamNode(newPipeFeature)
                'jedna se o konec
              ElseIf floatAddress = 100 Then
                newPipeNodeFrom = GetPipeDownstreamNode(newPipeFeature)
              Else
                'jedna se o vlozeni bodu
                newPipeNodeFrom = CreateNewPointFeature(-1, String.Format("{0}_{1}", listOfNodes(i).sellaTiaID, newPipeFeature.sellaTiaID), nodeTo)
                nodeFeatureTable.FeatureAdd(newPipeNodeFrom)
                If newPipeNodeFrom IsNot Nothing Then
                  newPipeNodeFrom.SubType = 199
                  SetNodeShape(newPipeNodeFrom, 1)
                  SetNodeWidth(newPipeNodeFrom, 1)
                  SetNodeLength(newPipeNodeFrom, 1)
                  SetNodeNetType(newPipeNodeFrom, 1)
                  newPipeNodeFrom.ToConnection = objFactory.GetNewFeatureConnection("k_usek", newPipeFeature.sellaTiaID, floatAddress)
                  newPipeNodeFrom.DataRow("DATUM") = DateTime.Now
                End If
              End If
              If newPipeNodeFrom IsNot Nothing Then
                'vytvorim linii
                Dim newEdgePoints As New List(Of unEdPoint)
                newEdgePoints.Add(nodeFrom)
                newEdgePoints.Add(nodeTo)
                newConnectionPipe = CreateNewEdgeFeature(-1, String.Format("{0}_{1}", listOfNodes(i).sellaTiaID, newPipeFeature.sellaTiaID), newEdgePoints)
                pipeFeatureTable.FeatureAdd(newConnectionPipe)
                If newConnectionPipe IsNot Nothing Then
                  newConnectionPipe.SubType = 50
                  ' A zero distance means the manhole lies on the pipe line, and an address of 0 or
                  ' 100 moves the end point onto a node. In both cases the length is taken from the
                  ' two end points.
                  If floatDist = 0 OrElse floatAddress = 0 OrElse floatAddress = 100 Then floatDist = PointToPointDistance(nodeFrom, nodeTo, False)
                  ' In all other cases the length is the search distance, that is, from the
                  ' manhole to its nearest point on the pipe.
                  SetPipeLength(newConnectionPipe, floatDist)
                  SetPipeProfileType(newConnectionPipe, 1)
                  ' Each new connection gets the same fixed profile: type 1, name DN200, 0.2 by
                  ' 0.2, net type 1. The selected options do not change it.
                  SetPipeProfileName(newConnectionPipe, "DN200")
                  SetPipeProfileWidth(newConnectionPipe, 0.2)
                  SetPipeProfileHeight(newConnectionPipe, 0.2)
                  SetPipeNetType(newConnectionPipe, 1)
                  ' The line runs from the manhole node to the junction or end node, so the new
                  ' connection is linked at both ends.
                  newConnectionPipe.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", listOfNodes(i).sellaTiaID)
                  newConnectionPipe.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", newPipeNodeFrom.sellaTiaID)
                  newConnectionPipe.DataRow("DATUM") = DateTime.Now
                End If
              End If
            End If
          Next
        End If
      End If
    Catch ex As Exception
      GlobalWriteError("sellaTiaObvebexTools:FromSelectedManholesAddHouseConnection", ex, "")
    Finally
      sellaTiaService.EndProgress()
      ' The status is set to the finished message instead of being cleared. It is shown even when
      ' an error was caught.
      sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_house_connection_created"))
    End Try
  End Sub
  '*** Urceni cisla adresy
  Private Function UpdateConnectionAddressOfHouseConnection(pipe As IFeature, point_to As unEdPoint, address As Double) As Double
    'delka vybrane trouby
    Dim pipeLength As Double = LengthOfPolyline(pipe.GraphicObject.Vertexes)

    'vzdalenost od uzlu
    Dim floatVertexDist As Double = 0.0
    ' address is a percentage along the pipe. Below 50 it is measured from the upstream node, from
    ' 50 up from the downstream node, so floatVertexDist is the distance to the nearer end.
    Dim nodeFeature As IFeature = Nothing
    If address < 50 Then
      'podbeh
      nodeFeature = GetPipeUpstreamNode(pipe)
      'vzdalenost
      floatVertexDist = (pipeLength * address) / 100
    Else
      'nadbeh
      nodeFeature = GetPipeDownstreamNode(pipe)
      floatVertexDist = pipeLength * (100 - address) / 100
    End If
    'polomer sachetky
    Dim floatPipeLength As Double = GetNodeLength(nodeFeature)
    floatPipeLength = floatPipeLength / 2
    floatPipeLength = floatPipeLength + 0.15
    'rezerva
    Dim rezerva As Double = 0.1
    rezerva = rezerva + 0.04

    ' Example: a 40-unit pipe, address 2 and node length 1.0 give 0.8 − 0.65 − 0.14 = 0.01, which
    ' is below 0.5, so the address snaps to 0. With address 10, the result is 4.0 − 0.79 = 3.21,
    ' and the address stays 10.
    If floatVertexDist - floatPipeLength - rezerva < 0.5 Then
      'ma padnout na uzel
      If address < 50 Then address = 0 Else address = 100
      ' When snapped, the caller's point object is moved onto the node position, which is how
      ' FromSelectedManholesAddHouseConnection receives the new end point.
      If nodeFeature IsNot Nothing Then point_to.Copy(nodeFeature.GraphicObject.Vertexes(0))
    End If
    UpdateConnectionAddressOfHouseConnection = address
  End Function

End Class
