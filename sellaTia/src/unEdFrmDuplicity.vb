' Finds duplicate features in one region or edge table and marks them as selected, either where a
' chosen column holds equal values or where geometry lies within a fixed distance. Loading the
' form translates it and fills the table list, and choosing the first table fills the column list.
' Apply runs FindDuplicities, which takes the enabled features, reports progress through
' unEdServis and passes them to one of the two matchers. Both matchers share one rule: a feature
' already marked Selected, including one selected before the search, is skipped as a candidate and
' as a match.
Imports sellaTia.TypeLib

Friend Class unEdFrmDuplicity

    Private Sub unEdFrmDuplicity_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' The form is translated before the lists are filled, so the lists hold raw table and
        ' column names.
        UpdateLanguageOfForm(Me, True)
        PrepareDialogForDisplaying()
    End Sub


    Private Sub cmdApply_Click(sender As Object, e As System.EventArgs) Handles cmdApply.Click
        'volani metody podle volby radio buttonu
        FindDuplicities()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As System.EventArgs) Handles cmdCancel.Click
        'zavreni dialogu
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub cbTable_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cbTable.SelectedIndexChanged
        cbColumn.Items.Clear()
        ' Object and byte-array columns are left out because their values cannot be compared
        ' usefully. System columns named in unEdSystemColumns are left out as well.
        For Each column As DataColumn In objTables(cbTable.SelectedItem.ToString).DataTable.Columns
            If Not column.DataType Is GetType(System.Object) AndAlso Not column.DataType Is GetType(Byte()) AndAlso Not unEdSystemColumns.Contains(column.ColumnName) Then
                cbColumn.Items.Add(column.ColumnName)
            End If
        Next
        If cbColumn.Items.Count > 0 Then
            cbColumn.SelectedIndex = 0
        End If
    End Sub



    Private Sub rbDuplicityByAttribute_CheckedChanged(sender As Object, e As System.EventArgs) Handles rbDuplicityByAttribute.CheckedChanged
        ' The column group matters only for attribute matching, so it is disabled while location
        ' matching is chosen.
        gbColumn.Enabled = rbDuplicityByAttribute.Checked
    End Sub

