' A docked form that shows one table from objTables in a DataGridView, in one of two modes chosen
' by WhatToShow. Mode 0 binds the table's rows through a BindingSource filtered on ENABLED (and
' SELECTED). Mode 1 lists the table's columns as grid rows of name, type, length, decimals and
' caption. Setting TableName or WhatToShow reruns PrepareDialogForDisplaying, which picks the
' menus, the help keyword and the fill routine. In data mode, deleting and selecting only set
' ENABLED or SELECTED flags. In structure mode, each action edits grid rows and then calls
' SaveStructure, which rebuilds the DataTable's columns from the grid.
Imports System.ComponentModel

Imports Microsoft.VisualBasic.CallType
Imports System.Globalization.CultureInfo
Imports sellaTia.unEdMain
Imports sellaTia.unEdDeclare

Imports sellaTia.TypeLib
Imports sellaTia.TypeLib.ogr
Imports sellaTia.TypeLib.ogr.FieldType
Imports sellaTia.TypeLib.ogr.enumOGRFieldType
Imports sellaTia.TypeLib.core


Friend Class unEdFrmTableEdit
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

#Region "Properties"
    ''' <summary>
    ''' Key of the shown table in objTables. Every fill and every action looks the table up by this
    ''' key. The fills and the record routines do nothing while it is empty or not found.
    ''' </summary>
    Private mTableName As String = String.Empty
    ''' <summary>
    ''' Setting the name refills the grid at once in the current mode. Setting TableName and then
    ''' WhatToShow therefore fills the grid twice, the last fill winning.
    ''' </summary>
    Public Property TableName() As String
        Set(value As String)
            mTableName = value
            Me.PrepareDialogForDisplaying()
        End Set
        Get
            TableName = mTableName
        End Get
    End Property

    ''' <summary>
    ''' 0 shows table data and 1 shows table structure. With any other value
    ''' PrepareDialogForDisplaying leaves the grid and menus unchanged.
    ''' </summary>
    Private sWhatToShow As Int16 = 0
    ''' <summary>
    ''' Like TableName, setting the mode triggers a full refill through PrepareDialogForDisplaying.
    ''' </summary>
    Public Property WhatToShow() As Int16
        Set(ByVal Value As Int16)
            sWhatToShow = Value
            Me.PrepareDialogForDisplaying()
        End Set
        Get
            WhatToShow = sWhatToShow
        End Get
    End Property

#End Region 'Properties

    ''' <summary>
    ''' Given help navigator attributes in the constructor and a mode-specific help keyword each
    ''' time PrepareDialogForDisplaying runs.
    ''' </summary>
    Private hlp As HelpProvider

#Region "Methods"
#Region "Public methods"
    ''' <summary>
    ''' InitializeComponent runs first so the controls exist before the help attributes are attached
    ''' to the form.
    ''' </summary>
    Sub New()
        InitializeComponent()
        SetHelpNavigatorAttributes(hlp,Me) 'Help provider
    End Sub 'New

    ''' <summary>
    ''' Translates the form itself, then the column, row and structure context menus one by one,
    ''' each cast to Control and keyed by the form name.
    ''' </summary>
    Friend Sub UpdateFullFormLanguage()
        'Mulitlanguage dynamic support
        UpdateLanguageOfForm(Me, False)
        Call unEdLanguage.UpdateControl(Me.Name,CType(Me.ctxColumnMenu, Control))
        Call unEdLanguage.UpdateControl(Me.Name,CType(Me.ctxRowMenu, Control))
        Call unEdLanguage.UpdateControl(Me.Name,CType(Me.ctxStructureColumnMenu, Control))
    End Sub 'UpdateFullFormLanguage

#End Region 'Public methods

#Region "Private methods"
#Region "Events"
    ''' <summary>
    ''' Users cannot add, delete or reorder rows. Columns are never generated automatically, so only
    ''' the columns that CreateColumnOfAppropriateType or FillGridByTableStructure add will appear.
    ''' </summary>
    Private Sub unEdFrmTableEdit_Load(ByVal sender As Object,ByVal e As EventArgs) Handles MyBase.Load
        With Me.DataGrid
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToOrderColumns = False
            .AutoGenerateColumns = False
            .RowHeadersWidth = 20
            .ColumnCount=0
            .RowCount=0
            .Font = Me.Font
        End With
        ' The translation runs after the grid setup, so the menus carry the current language
        ' before they are first opened.
        UpdateFullFormLanguage()
    End Sub 'unEdFrmTableEdit_Load

    Private Sub DataGrid_CellBeginEdit(ByVal sender As Object,ByVal e As DataGridViewCellCancelEventArgs) Handles DataGrid.CellBeginEdit
    End Sub 'DataGrid_CellBeginEdit

    Private Sub DataGrid_CellEndEdit(ByVal sender As Object,ByVal e As DataGridViewCellEventArgs) Handles DataGrid.CellEndEdit
    End Sub 'DataGrid_CellEndEdit

    Private Sub DataGrid_CellValueChanged(ByVal sender As Object,ByVal e As DataGridViewCellEventArgs) Handles DataGrid.CellValueChanged
    End Sub 'DataGrid_CellValueChanged

    ''' <summary>
    ''' Having a handler at all stops DataGridView from showing its default error dialog for a value
    ''' the cell cannot accept.
    ''' </summary>
    Private Sub DataGrid_DataError(ByVal sender As Object,ByVal e As DataGridViewDataErrorEventArgs) Handles DataGrid.DataError
        ' nic by nemelo nastat
    End Sub 'DataGrid_DataError

    ''' <summary>
    ''' Ctrl+C and Ctrl+V are handled on key release and passed to the shared copy and paste helpers
    ''' for this grid.
    ''' </summary>
    Private Sub DataGrid_KeyUp(ByVal sender As Object,ByVal e As KeyEventArgs) Handles DataGrid.KeyUp
        If e.KeyCode=Keys.C AndAlso e.Control Then
            DataGridViewCopyData(DataGrid)
        ElseIf e.KeyCode=Keys.V AndAlso e.Control Then
            DataGridViewPasteData(DataGrid, False)
        End If
    End Sub 'DataGrid_KeyUp

    ''' <summary>
    ''' Opens the column menu only in data mode and only for the right mouse button. It records the
    ''' clicked column for the column menu handlers that run later.
    ''' </summary>
    Private Sub DataGrid_ColumnHeaderMouseClick(ByVal sender As Object,ByVal e As DataGridViewCellMouseEventArgs) Handles DataGrid.ColumnHeaderMouseClick
        Try
            If sWhatToShow=0 Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    ' Kept until the next right click on a header, so the select, aggregation,
                    ' calculator and query items all act on this column.
                    IndexOfSelectedColumn = e.ColumnIndex
                    Dim selectedColumnType As String = DataGrid.Columns(e.ColumnIndex).ValueType.FullName
                    ' Aggregation is offered only for Int16, Int32, Single and Double columns.
                    ' Int64, Decimal, text and other types hide the item.
                    If string.Equals(selectedColumnType, "System.Int16") OrElse _
                       string.Equals(selectedColumnType, "System.Int32") OrElse _
                       string.Equals(selectedColumnType, "System.Single") OrElse _
                       string.Equals(selectedColumnType, "System.Double") Then
                        Me.ctxColumnMenuAggregation.Visible = True
                    Else
                        Me.ctxColumnMenuAggregation.Visible = False
                    End If
                    ' The first displayed column is read from the scrolling index, which Mono keeps too
                    ' (its FirstDisplayedCell stays Nothing). The menu is shown only
                    ' when rows exist.
                    If DataGrid.RowCount > 0 Then
                        ' e.X is relative to the clicked header cell, so the row header width and
                        ' the widths of the visible columns before it are added. Example: row
                        ' header 20, first displayed column 2, clicked column 4, visible widths
                        ' 100 and 80, click at X=15 gives p.X = 20+15+100+80 = 215.
                        Dim p As Point = New Point(DataGrid.RowHeadersWidth + e.X, e.Y)
                        Dim firstDisplayedColumn As Integer = DataGrid.FirstDisplayedScrollingColumnIndex
                        For iCounter As Integer = firstDisplayedColumn To e.ColumnIndex - 1
                            If DataGrid.Columns(iCounter).Visible Then
                                p.X = p.X + DataGrid.Columns(iCounter).Width
                            End If
                        Next iCounter
                        ctxColumnMenu.Show(DataGrid, p)
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:DataGrid_ColumnHeaderMouseClick",ex,"","unEd") 'CHYBA v rutine [DataGrid_ColumnHeaderMouseClick]:
        End Try
    End Sub 'DataGrid_ColumnHeaderMouseClick

    ''' <summary>
    ''' Grid column index of the last right-clicked column header.
    ''' </summary>
    Private IndexOfSelectedColumn As Integer

    ''' <summary>
    ''' Opens the row menus: Mono raises only MouseClick for a click on a row header, Windows raises it
    ''' as well as RowHeaderMouseClick, so the menus open from here alone.
    ''' </summary>
    Private Sub DataGrid_MouseClick(ByVal sender As Object,ByVal e As MouseEventArgs) Handles DataGrid.MouseClick
        ' The hit test gives the row under the pointer. Subtracting the cell origin turns the form
        ' point into header-cell coordinates, the same form RowHeaderMouseClick expects, and
        ' column index -1 marks the row header.
        Dim hit As DataGridView.HitTestInfo = DataGrid.HitTest(e.X, e.Y)
        If hit.Type = DataGridViewHitTestType.RowHeader Then DataGrid_RowHeaderMouseClick(sender, New DataGridViewCellMouseEventArgs(-1, hit.RowIndex, e.X - hit.ColumnX, e.Y - hit.RowY, e))
    End Sub 'DataGrid_MouseClick

    ''' <summary>
    ''' Called only from DataGrid_MouseClick. In data mode it needs at least one selected row; in
    ''' structure mode it needs exactly one selected row and a right click. The menu point is built
    ''' the same way in both modes.
    ''' </summary>
    Private Sub DataGrid_RowHeaderMouseClick(ByVal sender As Object,ByVal e As DataGridViewCellMouseEventArgs)
        Try
            If sWhatToShow=0 Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    ' In edit mode, after deleting all records in layer and pressing enter, the program throwed Exception. 2020_06_12
                    If DataGrid.SelectedRows.Count > 0 Then 
                        If DataGrid.SelectedRows.Count > 1 Then
                            ' Properties edits one feature, so the item is hidden when several
                            ' rows are selected.
                            Me.ctxRowMenuProperties.Visible = False
                        Else
                            ctxRowMenuProperties.Visible = True
                        End If
                        ' The Y offset adds the heights of the visible rows from the first
                        ' displayed row down to the clicked one. Example: first displayed row 10,
                        ' clicked row 12, heights 22 and 22, click at Y=5 gives p.Y = 5+22+22 =
                        ' 49.
                        Dim p As Point = New Point(DataGrid.RowHeadersWidth + e.X, e.Y)
                        Dim firstDisplayedRow As Integer = DataGrid.FirstDisplayedScrollingRowIndex
                        Dim iCounter As Integer
                        For iCounter = firstDisplayedRow To e.RowIndex - 1
                            If DataGrid.Rows(iCounter).Visible Then
                                p.Y = p.Y + DataGrid.Rows(iCounter).Height
                            End If
                        Next iCounter
                        ctxRowMenu.Show(DataGrid, p)
                    End If
                End If
            ElseIf sWhatToShow=1 Then
                ' In structure mode the structure menu opens only for a single selected row,
                ' because every structure action works on one column.
                If e.Button = Windows.Forms.MouseButtons.Right AndAlso DataGrid.SelectedRows.Count = 1 Then
                    Dim p As Point = New Point(DataGrid.RowHeadersWidth + e.X, e.Y)
                    Dim firstDisplayedRow As Integer = DataGrid.FirstDisplayedScrollingRowIndex
                    Dim iCounter As Integer
                    For iCounter = firstDisplayedRow To e.RowIndex - 1
                        If DataGrid.Rows(iCounter).Visible Then
                            p.Y = p.Y + DataGrid.Rows(iCounter).Height
                        End If
                    Next iCounter
                    ctxStructureColumnMenu.Show(DataGrid, p)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:DataGrid_RowHeaderMouseClick",ex,"","unEd") 'CHYBA v rutine [DataGrid_RowHeaderMouseClick]:
        End Try
    End Sub 'DataGrid_RowHeaderMouseClick

    ''' <summary>
    ''' Chooses the BindingSource filter in FillGridByTableData: True also requires SELECTED=True.
    ''' It is set by the menu item and by ShowSelectedOnly.
    ''' </summary>
    Private boolSelectedRecords As Boolean = false
    Private Sub miTableSelectedOnly_Click(ByVal sender As Object,ByVal e As EventArgs) Handles miTableSelectedOnly.click
        Try
            ' The flag follows the menu item's checked state, and the grid is rebound so the new
            ' filter takes effect.
            boolSelectedRecords = Me.miTableSelectedOnly.Checked
            Call FillGridByTableData()
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:miTableSelectedOnly_Click", ex, "", "unEd") 'CHYBA v rutine [miTableSelectedOnly_Click]:
        End Try
    End Sub 'miTableSelectedOnly_Click

    Private Sub miTableDeleteSelected_Click(ByVal sender As Object,ByVal e As EventArgs) Handles miTableDeleteSelected.click
        Try
            ' The confirmation text is the localized run_function pattern filled with the menu
            ' item's own caption.
            If MessageBox.Show(String.Format(unEdlanguage.UpdateLanguageOfItem("message.run_function"), Me.miTableDeleteSelected.Text), unEdlanguage.UpdateLanguageOfItem("message.alert"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' Records are only flagged ENABLED=False. The refill then hides them through the
                ' ENABLED=True filter, and the MDI form is asked to redraw everything.
                DeleteTableRecords(True)
                FillGridByTableData()
                CType(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm).PublicRedrawAll(0, Nothing)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:miTableDeleteSelected_Click", ex, "", "unEd") 'CHYBA v rutine [miTableDeleteSelected_Click]:
        End Try
    End Sub 'miTableDeleteSelected_Click

    Private Sub miTableDeleteAll_Click(ByVal sender As Object,ByVal e As EventArgs) Handles miTableDeleteAll.click
        Try
            If MessageBox.Show(String.Format(unEdlanguage.UpdateLanguageOfItem("message.run_function"), Me.miTableDeleteAll.Text), unEdlanguage.UpdateLanguageOfItem("message.alert"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' False takes every row now in the grid, which is only the filtered view. With
                ' Selected only checked, just the shown selected records are disabled.
                DeleteTableRecords(False)
                Call FillGridByTableData()
                CType(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm).PublicRedrawAll(0, Nothing)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:miTableDeleteAll_Click", ex, "", "unEd") 'CHYBA v rutine [miTableDeleteAll_Click]:
        End Try
    End Sub 'miTableDeleteAll_Click

    Private Sub miTableInsertNew_Click(ByVal sender As Object,ByVal e As EventArgs) Handles miTableInsertNew.click
        Try
            ' Inserting works only for non-spatial tables. The refill rebinds the grid so the new
            ' row appears.
            InsertTableRecord()
            FillGridByTableData()
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:miTableInsertNew_Click", ex, "", "unEd") 'CHYBA v rutine [miTableInsertNew_Click]:
        End Try
    End Sub 'miTableInsertNew_Click

    Private Sub miStructureNewColumn_Click(ByVal sender As Object,ByVal e As EventArgs) Handles miStructureNewColumn.click
        Try
            ' The name is "C" plus the current grid row count, hidden system rows included.
            ' Example: 7 rows gives "C7".
            Dim newColumnName As String = "C" & Me.DataGrid.Rows.Count.ToString
            ' A new row gets name, Int32 type and length -1. Its decimals and caption cells stay
            ' empty, so SaveStructure uses the name as the caption.
            Me.DataGrid.Rows.Add(newColumnName, "System.Int32", -1)
            ' Saving at once adds the column to the DataTable and refills the grid, which turns
            ' the new row gray and read-only.
            SaveStructure()
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:miStructureNewColumn_Click", ex, "", "unEd") 'CHYBA v rutine [miStructureNewColumn_Click]:
        End Try
    End Sub 'miStructureNewColumn_Click

    Private Sub miStructureNewColumnXML_Click(ByVal sender As Object,ByVal e As EventArgs) Handles miStructureNewColumnXML.click
        Try
            Dim structFilePathList As List(Of String) = Nothing
            structFilePathList = ShowOpenFileDialogue(CallType.GetStructureFile, unEdLanguage.UpdateLanguageOfItem("dialogue.open_structure_files"), False, True, "")
            ' Only a dialog result of exactly one file is loaded.
            If structFilePathList IsNot Nothing AndAlso structFilePathList.Count = 1 Then
                Dim structDefinition As New List(Of DataColumn)
                LoadStructureDefinitionFile(structFilePathList.Item(0), structDefinition)
                If structDefinition.Count > 0 Then
                    Dim i As Integer
                    For i=0 To structDefinition.Count - 1
                        With structDefinition.Item(i)
                            ' Columns whose names already exist in the table are skipped. Each
                            ' other definition becomes a grid row of name, type name, max length,
                            ' decimals and caption, in the order the grid reads them.
                            If Not objTables(Me.mTableName).DataTable.Columns.Contains(.ColumnName) Then Me.DataGrid.Rows.Add(.ColumnName, .DataType.ToString, .MaxLength, .ExtendedProperties("decimals"), .Caption)
                        End With
                    Next i
                End If
            End If
            ' Runs even when the dialog was cancelled; the grid is unchanged then, so the table is
            ' rebuilt to what it already has.
            SaveStructure()
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:miStructureNewColumnXML_Click", ex, "", "unEd") 'CHYBA v rutine [miStructureNewColumnXML_Click]:
        End Try
    End Sub 'miStructureNewColumnXML_Click

    Private Sub miStructureSave_Click(ByVal sender As Object,ByVal e As EventArgs) Handles miStructureSave.click
        Dim tempFilePath As String = ShowSaveFileDialogue(CallType.SetStructureFileSave, unEdLanguage.UpdateLanguageOfItem("dialogue.save_file"))
        ' An existing file at the chosen path is first sent to the recycle bin, so the definition
        ' is written to a new file.
        If My.Computer.FileSystem.FileExists(tempFilePath) Then
            FileIO.FileSystem.DeleteFile(tempFilePath, FileIO.UIOption.OnlyErrorDialogs,FileIO.RecycleOption.SendToRecycleBin)
        End If
        SaveStructureDefinitionFile(tempFilePath, objTables(Me.mTableName).DataTable.Columns)
    End Sub 'miStructureSave_Click

    Private Sub mnuTransfer_Click(ByVal sender As Object,ByVal e As EventArgs) Handles mnuTransfer.click
        Try
            ' Asks the MDI form to show the sheet form and hands it this grid and the table name
            ' to copy from.
            Call CType(CType(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm).ShowFreeDockedForm("unEdFrmSheet"), unEdFrmSheet).FillGridByGrid(Me.DataGrid, Me.mTableName)
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:mnuTransfer_Click", ex, "", "unEd") 'CHYBA v rutine [mnuTransfer_Click]:
        End Try
    End Sub 'mnuTransfer_Click

    Private Sub ctxColumnMenuSelect_Click(ByVal sender As Object,ByVal e As EventArgs) Handles ctxColumnMenuSelect.click
        Try
            ' The current cell goes to row 0 of the chosen column before every cell in that column
            ' is selected. With no rows the indexer throws and the error is logged.
            DataGrid.ClearSelection()
            DataGrid.CurrentCell = DataGrid.Item(IndexOfSelectedColumn, 0)
            Dim i As Integer
            For i = 0 To DataGrid.Rows.Count - 1
                DataGrid.Item(IndexOfSelectedColumn, i).Selected = True
            Next i
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:ctxColumnMenuSelect_Click", ex, "", "unEd") 'CHYBA v rutine [ctxColumnMenuSelect_Click]:
        End Try
    End Sub 'ctxColumnMenuSelect_Click

    ''' <summary>
    ''' Shows max, min, count, average and sum of the selected cells, but only when every one of
    ''' them lies in the right-clicked column.
    ''' </summary>
    Private Sub ctxColumnMenuAggregation_Click(ByVal sender As Object,ByVal e As EventArgs) Handles ctxColumnMenuAggregation.click
        Try
            If Me.DataGrid.SelectedCells.Count > 0 Then
                Cursor = Cursors.WaitCursor
                Dim isSingleColumn As Boolean = False
                Dim i As Integer
                ' The scan stops at the first cell outside the column. Example: 4 cells all in the
                ' column leave i = 4 = Count; a stray cell at position 1 leaves i = 1 and the
                ' warning is shown.
                For i = 0 To DataGrid.SelectedCells.Count - 1
                    If Me.DataGrid.SelectedCells.Item(i).ColumnIndex <> IndexOfSelectedColumn Then 
                        Exit For
                    End If
                Next i
                Cursor = Cursors.Default
                isSingleColumn = i = DataGrid.SelectedCells.Count
                If isSingleColumn = False Then
                    MessageBox.Show(unEdLanguage.UpdateLanguageOfItem("unEdFrmTableEdit.not_all_data_are_part_of_column"), unEdLanguage.UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    ' Each selected cell's Value is converted with CDbl, so the list has one
                    ' number per selected cell in SelectedCells order.
                    Dim myDataList As List(Of Double) = Me.DataGrid.SelectedCells.Cast(Of Object).ToList().ConvertAll(Of Double)(Function(d) CDbl(CType(d, DataGridViewCell).Value))
                    Dim myResultList As New List(Of Object)
                    ' The order max, min, count, average, sum must match the order of the label
                    ' keys in Items, because the two lists are paired by position.
                    myResultList.Add(myDataList.Max)
                    myResultList.Add(myDataList.Min)
                    myResultList.Add(myDataList.Count)
                    myResultList.Add(myDataList.Average)
                    myResultList.Add(myDataList.Sum)
                    Dim Items() As Object = {unEdLanguage.UpdateLanguageOfItem("unEdFrmTableEdit.stat_max"), unEdLanguage.UpdateLanguageOfItem("unEdFrmTableEdit.stat_min"), unEdLanguage.UpdateLanguageOfItem("unEdFrmTableEdit.stat_num"), unEdLanguage.UpdateLanguageOfItem("unEdFrmTableEdit.stat_avrg"), unEdLanguage.UpdateLanguageOfItem("unEdFrmTableEdit.stat_sum")}
                    ' A new property grid form shows the labels and values as a modal dialog.
                    Dim myFrmGridEdit As New unEdFrmGridEdit
                    With myFrmGridEdit
                        Call .FillPropertyGrid(VariousPropertiesFromDataTable,Items.ToList(),myResultList)
                        .Text = unEdLanguage.UpdateLanguageOfItem("unEdFrmTableEdit.basic_statistic_of_data")
                        .ShowDialog()
                    End With
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:ctxColumnMenuAggregation_Click",ex,"","unEd") 'CHYBA v rutine [ctxColumnMenuAggregation_Click]:
        End Try
    End Sub 'ctxColumnMenuAggregation_Click

    Private Sub ctxColumnMenuFieldCalculator_Click(ByVal sender As Object,ByVal e As EventArgs) Handles ctxColumnMenuFieldCalculator.click
        Try
            Dim FrmFieldCalculator As New unEdFrmFieldCalculator
            ' The calculator opens only when it prepared itself and offers both this table and the
            ' clicked column. It then starts with Selected only checked. On every other path the
            ' form is disposed unshown.
            If FrmFieldCalculator.SetAndPrepareDialogForDisplaying(false) = True Then
                If FrmFieldCalculator.cmbDestTable.Items.Contains(Me.mTableName) Then
                    FrmFieldCalculator.cmbDestTable.SelectedIndex = FrmFieldCalculator.cmbDestTable.Items.IndexOf(Me.mTableName)
                    ' DataPropertyName is the DataTable column name, which the calculator's combo
                    ' lists.
                    Dim strSelectedColumn As String = Me.DataGrid.Columns(IndexOfSelectedColumn).DataPropertyName
                    If FrmFieldCalculator.cmbDestColumn.Items.Contains(strSelectedColumn) Then
                        FrmFieldCalculator.cmbDestColumn.SelectedIndex = FrmFieldCalculator.cmbDestColumn.Items.IndexOf(strSelectedColumn)
                        FrmFieldCalculator.chkSelectedOnly.Checked = True
                        Call FrmFieldCalculator.ShowDialog()
                    Else
                        Call FrmFieldCalculator.Dispose()
                    End If
                Else
                    Call FrmFieldCalculator.Dispose()
                End If
            Else
                Call FrmFieldCalculator.Dispose()
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:ctxColumnMenuFieldCalculator_Click",ex,"","unEd") 'CHYBA v rutine [ctxColumnMenuFieldCalculator_Click]:
        End Try
    End Sub 'ctxColumnMenuFieldCalculator_Click

    Private Sub ctxColumnMenuQueryAttribute_Click(ByVal sender As Object,ByVal e As EventArgs) Handles ctxColumnMenuQueryAttribute.click
        Try
            ' Opens only when some table is loaded, with this table and the clicked column already
            ' chosen.
            If objTables.Count > 0 Then
                Dim strSelectedColumn As String = Me.DataGrid.Columns(IndexOfSelectedColumn).DataPropertyName
                Dim FrmQueryAttrib As New unEdFrmQueryAttrib
                Call FrmQueryAttrib.PreSelectTableAndAttribute(Me.mTableName, strSelectedColumn)
                Call FrmQueryAttrib.ShowDialog()
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:ctxColumnMenuQueryAttribute_Click", ex, "", "unEd") 'CHYBA v rutine [ctxColumnMenuQueryAttribute_Click]:
        End Try
    End Sub 'ctxColumnMenuQueryAttribute_Click

    Private Sub ctxRowMenuSelect_Click(ByVal sender As Object,ByVal e As EventArgs) Handles ctxRowMenuSelect.click
        Try
            If Me.DataGrid.SelectedRows.Count > 0 Then
                ' All selected IDs are collected into an array before any flag is set, so the list
                ' is fixed before the bound table changes.
                Dim LastRecordIndex As Integer = DataGrid.SelectedRows.Count - 1
                Dim SelectedIDs(0 To LastRecordIndex) As String
                ' Non-spatial rows are identified by OBJECTID, all other feature types by UNEDID.
                Dim RowIdColumn As String = "OBJECTID"
                If objTables(Me.mTableName).FeatureType <> enumFeatureType.ftNonSpatial Then
                    RowIdColumn = "UNEDID"
                End If
                Dim iCounter As Integer
                For iCounter = 0 To LastRecordIndex
                    Dim rowData As DataRowView = DataGrid.SelectedRows(iCounter).DataBoundItem
                    SelectedIDs(iCounter) = rowData.Row.Item(RowIdColumn).ToString
                Next iCounter
                For iCounter = 0 To LastRecordIndex
                    If objTables(Me.mTableName).FeatureType = enumFeatureType.ftNonSpatial Then
                        ' The ID is put into the filter unquoted, so selected OBJECTIDs 3 and 8
                        ' give "OBJECTID=3" and "OBJECTID=8". The first matching row gets SELECTED
                        ' = True.
                        objTables(Me.mTableName).DataTable.Select(String.Format("{0}={1}", _
                                                                                 RowIdColumn,SelectedIDs(iCounter)))(0)("SELECTED") = True
                    Else
                        ' Spatial rows are marked through their feature object, looked up by the
                        ' UNEDID string.
                        objTables(Me.mTableName).Feature(SelectedIDs(iCounter)).Selected = True 'Selection 
                    End If
                Next iCounter
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:ctxRowMenuSelect_Click", ex, "", "unEd") 'CHYBA v rutine [ctxRowMenuSelect_Click]:
        End Try
    End Sub 'ctxRowMenuSelect_Click

    Private Sub ctxRowMenuProperties_Click(ByVal sender As Object,ByVal e As EventArgs) Handles ctxRowMenuProperties.click
        Try
            ' Only a single selected row of a spatial table is sent to the properties editor.
            If DataGrid.SelectedRows.Count = 1 AndAlso objTables(Me.mTableName).FeatureType <> enumFeatureType.ftNonSpatial Then
                Dim selectedFeatureID As String = CType(DataGrid.SelectedRows(0).DataBoundItem,DataRowView).Row.Item("UNEDID").ToString
                unEdProperiesEditor.TableName = Me.mTableName
                ' The editor receives the feature's Index, found through its UNEDID, and is then
                ' filled from it.
                unEdProperiesEditor.FeatureIndex = objTables(Me.mTableName).Feature(selectedFeatureID).Index
                Call unEdProperiesEditor.FillPropertyGrid
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:ctxRowMenuProperties_Click", ex, "", "unEd") 'CHYBA v rutine [ctxRowMenuProperties_Click]:
        End Try
    End Sub 'ctxRowMenuProperties_Click

    Private Sub ctxStructureDeleteColumn_Click(ByVal sender As Object,ByVal e As EventArgs) Handles ctxStructureDeleteColumn.click
        Try
            If Me.DataGrid.SelectedRows.Count = 1 Then
                If MessageBox.Show(String.Format(unEdlanguage.UpdateLanguageOfItem("message.run_function"), Me.ctxStructureDeleteColumn.Text), unEdlanguage.UpdateLanguageOfItem("message.alert"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    ' The field name is read from cell 0 of the selected structure row.
                    Dim tableFieldName As String = Me.DataGrid(0, Me.DataGrid.SelectedRows(0).Index).Value.ToString
                    Dim allowedChange As Boolean = True
                    Dim i As Integer
                    ' A name found in unEdSystemColumns is never removed from the grid, so the
                    ' system columns survive.
                    For i = 0 To unEdSystemColumns.Length - 1
                        If string.Equals(tableFieldName, unEdSystemColumns(i)) then  ' System columns from unEdDeclare
                            allowedChange = False
                            Exit For 'dont delete dataTable system columns
                        End If
                    Next i
                    If allowedChange = True Then
                        ' Only the grid row is removed here. Step 1 of SaveStructure then drops
                        ' the DataTable column, because its name is no longer in the grid.
                        Me.DataGrid.Rows.RemoveAt(Me.DataGrid.SelectedRows(0).Index)
                    End If
                End If
            End If
            ' SaveStructure runs even when the delete was declined or refused; the table is then
            ' rebuilt to its current shape.
            SaveStructure()
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:ctxStructureDeleteColumn_Click", ex, "", "unEd") 'CHYBA v rutine [ctxStructureDeleteColumn_Click]:
        End Try
    End Sub 'ctxStructureDeleteColumn_Click

    ''' <summary>
    ''' Swaps every cell value with the row above, moves the selection with it, and lets
    ''' SaveStructure reorder the DataTable. It moves only when the row is below the first visible
    ''' row, so it never changes places with a hidden system column.
    ''' </summary>
    Private Sub ctxStructureMoveUp_Click(ByVal sender As Object,ByVal e As EventArgs) Handles ctxStructureMoveUp.click
        Try
            ' Example: hidden system rows 0 to 2 make row 3 the first visible one. Selected row 5
            ' swaps with row 4, while selected row 3 stays.
            If Me.DataGrid.SelectedRows.Count = 1 AndAlso Me.DataGrid.SelectedRows(0).Index > DataGrid.Rows.GetFirstRow(DataGridViewElementStates.Visible) Then
                Dim selectedRowIndex As Integer = Me.DataGrid.SelectedRows(0).Index
                Dim columnIndex As Integer
                Dim tempData As Object
                For columnIndex = 0 To Me.DataGrid.Columns.Count - 1
                    ' Each cell is swapped through tempData, column by column, so the two rows
                    ' exchange all five values.
                    tempData = Me.DataGrid.Item(columnIndex, selectedRowIndex-1).Value
                    Me.DataGrid.Item(columnIndex, selectedRowIndex-1).Value = Me.DataGrid.Item(columnIndex, selectedRowIndex).Value
                    Me.DataGrid.Item(columnIndex, selectedRowIndex).Value = tempData
                Next columnIndex
                ' The selection moves with the data, so repeated clicks keep moving the same
                ' field.
                Me.DataGrid.Rows.Item(selectedRowIndex).Selected = False
                Me.DataGrid.Rows.Item(selectedRowIndex-1).Selected = True
            End If
            ' Saving turns the new grid order into DataTable column ordinals through SetOrdinal.
            SaveStructure()
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:ctxStructureMoveUp_Click", ex, "", "unEd") 'CHYBA v rutine [ctxStructureMoveUp_Click]:
        End Try
    End Sub 'ctxStructureMoveUp_Click

    Private Sub ctxStructureMoveDown_Click(ByVal sender As Object,ByVal e As EventArgs) Handles ctxStructureMoveDown.click
        Try
            ' Only rows with index below RowCount-2 may move. Example: with 6 rows, rows 0 to 3
            ' can move down but row 4 cannot reach row 5.
            If Me.DataGrid.SelectedRows.Count = 1 AndAlso Me.DataGrid.SelectedRows(0).Index < (DataGrid.RowCount - 2) Then
                Dim selectedRowIndex As Integer = Me.DataGrid.SelectedRows(0).Index
                Dim tempData As Object
                Dim columnIndex As Integer
                ' The move is skipped when the row below is hidden, so a field never swaps with a
                ' system column.
                If Me.DataGrid.Rows.Item(selectedRowIndex+1).Visible Then
                    For columnIndex = 0 To Me.DataGrid.Columns.Count - 1
                        tempData = Me.DataGrid.Item(columnIndex, selectedRowIndex+1).Value
                        Me.DataGrid.Item(columnIndex, selectedRowIndex+1).Value = Me.DataGrid.Item(columnIndex, selectedRowIndex).Value
                        Me.DataGrid.Item(columnIndex, selectedRowIndex).Value = tempData
                    Next columnIndex
                    Me.DataGrid.Rows.Item(selectedRowIndex).Selected = False
                    Me.DataGrid.Rows.Item(selectedRowIndex+1).Selected = True
                End If
            End If
            SaveStructure()
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:ctxStructureMoveDown_Click", ex, "", "unEd") 'CHYBA v rutine [ctxStructureMoveDown_Click]:
        End Try
    End Sub 'ctxStructureMoveDown_Click

    ''' <summary>
    ''' Names of original columns the user chose not to keep. FillGridByTableStructure leaves them
    ''' out of the grid, so the next SaveStructure removes them from the DataTable. The list is
    ''' created anew each time structure mode is prepared.
    ''' </summary>
    Private lstOfFieldsToDelete As List(Of String)
    Private Sub ctxStructureChangeSelected_Click(ByVal sender As Object,ByVal e As EventArgs) Handles ctxStructureChangeSelected.click
        Try
            If Me.DataGrid.SelectedRows.Count = 1 Then
                Dim FrmStructureEdit As New unEdFrmColumnStructure
                FrmStructureEdit.TableName = Me.mTableName
                ' The column structure dialog gets this table and the name from cell 0 of the
                ' selected row.
                FrmStructureEdit.FieldName = Me.DataGrid(0, Me.DataGrid.SelectedRows(0).Index).Value.ToString
                If FrmStructureEdit.PrepareDialogForDisplaying = True Then
                    Call FrmStructureEdit.ShowDialog()
                    ' Answering No adds the dialog's OldFieldName to the deletion list. Answering
                    ' Yes keeps the original column next to the changed one.
                    If MessageBox.Show(unEdlanguage.UpdateLanguageOfItem("unEdFrmTableEdit.keep_copy_of_original_column"), "POZOR", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                        lstOfFieldsToDelete.Add(FrmStructureEdit.OldFieldName)
                    End If
                    ' Refilling before the save leaves out the listed names, so SaveStructure sees
                    ' them as removed.
                    Call FillGridByTableStructure()
                End If
                Call FrmStructureEdit.Dispose()
            End If
            SaveStructure()
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:ctxStructureChangeSelected_Click", ex, "", "unEd") 'CHYBA v rutine [ctxStructureChangeSelected_Click]:
        End Try
    End Sub 'ctxStructureChangeSelected_Click
#End Region 'Events

    ''' <summary>
    ''' Sets up the menus, help topic and grid for the current mode. The wait cursor is restored
    ''' after the Try block, so it also resets when the fill fails.
    ''' </summary>
    Private Sub PrepareDialogForDisplaying()
        Me.Cursor = Cursors.WaitCursor
        Try
            Select Case Me.sWhatToShow
                Case 0 'Table data -> mTableName
                    Me.mnuTable.Visible = True
                    Me.mnuStructureColumn.Visible = False
                    ' Inserting is enabled only for non-spatial tables. When the table is not
                    ' found, the item keeps its previous Enabled state.
                    If mTableName.Length > 0 AndAlso objTables.Count > 0 AndAlso objTables.ContainsKey(mTableName) Then
                        If objTables(mTableName).FeatureType = enumFeatureType.ftNonSpatial Then
                            Me.miTableInsertNew.Enabled = True
                        Else
                            Me.miTableInsertNew.Enabled = False
                        End If
                    End If
                    ' Data mode uses the help topic Name & "_A.htm" and structure mode uses Name &
                    ' "_B.htm".
                    hlp.SetHelpKeyword(Me, Me.Name & "_A.htm")
                    Call FillGridByTableData()

                Case 1  'Table structure _> mTableName
                    Me.mnuTable.Visible = False
                    ' The structure menu is visible only while bEditMode is on, so outside edit
                    ' mode the structure is read-only here.
                    Me.mnuStructureColumn.Visible = bEditMode
                    ' A new list per structure session drops any names marked for deletion in an
                    ' earlier session.
                    lstOfFieldsToDelete = New List(Of String)
                    hlp.SetHelpKeyword(Me, Me.Name & "_B.htm")
                    Call FillGridByTableStructure()

            End Select
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:PrepareDialogForDisplaying",ex,"","unEd") 'CHYBA v rutine [PrepareDialogForDisplaying]:
        End Try
        Me.Cursor = Cursors.Default
    End Sub 'PrepareDialogForDisplaying

    ''' <summary>
    ''' Rebinds the grid to the table's DataTable through a filtered BindingSource and builds one
    ''' typed column per DataColumn. It then hides the binary columns and the SELECTED and ENABLED
    ''' flag columns.
    ''' </summary>
    Private Sub FillGridByTableData()
        Try
            With Me.DataGrid
                ' RowCount cannot be set on a data-bound DataGridView, so the old source is
                ' detached before the columns and rows are cleared.
                .DataSource = Nothing
                .ColumnCount=0
                .RowCount=0
                If mTableName.Length > 0 AndAlso objTables.Count > 0 AndAlso objTables.ContainsKey(mTableName) Then
                    With objTables(mTableName)
                        ' The window title is the localized pattern filled with the table's
                        ' Description and Name.
                        Me.Text = string.Format(unEdLanguage.UpdateLanguageOfItem("unEdFrmTableEdit.text_by_table_data"), .Description, .Name)
                        If Not .DataTable Is Nothing AndAlso .DataTable.Columns.Count > 0 Then
                            Dim bsDataSource As New BindingSource
                            bsDataSource.DataSource = .DataTable
                            If boolSelectedRecords = True Then
                                ' Records flagged ENABLED=False are hidden. With Selected only on,
                                ' a row must also have SELECTED=True, so the grid rows are always
                                ' a subset of the table rows.
                                bsDataSource.Filter = "SELECTED=True and ENABLED=True"
                            Else
                                bsDataSource.Filter = "ENABLED=True"
                            End If
                            ' The grid is bound first and the columns are added after it. With
                            ' AutoGenerateColumns off, each added column binds through its
                            ' DataPropertyName.
                            Me.DataGrid.DataSource = bsDataSource
                            Dim iCounter As Integer
                            For iCounter = 0 To .DataTable.Columns.Count - 1
                                Dim dgColumn As DataGridViewColumn = CreateColumnOfAppropriateType(.DataTable.Columns(iCounter))
                                Me.DataGrid.Columns.Add(dgColumn)
                            Next iCounter
                            Me.DataGrid.ColumnHeadersVisible = True
                            Me.DataGrid.RowHeadersVisible = True
                            For iCounter = 0 To Me.DataGrid.ColumnCount-1
                                ' Byte[] columns are hidden because they have no text form in a
                                ' cell.
                                If String.Equals(Me.DataGrid.Columns(iCounter).ValueType.FullName, "System.Byte[]") Then
                                    Me.DataGrid.Columns(iCounter).Visible = false
                                End If
                                If String.Equals(Me.DataGrid.Columns(iCounter).Name,"SELECTED") Then
                                    Me.DataGrid.Columns(iCounter).Visible = false
                                End If
                                If String.Equals(Me.DataGrid.Columns(iCounter).Name,"ENABLED") Then
                                    Me.DataGrid.Columns(iCounter).Visible = false
                                End If
                            Next iCounter
                        End If
                    End With
                End If
            End With
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:FillGridByTableData", ex, "", "unEd") 'CHYBA v rutine [FillGridByTableData]:
        End Try
    End Sub 'FillGridByTableData

    ''' <summary>
    ''' Builds a grid column for one DataColumn. A relation whose source is this table and column
    ''' gives a combo box filled from the related table: it stores rel_column and shows show_column.
    ''' Otherwise the cell type follows the data type.
    ''' </summary>
    Private Function CreateColumnOfAppropriateType(ByRef dc As DataColumn) As DataGridViewColumn
        Dim newColumn As DataGridViewColumn = Nothing
        Try
            Dim isLookUpTable As Boolean = False

            If objDataRelations.Count > 0 Then
                Dim iCounter As Integer
                ' Every relation is checked and none stops the loop, so when several relations
                ' match the same column, the last one sets the combo.
                For iCounter = 0 To objDataRelations.Count - 1
                    If string.Equals(objDataRelations(iCounter).src_table ,mTableName ) AndAlso _
                       string.Equals(objDataRelations(iCounter).src_column ,dc.ColumnName )Then
                        isLookUpTable = True
                        Dim relDataTable As DataTable = objTables(objDataRelations(iCounter).rel_table).DataTable
                        newColumn = New DataGridViewComboBoxColumn With _
                            {
                                .FlatStyle = Windows.Forms.FlatStyle.Flat, _
                                .DataSource = relDataTable, _
                                .ValueMember = objDataRelations(iCounter).rel_column, _
                                .DisplayMember = objDataRelations(iCounter).show_column
                            }
                    End If
                Next iCounter
            End If
            If Not isLookUpTable Then
                Select Case Type.GetTypeCode(dc.DataType)
                    Case TypeCode.Boolean
                        newColumn = new DataGridViewCheckBoxColumn()

                    ' Float and decimal columns use the "N" format with the column's decimals,
                    ' e.g. decimals 2 gives "N2". With no decimals the format is plain "N", which
                    ' uses the culture's default digits.
                    Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                        newColumn = new DataGridViewTextBoxColumn()
                        newColumn.DefaultCellStyle.Format="N" & dc.ExtendedProperties("decimals")
                    Case Else
                        newColumn = new DataGridViewTextBoxColumn()
                End Select
            End If
            ' Name and DataPropertyName both equal the DataTable column name. Other handlers read
            ' DataPropertyName back to learn which field a column shows.
            newColumn.ValueType = dc.DataType
            newColumn.SortMode = DataGridViewColumnSortMode.NotSortable
            newColumn.DataPropertyName = dc.ColumnName
            newColumn.Name = dc.ColumnName
            ' An empty caption falls back to the column name for the header.
            If dc.Caption.Length > 0 Then
                newColumn.HeaderText = dc.Caption
            Else
                newColumn.HeaderText = dc.ColumnName
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:CreateColumnOfAppropriateType", ex, "", "unEd") 'CHYBA v rutine [CreateColumnOfAppropriateType]:
        End Try
        CreateColumnOfAppropriateType = newColumn
    End Function

    ''' <summary>
    ''' Lists the table's columns as unbound grid rows: name, type, length, decimals and caption, in
    ''' that cell order. Listed rows are gray and read-only, names in the deletion list are left out
    ''' and system columns are hidden.
    ''' </summary>
    Private Sub FillGridByTableStructure()
        Try
            With Me.DataGrid
                .ColumnCount = 0
                .RowCount = 0
                If Me.mTableName.Length > 0 AndAlso objTables.Count > 0 AndAlso objTables.ContainsKey(Me.mTableName) Then
                    With objTables(mTableName)
                        Me.Text = string.Format(unEdLanguage.UpdateLanguageOfItem("unEdFrmTableEdit.text_by_table_structure"), .Description, .Name)
                        If .DataTable.Columns.Count > 0 Then
                            Me.DataGrid.ColumnHeadersVisible = True
                            Me.DataGrid.RowHeadersVisible = True
                            Dim dgTextColumn As New DataGridViewTextBoxColumn
                            dgTextColumn.ValueType = system.Type.GetType("System.String")
                            dgTextColumn.DataPropertyName = "name"
                            dgTextColumn.Name = "name"
                            dgTextColumn.HeaderText = unEdLanguage.UpdateLanguageOfItem("unEdFrmTableEdit.header_name")
                            dgTextColumn.SortMode = DataGridViewColumnSortMode.NotSortable
                            Me.DataGrid.Columns.Add(dgTextColumn)

                            Dim dgComboColumn As New DataGridViewComboBoxColumn
                            dgComboColumn.FlatStyle=FlatStyle.Flat
                            ' The type combo offers only these ten type names. Each is a core type
                            ' name that Type.GetType resolves in SaveStructure.
                            Dim typeNames() As String = {"System.String", "System.Int64", "System.Int32", "System.Int16", "System.Single", _
                                      "System.Double", "System.Byte", "System.Byte[]", "System.DateTime", "System.Boolean"}
                            dgComboColumn.DataSource =typeNames
                            dgComboColumn.DataPropertyName = "type"
                            dgComboColumn.Name = "type"
                            dgComboColumn.HeaderText = unEdLanguage.UpdateLanguageOfItem("unEdFrmTableEdit.header_type")
                            dgComboColumn.SortMode = DataGridViewColumnSortMode.NotSortable
                            Me.DataGrid.Columns.Add(dgComboColumn)

                            Dim dgIntColumn As New DataGridViewTextBoxColumn
                            dgIntColumn.ValueType = system.Type.GetType("System.Int32")
                            dgIntColumn.DataPropertyName = "length"
                            dgIntColumn.Name = "length"
                            dgIntColumn.HeaderText = unEdLanguage.UpdateLanguageOfItem("unEdFrmTableEdit.header_length")
                            dgIntColumn.SortMode = DataGridViewColumnSortMode.NotSortable
                            Me.DataGrid.Columns.Add(dgIntColumn)

                            Dim dgIntColumn2 As New DataGridViewTextBoxColumn
                            dgIntColumn2.ValueType = system.Type.GetType("System.Int32")
                            dgIntColumn2.DataPropertyName = "decimals"
                            dgIntColumn2.Name = "decimals"
                            dgIntColumn2.HeaderText = unEdLanguage.UpdateLanguageOfItem("unEdFrmTableEdit.header_decimals")
                            dgIntColumn2.SortMode = DataGridViewColumnSortMode.NotSortable
                            Me.DataGrid.Columns.Add(dgIntColumn2)

                            Dim dgTextColumn2 As New DataGridViewTextBoxColumn
                            dgTextColumn2.ValueType = system.Type.GetType("System.String")
                            dgTextColumn2.DataPropertyName = "caption"
                            dgTextColumn2.Name = "caption"
                            dgTextColumn2.HeaderText = unEdLanguage.UpdateLanguageOfItem("unEdFrmTableEdit.header_caption")
                            dgTextColumn2.SortMode = DataGridViewColumnSortMode.NotSortable
                            Me.DataGrid.Columns.Add(dgTextColumn2)

                            ' RowCount starts at the full column count and is cut to the rows
                            ' actually written. Example: 8 columns with 1 in the deletion list
                            ' gives 7 rows.
                            Me.DataGrid.RowCount = .DataTable.Columns.Count
                            Dim iCounter As Integer
                            Dim iCounter2 As Integer
                            iCounter2 = 0
                            For iCounter = 0 To .DataTable.Columns.Count - 1
                                If Not lstOfFieldsToDelete.Contains(.DataTable.Columns(iCounter).ColumnName) Then
                                    ' Cells 0 to 4 must keep the order SaveStructure reads: name,
                                    ' type, length, decimals, caption.
                                    Me.DataGrid(0,iCounter2).Value = .DataTable.Columns(iCounter).ColumnName  'name
                                    Me.DataGrid(1,iCounter2).Value = .DataTable.Columns(iCounter).DataType.ToString  'type
                                    Me.DataGrid(2,iCounter2).Value = .DataTable.Columns(iCounter).MaxLength  'length
                                    Me.DataGrid(3,iCounter2).Value = .DataTable.Columns(iCounter).ExtendedProperties("decimals")  'num decimals
                                    Me.DataGrid(4,iCounter2).Value = .DataTable.Columns(iCounter).Caption
                                    Me.DataGrid.Rows(iCounter2).DefaultCellStyle.ForeColor = Color.Gray
                                    ' Every row that comes from the table is read-only. Changes go
                                    ' through the column structure dialog, and new rows are saved
                                    ' and refilled as read-only at once.
                                    Me.DataGrid.Rows(iCounter2).ReadOnly = True
                                    iCounter2 = iCounter2 + 1
                                End If
                            Next iCounter
                            Me.DataGrid.RowCount = iCounter2

                            ' Skrytí systémových polí
                            ' *********************************************************
                            For iCounter = 0 To iCounter2 - 1
                                ' System columns stay in the grid but hidden, so SaveStructure
                                ' still finds them and does not remove them.
                                If (unEdSystemColumns.Contains(Me.DataGrid(0, iCounter).Value.ToString)) Then
                                    Me.DataGrid.Rows(iCounter).Visible = False
                                End If

                            Next iCounter
                        End If
                    End With
                End If
            End With
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:FillGridByTableStructure", ex, "", "unEd") 'CHYBA v rutine [FillGridByTableStructure]:
        End Try
    End Sub 'FillGridByTableStructure

    ''' <summary>
    ''' Soft-deletes records by setting ENABLED to False. All keys are read from the grid first,
    ''' then applied. Nothing selected leaves LastRecordIndex at -1 and changes nothing.
    ''' </summary>
    Private Sub DeleteTableRecords(Optional ByVal SelectedOnly As Boolean = True)
        Try
            If mTableName.Length > 0 AndAlso objTables.Count > 0 AndAlso objTables.ContainsKey(mTableName) Then
                Dim PrimaryFieldValues() As String = Nothing
                ' As in ctxRowMenuSelect_Click, the key is OBJECTID for non-spatial tables and
                ' UNEDID otherwise.
                Dim PrimaryField As String = "OBJECTID"
                If objTables(mTableName).FeatureType <> enumFeatureType.ftNonSpatial Then
                    PrimaryField = "UNEDID"
                End If
                Dim LastRecordIndex As Integer = -1
                If SelectedOnly Then
                    If Me.DataGrid.SelectedRows.Count > 0 Then
                        LastRecordIndex = Me.DataGrid.SelectedRows.Count - 1
                        ReDim PrimaryFieldValues(0 To LastRecordIndex)
                        Dim iCounter As Integer
                        For iCounter = 0 To LastRecordIndex
                            Dim rowData As DataRowView = DataGrid.SelectedRows(iCounter).DataBoundItem
                            PrimaryFieldValues(iCounter) = rowData.Row.Item(PrimaryField).ToString
                        Next iCounter
                    End If
                Else
                    ' The full-table path takes every grid row, so only the rows the current
                    ' filter shows are disabled.
                    LastRecordIndex = Me.DataGrid.RowCount - 1
                    ReDim PrimaryFieldValues(0 To LastRecordIndex)
                    Dim iCounter As Integer
                    For iCounter = 0 To LastRecordIndex
                        Dim rowData As DataRowView = Me.DataGrid.Rows(iCounter).DataBoundItem
                        PrimaryFieldValues(iCounter) = rowData.Row.Item(PrimaryField).ToString
                    Next iCounter
                End If
                If LastRecordIndex > -1 Then
                    Dim iCounter As Integer
                    For iCounter = 0 To LastRecordIndex
                        If objTables(Me.mTableName).FeatureType = enumFeatureType.ftNonSpatial Then
                            ' The key goes unquoted into the filter, e.g. "OBJECTID=12", and only
                            ' the first match is disabled.
                            objTables(Me.mTableName).DataTable.Select(String.Format("{0}={1}", PrimaryField, PrimaryFieldValues(iCounter)))(0)("ENABLED") = False
                        Else
                            ' Spatial records are disabled through their feature object, looked up
                            ' by UNEDID.
                            objTables(Me.mTableName).Feature(PrimaryFieldValues(iCounter)).Enabled = False
                        End If
                    Next iCounter
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:DeleteTableRecords", ex, "", "unEd") 'CHYBA v rutine [DeleteTableRecords]:
        End Try
    End Sub 'DeleteTableRecords

    ''' <summary>
    ''' Adds one row to a non-spatial table, filling each column that may not stay null: columns
    ''' that forbid DBNull, and unique columns with no default. The new row is then flagged not
    ''' selected and enabled.
    ''' </summary>
    Private Sub InsertTableRecord()
        Try
            If mTableName.Length > 0 AndAlso objTables.Count > 0 AndAlso objTables.ContainsKey(mTableName) Then
                If objTables(Me.mTableName).FeatureType = enumFeatureType.ftNonSpatial Then
                    ' The DataTable is taken back from the grid's BindingSource, so the grid must
                    ' be bound in data mode.
                    Dim dtTable As DataTable = CType(Me.DataGrid.DataSource, BindingSource).DataSource
                    Dim row As DataRow = dtTable.NewRow()
                    Dim iCounter As Integer
                    For iCounter = 0 To dtTable.Columns.Count - 1
                        If Not dtTable.Columns(iCounter).AllowDBNull OrElse (dtTable.Columns(iCounter).Unique AndAlso _
                                                               dtTable.Columns(iCounter).DefaultValue Is DBNull.Value) Then
                            If dtTable.Columns(iCounter).DataType Is GetType(String) Then
                                ' A required string column gets its name, "_" and the current
                                ' local date and time, e.g. "NAME_" followed by the time text.
                                row(iCounter) = String.Concat(dtTable.Columns(iCounter).ColumnName, "_", DateTime.Now.ToString)
                            Else
                                ' Other required columns get the column maximum plus one. Example:
                                ' maximum 41 gives 42; an empty table gives DBNull, which becomes
                                ' 1 and then 2.
                                Dim newVal As Object = dtTable.Compute(String.Concat("Max(", dtTable.Columns(iCounter).ColumnName, ")"), "")
                                If newVal.GetType Is GetType(DBNull) Then
                                    newVal = 1
                                End If
                                row(iCounter) = Convert.ToInt32(newVal) + 1
                            End If
                        End If
                    Next
                    If dtTable.Columns.Contains("SELECTED") Then
                        row("SELECTED") = False
                    End If
                    If dtTable.Columns.Contains("ENABLED") Then
                        ' ENABLED=True lets the new row pass the grid filter, so the refill after
                        ' insert shows it.
                        row("ENABLED") = True
                    End If
                    dtTable.Rows.Add(row)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:InsertTableRecord", ex, "", "unEd") 'CHYBA v rutine [InsertTableRecord]:
        End Try
    End Sub 'InsertTableRecord

    ''' <summary>
    ''' Rebuilds the DataTable columns from the structure grid. Step 1 drops columns missing from
    ''' the grid. Step 2 applies type, length, decimals and caption, but only while the table has no
    ''' rows. Step 3 adds the grid rows the table lacks. Finally the grid order becomes the column
    ''' order and the grid is refilled.
    ''' </summary>
    Private Sub SaveStructure()
        Try
            ' Prvotní nastavení
            ' ******************************************
            With Me.DataGrid
                Dim CounterRows As Integer
                ' Výčet datových atributů
                Dim numRows As Integer = .Rows.Count - 1
                ' Hidden system rows are included. Names are trimmed and inner spaces become
                ' underscores, e.g. " my col " becomes "my_col". If the grid has no rows the list
                ' is empty and step 1 removes every DataTable column.
                Dim NewDataColumns(0 To numRows) As String
                For CounterRows = 0 To numRows
                    NewDataColumns(CounterRows) = .Item(0, CounterRows).Value.ToString.Trim
                    If NewDataColumns(CounterRows).Contains(" ") Then NewDataColumns(CounterRows) = NewDataColumns(CounterRows).Replace(" ", "_")
                Next CounterRows

                ' Load the datatable
                Dim dtStructure As DataTable = objTables(Me.mTableName).DataTable

                ' Step no.1: check if all columns exists in grid
                Dim numOfColumns As Integer = dtStructure.Columns.Count - 1
                Dim numOfGridRows As Integer = NewDataColumns.Length - 1
                ' A VB For loop reads its upper bound only once, so the explicit check against the
                ' updated numOfColumns ends the loop after removals. Example: columns A, B, C with
                ' grid A, C: B is removed at 1, Ix drops back to 0 and rises to 1 for C, then 2 >
                ' 1 exits.
                For Ix As Integer = 0 To numOfColumns
                    If Ix > numOfColumns Then
                        Exit For
                    End If
                    Dim colName As String = dtStructure.Columns(Ix).ColumnName
                    Dim notInGrid As Boolean = True
                    For Iy As Integer = 0 To numOfGridRows
                        If String.Equals(NewDataColumns(Iy), colName) Then
                            notInGrid = False
                            Exit For
                        End If
                    Next
                    If notInGrid Then
                        dtStructure.Columns.Remove(colName)
                        ' Removing a column shifts the later ones down, so the index steps back
                        ' and the same position is checked again.
                        Ix -= 1 ' decrement..
                        numOfColumns = dtStructure.Columns.Count - 1
                    End If
                Next

                ' Step no.2: in case of pair column in grid and column in table, check type and if changed, change again
                If dtStructure.Rows.Count < 1 Then
                    numOfColumns = dtStructure.Columns.Count - 1
                    numOfGridRows = NewDataColumns.Length - 1
                    For Ix As Integer = 0 To numOfColumns
                        Dim colName As String = dtStructure.Columns(Ix).ColumnName
                        For Iy As Integer = 0 To numOfGridRows
                            If String.Equals(NewDataColumns(Iy), colName) Then
                                ' The type comes from the combo text, e.g. "System.Int32", and the
                                ' column's type is changed only when it differs.
                                If Not (dtStructure.Columns(Ix).DataType Is System.Type.GetType(.Item(1, Iy).Value.ToString)) Then
                                    dtStructure.Columns(Ix).DataType = System.Type.GetType(.Item(1, Iy).Value.ToString)
                                End If
                                If System.Type.GetTypeCode(dtStructure.Columns(Ix).DataType) = System.TypeCode.String Then
                                    ' Length applies only to string columns; -1 means no limit on
                                    ' DataColumn.MaxLength.
                                    dtStructure.Columns(Ix).MaxLength = Convert.ToInt32(.Item(2, Iy).Value)
                                End If
                                If System.Type.GetTypeCode(dtStructure.Columns(Ix).DataType) = System.TypeCode.Single OrElse
                                    System.Type.GetTypeCode(dtStructure.Columns(Ix).DataType) = System.TypeCode.Double OrElse
                                    System.Type.GetTypeCode(dtStructure.Columns(Ix).DataType) = System.TypeCode.Decimal Then
                                    ' Decimals are kept only for Single, Double and Decimal
                                    ' columns. An empty cell, or any other type, clears the
                                    ' extended property.
                                    If .Item(3, Iy).Value IsNot Nothing AndAlso .Item(3, Iy).Value.ToString.Length > 0 Then
                                        dtStructure.Columns(Ix).ExtendedProperties("decimals") = Convert.ToInt32(.Item(3, Iy).Value)
                                    Else
                                        dtStructure.Columns(Ix).ExtendedProperties("decimals") = Nothing
                                    End If
                                Else
                                    dtStructure.Columns(Ix).ExtendedProperties("decimals") = Nothing
                                End If

                                If Not (String.Equals(dtStructure.Columns(Ix).Caption, .Item(4, Iy).Value.ToString)) Then
                                    dtStructure.Columns(Ix).Caption = .Item(4, Iy).Value.ToString
                                End If
                                Exit For
                            End If
                        Next
                    Next
                End If

                ' Step no.3 : Add new columns
                numOfGridRows = NewDataColumns.Length - 1
                ' The table's column count is read again for each grid row, because the columns
                ' added here extend the table.
                For Iy As Integer = 0 To numOfGridRows
                    Dim notInTable As Boolean = True
                    numOfColumns = dtStructure.Columns.Count - 1
                    For Ix As Integer = 0 To numOfColumns
                        Dim colName As String = dtStructure.Columns(Ix).ColumnName
                        If String.Equals(NewDataColumns(Iy), colName) Then
                            notInTable = False
                            Exit For
                        End If
                    Next
                    ' add new column
                    If notInTable Then
                        Dim dc As New DataColumn
                        ' The new name is trimmed and underscored exactly like NewDataColumns, so
                        ' the ordering step below finds it under the same name.
                        dc.ColumnName = .Item(0, Iy).Value.ToString.Trim
                        If dc.ColumnName.Contains(" ") Then
                            dc.ColumnName = dc.ColumnName.Replace(" ", "_")
                        End If
                        dc.DataType = System.Type.GetType(.Item(1, Iy).Value.ToString)
                        dc.MaxLength = Convert.ToInt32(.Item(2, Iy).Value)
                        If .Item(3, Iy).Value IsNot Nothing AndAlso .Item(3, Iy).Value.ToString.Length > 0 Then
                            dc.ExtendedProperties("decimals") = Convert.ToInt32(.Item(3, Iy).Value)
                        Else
                            dc.ExtendedProperties("decimals") = Nothing
                        End If

                        ' An empty caption cell falls back to the column name.
                        If .Item(4, Iy).Value IsNot Nothing AndAlso .Item(4, Iy).Value.ToString.Length > 0 Then
                            dc.Caption = .Item(4, Iy).Value.ToString
                        Else
                            dc.Caption = dc.ColumnName
                        End If
                        dtStructure.Columns.Add(dc)
                    End If
                Next

                ' Column ordering
                Dim iCounter As Integer
                ' Each column's ordinal becomes its grid row index. Example: grid rows OBJECTID,
                ' NAME, AREA give ordinals 0, 1, 2, hidden rows included.
                For iCounter = 0 To NewDataColumns.Length - 1
                    dtStructure.Columns(NewDataColumns(iCounter)).SetOrdinal(iCounter)
                Next iCounter

                ' The refill shows the saved shape: table-backed rows gray and read-only,
                ' deletion-list names left out and system rows hidden.
                Call FillGridByTableStructure()
            End With
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:SaveStructure", ex, "", "unEd") 'CHYBA v rutine [SaveStructure]:
        End Try
    End Sub 'SaveStructure

    ''' <summary>
    ''' Turns Selected only on, with the same effect as the user checking the menu item, and rebinds
    ''' the grid with the SELECTED filter.
    ''' </summary>
    Public Sub ShowSelectedOnly()
        Try
            Me.miTableSelectedOnly.Checked = True
            boolSelectedRecords = Me.miTableSelectedOnly.Checked
            Call FillGridByTableData()
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableEdit:ShowSelectedOnly", ex, "", "unEd") 'CHYBA v rutine [ShowSelectedOnly]:
        End Try
    End Sub 'ShowSelectedOnly

#End Region 'Private methods

#End Region 'Methods

End Class 'unEdFrmTableEdit
