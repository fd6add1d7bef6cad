''' <summary>
''' Runs the checks ticked on the active tab over the enabled features of one network table at a
''' time, and marks each feature that fails by setting its Selected flag. cmdApply_Click picks one
''' Check routine. Each routine loads features whose ENABLED is True, reads values through
''' sellaTiaObvebexAttributes and tests them against fixed ranges, lists of valid codes or the
''' min/max text boxes, while driving the shared progress bar and status text. A Finally block in
''' each routine always ends the progress and redraws, so the map shows the selection even after an
''' error. The connections check also shows tab-separated log rows in a docked sheet.
''' </summary>
Public Class unEdObvebexDataCheck

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Runs once when the form loads, before it is first shown, so the texts set by
    ''' UpdateLanguageOfForm are in place before the user sees any tab or check box.
    ''' </summary>
    Private Sub unEdObvebexDataCheck_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UpdateLanguageOfForm(Me)
    End Sub


#End Region


#Region "MaintenanceText"


    ''' <summary>
    ''' Only the routine for the currently selected tab runs, so check boxes and bounds on the other
    ''' tabs are ignored for this click. The form stays open afterwards, so the user can change
    ''' options and apply again; each run overwrites the Selected flags of the table it checks.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApply.Click

        ' The tabs are compared by reference with the tab page fields. If a tab page is ever added
        ' without a branch here, clicking Apply on it does nothing.
        If tcTab.SelectedTab Is tpNodes Then
            '--- NODES -----------------------------------------------------------------------------------------
            Call CheckNodes()
        ElseIf tcTab.SelectedTab Is tpPipes Then
            '--- PIPES -----------------------------------------------------------------------------------------
            Call CheckPipes()
        ElseIf tcTab.SelectedTab Is tpPumps Then
            '--- PUMPS -----------------------------------------------------------------------------------------
            Call CheckPumps()
        ElseIf tcTab.SelectedTab Is tpWeirs Then
            '--- WEIRS -----------------------------------------------------------------------------------------
            Call CheckWeirs()
        ElseIf tcTab.SelectedTab Is tpCatchments Then
            '--- CATCHMENTS ------------------------------------------------------------------------------------
            Call CheckCatchments()
        ElseIf tcTab.SelectedTab Is tpConnections Then
            '--- CONNECTIONS -----------------------------------------------------------------------------------------
            Call CheckConnections()
        End If

    End Sub

    ''' <summary>
    ''' Closes the dialog without running any check; selections made by earlier Apply clicks are
    ''' left as they are.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Setting DialogResult before closing lets a caller that opened the form with ShowDialog
        ' read Cancel as the outcome.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

