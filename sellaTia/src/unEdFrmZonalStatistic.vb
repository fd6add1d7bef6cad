' Computes zonal statistics: for every enabled polygon in a region table, it finds the enabled
' points of a point table that lie inside, counts how often each value of a chosen numeric column
' occurs, and writes summary figures to a non-spatial table named zs_<target>_<source>. Loading
' the form fills the combo boxes through PrepareDialogForDisplaying, and cmdApply_Click starts the
' run inside a unEdServis progress session. RunZonalStatistics_PointInPolygon drives the other
' helpers in a fixed order for each polygon: tally, pad with no-data cells, sort, then fill. Two
' parallel lists carry the tallies between these helpers, where index i of the value list always
' pairs with index i of the count list. Tables are looked up and registered through the shared
' objTables collection, keyed by table name.
Imports sellaTia.TypeLib

Public Class unEdFrmZonalStatistic
    ' HelpProvider
    Dim hlp As HelpProvider

    '**************************************************************************************************
    'FORM EVENTS
    '--------------------------------------------------------------------------------------------------
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetHelpNavigatorAttributes(hlp, Me)
    End Sub

    ''' <summary>
    ''' Setting Checked raises CheckedChanged only when the value actually changes, and that event
    ''' refills the combo boxes through PrepareDialogForDisplaying.
    ''' </summary>
    Private Sub unEdFrmZonalStatistic_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        UpdateLanguageOfForm(Me, True)

        'particular settings of controls
        Me.rbSourceVectorPoint.Checked = True
        ' cmdApply_Click only acts on the point source, so the grid option is kept disabled.
        Me.rbSourceGrid.Enabled = False
    End Sub

    '**************************************************************************************************
    'CONTROLS
    '--------------------------------------------------------------------------------------------------
    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        ' Returning Cancel lets the caller tell a dismissed dialog apart from one that ran.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmdApply_Click(sender As System.Object, e As System.EventArgs) Handles cmdApply.Click
        Try
            ' All three combo boxes need a selection. If any is missing, nothing runs and no
            ' message is shown.
            If (Me.cbSourceTable.SelectedIndex > -1 AndAlso _
                Me.cbSourceColumn.SelectedIndex > -1 AndAlso _
                Me.cbTargetTable.SelectedIndex > -1) Then
                Dim s As unEdServis = New unEdServis
                If Not (s Is Nothing) Then
                    s.StatusValue(UpdateLanguageOfItem("status.zonal_statistic"))
                    s.StartProgress()
                    Me.Cursor = Cursors.WaitCursor
                    ' Only point mode does any work. If another mode were checked, the progress
                    ' session would just start and end.
                    If Me.rbSourceVectorPoint.Checked Then
                        RunZonalStatistics_PointInPolygon(s)
                    End If
                    Me.Cursor = Cursors.Default
                    s.EndProgress()
                    s.ClearStatus()
                    s = Nothing
                    ' The run may register a new output table in objTables, so the open
                    ' unEdMDIForm is asked to refresh its list of data afterwards.
                    CType(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm).RefreshListOfData()
                End If
            End If
        Catch ex As Exception
            ' Only the cursor is restored here. The progress session started above is not ended on
            ' this path.
            GlobalWriteError("unEdFrmZonalStatistic:cmdApply_Click", ex, "", "unEd")
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Switching between the radio buttons raises CheckedChanged on both, so the dialog is rebuilt
    ''' once for the button being unchecked and once for the one being checked.
    ''' </summary>
    Private Sub rbSourceVectorPoint_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbSourceVectorPoint.CheckedChanged
        PrepareDialogForDisplaying()
    End Sub

    Private Sub rbSourceGrid_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbSourceGrid.CheckedChanged
        PrepareDialogForDisplaying()
    End Sub

    ''' <summary>
    ''' Lists only integer and floating-point columns of the chosen table, because
    ''' RunZonalStatistics_PointInPolygon later converts each value with Convert.ToSingle. OBJECTID
    ''' is left out. The first matching column is preselected so that the Apply check finds a
    ''' selection.
    ''' </summary>
    Private Sub cbSourceTable_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbSourceTable.SelectedIndexChanged
        Me.cbSourceColumn.Items.Clear()
        Dim table As DataTable
        ' The item text is the objTables key that PrepareDialogForDisplaying added, so it can be
        ' used directly for the lookup.
        If (objTables(Me.cbSourceTable.Items(Me.cbSourceTable.SelectedIndex).ToString).DataTable IsNot Nothing) Then
            Dim col As DataColumn
            table = objTables(Me.cbSourceTable.Items(Me.cbSourceTable.SelectedIndex).ToString).DataTable
            For Each col In table.Columns
                If (col.DataType Is GetType(System.Int16) OrElse _
                    col.DataType Is GetType(System.Int32) OrElse _
                    col.DataType Is GetType(System.Int64) OrElse _
                    col.DataType Is GetType(System.Single) OrElse _
                    col.DataType Is GetType(System.Double) OrElse _
                    col.DataType Is GetType(System.Decimal)) Then
                    If Not (String.Equals(col.ColumnName, "OBJECTID")) Then
                        Me.cbSourceColumn.Items.Add(col.ColumnName)
                    End If
                End If
            Next
        End If
        If (Me.cbSourceColumn.Items.Count > 0) Then
            Me.cbSourceColumn.SelectedIndex = 0
        End If
    End Sub

    '**************************************************************************************************
    'UNEDFRMREFUNCTIONS
    '--------------------------------------------------------------------------------------------------
    Private Sub PrepareDialogForDisplaying()
        ' Clearing all three lists means repeated calls, such as one from each radio button, never
        ' leave duplicate entries behind.
        Me.cbSourceTable.Items.Clear()
        Me.cbSourceColumn.Items.Clear()
        Me.cbTargetTable.Items.Clear()

        ' The integer 50 is converted implicitly to the text "50". The run parses it back as the
        ' cell width and height in map units.
        Me.txtWX.Text = 50
        Me.txtHY.Text = 50

        'source table
        If Me.rbSourceVectorPoint.Checked Then
            ' In point mode the column and cell-size boxes are enabled, and only tables whose
            ' FeatureType is Point are offered as the source.
            Me.cbSourceColumn.Enabled = True
            Me.txtWX.Enabled = True
            Me.txtHY.Enabled = True
            For Each t In objTables
                If (t.Value.FeatureType = enumFeatureType.Point) Then
                    Me.cbSourceTable.Items.Add(t.Key)
                End If
            Next

            If Me.cbSourceTable.Items.Count > 0 Then
                ' Selecting index 0 raises cbSourceTable_SelectedIndexChanged, which fills the
                ' column list for that table.
                Me.cbSourceTable.SelectedIndex = 0
            End If
        Else
            Me.cbSourceColumn.Enabled = False
            Me.txtWX.Enabled = False
            Me.txtHY.Enabled = False
        End If

        'target table
        For Each t In objTables
            ' Region tables are offered as targets whatever the source mode is.
            If (t.Value.FeatureType = enumFeatureType.Region) Then
                Me.cbTargetTable.Items.Add(t.Key)
            End If
        Next

        If Me.cbTargetTable.Items.Count > 0 Then
            ' Preselecting the first target means Apply can run without the user picking one, as
            ' long as any region table exists.
            Me.cbTargetTable.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Tests every enabled source point against every target polygon, so the work grows with
    ''' polygons times points. The unEdServis argument is used only to report progress.
    ''' </summary>
    Private Sub RunZonalStatistics_PointInPolygon(ByRef s As unEdServis)
        Try
            'PREPARE VARIABLES
            Dim strSourceTableName As String = Me.cbSourceTable.Items(Me.cbSourceTable.SelectedIndex).ToString
            ' If no column is selected this stays empty, and the length check below then skips the
            ' whole run without a message.
            Dim strSourceColumnName As String = String.Empty
            If (Me.cbSourceColumn.SelectedIndex > -1) Then
                strSourceColumnName = Me.cbSourceColumn.Items(Me.cbSourceColumn.SelectedIndex).ToString
            End If
            Dim strTargetTableName As String = Me.cbTargetTable.Items(Me.cbTargetTable.SelectedIndex).ToString
            Dim bSelectedOnly As Boolean = False
            ' When this is checked, only polygons that are both enabled and selected receive
            ' statistics.
            If Me.chkTargetSelectedOnly.Checked Then bSelectedOnly = True

            If (strSourceTableName.Length > 0 AndAlso _
                strSourceColumnName.Length > 0 AndAlso _
                strTargetTableName.Length > 0) Then

                'CHECK EXISTANCE OF FEATURE TABLE AND COLUMN NAMES
                Dim boolExistTablesAndFilds As Boolean = False
                ' Checks again that the names still exist in objTables, since tables may have
                ' changed since the combo boxes were filled.
                If (objTables.ContainsKey(strSourceTableName) AndAlso _
                    objTables(strSourceTableName).ColumnNames.Contains(strSourceColumnName) AndAlso _
                    objTables.ContainsKey(strTargetTableName)) Then boolExistTablesAndFilds = True
                If boolExistTablesAndFilds Then
                    'SOLVE ZONAL STATISTIC
                    'get list of target polygons
                    Dim strSQL As String = "ENABLED=True"
                    ' The filter becomes "ENABLED=True AND SELECTED=True" for the target, while
                    ' the source query below always uses only "ENABLED=True".
                    If bSelectedOnly Then strSQL += " AND SELECTED=True"
                    Dim TargetFList As List(Of IFeature) = objTables(strTargetTableName).SelectFeatures(strSQL)
                    If TargetFList IsNot Nothing AndAlso TargetFList.Count > 0 Then
                        strSQL = "ENABLED=True"
                        'get list of source (grid) points
                        Dim SourceFList As List(Of IFeature) = objTables(strSourceTableName).SelectFeatures(strSQL)
                        If SourceFList IsNot Nothing AndAlso SourceFList.Count > 0 Then

                            'SOLVE ZONAL STATISTIC
                            Dim sPolygonArea As Double = 0
                            Dim sGridArea As Double = 0
                            Dim sGridCellWidth As Double = 0
                            Dim sGridCellHeight As Double = 0
                            ' If the text cannot be parsed, a cell size of 10 is used instead of
                            ' the form's default of 50.
                            If Not (Double.TryParse(Me.txtWX.Text, sGridCellWidth)) Then sGridCellWidth = 10
                            If Not (Double.TryParse(Me.txtHY.Text, sGridCellHeight)) Then sGridCellHeight = 10
                            Dim sNoDataValue As Single = 0
                            Dim strNoDataValue As String = Me.txtNoDataValue.Text
                            ' One value stands both for points whose attribute is null and for
                            ' polygon area that no point covers. A text that cannot be parsed
                            ' gives 0.
                            If Not (Double.TryParse(strNoDataValue, sNoDataValue)) Then sNoDataValue = 0

                            'create output table
                            Dim boolIncludeBasicStatistic As Boolean = Me.cbAddBasicStatistic.Checked
                            Dim boolRecordNotFoundInTargetTable As Boolean = False
                            Dim targetStatisticValues As Dictionary(Of String, Object) = Nothing
                            ' The output table is fetched or created once, before the loop, so
                            ' every polygon writes into the same table.
                            Dim ztStatisticFTable As IFeatureTable = GetZonalStatisticFeatureTable(strTargetTableName, strSourceTableName, boolIncludeBasicStatistic)

                            'loop for all polygons
                            Dim olValues As List(Of Single) = New List(Of Single)
                            ' These parallel lists are reused for each polygon and cleared at the
                            ' start of each one.
                            Dim olCounts As List(Of Integer) = New List(Of Integer)
                            Dim iIndex As Integer = 0
                            Dim iNoDataCellCount As Integer = 0
                            Dim fTarget As IFeature = Nothing
                            Dim fSource As IFeature = Nothing
                            Dim plTargetFeatureExtend As IExtends = Nothing
                            Dim iFCount As Integer = TargetFList.Count - 1
                            Dim iSCount As Integer = SourceFList.Count - 1
                            Dim iPercentage As Integer = 0
                            For iFIndex = 0 To iFCount
                                ' Gives the share of polygons done so far. With 3 polygons the
                                ' quotients 33.3, 66.7 and 100 become 33, 67 and 100 when stored
                                ' in the Integer.
                                iPercentage = 100 * ((iFIndex + 1) / (iFCount + 1))
                                'update program status
                                s.ProgressValue(iPercentage)

                                'get target polygon
                                fTarget = TargetFList(iFIndex)
                                ' The bounding box is read once per polygon so that
                                ' SolvePointPositionAndValueInList can reject most points before
                                ' the exact polygon test.
                                If (fTarget IsNot Nothing) Then
                                    'get envelope rectangle - improve effectivity
                                    plTargetFeatureExtend = fTarget.GraphicObject.Extends

                                    'clear temporary lists
                                    olValues.Clear()
                                    olCounts.Clear()

                                    'loop for all points - solve number of points in spec. polygon and values of attributes
                                    For iSIndex = 0 To iSCount
                                        'get source point
                                        fSource = SourceFList(iSIndex)
                                        If (fSource IsNot Nothing) Then
                                            ' Each point inside the polygon adds 1 to the count of
                                            ' its value, adding the value first if it is new.
                                            SolvePointPositionAndValueInList(fTarget, plTargetFeatureExtend, fSource, strSourceColumnName, sNoDataValue, olValues, olCounts)
                                        End If
                                    Next

                                    'solve polygon area
                                    sPolygonArea = Math.Abs(AreaOfPolygon(fTarget.GraphicObject))

                                    'solve unknown area value - value NOT covered by points
                                    'warning - one point has influence for float polygon area
                                    sGridArea = olCounts.Sum * sGridCellWidth * sGridCellHeight
                                    ' Each counted point stands for one grid cell, and any area
                                    ' left over becomes extra no-data cells. Example: 30 points
                                    ' with 50 x 50 cells cover 75000; a polygon of 100000 leaves
                                    ' 25000 / 2500 = 10 cells. If the points cover more than the
                                    ' polygon, no cells are added.
                                    If (sPolygonArea > sGridArea) Then
                                        ' Convert.ToInt32 rounds to the nearest whole number, with
                                        ' .5 going to the even one. So 2.5 cells gives 2, and a
                                        ' remainder below half a cell gives 0, which the check
                                        ' below then ignores.
                                        iNoDataCellCount = Convert.ToInt32(((sPolygonArea - sGridArea) / (sGridCellWidth * sGridCellHeight)))
                                        If (iNoDataCellCount > 0) Then
                                            If (olValues.Count < 1) Then
                                                olValues.Add(sNoDataValue)
                                                olCounts.Add(iNoDataCellCount)
                                            Else
                                                ' The no-data value may already be in the list, from
                                                ' points with a null attribute or points holding
                                                ' that value. In that case the padding cells are
                                                ' added to its existing count.
                                                iIndex = GetIndexOfValueInList(sNoDataValue, olValues)
                                                If (iIndex < 0) Then
                                                    olValues.Add(sNoDataValue)
                                                    olCounts.Add(iNoDataCellCount)
                                                Else
                                                    iNoDataCellCount += olCounts(iIndex)
                                                    olCounts(iIndex) = iNoDataCellCount
                                                End If
                                            End If
                                        End If
                                    End If

                                    'sort list
                                    boolExistTablesAndFilds = SortSingleValueListByCountList(olValues, olCounts)

                                    'fill values to output table
                                    If boolExistTablesAndFilds Then
                                        ' Rows are written only when the sort succeeded and the
                                        ' polygon has at least one entry. A polygon with no points
                                        ' inside and no leftover area keeps any row written by an
                                        ' earlier run unchanged.
                                        If (olCounts.Count > 0) Then
                                            'get record by primary key
                                            strSQL = String.Format("UNEDID='{0}'", fTarget.sellaTiaID)
                                            ' UNEDID is the primary key of the output table, so
                                            ' this Select returns at most one row.
                                            Dim targetRows As DataRow() = ztStatisticFTable.DataTable.Select(strSQL)

                                            'row exist -> update by values
                                            If (targetRows IsNot Nothing) AndAlso (targetRows.Length = 1) Then
                                                ' An existing row is updated in place, so running
                                                ' again for the same pair of tables overwrites the
                                                ' earlier results.
                                                boolRecordNotFoundInTargetTable = False
                                            Else 'row or table not exist -> create new row
                                                ' A new dictionary is started for each missing row.
                                                ' FillZonalStatisticTableByData adds its statistic
                                                ' keys before the dictionary is turned into a row.
                                                boolRecordNotFoundInTargetTable = True
                                                targetStatisticValues = New Dictionary(Of String, Object)
                                                targetStatisticValues.Add("UNEDID", fTarget.sellaTiaID)
                                            End If

                                            'fill unchanged values
                                            If boolRecordNotFoundInTargetTable Then
                                                ' The polygon area and the grid area are written
                                                ' even when all of the polygon's cells come from
                                                ' no-data padding.
                                                targetStatisticValues.Add("area_polygon", sPolygonArea)
                                                targetStatisticValues.Add("area_grid", sGridArea)
                                            Else
                                                targetRows(0).Item("area_polygon") = sPolygonArea
                                                targetRows(0).Item("area_grid") = sGridArea
                                            End If

                                            'fill statistic values
                                            FillZonalStatisticTableByData(olValues, olCounts, boolRecordNotFoundInTargetTable, boolIncludeBasicStatistic, targetStatisticValues, targetRows)

                                            'when row not exist -> add new row
                                            If boolRecordNotFoundInTargetTable Then
                                                ' The row is added only after every key has been
                                                ' collected, so it is created in one step.
                                                ztStatisticFTable.RowAdd(targetStatisticValues)
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' An exception stops the loop for all remaining polygons. Rows already written stay in
            ' the output table.
            GlobalWriteError("unEdFrmZonalStatistic:RunZonalStatistics_PointInPolygon", ex, "", "unEd")
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Linear search using exact Single equality. It returns the first matching index, or -1 if the
    ''' value is absent or the list is empty.
    ''' </summary>
    Private Function GetIndexOfValueInList(ByVal sValue As Single, _
                                           ByVal ListOfValues As List(Of Single)) As Integer
        GetIndexOfValueInList = -1
        Dim i As Integer
        For i = 0 To ListOfValues.Count - 1
            If ListOfValues(i).Equals(sValue) Then
                GetIndexOfValueInList = i
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Integer overload, used by SortSingleValueListByCountList to find the original position of a
    ''' count.
    ''' </summary>
    Private Function GetIndexOfValueInList(ByVal sValue As Integer, _
                                           ByVal ListOfValues As List(Of Integer)) As Integer
        GetIndexOfValueInList = -1
        Dim i As Integer
        For i = 0 To ListOfValues.Count - 1
            If ListOfValues(i).Equals(sValue) Then
                GetIndexOfValueInList = i
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Sorts both parallel lists by ascending count while keeping each value with its count.
    ''' Example: values [5,7,9] with counts [3,1,3] become values [7,5,9] with counts [1,3,3].
    ''' Entries with equal counts keep their original order. Empty lists pass through unchanged and
    ''' the function returns True.
    ''' </summary>
    Private Function SortSingleValueListByCountList(ByRef ListOfValues As List(Of Single), _
                                                    ByRef ListOfCounts As List(Of Integer)) As Boolean
        SortSingleValueListByCountList = True
        Try
            Dim iLcount As Integer = ListOfCounts.Count - 1
            Dim iIndex As Integer = 0

            ' Sorting a copy leaves ListOfCounts intact, so each sorted count can still be traced
            ' back to the index of its value.
            Dim CopyCountList(iLcount) As Integer
            ListOfCounts.CopyTo(CopyCountList)
            Dim CopyFullCountList As List(Of Integer) = CopyCountList.ToList
            CopyFullCountList.Sort()

            'sort values by count
            Dim ListOfFullValues As List(Of Single) = New List(Of Single)
            'counts not yet assigned to a sorted position
            Dim ListOfFreeCounts As List(Of Integer) = New List(Of Integer)(ListOfCounts)
            Dim i As Integer
            For i = 0 To iLcount
                'get the original count index for iteration of sorted array
                iIndex = GetIndexOfValueInList(CopyFullCountList(i), ListOfFreeCounts)
                ' If a count cannot be matched, the function returns False and the write-back
                ' below is skipped, so the lists stay unsorted.
                If (iIndex < 0) Then
                    MessageBox.Show("hell", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    SortSingleValueListByCountList = False
                Else
                    ListOfFullValues.Add(ListOfValues(iIndex))
                    ' Marking the position with -1 makes a repeated count find the next unused
                    ' entry. No real count is ever below 1, so -1 cannot be matched by mistake.
                    ListOfFreeCounts(iIndex) = -1
                End If
            Next

            'relocate new values to the original list
            If SortSingleValueListByCountList Then
                ' Copies the sorted results back into the caller's list objects. After this the
                ' largest count is at the last index, which FillZonalStatisticTableByData reads as
                ' the majority.
                For i = 0 To iLcount
                    ListOfValues(i) = ListOfFullValues(i)
                    ListOfCounts(i) = CopyFullCountList(i)
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmZonalStatistic:RunZonalStatistics_PointInPolygon", ex, "", "unEd")
            Me.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Reuses the table named zs_&lt;region&gt;_&lt;grid&gt; if objTables already holds it.
    ''' Otherwise it creates a non-spatial table with a string key column UNEDID and registers it.
    ''' In both cases it then makes sure every statistic column exists. If an exception occurs, the
    ''' error is reported and new_ft is returned as it stands at that point.
    ''' </summary>
    Private Function GetZonalStatisticFeatureTable(ByVal region_feature_table_name As String, _
                                          ByVal grid_table_name As String, _
                                          ByVal boolIncludeBasicStatistic As Boolean) As IFeatureTable

        Dim new_ft As IFeatureTable = Nothing

        Try
            Dim new_ft_name As String = String.Format("zs_{0}_{1}", region_feature_table_name, grid_table_name)

            'create new table for output values
            If objTables.ContainsKey(new_ft_name) Then
                new_ft = objTables(new_ft_name)
            Else
                'create table
                new_ft = GetNewTable(new_ft_name, enumFeatureType.ftNonSpatial, True)

                'add column unEdID as primary key
                Dim col As DataColumn = New DataColumn
                col.DataType = GetType(System.String)
                col.ColumnName = "UNEDID"
                col.Caption = "UNEDID"
                col.MaxLength = 50
                new_ft.ColumnAdd(col)
                ' Making UNEDID unique and the primary key keeps one row per polygon, which is
                ' what the Select in the run relies on.
                new_ft.DataTable.Columns("UNEDID").Unique = True
                Dim prkey(0) As DataColumn
                prkey(0) = new_ft.DataTable.Columns("UNEDID")
                new_ft.DataTable.PrimaryKey = prkey

                'add new table to object list
                objTables.Add(new_ft_name, CType(new_ft, clsFeatureTable))
            End If

            'add columns for statistics of values
            CheckAndAddNumericColumn("area_polygon", "ZS: polygon area", GetType(System.Single), new_ft)
            CheckAndAddNumericColumn("area_grid", "ZS: area covered by grid", GetType(System.Single), new_ft)

            CheckAndAddNumericColumn("zs_values_count", "ZS: values count", GetType(System.Int32), new_ft)
            CheckAndAddNumericColumn("zs_variety_count", "ZS: values types count", GetType(System.Int32), new_ft)

            CheckAndAddNumericColumn("zs_majority_1_value", "ZS: major (1st) value", GetType(System.Single), new_ft)
            CheckAndAddNumericColumn("zs_majority_1_count", "ZS: major (1st) value count", GetType(System.Int32), new_ft)
            CheckAndAddNumericColumn("zs_majority_1_percentage", "ZS: major (1st) value percentage", GetType(System.Single), new_ft)

            CheckAndAddNumericColumn("zs_majority_2_value", "ZS: major (2nd) value", GetType(System.Single), new_ft)
            CheckAndAddNumericColumn("zs_majority_2_count", "ZS: major (2nd) value count", GetType(System.Int32), new_ft)
            CheckAndAddNumericColumn("zs_majority_2_percentage", "ZS: major (2nd) value percentage", GetType(System.Single), new_ft)

            CheckAndAddNumericColumn("zs_majority_3_value", "ZS: major (3rd) value", GetType(System.Single), new_ft)
            CheckAndAddNumericColumn("zs_majority_3_count", "ZS: major (3rd) value count", GetType(System.Int32), new_ft)
            CheckAndAddNumericColumn("zs_majority_3_percentage", "ZS: major (3rd) value percentage", GetType(System.Single), new_ft)

            CheckAndAddNumericColumn("zs_median_value", "ZS: median value", GetType(System.Single), new_ft)
            CheckAndAddNumericColumn("zs_median_count", "ZS: median value count", GetType(System.Int32), new_ft)
            CheckAndAddNumericColumn("zs_median_percentage", "ZS: median value percentage", GetType(System.Single), new_ft)

            CheckAndAddNumericColumn("zs_minority_value", "ZS: minor value", GetType(System.Single), new_ft)
            CheckAndAddNumericColumn("zs_minority_count", "ZS:  minor value count", GetType(System.Int32), new_ft)
            CheckAndAddNumericColumn("zs_minority_percentage", "ZS:  minor value percentage", GetType(System.Single), new_ft)


            ' The min, max, average and sum columns are added only on request. Once added, they
            ' stay in the table for later runs.
            If (boolIncludeBasicStatistic) Then
                CheckAndAddNumericColumn("zs_min_value", "ZS: min value", GetType(System.Single), new_ft)
                CheckAndAddNumericColumn("zs_max_value", "ZS: max value", GetType(System.Single), new_ft)
                CheckAndAddNumericColumn("zs_avrg_value", "ZS: average value", GetType(System.Single), new_ft)
                CheckAndAddNumericColumn("zs_sum_value", "ZS: sum of values", GetType(System.Single), new_ft)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmZonalStatistic:RunZonalStatistics_PointInPolygon", ex, "", "unEd")
            Me.Cursor = Cursors.Default
        End Try

        GetZonalStatisticFeatureTable = new_ft
    End Function

    ''' <summary>
    ''' Adds a column only if no column of that name exists yet, so repeated runs do not fail on
    ''' duplicates. Single and Double columns get a "decimals" extended property of 3.
    ''' </summary>
    Private Sub CheckAndAddNumericColumn(ByVal column_name As String, _
                                         ByVal column_caption As String, _
                                         ByVal data_type As Type, _
                                         ByRef output_table As IFeatureTable)

        If Not (output_table.DataTable.Columns.Contains(column_name)) Then
            'add new column
            Dim col As DataColumn = New DataColumn
            col.DataType = data_type
            col.ColumnName = column_name
            col.Caption = column_caption
            If (col.DataType Is GetType(System.Single) OrElse _
                col.DataType Is GetType(System.Double)) Then
                col.ExtendedProperties.Add("decimals", 3)
            End If
            output_table.ColumnAdd(col)
        End If
    End Sub

    ''' <summary>
    ''' Uses the first vertex of the source feature as its position. Because of the strict
    ''' comparisons, a point lying exactly on the bounding box edge is skipped before PointInPolygon
    ''' is called.
    ''' </summary>
    Private Sub SolvePointPositionAndValueInList(ByVal fTarget As IFeature, _
                                                 ByVal plExtend As IExtends, _
                                                 ByVal fSource As IFeature, _
                                                 ByVal strSourceColumn As String, _
                                                 ByVal sNoDataValue As Single, _
                                                 ByRef ListOfValues As List(Of Single), _
                                                 ByRef ListOfCounts As List(Of Integer))
        Dim p As unEdPoint = fSource.GraphicObject.Vertexes.Item(0)
        If (p.X > plExtend.Xmin AndAlso p.X < plExtend.Xmax AndAlso _
            p.Y > plExtend.Ymin AndAlso p.Y < plExtend.Ymax) Then
            If PointInPolygon(fTarget.GraphicObject.Vertexes, p) Then
                Dim sValue As Single = sNoDataValue
                ' A null attribute is counted under the no-data value, so points with null values
                ' still count toward the polygon's cells.
                If Not (fSource.DataRow.Item(strSourceColumn).GetType Is GetType(System.DBNull)) Then
                    sValue = Convert.ToSingle(fSource.DataRow.Item(strSourceColumn))
                End If

                'loop list of values
                'value not exist -> add new value with count 1
                If ListOfValues.Count < 1 Then
                    ListOfValues.Add(sValue)
                    ListOfCounts.Add(1)
                Else
                    ' Equal values share one entry whose count goes up by one, which keeps the two
                    ' lists the same length.
                    Dim iIndex = GetIndexOfValueInList(sValue, ListOfValues)
                    If iIndex < 0 Then
                        ListOfValues.Add(sValue)
                        ListOfCounts.Add(1)
                    Else
                        'value exist -> count++
                        Dim iValueCount = ListOfCounts(iIndex)
                        iValueCount += 1
                        ListOfCounts(iIndex) = iValueCount
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Expects both lists to be non-empty and sorted by ascending count. When boolFillValues is
    ''' True, results are added to the dictionary for a new row; otherwise they are written into
    ''' dt(0). Example: values [7,5,9] with counts [1,3,3] give 7 values of 3 kinds, majority 9 (3,
    ''' 42.857%), second 5, third 7, median 5 and minority 7.
    ''' </summary>
    Private Sub FillZonalStatisticTableByData(ByVal ListOfValues As List(Of Single), _
                                              ByVal ListOfCounts As List(Of Integer), _
                                              ByVal boolFillValues As Boolean, _
                                              ByVal boolIncludeBasicStatistic As Boolean, _
                                              ByRef values As Dictionary(Of String, Object), _
                                              ByRef dt As DataRow())
        Dim index As Integer = 0

        'the number of values in the zone
        If boolFillValues Then
            values.Add("zs_values_count", ListOfCounts.Sum)
            values.Add("zs_variety_count", ListOfCounts.Count)
        Else
            dt(0).Item("zs_values_count") = ListOfCounts.Sum
            dt(0).Item("zs_variety_count") = ListOfCounts.Count
        End If

        'the most common value (majority)
        index = ListOfCounts.Count - 1
        If boolFillValues Then
            values.Add("zs_majority_1_value", ListOfValues(index))
            values.Add("zs_majority_1_count", ListOfCounts(index))
            values.Add("zs_majority_1_percentage", (100 * (ListOfCounts(index) / ListOfCounts.Sum)))
        Else
            dt(0).Item("zs_majority_1_value") = ListOfValues(index)
            dt(0).Item("zs_majority_1_count") = ListOfCounts(index)
            dt(0).Item("zs_majority_1_percentage") = (100 * (ListOfCounts(index) / ListOfCounts.Sum))
        End If

        'the second most common value
        If Not (ListOfCounts.Count <= 1) Then
            index = ListOfCounts.Count - 2
            If boolFillValues Then
                values.Add("zs_majority_2_value", ListOfValues(index))
                values.Add("zs_majority_2_count", ListOfCounts(index))
                values.Add("zs_majority_2_percentage", (100 * (ListOfCounts(index) / ListOfCounts.Sum)))
            Else
                dt(0).Item("zs_majority_2_value") = ListOfValues(index)
                dt(0).Item("zs_majority_2_count") = ListOfCounts(index)
                dt(0).Item("zs_majority_2_percentage") = (100 * (ListOfCounts(index) / ListOfCounts.Sum))
            End If
        Else
            If boolFillValues Then
                values.Add("zs_majority_2_value", DBNull.Value)
                values.Add("zs_majority_2_count", DBNull.Value)
                values.Add("zs_majority_2_percentage", DBNull.Value)
            Else
                dt(0).Item("zs_majority_2_value") = DBNull.Value
                dt(0).Item("zs_majority_2_count") = DBNull.Value
                dt(0).Item("zs_majority_2_percentage") = DBNull.Value
            End If
        End If


        'the third most common value
        If Not (ListOfCounts.Count <= 2) Then
            index = ListOfCounts.Count - 3
            If boolFillValues Then
                values.Add("zs_majority_3_value", ListOfValues(index))
                values.Add("zs_majority_3_count", ListOfCounts(index))
                values.Add("zs_majority_3_percentage", (100 * (ListOfCounts(index) / ListOfCounts.Sum)))
            Else
                dt(0).Item("zs_majority_3_value") = ListOfValues(index)
                dt(0).Item("zs_majority_3_count") = ListOfCounts(index)
                dt(0).Item("zs_majority_3_percentage") = (100 * (ListOfCounts(index) / ListOfCounts.Sum))
            End If
        Else
            If boolFillValues Then
                values.Add("zs_majority_3_value", DBNull.Value)
                values.Add("zs_majority_3_count", DBNull.Value)
                values.Add("zs_majority_3_percentage", DBNull.Value)
            Else
                dt(0).Item("zs_majority_3_value") = DBNull.Value
                dt(0).Item("zs_majority_3_count") = DBNull.Value
                dt(0).Item("zs_majority_3_percentage") = DBNull.Value
            End If
        End If

        'the median
        If Not (ListOfCounts.Count <= 2) Then
            ' Takes the entry in the middle of the count-sorted list, not the median of the values
            ' themselves. Integer division truncates, so 3 entries give index 1, 4 give 2 and 5 give
            ' 2.
            index = ListOfCounts.Count \ 2
            ' Like the majority columns, the median percentage is the entry's count divided by the
            ' total count, times 100.
            If boolFillValues Then
                values.Add("zs_median_value", ListOfValues(index))
                values.Add("zs_median_count", ListOfCounts(index))
                values.Add("zs_median_percentage", (100 * (ListOfCounts(index) / ListOfCounts.Sum)))
            Else
                dt(0).Item("zs_median_value") = ListOfValues(index)
                dt(0).Item("zs_median_count") = ListOfCounts(index)
                dt(0).Item("zs_median_percentage") = (100 * (ListOfCounts(index) / ListOfCounts.Sum))
            End If
        Else
            If boolFillValues Then
                values.Add("zs_median_value", DBNull.Value)
                values.Add("zs_median_count", DBNull.Value)
                values.Add("zs_median_percentage", DBNull.Value)
            Else
                dt(0).Item("zs_median_value") = DBNull.Value
                dt(0).Item("zs_median_count") = DBNull.Value
                dt(0).Item("zs_median_percentage") = DBNull.Value
            End If
        End If

        'the least common value
        index = 0
        ' Index 0 holds the smallest count. With a single entry, the minority and the majority are
        ' the same value.
        If boolFillValues Then
            values.Add("zs_minority_value", ListOfValues(index))
            values.Add("zs_minority_count", ListOfCounts(index))
            values.Add("zs_minority_percentage", (100 * (ListOfCounts(index) / ListOfCounts.Sum)))
        Else
            dt(0).Item("zs_minority_value") = ListOfValues(index)
            dt(0).Item("zs_minority_count") = ListOfCounts(index)
            dt(0).Item("zs_minority_percentage") = (100 * (ListOfCounts(index) / ListOfCounts.Sum))
        End If

        ' Each value is repeated as many times as its count, so the average and sum are weighted
        ' by count, while min and max come from the distinct values. For [7,5,9] with counts
        ' [1,3,3], the sum is 7+15+27 = 49 and the average is 7. Padded no-data cells are included
        ' in these figures.
        If boolIncludeBasicStatistic Then
            'other values
            Dim listAllValues As List(Of Single) = New List(Of Single)
            Dim i As Integer
            Dim j As Integer
            For i = 0 To ListOfCounts.Count - 1
                For j = 0 To ListOfCounts(i) - 1
                    listAllValues.Add(ListOfValues(i))
                Next
            Next

            If boolFillValues Then
                values.Add("zs_min_value", ListOfValues.Min)
                values.Add("zs_max_value", ListOfValues.Max)
                values.Add("zs_avrg_value", listAllValues.ToArray.Average)
                values.Add("zs_sum_value", listAllValues.ToArray.Sum)
            Else
                dt(0).Item("zs_min_value") = ListOfValues.Min
                dt(0).Item("zs_max_value") = ListOfValues.Max
                dt(0).Item("zs_avrg_value") = listAllValues.ToArray.Average
                dt(0).Item("zs_sum_value") = listAllValues.ToArray.Sum
            End If
        End If
    End Sub
End Class
