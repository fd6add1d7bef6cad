' Lets the user copy the currently selected features of several tables into other tables of the
' same feature type, choosing a target and an on/off flag for each source table. Assigning
' DictionaryOfSelected must happen before the dialog is used: it builds the per-table target and
' copy-flag dictionaries and fills the list. The list, the target combo box and the check box all
' read and write those two dictionaries for whichever source table is selected in the list, and
' the owner-drawn list items show their current state. On OK, each enabled table's features are
' cloned into its target in the shared objTables collection, with global redrawing suspended while
' this runs.
Imports sellaTia.TypeLib

Friend Class unEdFrmTableCopy

    ''' <summary>
    ''' Keys are source table names, also used as keys into objTables; values are the features to be
    ''' copied from that table.
    ''' </summary>
    Private dictOfSelected As Dictionary(Of String, List(Of IFeature)) = Nothing
    ''' <summary>
    ''' Source table name to chosen target table name; each entry starts as the source table itself.
    ''' </summary>
    Private dictOfTargetTableNames As Dictionary(Of String, String) = Nothing
    ''' <summary>
    ''' Source table name to whether its features are copied; drawn as a check icon in the list.
    ''' </summary>
    Private dictOfCopyData As Dictionary(Of String, Boolean) = Nothing

    ''' <summary>
    ''' The setter discards any earlier choices, because PrepareDialogForDisplaying recreates both
    ''' dictionaries.
    ''' </summary>
    Public WriteOnly Property DictionaryOfSelected() As Dictionary(Of String, List(Of IFeature))
        Set(ByVal value As Dictionary(Of String, List(Of IFeature)))
            Me.dictOfSelected = value
            Me.PrepareDialogForDisplaying()
        End Set
    End Property

