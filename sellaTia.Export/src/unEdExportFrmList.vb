' Runs an export dialog in which the user picks an output format, what to export (tables, one
' table with a thematic map, or a map plan) and a target folder. Loading fills the format combo,
' and that selection sets the radio buttons. Each radio button's handler refills lstList, sets its
' selection mode and shows or hides the extra controls. OK records SelectedOnly and hides the
' form, so the caller reads SelectedOnly, the path and GetListOfSelectedData from the hidden
' instance afterwards.
Imports sellaTia.TypeLib

Friend Class unEdExportFrmList
    ''' <summary>
    ''' Set only by OK. It is True only when the checkbox is visible (table mode) and ticked. Cancel
    ''' leaves the previous value in place.
    ''' </summary>
    Public SelectedOnly As Boolean = False


    Private Sub unEdExportFrmList_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        UpdateLanguageOfForm(Me)
        ' Runs after the language update. Setting cmbFormat.SelectedIndex to 0 in here fires
        ' cmbFormat_SelectedIndexChanged, which checks rbTable, whose handler fills lstList.
        PrepareDialogForDisplaying()
    End Sub
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        SelectedOnly = False
        ' The Visible test keeps a tick left over from table mode from counting after the user
        ' switches to thematic or map mode.
        If chkSelectedOnly.Visible AndAlso chkSelectedOnly.Checked = True Then SelectedOnly = True

        Me.DialogResult = Windows.Forms.DialogResult.OK
        ' The form is only hidden, so lstList and its selection are still there for
        ' GetListOfSelectedData after the dialog returns.
        Me.Hide()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub cmbFormat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFormat.SelectedIndexChanged
        Try
            If cmbFormat.SelectedIndex > -1 Then
                Select Case cmbFormat.SelectedIndex
                    ' The first format allows only plain table export. rbTable is checked first
                    ' and then all three options are locked.
                    Case 0
                        rbTableByThema.Enabled = False
                        rbTable.Checked = True
                        rbTable.Enabled = False
                        rbMap.Enabled = False
                    ' The second format unlocks all three options and defaults to map plans.
                    ' Checking rbMap runs rbMap_CheckedChanged, which loads the plan names.
                    Case 1
                        rbTableByThema.Enabled = True
                        rbTable.Enabled = True
                        rbMap.Checked = True
                        rbMap.Enabled = True
                End Select

            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportFrmList:", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' CheckedChanged fires both when the button gains and when it loses its check. The list
    ''' reloads only on gaining, but ShowHideBoxes runs each time so the extra controls follow the
    ''' current choice.
    ''' </summary>
    Private Sub rbTableByThema_CheckedChanged(sender As Object, e As EventArgs) Handles rbTableByThema.CheckedChanged
        Try
            If rbTableByThema.Checked Then
                ' Single selection, because thematic names are looked up for one table through
                ' SelectedItem in lstList_SelectedIndexChanged.
                lstList.SelectionMode = SelectionMode.One
                ListAllFeatureTables()
            End If
            ShowHideBoxes()
        Catch ex As Exception
            GlobalWriteError("unEdExportFrmList:rbTableByThema_CheckedChanged", ex, "")
        End Try
    End Sub
    Private Sub rbTable_CheckedChanged(sender As Object, e As EventArgs) Handles rbTable.CheckedChanged
        Try
            If rbTable.Checked Then
                ' Lets several tables be picked with Shift or Ctrl, and GetListOfSelectedData
                ' returns all of them.
                lstList.SelectionMode = SelectionMode.MultiExtended
                ListAllFeatureTables()
            End If
            ShowHideBoxes()
        Catch ex As Exception
            GlobalWriteError("unEdExportFrmList:rbTable_CheckedChanged", ex, "")
        End Try
    End Sub

    Private Sub rbMap_CheckedChanged(sender As Object, e As EventArgs) Handles rbMap.CheckedChanged
        Try
            If rbMap.Checked Then
                lstList.SelectionMode = SelectionMode.One
                ListAllMapPlans()
            End If
            ShowHideBoxes()
        Catch ex As Exception
            GlobalWriteError("unEdExportFrmList:rbMap_CheckedChanged", ex, "")
        End Try
    End Sub
    Private Sub toolOpenPath_Click(sender As Object, e As EventArgs) Handles toolOpenPath.Click
        Try
            Dim strPath As String = ShowFolderBrowserDialog("Uložit soubor(y) v adresáři ...")

            ' An empty result leaves the current path unchanged.
            If strPath.Length > 0 Then
                txtPath.Text = strPath
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportFrmList:toolOpenPath_Click", ex, "")
        End Try
    End Sub
    Private Sub lstList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstList.SelectedIndexChanged
        ' Cleared on every selection change, so cmbTema never keeps names from a previously
        ' selected table and stays empty outside thematic mode.
        cmbTema.Items.Clear()

        If rbTableByThema.Checked AndAlso lstList.SelectedIndex > -1 Then
            Dim strTbl As String = lstList.SelectedItem.ToString
            Dim lst As List(Of String) = unEdService.GetListOfThematicMapNamesDefinedForTable(strTbl)
            If lst IsNot Nothing AndAlso lst.Count > 0 Then
                For i As Integer = 0 To lst.Count - 1
                    cmbTema.Items.Add(lst(i))
                Next
                ' Preselects the first thematic name. With no names, the combo stays empty with no
                ' selection.
                cmbTema.SelectedIndex = 0
            End If
        End If
    End Sub

#Region "Owner draw listbox"
    ''' <summary>
    ''' Draws each row itself: alternating stripes, the item text trimmed with an ellipsis, the
    ''' focus rectangle, and a small dot on selected rows. An index of -1 draws nothing.
    ''' </summary>
    Private Sub lstList_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles lstList.DrawItem
        Dim startY As Single, strItem As String, sz As SizeF, sf As StringFormat, r As RectangleF

        If e.Index >= 0 Then
            Try
                ' Background mode reagujícímu na výběr kolekce ....
                e.DrawBackground()

                Dim r1 As RectangleF = e.Bounds
                ' Shrinking by one pixel leaves a one-pixel frame of the DrawBackground colour
                ' around the stripe.
                r1.Inflate(-1, -1)

                ' A nonzero remainder counts as True, so odd rows are white and even rows light
                ' gray. Index 0 is gray and index 1 is white.
                If e.Index Mod 2 Then
                    e.Graphics.FillRectangle(Brushes.White, r1)
                Else
                    e.Graphics.FillRectangle(Brushes.LightGray, r1)
                End If

                ' Vlastní text ...
                strItem = lstList.Items(e.Index).ToString
                ' The vertical middle of the row. For example, Top 32 and Bottom 48 give 40.
                startY = CSng((e.Bounds.Top + e.Bounds.Bottom) / 2)
                If strItem.Length > 0 Then
                    sz = e.Graphics.MeasureString(strItem, Me.Font)

                    ' Text starts 10 px in, leaving room for the selection dot at Left+4 to
                    ' Left+8. It ends 5 px before the right edge, and its height is the measured
                    ' text height centred on startY.
                    r = RectangleF.FromLTRB(CSng(e.Bounds.Left + 10), startY - sz.Height / 2, CSng(e.Bounds.Right - 5), startY + sz.Height / 2)
                    ' Je kreslen první prvek a po pravé straně je na něm SCROLLBAR .....
                    If e.Index = Me.lstList.TopIndex Then
                        r.Width = r.Width - 20
                    End If
                    sf = New StringFormat()
                    sf.Trimming = StringTrimming.EllipsisCharacter
                    e.Graphics.DrawString(strItem, Me.Font, Brushes.Black, r, sf)
                    sf.Dispose()
                End If

                ' Mám na starosti focus rectangle.
                If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then e.DrawFocusRectangle()

                ' Modrá tečka formou elipsy z  4 bodů - jen pro výběr .....
                If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                    ' A 4x4 dot whose top is startY-2, so it is centred on the row's middle. It is
                    ' filled and outlined in the same colour.
                    e.Graphics.FillEllipse(Brushes.DarkBlue, CSng(e.Bounds.Left + 4), startY - 2, 4, 4)
                    e.Graphics.DrawEllipse(Pens.DarkBlue, CSng(e.Bounds.Left + 4), startY - 2, 4, 4)
                End If
            Catch ex As Exception
                GlobalWriteError("unEdExportFrmList:lstList_DrawItem", ex, "")
            End Try
        End If

    End Sub
#End Region

#Region "Common"
    Private Sub PrepareDialogForDisplaying()
        Try
            With cmbFormat.Items
                .Clear()
                .Add("ESRI SHP (*.shp)")
                .Add("AutoCAD ASCII DXF (*.dxf)")
            End With
            ' Starts the handler chain that picks the default export option and fills the list.
            cmbFormat.SelectedIndex = 0

            strApplicationPath = unEdService.ActiveDirectory
            ' When ActiveDirectory is empty, the user's Personal (documents) folder is used as the
            ' default target.
            If strApplicationPath.Length < 1 Then strApplicationPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            txtPath.Text = strApplicationPath
        Catch ex As Exception
            GlobalWriteError("unEdExportFrmList:PrepareDialogForDisplaying", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Lists every table key with no feature-type filter, unlike ListAllFeatureTables.
    ''' </summary>
    Private Sub ListAllTables()
        Try
            lstList.Items.Clear()
            Dim dic As Dictionary(Of String, IFeatureTable) = unEdService.Tables
            If dic.Count > 0 Then
                With lstList.Items
                    For Each ft As KeyValuePair(Of String, IFeatureTable) In dic
                        .Add(ft.Key)
                    Next
                End With
                ' Selecting the first row fires lstList_SelectedIndexChanged. In MultiExtended
                ' mode, only that first row starts selected.
                lstList.SelectedIndex = 0
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportFrmList:ListAllTables", ex, "")
        End Try
    End Sub
    ' ListAllFeatureTables .....
    Private Sub ListAllFeatureTables()
        Try
            lstList.Items.Clear()
            Dim dic As Dictionary(Of String, IFeatureTable) = unEdService.Tables
            If dic.Count > 0 Then
                With lstList.Items
                    For Each ft As KeyValuePair(Of String, IFeatureTable) In dic
                        ' pouze pokud se jedná o tabulku FEATURE ..... 
                        If ft.Value.FeatureType = enumFeatureType.Point OrElse ft.Value.FeatureType = enumFeatureType.Edge OrElse ft.Value.FeatureType = enumFeatureType.Region Then
                            .Add(ft.Key)
                        End If
                    Next
                End With
                lstList.SelectedIndex = 0
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportFrmList:ListAllFeatureTables", ex, "")
        End Try
    End Sub
    ' Seznam mapových plánů .....
    Private Sub ListAllMapPlans()
        Try
            lstList.Items.Clear()

            ' Plan names are added in the order the service returns them.
            Dim lstPlan As List(Of String) = unEdService.GetListOfPlanNames()
            If lstPlan.Count > 0 Then
                For i As Integer = 0 To lstPlan.Count - 1
                    lstList.Items.Add(lstPlan(i))
                Next
                ' Selects the first plan so that a default choice already exists when OK is
                ' pressed.
                lstList.SelectedIndex = 0
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportFrmList:ListAllMapPlans", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Returns the text of each selected row of lstList. An empty selection gives an empty list.
    ''' After an exception, the items collected so far are still returned.
    ''' </summary>
    Public Function GetListOfSelectedData() As List(Of String)
        Dim lst As List(Of String) = New List(Of String)
        Dim s As Object
        Try
            For Each s In lstList.SelectedItems
                lst.Add(s.ToString)
            Next

        Catch ex As Exception
            GlobalWriteError("unEdExportFrmList:GetListOfSelectedData", ex, "")
        End Try

        Return lst
    End Function
#End Region

    ''' <summary>
    ''' cmbTema is shown only for thematic export and the checkbox only for table export. Map mode
    ''' shows neither.
    ''' </summary>
    Private Sub ShowHideBoxes()
        cmbTema.Visible = rbTableByThema.Checked
        chkSelectedOnly.Visible = rbTable.Checked
    End Sub


End Class
