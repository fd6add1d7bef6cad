' Partial form class that runs toolbar actions over the currently displayed segment features and
' drives a query-and-grid workflow for the k_usek feature table. The recompute and fill-vertex
' handlers each fetch the displayed features, change them one by one, and then reload the detail
' of row _mRowIndex or restore map redrawing. Query mode is switched on by toolQuery, which blanks
' the inputs; toolSelect turns the filled inputs into a filter in _mQuery, and FillGridByTableData
' adds that filter to ENABLED=True, fills five grid columns and loads row 0. SetQueryState always
' empties _mQuery, so every caller that wants a filter to take effect fills the grid before
' calling it, or calls it before setting the filter. AccelerateDialogueLoad and ShowFeature work
' as a pair: the first narrows the grid to one id, and the next ShowFeature selects that row and
' drops the filter.
Partial Friend Class sellaTiaObvebexUsek
    Inherits System.Windows.Forms.Form

    'members of the object instance

    Private Sub toolRecomputeSfromL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolRecomputeSfromL.Click
        ' Passes True to RecomputePipeValuesOfSlopeAndLength, and toolRecomputeLS passes False;
        ' apart from that flag and the logged source name, the two handlers are identical.
        Try
            Dim oFeatures As List(Of sellaTia.TypeLib.IFeature) = GetListOfDisplayedFeatures()
            ' A Nothing or empty list recomputes nothing and skips the detail refresh.
            If oFeatures IsNot Nothing AndAlso oFeatures.Count > 0 Then
                For i As Integer = 0 To oFeatures.Count - 1
                    ' Each feature is recomputed in place, and row _mRowIndex is reloaded only
                    ' once, after the loop, so the detail panel shows the new values.
                    sellaTiaObvebexCalculation.RecomputePipeValuesOfSlopeAndLength(oFeatures(i), True)
                Next
                'Refresh data
                GetDataUseku(_mRowIndex)
            End If
        Catch ex As System.Exception
            ' Errors are only logged. Features handled before the failing one keep their
            ' recomputed values, and the refresh is skipped.
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUsek:toolRecomputeSfromL_Click", ex, "")
        End Try
    End Sub
    Private Sub toolRecomputeLS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolRecomputeLS.Click
        Try
            Dim oFeatures As List(Of sellaTia.TypeLib.IFeature) = GetListOfDisplayedFeatures()
            If oFeatures IsNot Nothing AndAlso oFeatures.Count > 0 Then
                For i As Integer = 0 To oFeatures.Count - 1
                    sellaTiaObvebexCalculation.RecomputePipeValuesOfSlopeAndLength(oFeatures(i), False)
                Next
                'Refresh data
                GetDataUseku(_mRowIndex)
            End If
        Catch ex As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUsek:toolRecomputeLS_Click", ex, "")
        End Try
    End Sub
    Private Sub toolRecomputeQV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolRecomputeQV.Click
        Try
            Dim oFeatures As List(Of sellaTia.TypeLib.IFeature) = GetListOfDisplayedFeatures()
            If oFeatures IsNot Nothing AndAlso oFeatures.Count > 0 Then
                For i As Integer = 0 To oFeatures.Count - 1
                    ' The calculation method is taken from the shared HydraulicCalculationAuthor
                    ' setting, so every feature in one run uses the same method.
                    sellaTiaObvebexCalculation.RecomputePipeValuesOfCapacityFlowAndVelocity(oFeatures(i), sellaTiaObvebexMain.HydraulicCalculationAuthor)
                Next
                'Refresh data
                GetDataUseku(_mRowIndex)
            End If
        Catch ex As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUsek:toolRecomputeQV_Click", ex, "")
        End Try
    End Sub
    Private Sub toolSumCapacity_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolSumCapacity.Click
        Try
            Dim oFeatures As List(Of sellaTia.TypeLib.IFeature) = GetListOfDisplayedFeatures()
            If oFeatures IsNot Nothing AndAlso oFeatures.Count > 0 Then
                ' These working variables are declared once, outside the loop, and are passed to
                ' the profile lookups for each segment.
                Dim profile_id As Integer, profile_width As Double, profile_height As Double, profile_geometry As sellaTia.Common.enumWKBGeometry
                Dim x_values() As Double = New Double() {}, y_values() As Double = New Double() {}, profile_roughness As Double = 0, pipe_length As Double = 0
                Dim capacity_area As Double = 0, hydraulic_radius As Double = 0, length As Double = 0, capacityVolume As Double = 0
                For i As Integer = 0 To oFeatures.Count - 1
                    pipe_length = sellaTiaObvebexAttributes.GetPipeLength(oFeatures(i), False)
                    ' Int32.MaxValue is treated as a missing length, and such a segment adds to
                    ' neither total.
                    If pipe_length <> System.Int32.MaxValue Then
                        If sellaTiaObvebexAttributes.GetPipeProfileCharacteristics(oFeatures(i), profile_id, profile_width, profile_height, profile_geometry, x_values, y_values, profile_roughness) = True Then
                            ' A segment counts only when both the profile lookup and the capacity
                            ' lookup return True, so the summed length covers exactly the segments
                            ' that add to the volume.
                            If sellaTiaObvebexCalculation.GetProfileCharacteristics_Capacity_GetValues(sellaTiaObvebexMain.HydraulicCalculationAuthor, profile_id, profile_width, profile_height, profile_geometry, x_values, y_values, profile_roughness, capacity_area, hydraulic_radius) = True Then
                                length += pipe_length
                                ' The volume is the capacity area times the pipe length, summed over
                                ' segments. For example, area 0.2 on 30 and area 0.5 on 10
                                ' give 6 + 5 = 11.
                                capacityVolume += (capacity_area * pipe_length)
                            End If
                        End If
                    End If
                Next

                ' The localized template receives the total length as argument 0 and the volume as
                ' argument 1. When no segment qualifies, both are shown as 0.
                MessageBox.Show(String.Format(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_total_length_volume"), length, capacityVolume), sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_sum_capacity"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUsek:toolSumCapacity_Click", ex, "")
            ' Unlike the recompute handlers, a failure here also shows a localized error box to
            ' the user.
            MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_error"), sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_sum_capacity"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub toolFillVertexesByInvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolFillVertexesByInvert.Click
        Dim oFeatures As List(Of sellaTia.TypeLib.IFeature) = GetListOfDisplayedFeatures()
        ' Returns before the redrawing flag is touched, so an empty display leaves redrawing as it
        ' was.
        If oFeatures Is Nothing OrElse oFeatures.Count = 0 Then Exit Sub
        ' Map redrawing stays off while the vertexes of all segments are rewritten. It is switched
        ' back on after the last segment, or when a segment fails.
        sellaTiaObvebexMain.sellaTiaService.GlobalStopRedrawing = True
        Try
            Dim oGraphicObject As sellaTia.TypeLib.IGraphicObject = Nothing
            Dim oVertexes As List(Of sellaTia.TypeLib.unEdPoint) = Nothing
            Dim dLevelI As Double = 0, dLevelK As Double = 0, dZ As Double = 0, dTotalDistance As Double = 0, iVertLast As Integer = 0
            For iFeature As Integer = 0 To oFeatures.Count - 1
                oGraphicObject = oFeatures(iFeature).GraphicObject
                oVertexes = oGraphicObject.Vertexes
                dLevelI = sellaTiaObvebexAttributes.GetPipeUpstreamLevel(oFeatures(iFeature), False)
                dLevelK = sellaTiaObvebexAttributes.GetPipeDownstreamLevel(oFeatures(iFeature), False)
                ' A segment that misses a level (Integer.MaxValue) keeps its vertexes.
                If dLevelI = Integer.MaxValue OrElse dLevelK = Integer.MaxValue Then Continue For
                ' With a single vertex, index 0 is both the first and the last vertex, so it ends
                ' up at the downstream level. With two vertices the interior loop does not run.
                iVertLast = oVertexes.Count - 1
                oVertexes(0).Z = dLevelI
                oVertexes(iVertLast).Z = dLevelK
                dTotalDistance = 0
                ' The interpolation span is the polyline length, so interior heights follow the
                ' distance along the segment rather than the straight line between its ends.
                Dim dTotalLength As Double = sellaTiaObvebexMath.LengthOfPolyline(oVertexes)
                For iVert As Integer = 1 To iVertLast - 1
                    dTotalDistance += sellaTiaObvebexMath.PointToPointDistance(oVertexes(iVert - 1), oVertexes(iVert), False)
                    ' The distance walked so far is interpolated between (0, upstream level) and
                    ' (total length, downstream level). For a straight-line interpolation, levels
                    ' 10 and 8 over a length of 40 give 9.5 at a distance of 10.
                    dZ = sellaTiaObvebexMath.LinearInterpolation(0, dLevelI, dTotalLength, dLevelK, dTotalDistance)
                    oVertexes(iVert).Z = dZ
                Next iVert
                ' The edited vertex list is assigned back through the Vertexes and GraphicObject
                ' setters, with ExtendsRefresh called in between.
                oGraphicObject.Vertexes = oVertexes
                oGraphicObject.ExtendsRefresh()
                oFeatures(iFeature).GraphicObject = oGraphicObject
            Next
        Catch ex As System.Exception
            ' An exception stops the loop, so the segments after the failing one keep their old
            ' heights.
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUsek:toolFillVertexesByInvert_Click", ex, "")
        Finally
            sellaTiaObvebexMain.sellaTiaService.GlobalStopRedrawing = False
        End Try
    End Sub

    Private Sub toolQuery_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolQuery.Click
        Try
            ' Brings the basic tab to the front before the mode changes.
            tpBasic.Show()
            If _mSellaTiaID.Length > 0 Then
                ' The currently loaded segment is looked up by its id in k_usek and passed to
                ' HighlightFeature with False.
                sellaTiaObvebexMain.sellaTiaService.HighlightFeature("k_usek", sellaTiaObvebexMain.sellaTiaService.Table("k_usek").Feature(_mSellaTiaID).Index, False)
            End If
            ' Leaving query mode refills the grid with _mQuery as left by the last SetQueryState
            ' call, which is empty, so every enabled segment is listed.
            If _mIsQuery Then
                _mIsQuery = False
                FillGridByTableData()
            Else
                _mIsQuery = True
                ' Clearing the id means no segment counts as loaded, so RefreshFeatureData ignores
                ' updates while query mode is on.
                _mSellaTiaID = String.Empty

                ' The grid and every input are blanked, so the fields start empty as filter
                ' inputs. The node boxes also lose their Tag.
                DataGrid.DataSource = Nothing
                DataGrid.RowCount = 0

                txtFromNode.Text = ""
                txtFromNode.Tag = Nothing
                txtUpLevel.Text = ""
                txtToNode.Text = ""
                txtToNode.Tag = Nothing
                txtDwnLevel.Text = ""
                txtSellaTiaID.Text = ""
                txtLength.Text = ""
                txtSlope.Text = ""
                txtProfileName.Text = ""
                txtProfileWidth.Text = ""
                txtProfileHeight.Text = ""
                txtMaterial.Text = ""
                txtSewer.Text = ""
                txtNote.Text = ""
                sellaTiaObvebexMain.ClearComboBox(cbSystem)
                sellaTiaObvebexMain.ClearComboBox(cbSubType)
                sellaTiaObvebexMain.ClearComboBox(cbProfileType)
                sellaTiaObvebexMain.ClearComboBox(cbState)
            End If
            ' Applies the enabled and visible states for the new mode and resets _mQuery.
            SetQueryState(_mIsQuery)
        Catch ex As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUsek:toolQuery_Click", ex, "")
        End Try
    End Sub

    Private Sub toolSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolSelect.Click
        Try
            ' Each non-empty input adds one condition, and conditions are joined with " and " only
            ' after the first one.
            _mQuery = ""
            ' A numeric field is used only when it has at least two characters and starts with one
            ' of these operators. Its text is appended straight after the column name, so ">2.5"
            ' in txtLength gives delka>2.5 and ">=5" gives delka>=5.
            Dim arrOperator() As String = New String() {"=", ">", "<"}

            If txtSellaTiaID.Text.Length > 0 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                ' Text fields become like conditions with single quotes doubled, so a'b becomes
                ' 'a''b'.
                _mQuery &= String.Format("UNEDID like '{0}'", txtSellaTiaID.Text.Replace("'", "''"))
            End If
            ' Every input is cleared right after it is read, whether or not it added a condition.
            txtSellaTiaID.Text = ""
            If txtFromNode.Text.Length > 0 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("FROM_FEATURE='k_uzel' and FROM_FEATURE_ID like '{0}'", txtFromNode.Text.Replace("'", "''"))
            End If
            txtFromNode.Text = ""
            If txtToNode.Text.Length > 0 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("TO_FEATURE='k_uzel' and TO_FEATURE_ID like '{0}'", txtToNode.Text.Replace("'", "''"))
            End If
            txtToNode.Text = ""
            If txtUpLevel.Text.Length > 1 AndAlso arrOperator.Contains(txtUpLevel.Text.Substring(0, 1)) Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("vtok{0}", txtUpLevel.Text)
            End If
            txtUpLevel.Text = ""
            If txtDwnLevel.Text.Length > 1 AndAlso arrOperator.Contains(txtDwnLevel.Text.Substring(0, 1)) Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("vytok{0}", txtDwnLevel.Text)
            End If
            txtDwnLevel.Text = ""
            If txtLength.Text.Length > 1 AndAlso arrOperator.Contains(txtLength.Text.Substring(0, 1)) Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("delka{0}", txtLength.Text)
            End If
            txtLength.Text = ""
            If txtSlope.Text.Length > 1 AndAlso arrOperator.Contains(txtSlope.Text.Substring(0, 1)) Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("sklon{0}", txtSlope.Text)
            End If
            txtSlope.Text = ""
            If txtProfileName.Text.Length > 0 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("c_profil_nazev like '{0}'", txtProfileName.Text.Replace("'", "''"))
            End If
            txtProfileName.Text = ""
            If txtProfileWidth.Text.Length > 1 AndAlso arrOperator.Contains(txtProfileWidth.Text.Substring(0, 1)) Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("sirka{0}", txtProfileWidth.Text)
            End If
            txtProfileWidth.Text = ""
            If txtProfileHeight.Text.Length > 1 AndAlso arrOperator.Contains(txtProfileHeight.Text.Substring(0, 1)) Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("vyska{0}", txtProfileHeight.Text)
            End If
            txtProfileHeight.Text = ""
            If txtMaterial.Text.Length > 0 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("c_material like '{0}'", txtMaterial.Text.Replace("'", "''"))
            End If
            txtMaterial.Text = ""
            If txtSewer.Text.Length > 0 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("c_stoka like '{0}'", txtSewer.Text.Replace("'", "''"))
            End If
            txtSewer.Text = ""
            If txtNote.Text.Length > 0 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("poznamka like '{0}'", txtNote.Text.Replace("'", "''"))
            End If
            txtNote.Text = ""

            If cbSubType.SelectedIndex > -1 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                ' Combo conditions use SelectedValue unquoted; PrepareDialogueBeforeDisplay binds
                ' that value to the hodnota column.
                _mQuery &= String.Format("SUB_TYPE={0}", cbSubType.SelectedValue)
            End If
            sellaTiaObvebexMain.ClearComboBox(cbSubType)
            If cbSystem.SelectedIndex > -1 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("c_system_odvodneni={0}", cbSystem.SelectedValue)
            End If
            sellaTiaObvebexMain.ClearComboBox(cbSystem)
            If cbProfileType.SelectedIndex > -1 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("c_profil_typ={0}", cbProfileType.SelectedValue)
            End If
            sellaTiaObvebexMain.ClearComboBox(cbProfileType)
            If cbState.SelectedIndex > -1 Then
                If _mQuery.Length > 0 Then _mQuery &= " and "
                _mQuery &= String.Format("c_stav={0}", cbState.SelectedValue)
            End If
            sellaTiaObvebexMain.ClearComboBox(cbState)
            ' The grid is filled before SetQueryState(False), because SetQueryState empties
            ' _mQuery. With no conditions, every enabled segment is listed.
            FillGridByTableData()
            SetQueryState(False)
        Catch ex As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUsek:toolSelect_Click", ex, "")
        End Try
    End Sub

    Public Sub AccelerateDialogueLoad(ByVal sellatia_id As String)
        ' Switching a hidden form to normal mode has to happen before _mQuery is set, because
        ' SetQueryState would wipe the filter.
        If Me.Visible = False Then SetQueryState(False)
        ' The flag tells the next ShowFeature call to drop this one-id filter.
        _mAcceleratedLoad = True
        ' A Nothing id becomes an empty string, and quotes are doubled as in toolSelect.
        _mQuery = String.Format("UNEDID = '{0}'", If(sellatia_id, "").Replace("'", "''"))
        FillGridByTableData()
    End Sub

    Public Sub ShowFeature(ByVal sellatia_id As String)
        ' Scans the grid rows and compares the text of each UNEDID cell with the id.
        Dim Query = DataGrid.Rows.Cast(Of Object).Where(Function(r) CType(r, System.Windows.Forms.DataGridViewRow).Cells("UNEDID").Value.ToString = sellatia_id).Select(Function(r) r)
        ' A row is selected only when exactly one row matches; no match or several matches leave
        ' the selection unchanged.
        If Query.Count = 1 Then
            Dim iRowSelected As Integer = CType(Query(0), DataGridViewRow).Index
            DataGrid.FirstDisplayedScrollingRowIndex = iRowSelected
            ' Uses the column index set by FillGridByTableData, which is 0 whenever the grid has
            ' rows.
            DataGrid.FirstDisplayedCell = DataGrid.Item(_mFirstVisibleColumnIndex, iRowSelected)
            DataGrid.CurrentCell = DataGrid.Item(_mFirstVisibleColumnIndex, iRowSelected)
            GetDataUseku(iRowSelected)
            DataGrid.Focus()
        End If
        ' The accelerated filter is cleared whether or not a row matched, so later fills list the
        ' full set again; the grid itself is not refilled here.
        If _mAcceleratedLoad Then
            _mQuery = String.Empty
            _mAcceleratedLoad = False
        End If
    End Sub

    Public Sub RefreshFeatureData(ByVal sellatia_id As String)
        ' Reloads only when the id is the segment currently held in _mSellaTiaID. String.Equals
        ' compares ordinally, so the case must match.
        If String.Equals(_mSellaTiaID, sellatia_id) Then ShowFeature(sellatia_id)
    End Sub

    Private Sub PrepareDialogueBeforeDisplay()
        Try
            ' Each of the four lookup combos stores hodnota as its value and shows nazev.
            ' toolSelect writes that value into the filter.
            With cbSubType
                .Items.Clear()
                .DataSource = sellaTiaObvebexMain.sellaTiaService.Table("c_k_usek_subtype").DataTable
                .ValueMember = "hodnota"
                .DisplayMember = "nazev"
            End With
            With cbSystem
                .Items.Clear()
                .DataSource = sellaTiaObvebexMain.sellaTiaService.Table("c_system_odvodneni").DataTable
                .ValueMember = "hodnota"
                .DisplayMember = "nazev"
            End With
            With cbState
                .Items.Clear()
                .DataSource = sellaTiaObvebexMain.sellaTiaService.Table("c_stav").DataTable
                .ValueMember = "hodnota"
                .DisplayMember = "nazev"
            End With
            With cbProfileType
                .Items.Clear()
                .DataSource = sellaTiaObvebexMain.sellaTiaService.Table("c_profil_typ").DataTable
                .ValueMember = "hodnota"
                .DisplayMember = "nazev"
            End With
            ' Six fixed localized entries, with the first one selected by default.
            With cbHWSPR.Items
                .Clear()
                .Add(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prof_char_relation_height_width"))
                .Add(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prof_char_relation_height_area"))
                .Add(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prof_char_relation_height_circumreference"))
                .Add(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prof_char_relation_height_radius"))
                .Add(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prof_char_relation_height_velocity"))
                .Add(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prof_char_relation_height_flow"))
            End With
            cbHWSPR.SelectedIndex = 0

        Catch ex As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUsek:PrepareDialogueBeforeDisplay", ex, "")
        End Try
    End Sub

    Private Sub FillGridByTableData(Optional ByVal boolSelectedRecords As Boolean = False)
        Try
            ' The row index and the grid filter are reset before anything else, so after an empty
            ' result _mRowIndex stays -1.
            _mRowIndex = -1
            _mSqlDataGrid = String.Empty
            Dim oFeatureTable As TypeLib.IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_usek")
            Dim Grid As DataGridView = DataGrid
            Grid.DataSource = Nothing
            Grid.ColumnCount = 0
            Grid.RowCount = 0
            ' A table without columns leaves the grid empty.
            If oFeatureTable.DataTable.Columns.Count > 0 Then
                ' Selected-only mode ignores _mQuery. Otherwise the filter is appended, so a
                ' _mQuery of delka>2.5 gives "ENABLED=True and delka>2.5".
                If boolSelectedRecords Then
                    _mSqlDataGrid = "SELECTED=True and ENABLED=True"
                Else
                    _mSqlDataGrid = "ENABLED=True"
                    If _mQuery.Length > 0 Then
                        _mSqlDataGrid &= " and " & _mQuery
                    End If
                End If
                Dim iColCount As Integer, strColumnNames() As String
                ' Stays -1 when no feature matches.
                _mFirstVisibleColumnIndex = -1
                Dim ofeatures As List(Of sellaTia.TypeLib.IFeature) = oFeatureTable.SelectFeatures(_mSqlDataGrid)
                If ofeatures IsNot Nothing AndAlso ofeatures.Count > 0 Then
                    strColumnNames = New String() {"UNEDID", "c_profil_nazev", "c_material", "delka", "sklon"}
                    iColCount = strColumnNames.Count
                    Grid.ColumnCount = iColCount
                    Grid.RowCount = ofeatures.Count
                    Dim iColCount_1 As Integer = iColCount - 1
                    For iColumn As Integer = 0 To iColCount_1
                        Grid.Columns(iColumn).Name = strColumnNames(iColumn)
                        Grid.Columns(iColumn).HeaderText = oFeatureTable.DataTable.Columns(strColumnNames(iColumn)).Caption
                        ' Sorting is disabled, so the rows keep the order of the selected
                        ' features.
                        Grid.Columns(iColumn).SortMode = DataGridViewColumnSortMode.NotSortable
                    Next iColumn
                    _mFirstVisibleColumnIndex = 0
                    Dim dLength As Double = 0
                    For iRow As Integer = 0 To Grid.RowCount - 1
                        For iColumn As Integer = 0 To iColCount_1
                            Select Case strColumnNames(iColumn)
                                Case "delka", "sklon"
                                    ' The delka and sklon values are shown as text with three
                                    ' decimals in the current culture, so 12.3456 appears as
                                    ' 12.346. DBNull leaves the cell empty.
                                    If ofeatures(iRow).DataRow.Item(strColumnNames(iColumn)).GetType Is GetType(DBNull) = False Then
                                        dLength = Convert.ToDouble(ofeatures(iRow).DataRow.Item(strColumnNames(iColumn)))
                                        Grid.Rows(iRow).Cells(strColumnNames(iColumn)).Value = dLength.ToString("N3")
                                    Else
                                        Grid.Rows(iRow).Cells(strColumnNames(iColumn)).Value = Nothing
                                    End If
                                Case Else
                                    ' Every other column copies the raw DataRow value.
                                    Grid.Rows(iRow).Cells(strColumnNames(iColumn)).Value = ofeatures(iRow).DataRow.Item(strColumnNames(iColumn))
                            End Select
                        Next iColumn
                    Next iRow
                End If
            End If
            ' The first row's detail is loaded whenever rows exist. An empty grid reloads nothing.
            If Grid.RowCount > 0 Then GetDataUseku(0)
            Grid = Nothing
        Catch ex As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUsek:FillGridByTableData", ex, "")
        End Try
    End Sub

    Private Sub SetQueryState(ByVal boolQuery As Boolean)
        ' Every call empties the filter, which is why callers fill the grid before calling this
        ' method or set the filter after it.
        _mQuery = ""
        _mIsQuery = boolQuery
        toolQuery.Checked = _mIsQuery
        toolSelect.Visible = _mIsQuery
        txtFromNode.Enabled = _mIsQuery
        txtToNode.Enabled = _mIsQuery
        ' The profile type combo is cleared on every mode switch.
        sellaTiaObvebexMain.ClearComboBox(cbProfileType)
        txtProfileName.Enabled = _mIsQuery
        txtProfileWidth.Enabled = _mIsQuery
        txtProfileHeight.Enabled = _mIsQuery
        txtMaterial.Enabled = _mIsQuery
        txtCatchment.Enabled = _mIsQuery
        txtSewer.Enabled = _mIsQuery
        ' In query mode the computed info boxes and TableLayoutPanel1 are hidden, while the
        ' identity and profile inputs are enabled.
        txtFromNodeLevelInfo.Visible = Not _mIsQuery
        txtFromNodeUpDepth.Visible = Not _mIsQuery
        txtToNodeLevelInfo.Visible = Not _mIsQuery
        txtToNodeDwnDepth.Visible = Not _mIsQuery
        txtCLength.Visible = Not _mIsQuery
        txtCSlope.Visible = Not _mIsQuery
        TableLayoutPanel1.Visible = Not _mIsQuery
    End Sub

    ''' <summary>
    ''' Each flag clears one group of outputs; with the defaults, nothing is cleared.
    ''' </summary>
    Private Sub ClearComputedValues(Optional ByVal bPresentQ As Boolean = False, Optional ByVal bPresentH As Boolean = False,
                                    Optional ByVal bDesign As Boolean = False)
        If bPresentQ = True Then
            txtH.Text = String.Empty
            txtS.Text = String.Empty
            txtR.Text = String.Empty
            txtFr.Text = String.Empty
            txtTu.Text = String.Empty
            txtImin.Text = String.Empty
        End If
        If bPresentH = True Then
            ' Qmax is kept only when all three flags are True. For example, (True, True, False)
            ' clears Qmax, but (True, True, True) keeps it.
            If bPresentQ = False OrElse bDesign = False Then
                txtQmax.Text = String.Empty
            End If
            txtS.Text = String.Empty
            txtR.Text = String.Empty
            txtFr.Text = String.Empty
            txtTu.Text = String.Empty
            txtImin.Text = String.Empty
        End If
        If bDesign = True Then
            txtDesignProfileName.Text = String.Empty
            txtDesignProfileSize.Text = String.Empty
            txtDesignProfileQkap.Text = String.Empty
            txtDesignProfileVkap.Text = String.Empty
            txtDesignProfileWaterDepth.Text = String.Empty
            txtDesignProfileArea.Text = String.Empty
            txtDesignProfileHydraulicRadius.Text = String.Empty
            txtDesignProfileVelocity.Text = String.Empty
        End If
        ' The gHWSPR grid and the zgHWSPR chart are cleared only when all three flags are True.
        If bPresentQ = True Then
            If bPresentH = True Then
                If bDesign = True Then
                    gHWSPR.RowCount = 0
                    gHWSPR.Columns(0).HeaderText = String.Empty
                    gHWSPR.Columns(1).HeaderText = String.Empty

                    With zgHWSPR.GraphPane
                        .CurveList.Clear()
                        .Title.Text = String.Empty
                        .XAxis.Title.Text = String.Empty
                        .YAxis.Title.Text = String.Empty
                    End With
                End If
            End If
        End If
    End Sub

End Class