#Region "Form events"

    Private Sub unEdFrmTableCopy_Load(sender As Object, e As EventArgs) Handles Me.Load
        '--- prevod jazyka
        UpdateLanguageOfForm(Me, True)
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        ' The dialog closes with OK even when there is nothing to copy.
        If Not Me.dictOfSelected Is Nothing AndAlso Me.dictOfSelected.Count > 0 AndAlso _
            Not Me.dictOfTargetTableNames Is Nothing AndAlso Me.dictOfTargetTableNames.Count > 0 AndAlso _
            Not Me.dictOfCopyData Is Nothing AndAlso Me.dictOfCopyData.Count > 0 Then
            CreateCopyOfSelectedDataOfTables()
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub lstList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstList.SelectedIndexChanged
        Try

            If Me.lstList.SelectedIndex > -1 Then
                Dim sSelectedTable As String = Me.lstList.SelectedItem.ToString()
                Me.tbSourceTable.Text = sSelectedTable
                Me.cbTargetTable.Items.Clear()

                ' Only tables whose FeatureType matches the source's are offered. The source table
                ' itself always matches, so the combo is not empty while the source exists in
                ' objTables.
                For Each tbl As KeyValuePair(Of String, clsFeatureTable) In objTables
                    If tbl.Value.FeatureType = objTables(sSelectedTable).FeatureType Then
                        Me.cbTargetTable.Items.Add(tbl.Key)
                    End If
                Next
                If Me.cbTargetTable.Items.Count > 0 Then
                    ' Setting SelectedIndex raises cbTargetTable_SelectedIndexChanged, which
                    ' writes the same name back into dictOfTargetTableNames.
                    Dim nIndex As Integer = Me.cbTargetTable.Items.IndexOf(Me.dictOfTargetTableNames(sSelectedTable))
                    Me.cbTargetTable.SelectedIndex = nIndex
                End If

                ' CheckedChanged fires only if the value actually changes; it then stores the same
                ' flag and repaints the list.
                Me.cbCopyData.Checked = Me.dictOfCopyData(sSelectedTable)
            End If

        Catch ex As Exception
            GlobalWriteError("unEdFrmTableCopy:lstList_SelectedIndexChanged", ex, "", "unEd")
        End Try
    End Sub

    Private Sub lstList_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstList.DrawItem
        Try
            ' Index is -1 when the list has no items to draw.
            If e.Index < 0 Then Exit Sub

            e.DrawBackground()
            If (e.State And DrawItemState.Focus) = DrawItemState.Focus OrElse (e.State And DrawItemState.Selected) = DrawItemState.Selected Then e.DrawFocusRectangle()

            ' The white fill is inset by one pixel so the background and focus rectangle stay
            ' visible as a border.
            Dim r As RectangleF = CType(e.Bounds, Drawing.RectangleF)
            r.Inflate(-1, -1)
            e.Graphics.FillRectangle(Brushes.White, r)

            Dim sText As String = CStr(Me.lstList.Items.Item(e.Index))
            If sText.Length > 0 Then
                Dim StringFormat As StringFormat = New StringFormat()
                StringFormat.Trimming = StringTrimming.EllipsisCharacter
                StringFormat.LineAlignment = StringAlignment.Center

                Dim drawFont As Font = New Font(Me.Font.Name, 10, FontStyle.Regular, GraphicsUnit.Pixel)

                Dim sDraw As String = String.Format(UpdateLanguageOfItem("unEdFrmTableCopy.draw_copy"), sText, objTables(sText).Description)
                Dim szDraw As SizeF = e.Graphics.MeasureString(sText, drawFont)
                ' Two text lines are centred in the item. The first starts at Top + (H - 2h) / 2,
                ' where h is the measured text height. With a 40 px item and h = 12, the first
                ' line starts at +8 and the second, after the offset below, at +19. The 18 px left
                ' margin leaves room for the check icon.
                r = RectangleF.FromLTRB(e.Bounds.Left + 18, e.Bounds.Top + (e.Bounds.Height - 2 * szDraw.Height) / 2, Me.lstList.Width - 5, e.Bounds.Top + (e.Bounds.Height - szDraw.Height) / 2 + szDraw.Height)
                r.Height = szDraw.Height

                e.Graphics.DrawString(sDraw, drawFont, Brushes.Black, r, StringFormat)

                ' The target's description is looked up in objTables, so every stored target name
                ' must be a key there.
                sDraw = String.Format(UpdateLanguageOfItem("unEdFrmTableCopy.draw_to"), Me.dictOfTargetTableNames(sText), objTables(Me.dictOfTargetTableNames(sText)).Description)
                r.Offset(0, szDraw.Height - 1)
                e.Graphics.DrawString(sDraw, drawFont, Brushes.Black, r, StringFormat)

                Dim loc As Point
                ' dBmpPublic gives the position of an icon inside the shared bitmap hBmpPublic.
                ' The 16x16 source rectangle runs from one pixel before that point to 15 pixels
                ' after it.
                If Me.dictOfCopyData(sText) = True Then
                    loc = dBmpPublic("check1")
                Else
                    loc = dBmpPublic("check2")
                End If
                r = RectangleF.FromLTRB(loc.X - 1, loc.Y - 1, loc.X + 15, loc.Y + 15)

                ' The icon is drawn at the item's left edge, centred vertically.
                e.Graphics.DrawImage(hBmpPublic, e.Bounds.Left, e.Bounds.Top + (e.Bounds.Height - r.Height) / 2, r, GraphicsUnit.Pixel)
                StringFormat.Dispose()
                drawFont.Dispose()

            End If

        Catch ex As Exception
            GlobalWriteError("unEdFrmTableCopy:lstList_DrawItem", ex, "", "unEd")
        End Try
    End Sub

    Private Sub cbTargetTable_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbTargetTable.SelectedIndexChanged
        Try
            ' Clearing the combo items in lstList_SelectedIndexChanged also raises this event, so
            ' an empty combo or no list selection is ignored.
            If Me.cbTargetTable.Items.Count > 0 AndAlso Me.lstList.SelectedIndex > -1 Then
                Dim sSelectedTable As String = Me.lstList.SelectedItem.ToString()
                Me.dictOfTargetTableNames(sSelectedTable) = Me.cbTargetTable.SelectedItem.ToString()
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableCopy:cbTargetTable_SelectedIndexChanged", ex, "", "unEd")
        End Try
    End Sub

    Private Sub cbCopyData_CheckedChanged(sender As Object, e As EventArgs) Handles cbCopyData.CheckedChanged
        Try
            If Me.lstList.SelectedIndex > -1 Then
                Dim sSelectedTable As String = Me.lstList.SelectedItem.ToString()
                Me.dictOfCopyData(sSelectedTable) = Me.cbCopyData.Checked
                ' Repaints the list so the check icon reflects the new flag.
                Me.lstList.Refresh()
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableCopy:cbCopyData_CheckedChanged", ex, "", "unEd")
        End Try
    End Sub

#End Region

