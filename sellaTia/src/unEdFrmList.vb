' Lets the user pick one name from a list box that one of the ListAll... or ListReferencedList
' methods fills from project-wide collections, files or a caller's list. Each fill resets the
' selection mode, clears the box and usually selects the first item. Most fills also copy the
' names into full_list_data so that txtFilter can narrow the box and restore it. The caller then
' reads the selection after OK, which hides the form instead of closing it. Each item is drawn by
' lstList_DrawItem as a striped row with a dot marking the selected item.
Imports sellaTia.TypeLib

Friend Class unEdFrmList

    Private hlp As HelpProvider


    'seznam datových vrstev celého projektu
    Private full_list_data As List(Of String) = Nothing

    'promenna ukazujici, co bylo pri plneni ListBoxu stavano za data 
    Private what_to_show As Integer = 0

    ''' <summary>
    ''' Filled only by ListAllLanguageFiles, with the full path of each accepted language file, in
    ''' the same order as the list items, so a selected index maps straight to a path.
    ''' </summary>
    Public string_list As List(Of String)


    ''' <summary>
    ''' InitializeComponent must run first, because the help and language setup below work on the
    ''' controls it creates.
    ''' </summary>
    Public Sub New()

        ' Tento volání je nutné pro návrháře.
        InitializeComponent()

        'inicializace HelpProvideru
        SetHelpNavigatorAttributes(hlp, Me)

        ' Translates the form's texts into the current language after the controls exist.
        UpdateLanguageOfForm(Me, True)

    End Sub

    Private Sub unEdFrmList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Sets the result before hiding, so the code that showed the form sees OK and can still read
    ''' lstList from the hidden form.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Unlike OK, cancel closes the form, and the caller sees Cancel as the result.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Draws each row itself: a 1-pixel inset stripe, text centred vertically with an ellipsis when
    ''' too long, the focus frame, and a small dot at the left edge for selected rows.
    ''' </summary>
    Private Sub lstList_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstList.DrawItem
        Dim draw_rect As RectangleF
        ' An index of -1 comes with an empty list, and there is no item to draw.
        If e.Index < 0 Then Exit Sub
        Try
            e.DrawBackground()
            draw_rect = e.Bounds
            ' Shrinking by one pixel on every side leaves a thin line of the normal background
            ' between stripes.
            draw_rect.Inflate(-1, -1)
            ' The Integer is read as a Boolean, so odd indexes give White and even ones LightGray;
            ' index 0 is grey, 1 white, 2 grey.
            If e.Index Mod 2 Then
                e.Graphics.FillRectangle(Brushes.White, draw_rect)
            Else
                e.Graphics.FillRectangle(Brushes.LightGray, draw_rect)
            End If
            Dim draw_text As String = lstList.Items.Item(e.Index).ToString
            Dim draw_text_height As SizeF
            'SOUŘADNICE: nemusí začínat vždy od Top, ale je třeba posunout o top subitemu
            '(krajní souřadnice k celému ListBoxu)
            Dim draw_top_pos As Single = (e.Bounds.Top + e.Bounds.Bottom) / 2
            ' Worked example: bounds from Top 20 to Bottom 36 give a midline of 28; a text height
            ' of 14 gives a text box from 21 to 35. The left edge starts 10 pixels in, leaving
            ' room for the selection dot.
            If draw_text.Length > 0 Then
                draw_text_height = e.Graphics.MeasureString(draw_text, Font)
                draw_rect = RectangleF.FromLTRB(e.Bounds.Left + 10, draw_top_pos - draw_text_height.Height / 2,
                                                e.Bounds.Right - 5, draw_top_pos + draw_text_height.Height / 2)
                ' Only the row at the top of the visible area loses another 20 pixels of text
                ' width.
                If e.Index = lstList.TopIndex Then
                    draw_rect.Width -= 20
                End If
                Dim draw_format As StringFormat
                draw_format = New StringFormat
                ' Text that does not fit the box is cut and ends with an ellipsis instead of
                ' overflowing the row.
                draw_format.Trimming = StringTrimming.EllipsisCharacter
                e.Graphics.DrawString(draw_text, Font, Brushes.Black, draw_rect, draw_format)
                draw_format.Dispose()
            End If
            If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then
                e.DrawFocusRectangle()
            End If
            ' The 4x4 dot spans Left+4 to Left+8 and is centred on the same midline as the text;
            ' filling and then outlining gives it a solid edge.
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                e.Graphics.FillEllipse(Brushes.DarkBlue, e.Bounds.Left + 4, draw_top_pos - 2, 4, 4)
                e.Graphics.DrawEllipse(Pens.DarkBlue, e.Bounds.Left + 4, draw_top_pos - 2, 4, 4)
            End If
        Catch err As Exception
            ' Drawing errors are logged and swallowed, so one bad item does not stop the list from
            ' painting.
            GlobalWriteError("unEdFrmList:lstList_DrawItem", err, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Narrows lstList to the entries of full_list_data that match the typed text with the VB Like
    ''' operator. So "Road*" keeps every name starting with Road, and text without wildcards keeps
    ''' only exact matches.
    ''' </summary>
    Private Sub txtFilter_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFilter.TextChanged
        Dim search_phrase As String = txtFilter.Text.Trim
        ' An empty or all-space phrase shows the full list again.
        If search_phrase.Length > 0 Then
            ' With a non-empty full list the box is rebuilt; with an empty list it is left
            ' untouched.
            If full_list_data.Count > 0 Then
                With lstList.Items
                    .Clear()
                    Try
                        ' The query is lazy: Count and each indexed read below run the Like test
                        ' over full_list_data again.
                        Dim results = full_list_data.Where(Function(s) s Like search_phrase).Select(Function(s) s)
                        If results.Count > 0 Then
                            For i = 0 To results.Count - 1
                                .Add(results(i))
                            Next
                        End If
                    Catch ex As ArgumentException
                        ' An incomplete pattern (e.g. an unclosed bracket) matches nothing.
                    End Try
                End With
            End If
        ElseIf full_list_data IsNot Nothing Then
            ' Restores every stored entry in its original order, undoing any earlier narrowing.
            With lstList.Items
                .Clear()
                For i = 0 To full_list_data.Count - 1
                    .Add(full_list_data(i))
                Next
            End With
        End If
    End Sub

    ''' <summary>
    ''' naplni listbox vsemi daty, ktere zadane a obsazene v projektu jako datove sady
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ListAllDataSets()
        Try
            ' Data sets are listed by description, and the list index equals the index in
            ' objDataSets. full_list_data is not replaced here, and the filter is hidden so it
            ' cannot be used.
            lstList.SelectionMode = SelectionMode.One
            lstList.Items.Clear()
            ' The filter box is only ever hidden in this class, never shown again, so after a fill
            ' that hides it, it stays hidden for later fills on the same form.
            txtFilter.Visible = False
            If objDataSets.Count > 0 Then
                With lstList.Items
                    For i = 0 To objDataSets.Count - 1
                        .Add(objDataSets(i).description)
                    Next
                End With
                If lstList.Items.Count > 0 Then
                    lstList.SelectedIndex = 0
                End If
            End If
        Catch er As Exception
            GlobalWriteError("unEdFrmList:ListAllDataSets", er, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' napleni listbox vsemi tabulkami, ktere jsou zadane a obsazene v projektu
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ListAllTables()
        Try
            lstList.SelectionMode = SelectionMode.One
            lstList.Items.Clear()

            ' A new list per fill keeps names from an earlier fill out of the filter results.
            full_list_data = New List(Of String)

            If objTables.Count > 0 Then
                With lstList.Items
                    ' Each table key goes both to the box and to full_list_data, so the two hold
                    ' the same entries in the same order until the user filters.
                    For Each objTable In objTables
                        full_list_data.Add(objTable.Key)
                        .Add(objTable.Key)
                    Next
                End With
                If lstList.Items.Count > 0 Then
                    lstList.SelectedIndex = 0
                End If
            End If
        Catch er As Exception
            GlobalWriteError("unEdFrmList:ListAllTables", er, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' naplni listbox vsemi tabulkami, ktere jsou zadane a obsazene v projektu
    ''' </summary>
    ''' <param name="booIncludePoints">urcuje, zda se maji tabulky bodu vypisovat nebo ne</param>
    ''' <remarks></remarks>
    Public Sub ListAllFeatureTables(Optional ByVal booIncludePoints As Boolean = False)
        Try
            lstList.SelectionMode = SelectionMode.One
            lstList.Items.Clear()
            ' data and full_list_data are the same list object, so adding to data also fills the
            ' filter source.
            Dim data As New List(Of String)
            full_list_data = data
            If objTables.Count > 0 Then
                With lstList.Items
                    For Each objTable In objTables
                        ' Edge and Region tables are always listed; Point tables are added only
                        ' when booIncludePoints is True, and every other feature type is left out.
                        If booIncludePoints Then
                            If objTable.Value.FeatureType = enumFeatureType.Point Or _
                                objTable.Value.FeatureType = enumFeatureType.Edge Or objTable.Value.FeatureType = enumFeatureType.Region Then
                                data.Add(objTable.Key)
                                .Add(objTable.Key)
                            End If
                        Else
                            If objTable.Value.FeatureType = enumFeatureType.Edge Or objTable.Value.FeatureType = enumFeatureType.Region Then
                                data.Add(objTable.Key)
                                .Add(objTable.Key)
                            End If
                        End If
                    Next
                End With
                If lstList.Items.Count > 0 Then
                    lstList.SelectedIndex = 0
                End If
            End If
        Catch er As Exception
            GlobalWriteError("unEdFrmList:ListAllFeatureTables", er, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' naplni listbox vsemi systemovymi tabulkami, ktere jsou zadane a obsazene v projektu
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ListAllSystemFeatureTables()
        Try
            lstList.SelectionMode = SelectionMode.One
            lstList.Items.Clear()
            Dim data As New List(Of String)
            full_list_data = data
            If objTables.Count > 0 Then
                With lstList.Items
                    For Each objTable In objTables
                        ' Which tables count as system tables is decided by IsSystemFeatureTable
                        ' on the table key alone.
                        If IsSystemFeatureTable(objTable.Key) Then
                            data.Add(objTable.Key)
                            .Add(objTable.Key)
                        End If
                    Next
                End With
                If lstList.Items.Count > 0 Then
                    lstList.SelectedIndex = 0
                End If
            End If
        Catch er As Exception
            GlobalWriteError("unEdFrmList:ListAllSystemFeatureTables", er, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' naplni listbox vsemi tabulkami bodů, ktere jsou zadane a obsazene v projektu
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ListAllPointTables()
        Try
            lstList.SelectionMode = SelectionMode.One
            lstList.Items.Clear()
            Dim data As New List(Of String)
            full_list_data = data
            If objTables.Count > 0 Then
                With lstList.Items
                    For Each objTable In objTables
                        ' Only tables whose feature type is Point are listed.
                        If objTable.Value.FeatureType = enumFeatureType.Point Then
                            data.Add(objTable.Key)
                            .Add(objTable.Key)
                        End If
                    Next
                End With
                If lstList.Items.Count > 0 Then
                    lstList.SelectedIndex = 0
                End If
            End If
        Catch er As Exception
            GlobalWriteError("unEdFrmList:ListAllPointTables", er, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' naplni listbox vsemi tabulkami bodu s prostorovou intepretací tabulky, ktere jsou zadane a obsazene v projektu
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ListAllAnnotationTables()
        Try
            lstList.SelectionMode = SelectionMode.One
            lstList.Items.Clear()
            Dim data As New List(Of String)
            full_list_data = data
            If objTables.Count > 0 Then
                With lstList.Items
                    For Each objTable In objTables
                        ' Only tables whose feature type is enumText are listed.
                        If objTable.Value.FeatureType = enumFeatureType.enumText Then
                            data.Add(objTable.Key)
                            .Add(objTable.Key)
                        End If
                    Next
                End With
                If lstList.Items.Count > 0 Then
                    lstList.SelectedIndex = 0
                End If
            End If
        Catch er As Exception
            GlobalWriteError("unEdFrmList:ListAllAnnotationTables", er, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' naplni listbox vsemi daty, ktere zadane a obsazene v projektu
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ListAllFields(strTable As String, Optional data_type As Type = Nothing)
        Try
            lstList.SelectionMode = SelectionMode.One
            lstList.Items.Clear()

            Dim data As New List(Of String)
            full_list_data = data
            ' An unknown table name leaves both the box and full_list_data empty without raising
            ' an error.
            If objTables.ContainsKey(strTable) Then
                Dim objColumns = objTables(strTable).DataTable.Columns
                If objColumns.Count > 0 Then
                    With lstList.Items
                        For i = 0 To objColumns.Count - 1
                            Dim filter As Boolean = True
                            ' With no type given, every column is listed except byte-array ones.
                            ' With a type given, only columns whose DataType is exactly that Type
                            ' object are listed, so asking for Integer shows Int32 columns but not
                            ' Int64 ones.
                            If data_type Is Nothing Then
                                If objColumns(i).DataType.FullName = "System.Byte[]" Then                     '"System.Byte[]" je pro geometrie grafickych prvku
                                    filter = False
                                End If
                            Else
                                If Not objColumns(i).DataType Is data_type Then
                                    filter = False
                                End If
                            End If
                            If filter Then
                                data.Add(objColumns(i).ColumnName)
                                .Add(objColumns(i).ColumnName)
                            End If
                        Next
                    End With
                    If lstList.Items.Count > 0 Then
                        lstList.SelectedIndex = 0
                    End If
                End If
            End If
        Catch er As Exception
            GlobalWriteError("unEdFrmList:ListAllFields", er, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' naplni listbox vsemi daty, ktere zadane a obsazene v projektu
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ListAllPlans()
        Try
            lstList.SelectionMode = SelectionMode.One
            lstList.Items.Clear()
            Dim data As New List(Of String)
            full_list_data = data
            If objPlans.Count > 0 Then
                With lstList.Items
                    ' Lists the keys of objPlans in the collection's enumeration order.
                    For Each plan In objPlans
                        data.Add(plan.Key)
                        .Add(plan.Key)
                    Next
                End With
                If lstList.Items.Count > 0 Then
                    lstList.SelectedIndex = 0
                End If
            End If
        Catch er As Exception
            GlobalWriteError("unEdFrmList:ListAllPlans", er, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' naplni listbox vsemi temtatickyzmi mapami v projektu
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ListAllThematicMaps()
        Try
            lstList.SelectionMode = SelectionMode.One
            lstList.Items.Clear()
            Dim data As New List(Of String)
            full_list_data = data
            If objThematicMaps.Count > 0 Then
                With lstList.Items
                    For i = 0 To objThematicMaps.Count - 1
                        ' Each entry is the name followed by its source table in brackets, for
                        ' example "Density (Parcels)". Because of this combined text, mapping a
                        ' selection back to a map needs the index, not the text.
                        data.Add(String.Format("{0} ({1})", objThematicMaps(i).name, objThematicMaps(i).src_table))
                        .Add(String.Format("{0} ({1})", objThematicMaps(i).name, objThematicMaps(i).src_table))
                    Next
                End With
                If lstList.Items.Count > 0 Then
                    lstList.SelectedIndex = 0
                End If
            End If
        Catch er As Exception
            GlobalWriteError("unEdFrmList:ListAllPlans", er, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' naplí listbox typy grafických prvků
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ListAllFeatureTypes()
        ' Five fixed, translated entries in a set order, so a selected index of 0 to 4 stands for
        ' the same choice whatever the language is.
        Try
            lstList.SelectionMode = SelectionMode.One
            lstList.Items.Clear()
            ' Entries are fixed, so there is nothing to filter, and full_list_data keeps whatever
            ' an earlier fill left there.
            txtFilter.Visible = False
            With lstList.Items
                .Add(UpdateLanguageOfItem("unEdFrmList.feature_type_non"))
                .Add(UpdateLanguageOfItem("unEdFrmList.feature_type_point"))
                .Add(UpdateLanguageOfItem("unEdFrmList.feature_type_line"))
                .Add(UpdateLanguageOfItem("unEdFrmList.feature_type_region"))
                .Add(UpdateLanguageOfItem("unEdFrmList.feature_type_text"))
            End With
            If lstList.Items.Count > 0 Then
                lstList.SelectedIndex = 0
            End If
        Catch er As Exception
            GlobalWriteError("unEdFrmList:ListAllFeatureTypes", er, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' naplí listbox typy grafických objektů
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ListAllGraphicObjectTypes(ByVal FeatureType As enumFeatureType, ByVal GraphicObjectType As enumGraphicObjectType)
        Try
            lstList.SelectionMode = SelectionMode.One
            lstList.Items.Clear()
            txtFilter.Visible = False
            With lstList.Items
                ' Shows the graphic kinds allowed for the given feature type and preselects the
                ' current one. It does so by subtracting a fixed offset per group (1, 4 or 7) from
                ' GraphicObjectType. For Edge, a value of 5 gives index 1, the second entry.
                ' Feature types not listed here leave the box empty.
                Select Case FeatureType
                    Case enumFeatureType.ftNonSpatial
                        .Add(UpdateLanguageOfItem("unEdFrmList.graphic_type_unknown"))
                        If lstList.Items.Count > 0 Then
                            lstList.SelectedIndex = 0
                        End If
                    Case enumFeatureType.Point
                        .Add(UpdateLanguageOfItem("unEdFrmList.graphic_type_point"))
                        .Add(UpdateLanguageOfItem("unEdFrmList.graphic_type_symbol"))
                        .Add(UpdateLanguageOfItem("unEdFrmList.graphic_type_text"))
                        If lstList.Items.Count > 0 Then
                            ' A result of -1 just clears the selection. A result beyond the last
                            ' item makes SelectedIndex throw, and the catch below logs it with the
                            ' items already added.
                            lstList.SelectedIndex = GraphicObjectType - 1
                        End If
                    Case enumFeatureType.Edge
                        .Add(UpdateLanguageOfItem("unEdFrmList.graphic_type_polyline"))
                        .Add(UpdateLanguageOfItem("unEdFrmList.graphic_type_arc"))
                        .Add(UpdateLanguageOfItem("unEdFrmList.graphic_type_spline"))
                        If lstList.Items.Count > 0 Then
                            ' Edge offset: GraphicObjectType 4, 5 and 6 map to indexes 0, 1 and 2.
                            lstList.SelectedIndex = GraphicObjectType - 4
                        End If
                    Case enumFeatureType.Region
                        .Add(UpdateLanguageOfItem("unEdFrmList.graphic_type_polygon"))
                        .Add(UpdateLanguageOfItem("unEdFrmList.graphic_type_rectangle"))
                        .Add(UpdateLanguageOfItem("unEdFrmList.graphic_type_ellipse"))
                        If lstList.Items.Count > 0 Then
                            ' Region offset: GraphicObjectType 7, 8 and 9 map to indexes 0, 1 and
                            ' 2.
                            lstList.SelectedIndex = GraphicObjectType - 7
                        End If
                    Case enumFeatureType.enumText
                        .Add(UpdateLanguageOfItem("unEdFrmList.graphic_type_text"))
                        If lstList.Items.Count > 0 Then
                            lstList.SelectedIndex = 0
                        End If
                End Select
            End With
        Catch er As Exception
            GlobalWriteError("unEdFrmList:ListAllGraphicObjectTypes", er, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' naplní listbox jazykovými soubory
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ListAllLanguageFiles()
        ' Lists language files from the application data folder by the value attribute of their
        ' root element, and keeps each file path in string_list at the same index.
        Try
            lstList.SelectionMode = SelectionMode.One
            lstList.Items.Clear()
            txtFilter.Visible = False
            If string_list Is Nothing Then
                string_list = New List(Of String)
            End If
            string_list.Clear()
            ' Only files in the top folder itself are searched. "?" matches exactly one character,
            ' so "Lng-en.xml" qualifies but "Lng-eng.xml" does not.
            Dim objFiles = My.Computer.FileSystem.GetFiles(SpecialFolderApplicationData, FileIO.SearchOption.SearchTopLevelOnly, {"Lng-??.xml"})
            If objFiles.Count > 0 Then
                Dim selIndex As Integer = -1
                Dim objFile As System.IO.FileInfo = Nothing
                ' The current language file is looked up only if it exists, so that it can be
                ' preselected.
                If My.Computer.FileSystem.FileExists(ApplicationInfo.Language) Then
                    objFile = New System.IO.FileInfo(ApplicationInfo.Language)
                End If
                ' A file that fails to load as XML ends the loop through the catch: later files
                ' are not read, and no item is selected.
                For i = 0 To objFiles.Count - 1
                    Dim xmlDoc As New Xml.XmlDocument
                    xmlDoc.Load(objFiles(i).ToString)
                    Dim xmlNode As Xml.XmlNode = xmlDoc.DocumentElement
                    xmlNode = xmlDoc.DocumentElement
                    ' Files whose root element is not Language are skipped in both lists, which
                    ' keeps string_list and the box aligned.
                    If xmlNode.Name = "Language" Then
                        string_list.Add(objFiles(i).ToString)
                        lstList.Items.Add(GetElementAttributeValue(xmlNode, "value"))
                        ' The paths are compared as plain strings, so a path that differs only in
                        ' letter case or form is not recognised, and the first entry is selected
                        ' instead.
                        If Not objFile Is Nothing AndAlso objFile.FullName = objFiles(i).ToString Then
                            selIndex = string_list.Count - 1
                        End If
                    End If
                Next
                If lstList.Items.Count > 0 Then
                    If selIndex >= 0 Then
                        lstList.SelectedIndex = selIndex
                    Else
                        lstList.SelectedIndex = 0
                    End If
                End If
            End If
        Catch err As Exception
            GlobalWriteError("unEdFrmList:ListAllLanguageFiles", err, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' naplní listbox mřížkovými body
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ListAllLayoutGridObjects(ByVal d As structGrid)
        Try
            ' MultiSimple lets each click toggle an item, so several grid points can be chosen.
            ' Every other fill sets the box back to single selection.
            lstList.SelectionMode = SelectionMode.MultiSimple
            lstList.Items.Clear()
            Dim data As New List(Of String)
            full_list_data = data
            ' The items come from d.grid, yet nothing is listed when objPlans is empty.
            If objPlans.Count > 0 Then
                With lstList.Items
                    For i = 0 To d.grid.Count - 1
                        data.Add(d.grid(i).name)
                        .Add(d.grid(i).name)
                    Next
                End With
                If lstList.Items.Count > 0 Then
                    ' In multi-selection mode this selects the first grid point as the starting
                    ' choice.
                    lstList.SelectedIndex = 0
                End If
            End If
        Catch er As Exception
            GlobalWriteError("unEdFrmList:ListAllLanguageFiles", er, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' naplní listbox smazanými grafickými prvkami
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ListAllDeletedFeatures(ByVal strTableName As String)
        Dim listOfIDs As List(Of String) = Nothing
        Try
            lstList.SelectionMode = SelectionMode.One
            lstList.Items.Clear()
            Dim data As New List(Of String)
            full_list_data = data
            If objTables.Count > 0 Then
                If objTables.ContainsKey(strTableName) Then
                    ' An unknown table name, or a table with no deleted features, gives an empty
                    ' box.
                    listOfIDs = objTables.Item(strTableName).GetListOfDeletedFeaturesIDs
                    If Not listOfIDs Is Nothing AndAlso listOfIDs.Count > 0 Then
                        ' The IDs are sorted as text, so "10" comes before "9".
                        listOfIDs.Sort()
                        With lstList.Items
                            For i = 0 To listOfIDs.Count - 1
                                data.Add(listOfIDs(i))
                                .Add(listOfIDs(i))
                            Next
                        End With
                    End If
                    If lstList.Items.Count > 0 Then
                        lstList.SelectedIndex = 0
                    End If
                End If
            End If
        Catch er As Exception
            GlobalWriteError("unEdFrmList:ListAllDeletedFeatures", er, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' naplní listbox zadanými seznami
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ListReferencedList(ByVal list_of_items As List(Of String))
        ' Shows the caller's strings as they are, in their given order. There is no filter,
        ' full_list_data is left unchanged, and with no Try block an error here goes to the
        ' caller.
        lstList.SelectionMode = SelectionMode.One
        lstList.Items.Clear()
        txtFilter.Visible = False
        ' A Nothing or empty list simply leaves the box empty with no selection.
        If Not list_of_items Is Nothing AndAlso list_of_items.Count > 0 Then
            With lstList.Items
                For i = 0 To list_of_items.Count - 1
                    .Add(list_of_items(i))
                Next
            End With
            If lstList.Items.Count > 0 Then
                lstList.SelectedIndex = 0
            End If
        End If
    End Sub

End Class