#End Region


    ''' <summary>
    ''' Tests each enabled node in k_uzel against every ticked node check. Each test runs only while
    ''' boolResult is still False, so the first failing test decides and the later ones are skipped.
    ''' The node's Selected flag then records whether any test failed, but not which one.
    ''' </summary>
    Private Sub CheckNodes()
        '-----------------------------------------------------------------------------------------------
        '   Controls features in the k_uzel table
        '-----------------------------------------------------------------------------------------------
        Dim i As Integer
        ' Percentage passed to the progress bar, recomputed for each feature before it is tested.
        Dim progress As Integer

        ' Enabled nodes returned by SelectFeatures; each one gets its Selected flag set from
        ' boolResult, including nodes that pass, which clears any earlier selection on them.
        Dim nodeList As List(Of sellaTia.TypeLib.IFeature)
        Dim nodeValue As Integer
        ' Holds level values as Double. A getter result equal to Integer.MaxValue is treated as a
        ' missing value, and the node is flagged.
        Dim nodeRealValue As Double
        ' Reused by several checks. They hold parsed text-box bounds in the range checks, and node
        ' invert and terrain levels in the invert-below-terrain check.
        Dim minBound, maxBound As Double
        ' Rows of c_data whose nazev matches the node ID and whose typ is 1, used by the geometry
        ' check.
        Dim rowData() As DataRow
        Dim pipeList As List(Of sellaTia.TypeLib.IFeature)

        ' True as soon as one ticked check fails for the current feature; reset to False before
        ' each feature.
        Dim boolResult As Boolean

        ' An exception anywhere in the loop is logged and ends the run. Features already processed
        ' keep their new Selected value, and the rest keep whatever they had before.
        Try
            ' The status text is set before StartProgress so the user sees which table is being
            ' checked while the progress bar runs.
            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_checking_manholes"))
            sellaTiaService.StartProgress()

            '--- default values
            nodeList = sellaTiaService.Table("k_uzel").SelectFeatures("ENABLED=True")

            ' Exit Sub inside Try still runs the Finally block, so the progress bar is ended and
            ' the map redrawn even when no list is returned.
            If nodeList Is Nothing Then
                Exit Sub
            End If

            ' An empty list skips the loop, so nothing is selected or deselected, but Finally
            ' still resets the status and redraws.
            If nodeList.Count > 0 Then
                ' Features outside this list, such as those whose ENABLED is not True, are never
                ' touched, so their Selected flags keep any earlier value.
                For i = 0 To nodeList.Count - 1
                    '-------------------------------------------------------------------
                    progress = CInt((100 * i) / (nodeList.Count))
                    ' The value is computed with CInt((100 * i) / Count), which rounds to the
                    ' nearest integer. With 3 nodes it reports 0, 33 and 67, so it never reaches
                    ' 100 inside the loop; EndProgress in Finally closes the bar.
                    sellaTiaService.ProgressValue(progress)
                    '-------------------------------------------------------------------

                    boolResult = False

                    '----- control node type
                    If cbNodeSubType.Checked AndAlso boolResult = False Then
                        ' The subtype must lie in 100..399 inclusive. For example, 99 and 400 are
                        ' flagged, while 100 and 399 pass.
                        If nodeList(i).SubType < 100 OrElse 399 < nodeList(i).SubType Then
                            boolResult = True
                        End If
                    End If
                    '-------------------------------------------
                    '----- control nete type
                    If cbNodeNetType.Checked AndAlso boolResult = False Then

                        ' The net type code must be 1, 2 or 3; any other value, such as 0 or 4,
                        ' flags the node.
                        nodeValue = sellaTiaObvebexAttributes.GetNodeNetType(nodeList(i))
                        If nodeValue < 1 OrElse 3 < nodeValue Then
                            boolResult = True
                        End If

                    End If
                    '-------------------------------------------
                    '----- control state type
                    If cbNodeState.Checked AndAlso boolResult = False Then

                        ' The same 1..3 range test is applied to the node state code.
                        nodeValue = sellaTiaObvebexAttributes.GetNodeState(nodeList(i))
                        If nodeValue < 1 OrElse 3 < nodeValue Then
                            boolResult = True
                        End If

                    End If
                    '-------------------------------------------
                    '----- control invert level
                    If cbNodeInvert.Checked AndAlso boolResult = False Then

                        ' A missing invert level, returned as Integer.MaxValue, fails the check
                        ' outright. The bounds are only read when a value exists.
                        nodeRealValue = sellaTiaObvebexAttributes.GetNodeInvertLevel(nodeList(i))

                        ' Integer.MaxValue is widened to Double for this comparison. 2147483647 is
                        ' exactly representable as a Double, so the equality test is exact.
                        If nodeRealValue = Integer.MaxValue Then
                            boolResult = True
                        Else
                            ' The bounds are parsed again for every node using the current
                            ' culture. If the box is empty or not a number, that side is opened to
                            ' Double.MinValue or Double.MaxValue. For example, a minimum of 195
                            ' with an empty maximum flags only inverts below 195.
                            If Double.TryParse(txtNodeInvertMin.Text, minBound) = False Then
                                minBound = Double.MinValue
                            End If

                            If Double.TryParse(txtNodeInvertMax.Text, maxBound) = False Then
                                maxBound = Double.MaxValue
                            End If

                            ' Both bounds are inclusive. With min 195 and max 210, a value of 210
                            ' passes and 210.01 is flagged.
                            If nodeRealValue < minBound OrElse nodeRealValue > maxBound Then
                                boolResult = True
                            End If
                        End If
                    End If
                    '-------------------------------------------
                    '----- control terrain level
                    If cbNodeTerrain.Checked AndAlso boolResult = False Then

                        ' The terrain level is tested the same way as the invert, using its own
                        ' pair of bound boxes.
                        nodeRealValue = sellaTiaObvebexAttributes.GetNodeTerrainLevel(nodeList(i))

                        If nodeRealValue = Integer.MaxValue Then
                            boolResult = True
                        Else

                            If Double.TryParse(txtNodeTerrainMin.Text, minBound) = False Then
                                minBound = Double.MinValue
                            End If

                            If Double.TryParse(txtNodeTerrainMax.Text, maxBound) = False Then
                                maxBound = Double.MaxValue
                            End If

                            If nodeRealValue < minBound OrElse nodeRealValue > maxBound Then
                                boolResult = True
                            End If
                        End If
                    End If
                    '-------------------------------------------
                    '----- check that invert level of node is bellow terrain level
                    If cbNodeInvertToTerrain.Checked AndAlso boolResult = False Then

                        ' minBound and maxBound are reused here to hold the invert and terrain
                        ' levels, not text-box bounds. Either level missing flags the node.
                        minBound = sellaTiaObvebexAttributes.GetNodeInvertLevel(nodeList(i))

                        If minBound = Integer.MaxValue Then
                            boolResult = True
                        Else

                            maxBound = sellaTiaObvebexAttributes.GetNodeTerrainLevel(nodeList(i))

                            If maxBound = Integer.MaxValue Then
                                boolResult = True
                            Else
                                ' Terrain must be strictly above invert. With invert 200.00, a
                                ' terrain of 200.00 is flagged and 200.01 passes.
                                If maxBound <= minBound Then
                                    boolResult = True
                                End If
                            End If

                        End If

                    End If
                    '-------------------------------------------
                    '----- control that node with defined conrete sewer geometry have defined the geometry
                    If cbNodeGeometry.Checked AndAlso boolResult = False Then
                        ' Applies only to subtypes 200..299. Nodes outside that range pass this
                        ' check without a lookup.
                        If 199 < nodeList(i).SubType AndAlso nodeList(i).SubType < 300 Then
                            ' Single quotes in the ID are doubled so the DataTable.Select filter
                            ' stays a valid string literal; for example, an ID of A'1 becomes
                            ' 'A''1'. The node fails if no c_data row matches both the name and
                            ' typ 1.
                            rowData = sellaTiaService.Table("c_data").DataTable.Select(String.Format("nazev='{0}' and typ={1}", Replace(nodeList(i).sellaTiaID, "'", "''"), 1))
                            If rowData.Length < 1 Then
                                boolResult = True
                            End If
                        End If

                    End If

                    '---- the outlet has to bee only one connected pipe
                    If cbNodeOutletOnePipe.Checked AndAlso boolResult = False Then
                        ' Applies only to subtypes of 300 and above. Such a node fails when more
                        ' than one pipe leads into it, so zero or one incoming pipe passes, and so
                        ' does a Nothing list.
                        If 299 < nodeList(i).SubType Then
                            pipeList = unEdObvebexFindSelect.GetNodeConnectedPipesLeadingIn(nodeList(i))

                            If pipeList IsNot Nothing AndAlso pipeList.Count > 1 Then
                                boolResult = True
                            End If
                        End If
                    End If
                    '-------------------------------------------
                    nodeList(i).Selected = boolResult
                Next
            End If

        Catch ex As Exception
            ' The error is logged with the routine name as context. The Catch does not rethrow, so
            ' the Apply click returns normally.
            Call GlobalWriteError("unEdObvebexDataCheck:CheckNodes", ex, "")
        Finally
            ' EndProgress, the finished status and Redraw run on success, on error and on the
            ' early exit above, so the UI never stays in its checking state.
            sellaTiaService.EndProgress()
            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_checking_finished"))
            sellaTiaService.Redraw()
        End Try

    End Sub

    ''' <summary>
    ''' Tests each enabled pipe in k_usek in the same first-failure-wins way as the node check. The
    ''' pipe's Selected flag ends up True when any ticked check fails. The lists of valid subtypes
    ''' and materials are fetched once per run, not once per pipe.
    ''' </summary>
    Private Sub CheckPipes()
        '-----------------------------------------------------------------------------------------------
        '   Controls features in the k_usek table
        '-----------------------------------------------------------------------------------------------
        Dim i As Integer
        Dim progress As Integer

        Dim pipeList As List(Of sellaTia.TypeLib.IFeature)
        ' Endpoint nodes found through the pipe. They are looked up again in the arch check, so
        ' that check works even when the connectivity check is not ticked.
        Dim nodeUpstream, nodeDownstream As sellaTia.TypeLib.IFeature
        Dim pipeValue As Integer
        ' pipeRealValue holds a profile height, length or slope; pipeRealValue2 holds a pipe end
        ' level; pipeSlopeBound holds a node terrain level in the arch check.
        Dim pipeRealValue, pipeRealValue2, pipeSlopeBound As Double
        Dim minBound, maxBound As Double
        ' Holds the material name or the profile name, depending on which check is running.
        Dim pipeBound As String

        Dim boolResult As Boolean
        Dim validSubTypes As List(Of Integer)
        Dim validMaterialNames As List(Of String)

        Try
            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_checking_pipes"))
            sellaTiaService.StartProgress()

            '--- default values
            pipeList = sellaTiaService.Table("k_usek").SelectFeatures("ENABLED=True")

            ' As in the node check, leaving early here still runs Finally.
            If pipeList Is Nothing Then
                Exit Sub
            End If

            If pipeList.Count > 0 Then
                ' Fetched only when there are pipes to test; the contents of both lists come from
                ' sellaTiaObvebexAttributes.
                validSubTypes = sellaTiaObvebexAttributes.GetListOfPipeSubtypes
                validMaterialNames = sellaTiaObvebexAttributes.GetListOfMaterials

                For i = 0 To pipeList.Count - 1
                    '-------------------------------------------------------------------
                    progress = CInt((100 * i) / (pipeList.Count))
                    ' Uses the same progress formula as the node check: 100 * i / Count, rounded
                    ' by CInt.
                    sellaTiaService.ProgressValue(progress)
                    '-------------------------------------------------------------------

                    boolResult = False

                    '-------------------------------------------------------------
                    '--- pipes connectivity
                    If cbPipeConnectivity.Checked AndAlso boolResult = False Then
                        ' The pipe fails if either end has no node. The downstream node is looked
                        ' up only when the upstream one exists.
                        nodeUpstream = sellaTiaObvebexAttributes.GetPipeUpstreamNode(pipeList(i))

                        If nodeUpstream Is Nothing Then
                            boolResult = True
                        Else

                            nodeDownstream = sellaTiaObvebexAttributes.GetPipeDownstreamNode(pipeList(i))

                            If nodeDownstream Is Nothing Then
                                boolResult = True
                            End If

                        End If
                    End If
                    '-------------------------------------------------------------
                    '--- pipe type
                    If cbPipeSubType.Checked AndAlso boolResult = False Then

                        ' Because of OrElse, a negative subtype is flagged even if the list of
                        ' valid subtypes happens to contain it.
                        If validSubTypes.Contains(pipeList(i).SubType) = False OrElse pipeList(i).SubType < 0 Then
                            boolResult = True
                        End If

                    End If
                    '-------------------------------------------
                    '----- net type
                    If cbPipeNetType.Checked AndAlso boolResult = False Then

                        ' Net type and state codes must both be 1, 2 or 3, as for nodes.
                        pipeValue = sellaTiaObvebexAttributes.GetPipeNetType(pipeList(i))

                        If pipeValue < 1 OrElse 3 < pipeValue Then
                            boolResult = True
                        End If

                    End If

                    '----- state type
                    If cbPipeState.Checked AndAlso boolResult = False Then

                        pipeValue = sellaTiaObvebexAttributes.GetPipeState(pipeList(i))

                        If pipeValue < 1 OrElse 3 < pipeValue Then
                            boolResult = True
                        End If

                    End If
                    '-------------------------------------------
                    '----- confirm that the material
                    If cbPipeMaterial.Checked AndAlso boolResult = False Then

                        ' An empty material name fails. Otherwise the name must match an entry of
                        ' validMaterialNames exactly, as List.Contains compares strings
                        ' case-sensitively.
                        pipeBound = sellaTiaObvebexAttributes.GetPipeMaterialName(pipeList(i))

                        If pipeBound.Length < 1 Then
                            boolResult = True
                        Else
                            If validMaterialNames.Contains(pipeBound) = False Then
                                boolResult = True
                            End If
                        End If

                    End If
                    '-------------------------------------------
                    '----- confirm that profile name, width and height are defined and set
                    If cbPipeProfileTypeWidthHeight.Checked AndAlso boolResult = False Then

                        ' The checks run in order: a negative profile type, then an empty profile
                        ' name, then a missing width, then a missing height. Each stops at the
                        ' first problem it finds.
                        pipeValue = sellaTiaObvebexAttributes.GetPipeProfileType(pipeList(i))

                        If pipeValue < 0 Then
                            boolResult = True
                        Else
                            pipeBound = sellaTiaObvebexAttributes.GetPipeProfileName(pipeList(i))

                            If pipeBound.Length < 1 Then
                                boolResult = True
                            Else
                                '-----
                                '----- Width
                                pipeRealValue = sellaTiaObvebexAttributes.GetPipeProfileWidth(pipeList(i))

                                If pipeRealValue = Integer.MaxValue Then
                                    boolResult = True
                                Else
                                    pipeRealValue = sellaTiaObvebexAttributes.GetPipeProfileHeight(pipeList(i))

                                    If pipeRealValue = Integer.MaxValue Then
                                        boolResult = True
                                    End If
                                End If

                                '-----
                            End If
                        End If

                    End If
                    '-------------------------------------------
                    '----- confirm that the user profile exist in the data table
                    If cbPipeUserProfile.Checked AndAlso boolResult = False Then

                        ' Only profile type 0 is checked here. For that type, the profile name
                        ' must be known to CommonData.IsUserProfileDefined; every other type
                        ' passes.
                        pipeValue = sellaTiaObvebexAttributes.GetPipeProfileType(pipeList(i))

                        If pipeValue = 0 Then

                            pipeBound = sellaTiaObvebexAttributes.GetPipeProfileName(pipeList(i))

                            If sellaTiaObvebexMain.CommonData.IsUserProfileDefined(pipeBound) = False Then
                                boolResult = True
                            End If
                        End If

                    End If
                    '-------------------------------------------
                    '----- confirm that the pipe length is defined and set
                    If cbPipeLength.Checked AndAlso boolResult = False Then

                        ' A missing length fails. Otherwise the length must lie within the
                        ' inclusive min/max boxes, and an empty or unparsable box leaves that side
                        ' open.
                        pipeRealValue = sellaTiaObvebexAttributes.GetPipeLength(pipeList(i), True)

                        If pipeRealValue = Integer.MaxValue Then
                            boolResult = True
                        Else
                            If Double.TryParse(txtPipeLengthMin.Text, minBound) = False Then
                                minBound = Double.MinValue
                            End If

                            If Double.TryParse(txtPipeLengthMax.Text, maxBound) = False Then
                                maxBound = Double.MaxValue
                            End If

                            If pipeRealValue < minBound OrElse pipeRealValue > maxBound Then
                                boolResult = True
                            End If
                        End If
                    End If
                    '-------------------------------------------
                    '----- confirm that the slope is defined and set
                    If cbPipeSlope.Checked AndAlso boolResult = False Then

                        ' Slope is bounded the same way as length, with its own boxes. For
                        ' example, with min 0.5 and max 50, a slope of 0.4 is flagged.
                        pipeRealValue = sellaTiaObvebexAttributes.GetPipeSlope(pipeList(i), True)

                        If pipeRealValue = Integer.MaxValue Then
                            boolResult = True
                        Else
                            If Double.TryParse(txtPipeSlopeMin.Text, minBound) = False Then
                                minBound = Double.MinValue
                            End If

                            If Double.TryParse(txtPipeSlopeMax.Text, maxBound) = False Then
                                maxBound = Double.MaxValue
                            End If

                            If pipeRealValue < minBound OrElse pipeRealValue > maxBound Then
                                boolResult = True
                            End If
                        End If
                    End If
                    '-------------------------------------------

                    '-------------------------------------------
                    '----- check if the pipe arch is above terrain (for nodes upstream and downstream)
                    If cbPipeArchBelowTerrain.Checked AndAlso boolResult = False Then

                        ' The pipe fails if either end node, the profile height or an end level is
                        ' missing.
                        nodeUpstream = sellaTiaObvebexAttributes.GetPipeUpstreamNode(pipeList(i))
                        nodeDownstream = sellaTiaObvebexAttributes.GetPipeDownstreamNode(pipeList(i))
                        If nodeUpstream Is Nothing OrElse nodeDownstream Is Nothing Then
                            boolResult = True
                        Else

                            '----- get profile height
                            pipeRealValue = sellaTiaObvebexAttributes.GetPipeProfileHeight(pipeList(i))

                            If pipeRealValue = Integer.MaxValue Then
                                boolResult = True
                            Else
                                '-----
                                '---- check terrain upstream
                                pipeRealValue2 = sellaTiaObvebexAttributes.GetPipeUpstreamLevel(pipeList(i), False)

                                If pipeRealValue2 = Integer.MaxValue Then
                                    boolResult = True
                                Else

                                    pipeSlopeBound = sellaTiaObvebexAttributes.GetNodeTerrainLevel(nodeUpstream)

                                    If pipeSlopeBound = Integer.MaxValue Then
                                        boolResult = True
                                    Else
                                        ' The top of the pipe must not rise above the upstream
                                        ' node's terrain. For example, a level of 198.50 plus a
                                        ' height of 0.80 gives 199.30, which is flagged against a
                                        ' terrain of 199.00; equality passes.
                                        If pipeRealValue2 + pipeRealValue > pipeSlopeBound Then
                                            boolResult = True
                                        End If
                                    End If

                                End If

                                '---- check terrain downstream
                                pipeRealValue2 = sellaTiaObvebexAttributes.GetPipeDownstreamLevel(pipeList(i), False)

                                If pipeRealValue2 = Integer.MaxValue Then
                                    boolResult = True
                                Else

                                    pipeSlopeBound = sellaTiaObvebexAttributes.GetNodeTerrainLevel(nodeDownstream)

                                    If pipeSlopeBound = Integer.MaxValue Then
                                        boolResult = True
                                    Else
                                        If pipeRealValue2 + pipeRealValue > pipeSlopeBound Then
                                            boolResult = True
                                        End If
                                    End If

                                End If

                            End If

                        End If
                    End If

                    '--- set result selection on matching features
                    pipeList(i).Selected = boolResult

                Next

            End If

        Catch ex As Exception
            Call GlobalWriteError("unEdObvebexDataCheck:CheckPipes", ex, "")
        Finally
            sellaTiaService.EndProgress()
            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_checking_finished"))
            sellaTiaService.Redraw()
        End Try

    End Sub

    ''' <summary>
    ''' Tests each enabled pump feature in k_cerpadlo with the first-failure-wins pattern. Pumps are
    ''' line features here: their endpoint nodes are read through the pipe getters. Several checks
    ''' read the upstream node's invert and terrain levels.
    ''' </summary>
    Private Sub CheckPumps()
        '-----------------------------------------------------------------------------------------------
        '   Controls features in the k_cerpadlo table
        '-----------------------------------------------------------------------------------------------
        Dim i As Integer
        Dim progress As Integer

        Dim pumpList As List(Of sellaTia.TypeLib.IFeature)
        ' nodeUpstream is assigned by the connectivity check and again by the start/stop level
        ' check. The connected-pipe check reads it as it stands.
        Dim nodeUpstream, nodeDownstream As sellaTia.TypeLib.IFeature
        Dim pumpValue As Integer
        Dim pumpRealValue, pumpRealValue2, minBound, maxBound As Double
        Dim pumpBound As String
        ' Pipes found by a LINQ query over all k_usek features, not only enabled ones, in the
        ' connected-pipe check.
        Dim pumpConnectedPipeList As IEnumerable(Of sellaTia.TypeLib.IFeature)

        Dim boolResult As Boolean
        Dim validSubTypes As List(Of Integer)
        Dim validComputationsTypes As List(Of Integer)

        Try
            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_checking_pumps"))
            sellaTiaService.StartProgress()

            '--- default values
            pumpList = sellaTiaService.Table("k_cerpadlo").SelectFeatures("ENABLED=True")

            If pumpList Is Nothing Then
                Exit Sub
            End If

            If pumpList.Count > 0 Then
                ' Valid pump subtype and computation-type codes are fetched once per run, before
                ' the loop.
                validSubTypes = sellaTiaObvebexAttributes.GetListOfPumpSubtypes
                validComputationsTypes = sellaTiaObvebexAttributes.GetListOfPumpComputationTypes

                For i = 0 To pumpList.Count - 1
                    '-------------------------------------------------------------------
                    progress = CInt((100 * i) / (pumpList.Count))
                    ' Same progress formula as the node check: 100 * i / Count, rounded by CInt.
                    sellaTiaService.ProgressValue(progress)
                    '-------------------------------------------------------------------

                    boolResult = False

                    '-------------------------------------------------------------
                    '--- pumps connectivity
                    If cbPumpConnectivity.Checked AndAlso boolResult = False Then
                        ' Several conditions must hold. The upstream node must exist with a
                        ' subtype in 239..249 inclusive, and the downstream node must exist with a
                        ' subtype no higher than 299. For example, an upstream subtype of 250 is
                        ' flagged before the downstream node is looked up.
                        nodeUpstream = sellaTiaObvebexAttributes.GetPipeUpstreamNode(pumpList(i))

                        If nodeUpstream Is Nothing Then
                            boolResult = True
                        Else
                            '----- the upstream node has to be a well
                            If nodeUpstream.SubType < 239 OrElse 249 < nodeUpstream.SubType Then
                                boolResult = True
                            Else
                                nodeDownstream = sellaTiaObvebexAttributes.GetPipeDownstreamNode(pumpList(i))

                                If nodeDownstream Is Nothing Then
                                    boolResult = True
                                ElseIf 299 < nodeDownstream.SubType Then
                                    boolResult = True
                                End If

                            End If
                            '------
                        End If
                    End If
                    '-------------------------------------------------------------
                    '--- pumps type
                    If cbPumpSubType.Checked AndAlso boolResult = False Then

                        ' The subtype is flagged when it is not in the valid list or is negative.
                        If validSubTypes.Contains(pumpList(i).SubType) = False OrElse pumpList(i).SubType < 0 Then
                            boolResult = True
                        End If

                    End If
                    '-------------------------------------------
                    '----- net type
                    If cbPumpNetType.Checked AndAlso boolResult = False Then

                        ' Net type and state codes must be 1, 2 or 3.
                        pumpValue = sellaTiaObvebexAttributes.GetPumpNetType(pumpList(i))

                        If pumpValue < 1 OrElse 3 < pumpValue Then
                            boolResult = True
                        End If

                    End If
                    '-------------------------------------------
                    '----- state type
                    If cbPumpState.Checked AndAlso boolResult = False Then

                        pumpValue = sellaTiaObvebexAttributes.GetPumpState(pumpList(i))

                        If pumpValue < 1 OrElse 3 < pumpValue Then
                            boolResult = True
                        End If

                    End If
                    '-------------------------------------------
                    '----- pumps connected pipe
                    If cbPumpOnePipe.Checked AndAlso boolResult = False AndAlso nodeUpstream IsNot Nothing Then
                        ' This check is skipped while nodeUpstream is Nothing. The stored node's
                        ' ID is captured by the lambda below.
                        pumpBound = nodeUpstream.sellaTiaID

                        ' Matches k_usek features whose ToConnection points at that node ID, using
                        ' String.Equals, which compares ordinally and case-sensitively. Where is
                        ' evaluated lazily, so Count in the next test walks all pipe features for
                        ' every pump.
                        pumpConnectedPipeList = sellaTiaService.Table("k_usek").Features.Where(Function(f) (f.ToConnection IsNot Nothing AndAlso String.Equals(f.ToConnection.FeatureID, pumpBound))).Select(Function(f) f)

                        ' The pump fails when no pipe ends at its upstream node.
                        If pumpConnectedPipeList Is Nothing OrElse pumpConnectedPipeList.Count < 1 Then
                            boolResult = True
                        End If
                    End If
                    '-------------------------------------------
                    '----- control start and stop lever if is both defined
                    If cbPumpStartStopLevelSet.Checked AndAlso boolResult = False Then

                        ' The start level must be set and lie within the upstream node's invert
                        ' and terrain, inclusive. The stop level is then held to the same band.
                        ' For example, with invert 200.00 and terrain 204.00, a start of 203.50
                        ' passes, and a stop of 199.80 is flagged.
                        pumpRealValue = sellaTiaObvebexAttributes.GetPumpStartLevel(pumpList(i))

                        If pumpRealValue = Integer.MaxValue Then
                            boolResult = True
                        Else

                            '----- get upstream node
                            nodeUpstream = sellaTiaObvebexAttributes.GetPipeUpstreamNode(pumpList(i))

                            If nodeUpstream Is Nothing Then
                                boolResult = True
                            Else
                                '----- get invert level
                                pumpRealValue2 = sellaTiaObvebexAttributes.GetNodeInvertLevel(nodeUpstream)

                                If pumpRealValue2 = Integer.MaxValue Then
                                    boolResult = True
                                Else

                                    '----- get terrain level
                                    minBound = sellaTiaObvebexAttributes.GetNodeTerrainLevel(nodeUpstream)

                                    If minBound = Integer.MaxValue Then
                                        boolResult = True
                                    Else
                                        ' The start level is tested first; the stop level is only
                                        ' read once the start is inside the band.
                                        If pumpRealValue < pumpRealValue2 OrElse minBound < pumpRealValue Then
                                            boolResult = True
                                        Else
                                            pumpRealValue = sellaTiaObvebexAttributes.GetPumpStopLevel(pumpList(i))

                                            If pumpRealValue = Integer.MaxValue Then
                                                boolResult = True
                                            ElseIf pumpRealValue < pumpRealValue2 OrElse minBound < pumpRealValue Then
                                                boolResult = True
                                            End If

                                        End If
                                    End If
                                End If

                            End If
                        End If
                    End If
                    '-------------------------------------------

                    '-------------------------------------------
                    '----- confirm that the stop level is smaller then start level
                    If cbPumpStartStopLevelCompare.Checked AndAlso boolResult = False Then

                        ' minBound and maxBound hold the start and stop levels here. The stop
                        ' level must be strictly below the start level, so a start of 202.00 with
                        ' a stop of 202.00 is flagged.
                        minBound = sellaTiaObvebexAttributes.GetPumpStartLevel(pumpList(i))

                        If minBound = Integer.MaxValue Then
                            boolResult = True
                        Else

                            maxBound = sellaTiaObvebexAttributes.GetPumpStopLevel(pumpList(i))

                            If maxBound = Integer.MaxValue Then
                                boolResult = True
                            ElseIf maxBound >= minBound Then
                                boolResult = True
                            End If

                        End If
                    End If
                    '-------------------------------------------
                    '----- computation type
                    If cbPumpComputationType.Checked AndAlso boolResult = False Then

                        ' The computation type must be in the fetched list and not negative.
                        pumpValue = sellaTiaObvebexAttributes.GetPumpComputationType(pumpList(i))

                        If validComputationsTypes.Contains(pumpValue) = False OrElse pumpValue < 0 Then
                            boolResult = True
                        End If

                    End If
                    '-------------------------------------------
                    '----- constant value typed value
                    If cbPumpConstantFlow.Checked AndAlso boolResult = False Then

                        ' Only computation type 2 requires a constant flow value. Other types pass
                        ' this check unread.
                        pumpValue = sellaTiaObvebexAttributes.GetPumpComputationType(pumpList(i))

                        If pumpValue = 2 Then
                            '--- control

                            pumpRealValue = sellaTiaObvebexAttributes.GetPumpConstantFlow(pumpList(i))

                            ' For type 2, a constant flow equal to the Integer.MaxValue sentinel
                            ' counts as not set and flags the pump.
                            If pumpRealValue = Integer.MaxValue Then
                                boolResult = True
                            End If
                            '------
                        End If

                    End If
                    '-------------------------------------------
                    '----- check qh curve values if the type value is 3
                    If cbPumpQHCurve.Checked AndAlso boolResult = False Then

                        ' Only computation type 3 needs a curve. The curve name must be non-empty
                        ' and must exist as relation data of the type chosen below.
                        pumpValue = sellaTiaObvebexAttributes.GetPumpComputationType(pumpList(i))

                        If pumpValue = 3 Then

                            pumpBound = sellaTiaObvebexAttributes.GetPumpCurveName(pumpList(i))

                            If pumpBound.Length < 1 Then
                                boolResult = True
                            Else
                                Dim relationDataType As sellaTia.Common.enumDataType = sellaTia.Common.enumDataType.dHQ

                                ' Pump subtype 1 uses HQ relation data, and every other
                                ' subtype uses dHQ. Both branches overwrite the initial value.
                                If pumpList(i).SubType = 1 Then
                                    relationDataType = sellaTia.Common.enumDataType.HQ
                                Else
                                    relationDataType = sellaTia.Common.enumDataType.dHQ
                                End If

                                ' CommonData.IsRelationDataDefined is asked about the curve name
                                ' together with the relation data type, so a name defined only
                                ' under the other type still fails.
                                If sellaTiaObvebexMain.CommonData.IsRelationDataDefined(pumpBound, relationDataType) = False Then
                                    boolResult = True
                                End If

                            End If

                        End If

                    End If
                    '-------------------------------------------
                    pumpList(i).Selected = boolResult
                Next

            End If

        Catch ex As Exception
            ' Exceptions are logged with this routine's name; pumps processed before the error
            ' keep their new selection.
            Call GlobalWriteError("unEdObvebexDataCheck:CheckPumps", ex, "")
        Finally
            ' Finally always ends the progress, sets the finished status and redraws the map.
            sellaTiaService.EndProgress()
            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_checking_finished"))
            sellaTiaService.Redraw()
        End Try

    End Sub

    ''' <summary>
    ''' Tests each enabled weir feature in k_preliv with the first-failure-wins pattern. Its
    ''' structure matches the pump check: endpoint nodes come from the pipe getters, and the crest
    ''' level is tested against the upstream node's invert and terrain.
    ''' </summary>
    Private Sub CheckWeirs()
        '-----------------------------------------------------------------------------------------------
        '   Controls features in the k_preliv table
        '-----------------------------------------------------------------------------------------------
        Dim i As Integer
        Dim progress As Integer

        Dim weirsList As List(Of sellaTia.TypeLib.IFeature)
        Dim nodeUpstream, nodeDownstream As sellaTia.TypeLib.IFeature
        Dim weirValue As Integer
        ' weirRealValue holds the crest, computation value, width or height; weirRealValue2 the
        ' upstream invert; minBound the upstream terrain.
        Dim weirRealValue, weirRealValue2, minBound As Double
        Dim weirBound As String
        ' Pipes whose FromConnection is the weir itself, collected by a LINQ query over all k_usek
        ' features.
        Dim weirConnectedPipeList As IEnumerable(Of sellaTia.TypeLib.IFeature)

        Dim boolResult As Boolean
        Dim validSubTypes As List(Of Integer)
        Dim validComputationsTypes As List(Of Integer)

        Try
            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_checking_weirs"))
            sellaTiaService.StartProgress()

            '--- default values
            weirsList = sellaTiaService.Table("k_preliv").SelectFeatures("ENABLED=True")

            If weirsList Is Nothing Then
                Exit Sub
            End If

            If weirsList.Count > 0 Then
                ' Valid weir subtype and computation-type codes are fetched once per run, before
                ' the loop.
                validSubTypes = sellaTiaObvebexAttributes.GetListOfWeirSubtypes
                validComputationsTypes = sellaTiaObvebexAttributes.GetListOfWeirComputationTypes

                For i = 0 To weirsList.Count - 1
                    '-------------------------------------------------------------------
                    progress = CInt((100 * i) / (weirsList.Count))
                    ' Same progress formula as the node check: 100 * i / Count, rounded by CInt.
                    sellaTiaService.ProgressValue(progress)
                    '-------------------------------------------------------------------

                    boolResult = False

                    '-------------------------------------------------------------
                    '--- weirss connectivity
                    If cbWeirConnectivity.Checked AndAlso boolResult = False Then
                        ' The upstream node must have a subtype in 229..239 inclusive. A subtype
                        ' of 239 therefore fits both this range and the pump range of 239..249.
                        ' The downstream node must exist with a subtype no higher than 299.
                        nodeUpstream = sellaTiaObvebexAttributes.GetPipeUpstreamNode(weirsList(i))

                        If nodeUpstream Is Nothing Then
                            boolResult = True
                        Else
                            '----- the upstream node has to be an overflow chamber
                            If nodeUpstream.SubType < 229 OrElse 239 < nodeUpstream.SubType Then
                                boolResult = True
                            Else
                                nodeDownstream = sellaTiaObvebexAttributes.GetPipeDownstreamNode(weirsList(i))

                                If nodeDownstream Is Nothing Then
                                    boolResult = True
                                ElseIf 299 < nodeDownstream.SubType Then
                                    boolResult = True
                                End If

                            End If
                            '------
                        End If
                    End If
                    '-------------------------------------------------------------
                    '--- weirss type
                    If cbWeirSubType.Checked AndAlso boolResult = False Then

                        ' The subtype must be in the fetched list and not negative.
                        If validSubTypes.Contains(weirsList(i).SubType) = False OrElse weirsList(i).SubType < 0 Then
                            boolResult = True
                        End If

                    End If
                    '-------------------------------------------
                    '----- net type
                    If cbWeirNetType.Checked AndAlso boolResult = False Then

                        ' Net type and state codes must be 1, 2 or 3.
                        weirValue = sellaTiaObvebexAttributes.GetWeirNetType(weirsList(i))

                        If weirValue < 1 OrElse 3 < weirValue Then
                            boolResult = True
                        End If

                    End If
                    '-------------------------------------------
                    '----- state type
                    If cbWeirState.Checked AndAlso boolResult = False Then

                        weirValue = sellaTiaObvebexAttributes.GetWeirState(weirsList(i))

                        If weirValue < 1 OrElse 3 < weirValue Then
                            boolResult = True
                        End If

                    End If
                    '-------------------------------------------
                    '----- weirss connected pipe
                    If cbWeirOnePipe.Checked AndAlso boolResult = False Then

                        ' Unlike the pump check, this uses the weir's own ID and the pipes'
                        ' FromConnection. The weir fails when no k_usek feature starts at it.
                        weirBound = weirsList(i).sellaTiaID

                        ' String.Equals compares ordinally and case-sensitively, and the lazy
                        ' Where query is walked once by Count below.
                        weirConnectedPipeList = sellaTiaService.Table("k_usek").Features.Where(Function(f) (f.FromConnection IsNot Nothing AndAlso String.Equals(f.FromConnection.FeatureID, weirBound))).Select(Function(f) f)

                        If weirConnectedPipeList Is Nothing OrElse weirConnectedPipeList.Count < 1 Then
                            boolResult = True
                        End If
                    End If
                    '-------------------------------------------
                    '----- computation type
                    If cbWeirComputation.Checked AndAlso boolResult = False Then

                        ' The computation type must be in the fetched list and not negative.
                        weirValue = sellaTiaObvebexAttributes.GetWeirComputationType(weirsList(i))

                        If validComputationsTypes.Contains(weirValue) = False OrElse weirValue < 0 Then
                            boolResult = True
                        End If

                    End If
                    '-------------------------------------------
                    '----- constant value
                    If cbWeirCompValue.Checked AndAlso boolResult = False Then

                        ' Computation types 1, 2 and 3 need a computation value. Any other type,
                        ' such as 0 or 4, passes this check without reading it.
                        weirValue = sellaTiaObvebexAttributes.GetWeirComputationType(weirsList(i))

                        If weirValue > 0 AndAlso weirValue < 4 Then
                            '--- control

                            weirRealValue = sellaTiaObvebexAttributes.GetWeirComputationValue(weirsList(i))

                            If weirRealValue = Integer.MaxValue Then
                                boolResult = True
                            End If
                            '------
                        End If

                    End If
                    '-------------------------------------------
                    '----- overflow shape
                    If cbWeirOverflowShape.Checked AndAlso boolResult = False Then

                        ' The overflow shape code must be 1, 2 or 3.
                        weirValue = sellaTiaObvebexAttributes.GetWeirOverflowShape(weirsList(i))

                        If weirValue < 1 OrElse 3 < weirValue Then
                            boolResult = True
                        End If
                    End If
                    '-------------------------------------------
                    '----- control that the crest level lies within the chamber
                    If cbWeirCrestLevel.Checked AndAlso boolResult = False Then

                        ' The crest must lie within the invert and terrain of the weir's
                        ' upstream node, the overflow chamber, inclusive. For example, with invert
                        ' 198.00 and terrain 202.00, a crest of 202.00 passes and 202.10 fails.
                        weirRealValue = sellaTiaObvebexAttributes.GetWeirCrestLevel(weirsList(i))

                        ' A missing crest fails at once. After that the upstream node and its
                        ' invert and terrain levels must each exist, or the weir is flagged.
                        If weirRealValue = Integer.MaxValue Then
                            boolResult = True
                        Else

                            '----- get upstream node
                            nodeUpstream = sellaTiaObvebexAttributes.GetPipeUpstreamNode(weirsList(i))

                            If nodeUpstream Is Nothing Then
                                boolResult = True
                            Else
                                '----- get invert level
                                weirRealValue2 = sellaTiaObvebexAttributes.GetNodeInvertLevel(nodeUpstream)

                                If weirRealValue2 = Integer.MaxValue Then
                                    boolResult = True
                                Else

                                    '----- get terrain level
                                    minBound = sellaTiaObvebexAttributes.GetNodeTerrainLevel(nodeUpstream)

                                    If minBound = Integer.MaxValue Then
                                        boolResult = True
                                    Else
                                        ' Either comparison failing flags the weir: a crest below
                                        ' the upstream invert, or a crest above the upstream
                                        ' terrain.
                                        If weirRealValue < weirRealValue2 OrElse minBound < weirRealValue Then
                                            boolResult = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    '-------------------------------------------
                    If cbWeirOverflowWidthHeight.Checked AndAlso boolResult = False Then

                        ' Both the overflow width and height must be set. The height is read only
                        ' when the width is present.
                        weirRealValue = sellaTiaObvebexAttributes.GetWeirOverflowWidth(weirsList(i))

                        If weirRealValue = Integer.MaxValue Then
                            boolResult = True
                        Else
                            weirRealValue = sellaTiaObvebexAttributes.GetWeirOverflowHeight(weirsList(i))

                            If weirRealValue = Integer.MaxValue Then
                                boolResult = True
                            End If

                        End If
                    End If
                    '-------------------------------------------
                    weirsList(i).Selected = boolResult
                Next

            End If

        Catch ex As Exception
            ' Exceptions are logged with this routine's name and not rethrown.
            Call GlobalWriteError("unEdObvebexDataCheck:CheckWeirs", ex, "")
        Finally
            ' Finally always ends the progress, sets the finished status and redraws the map.
            sellaTiaService.EndProgress()
            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_checking_finished"))
            sellaTiaService.Redraw()
        End Try

    End Sub

    ''' <summary>
    ''' Tests each enabled catchment in povodi with the first-failure-wins pattern. It covers the
    ''' downstream node, whether any enabled pipe refers to the catchment, the codes, and four
    ''' numeric values bounded by the text boxes.
    ''' </summary>
    Private Sub CheckCatchments()
        '-----------------------------------------------------------------------------------------------
        '   Controls features in the povodi table
        '-----------------------------------------------------------------------------------------------
        Dim i As Integer
        Dim progress As Integer

        Dim catchmentList As List(Of sellaTia.TypeLib.IFeature)
        Dim nodeDownstream As sellaTia.TypeLib.IFeature
        Dim catchmentValue As Integer
        Dim catchmentRealValue, minBound, maxBound As Double

        ' Valid catchment subtypes, fetched once per run before the loop.
        Dim catchmentSubTypes As List(Of Integer)
        Dim boolResult As Boolean
        Dim pipeList As List(Of sellaTia.TypeLib.IFeature)

        Try
            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_checking_catchments"))
            sellaTiaService.StartProgress()

            '--- default values
            catchmentList = sellaTiaService.Table("povodi").SelectFeatures("ENABLED=True")

            ' Leaving early here still runs Finally.
            If catchmentList Is Nothing Then
                Exit Sub
            End If

            If catchmentList.Count > 0 Then

                catchmentSubTypes = sellaTiaObvebexAttributes.GetListOfCatchmentSubtypes

                For i = 0 To catchmentList.Count - 1
                    '-------------------------------------------------------------------
                    progress = CInt((100 * i) / (catchmentList.Count))
                    ' Same progress formula as the node check: 100 * i / Count, rounded by CInt.
                    sellaTiaService.ProgressValue(progress)
                    '-------------------------------------------------------------------

                    boolResult = False

                    '-------------------------------------------------------------
                    '--- catchments connectivity
                    If cbCatchmentConnectivity.Checked AndAlso boolResult = False Then
                        ' The catchment fails when it has no downstream node, or when that node's
                        ' subtype is above 199. For example, 199 passes and 200 is flagged.
                        nodeDownstream = sellaTiaObvebexAttributes.GetPipeDownstreamNode(catchmentList(i))

                        If nodeDownstream Is Nothing Then
                            boolResult = True
                        ElseIf 199 < nodeDownstream.SubType Then
                            boolResult = True
                        End If

                    End If
                    '-------------------------------------------------------------
                    '--- catchmentsx connected pipe
                    If cbCatchmentPipeConnection.Checked AndAlso boolResult = False Then

                        ' Searches enabled k_usek features whose c_povodi equals the catchment ID,
                        ' with single quotes doubled so the filter stays valid. The catchment
                        ' fails when no such pipe is found.
                        pipeList = sellaTiaService.Table("k_usek").SelectFeatures(String.Format("ENABLED=True AND c_povodi='{0}'", Replace(catchmentList(i).sellaTiaID, "'", "''")))

                        If pipeList Is Nothing OrElse pipeList.Count = 0 Then
                            boolResult = True
                        End If
                    End If
                    '-------------------------------------------------------------
                    '--- catchments sub type
                    If cbCatchmentSubType.Checked AndAlso boolResult = False Then

                        ' Only membership in the list is tested here; unlike the pipe, pump and
                        ' weir checks, there is no separate test for a negative value.
                        If catchmentSubTypes.Contains(catchmentList(i).SubType) = False Then
                            boolResult = True
                        End If

                    End If
                    '-------------------------------------------
                    '----- net type
                    If cbCatchmentNetType.Checked AndAlso boolResult = False Then

                        ' Net type and state codes must be 1, 2 or 3.
                        catchmentValue = sellaTiaObvebexAttributes.GetCatchmentNetType(catchmentList(i))

                        If catchmentValue < 1 OrElse 3 < catchmentValue Then
                            boolResult = True
                        End If

                    End If
                    '-------------------------------------------
                    '----- state type
                    If cbCatchmentState.Checked AndAlso boolResult = False Then

                        catchmentValue = sellaTiaObvebexAttributes.GetCatchmentState(catchmentList(i))

                        If catchmentValue < 1 OrElse 3 < catchmentValue Then
                            boolResult = True
                        End If

                    End If
                    '-------------------------------------------
                    ' confirm that the area level is defined and set
                    If cbCatchmentArea.Checked AndAlso boolResult = False Then

                        ' A missing area fails. Otherwise it must lie within the inclusive area
                        ' bounds, and an empty or unparsable box leaves that side open.
                        catchmentRealValue = sellaTiaObvebexAttributes.GetCatchmentArea(catchmentList(i))

                        If catchmentRealValue = Integer.MaxValue Then
                            boolResult = True
                        Else

                            If Double.TryParse(txtCatchmentAreaMin.Text, minBound) = False Then
                                minBound = Double.MinValue
                            End If

                            If Double.TryParse(txtCatchmentAreaMax.Text, maxBound) = False Then
                                maxBound = Double.MaxValue
                            End If

                            If catchmentRealValue < minBound OrElse catchmentRealValue > maxBound Then
                                boolResult = True
                            End If

                        End If
                    End If
                    '-------------------------------------------
                    ' confirm that the coeff is defined and set
                    If cbCatchmentCoeff.Checked AndAlso boolResult = False Then

                        ' The runoff coefficient is bounded the same way. For example, with min 0
                        ' and max 1, a value of 1.2 is flagged.
                        catchmentRealValue = sellaTiaObvebexAttributes.GetCatchmentRunoffCoeff(catchmentList(i))

                        If catchmentRealValue = Integer.MaxValue Then
                            boolResult = True
                        Else

                            If Double.TryParse(txtCatchmentCoeffMin.Text, minBound) = False Then
                                minBound = Double.MinValue
                            End If

                            If Double.TryParse(txtCatchmentCoeffMax.Text, maxBound) = False Then
                                maxBound = Double.MaxValue
                            End If

                            If catchmentRealValue < minBound OrElse catchmentRealValue > maxBound Then
                                boolResult = True
                            End If

                        End If
                    End If
                    '-------------------------------------------
                    '----- inhabitant value 
                    If cbCatchmentInhabitant.Checked AndAlso boolResult = False Then

                        ' Inhabitants are read as a Double and bounded by their own pair of boxes.
                        catchmentRealValue = sellaTiaObvebexAttributes.GetCatchmentInhabitant(catchmentList(i))

                        If catchmentRealValue = Integer.MaxValue Then
                            boolResult = True
                        Else

                            If Double.TryParse(txtCatchmentInhabitantMin.Text, minBound) = False Then
                                minBound = Double.MinValue
                            End If

                            If Double.TryParse(txtCatchmentInhabitantMax.Text, maxBound) = False Then
                                maxBound = Double.MaxValue
                            End If

                            If catchmentRealValue < minBound OrElse catchmentRealValue > maxBound Then
                                boolResult = True
                            End If

                        End If
                    End If
                    '-------------------------------------------
                    '----- water demand 
                    If cbCatchmentWaterDemand.Checked AndAlso boolResult = False Then

                        ' Water demand follows the same missing-then-bounds pattern as the three
                        ' values above.
                        catchmentRealValue = sellaTiaObvebexAttributes.GetCatchmentWaterDemand(catchmentList(i))

                        If catchmentRealValue = Integer.MaxValue Then
                            boolResult = True
                        Else

                            If Double.TryParse(txtCatchmentWaterDemandMin.Text, minBound) = False Then
                                minBound = Double.MinValue
                            End If

                            If Double.TryParse(txtCatchmentWaterDemandMax.Text, maxBound) = False Then
                                maxBound = Double.MaxValue
                            End If

                            If catchmentRealValue < minBound OrElse catchmentRealValue > maxBound Then
                                boolResult = True
                            End If

                        End If
                    End If
                    '-------------------------------------------
                    catchmentList(i).Selected = boolResult
                Next

            End If

        Catch ex As Exception
            ' Exceptions are logged with this routine's name; catchments already processed keep
            ' their new selection.
            Call GlobalWriteError("unEdObvebexDataCheck:CheckCatchments", ex, "")
        Finally
            ' Finally always ends the progress, sets the finished status and redraws the map.
            sellaTiaService.EndProgress()
            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_checking_finished"))
            sellaTiaService.Redraw()
        End Try

    End Sub

    ''' <summary>
    ''' Runs the connection check for two node tables, one after the other. Each call has its own
    ''' progress run, log and result sheet. Both look up their connected lines in k_usek.
    ''' </summary>
    Private Sub CheckConnections()
        '-----------------------------------------------------------------------------------------------
        '   Controls connections of manholes
        '-----------------------------------------------------------------------------------------------

        '--- node table
        Call CheckConnections_Node("k_uzel")
        '--- node table
        Call CheckConnections_Node("r_junction")
    End Sub

    ''' <summary>
    ''' Compares each enabled node in node_table with the k_usek lines leading in and out of it.
    ''' Unlike the other checks, all ticked conditions run. Offending pipes are only ever set to
    ''' Selected True, never cleared, while the node's own flag is overwritten with the result.
    ''' Every broken condition adds one tab-separated row to stLogRecords, and the rows are shown in
    ''' a docked sheet at the end.
    ''' </summary>
    Private Sub CheckConnections_Node(node_table As String)
        '-----------------------------------------------------------------------------------------------
        '   Controls connections of manholes
        '-----------------------------------------------------------------------------------------------
        Dim i, j, k As Integer
        ' Same progress formula as the other checks: 100 * i / Count, rounded by CInt.
        Dim progress As Integer

        Dim nodeList As List(Of sellaTia.TypeLib.IFeature)

        Dim pipeInList As List(Of sellaTia.TypeLib.IFeature)
        Dim pipeOutList As List(Of sellaTia.TypeLib.IFeature)

        ' These two variables hold end levels in the first three conditions, and profile heights
        ' in the diameter condition.
        Dim pipeInDownstreamInvert As Double
        Dim pipeOutUpstreamInvert As Double
        Dim nodeInvert As Double

        Dim boolConnectResult As Boolean

        ' Log rows of nine tab-separated columns. The order is type, condition text, node ID, node
        ' value, inflow pipe and value, outflow pipe and value, and sewer name. Empty strings fill
        ' the columns a condition does not use.
        Dim stLogRecords As New List(Of String)

        Try
            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_checking_manholes"))
            sellaTiaService.StartProgress()

            '===============================================================
            '===============================================================
            nodeList = sellaTiaService.Table(node_table).SelectFeatures("ENABLED=True")

            ' Leaving early here still runs Finally, but no sheet is shown.
            If nodeList Is Nothing Then
                Exit Sub
            End If

            If nodeList.Count > 0 Then
                ' A node is selected only when one of its pipes broke a condition. Because this is
                ' not first-failure-wins, a node can add several log rows.
                For i = 0 To nodeList.Count - 1
                    '-------------------------------------------------------------------
                    progress = CInt((100 * i) / (nodeList.Count))
                    sellaTiaService.ProgressValue(progress)
                    '-------------------------------------------------------------------

                    boolConnectResult = False
                    '-----------------------------------------------------------------------------------------------
                    '   condition that downstream node has a bigger invert
                    '-----------------------------------------------------------------------------------------------
                    If cbConnectionsInvertInflow.Checked Then
                        ' Nodes with no invert level are skipped, not flagged. This differs from
                        ' the other checks, where a missing value counts as a failure.
                        nodeInvert = sellaTiaObvebexAttributes.GetNodeInvertLevel(nodeList(i))

                        If nodeInvert <> Integer.MaxValue Then
                            ' Each incoming pipe whose downstream level is below the node invert
                            ' is selected and logged as an ERROR. For example, a node invert of
                            ' 200.40 with a pipe end of 200.25 is logged; equal levels pass.
                            pipeInList = unEdObvebexFindSelect.GetNodeConnectedLineFeatureLeadingIn(nodeList(i), "k_usek")

                            If pipeInList IsNot Nothing AndAlso pipeInList.Count > 0 Then

                                For j = 0 To pipeInList.Count - 1
                                    pipeInDownstreamInvert = sellaTiaObvebexAttributes.GetPipeDownstreamLevel(pipeInList(j), True)

                                    If pipeInDownstreamInvert <> Integer.MaxValue AndAlso nodeInvert > pipeInDownstreamInvert Then
                                        '--- set both to result
                                        boolConnectResult = True
                                        ' The pipe is selected together with the node, so the map
                                        ' shows both ends of the broken link.
                                        pipeInList(j).Selected = True
                                        '--- record error to log
                                        stLogRecords.Add(String.Format("ERROR{0}{1}{0}{2}{0}{3}{0}{4}{0}{5}{0}{6}{0}{7}{0}{8}", vbTab, cbConnectionsInvertInflow.Text, nodeList(i).sellaTiaID, nodeInvert, pipeInList(j).sellaTiaID, pipeInDownstreamInvert, String.Empty, String.Empty, sellaTiaObvebexAttributes.GetPipeSewerName(pipeInList(j))))
                                    End If
                                Next
                            End If
                        End If
                    End If
                    '-----------------------------------------------------------------------------------------------
                    '   condition that upstream node has a lower invert
                    '-----------------------------------------------------------------------------------------------
                    If cbConnectionsInvertOutflow.Checked Then
                        ' Outgoing pipes are tested the same way: an upstream level below the node
                        ' invert is selected and logged as an ERROR.
                        nodeInvert = sellaTiaObvebexAttributes.GetNodeInvertLevel(nodeList(i))

                        If nodeInvert <> Integer.MaxValue Then
                            pipeOutList = unEdObvebexFindSelect.GetNodeConnectedLineFeatureLeadingOut(nodeList(i), "k_usek")

                            If pipeOutList IsNot Nothing AndAlso pipeOutList.Count > 0 Then

                                For j = 0 To pipeOutList.Count - 1
                                    pipeOutUpstreamInvert = sellaTiaObvebexAttributes.GetPipeUpstreamLevel(pipeOutList(j), True)

                                    If pipeOutUpstreamInvert <> Integer.MaxValue AndAlso nodeInvert > pipeOutUpstreamInvert Then
                                        '--- set both to result
                                        boolConnectResult = True
                                        ' Only the outflow columns of the row are filled for this
                                        ' condition; the inflow columns stay empty.
                                        pipeOutList(j).Selected = True
                                        '--- record error to log
                                        stLogRecords.Add(String.Format("ERROR{0}{1}{0}{2}{0}{3}{0}{4}{0}{5}{0}{6}{0}{7}{0}{8}", vbTab, cbConnectionsInvertOutflow.Text, nodeList(i).sellaTiaID, nodeInvert, String.Empty, String.Empty, pipeOutList(j).sellaTiaID, pipeOutUpstreamInvert, sellaTiaObvebexAttributes.GetPipeSewerName(pipeOutList(j))))
                                    End If
                                Next
                            End If
                        End If
                    End If
                    '-----------------------------------------------------------------------------------------------
                    '   condition that the inflow has a different level then outflow
                    '-----------------------------------------------------------------------------------------------
                    If cbConnectionsInflowOutflow.Checked Then
                        ' Every incoming pipe is compared with every outgoing pipe, so 2 in and 3
                        ' out give 6 pairs. A pair is a WARNING when the incoming end is lower
                        ' than the outgoing start. For example, 200.10 in against 200.30 out is
                        ' logged.
                        pipeInList = unEdObvebexFindSelect.GetNodeConnectedLineFeatureLeadingIn(nodeList(i), "k_usek")

                        If pipeInList IsNot Nothing AndAlso pipeInList.Count > 0 Then

                            pipeOutList = unEdObvebexFindSelect.GetNodeConnectedLineFeatureLeadingOut(nodeList(i), "k_usek")

                            If pipeOutList IsNot Nothing AndAlso pipeOutList.Count > 0 Then

                                For j = 0 To pipeInList.Count - 1
                                    ' Pipes with a missing end level are skipped in the pairing,
                                    ' not flagged.
                                    pipeInDownstreamInvert = sellaTiaObvebexAttributes.GetPipeDownstreamLevel(pipeInList(j), True)

                                    If pipeInDownstreamInvert <> Integer.MaxValue Then
                                        For k = 0 To pipeOutList.Count - 1
                                            pipeOutUpstreamInvert = sellaTiaObvebexAttributes.GetPipeUpstreamLevel(pipeOutList(k), True)

                                            If pipeOutUpstreamInvert <> Integer.MaxValue AndAlso pipeInDownstreamInvert < pipeOutUpstreamInvert Then
                                                '--- set both to result
                                                boolConnectResult = True
                                                ' Both pipes of a failing pair are selected. The
                                                ' row's sewer name is taken from the incoming pipe.
                                                pipeInList(j).Selected = True
                                                pipeOutList(k).Selected = True
                                                '--- record error to log
                                                stLogRecords.Add(String.Format("WARNING{0}{1}{0}{2}{0}{3}{0}{4}{0}{5}{0}{6}{0}{7}{0}{8}", vbTab, cbConnectionsInflowOutflow.Text, nodeList(i).sellaTiaID, String.Empty, pipeInList(j).sellaTiaID, pipeInDownstreamInvert, pipeOutList(k).sellaTiaID, pipeOutUpstreamInvert, sellaTiaObvebexAttributes.GetPipeSewerName(pipeInList(j))))
                                            End If
                                        Next
                                    End If

                                Next
                            End If
                        End If
                    End If
                    '-----------------------------------------------------------------------------------------------
                    '   condition that outflow is same or bigger then inflow at diameter
                    '-----------------------------------------------------------------------------------------------
                    If cbConnectionsDiameter.Checked Then
                        ' Every incoming and outgoing pair is compared again, this time by profile
                        ' height. A pair is a WARNING when the incoming height is larger. For
                        ' example, 0.60 in against 0.50 out is logged, while equal heights pass.
                        pipeInList = unEdObvebexFindSelect.GetNodeConnectedLineFeatureLeadingIn(nodeList(i), "k_usek")

                        If pipeInList IsNot Nothing AndAlso pipeInList.Count > 0 Then

                            pipeOutList = unEdObvebexFindSelect.GetNodeConnectedLineFeatureLeadingOut(nodeList(i), "k_usek")

                            If pipeOutList IsNot Nothing AndAlso pipeOutList.Count > 0 Then

                                For j = 0 To pipeInList.Count - 1
                                    ' The variables named for inverts hold profile heights here.
                                    ' Missing heights skip the pair.
                                    pipeInDownstreamInvert = sellaTiaObvebexAttributes.GetPipeProfileHeight(pipeInList(j))

                                    If pipeInDownstreamInvert <> Integer.MaxValue Then
                                        For k = 0 To pipeOutList.Count - 1
                                            pipeOutUpstreamInvert = sellaTiaObvebexAttributes.GetPipeProfileHeight(pipeOutList(k))

                                            If pipeOutUpstreamInvert <> Integer.MaxValue AndAlso pipeInDownstreamInvert > pipeOutUpstreamInvert Then
                                                '--- set both to result
                                                boolConnectResult = True
                                                ' Both pipes of a failing pair are selected, and the
                                                ' sewer name comes from the incoming pipe.
                                                pipeInList(j).Selected = True
                                                pipeOutList(k).Selected = True
                                                '--- record error to log
                                                stLogRecords.Add(String.Format("WARNING{0}{1}{0}{2}{0}{3}{0}{4}{0}{5}{0}{6}{0}{7}{0}{8}", vbTab, cbConnectionsDiameter.Text, nodeList(i).sellaTiaID, String.Empty, pipeInList(j).sellaTiaID, pipeInDownstreamInvert, pipeOutList(k).sellaTiaID, pipeOutUpstreamInvert, sellaTiaObvebexAttributes.GetPipeSewerName(pipeInList(j))))
                                            End If
                                        Next
                                    End If

                                Next
                            End If
                        End If
                    End If
                    '-----------------------------------------------------------------------------------------------
                    nodeList(i).Selected = boolConnectResult
                Next
            End If

            '==============================================================================
            '   check if there is any rrecord
            '==============================================================================
            If stLogRecords.Count > 0 Then
                ' The header row is inserted at index 0 only when there is at least one record. It
                ' has the same nine tab-separated columns as each record.
                stLogRecords.Insert(0, String.Format("Type{0}Broken condition{0}Node name{0}value{0}Inflow pipe{0}value{0}Outflow pipe{0}value{0}Sewer name", vbTab))
                '-----------------------------------------
                Dim stForm As sellaTia.Common.unEdSheet

                ' The sheet form comes from CommonData.ShowFreeDockedSheetForm. If Nothing is
                ' returned, the collected rows are not shown.
                stForm = sellaTiaObvebexMain.CommonData.ShowFreeDockedSheetForm()
                If stForm IsNot Nothing Then
                    '--- set cursor
                    stForm.Cursor = Cursors.WaitCursor
                    ' The sheet title is taken from this form's caption, and the grid sheet name
                    ' from the connections tab text.
                    stForm.Text = Me.Text
                    Dim mGrid As SpreadsheetGear.Windows.Forms.WorkbookView
                    ' The grid is found by the control name dataGrid and cast to a SpreadsheetGear
                    ' WorkbookView. CType throws if that control has another type, and the Catch
                    ' below logs the exception.
                    mGrid = CType(stForm.Controls("dataGrid"), SpreadsheetGear.Windows.Forms.WorkbookView)

                    '---------------------------------
                    FillGridByData_ListOfStrings(mGrid, stLogRecords, tpConnections.Text, New String() {vbTab})
                    '---------------------------------
                    '--- restore cursor
                    stForm.Cursor = Cursors.Default
                End If
                '-----------------------------------------
            End If

        Catch ex As Exception
            ' Both node-table runs log under the same context name, so the log entry does not show
            ' which table failed.
            Call GlobalWriteError("unEdObvebexDataCheck:CheckConnections", ex, "")
        Finally
            ' Finally always ends the progress, sets the finished status and redraws the map.
            sellaTiaService.EndProgress()
            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_checking_finished"))
            sellaTiaService.Redraw()
        End Try

    End Sub

End Class
