' Lets the user assign the same values to many rows of one table at once. The table list holds
' tables whose data source type is unEd, optionally narrowed to system tables; choosing a table
' fills the column list, and choosing a column decides whether the value is typed or picked from a
' related table. Transfer adds "column=value" entries to lstDef, which is the only state handed on
' to Apply. Apply writes every entry to each enabled row, or only to selected ones, and then
' refreshes the property grid.
Imports sellaTia.TypeLib
Friend Class unEdFrmMultiEdit
    Private hlp As HelpProvider
    ''' <summary>
    ''' PrepareFormForDisplaying runs here, before Load, so the table and column lists are already
    ''' filled by their change handlers when the form is translated.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Help navigator
        unEdMain.SetHelpNavigatorAttributes(hlp, Me)
        PrepareFormForDisplaying()
    End Sub

    Private Sub unEdFrmMultiEdit_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Translate form
        UpdateLanguageOfForm(Me, True)
    End Sub

    ''' <summary>
    ''' Does nothing unless a table is chosen, at least one entry exists and the table has rows;
    ''' entries are applied in list order, so a later entry for the same column overwrites an
    ''' earlier one on each row.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            If cmbTable.SelectedIndex > -1 Then
                If lstDef.Items.Count > 0 Then
                    If objTables(cmbTable.SelectedItem.ToString).RowCount > 0 Then
                        Me.Cursor = Cursors.WaitCursor
                        Dim oRows As DataRow() = Nothing
                        If chkSelectedOnly.Checked = True Then
                            ' The filter expression needs the DataTable to have ENABLED and
                            ' SELECTED columns; rows where either is false or null are left out.
                            oRows = objTables(cmbTable.SelectedItem.ToString).DataTable.Select("ENABLED=True and SELECTED=True")
                        Else
                            oRows = objTables(cmbTable.SelectedItem.ToString).DataTable.Select("ENABLED=True")
                        End If
                        If oRows.Length > 0 Then
                            Dim nRowsCount As Integer = oRows.Length - 1
                            Dim lItemsCount As Integer = lstDef.Items.Count - 1
                            Dim lItemPos As Integer = 0
                            Dim isNewRowAdded As Boolean = False
                            Dim ColumnName As String
                            Dim Value As String
                            Dim Feature As IFeature = Nothing
                            For j As Integer = 0 To nRowsCount
                                ' The state is read before editing, because editing an Added row
                                ' leaves it Added and the state alone could not show this
                                ' afterwards.
                                isNewRowAdded = (oRows(j).RowState = DataRowState.Added)
                                For i As Integer = 0 To lItemsCount
                                    ' Entries are split at the first "=", so a value may contain
                                    ' "=" but a column name may not; for example "NAME=a=b" gives
                                    ' column "NAME" and value "a=b".
                                    lItemPos = lstDef.Items.Item(i).ToString.IndexOf("=")
                                    ColumnName = lstDef.Items.Item(i).ToString.Substring(0, lItemPos)
                                    Value = lstDef.Items.Item(i).ToString.Substring(lItemPos + 1)
                                    If String.Equals(ColumnName, "UNEDID") Then
                                        'UNEDID of tables without features is edited directly in the datatable
                                        'otherwise through the feature
                                        If objTables(cmbTable.SelectedItem.ToString).FeatureType = sellaTia.TypeLib.enumFeatureType.ftNonSpatial Then
                                            oRows(j).Item(ColumnName) = Value
                                        Else
                                            ' The row's current UNEDID is the key used to find its
                                            ' feature; when no feature is found, the entry is
                                            ' skipped for that row.
                                            Feature = objTables(cmbTable.SelectedItem.ToString).Feature(oRows(j).Item(ColumnName).ToString)
                                            If Not Feature Is Nothing Then Feature.sellaTiaID = Value
                                        End If
                                    Else
                                        oRows(j).Item(ColumnName) = Value
                                    End If
                                Next
                                ' AcceptChanges followed by SetAdded leaves a new row in the Added
                                ' state, with the edited values committed as its current values.
                                If isNewRowAdded Then
                                    oRows(j).AcceptChanges()
                                    oRows(j).SetAdded()
                                Else
                                    ' A row can still be Unchanged when its only entry went
                                    ' through the feature and not the DataTable; SetModified marks
                                    ' it as changed anyway.
                                    If oRows(j).RowState = DataRowState.Unchanged Then
                                        oRows(j).SetModified()
                                    End If
                                End If
                            Next
                        End If
                        Me.Cursor = Cursors.Default
                    End If
                End If
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmMultiEditOK_Button_Click:", ex, "", "unEd")
        Finally
            ' Runs on success, on error and when any guard above stops early, so the cursor is
            ' always reset and the grid is always refilled.
            Me.Cursor = Cursors.Default
            unEdProperiesEditor.FillPropertyGrid()
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Closes the dialog without touching the data; edits already made by Apply stay in place.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Clearing lstDef here means entries always belong to the table that is currently selected.
    ''' </summary>
    Private Sub cmbTable_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTable.SelectedIndexChanged
        Try
            cmbColumn.Items.Clear()
            lstDef.Items.Clear()
            If cmbTable.SelectedIndex > -1 Then
                Dim cols As DataColumnCollection = objTables(cmbTable.SelectedItem.ToString).DataTable.Columns
                Dim isValid As Boolean
                For i As Integer = 0 To cols.Count - 1
                    isValid = True
                    ' Byte array columns and auto-increment columns are left out, so they can
                    ' never appear in an entry.
                    If String.Equals(cols(i).DataType.FullName, "System.Byte[]") Then
                        isValid = False
                    End If
                    If cols(i).AutoIncrement Then isValid = False
                    If isValid Then cmbColumn.Items.Add(cols(i).ColumnName)
                Next
                ' When no column qualifies, this throws and the error is logged; otherwise it
                ' raises cmbColumn_SelectedIndexChanged, which picks the input control.
                cmbColumn.SelectedIndex = 0
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmMultiEdit:cmbTable_SelectedIndexChanged", ex, "", "unEd")
        End Try

    End Sub

    ''' <summary>
    ''' Looks for the first data relation whose source table and source column match the current
    ''' choice. Only the first match is used.
    ''' </summary>
    Private Sub cmbColumn_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbColumn.SelectedIndexChanged
        Try
            Dim DataRelFound As Boolean = False
            If objDataRelations.Count > 0 Then
                For i As Integer = 0 To objDataRelations.Count - 1
                    If String.Equals(objDataRelations(i).src_table, Me.cmbTable.SelectedItem.ToString) Then
                        If String.Equals(objDataRelations(i).src_column, Me.cmbColumn.SelectedItem.ToString) Then
                            Dim dt As DataTable = objTables(objDataRelations(i).rel_table).DataTable
                            ' The combo lists rows of the related table, shows show_column and
                            ' keeps rel_column as the value that is stored.
                            cmbValue.DataSource = dt
                            cmbValue.ValueMember = objDataRelations(i).rel_column
                            cmbValue.DisplayMember = objDataRelations(i).show_column
                            txtValue.Text = ""
                            DataRelFound = True
                            Exit For
                        End If
                    End If
                Next
            End If
            ' Only one input is visible at a time, and btnTransfer_Click uses this visibility to
            ' decide which one to read.
            txtValue.Visible = Not DataRelFound
            cmbValue.Visible = DataRelFound
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmFillColumn:CheckDataRelation", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a "column=value" entry from the visible input. An empty text box or no selection in
    ''' the combo adds nothing, but duplicates are not checked.
    ''' </summary>
    Private Sub btnTransfer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTransfer.Click
        Try
            If cmbColumn.Items.Count > 0 Then
                If cmbColumn.SelectedIndex > -1 Then
                    Dim item As String = cmbColumn.SelectedItem.ToString & "="
                    If txtValue.Visible Then
                        If txtValue.Text.Length > 0 Then
                            item &= txtValue.Text
                        Else
                            item = ""
                        End If
                    Else
                        If cmbValue.SelectedIndex > -1 Then
                            ' The stored value is taken from the configured related column of
                            ' the selected related row.
                            item &= CType(cmbValue.SelectedItem, DataRowView)(cmbValue.ValueMember).ToString
                        Else
                            item = ""
                        End If
                    End If
                    If item.Length > 0 Then
                        Me.lstDef.Items.Add(item)
                    End If
                End If
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmMultiEdit:btnTransfer_Click", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' The Delete key removes the highlighted entry, so a list built by mistake can be trimmed
    ''' before Apply.
    ''' </summary>
    Private Sub lstDef_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstDef.KeyUp
        Try
            If e.KeyCode = Keys.Delete Then
                If lstDef.SelectedIndex > -1 Then
                    lstDef.Items.RemoveAt(lstDef.SelectedIndex)
                    lstDef.Refresh()
                End If
            End If
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmMultiEdit:lstDef_KeyUp", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilding the table list also rebuilds the columns and clears the entries, through the
    ''' selection change.
    ''' </summary>
    Private Sub cbSystemTablesOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSystemTablesOnly.CheckedChanged
        PrepareFormForDisplaying()
    End Sub

    Private Sub PrepareFormForDisplaying()
        Try
            ' The combo is placed over the text box, so switching visibility swaps one control for
            ' the other in the same spot.
            cmbValue.Bounds = txtValue.Bounds
            cmbValue.Visible = False
            txtValue.Visible = True
            With cmbTable
                .Items.Clear()
                Dim isValid As Boolean = False
                For Each i As KeyValuePair(Of String, clsFeatureTable) In objTables
                    isValid = False
                    ' Only tables whose source is unEd can be listed; when the checkbox is set,
                    ' IsSystemFeatureTable narrows them further.
                    If objTables.Item(i.Key).DataSourceType = enumDataSourceType.unEd Then
                        isValid = True
                        If cbSystemTablesOnly.Checked Then
                            isValid = IsSystemFeatureTable(i.Key)
                        End If
                    End If
                    If isValid Then .Items.Add(i.Key)
                Next
                ' This raises cmbTable_SelectedIndexChanged for the first table. When no table
                ' qualifies it throws instead, and the error is logged below.
                .SelectedIndex = 0
            End With
        Catch ex As Exception
            unEdMain.GlobalWriteError("unEdFrmMultiEdit:PrepareFormForDisplaying", ex, "", "unEd")
        End Try
    End Sub
End Class
