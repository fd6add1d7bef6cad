' Builds a multi-sheet SpreadsheetGear workbook from per-pipe, per-event overload values and can
' export it as an Excel file. FillGridByListOfMPSAndListOfEvents is the main path. It writes the
' settings, then one sheet each for Q, H and V by pipe and event. It then groups the pipes by
' region into structMPSRegion records held in FinalList, splits each region's event percentages
' into equal-width frequency classes (one per calendar year the events span), and writes three
' sheets per region. The state shared across steps is dataGrid, ListOfEvents, ListOfMPS and
' FinalList; each writer fills an Object matrix and assigns it to a matching range in one step. A
' separate entry point writes a pressure and demand table for one network node.
Imports System.Xml.XPath

Imports sellaTia.GisFunctions
Imports SpreadsheetGear

Friend Class sellaTiaBOBOSheet

#Region "GEOGRAPHY INFORMATION FUNCTIONS"

    ''' <summary>
    ''' Result for one region: a class scheme for each of Q, H and V, plus one structEventMPS per
    ''' event. FillRegionMPSDataStructure builds it, FillFrequencyClassRangesInRegionMPSData
    ''' classifies it, and the three per-region writers read it.
    ''' </summary>
    Private Structure structMPSRegion
        Dim Name As String
        Dim FrequencyClassForQ As structFrequencyClass
        Dim FrequencyClassForH As structFrequencyClass
        Dim FrequencyClassForV As structFrequencyClass

        Dim ListOfEventMPS As List(Of structEventMPS)
    End Structure

    ''' <summary>
    ''' Class scheme for one quantity. DefinitionOfFrequencyClass holds the overall spread, and
    ''' ListOfFrequencyClassRange holds NumOfRanges equal-width ranges in ascending order, so list
    ''' index j is class number j + 1.
    ''' </summary>
    Private Structure structFrequencyClass
        Dim DefinitionOfFrequencyClass As structDefinitionOfFrequencyClass
        Dim ListOfFrequencyClassRange As List(Of structFrequencyClassRange)
    End Structure

    ''' <summary>
    ''' min and max are the smallest and largest region percentage over all events;
    ''' extent_of_interval is (max - min) / NumOfRanges, for example 10 and 40 with 3 ranges give
    ''' 10.
    ''' </summary>
    Private Structure structDefinitionOfFrequencyClass
        Dim min_of_all_values As Double
        Dim max_of_all_values As Double
        Dim extent_of_interval As Double
    End Structure

    ''' <summary>
    ''' One event seen at region level. MPS_Q/H/V are the weighted percentages of the region's pipes
    ''' with a positive value in that event, rounded to two places. Trida_Q/H/V are 1-based class
    ''' numbers and stay 0 when no range matched.
    ''' </summary>
    Private Structure structEventMPS
        Dim StartDateTime As Date
        Dim EndDateTime As Date

        Dim MPS_Q As Double
        Dim MPS_H As Double
        Dim MPS_V As Double

        Dim Trida_Q As Integer
        Dim Trida_H As Integer
        Dim Trida_V As Integer
    End Structure

    ''' <summary>
    ''' Half-open range [min, max) and its midpoint; the mean is the target used when a
    ''' representative event is picked for the class.
    ''' </summary>
    Private Structure structFrequencyClassRange
        Dim min As Double
        Dim max As Double
        Dim mean As Double
    End Structure

