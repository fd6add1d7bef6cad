' Scans sewer manholes for combined-sewer-overflow patterns and merges runs of consecutive pipes
' into single pipes. AutoCSOCreation reads its limits from the form, writes defaults back into the
' boxes it could not parse, and walks the enabled subtype-230 nodes of k_uzel. For each node it
' checks the incoming and outgoing k_usek pipes and sets the node's Selected flag from the result.
' PipeSimplification takes the ordered line selection and reverses it.
' SeparateListOfPipesIntoSimplificableParts then cuts it at junctions, and
' RunSimplificationOfListOfPipe appends matching pipes onto the first pipe of each run. Both
' routines bracket their work with the service's status and progress calls.
Partial Friend Class sellaTiaObvebexTools
    Inherits System.Windows.Forms.Form

#Region "Auto File Creation methods"
#Region "Auto CSO Creation"
    ''' <summary>
    ''' After the run, every scanned node that fails the pattern test is selected and every node
    ''' that passes is deselected. For passing nodes it also computes a lowered invert level and
    ''' overflow dimensions in local variables.
    ''' </summary>
    Private Sub AutoCSOCreation()
        sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_cso_auto_creation"))
        sellaTiaObvebexMain.sellaTiaService.StartProgress()

        Dim sMessage As String = sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_for_selected_manholes_only")
        Dim sSQL As String
        ' Yes limits the scan to nodes that are already selected. No takes every enabled node of
        ' subtype 230.
        If MessageBox.Show(sMessage, sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            sSQL = "SUB_TYPE = 230 AND ENABLED = True AND SELECTED = True"
        Else
            sSQL = "SUB_TYPE = 230 AND ENABLED = True"
        End If

        ' If the result is Nothing or empty, the loop is skipped and the routine goes straight to
        ' EndProgress and ClearStatus.
        Dim lstNodes As List(Of sellaTia.TypeLib.IFeature) = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel").SelectFeatures(sSQL)

        If lstNodes IsNot Nothing AndAlso lstNodes.Count > 0 Then

            Dim bIsCSO As Boolean = False
            'ulozeni vsech prichozich a odchozich vetvi do pomocnych kolekci vetvi
            Dim lstFrom As List(Of sellaTia.TypeLib.IFeature) = Nothing
            Dim lstTo As List(Of sellaTia.TypeLib.IFeature) = Nothing

            ' Despite their names, iIndexFrom1 and iIndexFrom2 hold the net types of the two
            ' outgoing pipes. iIndexTo holds the position in lstTo of the pipe whose profile
            ' height is used, or -1 when there is none. It is only read after it was set for the
            ' same node.
            Dim iIndexFrom1 As Integer = -1
            Dim iIndexFrom2 As Integer = -1
            Dim iIndexTo As Integer = -1
            Dim iNodeType As Integer = -1
            Dim dOverflowWidth As Double = -1
            Dim dOverflowHeight As Double = -1

            Dim dInvertLevel1 As Double = 0
            Dim dInvertLevel2 As Double = 0
            Dim dHeightOverflowUp As Double = 0
            Dim dHeightOverflowDown As Double = 0.5
            Dim dNodeWidth As Double = -1
            Dim dNodeLength As Double = -1

            Dim iNodeTypeObvebex As Integer = sellaTiaObvebexAttributes.NodeObvebexType.CSO_ZBERATEL
            ' Double.TryParse follows the current culture. Unlike the inputs below, these minimum
            ' width and length defaults (2.0 and 4) are not written back into their text boxes.
            If Not Double.TryParse(Me.tbCSOAutoMinWidth.Text, dNodeWidth) Then
                dNodeWidth = 2.0
            End If
            If Not Double.TryParse(Me.tbCSOAutoMinLength.Text, dNodeLength) Then
                dNodeLength = 4
            End If

            Dim sDividerName As String = String.Empty
            ' Index 0 keeps CSO_ZBERATEL. Any other index is used directly as the node type, so
            ' the combo items must stay in the same order as NodeObvebexType.
            If Me.cbCSOAutoCreationDivider.SelectedIndex <> 0 Then
                iNodeTypeObvebex = cbCSOAutoCreationDivider.SelectedIndex 'indexy se schodaji pokud proste napred hledam kanal co odkud do kam
            End If

            Dim dInvertLevelUpstream As Double = 0
            Dim dInvertLevelDownstream As Double = 0
            Dim dHeightUpstream As Double = 0

            Dim dInvertLevelOverflowValue As Double = 0
            ' Each unparsable input falls back to a default, and that default is written into its
            ' text box so the form shows the value actually used: invert value 0, invert ratio
            ' 1.0, crest value 0, crest ratio 1.0.
            If Not Double.TryParse(tbCSOAutoInvertValue.Text, dInvertLevelOverflowValue) Then
                dInvertLevelOverflowValue = 0
                tbCSOAutoInvertValue.Text = dInvertLevelOverflowValue.ToString()
            End If
            Dim dInvertLevelOverflowRatio As Double = 0
            If Not Double.TryParse(tbCSOAutoInvertRatio.Text, dInvertLevelOverflowRatio) Then
                dInvertLevelOverflowRatio = 1.0
                tbCSOAutoInvertRatio.Text = dInvertLevelOverflowRatio.ToString()
            End If

            Dim dCrestLevelOverflowValue As Double = 0
            If Not Double.TryParse(tbCSOAutoCrestLevelValue.Text, dCrestLevelOverflowValue) Then
                dCrestLevelOverflowValue = 0
                tbCSOAutoCrestLevelValue.Text = dCrestLevelOverflowValue.ToString()
            End If

            Dim dCrestLevelOverflowRatio As Double = 0
            If Not Double.TryParse(tbCSOAutoCrestLevelRatio.Text, dCrestLevelOverflowRatio) Then
                dCrestLevelOverflowRatio = 1.0
                tbCSOAutoCrestLevelRatio.Text = dCrestLevelOverflowRatio.ToString()
            End If

            Dim iOverflowProfileType As Integer = CInt(cbCSOAutoOverflowShape.SelectedValue)
            Dim sOverflowProfileName As String = String.Empty
            If iOverflowProfileType = -1 Then
            ElseIf iOverflowProfileType = 1 Then
            ElseIf iOverflowProfileType = 2 Then
            End If
            ' Overflow width and height default to 0.5 when unparsable. They are declared outside
            ' the node loop, so any later overwrite carries over to the following nodes.
            dOverflowWidth = 0.0
            If Not Double.TryParse(tbCSOAutoOverflowWidth.Text, dOverflowWidth) Then
                dOverflowWidth = 0.5
                tbCSOAutoOverflowWidth.Text = dOverflowWidth.ToString()
            End If
            dOverflowHeight = 0.0
            If Not Double.TryParse(tbCSOAutoOverflowHeight.Text, dOverflowHeight) Then
                dOverflowHeight = 0.5
                tbCSOAutoOverflowHeight.Text = dOverflowHeight.ToString()
            End If

            Dim dMaxSlope As Double = 0

            Dim iPercentage As Integer = 0

            For iNode As Integer = 0 To lstNodes.Count - 1
                ' The / operator yields a Double, and CInt rounds it to even. Example with 8
                ' nodes: the fourth node gives 100*3/8 = 37.5, which becomes 38. The last node
                ' gives 87.5, which becomes 88, so 100 is never reported from inside the loop.
                iPercentage = CInt(100 * iNode / (lstNodes.Count))
                sellaTiaObvebexMain.sellaTiaService.ProgressValue(iPercentage)

                bIsCSO = False
                ' The neighbour lists are fetched fresh for each node, and bIsCSO is reset so a
                ' match from the previous node cannot carry over.
                lstFrom = sellaTiaObvebexMain.sellaTiaService.GetListOfUpstreamFeatures(lstNodes.Item(iNode))
                lstTo = sellaTiaObvebexMain.sellaTiaService.GetListOfDownstreamFeatures(lstNodes.Item(iNode))

                'nejdriví zkusím změřit, jna jaký baseline že to chci najít
                If (lstFrom IsNot Nothing AndAlso lstFrom.Count > 0 AndAlso lstTo IsNot Nothing AndAlso lstTo.Count > 0) Then
                    ' Composition 0 needs one incoming pipe and two outgoing pipes, all in k_usek.
                    ' The incoming pipe must be ODPADNI, and the outgoing pair must be one DESZOVA
                    ' and one ODPADNI in either order.
                    If Me.cbCSOAutoCreationComposition.SelectedIndex = 0 Then
                        If lstFrom.Count = 1 AndAlso lstTo.Count = 2 AndAlso lstFrom(0).Parent.Name.Equals("k_usek") AndAlso lstTo(0).Parent.Name.Equals("k_usek") AndAlso lstTo(1).Parent.Name.Equals("k_usek") Then
                            Dim iPipeFromType As Integer = sellaTiaObvebexAttributes.GetPipeNetType(lstFrom.Item(0))
                            iIndexFrom1 = sellaTiaObvebexAttributes.GetPipeNetType(lstTo(0)) 'zjistim si typy pipe 1 a pipe 2 z prava
                            iIndexFrom2 = sellaTiaObvebexAttributes.GetPipeNetType(lstTo(1))
                            If iPipeFromType = generics.PipeType.ODPADNI AndAlso ((iIndexFrom1 = generics.PipeType.DESZOVA AndAlso iIndexFrom2 = generics.PipeType.ODPADNI) OrElse (iIndexFrom1 = generics.PipeType.ODPADNI AndAlso iIndexFrom2 = generics.PipeType.DESZOVA)) Then 'definuji si OF a DF
                                ' iIndexTo points at the outgoing DESZOVA pipe. It is 0 when
                                ' lstTo(0) is DESZOVA and 1 when lstTo(1) is.
                                If iIndexFrom1 = generics.PipeType.DESZOVA AndAlso iIndexFrom2 = generics.PipeType.ODPADNI Then
                                    iIndexTo = 0
                                Else
                                    iIndexTo = 1
                                End If
                                bIsCSO = True
                            End If
                        End If
                    ElseIf Me.cbCSOAutoCreationComposition.SelectedIndex = 1 Then
                        ' Composition 1 needs exactly one incoming and one outgoing k_usek pipe,
                        ' both ODPADNI. There is no second outlet, so iIndexTo is -1 and the
                        ' overflow height later falls back to 0.5.
                        If lstFrom.Count = 1 AndAlso lstTo.Count = 1 AndAlso lstFrom(0).Parent.Name.Equals("k_usek") AndAlso lstTo(0).Parent.Name.Equals("k_usek") Then
                            Dim iPipeFromType As Integer = sellaTiaObvebexAttributes.GetPipeNetType(lstFrom.Item(0))
                            iIndexFrom1 = sellaTiaObvebexAttributes.GetPipeNetType(lstTo(0)) 'zjistim si typy pipe 1 a pipe 2 z prava
                            If iPipeFromType = generics.PipeType.ODPADNI AndAlso iIndexFrom1 = generics.PipeType.ODPADNI Then
                                iIndexTo = -1
                                bIsCSO = True
                            End If
                        End If
                    End If
                End If

                ' The selection is the inverse of the match: nodes that fail stay highlighted, and
                ' matches are cleared.
                If Not bIsCSO Then
                    lstNodes.Item(iNode).Selected = True
                Else
                    lstNodes.Item(iNode).Selected = False
                    'najdu si kanalizacni sit a deszovou kanalizaci timto indexováním pres pole, kde si ulozim seznamy odchozi a prichozi
                    Dim dActualNodeWidth As Double = sellaTiaObvebexAttributes.GetNodeWidth(lstNodes.Item(iNode))
                    If dActualNodeWidth < dNodeWidth Then
                    End If
                    Dim dActualNodeLength As Double = sellaTiaObvebexAttributes.GetNodeLength(lstNodes.Item(iNode))
                    If dActualNodeLength < dNodeLength Then
                    End If

                    'spocitam si hodnoty z odtokoveho kanalu stavajici sousedni site
                    dInvertLevelUpstream = sellaTiaObvebexAttributes.GetPipeDownstreamLevel(lstFrom(0), False)

                    ' dInvertLevel2 starts at the node's invert level and is lowered by the chosen
                    ' drop. Example with node invert 250.00: value mode with 0.1 gives 249.90.
                    ' Ratio mode with ratio 1.0 and an outlet height of 0.4 gives 249.60. The
                    ' no-drop option keeps 250.00.
                    dInvertLevel2 = sellaTiaObvebexAttributes.GetNodeInvertLevel(lstNodes(iNode))
                    If iIndexTo > -1 Then
                        dHeightOverflowDown = sellaTiaObvebexAttributes.GetPipeProfileHeight(lstTo(iIndexTo))
                    Else
                        dHeightOverflowDown = 0.5
                    End If
                    'spocitam si vysku odtokoveho kanalu
                    If Not Me.rbCSOAutoInvertNoDrop.Checked Then 'ats nejakej vypust je malo
                        If Me.rbCSOAutoInvertValue.Checked Then
                            dInvertLevel2 -= dInvertLevelOverflowValue
                        ElseIf Me.rbCSOAutoInvertRatio.Checked Then
                            dInvertLevel2 -= (dHeightOverflowDown * dInvertLevelOverflowRatio)
                        End If
                    End If
                    'spocitam si vysku overflow tvaru (zavisle taky na jeho druhu a hloubce vody ktera by z nej mela vytikat)
                    If Me.rbCSOAutoCrestLevelInflow.Checked Then

                    ElseIf Me.rbCSOAutoCrestLevelValue.Checked Then

                    ElseIf Me.rbCSOAutoCrestLevelRatio.Checked Then

                    End If

                    ' When checked, the overflow profile width and height are taken from the
                    ' incoming pipe. They replace the form values for this node and for every
                    ' later node in the run.
                    If Me.cbCSOAutoOverflowShapeEqualToInflow.Checked Then
                        Dim iOverflowProfileTypeInflow As Integer = sellaTiaObvebexAttributes.GetPipeProfileType(lstFrom(0))
                        Dim sOverflowProfileNameInflow As String = sellaTiaObvebexAttributes.GetPipeProfileName(lstFrom(0))
                        dOverflowWidth = sellaTiaObvebexAttributes.GetPipeProfileWidth(lstFrom(0))
                        dOverflowHeight = sellaTiaObvebexAttributes.GetPipeProfileHeight(lstFrom(0))
                    End If
                End If
            Next iNode
        End If

        ' Reached whether or not any nodes were found, so progress and status are always closed on
        ' a normal return.
        sellaTiaObvebexMain.sellaTiaService.EndProgress()
        sellaTiaObvebexMain.sellaTiaService.ClearStatus()
    End Sub
#End Region
#End Region

#Region "Simplification"
    ''' <summary>
    ''' Works only when the selected-longitudinal-profile box is checked; otherwise it shows an
    ''' error and changes nothing. Any exception is logged, and Finally always ends progress and
    ''' clears the status.
    ''' </summary>
    Private Sub PipeSimplification()
        Try
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_processing_simplification"))
            sellaTiaObvebexMain.sellaTiaService.StartProgress()

            Dim dSlopeDiff As Double = 0

            ' The text is passed through StringToNumber before parsing. If the result still cannot
            ' be parsed, the slope tolerance is 1.0.
            If Not Double.TryParse(sellaTiaObvebexMain.StringToNumber(txtSimplificationSlope.Text), dSlopeDiff) Then
                dSlopeDiff = 1.0
            End If

            Dim bFictiveOnly As Boolean = Me.chkSimplificationFictiveOnly.Checked
            If chkSimplificationSelectedLongProf.Checked Then
                'Supported only for edit of longitudinal survey!!! - not in classic BRARAREX survey!
                Dim lstFeatures As List(Of sellaTia.TypeLib.IFeature) = sellaTiaObvebexLongitudinalSection.GetLineFeaturesSelectionInTheRightOrder(unEdObvebexFindSelect.GetListOfLineSystemFeatureTableNames("kanal"))
                ' At least two ordered line features are needed. Nothing or a single pipe is
                ' reported as an inconsistent selection.
                If lstFeatures IsNot Nothing AndAlso lstFeatures.Count > 1 Then
                    ' The list is reversed in place before splitting. Later steps treat index 0 as
                    ' the first pipe of a run and merge later pipes into earlier ones.
                    lstFeatures.Reverse()
                    Dim lstOfListsOfFeatures As List(Of List(Of sellaTia.TypeLib.IFeature)) = SeparateListOfPipesIntoSimplificableParts(lstFeatures, bFictiveOnly)
                    ' Each part is simplified on its own. Parts with a single pipe pass through
                    ' unchanged, because RunSimplificationOfListOfPipe needs more than one.
                    If (lstOfListsOfFeatures.Count > 0) Then
                        For index As Integer = 0 To lstOfListsOfFeatures.Count - 1
                            'urcim si jaky kanal vyjde, pretazim si jeho cast
                            RunSimplificationOfListOfPipe(lstOfListsOfFeatures(index), dSlopeDiff, bFictiveOnly)
                        Next
                    End If
                Else
                    MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_no_consistent_selection_in_line_tables"), sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Else
                MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_no_selection_no_simplification"), sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexTools:PipeSimplification", ex, "")
        Finally
            sellaTiaObvebexMain.sellaTiaService.EndProgress()
            sellaTiaObvebexMain.sellaTiaService.ClearStatus()
        End Try
    End Sub

    ''' <summary>
    ''' Cuts the ordered pipe list into runs that end at a pipe whose downstream node has more than
    ''' one incoming pipe. Example with 5 pipes where pipe 1 ends at a junction: the parts are [0,1]
    ''' and [2,3,4]. A list of one pipe is returned as a single part holding that same list. On an
    ''' exception, the parts collected so far are returned.
    ''' </summary>
    Private Function SeparateListOfPipesIntoSimplificableParts(ByVal lstOfFeatures As List(Of sellaTia.TypeLib.IFeature), ByVal bFictiveOnly As Boolean) As List(Of List(Of sellaTia.TypeLib.IFeature))
        Dim lstOfLists As New List(Of List(Of sellaTia.TypeLib.IFeature))
        Try
            If lstOfFeatures.Count > 1 Then
                ' The loop stops at Count-2, so the downstream node of the last pipe is never
                ' tested as a cut point.
                Dim iEnd As Integer = lstOfFeatures.Count - 2
                Dim iStart As Integer = 0
                Dim lstNew As List(Of sellaTia.TypeLib.IFeature)
                Dim bCreateNewList As Boolean = False
                For index As Integer = 0 To iEnd
                    ' More than one pipe leading into the downstream node marks a junction.
                    ' Merging across it would hide the other inflow, so the current pipe closes
                    ' its part.
                    If unEdObvebexFindSelect.GetNodeConnectedPipesLeadingIn(sellaTiaObvebexAttributes.GetPipeDownstreamNode(lstOfFeatures(index))).Count > 1 Then
                        lstNew = New List(Of sellaTia.TypeLib.IFeature)
                        For indexPipe As Integer = iStart To index
                            lstNew.Add(lstOfFeatures(indexPipe))
                        Next
                        lstOfLists.Add(lstNew)
                        ' The next part begins right after the pipe that closed the previous one.
                        iStart = index + 1
                    End If
                Next index
                If iStart <= iEnd Then
                    ' iEnd is raised to the last index so the final pipe is included in the tail
                    ' part.
                    iEnd += 1
                    lstNew = New List(Of sellaTia.TypeLib.IFeature)
                    For indexPipe As Integer = iStart To iEnd
                        lstNew.Add(lstOfFeatures(indexPipe))
                    Next
                    lstOfLists.Add(lstNew)
                End If
            Else
                lstOfLists.Add(lstOfFeatures)
            End If
        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexTools:SeparateListOfPipesIntoSimplificableParts", ex, "")
        End Try
        Return lstOfLists
    End Function

    ''' <summary>
    ''' iIndexStart is the surviving pipe and iIndexEnd is the candidate. A candidate is merged when
    ''' it has the same material name, the same profile name, and a slope inside the tolerance
    ''' window. When bFictiveOnly is set, its upstream node must also have SubType 199. The
    ''' comparison values are read only when a pipe becomes the survivor, so every candidate is
    ''' compared with the survivor's original slope rather than a running one.
    ''' </summary>
    Private Sub RunSimplificationOfListOfPipe(ByVal lstOfFeatures As List(Of sellaTia.TypeLib.IFeature), ByVal dSlopeDiff As Double, ByVal bFictiveOnly As Boolean)
        Try
            If lstOfFeatures.Count > 1 Then
                Dim oNode As sellaTia.TypeLib.IFeature = Nothing
                Dim lstVertexes() As sellaTia.TypeLib.unEdPoint
                Dim iMax As Integer = lstOfFeatures.Count
                Dim iIndexStart As Integer = 0
                Dim iIndexEnd As Integer = 1
                Dim sCompareName As String = sellaTiaObvebexAttributes.GetPipeMaterialName(lstOfFeatures(iIndexStart))
                Dim sCompareProfileName As String = sellaTiaObvebexAttributes.GetPipeProfileName(lstOfFeatures(iIndexStart))
                Dim dCompareSlope As Double = sellaTiaObvebexAttributes.GetPipeSlope(lstOfFeatures(iIndexStart), False)
                Dim sName As String = String.Empty
                Dim sProfileName As String = String.Empty
                Dim dSlope As Double = 0
                Dim dSlopeDifference As Double
                Dim bSimplify As Boolean = False
                Do
                    sName = sellaTiaObvebexAttributes.GetPipeMaterialName(lstOfFeatures(iIndexEnd))
                    sProfileName = sellaTiaObvebexAttributes.GetPipeProfileName(lstOfFeatures(iIndexEnd))
                    dSlope = sellaTiaObvebexAttributes.GetPipeSlope(lstOfFeatures(iIndexEnd), False)
                    dSlopeDifference = Math.Abs(dCompareSlope - dSlope)
                    If String.Equals(sCompareName, sName) Then
                        If String.Equals(sCompareProfileName, sProfileName) Then
                            ' Strict window of plus or minus half the tolerance. Example with
                            ' dSlopeDiff 1.0 and a compare slope of 5.0: 4.6 merges, while 5.5 and
                            ' 4.5 do not.
                            If dCompareSlope - dSlopeDiff / 2.0 < dSlope AndAlso dSlope < dCompareSlope + dSlopeDiff / 2.0 Then
                                oNode = sellaTiaObvebexAttributes.GetPipeUpstreamNode(lstOfFeatures(iIndexEnd))
                                If bFictiveOnly Then
                                    If oNode.SubType = 199 Then
                                        bSimplify = True
                                    End If
                                Else
                                    bSimplify = True
                                End If
                            End If
                        End If
                    End If
                    If bSimplify Then
                        ' Vertex 0 of the candidate is skipped, and the rest are appended to the
                        ' survivor. The last appended vertex takes its Z from the candidate's
                        ' downstream node "dno" when that field is not DBNull.
                        lstVertexes = lstOfFeatures(iIndexEnd).GraphicObject.Vertexes.ToArray
                        For index As Integer = 1 To lstVertexes.Length - 1
                            If index = lstVertexes.Length - 1 Then
                                Dim oEndNode As sellaTia.TypeLib.IFeature = sellaTiaObvebexAttributes.GetPipeDownstreamNode(lstOfFeatures(iIndexEnd))
                                If oEndNode IsNot Nothing AndAlso oEndNode.DataRow("dno").GetType IsNot GetType(System.DBNull) Then
                                    lstVertexes(index).Z = CDbl(oEndNode.DataRow("dno"))
                                End If
                            End If
                            lstOfFeatures(iIndexStart).GraphicObject.Vertexes.Add(lstVertexes(index))
                        Next
                        ' Extents are refreshed after the vertices are added, so the survivor's
                        ' bounds cover the new geometry.
                        lstOfFeatures(iIndexStart).GraphicObject.ExtendsRefresh()
                        ' The survivor takes over the candidate's downstream connection and its
                        ' "vytok" value (or DBNull), so it now ends where the candidate ended.
                        lstOfFeatures(iIndexStart).ToConnection.FeatureID = lstOfFeatures(iIndexEnd).ToConnection.FeatureID
                        If lstOfFeatures(iIndexEnd).DataRow("vytok").GetType IsNot GetType(System.DBNull) Then
                            lstOfFeatures(iIndexStart).DataRow("vytok") = lstOfFeatures(iIndexEnd).DataRow("vytok")
                        Else
                            lstOfFeatures(iIndexStart).DataRow("vytok") = DBNull.Value
                        End If
                        ' The absorbed pipe and the node between the two pipes are disabled rather
                        ' than removed. bSimplify is reset so the next candidate is judged afresh.
                        lstOfFeatures(iIndexEnd).Enabled = False
                        oNode.Enabled = False
                        bSimplify = False
                    Else
                        ' On a mismatch the candidate becomes the new survivor, and its material,
                        ' profile and slope become the new comparison values.
                        iIndexStart = iIndexEnd
                        sCompareName = sellaTiaObvebexAttributes.GetPipeMaterialName(lstOfFeatures(iIndexStart))
                        sCompareProfileName = sellaTiaObvebexAttributes.GetPipeProfileName(lstOfFeatures(iIndexStart))
                        dCompareSlope = sellaTiaObvebexAttributes.GetPipeSlope(lstOfFeatures(iIndexStart), False)
                    End If
                    ' The loop runs Count-1 times. With two pipes, exactly one comparison is made.
                    iIndexEnd += 1
                Loop While iIndexEnd < iMax
            End If
        Catch ex As Exception
            ' An exception ends the pass for this part. Merges already applied stay in place.
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexTools:RunSimplificationOfListOfPipe", ex, "")
        End Try
    End Sub
#End Region

#Region "auxiliary functions"
#End Region
End Class
