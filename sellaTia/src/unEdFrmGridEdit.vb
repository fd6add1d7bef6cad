' Turns one DataGridView into a small editor or viewer, chosen by a mode number passed to
' FillPropertyGrid. Modes 0, 3, 4/5 and 6 edit feature vertex coordinates, a transformation case
' list, a feature's upstream or downstream connection, and raster corner coordinates. Modes 1, 2
' and 7 only display license rows, paired value lists or system information, so they hide OK. The
' caller sets TableName, FeatureIndex and, for mode 3, SetSourceAndTarget before calling
' FillPropertyGrid, because the fill helpers read those fields. cmdOK_Click reads the grid back
' under the same mode and writes to objTables, objRasters or an open unEdFrmDataToFeature form.
' Failures are logged through GlobalWriteError rather than raised.
Imports sellaTia.TypeLib

Friend Class unEdFrmGridEdit

    ''' <summary>
    ''' Mode chosen by the last FillPropertyGrid call. It stays -1 until then, and while it is -1 OK
    ''' writes nothing back.
    ''' </summary>
    Private m_WhatToDo As Integer = -1
    ''' <summary>
    ''' Key into objTables for modes 0 and 4/5, and into objRasters for mode 6.
    ''' </summary>
    Private m_TableName As String = String.Empty
    Private m_FeatureIndex As Integer = -1
    ''' <summary>
    ''' The four source/target names are set only by SetSourceAndTarget. They feed the mode 3 column
    ''' headers and the distinct-value fill from the context menu.
    ''' </summary>
    Private m_SourceTable As String = String.Empty
    Private m_SourceColumn As String = String.Empty
    Private m_TargetTable As String = String.Empty
    Private m_TargetColumn As String = String.Empty
    ''' <summary>
    ''' Column index from the last header right-click in mode 3. Any other header click resets it to
    ''' -1, which disables the context menu fill.
    ''' </summary>
    Private m_SelectedColumn As Integer = -1
    Private hlp As HelpProvider

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        'Setting of DataGrid
        With DataGrid
            .ColumnCount = 1
            .RowCount = 1
            .Font = Me.Font
            .Left = 0
            .Top = .RowHeadersWidth
        End With
        ' hlp is passed in before any mode sets a help keyword on it, so each mode's
        ' SetHelpKeyword later refines the same provider.
        SetHelpNavigatorAttributes(hlp, Me)
        UpdateLanguageOfForm(Me, True)
    End Sub

    ''' <summary>
    ''' Read by the vertex, connection and raster modes and by OK. It must be set before
    ''' FillPropertyGrid, or those modes leave the grid empty.
    ''' </summary>
    Public Property TableName() As String
        Get
            Return m_TableName
        End Get
        Set(ByVal value As String)
            m_TableName = value
        End Set
    End Property

    ''' <summary>
    ''' Position in the table's Features list. It is not checked against Count before the window
    ''' title is built, so an out-of-range index throws there and the exception is logged.
    ''' </summary>
    Public Property FeatureIndex() As Integer
        Get
            Return m_FeatureIndex
        End Get
        Set(ByVal value As Integer)
            m_FeatureIndex = value
        End Set
    End Property

    Private Sub unEdFrmGridEdit_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    End Sub

    Private Sub unEdFrmRecordEdit_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        With DataGrid
            ' Keeps the grid's bottom edge 10 pixels above the button panel, so the grid stretches
            ' vertically with the form.
            .Height = Me.TableLayoutPanel1.Top - .Top - 10
        End With
    End Sub

    Private Sub unEdFrmRecordEdit_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Two columns are fitted to their own widths plus 40. Other layouts, including the three
        ' vertex columns, use the grid width plus 60.
        ' Mono sizes auto-sized columns only at the grid's next layout.
        Me.DataGrid.PerformLayout()
        If Me.DataGrid.ColumnCount = 2 Then
            Me.Width = Me.DataGrid.Left + Me.DataGrid.Columns(0).Width + Me.DataGrid.Columns(1).Width + 40
        Else
            Me.Width = Me.DataGrid.Left + Me.DataGrid.Width + 60
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' DialogResult is set only after the Select Case finishes. An invalid number in any cell
        ' throws in CDbl, the catch logs it, and the dialog stays open with the user's edits
        ' intact.
        Try
            Select Case m_WhatToDo
                Case 0 'Oprava souřadnic vrcholů
                    ' Mode 0 rebuilds the whole vertex list from the three columns X, Y, Z. An
                    ' empty cell converts through CDbl(Nothing) to 0, so blank cells become 0
                    ' rather than being skipped.
                    If m_TableName.Length > 0 AndAlso m_FeatureIndex > -1 Then
                        'Načtení změněných vrcholů
                        Dim ListOfVertexes As New List(Of unEdPoint)
                        ' With no rows left, nothing is written, so deleting every row keeps the
                        ' feature's existing vertices.
                        If DataGrid.RowCount > 0 Then
                            For iRow As Integer = 0 To DataGrid.RowCount - 1
                                Dim newVertex As New unEdPoint
                                newVertex.X = CDbl(DataGrid.Rows(iRow).Cells(0).Value)
                                newVertex.Y = CDbl(DataGrid.Rows(iRow).Cells(1).Value)
                                newVertex.Z = CDbl(DataGrid.Rows(iRow).Cells(2).Value)
                                ListOfVertexes.Add(newVertex)
                            Next
                            'Set the value of changed vertexes
                            unEdGraphicObject.SetValueOfGraphicObjectVertexes(ListOfVertexes, objTables(m_TableName).Features(m_FeatureIndex), False)
                            'Přepiš si obrazovku
                            Dim objMDIForm As unEdMDIForm = CType(My.Application.OpenForms.Item("unEdMDIForm"), unEdMDIForm)
                            ' The main MDI form is found by name and redrawn so the changed
                            ' geometry shows at once.
                            objMDIForm.PublicRedrawAll(0, Nothing)
                        End If
                    End If
                Case 3 'Edit transform case list
                    ' Column 0 holds target values and column 1 holds source values, as laid out
                    ' by EditTransformCaseList. Both lists keep row order, so pairs stay aligned.
                    If DataGrid.RowCount > 0 Then
                        Dim ListOfDataX As New List(Of Object)
                        Dim ListOfDataY As New List(Of Object)
                        For iRow As Integer = 0 To DataGrid.RowCount - 1
                            ListOfDataX.Add(DataGrid.Rows(iRow).Cells(0).Value)
                            ListOfDataY.Add(DataGrid.Rows(iRow).Cells(1).Value)
                        Next iRow
                        ' Exit For hands the lists to the first open unEdFrmDataToFeature only. If
                        ' none is open, the edit is discarded without notice.
                        For Each objTransformForm As unEdFrmDataToFeature In My.Application.OpenForms.OfType(Of unEdFrmDataToFeature)()
                            objTransformForm.FillCaseListOfSelectedItem(ListOfDataX, ListOfDataY)
                            Exit For
                        Next
                    End If
                Case 4, 5 'Edit upstream and downstream connection
                    If m_TableName.Length > 0 AndAlso m_FeatureIndex > -1 Then
                        Dim lrTableOrFeatureName As String = String.Empty
                        ' Rows 1 to 3 of column 1 hold the table combo box, the name and the
                        ' address, filled by EditFeatureConnection. Null cells become empty
                        ' strings.
                        If DataGrid.Item(1, 1).Value IsNot Nothing Then
                            lrTableOrFeatureName = DataGrid.Item(1, 1).Value.ToString
                        End If
                        Dim lrFromToType As String = String.Empty
                        If DataGrid.Item(1, 2).Value IsNot Nothing Then
                            lrFromToType = DataGrid.Item(1, 2).Value.ToString
                        End If
                        Dim lrFeatureAddress As String = String.Empty
                        If DataGrid.Item(1, 3).Value IsNot Nothing Then
                            lrFeatureAddress = DataGrid.Item(1, 3).Value.ToString
                        End If
                        Dim lrModifiedValue As Single = -1
                        ' A non-numeric address falls back to -1, the same value
                        ' EditFeatureConnection shows for a new connection.
                        If Not Single.TryParse(lrFeatureAddress, lrModifiedValue) Then lrModifiedValue = -1

                        Dim NewFeatureConnection As IFeatureConnection = New clsFeatureConnection(lrTableOrFeatureName, lrFromToType, lrModifiedValue)
                        ' A connection that fails IsValid is stored as Nothing. Saving an
                        ' incomplete row therefore clears any existing connection instead of
                        ' keeping it.
                        If Not NewFeatureConnection.IsValid Then NewFeatureConnection = Nothing

                        ' Mode 4 sets the feature's FromConnection (upstream) and mode 5 sets its
                        ' ToConnection (downstream).
                        If m_WhatToDo = 4 Then
                            objTables(m_TableName).Features(m_FeatureIndex).FromConnection = NewFeatureConnection
                        Else
                            objTables(m_TableName).Features(m_FeatureIndex).ToConnection = NewFeatureConnection
                        End If

                        'Přepiš si obrazovku
                        Dim objMDIForm As unEdMDIForm = CType(My.Application.OpenForms.Item("unEdMDIForm"), unEdMDIForm)
                        objMDIForm.PublicRedrawAll(0, Nothing)
                    End If
                Case 6 'Edit raster coordinates
                    ' Row 0 is the upper-left corner and row 1 the lower-right, matching
                    ' EditRasterCoordinates. Unlike modes 0 and 4/5, this mode triggers no redraw
                    ' here.
                    objRasters(m_TableName).UpperLeftCorner.X = CDbl(DataGrid.Rows(0).Cells(0).Value)
                    objRasters(m_TableName).UpperLeftCorner.Y = CDbl(DataGrid.Rows(0).Cells(1).Value)
                    objRasters(m_TableName).LowerRightCorner.X = CDbl(DataGrid.Rows(1).Cells(0).Value)
                    objRasters(m_TableName).LowerRightCorner.Y = CDbl(DataGrid.Rows(1).Cells(1).Value)
            End Select
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            GlobalWriteError("unEdFrmGridEdit:cmdOK_Click", ex, "", "unEd")
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Returns Cancel without reading the grid, so nothing is written back in any mode.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DataGrid_DataError(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles DataGrid.DataError
        ' Handling this event logs conversion errors, such as a combo box value missing from its
        ' list or bad typed input, instead of letting the grid show its default error dialog.
        GlobalWriteError("unEdFrmGridEdit:DataGrid_DataError", e.Exception, "", "unEd")
    End Sub

    Private Sub DataGrid_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGrid.KeyUp
        ' Copy and paste are delegated to the shared DataGridView helpers and work in every mode,
        ' including the read-only ones.
        If e.KeyCode = Keys.C AndAlso e.Control Then 'COPY VALUES TO CLIPBOARD
            DataGridViewCopyData(DataGrid)
        ElseIf e.KeyCode = Keys.V AndAlso e.Control Then 'PASTE VALUES FROM CLIPBOARD
            Call DataGridViewPasteData(DataGrid, True)
        ElseIf e.KeyCode = Keys.Delete Then 'DELETE SELECTED CELLS
            If DataGrid.SelectedRows.Count > 0 Then 'Delete selected rows
                ' The pass count is fixed at the number of rows selected when the loop starts.
                ' Each pass removes the row at the last position of SelectedRows, so n selected
                ' rows take n passes.
                For iRow As Integer = 0 To DataGrid.SelectedRows.Count - 1
                    DataGrid.Rows.RemoveAt(DataGrid.SelectedRows.Item(DataGrid.SelectedRows.Count - 1).Index)
                Next
            End If
        End If
    End Sub

    Private Sub DataGrid_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGrid.ColumnHeaderMouseClick
        Try
            m_SelectedColumn = -1
            ' Only mode 3 has the context menu. m_SelectedColumn is cleared first, so a left click
            ' or a click in another mode leaves the menu fill with nothing to do.
            If m_WhatToDo = 3 AndAlso e.Button = Windows.Forms.MouseButtons.Right Then
                m_SelectedColumn = e.ColumnIndex
                ' e.X is relative to the clicked header cell, so the row header width and the
                ' widths of all columns before it are added. For example, row headers 41 wide,
                ' column 0 width 100, and a click at X 10 on column 1 give X 151.
                Dim ptPosition As Point = New Point(Me.DataGrid.RowHeadersWidth + e.X, e.Y)
                For iCol As Integer = 0 To e.ColumnIndex - 1
                    ptPosition.X += DataGrid.Columns(iCol).Width
                Next iCol
                Me.ctxMenu3.Show(Me.DataGrid, ptPosition)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmGridEdit:DataGrid_ColumnHeaderMouseClick", ex, "", "unEd")
        End Try
    End Sub

    Private Sub ctxMenuFillDistinctValue_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctxMenuFillDistinctValue.Click
        Try
            If m_SelectedColumn > -1 Then
                ' Column 0 is the transformation target and column 1 the source, matching the
                ' headers set in EditTransformCaseList.
                Select Case m_SelectedColumn
                    Case 0 ' Vyplnit targeet
                        Call FillColumnByDistinctValues(m_SelectedColumn, m_TargetTable, m_TargetColumn)
                    Case 1 ' Vyplnit source
                        Call FillColumnByDistinctValues(m_SelectedColumn, m_SourceTable, m_SourceColumn)
                End Select
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmGridEdit:ctxMenuFillDistinctValue_Click", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for every mode. ListOfDataX and ListOfDataY are used only by modes 2 and 3. An
    ''' unknown HowToUse leaves an empty grid with OK visible, and pressing OK then only closes with
    ''' OK.
    ''' </summary>
    Public Sub FillPropertyGrid(ByVal HowToUse As Integer, Optional ByVal ListOfDataX As List(Of Object) = Nothing, Optional ByVal ListOfDataY As List(Of Object) = Nothing)
        Try
            'Clear all stuff
            With Me.DataGrid
                ' Columns and rows are cleared so a reused form carries no cells, combo boxes or
                ' styles over from an earlier mode.
                .Columns.Clear()
                .Rows.Clear()
            End With
            ' OK is made visible again here because the display-only modes hide it, and the form
            ' may be refilled in another mode.
            Me.cmdOK.Visible = True
            m_WhatToDo = HowToUse

            'Naplň tabulku
            Select Case m_WhatToDo
                Case 0 'Úprava atributů
                    Call EditGraphicObjectVertex()
                Case 1 'Licence programu
                    Call ShowLicense()
                Case 2 'Zobraz libovolná sloupcová data
                    Call ShowWhateverData(ListOfDataX, ListOfDataY)
                Case 3 'Oprava CaseList transformace
                    Call EditTransformCaseList(ListOfDataX, ListOfDataY)
                Case 4, 5 'Editace FeatureConnection
                    Call EditFeatureConnection()
                Case 6 'Edit Raster Coordinates
                    Call EditRasterCoordinates()
                Case 7 'Show System info
                    Call ShowSystemInfo()
            End Select

            Me.Refresh()
        Catch ex As Exception
            GlobalWriteError("unEdFrmGridEdit:FillPropertyGrid", ex, "", "unEd")
        End Try
    End Sub

    Private Sub EditGraphicObjectVertex()
        Try
            ' Both TableName and FeatureIndex are required. Without them the grid stays empty and
            ' the form keeps its previous size and title.
            If m_TableName.Length > 0 AndAlso m_FeatureIndex > -1 Then
                hlp.SetHelpKeyword(Me, Me.Name & "_B.htm")
                Me.Width = 320
                Me.Height = 380
                DataGrid.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
                Me.Text = String.Format(UpdateLanguageOfItem("unEdFrmGridEdit.coordinates_edit"), m_TableName, objTables.Item(m_TableName).Features(m_FeatureIndex).sellaTiaID)
                With DataGrid
                    .ColumnCount = 3
                    .ColumnHeadersVisible = True
                    .RowHeadersVisible = True
                    .AllowUserToResizeColumns = True
                    .BorderStyle = BorderStyle.FixedSingle
                    .GridColor = System.Drawing.SystemColors.ControlDark
                    With .Columns(0)
                        .HeaderText = "X"
                        ' Each of the three columns gets 30% of the width left of the row headers.
                        ' For example, a grid 280 wide with 40 of row headers gives 72 per column.
                        .Width = CInt(0.3 * (DataGrid.Width - DataGrid.RowHeadersWidth))
                        .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                        .ReadOnly = False
                        .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    End With
                    .Columns(1).HeaderText = "Y"
                    .Columns(1).Width = CInt(0.3 * (.Width - .RowHeadersWidth))
                    .Columns(2).HeaderText = "Z"
                    .Columns(2).Width = CInt(0.3 * (.Width - .RowHeadersWidth))

                    'Load the coordinates of line or polygon
                    Dim listOfVertexes As List(Of unEdPoint) = Nothing
                    ' An index at or beyond the feature count leaves the list Nothing, so the grid
                    ' gets zero rows.
                    If objTables.Item(m_TableName).Features.Count > m_FeatureIndex Then
                        listOfVertexes = objTables.Item(m_TableName).Features(m_FeatureIndex).GraphicObject.Vertexes
                    End If
                    If Not listOfVertexes Is Nothing Then
                        .RowCount = listOfVertexes.Count
                        For i As Integer = 0 To listOfVertexes.Count - 1
                            .Item(0, i).Value = listOfVertexes.Item(i).X
                            .Item(1, i).Value = listOfVertexes.Item(i).Y
                            .Item(2, i).Value = listOfVertexes.Item(i).Z
                        Next
                    Else
                        .RowCount = 0
                    End If
                End With
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmGridEdit:EditGraphicObjectVertex", ex, "", "unEd")
        End Try
    End Sub

    Private Sub ShowLicense()
        Try
            hlp.SetHelpKeyword(Me, Me.Name & "_C.htm")
            ' A read-only mode: OK is hidden and cells can change only from code.
            Me.cmdOK.Visible = False
            DataGrid.EditMode = DataGridViewEditMode.EditProgrammatically
            Me.Text = UpdateLanguageOfItem("unEdFrmGridEdit.program_license")
            With DataGrid
                .ColumnCount = 2
                .ColumnHeadersVisible = False
                .RowHeadersVisible = True
                .AllowUserToResizeColumns = False
                .BorderStyle = BorderStyle.None
                .GridColor = .BackgroundColor
                .Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                .Columns(0).ReadOnly = True
                .Columns(1).ReadOnly = True
                'Load the basic system info
                .RowCount = 9 + ListOfLicencedModules.Count
                ' Height fits every row plus 120 for the frame and buttons, capped at 450. For
                ' example, 2 modules at a row height of 22 give 11 × 22 + 120 = 362.
                Dim iHeight As Integer = .RowCount * .RowTemplate.Height + 120
                If iHeight > 450 Then iHeight = 450
                Me.Height = iHeight
                Dim objNewCellStyle As New DataGridViewCellStyle(.DefaultCellStyle)
                objNewCellStyle.BackColor = .BackgroundColor
                objNewCellStyle.ForeColor = Color.DarkSlateGray
                Dim newFont As New Font(.Font, FontStyle.Bold)
                objNewCellStyle.Font = newFont
                ' The shared bold, gray style marks heading rows 0 and 3 and the license heading
                ' after the modules.
                .Rows(0).DefaultCellStyle = objNewCellStyle
                .Item(0, 0).Value = UpdateLanguageOfItem("unEdFrmGridEdit.hasp_hw_key")
                .Item(0, 1).Value = UpdateLanguageOfItem("unEdFrmGridEdit.hasp_type")
                .Item(1, 1).Value = HASP_Typ
                .Item(0, 2).Value = UpdateLanguageOfItem("unEdFrmGridEdit.hasp_id")
                .Item(1, 2).Value = HASP_KeyID
                .Rows(3).DefaultCellStyle = objNewCellStyle
                .Item(0, 3).Value = UpdateLanguageOfItem("unEdFrmGridEdit.license_file")
                .Item(0, 4).Value = UpdateLanguageOfItem("unEdFrmGridEdit.user")
                .Item(1, 4).Value = HASP_HDP_uziv
                .Item(0, 5).Value = UpdateLanguageOfItem("unEdFrmGridEdit.key_number")
                .Item(1, 5).Value = HASP_HDP_KeyID
                .Item(0, 6).Value = UpdateLanguageOfItem("unEdFrmGridEdit.hasp_id")
                .Item(1, 6).Value = HASP_HDP_ID
                'NOW SHOW LIST OF LICENCED MODULES
                Dim iRowIndex As Integer = 7
                For n As Integer = 0 To ListOfLicencedModules.Count - 1
                    .Item(0, iRowIndex).Value = ListOfLicencedModules.Item(n).Name
                    .Item(1, iRowIndex).Value = ListOfLicencedModules.Item(n).PocetLicenci
                    iRowIndex += 1
                Next
                .Rows(iRowIndex).DefaultCellStyle = objNewCellStyle
                .Item(0, iRowIndex).Value = UpdateLanguageOfItem("unEdFrmGridEdit.license")
                iRowIndex += 1
                'Licence modulů
                Dim sString As String = UpdateLanguageOfItem("unEdFrmGridEdit.lic_demo")
                ' Admin wins and jumps past the key checks. Otherwise, with bHaspKey set,
                ' bEditMode picks full edit or full view. Without the key, the demo text stays.
                If bAdmin Then sString = UpdateLanguageOfItem("unEdFrmGridEdit.lic_admin") : GoTo set_level
                If bHaspKey Then
                    If bEditMode Then
                        sString = UpdateLanguageOfItem("unEdFrmGridEdit.lic_full_edit")
                    Else
                        sString = UpdateLanguageOfItem("unEdFrmGridEdit.lic_full_view")
                    End If
                End If
