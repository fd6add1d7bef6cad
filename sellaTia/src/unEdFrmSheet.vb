' Shows data in a dockable spreadsheet window, filled either from the visible columns of a
' DataGridView or from a named table in the global table collection. Each fill stores the table
' name and a caption key, so the translated title can be rebuilt when the language changes. Both
' fill routines lock the sheet and build a two-dimensional array, with headers in row 0 and data
' below. They assign that array to a matching range in one step, autofit the columns, and release
' the lock in Finally.
Option Explicit On
Friend Class unEdFrmSheet : Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Private hlp As System.Windows.Forms.HelpProvider

#Region "DeclarationAndInitialization"
    'text_by_table
    'text_by_grid
    Private active_text_format As String = String.Empty
    ''' <summary>
    ''' The caption key and table name are kept for re-translation; both stay empty until a fill
    ''' runs.
    ''' </summary>
    Private active_text_table_name As String = String.Empty
#End Region

    Public Sub New()
        InitializeComponent()
        unEdMain.SetHelpNavigatorAttributes(Me.hlp, Me)
    End Sub

    Friend Sub UpdateFullFormLanguage()
        unEdLanguage.UpdateLanguageOfForm(Me, True)
        ' The title is rebuilt only after a fill has set both values; otherwise the form-level
        ' translation stands.
        If Me.active_text_table_name.Length > 0 AndAlso _
        Me.active_text_format.Length > 0 Then
            Me.Text = String.Format(unEdLanguage.UpdateLanguageOfItem(Me.active_text_format), Me.active_text_table_name)
        End If
    End Sub

    Private Sub unEdFrmSheet_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.UpdateFullFormLanguage()
    End Sub
    ''' <summary>
    ''' fill sheet by contents of grid
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub FillGridByGrid(ByVal grdGrid As System.Windows.Forms.DataGridView, _
    ByVal strTableName As String)

        ' The cursor is reset after the Try, which is reached even on error because exceptions are
        ' caught.
        Me.Cursor = Cursors.WaitCursor
        Me.active_text_table_name = strTableName
        Me.active_text_format = "unEdFrmSheet.text_by_grid"
        ' The caption is set before the lock, so it changes even when the grid turns out to be
        ' empty.
        Me.Text = String.Format(unEdLanguage.UpdateLanguageOfItem(Me.active_text_format), Me.active_text_table_name)
        Try
            Me.dataGrid.GetLock()
            ' An empty grid leaves the sheet untouched.
            If grdGrid.ColumnCount > 0 AndAlso grdGrid.RowCount > 0 Then
                With Me.dataGrid
                    .ActiveWorksheet.Name = strTableName
                    Dim j As Integer
                    Dim i As Integer

                    ' Counts the visible columns into i. Example: 5 columns with 3 visible and 10
                    ' rows gives dObject(10, 2), which is 11 rows by 3 columns: one header row
                    ' plus ten data rows.
                    For j = 0 To grdGrid.ColumnCount - 1
                        If grdGrid.Columns.Item(j).Visible Then
                            i += 1
                        End If
                    Next

                    j = grdGrid.RowCount
                    Dim dObject(j, i - 1) As Object

                    ' i now becomes the last index over all columns, while n tracks the packed
                    ' position among the visible ones.
                    i = grdGrid.ColumnCount - 1
                    Dim n As Integer = 0
                    For k As Integer = 0 To i
                        If grdGrid.Columns.Item(k).Visible Then
                            dObject(0, n) = grdGrid.Columns.Item(k).HeaderText
                            If grdGrid.Columns.Item(k).ValueType Is GetType(System.String) Then
                                ' Columns typed as String get the text format "@", so their
                                ' entries stay text instead of being converted to numbers.
                                Me.dataGrid.ActiveWorksheet.Cells(0, n).EntireColumn.NumberFormat = "@"
                            End If
                            n += 1
                        End If
                    Next

                    Dim m As Integer
                    For k As Integer = 1 To j
                        n = 0
                        For m = 0 To i
                            If grdGrid.Columns.Item(m).Visible Then
                                ' FormattedValue copies what the grid displays. Grid row k-1 lands
                                ' in array row k because row 0 holds the headers.
                                dObject(k, n) = grdGrid.Item(m, k - 1).FormattedValue
                                n += 1
                            End If
                        Next
                    Next

                    ' After the row loop, n equals the visible column count. The range covering
                    ' rows 0..j and columns 0..n-1 therefore matches the array's bounds exactly.
                    Dim ir As SpreadsheetGear.IRange = .ActiveWorksheet.Cells.Item(0, 0, j, n - 1)
                    ir.Value = dObject
                    ir.Columns.AutoFit()
                    .DisplayReference = ir.Address

                    .Focus()
                End With
            End If
        Catch ex As Exception
            Call unEdMain.GlobalWriteError("unEdFrmSheet:FillGrid", ex, "", "unEd")
        Finally
            ' The lock is released in Finally, so a failed fill does not leave the sheet locked.
            Me.dataGrid.ReleaseLock()
        End Try
        Me.Cursor = Cursors.Default

    End Sub
    ''' <summary>
    ''' fill sheet by contents of table
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub FillGridByDataTable(ByVal strTableName As String)

        Me.Cursor = Cursors.WaitCursor
        Try
            Me.dataGrid.GetLock()
            ' Fills only when the name is non-empty and present in the table collection; otherwise
            ' both the sheet and the caption stay as they were.
            If strTableName.Length > 0 AndAlso _
            unEdDeclare.objTables.Count > 0 AndAlso _
            unEdDeclare.objTables.ContainsKey(strTableName) Then

                Me.active_text_table_name = strTableName
                Me.active_text_format = "unEdFrmSheet.text_by_table"
                Me.Text = String.Format(unEdLanguage.UpdateLanguageOfItem(Me.active_text_format), Me.active_text_table_name)
                With Me.dataGrid
                    ' Unlike the grid fill, the worksheet here is named after the table's
                    ' Description.
                    .ActiveWorksheet.Name = unEdDeclare.objTables.Item(strTableName).Description
                    Dim dTbl As System.Data.DataTable = unEdDeclare.objTables.Item(strTableName).DataTable

                    ' The range spans a header row plus one row per data row, with one column per
                    ' table column, matching dData's bounds.
                    Dim irData As SpreadsheetGear.IRange = .ActiveWorksheet.Cells.Item(0, 0, dTbl.Rows.Count, dTbl.Columns.Count - 1)
                    Dim dData(dTbl.Rows.Count, dTbl.Columns.Count - 1) As Object
                    Dim m As Integer
                    Dim k As Integer
                    If dTbl.Columns.Count > 0 Then
                        m = dTbl.Columns.Count - 1
                        For k = 0 To m
                            dData(0, k) = dTbl.Columns.Item(k).ColumnName
                        Next
                        If dTbl.Rows.Count > 0 Then
                            For j As Integer = 1 To dTbl.Rows.Count
                                For i As Integer = 0 To m
                                    ' Each value is looked up by the column name stored in the
                                    ' header row. DBNull becomes an empty string, byte arrays
                                    ' appear as "BLOB", and all other values are copied as they
                                    ' are.
                                    Select Case dTbl.Rows(j - 1).Item(dData(0, i).ToString).GetType.FullName
                                        Case "System.DBNull"
                                            dData(j, i) = ""
                                        Case "System.Byte[]"
                                            dData(j, i) = "BLOB"
                                        Case Else
                                            dData(j, i) = dTbl.Rows(j - 1).Item(dData(0, i).ToString)
                                    End Select
                                Next
                            Next
                        End If
                    End If
                    ' The whole array is written in one assignment rather than cell by cell.
                    irData.Value = dData
                    irData.Columns.AutoFit()
                    .DisplayReference = irData.Address

                    .Focus()
                End With
            End If

        Catch ex As Exception
            Call unEdMain.GlobalWriteError("unEdFrmSheet:FillGrid", ex, "", "unEd")
        Finally
            Me.dataGrid.ReleaseLock()
        End Try
        Me.Cursor = Cursors.Default

    End Sub

End Class
