' Manages the sewer pipelines kept in the c_stoka table and the line segments that belong to them.
' A segment is tied to a sewer only by its c_stoka attribute holding the same text as the sewer's
' nazev. ListAllFeatures fills the list box and the parallel _mObjectID array, and the actions on
' a selected sewer use that array to get from a list index back to a table row. Renaming and
' deleting a sewer carry the change into its segments. Selection, long profile, Winplan, DXF,
' report table and map actions look up the segments by name and pass them, in order, to other
' modules.
Imports System.Environment

Partial Public Class sellaTiaObvebexSewer
    'DEKLARACE PRO PRACI S TABULKOU STOKA
    Private sTableStoka As sellaTia.TypeLib.IFeatureTable
    ''' <summary>
    ''' Holds OBJECTID values as strings, one per list box item at the same index. ListAllFeatures
    ''' rebuilds this array and the list together, so a valid list index is also valid here. An
    ''' empty array, rather than Nothing, means no sewers are listed.
    ''' </summary>
    Private _mObjectID() As String
    Private hlp As Windows.Forms.HelpProvider
    ''' <summary>
    ''' True while the form is in query mode, where txtName holds a search pattern rather than a
    ''' sewer name. toolQuery_Click toggles it, and SetQueryState shows it in the controls.
    ''' </summary>
    Private _mIsQuery As Boolean = False
    ''' <summary>
    ''' Extra filter that ListAllFeatures adds to ENABLED=True. It starts as Nothing and
    ''' ListAllFeatures reads its Length, so it has to be set first; SetQueryState sets it to an
    ''' empty string.
    ''' </summary>
    Private _mQuery As String
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The table is fetched once and kept here. ListAllFeatures and the all-sewers branch of
        ' the report table fetch c_stoka from the service again on each call.
        sTableStoka = sellaTiaObvebexMain.sellaTiaService.Table("c_stoka")
        ' ReDim to -1 gives a zero-length array, so the Length guards in the handlers work before
        ' the first listing instead of meeting Nothing.
        ReDim _mObjectID(-1)
    End Sub

    Private Sub sellaTiaObvebexSewer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'VYVOLAVANI PREKLADU FORMULARE PRO DANNY CULTURE
        'Collect controls Text
        sellaTiaObvebexMain.UpdateLanguageOfForm(Me)

        'TATO METODA VRACI ROZHRANI DO PUVODNIHO STAVU
        SetQueryState(False)
        ' Runs after SetQueryState, which has turned _mQuery from Nothing into an empty string.
        ' Called earlier, the Length check inside ListAllFeatures would throw, the error would
        ' only be logged and the list would stay empty.
        ListAllFeatures()

        ' Shortening long profiles - we need to switch on the Winplan button and the 
        ' other Winplan related elements only, in case of using the first long profile version
        If (sellaTiaObvebexMain.LongProfVersion = 5) Then
            ' Version 5 shows the Winplan tool and hides the DXF tool and its separator, and
            ' version 6 does the reverse. Any other version value leaves all three as the designer
            ' set them.
            Me.toolWinplan.Visible = True
            Me.toolDXF.Visible = False
            Me.ToolStripSeparator3.Visible = False
        ElseIf (sellaTiaObvebexMain.LongProfVersion = 6) Then
            Me.toolWinplan.Visible = False
            Me.toolDXF.Visible = True
            Me.ToolStripSeparator3.Visible = True
        End If
    End Sub

    Private Sub sellaTiaObvebexSewer_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try

            ' scMain stretches to the form's right edge less a 25 pixel margin, and down to 5
            ' pixels above the tlpDialogue panel.
            scMain.Width = Me.Width - scMain.Left - 25
            scMain.Height = tlpDialogue.Top - scMain.Top - 5
            Dim newWidth As Integer = 0
            newWidth = scMain.Width - txtName.Left - 5
            ' The name box keeps at least 70 pixels. For example, if scMain is 150 wide and
            ' txtName starts at 100, then 150-100-5=45, which is raised to 70. The description box
            ' then takes the same width.
            If newWidth < 70 Then newWidth = 70
            txtName.Width = newWidth
            txtDescription.Width = txtName.Width

        Catch errEx As System.Exception
            ' Layout errors are logged here rather than raised to the caller.
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSewer:sellaTiaObvebexSewer_Resize", errEx, "")
        End Try
    End Sub


    ''' <summary>
    ''' Writes the edited name and description to the selected c_stoka row and carries a name change
    ''' into the segments that still reference the old name.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If Not _mObjectID Is Nothing AndAlso _mObjectID.Length > 0 Then
            If lstList.SelectedIndex > -1 Then
                ' The OBJECTID stored at the selected index finds the row. The code below uses
                ' draSewer(0) directly, so it relies on the listed row still being in the table.
                Dim draSewer() As DataRow = sTableStoka.DataTable.Select(String.Format("OBJECTID={0}", _mObjectID(lstList.SelectedIndex).ToString))
                ' Shortening long profiles
                Dim ExistingName As String = String.Empty
                ' The old name is read before the row is overwritten, because
                ' RenameSewerAttributeInLineTables needs it to find the segments that still carry
                ' it.
                If Not (draSewer(0).Item("nazev").GetType Is GetType(System.DBNull)) Then
                    ExistingName = draSewer(0).Item("nazev").ToString
                End If
                ' The name is trimmed, so a name of only spaces counts as empty. In the duplicate
                ' filter below, quotes are doubled, and the OBJECTID<> term lets a sewer keep its
                ' own name, for example when only the description changes.
                Dim newName As String = txtName.Text.Trim
                ' An empty or blank name saves nothing, not even the description. Nor does a name
                ' another sewer has, as in toolNew_Click, because segments link to it only by name.
                If newName.Length > 0 AndAlso sTableStoka.DataTable.Select(String.Format("nazev='{0}' AND OBJECTID<>{1}", newName.Replace("'", "''"), _mObjectID(lstList.SelectedIndex))).Length > 0 Then
                    'THE SEWER PIPELINE IS ALREADY EXISTING
                    System.Windows.Forms.MessageBox.Show(String.Format(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_sewer_pipeline_already_exists"), newName), _
                                                         sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_attention"), _
                                                         MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ElseIf newName.Length > 0 Then
                    '1.3.2011 Sewer Net
                    draSewer(0).Item("nazev") = newName
                    ' A blank description is stored as DBNull rather than as an empty string, so
                    ' GetSewerString then adds no parentheses.
                    If (txtDescription.Text.Trim.Length > 0) Then
                        draSewer(0).Item("popis") = txtDescription.Text.Trim
                    Else
                        draSewer(0).Item("popis") = System.DBNull.Value
                    End If

                    ' Shortening long profiles - also we would like to set the c_stoka attribute value
                    ' in Hnetline1d and Hnetline3d connected tables
                    If ExistingName.Length > 0 Then
                        ' Skipped when the row had no name, because no segment can be linked to an
                        ' unnamed sewer. When the name is unchanged, the segments are still passed
                        ' the same name again.
                        RenameSewerAttributeInLineTables(ExistingName, newName)
                    End If
                    ' Only this item's text is replaced. The list keeps its order and _mObjectID
                    ' stays aligned, even if the new name would sort elsewhere.
                    lstList.Items(lstList.SelectedIndex) = GetSewerString(draSewer(0))
                    lstList.Refresh()
                End If
            End If
        End If

        ' Runs on every click, including when nothing was saved.
        sellaTiaObvebexMain.sellaTiaService.UpdatePropertyGrid()


    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Loads the nazev and popis of the sewer at the selected index into the two text boxes.
    ''' </summary>
    Private Sub lstList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstList.SelectedIndexChanged
        Try

            'PATRANE POLOZKY VYHLEDANE V DatRowArray ZOBRAZIME
            If lstList.SelectedIndex > -1 Then
                ' Guards the lookup in the parallel array in case the list holds more items than
                ' _mObjectID.
                If _mObjectID.Length > lstList.SelectedIndex Then
                    'REMOVE ANY TEXT
                    Me.txtName.Text = ""
                    Me.txtDescription.Text = ""
                    Dim dr() As DataRow = sTableStoka.DataTable.Select("OBJECTID=" & _mObjectID(lstList.SelectedIndex).ToString)

                    If dr.Length > 0 Then
                        ' 2.5.2011 - Sewer Net
                        If Not dr(0).Item("nazev").GetType.FullName = "System.DBNull" Then
                            Me.txtName.Text = dr(0).Item("nazev").ToString
                        End If
                        If Not dr(0).Item("popis").GetType.FullName = "System.DBNull" Then
                            Me.txtDescription.Text = dr(0).Item("popis").ToString
                        End If
                    End If
                End If
            End If

        Catch errEx As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSewer:lstList_SelectedIndexChanged", errEx, "")
        End Try
    End Sub

    ''' <summary>
    ''' Draws each item itself: an alternating background, the text centred vertically and cut with
    ''' an ellipsis, a focus rectangle, and a small dot marking the selected item.
    ''' </summary>
    Private Sub lstList_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstList.DrawItem
        ' An index below zero has no item, so nothing is drawn.
        If e.Index < 0 Then Exit Sub
        Try
            e.DrawBackground()
            Dim r As RectangleF = e.Bounds
            ' The fill is inset by 1 pixel on each side, so the background drawn by DrawBackground
            ' shows as a thin border.
            r.Inflate(-1, -1)
            ' Odd indexes get white and even ones light gray, so item 0 is gray, item 1 white and
            ' item 2 gray.
            If e.Index Mod 2 <> 0 Then
                e.Graphics.FillRectangle(Brushes.White, r)
            Else
                e.Graphics.FillRectangle(Brushes.LightGray, r)
            End If
            Dim Text As String = Me.lstList.Items(e.Index).ToString
            ' y is the vertical centre of the item. Both the text rectangle and the selection dot
            ' are centred on it.
            Dim y As Single = CSng((e.Bounds.Top + e.Bounds.Bottom) / 2)
            If Text.Length > 0 Then
                ' Measured with the form's Font, the same one used to draw, so the rectangle's
                ' height matches the drawn text.
                Dim s As SizeF = e.Graphics.MeasureString(Text, Font)
                ' The text starts 10 pixels in, which leaves room for the selection dot drawn from
                ' 4 to 8 pixels from the left edge.
                r = RectangleF.FromLTRB(e.Bounds.Left + 10, y - s.Height / 2, e.Bounds.Right - 5, y + s.Height / 2)
                ' The item at the top of the visible area loses a further 20 pixels of text width.
                If e.Index = Me.lstList.TopIndex Then r.Width -= 20
                Dim sf As New StringFormat
                sf.Trimming = StringTrimming.EllipsisCharacter
                e.Graphics.DrawString(Text, Font, Brushes.Black, r, sf)
                sf.Dispose()
            End If
            If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then e.DrawFocusRectangle()
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                ' A 4 by 4 circle spanning y-2 to y+2, filled and then outlined, marks a selected
                ' item.
                e.Graphics.FillEllipse(Brushes.DarkBlue, e.Bounds.Left + 4, y - 2, 4, 4)
                e.Graphics.DrawEllipse(Pens.DarkBlue, e.Bounds.Left + 4, y - 2, 4, 4)
            End If

        Catch errEx As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSewer:lstList_DrawItem", errEx, "")
        End Try
    End Sub

    ''' <summary>
    ''' Creates a sewer row from a name the user types. If the user chooses, it also assigns the
    ''' currently selected line segments to the new sewer by writing the name into their c_stoka
    ''' attribute.
    ''' </summary>
    Private Sub toolNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolNew.Click
        Try

            If System.Windows.Forms.MessageBox.Show(String.Format(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_run_function"), toolNew.Text), _
                                    sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_attention"), _
                                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' Stays Nothing when the user declines to take over the selection, and then the
                ' segment update at the end is skipped.
                Dim lstOfUsek As Generic.List(Of sellaTia.TypeLib.IFeature) = Nothing
                If System.Windows.Forms.MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_selection_to_new_sewer_pipeline"), _
                                                        sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_new_sewer_pipeline_definition"), _
                                                        MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                    ' Shortening long profiles - nove vytvorena stoka obsahuje vybrane useky
                    lstOfUsek = sellaTiaObvebexLongitudinalSection.GetLineFeaturesSelectionInTheRightOrder(unEdObvebexFindSelect.GetListOfLineSystemFeatureTableNames("kanal"))
                End If

                ' InputBox returns an empty string when cancelled, so after trimming, the Length
                ' check stops a cancel the same way as a blank name.
                Dim StrName As String = InputBox(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_enter_sewer_pipeline_name"), _
                                                 sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_new_sewer_pipeline"), "", -1, -1)

                StrName = StrName.Trim
                If StrName.Length > 0 Then
                    ' The duplicate check covers every row in the table, whatever its ENABLED
                    ' value, because segments link to a sewer only by name.
                    If sTableStoka.DataTable.Select(String.Format("nazev='{0}'", StrName.Replace("'", "''"))).Length > 0 Then
                        'THE SEWER PIPELINE IS ALREADY EXISTING
                        System.Windows.Forms.MessageBox.Show(String.Format(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_sewer_pipeline_already_exists"), StrName), _
                                                             sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_attention"), _
                                                             MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Else
                        Dim dicNewRow As New Generic.Dictionary(Of String, Object)
                        dicNewRow.Add("nazev", StrName)
                        ' The description starts as a copy of the name.
                        dicNewRow.Add("popis", StrName)

                        sTableStoka.RowAdd(dicNewRow)

                        ' The list is rebuilt so _mObjectID includes the new row's OBJECTID, and
                        ' then the last item in the sorted list is selected.
                        ListAllFeatures()
                        lstList.SelectedIndex = lstList.Items.Count - 1

                        ' Shortening long profiles - attributes further update
                        If Not lstOfUsek Is Nothing Then
                            ' Segments are relinked only after the row has been added and the name
                            ' has passed the duplicate check, so a rejected name never reaches
                            ' them.
                            For i As Integer = 0 To lstOfUsek.Count - 1
                                lstOfUsek.Item(i).DataRow("c_stoka") = StrName
                            Next
                        End If
                    End If
                End If
            End If

        Catch errEx As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSewer:toolNew_Click", errEx, "")
        End Try
    End Sub

    ''' <summary>
    ''' Removes the selected sewer row and empties c_stoka on every segment that carried its name.
    ''' </summary>
    Private Sub toolDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolDelete.Click
        'SMAZANI POLOZKY
        If lstList.Items.Count > 0 Then
            If System.Windows.Forms.MessageBox.Show(String.Format(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_run_function"), toolDelete.Text), _
                        sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_attention"), _
                        MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                If Not _mObjectID Is Nothing AndAlso _mObjectID.Length > 0 Then
                    If lstList.SelectedIndex > -1 Then
                        Dim draSewer() As DataRow = sTableStoka.DataTable.Select(String.Format("OBJECTID={0}", _mObjectID(lstList.SelectedIndex).ToString))
                        If draSewer.Length > 0 Then

                            ' Shortening long profiles
                            Dim IndexOfRowToDelete As Integer = sTableStoka.DataTable.Rows.IndexOf(draSewer(0))

                            ' The name is saved before RowRemove because it is needed after the
                            ' row has been removed, to find the segments that still carry it.
                            Dim ExistingName As String = String.Empty
                            If Not (draSewer(0).Item("nazev").GetType Is GetType(System.DBNull)) Then
                                ExistingName = draSewer(0).Item("nazev").ToString
                            End If
                            ' RowRemove takes the row's position in DataTable.Rows, found from the
                            ' row itself, not the list index, because the list is sorted and
                            ' filtered differently from the table.
                            sTableStoka.RowRemove(IndexOfRowToDelete)
                            If ExistingName.Length > 0 Then
                                ClearSewerAttributeInLineTables(ExistingName)
                            End If
                            ' Relisting rebuilds _mObjectID, so later indexes no longer point at
                            ' the removed row.
                            ListAllFeatures()
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marks as selected every segment whose c_stoka equals the selected sewer's name, then redraws
    ''' once after all are flagged.
    ''' </summary>
    Private Sub toolSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolSelect.Click
        If lstList.Items.Count > 0 Then
            If Not _mObjectID Is Nothing AndAlso _mObjectID.Length > 0 Then
                If lstList.SelectedIndex > -1 Then
                    Dim draSewer() As DataRow = sTableStoka.DataTable.Select(String.Format("OBJECTID={0}", _mObjectID(lstList.SelectedIndex).ToString))
                    If draSewer.Length > 0 Then
                        If Not (draSewer(0).Item("nazev").GetType Is GetType(System.DBNull)) Then

                            ' Shortening long profiles - vyber useku vybrane stoky
                            Dim ListOfLayers As Generic.List(Of String) = unEdObvebexFindSelect.GetListOfLineSystemFeatureTableNames("kanal")
                            ' Unlike the long profile and export queries, this filter has no
                            ' ENABLED condition, so segments are matched by name alone.
                            Dim Ltmp As Generic.List(Of sellaTia.TypeLib.IFeature) = sellaTiaObvebexLongitudinalSection.GetLineFeaturesByQueryInTheRightOrder(ListOfLayers, String.Format("c_stoka='{0}'", draSewer(0).Item("nazev").ToString.Replace("'", "''")))

                            If Not (Ltmp Is Nothing) AndAlso Ltmp.Count > 0 Then
                                For i As Integer = 0 To Ltmp.Count - 1
                                    Ltmp.Item(i).Selected = True
                                Next
                                ' The redraw happens only when at least one segment matched.
                                sellaTiaObvebexMain.sellaTiaService.Redraw()
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens a long profile window for the selected sewer, built from its ENABLED segments in
    ''' order, or reports that no segment carries its name.
    ''' </summary>
    Private Sub toolLongProf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolLongProf.Click
        If lstList.Items.Count > 0 Then
            If Not _mObjectID Is Nothing AndAlso _mObjectID.Length > 0 Then
                If lstList.SelectedIndex > -1 Then
                    'OPEN LP FORM
                    Dim draSewer() As DataRow = sTableStoka.DataTable.Select(String.Format("OBJECTID={0}", _mObjectID(lstList.SelectedIndex).ToString))

                    ' Shortening long profiles - create a long profile form only if the selected stoka name has been found
                    If Not draSewer Is Nothing AndAlso draSewer.Length > 0 Then
                        ' Shortening long profiles - only the atributes, which type is not DBnull
                        If Not (draSewer(0).Item("nazev").GetType Is GetType(System.DBNull)) Then
                            'CREATE LIST OF USEKY
                            Dim ListOfLayers As Generic.List(Of String) = unEdObvebexFindSelect.GetListOfLineSystemFeatureTableNames("kanal")
                            ' Only ENABLED segments with this sewer's name are taken, in the order
                            ' GetLineFeaturesByQueryInTheRightOrder gives. Doubling the quotes
                            ' keeps a name containing an apostrophe valid in the filter.
                            Dim Ltmp As Generic.List(Of sellaTia.TypeLib.IFeature) = sellaTiaObvebexLongitudinalSection.GetLineFeaturesByQueryInTheRightOrder(ListOfLayers, String.Format("ENABLED=True and c_stoka='{0}'", draSewer(0).Item("nazev").ToString.Replace("'", "''")))

                            If Not (Ltmp Is Nothing) AndAlso Ltmp.Count > 0 Then
                                ' LongProfVersion chooses the form class: 5 gives
                                ' sellaTiaObvebexLongProf and 6 gives sellaTiaObvebexLongProfDLL.
                                ' Each class has its own OpenLongProf, which is why the matching
                                ' DirectCast is used below.
                                Dim frmLongProf As System.Windows.Forms.Form = Nothing
                                If sellaTiaObvebexMain.LongProfVersion = 5 Then
                                    frmLongProf = New sellaTiaObvebexLongProf
                                ElseIf sellaTiaObvebexMain.LongProfVersion = 6 Then
                                    frmLongProf = New sellaTiaObvebexLongProfDLL
                                End If

                                frmLongProf.Text = draSewer(0).Item("nazev").ToString
                                If sellaTiaObvebexMain.LongProfVersion = 5 Then
                                    DirectCast(frmLongProf, sellaTiaObvebexLongProf).OpenLongProf(Ltmp)
                                ElseIf sellaTiaObvebexMain.LongProfVersion = 6 Then
                                    DirectCast(frmLongProf, sellaTiaObvebexLongProfDLL).OpenLongProf(Ltmp)
                                End If
                                ' Shown modeless with the application's main form as owner, so the
                                ' profile can stay open while this dialog is still used.
                                frmLongProf.Show(sellaTiaObvebexMain.sellaTiaService.GetMainForm())


                            Else
                                ' Shortening long profiles - the selected stoka does not have a correspondent record in the 
                                'c_stoka field data in a line feature class table - usek
                                System.Windows.Forms.MessageBox.Show(String.Format(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_no_sewer_pipeline_in_line_tables"), draSewer(0).Item("nazev").ToString), _
                                                                     sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_error"), _
                                                                     MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                            End If
                        End If

                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves long profile files through sellaTiaObvebexSXML, either for the selected sewer or for
    ''' every listed sewer, with one call per sewer and its ENABLED segments.
    ''' </summary>
    Private Sub toolWinplan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolWinplan.Click
        If lstList.Items.Count > 0 Then
            If Not _mObjectID Is Nothing AndAlso _mObjectID.Length > 0 Then
                'OPEN DIALOG FOR FOLDER SELECTION TO SAVE 
                Dim ListOfLayers As Generic.List(Of String) = unEdObvebexFindSelect.GetListOfLineSystemFeatureTableNames("kanal")

                Dim dra() As DataRow = Nothing
                Dim lstUseksTmp As Generic.List(Of sellaTia.TypeLib.IFeature) = Nothing
                ' The folder is asked for before the all-or-selected question, so it is chosen
                ' whichever answer follows.
                Dim SelectedDirectory As String = sellaTiaObvebexMain.ShowFolderBrowserDialog(sellaTiaObvebexMain.UpdateLanguageOfTextItem("save_long_profile_select_directory"))
                ' Shortening long profiles - save and open the long profile file only if the user choses only one stoka

                If System.Windows.Forms.MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_run_function_for_selected_sewer_pipeline"), _
                                                        sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_attention"), _
                                                        MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                    ' Any answer but Yes runs on each sewer in _mObjectID, which holds only the
                    ' sewers currently listed, so a filtered list limits the batch. Sewers without
                    ' a name or without segments are passed over silently, and the last argument
                    ' is False.
                    For i As Integer = 0 To _mObjectID.Length - 1
                        dra = sTableStoka.DataTable.Select(String.Format("OBJECTID={0}", _mObjectID(i).ToString))
                        If dra.Length > 0 Then
                            If Not (dra(0).Item("nazev").GetType Is GetType(System.DBNull)) Then
                                lstUseksTmp = sellaTiaObvebexLongitudinalSection.GetLineFeaturesByQueryInTheRightOrder(ListOfLayers, String.Format("ENABLED=True and c_stoka='{0}'", dra(0).Item("nazev").ToString.Replace("'", "''")))
                                If Not (lstUseksTmp Is Nothing) AndAlso lstUseksTmp.Count > 0 Then
                                    sellaTiaObvebexSXML.SaveAndOpenLongProfFile(lstUseksTmp, dra(0).Item("nazev").ToString, SelectedDirectory, False)
                                End If
                            End If
                        End If
                    Next
                Else
                    If lstList.SelectedIndex > -1 Then
                        dra = sTableStoka.DataTable.Select(String.Format("OBJECTID={0}", _mObjectID(lstList.SelectedIndex).ToString))
                        If dra.Length > 0 Then
                            If Not (dra(0).Item("nazev").GetType Is GetType(System.DBNull)) Then
                                lstUseksTmp = sellaTiaObvebexLongitudinalSection.GetLineFeaturesByQueryInTheRightOrder(ListOfLayers, String.Format("ENABLED=True and c_stoka='{0}'", dra(0).Item("nazev").ToString.Replace("'", "''")))
                                If Not (lstUseksTmp Is Nothing) AndAlso lstUseksTmp.Count > 0 Then
                                    ' The single-sewer call passes True as the last argument. Only
                                    ' this branch reports a sewer with no ENABLED segments,
                                    ' passing the name and k_usek into the message.
                                    sellaTiaObvebexSXML.SaveAndOpenLongProfFile(lstUseksTmp, dra(0).Item("nazev").ToString, SelectedDirectory, True)
                                Else
                                    ' Shortening long profiles
                                    System.Windows.Forms.MessageBox.Show(String.Format(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_no_sewer_pipeline_in_table"), dra(0).Item("nazev").ToString, "k_usek"), _
                                                                         sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_error"), _
                                                                         MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks for the DXF export options and, when confirmed, runs RunFunctionOfDXFExport with them,
    ''' showing status text and progress around the export.
    ''' </summary>
    Private Sub toolDXF_Click(sender As Object, e As System.EventArgs) Handles toolDXF.Click
        Dim frmDXF As New sellaTiaObvebexLongProfDXF
        If (frmDXF.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then
            ' GIVE THE USER AN INFORMATION OF THE WORK STATE
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Export.status_exporting_file") + "*.DXF")
            sellaTiaObvebexMain.sellaTiaService.StartProgress()
            ' IMPLEMENTATION OF THE MAIN FUNCTION
            RunFunctionOfDXFExport(frmDXF.DXFFormatFileName, frmDXF.CutLongSectionIntoParts, frmDXF.MaxLengthOfLongSectionPart, frmDXF.GetTerrainBreaks)
            ' GIVE THE USER AN INFORMATION OF THE WORK STATE
            sellaTiaObvebexMain.sellaTiaService.EndProgress()
            sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Export.status_export_completed"))
        End If

        ' FINALIZING OF FORM FUNCTION
        frmDXF.Close()
        ' The options dialog is closed and disposed whatever the user answered.
        frmDXF.Dispose()
        frmDXF = Nothing
    End Sub

    ''' <summary>
    ''' Opens the characteristics report table through CommonData for every enabled sewer or only
    ''' the selected one, passing one filter condition and one identifier per sewer.
    ''' </summary>
    Private Sub toolTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolTable.Click
        Dim intSewersCount As Integer = lstList.Items.Count
        If intSewersCount > 0 Then
            If Not _mObjectID Is Nothing AndAlso _mObjectID.Length > 0 Then
                ' The report file is looked for under MyDocuments\BraraRex 4.x\Report, with the
                ' file name taken from TableOfCharactericticsDataReport.
                Dim pathTireport As String = My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(SpecialFolder.MyDocuments), "BraraRex 4.x\Report")
                Dim file As String = My.Computer.FileSystem.CombinePath(pathTireport, sellaTiaObvebexMain.TableOfCharactericticsDataReport)

                'SPRÁVCE KANALIZACE - TABULKA CHARAKTERISTIK
                'CHECK IF THIS OPERATION WILL BE APPLY FOR ALL OR JUST THE SELECTED SEWER
                Dim dra() As DataRow

                If System.Windows.Forms.MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_run_function_for_selected_sewer_pipeline"), _
                                                        sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_attention"), _
                                                        MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                    ' For all sewers, the rows come straight from the c_stoka table sorted by
                    ' nazev, not from _mObjectID. A query filter on the list therefore does not
                    ' narrow the report.
                    dra = sellaTiaObvebexMain.sellaTiaService.Table("c_stoka").DataTable.Select("ENABLED=True", "nazev asc")
                    If dra.Length > 0 Then

                        sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_creating_tables"))
                        sellaTiaObvebexMain.sellaTiaService.StartProgress()

                        'CONDITIONS
                        Dim LsCondition As New List(Of String)
                        Dim lsTableIdentifierValues As New List(Of String)

                        ' intSewersCount is reused here as the last row index.
                        intSewersCount = dra.Length - 1
                        Dim percentage As Integer = 0
                        For i As Integer = 0 To intSewersCount
                            ' Progress is the share of rows already passed. With 4 rows it shows
                            ' 0, 25, 50 and 75; 100 is not reached inside the loop.
                            percentage = CInt((100 * i) / (intSewersCount + 1))
                            sellaTiaObvebexMain.sellaTiaService.ProgressValue(percentage)

                            'POKUD STOKA NEMA NAZEV, PAK POKRACOVAT
                            If Not (dra(i).Item("nazev").GetType Is GetType(System.DBNull)) Then
                                ' Conditions and identifier values are added in pairs, so entry k
                                ' in each array refers to the same sewer. Unnamed sewers add
                                ' neither.
                                LsCondition.Add(String.Format("ENABLED=True and c_stoka='{0}'", dra(i).Item("nazev").ToString.Replace("'", "''")))
                                lsTableIdentifierValues.Add(dra(i).Item("nazev").ToString)
                            End If
                        Next
                        If LsCondition.Count > 0 Then
                            ' All named sewers go to OpenSpreadsheetReportTable in a single call,
                            ' and only when at least one was found.
                            sellaTiaObvebexMain.CommonData.OpenSpreadsheetReportTable(file, LsCondition.ToArray, lsTableIdentifierValues.ToArray)
                        End If

                        ' Shortening long profiles - end state informations offer
                        sellaTiaObvebexMain.sellaTiaService.EndProgress()
                        sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_tables_created"))

                    End If
                Else
                    If lstList.SelectedIndex > -1 Then
                        dra = sTableStoka.DataTable.Select(String.Format("OBJECTID={0}", _mObjectID(lstList.SelectedIndex).ToString))
                        If dra.Length > 0 Then
                            If Not (dra(0).Item("nazev").GetType Is GetType(System.DBNull)) Then
                                Dim LsCondition(), lsTableIdentifierValues() As String
                                ' ReDim to 0 makes one-element arrays, the same shape the
                                ' all-sewers branch builds for a single sewer.
                                ReDim LsCondition(0), lsTableIdentifierValues(0)
                                LsCondition(0) = String.Format("ENABLED=True and c_stoka='{0}'", dra(0).Item("nazev").ToString.Replace("'", "''"))
                                lsTableIdentifierValues(0) = dra(0).Item("nazev").ToString
                                sellaTiaObvebexMain.CommonData.OpenSpreadsheetReportTable(file, LsCondition, lsTableIdentifierValues)
                            End If
                        End If

                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a new feature table holding one merged line per listed sewer, made by joining the
    ''' vertexes of its ENABLED segments, and adds the table to the service.
    ''' </summary>
    Private Sub toolMap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolMap.Click
        Dim intSewersCount As Integer = lstList.Items.Count
        If intSewersCount > 0 Then
            If Not _mObjectID Is Nothing AndAlso _mObjectID.Length > 0 Then
                'CREATE CLASS OF FACTORY OBJECT
                Dim objFactory As sellaTia.TypeLib.IObjectFactory = sellaTiaObvebexMain.sellaTiaService.GetObjectFactory()

                ' If the table cannot be created, nothing else happens.
                Dim tableSewer As sellaTia.TypeLib.IFeatureTable = CreateSewerTable(objFactory)
                If Not tableSewer Is Nothing Then
                    sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_creating_sewer_pipeline_table"))
                    sellaTiaObvebexMain.sellaTiaService.StartProgress()

                    Dim lstOfSystemLayer As Generic.List(Of String) = unEdObvebexFindSelect.GetListOfLineSystemFeatureTableNames("kanal")
                    Dim graphicObject As sellaTia.TypeLib.IGraphicObject = Nothing
                    Dim graphicObjectStyle As sellaTia.TypeLib.IGraphicObjectStyle = Nothing
                    Dim feature As sellaTia.TypeLib.IFeature = Nothing
                    Dim sellaTiaPoints As New Generic.List(Of sellaTia.TypeLib.unEdPoint)

                    ' The loop runs over _mObjectID, so only the sewers currently listed are
                    ' drawn.
                    intSewersCount = _mObjectID.Length - 1
                    Dim percentage As Integer = 0
                    Dim dra() As DataRow
                    Dim lstUseks As Generic.List(Of sellaTia.TypeLib.IFeature)
                    Dim UseksCount As Integer = 0
                    For i As Integer = 0 To intSewersCount
                        percentage = CInt((100 * i) / (intSewersCount + 1))
                        sellaTiaObvebexMain.sellaTiaService.ProgressValue(percentage)

                        dra = sTableStoka.DataTable.Select(String.Format("OBJECTID={0}", _mObjectID(i)))
                        If dra.Length > 0 Then
                            If Not (dra(0).Item("nazev").GetType Is GetType(System.DBNull)) Then
                                'NAZEV V POLI C_STOKA
                                lstUseks = sellaTiaObvebexLongitudinalSection.GetLineFeaturesByQueryInTheRightOrder(lstOfSystemLayer, String.Format("ENABLED=True and c_stoka='{0}'", dra(0).Item("nazev").ToString.Replace("'", "''")))
                                ' A sewer with no ENABLED segments gets its own message and adds
                                ' no feature, and the loop goes on to the next sewer.
                                If Not lstUseks Is Nothing AndAlso lstUseks.Count > 0 Then
                                    'CREATE LIST OF LINES AND AUGMENT THEM
                                    lstUseks.Reverse()
                                    ' The point list is shared across sewers and emptied for each
                                    ' one.
                                    sellaTiaPoints.Clear()
                                    UseksCount = lstUseks.Count - 1

                                    'BETTER  IMPLEMENTATION OF GETTING THE UNEDPOINTS - BUT BE CAREFUL WITH ONE NODE POLYLINE
                                    For j As Integer = 0 To UseksCount
                                        ' The last vertex of every segment except the final one is
                                        ' removed, because it is expected to repeat the next
                                        ' segment's first vertex. For example, [A,B,C] then [C,D]
                                        ' gives A,B,C, then A,B after the removal, then A,B,C,D.
                                        sellaTiaPoints.AddRange(lstUseks(j).GraphicObject.Vertexes)
                                        If j <> UseksCount Then
                                            sellaTiaPoints.RemoveAt(sellaTiaPoints.Count - 1)
                                        End If

                                    Next


                                    ' The joined points become one UsekObjekt line with that
                                    ' type's default style.
                                    graphicObject = objFactory.GetNewGraphicObject(sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt, sellaTiaPoints)
                                    graphicObjectStyle = objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt)
                                    feature = objFactory.GetNewFeature(graphicObject)
                                    feature.Style = graphicObjectStyle

                                    tableSewer.FeatureAdd(feature)

                                    If Not feature Is Nothing Then
                                        ' The feature is read back as the table's last feature
                                        ' before its row is written. UNEDID, which
                                        ' CreateSewerTable captions as the name column, then
                                        ' receives the sewer name.
                                        feature = tableSewer.Features(tableSewer.Features.Count - 1)
                                        'UPDATE NAME OF STOKA
                                        feature.DataRow.Item("UNEDID") = dra(0).Item("nazev")
                                    End If
                                Else
                                    'NO SPECIFIC PIPELINE
                                    System.Windows.Forms.MessageBox.Show(String.Format(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_no_sewer_pipeline_in_line_tables"), dra(0).Item("nazev").ToString), _
                                                                         sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_error"), _
                                                                         MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                End If

                            End If
                        End If
                    Next

                    ' The table is handed to the service only if at least one sewer produced a
                    ' feature.
                    If tableSewer.RowCount > 0 Then
                        'NOVA TABULKA STOKA MUSI ZUSTAT PO ZKOUSCE V PAMETI - CHYBNE DISPLEJOVANI MAPY - ZRAZ
                        sellaTiaObvebexMain.sellaTiaService.AddTable(tableSewer)
                    End If

                    sellaTiaObvebexMain.sellaTiaService.EndProgress()
                    sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_sewer_pipeline_table_created"))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Toggles query mode. Leaving it relists the sewers; entering it blanks the text boxes for a
    ''' search pattern.
    ''' </summary>
    Private Sub toolQuery_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolQuery.Click
        Try

            ' When query mode ends, the list is rebuilt. SetQueryState(True) emptied _mQuery when
            ' query mode began, so this listing shows every ENABLED sewer.
            If _mIsQuery Then
                _mIsQuery = False

                ListAllFeatures()
            Else
                _mIsQuery = True
                ' Entering query mode blanks both boxes so txtName can take a pattern. The list
                ' keeps its current items until the query runs.
                Me.txtName.Text = ""
                Me.txtDescription.Text = ""
            End If
            SetQueryState(_mIsQuery)

        Catch errEx As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSewer:toolQuery_Click", errEx, "")
        End Try
    End Sub

    ''' <summary>
    ''' Turns the text in txtName into a filter on nazev, lists the matching sewers and leaves query
    ''' mode.
    ''' </summary>
    Private Sub toolRunQuery_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolRunQuery.Click
        Try


            'NASTAVIM DOTAZ
            _mQuery = ""

            'OPERÁTORY = > <
            Dim opArray() As String = {"=", ">", "<"}

            'POKUD JE TXTNAZEV
            If txtName.Text.Length > 0 Then
                If _mQuery.Length > 0 Then
                    _mQuery &= " and "
                End If
                ' The name text is used untrimmed as a DataTable LIKE pattern with its quotes
                ' doubled, so * and % act as wildcards. Typing ab* gives nazev like 'ab*'.
                _mQuery &= String.Format("nazev like '{0}'", txtName.Text.Replace("'", "''"))
            End If
            ' txtName is cleared before listing, but ListAllFeatures selects the first match,
            ' which fills txtName again. SetQueryState(False) then clears _mQuery, so the filtered
            ' list and _mObjectID stay until the next listing, for example after a new or deleted
            ' sewer.
            txtName.Text = ""
            'PROVEDU DOTAZ
            ListAllFeatures()
            'CLEAR AND SET QUERY STATE FALSE
            SetQueryState(False)
        Catch errEx As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSewer:toolRunQuery_Click", errEx, "")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the list box and _mObjectID from the ENABLED c_stoka rows that match _mQuery, then
    ''' selects the first item.
    ''' </summary>
    Private Sub ListAllFeatures()
        Try

            'CLEARALL
            lstList.Items.Clear()
            'DEFAULT CONDITION
            Dim strCondition As String = "ENABLED=True"
            'DOTAZ

            If _mQuery.Length > 0 Then
                ' The query is joined to ENABLED=True with and, so a search never lists disabled
                ' sewers. For example: ENABLED=True and nazev like 'ab*'.
                strCondition &= " and " & _mQuery
            End If
            ' Rows come sorted by nazev, which sets the order of both the list and _mObjectID.
            Dim dra() As DataRow = sellaTiaObvebexMain.sellaTiaService.Table("c_stoka").DataTable.Select(strCondition, "nazev asc")
            Dim intPipelinesCount As Integer = dra.Length

            'dra je pole stok
            'POKUD JE POCET STOK EXISTUJICI V TABULCE VETSI NEZ NULA, PAK VYPISI JE A POTOM URCI PRVNI STOKU JAKO AKTIVNI 
            If intPipelinesCount > 0 Then
                intPipelinesCount -= 1
                ' ReDim to the last index gives exactly one slot per row; for example, 3 rows make
                ' indexes 0 to 2.
                ReDim _mObjectID(intPipelinesCount)
                ' After the list is filled, setting SelectedIndex to 0 raises
                ' SelectedIndexChanged, which loads that sewer into the text boxes.
                With lstList.Items
                    For i As Integer = 0 To intPipelinesCount
                        ' OBJECTID is stored at the same index as the item's text, and the
                        ' handlers rely on this to get from a list index back to a row.
                        _mObjectID(i) = dra(i).Item("OBJECTID").ToString
                        .Add(GetSewerString(dra(i)))

                    Next
                End With
                'MADE VISIBLE SELECTION
                lstList.SelectedIndex = 0
            Else
                'clear a tu pole _mObjectID dim
                ReDim _mObjectID(-1)
            End If

        Catch errEx As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSewer:ListAllFeatures", errEx, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds an empty edge feature table for the sewer map, styled as UsekObjekt, with its UNEDID
    ''' column captioned with the translated name text and the table named with the translated sewer
    ''' pipelines text.
    ''' </summary>
    Private Function CreateSewerTable(ByVal objFactory As sellaTia.TypeLib.IObjectFactory) As sellaTia.TypeLib.IFeatureTable
        Dim tableSewer As sellaTia.TypeLib.IFeatureTable = Nothing

        Try

            ' If this factory call throws, the error is logged and Nothing is returned. A failure
            ' on a later line returns the table as far as it was set up.
            tableSewer = objFactory.GetNewFeatureTable(sellaTia.TypeLib.enumFeatureType.Edge, True)
            Dim tableTypeLibrary As sellaTia.TypeLib.IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt)
            tableSewer.DefaultStyle = tableTypeLibrary

            tableSewer.DataTable.Columns("UNEDID").Caption = sellaTiaObvebexMain.UpdateLanguageOfTextItem("name")
            tableSewer.Name = sellaTiaObvebexMain.UpdateLanguageOfTextItem("sewer_pipelines")
            tableSewer.DataSourceName = String.Empty
            tableSewer.DataSourceType = sellaTia.TypeLib.enumDataSourceType.unEd
        Catch errEx As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSewer:CreateSewerTable", errEx, "")
        End Try


        Return tableSewer
    End Function

    ''' <summary>
    ''' Builds the list text for a row. With OBJECTID 17, nazev A1 and popis Main it gives "A1
    ''' (Main)"; without a nazev, "ID: 17 (Main)"; with neither field, "ID: 17".
    ''' </summary>
    Private Function GetSewerString(ByVal r As DataRow) As String
        Try

            Dim strSewerName As String = String.Format("ID: {0}", r("OBJECTID").ToString)
            If Not (r("nazev").GetType Is GetType(System.DBNull)) Then
                strSewerName = r("nazev").ToString
            End If
            If Not (r("popis").GetType Is GetType(System.DBNull)) Then
                strSewerName &= String.Format(" ({0})", r("popis").ToString)
            End If
            Return strSewerName
        Catch errEx As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSewer:GetSewerString", errEx, "")
        End Try

        ' Reached only after an exception, giving an empty item text.
        Return String.Empty
    End Function

    ''' <summary>
    ''' Writes the new sewer name through SetPipeSewerName on every segment, enabled or not, that
    ''' carries the old name in c_stoka. Errors are logged, not raised, so btnSave_Click goes on to
    ''' update the list item.
    ''' </summary>
    Private Sub RenameSewerAttributeInLineTables(strExistingName As String, strNewName As String)
        Try

            Dim lstUseks As Generic.List(Of sellaTia.TypeLib.IFeature) = sellaTiaObvebexLongitudinalSection.GetLineFeaturesByQueryInTheRightOrder(unEdObvebexFindSelect.GetListOfLineSystemFeatureTableNames("kanal"), String.Format("c_stoka='{0}'", strExistingName.Replace("'", "''")))
            ' 1.2.2013 - only if atrribut has to be changed
            If Not (lstUseks Is Nothing) AndAlso lstUseks.Count > 0 Then
                For i As Integer = 0 To lstUseks.Count - 1
                    sellaTiaObvebexAttributes.SetPipeSewerName(lstUseks(i), strNewName)
                Next
            End If

        Catch errEx As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSewer:RenameSewerAttributeInLineTables", errEx, "")
        End Try
    End Sub

    ''' <summary>
    ''' Sets an empty sewer name through SetPipeSewerName on every segment, enabled or not, whose
    ''' c_stoka equals the given name. Errors are logged, not raised.
    ''' </summary>
    Private Sub ClearSewerAttributeInLineTables(strName As String)
        Try

            Dim lstUseks As Generic.List(Of sellaTia.TypeLib.IFeature) = sellaTiaObvebexLongitudinalSection.GetLineFeaturesByQueryInTheRightOrder(unEdObvebexFindSelect.GetListOfLineSystemFeatureTableNames("kanal"), String.Format("c_stoka='{0}'", strName.Replace("'", "''")))
            ' 1.2.2013 - only if atrribut has to be changed
            If Not (lstUseks Is Nothing) AndAlso lstUseks.Count > 0 Then
                For i As Integer = 0 To lstUseks.Count - 1
                    sellaTiaObvebexAttributes.SetPipeSewerName(lstUseks(i), String.Empty)
                Next
            End If

        Catch errEx As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexSewer:ClearSewerAttributeInLineTables", errEx, "")
        End Try
    End Sub

    ''' <summary>
    ''' Switches the form between normal mode and query mode, and empties _mQuery every time, which
    ''' is why Load calls it before the first listing. In query mode the run button is shown, the
    ''' description box is disabled and the tlpDialogue panel is hidden.
    ''' </summary>
    Private Sub SetQueryState(boolQuery As Boolean)
        'CLEARALL QUERY
        _mQuery = ""
        'SET QUERY AS BOOL VALUE
        _mIsQuery = boolQuery
        toolQuery.Checked = _mIsQuery
        toolRunQuery.Visible = _mIsQuery
        'SHOW AND HIDE SPECIFIC BUTTONS
        Me.txtDescription.Enabled = Not _mIsQuery
        Me.tlpDialogue.Visible = Not _mIsQuery
    End Sub

    ''' <summary>
    ''' Exports long sections as DXF files into a chosen folder, for the selected sewer or for every
    ''' listed one, and cuts a sewer into numbered parts when this is requested.
    ''' </summary>
    Private Sub RunFunctionOfDXFExport(DXFFormatFileName As String, _
                                       CutLongSectionIntoParts As Boolean, _
                                       MaxLengthOfLongSectionPart As Integer, _
                                       GetTerrainBreaks As Boolean)
        ' Shortening long profiles - the whole function of this button
        ' Check if there is at least one pipe in the list
        Dim intNumOfSewers As Integer = lstList.Items.Count
        If intNumOfSewers > 0 Then
            If Not _mObjectID Is Nothing AndAlso _mObjectID.Length > 0 Then
                ' One long profile object, built from DXFFormatFileName, is reused for every
                ' export. CreateLonSectionAndExportToDXF clears its data before each use.
                Dim sellaTiaLP As New sellaTia.LongProfile.sellaTiaLongProfile(DXFFormatFileName)
                Dim ListOfLayers As Generic.List(Of String) = unEdObvebexFindSelect.GetListOfLineSystemFeatureTableNames("kanal")
                Dim dra() As DataRow = Nothing
                Dim lstUseks As Generic.List(Of sellaTia.TypeLib.IFeature) = Nothing
                Dim SelectedDirectory As String = sellaTiaObvebexMain.ShowFolderBrowserDialog(sellaTiaObvebexMain.UpdateLanguageOfTextItem("save_long_profile_select_directory"))
                Dim ExportedFile As String = String.Empty
                Dim LengthOfOneLongSection As Double = 0.0

                If System.Windows.Forms.MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_run_function_for_selected_sewer_pipeline"), _
                                                        sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_attention"), _
                                                        MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                    Dim Percentage As Integer = 1
                    intNumOfSewers = _mObjectID.Length - 1
                    ' Sewers without a name or without ENABLED segments are skipped silently, and
                    ' at the end only the folder is reported, not each file.
                    For i As Integer = 0 To intNumOfSewers
                        Percentage = CInt(100 * i / (intNumOfSewers + 1))
                        sellaTiaObvebexMain.sellaTiaService.ProgressValue(Percentage)

                        ' GET THE DATA ROW FROM THE c_stoka TABLE
                        dra = sTableStoka.DataTable.Select(String.Format("OBJECTID={0}", _mObjectID(i).ToString))
                        If dra.Length > 0 Then
                            If Not (dra(0).Item("nazev").GetType Is GetType(System.DBNull)) Then
                                lstUseks = sellaTiaObvebexLongitudinalSection.GetLineFeaturesByQueryInTheRightOrder(ListOfLayers, String.Format("ENABLED=True and c_stoka='{0}'", dra(0).Item("nazev").ToString.Replace("'", "''")))
                                ' A sewer is exported whole when cutting is off, when the part
                                ' limit is 50 or less, or when the limit already covers its
                                ' length. With limit 100, a 250-long sewer is cut and a 90-long
                                ' one is not.
                                If (Not (lstUseks Is Nothing) AndAlso lstUseks.Count > 0) Then
                                    ' GET THE LENGTH OF LONG SECTION TO SAVE IT TO THE DXF FILE
                                    LengthOfOneLongSection = GetLengthOfLongSection(lstUseks)
                                    ' EXPORT ONE OR MORE LONG SECTIONS TO THE FILE
                                    If Not CutLongSectionIntoParts OrElse MaxLengthOfLongSectionPart <= 50 OrElse MaxLengthOfLongSectionPart >= LengthOfOneLongSection Then
                                        ExportedFile = CreateLonSectionAndExportToDXF(sellaTiaLP, lstUseks, SelectedDirectory, dra(0).Item("nazev").ToString, GetTerrainBreaks)
                                    Else
                                        ExportedFile = CutAndCreateLonSectionAndExportToDXF(sellaTiaLP, lstUseks, SelectedDirectory, dra(0).Item("nazev").ToString, MaxLengthOfLongSectionPart, GetTerrainBreaks)
                                    End If
                                End If
                            End If
                        End If
                    Next
                    'PRINT MESSAGE BOX
                    System.Windows.Forms.MessageBox.Show(String.Format("{0}:{1}{2}", toolDXF.Text, Chr(13) + Chr(10), SelectedDirectory), _
                                                         toolDXF.ToolTipText, _
                                                         MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    If lstList.SelectedIndex > -1 Then
                        ' GET THE DATA ROW FROM THE c_stoka TABLE
                        dra = sTableStoka.DataTable.Select(String.Format("OBJECTID={0}", _mObjectID(lstList.SelectedIndex).ToString))
                        If dra.Length > 0 Then
                            If Not (dra(0).Item("nazev").GetType Is GetType(System.DBNull)) Then
                                lstUseks = sellaTiaObvebexLongitudinalSection.GetLineFeaturesByQueryInTheRightOrder(ListOfLayers, String.Format("ENABLED=True and c_stoka='{0}'", dra(0).Item("nazev").ToString.Replace("'", "''")))
                                If (Not (lstUseks Is Nothing) AndAlso lstUseks.Count > 0) Then
                                    ' GET THE LENGTH OF LONG SECTION TO SAVE IT TO THE DXF FILE
                                    LengthOfOneLongSection = GetLengthOfLongSection(lstUseks)
                                    ' EXPORT ONE OR MORE LONG SECTIONS TO THE FILE
                                    If Not CutLongSectionIntoParts OrElse MaxLengthOfLongSectionPart <= 50 OrElse MaxLengthOfLongSectionPart >= LengthOfOneLongSection Then
                                        ExportedFile = CreateLonSectionAndExportToDXF(sellaTiaLP, lstUseks, SelectedDirectory, dra(0).Item("nazev").ToString, GetTerrainBreaks)
                                    Else
                                        ExportedFile = CutAndCreateLonSectionAndExportToDXF(sellaTiaLP, lstUseks, SelectedDirectory, dra(0).Item("nazev").ToString, MaxLengthOfLongSectionPart, GetTerrainBreaks)
                                    End If
                                    ' PRINT THE NO ERROR MESSAGE BOX
                                    If ExportedFile.Length > 0 Then
                                        ' Only a non-empty file path is reported. When the sewer
                                        ' was cut, the path is that of the last part.
                                        System.Windows.Forms.MessageBox.Show(String.Format("{0}:{1}{2}", toolDXF.Text, Chr(13) + Chr(10), ExportedFile), _
                                                                             toolDXF.ToolTipText, _
                                                                             MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    End If

                                Else
                                    System.Windows.Forms.MessageBox.Show(String.Format(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_no_sewer_pipeline_in_table"), dra(0).Item("nazev").ToString, "k_usek"), _
                                                                         sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_error"), _
                                                                         MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                End If
                            End If
                        End If
                    End If

                    ' pokud uzivatel cancel export, exportedFile.Length = 0 a neukaze se messagebox.Show
                End If
                sellaTiaLP = Nothing
            End If

        End If
    End Sub

    ''' <summary>
    ''' Splits an ordered segment list into parts that are no longer than
    ''' MaxLengthOfLongSectionPart, except where a single segment is longer. Each part is exported
    ''' as Name_1, Name_2 and so on, and the last file written is returned.
    ''' </summary>
    Private Function CutAndCreateLonSectionAndExportToDXF(ByRef sellaTiaLP As sellaTia.LongProfile.sellaTiaLongProfile, _
                                                                      ListOfUsek As Generic.List(Of sellaTia.TypeLib.IFeature), _
                                                                      SelectedDirectory As String, _
                                                                      LongSectionName As String, _
                                                                      MaxLengthOfLongSectionPart As Integer, _
                                                                      GetTerrainBreaks As Boolean) As String
        ' For an empty list the loop never runs, nothing is exported and an empty string is
        ' returned.
        Dim LastLineIndex As Integer = ListOfUsek.Count - 1
        Dim PartNumber As Integer = 1
        Dim LengthOfCutLongSection As Double = 0.0
        Dim LengthOfLinePart As Double = 0.0
        ' Stationing is the distance from the start of the sewer to the start of the current part.
        ' It is passed to each export so that each part's stationing continues from the previous
        ' part.
        Dim Stationing As Single = 0.0
        Dim ExportedFile As String = String.Empty

        ' ITERATE OVER THE LIST OF USEKS TO FIND AND EXPORT SECTIONS
        Dim PartOfThePipeline As New Generic.List(Of sellaTia.TypeLib.IFeature)
        For i As Integer = 0 To LastLineIndex
            LengthOfLinePart = sellaTiaObvebexMath.LengthOfPolyline(ListOfUsek(i).GraphicObject.Vertexes)
            ' Parts are filled greedily with whole segments. Example with limit 100 and segments
            ' 40, 50, 30, 70: 40+50=90 fits, and adding 30 gives 120, so part 1 (90) is exported
            ' and part 2 starts with the 30 segment. Then 30+70=100 is not more than 100, so it
            ' stays in part 2. A first segment longer than the limit starts part 1 on its own.
            If PartOfThePipeline.Count > 0 AndAlso (LengthOfCutLongSection + LengthOfLinePart > MaxLengthOfLongSectionPart) Then
                'EXPORT LONG SECTION SEQUENCY
                ExportedFile = CreateLonSectionAndExportToDXF(sellaTiaLP, _
                                                              PartOfThePipeline, _
                                                              SelectedDirectory, _
                                                              String.Format("{0}_{1}", LongSectionName, PartNumber), _
                                                              GetTerrainBreaks, _
                                                              Stationing)
                ' INITIALIZE THE NEXT FRAGMENT PART CREATION
                PartOfThePipeline.Clear()
                PartOfThePipeline.Add(ListOfUsek(i))
                ' In the example above, part 2 starts at stationing 90, the length of part 1. The
                ' length is added before LengthOfCutLongSection is reset to the segment that opens
                ' the new part.
                Stationing += CSng(LengthOfCutLongSection)
                LengthOfCutLongSection = LengthOfLinePart
                PartNumber += 1
            Else
                PartOfThePipeline.Add(ListOfUsek(i))
                LengthOfCutLongSection += LengthOfLinePart
            End If
        Next

        ' EXPORT THE REST OF THE SECTION TO THE DXF FILE 
        If PartOfThePipeline.Count > 0 Then
            ' Inside the loop a part is exported only when the next segment would overflow it. For
            ' a non-empty list the last part is therefore always left over and written here.
            ExportedFile = CreateLonSectionAndExportToDXF(sellaTiaLP, _
                                                          PartOfThePipeline, _
                                                          SelectedDirectory, _
                                                          String.Format("{0}_{1}", LongSectionName, PartNumber), _
                                                          GetTerrainBreaks, _
                                                          Stationing)

        End If
        CutAndCreateLonSectionAndExportToDXF = ExportedFile
    End Function

    ''' <summary>
    ''' Loads the given segments into the reused long profile, with a stationing offset and optional
    ''' terrain breaks, sets its caption and writes it to SelectedDirectory\LongSectionName.dxf,
    ''' returning that path.
    ''' </summary>
    Private Function CreateLonSectionAndExportToDXF(ByRef sellaTiaLP As sellaTia.LongProfile.sellaTiaLongProfile, _
                                                    ListOfUsek As Generic.List(Of sellaTia.TypeLib.IFeature), _
                                                    SelectedDirectory As String, _
                                                    LongSectionName As String, _
                                                    GetTerrainBreaks As Boolean, _
                                                    Optional Stationing As Single = 0.0) As String
        ' VYMAZANI MAT. STAVU A TABULEK
        sellaTiaLP.ClearNodesAndLinksData()
        ' DATOVA STRUKTURA V PODELNEM PROFILU POMOCI METODY 
        sellaTiaObvebexLongitudinalSection.LongSectDataTransferProcedure(sellaTiaLP, ListOfUsek, False, Stationing)
        ' Terrain breaks are added only on request, after the segment data is in place.
        If GetTerrainBreaks Then sellaTiaObvebexLongitudinalSection.FindAndInsertTerrainBreakes(sellaTiaLP, ListOfUsek)
        sellaTiaLP.RedrawCanvas(Me.ClientRectangle)
        ' LongProfTitle is a format string whose {0} receives the section name, for example Name_2
        ' for a cut part.
        sellaTiaLP.SetLongitudinalSectionCaption(String.Format(sellaTiaObvebexMain.LongProfTitle, LongSectionName))

        ' EXPORT TO DXF FORMAT
        Dim FileName As String = System.IO.Path.Combine(SelectedDirectory, LongSectionName) + ".dxf"
        If (FileName.Length > 0) Then
            ' A file with the same name is deleted first, so a repeated export replaces the old
            ' file.
            If (My.Computer.FileSystem.FileExists(FileName)) Then My.Computer.FileSystem.DeleteFile(FileName)
            sellaTiaLP.DXFToFile(FileName)
            CreateLonSectionAndExportToDXF = FileName
        Else
            CreateLonSectionAndExportToDXF = String.Empty
        End If
    End Function

    ''' <summary>
    ''' Sums the polyline lengths of all segments. An empty list gives 0, so with cutting on and a
    ''' limit above 50 such a sewer would be exported whole.
    ''' </summary>
    Private Function GetLengthOfLongSection(ListOfUsek As Generic.List(Of sellaTia.TypeLib.IFeature)) As Double
        Dim TotalLength As Double = 0.0
        For i As Integer = 0 To ListOfUsek.Count - 1
            TotalLength += sellaTiaObvebexMath.LengthOfPolyline(ListOfUsek(i).GraphicObject.Vertexes)
        Next

        GetLengthOfLongSection = TotalLength
    End Function


End Class
