' Extends the current selection and loads saved selections from files, as part of the selection
' form. Three routines start from the enabled, selected features of table k_uzel and add related
' features to the selection. One uses the six GetNodeConnected helpers; the other two keep
' upstream features from GetListOfUpstreamFeatures whose parent is povodi or uzlovy_vtok.
' LoadSelection reads the form's file list and options, derives a target field name, and sends
' each file by extension to a loader. LoadDataSelection_MUS parses section blocks and selects or
' tags the matching features. The four top-level routines share one sequence on sellaTiaService
' (StatusValue, StartProgress, ProgressValue calls, EndProgress, status text, Redraw), while the
' MUS loader only reports ProgressValue inside the run LoadSelection opened.
#Region "imports"

Imports sellaTia.TypeLib
Imports sellaTia
Imports System.Data
Imports System.Math
Imports System.Text.RegularExpressions

#End Region

Partial Friend Class sellaTiaObvebexSelection
    Inherits System.Windows.Forms.Form


#Region "select"

#Region "select node elements conected to selected nodes"


    ''' <summary>
    ''' Adds to the selection whatever the six GetNodeConnected...LeadingIn/LeadingOut helpers
    ''' return for each enabled, selected k_uzel feature. It only ever sets Selected to True, so
    ''' nothing is deselected, and a node with no connections adds nothing.
    ''' </summary>
    Private Sub SelectWeirsOrificesPumpsConectedToSelectedNodes()
        Try

            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_selecting_other_lines_connected_to_selected_manholes"))
            sellaTiaService.StartProgress()

            Dim oMNTable As IFeatureTable = sellaTiaService.Table("k_uzel")

            ' Deferred query yielding sellaTiaID values, so Count and each NodesSelected(i) run it
            ' against the flags at that moment. Each ID is turned back into a feature through
            ' oMNTable.Feature before being passed to the helpers.
            Dim NodesSelected = From s As IFeature In oMNTable.Features _
                Where s.Enabled = True _
                AndAlso s.Selected = True _
                Select s.sellaTiaID
            Dim oSelArr As List(Of IFeature)

            ' With no selected nodes, only the progress start and end, the status text and the
            ' redraw happen.
            If NodesSelected.Count > 0 Then

                Dim LineConnectTo As Integer = NodesSelected.Count - 1
                Dim LineConnectCount As Integer = 0
                sellaTiaService.ProgressValue(LineConnectCount)

                For LineConnectTo_i As Integer = 0 To LineConnectTo

                    ' Percent reported before node i is processed. With 4 nodes (LineConnectTo 3)
                    ' it sends 0, 25, 50, 75; with 3 nodes, 100*1/3 = 33.33 converts to 33. 100 is
                    ' never sent here, and EndProgress closes the bar.
                    LineConnectCount = CType((100 * LineConnectTo_i) / (LineConnectTo + 1), Integer)
                    sellaTiaService.ProgressValue(LineConnectCount)

                    ' A helper may return Nothing or an empty list, and both are skipped. Features
                    ' already selected are not written again; the same block repeats for each of
                    ' the other five helpers.
                    oSelArr = GetNodeConnectedPumpsLeadingIn(oMNTable.Feature(NodesSelected(LineConnectTo_i)))
                    If Not oSelArr Is Nothing AndAlso oSelArr.Count > 0 Then
                        For oSelArr_i As Integer = 0 To oSelArr.Count - 1
                            If oSelArr(oSelArr_i).Selected = False Then
                                oSelArr(oSelArr_i).Selected = True
                            End If
                        Next
                    End If

                    oSelArr = GetNodeConnectedPumpsLeadingOut(oMNTable.Feature(NodesSelected(LineConnectTo_i)))
                    If Not oSelArr Is Nothing AndAlso oSelArr.Count > 0 Then
                        For oSelArr_i As Integer = 0 To oSelArr.Count - 1
                            If oSelArr(oSelArr_i).Selected = False Then
                                oSelArr(oSelArr_i).Selected = True
                            End If
                        Next
                    End If

                    oSelArr = GetNodeConnectedWeirsLeadingIn(oMNTable.Feature(NodesSelected(LineConnectTo_i)))
                    If Not oSelArr Is Nothing AndAlso oSelArr.Count > 0 Then
                        For oSelArr_i As Integer = 0 To oSelArr.Count - 1
                            If oSelArr(oSelArr_i).Selected = False Then
                                oSelArr(oSelArr_i).Selected = True
                            End If
                        Next
                    End If

                    oSelArr = GetNodeConnectedWeirsLeadingOut(oMNTable.Feature(NodesSelected(LineConnectTo_i)))
                    If Not oSelArr Is Nothing AndAlso oSelArr.Count > 0 Then
                        For oSelArr_i As Integer = 0 To oSelArr.Count - 1
                            If oSelArr(oSelArr_i).Selected = False Then
                                oSelArr(oSelArr_i).Selected = True
                            End If
                        Next
                    End If

                    oSelArr = GetNodeConnectedOrificesLeadingIn(oMNTable.Feature(NodesSelected(LineConnectTo_i)))
                    If Not oSelArr Is Nothing AndAlso oSelArr.Count > 0 Then
                        For oSelArr_i As Integer = 0 To oSelArr.Count - 1
                            If oSelArr(oSelArr_i).Selected = False Then
                                oSelArr(oSelArr_i).Selected = True
                            End If
                        Next
                    End If

                    oSelArr = GetNodeConnectedOrificesLeadingOut(oMNTable.Feature(NodesSelected(LineConnectTo_i)))
                    If Not oSelArr Is Nothing AndAlso oSelArr.Count > 0 Then
                        For oSelArr_i As Integer = 0 To oSelArr.Count - 1
                            If oSelArr(oSelArr_i).Selected = False Then
                                oSelArr(oSelArr_i).Selected = True
                            End If
                        Next
                    End If

                Next
            End If

            ' Runs once after all nodes are handled; Redraw makes the map show the new Selected
            ' flags.
            sellaTiaService.EndProgress()
            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_selection_finished"))
            sellaTiaService.Redraw()

        Catch ex As Exception

            ' An exception from a lookup or helper ends the loop. Selections already set stay set,
            ' and the error is logged under a class:method tag.
            GlobalWriteError("sellaTiaObvebexSelection:SelectWeirsOrificesPumpsConectedToSelectedNodes", ex)

        End Try
    End Sub


    ''' <summary>
    ''' Selects every feature upstream of the selected k_uzel features whose Parent.Name is exactly
    ''' "povodi". It works in two passes: the first collects matches across all nodes, the second
    ''' sets Selected, and each pass runs its own progress from 0.
    ''' </summary>
    Private Sub SelectCatchmentConectedToSelectedNodes()
        Try

            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_selecting_catchm_connected_to_selected_manholes"))
            sellaTiaService.StartProgress()

            Dim oMNTable As IFeatureTable = sellaTiaService.Table("k_uzel")

            ' Stays Nothing until the first match, so the second pass is skipped when no upstream
            ' feature qualifies.
            Dim oSelArrPo As List(Of IFeature) = Nothing

            ' Unlike the previous routine, this query yields the features themselves, so
            ' arrNodeSelected(i) can go straight to GetListOfUpstreamFeatures.
            Dim arrNodeSelected = From s As IFeature In oMNTable.Features _
                Where s.Enabled = True AndAlso s.Selected = True _
                Select s

            Dim arr_up As List(Of IFeature)
            If Not arrNodeSelected Is Nothing AndAlso arrNodeSelected.Count > 0 Then
                Dim maxSelArr As Integer = arrNodeSelected.Count - 1
                arr_up = Nothing
                Dim oSelArrUz_pos As Integer = 0
                sellaTiaService.ProgressValue(oSelArrUz_pos)
                For oSelArrUz_i As Integer = 0 To maxSelArr
                    arr_up = sellaTiaService.GetListOfUpstreamFeatures(arrNodeSelected(oSelArrUz_i))

                    If Not arr_up Is Nothing Then
                        If arr_up.Count > 0 Then
                            For arr_up_i As Integer = 0 To arr_up.Count - 1
                                ' String.Equals here is ordinal and case-sensitive, so only a
                                ' parent named exactly "povodi" counts. A feature upstream of
                                ' several selected nodes is added once per node, and setting
                                ' Selected again just leaves it True.
                                If String.Equals(arr_up(arr_up_i).Parent.Name, "povodi") Then
                                    If oSelArrPo Is Nothing Then
                                        oSelArrPo = New List(Of IFeature)
                                    End If
                                    oSelArrPo.Add(arr_up(arr_up_i))
                                End If
                            Next
                        End If
                    End If
                    ' Progress is reported after node i is processed: with 2 nodes it sends 0,
                    ' then 50.
                    oSelArrUz_pos = CInt((100 * oSelArrUz_i) / (maxSelArr + 1))
                    sellaTiaService.ProgressValue(oSelArrUz_pos)
                Next
            End If
            If Not oSelArrPo Is Nothing AndAlso oSelArrPo.Count > 0 Then
                Dim oSelRemovePo_pos As Integer = 0
                Dim maxRemovePo As Integer = oSelArrPo.Count - 1
                sellaTiaService.ProgressValue(oSelRemovePo_pos)
                ' Second pass: with 5 collected features the bar shows 0, 20, 40, 60, 80 while
                ' their flags are set.
                For oSelRemovePo_i As Integer = 0 To maxRemovePo
                    oSelRemovePo_pos = CInt((100 * oSelRemovePo_i) / (maxRemovePo + 1))
                    sellaTiaService.ProgressValue(oSelRemovePo_pos)
                    oSelArrPo(oSelRemovePo_i).Selected = True
                Next
            End If

            sellaTiaService.EndProgress()
            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_selection_finished"))
            sellaTiaService.Redraw()

        Catch ex As Exception

            GlobalWriteError("sellaTiaObvebexSelection:SelectCatchmentConectedToSelectedNodes", ex)

        End Try
    End Sub


    ''' <summary>
    ''' Same two-pass routine as the catchment selection, but the upstream features kept are those
    ''' whose Parent.Name equals "uzlovy_vtok".
    ''' </summary>
    Private Sub SelectNodeInflowsConectedToSelectedNodes()
        Try

            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_selecting_node_inflows_connected_to_selected_manholes"))
            sellaTiaService.StartProgress()

            Dim oMNTable As IFeatureTable = sellaTiaService.Table("k_uzel")

            Dim oSelArrIn As List(Of IFeature) = Nothing

            Dim arrNodeSelected = From s As IFeature In oMNTable.Features _
                Where s.Enabled = True AndAlso s.Selected = True _
                Select s

            Dim arr_up As List(Of IFeature)
            If Not arrNodeSelected Is Nothing AndAlso arrNodeSelected.Count > 0 Then
                Dim maxSelArr As Integer = arrNodeSelected.Count - 1
                arr_up = Nothing
                Dim oSelArrUz_pos As Integer = 0
                sellaTiaService.ProgressValue(oSelArrUz_pos)
                For oSelArrUz_i As Integer = 0 To maxSelArr
                    arr_up = sellaTiaService.GetListOfUpstreamFeatures(arrNodeSelected(oSelArrUz_i))

                    If Not arr_up Is Nothing Then
                        If arr_up.Count > 0 Then
                            For arr_up_i As Integer = 0 To arr_up.Count - 1
                                ' Only the exact, case-sensitive parent name decides; every other
                                ' upstream feature is left as it is.
                                If String.Equals(arr_up(arr_up_i).Parent.Name, "uzlovy_vtok") Then
                                    If oSelArrIn Is Nothing Then
                                        oSelArrIn = New List(Of IFeature)
                                    End If
                                    oSelArrIn.Add(arr_up(arr_up_i))
                                End If
                            Next
                        End If
                    End If
                    oSelArrUz_pos = CInt((100 * oSelArrUz_i) / (maxSelArr + 1))
                    sellaTiaService.ProgressValue(oSelArrUz_pos)
                Next
            End If
            ' When nothing matched, only the closing progress, status and redraw calls run.
            If Not oSelArrIn Is Nothing AndAlso oSelArrIn.Count > 0 Then

                Dim oSelRemoveIn_pos As Integer = 0
                Dim maxRemoveIn As Integer = oSelArrIn.Count - 1
                sellaTiaService.ProgressValue(oSelRemoveIn_pos)
                For oSelRemoveIn_i As Integer = 0 To maxRemoveIn
                    oSelRemoveIn_pos = CInt((100 * oSelRemoveIn_i) / (maxRemoveIn + 1))
                    sellaTiaService.ProgressValue(oSelRemoveIn_pos)
                    oSelArrIn(oSelRemoveIn_i).Selected = True
                Next

            End If

            sellaTiaService.EndProgress()
            sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_selection_finished"))
            sellaTiaService.Redraw()

        Catch ex As Exception

            ' An exception ends the method and is logged under its class:method tag; flags set
            ' before it stay set.
            GlobalWriteError("sellaTiaObvebexSelection:SelectNodeInflowsConectedToSelectedNodes", ex)

        End Try
    End Sub

