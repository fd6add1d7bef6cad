' Moves data between the feature tables in objTables in one of four modes held in intWhatTask.
' Mode 0 copies a value from the nearest source feature, mode 1 aggregates source values into
' regions by sum, average or weighted average, mode 2 copies from the containing source region,
' and mode 3 copies geometry by a matching key column. A radio button clears all lists and runs a
' PrepareDialogFor method that sets intWhatTask before filling the target tables, because each
' selection raises the next list handler and those handlers read intWhatTask. Apply dispatches to
' the matching Run method, which walks the target features, writes their DataRow or vertexes and
' reports progress.
Imports sellaTia.TypeLib

Friend Class unEdFrmDataAggregation
    ''' <summary>
    ''' Help provider handed to SetHelpNavigatorAttributes together with the form in the
    ''' constructor.
    ''' </summary>
    Private hlp As HelpProvider

    Public Sub New()
        InitializeComponent()
        ' Called after InitializeComponent, once the designer-created controls exist.
        SetHelpNavigatorAttributes(hlp, Me)
    End Sub

    ''' <summary>
    ''' Besides the two values in the trailing note, 2 means assignment from the containing region
    ''' and 3 means geometry assignment. The table and column handlers and cmdApply_Click all branch
    ''' on this value, so it must be set before any list is filled.
    ''' </summary>
    Private intWhatTask As Integer = 0 ' 0 = Assign data, 1 = Aggregate data

    ''' <summary>
    ''' Sentinel texts that stand in for a column name. In mode 1 they are inserted as the first
    ''' entry of the source and weight column lists for edge and region sources. RunAggregation
    ''' compares the selected text with them by exact string equality and then computes length or
    ''' area instead of reading a DataRow column.
    ''' </summary>
    Private EDGE_LENGTH As String = "f()=edge length"
    Private REGION_AREA As String = "f()=region area"

    ''' <summary>
    ''' Localizes the form and replaces both sentinel texts with their localized versions before
    ''' checking the first mode button. This keeps the column lists built with the same strings that
    ''' RunAggregation later compares against.
    ''' </summary>
    Private Sub unEdFrmDataAggregation_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        UpdateLanguageOfForm(Me, True)
        EDGE_LENGTH = UpdateLanguageOfItem("unEdFrmDataAggregation.function_length")
        REGION_AREA = UpdateLanguageOfItem("unEdFrmDataAggregation.function_area")

        ' Setting Checked raises rbAssignmentByMinimalDistance_CheckedChanged, which builds the
        ' dialog for mode 0.
        rbAssignmentByMinimalDistance.Checked = True
    End Sub

    ''' <summary>
    ''' CheckedChanged fires both for the button being cleared and for the one being set. The
    ''' Checked test means only the newly chosen mode rebuilds the dialog, once per switch. The
    ''' three handlers below follow the same pattern.
    ''' </summary>
    Private Sub rbAssignmentByMinimalDistance_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbAssignmentByMinimalDistance.CheckedChanged
        If rbAssignmentByMinimalDistance.Checked = True Then
            ' Clearing comes first because the Prepare methods only add entries; without it,
            ' tables from the previous mode would stay in the lists.
            PrepareDialogForDisplaying()
            PrepareDialogForAssignmentByMinimalDistance()
        End If
    End Sub

    Private Sub rbAssignmentByInPolygon_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbAssignmentByInPolygon.CheckedChanged
        If rbAssignmentByInPolygon.Checked = True Then
            PrepareDialogForDisplaying()
            PrepareDialogForAssignmentByInPolygon()
        End If
    End Sub

    Private Sub rbAggregation_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbAggregation.CheckedChanged
        If rbAggregation.Checked = True Then
            PrepareDialogForDisplaying()
            PrepareDialogForAggregation()
        End If
    End Sub

    Private Sub rbGeometryAssignment_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbGeometryAssignment.CheckedChanged
        If rbGeometryAssignment.Checked = True Then
            PrepareDialogForDisplaying()
            PrepareDialogForGeometryAssignment()
        End If
    End Sub

    ''' <summary>
    ''' Shows a status text for the current mode (modes 0, 2 and 3 share the assigning text) and
    ''' starts the progress display. It runs the chosen task only when a target table is selected,
    ''' then always ends progress, clears the status and asks the main window to refresh its data
    ''' list. The dialog stays open, so Apply can be pressed again with other settings.
    ''' </summary>
    Private Sub cmdApply_Click(sender As System.Object, e As System.EventArgs) Handles cmdApply.Click
        Try
            Dim s As New unEdServis

            If intWhatTask = 0 Then
                s.StatusValue(UpdateLanguageOfItem("status.assigning_data"))
            ElseIf intWhatTask = 1 Then
                s.StatusValue(UpdateLanguageOfItem("status.aggregating_data"))
            ElseIf intWhatTask = 2 Then
                s.StatusValue(UpdateLanguageOfItem("status.assigning_data"))
            ElseIf intWhatTask = 3 Then
                s.StatusValue(UpdateLanguageOfItem("status.assigning_data"))
            End If

            s.StartProgress()

            ' With no target table selected, for example when objTables holds no table of a
            ' suitable feature type, no task runs. The progress start and end and the data list
            ' refresh still happen.
            If cbTargetTable.SelectedIndex > -1 Then

                Me.Cursor = Cursors.WaitCursor

                If intWhatTask = 0 Then
                    RunAssignmentByMinimalDistance(s)
                ElseIf intWhatTask = 1 Then
                    RunAggregation(s)
                ElseIf intWhatTask = 2 Then
                    RunAssignmentByInPolygon(s)
                ElseIf intWhatTask = 3 Then
                    RunGeometryAssignment(s)
                    ' Only mode 3 changes vertexes; the other modes write DataRow values only, so
                    ' a redraw is requested just here.
                    s.Redraw()
                End If

                Me.Cursor = Cursors.Default


            End If

            s.EndProgress()
            s.ClearStatus()

            s = Nothing

            ' Looks the main window up among the open forms by name and casts it to unEdMDIForm so
            ' its data list is refreshed after every Apply.
            DirectCast(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm).RefreshListOfData()

        Catch ex As Exception
            ' Each Run method catches and logs its own errors, so exceptions reaching this point
            ' come from the calls around them. The cursor is reset here because the normal reset
            ' above was skipped.
            GlobalWriteError("unEdFrmDataAggregation:cmdApply_Click", ex, "", "unEd")
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        ' Cancel is the only path in this form that closes the dialog and sets a DialogResult.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the target column list and the source table list for the chosen target table
    ''' according to intWhatTask. It indexes Items with SelectedIndex directly, so it relies on
    ''' being raised with a valid selection. The Prepare methods provide that by setting
    ''' SelectedIndex to 0 only when the list has entries.
    ''' </summary>
    Private Sub cbTargetTable_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbTargetTable.SelectedIndexChanged
        ' clear combobox with target columns
        cbTargetColumn.Items.Clear()

        ' Modes 0 and 2 copy a raw value into this column, so every column is offered except
        ' Object and Byte() typed ones and names listed in unEdSystemColumns.
        If intWhatTask = 0 OrElse intWhatTask = 2 Then
            Dim tab As DataTable = objTables.Item(cbTargetTable.Items.Item(cbTargetTable.SelectedIndex).ToString).DataTable
            For Each column As DataColumn In tab.Columns
                If Not column.DataType = GetType(Object) AndAlso
                    Not column.DataType = GetType(Byte()) AndAlso
                    Not unEdSystemColumns.Contains(column.ColumnName) Then
                    cbTargetColumn.Items.Add(column.ColumnName)
                End If
            Next

        ElseIf intWhatTask = 1 Then
            ' Aggregation writes a Double result, so only integer, Single, Double and Decimal
            ' columns are offered. OBJECTID is left out even when it is numeric.
            Dim tab As DataTable = objTables.Item(cbTargetTable.Items.Item(cbTargetTable.SelectedIndex).ToString).DataTable
            For Each column As DataColumn In tab.Columns
                If (column.DataType = GetType(Int16) OrElse
                    column.DataType = GetType(Int32) OrElse
                    column.DataType = GetType(Int64) OrElse
                    column.DataType = GetType(Single) OrElse
                    column.DataType = GetType(Double) OrElse
                    column.DataType = GetType(Decimal)) Then
                    If Not String.Equals(column.ColumnName, "OBJECTID") Then
                        cbTargetColumn.Items.Add(column.ColumnName)
                    End If

                End If
            Next

        ElseIf intWhatTask = 3 Then
            ' In mode 3 the target column is the join key. Only Int16, Int32, Int64 and String
            ' columns qualify, and RunGeometryAssignment quotes the key in its filter only when
            ' the column is String.
            Dim tab As DataTable = objTables.Item(cbTargetTable.Items.Item(cbTargetTable.SelectedIndex).ToString).DataTable
            For Each column As DataColumn In tab.Columns
                If (column.DataType = GetType(Int16) OrElse
                    column.DataType = GetType(Int32) OrElse
                    column.DataType = GetType(Int64) OrElse
                    column.DataType = GetType(String)) Then

                    cbTargetColumn.Items.Add(column.ColumnName)
                End If
            Next
        End If

        ' Selecting the first column raises cbTargetColumn_SelectedIndexChanged. In mode 3 that
        ' handler builds source columns against the source table currently selected. The rebuild
        ' of the source table list below then selects a source and builds them again.
        If cbTargetColumn.Items.Count > 0 Then cbTargetColumn.SelectedIndex = 0

        ' clear combobox with source tables
        cbSourceTable.Items.Clear()

        If intWhatTask = 0 Then ' if we assign attribute data to feature data selected by minimal distance
            ' Mode 0 always offers point tables as sources and offers edge tables only when the
            ' target is an edge table. A point target therefore gets only point sources, while an
            ' edge target gets both; the target table itself is never listed.
            For Each tab As KeyValuePair(Of String, clsFeatureTable) In objTables
                If tab.Value.FeatureType = enumFeatureType.Point Then
                    ' if we assign data to vertexes, source table can be point, multipoint
                    If Not String.Equals(tab.Key, cbTargetTable.Items.Item(cbTargetTable.SelectedIndex).ToString) Then cbSourceTable.Items.Add(tab.Key)

                ElseIf objTables.Item(cbTargetTable.Items.Item(cbTargetTable.SelectedIndex).ToString).FeatureType = enumFeatureType.Edge AndAlso
                    tab.Value.FeatureType = enumFeatureType.Edge Then
                    ' if we assign data to edges, source table must be same feature type
                    If Not String.Equals(tab.Key, cbTargetTable.Items.Item(cbTargetTable.SelectedIndex).ToString) Then cbSourceTable.Items.Add(tab.Key)
                End If
            Next

        ElseIf intWhatTask = 1 Then ' if we aggregate data back to regions
            ' Mode 1 accepts every point, edge or region table other than the target. Because
            ' targets are region tables, another region table can be a source, and it is later
            ' clipped against each target region.
            For Each tab As KeyValuePair(Of String, clsFeatureTable) In objTables
                If tab.Value.FeatureType = enumFeatureType.Point OrElse
                    tab.Value.FeatureType = enumFeatureType.Edge OrElse
                    tab.Value.FeatureType = enumFeatureType.Region Then
                    If Not String.Equals(tab.Key, cbTargetTable.Items.Item(cbTargetTable.SelectedIndex).ToString) Then cbSourceTable.Items.Add(tab.Key)
                End If
            Next

        ElseIf intWhatTask = 2 Then ' if we assign data by in polygon (source must be region)
            ' Mode 2 uses every region table as a source. The target cannot appear here because
            ' mode 2 targets are point or edge tables only.
            For Each tab As KeyValuePair(Of String, clsFeatureTable) In objTables
                If tab.Value.FeatureType = enumFeatureType.Region Then
                    cbSourceTable.Items.Add(tab.Key)
                End If
            Next

        ElseIf intWhatTask = 3 Then
            ' if we assign shapes to attribute data, we should list all tables with shapes (not standalone tables)
            Dim selected_table_feature_type As enumFeatureType = objTables.Item(cbTargetTable.Items.Item(cbTargetTable.SelectedIndex).ToString).FeatureType

            ' Mode 3 sources must share the target's feature type and exclude the target itself;
            ' for example, a region target lists only the other region tables.
            For Each tab As KeyValuePair(Of String, clsFeatureTable) In objTables
                If tab.Value.FeatureType = selected_table_feature_type AndAlso
                    Not String.Equals(tab.Key, cbTargetTable.Items.Item(cbTargetTable.SelectedIndex).ToString) Then

                    cbSourceTable.Items.Add(tab.Key)
                End If
            Next
        End If

        ' Selecting the first source raises cbSourceTable_SelectedIndexChanged, which fills the
        ' source and weight column lists.
        If cbSourceTable.Items.Count > 0 Then cbSourceTable.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Fills the source column list from the selected source table, and in modes 0 and 1 the weight
    ''' column list as well, then selects the first entry of each non-empty list.
    ''' </summary>
    Private Sub cbSourceTable_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbSourceTable.SelectedIndexChanged
        cbSourceColumn.Items.Clear()

        If intWhatTask = 0 Then ' if we assign attribute data to feature data selected by minimal distance
            ' Uses the same column filter as the mode 0 target list. The weight list is filled
            ' too, although the weight controls stay disabled in this mode.
            Dim tab As DataTable = objTables.Item(cbSourceTable.Items.Item(cbSourceTable.SelectedIndex).ToString).DataTable

            For Each column As DataColumn In tab.Columns
                If Not column.DataType = GetType(Object) AndAlso
                    Not column.DataType = GetType(Byte()) AndAlso
                    Not unEdSystemColumns.Contains(column.ColumnName) Then
                    cbSourceColumn.Items.Add(column.ColumnName)
                    cbWeightedColumn.Items.Add(column.ColumnName)
                End If
            Next

        ElseIf intWhatTask = 1 Then ' if we aggregate data back to regions
            ' The weight list is cleared here only in mode 1, where it is rebuilt from the
            ' source's numeric columns.
            cbWeightedColumn.Items.Clear() ' clear combobox of weighted column

            ' A source table may have no DataTable. In that case no columns are listed and only
            ' the length or area entry below, if any, is offered, so aggregation can still work
            ' from geometry alone.
            If objTables.Item(cbSourceTable.Items.Item(cbSourceTable.SelectedIndex).ToString).DataTable IsNot Nothing Then
                Dim tabAA As DataTable = objTables.Item(cbSourceTable.Items.Item(cbSourceTable.SelectedIndex).ToString).DataTable
                For Each column As DataColumn In tabAA.Columns
                    If (column.DataType = GetType(Int16) OrElse column.DataType = GetType(Int32) OrElse column.DataType = GetType(Int64) OrElse column.DataType = GetType(Single) OrElse column.DataType = GetType(Double) OrElse column.DataType = GetType(Decimal)) AndAlso Not String.Equals(column.ColumnName, "OBJECTID") Then
                        cbSourceColumn.Items.Add(column.ColumnName)
                        cbWeightedColumn.Items.Add(column.ColumnName)
                    End If
                Next
            End If

            ' list feature length or area as aggregate function
            Select Case objTables.Item(cbSourceTable.Items.Item(cbSourceTable.SelectedIndex).ToString).FeatureType
                ' The function entry goes to index 0 so it becomes the default selection below.
                ' For example, an edge source with a Double column LEN yields the list
                ' EDGE_LENGTH, LEN, while a point source gets no function entry at all.
                Case enumFeatureType.Edge
                    cbSourceColumn.Items.Insert(0, EDGE_LENGTH)
                    cbWeightedColumn.Items.Insert(0, EDGE_LENGTH)
                Case enumFeatureType.Region
                    cbSourceColumn.Items.Insert(0, REGION_AREA)
                    cbWeightedColumn.Items.Insert(0, REGION_AREA)
            End Select

        ElseIf intWhatTask = 2 Then
            ' if we assign data by inPolygon, we need all columns to list
            Dim tab As DataTable = objTables.Item(cbSourceTable.Items.Item(cbSourceTable.SelectedIndex).ToString).DataTable

            ' Mode 2 lists the same non-system plain columns as mode 0 but fills no weight list.
            For Each column As DataColumn In tab.Columns
                If Not column.DataType = GetType(Object) AndAlso
                    Not column.DataType = GetType(Byte()) AndAlso
                    Not unEdSystemColumns.Contains(column.ColumnName) Then
                    cbSourceColumn.Items.Add(column.ColumnName)
                End If
            Next

        ElseIf intWhatTask = 3 Then
            ' if we assign shapes to attribyte data, we must list only columns of same data type as choosed as identifier
            Dim tab_src As DataTable = objTables.Item(cbSourceTable.Items.Item(cbSourceTable.SelectedIndex).ToString).DataTable
            ' Mode 3 offers only source columns whose DataType equals that of the chosen target
            ' key, so the filter built in RunGeometryAssignment compares like types. An Int32 key
            ' lists only Int32 source columns, not Int64 ones.
            Dim tab_target As DataTable = objTables.Item(cbTargetTable.Items.Item(cbTargetTable.SelectedIndex).ToString).DataTable
            ' Needs a selected target column; cbTargetTable_SelectedIndexChanged selects the first
            ' one whenever that list is not empty.
            Dim src_column_name As String = cbTargetColumn.Items.Item(cbTargetColumn.SelectedIndex).ToString

            For Each column As DataColumn In tab_src.Columns
                If column.DataType = tab_target.Columns(src_column_name).DataType Then
                    cbSourceColumn.Items.Add(column.ColumnName)
                End If
            Next
        End If

        ' The Run methods read these selections. The weight list keeps its selection even while
        ' its controls are disabled.
        If cbSourceColumn.Items.Count > 0 Then cbSourceColumn.SelectedIndex = 0
        If cbWeightedColumn.Items.Count > 0 Then cbWeightedColumn.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' In mode 3 a new key column can have a different data type, so the source column list is
    ''' rebuilt with the same type filter as in cbSourceTable_SelectedIndexChanged. The count check
    ''' skips the rebuild while the source table list is still empty, as it is right after a mode
    ''' switch when the target handler selects a column before listing sources.
    ''' </summary>
    Private Sub cbTargetColumn_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbTargetColumn.SelectedIndexChanged
        If intWhatTask = 3 AndAlso cbSourceTable.Items.Count > 0 Then
            ' if we assign shapes to attribyte data, we must list only columns of same data type as choosed as identifier
            cbSourceColumn.Items.Clear()

            Dim tab_src As DataTable = objTables.Item(cbSourceTable.Items.Item(cbSourceTable.SelectedIndex).ToString).DataTable
            Dim tab_target As DataTable = objTables.Item(cbTargetTable.Items.Item(cbTargetTable.SelectedIndex).ToString).DataTable
            Dim src_column_name As String = cbTargetColumn.Items.Item(cbTargetColumn.SelectedIndex).ToString

            For Each column As DataColumn In tab_src.Columns
                If column.DataType = tab_target.Columns(src_column_name).DataType Then
                    cbSourceColumn.Items.Add(column.ColumnName)
                End If
            Next

            If cbSourceColumn.Items.Count > 0 Then cbSourceColumn.SelectedIndex = 0
        End If
    End Sub

    Private Sub cbFunction_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbFunction.SelectedIndexChanged
        ' Index 2 is the third entry added in PrepareDialogForAggregation, weighted average.
        ' RunAggregation uses the same indexes (0 sum, 1 average, 2 weighted average), so the Add
        ' order there must stay in step with both.
        If cbFunction.SelectedIndex = 2 Then ' weighted average
            lblWeightedColumn.Enabled = True
            cbWeightedColumn.Enabled = True
        Else
            lblWeightedColumn.Enabled = False
            cbWeightedColumn.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Empties all lists and the value box so the following Prepare method starts from nothing.
    ''' Each Prepare method then sets its own value text and control states.
    ''' </summary>
    Private Sub PrepareDialogForDisplaying()
        Try
            ' clear comboboxes
            cbTargetTable.Items.Clear()
            cbTargetColumn.Items.Clear()
            cbSourceTable.Items.Clear()
            cbSourceColumn.Items.Clear()

            ' Only PrepareDialogForAggregation refills the function list, so in the other modes it
            ' stays empty with SelectedIndex at -1.
            cbFunction.Items.Clear()
            cbWeightedColumn.Items.Clear()

            txtValue.Text = String.Empty

        Catch ex As Exception
            GlobalWriteError("unEdFrmDataAggregation:PrepareDialogForDisplaying", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Mode 0 setup: the value box becomes the largest allowed search distance, and point or edge
    ''' tables are the targets.
    ''' </summary>
    Private Sub PrepareDialogForAssignmentByMinimalDistance()
        Try
            ' Set before the target list is filled, because selecting its first entry runs
            ' cbTargetTable_SelectedIndexChanged, which reads this value.
            intWhatTask = 0

            lblFunction.Enabled = False
            cbFunction.Enabled = False
            lblWeightedColumn.Enabled = False
            cbWeightedColumn.Enabled = False
            lblValue.Enabled = True
            lblValue.Text = UpdateLanguageOfItem("unEdFrmDataAggregation.lblValue.Text_0")
            txtValue.Enabled = True
            ' Default distance limit parsed by RunAssignmentByMinimalDistance; a source whose
            ' centroid is farther than this from a target is never matched.
            txtValue.Text = "2"

            For Each tab As KeyValuePair(Of String, clsFeatureTable) In objTables
                If tab.Value.FeatureType = enumFeatureType.Point OrElse
                    tab.Value.FeatureType = enumFeatureType.Edge Then
                    ' target layer can be point or edge
                    cbTargetTable.Items.Add(tab.Key)
                End If
            Next
            If cbTargetTable.Items.Count > 0 Then cbTargetTable.SelectedIndex = 0

        Catch ex As Exception
            GlobalWriteError("unEdFrmDataAggregation:PrepareDialogForAssignmentByMinimalDistance", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Mode 2 setup with the value box disabled. Region tables are listed as sources first, then
    ''' the target list is filled. Selecting the first target runs
    ''' cbTargetTable_SelectedIndexChanged, which clears the source list and refills it with the
    ''' same region tables, so the first fill only remains when no point or edge table exists.
    ''' </summary>
    Private Sub PrepareDialogForAssignmentByInPolygon()
        Try
            intWhatTask = 2

            lblFunction.Enabled = False
            cbFunction.Enabled = False
            lblWeightedColumn.Enabled = False
            cbWeightedColumn.Enabled = False
            lblValue.Enabled = False
            lblValue.Text = UpdateLanguageOfItem("unEdFrmDataAggregation.lblValue.Text_2")
            txtValue.Enabled = False
            txtValue.Text = "-"

            ' source layer can be only region
            For Each tab As KeyValuePair(Of String, clsFeatureTable) In objTables
                If tab.Value.FeatureType = enumFeatureType.Region Then
                    cbSourceTable.Items.Add(tab.Key)
                End If
            Next
            ' This raises cbSourceTable_SelectedIndexChanged before any target is chosen. In mode
            ' 2 that handler reads only the source table, so it works with the target list still
            ' empty.
            If cbSourceTable.Items.Count > 0 Then cbSourceTable.SelectedIndex = 0

            For Each tab As KeyValuePair(Of String, clsFeatureTable) In objTables
                If tab.Value.FeatureType = enumFeatureType.Point OrElse
                    tab.Value.FeatureType = enumFeatureType.Edge Then
                    ' target layer can be point or edge
                    cbTargetTable.Items.Add(tab.Key)
                End If
            Next
            If cbTargetTable.Items.Count > 0 Then cbTargetTable.SelectedIndex = 0

        Catch ex As Exception
            GlobalWriteError("unEdFrmDataAggregation:PrepareDialogForAssignmentByInPolygon", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Mode 1 setup: the function list gets sum, average and weighted average in that order, and
    ''' only region tables can be targets.
    ''' </summary>
    Private Sub PrepareDialogForAggregation()
        Try
            intWhatTask = 1

            lblFunction.Enabled = True
            cbFunction.Enabled = True
            lblWeightedColumn.Enabled = False
            cbWeightedColumn.Enabled = False
            lblValue.Enabled = False
            lblValue.Text = UpdateLanguageOfItem("unEdFrmDataAggregation.lblValue.Text")
            txtValue.Enabled = False
            txtValue.Text = String.Empty

            With cbFunction.Items
                .Add(UpdateLanguageOfItem("unEdFrmDataAggregation.function_sum"))
                .Add(UpdateLanguageOfItem("unEdFrmDataAggregation.function_average"))
                .Add(UpdateLanguageOfItem("unEdFrmDataAggregation.function_weighted_average"))
            End With
            ' Raises cbFunction_SelectedIndexChanged, which keeps the weight controls disabled for
            ' sum.
            cbFunction.SelectedIndex = 0

            For Each tab As KeyValuePair(Of String, clsFeatureTable) In objTables
                If tab.Value.FeatureType = enumFeatureType.Region Then
                    cbTargetTable.Items.Add(tab.Key)
                End If
            Next
            If cbTargetTable.Items.Count > 0 Then cbTargetTable.SelectedIndex = 0

        Catch ex As Exception
            GlobalWriteError("unEdFrmDataAggregation:PrepareDialogForAggregation", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Mode 3 setup: any point, edge or region table can be a target, and sources are later limited
    ''' to the same feature type.
    ''' </summary>
    Private Sub PrepareDialogForGeometryAssignment()
        Try
            intWhatTask = 3

            lblFunction.Enabled = False
            cbFunction.Enabled = False
            lblWeightedColumn.Enabled = False
            cbWeightedColumn.Enabled = False
            lblValue.Enabled = False
            lblValue.Text = UpdateLanguageOfItem("unEdFrmDataAggregation.lblValue.Text_2")
            txtValue.Enabled = False
            txtValue.Text = "-"

            ' target layer can be point, edge or region
            For Each tab As KeyValuePair(Of String, clsFeatureTable) In objTables
                If tab.Value.FeatureType = enumFeatureType.Point OrElse
                    tab.Value.FeatureType = enumFeatureType.Edge OrElse
                    tab.Value.FeatureType = enumFeatureType.Region Then
                    cbTargetTable.Items.Add(tab.Key)
                End If
            Next
            If cbTargetTable.Items.Count > 0 Then cbTargetTable.SelectedIndex = 0

        Catch ex As Exception
            GlobalWriteError("unEdFrmDataAggregation:PrepareDialogForGeometryAssignment", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Mode 0 worker. For each target feature, or only the selected ones when chkTargetSelectedOnly
    ''' is ticked, it finds the nearest source within the distance in txtValue via
    ''' GetClosestFeatureToAssign. It then copies the chosen source column into the target column.
    ''' Any error is logged and ends the loop.
    ''' </summary>
    Private Sub RunAssignmentByMinimalDistance(ByRef s As unEdServis) ' MinimalDistance
        Try
            Dim target_table_name As String = cbTargetTable.Items.Item(cbTargetTable.SelectedIndex).ToString
            ' Read without a check, so a target column must be selected.
            Dim target_column_name As String = cbTargetColumn.Items.Item(cbTargetColumn.SelectedIndex).ToString
            Dim src_table_name As String = cbSourceTable.Items.Item(cbSourceTable.SelectedIndex).ToString

            Dim src_column_name As String = String.Empty
            If cbSourceColumn.SelectedIndex > -1 Then
                src_column_name = cbSourceColumn.Items.Item(cbSourceColumn.SelectedIndex).ToString
            End If

            Dim weighted_column_name As String = String.Empty
            If cbWeightedColumn.SelectedIndex > -1 Then
                weighted_column_name = cbWeightedColumn.Items.Item(cbWeightedColumn.SelectedIndex).ToString
            End If

            ' only selected objects from source?
            Dim bIsSourceSelectedOnly As Boolean = False
            If chkSourceSelectedOnly.Checked = True Then bIsSourceSelectedOnly = True

            ' parse base minimal distance
            Dim base_min_dist As Double = 1.0

            ' Double.TryParse uses the current culture and leaves 0 in the output on failure, so
            ' the value is reset. Text that does not parse, such as abc, removes the distance
            ' limit, while 2 limits matches to distance 2. A negative number lets nothing match,
            ' because distances are taken as absolute values.
            If Double.TryParse(txtValue.Text, base_min_dist) = False Then base_min_dist = Double.MaxValue

            ' counters, vars
            Dim n As Integer = objTables.Item(target_table_name).Features.Count

            ' n becomes the last index. An empty target table skips the loop, and progress is
            ' never updated.
            If n > 0 Then
                n = n - 1

                Dim bIsFeatureOk As Boolean = False
                Dim objFeature As IFeature = Nothing
                Dim objClosestObject As IFeature = Nothing

                For f = 0 To n
                    ' Target features are checked for Nothing and, optionally, for selection, but
                    ' not for the Enabled flag that source features must carry.
                    objFeature = objTables.Item(target_table_name).Features.Item(f)

                    If objFeature Is Nothing Then
                        bIsFeatureOk = False
                    Else
                        bIsFeatureOk = True
                        If chkTargetSelectedOnly.Checked AndAlso objFeature.Selected = False Then bIsFeatureOk = False
                    End If

                    ' assign data to selected (or all) features
                    If bIsFeatureOk = True Then
                        ' look for feature with smallest distance
                        objClosestObject = GetClosestFeatureToAssign(objFeature, src_table_name, bIsSourceSelectedOnly, base_min_dist)

                        ' When no source lies within the limit, the target value is left as it was
                        ' rather than cleared.
                        If objClosestObject IsNot Nothing Then
                            ' The source value is stored as is, and conversion to the target
                            ' column's type is left to the DataRow. A failing conversion ends the
                            ' run through the catch below.
                            objFeature.DataRow.Item(target_column_name) = objClosestObject.DataRow.Item(src_column_name)
                        End If
                    End If

                    ' update progress bar
                    s.ProgressValue(CInt(100 * (f + 1) / (n + 1)))
                Next

            End If

        Catch ex As Exception
            GlobalWriteError("unEdFrmDataAggregation:RunAssignmentByMinimalDistance", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the source feature whose centroid is nearest to the target's centroid, among enabled
    ''' features (and selected ones when asked) within base_min_dist. It returns Nothing when none
    ''' qualifies or after logging an error. Because the test is &gt;=, a source exactly at the
    ''' limit matches, and on equal distances the later feature wins: with limit 2 and distances 3,
    ''' 1.5, 1.5 the third feature is returned.
    ''' </summary>
    Private Function GetClosestFeatureToAssign(ByVal target_feature As IFeature, ByVal src_table_name As String, ByVal selected_src_only As Boolean, ByVal base_min_dist As Double) As IFeature
        Dim closest_object As IFeature = Nothing

        Try
            If objTables.Item(src_table_name).Features.Count > 0 Then
                Dim centroid As unEdPoint = GetCentroidOfGraphicObject(target_feature.GraphicObject)
                ' Starting from the limit instead of the first distance is what enforces it, since
                ' any source farther than base_min_dist never passes the comparison.
                Dim min_dist As Double = base_min_dist
                Dim current_dist As Double = 0

                Dim x As Integer = objTables.Item(src_table_name).Features.Count - 1
                Dim bIsFeatureOk As Boolean = False

                For i = 0 To x
                    If objTables.Item(src_table_name).Features.Item(i) IsNot Nothing AndAlso objTables.Item(src_table_name).Features.Item(i).Enabled = True Then
                        bIsFeatureOk = True
                        If selected_src_only = True AndAlso objTables.Item(src_table_name).Features.Item(i).Selected = False Then bIsFeatureOk = False

                        If bIsFeatureOk = True Then
                            ' Measured between centroids only, not between the closest parts of
                            ' the two shapes.
                            current_dist = Math.Abs(PointToPointDistance(GetCentroidOfGraphicObject(objTables.Item(src_table_name).Features.Item(i).GraphicObject), centroid, False))
                            If min_dist >= current_dist Then
                                min_dist = current_dist
                                closest_object = objTables.Item(src_table_name).Features.Item(i)
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            GlobalWriteError("unEdFrmDataAggregation:GetClosestFeatureToAssign", ex, "", "unEd")
        End Try

        Return closest_object
    End Function

    ''' <summary>
    ''' Mode 2 worker. It selects enabled target features and enabled source regions, each limited
    ''' to selected ones when their option is ticked. For each target it copies the source column
    ''' from the first region that contains it, and targets inside no region keep their value.
    ''' </summary>
    Private Sub RunAssignmentByInPolygon(ByRef s As unEdServis) ' Assignment by in Polygon
        Try
            Dim target_table_name As String = cbTargetTable.Items.Item(cbTargetTable.SelectedIndex).ToString
            Dim target_column_name As String = String.Empty
            If cbTargetColumn.SelectedIndex > -1 Then
                target_column_name = cbTargetColumn.Items.Item(cbTargetColumn.SelectedIndex).ToString
            End If

            Dim src_table_name As String = cbSourceTable.Items.Item(cbSourceTable.SelectedIndex).ToString

            Dim src_column_name As String = String.Empty
            If cbSourceColumn.SelectedIndex > -1 Then
                src_column_name = cbSourceColumn.Items.Item(cbSourceColumn.SelectedIndex).ToString
            End If

            ' only selected objects from target?
            Dim bIsTargetSelectedOnly As Boolean = False
            If chkTargetSelectedOnly.Checked = True Then bIsTargetSelectedOnly = True

            Dim bIsSourceSelectedOnly As Boolean = False
            If chkSourceSelectedOnly.Checked = True Then bIsSourceSelectedOnly = True

            Dim bIsOk As Boolean = False

            ' Nothing runs unless both tables exist and each chosen column name is in its table's
            ' ColumnNames.
            If objTables.ContainsKey(target_table_name) AndAlso
                objTables.Item(target_table_name).ColumnNames.Contains(target_column_name) AndAlso
                objTables.ContainsKey(src_table_name) AndAlso
                objTables.Item(src_table_name).ColumnNames.Contains(src_column_name) Then
                bIsOk = True
            End If

            If bIsOk = True Then
                ' Filter text for SelectFeatures; with target selection on it reads ENABLED=True
                ' AND SELECTED=True. The same pattern is rebuilt for sources using their own
                ' option.
                Dim sql_where_clausule As String = "ENABLED=True"
                If bIsTargetSelectedOnly Then
                    sql_where_clausule &= " AND SELECTED=True"
                End If

                Dim obj_target_features As List(Of IFeature) = objTables.Item(target_table_name).SelectFeatures(sql_where_clausule)

                If obj_target_features IsNot Nothing AndAlso obj_target_features.Count > 0 Then
                    sql_where_clausule = "ENABLED=True"

                    If bIsSourceSelectedOnly Then
                        sql_where_clausule &= " AND SELECTED=True"
                    End If

                    Dim obj_src_features As List(Of IFeature) = objTables.Item(src_table_name).SelectFeatures(sql_where_clausule)

                    If obj_src_features IsNot Nothing AndAlso obj_src_features.Count > 0 Then
                        ' let process
                        Dim x As Integer, y As Integer = obj_target_features.Count - 1
                        Dim p As Integer = obj_src_features.Count - 1
                        Dim progress As Integer = 0
                        Dim obj_feature As IFeature = Nothing
                        Dim obj_feature_src As IFeature = Nothing
                        Dim bIsPoly As Boolean = False

                        ' bIsPoly is set for point targets, whose first vertex is tested with
                        ' PointInPolygon. For edge targets, PolygonContainsPolyline checks the
                        ' whole vertex list against the source region.
                        If objTables.Item(target_table_name).FeatureType = enumFeatureType.Point Then
                            bIsPoly = True
                        End If

                        For i = 0 To y
                            ' Progress is reported before each target is handled; for example, 10
                            ' targets give 10, 20 and so on up to 100.
                            progress = CInt(100 * ((i + 1) / (y + 1)))
                            s.ProgressValue(progress)

                            obj_feature = obj_target_features.Item(i)
                            If obj_feature IsNot Nothing Then
                                For j = 0 To p
                                    obj_feature_src = obj_src_features.Item(j)

                                    If obj_feature_src IsNot Nothing Then

                                        ' we want to assign source value to points
                                        If bIsPoly Then

                                            ' if src feature intersect or is inside target feature
                                            If PointInPolygon(obj_feature_src.GraphicObject.Vertexes, obj_feature.GraphicObject.Vertexes(0)) Then
                                                obj_feature.DataRow.Item(target_column_name) = obj_feature_src.DataRow.Item(src_column_name)
                                                ' Stops at the first containing region, so where
                                                ' regions overlap, the one earlier in the source
                                                ' list supplies the value.
                                                Exit For
                                            End If

                                        ElseIf PolygonContainsPolyline(obj_feature_src.GraphicObject.Vertexes, obj_feature.GraphicObject.Vertexes) Then
                                            obj_feature.DataRow.Item(target_column_name) = obj_feature_src.DataRow.Item(src_column_name)
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If
            End If

        Catch ex As Exception
            GlobalWriteError("unEdFrmDataAggregation:RunAssignmentByInPolygon", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Mode 1 worker. For each target region feature, selected ones only if asked, it collects the
    ''' source features or clipped pieces inside it with GetListOfFeaturesToAggregate. Each item is
    ''' turned into a value and optional weight, combined with the function chosen in cbFunction,
    ''' and the Double result is written to the target column. A target with nothing inside gets 0.
    ''' </summary>
    Private Sub RunAggregation(ByRef s As unEdServis) ' Aggregation
        Try
            ' what is to do?
            Dim target_table_name As String = cbTargetTable.Items.Item(cbTargetTable.SelectedIndex).ToString
            Dim target_column_name As String = cbTargetColumn.Items.Item(cbTargetColumn.SelectedIndex).ToString
            Dim src_table_name As String = cbSourceTable.Items.Item(cbSourceTable.SelectedIndex).ToString

            Dim src_column_name As String = String.Empty
            If cbSourceColumn.SelectedIndex > -1 Then
                src_column_name = cbSourceColumn.Items.Item(cbSourceColumn.SelectedIndex).ToString
            End If

            ' Read for every function but used only by the weighted average.
            Dim weighted_column_name As String = String.Empty
            If cbWeightedColumn.SelectedIndex > -1 Then
                weighted_column_name = cbWeightedColumn.Items.Item(cbWeightedColumn.SelectedIndex).ToString
            End If

            ' only selected objects from source?
            Dim bIsSourceSelectedOnly As Boolean = False
            If chkSourceSelectedOnly.Checked = True Then bIsSourceSelectedOnly = True

            ' iterate features from target feature table and aggregate
            Dim n As Integer = objTables.Item(target_table_name).Features.Count

            If n > 0 Then
                n = n - 1

                Dim n_src_obj As Integer = 0
                Dim i As Integer

                Dim sum As Double = 0
                Dim added_weights As Double = 0
                Dim value As Double = 0, weight As Double = 0

                Dim bIsTargetFeatureOk As Boolean = False
                Dim obj_target_feature As IFeature = Nothing
                Dim obj_aggregation_features As List(Of IFeature)

                For f = 0 To n
                    obj_target_feature = objTables.Item(target_table_name).Features.Item(f)

                    If obj_target_feature Is Nothing Then
                        bIsTargetFeatureOk = False
                    Else
                        bIsTargetFeatureOk = True
                        If chkTargetSelectedOnly.Checked AndAlso obj_target_feature.Selected = False Then bIsTargetFeatureOk = False
                    End If

                    ' assign data to selected (or all) features
                    If bIsTargetFeatureOk = True Then
                        ' get all objects from source table which intersect or are inside target feature
                        obj_aggregation_features = GetListOfFeaturesToAggregate(obj_target_feature, src_table_name, bIsSourceSelectedOnly)

                        ' The collectors return Nothing rather than an empty list when nothing is
                        ' found, so both cases lead to writing 0.
                        If obj_aggregation_features IsNot Nothing AndAlso obj_aggregation_features.Count > 0 Then
                            ' counters, vars
                            n_src_obj = obj_aggregation_features.Count - 1
                            ' Accumulators are reset for each target so totals do not carry over
                            ' from one region to the next.
                            sum = 0 : added_weights = 0
                            value = 0 : weight = 0

                            ' what aggregation function?
                            For j = 0 To n_src_obj

                                ' get value of source column
                                If String.Equals(src_column_name, EDGE_LENGTH) Then
                                    ' Length and area come from the geometry in the list, which
                                    ' for edge and region sources is the part clipped to the
                                    ' target. A road half inside a region therefore contributes
                                    ' half its length. Area is made positive with Math.Abs.
                                    value = LengthOfPolyline(obj_aggregation_features.Item(j).GraphicObject.Vertexes)
                                ElseIf String.Equals(src_column_name, REGION_AREA) Then
                                    value = Math.Abs(AreaOfPolygon(obj_aggregation_features.Item(j).GraphicObject.Vertexes))
                                Else
                                    ' DBNull counts as 0 but still counts as an item, so an
                                    ' average of 4, DBNull and 8 gives (4 + 0 + 8) / 3 = 4. A
                                    ' value that cannot convert to Double raises an error that
                                    ' ends the whole run.
                                    If Not obj_aggregation_features.Item(j).DataRow.Item(src_column_name).GetType = GetType(DBNull) Then
                                        value = CType(obj_aggregation_features.Item(j).DataRow.Item(src_column_name), Double)
                                    Else
                                        value = 0
                                    End If
                                End If

                                ' Sum and average accumulate the same way and differ only in the
                                ' final step below.
                                Select Case cbFunction.SelectedIndex
                                    Case 0 ' sum
                                        sum += value

                                    Case 1 ' average
                                        sum += value

                                    ' The weight comes from the weight column or from the same
                                    ' length or area sentinels. A DBNull weight is 0, so that item
                                    ' adds nothing to either total.
                                    Case 2 ' weighted average
                                        ' get value of weighted column
                                        If String.Equals(weighted_column_name, EDGE_LENGTH) Then
                                            weight = LengthOfPolyline(obj_aggregation_features.Item(j).GraphicObject.Vertexes)
                                        ElseIf String.Equals(weighted_column_name, REGION_AREA) Then
                                            weight = Math.Abs(AreaOfPolygon(obj_aggregation_features.Item(j).GraphicObject.Vertexes))
                                        Else
                                            If Not obj_aggregation_features.Item(j).DataRow.Item(weighted_column_name).GetType = GetType(DBNull) Then
                                                weight = CType(obj_aggregation_features.Item(j).DataRow.Item(weighted_column_name), Double)
                                            Else
                                                weight = 0
                                            End If
                                        End If

                                        ' Example: values 10 and 20 with weights 1 and 3 give a
                                        ' weighted sum of 70 and a total weight of 4, so the
                                        ' result is 17.5.
                                        sum += value * weight
                                        added_weights += weight
                                End Select
                            Next

                            ' calculate final value
                            Select Case cbFunction.SelectedIndex
                                Case 0 ' sum
                                    ' nothing

                                Case 1 ' average
                                    ' n_src_obj + 1 is the item count. Edge sources can produce
                                    ' several clipped pieces per source feature, and each piece
                                    ' counts as one item.
                                    sum = sum / (n_src_obj + 1)

                                Case 2 ' weighted average
                                    ' When the weights add up to 0 no division takes place, and
                                    ' the weighted sum is written as it is.
                                    If added_weights <> 0 Then sum = sum / added_weights

                            End Select

                            ' assign value to target feature
                            obj_target_feature.DataRow.Item(target_column_name) = sum
                        Else
                            ' no features to aggregate
                            obj_target_feature.DataRow.Item(target_column_name) = 0
                        End If

                    End If

                    ' update progress bar
                    s.ProgressValue(CInt(100 * (f + 1) / (n + 1)))
                Next
            End If

        Catch ex As Exception
            GlobalWriteError("unEdFrmDataAggregation:RunAggregation", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the collector by the source table's feature type. Any other type returns Nothing,
    ''' which makes RunAggregation write 0.
    ''' </summary>
    Private Function GetListOfFeaturesToAggregate(ByVal target_feature As IFeature, ByVal src_table_name As String, ByVal selected_src_only As Boolean) As List(Of IFeature)
        Dim result As List(Of IFeature) = Nothing

        Try
            Select Case objTables.Item(src_table_name).FeatureType
                Case enumFeatureType.Point
                    result = GetPointFeaturesInsideRegionFeature(target_feature, src_table_name, selected_src_only)

                Case enumFeatureType.Edge
                    result = GetEdgeFeaturesInsideRegionFeature(target_feature, src_table_name, selected_src_only)

                Case enumFeatureType.Region
                    result = GetRegionFeaturesInsideRegionFeature(target_feature, src_table_name, selected_src_only)

            End Select

        Catch ex As Exception
            GlobalWriteError("unEdFrmDataAggregation:GetListOfFeaturesToAggregate", ex, "", "unEd")
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Returns the enabled point features (and selected ones, if asked) whose first vertex lies
    ''' strictly within the region's extent and passes PointInPolygon. The table's own feature
    ''' objects are added, so RunAggregation reads their own DataRow. Nothing is returned when none
    ''' qualify, and after a logged error whatever was collected so far is returned.
    ''' </summary>
    Private Function GetPointFeaturesInsideRegionFeature(ByVal region_feature As IFeature, ByVal src_table_name As String, ByVal selected_src_only As Boolean) As List(Of IFeature)
        Dim result As List(Of IFeature) = Nothing

        Try
            If objTables.Item(src_table_name).Features.Count > 0 Then
                Dim ext As IExtends = region_feature.GraphicObject.Extends
                Dim region_vertexes As List(Of unEdPoint) = region_feature.GraphicObject.Vertexes
                Dim curr_vertex As unEdPoint = Nothing

                Dim x As Integer = objTables.Item(src_table_name).Features.Count - 1
                Dim bIsFeatureOk As Boolean = False

                For i = 0 To x
                    If objTables.Item(src_table_name).Features.Item(i) IsNot Nothing AndAlso objTables.Item(src_table_name).Features.Item(i).Enabled = True Then
                        bIsFeatureOk = True
                        If selected_src_only = True AndAlso objTables.Item(src_table_name).Features.Item(i).Selected = False Then bIsFeatureOk = False

                        If bIsFeatureOk = True Then
                            ' Only the first vertex stands for the point. The extent check that
                            ' follows is a cheap rejection before PointInPolygon, and its
                            ' comparisons are strict: with Xmax 10, a point at X = 10 is skipped
                            ' even if it lies on the region boundary.
                            curr_vertex = objTables.Item(src_table_name).Features.Item(i).GraphicObject.Vertexes.Item(0)

                            ' check if bounding box of point object intersect bounding box of region
                            If curr_vertex.X > ext.Xmin AndAlso curr_vertex.X < ext.Xmax AndAlso
                                curr_vertex.Y > ext.Ymin AndAlso curr_vertex.Y < ext.Ymax Then

                                ' if point is inside region feature
                                If PointInPolygon(region_vertexes, curr_vertex) Then
                                    If result Is Nothing Then result = New List(Of IFeature)

                                    result.Add(objTables.Item(src_table_name).Features.Item(i))
                                End If
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            GlobalWriteError("unEdFrmDataAggregation:GetPointFeaturesInsideRegionFeature", ex, "", "unEd")
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Clips each enabled source edge (selected ones, if asked) against the region outline with
    ''' PerformClippingOfTwoPolylines. Each piece whose centroid passes PointInPolygon becomes a new
    ''' clsFeature that carries the piece as geometry and the source feature's DataRow. An edge
    ''' crossing the region twice can yield two items. After a logged error the pieces collected so
    ''' far are returned.
    ''' </summary>
    Private Function GetEdgeFeaturesInsideRegionFeature(ByVal region_feature As IFeature, ByVal src_table_name As String, ByVal selected_src_only As Boolean) As List(Of IFeature)
        Dim result As List(Of IFeature) = Nothing

        Try
            If objTables.Item(src_table_name).Features.Count > 0 Then
                Dim ext As IExtends = region_feature.GraphicObject.Extends
                Dim region_vertexes As List(Of unEdPoint) = region_feature.GraphicObject.Vertexes
                Dim intersections As List(Of List(Of unEdPoint)) = Nothing

                Dim x As Integer = objTables.Item(src_table_name).Features.Count - 1
                Dim bIsFeatureOk As Boolean = False
                Dim point As unEdPoint = Nothing

                For i = 0 To x
                    If objTables.Item(src_table_name).Features.Item(i) IsNot Nothing AndAlso objTables.Item(src_table_name).Features.Item(i).Enabled = True Then
                        bIsFeatureOk = True
                        If selected_src_only = True AndAlso objTables.Item(src_table_name).Features.Item(i).Selected = False Then bIsFeatureOk = False

                        If bIsFeatureOk = True Then
                            ' perform intersection
                            intersections = PerformClippingOfTwoPolylines(objTables.Item(src_table_name).Features.Item(i).GraphicObject.Vertexes, region_vertexes)

                            If intersections.Count > 0 Then
                                For j = 0 To intersections.Count - 1
                                    ' get centroid of intersection edge
                                    point = GetCentroidOfGraphicObject(intersections.Item(j), enumGraphicObjectType.UsekObjekt)

                                    ' is centroid inside polygon
                                    If PointInPolygon(region_vertexes, point) Then
                                        Dim clip_graphic As clsGraphicObject = New clsGraphicObject(enumGraphicObjectType.UsekObjekt, intersections.Item(j))
                                        Dim clip_feature As New clsFeature(clip_graphic)
                                        ' Sharing the source DataRow gives the piece the source
                                        ' attributes, while its geometry is only the clipped part
                                        ' that EDGE_LENGTH measures.
                                        clip_feature.DataRow = objTables.Item(src_table_name).Features.Item(i).DataRow

                                        If result Is Nothing Then result = New List(Of IFeature)
                                        result.Add(clip_feature)
                                    End If
                                Next
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            GlobalWriteError("unEdFrmDataAggregation:GetEdgeFeaturesInsideRegionFeature", ex, "", "unEd")
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Intersects each enabled source region (selected ones, if asked) with the target region using
    ''' PerformClippingOfTwoPolygons and ClipperLib's intersection clip type. Every resulting
    ''' polygon becomes a new clsFeature. Unlike the edge collector there is no centroid test, and a
    ''' source overlapping the region in two separate parts yields two items.
    ''' </summary>
    Private Function GetRegionFeaturesInsideRegionFeature(ByVal region_feature As IFeature, ByVal src_table_name As String, ByVal selected_src_only As Boolean) As List(Of IFeature)
        Dim result As List(Of IFeature) = Nothing

        Try
            If objTables.Item(src_table_name).Features.Count > 0 Then
                Dim ext As IExtends = region_feature.GraphicObject.Extends
                Dim region_vertexes As List(Of unEdPoint) = region_feature.GraphicObject.Vertexes
                Dim intersections As List(Of List(Of unEdPoint)) = Nothing

                Dim x As Integer = objTables.Item(src_table_name).Features.Count - 1
                Dim bIsFeatureOk As Boolean = False

                For i = 0 To x
                    If objTables.Item(src_table_name).Features.Item(i) IsNot Nothing AndAlso objTables.Item(src_table_name).Features.Item(i).Enabled = True Then
                        bIsFeatureOk = True
                        If selected_src_only = True AndAlso objTables.Item(src_table_name).Features.Item(i).Selected = False Then bIsFeatureOk = False

                        If bIsFeatureOk = True Then
                            ' perform intersection
                            intersections = PerformClippingOfTwoPolygons(objTables.Item(src_table_name).Features.Item(i).GraphicObject.Vertexes, region_vertexes, ClipperLib.ClipType.ctIntersection)

                            If intersections.Count > 0 Then
                                For j = 0 To intersections.Count - 1
                                    Dim clip_graphic As clsGraphicObject = New clsGraphicObject(enumGraphicObjectType.enumPolygon, intersections.Item(j))
                                    Dim clip_feature As New clsFeature(clip_graphic)
                                    ' A piece whose source has no DataRow gets neither Parent nor
                                    ' DataRow. Only the REGION_AREA entry can then be computed for
                                    ' it, because every other choice reads a row.
                                    If objTables.Item(src_table_name).Features.Item(i).DataRow IsNot Nothing Then
                                        clip_feature.Parent = objTables.Item(src_table_name)
                                        clip_feature.DataRow = objTables.Item(src_table_name).Features.Item(i).DataRow
                                    End If

                                    If result Is Nothing Then result = New List(Of IFeature)
                                    result.Add(clip_feature)
                                Next
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            GlobalWriteError("unEdFrmDataAggregation:GetRegionFeaturesInsideRegionFeature", ex, "", "unEd")
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Mode 3 worker. For each enabled target feature with a non-null key, it looks up enabled
    ''' source features whose key column equals the target's key, with each side limited to selected
    ''' ones when asked. The vertexes of the first match are copied into the target, and targets
    ''' without a match keep their geometry. Redrawing is held off during the loop, and the table
    ''' extents are refreshed once at the end.
    ''' </summary>
    Private Sub RunGeometryAssignment(ByRef s As unEdServis)
        Try
            Dim target_table_name As String = cbTargetTable.Items.Item(cbTargetTable.SelectedIndex).ToString
            Dim target_column_name As String = cbTargetColumn.Items.Item(cbTargetColumn.SelectedIndex).ToString
            Dim src_table_name As String = cbSourceTable.Items.Item(cbSourceTable.SelectedIndex).ToString
            ' All four selections are read without a check. If any list has no selection, the
            ' lookup fails, the error is logged and nothing is assigned.
            Dim src_column_name As String = cbSourceColumn.Items.Item(cbSourceColumn.SelectedIndex).ToString

            ' only selected objects
            Dim bIsTargetSelectedOnly As Boolean = False
            If chkTargetSelectedOnly.Checked = True Then bIsTargetSelectedOnly = True

            Dim bIsSourceSelectedOnly As Boolean = False
            If chkSourceSelectedOnly.Checked = True Then bIsSourceSelectedOnly = True

            Me.Cursor = Cursors.WaitCursor
            ' Global flag that holds redrawing off while vertexes change. Finally clears it even
            ' after an error, and cmdApply_Click redraws afterwards.
            bGlobalStopRedrawing = True

            ' frist, copy geometry and text vertexes from source features to target features
            ' if we have multiple source features, we can use selected_source only to copy geometry
            ' also, if we have same value hold in target and source table, we must perform join
            Dim sql_where_clause As String = "ENABLED=True"
            If bIsTargetSelectedOnly Then
                sql_where_clause &= " AND SELECTED=True"
            End If

            Dim objTarget_features As List(Of IFeature) = objTables.Item(target_table_name).SelectFeatures(sql_where_clause)

            If objTarget_features IsNot Nothing AndAlso objTarget_features.Count > 0 Then
                ' we have some features to assign
                sql_where_clause = "ENABLED=True"
                If bIsSourceSelectedOnly Then
                    sql_where_clause &= " AND SELECTED=True"
                End If

                ' This first source query only checks that some eligible source exists; the
                ' variable is then reused for each per-target lookup.
                Dim objSource_feature As List(Of IFeature) = objTables.Item(src_table_name).SelectFeatures(sql_where_clause)

                If objSource_feature IsNot Nothing AndAlso objSource_feature.Count > 0 Then
                    Dim n_Target As Integer = objTarget_features.Count - 1
                    Dim progress As Integer = 0
                    Dim taget_feature As IFeature = Nothing
                    Dim is_string_column As Boolean = False

                    ' Decides whether the key is quoted in the per-target filter.
                    If objTables.Item(target_table_name).DataTable.Columns.Item(target_column_name).DataType Is GetType(String) Then is_string_column = True

                    For i = 0 To n_Target
                        ' update progress bar
                        progress = CInt(100 * (i + 1) / (n_Target + 1))
                        s.ProgressValue(progress)

                        taget_feature = objTarget_features.Item(i)

                        If taget_feature IsNot Nothing Then
                            ' Targets whose key is DBNull are skipped and keep their geometry.
                            If taget_feature.DataRow.Item(target_column_name).GetType IsNot GetType(DBNull) Then

                                ' get feature to assign on source table
                                If is_string_column = True Then
                                    ' The key value is spliced into the filter text. For string
                                    ' keys single quotes are doubled, so a'b becomes 'a''b'. Other
                                    ' types go in through ToString without quotes, and the column
                                    ' name is inserted as it stands. At this point
                                    ' sql_where_clause holds the source filter, so the lookup
                                    ' respects the source selection option.
                                    objSource_feature = objTables.Item(src_table_name).SelectFeatures(sql_where_clause & " AND " & src_column_name & "='" & taget_feature.DataRow.Item(target_column_name).ToString.Replace("'", "''") & "'")
                                Else
                                    ' Example: with source selection on, key 42 and source column
                                    ' CODE, the filter is ENABLED=True AND SELECTED=True AND
                                    ' CODE=42.
                                    objSource_feature = objTables.Item(src_table_name).SelectFeatures(sql_where_clause & " AND " & src_column_name & "=" & taget_feature.DataRow.Item(target_column_name).ToString)
                                End If

                                ' Only the first match is used when several sources share the key.
                                ' Its vertexes go through GetHardCopyOfListOfVertexes before
                                ' SetValueOfGraphicObjectVertexes applies them to the target.
                                If objSource_feature IsNot Nothing AndAlso objSource_feature.Count > 0 Then
                                    ' we have feature what to assign
                                    SetValueOfGraphicObjectVertexes(GetHardCopyOfListOfVertexes(objSource_feature.Item(0).GraphicObject.Vertexes), taget_feature, True)

                                End If
                            End If
                        End If
                    Next

                    ' Recomputes the target table's extents once, after all vertexes have changed,
                    ' instead of once per feature.
                    objTables.Item(target_table_name).ExtendsRefresh()

                End If
            End If

        Catch ex As Exception
            GlobalWriteError("unEdFrmDataAggregation:RunGeometryAssignment", ex, "", "unEd")
        Finally
            ' Runs whether or not an error occurred, so the cursor and the redraw flag never stay
            ' in their busy state.
            Me.Cursor = Cursors.Default
            bGlobalStopRedrawing = False
        End Try
    End Sub
End Class