#End Region

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim parent As Form = Me
        ' This runs after InitializeComponent, so the designer-created controls already exist when
        ' the form is handed over.
        UpdateLanguageOfForm(parent)
    End Sub

    ''' <summary>
    ''' Asks for a file name, removes any file already at that path and saves the whole active
    ''' workbook, with every sheet built so far, in the Excel 97-2003 binary format
    ''' (FileFormat.Excel8).
    ''' </summary>
    Private Sub mnuExportToExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportToExcel.Click
        ' Records whether GetLock actually ran, so Finally releases the workbook lock only when
        ' this handler took it; a failure in the dialog leaves nothing to release.
        Dim lock_held As Boolean = False
        Try

            Dim dialog_file_name As String = ShowSaveFileDialogue(0, unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.dialogue_save_as"))

            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            ' An empty name means the dialog gave no path and nothing is written; the wait cursor
            ' is still reset in Finally.
            If dialog_file_name.Length > 0 Then
                ' Deleting first means SaveAs always writes to a path where no file exists.
                If My.Computer.FileSystem.FileExists(dialog_file_name) Then My.Computer.FileSystem.DeleteFile(dialog_file_name)
                With dataGrid
                    .GetLock()
                    lock_held = True
                    ' The lock is taken just before the save so the workbook cannot change while
                    ' it is being written.
                    .ActiveWorkbook.SaveAs(dialog_file_name, SpreadsheetGear.FileFormat.Excel8)
                End With
            End If

        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOSheet:mnuExportToExcel_Click", ex)
        Finally
            If lock_held Then dataGrid.ReleaseLock()
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

#Region "FILL GRID BY BASIC DATA OF RESULT"

    ''' <summary>
    ''' Main entry, and the order of steps matters. The settings go onto the workbook's current
    ''' active sheet; Q, H and V sheets are added next. FillRegionMPSDataStructure must run before
    ''' FindRangesOfAllEvens, because the latter sorts ListOfEvents in place, while every earlier
    ''' step pairs ListOfEvents(j) with MPS_Q(j), MPS_H(j) and MPS_V(j) by index. Returns True only
    ''' when every step reached the end.
    ''' </summary>
    Public Function FillGridByListOfMPSAndListOfEvents() As Boolean
        Dim result As Boolean = False
        Try
            ' The workbook lock spans the whole build and is released in Finally, which also runs
            ' after any Exit Try below.
            dataGrid.GetLock()

            FillActiveSheetBySettingsOfBOBO()

            ' The provisional name "Q" is replaced by the localized name that
            ' FillActiveSheetByBasicDischargeData sets; a failed add skips all remaining steps and
            ' leaves result False.
            If AddToGridNewWorkSheet("Q") = False Then Exit Try
            FillActiveSheetByBasicDischargeData()

            ' As for Q: the provisional name "H" is overwritten by
            ' FillActiveSheetByBasicWaterLevelData.
            If AddToGridNewWorkSheet("H") = False Then Exit Try
            FillActiveSheetByBasicWaterLevelData()

            ' As for Q: the provisional name "V" is overwritten by
            ' FillActiveSheetByBasicVelocityData.
            If AddToGridNewWorkSheet("V") = False Then Exit Try
            FillActiveSheetByBasicVelocityData()

            'fill region MPS data structure
            If FillRegionMPSDataStructure() = False Then Exit Try

            ' Both bounds come back ByRef from FindRangesOfAllEvens; an empty event list makes
            ' that call throw, and the Catch below logs it.
            Dim StartOfAllEvents As DateTime = Nothing
            Dim EndOfAllEvents As DateTime = Nothing

            'find range of all events
            FindRangesOfAllEvens(StartOfAllEvents, EndOfAllEvents)

            ' One frequency class for each calendar year touched, counting both end years: events
            ' from 2010 to 2012 give 2012 - 2010 + 1 = 3 ranges, and events all within one year
            ' give 1.
            Dim NumOfRanges As Integer = EndOfAllEvents.Year - StartOfAllEvents.Year + 1

            WriteIntervalsNumberToNewSheet(StartOfAllEvents, EndOfAllEvents, NumOfRanges)

            ' For each region, classes are computed first and then three sheets follow: class
            ' limits, per-event percentages with class numbers, and the representative event per
            ' class. FinalList(i) is passed ByRef to a property, so VB copies the element out and
            ' assigns it back after the call. That write-back is how the class definitions reach
            ' FinalList before the writers read it.
            For i = 0 To FinalList.Count - 1

                FillFrequencyClassRangesInRegionMPSData(FinalList(i), NumOfRanges)

                WriteRegionMPSFrequencyClassToNewSheet(FinalList(i))

                WriteRegionMPSDataToNewSheet(FinalList(i))

                WriteRegionMPSSelectedRepresentants(FinalList(i))

            Next

            result = True

        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOSheet:FillGridByListOfMPSAndListOfEvents", ex)
        Finally
            dataGrid.ReleaseLock()
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Appends a worksheet, activates the last sheet in the workbook and names it. Each Fill and
    ''' Write method afterwards writes to ActiveWorksheet, so this call must come first. Any
    ''' exception is logged and False is returned; callers then skip the content for that sheet.
    ''' </summary>
    Private Function AddToGridNewWorkSheet(ByVal name As String) As Boolean
        Dim result As Boolean = False

        Try
            ' Add a worksheet
            With dataGrid
                .ActiveWorkbook.Worksheets.Add()
                ' Takes the sheet at index Count - 1 as the new one, relying on Add placing it at
                ' the end.
                .ActiveWorksheet = .ActiveWorkbook.Worksheets(.ActiveWorkbook.Worksheets.Count - 1)
                .ActiveWorksheet.Name = name
            End With
            result = True
        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOSheet:AddToGridNewWorkSheet", ex)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Writes six label/value pairs of the run settings into the first two columns of the current
    ''' active sheet and renames that sheet; no sheet is added here.
    ''' </summary>
    Private Function FillActiveSheetBySettingsOfBOBO() As Boolean
        Dim result As Boolean = False

        Try
            With dataGrid
                .ActiveWorksheet.Name = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.bobo_settings")
                Const col_count_settings As Integer = 2
                Const row_count_settings As Integer = 6

                ' Six rows by two columns; the matrix has the same shape and is assigned to this
                ' range in one step once it is complete.
                Dim rnRange As SpreadsheetGear.IRange = .ActiveWorksheet.Cells(0, 0, row_count_settings - 1, col_count_settings - 1)
                Dim mobjMatrix(row_count_settings - 1, col_count_settings - 1) As Object

                mobjMatrix(0, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSettings.lblWaterLevelLimit.Text")
                mobjMatrix(0, 1) = WaterLevelLimit

                mobjMatrix(1, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSettings.lblDischargeLimit.Text")
                mobjMatrix(1, 1) = DischargeLimit

                mobjMatrix(2, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSettings.lblTimeLimit.Text")
                mobjMatrix(2, 1) = TimeLimit

                mobjMatrix(3, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSettings.lblTimeGap.Text")
                mobjMatrix(3, 1) = TimeGap

                mobjMatrix(4, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSettings.lblLTSGap.Text")
                mobjMatrix(4, 1) = LTSGap

                mobjMatrix(5, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSettings.chkBothSides.Text") & ":"
                ' Written as the text of the Boolean, not as a Boolean cell value.
                mobjMatrix(5, 1) = boolBothSides.ToString

                rnRange.Value = mobjMatrix
                rnRange.Columns.AutoFit()
                .Focus()
            End With

        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOSheet:FillActiveSheetBySettingsOfBOBO", ex)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Per-pipe Q sheet: one header row, then one row per ListOfMPS entry. Five fixed columns (id,
    ''' name, length, height, region) are followed by one column per event in the current
    ''' ListOfEvents order. When either list is Nothing, the sheet keeps only its name from
    ''' AddToGridNewWorkSheet.
    ''' </summary>
    Private Function FillActiveSheetByBasicDischargeData() As Boolean
        Dim result As Boolean = False

        Try

            If ListOfEvents IsNot Nothing AndAlso ListOfMPS IsNot Nothing Then

                With dataGrid

                    ' The provisional name given by AddToGridNewWorkSheet is replaced by the
                    ' localized one.
                    .ActiveWorksheet.Name = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.num_overload_q")

                    Const c_iConstantColumns As Integer = 5 '5 base columns without events
                    ' Clipped to the sheet's ColumnCount; with 5 fixed columns and 300 events, 305
                    ' columns are used when the sheet has that many, otherwise later events are
                    ' dropped.
                    Dim col_count As Integer = c_iConstantColumns + ListOfEvents.Count
                    If col_count > dataGrid.ActiveWorksheet.Cells.ColumnCount Then col_count = dataGrid.ActiveWorksheet.Cells.ColumnCount

                    ' The header row plus one row per pipe, clipped to the sheet's RowCount.
                    Dim row_count As Integer = 1 + ListOfMPS.Count
                    If row_count > dataGrid.ActiveWorksheet.Cells.RowCount Then row_count = dataGrid.ActiveWorksheet.Cells.RowCount

                    ' The range and the matrix share the same dimensions, so the assignment
                    ' further down maps each matrix cell to one sheet cell.
                    Dim rnRange As SpreadsheetGear.IRange = .ActiveWorksheet.Cells(0, 0, row_count - 1, col_count - 1)
                    Dim mobjMatrix(row_count - 1, col_count - 1) As Object

                    mobjMatrix(0, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_id")
                    mobjMatrix(0, 1) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_name")
                    mobjMatrix(0, 2) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_length")
                    mobjMatrix(0, 3) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_height")
                    mobjMatrix(0, 4) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_region")

                    For i = 0 To ListOfEvents.Count - 1
                        ' Event i goes to column i + 5; the loop stops once that column would
                        ' reach ColumnCount, which matches the clipped col_count so the index
                        ' stays inside the matrix.
                        If i + c_iConstantColumns + 1 > dataGrid.ActiveWorksheet.Cells.ColumnCount Then Exit For
                        ' The header is "start - end", using the default DateTime text of the
                        ' current culture.
                        mobjMatrix(0, i + c_iConstantColumns) = String.Format("{0} - {1}", ListOfEvents(i).StartDateTime.ToString, ListOfEvents(i).EndDateTime.ToString)
                    Next

                    For i = 0 To ListOfMPS.Count - 1
                        ' Pipe i occupies row i + 1 because row 0 holds the headers.
                        mobjMatrix(i + 1, 0) = ListOfMPS(i).id
                        mobjMatrix(i + 1, 1) = ListOfMPS(i).pipe_name
                        mobjMatrix(i + 1, 2) = ListOfMPS(i).pipe_length
                        mobjMatrix(i + 1, 3) = ListOfMPS(i).profile_height
                        mobjMatrix(i + 1, 4) = ListOfMPS(i).region_name

                        ' Event values are written only when the pipe has exactly one Q value per
                        ' event; otherwise the event cells of that row stay empty.
                        If ListOfMPS(i).MPS_Q.Count = ListOfEvents.Count Then
                            For j = 0 To ListOfEvents.Count - 1
                                If j + c_iConstantColumns + 1 > dataGrid.ActiveWorksheet.Cells.ColumnCount Then Exit For
                                mobjMatrix(i + 1, j + c_iConstantColumns) = ListOfMPS(i).MPS_Q(j)
                            Next
                        End If

                    Next

                    ' A single assignment of the whole matrix writes all the cells at once instead
                    ' of one cell at a time.
                    rnRange.Value = mobjMatrix
                    .Focus()
                End With

            End If

            'in case of just extension of grids is result still true
            result = True
        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOSheet:FillActiveSheetByBasicDischargeData", ex)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Same layout and clipping as the Q sheet, filled from MPS_H and named with the water-level
    ''' label.
    ''' </summary>
    Private Function FillActiveSheetByBasicWaterLevelData() As Boolean
        Dim result As Boolean = False

        Try

            If ListOfEvents IsNot Nothing AndAlso ListOfMPS IsNot Nothing Then

                With dataGrid

                    .ActiveWorksheet.Name = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.num_overload_h")

                    Const c_iConstantColumns As Integer = 5 '5 base columns without events
                    Dim col_count As Integer = c_iConstantColumns + ListOfEvents.Count
                    If col_count > dataGrid.ActiveWorksheet.Cells.ColumnCount Then col_count = dataGrid.ActiveWorksheet.Cells.ColumnCount

                    Dim row_count As Integer = 1 + ListOfMPS.Count
                    If row_count > dataGrid.ActiveWorksheet.Cells.RowCount Then row_count = dataGrid.ActiveWorksheet.Cells.RowCount

                    Dim rnRange As SpreadsheetGear.IRange = .ActiveWorksheet.Cells(0, 0, row_count - 1, col_count - 1)
                    Dim mobjMatrix(row_count - 1, col_count - 1) As Object

                    mobjMatrix(0, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_id")
                    mobjMatrix(0, 1) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_name")
                    mobjMatrix(0, 2) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_length")
                    mobjMatrix(0, 3) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_height")
                    mobjMatrix(0, 4) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_region")

                    For i = 0 To ListOfEvents.Count - 1
                        If i + c_iConstantColumns + 1 > dataGrid.ActiveWorksheet.Cells.ColumnCount Then Exit For
                        mobjMatrix(0, i + c_iConstantColumns) = String.Format("{0} - {1}", ListOfEvents(i).StartDateTime.ToString, ListOfEvents(i).EndDateTime.ToString)
                    Next

                    For i = 0 To ListOfMPS.Count - 1
                        mobjMatrix(i + 1, 0) = ListOfMPS(i).id
                        mobjMatrix(i + 1, 1) = ListOfMPS(i).pipe_name
                        mobjMatrix(i + 1, 2) = ListOfMPS(i).pipe_length
                        mobjMatrix(i + 1, 3) = ListOfMPS(i).profile_height
                        mobjMatrix(i + 1, 4) = ListOfMPS(i).region_name

                        ' Same count check as for Q, applied to MPS_H.
                        If ListOfMPS(i).MPS_H.Count = ListOfEvents.Count Then
                            For j = 0 To ListOfEvents.Count - 1
                                If j + c_iConstantColumns + 1 > dataGrid.ActiveWorksheet.Cells.ColumnCount Then Exit For
                                mobjMatrix(i + 1, j + c_iConstantColumns) = ListOfMPS(i).MPS_H(j)
                            Next
                        End If

                    Next

                    rnRange.Value = mobjMatrix
                    .Focus()
                End With

            End If

            'in case of just extension of grids is result still true
            result = True

        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOSheet:FillActiveSheetByBasicWaterLevelData", ex)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Same layout and clipping as the Q sheet, filled from MPS_V and named with the velocity
    ''' label.
    ''' </summary>
    Private Function FillActiveSheetByBasicVelocityData() As Boolean
        Dim result As Boolean = False

        Try

            If ListOfEvents IsNot Nothing AndAlso ListOfMPS IsNot Nothing Then

                With dataGrid

                    .ActiveWorksheet.Name = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.num_overload_v")

                    Const c_iConstantColumns As Integer = 5 '5 base columns without events
                    Dim col_count As Integer = c_iConstantColumns + ListOfEvents.Count
                    If col_count > dataGrid.ActiveWorksheet.Cells.ColumnCount Then col_count = dataGrid.ActiveWorksheet.Cells.ColumnCount

                    Dim row_count As Integer = 1 + ListOfMPS.Count
                    If row_count > dataGrid.ActiveWorksheet.Cells.RowCount Then row_count = dataGrid.ActiveWorksheet.Cells.RowCount

                    Dim rnRange As SpreadsheetGear.IRange = .ActiveWorksheet.Cells(0, 0, row_count - 1, col_count - 1)
                    Dim mobjMatrix(row_count - 1, col_count - 1) As Object

                    mobjMatrix(0, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_id")
                    mobjMatrix(0, 1) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_name")
                    mobjMatrix(0, 2) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_length")
                    mobjMatrix(0, 3) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_height")
                    mobjMatrix(0, 4) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_region")

                    For i = 0 To ListOfEvents.Count - 1
                        If i + c_iConstantColumns + 1 > dataGrid.ActiveWorksheet.Cells.ColumnCount Then Exit For
                        mobjMatrix(0, i + c_iConstantColumns) = String.Format("{0} - {1}", ListOfEvents(i).StartDateTime.ToString, ListOfEvents(i).EndDateTime.ToString)
                    Next

                    For i = 0 To ListOfMPS.Count - 1
                        mobjMatrix(i + 1, 0) = ListOfMPS(i).id
                        mobjMatrix(i + 1, 1) = ListOfMPS(i).pipe_name
                        mobjMatrix(i + 1, 2) = ListOfMPS(i).pipe_length
                        mobjMatrix(i + 1, 3) = ListOfMPS(i).profile_height
                        mobjMatrix(i + 1, 4) = ListOfMPS(i).region_name

                        ' Same count check as for Q, applied to MPS_V.
                        If ListOfMPS(i).MPS_V.Count = ListOfEvents.Count Then
                            For j = 0 To ListOfEvents.Count - 1
                                If j + c_iConstantColumns + 1 > dataGrid.ActiveWorksheet.Cells.ColumnCount Then Exit For
                                mobjMatrix(i + 1, j + c_iConstantColumns) = ListOfMPS(i).MPS_V(j)
                            Next
                        End If

                    Next

                    rnRange.Value = mobjMatrix
                    .Focus()
                End With

            End If

            'in case of just extension of grids is result still true
            result = True

        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOSheet:FillActiveSheetByBasicVelocityData", ex)
        End Try

        Return result
    End Function

#End Region

#Region "FILL GRID BY DIFFERENT DATA OF RESULT"

    ''' <summary>
    ''' One structMPSRegion per distinct region name, in order of first appearance in ListOfMPS.
    ''' FillRegionMPSDataStructure creates it anew, and the per-region loop of
    ''' FillGridByListOfMPSAndListOfEvents reads it.
    ''' </summary>
    Private FinalList As List(Of structMPSRegion)

    ''' <summary>
    ''' Groups pipes by region and, for each event, computes the weighted percentage of the region's
    ''' pipes whose value is positive, separately for Q, H and V. A pipe's weight is 100 *
    ''' profile_height / pipe_length, or 0 when the length is 0. Example: two pipes with weights 2
    ''' and 6, only the second positive for Q, give MPS_Q = round(100 * 6 / 8, 2) = 75. When either
    ''' list is Nothing, FinalList is left as it was.
    ''' </summary>
    Private Function FillRegionMPSDataStructure() As Boolean
        Dim result As Boolean = False

        Try

            If ListOfEvents IsNot Nothing AndAlso ListOfMPS IsNot Nothing Then

                With dataGrid

                    'find regions
                    Dim listOfRegions As New List(Of String)

                    For i = 0 To ListOfMPS.Count - 1
                        ' List.Contains uses the default string equality, which is ordinal and
                        ' case-sensitive, so names differing only in case become separate regions.
                        If listOfRegions.Contains(ListOfMPS(i).region_name) = False Then listOfRegions.Add(ListOfMPS(i).region_name)
                    Next

                    'find all values of each events
                    Dim sumOfEventLength_Q As Double = 0
                    Dim sumOfEventLength_H As Double = 0
                    Dim sumOfEventLength_V As Double = 0

                    Dim sumOfASelectedPipes As Double = 0
                    ' Holds the weight of the pipe currently examined.
                    Dim MPSPrcLangth As Double = 0

                    FinalList = New List(Of structMPSRegion)

                    For i_region = 0 To listOfRegions.Count - 1

                        ' A fresh region record with its own event list; the frequency class
                        ' fields stay empty until FillFrequencyClassRangesInRegionMPSData runs.
                        Dim RegionMPS As New structMPSRegion
                        RegionMPS.Name = listOfRegions(i_region)
                        RegionMPS.ListOfEventMPS = New List(Of structEventMPS)

                        ' Events are visited in the current ListOfEvents order, which is still the
                        ' order the per-pipe value lists use at this point.
                        For i_event = 0 To ListOfEvents.Count - 1

                            'store MPS values
                            Dim EventMPS As structEventMPS
                            EventMPS.StartDateTime = ListOfEvents(i_event).StartDateTime
                            EventMPS.EndDateTime = ListOfEvents(i_event).EndDateTime

                            ' Reset for each event so the percentages of one event depend only on
                            ' that event's values.
                            sumOfEventLength_Q = 0
                            sumOfEventLength_H = 0
                            sumOfEventLength_V = 0

                            sumOfASelectedPipes = 0

                            ' Every pipe is scanned for every region; only pipes whose region name
                            ' equals the current one contribute.
                            For i_MPS = 0 To ListOfMPS.Count - 1

                                'we concentrate on pipes just in same region
                                If String.Equals(listOfRegions(i_region), ListOfMPS(i_MPS).region_name) Then

                                    ' A zero length gives weight 0 instead of a division by zero,
                                    ' so such a pipe adds nothing to either sum.
                                    If ListOfMPS(i_MPS).pipe_length = 0 Then
                                        MPSPrcLangth = 0
                                    Else
                                        MPSPrcLangth = 100 * ListOfMPS(i_MPS).profile_height / ListOfMPS(i_MPS).pipe_length
                                    End If

                                    'sum of all lengths
                                    sumOfASelectedPipes += MPSPrcLangth

                                    ' Only a strictly positive value counts the pipe as affected.
                                    ' Indexing by i_event requires MPS_Q, MPS_H and MPS_V to hold
                                    ' at least ListOfEvents.Count entries in ListOfEvents order.
                                    If ListOfMPS(i_MPS).MPS_Q(i_event) > 0 Then sumOfEventLength_Q += MPSPrcLangth
                                    If ListOfMPS(i_MPS).MPS_H(i_event) > 0 Then sumOfEventLength_H += MPSPrcLangth
                                    If ListOfMPS(i_MPS).MPS_V(i_event) > 0 Then sumOfEventLength_V += MPSPrcLangth

                                End If

                            Next

                            ' Scaled to percent and rounded to two places; with weights 2 and 6
                            ' both positive, the result is 100 * 8 / 8 = 100. When the region's
                            ' total weight is 0, the Double division 0 / 0 gives NaN, and that
                            ' value is stored.
                            EventMPS.MPS_Q = Math.Round(100 * (sumOfEventLength_Q / sumOfASelectedPipes), 2)
                            EventMPS.MPS_H = Math.Round(100 * (sumOfEventLength_H / sumOfASelectedPipes), 2)
                            EventMPS.MPS_V = Math.Round(100 * (sumOfEventLength_V / sumOfASelectedPipes), 2)

                            ' The structure is copied into the list, so each element keeps its own
                            ' values even though EventMPS is reused on the next pass.
                            RegionMPS.ListOfEventMPS.Add(EventMPS)

                        Next

                        ' Added after all events are filled, so each region appears once with one
                        ' entry per event.
                        FinalList.Add(RegionMPS)

                    Next

                End With
            End If

            'all data exists
            result = True

        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOSheet:FillRegionMPSDataStructure", ex)
        End Try

        Return result
    End Function

#End Region

#Region "FIND RANGE OF EVENTS"

    ''' <summary>
    ''' Comparer for List.Sort that orders structEvents by StartDateTime, earliest first.
    ''' </summary>
    Private Function CompareEvents(ByVal x As structEvents, ByVal y As structEvents) As Integer
        Return x.StartDateTime.CompareTo(y.StartDateTime)
    End Function

    'this sub does not include overloading durations, overloading frequence etc, just max and min DateTime
    Private Sub FindRangesOfAllEvens(ByRef StartOfAllEvents As DateTime, _
                                     ByRef EndOfAllEvents As DateTime)

        'sorting from lowest to highest values
        ListOfEvents.Sort(AddressOf CompareEvents)

        ' After sorting, index 0 holds the earliest start, and the end comes from the event that
        ' starts last. An empty ListOfEvents makes index 0 throw; this Sub has no Catch of its
        ' own, so the caller's Catch handles it and the build returns False.
        StartOfAllEvents = ListOfEvents(0).StartDateTime
        EndOfAllEvents = ListOfEvents(ListOfEvents.Count - 1).EndDateTime

    End Sub

    ''' <summary>
    ''' Writes a small summary sheet: the first start and its year, the last end and its year, and
    ''' the range count in the third column of the fifth row; row 1 and any unset cells stay empty.
    ''' When the sheet cannot be added, nothing is written.
    ''' </summary>
    Private Sub WriteIntervalsNumberToNewSheet(ByVal StartOfAllEvents As DateTime, _
                                               ByVal EndOfAllEvents As DateTime, _
                                               ByVal NumOfRanges As Integer)
        Try
            If AddToGridNewWorkSheet(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.determine_no_intervals")) Then
                With dataGrid
                    Const col_count As Integer = 3
                    Const row_count As Integer = 5

                    Dim rnRange As SpreadsheetGear.IRange = .ActiveWorksheet.Cells(0, 0, row_count - 1, col_count - 1)
                    Dim mobjMatrix(row_count - 1, col_count - 1) As Object

                    mobjMatrix(0, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_determine_no_intervals")

                    mobjMatrix(2, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_events_start")
                    mobjMatrix(2, 1) = StartOfAllEvents.ToString
                    ' The year is written as a number next to the full date text, so the range
                    ' count below can be checked against it.
                    mobjMatrix(2, 2) = StartOfAllEvents.Year

                    mobjMatrix(3, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_events_end")
                    mobjMatrix(3, 1) = EndOfAllEvents.ToString
                    mobjMatrix(3, 2) = EndOfAllEvents.Year

                    mobjMatrix(4, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_no_intervals")
                    ' The count goes in the same column as the years, matching NumOfRanges = end
                    ' year - start year + 1.
                    mobjMatrix(4, 2) = NumOfRanges

                    rnRange.Value = mobjMatrix
                    rnRange.Columns.AutoFit()
                    .Focus()
                End With
            End If

        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOSheet:WriteIntervalsNumberToNewSheet", ex)
        End Try
    End Sub

#End Region

#Region "FREQUENCY CLASS"

    'this sub is used to sort MPS values using Q value
    Private Function CompareByMPS_Q(ByVal x As structEventMPS, ByVal y As structEventMPS) As Integer
        ' Ascending by Q, so after sorting index 0 holds the smallest percentage and the last
        ' index the largest.
        Return x.MPS_Q.CompareTo(y.MPS_Q)
    End Function

    ''' <summary>
    ''' Same as CompareByMPS_Q but for H; used by one Sort that finds the H minimum and maximum.
    ''' </summary>
    Private Function CompareByMPS_H(ByVal x As structEventMPS, ByVal y As structEventMPS) As Integer
        Return x.MPS_H.CompareTo(y.MPS_H)
    End Function

    ''' <summary>
    ''' Same as CompareByMPS_Q but for V.
    ''' </summary>
    Private Function CompareByMPS_V(ByVal x As structEventMPS, ByVal y As structEventMPS) As Integer
        Return x.MPS_V.CompareTo(y.MPS_V)
    End Function

    ''' <summary>
    ''' Restores chronological order after the value sorts, so the event sheet and the
    ''' representative search walk events by start time.
    ''' </summary>
    Private Function CompareByStartDateTime(ByVal x As structEventMPS, ByVal y As structEventMPS) As Integer
        Return x.StartDateTime.CompareTo(y.StartDateTime)
    End Function

#End Region

#Region "FILL FREQUENCY CLASS IN REGION MPS DATA STRUCTURE"

    ''' <summary>
    ''' Sorts the region's events three times to read the minimum and maximum of each quantity, then
    ''' restores start-time order. It builds NumOfRanges consecutive equal-width ranges per quantity
    ''' and gives each event the 1-based number of the range containing its value. Example: Q values
    ''' 10, 25 and 40 with 3 ranges give extent 10; the ranges are [10,20), [20,30) and [30,40.1),
    ''' with means 15, 25 and 35, so the classes are 1, 2 and 3. Errors are logged and may leave the
    ''' structure partly filled.
    ''' </summary>
    Private Sub FillFrequencyClassRangesInRegionMPSData(ByRef RegionEventsMPS As structMPSRegion, _
                                                        ByVal NumOfRanges As Integer)
        Try
            ' Taken before the sorts, which do not change the count; an empty event list makes
            ' ListOfEventMPS(0) throw, and the exception is logged here.
            Dim max_index_of_list As Integer = RegionEventsMPS.ListOfEventMPS.Count - 1

            ' Sorting the shared list in place is what moves the minimum to index 0 and the
            ' maximum to the last index.
            RegionEventsMPS.ListOfEventMPS.Sort(AddressOf CompareByMPS_Q)
            With RegionEventsMPS.FrequencyClassForQ.DefinitionOfFrequencyClass
                .min_of_all_values = RegionEventsMPS.ListOfEventMPS(0).MPS_Q

                .max_of_all_values = RegionEventsMPS.ListOfEventMPS(max_index_of_list).MPS_Q
                ' Example: min 10, max 40 and NumOfRanges 3 give 10; when all values are equal,
                ' the extent is 0.
                .extent_of_interval = (.max_of_all_values - .min_of_all_values) / NumOfRanges
            End With

            ' The list is sorted again by H, because the Q order says nothing about H.
            RegionEventsMPS.ListOfEventMPS.Sort(AddressOf CompareByMPS_H)
            With RegionEventsMPS.FrequencyClassForH.DefinitionOfFrequencyClass
                .min_of_all_values = RegionEventsMPS.ListOfEventMPS(0).MPS_H

                .max_of_all_values = RegionEventsMPS.ListOfEventMPS(max_index_of_list).MPS_H
                .extent_of_interval = (.max_of_all_values - .min_of_all_values) / NumOfRanges
            End With

            ' The last of the value sorts; the start-time sort after it undoes all three.
            RegionEventsMPS.ListOfEventMPS.Sort(AddressOf CompareByMPS_V)
            With RegionEventsMPS.FrequencyClassForV.DefinitionOfFrequencyClass
                .min_of_all_values = RegionEventsMPS.ListOfEventMPS(0).MPS_V

                .max_of_all_values = RegionEventsMPS.ListOfEventMPS(max_index_of_list).MPS_V
                .extent_of_interval = (.max_of_all_values - .min_of_all_values) / NumOfRanges
            End With

            'return of original sort list
            RegionEventsMPS.ListOfEventMPS.Sort(AddressOf CompareByStartDateTime)

            'create classes 
            RegionEventsMPS.FrequencyClassForQ.ListOfFrequencyClassRange = New List(Of structFrequencyClassRange)
            ' New lists are created on each call, so classes from an earlier run never accumulate.
            RegionEventsMPS.FrequencyClassForH.ListOfFrequencyClassRange = New List(Of structFrequencyClassRange)
            RegionEventsMPS.FrequencyClassForV.ListOfFrequencyClassRange = New List(Of structFrequencyClassRange)

            ' Running lower bounds: each range starts exactly where the previous one ended, so the
            ' ranges cover [min, min + NumOfRanges * extent) without gaps or overlap. Repeated
            ' addition can drift slightly from the true maximum, and the widening below absorbs
            ' that.
            Dim min_for_next_value_of_Q As Double = RegionEventsMPS.FrequencyClassForQ.DefinitionOfFrequencyClass.min_of_all_values
            Dim min_for_next_value_of_H As Double = RegionEventsMPS.FrequencyClassForH.DefinitionOfFrequencyClass.min_of_all_values
            Dim min_for_next_value_of_V As Double = RegionEventsMPS.FrequencyClassForV.DefinitionOfFrequencyClass.min_of_all_values

            ' MPSRange is a Structure, so each Add stores a copy, and reusing it for the next
            ' quantity does not change entries already added.
            Dim MPSRange As structFrequencyClassRange

            ' One pass adds range i to all three quantities, so the three lists always have the
            ' same length.
            For i = 0 To NumOfRanges - 1
                '/////////////////////
                'Q
                'leviBod;
                MPSRange.min = min_for_next_value_of_Q

                'pravyBod;
                min_for_next_value_of_Q += RegionEventsMPS.FrequencyClassForQ.DefinitionOfFrequencyClass.extent_of_interval
                ' After the last pass this reaches roughly the overall maximum, for example 10 + 3
                ' * 10 = 40.
                MPSRange.max = min_for_next_value_of_Q

                'stredni, vypocet
                MPSRange.mean = (MPSRange.max + MPSRange.min) / 2
                'pridani do seznamu;
                RegionEventsMPS.FrequencyClassForQ.ListOfFrequencyClassRange.Add(MPSRange)

                '/////////////////////
                'H
                'leviBod;
                MPSRange.min = min_for_next_value_of_H

                'pravyBod;
                min_for_next_value_of_H += RegionEventsMPS.FrequencyClassForH.DefinitionOfFrequencyClass.extent_of_interval
                MPSRange.max = min_for_next_value_of_H

                'stredni, vypocet
                MPSRange.mean = (MPSRange.max + MPSRange.min) / 2
                'pridani do seznamu;
                RegionEventsMPS.FrequencyClassForH.ListOfFrequencyClassRange.Add(MPSRange)

                '/////////////////////
                'V
                'leviBod;
                MPSRange.min = min_for_next_value_of_V

                'pravyBod;
                min_for_next_value_of_V += RegionEventsMPS.FrequencyClassForV.DefinitionOfFrequencyClass.extent_of_interval
                MPSRange.max = min_for_next_value_of_V

                'stredni, vypocet
                MPSRange.mean = (MPSRange.max + MPSRange.min) / 2
                'pridani do seznamu;
                RegionEventsMPS.FrequencyClassForV.ListOfFrequencyClassRange.Add(MPSRange)
            Next

            'the last max point is increased so that the last value has position in last interval also
            MPSRange = RegionEventsMPS.FrequencyClassForQ.ListOfFrequencyClassRange(NumOfRanges - 1)
            ' The list indexer returns a copy, so the range is read, widened and written back;
            ' without the assignment the change would be lost. With extent 0 the last range
            ' becomes [min, min + 0.1), so when all values are equal they land in the top class.
            ' NumOfRanges below 1 makes the index NumOfRanges - 1 throw.
            MPSRange.max += 0.1
            RegionEventsMPS.FrequencyClassForQ.ListOfFrequencyClassRange(NumOfRanges - 1) = MPSRange

            MPSRange = RegionEventsMPS.FrequencyClassForH.ListOfFrequencyClassRange(NumOfRanges - 1)
            MPSRange.max += 0.1
            RegionEventsMPS.FrequencyClassForH.ListOfFrequencyClassRange(NumOfRanges - 1) = MPSRange

            MPSRange = RegionEventsMPS.FrequencyClassForV.ListOfFrequencyClassRange(NumOfRanges - 1)
            MPSRange.max += 0.1
            RegionEventsMPS.FrequencyClassForV.ListOfFrequencyClassRange(NumOfRanges - 1) = MPSRange

            'set class to values
            For i As Integer = 0 To max_index_of_list
                ' Also a copy of the list element; the class numbers are set on this copy and
                ' stored back at the end of the iteration.
                Dim EventsMPS As structEventMPS = RegionEventsMPS.ListOfEventMPS(i)

                'Q
                For j As Integer = 0 To NumOfRanges - 1

                    'set a class
                    'when value just on most right range so value is higher or equal to min more is checked
                    If RegionEventsMPS.FrequencyClassForQ.ListOfFrequencyClassRange(j).min <= EventsMPS.MPS_Q AndAlso EventsMPS.MPS_Q < RegionEventsMPS.FrequencyClassForQ.ListOfFrequencyClassRange(j).max Then EventsMPS.Trida_Q = j + 1
                    ' H and V are checked in the same loop over j as Q. Because the ranges tile
                    ' without overlap, at most one j matches per quantity, and a value matching
                    ' none (for example NaN) keeps class 0.
                    If RegionEventsMPS.FrequencyClassForH.ListOfFrequencyClassRange(j).min <= EventsMPS.MPS_H AndAlso EventsMPS.MPS_H < RegionEventsMPS.FrequencyClassForH.ListOfFrequencyClassRange(j).max Then EventsMPS.Trida_H = j + 1
                    If RegionEventsMPS.FrequencyClassForV.ListOfFrequencyClassRange(j).min <= EventsMPS.MPS_V AndAlso EventsMPS.MPS_V < RegionEventsMPS.FrequencyClassForV.ListOfFrequencyClassRange(j).max Then EventsMPS.Trida_V = j + 1
                Next

                ' Writes the classified copy back in place of the original element.
                RegionEventsMPS.ListOfEventMPS(i) = EventsMPS
            Next


        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOSheet:FillFrequencyClassRangesInRegionMPSData", ex)
        End Try
    End Sub

#End Region

#Region "WRITE REGION MPS DATA STRUCTURE TO NEW SHEET"

    ''' <summary>
    ''' Writes the class definition sheet for one region. Rows 2-4 hold the minimum, maximum and
    ''' interval width for Q, H and V in column groups 0-2, 3-5 and 6-8. Rows 8-9 hold headers, and
    ''' from row 10 there is one row per class with its number and, for each quantity, min, max and
    ''' mean rounded to two places.
    ''' </summary>
    Private Sub WriteRegionMPSFrequencyClassToNewSheet(ByVal RegionEventsMPS As structMPSRegion)
        Try
            ' The region name is appended to the localized prefix, so each region gets its own
            ' sheet.
            If AddToGridNewWorkSheet(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.frequency_class_for") & " " & RegionEventsMPS.Name) Then
                With dataGrid

                    Const col_count As Integer = 10
                    ' The Q range count is used for all three quantities;
                    ' FillFrequencyClassRangesInRegionMPSData always builds the same number for
                    ' each.
                    Dim row_count As Integer = 10 + RegionEventsMPS.FrequencyClassForQ.ListOfFrequencyClassRange.Count

                    Dim rnRange As SpreadsheetGear.IRange = .ActiveWorksheet.Cells(0, 0, row_count - 1, col_count - 1)
                    Dim mobjMatrix(row_count - 1, col_count - 1) As Object

                    mobjMatrix(0, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_def_intervals")

                    mobjMatrix(2, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_q")
                    mobjMatrix(2, 3) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_h")
                    mobjMatrix(2, 6) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_v")

                    mobjMatrix(3, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_min")
                    mobjMatrix(3, 1) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_max")
                    mobjMatrix(3, 2) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_range")

                    mobjMatrix(3, 3) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_min")
                    mobjMatrix(3, 4) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_max")
                    mobjMatrix(3, 5) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_range")

                    mobjMatrix(3, 6) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_min")
                    mobjMatrix(3, 7) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_max")
                    mobjMatrix(3, 8) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_range")

                    ' The overall min and max are written as stored, already rounded when they
                    ' were computed; only the interval width is rounded here.
                    With RegionEventsMPS.FrequencyClassForQ.DefinitionOfFrequencyClass
                        mobjMatrix(4, 0) = .min_of_all_values
                        mobjMatrix(4, 1) = .max_of_all_values
                        mobjMatrix(4, 2) = Math.Round(.extent_of_interval, 2)
                    End With
                    With RegionEventsMPS.FrequencyClassForH.DefinitionOfFrequencyClass
                        mobjMatrix(4, 3) = .min_of_all_values
                        mobjMatrix(4, 4) = .max_of_all_values
                        mobjMatrix(4, 5) = Math.Round(.extent_of_interval, 2)
                    End With
                    With RegionEventsMPS.FrequencyClassForV.DefinitionOfFrequencyClass
                        mobjMatrix(4, 6) = .min_of_all_values
                        mobjMatrix(4, 7) = .max_of_all_values
                        mobjMatrix(4, 8) = Math.Round(.extent_of_interval, 2)
                    End With

                    mobjMatrix(6, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_def_ranges")

                    mobjMatrix(8, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_classes")
                    mobjMatrix(8, 1) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_q")
                    mobjMatrix(8, 4) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_h")
                    mobjMatrix(8, 7) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_v")
                    mobjMatrix(9, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_of_frequency")

                    mobjMatrix(9, 1) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_min")
                    mobjMatrix(9, 2) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_max")
                    mobjMatrix(9, 3) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_mean")

                    mobjMatrix(9, 4) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_min")
                    mobjMatrix(9, 5) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_max")
                    mobjMatrix(9, 6) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_mean")

                    mobjMatrix(9, 7) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_min")
                    mobjMatrix(9, 8) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_max")
                    mobjMatrix(9, 9) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_mean")

                    'ListOfFrequencyClassRange is same in each structure
                    For i = 0 To RegionEventsMPS.FrequencyClassForQ.ListOfFrequencyClassRange.Count - 1
                        ' The 1-based class number matches the Trida values shown on the region's
                        ' event sheet.
                        mobjMatrix(10 + i, 0) = i + 1

                        ' The same index i selects the range of the same class in the Q, H and V
                        ' lists.
                        Dim MPSRange As structFrequencyClassRange = RegionEventsMPS.FrequencyClassForQ.ListOfFrequencyClassRange(i)
                        mobjMatrix(10 + i, 1) = Math.Round(MPSRange.min, 2)
                        ' The last class shows the extra 0.1 on its max, for example 40.1.
                        mobjMatrix(10 + i, 2) = Math.Round(MPSRange.max, 2)
                        mobjMatrix(10 + i, 3) = Math.Round(MPSRange.mean, 2)

                        MPSRange = RegionEventsMPS.FrequencyClassForH.ListOfFrequencyClassRange(i)
                        mobjMatrix(10 + i, 4) = Math.Round(MPSRange.min, 2)
                        mobjMatrix(10 + i, 5) = Math.Round(MPSRange.max, 2)
                        mobjMatrix(10 + i, 6) = Math.Round(MPSRange.mean, 2)

                        MPSRange = RegionEventsMPS.FrequencyClassForV.ListOfFrequencyClassRange(i)
                        mobjMatrix(10 + i, 7) = Math.Round(MPSRange.min, 2)
                        mobjMatrix(10 + i, 8) = Math.Round(MPSRange.max, 2)
                        mobjMatrix(10 + i, 9) = Math.Round(MPSRange.mean, 2)
                    Next

                    rnRange.Value = mobjMatrix
                    .Focus()
                End With
            End If

        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOSheet:WriteRegionMPSFrequencyClassToNewSheet", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the event table for one region. Two header rows come first, then one row per event in
    ''' start-time order. Each row has the start and end as text, the Q, H and V percentages, and
    ''' their class numbers, with 0 where no class matched.
    ''' </summary>
    Private Sub WriteRegionMPSDataToNewSheet(ByVal RegionEventsMPS As structMPSRegion)
        Try
            If AddToGridNewWorkSheet(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.mps_for") & " " & RegionEventsMPS.Name) Then
                With dataGrid

                    Const col_count As Integer = 8
                    ' Two header rows plus one row per event.
                    Dim row_count As Integer = 2 + RegionEventsMPS.ListOfEventMPS.Count

                    Dim rnRange As SpreadsheetGear.IRange = .ActiveWorksheet.Cells(0, 0, row_count - 1, col_count - 1)
                    Dim mobjMatrix(row_count - 1, col_count - 1) As Object

                    mobjMatrix(0, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_event")
                    mobjMatrix(1, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_start")
                    mobjMatrix(1, 1) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_end")

                    mobjMatrix(0, 2) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_overloading_by_mps")
                    mobjMatrix(1, 2) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_q")
                    mobjMatrix(1, 3) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_h")
                    mobjMatrix(1, 4) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_v")

                    mobjMatrix(0, 5) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_frequency_class")
                    mobjMatrix(1, 5) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_q")
                    mobjMatrix(1, 6) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_h")
                    mobjMatrix(1, 7) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_v")

                    ' Row i + 2 belongs to event i, because rows 0 and 1 hold the grouped headers.
                    For i = 0 To RegionEventsMPS.ListOfEventMPS.Count - 1

                        With RegionEventsMPS.ListOfEventMPS(i)
                            mobjMatrix(i + 2, 0) = .StartDateTime.ToString
                            mobjMatrix(i + 2, 1) = .EndDateTime.ToString
                        End With

                        mobjMatrix(i + 2, 2) = RegionEventsMPS.ListOfEventMPS(i).MPS_Q
                        mobjMatrix(i + 2, 3) = RegionEventsMPS.ListOfEventMPS(i).MPS_H
                        mobjMatrix(i + 2, 4) = RegionEventsMPS.ListOfEventMPS(i).MPS_V

                        mobjMatrix(i + 2, 5) = RegionEventsMPS.ListOfEventMPS(i).Trida_Q
                        mobjMatrix(i + 2, 6) = RegionEventsMPS.ListOfEventMPS(i).Trida_H
                        mobjMatrix(i + 2, 7) = RegionEventsMPS.ListOfEventMPS(i).Trida_V

                    Next

                    rnRange.Value = mobjMatrix
                    .Focus()
                End With
            End If

        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOSheet:WriteRegionMPSDataToNewSheet", ex)
        End Try
    End Sub

    ''' <summary>
    ''' For each class and each quantity, picks from the events assigned to that class the one whose
    ''' value is closest to the class mean, and writes its start, end and value. A class with no
    ''' events keeps empty cells beside its number.
    ''' </summary>
    Private Sub WriteRegionMPSSelectedRepresentants(ByVal RegionEventsMPS As structMPSRegion)
        Try
            If AddToGridNewWorkSheet(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.class_repre_for") & " " & RegionEventsMPS.Name) Then
                With dataGrid

                    Const col_count As Integer = 10
                    ' Four title and header rows plus one row per class.
                    Dim row_count As Integer = 4 + RegionEventsMPS.FrequencyClassForQ.ListOfFrequencyClassRange.Count

                    Dim rnRange As SpreadsheetGear.IRange = .ActiveWorksheet.Cells(0, 0, row_count - 1, col_count - 1)
                    Dim mobjMatrix(row_count - 1, col_count - 1) As Object

                    mobjMatrix(0, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_representatives")

                    mobjMatrix(2, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_classes")
                    mobjMatrix(3, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_of_frequency")

                    mobjMatrix(2, 1) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_by_q")
                    mobjMatrix(3, 1) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_start")
                    mobjMatrix(3, 2) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_end")
                    mobjMatrix(3, 3) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_mps")

                    mobjMatrix(2, 4) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_by_h")
                    mobjMatrix(3, 4) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_start")
                    mobjMatrix(3, 5) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_end")
                    mobjMatrix(3, 6) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_mps")

                    mobjMatrix(2, 7) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_by_v")
                    mobjMatrix(3, 7) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_start")
                    mobjMatrix(3, 8) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_end")
                    mobjMatrix(3, 9) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_mps")

                    'ListOfFrequencyClassRange is same in each structure

                    Dim class_max_index As Integer = RegionEventsMPS.FrequencyClassForQ.ListOfFrequencyClassRange.Count - 1
                    Dim events_max_index As Integer = RegionEventsMPS.ListOfEventMPS.Count - 1

                    ' Distance of the current event's value from the class mean, reused for all
                    ' three quantities.
                    Dim x As Double = 0.0

                    For i_class = 0 To class_max_index

                        Dim class_number As Integer = i_class + 1 '1, 2, 3 , 4

                        ' The midpoints from the class ranges are the targets the representatives
                        ' are measured against.
                        Dim requested_value_from_class_Q As Double = RegionEventsMPS.FrequencyClassForQ.ListOfFrequencyClassRange(i_class).mean
                        Dim requested_value_from_class_H As Double = RegionEventsMPS.FrequencyClassForH.ListOfFrequencyClassRange(i_class).mean
                        Dim requested_value_from_class_V As Double = RegionEventsMPS.FrequencyClassForV.ListOfFrequencyClassRange(i_class).mean

                        ' Starting threshold for the nearest-to-mean search. An event replaces the
                        ' current pick only when its distance is strictly smaller, so among
                        ' equally close events the earliest in start-time order is kept.
                        Const MAX_DIFERENCE As Double = 100

                        Dim actual_selected_difference_Q As Double = MAX_DIFERENCE
                        Dim actual_selected_difference_H As Double = MAX_DIFERENCE
                        Dim actual_selected_difference_V As Double = MAX_DIFERENCE

                        ' The class number is written even when no event belongs to the class.
                        mobjMatrix(4 + i_class, 0) = class_number


                        ' One pass over all events handles the three quantities independently,
                        ' because an event can sit in different classes for Q, H and V.
                        For i_events = 0 To events_max_index

                            'Q
                            If RegionEventsMPS.ListOfEventMPS(i_events).Trida_Q = class_number Then

                                ' Example: a class mean of 25 with events at 22 and 27 gives
                                ' distances 3 and 2, so the event at 27 is chosen.
                                x = Math.Abs(RegionEventsMPS.ListOfEventMPS(i_events).MPS_Q - requested_value_from_class_Q)

                                If x < actual_selected_difference_Q Then
                                    actual_selected_difference_Q = x

                                    ' Cells are overwritten each time a closer event is found, so
                                    ' the last write is the final representative.
                                    mobjMatrix(4 + i_class, 1) = RegionEventsMPS.ListOfEventMPS(i_events).StartDateTime.ToString
                                    mobjMatrix(4 + i_class, 2) = RegionEventsMPS.ListOfEventMPS(i_events).EndDateTime.ToString
                                    mobjMatrix(4 + i_class, 3) = RegionEventsMPS.ListOfEventMPS(i_events).MPS_Q

                                End If
                            End If

                            'H
                            If RegionEventsMPS.ListOfEventMPS(i_events).Trida_H = class_number Then

                                ' Same nearest-to-mean rule for H, using the H class mean.
                                x = Math.Abs(RegionEventsMPS.ListOfEventMPS(i_events).MPS_H - requested_value_from_class_H)

                                If x < actual_selected_difference_H Then
                                    actual_selected_difference_H = x

                                    mobjMatrix(4 + i_class, 4) = RegionEventsMPS.ListOfEventMPS(i_events).StartDateTime.ToString
                                    mobjMatrix(4 + i_class, 5) = RegionEventsMPS.ListOfEventMPS(i_events).EndDateTime.ToString
                                    mobjMatrix(4 + i_class, 6) = RegionEventsMPS.ListOfEventMPS(i_events).MPS_H

                                End If
                            End If

                            'V
                            If RegionEventsMPS.ListOfEventMPS(i_events).Trida_V = class_number Then

                                ' Same nearest-to-mean rule for V, using the V class mean.
                                x = Math.Abs(RegionEventsMPS.ListOfEventMPS(i_events).MPS_V - requested_value_from_class_V)

                                If x < actual_selected_difference_V Then
                                    actual_selected_difference_V = x

                                    mobjMatrix(4 + i_class, 7) = RegionEventsMPS.ListOfEventMPS(i_events).StartDateTime.ToString
                                    mobjMatrix(4 + i_class, 8) = RegionEventsMPS.ListOfEventMPS(i_events).EndDateTime.ToString
                                    mobjMatrix(4 + i_class, 9) = RegionEventsMPS.ListOfEventMPS(i_events).MPS_V

                                End If
                            End If

                        Next

                    Next

                    rnRange.Value = mobjMatrix
                    .Focus()

                End With
            End If

        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOSheet:WriteRegionMPSSelectedRepresentants", ex)
        End Try
    End Sub

#End Region

#Region "FILL GRID BY EPANET RESULTS DATA"

    ''' <summary>
    ''' Writes a four-column table for one node into the current active sheet, without adding one,
    ''' and sets the window title. Rows 0-3 hold the node id, the entered value, that value times
    ''' DemandMultiplier, and the smallest corresponding demand. Rows 5-6 hold headers, and one row
    ''' per selected node follows from row 7. The three Double lists are read at the same index as
    ''' ListOfSelectedNodes, so each must have at least that many entries.
    ''' </summary>
    Public Function FillGridByEPANET_RemainingCapacityInvestigation(ByVal uzel As TypeLib.IFeature, ListOfSelectedNodes As List(Of TypeLib.IFeature), ComparedPressureValueList As List(Of Double), PressureValueList As List(Of Double), ListOfCorrespondingDemands As List(Of Double), DemandMultiplier As Double, dDemandValue As Single, bIsBinary As Boolean) As Boolean
        Dim result As Boolean = False

        Try

            With dataGrid
                ' The lock is taken inside the Try, so the Finally releases it after any failure.
                ' The sheet is then renamed from a localized format string filled with the node id
                ' and the current sheet count.
                .GetLock()
                ' Set the worksheet name of the results.
                .ActiveWorksheet.Name = String.Format(unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.epanet_node"), uzel.sellaTiaID, .ActiveWorksheet.Workbook.Sheets.Count)

                Me.Text = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.remaining_capacity_analysis")

                Const col_count_settings As Integer = 4
                ' Seven fixed rows plus one per selected node.
                Dim row_count_settings As Integer = 7 + ListOfSelectedNodes.Count
                Dim rnRange As SpreadsheetGear.IRange = .ActiveWorksheet.Cells(0, 0, row_count_settings - 1, col_count_settings - 1)
                Dim mobjMatrix(row_count_settings - 1, col_count_settings - 1) As Object

                mobjMatrix(0, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_analysed_node")
                mobjMatrix(0, 1) = uzel.sellaTiaID

                mobjMatrix(1, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_entered_value")
                mobjMatrix(1, 1) = dDemandValue.ToString

                mobjMatrix(2, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_value_including_multiplier")
                ' Example: an entered value of 1.5 with multiplier 2 gives 3, rounded to three
                ' places; the next cell shows the multiplier as "N = 2".
                mobjMatrix(2, 1) = Math.Round(dDemandValue * DemandMultiplier, 3)
                mobjMatrix(2, 2) = String.Format("N = {0}", DemandMultiplier)

                mobjMatrix(3, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_calculated_remaining_capacity")
                ' Enumerable.Min over the demands: when no demand is below Integer.MaxValue, the
                ' cell shows "-". An empty list makes Min throw; the Catch logs it and False is
                ' returned.
                If ListOfCorrespondingDemands.Min = Integer.MaxValue Then
                    mobjMatrix(3, 1) = "-"
                Else
                    mobjMatrix(3, 1) = Math.Round(ListOfCorrespondingDemands.Min, 3)
                End If

                mobjMatrix(5, 0) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_nodes_in_range")
                mobjMatrix(5, 1) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_compared")
                mobjMatrix(5, 2) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_min_pressure_head")
                mobjMatrix(5, 3) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_corresponding_demand")

                mobjMatrix(6, 0) = "300 [m]"
                mobjMatrix(6, 1) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_pressure_head")
                mobjMatrix(6, 2) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_by_calculation")
                mobjMatrix(6, 3) = unEdService.GetLanguageCorrectTextOfItem("unEd.BOBO.sellaTiaBOBOSheet.header_fall_under_compared_pressure_head")

                ' Row 7 + i describes ListOfSelectedNodes(i), with the compared value rounded to
                ' two places.
                For i As Integer = 0 To ListOfSelectedNodes.Count - 1
                    mobjMatrix(7 + i, 0) = ListOfSelectedNodes.Item(i).sellaTiaID
                    mobjMatrix(7 + i, 1) = Math.Round(ComparedPressureValueList.Item(i), 2)

                    ' Per node, a pressure equal to Integer.MaxValue is shown as "-"; other
                    ' pressures are rounded to two places.
                    If PressureValueList.Item(i) = Integer.MaxValue Then
                        mobjMatrix(7 + i, 2) = "-"
                    Else
                        mobjMatrix(7 + i, 2) = Math.Round(PressureValueList.Item(i), 2)
                    End If

                    ' The same rule for the demand, which is rounded to three places when shown.
                    If ListOfCorrespondingDemands.Item(i) = Integer.MaxValue Then
                        mobjMatrix(7 + i, 3) = "-"
                    Else
                        mobjMatrix(7 + i, 3) = Math.Round(ListOfCorrespondingDemands.Item(i), 3)
                    End If
                Next

                rnRange.Value = mobjMatrix
                rnRange.Columns.AutoFit()
                .Focus()
            End With
            ' Reached only after the matrix has been written and the columns fitted.
            result = True

        Catch ex As Exception
            GlobalWriteError("sellaTiaBOBOSheet:FillGridByEPANET_RemainingCapacityInvestigation", ex)
        Finally
            dataGrid.ReleaseLock()
        End Try

        Return result
    End Function

#End Region

End Class