#End Region

#Region "load selection"

    ''' <summary>
    ''' Loads every path listed in lstFileIn, choosing the loader by extension; an empty list does
    ''' nothing at all. chkSetSelected decides whether matched features get selected, and chkSetName
    ''' with its radio buttons decides which field gets tagged.
    ''' </summary>
    Private Sub LoadSelection()
        Try
            If lstFileIn.Items.Count > 0 Then

                sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_loading_selection"))
                sellaTiaService.StartProgress()

                ' An empty field name means no field is written or added, because the loaders test
                ' its Length. It stays empty when chkSetName is unchecked, when no radio button is
                ' checked, or when the custom name box is empty.
                Dim sFieldName As String = String.Empty

                If chkSetName.Checked Then
                    If rbSetNameLongProf.Checked Then
                        ' Choosing c_stoka also makes set_as_sewer true in the calls below. That
                        ' makes the MUS loader register the file name as a row in table c_stoka.
                        sFieldName = "c_stoka"
                    ElseIf rbSetNamePoznamka.Checked Then
                        sFieldName = "poznamka"
                    ElseIf rbSetNameNew.Checked Then
                        If txtSetName.Text.Length > 0 Then
                            sFieldName = txtSetName.Text
                        End If
                    End If
                End If

                Dim oFI As System.IO.FileInfo
                For [iF] As Integer = 0 To Me.lstFileIn.Items.Count - 1
                    oFI = My.Computer.FileSystem.GetFileInfo(lstFileIn.Items([iF]).ToString)
                    ' Status shows a fixed prefix followed by the file name while that file loads.
                    sellaTiaService.StatusValue("Načítám " & oFI.Name)
                    ' The extension is compared in upper case, so ".mus" and ".Mus" both match.
                    ' Files with any other extension are skipped silently.
                    Select Case oFI.Extension.ToUpper
                        Case ".MUS" 'MUS
                            ' The selection name is the file name up to its first dot, so
                            ' "Area.A.mus" gives "Area". set_as_sewer is true only when tagging is
                            ' on and the c_stoka radio button is checked.
                            LoadDataSelection_MUS(lstFileIn.Items([iF]).ToString, oFI.Name.Substring(0, oFI.Name.IndexOf(".")), sFieldName, chkSetSelected.Checked, chkSetName.Checked AndAlso rbSetNameLongProf.Checked)
                        Case ".LPF" 'LPF
                            LoadDataSelection_LPF(lstFileIn.Items([iF]).ToString, oFI.Name.Substring(0, oFI.Name.IndexOf(".")), sFieldName, chkSetSelected.Checked, chkSetName.Checked AndAlso rbSetNameLongProf.Checked)
                        Case ".XML" ' XML hydraulic model
                            LoadDataSelection_XML(lstFileIn.Items([iF]).ToString, oFI.Name.Substring(0, oFI.Name.IndexOf(".")), sFieldName, chkSetSelected.Checked, chkSetName.Checked AndAlso rbSetNameLongProf.Checked)
                    End Select
                Next
                ' LoadDataSelection_MUS catches its own exceptions, so a failing .MUS file is
                ' logged and the later files in the list still load.
                sellaTiaService.EndProgress()
                sellaTiaService.StatusValue(UpdateLanguageOfTextItem("status_selection_loaded"))
                sellaTiaService.Redraw()

            End If
        Catch ex As Exception

            GlobalWriteError("sellaTiaObvebexSelection:LoadSelection", ex)

        End Try
    End Sub

    ''' <summary>
    ''' Parses a text file made of blocks: the first non-empty line of a block names a section, the
    ''' following non-empty lines are IDs, and a blank line ends the block. Each ID is matched in
    ''' the table for its section. Matched features are selected when set_selected is true, and
    ''' field_name is set to strSelectionName when it is non-empty.
    ''' </summary>
    Private Sub LoadDataSelection_MUS(strFileName As String, strSelectionName As String, field_name As String, set_selected As Boolean, set_as_sewer As Boolean)
        Try

            ' re_add turns False only when an enabled c_stoka row with this name already exists.
            ' The user is then warned and the whole file is skipped.
            Dim re_add As Boolean = True
            If set_as_sewer Then
                ' DataTable.Select filter with quotes doubled, so the name a'b becomes
                ' nazev='a''b'. Only the first matching row is checked.
                Dim oSelData() As DataRow = sellaTiaService.Table("c_stoka").DataTable.Select(String.Format("nazev='{0}'", strSelectionName.Replace("'", "''")))
                If oSelData.Length > 0 Then
                    If oSelData(0).Item("ENABLED") Then
                        MessageBox.Show(
                            String.Format(UpdateLanguageOfTextItem("prompt_sewer_pipeline_already_exists"),
                                          strSelectionName), UpdateLanguageOfTextItem("prompt_attention"),
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        re_add = False
                    Else
                        ' A disabled row with the same name is re-enabled instead of a second row
                        ' being added.
                        oSelData(0).Item("ENABLED") = True
                    End If
                Else
                    ' Otherwise a new row is added whose nazev and popis are both the selection
                    ' name.
                    Dim oDict As New Dictionary(Of String, Object)
                    oDict.Add("nazev", strSelectionName)
                    oDict.Add("popis", strSelectionName)
                    sellaTiaService.Table("c_stoka").RowAdd(oDict)
                End If
            End If
            If re_add Then

                Dim oMNTable As IFeatureTable = sellaTiaService.Table("k_uzel")
                Dim oMUTable As IFeatureTable = sellaTiaService.Table("k_usek")
                Dim oMOTable As IFeatureTable = sellaTiaService.Table("k_otvor")
                Dim oMVTable As IFeatureTable = sellaTiaService.Table("k_preliv")
                Dim oMCTable As IFeatureTable = sellaTiaService.Table("k_cerpadlo")
                Dim oMPTable As IFeatureTable = sellaTiaService.Table("povodi")
                Dim oMIPTable As IFeatureTable = sellaTiaService.Table("uzlovy_vtok")

                Dim oSel_IpOut As List(Of IFeature) = Nothing

                ' Encoding.Default applies unless the file starts with a byte order mark, since
                ' BOM detection is turned on. The whole file is read and the reader closed before
                ' parsing starts.
                Dim SR As New System.IO.StreamReader(strFileName, System.Text.Encoding.Default, True)
                Dim strData As String = SR.ReadToEnd
                SR.Close()
                SR.Dispose()

                ' Lines are split on CRLF, bare LF or bare CR line ends.
                Dim strLine() As String = Regex.Split(strData, "\r\n|\n|\r")
                Dim new_section As Boolean = False
                Dim section_name As String = String.Empty
                Dim pos As Integer = 0

                sellaTiaService.ProgressValue(pos)
                For strLine_i As Integer = 0 To strLine.Length - 1
                    pos = CInt((100 * strLine_i) / (strLine.Length))
                    sellaTiaService.ProgressValue(pos)
                    ' Lines are trimmed so whitespace-only lines count as blank and end a block,
                    ' and padded IDs still match.
                    strLine(strLine_i) = strLine(strLine_i).Trim

                    If strLine(strLine_i).Length > 0 Then

                        ' new_section False means the next non-empty line is read as a section
                        ' header, not as an ID.
                        If new_section = False Then
                            'first line load section name
                            section_name = strLine(strLine_i)
                            new_section = True
                            ' A header only prepares the target column, adding a 50-length string
                            ' column named field_name where it is missing, so repeated files or
                            ' sections reuse it. An unknown header adds nothing, and its IDs then
                            ' match no Case below and are ignored.
                            Select Case section_name
                                Case "msm_Node"
                                    If field_name.Length > 0 Then
                                        If Not oMNTable.DataTable.Columns.Contains(field_name) Then
                                            oMNTable.DataTable.Columns.Add(GetNewColumn(Of String)(field_name, field_name, 50))
                                        End If
                                    End If
                                Case "msm_Link"
                                    If field_name.Length > 0 Then
                                        If Not oMUTable.DataTable.Columns.Contains(field_name) Then
                                            oMUTable.DataTable.Columns.Add(GetNewColumn(Of String)(field_name, field_name, 50))
                                        End If
                                    End If
                                Case "msm_Weir"
                                    If field_name.Length > 0 Then
                                        If Not oMVTable.DataTable.Columns.Contains(field_name) Then
                                            oMVTable.DataTable.Columns.Add(GetNewColumn(Of String)(field_name, field_name, 50))
                                        End If
                                    End If
                                Case "msm_Orifice"
                                    If field_name.Length > 0 Then
                                        If Not oMOTable.DataTable.Columns.Contains(field_name) Then
                                            oMOTable.DataTable.Columns.Add(GetNewColumn(Of String)(field_name, field_name, 50))
                                        End If
                                    End If
                                Case "msm_Pump"
                                    If field_name.Length > 0 Then
                                        If Not oMCTable.DataTable.Columns.Contains(field_name) Then
                                            oMCTable.DataTable.Columns.Add(GetNewColumn(Of String)(field_name, field_name, 50))
                                        End If
                                    End If
                                Case "ms_Catchment"
                                    If field_name.Length > 0 Then
                                        If Not oMPTable.DataTable.Columns.Contains(field_name) Then
                                            oMPTable.DataTable.Columns.Add(GetNewColumn(Of String)(field_name, field_name, 50))
                                        End If
                                    End If
                                Case "ms_LALoadAlloc"
                                    If field_name.Length > 0 Then
                                        If Not oMIPTable.DataTable.Columns.Contains(field_name) Then
                                            oMIPTable.DataTable.Columns.Add(GetNewColumn(Of String)(field_name, field_name, 50))
                                        End If
                                    End If
                            End Select
                        Else
                            'second line save data
                            Select Case section_name
                                Case "msm_Node"
                                    ' IDs are looked up with Feature(id), and unknown IDs are
                                    ' skipped without notice. The lookup is repeated for the
                                    ' select and the tag steps.
                                    If oMNTable.Feature(strLine(strLine_i)) IsNot Nothing Then
                                        If set_selected Then oMNTable.Feature(strLine(strLine_i)).Selected = True
                                        If field_name.Length > 0 Then oMNTable.Feature(strLine(strLine_i)).DataRow(field_name) = strSelectionName
                                    End If
                                Case "msm_Link"
                                    If oMUTable.Feature(strLine(strLine_i)) IsNot Nothing Then
                                        If set_selected Then oMUTable.Feature(strLine(strLine_i)).Selected = True
                                        If field_name.Length > 0 Then oMUTable.Feature(strLine(strLine_i)).DataRow(field_name) = strSelectionName
                                    End If
                                Case "msm_Weir"
                                    If oMVTable.Feature(strLine(strLine_i)) IsNot Nothing Then
                                        If set_selected Then oMVTable.Feature(strLine(strLine_i)).Selected = True
                                        If field_name.Length > 0 Then oMVTable.Feature(strLine(strLine_i)).DataRow(field_name) = strSelectionName
                                    End If
                                Case "msm_Orifice"
                                    If oMOTable.Feature(strLine(strLine_i)) IsNot Nothing Then
                                        If set_selected Then oMOTable.Feature(strLine(strLine_i)).Selected = True
                                        If field_name.Length > 0 Then oMOTable.Feature(strLine(strLine_i)).DataRow(field_name) = strSelectionName
                                    End If
                                Case "msm_Pump"
                                    If oMCTable.Feature(strLine(strLine_i)) IsNot Nothing Then
                                        If set_selected Then oMCTable.Feature(strLine(strLine_i)).Selected = True
                                        If field_name.Length > 0 Then oMCTable.Feature(strLine(strLine_i)).DataRow(field_name) = strSelectionName
                                    End If
                                Case "ms_Catchment"
                                    If oMPTable.Feature(strLine(strLine_i)) IsNot Nothing Then
                                        If set_selected Then oMPTable.Feature(strLine(strLine_i)).Selected = True
                                        If field_name.Length > 0 Then oMPTable.Feature(strLine(strLine_i)).DataRow(field_name) = strSelectionName
                                    End If
                                Case "ms_LALoadAlloc"

                                    ' ms_LALoadAlloc lines use a filter on ENABLED and UNEDID
                                    ' instead of a key lookup, so one ID can select and tag
                                    ' several features, or none.
                                    oSel_IpOut = oMIPTable.SelectFeatures(String.Format("ENABLED=True and UNEDID='{0}'", strLine(strLine_i).Replace("'", "''")))
                                    If oSel_IpOut IsNot Nothing Then
                                        If set_selected Then
                                            For i As Integer = 0 To oSel_IpOut.Count - 1
                                                oSel_IpOut(i).Selected = True
                                            Next

                                        End If
                                        If field_name.Length > 0 Then
                                            For i As Integer = 0 To oSel_IpOut.Count - 1
                                                oSel_IpOut(i).DataRow(field_name) = strSelectionName
                                            Next
                                        End If
                                    End If
                            End Select
                        End If

                    Else
                        ' A blank line closes the block, so the next non-empty line is read as a
                        ' new header; several blank lines in a row change nothing more.
                        new_section = False
                    End If

                Next
            End If
        Catch ex As Exception

            ' An exception ends parsing of this file; the changes already applied to earlier lines
            ' stay, and the error is logged.
            GlobalWriteError("sellaTiaObvebexSelection:LoadDataSelection_MUS", ex)

        End Try
    End Sub

#End Region

#End Region

End Class