set_level:      .Item(0, iRowIndex).Value = UpdateLanguageOfItem("unEdFrmGridEdit.lic_version")
                .Item(1, iRowIndex).Value = sString

                ' Setting CurrentCell moves the selection, and so the initial scroll position, to
                ' the license level row.
                .CurrentCell = .Item(1, iRowIndex)
            End With
        Catch ex As Exception
            GlobalWriteError("unEdFrmGridEdit:ShowLicense", ex, "", "unEd")
        End Try
    End Sub

    Private Sub ShowWhateverData(ByVal ListOfDataX As List(Of Object), ByVal ListOfDataY As List(Of Object))
        Try
            hlp.SetHelpKeyword(Me, Me.Name & "_C.htm")
            Me.Text = UpdateLanguageOfItem("unEdFrmGridEdit.data_view")
            Me.Width = 350
            ' Display only. Mode 3 calls this first and then switches OK back on and makes the
            ' columns editable.
            Me.cmdOK.Visible = False
            With DataGrid
                .ColumnCount = 2
                .ColumnHeadersVisible = False
                .RowHeadersVisible = True
                .AllowUserToResizeColumns = False
                .BorderStyle = BorderStyle.None
                .GridColor = .BackgroundColor
                .Columns(0).ReadOnly = True
                ' Column 0 takes half of the width less two row-header widths, and column 1 takes
                ' what is left less one row-header width and 15 more. For example, a width of 300
                ' with 40 of row headers gives 110 and 135.
                .Columns(0).Width = CInt(0.5 * (.Width - 2 * .RowHeadersWidth))
                .Columns(1).ReadOnly = True
                .Columns(1).Width = .Width - .Columns(0).Width - .RowHeadersWidth - 15
            End With
            'Now show the data of pair of ListX and ListY
            If Not ListOfDataX Is Nothing AndAlso Not ListOfDataY Is Nothing AndAlso ListOfDataX.Count = ListOfDataY.Count AndAlso ListOfDataX.Count > 0 Then
                With DataGrid
                    .RowCount = ListOfDataY.Count
                    Dim iHeight As Integer = .RowCount * .RowTemplate.Height + 90
                    If iHeight > 450 Then iHeight = 450
                    Me.Height = iHeight
                    For i As Integer = 0 To ListOfDataY.Count - 1
                        ' ToString is called on each item, so a Nothing entry throws and the catch
                        ' logs it, leaving later rows unfilled.
                        .Item(0, i).Value = ListOfDataX(i).ToString
                        .Item(1, i).Value = ListOfDataY(i).ToString
                    Next
                End With
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmGridEdit:ShowWhateverData", ex, "", "unEd")
        End Try
    End Sub

    Private Sub EditTransformCaseList(ByVal ListOfDataX As List(Of Object), ByVal ListOfDataY As List(Of Object))
        Try
            'Už je to sloupcové zobrazení dat
            Call ShowWhateverData(ListOfDataX, ListOfDataY)
            hlp.SetHelpKeyword(Me, Me.Name & "_D.htm")
            Me.Text = UpdateLanguageOfItem("unEdFrmGridEdit.edit_transform")
            Me.cmdOK.Visible = True
            'Teď uprav to na edit boxy
            With DataGrid
                .ColumnHeadersVisible = True
                ' Headers show the table and column names from SetSourceAndTarget. If that was not
                ' called, those names are empty strings.
                .Columns(0).HeaderText = String.Format(UpdateLanguageOfItem("unEdFrmGridEdit.transform_target"), m_TargetTable, m_TargetColumn)
                .Columns(0).ReadOnly = False
                .Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                .Columns(1).HeaderText = String.Format(UpdateLanguageOfItem("unEdFrmGridEdit.transform_source"), m_SourceTable, m_SourceColumn)
                .Columns(1).ReadOnly = False
                .Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            End With
            If Me.Height > 380 Then Me.Height = 380 'Nebudu natahovat gridview s 10 položkami
        Catch ex As Exception
            GlobalWriteError("unEdFrmGridEdit:EditTransformCaseList", ex, "", "unEd")
        End Try
    End Sub

    Private Sub EditFeatureConnection()
        Try
            If m_TableName.Length > 0 AndAlso m_FeatureIndex > -1 Then
                hlp.SetHelpKeyword(Me, Me.Name & "_E.htm")
                Me.Width = 350
                Me.Height = 180
                If m_WhatToDo = 4 Then
                    Me.Text = UpdateLanguageOfItem("unEdFrmGridEdit.edit_upstream_connection")
                Else
                    Me.Text = UpdateLanguageOfItem("unEdFrmGridEdit.edit_downstream_connection")
                End If
                With DataGrid
                    .EditMode = DataGridViewEditMode.EditOnKeystroke
                    ' Fill mode lets column 1 take whatever width column 0 leaves after its
                    ' AllCells auto-size fits the labels.
                    .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                    .ColumnCount = 2
                    .RowCount = 4
                    .ColumnHeadersVisible = False
                    .RowHeadersVisible = True
                    .AllowUserToResizeColumns = False
                    .BorderStyle = BorderStyle.None
                    .GridColor = .BackgroundColor
                    With .Columns(0)
                        .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                        .ReadOnly = True
                        .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                    End With
                    .Columns(1).ReadOnly = False
                    Dim objNewCellStyle As New DataGridViewCellStyle(.DefaultCellStyle)
                    objNewCellStyle.BackColor = .BackgroundColor
                    objNewCellStyle.ForeColor = Color.DarkSlateGray
                    Dim newFont As New Font(.Font, FontStyle.Bold)
                    objNewCellStyle.Font = newFont
                    .Rows(0).DefaultCellStyle = objNewCellStyle
                    ' Row 0 is a bold heading naming the table and the feature's sellaTiaID.
                    .Item(0, 0).Value = String.Format("{0}.{1}", m_TableName, objTables(m_TableName).Features(m_FeatureIndex).sellaTiaID)
                    .Item(0, 1).Value = UpdateLanguageOfItem("unEdFrmGridEdit.edit_connection_type")
                    .Item(0, 2).Value = UpdateLanguageOfItem("unEdFrmGridEdit.edit_connection_name")
                    .Item(0, 3).Value = UpdateLanguageOfItem("unEdFrmGridEdit.edit_connection_address")
                    ' When no connectable table list is returned, every edge, point or region
                    ' table is offered instead.
                    Dim listOfConnectableTables As List(Of String) = CR_GetListOfConnectableTables(m_TableName)
                    If listOfConnectableTables Is Nothing Then
                        listOfConnectableTables = GetListOfFeatureTables()
                    End If
                    ' An existing valid connection for the chosen direction is shown for editing.
                    ' Otherwise defaults are shown: the first table in the list, an empty name and
                    ' an address of "-1".
                    If m_WhatToDo = 4 AndAlso Not objTables(m_TableName).Features(m_FeatureIndex).FromConnection Is Nothing AndAlso objTables(m_TableName).Features(m_FeatureIndex).FromConnection.IsValid Then
                        ' Assigning a new cell object replaces the text cell in row 1 with a combo
                        ' box limited to the table list.
                        .Item(1, 1) = GetNewDataGridViewComboBoxCell(listOfConnectableTables, objTables(m_TableName).Features(m_FeatureIndex).FromConnection.FeatureTable)
                        .Item(1, 2).Value = objTables(m_TableName).Features(m_FeatureIndex).FromConnection.FeatureID
                        .Item(1, 3).Value = objTables(m_TableName).Features(m_FeatureIndex).FromConnection.FeatureAddress
                    ElseIf m_WhatToDo = 5 AndAlso Not objTables(m_TableName).Features(m_FeatureIndex).ToConnection Is Nothing AndAlso objTables(m_TableName).Features(m_FeatureIndex).ToConnection.IsValid Then
                        .Item(1, 1) = GetNewDataGridViewComboBoxCell(listOfConnectableTables, objTables(m_TableName).Features(m_FeatureIndex).ToConnection.FeatureTable)
                        .Item(1, 2).Value = objTables(m_TableName).Features(m_FeatureIndex).ToConnection.FeatureID
                        .Item(1, 3).Value = objTables(m_TableName).Features(m_FeatureIndex).ToConnection.FeatureAddress
                    Else
                        ' An empty table list makes index 0 throw. The catch logs it, and rows 1
                        ' to 3 stay as blank text cells.
                        .Item(1, 1) = GetNewDataGridViewComboBoxCell(listOfConnectableTables, listOfConnectableTables(0))
                        .Item(1, 2).Value = String.Empty
                        .Item(1, 3).Value = "-1"
                    End If
                End With
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmGridEdit:EditFeatureConnection", ex, "", "unEd")
        End Try
    End Sub

    Private Sub EditRasterCoordinates()
        Try
            ' Only the name is checked because rasters need no feature index. The name must be a
            ' key in objRasters, or the lookups below throw and are logged.
            If m_TableName.Length > 0 Then
                hlp.SetHelpKeyword(Me, Me.Name & "_F.htm")
                Me.Width = 320
                Me.Height = 380
                DataGrid.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
                Me.Text = String.Format(UpdateLanguageOfItem("unEdFrmGridEdit.raster_coordinates_edit"), m_TableName)
                With DataGrid
                    .ColumnCount = 2
                    .ColumnHeadersVisible = True
                    .RowHeadersVisible = True
                    .AllowUserToResizeColumns = True
                    .BorderStyle = BorderStyle.FixedSingle
                    .GridColor = System.Drawing.SystemColors.ControlDark
                    With .Columns(0)
                        .HeaderText = "X"
                        ' Each column gets half of the width left of the row headers, since only X
                        ' and Y are edited.
                        .Width = CInt(0.5 * (DataGrid.Width - DataGrid.RowHeadersWidth))
                        .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                        .ReadOnly = False
                        .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    End With
                    .Columns(1).HeaderText = "Y"
                    .Columns(1).Width = CInt(0.5 * (.Width - .RowHeadersWidth))
                    .RowCount = 2
                    .Item(0, 0).Value = objRasters.Item(m_TableName).UpperLeftCorner.X
                    .Item(1, 0).Value = objRasters.Item(m_TableName).UpperLeftCorner.Y
                    .Item(0, 1).Value = objRasters.Item(m_TableName).LowerRightCorner.X
                    .Item(1, 1).Value = objRasters.Item(m_TableName).LowerRightCorner.Y
                End With
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmGridEdit:EditRasterCoordinates", ex, "", "unEd")
        End Try
    End Sub

    Private Sub ShowSystemInfo()
        Try
            hlp.SetHelpKeyword(Me, Me.Name & "_C.htm")
            Me.cmdOK.Visible = False
            DataGrid.EditMode = DataGridViewEditMode.EditProgrammatically
            Me.Text = UpdateLanguageOfItem("unEdFrmGridEdit.system_info")
            With DataGrid
                .ColumnCount = 2
                .ColumnHeadersVisible = False
                .RowHeadersVisible = True
                .AllowUserToResizeColumns = False
                .BorderStyle = BorderStyle.None
                .GridColor = .BackgroundColor
                .Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                .Columns(0).ReadOnly = True
                .Columns(1).ReadOnly = True
                'Load the list of used libraries
                Dim ListOfUsedLibraries As List(Of String) = GetListOfUsedLibraries()
                'Load the basic system info
                .RowCount = 11 + ListOfUsedLibraries.Count + 1
                Dim iHeight As Integer = .RowCount * .RowTemplate.Height + 120
                If iHeight > 450 Then iHeight = 450
                Me.Height = iHeight
                Dim objNewCellStyle As New DataGridViewCellStyle(.DefaultCellStyle)
                objNewCellStyle.BackColor = .BackgroundColor
                objNewCellStyle.ForeColor = Color.DarkSlateGray
                Dim newFont As New Font(.Font, FontStyle.Bold)
                objNewCellStyle.Font = newFont
                .Rows(0).DefaultCellStyle = objNewCellStyle
                .Item(0, 0).Value = UpdateLanguageOfItem("unEdFrmGridEdit.system_win")
                'OS values
                Dim OS_Name As String = GetOperatingSystemInfo_Name()
                ' Only the text before the first "|" of the OS name is shown. Split returns the
                ' whole string when there is no "|".
                Dim nameParts As String() = OS_Name.Split("|"c)
                .Item(0, 1).Value = UpdateLanguageOfItem("unEdFrmGridEdit.system_name")
                .Item(1, 1).Value = nameParts(0).Trim
                .Item(0, 2).Value = UpdateLanguageOfItem("unEdFrmGridEdit.system_version")
                .Item(1, 2).Value = GetOperatingSystemInfo_Version()
                'Net Framework
                .Rows(3).DefaultCellStyle = objNewCellStyle
                .Item(0, 3).Value = UpdateLanguageOfItem("unEdFrmGridEdit.system_dot_net")
                .Item(0, 4).Value = UpdateLanguageOfItem("unEdFrmGridEdit.system_installed")
                .Item(1, 4).Value = GetDotNetVersionFromRegistry()
                Dim entryAttributes As Object() = System.Reflection.Assembly.GetEntryAssembly.GetCustomAttributes(False)
                ' The entry assembly's TargetFrameworkAttribute is found by type name, and its
                ' display name replaces OS_Name, which is reused as a scratch string.
                For Each attrib As Object In entryAttributes.Where(Function(x) x.TypeId.Name = "TargetFrameworkAttribute")
                    OS_Name = CStr(attrib.FrameworkDisplayName)
                Next
                ' Row 5 shows the third space-separated word of that display name. If no attribute
                ' matched, the OS string is split instead, and a string with fewer than three
                ' words makes the index throw, so the catch logs it and the later rows stay empty.
                nameParts = OS_Name.Split(" "c)
                .Item(0, 5).Value = UpdateLanguageOfItem("unEdFrmGridEdit.system_demanded")
                .Item(1, 5).Value = nameParts(2)
                'Now the computer system info
                .Rows(6).DefaultCellStyle = objNewCellStyle
                .Item(0, 6).Value = UpdateLanguageOfItem("unEdFrmGridEdit.spec_system")
                .Item(0, 7).Value = UpdateLanguageOfItem("unEdFrmGridEdit.spec_producer")
                .Item(1, 7).Value = GetComputerSystemInfo_Manufacturer()
                .Item(0, 8).Value = UpdateLanguageOfItem("unEdFrmGridEdit.spec_model")
                .Item(1, 8).Value = GetComputerSystemInfo_Model()
                .Item(0, 9).Value = UpdateLanguageOfItem("unEdFrmGridEdit.spec_type")
                .Item(1, 9).Value = GetComputerSystemInfo_SystemType()
                ' Total memory is in bytes and is shown in units of 10^9 bytes, rounded to one
                ' decimal. For example, 17179869184 bytes give 17.2.
                Dim PhysicalMemory As Double = Double.Parse(GetComputerSystemInfo_TotalPhysicalMemory())
                .Item(0, 10).Value = UpdateLanguageOfItem("unEdFrmGridEdit.spec_ram")
                .Item(1, 10).Value = String.Format(UpdateLanguageOfItem("unEdFrmGridEdit.spec_gb"), Math.Round(PhysicalMemory / 1000000000.0, 1))
                'Now the used system libraries
                .Rows(11).DefaultCellStyle = objNewCellStyle
                .Item(0, 11).Value = UpdateLanguageOfItem("unEdFrmGridEdit.program_version")
                Dim newPosition As Integer = 0
                Dim objInfo As System.Diagnostics.FileVersionInfo = Nothing
                Dim fileName As String = String.Empty
                For iX As Integer = 0 To ListOfUsedLibraries.Count - 1
                    ' An entry of the form "label;file" shows the label and reads the version from
                    ' the file. Otherwise the text before the last dot is shown, and the entry
                    ' itself is the file name.
                    If ListOfUsedLibraries.Item(iX).Contains(";") Then
                        newPosition = ListOfUsedLibraries.Item(iX).IndexOf(";")
                        .Item(0, 12 + iX).Value = ListOfUsedLibraries.Item(iX).Substring(0, newPosition)
                        fileName = ListOfUsedLibraries.Item(iX).Substring(newPosition + 1)
                    Else
                        newPosition = ListOfUsedLibraries.Item(iX).LastIndexOf(".")
                        .Item(0, 12 + iX).Value = ListOfUsedLibraries.Item(iX).Substring(0, newPosition)
                        fileName = ListOfUsedLibraries.Item(iX)
                    End If
                    ' File names are resolved against the application's folder. A missing file
                    ' leaves the version cell empty.
                    fileName = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, fileName)
                    If My.Computer.FileSystem.FileExists(fileName) Then
                        objInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(fileName)
                        .Item(1, 12 + iX).Value = objInfo.FileVersion
                    End If
                Next
                ' Setting CurrentCell moves the selection to the required framework row.
                .CurrentCell = .Item(1, 5)
            End With
        Catch ex As Exception
            GlobalWriteError("unEdFrmGridEdit:ShowSystemInfo", ex, "", "unEd")
        End Try
    End Sub

    ''' <summary>
    ''' Only stores the four names. It must come before FillPropertyGrid(3) for the headers to show
    ''' them, and before the context menu fill for the lookup to have a table and column.
    ''' </summary>
    Public Sub SetSourceAndTarget(ByVal SourceTable As String, ByVal SourceColumn As String, ByVal TargetTable As String, ByVal TargetColumn As String)
        Try
            m_SourceTable = SourceTable
            m_SourceColumn = SourceColumn
            m_TargetTable = TargetTable
            m_TargetColumn = TargetColumn
        Catch ex As Exception
            GlobalWriteError("unEdFrmGridEdit:SetSourceAndTarget", ex, "", "unEd")
        End Try
    End Sub

    Private Sub FillColumnByDistinctValues(ByVal iColumnIndex As Integer, ByVal strTable As String, ByVal strColumn As String)
        Try
            ' The relation index is looked up first because it is needed both after a successful
            ' distinct fill and when the column yields no values.
            Dim iRelationIndex As Integer = GetDataRelationIndex(strTable, strColumn)
            ' Distinct values of the column across every row of the table's DataTable, in
            ' first-seen order. DBNull counts as one value.
            Dim uniqueValues As IEnumerable(Of Object) = (From row In objTables(strTable).DataTable.AsEnumerable() Select row.Item(strColumn)).Distinct()
            If Not uniqueValues Is Nothing AndAlso uniqueValues.Count > 0 Then
                ' The grid only grows. When it already has more rows, the rows below the distinct
                ' values keep their old contents.
                If DataGrid.RowCount < uniqueValues.Count Then DataGrid.RowCount = uniqueValues.Count
                For iRow As Integer = 0 To uniqueValues.Count - 1
                    DataGrid.Item(iColumnIndex, iRow).Value = uniqueValues(iRow)
                Next
                ' When the source column (1) is filled and a relation exists, column 0 gets the
                ' related value for each source value, and nothing for an empty one. A value CInt
                ' cannot convert throws, and the rest of column 0 stays unfilled.
                If iRelationIndex > -1 AndAlso iColumnIndex = 1 Then
                    For iRow As Integer = 0 To uniqueValues.Count - 1
                        DataGrid.Item(0, iRow).Value = If(IsDBNull(uniqueValues(iRow)), Nothing, GetDataRelationValue(iRelationIndex, CInt(uniqueValues(iRow))))
                    Next
                End If
            Else
                ' With no values in the table's column, the column is filled from the related
                ' table's column instead, if a relation exists.
                If iRelationIndex > -1 Then FillColumnByDataRelationValues(iColumnIndex, iRelationIndex)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmGridEdit:FillColumnByDistictValues", ex, "", "unEd")
        End Try
    End Sub

    Private Sub FillColumnByDataRelationValues(ByVal iColumnIndex As Integer, ByVal iRelationIndex As Integer)
        Try
            If iRelationIndex > -1 Then
                With objDataRelations(iRelationIndex)
                    ' Select with no filter returns every row of the relation's table. Values are
                    ' written in that order, without removing duplicates or DBNull.
                    Dim DataArray() As DataRow = objTables(.rel_table).DataTable.Select()
                    If Not DataArray Is Nothing AndAlso DataArray.Length > 0 Then
                        If DataGrid.RowCount < DataArray.Length Then DataGrid.RowCount = DataArray.Length
                        For iRow As Integer = 0 To DataArray.Length - 1
                            DataGrid.Item(iColumnIndex, iRow).Value = DataArray(iRow).Item(.rel_column)
                        Next
                    End If
                End With
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmGridEdit:FillColumnByDataRelationValues", ex, "", "unEd")
        End Try
    End Sub

    Private Function GetListOfFeatureTables() As List(Of String)
        Dim feature_list As New List(Of String)
        If objTables.Count > 0 Then
            For Each pair As KeyValuePair(Of String, clsFeatureTable) In objTables
                ' Only edge, point and region tables are kept, in the dictionary's enumeration
                ' order. An empty objTables gives an empty list.
                If pair.Value.FeatureType = enumFeatureType.Edge OrElse pair.Value.FeatureType = enumFeatureType.Point OrElse pair.Value.FeatureType = enumFeatureType.Region Then feature_list.Add(pair.Key)
            Next
        End If
        Return feature_list
    End Function

    Private Function GetNewDataGridViewComboBoxCell(ByVal list_of_values As List(Of String), ByVal value As String) As DataGridViewComboBoxCell
        Dim newCell As New DataGridViewComboBoxCell
        Try
            newCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
            newCell.FlatStyle = FlatStyle.Flat
            ' The cell's choices come from the list. If the value is not one of them, the grid
            ' raises DataError when it shows the cell, and DataGrid_DataError logs it.
            newCell.DataSource = list_of_values
            newCell.ValueType = GetType(String)
            newCell.Value = value
        Catch ex As Exception
            GlobalWriteError("unEdFrmGridEdit:GetNewDataGridViewComboBoxCell", ex, "", "unEd")
        End Try
        ' The new cell is returned even if a property assignment threw, so the caller always
        ' receives a cell, possibly without its list or value.
        Return newCell
    End Function

End Class