#Region "Helper metody"

    Private Sub PrepareDialogForDisplaying()
        Try
            Me.dictOfTargetTableNames = New Dictionary(Of String, String)
            Me.dictOfCopyData = New Dictionary(Of String, Boolean)

            Me.lstList.Items.Clear()
            ' Each source table defaults to copying into itself, with copying enabled.
            For Each tbl_data As KeyValuePair(Of String, List(Of IFeature)) In Me.dictOfSelected
                Me.dictOfTargetTableNames.Add(tbl_data.Key, tbl_data.Key)
                Me.dictOfCopyData.Add(tbl_data.Key, True)
                Me.lstList.Items.Add(tbl_data.Key)
            Next
            ' Selecting the first item raises lstList_SelectedIndexChanged, which fills the source
            ' text, the target combo and the check box.
            Me.lstList.SelectedIndex = 0

        Catch ex As Exception
            GlobalWriteError("unEdFrmTableCopy:PrepareDialogForDisplaying", ex, "", "unEd")
        End Try
    End Sub

    Private Sub CreateCopyOfSelectedDataOfTables()
        Dim s As New unEdServis

        s.StatusValue(UpdateLanguageOfItem("status.copying_selected_data"))
        s.StartProgress()
        Me.Cursor = Cursors.WaitCursor
        ' Redrawing stays off during the bulk add. The Finally block restores it, along with the
        ' cursor and progress display, even if copying throws.
        bGlobalStopRedrawing = True

        Try
            For Each tbl_data As KeyValuePair(Of String, List(Of IFeature)) In Me.dictOfSelected
                ' A table is skipped if it is unchecked, has no features, or its target is missing
                ' from objTables or has a different FeatureType.
                If Me.dictOfCopyData.ContainsKey(tbl_data.Key) AndAlso Me.dictOfCopyData(tbl_data.Key) = True AndAlso _
                    Not tbl_data.Value Is Nothing AndAlso tbl_data.Value.Count > 0 AndAlso _
                    Me.dictOfTargetTableNames.ContainsKey(tbl_data.Key) AndAlso _
                    objTables.ContainsKey(Me.dictOfTargetTableNames(tbl_data.Key)) AndAlso _
                    objTables(tbl_data.Key).FeatureType = objTables(Me.dictOfTargetTableNames(tbl_data.Key)).FeatureType Then
                    ' Attribute data is always requested when copying from this dialog.
                    CopySelectedData(tbl_data.Value, Me.dictOfTargetTableNames(tbl_data.Key), True, s)
                End If


            Next
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableCopy:CreateCopyOfSelectedDataOfTables", ex, "", "unEd")
        Finally
            bGlobalStopRedrawing = False
            s.EndProgress()
            s.ClearStatus()
            s = Nothing
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Each feature is cloned by geometry type, added to the target table and renamed. Selection
    ''' moves from the original to the clone, and the clone is detached from connections. Progress
    ''' is reported from 0 up to 100.
    ''' </summary>
    Private Overloads Sub CopySelectedData(ByVal fDataToCopy As List(Of IFeature), ByVal sTargetTable As String, ByVal bCopyAttributes As Boolean, ByRef s As unEdServis)
        Dim nProgress As Integer = 0

        If Not s Is Nothing Then
            s.ProgressValue(nProgress)
        End If

        Dim fNewFeature As IFeature = Nothing
        Dim tTargetTable As clsFeatureTable = objTables(sTargetTable)

        For i As Integer = 0 To fDataToCopy.Count - 1
            fNewFeature = New clsFeature(fDataToCopy(i).GraphicObject.Type)
            fNewFeature.Copy(fDataToCopy(i))
            ' The feature is added to the table before its sellaTiaID is changed.
            objTables(sTargetTable).FeatureAdd(fNewFeature)

            fNewFeature.sellaTiaID = AdjustUnedNameCopyFormat(fDataToCopy(i).sellaTiaID)
            fNewFeature.Selected = True

            ' Only the new copies remain selected after the copy.
            fDataToCopy(i).Selected = False

            ' Attributes are copied only when the source feature has a DataRow.
            If bCopyAttributes AndAlso Not fDataToCopy(i).DataRow Is Nothing Then
                DirectCast(fNewFeature, clsFeature).CopyAttributesData(fDataToCopy(i).DataRow)
            End If

            ' The clone keeps no from/to connections, even if the original had them.
            fNewFeature.FromConnection = Nothing
            fNewFeature.ToConnection = Nothing

            'update progress
            nProgress = CInt(100 * ((i + 1) / (fDataToCopy.Count - 1 + 1)))
            ' nProgress is the percentage of features done. For example, after the 3rd of 4
            ' features, 100 * 3 / 4 = 75.
            If Not s Is Nothing Then
                s.ProgressValue(nProgress)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Appends or increments a copy suffix. "pipe" becomes "pipe_c1", and "pipe_c3" becomes
    ''' "pipe_c4". Text after the last "_c" that is not an integer is replaced, so "pipe_cx" becomes
    ''' "pipe_c1". A name starting with "_c" keeps an empty base, so "_c5" becomes "_c6".
    ''' </summary>
    Private Function AdjustUnedNameCopyFormat(ByVal source_name As String) As String
        Dim sRes As String = String.Empty

        If source_name.Contains("_c") Then
            Dim lastIndex As Integer = source_name.LastIndexOf("_c")
            Dim sBaseName As String = String.Empty
            If lastIndex > 0 Then
                sBaseName = source_name.Substring(0, lastIndex)
            End If

            ' lastIndex is reused as the parse output. On failure TryParse sets it to 0, and the
            ' next line overrides that to 1.
            If Integer.TryParse(source_name.Substring(lastIndex + 2), lastIndex) Then
                lastIndex += 1
            Else
                lastIndex = 1
            End If
            sRes = String.Format("{0}_c{1}", sBaseName, lastIndex)
        Else
            sRes = source_name & "_c1"
        End If

        Return sRes
    End Function

#End Region
End Class
