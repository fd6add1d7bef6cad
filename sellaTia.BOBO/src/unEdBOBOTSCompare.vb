' Lets the user edit a set of named comparison definitions, load a simulated result file
' (MOUSE/MIKE1D or EPANET) and a definition XML, then compare each simulated series with its
' measured series and open the results as a text report. The form keeps no data of its own. It
' reads and writes the shared TSCompareDef dictionary, TSCompareHeader, TSDataMeasured,
' TSDataResult and TSTimeResult. Selecting a list entry copies its definition into the editor
' controls, and the save-item tool writes the edits back. The OK button runs StartTSComparing,
' which calls CompareTS_SelectionByKey once per definition and writes the joined text to a temp
' file.
Imports System.IO
Imports System.Text


Public Class unEdBOBOTSCompare

#Region "Definitions"

    ''' <summary>
    ''' The two engine strings are the combo box entries, in order, and are matched by string
    ''' equality. RefreshListOfItems maps them to indexes 0 and 1. CompareTS_SelectionByKey tests
    ''' for the literal "EPANET", so engineEPA must keep that exact text.
    ''' </summary>
    Private engineMU As String = "MOUSE/MIKE1D"
    Private engineEPA As String = "EPANET"

#End Region 'Definitions

#Region "Form_MAIN"

    ''' <summary>
    ''' Setting SelectedIndex to 0 below raises cbEngine_SelectedIndexChanged, which writes the
    ''' MOUSE/MIKE1D engine into TSCompareHeader.
    ''' </summary>
    Private Sub unEdBOBOTSCompare_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Call UpdateLanguageOfForm(Me)

        Call unEdBOBOMain.TSCompareHeader.FillHeader()

        Me.cbEngine.Items.Clear()
        Me.cbEngine.Items.Add(Me.engineMU)
        Me.cbEngine.Items.Add(Me.engineEPA)
        Me.cbEngine.SelectedIndex = 0

        Me.cbComparedTSEnumType.Items.Clear()
        ' Binding to the enum values makes SelectedItem and SelectedValue enumTSType values, which
        ' the two Fill methods rely on.
        Me.cbComparedTSEnumType.DataSource = [Enum].GetValues(GetType(enumTSType))
    End Sub

    ''' <summary>
    ''' Fills the list only after the form is shown, once Load has filled the engine combo that
    ''' RefreshListOfItems may reselect.
    ''' </summary>
    Private Sub unEdBOBOTSCompare_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Call Me.RefreshListOfItems()
    End Sub


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs the comparison only when definitions exist and both measured and result data are
    ''' non-empty. Measured data is loaded lazily here. If any guard fails, nothing happens and no
    ''' status text is set.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If Not (TSCompareDef Is Nothing) Then
            If (TSCompareDef.Count > 0) Then
                If (TSDataMeasured Is Nothing) Then
                    Call sellaTiaBOBOTimeSeries.LoadMeasuredData()
                End If

                If Not (TSDataMeasured Is Nothing) AndAlso TSDataMeasured.Count > 0 Then
                    If Not (TSDataResult Is Nothing) AndAlso TSDataResult.Count > 0 Then
                        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_bobo"))
                        unEdService.SetCursor(Cursors.WaitCursor)
                        unEdService.StartProgress()

                        ' The wait cursor and progress bar bracket the whole run. StartTSComparing
                        ' logs its own exceptions and reports them as False, so the cursor is
                        ' always restored.
                        Dim RetVal As Boolean = StartTSComparing()

                        unEdService.EndProgress()
                        unEdService.SetCursor(Cursors.Default)

                        If RetVal = True Then
                            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_ts_comparison_success"))

                        Else ' failure
                            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_ts_comparison_fail"))
                        End If


                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens a non-modal graph window for the selected definition. If SetTSDataToCompare refuses
    ''' the item, the unused form is disposed instead of shown.
    ''' </summary>
    Private Sub btnGraph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGraph.Click
        If Not (TSCompareDef Is Nothing) Then
            If Not (Me.lstItems.SelectedIndex = -1) Then
                Dim sItem As String = Me.lstItems.Items.Item(Me.lstItems.SelectedIndex).ToString

                If TSCompareDef.ContainsKey(sItem) Then

                    If (TSDataMeasured Is Nothing) Then
                        Call sellaTiaBOBOTimeSeries.LoadMeasuredData()
                    End If

                    Dim frm1 As New unEdBOBOGraph

                    If frm1.SetTSDataToCompare(sItem) Then
                        frm1.Text = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOTSCompare.Text")
                        frm1.Show()
                    Else
                        frm1.Dispose()
                        frm1 = Nothing
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the engine choice into the shared header, which is where CompareTS_SelectionByKey
    ''' reads it.
    ''' </summary>
    Private Sub cbEngine_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbEngine.SelectedIndexChanged
        unEdBOBOMain.TSCompareHeader.engine = Me.cbEngine.SelectedItem.ToString
    End Sub

    ''' <summary>
    ''' The engine selects both the file dialog kind (0 for extreme events, 4 for an EPANET
    ''' simulation file) and the loader. Only the first chosen file is used. If the engine text
    ''' matches neither constant, lsFile stays Nothing and nothing is loaded.
    ''' </summary>
    Private Sub toolOpenExtremPRF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolOpenExtremPRF.Click
        Dim lsFile As List(Of String) = Nothing

        If Me.cbEngine.SelectedItem.ToString.Equals(Me.engineMU) Then
            lsFile = unEdBOBOMain.ShowOpenFileDialogue(0, unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.dialogue_open_extrem_events"), False)
        ElseIf Me.cbEngine.SelectedItem.ToString.Equals(Me.engineEPA) Then
            lsFile = unEdBOBOMain.ShowOpenFileDialogue(4, unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.dialogue_open_simulation_file"), False)
        End If

        If Not (lsFile Is Nothing) AndAlso (lsFile.Count > 0) Then
            txtExtremPRF.Text = lsFile.Item(0)

            unEdService.SetCursor(Cursors.WaitCursor)
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_loading_result_file"))
            unEdService.StartProgress()

            If Me.cbEngine.SelectedItem.ToString.Equals(Me.engineMU) Then
                Call OpenMouseMike1DResultFile(lsFile.Item(0))
            ElseIf Me.cbEngine.SelectedItem.ToString.Equals(Me.engineEPA) Then
                Call OpenEpanetBinaryOutputFile(lsFile.Item(0), False)
            End If

            unEdService.EndProgress()
            unEdService.StatusValue(String.Empty)
            unEdService.SetCursor(Cursors.Default)
        End If
    End Sub
    ''' <summary>
    ''' The definitions are loaded first. RefreshListOfItems then rebuilds the list and syncs the
    ''' engine combo from the header. Measured data is loaded only after that, once the new
    ''' definitions are in place.
    ''' </summary>
    Private Sub toolOpenCompareXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolOpenCompareXML.Click
        Dim lsFile As List(Of String) = unEdBOBOMain.ShowOpenFileDialogue(2, unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOTSCompare.toolOpenCompareXML.Text"), False)

        If Not (lsFile Is Nothing) AndAlso (lsFile.Count > 0) Then
            unEdService.SetCursor(Cursors.WaitCursor)
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_loading_definition_file"))
            unEdService.StartProgress()

            Me.txtCompareXML.Text = lsFile.Item(0)
            Call sellaTiaBOBOTimeSeries.LoadCompareDefinitionFile(Me.txtCompareXML.Text)

            Call RefreshListOfItems()

            Call sellaTiaBOBOTimeSeries.LoadMeasuredData()

            unEdService.EndProgress()
            unEdService.StatusValue(String.Empty)
            unEdService.SetCursor(Cursors.Default)
        End If
    End Sub

    Private Sub toolSaveCompareXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolSaveCompareXML.Click
        Dim sFile As String = unEdBOBOMain.ShowSaveFileDialogue(1, unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOTSCompare.toolSaveCompareXML.Text"))
        ' An empty path is treated as a cancelled dialog.
        If (sFile.Length > 0) Then
            Call sellaTiaBOBOTimeSeries.SaveCompareDefinitionFile(sFile)

            Me.txtCompareXML.Text = sFile
        End If
    End Sub

    ''' <summary>
    ''' Only fills the text box. The file name reaches the selected definition when
    ''' toolSaveItemChanges is clicked.
    ''' </summary>
    Private Sub toolOpenBasicTS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolOpenBasicTS.Click
        Dim lsFile As List(Of String) = unEdBOBOMain.ShowOpenFileDialogue(1, unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOTSCompare.toolOpenBasicTS.Text"), False)

        If Not (lsFile Is Nothing) AndAlso (lsFile.Count > 0) Then
            Me.tbBasicTSFileName.Text = lsFile.Item(0)
        End If
    End Sub

    Private Sub toolSaveItemChanges_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolSaveItemChanges.Click
        If Not (TSCompareDef Is Nothing) Then
            If Not (Me.lstItems.SelectedIndex = -1) Then
                Dim sItem As String = Me.lstItems.Items.Item(Me.lstItems.SelectedIndex).ToString

                If TSCompareDef.ContainsKey(sItem) Then
                    ' VB passes the dictionary indexer ByRef by copying the value in and writing
                    ' it back after the call. The edits are therefore stored even when
                    ' structCompareDefinitionItem is a value type.
                    Call FillCompareDefinitionItemByDialogueObject(TSCompareDef.Item(sItem))
                End If
            End If
        End If
    End Sub

#End Region ' Form_MAIN

#Region "ListOfItems"

    ''' <summary>
    ''' Owner-drawn list rows. Drawing errors are logged rather than thrown, so one bad row does not
    ''' stop later paint events.
    ''' </summary>
    Private Sub lstItems_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstItems.DrawItem
        If (e.Index >= 0) Then
            Try
                Call e.DrawBackground()

                ' e.State is a flags value, so the Focus flag is tested on its own.
                If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then
                    Call e.DrawFocusRectangle()
                End If

                Dim rectBounds As RectangleF = e.Bounds
                Call rectBounds.Inflate(-1, -1)
                ' Rows alternate between gray (even) and white (odd). The fill is inset by one
                ' pixel; a selected row keeps the highlight background drawn above.
                If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                    ' Keep the selection highlight.
                ElseIf (e.Index Mod 2) <> 0 Then
                    Call e.Graphics.FillRectangle(Brushes.White, rectBounds)
                Else
                    Call e.Graphics.FillRectangle(Brushes.LightGray, rectBounds)
                End If

                Dim sMes As String = lstItems.Items.Item(e.Index).ToString

                If (sMes.Length > 0) Then
                    Dim strSzMes As SizeF = e.Graphics.MeasureString(sMes, Me.Font)
                    ' The text box is inset 5 px at each side and 2 px from the top, and is one
                    ' measured line high. For bounds Left 0, Top 20, Right 200, it runs from
                    ' (5,22) to (195, 22+height).
                    Dim strRecMes As RectangleF = RectangleF.FromLTRB(e.Bounds.Left + 5, e.Bounds.Top + 2, e.Bounds.Right - 5, e.Bounds.Top + 2 + strSzMes.Height)
                    Using sFormMes As New StringFormat
                        ' EllipsisPath keeps both ends of a long name and elides the middle.
                        sFormMes.Trimming = StringTrimming.EllipsisPath
                        Call e.Graphics.DrawString(sMes, Me.Font, Brushes.Black, strRecMes, sFormMes)
                    End Using
                End If
            Catch exc As Exception
                GlobalWriteError("unEdBOBOTSCompare:lstFileIn_DrawItem", exc, "")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Also runs when RefreshListOfItems or TSCompareDefItem_New set SelectedIndex, so the editor
    ''' always shows the selected definition.
    ''' </summary>
    Private Sub lstItems_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstItems.SelectedIndexChanged
        If Not (TSCompareDef Is Nothing) Then
            If Not (lstItems.SelectedIndex = -1) Then
                Dim sItem As String = Me.lstItems.Items.Item(Me.lstItems.SelectedIndex).ToString

                If TSCompareDef.ContainsKey(sItem) Then
                    Call FillDialogueObjectByCompareDefinitionItem(sItem, TSCompareDef.Item(sItem))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Insert and Delete give the same actions as the context menu.
    ''' </summary>
    Private Sub lstItems_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstItems.KeyUp
        If e.KeyCode = Keys.Insert Then
            Call TSCompareDefItem_New()
        ElseIf e.KeyCode = Keys.Delete Then
            Call TSCompareDefItem_Delete()
        End If
    End Sub

    Private Sub lstItems_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstItems.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' e.Location is relative to the list, so the menu opens at the click point.
            Me.ctxMenuStrip.Show(CType(sender, Control), e.Location)
        End If
    End Sub

    Private Sub ctxMenuItemNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctxMenuItemNew.Click
        Call TSCompareDefItem_New()
    End Sub
    Private Sub ctxMenuItemDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctxMenuItemDelete.Click
        Call TSCompareDefItem_Delete()
    End Sub

    ''' <summary>
    ''' The group box caption holds the dictionary key, and the save path reads it back from there.
    ''' The dates are shown with the current culture's ToString, which matches the culture
    ''' Date.TryParse uses when reading them back.
    ''' </summary>
    Private Sub FillDialogueObjectByCompareDefinitionItem(ByVal sName As String, ByVal cdi As structCompareDefinitionItem)
        Me.gbItem.Text = sName
        Me.tbBasicTSFileName.Text = cdi.basic_TS_file_name
        Me.tbComparedTSName.Text = cdi.compared_TS_name
        Me.cbComparedTSEnumType.SelectedItem = cdi.compared_TS_enum_type
        ' NumericUpDown throws if the stored position lies outside the control's Minimum and
        ' Maximum.
        Me.nudComparedTSPosition.Value = cdi.compared_TS_position
        Me.tbEventStart.Text = cdi.event_start.ToString
        Me.tbEventEnd.Text = cdi.event_end.ToString
    End Sub

    ''' <summary>
    ''' Copies the editor values into cdi. A date that fails to parse leaves the stored value
    ''' unchanged. The final refill then replaces the bad text with that stored date, so the user
    ''' sees the input revert.
    ''' </summary>
    Private Sub FillCompareDefinitionItemByDialogueObject(ByRef cdi As structCompareDefinitionItem)
        cdi.basic_TS_file_name = Me.tbBasicTSFileName.Text
        cdi.compared_TS_name = Me.tbComparedTSName.Text
        cdi.compared_TS_enum_type = CType(Me.cbComparedTSEnumType.SelectedValue, enumTSType)
        cdi.compared_TS_position = Convert.ToInt32(Me.nudComparedTSPosition.Value)

        ' dt is reused for both parses. TryParse overwrites it either way, and only a successful
        ' parse is copied.
        Dim dt As Date = Date.MinValue

        If Date.TryParse(Me.tbEventStart.Text, dt) Then
            cdi.event_start = dt
        End If
        If Date.TryParse(Me.tbEventEnd.Text, dt) Then
            cdi.event_end = dt
        End If

        Call FillDialogueObjectByCompareDefinitionItem(Me.gbItem.Text, cdi)
    End Sub
    ''' <summary>
    ''' Asks for a new key. InputBox returns an empty string on cancel, so nothing is added. A name
    ''' that already exists triggers a warning and leaves the dictionary unchanged.
    ''' </summary>
    Private Sub TSCompareDefItem_New()
        Dim sKey As String = InputBox(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_enter_name"), unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_new_item"), String.Empty)

        If sKey.Length > 0 Then

            If unEdBOBOMain.TSCompareDef Is Nothing Then
                ' The dictionary is created on first use, so items can be defined before any XML
                ' file is loaded.
                unEdBOBOMain.TSCompareDef = New Dictionary(Of String, structCompareDefinitionItem)
            End If

            If unEdBOBOMain.TSCompareDef.ContainsKey(sKey) Then
                MessageBox.Show(String.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_item_exists"), sKey), _
                                unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Else
                ' New items start from the constructor with MOUSE_LinkDischarge and 1. Their dates
                ' and names stay at the constructor's defaults until edited.
                Dim cdi As New structCompareDefinitionItem(enumTSType.MOUSE_LinkDischarge, 1)
                unEdBOBOMain.TSCompareDef.Add(sKey, cdi)

                Call RefreshListOfItems()

                ' Clearing first and then selecting the new key raises SelectedIndexChanged for
                ' it, overriding the first-row selection made by RefreshListOfItems.
                Me.lstItems.ClearSelected()
                If Me.lstItems.Items.Count > 0 Then Me.lstItems.SelectedIndex = Me.lstItems.Items.IndexOf(sKey)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Removes the selected definition. The refresh then selects the first remaining key. When none
    ''' remain, the editor controls keep the deleted item's values.
    ''' </summary>
    Private Sub TSCompareDefItem_Delete()
        If Not (Me.lstItems.SelectedIndex = -1) Then
            Dim sItem As String = Me.lstItems.Items.Item(Me.lstItems.SelectedIndex).ToString

            If Not (unEdBOBOMain.TSCompareDef Is Nothing) Then
                If (unEdBOBOMain.TSCompareDef.ContainsKey(sItem)) Then
                    unEdBOBOMain.TSCompareDef.Remove(sItem)

                    Call RefreshListOfItems()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Syncs the engine combo to the header engine, for example after loading an XML. Setting the
    ''' index calls cbEngine_SelectedIndexChanged, which writes the same text back. An empty or
    ''' unknown engine leaves the combo unchanged.
    ''' </summary>
    Private Sub RefreshListOfItems()
        If Not (TSCompareHeader.engine Is Nothing) AndAlso (TSCompareHeader.engine.Length > 0) Then
            If (TSCompareHeader.engine.Equals(Me.engineMU)) Then
                Me.cbEngine.SelectedIndex = 0
            ElseIf (TSCompareHeader.engine.Equals(Me.engineEPA)) Then
                Me.cbEngine.SelectedIndex = 1
            End If
        End If

        Call Me.lstItems.Items.Clear()

        If Not (TSCompareDef Is Nothing) Then

            ' The list order follows the dictionary's enumeration order, and TSCompareDefItem_New
            ' uses IndexOf to find its key within it.
            For Each key As KeyValuePair(Of String, structCompareDefinitionItem) In TSCompareDef

                Call Me.lstItems.Items.Add(key.Key)
            Next key

            If Me.lstItems.Items.Count > 0 Then Me.lstItems.SelectedIndex = 0
        End If
    End Sub

#End Region 'ListOfItems

#Region "TS_Comparing"

    ''' <summary>
    ''' Builds a three-line tab-separated header from the localized TSCompareHeader texts, then
    ''' appends two lines per definition. Definitions lacking data add an empty string. The report
    ''' is written to TSComparsion.txt in the temp folder, overwriting any earlier run, and handed
    ''' to Process.Start so the shell opens it. Any exception is logged and the result stays False.
    ''' </summary>
    Private Function StartTSComparing() As Boolean
        Dim RetVal As Boolean = False

        Try
            If Not (sellaTia.BOBO.TSDataMeasured Is Nothing) AndAlso Not (sellaTia.BOBO.TSDataResult Is Nothing) Then
                If (sellaTia.BOBO.TSDataMeasured.Count > 0) AndAlso (sellaTia.BOBO.TSDataResult.Count > 0) Then
                    unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.ststus_comparing_ts"))
                    unEdService.ProgressValue(0)

                    Dim sbAll As New StringBuilder

                    ' In these formats, {3} and {2} are vbTab, so each heading sits in its own tab
                    ' column. The measured and deviation headings repeat three times for the sum,
                    ' maximum and peak-time columns.
                    sbAll.AppendLine(String.Format("Event {3} {0} {3}{3} {1} {3}{3} {2}", unEdBOBOMain.TSCompareHeader.sum, unEdBOBOMain.TSCompareHeader.max, unEdBOBOMain.TSCompareHeader.max_time, vbTab))
                    sbAll.AppendLine(String.Format("from {2} {0} {2} {1} {2} {0} {2} {1} {2} {0} {2} {1}", unEdBOBOMain.TSCompareHeader.measured_TS, unEdBOBOMain.TSCompareHeader.deviation, vbTab))
                    sbAll.AppendLine(String.Format("to {1} {0} {1}{1} {0} {1}{1} {0}", unEdBOBOMain.TSCompareHeader.compared_TS, vbTab))

                    Dim countMax As Integer = sellaTia.BOBO.TSCompareDef.Count
                    Dim lastProgVal As Integer = 0
                    Dim counter As Integer = 0

                    For Each key As KeyValuePair(Of String, structCompareDefinitionItem) In sellaTia.BOBO.TSCompareDef
                        counter += 1
                        ' "/" is floating-point division in VB, and CInt rounds the result. For
                        ' three definitions, the progress goes 33, 67, 100, and it is pushed only
                        ' when the value changes.
                        If Not (CInt(100 * counter / countMax) = lastProgVal) Then
                            lastProgVal = CInt(100 * counter / countMax)
                            unEdService.ProgressValue(lastProgVal)
                        End If

                        Dim sbGrid As String = CompareTS_SelectionByKey(key.Key)

                        sbAll.Append(sbGrid)
                    Next key

                    Dim sFileName As String = Path.Combine(Path.GetTempPath, "TSComparsion.txt")
                    Dim sw As New IO.StreamWriter(sFileName, False)
                    sw.Write(sbAll.ToString)
                    sw.Close()

                    System.Diagnostics.Process.Start(sFileName)

                    RetVal = True
                End If
            End If
        Catch exc As Exception
            GlobalWriteError("unEdBOBOTSCompare:StartTSComparing", exc, "")
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns the two report lines for one definition, or an empty string. The result series is
    ''' located by name with the StructType derived from the enum type. The requested type must
    ''' appear in that location's TSType list, and measured data must exist under the same key.
    ''' Measured data holds times at index 0 and values at index 1.
    ''' </summary>
    Private Function CompareTS_SelectionByKey(ByVal sKey As String) As String
        Try
            Dim TSLoc As New structTSLocation(enumStructType.Node, TSCompareDef.Item(sKey).compared_TS_name)
            TSLoc.StructType = GetStructTypeFromTSType(TSCompareDef.Item(sKey).compared_TS_enum_type)

            Dim TSTypeIndex As Integer = -1

            If Not (TSDataResult Is Nothing) AndAlso (TSDataResult.ContainsKey(TSLoc)) Then
                TSTypeIndex = TSDataResult.Item(TSLoc).TSType.IndexOf(TSCompareDef.Item(sKey).compared_TS_enum_type)
            End If

            If Not (TSDataMeasured Is Nothing) AndAlso (TSDataMeasured.ContainsKey(sKey)) AndAlso (TSTypeIndex > -1) Then
                Dim timeFromMike() As Double = TSTimeResult.ToArray
                Dim valueFromMike() As Double = GetDoubleArrayFromListOfSingle(TSDataResult.Item(TSLoc).TSData(TSTypeIndex))

                Dim timeFromMeas() As Double = TSDataMeasured.Item(sKey)(0).ToArray
                Dim valueFromMeas() As Double = TSDataMeasured.Item(sKey)(1).ToArray

                ' Times are OLE automation dates, measured in days, so the event window and both
                ' series share one numeric time axis.
                Dim eventSTART As Double = TSCompareDef.Item(sKey).event_start.ToOADate
                Dim eventEND As Double = TSCompareDef.Item(sKey).event_end.ToOADate

                ' For EPANET, the window is replaced by the full simulated span: the first and
                ' last TSTimeResult values.
                If (unEdBOBOMain.TSCompareHeader.engine IsNot Nothing) AndAlso (unEdBOBOMain.TSCompareHeader.engine.Equals("EPANET")) Then
                    eventSTART = timeFromMike(0)
                    eventEND = timeFromMike(timeFromMike.Length - 1)
                End If

                Dim sumMeas As Double = 0
                Dim averaMeas As Double = 0
                Dim maxMeas As Double = 0
                Dim timeMeas As Double = 0
                Dim durMeas As Double = 0

                ' The same window is applied to both series. Each call fills its sum, average,
                ' duration, maximum and time-of-maximum outputs by reference.
                Call BasicStatisticsOfTimeSeries(timeFromMeas, valueFromMeas, eventSTART, eventEND, sumMeas, averaMeas, durMeas, maxMeas, timeMeas)

                Dim sumMike As Double = 0
                Dim averaMike As Double = 0
                Dim maxMike As Double = 0
                Dim timeMike As Double = 0
                Dim durMike As Double = 0
                Call BasicStatisticsOfTimeSeries(timeFromMike, valueFromMike, eventSTART, eventEND, sumMike, averaMike, durMike, maxMike, timeMike)

                ' Deviations are relative to the measured value. With sumMeas 200 and sumMike 230,
                ' the result is 0.15, printed as 15.0. A measured sum or maximum of 0 gives
                ' Infinity or NaN here rather than an exception, because these are Double
                ' divisions.
                Dim devSumm As Double = (sumMike - sumMeas) / sumMeas
                Dim devMaxi As Double = (maxMike - maxMeas) / maxMeas
                Dim devTime As Double = 0
                ' The peak-time deviation is measured from the event start. With start 0.0,
                ' timeMeas 0.10 and timeMike 0.12, it is 0.02/0.10 = 0.2, printed as 20.0. A
                ' measured peak exactly at the start would divide by zero, so devTime stays 0.
                If (timeMeas - eventSTART) <> 0 Then
                    devTime = (((timeMike - eventSTART) - (timeMeas - eventSTART)) / (timeMeas - eventSTART))
                End If

                Dim sbGrid As New StringBuilder

                ' The first line holds the event start with the measured sum, maximum and peak
                ' time (HH:mm). The second holds the event end with the simulated sum, its %
                ' deviation, the maximum, its % deviation, the peak time and its % deviation.
                ' "0.###" prints up to three decimals.
                sbGrid.AppendLine(String.Format("{0} {4} {1:0.###} {4}{4} {2:0.###} {4}{4} {3:HH:mm}", _
                                                DateTime.FromOADate(eventSTART), sumMeas, maxMeas, DateTime.FromOADate(timeMeas), vbTab))
                sbGrid.AppendLine(String.Format("{0} {7} {1:0.###} {7} {2:0.0} {7} {3:0.###} {7} {4:0.0} {7} {5:HH:mm} {7} {6:0.0}", _
                                                DateTime.FromOADate(eventEND), sumMike, 100 * devSumm, maxMike, 100 * devMaxi, DateTime.FromOADate(timeMike), 100 * devTime, vbTab))

                Return sbGrid.ToString
            End If
        Catch exc As Exception
            GlobalWriteError("unEdBOBOTSCompare:CompareTS_SelectionByKey", exc, "")
        End Try

        Return String.Empty
    End Function

#End Region 'TS_Comparing

End Class
