' This dialog copies an attribute value from features of a "connected" table into matching
' features of a "target" table. Features are matched either by equal join-column values or by
' vertex positions within a tolerance. On load, the target list is filled with the Point and Edge
' tables in objTables, and selecting one cascades through the SelectedIndexChanged handlers to
' refill every other combo box. Apply collects the enabled features of both tables and can add a
' CONNECTED_UNEDID column. It then runs one of two matching routines, which write values into the
' target rows, mark matched pairs as selected and report progress through unEdServis.
Imports sellaTia.TypeLib

Public Class unEdFrmJoin
    ''' <summary>
    ''' Controls are translated first, then the target table list is filled; selecting its first
    ''' item starts the chain of handlers that populates the remaining combo boxes.
    ''' </summary>
    Private Sub unEdFrmJoin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        UpdateLanguageOfForm(Me, True)
        PrepareDialogForDisplaying()



    End Sub


    ''' <summary>
    ''' Cancel only closes the dialog; values already written by earlier Apply clicks stay in the
    ''' rows, because the matching routines write directly into each feature's DataRow.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()


    End Sub

    ''' <summary>
    ''' Apply leaves the dialog open, so the join can be run again with other tables or columns.
    ''' </summary>
    Private Sub cmdApply_Click(sender As Object, e As EventArgs) Handles cmdApply.Click
        FindDuplicities()

    End Sub

    ''' <summary>
    ''' Only the join columns depend on the mode; the fill columns stay enabled because the location
    ''' join also copies a fill value.
    ''' </summary>
    Private Sub rbJoinByAttribute_CheckedChanged(sender As Object, e As EventArgs) Handles rbJoinByAttribute.CheckedChanged
        cbTargetJoinColumn.Enabled = rbJoinByAttribute.Checked
        cbConnectedJoinColumn.Enabled = rbJoinByAttribute.Checked

    End Sub

    Private Sub cbTargetTable_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbTargetTable.SelectedIndexChanged
        'Naplnění cbTargetJoinColumn, cbTargetFillColumn
        cbTargetJoinColumn.Items.Clear()
        ' GetListOfJoinableAttributes returns Nothing, not an empty list, when no column
        ' qualifies, hence the Nothing check before Count.
        Dim columns As List(Of String) = GetListOfJoinableAttributes(cbTargetTable.SelectedItem.ToString)
        If Not (columns Is Nothing) Then
            If columns.Count > 0 Then
                For i% = 0 To columns.Count - 1
                    cbTargetJoinColumn.Items.Add(columns.Item(i))
                Next
            End If
        End If

        ' Selecting the first item raises cbTargetJoinColumn_SelectedIndexChanged while
        ' cbConnectedTable may still hold the previous target's entries; the connected columns are
        ' rebuilt again once the connected table is reset at the end of this handler.
        If cbTargetJoinColumn.Items.Count > 0 Then cbTargetJoinColumn.SelectedIndex = 0
        cbTargetFillColumn.Items.Clear()
        columns = GetListOfFillableAttributes(cbTargetTable.SelectedItem.ToString)
        If Not (columns Is Nothing) Then
            If columns.Count > 0 Then
                For i% = 0 To columns.Count - 1
                    cbTargetFillColumn.Items.Add(columns.Item(i))
                Next
            End If
        End If
        If cbTargetFillColumn.Items.Count > 0 Then cbTargetFillColumn.SelectedIndex = 0

        'Naplnění cbConnectedTable
        cbConnectedTable.Items.Clear()
        ' Only tables with the same feature type as the target, excluding the target itself, are
        ' offered as connected tables; e.g. for a Point target only other Point tables appear, so
        ' both sides share one geometry kind in the location join.
        Dim itemTargetFeatureType As enumFeatureType = objTables(cbTargetTable.SelectedItem.ToString).FeatureType
        For Each table As KeyValuePair(Of String, clsFeatureTable) In objTables
            If table.Value.FeatureType = itemTargetFeatureType Then
                If Not (table.Key.Equals(cbTargetTable.SelectedItem.ToString)) Then
                    cbConnectedTable.Items.Add(table.Key)
                End If
            End If
        Next

        ' Items.Clear reset the index to -1, so setting 0 always raises
        ' cbConnectedTable_SelectedIndexChanged, which refills both connected column lists for the
        ' new pair.
        If cbConnectedTable.Items.Count > 0 Then cbConnectedTable.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Connected join candidates must have exactly the DataType of the chosen target join column,
    ''' because matching uses Equals on boxed values; e.g. an Int32 target column lists only Int32
    ''' connected columns, since a boxed Int32 5 does not equal a boxed Int64 5.
    ''' </summary>
    Private Sub cbTargetJoinColumn_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbTargetJoinColumn.SelectedIndexChanged
        If cbConnectedTable.Items.Count > 0 AndAlso cbTargetJoinColumn.SelectedIndex > -1 Then
            cbConnectedJoinColumn.Items.Clear()
            ' The target column is looked up by the displayed name, so combo box items must stay
            ' identical to DataTable column names.
            Dim target_column As DataColumn = objTables(cbTargetTable.SelectedItem.ToString).DataTable.Columns(cbTargetJoinColumn.SelectedItem.ToString)
            Dim lst As List(Of String) = GetListOfJoinableAttributes(cbConnectedTable.SelectedItem.ToString, target_column.DataType)
            If Not (lst Is Nothing) Then
                If (lst.Count > 0) Then
                    For i As Integer = 0 To lst.Count - 1
                        cbConnectedJoinColumn.Items.Add(lst.Item(i))
                    Next
                End If
            End If
            If cbConnectedJoinColumn.Items.Count > 0 Then cbConnectedJoinColumn.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Fill candidates are filtered to the target fill column's exact type, so the value copied
    ''' from the connected row has the type the target column holds.
    ''' </summary>
    Private Sub cbTargetFillColumn_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbTargetFillColumn.SelectedIndexChanged
        If cbConnectedTable.Items.Count > 0 AndAlso cbTargetFillColumn.SelectedIndex > -1 Then
            cbConnectedFillColumn.Items.Clear()
            Dim target_column As DataColumn = objTables(cbTargetTable.SelectedItem.ToString).DataTable.Columns(cbTargetFillColumn.SelectedItem.ToString)
            Dim lst As List(Of String) = GetListOfFillableAttributes(cbConnectedTable.SelectedItem.ToString, target_column.DataType)
            If Not (lst Is Nothing) Then
                If (lst.Count > 0) Then
                    For i As Integer = 0 To lst.Count - 1
                        cbConnectedFillColumn.Items.Add(lst.Item(i))
                    Next
                End If
            End If
            If cbConnectedFillColumn.Items.Count > 0 Then cbConnectedFillColumn.SelectedIndex = 0
        End If


    End Sub

    ''' <summary>
    ''' Re-running both target-column handlers rebuilds the connected join and fill lists for the
    ''' newly chosen connected table, keeping the current target column choices.
    ''' </summary>
    Private Sub cbConnectedTable_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbConnectedTable.SelectedIndexChanged
        cbTargetJoinColumn_SelectedIndexChanged(Me.cbTargetJoinColumn, e)
        cbTargetFillColumn_SelectedIndexChanged(Me.cbTargetFillColumn, e)
    End Sub


    ''' <summary>
    ''' Only Point and Edge tables are offered as targets, which are the two geometry cases handled
    ''' by FindDuplicities_ByLocation.
    ''' </summary>
    Private Sub PrepareDialogForDisplaying()
        'Naplnění cbTargetTable
        For Each table As KeyValuePair(Of String, clsFeatureTable) In objTables
            If table.Value.FeatureType = enumFeatureType.Point OrElse
                table.Value.FeatureType = enumFeatureType.Edge Then
                cbTargetTable.Items.Add(table.Key)
            End If
        Next
        'Pokud existuje alespoň 1 tabulka k propojení, pak je vybrána a jsou nastaveny cbTargetJoinColumn, cbTargetFillColumn, cbConnectedTAble,
        'cbConnectedJoinColumn, cbConnectedFillColumn
        If cbTargetTable.Items.Count > 0 Then
            ' Setting the index raises cbTargetTable_SelectedIndexChanged, which fills all other
            ' combo boxes; with no Point or Edge table the dialog stays empty and Apply does
            ' nothing.
            cbTargetTable.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Metoda navrací pole textových popisů atributů dané tabulky, které je možné použít pro propojení
    ''' </summary>
    ''' <param name="TableName">Název tabulk aktuální vrstvy stylu</param>
    ''' <returns>Pole textových popisů atributů</returns>
    ''' <remarks></remarks>
    Private Function GetListOfJoinableAttributes(ByVal TableName As String, Optional ByVal data_type As System.Type = Nothing) As List(Of String)
        'Metoda navrací seznam atributů, které je možné použít pro propojení. Pokud je data_type Nothing, pak jsou do seznamu přidány všechny 
        'atributy definovaného datového typu (text, celé číslo). Pokud je, naopak, data_type definován, metoda navrací seznam
        'atributů stejného datového typu. Navracená hodnota je Nothing, pokud alespoň 1 atribut odpovídající podmínce neexistuje
        Dim ListOfFillableColumns As List(Of String) = Nothing

        ' Without data_type, only text and integer columns (String, Int16, Int32, Int64, Byte)
        ' qualify, types whose values compare exactly with Equals. With data_type, type identity
        ' is required. System columns are not excluded here, unlike in
        ' GetListOfFillableAttributes.
        Dim dataTable As DataTable = objTables(TableName).DataTable
        If data_type Is Nothing Then
            For Each col As DataColumn In dataTable.Columns
                If col.DataType Is GetType(String) OrElse
                   col.DataType Is GetType(Int16) OrElse
                   col.DataType Is GetType(Int32) OrElse
                   col.DataType Is GetType(Int64) OrElse
                   col.DataType Is GetType(Byte) Then
                    ' Creating the list lazily is what makes the result Nothing when no column
                    ' matches; every caller checks for Nothing before Count.
                    If ListOfFillableColumns Is Nothing Then ListOfFillableColumns = New List(Of String)
                    ListOfFillableColumns.Add(col.ColumnName)
                End If
            Next
        Else
            For Each col As DataColumn In dataTable.Columns
                If col.DataType Is data_type Then
                    If ListOfFillableColumns Is Nothing Then ListOfFillableColumns = New List(Of String)
                    ListOfFillableColumns.Add(col.ColumnName)
                End If

            Next

        End If

        Return ListOfFillableColumns
    End Function


    Private Function GetListOfFillableAttributes(ByVal TableName As String, Optional ByVal data_type As System.Type = Nothing) As List(Of String)
        'Metoda navrací seznam atributů, které mohou být naplněny, tzn. nemají datový typ Object nebo BinData. Sytémové atributy nejsou brány v úvahu.
        'Pokud je data_type Nothing, pak jsou do seznamu přidány všechny atributy výše uvedených přijatelných datových typů.
        'Pokud je, naopak, data_type definován, metoda navrací seznam atributů stejného zadaného datového typu. 
        'Navracená hodnota je Nothing, pokud alespoň 1 atribut odpovídající podmínce neexistuje
        Dim ListOfFillableColumns As List(Of String) = Nothing

        ' Without data_type, every column except Object and Byte() columns qualifies. With
        ' data_type, only columns of that exact type qualify. In both cases names listed in
        ' unEdSystemColumns are skipped, so they cannot be overwritten.
        Dim dataTable As DataTable = objTables(TableName).DataTable
        If data_type Is Nothing Then
            For Each col As DataColumn In dataTable.Columns
                If Not col.DataType Is GetType(Object) AndAlso
                    Not col.DataType Is GetType(Byte()) AndAlso
                    Not unEdSystemColumns.Contains(col.ColumnName) Then
                    If ListOfFillableColumns Is Nothing Then ListOfFillableColumns = New List(Of String)
                    ListOfFillableColumns.Add(col.ColumnName)
                End If
            Next
        Else
            For Each col As DataColumn In dataTable.Columns
                If col.DataType Is data_type AndAlso Not unEdSystemColumns.Contains(col.ColumnName) Then
                    If ListOfFillableColumns Is Nothing Then ListOfFillableColumns = New List(Of String)
                    ListOfFillableColumns.Add(col.ColumnName)
                End If

            Next

        End If

        Return ListOfFillableColumns
    End Function

    Private Sub FindDuplicities()
        ' Each guard fails silently: no table pair selected, a target missing from objTables, a
        ' non-spatial target, or an empty enabled-feature list on either side ends the method
        ' without any message.
        If (cbTargetTable.SelectedIndex > -1 AndAlso cbConnectedTable.SelectedIndex > -1) Then
            Dim strTargetTable_Name As String = cbTargetTable.SelectedItem.ToString
            If objTables.ContainsKey(strTargetTable_Name) Then
                If objTables(strTargetTable_Name).FeatureType <> enumFeatureType.ftNonSpatial Then
                    ' Only features matching the filter "ENABLED=true" take part, on both the
                    ' target and the connected side; SelectFeatures may return Nothing, which is
                    ' checked next.
                    Dim ListOfTargetFeatures As List(Of sellaTia.TypeLib.IFeature) = objTables(strTargetTable_Name).SelectFeatures("ENABLED=true")
                    If ListOfTargetFeatures IsNot Nothing Then
                        If (ListOfTargetFeatures.Count > 0) Then
                            Dim strConnectedTable_Name As String = cbConnectedTable.SelectedItem.ToString
                            Dim ListOfConnectedFeatures As List(Of sellaTia.TypeLib.IFeature) = objTables(strConnectedTable_Name).SelectFeatures("ENABLED=true")
                            If ListOfConnectedFeatures IsNot Nothing AndAlso (ListOfConnectedFeatures.Count > 0) Then
                                Dim s As New unEdServis
                                ' The status text template is looked up by key and formatted with
                                ' the target table name as its single argument.
                                s.StatusValue(String.Format(UpdateLanguageOfItem("status.searching_duplicities"), strTargetTable_Name))
                                s.StartProgress()
                                'Nastavení sloupce CONNECTED_UNEDID
                                Dim boolTargetJoinUnEdID As Boolean = chbTargetJoinUnEdID.Checked
                                ' The column is added once, as a String of length 100, and reused
                                ' by later Apply clicks; it must exist before matching, because
                                ' both routines write the connected feature's sellaTiaID into it
                                ' when the checkbox is checked.
                                If boolTargetJoinUnEdID Then
                                    If Not (objTables(strTargetTable_Name).ColumnNames.Contains("CONNECTED_UNEDID")) Then
                                        Dim col As New DataColumn("CONNECTED_UNEDID", GetType(String))
                                        col.MaxLength = 100
                                        objTables(strTargetTable_Name).ColumnAdd(col)
                                    End If
                                End If
                                'Nalezení duplicit
                                If rbJoinByAttribute.Checked Then
                                    FindDuplicities_ByAttribute(ListOfTargetFeatures, ListOfConnectedFeatures, boolTargetJoinUnEdID, s)
                                Else
                                    ' Fixed matching tolerance; both routines compare with <=, so
                                    ' a distance of exactly 0.1 still counts as a match.
                                    Dim min_distance As Single = 0.1
                                    FindDuplicities_ByLocation(ListOfTargetFeatures, ListOfConnectedFeatures, min_distance, boolTargetJoinUnEdID, s)
                                End If
                                ' Progress and status are closed here even when a matching routine
                                ' returns early because a column is not selected.
                                s.EndProgress()
                                s.ClearStatus()
                                s.Redraw()
                                s = Nothing
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Nested loop over every target and connected pair. For each target, the first connected
    ''' feature with an equal join value wins and the inner loop exits, so later duplicates on the
    ''' connected side are ignored, while one connected feature may fill several targets.
    ''' </summary>
    Private Sub FindDuplicities_ByAttribute(ByVal list_of_target_features As List(Of sellaTia.TypeLib.IFeature),
                                           ByVal list_of_connected_features As List(Of sellaTia.TypeLib.IFeature),
                                           ByVal boolTargetJoinUnEdID As Boolean,
                                           ByVal s As unEdServis)
        ' All four column choices are required; otherwise the method returns without changes.
        If cbTargetJoinColumn.SelectedIndex < 0 OrElse cbConnectedJoinColumn.SelectedIndex < 0 OrElse cbTargetFillColumn.SelectedIndex < 0 OrElse cbConnectedFillColumn.SelectedIndex < 0 Then Exit Sub
        Dim strTargetJoinColumnName As String = cbTargetJoinColumn.SelectedItem.ToString
        Dim strConnectedJoinColumnName As String = cbConnectedJoinColumn.SelectedItem.ToString
        Dim strTargetFillColumnName As String = cbTargetFillColumn.SelectedItem.ToString
        Dim strConnectedFillColumnName As String = cbConnectedFillColumn.SelectedItem.ToString
        Dim target_maxindex As Integer = list_of_target_features.Count - 1
        Dim connected_maxindex As Integer = list_of_connected_features.Count - 1
        Dim procent As Integer = 0
        Dim target_f As sellaTia.TypeLib.IFeature = Nothing
        For target_ix As Integer = 0 To target_maxindex
            ' The / operator yields a Double that is rounded on assignment to Integer; e.g. with 3
            ' targets the values are 33, 67 and 100.
            procent = (100 * (target_ix + 1) / (target_maxindex + 1))
            s.ProgressValue(procent)
            target_f = list_of_target_features.Item(target_ix)
            If Not (target_f Is Nothing) Then
                For connected_ix As Integer = 0 To connected_maxindex
                    If Not (list_of_connected_features.Item(connected_ix) Is Nothing) Then
                        ' Targets whose join value is DBNull are skipped, so two empty values
                        ' never count as a match; a DBNull on the connected side fails Equals
                        ' against a real value.
                        If Not IsDBNull(target_f.DataRow(strTargetJoinColumnName)) AndAlso (target_f.DataRow(strTargetJoinColumnName).Equals(list_of_connected_features.Item(connected_ix).DataRow(strConnectedJoinColumnName))) Then
                            'Úprava atributů
                            If boolTargetJoinUnEdID Then target_f.DataRow.Item("CONNECTED_UNEDID") = list_of_connected_features.Item(connected_ix).sellaTiaID
                            ' The connected value, DBNull included, overwrites whatever the target
                            ' fill column held.
                            target_f.DataRow.Item(strTargetFillColumnName) = list_of_connected_features.Item(connected_ix).DataRow(strConnectedFillColumnName)
                            'Označení nalezených prvků
                            target_f.Selected = True
                            list_of_connected_features.Item(connected_ix).Selected = True
                            Exit For
                        End If
                    End If
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Point features match when their first vertices lie within min_distance. Edge features match
    ''' when both endpoints coincide in the same or the reversed direction. Interior vertices are
    ''' never compared, so edges with equal ends but different shapes still match. As with the
    ''' attribute join, the first matching connected feature wins.
    ''' </summary>
    Private Sub FindDuplicities_ByLocation(ByVal list_of_target_features As List(Of sellaTia.TypeLib.IFeature),
                                           ByVal list_of_connected_features As List(Of sellaTia.TypeLib.IFeature),
                                           ByVal min_distance As Single,
                                           ByVal boolTargetJoinUnEdID As Boolean,
                                           ByVal s As unEdServis)
        ' Only the fill columns are required; the join column choices are ignored in this mode.
        If cbTargetFillColumn.SelectedIndex < 0 OrElse cbConnectedFillColumn.SelectedIndex < 0 Then Exit Sub
        Dim strTargetFillColumnName As String = cbTargetFillColumn.SelectedItem.ToString
        Dim strConnectedFillColumnName As String = cbConnectedFillColumn.SelectedItem.ToString
        Dim target_maxindex As Integer = list_of_target_features.Count - 1
        Dim connected_maxindex As Integer = list_of_connected_features.Count - 1
        Dim procent As Integer = 0
        Dim target_f As sellaTia.TypeLib.IFeature = Nothing
        Dim d1 As Double = 0
        Dim d2 As Double = 0
        For target_ix As Integer = 0 To target_maxindex
            procent = (100 * (target_ix + 1) / (target_maxindex + 1))
            s.ProgressValue(procent)
            target_f = list_of_target_features.Item(target_ix)
            If Not (target_f Is Nothing) Then
                For connected_ix As Integer = 0 To connected_maxindex
                    If Not (list_of_connected_features.Item(connected_ix) Is Nothing) Then
                        ' The geometry case follows the target table's type; the connected table
                        ' has the same type because of the filter in
                        ' cbTargetTable_SelectedIndexChanged. Other feature types fall through
                        ' without any match.
                        If target_f.Parent.FeatureType = enumFeatureType.Point Then
                            If unEdMath.PointToPointDistance(target_f.GraphicObject.Vertexes.Item(0), list_of_connected_features.Item(connected_ix).GraphicObject.Vertexes.Item(0), False) <= min_distance Then
                                'Úprava atributů
                                If boolTargetJoinUnEdID Then target_f.DataRow.Item("CONNECTED_UNEDID") = list_of_connected_features.Item(connected_ix).sellaTiaID
                                target_f.DataRow.Item(strTargetFillColumnName) = list_of_connected_features.Item(connected_ix).DataRow(strConnectedFillColumnName)
                                'Označení nalezených prvků
                                target_f.Selected = True
                                list_of_connected_features.Item(connected_ix).Selected = True
                                Exit For
                            End If

                        ElseIf target_f.Parent.FeatureType = enumFeatureType.Edge Then
                            ' Same-direction test: target start against connected start and target
                            ' end against connected end, both within the tolerance.
                            d1 = unEdMath.PointToPointDistance(target_f.GraphicObject.Vertexes.Item(0), list_of_connected_features.Item(connected_ix).GraphicObject.Vertexes.Item(0), False)
                            d2 = unEdMath.PointToPointDistance(target_f.GraphicObject.Vertexes.Item(target_f.GraphicObject.Vertexes.Count - 1), list_of_connected_features.Item(connected_ix).GraphicObject.Vertexes.Item(list_of_connected_features.Item(connected_ix).GraphicObject.Vertexes.Count - 1), False)
                            If (d1 <= min_distance AndAlso d2 <= min_distance) Then
                                'Úprava atributů
                                If boolTargetJoinUnEdID Then target_f.DataRow.Item("CONNECTED_UNEDID") = list_of_connected_features.Item(connected_ix).sellaTiaID
                                target_f.DataRow.Item(strTargetFillColumnName) = list_of_connected_features.Item(connected_ix).DataRow(strConnectedFillColumnName)
                                'Označení nalezených prvků
                                target_f.Selected = True
                                list_of_connected_features.Item(connected_ix).Selected = True
                                Exit For
                            Else
                                ' Reversed-direction test: e.g. a target from (0,0) to (5,0) and a
                                ' connected edge from (5,0.05) to (0,0) give d1 = 0 and d2 = 0.05,
                                ' both within 0.1, so they match.
                                d1 = unEdMath.PointToPointDistance(target_f.GraphicObject.Vertexes.Item(0), list_of_connected_features.Item(connected_ix).GraphicObject.Vertexes.Item(list_of_connected_features.Item(connected_ix).GraphicObject.Vertexes.Count - 1), False)
                                d2 = unEdMath.PointToPointDistance(target_f.GraphicObject.Vertexes.Item(target_f.GraphicObject.Vertexes.Count - 1), list_of_connected_features.Item(connected_ix).GraphicObject.Vertexes.Item(0), False)
                                If (d1 <= min_distance AndAlso d2 <= min_distance) Then
                                    'Úprava atributů
                                    If boolTargetJoinUnEdID Then target_f.DataRow.Item("CONNECTED_UNEDID") = list_of_connected_features.Item(connected_ix).sellaTiaID
                                    target_f.DataRow.Item(strTargetFillColumnName) = list_of_connected_features.Item(connected_ix).DataRow(strConnectedFillColumnName)
                                    'Označení nalezených prvků
                                    target_f.Selected = True
                                    list_of_connected_features.Item(connected_ix).Selected = True
                                    Exit For
                                End If


                            End If

                        End If

                    End If
                Next
            End If
        Next

    End Sub

End Class
