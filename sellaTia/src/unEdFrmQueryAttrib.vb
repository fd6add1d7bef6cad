' Lets the user mark rows or features of one table from the global objTables as selected, either
' by typing a filter expression or by running one of two duplicate searches. The constructor fills
' the table combo and the operator and function lists. Choosing a table refills the column list
' and empties the value list, and double-clicks on columns, values, operators and functions insert
' text at the caret of txtValue. Apply clears the table's selection, runs the routine picked by
' the active tab and radio button, then redraws the main MDI form and can open the table editor on
' the result. Each routine returns True only when it marked at least one item, and most handlers
' pass caught exceptions to unEdMain.GlobalWriteError.
Imports Microsoft.VisualBasic

Friend Class unEdFrmQueryAttrib

    ''' <summary>
    ''' Handed to unEdMain.SetHelpNavigatorAttributes together with this form in the constructor.
    ''' </summary>
    Private hlp As HelpProvider
    ''' <summary>
    ''' Column index for which the value list was last valid; -1 when no table is chosen.
    ''' lstColumn_SelectedIndexChanged compares against it so the value list is emptied only when
    ''' the column really changes.
    ''' </summary>
    Private mColumnSelectedIndex As Integer

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        unEdMain.SetHelpNavigatorAttributes(hlp, Me)
        ' Must follow InitializeComponent because it fills designer-created controls. Setting
        ' cmbTable.SelectedIndex inside it raises cmbTable_SelectedIndexChanged, which builds the
        ' column list for the first table.
        PrepareFormForDisplaying()

    End Sub

    Private Sub unEdFrmQueryAttrib_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Translates the form's captions when it loads.
        unEdLanguage.UpdateLanguageOfForm(Me, True)

    End Sub

    Private Sub unEdFrmQueryAttrib_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        ' Focus is set in Shown rather than in the constructor or Load because a control cannot
        ' take focus before the form is visible.
        txtValue.Focus()

    End Sub

    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click

        Try

            Dim blnResult As Boolean = False
            ' The table's previous selection is cleared first, so after Apply the selection holds
            ' only what this run matched. If no table is chosen, SelectedItem is Nothing and
            ' ToString throws; the Catch below logs it.
            objTables(cmbTable.SelectedItem.ToString).SetSelectedAllFeatures(False)

            ' The active tab decides between the typed filter and the duplicate functions.
            If tcSelectType.SelectedTab Is tpSQL Then
                'SQL
                blnResult = RunSelection_SQL()

            ElseIf tcSelectType.SelectedTab Is tpFunction Then
                'Function
                If rbFunctionDuplicityByTopology.Checked = True Then
                    ' If neither radio button is checked, blnResult stays False and the no-record
                    ' message is shown.
                    blnResult = RunSelection_DuplicityByTopology()

                ElseIf rbFunctionDuplicityByAttribute.Checked = True Then
                    blnResult = RunSelection_DuplicityByAttribute()

                End If
            End If

            If blnResult = True Then

                ' The main MDI form is found by name among the application's open forms, and every
                ' view is redrawn so the new selection becomes visible.
                Dim frm As unEdMDIForm = DirectCast(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm)
                frm.PublicRedrawAll(0, Nothing)

                If chkShowSelected.Checked = True Then
                    ' WhatToShow and TableName are set before ShowSelectedOnly because that call
                    ' reads them to decide what to list.
                    Dim frmTE As unEdFrmTableEdit = DirectCast(frm.ShowFreeDockedForm("unEdFrmTableEdit"), unEdFrmTableEdit)
                    frmTE.WhatToShow = enumShow.SelectedFeatures
                    frmTE.TableName = cmbTable.SelectedItem.ToString()
                    frmTE.ShowSelectedOnly()
                End If
            Else
                ' Also reached when a selection routine caught its own exception, because those
                ' routines return False in that case.
                MessageBox.Show(unEdLanguage.UpdateLanguageOfItem("unEdFrmQueryAttrib.no_record_selected"), _
                                unEdLanguage.UpdateLanguageOfItem("message.alert"), _
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Catch ex As Exception

            unEdMain.GlobalWriteError( _
                "unEdFrmQueryAttrib:cmdApply_Click", _
                ex, "", "unEd")

        End Try

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        ' Setting DialogResult before Close lets a caller that used ShowDialog see Cancel.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    ''' <summary>
    ''' Also wired to cmbMethod, so changing the method rebuilds the column list and empties the
    ''' value list as well.
    ''' </summary>
    Private Sub cmbTable_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTable.SelectedIndexChanged, cmbMethod.SelectedIndexChanged
        'fill column ListBox

        Try

            With lstColumn
                .Items.Clear()
                If (cmbTable.SelectedIndex > -1) AndAlso (cmbTable.SelectedItem.ToString.Length > 0) Then

                    ' Columns are listed in the DataTable's own order, minus the byte-array ones.
                    Dim tmp_col As DataColumnCollection = objTables(cmbTable.SelectedItem.ToString()).DataTable.Columns
                    For i As Integer = 0 To tmp_col.Count - 1
                        Dim blnOK As Boolean = True
                        If String.Equals(tmp_col(i).DataType.FullName, "System.Byte[]") = True Then blnOK = False 'photo data
                        If blnOK = True Then .Items.Add(tmp_col(i).ColumnName)
                    Next

                    ' Setting SelectedIndex fires lstColumn_SelectedIndexChanged while
                    ' mColumnSelectedIndex still holds the old index, which resets the value list
                    ' when the index changes.
                    .SelectedIndex = 0
                    mColumnSelectedIndex = 0
                Else
                    ' With no table chosen, both the list selection and the stored index become
                    ' -1, so later handlers see no column.
                    .SelectedIndex = -1
                    mColumnSelectedIndex = -1
                End If
            End With

            ' The DataSource must be detached before Items.Clear, because a bound ListBox does not
            ' allow its Items to be changed. The list then stays disabled until btnValues refills
            ' it.
            If Not lstValue.DataSource Is Nothing Then lstValue.DataSource = Nothing
            lstValue.Items.Clear()
            lstValue.Enabled = False


        Catch ex As Exception

            unEdMain.GlobalWriteError( _
                "unEdFrmQueryAttrib:cmbTable_SelectedIndexChanged", _
                ex, "", "unEd")

        End Try

    End Sub

    Private Sub lstColumn_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstColumn.SelectedIndexChanged

        ' Reselecting the same column, or the index sync done by cmbTable_SelectedIndexChanged,
        ' leaves the loaded value list alone.
        If Me.mColumnSelectedIndex <> lstColumn.SelectedIndex Then

            If Not lstValue.DataSource Is Nothing Then lstValue.DataSource = Nothing
            lstValue.Items.Clear()
            lstValue.Enabled = False
            mColumnSelectedIndex = lstColumn.SelectedIndex

        End If

    End Sub

    Private Sub lstColumn_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstColumn.MouseDoubleClick

        Try

            With lstColumn
                If (.SelectedIndex > -1) AndAlso (.Items(.SelectedIndex).ToString.Length > 0) Then
                    ' SelectedText replaces any highlighted text, or inserts at the caret. The
                    ' leading space keeps the name apart from the token before it.
                    txtValue.SelectedText = " " & .Items(.SelectedIndex).ToString
                    txtValue.Focus()
                End If
            End With

        Catch ex As Exception

            unEdMain.GlobalWriteError( _
                "unEdFrmQueryAttrib:lstColumn_MouseDoubleClick", _
                ex, "", "unEd")

        End Try

    End Sub

    Private Sub btnValues_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnValues.Click
        'fill Value ListBox

        Try

            'clear list
            If Not lstValue.DataSource Is Nothing Then lstValue.DataSource = Nothing
            lstValue.Items.Clear()

            Dim blnDSfound As Boolean = False
            ' Looks for a relation whose source table and column match the current choice. The
            ' first match wins, and the list is then bound to the related table. It shows
            ' show_column but keeps rel_column as the value that double-click inserts.
            If objDataRelations.Count > 0 Then
                For i As Integer = 0 To objDataRelations.Count - 1
                    If String.Equals(objDataRelations(i).src_table, cmbTable.SelectedItem.ToString()) = True Then
                        If String.Equals(objDataRelations(i).src_column, lstColumn.SelectedItem.ToString()) = True Then
                            Dim obsTable As DataTable = objTables(objDataRelations(i).rel_table).DataTable
                            lstValue.DataSource = obsTable
                            lstValue.ValueMember = objDataRelations(i).rel_column
                            lstValue.DisplayMember = objDataRelations(i).show_column
                            blnDSfound = True
                            Exit For
                        End If
                    End If
                Next
            End If

            If blnDSfound = False Then
                ' Without a relation, the column's distinct values are taken from the current
                ' table itself. Distinct uses default object equality, so all DBNull cells
                ' collapse into one entry.
                Dim tmp_values = (From row In objTables(cmbTable.SelectedItem.ToString()).DataTable _
                                  Select row(lstColumn.SelectedItem.ToString())).Distinct
                If Not tmp_values Is Nothing AndAlso tmp_values.Count > 0 Then
                    Dim icount As Integer = tmp_values.Count - 1
                    ' A wait cursor is shown while the values are added one by one.
                    Me.Cursor = Cursors.WaitCursor
                    For i As Integer = 0 To icount
                        lstValue.Items.Add(tmp_values.ElementAtOrDefault(i).ToString)
                    Next
                    Me.Cursor = Cursors.Default
                End If
            End If

            ' The list is enabled even when it ended up empty. If no column was selected, the
            ' exception from SelectedItem skips this line and the list stays disabled.
            lstValue.Enabled = True

        Catch ex As Exception
            unEdMain.GlobalWriteError( _
                "unEdFrmQueryAttrib:btnValues_Click", _
                ex, "", "unEd")
        End Try
    End Sub

    Private Sub lstValue_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstValue.MouseDoubleClick

        Try

            With lstValue
                If (.SelectedIndex > -1) AndAlso (.Items(.SelectedIndex).ToString.Length > 0) Then

                    ' The type of the chosen column in the current table decides the quoting, even
                    ' when the list is bound to a related table.
                    Dim obsSelectedColumn As DataColumn = objTables(cmbTable.SelectedItem.ToString()).DataTable.Columns(lstColumn.SelectedItem.ToString())
                    Dim blnStringColumn As Boolean = False
                    If String.Equals(obsSelectedColumn.DataType.FullName, "System.String") = True Then blnStringColumn = True

                    ' A bound list inserts the row's ValueMember field, not the displayed text, so
                    ' the filter compares against the stored key.
                    If Not .DataSource Is Nothing Then
                        If blnStringColumn = True Then
                            ' String values are quoted and embedded apostrophes are doubled. For
                            ' example, O'Brien becomes 'O''Brien'.
                            txtValue.SelectedText = "'" & DirectCast(.SelectedItem, System.Data.DataRowView)(.ValueMember).ToString.Replace("'", "''") & "'"
                        Else
                            ' Non-string values go in unquoted, after a separating space.
                            txtValue.SelectedText = " " & DirectCast(.SelectedItem, System.Data.DataRowView)(.ValueMember).ToString
                        End If

                    Else
                        If blnStringColumn = True Then
                            txtValue.SelectedText = "'" & .Items(.SelectedIndex).ToString.Replace("'", "''") & "'"
                        Else
                            txtValue.SelectedText = " " & .Items(.SelectedIndex).ToString
                        End If
                    End If
                    txtValue.Focus()

                End If
            End With

        Catch ex As Exception

            unEdMain.GlobalWriteError( _
                "unEdFrmQueryAttrib:lstValue_MouseDoubleClick", _
                ex, "", "unEd")

        End Try

    End Sub

    Private Sub lstOperator_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstOperator.MouseDoubleClick

        Try

            With lstOperator
                If (.SelectedIndex > -1) AndAlso (.Items(.SelectedIndex).ToString.Length > 0) Then
                    ' The operator text is inserted verbatim at the caret.
                    txtValue.SelectedText = " " & .Items(.SelectedIndex).ToString
                    txtValue.Focus()
                End If
            End With

        Catch ex As Exception

            unEdMain.GlobalWriteError( _
                "unEdFrmQueryAttrib:lstOperator_MouseDoubleClick", _
                ex, "", "unEd")

        End Try

    End Sub

    Private Sub lstFunction_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstFunction.MouseDoubleClick

        Try

            With lstFunction
                If (.SelectedIndex > -1) AndAlso (.Items(.SelectedIndex).ToString.Length > 0) Then
                    ' Each entry carries placeholder argument text, which the user must overwrite
                    ' after insertion.
                    txtValue.SelectedText = " " & .Items(.SelectedIndex).ToString
                    txtValue.Focus()
                End If
            End With

        Catch ex As Exception

            unEdMain.GlobalWriteError( _
                "unEdFrmQueryAttrib:lstFunction_MouseDoubleClick", _
                ex, "", "unEd")

        End Try

    End Sub


    Private Sub cbSystemTablesOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSystemTablesOnly.CheckedChanged

        ' Toggling the filter rebuilds every list, which resets the table, column and value
        ' choices.
        Me.PrepareFormForDisplaying()

    End Sub

    Private Sub PrepareFormForDisplaying()

        Try

            'preparation of cmb.Table/Method values (combobox for selection of feature table layers and selection methods)
            With cmbTable

                .Items.Clear()
                .Enabled = True

                Dim blnOK As Boolean = False
                ' Only tables whose DataSourceType is unEd are offered. With the checkbox on, only
                ' those that unEdFeatures.IsSystemFeatureTable accepts are offered.
                For Each obs As KeyValuePair(Of String, clsFeatureTable) In objTables
                    blnOK = False
                    If objTables(obs.Key).DataSourceType = enumDataSourceType.unEd Then
                        blnOK = True
                        If Me.cbSystemTablesOnly.Checked = True Then
                            blnOK = unEdFeatures.IsSystemFeatureTable(obs.Key)
                        End If
                    End If

                    If blnOK = True Then
                        .Items.Add(obs.Key)
                    End If
                Next
                ' Choosing index 0 raises SelectedIndexChanged, which fills the column list for
                ' the first listed table.
                .SelectedIndex = 0

            End With 'cmbTable

            'cmbMethod
            With cmbMethod

                ' Four translated method names are listed; index 0 is chosen and the combo is
                ' disabled so the user cannot change it.
                .Items.Clear()
                .Items.Add(unEdLanguage.UpdateLanguageOfItem("unEdFrmQueryAttrib.method_new"))
                .Items.Add(unEdLanguage.UpdateLanguageOfItem("unEdFrmQueryAttrib.method_add"))
                .Items.Add(unEdLanguage.UpdateLanguageOfItem("unEdFrmQueryAttrib.method_remove"))
                .Items.Add(unEdLanguage.UpdateLanguageOfItem("unEdFrmQueryAttrib.method_select"))
                .SelectedIndex = 0
                .Enabled = False

            End With

            'lstOperator
            With lstOperator

                .Items.Clear()
                .Items.Clear()
                .Items.Add("=")
                .Items.Add(">")
                .Items.Add("<")
                .Items.Add("<>")
                .Items.Add(">=")
                .Items.Add("<=")
                .Items.Add("AND")
                .Items.Add("OR")
                .Items.Add("LIKE")
                .Items.Add("IS")
                .Items.Add("NOT")
                .SelectedIndex = 0

            End With

            'lstFunction
            With lstFunction

                .Items.Clear()
                .Items.Add("Asc ( string )")
                .Items.Add("Abs( number )")
                .Items.Add("Chr ( number_code )")
                .Items.Add("IIf ( expression, true part, false part )")
                .Items.Add("Int ( number )")
                .Items.Add("IsDate ( expression )")
                .Items.Add("IsNull ( expression )")
                .Items.Add("IsNumeric ( expression )")
                .Items.Add("Lcase ( string )")
                .Items.Add("Left ( string, length )")
                .Items.Add("Len ( string )")
                .Items.Add("LTrim ( string )")
                .Items.Add("Mid( (string, start [, length]) )")
                .Items.Add("Replace ( expression, find, replacement, [start, [count]] )")
                .Items.Add("Right( string )")
                .Items.Add("RTrim ( string )")
                .Items.Add("Space( number )")
                .Items.Add("Str( number )")
                .Items.Add("Trim ( string )")
                .Items.Add("UCase( string )")
                .Items.Add("Val( string )")
                .SelectedIndex = 0

            End With


        Catch ex As Exception

            unEdMain.GlobalWriteError( _
                "unEdFrmSelect:PrepareFormForDisplaying", _
                ex, "", "unEd")


        End Try

    End Sub

    ''' <summary>
    ''' Lets a caller open the dialog with a table and column already chosen and the expression
    ''' started.
    ''' </summary>
    Public Sub PreSelectTableAndAttribute(ByVal table_name As String, ByVal column_name As String)

        ' Rebuilds the lists first if the table combo is still empty.
        If Me.cmbTable.Items.Count < 1 Then
            Call Me.PrepareFormForDisplaying()
        End If

        If Me.cmbTable.Items.Count > 0 Then

            ' If the table is hidden by the system-only filter, unchecking the box raises
            ' CheckedChanged, which rebuilds the combo with every unEd table. Both operands of And
            ' are evaluated, which is harmless here.
            If Me.cmbTable.Items.Contains(table_name) = False _
                And Me.cbSystemTablesOnly.Checked = True Then
                'uncheck cb
                Me.cbSystemTablesOnly.Checked = Not Me.cbSystemTablesOnly.Checked
            End If

            ' IndexOf gives -1 for an absent name, which clears the selection. The handler then
            ' empties the column list, and the block below is skipped.
            Me.cmbTable.SelectedIndex = Me.cmbTable.Items.IndexOf(table_name)

            If Me.lstColumn.Items.Count > 0 Then
                ' Changing the column index also empties the value list through
                ' lstColumn_SelectedIndexChanged.
                Me.lstColumn.SelectedIndex = Me.lstColumn.Items.IndexOf(column_name)
                If Me.lstColumn.SelectedIndex > -1 Then
                    ' For a column NAME the text becomes "NAME = " and the caret moves to its end,
                    ' ready for a value to be inserted.
                    Me.txtValue.Text = Me.lstColumn.Items(Me.lstColumn.SelectedIndex).ToString & " = "
                    txtValue.SelectionStart = txtValue.TextLength
                    Me.txtValue.Focus()
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Runs txtValue.Text as a filter. Non-spatial tables use DataTable.Select and set each
    ''' matching row's SELECTED column; other tables use SelectFeatures and set each returned
    ''' feature's Selected flag. A malformed filter throws, is logged here, and the function returns
    ''' False.
    ''' </summary>
    Private Function RunSelection_SQL() As Boolean

        Dim blnResult As Boolean = False

        Try

            If objTables(cmbTable.SelectedItem.ToString()).FeatureType = enumFeatureType.ftNonSpatial Then
                If objTables(cmbTable.SelectedItem.ToString()).RowCount > 0 Then
                    Dim tmp_rows As DataRow() = objTables(cmbTable.SelectedItem.ToString()).DataTable.Select(txtValue.Text)
                    If tmp_rows.Length > 0 Then
                        blnResult = True
                        For i As Integer = 0 To tmp_rows.Length - 1
                            tmp_rows(i).Item("SELECTED") = True
                        Next
                    End If
                End If
            Else
                If objTables(cmbTable.SelectedItem.ToString()).Features.Count > 0 Then
                    Dim tmp_features As List(Of TypeLib.IFeature) = objTables(cmbTable.SelectedItem.ToString()).SelectFeatures(txtValue.Text)
                    If Not tmp_features Is Nothing AndAlso tmp_features.Count > 0 Then
                        blnResult = True
                        For i As Integer = 0 To tmp_features.Count - 1
                            tmp_features(i).Selected = True
                        Next
                    End If
                End If

            End If

        Catch ex As Exception

            unEdMain.GlobalWriteError( _
                "unEdFrmQueryAttrib:RunSelection_SQL", _
                ex, "", "unEd")

        End Try

        Return blnResult

    End Function

    ''' <summary>
    ''' Marks enabled features of a spatial table that duplicate another feature's geometry. A
    ''' column must be selected, although its value is not compared, and non-spatial tables always
    ''' give False.
    ''' </summary>
    Private Function RunSelection_DuplicityByTopology() As Boolean

        Dim blnResult As Boolean = False

        Try

            If Me.lstColumn.SelectedIndex > -1 Then

                Dim current_table As String = Me.cmbTable.SelectedItem.ToString
                'points
                If objTables(current_table).FeatureType <> enumFeatureType.ftNonSpatial Then

                    ' Only enabled features take part in the comparison.
                    Dim tmp_features As List(Of TypeLib.IFeature) = objTables(current_table).SelectFeatures("ENABLED=True")

                    If Not tmp_features Is Nothing AndAlso tmp_features.Count > 0 Then

                        Dim maxi_counter As Integer = tmp_features.Count - 1
                        Dim maxj_counter As Integer = tmp_features.Count - 1

                        ' Every ordered pair with i different from j is compared, so each pair is
                        ' tested twice. For n features that is n*(n-1) calls; 100 features give
                        ' 9900. Both members of a matching pair are selected.
                        For i As Integer = 0 To maxi_counter
                            For j As Integer = 0 To maxj_counter
                                If i <> j Then
                                    ' DirectCast throws if a returned feature is not a clsFeature;
                                    ' the Catch logs it and ends the search.
                                    Dim f1 As clsFeature = DirectCast(tmp_features(i), clsFeature)
                                    Dim f2 As clsFeature = DirectCast(tmp_features(j), clsFeature)
                                    Dim blnDuplicity As Boolean = Me.CheckDuplicityOfFeatures(f1, f2)
                                    If blnDuplicity = True Then
                                        tmp_features(i).Selected = True
                                        tmp_features(j).Selected = True
                                        If blnResult = False Then blnResult = True
                                    End If
                                End If
                            Next
                        Next

                    End If

                End If

            End If

        Catch ex As Exception
            unEdMain.GlobalWriteError( _
                        "unEdFrmQueryAttrib:RunSelection_DuplicityByTopology", _
                        ex, "", "unEd")
        End Try

        Return blnResult

    End Function

    ''' <summary>
    ''' Two features count as duplicates only if they belong to the same parent table instance. The
    ''' test then depends on that table's feature type, and any type not handled below gives False.
    ''' </summary>
    Private Function CheckDuplicityOfFeatures(ByRef f1 As clsFeature, ByRef f2 As clsFeature) As Boolean

        Dim blnDuplicity As Boolean = False

        If Not f1 Is Nothing AndAlso Not f2 Is Nothing Then
            'check if features have the same parent
            If f1.Parent Is f2.Parent Then

                Select Case f1.Parent.FeatureType
                    Case enumFeatureType.Point
                        ' Points match when their first vertices are less than 0.001 apart.
                        If unEdMath.PointToPointDistance(f1.GraphicObject.Vertex(0), f2.GraphicObject.Vertex(0), False) < 0.001 Then blnDuplicity = True
                    Case enumFeatureType.Edge
                        ' Edges in system tables are compared by their end connections. AndAlso
                        ' binds tighter than OrElse, so the test reads as (from=from and to=to) or
                        ' (from=to and to=from). That means A to B also matches B to A.
                        If unEdFeatures.IsSystemFeatureTable(f1.Parent.Name) = True Then
                            'network
                            If DirectCast(f1.FromConnection, clsFeatureConnection).Equals(f2.FromConnection) = True _
                                    AndAlso DirectCast(f1.ToConnection, clsFeatureConnection).Equals(f2.ToConnection) = True _
                                    OrElse DirectCast(f1.FromConnection, clsFeatureConnection).Equals(f2.ToConnection) = True _
                                    AndAlso DirectCast(f1.ToConnection, clsFeatureConnection).Equals(f2.FromConnection) = True Then
                                blnDuplicity = True
                            End If
                        Else
                            'other line layers
                            blnDuplicity = CheckTopologyOfFeaturesIsEqual(f1, f2)
                        End If

                    Case enumFeatureType.Region
                        blnDuplicity = CheckTopologyOfFeaturesIsEqual(f1, f2)
                    Case enumFeatureType.enumText
                        ' Text features need positions less than 0.001 apart and exactly the same
                        ' text; String.Equals is case-sensitive here.
                        If unEdMath.PointToPointDistance(f1.GraphicObject.Vertex(0), f2.GraphicObject.Vertex(0), False) < 0.001 _
                                AndAlso String.Equals(DirectCast(f1.Style, TypeLib.IGraphicObjectTextStyle).Text, DirectCast(f2.Style, TypeLib.IGraphicObjectTextStyle).Text) = True Then blnDuplicity = True
                End Select

            End If
        End If

        Return blnDuplicity

    End Function

    ''' <summary>
    ''' Treats two shapes as equal when they have the same non-zero vertex count and centroids less
    ''' than 0.001 apart. Individual vertices are not compared, so a square and the same square
    ''' rotated about its centre also match.
    ''' </summary>
    Private Function CheckTopologyOfFeaturesIsEqual(ByRef f1 As clsFeature, ByRef f2 As clsFeature) As Boolean

        Dim blnEqual As Boolean = False

        If f1.GraphicObject.Vertexes.Count > 0 _
                AndAlso f2.GraphicObject.Vertexes.Count > 0 Then

            If f1.GraphicObject.Vertexes.Count = f2.GraphicObject.Vertexes.Count Then

                Dim f1_centroid As TypeLib.unEdPoint = unEdMath.GetCentroidOfGraphicObject(f1.GraphicObject)
                Dim f2_centroid As TypeLib.unEdPoint = unEdMath.GetCentroidOfGraphicObject(f2.GraphicObject)

                If unEdMath.PointToPointDistance(f1_centroid, f2_centroid, False) < 0.001 Then
                    blnEqual = True
                End If

            End If
        End If

        Return blnEqual

    End Function

    ''' <summary>
    ''' Marks every enabled row whose value in the selected column also appears in at least one
    ''' other enabled row.
    ''' </summary>
    Private Function RunSelection_DuplicityByAttribute() As Boolean

        Dim blnResult As Boolean = False

        Try

            If Me.lstColumn.SelectedIndex > -1 Then

                Dim current_table As String = Me.cmbTable.SelectedItem.ToString
                Dim tmp_column As String = Me.lstColumn.SelectedItem.ToString

                Dim tmp_table As DataTable = objTables(current_table).DataTable

                ' Disabled rows and nulls are excluded, so null values never form a duplicate
                ' group. The column name goes into the filter in brackets.
                Dim tmp_rows() As DataRow = tmp_table.Select(String.Format("ENABLED=true AND not [{0}] is null", tmp_column.Replace("\", "\\").Replace("]", "\]")))

                If Not tmp_rows Is Nothing AndAlso tmp_rows.Count > 0 Then

                    ' Rows are grouped by the boxed cell value with default equality, and only
                    ' groups of two or more are kept. For example, values 5, 5 and 7 give one
                    ' group of two rows, and "abc" and "ABC" stay apart.
                    Dim duplicity = (From dr In tmp_rows _
                                     Let record_value = dr(tmp_column) _
                                     Group dr By record_value Into DupRecords = Group _
                                     Where DupRecords.Count > 1 _
                                     Select DupRecords)

                    If Not duplicity Is Nothing AndAlso duplicity.Count > 0 Then
                        blnResult = True
                        ' Non-spatial tables are marked through their SELECTED column.
                        If objTables(current_table).FeatureType = enumFeatureType.ftNonSpatial Then
                            For Each en In duplicity
                                For Each dr In en
                                    dr("SELECTED") = True
                                Next
                            Next
                        Else
                            For Each en In duplicity
                                For Each dr In en
                                    ' Spatial tables are marked through the feature whose key is
                                    ' the row's UNEDID value as a string.
                                    objTables(current_table).Feature( _
                                        CStr(dr("UNEDID"))).Selected = True
                                Next
                            Next
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            unEdMain.GlobalWriteError( _
                "unEdFrmQueryAttrib:RunSelection_DuplicityByAttribute", _
                ex, "", "unEd")
        End Try

        Return blnResult

    End Function

End Class
