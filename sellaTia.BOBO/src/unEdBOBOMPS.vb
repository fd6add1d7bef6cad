''' <summary>
''' A dialog that evaluates overloading of sewer result files over the features of the k_usek table,
''' then shows the results in a docked sheet. On load it fills the region combo with the string
''' columns of that table and the evaluation combos with translated labels. The run button picks an
''' evaluation type and calls RunEvaluation. RunEvaluation builds the MPS list, opens each listed
''' result file in turn, and lets FillListOfEvents split that file's time steps into events in the
''' shared ListOfEvents before the sewer evaluation runs. Closing the form clears ListOfMPS and
''' ListOfEvents and forces a garbage collection.
''' </summary>
Public Class unEdBOBOMPS

    Private Sub unEdBOBOMPS_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cPropertyList As System.Data.DataColumnCollection
        Dim lTextOfItems() As String
        Dim i As Integer

        UpdateLanguageOfForm(Me)

        ' Candidate region fields come from the column collection of the k_usek table, and only
        ' columns of type System.String qualify.
        cPropertyList = unEdService.Table("k_usek").DataTable.Columns

        cbRegions.Items.Clear()
        For i = 0 To cPropertyList.Count - 1
            If String.Equals(cPropertyList(i).DataType.FullName, "System.String") Then
                ' These four string columns are never offered as region fields.
                If Not String.Equals(cPropertyList(i).ColumnName, "FROM_FEATURE") AndAlso _
                    Not String.Equals(cPropertyList(i).ColumnName, "FROM_FEATURE_ID") AndAlso _
                    Not String.Equals(cPropertyList(i).ColumnName, "TO_FEATURE") AndAlso _
                    Not String.Equals(cPropertyList(i).ColumnName, "TO_FEATURE_ID") Then

                    cbRegions.Items.Add(cPropertyList(i).ColumnName)
                End If
            End If
        Next

        ' Selecting the first region keeps SelectedItem from being Nothing when RunEvaluation
        ' calls ToString on it. If the table has no qualifying column, the combo stays empty and
        ' that call throws inside RunEvaluation's Try block.
        If cbRegions.Items.Count > 0 Then : cbRegions.SelectedIndex = 0 : End If

        ' Labels are looked up by key in the current language, so the combo shows translated text
        ' while the choice is carried on only as an index.
        lTextOfItems = New String() {unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOMPS.by_flow"), _
                                     unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOMPS.by_water_level"), _
                                     unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOMPS.by_velocity"), _
                                     unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOMPS.by_q_h"), _
                                     unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOMPS.by_qhv")}

        cbSingleEvent.Items.Clear()
        For i = 0 To lTextOfItems.Length - 1
            cbSingleEvent.Items.Add(lTextOfItems(i))
        Next
        ' Preselecting keeps SelectedIndex from being -1 when btnRunOverloading_Click maps it to the enum.
        cbSingleEvent.SelectedIndex = 0

        cbMultipleEvents.Items.Clear()
        cbMultipleEvents.Items.Add(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.unEdBOBOMPS.by_lts"))
        cbMultipleEvents.SelectedIndex = 0

        ' Show stays hidden until a run has been attempted.
        btnShow.Visible = False

    End Sub

    Private Sub unEdBOBOMPS_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) _
                                        Handles MyBase.FormClosing

        ' Releases the shared lists that RunEvaluation and FillListOfEvents filled, so nothing
        ' from the last run survives the form.
        If Not ListOfMPS Is Nothing Then
            ListOfMPS.Clear()
            ListOfMPS = Nothing
        End If

        If Not ListOfEvents Is Nothing Then
            ListOfEvents.Clear()
            ListOfEvents = Nothing
        End If
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_cleaning_memory"))
        ' Collecting, waiting for finalizers and collecting again also reclaims objects that were
        ' released by finalizers during the first pass. The status text stays visible for the
        ' whole cleanup.
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
        System.GC.Collect()
        unEdService.ClearStatus()

    End Sub

    Private Sub cmbCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnShow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShow.Click
        Dim unEdBOBOSheet As sellaTiaBOBOSheet
        Try
            unEdBOBOSheet = ShowFreeDockedSheetForm()

            Me.Cursor = Cursors.WaitCursor

            ' A False result from the sheet is reported with a translated message and not as an
            ' exception.
            If Not unEdBOBOSheet.FillGridByListOfMPSAndListOfEvents() Then
                MessageBox.Show(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.message_small_mistake"))
            End If

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMPS:btnShow_Click", ex, "")
        End Try

    End Sub

    Private Sub btnRunOverloading_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnRunOverloading.Click

        Dim lCalculOK As Boolean
        Dim lEvaluationType As unEdBoboSewerResultEvaluation.enumEvaluationType

        Try
            ' Show is made visible again at the end of the Try block, so it stays hidden only when
            ' an exception escapes.
            btnShow.Visible = False

            ' When no result file is listed, nothing is calculated and the status bar is left
            ' unchanged.
            If Me.lstExtremPRF.Items.Count > 0 Then
                lCalculOK = False

                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_bobo"))
                unEdService.StartProgress()

                ' MPS_Q is the value kept when neither radio button is checked.
                lEvaluationType = unEdBoboSewerResultEvaluation.enumEvaluationType.MPS_Q
                If rbSingleEvent.Checked Then
                    ' Maps list index 0..4 to enum values 2..6, so the item order in unEdBOBOMPS_Load must
                    ' follow the enum order. For example, by_water_level at index 1 gives value 3.
                    lEvaluationType = CType(cbSingleEvent.SelectedIndex + 2, unEdBoboSewerResultEvaluation.enumEvaluationType)
                ElseIf rbMultipleEvents.Checked Then
                    lEvaluationType = CType(cbMultipleEvents.SelectedIndex + 7, unEdBoboSewerResultEvaluation.enumEvaluationType)
                    ' Only one multiple-events option is offered, so this branch always uses
                    ' MPS_LTS.
                    lEvaluationType = unEdBoboSewerResultEvaluation.enumEvaluationType.MPS_LTS
                End If

                ' With no features in k_usek, lCalculOK stays False and the failure status is
                ' shown.
                If unEdService.Table("k_usek").Features.Count > 0 Then
                    lCalculOK = RunEvaluation(lEvaluationType, Me.cbWeirPump.Checked)
                End If

                unEdService.EndProgress()

                If lCalculOK Then
                    unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_overload_calcul_success"))
                Else
                    unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.status_overload_calcul_fail"))
                End If
            End If

            btnShow.Visible = True
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMPS:btnRunOverloading_Click", ex, "")
            unEdService.StatusValue("Chyba:unEdBOBOMPS:btnRunOverloading_Click")
        End Try

    End Sub

    Private Sub lstExtremPRF_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstExtremPRF.DrawItem

        Dim lTextRect As System.Drawing.RectangleF
        Dim lItemText As String
        Dim lTextSize As System.Drawing.SizeF

        ' An index of -1 is passed when there is no item to draw, so nothing is painted.
        If e.Index < 0 Then Exit Sub

        Try
            e.DrawBackground()

            If (e.State And DrawItemState.Focus) = DrawItemState.Focus OrElse (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                e.DrawFocusRectangle()
            End If

            ' Fill the rectangle with alternating colors
            lTextRect = e.Bounds
            ' Shrinking the cell by one pixel on each side keeps the fill inside the focus
            ' rectangle drawn above.
            lTextRect.Inflate(-1, -1)

            ' Even indexes get light gray and odd ones white, so the first item (index 0) is gray.
            If e.Index Mod 2 <> 0 Then
                e.Graphics.FillRectangle(Brushes.White, lTextRect)
            Else
                e.Graphics.FillRectangle(Brushes.LightGray, lTextRect)
            End If


            lItemText = lstExtremPRF.Items(e.Index).ToString
            If lItemText.Length > 0 Then
                lTextSize = e.Graphics.MeasureString(lItemText, Me.Font)

                ' Draw text
                lTextRect = RectangleF.FromLTRB(e.Bounds.Left + 5, e.Bounds.Top + 2, e.Bounds.Right - 5, (e.Bounds.Top + 2) + lTextSize.Height)
                ' The text box is inset 5 pixels left and right and 2 pixels from the top, and is
                ' one measured line high. EllipsisPath trims the middle of a long path, so the
                ' file name at the end stays visible.
                Dim sf As StringFormat
                sf = New StringFormat
                sf.Trimming = StringTrimming.EllipsisPath
                e.Graphics.DrawString(lItemText, Me.Font, Brushes.Black, lTextRect, sf)
                ' Disposing after each item releases the StringFormat's GDI+ resources.
                sf.Dispose()
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMPS:lstExtremPRF_DrawItem", ex, "")
        End Try

    End Sub

    Private Sub toolOpenExtremPRF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles toolOpenExtremPRF.Click

        Dim lFileNames As List(Of String)
        Dim i As Integer

        lFileNames = ShowOpenFileDialogue(0, unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.dialogue_open_extrem_events"), True)

        If lFileNames.Count > 0 Then
            For i = 0 To lFileNames.Count - 1
                ' Paths are appended without a duplicate check, so a file added twice is evaluated
                ' twice by RunEvaluation.
                lstExtremPRF.Items.Add(lFileNames(i))
            Next
        End If
    End Sub

    Private Sub toolRemoveExtremPRF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles toolRemoveExtremPRF.Click

        ' SelectedItem is the first selected entry, so each pass removes one item until nothing is
        ' selected.
        Do While (Me.lstExtremPRF.SelectedItems.Count > 0)
            lstExtremPRF.Items.Remove(lstExtremPRF.SelectedItem)
        Loop
    End Sub

    Private Sub toolSetOfValuesFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles toolSetOfValuesFile.Click

        Dim lFileNames As List(Of String)

        lFileNames = ShowOpenFileDialogue(1, unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.dialogue_open_set_of_values"), False)

        If lFileNames.Count > 0 Then
            ' Only the first returned path is used.
            txtSetOfValuesFile.Text = lFileNames(0)
        End If
    End Sub

    Private Function RunEvaluation(ByVal evaluation_type As unEdBoboSewerResultEvaluation.enumEvaluationType, _
                                   ByVal isWeirPumpEvaluation As Boolean) As Boolean

        Dim lCalculationOK As Boolean
        Dim i As Integer

        lCalculationOK = False
        Try

            ' The MPS list is built either across many regions or from the selected region field,
            ' so a region must be selected.
            unEdBoboSewerResultEvaluation.CreateListOfMPS(rbRegionMany.Checked, cbRegions.SelectedItem.ToString)

            ' If the required fields cannot be ensured, no file is opened and the function returns
            ' False.
            If unEdBoboSewerResultEvaluation.MakeSureFieldsExists(evaluation_type, isWeirPumpEvaluation) Then

                CurrentBaseIndex = 0

                ' The event list is emptied at the start of each run, so events collect across the
                ' files of one run only.
                If Not ListOfEvents Is Nothing Then ListOfEvents.Clear() Else ListOfEvents = New List(Of structEvents)

                For i = 0 To Me.lstExtremPRF.Items.Count - 1
                    ' Listed paths that no longer exist are skipped without notice.
                    If My.Computer.FileSystem.FileExists(Me.lstExtremPRF.Items(i).ToString) Then
                        ' CurrentBaseIndex marks where this file's events start in ListOfEvents.
                        ' For example, if the first file yielded 3 events, the second file's
                        ' events start at index 3.
                        CurrentBaseIndex = ListOfEvents.Count
                        ' lCalculationOK is overwritten for each file, so the returned value
                        ' reflects only the last existing file processed.
                        lCalculationOK = sellaTiaBoboMike1D.OpenMouseMike1DResultFile(Me.lstExtremPRF.Items(i).ToString)

                        If lCalculationOK Then
                            ' The events for this file must be in ListOfEvents before
                            ' SewerResultEvaluation runs for it.
                            FillListOfEvents(evaluation_type)
                            lCalculationOK = unEdBoboSewerResultEvaluation.SewerResultEvaluation(evaluation_type, cbWeirPump.Checked)
                        End If

                    End If
                Next
            End If

        Catch ex As Exception
            GlobalWriteError("unEdBOBOMPS:RunEvaluation", ex, "")
            unEdService.StatusValue("Chyba:unEdBOBOMPS:RunEvaluation")
        End Try


        ' False is also returned when an exception was caught above.
        Return lCalculationOK

    End Function

    Private Sub FillListOfEvents(ByVal evaluation_type As unEdBoboSewerResultEvaluation.enumEvaluationType)

        Dim lStructEvents As structEvents
        Dim lPreviousIndex As Integer
        Dim lSecondsPerDay As Integer
        Dim i As Integer

        Try
            ' MPS_TimePeriod adds no events here.
            If evaluation_type <> unEdBoboSewerResultEvaluation.enumEvaluationType.MPS_TimePeriod Then

                If evaluation_type <> unEdBoboSewerResultEvaluation.enumEvaluationType.MPS_LTS Then
                    ' Every other non-LTS type treats the whole series as one event from the first
                    ' to the last step, so TSTimeResult needs at least one value. Values are OLE
                    ' Automation dates in days.
                    lStructEvents.StartDateTime = Date.FromOADate(TSTimeResult(0))
                    lStructEvents.StartDouble = TSTimeResult(0)
                    lStructEvents.EndDateTime = Date.FromOADate(TSTimeResult(TSTimeResult.Count - 1))
                    lStructEvents.EndDouble = TSTimeResult(TSTimeResult.Count - 1)
                    ListOfEvents.Add(lStructEvents)
                Else
                    ' 86400 seconds per day turn a difference in days into seconds, which is
                    ' compared with LTSGap minutes times 60.
                    lSecondsPerDay = 24 * 60 * 60
                    lPreviousIndex = 0

                    For i = 1 To TSTimeResult.Count - 1

                        ' The gap between steps is longer than LTSGap minutes. We found a new event
                        If (lSecondsPerDay * (TSTimeResult(i) - TSTimeResult(i - 1))) > (60 * LTSGap) Then
                            ' Example with LTSGap 60 and steps at 0, 5, 10 and 200 minutes: at i =
                            ' 3 the 190-minute gap exceeds 60, and 0 + 1 < 3, so steps 0 to 2 form
                            ' one event. lPreviousIndex then becomes 3, and the lone last step is
                            ' dropped below because 3 + 1 is not less than 4.
                            If (lPreviousIndex + 1) < i Then
                                lStructEvents.StartDateTime = Date.FromOADate(TSTimeResult(lPreviousIndex))
                                lStructEvents.StartDouble = TSTimeResult(lPreviousIndex)

                                lStructEvents.EndDateTime = Date.FromOADate(TSTimeResult(i - 1))
                                lStructEvents.EndDouble = TSTimeResult(i - 1)

                                ListOfEvents.Add(lStructEvents)
                            End If

                            ' The next event starts at the first step after the gap.
                            lPreviousIndex = i
                        End If

                    Next
                    ' The trailing run after the last gap is added only when it spans at least
                    ' two time steps.
                    If (lPreviousIndex + 1) < TSTimeResult.Count Then
                        lStructEvents.StartDateTime = Date.FromOADate(TSTimeResult(lPreviousIndex))
                        lStructEvents.StartDouble = TSTimeResult(lPreviousIndex)

                        lStructEvents.EndDateTime = Date.FromOADate(TSTimeResult(TSTimeResult.Count - 1))
                        lStructEvents.EndDouble = TSTimeResult(TSTimeResult.Count - 1)

                        ListOfEvents.Add(lStructEvents)
                    End If

                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdBOBOMPS:FillListsDealingWithDateTime", ex, "")
        End Try

    End Sub

End Class
