''' <summary>
''' Loads an existing EPANET result into the model, or searches for the remaining capacity of one
''' node by raising its demand step by step. On the remaining-capacity tab the inputs are checked
''' first. Each demand step then exports an .inp file through the export plugin, runs epanet2d.exe
''' on it and compares the enabled nodes within the radius against their required pressure. The
''' required pressure is teren minus dno, plus the chosen height column, plus the margin; simulated
''' values come from the binary .enb series in TSDataResult when a duration is set, otherwise from
''' report columns on the node rows. The search stops at the first step where a node falls short,
''' and a sheet grid is filled, with Integer.MaxValue marking nodes that never fall short.
''' </summary>
Friend Class unEdBOBOEpanetAnalysis

    Private Sub unEdBOBOEpanetAnalysis_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        UpdateLanguageOfForm(Me)

        ' Restores the radius and pressure margin kept from the last run;
        ' InvestigateRemainingCapacity writes them back and btnOK then saves the settings.
        txtRCRadius.Text = EPANET_RCRadius.ToString
        txtRCPressure.Text = EPANET_RCPressure.ToString

        Dim i As Integer
        Dim dcCol As DataColumnCollection

        ' Only Double or Single columns of v_uzel can act as the height attribute, because
        ' GetComparedPressureValueList converts that column with CDbl and adds it to the required
        ' pressure.
        cbHeightAttribure.Items.Clear()

        ' Stays -1 when the saved column is absent, so the combo opens with nothing selected and
        ' InvestigateRemainingCapacity refuses to run until the user picks a column.
        Dim idxHeightAttribureSelected As Integer = -1

        dcCol = unEdService.Table("v_uzel").DataTable.Columns
        If dcCol.Count > 0 Then
            For i = 0 To dcCol.Count - 1
                If dcCol.Item(i).DataType Is GetType(Double) OrElse dcCol.Item(i).DataType Is GetType(Single) Then

                    cbHeightAttribure.Items.Add(dcCol.Item(i).ColumnName)

                    If dcCol.Item(i).ColumnName.Equals(EPANET_RCBuildingHeightColumn) Then
                        ' The index is taken right after Add, so it points at the item just
                        ' inserted and not at the column's position in the table.
                        idxHeightAttribureSelected = cbHeightAttribure.Items.Count - 1
                    End If

                End If
            Next
        End If

        cbHeightAttribure.SelectedIndex = idxHeightAttribureSelected

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' The active tab decides the action: the standard tab only loads a chosen result file,
        ' while the remaining-capacity tab ignores txtResultFile and runs the full simulation
        ' loop.
        If tcTab.SelectedTab Is tpStandard Then

            If rbSPA.Checked Then

                ' An empty path does nothing and gives no message.
                If txtResultFile.Text.Length > 0 Then
                    OpenEpanetReportFile(txtResultFile.Text)
                End If

            ElseIf rbEPA.Checked Then

                If txtResultFile.Text.Length > 0 Then
                    ' Progress, wait cursor and stopped redrawing bracket the binary load and are
                    ' undone in reverse order afterwards. The True flag differs from the False
                    ' used inside InvestigateRemainingCapacity.
                    unEdService.StartProgress()
                    unEdService.SetCursor(Cursors.WaitCursor)
                    unEdService.GlobalStopRedrawing = True

                    OpenEpanetBinaryOutputFile(txtResultFile.Text, True)

                    unEdService.GlobalStopRedrawing = False
                    unEdService.SetCursor(Cursors.Default)
                    unEdService.EndProgress()
                    unEdService.StatusValue(String.Empty)
                End If

            End If
        ElseIf tcTab.SelectedTab Is tpRemainingCapacity Then
            InvestigateRemainingCapacity()
            ' Runs even when validation inside InvestigateRemainingCapacity failed; the globals it
            ' saves are only the values that passed their checks.
            SaveApplicationSettings()
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub rbSPA_CheckedChanged(sender As Object, e As EventArgs) Handles rbSPA.CheckedChanged
        ' Clearing the path on a mode switch stops a report file from being opened as binary
        ' output, or the other way round, since each mode uses its own file dialog.
        txtResultFile.Text = String.Empty
    End Sub

    Private Sub rbEPA_CheckedChanged(sender As Object, e As EventArgs) Handles rbEPA.CheckedChanged
        txtResultFile.Text = String.Empty
    End Sub
    Private Sub toolResultFile_Click(sender As Object, e As EventArgs) Handles toolResultFile.Click

        If tcTab.SelectedTab Is tpStandard Then

            If rbSPA.Checked Then
                Dim saFiles As List(Of String)
                ' Only one picked file is accepted; a cancelled or empty result leaves the current
                ' text as it was.
                saFiles = ShowOpenFileDialogue(3, unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.dialogue_open_report_file"), False)
                If saFiles.Count = 1 Then
                    txtResultFile.Text = saFiles.Item(0)
                Else
                    Exit Sub
                End If
            ElseIf rbEPA.Checked Then
                Dim saFiles As List(Of String)
                saFiles = ShowOpenFileDialogue(4, unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.dialogue_open_simulation_file"), False)
                If saFiles.Count = 1 Then
                    txtResultFile.Text = saFiles.Item(0)
                Else
                    Exit Sub
                End If
            End If

        ElseIf tcTab.SelectedTab Is tpRemainingCapacity Then

            Dim saFiles As List(Of String)
            ' On the remaining-capacity tab the chosen file fills the same text box, but
            ' InvestigateRemainingCapacity never reads it; it builds its own .inp, .rpt and .enb
            ' names.
            saFiles = ShowOpenFileDialogue(5, unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.dialogue_open_result_file"), False)
            If saFiles.Count = 1 Then
                txtResultFile.Text = saFiles.Item(0)
            Else
                Exit Sub
            End If

        End If

    End Sub

    Private Sub InvestigateRemainingCapacity()

        ' All text fields must be non-empty and a height column chosen before anything is parsed.
        ' Each later parse failure shows its own message naming the bad text, so only the first
        ' bad field is reported.
        If txtRCNode.Text.Length > 0 AndAlso txtRCMinDemand.Text.Length > 0 AndAlso txtRCMaxDemand.Text.Length > 0 AndAlso
            txtRCRadius.Text.Length > 0 AndAlso txtRCPressure.Text.Length > 0 AndAlso
            cbHeightAttribure.Items.Count > 0 AndAlso
            cbHeightAttribure.SelectedIndex > -1 Then
            ' The chosen column is saved before the node lookup, so it is kept even when a later
            ' check fails.
            EPANET_RCBuildingHeightColumn = cbHeightAttribure.SelectedItem.ToString

            Dim uzel As TypeLib.IFeature
            ' The node is looked up by the text in txtRCNode as its key in v_uzel; Nothing leads
            ' to the "node not defined" message below.
            uzel = unEdService.Table("v_uzel").Feature(txtRCNode.Text)

            If uzel IsNot Nothing Then

                Dim MinDemand As Single = 0.0

                If Single.TryParse(txtRCMinDemand.Text, MinDemand) Then

                    Dim MaxDemand As Single = 0.0

                    If Single.TryParse(txtRCMaxDemand.Text, MaxDemand) Then

                        ' The step comes from a numeric up-down, so unlike the other inputs it
                        ' needs no parsing.
                        Dim StepDemand As Single = CSng(nudRCStepDemand.Value)

                        Dim RadiusValue As Single = 0.0
                        If Single.TryParse(txtRCRadius.Text, RadiusValue) Then
                            ' The radius is stored as soon as it parses, while the pressure is
                            ' stored only after the EPANET folder check passes, so a failed run
                            ' can still change the saved radius.
                            EPANET_RCRadius = RadiusValue
                            Dim PressureValue As Single = 0.0
                            If Single.TryParse(txtRCPressure.Text, PressureValue) Then

                                Dim DemandMultiplier As Double = 1.0

                                Dim EpanetPath As String = String.Empty
                                Dim CalcDuration As TimeSpan = TimeSpan.FromHours(0.0)

                                ' The defaults passed in (multiplier 1, empty path, zero duration)
                                ' stay when neither the settings file nor the table gives a value;
                                ' an empty path then fails the length check below.
                                GetEPANETSettings(DemandMultiplier, EpanetPath, CalcDuration)

                                ' Length > 3 rules out an empty path or a bare drive root before
                                ' the directory test.
                                If EpanetPath.Length > 3 AndAlso IO.Directory.Exists(EpanetPath) Then
                                    EPANET_RCPressure = PressureValue

                                    Dim EpanetFilePath As String = IO.Path.Combine(EpanetPath, "epanet2d.exe")

                                    If IO.File.Exists(EpanetFilePath) Then
                                        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_processing_analysis"))

                                        unEdService.StartProgress()
                                        unEdService.SetCursor(Cursors.WaitCursor)

                                        'Define names of exchange files for EPANET
                                        Dim inpName As String = GetNameOfInpFile()
                                        Dim inpFile As New IO.FileInfo(inpName)
                                        ' The report file sits next to the .inp with the same base
                                        ' name, for example net.inp gives net.rpt and, below,
                                        ' net.enb.
                                        Dim rptName As String = IO.Path.Combine(inpFile.DirectoryName, inpFile.Name.Substring(0, inpFile.Name.Length - inpFile.Extension.Length) & ".rpt")
                                        ' Chr(34) wraps each path in double quotes so paths with
                                        ' spaces reach epanet2d.exe as single arguments: "inp"
                                        ' "rpt".
                                        Dim argument As String = String.Format("{2}{0}{2} {2}{1}{2}", inpName, rptName, Chr(34))

                                        Dim enbName As String = String.Empty
                                        ' A positive duration means an extended-period run, so a
                                        ' third quoted argument asks EPANET for the binary output
                                        ' file, which the loop then reads instead of the report.
                                        If CalcDuration.TotalMinutes > 0 Then

                                            enbName = IO.Path.Combine(inpFile.DirectoryName, inpFile.Name.Substring(0, inpFile.Name.Length - inpFile.Extension.Length) & ".enb")

                                            argument = String.Format("{3}{0}{3} {3}{1}{3} {3}{2}{3}", inpName, rptName, enbName, Chr(34))

                                        End If

                                        ' CInt rounds to the nearest even integer, so the count
                                        ' can come out too low. For example 0 to 10 by 4 gives
                                        ' 2.5, CInt gives 2, 2 < 2.5 bumps it to 3, and the loop
                                        ' tests demands 0, 4, 8 and 12. A result that rounds up,
                                        ' such as 3.75 to 4, is not reduced, so the last tested
                                        ' demand can exceed MaxDemand.
                                        Dim NumOfSteps As Integer = CInt((MaxDemand - MinDemand) / StepDemand)
                                        If (NumOfSteps < (MaxDemand - MinDemand) / StepDemand) Then
                                            NumOfSteps += 1
                                        End If

                                        Dim IsFounded As Boolean = False
                                        Dim ActualDemand As Single = 0.0
                                        Dim IsExported As Boolean = True

                                        ' The loop is inclusive of NumOfSteps, so it runs
                                        ' NumOfSteps + 1 simulations, starting at MinDemand
                                        ' itself.
                                        For ii = 0 To NumOfSteps
                                            unEdService.StatusValue(String.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_processing_analysis_add"), ii, NumOfSteps))
                                            unEdService.SetCursor(Cursors.WaitCursor)
                                            ' Each step waits one second before exporting; the
                                            ' wait cursor is set again on both sides of the pause.
                                            Threading.Thread.Sleep(1000)
                                            unEdService.SetCursor(Cursors.WaitCursor)

                                            ' The demand is recomputed from the step index rather
                                            ' than accumulated, so rounding does not build up over
                                            ' the steps.
                                            ActualDemand = MinDemand + (ii * StepDemand)

                                            'Set demand for EPANET simulation
                                            If Not ExportEpanetFile(inpName, uzel, ActualDemand) Then
                                                ' A missing export plugin ends the search and also
                                                ' skips the final forced evaluation after the loop.
                                                IsExported = False
                                                Exit For
                                            End If

                                            Using newProcess As New Process
                                                With newProcess
                                                    .StartInfo.FileName = EpanetFilePath
                                                    .StartInfo.Arguments = argument
                                                    .StartInfo.WorkingDirectory = inpFile.DirectoryName
                                                    .StartInfo.CreateNoWindow = True
                                                    .StartInfo.UseShellExecute = False
                                                    .StartInfo.RedirectStandardOutput = True
                                                    .Start()
                                                    ' The run is synchronous: the result file must be
                                                    ' fully written before it is read just below, so
                                                    ' removing WaitForExit would let the analysis read a
                                                    ' stale or partial file.
                                                    .WaitForExit()
                                                End With
                                            End Using

                                            IsFounded = False

                                            ' The same duration test that added the .enb argument
                                            ' picks which file to analyse, so the reader always
                                            ' matches the output EPANET was asked to write.
                                            If CalcDuration.TotalMinutes > 0 Then
                                                IsFounded = InvestigateRemainingCapacity(uzel, cbHeightAttribure.SelectedItem.ToString, RadiusValue, PressureValue, enbName, DemandMultiplier, ActualDemand, False)
                                            Else
                                                IsFounded = InvestigateRemainingCapacity(uzel, cbHeightAttribure.SelectedItem.ToString, RadiusValue, PressureValue, rptName, DemandMultiplier, ActualDemand, False)
                                            End If

                                            ' True means at least one nearby node fell below its
                                            ' required pressure at this demand, and the results
                                            ' are already shown, so higher demands are not tried.
                                            If IsFounded Then
                                                Exit For
                                            End If

                                        Next

                                        ' When no step caused a shortfall, the last simulated
                                        ' demand is analysed again with IsSingleEvent set, so the
                                        ' sheet is still shown with every node marked as not
                                        ' reached.
                                        If Not IsFounded AndAlso IsExported Then
                                            If CalcDuration.TotalMinutes > 0 Then
                                                IsFounded = InvestigateRemainingCapacity(uzel, cbHeightAttribure.SelectedItem.ToString, RadiusValue, PressureValue, enbName, DemandMultiplier, ActualDemand, True)
                                            Else
                                                IsFounded = InvestigateRemainingCapacity(uzel, cbHeightAttribure.SelectedItem.ToString, RadiusValue, PressureValue, rptName, DemandMultiplier, ActualDemand, True)
                                            End If
                                        End If

                                        unEdService.SetCursor(Cursors.Default)
                                        unEdService.EndProgress()
                                        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_analysis_finished"))

                                    Else
                                        MessageBox.Show(String.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_no_epanet_in_folder"), Environment.NewLine, EpanetPath), unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    End If

                                Else 'EpanetPath.Length <= 3 OrElse Not IO.Directory.Exists(EpanetPath)
                                    MessageBox.Show(String.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_directory_no_exist"), Environment.NewLine, EpanetPath), unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                End If

                            Else
                                MessageBox.Show(String.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_not_number_pressure"), txtRCPressure.Text), unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If

                        Else
                            MessageBox.Show(String.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_not_number_radius"), txtRCRadius.Text), unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If

                    Else
                        MessageBox.Show(String.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_not_number_max_demand"), txtRCMaxDemand.Text), unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If

                Else
                    MessageBox.Show(String.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_not_number_min_demand"), txtRCMinDemand.Text), unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

            Else 'IsNothing(uzel)
                MessageBox.Show(String.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_node_not_defined"), txtRCNode.Text), unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Else
            MessageBox.Show(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_not_all_data_entered"), unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

    End Sub
    ''' <summary>
    ''' Loads one simulation result and decides whether any node within dRadius of uzel falls short
    ''' of its required pressure. The .enb extension picks the binary time-series path; any other
    ''' extension is read as a text report. Three lists are built in the same node order: required
    ''' pressures, simulated pressures and the demand of uzel when each node first fell short.
    ''' Integer.MaxValue marks nodes that never did. Returns True once the grid has been filled; any
    ''' exception is logged and yields False.
    ''' </summary>
    Private Function InvestigateRemainingCapacity(uzel As TypeLib.IFeature, sColumn As String, dRadius As Single, dPressure As Single, sResultFileName As String, DemandMultiplier As Double, dDemandValue As Single, Optional IsSingleEvent As Boolean = False) As Boolean
        Dim IsUnderCapacity As Boolean = False
        Try
            Dim rptFile As New IO.FileInfo(sResultFileName)
            Dim IsEpanetEPA As Boolean = False
            ' The extension test ignores case, so .ENB also selects the binary reader.
            If rptFile.Extension.ToLower.Equals(".enb") Then
                IsEpanetEPA = True
            End If

            ' This also changes the Selected state of the nodes on the map, not only the returned
            ' list.
            Dim ListOfSelectedNodes As List(Of TypeLib.IFeature) = GetListOfSelectedNodes(uzel, dRadius)

            If ListOfSelectedNodes IsNot Nothing AndAlso
                ListOfSelectedNodes.Count > 0 Then

                If IsEpanetEPA Then

                    ' False is passed here, unlike the OK button's True; the call must come before
                    ' GetListOfTimeOfMinimum and GetListOfCorrespondingDemands, which read the
                    ' series it loads into TSDataResult.
                    OpenEpanetBinaryOutputFile(sResultFileName, False)

                    Dim ComparedPressureValueList As List(Of Double) = GetComparedPressureValueList(ListOfSelectedNodes, sColumn, dPressure)

                    Dim SimulationPressureValueList As New List(Of Double)
                    ' SimulationPressureValueList is filled through ByRef as a side output, one
                    ' value per node, matching the returned time indices.
                    Dim ListOfTimeOfMinimum As List(Of Integer) = GetListOfTimeOfMinimum(ListOfSelectedNodes, ComparedPressureValueList, SimulationPressureValueList)

                    Dim ListOfCorrespondingDemands As List(Of Double) = GetListOfCorrespondingDemands(uzel, ListOfTimeOfMinimum)

                    ' The minimum differs from the marker only if at least one node reached its
                    ' limit. For example demands {MaxValue, 42.5, MaxValue} give 42.5 and a
                    ' shortfall, while all markers mean no shortfall.
                    Dim ValueOfMinimum As Double = ListOfCorrespondingDemands.Min

                    If IsSingleEvent OrElse ValueOfMinimum <> Integer.MaxValue Then

                        Dim frmSheet As sellaTiaBOBOSheet = ShowFreeDockedSheetForm()

                        Me.Cursor = Cursors.WaitCursor

                        If Not frmSheet.FillGridByEPANET_RemainingCapacityInvestigation(uzel, ListOfSelectedNodes, ComparedPressureValueList, SimulationPressureValueList, ListOfCorrespondingDemands, DemandMultiplier, dDemandValue, IsEpanetEPA) Then
                            MessageBox.Show(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_small_mistake"))
                        End If

                        ' In this branch the result is set after the grid is filled; in the report
                        ' branch it is set before, but in both cases a failed fill still counts as
                        ' a shortfall and stops the caller's loop.
                        IsUnderCapacity = True

                    End If

                Else

                    ' The report branch reads the pressures from the rpt_tlak column and the
                    ' demand from rpt_potreba on the rows, after this call has loaded the report.
                    OpenEpanetReportFile(sResultFileName)

                    Dim ReportPressureValueList As List(Of Double) = GetReportPresureValueList(ListOfSelectedNodes)

                    Dim ComparedPressureValueList As List(Of Double) = GetComparedPressureValueList(ListOfSelectedNodes, sColumn, dPressure)

                    Dim ListOfCorrespondingDemands As List(Of Double) = GetReportListOfCorrespondingDemands(uzel, ComparedPressureValueList, ReportPressureValueList)

                    Dim ValueOfMinimum As Double = ListOfCorrespondingDemands.Min

                    If IsSingleEvent OrElse ValueOfMinimum <> Integer.MaxValue Then

                        IsUnderCapacity = True

                        Dim frmSheet As sellaTiaBOBOSheet = ShowFreeDockedSheetForm()

                        Me.Cursor = Cursors.WaitCursor

                        If Not frmSheet.FillGridByEPANET_RemainingCapacityInvestigation(uzel, ListOfSelectedNodes, ComparedPressureValueList, ReportPressureValueList, ListOfCorrespondingDemands, DemandMultiplier, dDemandValue, IsEpanetEPA) Then
                            MessageBox.Show(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_small_mistake"))
                        End If

                    End If

                End If

                ' Resets the cursor set inside either branch, also when no grid was shown.
                Me.Cursor = Cursors.Default
            End If

        Catch ex As Exception
            GlobalWriteError("unEdBOBOEpanetAnalysis:InvestigateRemainingCapacity", ex, "")
        End Try

        Return IsUnderCapacity

    End Function
    ''' <summary>
    ''' Collects the enabled nodes whose first vertex lies within dRadius of uzel's first vertex,
    ''' including uzel itself at distance zero. Every enabled node is first deselected, so the map
    ''' selection ends up equal to the returned list; disabled nodes keep their state. Returns
    ''' Nothing rather than an empty list when nothing qualifies, which the caller checks.
    ''' </summary>
    Private Function GetListOfSelectedNodes(uzel As TypeLib.IFeature, dRadius As Single) As List(Of TypeLib.IFeature)

        Dim lSelectedNodes As List(Of TypeLib.IFeature) = Nothing

        If unEdService.Table("v_uzel").Features.Count > 0 Then

            Dim uzelTest As TypeLib.IFeature = Nothing

            For ii = 0 To unEdService.Table("v_uzel").Features.Count - 1

                uzelTest = unEdService.Table("v_uzel").Features(ii)

                If uzelTest.Enabled Then

                    uzelTest.Selected = False

                    ' The boundary counts as inside: a node exactly dRadius away is selected.
                    If PointToPointDistance(uzel.GraphicObject.Vertexes.Item(0), uzelTest.GraphicObject.Vertexes.Item(0), False) <= dRadius Then

                        uzelTest.Selected = True

                        If lSelectedNodes Is Nothing Then
                            lSelectedNodes = New List(Of TypeLib.IFeature)
                        End If

                        lSelectedNodes.Add(uzelTest)

                    End If

                End If
            Next

        End If

        Return lSelectedNodes

    End Function
    Private Sub DestroyExistingTSCompareDefAndCreateOurOwn(ListOfSelectedNodes As List(Of TypeLib.IFeature), uzel As TypeLib.IFeature)
    End Sub

    ''' <summary>
    ''' Required pressure per node: (teren minus dno) plus the height column value plus dPressure.
    ''' For example teren 250, dno 248, height 12 and margin 15 give 2 + 12 + 15 = 29. A null teren
    ''' or dno drops the first term, and a null height drops the second, so a node with all nulls
    ''' needs only dPressure.
    ''' </summary>
    Private Function GetComparedPressureValueList(ListOfSelectedNodes As List(Of TypeLib.IFeature), sColumn As String, dPressure As Single) As List(Of Double)
        Dim ComparedPressureValueList As New List(Of Double)

        Dim SimulationPressureValue As Double = 0.0
        Dim DataValue As Double = 0.0

        For ii = 0 To ListOfSelectedNodes.Count - 1

            ' Reset for each node so one node's levels never carry into the next.
            SimulationPressureValue = 0.0

            ' Both teren and dno must be present; if either is null, neither is used.
            If ListOfSelectedNodes.Item(ii).DataRow("dno").GetType IsNot GetType(DBNull) AndAlso ListOfSelectedNodes.Item(ii).DataRow("teren").GetType IsNot GetType(DBNull) Then

                DataValue = CDbl(ListOfSelectedNodes.Item(ii).DataRow("dno"))

                SimulationPressureValue = CDbl(ListOfSelectedNodes.Item(ii).DataRow("teren")) - DataValue

            End If

            If ListOfSelectedNodes.Item(ii).DataRow(sColumn).GetType IsNot GetType(DBNull) Then

                DataValue = CDbl(ListOfSelectedNodes.Item(ii).DataRow(sColumn))

                SimulationPressureValue += DataValue

            End If

            ' The list index matches ListOfSelectedNodes, which later steps rely on to pair nodes
            ' with values.
            ComparedPressureValueList.Add(SimulationPressureValue + dPressure)

        Next

        Return ComparedPressureValueList
    End Function
    ''' <summary>
    ''' For each node, finds the first time step where its EPANET_NodePressure series is at or below
    ''' the required pressure. It returns that step index, or -1 when there is none, and adds the
    ''' pressure at that step to SimulationPressureValueList, or Integer.MaxValue when the node
    ''' never falls short or has no series. It relies on TSDataResult having been filled from the
    ''' binary file just before.
    ''' </summary>
    Private Function GetListOfTimeOfMinimum(ListOfSelectedNodes As List(Of TypeLib.IFeature), ComparedPressureValueList As List(Of Double), ByRef SimulationPressureValueList As List(Of Double)) As List(Of Integer)
        Dim ListOfTimes As New List(Of Integer)

        Dim tsl As New structTSLocation(enumStructType.Node, String.Empty)

        Dim LastIndexOfListOfSelectedNodes As Integer = ListOfSelectedNodes.Count - 1

        Dim tsMainIndex As Integer = 0
        Dim TimeIndex As Integer = 0

        For ii = 0 To LastIndexOfListOfSelectedNodes

            TimeIndex = -1

            ' One key is reused for every node by changing only its name; the structure type stays
            ' Node.
            tsl.StructName = ListOfSelectedNodes.Item(ii).sellaTiaID

            If TSDataResult.ContainsKey(tsl) Then

                ' The series position is looked up per node, since each entry keeps its own list
                ' of series types.
                tsMainIndex = TSDataResult.Item(tsl).TSType.IndexOf(enumTSType.EPANET_NodePressure)

                For jj = 0 To TSDataResult.Item(tsl).TSData(tsMainIndex).Count - 1

                    ' Only the first crossing counts, so later and lower minima are not searched;
                    ' the name of the function notwithstanding, this is the first time the limit
                    ' is reached.
                    If TSDataResult.Item(tsl).TSData(tsMainIndex).Item(jj) <= ComparedPressureValueList.Item(ii) Then
                        SimulationPressureValueList.Add(TSDataResult.Item(tsl).TSData(tsMainIndex).Item(jj))
                        TimeIndex = jj
                        Exit For
                    End If

                Next
                ' A node that never falls to its limit gets the marker too, so the list keeps one
                ' entry per node.
                If TimeIndex = -1 Then SimulationPressureValueList.Add(Integer.MaxValue)

            Else
                SimulationPressureValueList.Add(Integer.MaxValue)
            End If

            ListOfTimes.Add(TimeIndex)

        Next

        Return ListOfTimes
    End Function
    ''' <summary>
    ''' Turns each time index into the demand of uzel at that step, read from its EPANET_NodeDemand
    ''' series. A -1 index becomes Integer.MaxValue so the list stays aligned with the nodes. When
    ''' uzel has no series in TSDataResult, the list comes back empty.
    ''' </summary>
    Private Function GetListOfCorrespondingDemands(uzel As TypeLib.IFeature, ListOfTimeOfMinimum As List(Of Integer)) As List(Of Double)

        Dim ListOfDemand As New List(Of Double)

        Dim tsl As New structTSLocation(enumStructType.Node, uzel.sellaTiaID)

        If TSDataResult.ContainsKey(tsl) Then

            Dim LastIndexOfListOfTimeOfMinimum As Integer = ListOfTimeOfMinimum.Count - 1

            Dim tsDemandIndex As Integer = TSDataResult.Item(tsl).TSType.IndexOf(enumTSType.EPANET_NodeDemand)

            For ii = 0 To LastIndexOfListOfTimeOfMinimum

                If ListOfTimeOfMinimum.Item(ii) > -1 Then

                    ListOfDemand.Add(CDbl(TSDataResult.Item(tsl).TSData(tsDemandIndex).Item(ListOfTimeOfMinimum.Item(ii))))

                Else
                    ListOfDemand.Add(Integer.MaxValue)
                End If

            Next

        End If

        Return ListOfDemand
    End Function

    ''' <summary>
    ''' Reads each node's rpt_tlak as a Double in node order; there is no null check here, unlike
    ''' the level columns in GetComparedPressureValueList.
    ''' </summary>
    Private Function GetReportPresureValueList(ListOfSelectedNodes As List(Of TypeLib.IFeature)) As List(Of Double)

        Dim ListOfPresureValues As New List(Of Double)

        Dim PresureValue As Double = 0.0

        For ii = 0 To ListOfSelectedNodes.Count - 1

            PresureValue = CDbl(ListOfSelectedNodes.Item(ii).DataRow("rpt_tlak"))

            ListOfPresureValues.Add(PresureValue)

        Next

        Return ListOfPresureValues

    End Function
    ''' <summary>
    ''' With a report there is only one state, so every node that falls short gets the same demand
    ''' of uzel from rpt_potreba, and the others get Integer.MaxValue. The test is strictly below
    ''' the requirement, while the time-series path counts equality as a shortfall.
    ''' </summary>
    Private Function GetReportListOfCorrespondingDemands(uzel As TypeLib.IFeature, ComparedPressureValueList As List(Of Double), ReportPressureValueList As List(Of Double)) As List(Of Double)
        Dim ListOfDemand As New List(Of Double)

        Dim DemandValue As Double = CDbl(uzel.DataRow("rpt_potreba"))

        For ii = 0 To ComparedPressureValueList.Count - 1
            If ReportPressureValueList.Item(ii) < ComparedPressureValueList.Item(ii) Then
                ListOfDemand.Add(DemandValue)
            Else
                ListOfDemand.Add(Integer.MaxValue)
            End If
        Next

        Return ListOfDemand
    End Function

    Private Sub GetEPANETSettings(ByRef DemandMultiplier As Double, ByRef EpanetPath As String, ByRef CalcDuration As TimeSpan)
        'LOADS THE ACTUAL SETTINGS FROM XML FILE

        Dim appdata As String = unEdService.GetDirectoryName_SpecialFolderApplicationData()
        ' The XML settings are optional; a missing file skips straight to the table read below.
        Dim myFilePath As String = My.Computer.FileSystem.CombinePath(appdata, "unEdObvebexVoda.xml")

        If My.Computer.FileSystem.FileExists(myFilePath) Then
            ' instantiate the XMLDocument
            Dim doc As New Xml.XmlDocument
            Dim sNodeName As String

            ' load the XML file
            doc.Load(myFilePath)

            Dim root As Xml.XmlNode = doc.DocumentElement

            For i = 0 To root.ChildNodes.Count - 1

                sNodeName = root.ChildNodes.Item(i).Name

                Select Case sNodeName

                    Case "DemandMultiplier"

                        Dim dResult As Double = 0
                        If Double.TryParse(StringToNumber(root.ChildNodes.Item(i).Attributes("value").Value), dResult) Then
                            DemandMultiplier = dResult
                        End If

                    Case "EpanetPath"

                        ' A path is taken only if that folder exists, so a stale entry leaves
                        ' EpanetPath unchanged and the caller then shows the "directory does not
                        ' exist" message.
                        If IO.Directory.Exists(root.ChildNodes.Item(i).Attributes("value").Value) Then
                            EpanetPath = root.ChildNodes.Item(i).Attributes("value").Value
                        End If

                    Case "CalcDuration"

                        ' TimeSpan.Parse throws on a malformed value, so a bad entry stops the
                        ' settings read.
                        CalcDuration = TimeSpan.Parse(root.ChildNodes.Item(i).Attributes("value").Value)

                End Select

            Next

        End If

        Dim dt As DataTable
        dt = unEdService.Table("epanet_settings").DataTable

        ' The first row of epanet_settings is read every time and overwrites DemandMultiplier and
        ' CalcDuration, so in effect the XML file supplies only EpanetPath.
        DemandMultiplier = Double.Parse(dt.Rows(0)("demand_multiplier").ToString)
        CalcDuration = TimeSpan.Parse(dt.Rows(0)("calc_duration").ToString)

    End Sub
    Private Function GetNameOfInpFile() As String
        Dim PathToInpFile As String = String.Empty

        Dim projectName As String = unEdService.GetProjectName

        If projectName.Length > 0 Then
            Dim indextecky As Integer = projectName.LastIndexOf(".")
            ' The project file name with its last extension replaced, for example plan.prj gives
            ' plan.inp in the same folder. The .rpt and .enb names are derived from this one.
            PathToInpFile = projectName.Substring(0, indextecky) & ".inp"
        Else
            ' Without a project, the file is named after the node ID under the application path.
            PathToInpFile = IO.Path.Combine(strApplicationPath, txtRCNode.Text & ".inp")
        End If

        Return PathToInpFile
    End Function

    Private Function ExportEpanetFile(strInpName As String, uzel As TypeLib.IFeature, dDemandValue As Single) As Boolean
        Dim boolResult As Boolean

        Dim pl As TypeLib.IPlugin
        pl = unEdService.GetPlugIn("sellaTia.Export.dll")

        If pl IsNot Nothing Then

            ' The export plugin writes the .inp with uzel's demand set to dDemandValue; the node
            ' is passed by its ID.
            pl.RunFunction("EXPORT_EPANET_RC_INP", New Object() {strInpName, uzel.sellaTiaID, dDemandValue})

            ' Success here only means the plugin was found; the outcome of RunFunction is not
            ' checked.
            boolResult = True
        Else
            boolResult = False
        End If

        Return boolResult
    End Function

End Class