#Region "PRIVATE METHODS"

    Private Sub PrepareDialogForDisplaying()
        'nalinkovat dostupne tabulky
        With cbTable
            For Each item As KeyValuePair(Of String, clsFeatureTable) In objTables
                With item.Value
                    ' Point tables are not listed; location matching below handles only region and
                    ' edge geometry.
                    If .FeatureType = enumFeatureType.Region OrElse .FeatureType = enumFeatureType.Edge Then
                        cbTable.Items.Add(item.Key)
                    End If
                End With
            Next
            If .Items.Count > 0 Then
                ' Setting the index raises SelectedIndexChanged, which fills cbColumn for the
                ' first table.
                .SelectedIndex = 0
            End If
        End With
    End Sub

    Private Sub FindDuplicities()
        If cbTable.SelectedIndex > -1 Then
            Dim __tableName As String = cbTable.SelectedItem.ToString()
            ' The point check repeats the list filter, so a point table never reaches the
            ' matchers.
            If objTables.ContainsKey(__tableName) AndAlso Not objTables(__tableName).FeatureType = enumFeatureType.Point Then
                Dim list_of_features As List(Of IFeature) = objTables(__tableName).SelectFeatures("ENABLED=true")
                ' Matching by attribute needs a column; a table with only system, object or byte-array
                ' columns offers none, and then nothing is searched.
                If Not list_of_features Is Nothing AndAlso list_of_features.Count > 0 AndAlso (Not rbDuplicityByAttribute.Checked OrElse cbColumn.SelectedIndex > -1) Then
                    Dim s As New unEdServis
                    s.StatusValue(String.Format(UpdateLanguageOfItem("status.searching_duplicities"), __tableName))
                    s.StartProgress()
                    If rbDuplicityByAttribute.Checked Then
                        Dim strColumn As String = cbColumn.SelectedItem.ToString()
                        ' When chbDuplicityOnly is ticked, only the later copies are selected and
                        ' the first feature of each group stays unselected.
                        FindDuplicities_ByAttribute(list_of_features, strColumn, Not chbDuplicityOnly.Checked, s)
                    Else
                        ' The distance threshold is fixed here; nothing in the dialog lets the
                        ' user change it.
                        Dim min_distance As Single = 0.1
                        FindDuplicities_ByLocation(list_of_features, min_distance, Not chbDuplicityOnly.Checked, s)
                    End If
                    s.EndProgress()
                    s.ClearStatus()
                    ' The redraw after the progress closes makes the new selection visible.
                    s.Redraw()
                End If
            End If
        End If
    End Sub

    Private Sub FindDuplicities_ByAttribute(list_of_features As List(Of IFeature), strColumn As String, boolSelectPrimary As Boolean, s As unEdServis)
        Dim count As Integer = list_of_features.Count - 1
        Dim percent As Integer = 0
        Dim tmp_feat As IFeature = Nothing
        ' Every feature is compared with every other one, so the work grows with the square of the
        ' count. Once a feature is selected, it is skipped as both i and j, so each group is found
        ' from its first unselected member.
        For i As Integer = 0 To count
            ' The Double result is rounded when assigned to Integer. With 3 features, the steps
            ' are 33, 67 and 100.
            percent = 100 * (i + 1) / (count + 1)
            s.ProgressValue(percent)
            tmp_feat = list_of_features(i)
            If Not tmp_feat Is Nothing AndAlso Not tmp_feat.Selected Then
                For j As Integer = 0 To count
                    ' Values are compared with Equals on the stored cell objects, so the match is
                    ' exact and has no tolerance or case folding.
                    If Not list_of_features(j) Is Nothing AndAlso i <> j AndAlso Not list_of_features(j).Selected AndAlso tmp_feat.DataRow(strColumn).Equals(list_of_features(j).DataRow(strColumn)) Then
                        If boolSelectPrimary Then
                            tmp_feat.Selected = True
                        End If
                        list_of_features(j).Selected = True
                    End If
                Next
            End If
        Next
    End Sub


    Private Sub FindDuplicities_ByLocation(ByVal list_of_features As List(Of IFeature), ByVal min_distance As Single, boolSelectPrimary As Boolean, s As unEdServis)
        Dim count As Integer = list_of_features.Count - 1
        Dim percent As Integer = 0
        Dim tmp_feat As IFeature = Nothing
        Dim d2 As Double = 0
        For i As Integer = 0 To count
            percent = 100 * (i + 1) / (count + 1)
            s.ProgressValue(percent)
            tmp_feat = list_of_features(i)
            If Not tmp_feat Is Nothing AndAlso Not tmp_feat.Selected Then
                For j As Integer = 0 To count
                    If Not list_of_features(j) Is Nothing AndAlso i <> j AndAlso Not list_of_features(j).Selected Then
                        ' A region counts as a duplicate when only its first vertex lies within
                        ' min_distance of the other region's first vertex.
                        If tmp_feat.Parent.FeatureType = enumFeatureType.Region Then
                            If PointToPointDistance(tmp_feat.GraphicObject.Vertexes(0), list_of_features(j).GraphicObject.Vertexes(0), False) <= min_distance Then
                                If boolSelectPrimary Then
                                    tmp_feat.Selected = True
                                End If
                                list_of_features(j).Selected = True
                            End If
                        ElseIf tmp_feat.Parent.FeatureType = enumFeatureType.Edge Then
                            ' The first test compares the two edges in the same direction: start
                            ' with start and end with end.
                            Dim d1 As Double = PointToPointDistance(tmp_feat.GraphicObject.Vertexes(0), list_of_features(j).GraphicObject.Vertexes(0), False)
                            d2 = PointToPointDistance(tmp_feat.GraphicObject.Vertexes(tmp_feat.GraphicObject.Vertexes.Count - 1), list_of_features(j).GraphicObject.Vertexes(list_of_features(j).GraphicObject.Vertexes.Count - 1), False)
                            If d1 <= min_distance AndAlso d2 <= min_distance Then
                                If boolSelectPrimary Then
                                    tmp_feat.Selected = True
                                End If
                                list_of_features(j).Selected = True
                            Else
                                ' If the same-direction test fails, the edges are compared
                                ' reversed. For example, A runs from (0,0) to (5,0) and B runs
                                ' from (5,0.05) to (0,0). The start-to-end distance is 0 and the
                                ' end-to-start distance is 0.05, so both fall within 0.1 and B is
                                ' marked.
                                d1 = PointToPointDistance(tmp_feat.GraphicObject.Vertexes(0), list_of_features(j).GraphicObject.Vertexes(list_of_features(j).GraphicObject.Vertexes.Count - 1), False)
                                d2 = PointToPointDistance(tmp_feat.GraphicObject.Vertexes(tmp_feat.GraphicObject.Vertexes.Count - 1), list_of_features(j).GraphicObject.Vertexes(0), False)
                                If d1 <= min_distance AndAlso d2 <= min_distance Then
                                    If boolSelectPrimary Then
                                        tmp_feat.Selected = True
                                    End If
                                    list_of_features(j).Selected = True
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Next
    End Sub
#End Region

End Class
