' Implements a Windows form that previews a delimited text file in a grid and turns it into a
' table. Setting FileName reads the file's non-blank lines into arrFile and then builds the
' preview. The preview splits those lines by strDelim into the rectangular arrData array and shows
' it in gridDataPreview, and it is rebuilt whenever the delimiter choice changes. On OK, arrData
' becomes either a plain table of string columns or a point table with a chosen x/y/z/id/note
' layout, and the result is passed to unEdImportMain.unEdService when it has rows.
Imports System.IO
Imports System.Text.RegularExpressions

Public Class unEdImportTXT

    ''' <summary>
    ''' Full path of the text file, set only through FileName; it is reused for the table's
    ''' DataSourceName and by GetTableName.
    ''' </summary>
    Private mFileName As String = ""
    ''' <summary>
    ''' Trimmed, non-blank lines of the file, filled by ReadFileContent; an empty array means no
    ''' file has been loaded yet.
    ''' </summary>
    Private arrFile() As String
    ''' <summary>
    ''' Parsed cells as (row, column), built by DisplayDataAccordingToDelimiter and read by the
    ''' table builders; row 0 is the header when chkFirstLine is checked.
    ''' </summary>
    Private arrData(,) As String
    ''' <summary>
    ''' Current field separator; an empty string makes the preview treat each whole line as a single
    ''' column.
    ''' </summary>
    Private strDelim As String = ""

    ''' <summary>
    ''' Default constructor for this class
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        With Me.gridDataPreview
            ' Row and column counts are controlled only by DisplayDataAccordingToDelimiter, so the
            ' user cannot add, delete or reorder grid rows or columns.
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToOrderColumns = False
            .RowHeadersWidth = 20
            .ColumnCount = 1
            .RowCount = 1
            .Font = Me.Font
        End With
        
        ' Starts both arrays empty rather than Nothing, so the Length checks in the delimiter
        ' handlers can run before any file is loaded.
        ReDim arrFile(-1)
        ReDim arrData(-1, -1)
        
        ' If this changes the checked state, rbnDelim_CheckedChanged runs and sets strDelim to a
        ' tab; it finds arrFile empty, so no preview is built yet.
        rbnDelimTab.Checked = True
        ' Index 0 is the empty entry and means no text qualifier; the preview strips a qualifier
        ' only when SelectedIndex is greater than 0.
        cmbText.Items.Add("")
        cmbText.Items.Add(ControlChars.Quote)
        cmbText.Items.Add("'"c)
        cmbText.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Property to setup or to get value of selected Text file name
    ''' </summary>
    ''' <value>Input variable is a string</value>
    ''' <returns>Output variable is a string</returns>
    ''' <remarks></remarks>
    Public Property FileName() As String
        Get
            ' Returns the path exactly as it was last assigned.
            Return mFileName
        End Get
        Set(ByVal Value As String)
            Dim strTextFileName As String
            Dim objFile As FileInfo

            mFileName = Value
            ' The extension is cut off the file name for the caption, so "points.txt" shows as
            ' "points" after the translated "Text_file" prefix.
            objFile = My.Computer.FileSystem.GetFileInfo(mFileName)
            strTextFileName = objFile.Name.Substring(0, objFile.Name.Length - objFile.Extension.Length)
            Me.Text = unEdImportMain.unEdService.GetLanguageCorrectTextOfItem(String.Format("unEd.Import.{0}.Text_file", Me.Name)) & strTextFileName
            ' The file has to be read before the preview is built, because
            ' DisplayDataAccordingToDelimiter works only on arrFile.
            ReadFileContent(mFileName)
            DisplayDataAccordingToDelimiter()
        End Set
    End Property

    ''' <summary>
    ''' Input user interface
    ''' </summary>
    Private Sub unEdImportTXT_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Translates the form's captions first; the layout texts added below are fixed and are not
        ' translated.
        Call unEdImportMain.UpdateLanguageOfForm(Me)
        Me.cbTopologySurveyData.Items.Clear()
        Me.cbTopologySurveyData.Items.Add("x ; y")
        Me.cbTopologySurveyData.Items.Add("x ; y ; z")
        Me.cbTopologySurveyData.Items.Add("id ; x ; y ; z")
        Me.cbTopologySurveyData.Items.Add("id ; x ; y ; z ; note")
        ' Preselects the "id ; x ; y ; z" layout. CreateNewPointTable uses this index only when
        ' chbTopologySurveyData is checked.
        Me.cbTopologySurveyData.SelectedIndex = 2
    End Sub

    ''' <summary>
    ''' Button for OK form event
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' The checkbox chooses between a point table with parsed coordinates and a plain table of
        ' string columns.
        Dim objTable As sellaTia.TypeLib.IFeatureTable = Nothing
        Try
            If Me.chbTopologySurveyData.Checked Then
                objTable = CreateNewPointTable()
            Else
                objTable = CreateNewUnknownTable()
            End If
            ' A Nothing table (for example, a layout whose column count does not match the file)
            ' or a table with no rows is not passed to AddTable.
            If (Not objTable Is Nothing) AndAlso (objTable.RowCount > 0) Then
                Call unEdImportMain.unEdService.AddTable(objTable)
            End If
            objTable = Nothing
        Catch ex As Exception
            ' Errors are only logged; the dialog still closes with DialogResult.OK.
            Call unEdImportMain.GlobalWriteError("unEdImportTXT:OK_Button_Click", ex, "")
        End Try
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Button for Cancel form event
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Events after change input delimiter
    ''' </summary>
    Private Sub rbnDelim_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbnDelimTab.CheckedChanged, rbnDelimSpace.CheckedChanged, rbnDelimSemiColon.CheckedChanged, rbnDelimOther.CheckedChanged, rbnDelimComa.CheckedChanged
        ' Every radio button raises this event when it is checked or unchecked, so one switch can
        ' rebuild the preview twice; the If chain always reads whichever button is checked now.
        Try
            If (Me.rbnDelimTab.Checked) Then
                strDelim = ControlChars.Tab
            ElseIf (Me.rbnDelimSemiColon.Checked) Then
                strDelim = ";"
            ElseIf (Me.rbnDelimComa.Checked) Then
                strDelim = ","
            ElseIf (Me.rbnDelimSpace.Checked) Then
                strDelim = " "
            ElseIf (Me.rbnDelimOther.Checked) Then
                ' The custom delimiter is trimmed, so text made only of spaces gives an empty
                ' strDelim and the single-column preview.
                strDelim = Me.txtDelimOther.Text.Trim
            End If
            ' The preview is rebuilt only when a file has been loaded.
            If (Me.arrFile.Length > 0) Then
                Call DisplayDataAccordingToDelimiter()
            End If
        Catch ex As Exception
            Call unEdImportMain.GlobalWriteError("unEdImportTXT:rbnDelim_CheckedChanged", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Events after change input others delimiter
    ''' </summary>
    Private Sub txtDelimOther_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDelimOther.TextChanged
        Try
            ' Edits to the custom delimiter box take effect only while the "other" option is
            ' selected.
            If (Me.rbnDelimOther.Checked) Then
                strDelim = Me.txtDelimOther.Text.Trim
                If (Me.arrFile.Length > 0) Then
                    Call DisplayDataAccordingToDelimiter()
                End If
            End If
        Catch ex As Exception
            Call unEdImportMain.GlobalWriteError("unEdImportTXT:txtDelimOther_TextChanged", ex, "")
        End Try
    End Sub

    Private Sub chbTopologySurveyData_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbTopologySurveyData.CheckedChanged
        ' The layout combo is usable only while point import is checked.
        Me.cbTopologySurveyData.Enabled = Me.chbTopologySurveyData.Checked
    End Sub

    ''' <summary>
    ''' Procedure to read content of text file
    ''' </summary>
    ''' <param name="strFile"></param>
    Private Sub ReadFileContent(ByVal strFile As String)
        ' intIncr counts the kept lines and is the next free slot in arrFile.
        Dim arrContent() As String, intCount As Integer, intIncr As Integer
        Try
            arrContent = unEdImportMain.GetTextFileContentAsStringArray(strFile)
            intCount = arrContent.Length - 1
            ReDim arrFile(intCount)
            intIncr = 0
            For intRow As Integer = 0 To intCount
                ' Blank or whitespace-only lines are dropped and kept lines are trimmed, so
                ' ["a;b", "  ", " c;d "] becomes ["a;b", "c;d"]. Trimming also removes leading and
                ' trailing tab delimiters.
                If (arrContent(intRow).Trim.Length > 0) Then
                    arrFile(intIncr) = arrContent(intRow).Trim
                    intIncr += 1
                End If
            Next intRow
            ' Shrinks arrFile to the kept lines; when no line is kept, intIncr is 0 and ReDim to
            ' -1 leaves an empty array.
            ReDim Preserve arrFile(intIncr - 1)
        Catch ex As Exception
            Call unEdImportMain.GlobalWriteError("unEdImportTXT:ReadFileContent", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Procedure to display content of txt file according to defined delimiter
    ''' </summary>
    Private Sub DisplayDataAccordingToDelimiter()
        Dim strArr() As String
        Try
            With Me.gridDataPreview
                ' Resets the grid to one cell before filling it, so columns from an earlier
                ' delimiter do not remain.
                .RowCount = 1
                .ColumnCount = 1
                If (arrFile.Length > 0) Then
                    ' With no delimiter, each trimmed line goes into a one-column arrData.
                    If (Me.strDelim.Length < 1) Then
                        'jedna sa o text file zo stringami
                        ReDim arrData(arrFile.Length - 1, 0)
                        .RowCount = arrFile.Length
                        For intIndex As Integer = 0 To arrData.GetLength(0) - 1
                            arrData(intIndex, 0) = arrFile(intIndex).Trim
                            ' A chosen qualifier is removed wherever it appears in the cell, not
                            ' only at the ends, so "a"b" becomes ab.
                            If (Me.cmbText.SelectedIndex > 0) Then
                                If (arrData(intIndex, 0).Contains(Me.cmbText.SelectedItem.ToString)) Then
                                    arrData(intIndex, 0) = arrData(intIndex, 0).Replace(Me.cmbText.SelectedItem.ToString, "")
                                End If
                            End If
                            .Item(0, intIndex).Value = arrData(intIndex, 0)
                        Next intIndex
                    Else
                        ' The first line sets the column count. Regex.Escape makes the delimiter
                        ' match literally, so "." or "|" are not read as regex syntax, and "1;;3"
                        ' splits into "1", "" and "3".
                        strArr = Regex.Split(arrFile(0), Regex.Escape(Me.strDelim))
                        ReDim arrData(arrFile.Length - 1, strArr.Length - 1)
                        .ColumnCount = strArr.Length
                        .RowCount = arrFile.Length
                        For intRow As Integer = 0 To arrData.GetLength(0) - 1
                            strArr = Regex.Split(arrFile(intRow), Regex.Escape(Me.strDelim))
                            For intCol As Integer = 0 To arrData.GetLength(1) - 1
                                ' Shorter lines are padded with empty cells and fields beyond the
                                ' first line's count are dropped. With "1;2;3" first, the line
                                ' "4;5" gives 4, 5, "" and "6;7;8;9" loses the 9.
                                If (strArr.Length > intCol) Then
                                    arrData(intRow, intCol) = strArr(intCol).Trim
                                    If (Me.cmbText.SelectedIndex > 0) Then
                                        If (arrData(intRow, intCol).Contains(Me.cmbText.SelectedItem.ToString)) Then
                                            arrData(intRow, intCol) = arrData(intRow, intCol).Replace(Me.cmbText.SelectedItem.ToString, "")
                                        End If
                                    End If
                                Else
                                    arrData(intRow, intCol) = ""
                                End If
                                .Item(intCol, intRow).Value = arrData(intRow, intCol)
                            Next intCol
                        Next intRow
                    End If
                    ' Column widths are fitted only after all cells are filled.
                    .AutoResizeColumns(DataGridViewAutoSizeColumnsMode.DisplayedCells)
                End If
            End With
        Catch ex As Exception
            Call unEdImportMain.GlobalWriteError("unEdImportTXT:DisplayDataAccordingToDelimiter", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Procedure to create new unEd table to store imported data where user define column names
    ''' </summary>
    ''' <returns>IFeature table or nothing</returns>
    Private Function CreateNewUnknownTable() As sellaTia.TypeLib.IFeatureTable
        Dim objTable As sellaTia.TypeLib.IFeatureTable
        Dim lstCol As List(Of System.Data.DataColumn)
        Dim intCount As Integer, intStartRow As Integer
        Dim objRow As Dictionary(Of String, Object)
        ' Creates a non-spatial table, so every column stays a string column from
        ' GetListOfDataColumns.
        objTable = unEdImportMain.objFactory.GetNewFeatureTable(sellaTia.TypeLib.enumFeatureType.ftNonSpatial, True)
        If Not (objTable Is Nothing) Then
            objTable.Name = GetTableName()
            objTable.DataSourceName = Me.mFileName
            objTable.DataSourceType = sellaTia.TypeLib.enumDataSourceType.FILE
            lstCol = GetListOfDataColumns()
            intCount = lstCol.Count - 1
            For intIndex As Integer = 0 To intCount
                objTable.ColumnAdd(lstCol(intIndex))
            Next intIndex
            intStartRow = 0
            ' When the first line is a header it names the columns and is skipped as data.
            If (Me.chkFirstLine.Checked) Then
                intStartRow = 1
            End If
            For intRow As Integer = intStartRow To arrData.GetLength(0) - 1
                objRow = New Dictionary(Of String, Object)
                For intCol As Integer = 0 To intCount
                    ' Cells are keyed by column name. Two identical header cells make
                    ' Dictionary.Add throw, which propagates out of this function to
                    ' OK_Button_Click, where it is logged.
                    objRow.Add(lstCol(intCol).ColumnName, arrData(intRow, intCol))
                Next intCol
                objTable.RowAdd(objRow)
            Next intRow
        End If
        Return objTable
    End Function

    ''' <summary>
    ''' Procedure to create new IFeature table object to store topology points where user define column names
    ''' </summary>
    ''' <returns>IFeature table or nothing</returns>
    Private Function CreateNewPointTable() As sellaTia.TypeLib.IFeatureTable
        Dim objTable As sellaTia.TypeLib.IFeatureTable
        Dim lstCol As List(Of System.Data.DataColumn), bIsOK As Boolean = False
        Dim intCount As Integer, intStartRow As Integer, dbX As Double, dbY As Double, sngZ As Single, strID As String, strNote As String
        Dim objPoints As List(Of sellaTia.TypeLib.unEdPoint), objGeometry As sellaTia.TypeLib.IGraphicObject
        Dim objFeature As sellaTia.TypeLib.IFeature
        Try
            ' Unlike CreateNewUnknownTable, the body is wrapped in Try, so a failure returns
            ' Nothing instead of propagating.
            objTable = unEdImportMain.objFactory.GetNewFeatureTable(sellaTia.TypeLib.enumFeatureType.Point, True)
            If Not (objTable Is Nothing) Then
                objTable.Name = GetTableName()
                objTable.DataSourceName = Me.mFileName
                objTable.DataSourceType = sellaTia.TypeLib.enumDataSourceType.FILE
                objTable.DefaultStyle = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumFeatureType.Point)
                lstCol = GetListOfDataColumns()
                ' The file's column count must exactly match the chosen layout; otherwise bIsOK
                ' stays False and Nothing is returned. For example, the "x ; y ; z" layout with a
                ' 4-column file gives Nothing.
                Select Case cbTopologySurveyData.SelectedIndex
                    Case 0 'x;y
                        If (lstCol.Count = 2) Then
                            ' The first columns are renamed and retyped so the rows can be filled
                            ' by name with Double and Single values.
                            ChangeColumnProperties(lstCol(0), "x", System.Type.GetType("System.Double"))
                            ChangeColumnProperties(lstCol(1), "y", System.Type.GetType("System.Double"))
                            bIsOK = True
                        End If
                    Case 1  'x;y;z
                        If (lstCol.Count = 3) Then
                            ChangeColumnProperties(lstCol(0), "x", System.Type.GetType("System.Double"))
                            ChangeColumnProperties(lstCol(1), "y", System.Type.GetType("System.Double"))
                            ChangeColumnProperties(lstCol(2), "z", System.Type.GetType("System.Single"))
                            bIsOK = True
                        End If
                    Case 2 'id;x;y;z
                        If (lstCol.Count = 4) Then
                            ChangeColumnProperties(lstCol(0), "x", System.Type.GetType("System.Double"))
                            ChangeColumnProperties(lstCol(1), "y", System.Type.GetType("System.Double"))
                            ChangeColumnProperties(lstCol(2), "z", System.Type.GetType("System.Single"))
                            ' Drops the last column from the schema; the values in arrData are
                            ' still read by index below.
                            lstCol.RemoveAt(3)
                            bIsOK = True
                        End If
                    Case 3 'id;x;y;z;note
                        If (lstCol.Count = 5) Then
                            ChangeColumnProperties(lstCol(0), "x", System.Type.GetType("System.Double"))
                            ChangeColumnProperties(lstCol(1), "y", System.Type.GetType("System.Double"))
                            ChangeColumnProperties(lstCol(2), "z", System.Type.GetType("System.Single"))
                            ' Gives the fourth column the fixed name "note", which the row loop
                            ' writes when a note is present.
                            lstCol(3).ColumnName = "note"
                            lstCol(3).Caption = "note"
                            lstCol.RemoveAt(4)
                            bIsOK = True
                        End If
                End Select
                If (bIsOK) Then
                    intCount = lstCol.Count - 1
                    For intIndex As Integer = 0 To intCount
                        objTable.ColumnAdd(lstCol(intIndex))
                    Next intIndex
                    intStartRow = 0
                    If (Me.chkFirstLine.Checked) Then
                        intStartRow = 1
                    End If
                    ' Each layout case below assigns all five values on every row, so nothing
                    ' carries over from the previous row.
                    dbX = 0
                    dbY = 0
                    sngZ = 0
                    strID = String.Empty
                    strNote = String.Empty
                    For intRow As Integer = intStartRow To arrData.GetLength(0) - 1
                        Select Case cbTopologySurveyData.SelectedIndex
                            Case 0 'x;y
                                strID = String.Empty
                                ' The cell text is passed through StringToNumber before parsing,
                                ' and a value that fails to parse becomes NaN.
                                If (Not Double.TryParse(unEdImportMain.StringToNumber(arrData(intRow, 0)), dbX)) Then
                                    dbX = Double.NaN
                                End If
                                If (Not Double.TryParse(unEdImportMain.StringToNumber(arrData(intRow, 1)), dbY)) Then
                                    dbY = Double.NaN
                                End If
                                ' The layout has no z: the point keeps NaN as z, and no "z" cell is written.
                                sngZ = Single.NaN
                                strNote = String.Empty
                            Case 1  'x;y;z
                                strID = String.Empty
                                If (Not Double.TryParse(unEdImportMain.StringToNumber(arrData(intRow, 0)), dbX)) Then
                                    dbX = Double.NaN
                                End If
                                If (Not Double.TryParse(unEdImportMain.StringToNumber(arrData(intRow, 1)), dbY)) Then
                                    dbY = Double.NaN
                                End If
                                If (Not Single.TryParse(unEdImportMain.StringToNumber(arrData(intRow, 2)), sngZ)) Then
                                    sngZ = Single.NaN
                                End If
                                strNote = String.Empty
                            Case 2 'id;x;y;z
                                strID = arrData(intRow, 0).Trim
                                If (Not Double.TryParse(unEdImportMain.StringToNumber(arrData(intRow, 1)), dbX)) Then
                                    dbX = Double.NaN
                                End If
                                If (Not Double.TryParse(unEdImportMain.StringToNumber(arrData(intRow, 2)), dbY)) Then
                                    dbY = Double.NaN
                                End If
                                If (Not Single.TryParse(unEdImportMain.StringToNumber(arrData(intRow, 3)), sngZ)) Then
                                    sngZ = Single.NaN
                                End If
                                strNote = String.Empty
                            Case 3 'id;x;y;z;note
                                strID = arrData(intRow, 0)
                                If (Not Double.TryParse(unEdImportMain.StringToNumber(arrData(intRow, 1)), dbX)) Then
                                    dbX = Double.NaN
                                End If
                                If (Not Double.TryParse(unEdImportMain.StringToNumber(arrData(intRow, 2)), dbY)) Then
                                    dbY = Double.NaN
                                End If
                                If (Not Single.TryParse(unEdImportMain.StringToNumber(arrData(intRow, 3)), sngZ)) Then
                                    sngZ = Single.NaN
                                End If
                                strNote = arrData(intRow, 4).Trim
                        End Select
                        ' Rows where x or y did not parse are skipped, so with the "x ; y ; z"
                        ' layout the line "10;abc;3" adds no feature.
                        If (Not Double.IsNaN(dbX)) AndAlso (Not Double.IsNaN(dbY)) Then
                            objPoints = New List(Of sellaTia.TypeLib.unEdPoint)
                            ' Each row becomes a one-vertex point geometry with its own feature
                            ' and a new point style.
                            objPoints.Add(New sellaTia.TypeLib.unEdPoint(dbX, dbY, sngZ))
                            objGeometry = unEdImportMain.objFactory.GetNewGraphicObject(sellaTia.TypeLib.enumGraphicObjectType.Point, objPoints)
                            objFeature = unEdImportMain.objFactory.GetNewFeature(objGeometry)
                            objFeature.Style = unEdImportMain.objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumFeatureType.Point)
                            If (strID.Length > 0) Then
                                objFeature.sellaTiaID = strID
                            End If
                            objTable.FeatureAdd(objFeature)
                            If (Not objFeature Is Nothing) Then
                                If (strID.Length > 0) Then
                                    objFeature.sellaTiaID = strID
                                End If
                                With objFeature.DataRow
                                    .Item("x") = dbX
                                    .Item("y") = dbY
                                    ' Only parsed values are written; a NaN z and an empty note
                                    ' leave their cells unset.
                                    If Not Single.IsNaN(sngZ) Then
                                        .Item("z") = sngZ
                                    End If
                                    If strNote.Length > 0 Then
                                        .Item("note") = strNote
                                    End If
                                End With
                            End If
                        End If
                    Next intRow
                Else
                    objTable = Nothing
                End If
            End If
            ' Returns the table here when no exception was raised; the Catch path falls through to
            ' the final Return with Nothing.
            Return objTable
        Catch ex As Exception
            Call unEdImportMain.GlobalWriteError("unEdImportTXT:CreateNewPointTable", ex, "")
            objTable = Nothing
        End Try
        Return objTable
    End Function

    ''' <summary>
    ''' Function to create name of text file to use as name od unEd table
    ''' </summary>
    ''' <returns>name of text file without extension and using underscore as delimiter of words</returns>
    Private Function GetTableName() As String
        Dim strName As String
        Dim objFile As FileInfo
        objFile = My.Computer.FileSystem.GetFileInfo(mFileName)
        ' Removes the extension the same way as the caption, so "field survey.txt" gives "field
        ' survey" before the diacritics step; the space is then replaced, giving underscores.
        strName = objFile.Name.Substring(0, objFile.Name.Length - objFile.Extension.Length)
        strName = unEdImportMain.RemoveDiacritismFromText(strName.Trim)
        If (strName.Contains(" ")) Then
            strName = strName.Replace(" ", "_")
        End If
        Return strName
    End Function

    ''' <summary>
    ''' Function to create list of DataColumns for new unEd table
    ''' </summary>
    ''' <returns>new list of DataColumns</returns>
    Private Function GetListOfDataColumns() As List(Of System.Data.DataColumn)
        Dim lstColumn As List(Of System.Data.DataColumn), objCol As System.Data.DataColumn
        lstColumn = New List(Of System.Data.DataColumn)
        ' Makes one column per arrData column. Header names come from row 0 when chkFirstLine is
        ' checked; otherwise columns are named C0, C1, and so on.
        For intIndex As Integer = 0 To arrData.GetLength(1) - 1
            If (Me.chkFirstLine.Checked) Then
                ' All columns start as strings with a 250-character limit; CreateNewPointTable
                ' retypes some of them later.
                objCol = GetNewColumn(arrData(0, intIndex), System.Type.GetType("System.String"), 250)
            Else
                objCol = GetNewColumn("C" & intIndex, System.Type.GetType("System.String"), 250)
            End If
            lstColumn.Add(objCol)
        Next intIndex
        Return lstColumn
    End Function

    ''' <summary>
    ''' Function to create new DataColumns with defined name, type and string length (if type is System.String)
    ''' </summary>
    ''' <param name="column_name">define name of column</param>
    ''' <param name="data_type">define type of column</param>
    ''' <param name="string_max_length">if data type is System.String, you can define maximal length of string value</param>
    ''' <returns>instance of new System.Data.DataColumn</returns>
    Private Function GetNewColumn(ByVal column_name As String, ByVal data_type As System.Type, Optional ByVal string_max_length As Integer = -1) As System.Data.DataColumn
        Dim objCol As System.Data.DataColumn
        objCol = New System.Data.DataColumn
        objCol.ColumnName = column_name
        objCol.Caption = objCol.ColumnName
        objCol.DataType = data_type
        ' The default of -1 leaves MaxLength unchanged, so a length limit is set only when one is
        ' passed in.
        If (string_max_length > -1) Then
            objCol.MaxLength = string_max_length
        End If
        Return objCol
    End Function

    ''' <summary>
    ''' Procedure to change properties of input System.Data.DataColumn
    ''' </summary>
    ''' <param name="col">input DataColumn to change</param>
    ''' <param name="column_name">input value with new column name</param>
    ''' <param name="data_type">input value with new column type</param>
    ''' <param name="string_max_length">if data type is System.String, you can define maximal length of string value</param>
    Private Sub ChangeColumnProperties(ByRef col As System.Data.DataColumn, ByVal column_name As String, ByVal data_type As System.Type, Optional ByVal string_max_length As Integer = -1)
        ' MaxLength is reset while the column is still a string column and before DataType
        ' changes, so a 250 limit from GetListOfDataColumns does not remain on the numeric column.
        col.MaxLength = string_max_length
        col.ColumnName = column_name
        col.Caption = col.ColumnName
        col.DataType = data_type
    End Sub

End Class
