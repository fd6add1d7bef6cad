''' <summary>
''' Dialog that collects target/source column pairs, each optionally carrying a fixed VALUE or a
''' CASE list, and hands them to CreateFeatureFromTableRecords. lstDataFlowDef.Items and the four
''' lists below are parallel: index i in each describes the same pair, so every add and clear must
''' touch all five together.
''' </summary>
Friend Class unEdFrmDataToFeature
	Private hlp As System.Windows.Forms.HelpProvider
	Private lstTargetColumn As New List(Of String)
	Private lstSourceColumn As New List(Of String)
	''' <summary>
	''' An empty inner list means the pair has no CASE definition; it is never Nothing for an
	''' existing pair.
	''' </summary>
	Private lstCaseList As New List(Of List(Of structCase))
    ''' <summary>
    ''' Nothing means the pair has no fixed VALUE.
    ''' </summary>
    Private lstValueList As New List(Of Object)
    ''' <summary>
    ''' Index of the pair for which the CASE editor was last opened.
    ''' </summary>
    Private iCaseEditIndex As Integer = -1

	''' <summary>
	''' Class constructor.
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
        SetHelpNavigatorAttributes(hlp, Me)
	End Sub

	''' <summary>
	''' Loading of the dialog
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub unEdFrmDataToFeature_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        UpdateLanguageOfForm(Me, True)
    End Sub

	''' <summary>
	''' Starting of data transfer to relation model features in table.
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub cmdApply_Click(sender As System.Object, e As System.EventArgs) Handles cmdApply.Click
        Try
            ' Converting a table into itself is ignored without any message.
            If String.Equals(cmbSourceTable.SelectedItem.ToString, cmbTargetTable.SelectedItem.ToString) Then
                Exit Sub
            End If
            ' Nastavi stavovou radku main formu
            Dim frmMDI As unEdMDIForm = CType(My.Application.OpenForms.Item("unEdMDIForm"), unEdMDIForm)
            ' The MDI form is found by name and must be open.
            frmMDI.status.Text = UpdateLanguageOfItem("status.progress_data_transfer")
            frmMDI.StatusStrip.Refresh()
            frmMDI.progress.Visible = True
            frmMDI.progress.Value = 0
            ' Zmena standardniho kurzoru na kurzor v procesu
            Cursor = Windows.Forms.Cursors.WaitCursor
            ' Both flags are set before the conversion and cleared right after it returns.
            bGlobalStopRedrawing = True
            IsReSetingHistory = True

            ' Vytvoreni feature objektu z daneho zaznamu
            CreateFeatureFromTableRecords(cmbTargetTable.SelectedItem.ToString, cmbSourceTable.SelectedItem.ToString, lstTargetColumn, lstSourceColumn, lstCaseList, lstValueList, chkSelectedOnly.Checked, frmMDI)
            IsReSetingHistory = False
            bGlobalStopRedrawing = False
            ' Obnoveni seznamu objektu
            frmMDI.RefreshListOfData()
            frmMDI.status.Text = UpdateLanguageOfItem("status.ready")
            frmMDI.progress.Visible = False
            frmMDI.progress.Value = 0

            ' Zmena kurzoru na defoultni
            Cursor = Windows.Forms.Cursors.Default
        Catch ex As Exception
            ' The flags, the progress bar and the cursor are restored here.
            IsReSetingHistory = False
            bGlobalStopRedrawing = False
            Dim frmMain As unEdMDIForm = TryCast(My.Application.OpenForms.Item("unEdMDIForm"), unEdMDIForm)
            If frmMain IsNot Nothing Then
                frmMain.progress.Visible = False
            End If
            GlobalWriteError("unEdFrmDataToFeature:cmdApply_Click", ex, "", "unEd")
            ' Zmena kurzoru na defoultni
            Cursor = Windows.Forms.Cursors.Default
        End Try
    End Sub

	''' <summary>
	'''	Close the dialog 
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
		' cmdCancel is also the form's CancelButton, so Esc runs this handler too.
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.Close()
	End Sub

	''' <summary>
	'''	Transfer item for parameters info
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub btnTransfer_Click(sender As Object, e As System.EventArgs) Handles btnTransfer.Click
        ' Pairs cannot be defined while source and target are the same table.
        If String.Equals(cmbSourceTable.SelectedItem.ToString, cmbTargetTable.SelectedItem.ToString) Then
            Exit Sub
        End If

        ' A combo has no selection when its table has no DataTable.
        If cmbTargetColumn.SelectedItem Is Nothing OrElse cmbSourceColumn.SelectedItem Is Nothing Then
            Exit Sub
        End If

        Dim sTransfer As String = cmbTargetColumn.SelectedItem.ToString & " = " & cmbSourceColumn.SelectedItem.ToString
        lstTargetColumn.Add(cmbTargetColumn.SelectedItem.ToString)
        lstSourceColumn.Add(cmbSourceColumn.SelectedItem.ToString)
        lstCaseList.Add(New List(Of structCase))
        ' A new pair starts with neither CASE nor VALUE, so it is a plain column-to-column copy.
        lstValueList.Add(Nothing)
        ' The item comes last: adding it may draw it at once, and drawing reads the lists above.
        lstDataFlowDef.Items.Add(sTransfer)
	End Sub

	''' <summary>
	''' If changing of source table, then changing of posible source columns.
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub cmbSourceTable_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbSourceTable.SelectedIndexChanged
		Try
			' Switching the source table drops every pair, because the pairs name columns of the
			' previous table.
			cmbSourceColumn.Items.Clear()
			lstDataFlowDef.Items.Clear()
			lstTargetColumn.Clear()
			lstSourceColumn.Clear()
			lstCaseList.Clear()
			lstValueList.Clear()

			If objTables.Item(cmbSourceTable.SelectedItem.ToString).DataTable IsNot Nothing Then
				' Vyplneni kombo sloupcu
				Dim dataColumnCollection As DataColumnCollection = objTables.Item(cmbSourceTable.SelectedItem.ToString).DataTable.Columns

				If Not dataColumnCollection Is Nothing Then
					Dim dataColumnCount As Integer = dataColumnCollection.Count - 1

					For ColumnNumber As Integer = 0 To dataColumnCount
						Dim addColumn As Boolean = True

						' Byte array and auto-increment columns are never offered for pairing.
						If String.Equals(dataColumnCollection(ColumnNumber).DataType.FullName, "System.Byte[]") Then
							addColumn = False
						End If
						If dataColumnCollection(ColumnNumber).AutoIncrement Then
							addColumn = False
						End If

						' Pridani sloupce do ComboBoxu
						If addColumn Then
							cmbSourceColumn.Items.Add(dataColumnCollection(ColumnNumber).ColumnName)
						End If
					Next ColumnNumber

					' Vybrani prvniho prvku v seznamu
					cmbSourceColumn.SelectedIndex = 0
				End If
			End If
		Catch ex As Exception
			GlobalWriteError("unEdFrmDataToFeature:cmbSourceTable_SelectedIndexChanged", ex, "", "unEd")
		End Try
	End Sub

	''' <summary>
	''' If changing of target table, then changing of posible target columns.
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub cmbTargetTable_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbTargetTable.SelectedIndexChanged
		Try
			' Switching the target table drops every pair for the same reason.
			cmbTargetColumn.Items.Clear()
			lstDataFlowDef.Items.Clear()
			lstTargetColumn.Clear()
			lstSourceColumn.Clear()
			lstCaseList.Clear()
			lstValueList.Clear()

			If objTables.Item(cmbTargetTable.SelectedItem.ToString).DataTable IsNot Nothing Then
				' Vyplneni kombo sloupcu
				Dim dataColumnCollection As DataColumnCollection = objTables.Item(cmbTargetTable.SelectedItem.ToString).DataTable.Columns

				If Not dataColumnCollection Is Nothing Then
					Dim dataColumnCount As Integer = dataColumnCollection.Count - 1

					For ColumnNumber As Integer = 0 To dataColumnCount
						Dim addColumn As Boolean = True

						If String.Equals(dataColumnCollection(ColumnNumber).DataType.FullName, "System.Byte[]") Then
							addColumn = False
						End If
						If dataColumnCollection(ColumnNumber).AutoIncrement Then
							addColumn = False
						End If

						' Pridani sloupce do ComboBoxu
						If addColumn Then
							cmbTargetColumn.Items.Add(dataColumnCollection(ColumnNumber).ColumnName)
						End If
					Next ColumnNumber

					' Vybrani prvniho prvku v seznamu
					cmbTargetColumn.SelectedIndex = 0
				End If
			End If
		Catch ex As Exception
			GlobalWriteError("unEdFrmDataToFeature:cmbTargetTable_SelectedIndexChanged", ex, "", "unEd")
		End Try
	End Sub

	''' <summary>
	''' Right mouse click in list of transfer definition - shows context menu.
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub lstDataFlowDef_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lstDataFlowDef.MouseUp
		Try
			If e.Button <> Windows.Forms.MouseButtons.Right Then
				Exit Sub
			End If

			Dim MP As New Point(e.X, e.Y)
			' IndexFromPoint returns -1 over empty space below the items, so no menu appears
			' there.
			If lstDataFlowDef.IndexFromPoint(MP) > -1 Then
                lstDataFlowDef.SelectedIndex = lstDataFlowDef.IndexFromPoint(MP)
                ContextMenuStrip1.Show(lstDataFlowDef, e.Location)
            End If
		Catch ex As Exception
			GlobalWriteError("unEdFrmDataToFeature:lstDataFlowDef_MouseUp", ex, "", "unEd")
		End Try
	End Sub

	Private Sub lstDataFlowDef_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles lstDataFlowDef.DrawItem
		' DrawItem can arrive with index -1, for example when the list is empty.
		If e.Index < 0 Then
			Exit Sub
		End If

		Try
			e.DrawBackground()
			If (e.State And DrawItemState.Focus) = DrawItemState.Focus OrElse (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                e.DrawFocusRectangle()
            End If

			' Let's fill with white (to ignore selection color)
			Dim rc As RectangleF = e.Bounds
			' Shrinking by 1 px on each side leaves the focus rectangle drawn above uncovered.
			rc.Inflate(-1, -1) 'allow for focus rect
			e.Graphics.FillRectangle(Brushes.White, rc)

			Dim sText As String = CStr(lstDataFlowDef.Items(e.Index))
			' CASE wins over VALUE when choosing the text, although the menu handlers keep the two
			' exclusive anyway.
			If lstCaseList.Item(e.Index).Count <> 0 OrElse Not lstValueList.Item(e.Index) Is Nothing Then
				If lstCaseList.Item(e.Index).Count > 0 Then
					sText = lstTargetColumn.Item(e.Index) & " " & Chr(171).ToString & " " & lstSourceColumn.Item(e.Index)
                ElseIf Not lstValueList.Item(e.Index) Is Nothing Then
                    sText = lstTargetColumn.Item(e.Index) & " = " & lstValueList.Item(e.Index).ToString
                End If
            End If

			If sText.Length > 0 Then
				Dim sf As New StringFormat
				sf.Trimming = StringTrimming.EllipsisCharacter
				sf.Alignment = StringAlignment.Near
				sf.LineAlignment = StringAlignment.Center

				e.Graphics.DrawString(sText, lstDataFlowDef.Font, Brushes.Black, rc, sf)

				If lstCaseList.Item(e.Index).Count = 0 AndAlso lstValueList.Item(e.Index) Is Nothing Then
					sText = ""
                ElseIf lstCaseList.Item(e.Index).Count > 0 Then
                    sText = "(CASE)"
                ElseIf Not lstValueList.Item(e.Index) Is Nothing Then
                    sText = "(VALUE)"
                End If

				If sText.Length > 0 Then

					' Let's draw the right aligned label
					Dim fntBold As New Font(lstDataFlowDef.Font, FontStyle.Bold)
					Dim ptSize As SizeF = e.Graphics.MeasureString(sText, fntBold)
					' Only X moves, width stays, so left-aligned text ends 5 px inside the old
					' right edge. For example, right edge 300 and label width 40 give X = 255, and
					' the text ends at 295.
					rc.X = rc.Right - (ptSize.Width + 5)
					e.Graphics.DrawString(sText, fntBold, Brushes.BlueViolet, rc, sf)
					fntBold.Dispose()
				End If
				sf.Dispose()
			End If

		Catch ex As Exception
			GlobalWriteError("unEdFrmDataToFeature:lstDataFlowDef_DrawItem", ex, "", "unEd")
		End Try
	End Sub

	''' <summary>
	''' Assignet source field definition into target field only as value - without case definition
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub ctxMenuValue_Click(sender As Object, e As System.EventArgs) Handles ctxMenuValue.Click
		Try
			If lstDataFlowDef.SelectedIndex <= -1 Then
                Exit Sub
            End If

			' VALUE and CASE are exclusive, so setting a value drops any CASE list.
			Dim sValue As String = InputBox(UpdateLanguageOfItem("unEdFrmDataToFeature.set_value"), String.Format("[{0}].[{1}]", cmbTargetTable.SelectedItem.ToString, lstTargetColumn.Item(lstDataFlowDef.SelectedIndex)), "", -1, -1)
            ' InputBox returns an empty string on Cancel as well as on empty input, and both clear
            ' the value.
            If sValue.Length < 1 Then
                lstValueList(lstDataFlowDef.SelectedIndex) = Nothing
            Else
                lstCaseList(lstDataFlowDef.SelectedIndex).Clear()
                lstValueList(lstDataFlowDef.SelectedIndex) = sValue
            End If
            lstDataFlowDef.Invalidate()
		Catch ex As Exception
			GlobalWriteError("unEdFrmDataToFeature:ctxMenuValue_Click", ex, "", "unEd")
		End Try
	End Sub

	''' <summary>
	''' Definition of assigment definitionof source field to targetvalue
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub ctxMenuCase_Click(sender As Object, e As System.EventArgs) Handles ctxMenuCase.Click
		Try
			If lstDataFlowDef.SelectedIndex > -1 Then
				iCaseEditIndex = lstDataFlowDef.SelectedIndex
				' The VALUE is dropped as soon as the CASE editor opens, even if the user then
				' closes it without saving.
				lstValueList(lstDataFlowDef.SelectedIndex) = Nothing

				' Update informace napozice
				Dim frmGridEdit As New unEdFrmGridEdit
				frmGridEdit.SetSourceAndTarget(cmbSourceTable.SelectedItem.ToString, lstSourceColumn.Item(lstDataFlowDef.SelectedIndex), cmbTargetTable.SelectedItem.ToString, lstTargetColumn.Item(lstDataFlowDef.SelectedIndex))
				If lstCaseList.Item(lstDataFlowDef.SelectedIndex).Count > 0 Then

					' X carries target values and Y source values. FillCaseListOfSelectedItem
					' reads them back in the same roles.
					Dim ListOfDataX As New List(Of Object)
					Dim ListOfDataY As New List(Of Object)

					For CaseIndex As Integer = 0 To lstCaseList.Item(lstDataFlowDef.SelectedIndex).Count - 1
                        ListOfDataX.Add(lstCaseList.Item(lstDataFlowDef.SelectedIndex).Item(CaseIndex).TargetValue)
                        ListOfDataY.Add(lstCaseList.Item(lstDataFlowDef.SelectedIndex).Item(CaseIndex).SourceValue)
                    Next
					' Predani dat zdroj cil do property griod
					frmGridEdit.FillPropertyGrid(3, ListOfDataX, ListOfDataY)
                Else
                    ' Predani pouze zdroje (do ciloveho pole se tedy zada hodnota)
                    frmGridEdit.FillPropertyGrid(3, Nothing, Nothing)
                End If

                ' The editor is non-modal. Its result comes back later through
                ' FillCaseListOfSelectedItem.
                frmGridEdit.Show(Me)
            End If
		Catch ex As Exception
			GlobalWriteError("unEdFrmDataToFeature:ctxMenuCase_Click", ex, "", "unEd")
		End Try
	End Sub

	''' <summary>
	''' Prepare form before displaying
	''' </summary>
	''' <remarks></remarks>
	Public Function PrepareDialogForDisplaying() As Boolean
		Dim bReturn As Boolean = False
		Try
			' Kontrola, zda je znama alespon jedna tabulka
			If objTables.Count < 1 Then
                ' With no tables known, the dialog reports False and its controls are left
                ' untouched.
                Return bReturn
            End If
            ' Vyprazdneni kombo
            cmbSourceTable.Items.Clear()
			cmbSourceColumn.Items.Clear()
			cmbTargetTable.Items.Clear()
			cmbTargetColumn.Items.Clear()
			lstDataFlowDef.Items.Clear()
			lstTargetColumn.Clear()
			lstSourceColumn.Clear()
			lstCaseList.Clear()
            lstValueList.Clear()

			For Each objPair As KeyValuePair(Of String, clsFeatureTable) In objTables
				' Non-spatial and text tables are never offered as source or target.
				If objPair.Value.FeatureType <> enumFeatureType.ftNonSpatial AndAlso objPair.Value.FeatureType <> enumFeatureType.enumText Then
                    cmbSourceTable.Items.Add(objPair.Key)
                    cmbTargetTable.Items.Add(objPair.Key)
                End If
            Next

            ' Setting the index raises SelectedIndexChanged, which fills the column combo and
            ' clears the pairs. If no table passed the filter, this throws, and the method returns
            ' False.
            cmbSourceTable.SelectedIndex = 0
            cmbTargetTable.SelectedIndex = 0
            bReturn = True
        Catch ex As Exception
            GlobalWriteError("unEdFrmDataToFeature:PrepareDialogForDisplaying", ex, "", "unEd")
        End Try
        Return bReturn
	End Function

	''' <summary>
	''' Filling data to case collection of selected item
	''' </summary>
	''' <param name="ListOfDataX"></param>
	''' <param name="ListOfDataY"></param>
	''' <remarks></remarks>
	Public Sub FillCaseListOfSelectedItem(ListOfDataX As List(Of Object), ListOfDataY As List(Of Object))
		Try
			' The cases go to the row for which the editor was opened. With no such row they are
			' discarded.
			If iCaseEditIndex < 0 OrElse iCaseEditIndex >= lstCaseList.Count Then
                Exit Sub
            End If
			Dim caseCollection As List(Of structCase) = lstCaseList.Item(iCaseEditIndex)

			' Incoming pairs replace the existing CASE list rather than merging into it.
			caseCollection.Clear()
            ' ListOfDataY must hold at least as many items as ListOfDataX.
            For I As Integer = 0 To ListOfDataX.Count - 1
                Dim caseItem As structCase
                caseItem.TargetValue = ListOfDataX(I)
                caseItem.SourceValue = ListOfDataY(I)
                caseCollection.Add(caseItem)
            Next
            caseCollection = Nothing
        Catch ex As Exception
            GlobalWriteError("unEdFrmDataToFeature:FillCaseListOfSelectedItem", ex, "", "unEd")
        End Try
	End Sub

End Class
