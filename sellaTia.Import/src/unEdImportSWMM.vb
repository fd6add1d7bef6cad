' Imports a drainage network model stored as a text file with bracketed section headers such as
' [JUNCTIONS], [CONDUITS] or [CURVES] into the application's feature tables. OpenINPFile reads
' every line and scans for headers. Each header is handed to a ReadSection_ function, which
' returns the index just before the next header so the scan resumes there. The readers create
' nodes, links, catchments, inflows and rain gauges, and they write curves, time series, patterns
' and cross-section outlines into the "c_data" and "c_profil_nazev" tables, converting US units to
' metric on the way. The module fields set by the OPTIONS reader are read by every later reader
' and are reset at the start of each import. Sections refer to each other by ID, so file order
' matters: links need their end nodes, CURVES finds storage nodes and custom conduits through
' values stored earlier, and node coordinates are pushed on to links, inflows and catchments by
' the Update helpers before the tables are written back.
Option Strict Off

Imports sellaTia.TypeLib
Imports HydraVyp

Module unEdImportSWMM

    ''' <summary>
    ''' Applied to lengths, elevations, offsets and coordinates whenever SI_Units is False. Its
    ''' cube, about 0.028317, converts PUMP1 curve volumes in CreateNewCurveVertex.
    ''' </summary>
    Private Const foot_to_meter As Double = 0.3048 '1ft = 0.3048m
    ''' <summary>
    ''' Public, unlike the other factors. In this module it scales infiltration values read in US
    ''' units before they are divided by 1000, for example 2 → 50.8 → 0.0508.
    ''' </summary>
    Public Const inch_to_milimeter As Single = 25.4 '1inch = 25.4mm
    ''' <summary>
    ''' Used only for catchment areas when SI_Units is False: 10 → 4.047, which SUBCATCHMENTS then
    ''' treats as hectares when it sizes the placeholder square.
    ''' </summary>
    Private Const acre_to_hectare As Single = 0.4047 '1acr = 0.4047ha
    ''' <summary>
    ''' Converts storage-curve surface areas in CreateNewCurveVertex and the area columns of the
    ''' FUNCTIONAL storage table when the file is not in SI units.
    ''' </summary>
    Private Const sq_foot_to_meter As Single = 0.0929 '1ft2 = 0.0929m2

    ''' <summary>
    ''' True unless FLOW_UNITS is CFS, GPM or MGD. Every reader tests it before applying a
    ''' conversion factor. Sections that appear in the file before [OPTIONS] are read with the
    ''' default True.
    ''' </summary>
    Private SI_Units As Boolean = True
    ''' <summary>
    ''' Holds the raw FLOW_UNITS token. FlowUnitsTranslation picks its factor from it, and a token
    ''' that function does not list leaves flows unscaled.
    ''' </summary>
    Private FlowUnits As String = "CMS"
    ''' <summary>
    ''' Compared only with "CURVE_NUMBER". That model exempts the first infiltration parameter from
    ''' the inch-to-millimetre factor, but it is still divided by 1000.
    ''' </summary>
    Private InfiltrationModel As String = "HORTON"
    ''' <summary>
    ''' True means link offsets are depths above the node's "dno" and are added to it. "LINK_OFFSETS
    ''' ELEVATION" sets it False, and offsets are then stored as read. Pump switch levels do not
    ''' look at this flag.
    ''' </summary>
    Private LinkOffset_Depth As Boolean = True
    ''' <summary>
    ''' Base date for time-series rows that carry no date of their own. It is set again to today's
    ''' date at the start of each import and is replaced by START_DATE when [OPTIONS] has one.
    ''' </summary>
    Private StartDay As DateTime = Now.Date

    ''' <summary>
    ''' Exceptions thrown inside a section reader are logged by that reader, and the scan goes on.
    ''' Exceptions thrown by the finishing steps, such as UpdateCoordinatesOfCatchemnts, reach the
    ''' catch below, and the Table(...) assignments at the end are then skipped.
    ''' </summary>
    Friend Sub OpenINPFile(ByVal strFile As String)
        Try

            ' All shared options are reset before reading, so a previous import's unit system,
            ' offset mode or start date cannot leak into this one.
            SI_Units = True
            FlowUnits = "CMS"
            InfiltrationModel = "HORTON"
            LinkOffset_Depth = True
            StartDay = Now.Date

            ' A missing result, an empty file or a single-line file imports nothing, and the
            ' tables are neither read nor reassigned.
            Dim arrFileLines As String() = GetTextFileContentAsStringArray(strFile)
            If arrFileLines IsNot Nothing AndAlso arrFileLines.Length > 1 Then
                Dim strLine As String = String.Empty

                ' Each table is fetched once and passed ByRef to the readers. All edits go through
                ' these references, and the references are assigned back to unEdService at the
                ' end.
                Dim sTable_Povodi As IFeatureTable = unEdService.Table("povodi")
                Dim sTable_Uzlovy_Vtok As IFeatureTable = unEdService.Table("uzlovy_vtok")
                Dim sTable_Srazkomer As IFeatureTable = unEdService.Table("rain_gauge")

                Dim sTable_Uzel As IFeatureTable = unEdService.Table("k_uzel")
                Dim sTable_Usek As IFeatureTable = unEdService.Table("k_usek")
                Dim sTable_CerpadloStanice As IFeatureTable = unEdService.Table("k_cerpadlo")
                Dim sTable_Preliv As IFeatureTable = unEdService.Table("k_preliv")
                Dim sTable_Otvor As IFeatureTable = unEdService.Table("k_otvor")

                ' No reader receives these two tables. They are only refreshed and reassigned
                ' together with the others.
                Dim sTable_Rusc_Uzly As IFeatureTable = unEdService.Table("r_junction")
                Dim sTable_Rusc_Trasy As IFeatureTable = unEdService.Table("r_reach")

                ' Filled ByRef by the MAP reader from its DIMENSIONS line. It then anchors rain
                ' gauges that no SYMBOLS row has placed. Without a DIMENSIONS line it stays
                ' Nothing, and the gauges keep their positions.
                Dim ptRaingauge As unEdPoint = Nothing

                ' Each reader returns the index of the line just before the next header, or one
                ' past its own header if it finds none. The Next increment then lands exactly on
                ' the following header. Assigning idxLine inside the loop is how a whole section
                ' is skipped in one step.
                For idxLine As Integer = 0 To arrFileLines.Length - 1
                    ' Only this copy of the line is upper-cased. The readers re-read arrFileLines
                    ' themselves, and all of them except OPTIONS keep the original case, so
                    ' keyword comparisons inside the readers are case-sensitive.
                    strLine = arrFileLines(idxLine).ToUpper.Trim

                    ' The headers are matched with Contains, so a header followed by a comment
                    ' still matches. When a line mentions several section names, the first branch
                    ' in this ElseIf order wins.
                    If (strLine.Contains("[TITLE]")) Then
                        idxLine = ReadSection_TITLE(arrFileLines, idxLine)

                    ElseIf (strLine.Contains("[OPTIONS]")) Then
                        idxLine = ReadSection_OPTIONS(arrFileLines, idxLine)

                    ElseIf (strLine.Contains("[RAINGAGES]")) Then
                        idxLine = ReadSection_RAINGAGES(arrFileLines, idxLine, sTable_Srazkomer)

                    ElseIf (strLine.Contains("[SUBCATCHMENTS]")) Then
                        ' The node table is passed because a catchment whose outlet node does not
                        ' exist yet creates that node at the origin.
                        idxLine = ReadSection_SUBCATCHMENTS(arrFileLines, idxLine, sTable_Povodi, sTable_Uzel)

                    ElseIf (strLine.Contains("[SUBAREAS]")) Then
                        idxLine = ReadSection_SUBAREAS(arrFileLines, idxLine, sTable_Povodi)

                    ElseIf (strLine.Contains("[INFILTRATION]")) Then
                        idxLine = ReadSection_INFILTRATION(arrFileLines, idxLine, sTable_Povodi)

                    ElseIf (strLine.Contains("[JUNCTIONS]")) Then
                        ' JUNCTIONS, OUTFALLS, DIVIDERS and STORAGE all write into the one node
                        ' table. Each of them reuses a node that already exists under the same ID,
                        ' so an outlet node created earlier by SUBCATCHMENTS takes on the values
                        ' of its own section.
                        idxLine = ReadSection_JUNCTIONS(arrFileLines, idxLine, sTable_Uzel)
                    ElseIf (strLine.Contains("[OUTFALLS]")) Then
                        idxLine = ReadSection_OUTFALLS(arrFileLines, idxLine, sTable_Uzel)
                    ElseIf (strLine.Contains("[DIVIDERS]")) Then
                        idxLine = ReadSection_DIVIDERS(arrFileLines, idxLine, sTable_Uzel)
                    ElseIf (strLine.Contains("[STORAGE]")) Then
                        idxLine = ReadSection_STORAGE(arrFileLines, idxLine, sTable_Uzel)

                    ElseIf (strLine.Contains("[CONDUITS]")) Then
                        ' Every link reader looks up both end nodes by ID and skips the row when
                        ' either is missing. Node sections therefore have to come before link
                        ' sections in the file.
                        idxLine = ReadSection_CONDUITS(arrFileLines, idxLine, sTable_Usek, sTable_Uzel)

                    ElseIf (strLine.Contains("[PUMPS]")) Then
                        idxLine = ReadSection_PUMPS(arrFileLines, idxLine, sTable_CerpadloStanice, sTable_Uzel)
                    ElseIf (strLine.Contains("[ORIFICES]")) Then
                        idxLine = ReadSection_ORIFICES(arrFileLines, idxLine, sTable_Otvor, sTable_Uzel)
                    ElseIf (strLine.Contains("[WEIRS]")) Then
                        idxLine = ReadSection_WEIRS(arrFileLines, idxLine, sTable_Preliv, sTable_Uzel)
                    ElseIf (strLine.Contains("[OUTLETS]")) Then
                        ' Outlets go into the same table as weirs, so XSECTIONS and VERTICES find
                        ' them through that table.
                        idxLine = ReadSection_OUTLETS(arrFileLines, idxLine, sTable_Preliv, sTable_Uzel)

                    ElseIf (strLine.Contains("[XSECTIONS]")) Then
                        ' XSECTIONS only updates links that already exist. CUSTOM rows also store
                        ' the curve name that CURVES later uses to find the conduit, so this
                        ' section has to precede [CURVES].
                        idxLine = ReadSection_XSECTIONS(arrFileLines, idxLine, sTable_Usek, sTable_Preliv, sTable_Otvor)
                    ElseIf (strLine.Contains("[TRANSECTS]")) Then
                        ' The reader fetches the profile table itself. Each transect is stored
                        ' there under its X1 name, which is the name that IRREGULAR cross-sections
                        ' refer to.
                        idxLine = ReadSection_TRANSECTS(arrFileLines, idxLine, sTable_Usek)

                    ElseIf (strLine.Contains("[INFLOWS]")) Then
                        ' Inflow points are placed relative to the node position known at this
                        ' moment, and they are moved again only if [COORDINATES] follows.
                        idxLine = ReadSection_INFLOWS(arrFileLines, idxLine, sTable_Uzlovy_Vtok, sTable_Uzel)
                    ElseIf (strLine.Contains("[DWF]")) Then
                        idxLine = ReadSection_DWF(arrFileLines, idxLine, sTable_Uzlovy_Vtok, sTable_Uzel)

                    ElseIf (strLine.Contains("[CURVES]")) Then
                        ' When CURVES finishes a curve, it looks for STORAGE nodes and CUSTOM
                        ' conduits that earlier sections have already marked with the curve's
                        ' name.
                        idxLine = ReadSection_CURVES(arrFileLines, idxLine, sTable_Usek, sTable_Uzel)
                    ElseIf (strLine.Contains("[TIMESERIES]")) Then
                        ' Rows without a date are offset from StartDay, so a START_DATE only takes
                        ' effect if [OPTIONS] comes earlier in the file.
                        idxLine = ReadSection_TIMESERIES(arrFileLines, idxLine)
                    ElseIf (strLine.Contains("[PATTERNS]")) Then
                        idxLine = ReadSection_PATTERNS(arrFileLines, idxLine)

                        'Poloha na mape
                    ElseIf (strLine.Contains("[MAP]")) Then
                        ' ptRaingauge is passed ByRef, so the point that MAP creates or edits is
                        ' the one used later by UpdateCoordinatesOfRaigauges.
                        idxLine = ReadSection_MAP(arrFileLines, idxLine, ptRaingauge)

                    ElseIf (strLine.Contains("[COORDINATES]")) Then
                        idxLine = ReadSection_COORDINATES(arrFileLines, idxLine, sTable_Uzel)
                        ' Inflow points created before this section sit next to the nodes' old
                        ' positions, which are usually the origin. They are re-anchored at once to
                        ' the coordinates just read.
                        UpdateCoordinatesOfNodeInflow(sTable_Uzlovy_Vtok, sTable_Uzel)

                    ElseIf (strLine.Contains("[VERTICES]")) Then
                        'Uprava dat o koordinatech, protoze potrebuju v nasledujici casti s vertice zadanou start a end. Na ty pak napojim koordinaty
                        'pokud jsem je vynechal, tak se pridaji ex post na konec slehu
                        UpdateCoordinatesOfEdgeFeatures(sTable_Usek, sTable_Uzel)
                        ' Conduits, weirs and outlets, and pumps are snapped to their nodes before
                        ' vertices are inserted. Orifices are not snapped here, and VERTICES does
                        ' not search their table either; they follow the nodes only in the update
                        ' after the loop.
                        UpdateCoordinatesOfEdgeFeatures(sTable_Preliv, sTable_Uzel)
                        UpdateCoordinatesOfEdgeFeatures(sTable_CerpadloStanice, sTable_Uzel)

                        ' Vertices are inserted just before each link's last point. The endpoints
                        ' have to be correct first, because the update after the loop only touches
                        ' links that still have exactly two points.
                        idxLine = ReadSection_VERTICES(arrFileLines, idxLine, sTable_Usek, sTable_Preliv, sTable_CerpadloStanice, sTable_Uzel)

                    ElseIf (strLine.Contains("[POLYGONS]")) Then
                        ' POLYGONS replaces the vertex lists of catchments that already exist,
                        ' which are the placeholder squares built by SUBCATCHMENTS.
                        idxLine = ReadSection_POLYGONS(arrFileLines, idxLine, sTable_Povodi)

                    ElseIf (strLine.Contains("[SYMBOLS]")) Then
                        ' SYMBOLS gives positions to the gauges that RAINGAGES created at the
                        ' origin.
                        idxLine = ReadSection_SYMBOLS(arrFileLines, idxLine, sTable_Srazkomer)

                    ElseIf (strLine.Contains("[BACKDROP]")) Then
                        ' The import file's path is passed so that a raster named only by file
                        ' name can be found in the same directory.
                        idxLine = ReadSection_BACKDROP(arrFileLines, idxLine, strFile)
                    End If

                Next

                ' Links of a file without VERTICES still end at the nodes' first positions.
                UpdateCoordinatesOfEdgeFeatures(sTable_Usek, sTable_Uzel)
                UpdateCoordinatesOfEdgeFeatures(sTable_Preliv, sTable_Uzel)
                UpdateCoordinatesOfEdgeFeatures(sTable_CerpadloStanice, sTable_Uzel)
                ' For orifices, this is the only place where their endpoints are set from node
                ' coordinates.
                UpdateCoordinatesOfEdgeFeatures(sTable_Otvor, sTable_Uzel)

                ' Rebuilds the catchment squares around their outlet nodes, but only for catchment
                ' features whose Enabled flag is still False.
                UpdateCoordinatesOfCatchemnts(sTable_Uzel, sTable_Povodi)

                'Pokud mam vychozi souradnic, tak namapuju srazkomery z leve vrchni strany
                UpdateCoordinatesOfRaigauges(ptRaingauge, sTable_Srazkomer)

                ' Extents are refreshed after all geometry edits, including those of the two
                ' tables that this import never writes to.
                RefreshExtendOfFeaturesInTable(sTable_Povodi)
                RefreshExtendOfFeaturesInTable(sTable_Uzlovy_Vtok)
                RefreshExtendOfFeaturesInTable(sTable_Srazkomer)

                RefreshExtendOfFeaturesInTable(sTable_Uzel)
                RefreshExtendOfFeaturesInTable(sTable_Usek)
                RefreshExtendOfFeaturesInTable(sTable_CerpadloStanice)
                RefreshExtendOfFeaturesInTable(sTable_Preliv)
                RefreshExtendOfFeaturesInTable(sTable_Otvor)

                RefreshExtendOfFeaturesInTable(sTable_Rusc_Uzly)
                RefreshExtendOfFeaturesInTable(sTable_Rusc_Trasy)

                ' The edited references are handed back to the service under the same names they
                ' were read from.
                unEdService.Table("povodi") = sTable_Povodi
                unEdService.Table("uzlovy_vtok") = sTable_Uzlovy_Vtok
                unEdService.Table("rain_gauge") = sTable_Srazkomer

                unEdService.Table("k_uzel") = sTable_Uzel
                unEdService.Table("k_usek") = sTable_Usek
                unEdService.Table("k_cerpadlo") = sTable_CerpadloStanice
                unEdService.Table("k_preliv") = sTable_Preliv
                unEdService.Table("k_otvor") = sTable_Otvor

                unEdService.Table("r_junction") = sTable_Rusc_Uzly
                unEdService.Table("r_reach") = sTable_Rusc_Trasy

            End If

        Catch ex As Exception
            ' The log entry carries this method's name, and the third argument is empty.
            GlobalWriteError("unEdImportSWMM:OpenINPFile", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Every reader below follows one skeleton: step past the header, report progress as a share of
    ''' the whole file, read lines until one begins with '[', and return that line's index minus
    ''' one.
    ''' </summary>
    Private Function ReadSection_TITLE(ByVal arrFileLines As String(), ByVal position As Integer) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "TITLE")

            ' The reader starts at the first line after the header. If no later header exists,
            ' this value is also what gets returned.
            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim strLine As String = String.Empty
            Dim Title As String = String.Empty
            Dim arrSeparators As String() = New String() {"  ", vbTab}
            For index As Integer = position To lenFilLen
                ' Progress is a percentage of the whole file, not of the section. In a 400-line
                ' file, index 100 gives 25. A new value is sent only when the rounded figure
                ' changes.
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim
                If (strLine.Length > 0) Then
                    ' Unlike the data readers, TITLE does not skip ';;' lines. Every non-blank
                    ' line that does not start with '[' counts as title text.
                    If (strLine.Substring(0, 1).Equals("[")) Then
                        ' One less than the header's index, because the caller's Next adds one
                        ' before reading that line again.
                        position = index - 1
                        Exit For
                    Else
                        Title &= strLine & " "
                        Title = Title.Trim()
                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_TITLE", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Reads only four options and ignores every other line. The line is upper-cased, so the
    ''' keywords match in any case, and the value is always the second whitespace-separated token.
    ''' </summary>
    Private Function ReadSection_OPTIONS(ByVal arrFileLines As String(), ByVal position As Integer) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "OPTIONS")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim strLine As String = String.Empty
            Dim arrField As String() = Nothing
            Dim separators As String() = New String() {" ", vbTab}

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim.ToUpper
                If (strLine.Length > 0) Then

                    ' The keywords are found with Contains, so they match anywhere in the line.
                    If (strLine.Contains("FLOW_UNITS")) Then
                        arrField = strLine.Split(separators, StringSplitOptions.RemoveEmptyEntries)
                        FlowUnits = arrField(1)
                        ' Only these three flow units switch SI_Units off. Nothing in this pass
                        ' switches it back on; it returns to True only at the next import.
                        If (String.Equals(FlowUnits, "CFS") OrElse
                            String.Equals(FlowUnits, "GPM") OrElse String.Equals(FlowUnits, "MGD")) Then
                            SI_Units = False
                        End If

                    ElseIf (strLine.Contains("INFILTRATION")) Then
                        arrField = strLine.Split(separators, StringSplitOptions.RemoveEmptyEntries)
                        InfiltrationModel = arrField(1)

                    ElseIf (strLine.Contains("LINK_OFFSETS")) Then
                        arrField = strLine.Split(separators, StringSplitOptions.RemoveEmptyEntries)
                        ' Any value other than ELEVATION leaves depth mode on.
                        If String.Equals(arrField(1), "ELEVATION") Then
                            LinkOffset_Depth = False
                        End If

                    ElseIf (strLine.StartsWith("START_DATE")) Then
                        arrField = strLine.Split(separators, StringSplitOptions.RemoveEmptyEntries)
                        ' The date token is split on '/' or '-' and read as month, day, year. A
                        ' token that does not have exactly three parts leaves StartDay unchanged.
                        arrField = arrField(1).Split(New String() {"/", "-"}, StringSplitOptions.RemoveEmptyEntries)
                        If (arrField.Length = 3) Then
                            Dim yyyy As Integer = CInt(arrField(2))
                            Dim mm As Integer = CInt(arrField(0))
                            Dim dd As Integer = CInt(arrField(1))
                            StartDay = New DateTime(yyyy, mm, dd)
                        End If

                    ElseIf (strLine.Substring(0, 1).Equals("[")) Then
                        position = index - 1
                        Exit For
                    End If

                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_OPTIONS", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Creates one rain gauge per data row that has at least six tokens. Field 0 is the ID, field 1
    ''' goes to "poznamka", field 4 selects the subtype and field 5 goes to "c_ts_nazev".
    ''' </summary>
    Private Function ReadSection_RAINGAGES(ByVal arrFileLines As String(), ByVal position As Integer, ByRef sTableSrazkomer As IFeatureTable) As Integer

        Try
            unEdImportMain.unEdService.StatusValue(unEdImportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "RAINGAGES")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim strLine, rainGageID, rainGageDescr As String
            rainGageID = String.Empty
            rainGageDescr = String.Empty
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}

            Dim createdFeature As IFeature = Nothing

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim
                If (strLine.Length > 0) Then
                    ' Lines starting with ';;' are skipped. A single ';' line is kept as a
                    ' description, but only the data fields below are written.
                    If (strLine.Substring(0, 2).Equals(";;")) Then
                        'Comment
                        Continue For

                    ElseIf (strLine.Substring(0, 1).Equals("[")) Then
                        position = index - 1
                        Exit For

                    ElseIf (strLine.Substring(0, 1).Equals(";")) Then
                        If (strLine.Length > 1) Then
                            rainGageDescr = strLine.Substring(1)
                        Else
                            rainGageDescr = String.Empty
                        End If
                        Continue For
                    Else
                        arrField = strLine.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)
                        ' Rows with six tokens or fewer are ignored without a message.
                        If (arrField.Length > 5) Then
                            rainGageID = arrField(0)

                            ' The gauge is created at the origin. SYMBOLS, or
                            ' UpdateCoordinatesOfRaigauges as a fallback, moves it afterwards.
                            createdFeature = CreateNewNode(rainGageID, New unEdPoint(0, 0, 0), sTableSrazkomer)

                            Dim rowData As DataRow = createdFeature.DataRow

                            ' The comparison is case-sensitive on the raw line. TIMESERIES gives
                            ' subtype 2, FILE gives 3, and any other source gives -1.
                            If (arrField(4).Equals("TIMESERIES")) Then
                                createdFeature.SubType = 2
                            ElseIf (arrField(4).Equals("FILE")) Then
                                createdFeature.SubType = 3
                            Else
                                createdFeature.SubType = -1
                            End If

                            rowData.Item("c_ts_nazev") = arrField(5)
                            rowData.Item("poznamka") = arrField(1)

                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_RAINGAGES", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Each data row with at least seven tokens becomes a square catchment centred on its outlet
    ''' node. Field 0 is the ID, 1 the rain gauge, 2 the outlet node, 3 the area, 4 a percentage, 5
    ''' the width and 6 the slope.
    ''' </summary>
    Private Function ReadSection_SUBCATCHMENTS(ByVal arrFileLines As String(), ByVal position As Integer, ByRef sTablePovodi As IFeatureTable, ByRef sTableUzel As IFeatureTable) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "SUBCATCHMENTS")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim strLine, strComment As String
            strLine = String.Empty
            strComment = String.Empty
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}

            Dim catchmentID, junctionID As String
            catchmentID = String.Empty
            junctionID = String.Empty

            Dim area, x0, dSide As Double
            area = 0
            x0 = 0
            dSide = 0

            Dim createdFeature As IFeature = Nothing

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim
                If (strLine.Length > 0) Then
                    If (strLine.Substring(0, 2).Equals(";;")) Then
                        'Comment
                        Continue For
                    ElseIf (strLine.Substring(0, 1).Equals("[")) Then
                        position = index - 1
                        Exit For
                    ElseIf (strLine.Substring(0, 1).Equals(";")) Then
                        If (strLine.Length > 1) Then
                            ' strComment is not cleared after use, so one ';' line applies to
                            ' every following row until another ';' line replaces it.
                            strComment = strLine.Substring(1)
                        Else
                            strComment = String.Empty
                        End If
                        Continue For
                    Else
                        arrField = strLine.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                        ' Rows with seven tokens or fewer are ignored.
                        If (arrField.Length > 6) Then
                            catchmentID = arrField(0)
                            junctionID = arrField(2)

                            'Nejprve si ujistuju, ze existuje uzel
                            If (sTableUzel.Feature(junctionID) Is Nothing) Then

                                ' The outlet may be listed only in a later node section. Creating
                                ' it here at the origin lets the catchment connect to it now, and
                                ' the node section then reuses this feature by ID.
                                CreateNewNode(junctionID, New unEdPoint(0, 0, 0), sTableUzel)
                            End If

                            ' The area is scaled by acre_to_hectare in US units. From here on it
                            ' is used as hectares.
                            area = StringToNumber(arrField(3))

                            If Not (SI_Units) Then
                                area *= acre_to_hectare
                            End If

                            ' A catchment with zero or negative area gets no feature at all, so
                            ' later SUBAREAS, INFILTRATION and POLYGONS rows for it find nothing.
                            If (sTableUzel.Feature(junctionID) IsNot Nothing AndAlso area > 0) Then

                                ' This is the outlet's position at this moment, normally the
                                ' origin because [COORDINATES] comes later.
                                ' UpdateCoordinatesOfCatchemnts can rebuild the square around the
                                ' node's final position.
                                Dim pt0 As unEdPoint = sTableUzel.Feature(junctionID).GraphicObject.Vertexes(0)
                                Dim lstVertexes As New List(Of unEdPoint)
                                ' 10000·area square metres gives the side of a square of that
                                ' area, and dSide is half of it. For area 4: √40000 = 200, so
                                ' dSide = 100, and the square spans X±100 and Y±100.
                                dSide = Math.Sqrt(10000 * area) / 2

                                With pt0
                                    lstVertexes.Add(New unEdPoint(.X - dSide, .Y + dSide, .Z))
                                    lstVertexes.Add(New unEdPoint(.X + dSide, .Y + dSide, .Z))
                                    lstVertexes.Add(New unEdPoint(.X + dSide, .Y - dSide, .Z))
                                    lstVertexes.Add(New unEdPoint(.X - dSide, .Y - dSide, .Z))
                                    ' The fifth vertex repeats the first to close the ring.
                                    lstVertexes.Add(New unEdPoint(.X - dSide, .Y + dSide, .Z))
                                End With

                                ' The current feature count is passed as the numeric ID, and the
                                ' catchment name goes alongside it.
                                createdFeature = CreateNewRegionFeature(sTablePovodi.Features.Count, catchmentID, lstVertexes)

                                If (createdFeature IsNot Nothing) Then
                                    sTablePovodi.FeatureAdd(createdFeature)

                                    If (createdFeature IsNot Nothing) Then

                                        Dim rowData As DataRow = createdFeature.DataRow
                                        rowData.Item("plocha") = area

                                        ' The percentage becomes a fraction: 35 → 0.35. A value
                                        ' that does not parse gives 0.
                                        If (Double.TryParse(StringToNumber(arrField(4)), x0)) Then
                                            x0 = x0 / 100  'percents
                                        Else
                                            x0 = 0
                                        End If

                                        rowData.Item("kf") = x0

                                        If (strComment.Length > 0) Then
                                            rowData.Item("poznamka") = strComment
                                        End If

                                        ' The optional columns are written only if the catchment
                                        ' table has them, so the import works with tables that
                                        ' lack them.
                                        If (sTablePovodi.DataTable.Columns.Contains("sc_raingage")) Then
                                            If (arrField(1).Length > 0) Then
                                                rowData.Item("sc_raingage") = arrField(1)
                                            End If
                                        End If

                                        If (sTablePovodi.DataTable.Columns.Contains("sc_width")) Then
                                            ' x0 is reused for the width, which is converted from
                                            ' feet in US units. An unparsable width leaves the
                                            ' column unset.
                                            If (Double.TryParse(StringToNumber(arrField(5)), x0)) Then
                                                If Not (SI_Units) Then
                                                    x0 *= foot_to_meter
                                                End If
                                                rowData.Item("sc_width") = x0
                                            End If
                                        End If

                                        If (sTablePovodi.DataTable.Columns.Contains("sc_slope")) Then
                                            If (Double.TryParse(StringToNumber(arrField(6)), x0)) Then
                                                rowData.Item("sc_slope") = x0
                                            End If
                                        End If

                                        ' The outlet is linked by ID.
                                        ' UpdateCoordinatesOfCatchemnts later follows this
                                        ' connection to find the node.
                                        createdFeature.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", junctionID)

                                        rowData.Item("DATUM") = Date.Now

                                    End If
                                End If
                            End If

                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_SUBCATCHMENTS", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Fills optional columns of catchments that already exist. Field 0 is the ID, fields 1–6 are
    ''' required and field 7 is optional. Rows whose ID is unknown, including rows for zero-area
    ''' catchments that never got a feature, are skipped.
    ''' </summary>
    Private Function ReadSection_SUBAREAS(ByVal arrFileLines As String(), ByVal position As Integer, ByRef sTablePovodi As IFeatureTable) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "SUBAREAS")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim strLine As String = String.Empty
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}

            Dim createdBasin As DataRow = Nothing

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim
                If (strLine.Length > 0) Then

                    'komentarz nezahrnuju
                    If (strLine.Substring(0, 2).Equals(";;")) Then
                        Continue For
                    End If

                    ' Only ';;' lines are skipped as comments. A single ';' line goes through the
                    ' lookup below and is used only if its first token names a catchment.
                    If (strLine.Substring(0, 1).Equals("[")) Then
                        position = index - 1
                        Exit For
                    End If

                    ' Fields 1–6 are read by position, so each data row needs at least seven
                    ' tokens.
                    arrField = strLine.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                    If (sTablePovodi.Feature(arrField(0)) IsNot Nothing) Then
                        createdBasin = sTablePovodi.Feature(arrField(0)).DataRow
                        Dim tmp_value As Double = 0

                        If (sTablePovodi.DataTable.Columns.Contains("sa_n_imperv")) Then
                            ' A value that does not parse leaves its column unchanged, and the
                            ' other columns are still written.
                            If (Double.TryParse(StringToNumber(arrField(1)), tmp_value)) Then
                                createdBasin.Item("sa_n_imperv") = tmp_value
                            End If
                        End If

                        If (sTablePovodi.DataTable.Columns.Contains("sa_n_perv")) Then
                            If (Double.TryParse(StringToNumber(arrField(2)), tmp_value)) Then
                                createdBasin.Item("sa_n_perv") = tmp_value
                            End If
                        End If

                        If (sTablePovodi.DataTable.Columns.Contains("sa_s_imperv")) Then
                            If (Double.TryParse(StringToNumber(arrField(3)), tmp_value)) Then
                                createdBasin.Item("sa_s_imperv") = tmp_value
                            End If
                        End If

                        If (sTablePovodi.DataTable.Columns.Contains("sa_s_perv")) Then
                            If (Double.TryParse(StringToNumber(arrField(4)), tmp_value)) Then
                                createdBasin.Item("sa_s_perv") = tmp_value
                            End If
                        End If

                        If (sTablePovodi.DataTable.Columns.Contains("sa_pct_zero_imperv")) Then
                            If (Double.TryParse(StringToNumber(arrField(5)), tmp_value)) Then
                                createdBasin.Item("sa_pct_zero_imperv") = tmp_value
                            End If
                        End If

                        If (sTablePovodi.DataTable.Columns.Contains("sa_routing")) Then
                            If (arrField(6).Length > 0) Then
                                createdBasin.Item("sa_routing") = arrField(6)
                            End If
                        End If

                        ' The eighth field is optional and is read only when the row has it.
                        If (arrField.Count > 7) Then
                            If (sTablePovodi.DataTable.Columns.Contains("sa_pct_routed")) Then
                                If (Double.TryParse(StringToNumber(arrField(7)), tmp_value)) Then
                                    createdBasin.Item("sa_pct_routed") = tmp_value
                                End If
                            End If
                        End If

                    End If

                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_SUBAREAS", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Writes up to five infiltration parameters onto catchments that already exist. Parameters 1,
    ''' 2 and 5 are converted from inches in US units and then divided by 1000. Parameters 3 and 4
    ''' are stored as read.
    ''' </summary>
    Private Function ReadSection_INFILTRATION(ByVal arrFileLines As String(), ByVal position As Integer, ByRef sTablePovodi As IFeatureTable) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "INFILTRATION")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim strLine As String = String.Empty
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}

            Dim createdBasin As DataRow = Nothing

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim
                If (strLine.Length > 0) Then

                    'komentarz nezahrnuju
                    If (strLine.Substring(0, 2).Equals(";;")) Then
                        Continue For
                    End If

                    If (strLine.Substring(0, 1).Equals("[")) Then
                        position = index - 1
                        Exit For
                    End If

                    arrField = strLine.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                    If (sTablePovodi.Feature(arrField(0)) IsNot Nothing) Then
                        createdBasin = sTablePovodi.Feature(arrField(0)).DataRow
                        Dim tmp_value As Double = 0

                        If (sTablePovodi.DataTable.Columns.Contains("si_param1")) Then
                            If (Double.TryParse(StringToNumber(arrField(1)), tmp_value)) Then
                                ' Under CURVE_NUMBER the first value is not treated as a length,
                                ' so only the division below applies.
                                If Not (InfiltrationModel.Equals("CURVE_NUMBER")) Then
                                    If Not (SI_Units) Then
                                        tmp_value *= inch_to_milimeter
                                    End If
                                End If
                                ' The division by 1000 applies in every model. In SI, 75 → 0.075.
                                ' In US units under HORTON, 3 → 76.2 → 0.0762. Under CURVE_NUMBER,
                                ' 70 → 0.07.
                                createdBasin.Item("si_param1") = tmp_value / 1000
                            End If
                        End If

                        If (sTablePovodi.DataTable.Columns.Contains("si_param2")) Then
                            If (Double.TryParse(StringToNumber(arrField(2)), tmp_value)) Then
                                If Not (SI_Units) Then
                                    tmp_value *= inch_to_milimeter
                                End If
                                ' The second parameter is converted from inches in US units
                                ' whatever the infiltration model.
                                createdBasin.Item("si_param2") = tmp_value / 1000
                            End If
                        End If

                        If (sTablePovodi.DataTable.Columns.Contains("si_param3")) Then
                            If (Double.TryParse(StringToNumber(arrField(3)), tmp_value)) Then
                                createdBasin.Item("si_param3") = tmp_value
                            End If
                        End If

                        ' Parameters 4 and 5 are read only from rows with more than four fields.
                        If (arrField.Count > 4) Then
                            If (sTablePovodi.DataTable.Columns.Contains("si_param4")) Then
                                If (Double.TryParse(StringToNumber(arrField(4)), tmp_value)) Then
                                    createdBasin.Item("si_param4") = tmp_value
                                End If
                            End If
                            If (sTablePovodi.DataTable.Columns.Contains("si_param5")) Then
                                If (Double.TryParse(StringToNumber(arrField(5)), tmp_value)) Then
                                    If Not (SI_Units) Then
                                        tmp_value *= inch_to_milimeter
                                    End If
                                    createdBasin.Item("si_param5") = tmp_value / 1000
                                End If
                            End If
                        End If

                    End If

                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_INFILTRATION", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Sets invert and surface levels on junction nodes, creating a node at the origin if
    ''' SUBCATCHMENTS has not already done so. Field 1 is the invert, and field 2 is the optional
    ''' maximum depth.
    ''' </summary>
    Private Function ReadSection_JUNCTIONS(ByVal arrFileLines As String(), ByVal position As Integer, ByRef sTableUzel As IFeatureTable) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "JUNCTIONS")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim strLine, strComment As String
            strLine = String.Empty
            strComment = String.Empty
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}
            Dim createdFeature As IFeature = Nothing
            Dim createdRow As DataRow = Nothing
            Dim invertElevation, maxDepth As Double

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim
                If (strLine.Length > 0) Then
                    If (strLine.Substring(0, 2).Equals(";;")) Then
                        'Comment
                        Continue For
                    ElseIf (strLine.Substring(0, 1).Equals("[")) Then
                        position = index - 1
                        Exit For
                    ElseIf (strLine.Substring(0, 1).Equals(";")) Then
                        If (strLine.Length > 1) Then
                            strComment = strLine.Substring(1)
                        Else
                            strComment = String.Empty
                        End If
                        Continue For
                    Else
                        arrField = strLine.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                        ' A node created earlier as a catchment outlet is reused, so it keeps its
                        ' connections and gets its levels here.
                        If (sTableUzel.Feature(arrField(0)) IsNot Nothing) Then
                            createdFeature = sTableUzel.Feature(arrField(0))
                        Else
                            createdFeature = CreateNewNode(arrField(0), New unEdPoint(0, 0, 0), sTableUzel)
                        End If

                        createdRow = createdFeature.DataRow

                        invertElevation = StringToNumber(arrField(1))

                        If Not (SI_Units) Then
                            invertElevation *= foot_to_meter
                        End If

                        'UOffset Of Node is allways zero in Storm&Sewer, because i insert a crated value on the basis of the inverElevation
                        'All ZoffSets in Storm&Sewer were changed by the same offset
                        createdRow.Item("dno") = invertElevation
                        ' The default surface is two above the invert. It is used when the row has
                        ' no depth field or a depth of zero or less.
                        createdRow.Item("teren") = invertElevation + 2

                        If (arrField.Length > 2) Then
                            maxDepth = StringToNumber(arrField(2))
                            If Not (SI_Units) Then
                                maxDepth *= foot_to_meter
                            End If

                            ' Invert 100.5 with depth 3 gives "teren" 103.5. Depth 0 keeps 102.5.
                            If (maxDepth > 0) Then
                                createdRow.Item("teren") = invertElevation + maxDepth
                            End If
                        End If

                        If (strComment.Length > 0) Then
                            createdRow.Item("poznamka") = strComment
                        End If

                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_JUNCTIONS", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Turns outfall rows into nodes with subtype 300. The outfall type and its arguments go into
    ''' "poznamka" as text.
    ''' </summary>
    Private Function ReadSection_OUTFALLS(ByVal arrFileLines As String(), ByVal position As Integer, ByRef sTableUzel As IFeatureTable) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "OUTFALLS")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim strLine, strComment, strDescription As String
            strLine = String.Empty
            strComment = String.Empty
            strDescription = String.Empty
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}
            Dim createdFeature As IFeature = Nothing
            Dim createdRow As DataRow = Nothing
            Dim invertElevation, maxDepth As Double

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim
                If (strLine.Length > 0) Then
                    If (strLine.Substring(0, 2).Equals(";;")) Then
                        'Comment
                        Continue For
                    ElseIf (strLine.Substring(0, 1).Equals("[")) Then
                        position = index - 1
                        Exit For
                    ElseIf (strLine.Substring(0, 1).Equals(";")) Then
                        If (strLine.Length > 1) Then
                            strComment = strLine.Substring(1)
                        Else
                            strComment = String.Empty
                        End If
                        Continue For
                    Else
                        arrField = strLine.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                        If (sTableUzel.Feature(arrField(0)) IsNot Nothing) Then
                            createdFeature = sTableUzel.Feature(arrField(0))
                        Else
                            createdFeature = CreateNewNode(arrField(0), New unEdPoint(0, 0, 0), sTableUzel)
                        End If

                        ' Subtype 300 overrides the 100 that CreateNewNode assigns.
                        createdFeature.SubType = 300

                        createdRow = createdFeature.DataRow

                        invertElevation = StringToNumber(arrField(1))

                        If Not (SI_Units) Then
                            invertElevation *= foot_to_meter
                        End If

                        'UOffset Of Node is allways zero in Storm&Sewer, because i insert a crated value on the basis of the inverElevation
                        'All ZoffSets in Storm&Sewer were changed by the same offset
                        createdRow.Item("dno") = invertElevation
                        ' The surface is always one above the invert for outfalls.
                        createdRow.Item("teren") = invertElevation + 1

                        ' Each type reads a different number of fields. FIXED also converts its
                        ' stage: 10 in US units gives "h:3.048m". A type not listed here adds no
                        ' new description text.
                        Select Case arrField(2)
                            Case "FREE", "NORMAL"
                                strDescription = String.Format("type:{0}, gates:{1}", arrField(2), arrField(3))
                            Case "FIXED"
                                maxDepth = StringToNumber(arrField(3))
                                If Not (SI_Units) Then
                                    maxDepth *= foot_to_meter
                                End If
                                strDescription = String.Format("type:{0}, h:{1}m, gates:{2}", arrField(2), maxDepth, arrField(4))
                            Case "TIDAL"
                                strDescription = String.Format("type:{0}, curve:{1}, gates:{2}", arrField(2), arrField(3), arrField(4))
                            Case "TIMESERIES"
                                strDescription = String.Format("type:{0}, ts:{1}, gates:{2}", arrField(2), arrField(3), arrField(4))
                        End Select

                        If (strComment.Length > 0) Then
                            ' The description comes first, then the ';' comment, joined by "; ".
                            createdRow.Item("poznamka") = String.Concat(strDescription, "; ", strComment)
                        Else
                            createdRow.Item("poznamka") = strDescription
                        End If

                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_OUTFALLS", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Marks divider nodes with subtype 220, sets the surface two above the invert and records
    ''' field 3 followed by field 2 as text.
    ''' </summary>
    Private Function ReadSection_DIVIDERS(ByVal arrFileLines As String(), ByVal position As Integer, ByRef sTableUzel As IFeatureTable) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "DIVIDERS")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim strLine, strComment As String
            strLine = String.Empty
            strComment = String.Empty
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}
            Dim createdFeature As IFeature = Nothing
            Dim createdRow As DataRow = Nothing
            Dim invertElevation As Double

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim
                If (strLine.Length > 0) Then
                    If (strLine.Substring(0, 2).Equals(";;")) Then
                        'Comment
                        Continue For
                    ElseIf (strLine.Substring(0, 1).Equals("[")) Then
                        position = index - 1
                        Exit For
                    ElseIf (strLine.Substring(0, 1).Equals(";")) Then
                        If (strLine.Length > 1) Then
                            strComment = strLine.Substring(1)
                        Else
                            strComment = String.Empty
                        End If
                        Continue For
                    Else
                        arrField = strLine.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                        If (sTableUzel.Feature(arrField(0)) IsNot Nothing) Then
                            createdFeature = sTableUzel.Feature(arrField(0))
                        Else
                            createdFeature = CreateNewNode(arrField(0), New unEdPoint(0, 0, 0), sTableUzel)
                        End If

                        createdFeature.SubType = 220

                        createdRow = createdFeature.DataRow

                        invertElevation = StringToNumber(arrField(1))

                        If Not (SI_Units) Then
                            invertElevation *= foot_to_meter
                        End If

                        createdRow.Item("dno") = invertElevation
                        createdRow.Item("teren") = invertElevation + 2
                        ' Field 3 is written before field 2 in the text.
                        createdRow.Item("poznamka") = String.Format("DIVIDER: {0} TO {1}", arrField(3), arrField(2))

                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_DIVIDERS", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Marks storage nodes with subtype 210 and sets the surface to invert plus maximum depth, for
    ''' example 95 + 4 → 99. A TABULAR storage stores its curve name in "poznamka". A FUNCTIONAL
    ''' storage builds its depth table at once.
    ''' </summary>
    Private Function ReadSection_STORAGE(ByVal arrFileLines As String(), ByVal position As Integer, ByRef sTableUzel As IFeatureTable) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "STORAGE")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim strLine, strComment As String
            strLine = String.Empty
            strComment = String.Empty
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}
            Dim createdFeature As IFeature = Nothing
            Dim createdRow As DataRow = Nothing
            Dim invertElevation, maxDepth As Double
            invertElevation = 0
            maxDepth = 0

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim
                If (strLine.Length > 0) Then
                    If (strLine.Substring(0, 2).Equals(";;")) Then
                        'Comment
                        Continue For
                    ElseIf (strLine.Substring(0, 1).Equals("[")) Then
                        position = index - 1
                        Exit For
                    ElseIf (strLine.Substring(0, 1).Equals(";")) Then
                        If (strLine.Length > 1) Then
                            strComment = strLine.Substring(1)
                        Else
                            strComment = String.Empty
                        End If
                        Continue For
                    Else
                        arrField = strLine.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                        If (sTableUzel.Feature(arrField(0)) IsNot Nothing) Then
                            createdFeature = sTableUzel.Feature(arrField(0))
                        Else
                            createdFeature = CreateNewNode(arrField(0), New unEdPoint(0, 0, 0), sTableUzel)
                        End If

                        createdFeature.SubType = 210

                        createdRow = createdFeature.DataRow

                        invertElevation = StringToNumber(arrField(1))

                        If Not (SI_Units) Then
                            invertElevation *= foot_to_meter
                        End If

                        createdRow.Item("dno") = invertElevation

                        maxDepth = StringToNumber(arrField(2))
                        If Not (SI_Units) Then
                            maxDepth *= foot_to_meter
                        End If

                        createdRow.Item("teren") = invertElevation + maxDepth

                        If (String.Equals(arrField(4), "TABULAR")) Then
                            ' The curve name must be stored exactly. InsertNewStorageToDataTable
                            ' later selects a subtype-210 node whose "poznamka" equals the curve
                            ' ID, so [STORAGE] has to come before [CURVES].
                            createdRow.Item("poznamka") = arrField(5)
                        ElseIf (String.Equals(arrField(4), "FUNCTIONAL")) Then
                            ' Field 7 is the constant, field 5 the coefficient and field 6 the
                            ' exponent, in the order of the formula text.
                            createdRow.Item("poznamka") = String.Format("AREA = {0} + {1} * (DEPTH ^ {2})", arrField(7), arrField(5), arrField(6))
                            ' The raw strings are passed on. The functional overload parses them
                            ' and applies the unit conversion itself.
                            InsertNewStorageToDataTable(arrField(0), arrField(1), arrField(2), arrField(7), arrField(5), arrField(6))
                        End If

                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_STORAGE", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Creates each conduit as a two-point line between its end nodes. Field 3 is the length, 4
    ''' goes to "c_material", and 5 and 6 are the inlet and outlet offsets. PUMPS, ORIFICES, WEIRS
    ''' and OUTLETS below follow the same lookup, creation and connection steps.
    ''' </summary>
    Private Function ReadSection_CONDUITS(ByVal arrFileLines As String(), ByVal position As Integer, ByRef sTableUsek As IFeatureTable, ByRef sTableUzel As IFeatureTable) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "CONDUITS")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim strLine, strComment, line_id, from_point, to_point As String
            strLine = String.Empty
            strComment = String.Empty
            line_id = String.Empty
            from_point = String.Empty
            to_point = String.Empty
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}
            Dim arrPoints As List(Of unEdPoint) = Nothing

            Dim createdFeature As IFeature = Nothing
            Dim createdRow As DataRow = Nothing
            Dim ground, offset_from, offset_to, length As Double
            ground = 0
            offset_from = 0
            offset_to = 0
            length = 0

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim
                If (strLine.Length > 0) Then
                    If (strLine.Substring(0, 2).Equals(";;")) Then
                        'Comment
                        Continue For
                    ElseIf (strLine.Substring(0, 1).Equals("[")) Then
                        position = index - 1
                        Exit For
                    ElseIf (strLine.Substring(0, 1).Equals(";")) Then
                        If (strLine.Length > 1) Then
                            strComment = strLine.Substring(1)
                        Else
                            strComment = String.Empty
                        End If
                        Continue For
                    Else
                        arrField = strLine.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                        line_id = arrField(0)
                        from_point = arrField(1)
                        to_point = arrField(2)

                        arrPoints = New List(Of unEdPoint)

                        ' Both end nodes must already exist. Otherwise the row is skipped without
                        ' a message and no later section creates the link.
                        If (sTableUzel.Feature(from_point) IsNot Nothing) Then
                            ' The line starts at the nodes' current first vertices, usually the
                            ' origin at this point. UpdateCoordinatesOfEdgeFeatures moves these
                            ' endpoints after [COORDINATES].
                            arrPoints.Add(New unEdPoint(sTableUzel.Feature(from_point).GraphicObject.Vertexes(0)))

                            If (sTableUzel.Feature(to_point) IsNot Nothing) Then
                                arrPoints.Add(New unEdPoint(sTableUzel.Feature(to_point).GraphicObject.Vertexes(0)))

                                ' The current feature count is passed as the numeric ID, and the
                                ' conduit name goes alongside it.
                                createdFeature = CreateNewEdgeFeature(sTableUsek.Features.Count, line_id, arrPoints)

                                sTableUsek.FeatureAdd(createdFeature)

                                If (createdFeature IsNot Nothing) Then

                                    createdFeature.SubType = 10

                                    createdRow = createdFeature.DataRow

                                    ' A length that does not parse leaves "delka" unset.
                                    If (Double.TryParse(StringToNumber(arrField(3)), length)) Then
                                        If Not (SI_Units) Then
                                            length *= foot_to_meter
                                        End If
                                        createdRow.Item("delka") = length
                                    End If

                                    createdRow.Item("c_material") = arrField(4)

                                    If (Double.TryParse(StringToNumber(arrField(5)), offset_from)) Then
                                        If Not (SI_Units) Then
                                            offset_from *= foot_to_meter
                                        End If
                                        'UOffset Of Node is allways zero in Storm&Sewer, because i insert a crated value on the basis of the inverElevation
                                        'All ZoffSets in Storm&Sewer were changed by the same offset
                                        If (LinkOffset_Depth) Then
                                            ' In depth mode the offset is added to the upstream
                                            ' node's "dno": dno 100.0 with offset 0.5 gives "vtok"
                                            ' 100.5. This is why the node sections have to be read
                                            ' first.
                                            ground = CDbl(sTableUzel.Feature(from_point).DataRow.Item("dno"))
                                            offset_from += ground
                                        End If
                                        createdRow.Item("vtok") = offset_from
                                    End If

                                    If (Double.TryParse(StringToNumber(arrField(6)), offset_to)) Then
                                        If Not (SI_Units) Then
                                            offset_to *= foot_to_meter
                                        End If
                                        If (LinkOffset_Depth) Then
                                            ' The outlet offset is taken relative to the
                                            ' downstream node's "dno" in the same way.
                                            ground = CDbl(sTableUzel.Feature(to_point).DataRow.Item("dno"))
                                            offset_to += ground
                                        End If
                                        createdRow.Item("vytok") = offset_to
                                    End If

                                    If (strComment.Length > 0) Then
                                        createdRow.Item("poznamka") = strComment
                                    End If

                                    'Pridani napojovych uzlu
                                    createdFeature.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", from_point)
                                    ' UpdateCoordinatesOfEdgeFeatures follows these two
                                    ' connections to move the endpoints onto the nodes.
                                    createdFeature.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", to_point)

                                    createdRow.Item("DATUM") = Date.Now
                                End If
                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_CONDUITS", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Creates pumps in the pump table with subtype 2. The curve name goes into "c_qh_nazev", and
    ''' optional switch depths become absolute levels above the inlet node.
    ''' </summary>
    Private Function ReadSection_PUMPS(ByVal arrFileLines As String(), ByVal position As Integer, ByRef sTableCS As IFeatureTable, ByRef sTableUzel As IFeatureTable) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "PUMPS")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim strLine, strComment As String
            strLine = String.Empty
            strComment = String.Empty
            Dim line_id As String = String.Empty
            Dim from_point As String = String.Empty
            Dim to_point As String = String.Empty
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}
            Dim arrPoints As List(Of unEdPoint) = Nothing

            Dim createdFeature As IFeature = Nothing
            Dim createdRow As DataRow = Nothing
            Dim ground, invertElevation As Double
            ground = 0
            invertElevation = 0

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim
                If (strLine.Length > 0) Then
                    If (strLine.Substring(0, 2).Equals(";;")) Then
                        'Comment
                        Continue For
                    ElseIf (strLine.Substring(0, 1).Equals("[")) Then
                        position = index - 1
                        Exit For
                    ElseIf (strLine.Substring(0, 1).Equals(";")) Then
                        If (strLine.Length > 1) Then
                            strComment = strLine.Substring(1)
                        Else
                            strComment = String.Empty
                        End If
                        Continue For
                    Else
                        arrField = strLine.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                        line_id = arrField(0)
                        from_point = arrField(1)
                        to_point = arrField(2)

                        arrPoints = New List(Of unEdPoint)

                        If (sTableUzel.Feature(from_point) IsNot Nothing) Then
                            arrPoints.Add(New unEdPoint(sTableUzel.Feature(from_point).GraphicObject.Vertexes(0)))

                            If (sTableUzel.Feature(to_point) IsNot Nothing) Then
                                arrPoints.Add(New unEdPoint(sTableUzel.Feature(to_point).GraphicObject.Vertexes(0)))

                                createdFeature = CreateNewEdgeFeature(sTableCS.Features.Count, line_id, arrPoints)

                                sTableCS.FeatureAdd(createdFeature)

                                If (createdFeature IsNot Nothing) Then

                                    createdFeature.SubType = 2

                                    createdRow = createdFeature.DataRow

                                    createdRow.Item("c_qh_nazev") = arrField(3)

                                    If (arrField.Count > 5) Then
                                        ' Fields 5 and 6 are always depths above the inlet node's
                                        ' "dno", whatever LINK_OFFSETS says: dno 98 with depth 1.2
                                        ' gives "zap_hladina" 99.2.
                                        ground = CDbl(sTableUzel.Feature(from_point).DataRow.Item("dno"))

                                        invertElevation = StringToNumber(arrField(5))
                                        If Not (SI_Units) Then
                                            invertElevation *= foot_to_meter
                                        End If
                                        createdRow.Item("zap_hladina") = ground + invertElevation

                                        invertElevation = StringToNumber(arrField(6))
                                        If Not (SI_Units) Then
                                            invertElevation *= foot_to_meter
                                        End If
                                        createdRow.Item("vyp_hladina") = ground + invertElevation
                                    End If

                                    If (strComment.Length > 0) Then
                                        createdRow.Item("poznamka") = strComment
                                    End If

                                    'Pridani napojovych uzlu
                                    createdFeature.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", from_point)
                                    createdFeature.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", to_point)

                                    createdRow.Item("DATUM") = Date.Now
                                End If
                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_PUMPS", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Creates orifices in their own table. Field 3 sets the subtype, field 4 is the crest offset
    ''' and field 5 is copied without conversion.
    ''' </summary>
    Private Function ReadSection_ORIFICES(ByVal arrFileLines As String(), ByVal position As Integer, ByRef sTableOtvor As IFeatureTable, ByRef sTableUzel As IFeatureTable) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "ORIFICES")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim strLine, strComment As String
            strLine = String.Empty
            strComment = String.Empty
            Dim line_id As String = String.Empty
            Dim from_point As String = String.Empty
            Dim to_point As String = String.Empty
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}
            Dim arrPoints As List(Of unEdPoint) = Nothing

            Dim createdFeature As IFeature = Nothing
            Dim createdRow As DataRow = Nothing
            Dim ground, invertElevation As Double
            ground = 0
            invertElevation = 0

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim
                If (strLine.Length > 0) Then
                    If (strLine.Substring(0, 2).Equals(";;")) Then
                        'Comment
                        Continue For
                    ElseIf (strLine.Substring(0, 1).Equals("[")) Then
                        position = index - 1
                        Exit For
                    ElseIf (strLine.Substring(0, 1).Equals(";")) Then
                        If (strLine.Length > 1) Then
                            strComment = strLine.Substring(1)
                        Else
                            strComment = String.Empty
                        End If
                        Continue For
                    Else
                        arrField = strLine.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                        line_id = arrField(0)
                        from_point = arrField(1)
                        to_point = arrField(2)

                        arrPoints = New List(Of unEdPoint)

                        If (sTableUzel.Feature(from_point) IsNot Nothing) Then
                            arrPoints.Add(New unEdPoint(sTableUzel.Feature(from_point).GraphicObject.Vertexes(0)))

                            If (sTableUzel.Feature(to_point) IsNot Nothing) Then
                                arrPoints.Add(New unEdPoint(sTableUzel.Feature(to_point).GraphicObject.Vertexes(0)))

                                createdFeature = CreateNewEdgeFeature(sTableOtvor.Features.Count, line_id, arrPoints)

                                sTableOtvor.FeatureAdd(createdFeature)

                                If (createdFeature IsNot Nothing) Then

                                    createdFeature.SubType = 1

                                    createdRow = createdFeature.DataRow
                                    ' Profile type 4 is only the starting value. XSECTIONS later
                                    ' overwrites it for CIRCULAR and RECT_CLOSED orifices.
                                    createdRow.Item("c_profil_typ") = 4

                                    ' SIDE gives subtype 1, and any other value gives 2, so the 1
                                    ' assigned just above takes effect only for SIDE.
                                    If (String.Equals(arrField(3), "SIDE")) Then
                                        createdFeature.SubType = 1
                                    Else
                                        createdFeature.SubType = 2
                                    End If

                                    invertElevation = StringToNumber(arrField(4))
                                    If Not (SI_Units) Then
                                        invertElevation *= foot_to_meter
                                    End If
                                    If (LinkOffset_Depth) Then
                                        ground = CDbl(sTableUzel.Feature(from_point).DataRow.Item("dno"))
                                        invertElevation += ground
                                    End If
                                    ' In depth mode the crest is the offset added to the inlet
                                    ' node's "dno".
                                    createdRow.Item("uroven_hrany") = invertElevation

                                    invertElevation = StringToNumber(arrField(5))
                                    ' Field 5 is stored as read, with no unit conversion.
                                    createdRow.Item("vypocet_hodnota") = invertElevation

                                    If (strComment.Length > 0) Then
                                        createdRow.Item("poznamka") = strComment
                                    End If

                                    'Pridani napojovych uzlu
                                    createdFeature.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", from_point)
                                    createdFeature.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", to_point)

                                    createdRow.Item("DATUM") = Date.Now
                                End If
                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_ORIFICES", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Creates weirs in the weir table, which outlets share. The defaults are subtype 2, profile
    ''' type 2 and calculation type 5, and the weir type in field 3 can change them.
    ''' </summary>
    Private Function ReadSection_WEIRS(ByVal arrFileLines As String(), ByVal position As Integer, ByRef sTableOK As IFeatureTable, ByRef sTableUzel As IFeatureTable) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "WEIRS")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim strLine, strComment As String
            strLine = String.Empty
            strComment = String.Empty
            Dim line_id As String = String.Empty
            Dim from_point As String = String.Empty
            Dim to_point As String = String.Empty
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}
            Dim arrPoints As List(Of unEdPoint) = Nothing

            Dim createdFeature As IFeature = Nothing
            Dim createdRow As DataRow = Nothing
            Dim ground, invertElevation As Double
            ground = 0
            invertElevation = 0

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim
                If (strLine.Length > 0) Then
                    If (strLine.Substring(0, 2).Equals(";;")) Then
                        'Comment
                        Continue For
                    ElseIf (strLine.Substring(0, 1).Equals("[")) Then
                        position = index - 1
                        Exit For
                    ElseIf (strLine.Substring(0, 1).Equals(";")) Then
                        If (strLine.Length > 1) Then
                            strComment = strLine.Substring(1)
                        Else
                            strComment = String.Empty
                        End If
                        Continue For
                    Else
                        arrField = strLine.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                        line_id = arrField(0)
                        from_point = arrField(1)
                        to_point = arrField(2)

                        arrPoints = New List(Of unEdPoint)

                        If (sTableUzel.Feature(from_point) IsNot Nothing) Then
                            arrPoints.Add(New unEdPoint(sTableUzel.Feature(from_point).GraphicObject.Vertexes(0)))

                            If (sTableUzel.Feature(to_point) IsNot Nothing) Then
                                arrPoints.Add(New unEdPoint(sTableUzel.Feature(to_point).GraphicObject.Vertexes(0)))

                                createdFeature = CreateNewEdgeFeature(sTableOK.Features.Count, line_id, arrPoints)

                                sTableOK.FeatureAdd(createdFeature)

                                If (createdFeature IsNot Nothing) Then

                                    createdFeature.SubType = 2

                                    createdRow = createdFeature.DataRow
                                    createdRow.Item("c_profil_typ") = 2
                                    createdRow.Item("c_vypocet_typ") = 5

                                    ' SIDEFLOW changes only the subtype, while V-NOTCH and
                                    ' TRAPEZOIDAL change only the profile type. Any other type
                                    ' keeps the defaults.
                                    Select Case arrField(3)
                                        Case "SIDEFLOW"
                                            createdFeature.SubType = 1
                                        Case "V-NOTCH"
                                            createdRow.Item("c_profil_typ") = 3
                                        Case "TRAPEZOIDAL"
                                            createdRow.Item("c_profil_typ") = 3
                                    End Select

                                    invertElevation = StringToNumber(arrField(4))
                                    If Not (SI_Units) Then
                                        invertElevation *= foot_to_meter
                                    End If
                                    If (LinkOffset_Depth) Then
                                        ground = CDbl(sTableUzel.Feature(from_point).DataRow.Item("dno"))
                                        invertElevation += ground
                                    End If
                                    ' In depth mode the crest height is added to the inlet node's
                                    ' "dno", as for orifices.
                                    createdRow.Item("uroven_hrany") = invertElevation

                                    invertElevation = StringToNumber(arrField(5))
                                    ' Field 5 is stored as read, with no unit conversion.
                                    createdRow.Item("vypocet_hodnota") = invertElevation

                                    If (strComment.Length > 0) Then
                                        createdRow.Item("poznamka") = strComment
                                    End If

                                    'Pridani napojovych uzlu
                                    createdFeature.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", from_point)
                                    createdFeature.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", to_point)

                                    createdRow.Item("DATUM") = Date.Now
                                End If
                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_WEIRS", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Outlets share the weir table but get calculation type 4. Their curve kind decides which
    ''' fields follow the offset.
    ''' </summary>
    Private Function ReadSection_OUTLETS(ByVal arrFileLines As String(), ByVal position As Integer, ByRef sTableOK As IFeatureTable, ByRef sTableUzel As IFeatureTable) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "OUTLETS")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim strLine, strComment As String
            strLine = String.Empty
            strComment = String.Empty
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}
            Dim arrPoints As List(Of unEdPoint) = Nothing

            Dim line_id, from_point, to_point As String
            line_id = String.Empty
            from_point = String.Empty
            to_point = String.Empty

            Dim createdFeature As IFeature = Nothing
            Dim createdRow As DataRow = Nothing
            Dim ground, invertElevation As Double
            ground = 0
            invertElevation = 0

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim
                If (strLine.Length > 0) Then
                    If (strLine.Substring(0, 2).Equals(";;")) Then
                        'Comment
                        Continue For
                    ElseIf (strLine.Substring(0, 1).Equals("[")) Then
                        position = index - 1
                        Exit For
                    ElseIf (strLine.Substring(0, 1).Equals(";")) Then
                        If (strLine.Length > 1) Then
                            strComment = strLine.Substring(1)
                        Else
                            strComment = String.Empty
                        End If
                        Continue For
                    Else
                        arrField = strLine.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                        line_id = arrField(0)
                        from_point = arrField(1)
                        to_point = arrField(2)

                        arrPoints = New List(Of unEdPoint)

                        If (sTableUzel.Feature(from_point) IsNot Nothing) Then
                            arrPoints.Add(New unEdPoint(sTableUzel.Feature(from_point).GraphicObject.Vertexes(0)))

                            If (sTableUzel.Feature(to_point) IsNot Nothing) Then
                                arrPoints.Add(New unEdPoint(sTableUzel.Feature(to_point).GraphicObject.Vertexes(0)))

                                createdFeature = CreateNewEdgeFeature(sTableOK.Features.Count, line_id, arrPoints)

                                sTableOK.FeatureAdd(createdFeature)

                                If (createdFeature IsNot Nothing) Then

                                    createdFeature.SubType = 2

                                    createdRow = createdFeature.DataRow
                                    createdRow.Item("c_profil_typ") = 2
                                    createdRow.Item("c_vypocet_typ") = 4

                                    invertElevation = StringToNumber(arrField(3))
                                    If Not (SI_Units) Then
                                        invertElevation *= foot_to_meter
                                    End If
                                    If (LinkOffset_Depth) Then
                                        ground = CDbl(sTableUzel.Feature(from_point).DataRow.Item("dno"))
                                        invertElevation += ground
                                    End If
                                    createdRow.Item("uroven_hrany") = invertElevation

                                    ' The full curve kind, such as TABULAR/DEPTH, is kept as text
                                    ' before the fields below are interpreted.
                                    createdRow.Item("poznamka") = arrField(4)

                                    ' A tabular outlet stores the curve name from field 5. A
                                    ' functional outlet stores fields 5 and 6 in "sirka" and
                                    ' "vyska", converted as lengths in US units. Any other kind
                                    ' stores neither.
                                    Select Case arrField(4)
                                        Case "TABULAR/DEPTH", "TABULAR/HEAD"
                                            createdRow.Item("c_qh_nazev") = arrField(5)
                                        Case "FUNCTIONAL/DEPTH", "FUNCTIONAL/HEAD"
                                            invertElevation = StringToNumber(arrField(5))
                                            If Not (SI_Units) Then
                                                invertElevation *= foot_to_meter
                                            End If
                                            createdRow.Item("sirka") = invertElevation
                                            invertElevation = StringToNumber(arrField(6))
                                            If Not (SI_Units) Then
                                                invertElevation *= foot_to_meter
                                            End If
                                            createdRow.Item("vyska") = invertElevation
                                    End Select

                                    createdFeature.FromConnection = objFactory.GetNewFeatureConnection("k_uzel", from_point)
                                    createdFeature.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", to_point)

                                    createdRow.Item("DATUM") = Date.Now
                                End If
                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_OUTLETS", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Applies a cross-section to an existing link, searched by ID in the conduit, weir/outlet and
    ''' orifice tables. It sets height, width, profile type and a generated profile name, and for
    ''' some shapes it also stores an outline in "c_profil_nazev".
    ''' </summary>
    Private Function ReadSection_XSECTIONS(ByVal arrFileLines As String(), ByVal position As Integer, ByRef sTableUsek As IFeatureTable,
                                           ByRef sTableOK As IFeatureTable, ByRef sTableOtvor As IFeatureTable) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "XSECTIONS")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim strLine, strComment, strProfileName As String
            strLine = String.Empty
            strComment = String.Empty
            strProfileName = String.Empty
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}
            Dim LinkID, Shape As String
            LinkID = String.Empty
            Shape = String.Empty
            Dim createdRow As DataRow = Nothing

            Dim height, width, sideSlopeLeft, sideSlopeRight As Double
            height = 0
            sideSlopeLeft = 0
            sideSlopeRight = 0

            Dim dbTableProfily As IFeatureTable
            ' The profile table is fetched here because only some shapes add outlines to it.
            dbTableProfily = unEdService.Table("c_profil_nazev")

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim
                If (strLine.Length > 0) Then
                    If (strLine.Substring(0, 2).Equals(";;")) Then
                        'Comment
                        Continue For
                    ElseIf (strLine.Substring(0, 1).Equals("[")) Then
                        position = index - 1
                        Exit For
                    ElseIf (strLine.Substring(0, 1).Equals(";")) Then
                        If (strLine.Length > 1) Then
                            strComment = strLine.Substring(1)
                        Else
                            strComment = String.Empty
                        End If
                        Continue For
                    Else
                        arrField = strLine.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                        LinkID = arrField(0)
                        ' The shape is upper-cased, so the Select Case below matches regardless of
                        ' the case in the file.
                        Shape = arrField(1).ToUpper

                        ' Conduits are searched first, then the weir/outlet table, then orifices.
                        ' An ID found in an earlier table never reaches the later ones, and
                        ' unknown IDs are ignored.
                        If (sTableUsek.Feature(LinkID) IsNot Nothing) Then
                            createdRow = sTableUsek.Feature(LinkID).DataRow

                            ' For IRREGULAR, field 2 holds a transect name rather than a height,
                            ' so "vyska" is left alone.
                            If Not (String.Equals(Shape, "IRREGULAR")) Then
                                height = StringToNumber(arrField(2))
                                If Not (SI_Units) Then
                                    height *= foot_to_meter
                                End If
                                createdRow.Item("vyska") = height
                            End If

                            ' The bare shape name is the default note, and several cases below
                            ' replace it with more detail.
                            createdRow.Item("poznamka") = Shape

                            Select Case Shape
                                Case "CUSTOM"
                                    createdRow.Item("c_profil_typ") = 0
                                    ' A CUSTOM conduit keeps profile type 0 with the curve name
                                    ' from field 3. InsertNewShapeToProfileTable later selects
                                    ' conduits by exactly this pair when the SHAPE curve is
                                    ' flushed.
                                    createdRow.Item("c_profil_nazev") = arrField(3)

                                Case "IRREGULAR"
                                    createdRow.Item("c_profil_typ") = 0
                                    ' The transect name matches the profile row that
                                    ' ReadSection_TRANSECTS stores under its X1 name.
                                    createdRow.Item("c_profil_nazev") = arrField(2)

                                Case "CIRCULAR"

                                    createdRow.Item("c_profil_typ") = 1
                                    createdRow.Item("sirka") = height
                                    ' The name is the diameter in millimetres: 0.6 gives "DN600".
                                    ' A 2 ft pipe gives 0.6096, so "DN610".
                                    createdRow.Item("c_profil_nazev") = String.Format("DN{0}", CInt(height * 1000))

                                Case "FORCE_MAIN"

                                    createdRow.Item("c_profil_typ") = 1
                                    createdRow.Item("sirka") = height
                                    createdRow.Item("c_profil_nazev") = String.Format("DN{0}", CInt(height * 1000))
                                    createdRow.Item("poznamka") = String.Format("{0} Roughness={1}", Shape, arrField(3))

                                Case "FILLED_CIRCULAR"

                                    createdRow.Item("c_profil_typ") = 1
                                    createdRow.Item("sirka") = height
                                    createdRow.Item("c_profil_nazev") = String.Format("DN{0}", CInt(height * 1000))
                                    createdRow.Item("poznamka") = String.Format("{0} Sediment Depth={1}", Shape, arrField(3))

                                Case "RECT_CLOSED"

                                    createdRow.Item("c_profil_typ") = 4
                                    width = StringToNumber(arrField(3))
                                    If Not (SI_Units) Then
                                        width *= foot_to_meter
                                    End If
                                    createdRow.Item("sirka") = width
                                    ' The name holds width and height in millimetres: width 1.2
                                    ' and height 0.8 give "RECT1200/800".
                                    createdRow.Item("c_profil_nazev") = String.Format("RECT{0}/{1}", CInt(width * 1000), CInt(height * 1000))

                                Case "RECT_OPEN"

                                    createdRow.Item("c_profil_typ") = 4
                                    width = StringToNumber(arrField(3))
                                    If Not (SI_Units) Then
                                        width *= foot_to_meter
                                    End If
                                    createdRow.Item("sirka") = width
                                    createdRow.Item("c_profil_nazev") = String.Format("RECT{0}/{1}", CInt(width * 1000), CInt(height * 1000))

                                Case "TRAPEZOIDAL"

                                    createdRow.Item("c_profil_typ") = 0
                                    width = StringToNumber(arrField(3))
                                    If Not (SI_Units) Then
                                        width *= foot_to_meter
                                    End If
                                    sideSlopeLeft = StringToNumber(arrField(4))
                                    sideSlopeRight = StringToNumber(arrField(5))

                                    'bottom width + left side slope + right side slope
                                    width += (height * sideSlopeLeft) + (height * sideSlopeRight)

                                    ' The stored width is the top width: bottom 2, height 1 and
                                    ' slopes 1.5 and 1.5 give 2 + 1.5 + 1.5 = 5, named
                                    ' "TRAP5000/1000".
                                    createdRow.Item("sirka") = width
                                    strProfileName = String.Format("TRAP{0}/{1}", CInt(width * 1000), CInt(height * 1000))
                                    createdRow.Item("c_profil_nazev") = strProfileName

                                    createdRow.Item("poznamka") = String.Format("{0} Bottom Width {1} Left Slope={2}, Right Slope={3}", Shape, arrField(3), arrField(4), arrField(5))

                                    ' sideSlopeLeft is reused to carry the converted bottom width.
                                    ' InsertNewXsectionToProfileTable passes it as the third
                                    ' argument of Create_Trapezoid, after the top width and
                                    ' height.
                                    sideSlopeLeft = StringToNumber(arrField(3))
                                    If Not (SI_Units) Then
                                        sideSlopeLeft *= foot_to_meter
                                    End If
                                    InsertNewXsectionToProfileTable(strProfileName, Shape, width, height, sideSlopeLeft, sideSlopeRight, dbTableProfily)

                                Case "TRIANGULAR"

                                    createdRow.Item("c_profil_typ") = 0
                                    width = StringToNumber(arrField(3))
                                    If Not (SI_Units) Then
                                        width *= foot_to_meter
                                    End If
                                    createdRow.Item("sirka") = width
                                    ' Width 2 and height 1 give "TRI2000/1000", and the outline
                                    ' built is a V with its apex at the bottom.
                                    strProfileName = String.Format("TRI{0}/{1}", CInt(width * 1000), CInt(height * 1000))
                                    createdRow.Item("c_profil_nazev") = strProfileName

                                    InsertNewXsectionToProfileTable(strProfileName, Shape, width, height, sideSlopeLeft, sideSlopeRight, dbTableProfily)

                                Case "HORIZ_ELLIPSE"

                                    createdRow.Item("c_profil_typ") = 0
                                    width = StringToNumber(arrField(3))
                                    If Not (SI_Units) Then
                                        width *= foot_to_meter
                                    End If
                                    createdRow.Item("sirka") = width
                                    ' Both ellipse orientations use the prefix "EL". Two ellipses
                                    ' with the same width and height therefore share one profile
                                    ' name, and only the first outline is built.
                                    strProfileName = String.Format("EL{0}/{1}", CInt(width * 1000), CInt(height * 1000))
                                    createdRow.Item("c_profil_nazev") = strProfileName
                                    createdRow.Item("poznamka") = String.Format("{0} Size Code={1}", Shape, arrField(4))

                                    InsertNewXsectionToProfileTable(strProfileName, Shape, width, height, sideSlopeLeft, sideSlopeRight, dbTableProfily)

                                Case "VERT_ELLIPSE"

                                    createdRow.Item("c_profil_typ") = 0
                                    width = StringToNumber(arrField(3))
                                    If Not (SI_Units) Then
                                        width *= foot_to_meter
                                    End If
                                    createdRow.Item("sirka") = width
                                    strProfileName = String.Format("EL{0}/{1}", CInt(width * 1000), CInt(height * 1000))
                                    createdRow.Item("c_profil_nazev") = strProfileName
                                    createdRow.Item("poznamka") = String.Format("{0} Size Code={1}", Shape, arrField(4))

                                    InsertNewXsectionToProfileTable(strProfileName, Shape, width, height, sideSlopeLeft, sideSlopeRight, dbTableProfily)

                                Case "ARCH"

                                    createdRow.Item("c_profil_typ") = 0
                                    width = StringToNumber(arrField(3))
                                    If Not (SI_Units) Then
                                        width *= foot_to_meter
                                    End If
                                    createdRow.Item("sirka") = width
                                    strProfileName = String.Format("ARCH{0}/{1}", CInt(width * 1000), CInt(height * 1000))
                                    createdRow.Item("c_profil_nazev") = strProfileName
                                    createdRow.Item("poznamka") = String.Format("{0} Size Code={1}", Shape, arrField(4))

                                    InsertNewXsectionToProfileTable(strProfileName, Shape, width, height, sideSlopeLeft, sideSlopeRight, dbTableProfily)

                                Case "PARABOLIC"

                                    createdRow.Item("c_profil_typ") = 0
                                    width = StringToNumber(arrField(3))
                                    If Not (SI_Units) Then
                                        width *= foot_to_meter
                                    End If
                                    createdRow.Item("sirka") = width
                                    ' PARABOLIC and POWER get a width and a name but no outline
                                    ' row in the profile table.
                                    createdRow.Item("c_profil_nazev") = String.Format("PARA{0}/{1}", CInt(width * 1000), CInt(height * 1000))

                                Case "POWER"

                                    createdRow.Item("c_profil_typ") = 0
                                    width = StringToNumber(arrField(3))
                                    If Not (SI_Units) Then
                                        width *= foot_to_meter
                                    End If
                                    createdRow.Item("sirka") = width
                                    createdRow.Item("c_profil_nazev") = String.Format("POW{0}/{1}", CInt(width * 1000), CInt(height * 1000))
                                    createdRow.Item("poznamka") = String.Format("{0} Exponent={1}", Shape, arrField(4))

                                Case "RECT_TRIANGULAR"

                                    createdRow.Item("c_profil_typ") = 0
                                    width = StringToNumber(arrField(3))
                                    If Not (SI_Units) Then
                                        width *= foot_to_meter
                                    End If
                                    ' The triangle height is converted as a length and passed on
                                    ' as dV1, which sets the height of the side corners of the
                                    ' outline.
                                    sideSlopeLeft = StringToNumber(arrField(4))
                                    If Not (SI_Units) Then
                                        sideSlopeLeft *= foot_to_meter
                                    End If

                                    createdRow.Item("sirka") = width
                                    strProfileName = String.Format("RECTTRI{0}/{1}", CInt(width * 1000), CInt(height * 1000))
                                    createdRow.Item("c_profil_nazev") = strProfileName
                                    createdRow.Item("poznamka") = String.Format("{0} Triangle Heigh={1}", Shape, arrField(4))

                                    InsertNewXsectionToProfileTable(strProfileName, Shape, width, height, sideSlopeLeft, sideSlopeRight, dbTableProfily)

                                Case "RECT_ROUND"

                                    createdRow.Item("c_profil_typ") = 0
                                    width = StringToNumber(arrField(3))
                                    If Not (SI_Units) Then
                                        width *= foot_to_meter
                                    End If
                                    ' The bottom radius travels as dV1. The outline builder
                                    ' derives the height of the circular segment from it.
                                    sideSlopeLeft = StringToNumber(arrField(4))
                                    If Not (SI_Units) Then
                                        sideSlopeLeft *= foot_to_meter
                                    End If

                                    createdRow.Item("sirka") = width
                                    strProfileName = String.Format("RECTROUND{0}/{1}", CInt(width * 1000), CInt(height * 1000))
                                    createdRow.Item("c_profil_nazev") = strProfileName
                                    createdRow.Item("poznamka") = String.Format("{0} Bottom Radius={1}", Shape, arrField(4))

                                    InsertNewXsectionToProfileTable(strProfileName, Shape, width, height, sideSlopeLeft, sideSlopeRight, dbTableProfily)

                                Case "MODBASKETHANDLE"

                                    createdRow.Item("c_profil_typ") = 3
                                    width = StringToNumber(arrField(3))
                                    If Not (SI_Units) Then
                                        width *= foot_to_meter
                                    End If
                                    ' The top radius travels as dV1, as for RECT_ROUND, but the
                                    ' segment is built at the top.
                                    sideSlopeLeft = StringToNumber(arrField(4))
                                    If Not (SI_Units) Then
                                        sideSlopeLeft *= foot_to_meter
                                    End If

                                    createdRow.Item("sirka") = width
                                    strProfileName = String.Format("MODBASKET{0}/{1}", CInt(width * 1000), CInt(height * 1000))
                                    createdRow.Item("c_profil_nazev") = strProfileName
                                    createdRow.Item("poznamka") = String.Format("{0} Top Radius={1}", Shape, arrField(4))

                                    InsertNewXsectionToProfileTable(strProfileName, Shape, width, height, sideSlopeLeft, sideSlopeRight, dbTableProfily)

                                Case "HORSESHOE"

                                    createdRow.Item("c_profil_typ") = 0
                                    ' The horseshoe is given a width equal to its height, and its
                                    ' outline comes from Create_Horseshoe_Standard with that
                                    ' value.
                                    width = height
                                    createdRow.Item("sirka") = width
                                    strProfileName = String.Format("HORSESHOE{0}", CInt(height * 1000))
                                    createdRow.Item("c_profil_nazev") = strProfileName
                                    InsertNewXsectionToProfileTable(strProfileName, Shape, width, height, sideSlopeLeft, sideSlopeRight, dbTableProfily)

                                Case "EGG"

                                    createdRow.Item("c_profil_typ") = 2
                                    ' The width is two thirds of the height: height 1.5 gives
                                    ' width 1.0, named "1000/1500". No outline is stored.
                                    width = height * (2 / 3)
                                    createdRow.Item("sirka") = width
                                    createdRow.Item("c_profil_nazev") = String.Format("{0}/{1}", CInt(width * 1000), CInt(height * 1000))

                                Case "GOTHIC"

                                    createdRow.Item("c_profil_typ") = 3
                                    ' These shapes use a fixed width-to-height ratio from the
                                    ' code, store a name made of width and height in millimetres,
                                    ' and add no outline.
                                    width = height * 0.8236
                                    createdRow.Item("sirka") = width
                                    createdRow.Item("c_profil_nazev") = String.Format("{0}/{1}", CInt(width * 1000), CInt(height * 1000))
                                    createdRow.Item("poznamka") = Shape

                                Case "CATENARY"

                                    createdRow.Item("c_profil_typ") = 3
                                    width = height * 0.9057
                                    createdRow.Item("sirka") = width
                                    createdRow.Item("c_profil_nazev") = String.Format("{0}/{1}", CInt(width * 1000), CInt(height * 1000))
                                    createdRow.Item("poznamka") = Shape

                                Case "SEMIELLIPTICAL"

                                    createdRow.Item("c_profil_typ") = 3
                                    width = height
                                    createdRow.Item("sirka") = width
                                    createdRow.Item("c_profil_nazev") = String.Format("{0}/{1}", CInt(width * 1000), CInt(height * 1000))
                                    createdRow.Item("poznamka") = Shape

                                Case "BASKETHANDLE"

                                    createdRow.Item("c_profil_typ") = 3
                                    width = height
                                    createdRow.Item("sirka") = width
                                    createdRow.Item("c_profil_nazev") = String.Format("{0}/{1}", CInt(width * 1000), CInt(height * 1000))
                                    createdRow.Item("poznamka") = Shape

                                Case "SEMICIRCULAR"

                                    createdRow.Item("c_profil_typ") = 3
                                    width = height * 1.623
                                    createdRow.Item("sirka") = width
                                    createdRow.Item("c_profil_nazev") = String.Format("{0}/{1}", CInt(width * 1000), CInt(height * 1000))
                                    createdRow.Item("poznamka") = Shape

                                ' Any other shape only gets profile type 0 and its name as the
                                ' note.
                                Case Else
                                    createdRow.Item("c_profil_typ") = 0
                                    createdRow.Item("poznamka") = Shape
                            End Select

                        ElseIf (sTableOK.Feature(LinkID) IsNot Nothing) Then
                            ' In the weir/outlet table, field 2 is always read as the height, with
                            ' no IRREGULAR exception.
                            createdRow = sTableOK.Feature(LinkID).DataRow
                            height = StringToNumber(arrField(2))
                            If Not (SI_Units) Then
                                height *= foot_to_meter
                            End If
                            createdRow.Item("vyska") = height
                            createdRow.Item("poznamka") = Shape

                            Select Case Shape
                                Case "RECT_CLOSED", "RECT_OPEN"
                                    ' Rectangles in this table get profile type 2. Trapezoids and
                                    ' triangles below get 3.
                                    createdRow.Item("c_profil_typ") = 2
                                    width = StringToNumber(arrField(3))
                                    If Not (SI_Units) Then
                                        width *= foot_to_meter
                                    End If
                                    createdRow.Item("sirka") = width
                                    createdRow.Item("c_profil_nazev") = String.Format("RECT{0}/{1}", CInt(width * 1000), CInt(height * 1000))

                                Case "TRAPEZOIDAL"
                                    createdRow.Item("c_profil_typ") = 3
                                    width = StringToNumber(arrField(3))
                                    If Not (SI_Units) Then
                                        width *= foot_to_meter
                                    End If
                                    sideSlopeLeft = StringToNumber(arrField(4))
                                    sideSlopeRight = StringToNumber(arrField(5))
                                    'bottom width + left side slope + right side slope
                                    width += (height * sideSlopeLeft) + (height * sideSlopeRight)

                                    createdRow.Item("sirka") = width
                                    createdRow.Item("c_profil_nazev") = String.Format("TRAP{0}/{1}", CInt(width * 1000), CInt(height * 1000))

                                    createdRow.Item("poznamka") = String.Format("{0} Bottom Width {1} Left Slope={2}, Right Slope={3}", Shape, arrField(3), arrField(4), arrField(5))

                                Case "TRIANGULAR"
                                    createdRow.Item("c_profil_typ") = 3
                                    width = StringToNumber(arrField(3))
                                    If Not (SI_Units) Then
                                        width *= foot_to_meter
                                    End If
                                    createdRow.Item("sirka") = width
                                    createdRow.Item("c_profil_nazev") = String.Format("TRI{0}/{1}", CInt(width * 1000), CInt(height * 1000))

                            End Select

                        ElseIf (sTableOtvor.Feature(LinkID) IsNot Nothing) Then
                            ' Orifices support CIRCULAR and RECT_CLOSED. For other shapes only
                            ' height and note change, and the profile type keeps the 4 set in
                            ' ORIFICES.
                            createdRow = sTableOtvor.Feature(LinkID).DataRow
                            height = StringToNumber(arrField(2))
                            If Not (SI_Units) Then
                                height *= foot_to_meter
                            End If
                            createdRow.Item("vyska") = height
                            createdRow.Item("poznamka") = Shape

                            Select Case Shape
                                Case "CIRCULAR"
                                    createdRow.Item("c_profil_typ") = 1
                                    createdRow.Item("sirka") = height
                                    createdRow.Item("c_profil_nazev") = String.Format("DN{0}", CInt(height * 1000))
                                Case "RECT_CLOSED"
                                    createdRow.Item("c_profil_typ") = 4
                                    width = StringToNumber(arrField(3))
                                    If Not (SI_Units) Then
                                        width *= foot_to_meter
                                    End If
                                    createdRow.Item("sirka") = width
                                    createdRow.Item("c_profil_nazev") = String.Format("RECT{0}/{1}", CInt(width * 1000), CInt(height * 1000))
                            End Select

                        End If

                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_XSECTIONS", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Builds one named profile per transect from NC, X1 and GR records and stores it in the
    ''' profile table when a blank line or the next header is reached.
    ''' </summary>
    Private Function ReadSection_TRANSECTS(ByVal arrFileLines As String(), ByVal position As Integer, ByRef sTableUsek As IFeatureTable) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "TRANSECTS")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim strLine, strComment As String
            strLine = String.Empty
            strComment = String.Empty
            Dim counter_GR, counter_GR_rest As Integer
            counter_GR = 0
            counter_GR_rest = 0
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}
            Dim tmpVals(2) As Double

            'baseDefinition - definuje bazi v prvku
            Dim baseDefinition(2), definitionValueV(), definitionValueN() As Double
            Dim verticalV, verticalN As Double

            Dim dbTableProfily As IFeatureTable
            dbTableProfily = unEdService.Table("c_profil_nazev")

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim
                If (strLine.Length > 0) Then
                    ' Reaching the next header stores the transect being built, provided it has a
                    ' name and a positive station count.
                    If (strLine.Substring(0, 1).Equals("[")) Then
                        If (strComment.Length > 0 AndAlso counter_GR > 0) Then
                            Inner_InsertXsectionToProfileTable(strComment, definitionValueV, definitionValueN, dbTableProfily)
                        End If
                        position = index - 1
                        Exit For
                    Else
                        arrField = strLine.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)
                        ' Records other than NC, X1 and GR are ignored, and that includes ';;'
                        ' lines, because their first token matches no case.
                        Select Case arrField(0)
                            Case "NC"
                                ' NC clears the name, so a transect is stored only after the X1
                                ' record that follows supplies a new one.
                                strComment = String.Empty

                                If Not (Double.TryParse(StringToNumber(arrField(1)), tmpVals(0))) Then
                                    tmpVals(0) = 0 'MannValue
                                End If
                                If Not (Double.TryParse(StringToNumber(arrField(3)), tmpVals(1))) Then
                                    tmpVals(1) = 0 'MannValue
                                End If
                                If Not (Double.TryParse(StringToNumber(arrField(2)), tmpVals(2))) Then
                                    tmpVals(2) = 0
                                End If

                            Case "X1"
                                strComment = arrField(1)
                                ' The station count sizes both arrays. A count that does not parse
                                ' sets it to 0, and later GR values are then not collected.
                                If (Int32.TryParse(arrField(2), counter_GR)) Then
                                    counter_GR_rest = 0
                                    ReDim definitionValueV(counter_GR - 1)
                                    ReDim definitionValueN(counter_GR - 1)
                                Else
                                    counter_GR = 0
                                End If

                                If (Double.TryParse(StringToNumber(arrField(3)), baseDefinition(0))) Then
                                    If Not (SI_Units) Then
                                        baseDefinition(0) *= foot_to_meter
                                    End If
                                Else
                                    baseDefinition(0) = 0
                                End If
                                If (Double.TryParse(StringToNumber(arrField(4)), baseDefinition(1))) Then
                                    If Not (SI_Units) Then
                                        baseDefinition(1) *= foot_to_meter
                                    End If
                                Else
                                    baseDefinition(1) = 0
                                End If

                                If (Double.TryParse(StringToNumber(arrField(arrField.Count - 1)), baseDefinition(2))) Then
                                    If Not (SI_Units) Then
                                        baseDefinition(2) *= foot_to_meter
                                    End If
                                Else
                                    baseDefinition(2) = 0
                                End If

                            Case "GR"
                                If (counter_GR > 0) Then

                                    ' GR values are read in pairs starting at field 1, and a
                                    ' record may hold several pairs.
                                    For pos As Integer = 1 To arrField.Length - 1 Step 2
                                        If (Double.TryParse(StringToNumber(arrField(pos)), verticalV)) Then
                                            If Not (SI_Units) Then
                                                verticalV *= foot_to_meter
                                            End If
                                        Else
                                            verticalV = 0
                                        End If

                                        If (Double.TryParse(StringToNumber(arrField(pos + 1)), verticalN)) Then
                                            If Not (SI_Units) Then
                                                verticalN *= foot_to_meter
                                            End If
                                        Else
                                            verticalN = 0
                                        End If

                                        ' Pairs beyond the X1 count are dropped. counter_GR_rest
                                        ' keeps running across GR records of the same transect.
                                        If (counter_GR_rest < counter_GR) Then

                                            ' The pair is swapped: the second number becomes the X
                                            ' array and the first the Y array. "GR 10 0 8 5" gives
                                            ' X {0, 5} and Y {10, 8}.
                                            definitionValueV(counter_GR_rest) = verticalN
                                            definitionValueN(counter_GR_rest) = verticalV

                                            counter_GR_rest += 1
                                        End If
                                    Next
                                End If
                        End Select
                    End If
                Else
                    ' A blank line also stores the transect. The name is kept, so repeated blank
                    ' lines write the same row again through the update path of
                    ' Inner_InsertXsectionToProfileTable instead of adding copies.
                    If (strComment.Length > 0 AndAlso counter_GR > 0) Then
                        Inner_InsertXsectionToProfileTable(strComment, definitionValueV, definitionValueN, dbTableProfily)
                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_TRANSECTS", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' For each FLOW inflow row on an existing node, creates an inflow point named
    ''' "&lt;node&gt;_INFLOW" just below the node. The point stores the time-series name from field
    ''' 2 and connects to the node.
    ''' </summary>
    Private Function ReadSection_INFLOWS(ByVal arrFileLines As String(), ByVal position As Integer, ByRef sTableUzlovyVtok As IFeatureTable, ByRef sTableUzel As IFeatureTable) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "INFLOWS")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim strLine, strComment, nodeID, toNextID As String
            strLine = String.Empty
            strComment = String.Empty
            nodeID = String.Empty
            toNextID = String.Empty

            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}

            Dim createdRow As DataRow = Nothing

            Dim createdFeature As IFeature = Nothing

            Dim ptFT As unEdPoint = Nothing

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim
                If (strLine.Length > 0) Then
                    If (strLine.Substring(0, 2).Equals(";;")) Then
                        'Comment
                        Continue For

                    ElseIf (strLine.Substring(0, 1).Equals("[")) Then
                        position = index - 1
                        Exit For

                    ElseIf (strLine.Substring(0, 1).Equals(";")) Then
                        If (strLine.Length > 1) Then
                            strComment = strLine.Substring(1)
                        Else
                            strComment = String.Empty
                        End If
                        Continue For
                    Else
                        arrField = strLine.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                        ' Only the FLOW constituent is imported. Rows for other constituents are
                        ' ignored.
                        If (String.Equals(arrField(1), "FLOW")) Then

                            nodeID = arrField(0)
                            toNextID = arrField(2)

                            If (sTableUzel.Feature(nodeID) IsNot Nothing) Then
                                ' The point is placed two units below the node's current position.
                                ' If [COORDINATES] follows, UpdateCoordinatesOfNodeInflow moves it
                                ' again.
                                ptFT = sTableUzel.Feature(nodeID).GraphicObject.Vertexes(0)

                                'Vytvorim novy bod pro uzlovu vtok
                                createdFeature = CreateNewNodeInflow(nodeID & "_INFLOW", New unEdPoint(ptFT.X, ptFT.Y - 2, 0), sTableUzlovyVtok)

                                ' CreateNewNodeInflow assigns subtype 1. INFLOWS rows are changed
                                ' to 2, while DWF rows keep 1.
                                createdFeature.SubType = 2

                                createdRow = createdFeature.DataRow
                                createdRow.Item("c_ts_nazev") = toNextID

                                If (strComment.Length > 0) Then
                                    createdRow.Item("poznamka") = strComment
                                End If

                                ' UpdateCoordinatesOfNodeInflow follows this connection's
                                ' FeatureID to find the node again.
                                createdFeature.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", nodeID, -1)
                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_INFLOWS", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' For each FLOW dry-weather row on an existing node, creates an inflow point named
    ''' "&lt;node&gt;_DWF" whose constant flow is converted to cubic metres per day.
    ''' </summary>
    Private Function ReadSection_DWF(ByVal arrFileLines As String(), ByVal position As Integer, ByRef sTableUzlovyVtok As IFeatureTable, ByRef sTableUzel As IFeatureTable) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "DWF")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim strLine, strComment, nodeID, reservedValue As String
            strLine = String.Empty
            strComment = String.Empty
            nodeID = String.Empty
            reservedValue = String.Empty
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}

            Dim createdRow As DataRow = Nothing
            Dim baseFlow As Double = 0

            Dim createdFeature As IFeature = Nothing

            Dim ptFT As unEdPoint = Nothing

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim
                If (strLine.Length > 0) Then
                    If (strLine.Substring(0, 2).Equals(";;")) Then
                        'Comment
                        Continue For

                    ElseIf (strLine.Substring(0, 1).Equals("[")) Then
                        position = index - 1
                        Exit For

                    ElseIf (strLine.Substring(0, 1).Equals(";")) Then
                        If (strLine.Length > 1) Then
                            strComment = strLine.Substring(1)
                        Else
                            strComment = String.Empty
                        End If
                        Continue For
                    Else
                        arrField = strLine.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                        If (String.Equals(arrField(1), "FLOW")) Then

                            nodeID = arrField(0)

                            If (sTableUzel.Feature(nodeID) IsNot Nothing) Then
                                ptFT = sTableUzel.Feature(nodeID).GraphicObject.Vertexes(0)

                                'Vytvorim novy bod pro uzlovu vtok
                                createdFeature = CreateNewNodeInflow(nodeID & "_DWF", New unEdPoint(ptFT.X, ptFT.Y - 2, 0), sTableUzlovyVtok)

                                createdFeature.SubType = 1

                                createdRow = createdFeature.DataRow
                                baseFlow = StringToNumber(arrField(2))

                                baseFlow = FlowUnitsTranslation(baseFlow)

                                ' The flow is first turned into cubic metres per second and then
                                ' multiplied by the seconds in a day. In LPS, 2.5 → 0.0025 → 216.
                                baseFlow *= 86400 '1 den=86400s

                                createdRow.Item("q_konst") = baseFlow

                                createdRow.Item("c_kategorie") = 1 'q_konst

                                ' The fourth field, when present, takes precedence over a ';'
                                ' comment as the note.
                                If (arrField.Length > 3) Then
                                    createdRow.Item("poznamka") = arrField(3)
                                ElseIf (strComment.Length > 0) Then
                                    createdRow.Item("poznamka") = strComment
                                End If

                                createdFeature.ToConnection = objFactory.GetNewFeatureConnection("k_uzel", nodeID, -1)
                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_INFLOWS", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Groups consecutive rows with the same curve ID into one curve. When the ID changes or a
    ''' header appears, the finished curve goes to the handler for its type: STORAGE, SHAPE, TIDAL
    ''' or a generic curve. Points are unit-converted as they are read, using the type known at that
    ''' moment.
    ''' </summary>
    Private Function ReadSection_CURVES(ByVal arrFileLines As String(), ByVal position As Integer, ByRef sTableUsek As IFeatureTable, ByRef sTableUzel As IFeatureTable) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "CURVES")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}

            Dim strLine, strCurveID, curveType, strComment As String
            ' The text of a ';' line is held for the next curve that starts. It is not applied to
            ' the curve currently being collected.
            Dim strNextComment As String = String.Empty
            strLine = String.Empty
            strCurveID = String.Empty
            curveType = String.Empty
            strComment = String.Empty
            Dim lstOfX As List(Of Double)
            Dim lstOfY As List(Of Double)
            Dim newPt As unEdPoint = Nothing

            Dim dbTableProfily As IFeatureTable
            dbTableProfily = unEdService.Table("c_profil_nazev")

            Dim dbTableStructData As IFeatureTable
            dbTableStructData = unEdService.Table("c_data")

            lstOfX = New List(Of Double)
            lstOfY = New List(Of Double)

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim
                If (strLine.Length > 0) Then
                    If (strLine.Substring(0, 2).Equals(";;")) Then
                        'Comment
                        Continue For

                    ElseIf (strLine.Substring(0, 1).Equals("[")) Then

                        'ulozit predchozi v ciselniku profilu a v datech
                        If (strCurveID.Length > 0) Then
                            ' Reaching the header stores the last curve. A STORAGE curve needs a
                            ' node whose "poznamka" equals its ID, and a SHAPE curve needs exactly
                            ' one CUSTOM conduit that names it.
                            If (String.Equals(curveType, "STORAGE")) Then
                                InsertNewStorageToDataTable(strCurveID, lstOfX, lstOfY, sTableUzel, dbTableStructData)
                            ElseIf (String.Equals(curveType, "SHAPE")) Then
                                InsertNewShapeToProfileTable(strCurveID, strComment, lstOfX, lstOfY, sTableUsek, dbTableProfily)
                            ElseIf (String.Equals(curveType, "TIDAL")) Then
                                InsertNewTPData(strCurveID, lstOfX, lstOfY, dbTableStructData)
                            Else
                                InsertNewCurveToDataTable(strCurveID, curveType, strComment, lstOfX, lstOfY, dbTableStructData)
                            End If
                        End If

                        position = index - 1
                        Exit For

                    ElseIf (strLine.Substring(0, 1).Equals(";")) Then
                        If (strLine.Length > 1) Then
                            strNextComment = strLine.Substring(1)
                        Else
                            strNextComment = String.Empty
                        End If
                        Continue For

                    Else
                        arrField = strLine.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                        ' A change of ID stores the previous curve. Rows of one curve must
                        ' therefore be contiguous; a curve ID that comes back later starts a
                        ' separate curve with the same name.
                        If (Not String.Equals(strCurveID, arrField(0))) Then
                            If (strCurveID.Length > 0) Then
                                'ulozit predchozi v ciselniku profilu a v datech
                                If (String.Equals(curveType, "STORAGE")) Then
                                    InsertNewStorageToDataTable(strCurveID, lstOfX, lstOfY, sTableUzel, dbTableStructData)
                                ElseIf (String.Equals(curveType, "SHAPE")) Then
                                    InsertNewShapeToProfileTable(strCurveID, strComment, lstOfX, lstOfY, sTableUsek, dbTableProfily)
                                ElseIf (String.Equals(curveType, "TIDAL")) Then
                                    InsertNewTPData(strCurveID, lstOfX, lstOfY, dbTableStructData)
                                Else
                                    InsertNewCurveToDataTable(strCurveID, curveType, strComment, lstOfX, lstOfY, dbTableStructData)
                                End If

                                strCurveID = String.Empty
                                curveType = String.Empty
                                strComment = String.Empty
                            End If

                            strCurveID = arrField(0)
                            ' The pending comment moves onto the new curve and is then cleared.
                            strComment = strNextComment
                            strNextComment = String.Empty
                            lstOfX = New List(Of Double)
                            lstOfY = New List(Of Double)
                        End If

                        ' Two tokens mean an ID and a type with no point. curveType is set and
                        ' used for the following rows.
                        If (arrField.Length = 2) Then
                            'Jen typ - vynechat
                            curveType = arrField(1).ToUpper

                        ElseIf (arrField.Length = 3) Then
                            'Jediny bod v krivce
                            If (String.Equals(curveType, "TIDAL")) Then
                                ' Three tokens mean an ID and one point. The type comes from an
                                ' earlier row of the same curve.
                                newPt = CreateNewTPVertex(curveType, arrField(1), arrField(2))
                            Else
                                newPt = CreateNewCurveVertex(curveType, arrField(1), arrField(2))
                            End If
                            lstOfX.Add(newPt.X)
                            lstOfY.Add(newPt.Y)

                        ElseIf (arrField.Length = 4) Then
                            'Typ +  jediny bod v krivce
                            curveType = arrField(1).ToUpper
                            ' Four tokens mean an ID, a type and one point.
                            If (String.Equals(curveType, "TIDAL")) Then
                                newPt = CreateNewTPVertex(curveType, arrField(2), arrField(3))
                            Else
                                newPt = CreateNewCurveVertex(curveType, arrField(2), arrField(3))
                            End If
                            lstOfX.Add(newPt.X)
                            lstOfY.Add(newPt.Y)

                        ElseIf (arrField.Length > 4) Then
                            'Vice bodu
                            If (arrField.Length Mod 2 = 0) Then
                                'Sudy - prvni polozka je typ
                                curveType = arrField(1).ToUpper
                                ' An even count above four means ID, type, then pairs: "C1 PUMP1 0
                                ' 1 2 3" gives points (0,1) and (2,3).
                                For idx As Integer = 2 To arrField.Length - 1 Step 2
                                    If (String.Equals(curveType, "TIDAL")) Then
                                        newPt = CreateNewTPVertex(curveType, arrField(idx), arrField(idx + 1))
                                    Else
                                        newPt = CreateNewCurveVertex(curveType, arrField(idx), arrField(idx + 1))
                                    End If
                                    lstOfX.Add(newPt.X)
                                    lstOfY.Add(newPt.Y)
                                Next

                            Else
                                'Lichy. Prvni je X2, 2-ka je Y2
                                For idx As Integer = 1 To arrField.Length - 1 Step 2

                                    ' An odd count above four means ID then pairs, with no type:
                                    ' "C1 4 5 6 7" gives (4,5) and (6,7), converted using the type
                                    ' from an earlier row.
                                    If (String.Equals(curveType, "TIDAL")) Then
                                        newPt = CreateNewTPVertex(curveType, arrField(idx), arrField(idx + 1))
                                    Else
                                        newPt = CreateNewCurveVertex(curveType, arrField(idx), arrField(idx + 1))
                                    End If

                                    lstOfX.Add(newPt.X)
                                    lstOfY.Add(newPt.Y)
                                Next

                            End If
                        End If
                    End If
                End If

            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_CURVES", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Groups consecutive rows with the same ID into one time series and stores it in "c_data" when
    ''' the ID changes or a header appears. Each time is stored as a date serial in days.
    ''' </summary>
    Private Function ReadSection_TIMESERIES(ByVal arrFileLines As String(), ByVal position As Integer) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "TIMESERIES")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}

            Dim strLine, strTimeSeriesID, strComment As String
            strLine = String.Empty
            strTimeSeriesID = String.Empty
            strComment = String.Empty
            Dim lstOfX As List(Of Double)
            Dim lstOfY As List(Of Double)
            Dim newPt As unEdPoint = Nothing

            Dim dbTableStructData As IFeatureTable
            dbTableStructData = unEdService.Table("c_data")

            lstOfX = New List(Of Double)
            lstOfY = New List(Of Double)

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim
                If (strLine.Length > 0) Then
                    If (strLine.Substring(0, 2).Equals(";;")) Then
                        'Comment
                        Continue For

                    ElseIf (strLine.Substring(0, 1).Equals("[")) Then

                        'ulozit predchozi v ciselniku profilu a v datech
                        If (strTimeSeriesID.Length > 0) Then
                            ' Reaching the header stores the series being built.
                            InsertNewTSData(dbTableStructData, strTimeSeriesID, lstOfX.ToArray, lstOfY.ToArray)
                        End If

                        position = index - 1
                        Exit For

                    ElseIf (strLine.Substring(0, 1).Equals(";")) Then
                        If (strLine.Length > 1) Then
                            strComment = strLine.Substring(1)
                        Else
                            strComment = String.Empty
                        End If
                        Continue For

                    Else
                        arrField = strLine.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                        ' A change of ID stores the previous series, so rows of one series must be
                        ' contiguous.
                        If (Not String.Equals(strTimeSeriesID, arrField(0))) Then
                            If (strTimeSeriesID.Length > 0) Then
                                'ulozit predchozi v ciselniku profilu a v datech
                                InsertNewTSData(dbTableStructData, strTimeSeriesID, lstOfX.ToArray, lstOfY.ToArray)

                                strTimeSeriesID = String.Empty
                                strComment = String.Empty
                            End If

                            strTimeSeriesID = arrField(0)
                            lstOfX = New List(Of Double)
                            lstOfY = New List(Of Double)
                        End If

                        ' An even token count means ID, date, then time/value pairs. For example,
                        ' an ID, a date and "0:00 0 1:30 2.5" make six tokens, and each pair is
                        ' offset from that date.
                        If (arrField.Length Mod 2 = 0) Then
                            'Sudy - prvni polozka je casovy okamzik
                            For idx As Integer = 2 To arrField.Length - 1 Step 2
                                newPt = CreateNewTSVertex(arrField(idx), arrField(idx + 1), arrField(1))
                                lstOfX.Add(newPt.X)
                                lstOfY.Add(newPt.Y)
                            Next

                        Else
                            'Lichy. Prvni je X2, 2-ka je Y2
                            For idx As Integer = 1 To arrField.Length - 1 Step 2
                                ' An odd count means ID then time/value pairs, and each time is
                                ' offset from StartDay.
                                newPt = CreateNewTSVertex(arrField(idx), arrField(idx + 1))
                                lstOfX.Add(newPt.X)
                                lstOfY.Add(newPt.Y)
                            Next
                        End If
                    End If
                End If

            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_TIMESERIES", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Collects multiplier patterns by ID and stores each as value against a running 1-based index
    ''' in "c_data".
    ''' </summary>
    Private Function ReadSection_PATTERNS(ByVal arrFileLines As String(), ByVal position As Integer) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "PATTERNS")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim portion As Integer = 0
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}

            Dim strLine, PatternID, comment As String
            strLine = String.Empty
            PatternID = String.Empty
            comment = String.Empty

            Dim dbTableStructData As IFeatureTable
            dbTableStructData = unEdService.Table("c_data")

            Dim lstOfI As List(Of Double)
            Dim lstOfY As List(Of Double)

            lstOfI = New List(Of Double)
            lstOfY = New List(Of Double)

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim
                If (strLine.Length > 0) Then
                    If (strLine.Substring(0, 2).Equals(";;")) Then
                        'Comment
                        Continue For

                    ElseIf (strLine.Substring(0, 1).Equals("[")) Then
                        ' Reaching the header stores the pattern being built.
                        If (PatternID.Length > 0) Then
                            InsertNewPatternData(dbTableStructData, PatternID, lstOfI.ToArray, lstOfY.ToArray)
                        End If
                        position = index - 1
                        Exit For

                    ElseIf (strLine.Substring(0, 1).Equals(";")) Then
                        If (strLine.Length > 1) Then
                            comment = strLine.Substring(1)
                        Else
                            comment = String.Empty
                        End If
                        Continue For

                    Else
                        arrField = strLine.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                        ' A change of ID stores the previous pattern and starts new lists.
                        If Not (String.Equals(PatternID, arrField(0))) Then
                            If (PatternID.Length > 0) Then
                                InsertNewPatternData(dbTableStructData, PatternID, lstOfI.ToArray, lstOfY.ToArray)

                                PatternID = String.Empty
                                comment = String.Empty
                            End If

                            PatternID = arrField(0)
                            lstOfI = New List(Of Double)
                            lstOfY = New List(Of Double)

                        End If

                        Dim lastPos As Integer = arrField.Length - 1
                        ' A type token in field 1 moves the first value to field 2. The check uses
                        ' Contains on the raw text, so it is case-sensitive.
                        If (arrField(1).Contains("MONTHLY") OrElse arrField(1).Contains("DAILY") OrElse
                            arrField(1).Contains("HOURLY") OrElse arrField(1).Contains("WEEKEND")) Then
                            portion = 2
                        Else
                            portion = 1
                        End If

                        ' The index counts all values of the pattern across its rows. "P1 HOURLY
                        ' 1.0 0.8 0.9" gives indices 1–3, and a following "P1 1.1 1.2" gives 4 and
                        ' 5.
                        For nextPos As Integer = portion To lastPos
                            lstOfY.Add(Convert.ToDouble(StringToNumber(arrField(nextPos))))
                            lstOfI.Add(lstOfY.Count)
                        Next
                    End If
                End If

            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_PATTERNS", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Reads the map DIMENSIONS into the caller's point through the ByRef parameter. A later "Units
    ''' Feet" line rescales that point.
    ''' </summary>
    Private Function ReadSection_MAP(ByVal arrFileLines As String(), ByVal position As Integer, ByRef pt As unEdPoint) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "MAP")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim strLine As String = String.Empty
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}

            Dim vx, vy As Double
            vx = 0
            vy = 0

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strLine = arrFileLines(index).Trim
                If (strLine.Length > 0) Then
                    If (strLine.Substring(0, 2).Equals(";;")) Then
                        'Comment
                        Continue For
                    ElseIf (strLine.Substring(0, 1).Equals("[")) Then
                        position = index - 1
                        Exit For
                    Else
                        arrField = strLine.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                        ' Case-sensitive match on the raw first token. Only fields 1 and 2 are
                        ' used, and the other corner is not read.
                        If (arrField(0).Equals("DIMENSIONS")) Then
                            vx = StringToNumber(arrField(1))
                            If Not (SI_Units) Then
                                vx *= foot_to_meter
                            End If
                            vy = StringToNumber(arrField(2))
                            If Not (SI_Units) Then
                                vy *= foot_to_meter
                            End If

                            ' The caller's variable is created when still Nothing and edited in
                            ' place otherwise, so the change is seen after the call either way.
                            If (pt Is Nothing) Then
                                pt = New unEdPoint(vx, vy, 0)
                            Else
                                pt.X = vx
                                pt.Y = vy
                            End If

                        ElseIf (arrField(0).ToLower.Equals("units") AndAlso arrField(1).ToLower.Equals("feet") AndAlso SI_Units) Then
                            ' This branch expects DIMENSIONS to have set pt already. With SI flow
                            ' units and map units in feet, a stored 100 becomes about 328.08.
                            pt.X = vx / foot_to_meter
                            pt.Y = vy / foot_to_meter
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_MAP", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Moves existing nodes to the X and Y of their coordinate rows, converted from feet in US
    ''' units. Z keeps its value, and rows for unknown IDs are ignored.
    ''' </summary>
    Private Function ReadSection_COORDINATES(ByVal arrFileLines As String(), ByVal position As Integer, ByRef sTableUzel As IFeatureTable) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "COORDINATES")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim pointID, strComment As String
            pointID = String.Empty
            strComment = String.Empty
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}
            Dim currPts As List(Of unEdPoint) = Nothing
            Dim pt As unEdPoint = Nothing
            Dim vx, vy As Double
            vx = 0
            vy = 0

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                ' strComment holds the whole trimmed line here, not a comment.
                strComment = arrFileLines(index).Trim
                If (strComment.Length > 0) Then
                    If (strComment.Substring(0, 2).Equals(";;")) Then
                        'Comment
                        Continue For

                    ElseIf (strComment.Substring(0, 1).Equals("[")) Then
                        position = index - 1
                        Exit For
                    Else
                        arrField = strComment.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                        pointID = arrField(0)
                        vx = StringToNumber(arrField(1))
                        If Not (SI_Units) Then
                            vx *= foot_to_meter
                        End If

                        vy = StringToNumber(arrField(2))
                        If Not (SI_Units) Then
                            vy *= foot_to_meter
                        End If

                        If (sTableUzel.Feature(pointID) IsNot Nothing) Then
                            Dim destFT As IFeature = sTableUzel.Feature(pointID)
                            currPts = destFT.GraphicObject.Vertexes
                            ' Only the first vertex is changed. The edited list is assigned back,
                            ' and the extents are refreshed so the new position is used in later
                            ' checks.
                            pt = currPts(0)
                            pt.X = vx
                            pt.Y = vy
                            currPts(0) = pt
                            destFT.GraphicObject.Vertexes = currPts
                            destFT.GraphicObject.ExtendsRefresh()
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_COORDINATES", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Inserts interior points into links that already exist, searched in conduits, then the
    ''' weir/outlet table, then pumps. Rows for orifices or unknown IDs are ignored.
    ''' </summary>
    Private Function ReadSection_VERTICES(ByVal arrFileLines As String(), ByVal position As Integer,
                                          ByRef sTableUsek As IFeatureTable, ByRef sTableOK As IFeatureTable, ByRef sTableCS As IFeatureTable, ByRef sTableUzel As IFeatureTable) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "VERTICES")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim pointID, strComment As String
            pointID = String.Empty
            strComment = String.Empty
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}
            Dim createdFeature As IFeature = Nothing
            Dim currPts As List(Of unEdPoint) = Nothing
            Dim vx, vy As Double
            vx = 0
            vy = 0

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strComment = arrFileLines(index).Trim
                If (strComment.Length > 0) Then
                    If (strComment.Substring(0, 2).Equals(";;")) Then
                        'Comment
                        Continue For

                    ElseIf (strComment.Substring(0, 1).Equals("[")) Then
                        position = index - 1
                        Exit For

                    Else

                        arrField = strComment.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                        pointID = arrField(0)
                        vx = StringToNumber(arrField(1))
                        If Not (SI_Units) Then
                            vx *= foot_to_meter
                        End If

                        vy = StringToNumber(arrField(2))
                        If Not (SI_Units) Then
                            vy *= foot_to_meter
                        End If

                        If (sTableUsek.Feature(pointID) IsNot Nothing) Then
                            createdFeature = sTableUsek.Feature(pointID)
                        ElseIf (sTableOK.Feature(pointID) IsNot Nothing) Then
                            createdFeature = sTableOK.Feature(pointID)
                        ElseIf (sTableCS.Feature(pointID) IsNot Nothing) Then
                            createdFeature = sTableCS.Feature(pointID)
                        Else
                            createdFeature = Nothing
                        End If

                        If (createdFeature IsNot Nothing) Then
                            currPts = createdFeature.GraphicObject.Vertexes
                            ' Each point goes just before the last vertex, which keeps file order:
                            ' [A,B] plus v1 gives [A,v1,B], and then v2 gives [A,v1,v2,B].
                            currPts.Insert(currPts.Count - 1, New unEdPoint(vx, vy, 0))
                            createdFeature.GraphicObject.Vertexes = currPts
                            createdFeature.GraphicObject.ExtendsRefresh()
                        End If

                    End If

                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_VERTICES", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Collects consecutive points per catchment ID and replaces that catchment's vertex list when
    ''' the ID changes or a header appears.
    ''' </summary>
    Private Function ReadSection_POLYGONS(ByVal arrFileLines As String(), ByVal position As Integer, ByRef sTablePovodi As IFeatureTable) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "POLYGONS")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim catchmentID, strComment As String
            catchmentID = String.Empty
            strComment = String.Empty
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}
            Dim pts As List(Of unEdPoint) = Nothing
            Dim vx, vy As Double
            vx = 0
            vy = 0

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strComment = arrFileLines(index).Trim
                If (strComment.Length > 0) Then
                    If (strComment.Substring(0, 2).Equals(";;")) Then
                        'Comment
                        Continue For

                    ElseIf (strComment.Substring(0, 1).Equals("[")) Then

                        ' Reaching the header writes the last collected outline, if its catchment
                        ' exists.
                        If (catchmentID.Length > 0) Then
                            If sTablePovodi.Feature(catchmentID) IsNot Nothing Then
                                With sTablePovodi.Feature(catchmentID)
                                    .GraphicObject.Vertexes = pts
                                    .GraphicObject.ExtendsRefresh()
                                End With
                            End If
                        End If

                        position = index - 1
                        Exit For
                    Else
                        arrField = strComment.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                        ' A change of ID writes the previous outline, so the rows of one polygon
                        ' must be contiguous.
                        If (Not String.Equals(catchmentID, arrField(0))) Then
                            If (catchmentID.Length > 0 AndAlso sTablePovodi.Feature(catchmentID) IsNot Nothing) Then
                                With sTablePovodi.Feature(catchmentID)
                                    .GraphicObject.Vertexes = pts
                                    .GraphicObject.ExtendsRefresh()
                                End With

                            End If
                            catchmentID = arrField(0)
                            pts = New List(Of unEdPoint)
                        End If

                        vx = StringToNumber(arrField(1))
                        If Not (SI_Units) Then
                            vx *= foot_to_meter
                        End If

                        vy = StringToNumber(arrField(2))
                        If Not (SI_Units) Then
                            vy *= foot_to_meter
                        End If

                        ' The points are stored exactly as listed, and the code does not add a
                        ' closing point.
                        pts.Add(New unEdPoint(vx, vy, 0))

                    End If

                End If
            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_POLYGONS", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Moves existing rain gauges to the X and Y of their symbol rows, converted from feet in US
    ''' units. Unknown IDs are ignored.
    ''' </summary>
    Private Function ReadSection_SYMBOLS(ByVal arrFileLines As String(), ByVal position As Integer, ByRef sTableSrazkomer As IFeatureTable) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "SYMBOLS")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim rainGageID, strComment As String
            rainGageID = String.Empty
            strComment = String.Empty
            Dim arrSeparators As String() = New String() {" ", vbTab}
            Dim arrField As String() = Nothing
            Dim pts As List(Of unEdPoint) = Nothing
            Dim pt As unEdPoint = Nothing
            Dim vx, vy As Double
            vx = 0
            vy = 0

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strComment = arrFileLines(index).Trim
                If (strComment.Length > 0) Then
                    If (strComment.Substring(0, 2).Equals(";;")) Then
                        'Comment
                        Continue For

                    ElseIf (strComment.Substring(0, 1).Equals("[")) Then
                        position = index - 1
                        Exit For
                    Else

                        arrField = strComment.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)

                        rainGageID = arrField(0)
                        vx = StringToNumber(arrField(1))
                        If Not (SI_Units) Then
                            vx *= foot_to_meter
                        End If
                        vy = StringToNumber(arrField(2))
                        If Not (SI_Units) Then
                            vy *= foot_to_meter
                        End If

                        ' The first vertex is edited, the list is assigned back and the extents
                        ' are refreshed, in the same way as for nodes in COORDINATES.
                        If (sTableSrazkomer.Feature(rainGageID) IsNot Nothing) Then
                            Dim destFT As IFeature = sTableSrazkomer.Feature(rainGageID)
                            pts = destFT.GraphicObject.Vertexes
                            pt = pts(0)
                            pt.X = vx
                            pt.Y = vy
                            pts(0) = pt
                            destFT.GraphicObject.Vertexes = pts
                            destFT.GraphicObject.ExtendsRefresh()
                        End If

                    End If
                End If

            Next

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_SYMBOLS", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Finds the backdrop image file and its DIMENSIONS box and registers the raster with the
    ''' service once both are known. The file path is resolved against the import file's folder when
    ''' it does not exist as given.
    ''' </summary>
    Private Function ReadSection_BACKDROP(ByVal arrFileLines As String(), ByVal position As Integer, ByVal sINPFileName As String) As Integer

        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " " & "BACKDROP")

            position += 1

            Dim lenFilLen As Integer = arrFileLines.Length - 1
            Dim progress As Integer = 0
            Dim posOfSlash As Integer = 0
            Dim strComment, rasterFile As String
            strComment = String.Empty
            rasterFile = String.Empty
            Dim arrField As String() = Nothing
            Dim arrSeparators As String() = New String() {" ", vbTab}
            Dim ptBL, ptTR As unEdPoint
            ptBL = Nothing
            ptTR = Nothing
            Dim dVx(3) As Double

            For index As Integer = position To lenFilLen
                If (CInt(100 * index / (lenFilLen + 1)) <> progress) Then
                    progress = CInt(100 * index / (lenFilLen + 1))
                    unEdService.ProgressValue(progress)
                End If

                strComment = arrFileLines(index).Trim
                If (strComment.Length > 0) Then

                    ' The match is case-sensitive on the raw line, because this reader does not
                    ' upper-case.
                    If (strComment.Contains("FILE")) Then
                        ' The line is split on double quotes and tabs, so the quoted path is the
                        ' second piece: FILE "maps\base.jpg" gives {"FILE ", "maps\base.jpg"}.
                        arrField = strComment.Split(New String() {Chr(34), vbTab}, StringSplitOptions.RemoveEmptyEntries)
                        If (arrField(1).Contains(Chr(34))) Then
                            rasterFile = arrField(1).Replace(Chr(34), String.Empty)  'Odecitam uvozovky
                        Else
                            rasterFile = arrField(1)
                        End If

                        Dim fInfo As IO.FileInfo = New IO.FileInfo(rasterFile)
                        ' When the path does not exist, only the part after the last backslash is
                        ' kept and joined to the import file's folder. If that file is missing
                        ' too, the name is cleared and no raster is added.
                        If (fInfo Is Nothing OrElse fInfo.Exists = False) Then
                            'I kdyz v parametru je cela cesta, nemusi soubor vyuzivany programem byt uz verze, popripade ho nenajde
                            'Vezmu jen nazev souboru a prilepim k adresari s INP

                            If (rasterFile.Contains("\")) Then
                                posOfSlash = rasterFile.LastIndexOf("\")
                                rasterFile = rasterFile.Substring(posOfSlash + 1)
                            End If

                            fInfo = New IO.FileInfo(sINPFileName)
                            ' A separator is added only when the folder name does not already end
                            ' with one.
                            If (String.Equals(fInfo.DirectoryName.Substring(fInfo.DirectoryName.Length - 1, 1), "\")) Then
                                rasterFile = String.Concat(fInfo.DirectoryName, rasterFile)
                            Else
                                rasterFile = String.Concat(fInfo.DirectoryName, "\", rasterFile)
                            End If

                            fInfo = New IO.FileInfo(rasterFile)
                            If (fInfo Is Nothing OrElse fInfo.Exists = False) Then
                                'Pokud takovy soubor neexistuje, pozadovany soubor pouzit o ponecham prazdny retezec
                                rasterFile = String.Empty
                            End If
                        End If

                    ElseIf (strComment.Contains("DIMENSIONS")) Then
                        arrField = strComment.Split(arrSeparators, StringSplitOptions.RemoveEmptyEntries)
                        ' Exactly five tokens are required. Any other count leaves the corners
                        ' unset, and then no raster is added.
                        If (arrField.Length = 5) Then
                            dVx(0) = StringToNumber(arrField(1))
                            If Not (SI_Units) Then
                                dVx(0) *= foot_to_meter
                            End If

                            dVx(1) = StringToNumber(arrField(2))
                            If Not (SI_Units) Then
                                dVx(1) *= foot_to_meter
                            End If

                            dVx(2) = StringToNumber(arrField(3))
                            If Not (SI_Units) Then
                                dVx(2) *= foot_to_meter
                            End If

                            dVx(3) = StringToNumber(arrField(4))
                            If Not (SI_Units) Then
                                dVx(3) *= foot_to_meter
                            End If

                            ' The bottom-left corner takes x1 and y2, and the top-right corner
                            ' takes x2 and y1. "DIMENSIONS 0 0 1000 800" gives BL (0,800) and TR
                            ' (1000,0).
                            ptBL = New unEdPoint(dVx(0), dVx(3), 0)
                            ptTR = New unEdPoint(dVx(2), dVx(1), 0)

                        End If

                    ElseIf (strComment.Substring(0, 1).Equals("[")) Then

                        ' The raster is added when the next header is reached. Clearing the name
                        ' keeps the check after the loop from adding it a second time.
                        If ((rasterFile.Length > 0) AndAlso (ptBL IsNot Nothing) AndAlso (ptTR IsNot Nothing)) Then
                            unEdService.AddRaster(rasterFile, ptBL, ptTR)
                            rasterFile = String.Empty
                        End If
                        position = index - 1
                        Exit For

                    End If
                End If
            Next

            ' This covers a backdrop section that runs to the end of the file without another
            ' header.
            If ((rasterFile.Length > 0) AndAlso (ptBL IsNot Nothing) AndAlso (ptTR IsNot Nothing)) Then
                unEdService.AddRaster(rasterFile, ptBL, ptTR)
            End If

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:ReadSection_BACKDROP", ex, "")
        End Try

        Return position

    End Function

    ''' <summary>
    ''' Creates a node in the node table with default attributes. The caller's section then sets the
    ''' levels and may replace the subtype.
    ''' </summary>
    Private Function CreateNewNode(ByVal strUnEdID As String, ByVal pt As unEdPoint, ByRef sTableUzel As IFeatureTable) As IFeature

        ' The current feature count is passed as the numeric ID, and the file's ID goes alongside
        ' it. The feature is added before the Nothing check below.
        Dim createdFeature As IFeature = CreateNewPointFeature(sTableUzel.Features.Count, strUnEdID, pt)
        sTableUzel.FeatureAdd(createdFeature)

        If (createdFeature IsNot Nothing) Then

            Dim createdRow As DataRow = createdFeature.DataRow
            ' Subtype 100 is the default that OUTFALLS, DIVIDERS and STORAGE overwrite. The shape,
            ' width and length values are fixed defaults.
            createdFeature.SubType = 100
            createdRow.Item("c_tvar") = 1
            createdRow.Item("sirka") = 1
            createdRow.Item("delka") = 1
            createdRow.Item("DATUM") = Date.Now 'Zobrazim v odpovidajicim formatu
        End If

        Return createdFeature
    End Function

    ''' <summary>
    ''' Creates an inflow point with subtype 1 and a zero constant flow. INFLOWS changes the
    ''' subtype, and DWF sets the flow.
    ''' </summary>
    Private Function CreateNewNodeInflow(ByVal strUnEdID As String, ByVal pt As unEdPoint, ByRef sTableUzlovyVtok As IFeatureTable) As IFeature

        Dim createdFeature As IFeature = CreateNewPointFeature(sTableUzlovyVtok.Features.Count, strUnEdID, pt)
        sTableUzlovyVtok.FeatureAdd(createdFeature)

        If (createdFeature IsNot Nothing) Then

            Dim createdRow As DataRow = createdFeature.DataRow
            createdFeature.SubType = 1
            createdRow.Item("q_konst") = 0
            createdRow.Item("DATUM") = Date.Now 'Zobrazim v odpovidajicim formatu
        End If

        Return createdFeature

    End Function

    ''' <summary>
    ''' Puts every inflow point that has a connection two units left of and two units below its
    ''' node, with the node's Z: a node at (500,300,0) places its inflow at (498,298,0).
    ''' </summary>
    Private Sub UpdateCoordinatesOfNodeInflow(ByRef sTableUzlovyVtok As IFeatureTable, ByRef sTableUzel As IFeatureTable)
        Try
            If (sTableUzlovyVtok IsNot Nothing AndAlso sTableUzlovyVtok.Features IsNot Nothing AndAlso sTableUzlovyVtok.Features.Count > 0) Then

                'Vsem prietokom umiestnenym do vrcholov, priradim suradnice
                Dim lenCyGX As Integer = sTableUzlovyVtok.Features.Count - 1
                Dim VtokFT, UzelFT As IFeature
                Dim lstVertexes As List(Of unEdPoint)
                Dim vertexToMove As unEdPoint

                For index As Integer = 0 To lenCyGX
                    VtokFT = sTableUzlovyVtok.Features(index)
                    ' Points without a connection, or whose node ID is not in the node table, keep
                    ' their position.
                    If (VtokFT IsNot Nothing AndAlso VtokFT.ToConnection IsNot Nothing) Then
                        UzelFT = sTableUzel.Feature(VtokFT.ToConnection.FeatureID)
                        If (UzelFT IsNot Nothing) Then

                            lstVertexes = VtokFT.GraphicObject.Vertexes
                            vertexToMove = lstVertexes(0)

                            vertexToMove.X = UzelFT.GraphicObject.Vertexes(0).X - 2
                            vertexToMove.Y = UzelFT.GraphicObject.Vertexes(0).Y - 2
                            vertexToMove.Z = UzelFT.GraphicObject.Vertexes(0).Z
                            lstVertexes(0) = vertexToMove

                            VtokFT.GraphicObject.Vertexes = lstVertexes
                            VtokFT.GraphicObject.ExtendsRefresh()
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:UpdateCoordinatesOfNodeInflow", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Moves both ends of every two-point link onto the first vertices of its From and To nodes,
    ''' including Z. Links with interior points are left as they are.
    ''' </summary>
    Private Sub UpdateCoordinatesOfEdgeFeatures(ByRef sTableEdge As IFeatureTable, ByRef sTableUzel As IFeatureTable)
        Try
            If (sTableEdge IsNot Nothing AndAlso sTableEdge.Features IsNot Nothing AndAlso sTableEdge.Features.Count > 0) Then

                Dim lenCyGX As Integer = sTableEdge.Features.Count - 1
                Dim EdgeFT, UzelFT1, UzelFT2 As IFeature
                Dim lstVertexes As List(Of unEdPoint)
                Dim vertexToMove As unEdPoint

                For index As Integer = 0 To lenCyGX
                    EdgeFT = sTableEdge.Features(index)
                    If (EdgeFT IsNot Nothing AndAlso EdgeFT.FromConnection IsNot Nothing AndAlso EdgeFT.ToConnection IsNot Nothing) Then
                        UzelFT1 = sTableUzel.Feature(EdgeFT.FromConnection.FeatureID)
                        UzelFT2 = sTableUzel.Feature(EdgeFT.ToConnection.FeatureID)
                        If (UzelFT1 IsNot Nothing AndAlso UzelFT2 IsNot Nothing) Then

                            lstVertexes = EdgeFT.GraphicObject.Vertexes
                            ' The two-point test protects links that VERTICES has already
                            ' extended. They keep the endpoints set by the call made just before
                            ' that section.
                            If (lstVertexes.Count = 2) Then
                                'Start point
                                vertexToMove = lstVertexes(0)
                                vertexToMove.X = UzelFT1.GraphicObject.Vertexes(0).X
                                vertexToMove.Y = UzelFT1.GraphicObject.Vertexes(0).Y
                                vertexToMove.Z = UzelFT1.GraphicObject.Vertexes(0).Z
                                lstVertexes(0) = vertexToMove

                                'End point
                                vertexToMove = lstVertexes(1)
                                vertexToMove.X = UzelFT2.GraphicObject.Vertexes(0).X
                                vertexToMove.Y = UzelFT2.GraphicObject.Vertexes(0).Y
                                vertexToMove.Z = UzelFT2.GraphicObject.Vertexes(0).Z
                                lstVertexes(1) = vertexToMove

                                EdgeFT.GraphicObject.Vertexes = lstVertexes
                                EdgeFT.GraphicObject.ExtendsRefresh()
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:UpdateCoordinatesOfEdgeFeatures", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds catchments whose Enabled flag is False as squares around their outlet node's
    ''' current position. It sets each one enabled, so a second call leaves it alone.
    ''' </summary>
    Private Sub UpdateCoordinatesOfCatchemnts(ByVal sTableUzel As IFeatureTable, ByRef sTablePovodi As IFeatureTable)
        If (sTablePovodi IsNot Nothing) AndAlso (sTablePovodi.Features IsNot Nothing) Then
            Dim lastPos As Integer = sTablePovodi.Features.Count

            If (lastPos > 0) Then
                lastPos = lastPos - 1

                Dim outletPoint As unEdPoint = Nothing
                Dim dRx, dSide As Double
                Dim lstVertexes As List(Of unEdPoint) = Nothing
                Dim catchmentFeature As IFeature = Nothing
                For index As Integer = 0 To lastPos
                    catchmentFeature = sTablePovodi.Features(index)
                    If (catchmentFeature IsNot Nothing) Then
                        If Not (catchmentFeature.Enabled) Then
                            ' Enabled is set before the geometry checks, so a catchment that fails
                            ' them is still marked as handled.
                            catchmentFeature.Enabled = True

                            If (catchmentFeature.ToConnection.IsValid = True) Then
                                ' The outlet is found by the connection's FeatureID, so that node
                                ' must still be in the node table.
                                outletPoint = sTableUzel.Feature(catchmentFeature.ToConnection.FeatureID).GraphicObject.Vertexes(0)

                                ' A catchment without a "plocha" value keeps its current vertices.
                                If (catchmentFeature.DataRow.Item("plocha").GetType IsNot GetType(System.DBNull)) Then

                                    dRx = CDbl(catchmentFeature.DataRow.Item("plocha"))
                                    lstVertexes = catchmentFeature.GraphicObject.Vertexes
                                    ' The existing vertices, including any outline POLYGONS gave
                                    ' this catchment, are cleared and replaced.
                                    lstVertexes.Clear()

                                    ' The side is computed as in SUBCATCHMENTS: area 4 gives dSide
                                    ' 100 around the outlet.
                                    dSide = Math.Sqrt(10000 * dRx) / 2

                                    With outletPoint
                                        lstVertexes.Add(New unEdPoint(.X - dSide, .Y + dSide, .Z))
                                        lstVertexes.Add(New unEdPoint(.X + dSide, .Y + dSide, .Z))
                                        lstVertexes.Add(New unEdPoint(.X + dSide, .Y - dSide, .Z))
                                        lstVertexes.Add(New unEdPoint(.X - dSide, .Y - dSide, .Z))
                                        lstVertexes.Add(New unEdPoint(.X - dSide, .Y + dSide, .Z)) 'Uzavrit
                                    End With

                                    catchmentFeature.GraphicObject.Vertexes = lstVertexes
                                End If
                            End If

                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Places rain gauges still lying exactly at the origin in a row starting at the map point from
    ''' MAP, one unit apart in X by table index. Nothing happens without that point.
    ''' </summary>
    Private Sub UpdateCoordinatesOfRaigauges(ByVal pt_of_upper_left_corner As unEdPoint, ByRef sTableSrazkomer As IFeatureTable)
        If (pt_of_upper_left_corner IsNot Nothing) AndAlso
            (sTableSrazkomer IsNot Nothing AndAlso sTableSrazkomer.Features IsNot Nothing) Then

            Dim lastPos As Integer = sTableSrazkomer.Features.Count - 1
            Dim rainGageFeature As IFeature = Nothing
            Dim lstVertexes As List(Of unEdPoint) = Nothing
            Dim vertex As unEdPoint = Nothing
            For index As Integer = 0 To lastPos
                rainGageFeature = sTableSrazkomer.Features(index)
                lstVertexes = rainGageFeature.GraphicObject.Vertexes
                vertex = lstVertexes(0)
                ' Only gauges at exactly (0,0) are moved. With the corner at (500,800), the gauge
                ' at index 3 goes to (503,800).
                If (vertex.X = 0 AndAlso vertex.Y = 0) Then
                    vertex.X = pt_of_upper_left_corner.X + (index * 1)
                    vertex.Y = pt_of_upper_left_corner.Y
                    lstVertexes(0) = vertex
                    rainGageFeature.GraphicObject.Vertexes = lstVertexes
                    rainGageFeature.GraphicObject.ExtendsRefresh()
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds an outline for the shapes handled below and stores it under the profile name, unless
    ''' a profile with that name already exists. dV1 carries the shape's extra dimension.
    ''' </summary>
    Private Sub InsertNewXsectionToProfileTable(ByVal strProfileID As String, ByVal strProfileShape As String, ByVal dWidth As Double, ByVal dHeight As Double, ByVal dV1 As Double, ByVal dV2 As Double, ByRef sTableProfil As IFeatureTable)
        Try
            Dim d1, d2, dCoverHeight As Double
            d1 = 0
            d2 = 0

            ' The values that the existence check returns in d1 and d2 are not used here.
            If (Not ProfileAlreadyExists(sTableProfil, strProfileID, d1, d2)) Then
                Dim pList As New Profile.Profile
                Dim arrXval() As Double = Nothing
                Dim arrYval() As Double = Nothing

                Select Case strProfileShape
                    ' The trapezoid is built from top width, height and bottom width. XSECTIONS
                    ' passes the bottom width in dV1.
                    Case "TRAPEZOIDAL"
                        'Corresponds to a trapezoidal channel cross section.
                        pList.Factory.Create_Trapezoid(dWidth, dHeight, dV1)
                        pList.Factory.GetProfileDefinition(arrXval, arrYval)

                    Case "TRIANGULAR"
                        ' A three-point V: width 2 and height 1 give (-1,1), (0,0), (1,1).
                        ReDim arrXval(2)
                        ReDim arrYval(2)

                        arrXval(0) = -1 * (dWidth / 2)
                        arrYval(0) = dHeight

                        arrXval(1) = 0
                        arrYval(1) = 0

                        arrXval(2) = dWidth / 2
                        arrYval(2) = dHeight

                    Case "HORIZ_ELLIPSE", "VERT_ELLIPSE"
                        pList.Factory.Create_Ellipse(dWidth, dHeight)
                        pList.Factory.GetProfileDefinition(arrXval, arrYval)

                    Case "ARCH"

                        pList.Factory.Create_Arch_Universal(dWidth, dHeight)
                        pList.Factory.GetProfileDefinition(arrXval, arrYval)

                    Case "RECT_TRIANGULAR"

                        ' A five-point outline with vertical sides down to the triangle height dV1
                        ' and an apex at the origin.
                        ReDim arrXval(4)
                        ReDim arrYval(4)

                        arrXval(0) = -1 * (dWidth / 2)
                        arrYval(0) = dHeight

                        arrXval(1) = -1 * (dWidth / 2)
                        arrYval(1) = dV1

                        arrXval(2) = 0
                        arrYval(2) = 0

                        arrXval(3) = dWidth / 2
                        arrYval(3) = dV1

                        arrXval(4) = dWidth / 2
                        arrYval(4) = dHeight

                    Case "RECT_ROUND"
                        'Radius of bottom
                        dCoverHeight = Math.Sqrt(Math.Pow(dV1, 2) - Math.Pow((dWidth / 2), 2))
                        ' The radius must be at least half the width. Width 2 and radius 1.25 give
                        ' √(1.5625 − 1) = 0.75, so the segment height passed is 1.25 − 0.75 = 0.5.
                        pList.Factory.Create_RectangleWithCircleSegmentBottom(dWidth, dHeight, dV1 - dCoverHeight)
                        pList.Factory.GetProfileDefinition(arrXval, arrYval)

                    Case "MODBASKETHANDLE"
                        'Radius of top
                        dCoverHeight = Math.Sqrt(Math.Pow(dV1, 2) - Math.Pow((dWidth / 2), 2))
                        ' The same segment arithmetic as RECT_ROUND, applied to the top radius.
                        pList.Factory.Create_RectangleWithCircleSegmentTop(dWidth, dHeight, dV1 - dCoverHeight)
                        pList.Factory.GetProfileDefinition(arrXval, arrYval)

                    Case "HORSESHOE"
                        pList.Factory.Create_Horseshoe_Standard(dWidth)
                        pList.Factory.GetProfileDefinition(arrXval, arrYval)

                End Select

                ' Shapes not listed above leave both arrays Nothing, and the call below then
                ' stores nothing.
                Inner_InsertXsectionToProfileTable(strProfileID, arrXval, arrYval, sTableProfil)

            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:InsertNewXsectionToProfileTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Encodes an X/Y outline into a byte buffer and writes it, with its width and height, to the
    ''' profile row that has this name. If no such row exists, a new profile is inserted.
    ''' </summary>
    Friend Sub Inner_InsertXsectionToProfileTable(ByVal strProfileID As String, ByRef dX() As Double, ByRef dY() As Double, ByRef sTableProfil As IFeatureTable)
        Try
            If (dX IsNot Nothing AndAlso dX IsNot Nothing) Then
                Dim idWkbPolygonLength As Integer = 1
                ' The buffer holds 13 bytes plus 16 per point: 5 points need 93 bytes. lenArr is
                ' then reset to 0 and used as the write offset.
                Dim lenArr As Integer = 9 + (4 + (dX.Length * 16))
                Dim arrBytes(lenArr - 1) As Byte
                lenArr = 0
                SetWKBPolygonToByteArray(dX, dY, lenArr, arrBytes)

                Dim w, h As Double
                w = 0
                h = 0
                ' The width and height are measured from the outline itself, not taken from the
                ' caller.
                GetProfileWidthAndHeight(dX, dY, idWkbPolygonLength, w, h)

                ' Single quotes are doubled so the name can be used inside the filter: A'1 becomes
                ' 'A''1'.
                Dim strFilter As String = String.Format("nazev='{0}'", strProfileID.Replace("'", "''"))
                Dim foundRows() As DataRow = sTableProfil.DataTable.Select(strFilter)
                ' An existing row is overwritten in place, so storing the same name again updates
                ' that row instead of adding another.
                If (foundRows.Length > 0) Then
                    foundRows(0).Item("popis") = strProfileID
                    foundRows(0).Item("sirka") = w
                    foundRows(0).Item("vyska") = h
                    foundRows(0).Item("SHAPE") = arrBytes
                Else
                    InsertNewProfile(sTableProfil, strProfileID, strProfileID, w, h, arrBytes)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:Inner_InsertXsectionToProfileTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Turns a TABULAR storage curve into a depth table for the one storage node whose "poznamka"
    ''' holds the curve ID. The depths are shifted by the node's "dno" before storing.
    ''' </summary>
    Private Sub InsertNewStorageToDataTable(ByVal strStorageID As String, ByVal lstOfH As List(Of Double), ByVal lstOfSa As List(Of Double), ByRef sTableUzel As IFeatureTable, ByRef sTableStructData As IFeatureTable)
        Try
            ' Storage nodes carry subtype 210, and STORAGE wrote the curve name into "poznamka".
            ' If no node or more than one node matches, nothing is stored.
            Dim lstFeatures As List(Of IFeature) = sTableUzel.SelectFeatures(String.Format("SUB_TYPE=210 AND poznamka={0}{1}{0}", "'"c, strStorageID.Replace("'", "''")))

            If (lstFeatures IsNot Nothing AndAlso lstFeatures.Count = 1 AndAlso lstFeatures(0) IsNot Nothing) Then

                Dim lastPos As Integer = lstOfH.Count - 1
                Dim lstOfArea(lastPos) As Double
                Dim dSa As Double = 0

                For index As Integer = 0 To lastPos

                    ' Each step multiplies the square root of the area value by the depth step and
                    ' adds the previous total. Depths 0, 1, 2 with areas 100, 400, 900 give 0, 20,
                    ' then 20 + 30 = 50.
                    dSa = Math.Sqrt(lstOfSa(index))

                    If (index = 0) Then
                        lstOfArea(index) = dSa * lstOfH(index)
                    Else
                        'U vsech ostatnich odectu od predchozi protoze Sa je kumulativni
                        lstOfArea(index) = dSa * (lstOfH(index) - lstOfH(index - 1))
                        lstOfArea(index) += lstOfArea(index - 1)
                    End If
                Next

                Dim dNodeTerrain As Double = CDbl(lstFeatures(0).DataRow.Item("dno"))

                For index As Integer = 0 To lastPos
                    ' The caller's depth list is shifted in place from depth to elevation: dno 95
                    ' turns 0, 1, 2 into 95, 96, 97.
                    lstOfH(index) += dNodeTerrain
                Next

                ' The row is keyed by the node's ID and related to the curve name, with
                ' elevations, accumulated values and the original area values.
                InsertNewGeometryData(sTableStructData, lstFeatures(0).sellaTiaID, New structDataRelation(1, strStorageID), lstOfH.ToArray, lstOfArea, lstOfSa.ToArray)
            End If

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:InsertNewStorageToDataTable (TABULAR)", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Samples the functional storage formula at ten depths from 0 to the maximum depth,
    ''' accumulates the same running value as the tabular overload, shifts the depths by the invert,
    ''' converts from US units when needed and stores the rows under the storage ID.
    ''' </summary>
    Private Sub InsertNewStorageToDataTable(ByVal strStorageID As String, ByVal InvElevation As String, ByVal MaxDepth As String,
                                            ByVal A0 As String, ByVal A1 As String, ByVal A2 As String)
        Try
            Dim dInvElevation As Double
            dInvElevation = StringToNumber(InvElevation)

            Dim dMaxDepth As Double
            dMaxDepth = StringToNumber(MaxDepth)

            Dim dA0 As Double
            dA0 = StringToNumber(A0)

            Dim dA1 As Double
            dA1 = StringToNumber(A1)

            Dim dA2 As Double
            dA2 = StringToNumber(A2)

            ' Nine steps give ten samples, indices 0 to 9.
            Dim steps As Integer = 9
            Dim dSa As Double = 0
            Dim dH(steps) As Double
            Dim dArea(steps) As Double
            Dim dSa_list(steps) As Double
            For index As Integer = 0 To steps

                dH(index) = dMaxDepth * (index / steps)

                ' The area value is A0 + A1·h^A2. With A2 = 0 the first sample is A0 + A1, because
                ' Math.Pow returns 1 for zero to the power zero.
                dSa_list(index) = dA0 + (dA1 * Math.Pow(dH(index), dA2))

                dSa = Math.Sqrt(dSa_list(index))

                If (index = 0) Then
                    ' Maximum depth 3 with A0 10, A1 5, A2 1: h1 = 1/3 gives 11.667, √ ≈ 3.416, so
                    ' the running value is about 1.139.
                    dArea(index) = dSa * dH(index)
                Else
                    'U vsech ostatnich odectu od predchozi protoze Sa je kumulativni
                    dArea(index) = dSa * (dH(index) - dH(index - 1))
                    dArea(index) += dArea(index - 1)
                End If
            Next

            For index As Integer = 0 To steps
                dH(index) += dInvElevation
            Next

            ' The inputs arrive as raw file values, so US units are converted here, after the
            ' invert has been added.
            If Not (SI_Units) Then
                For index As Integer = 0 To steps
                    dH(index) *= foot_to_meter
                    dArea(index) *= sq_foot_to_meter
                    dSa_list(index) *= sq_foot_to_meter
                Next
            End If

            Dim dbXSG As IFeatureTable = unEdService.Table("c_data")

            InsertNewGeometryData(dbXSG, strStorageID, New structDataRelation(1, strStorageID), dH, dArea, dSa_list)

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:InsertNewStorageToDataTable (FUNCTIONAL)", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Stores a SHAPE curve as a profile and copies its width and height, scaled by the conduit's
    ''' full height, onto the one conduit using it.
    ''' </summary>
    Private Sub InsertNewShapeToProfileTable(ByVal strProfileID As String, ByVal strDescr As String, ByVal lstOfX As List(Of Double), ByVal lstOfY As List(Of Double),
                                             ByRef sTableUsek As IFeatureTable, ByRef sTableProfil As IFeatureTable)
        Try
            ' Only conduits that XSECTIONS marked as CUSTOM with this curve name are selected.
            ' Exactly one match is required, and otherwise nothing is stored.
            Dim lstFeatures As List(Of IFeature) = sTableUsek.SelectFeatures(String.Format("c_profil_typ=0 AND c_profil_nazev={0}{1}{0}", "'"c, strProfileID.Replace("'", "''")))

            If (lstFeatures IsNot Nothing AndAlso lstFeatures.Count = 1 AndAlso lstFeatures(0) IsNot Nothing) Then

                Dim w, h As Double
                w = 0
                h = 0

                If (Not ProfileAlreadyExists(sTableProfil, strProfileID, w, h)) Then
                    Dim arrBytes() As Byte
                    Dim idWkbPolygonLength As Integer
                    idWkbPolygonLength = 2
                    Dim lenArr As Integer
                    ' The line-string buffer needs 9 bytes plus 16 per point: a 6-point curve
                    ' needs 105 bytes.
                    lenArr = 9 + (lstOfX.Count * 16)
                    ReDim arrBytes(lenArr - 1)
                    lenArr = 0
                    ' The columns are swapped: the curve's second column becomes X and its first
                    ' column becomes Y of the stored outline.
                    SetWKBLineStringToByteArray(lstOfY.ToArray, lstOfX.ToArray, lenArr, arrBytes)

                    GetProfileWidthAndHeight(lstOfY.ToArray, lstOfX.ToArray, idWkbPolygonLength, w, h)

                    InsertNewProfile(sTableProfil, strProfileID, strDescr, w, h, arrBytes)
                End If

                ' If ProfileAlreadyExists returned True, sirka and vyska receive whatever it
                ' left in w and h, times the full height. Both start at 0.
                Dim lastPos As Integer = lstFeatures.Count - 1
                For index As Integer = 0 To lastPos
                    Dim fullHeight As Double = CDbl(lstFeatures(index).DataRow.Item("vyska"))
                    ' The curve values are scaled by the conduit's height: with w 1.0, h 1.0 and
                    ' "vyska" 2, both "sirka" and "vyska" become 2.
                    lstFeatures(index).DataRow.Item("sirka") = w * fullHeight
                    lstFeatures(index).DataRow.Item("vyska") = h * fullHeight
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:InsertNewShapeToProfileTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Converts one curve point to metric according to the curve type. Flows go through
    ''' FlowUnitsTranslation, and lengths, areas and volumes use the foot factors in US units.
    ''' </summary>
    Private Function CreateNewCurveVertex(ByVal strCurveType As String, ByVal strXValue As String, ByVal strYValue As String) As unEdPoint
        Dim x1, y1 As Double
        x1 = StringToNumber(strXValue)
        y1 = StringToNumber(strYValue)

        Select Case strCurveType
            Case "STORAGE"
                ' A storage curve has depth against area, so X is converted as a length and Y as
                ' an area.
                If Not (SI_Units) Then
                    x1 *= foot_to_meter
                End If
                If Not (SI_Units) Then
                    y1 *= sq_foot_to_meter
                End If

            Case "SHAPE"
                If Not (SI_Units) Then
                    x1 *= foot_to_meter
                End If

                If Not (SI_Units) Then
                    y1 *= foot_to_meter
                End If

            Case "DIVERSION"
                ' Both columns of a diversion curve are flows.
                x1 = FlowUnitsTranslation(x1)
                y1 = FlowUnitsTranslation(y1)

            Case "PUMP1"
                If Not (SI_Units) Then
                    ' PUMP1 has volume against flow, so X uses the cubed foot factor, about
                    ' 0.028317.
                    x1 *= Math.Pow(foot_to_meter, 3)
                End If
                y1 = FlowUnitsTranslation(y1)

            Case "PUMP2"
                If Not (SI_Units) Then
                    x1 *= foot_to_meter
                End If
                y1 = FlowUnitsTranslation(y1)

            Case "PUMP3"
                If Not (SI_Units) Then
                    x1 *= foot_to_meter
                End If
                y1 = FlowUnitsTranslation(y1)

            Case "PUMP4"
                If Not (SI_Units) Then
                    x1 *= foot_to_meter
                End If
                y1 = FlowUnitsTranslation(y1)

            Case "RATING"
                If Not (SI_Units) Then
                    x1 *= foot_to_meter
                End If
                y1 = FlowUnitsTranslation(y1)

            ' CONTROL points, and any type not listed, are returned as read.
            Case "CONTROL"
        End Select

        Return New unEdPoint(x1, y1, 0)
    End Function

    ''' <summary>
    ''' Stores any curve that is not STORAGE, SHAPE or TIDAL as an X/Y table in "c_data", related to
    ''' its curve type.
    ''' </summary>
    Private Sub InsertNewCurveToDataTable(ByVal strUnEdID As String, ByVal strCurveType As String, ByVal strDescr As String, ByVal lstOfX As List(Of Double), ByVal lstOfY As List(Of Double), ByRef sTableStructData As IFeatureTable)
        Try
            Dim idTable As Integer = 2

            Select Case strCurveType
                Case "DIVERSION" 'Rating Curve
                Case "PUMP1"
                Case "PUMP2"
                Case "PUMP3"
                Case "PUMP4"
                Case "RATING"
                Case "CONTROL" 'Rating Curve
            End Select

            ' Every type uses relation table 2. The Select Case above leaves idTable unchanged.
            InsertNewQHData(sTableStructData, strUnEdID, New structDataRelation(idTable, strCurveType), lstOfX.ToArray, lstOfY.ToArray)

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:InsertNewCurveToDataTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Converts a tidal curve point: hours become days, and in US units the stage becomes metres.
    ''' </summary>
    Private Function CreateNewTPVertex(ByVal strCurveType As String, ByVal strXValue As String, ByVal strYValue As String) As unEdPoint
        Dim x1, y1 As Double
        x1 = StringToNumber(strXValue)
        y1 = StringToNumber(strYValue)

        Select Case strCurveType
            ' Hours become days: 12 → 0.5. Only TIDAL is handled, and it is the only type the
            ' callers pass.
            Case "TIDAL"
                'zda se, ze pro slapovou tabulku by mely byt jednotky prevedeny na dny
                x1 /= 24 '1h = 1/24d
                If Not (SI_Units) Then
                    y1 *= foot_to_meter
                End If

        End Select

        Return New unEdPoint(x1, y1, 0)
    End Function

    ''' <summary>
    ''' Adds a new "c_data" row for a tidal curve, with "typ" 5 and the points encoded as a line
    ''' string in "h1".
    ''' </summary>
    Friend Sub InsertNewTPData(ByVal strUnEdID As String, ByVal lstOfX As List(Of Double), ByVal lstOfY As List(Of Double), ByRef sTableStructData As IFeatureTable)
        Try
            Dim dbRow As DataRow
            dbRow = sTableStructData.DataTable.NewRow
            dbRow.Item("nazev") = strUnEdID
            dbRow.Item("typ") = 5

            ' The buffer needs 9 bytes plus 16 per point. lenArr is reset to 0 and used as the
            ' write offset.
            Dim lenArr As Integer = 9 + (lstOfY.Count * 16)
            Dim arrBytes(lenArr - 1) As Byte

            lenArr = 0
            SetWKBLineStringToByteArray(lstOfX.ToArray, lstOfY.ToArray, lenArr, arrBytes)

            dbRow.Item("h1") = arrBytes

            sTableStructData.DataTable.Rows.Add(dbRow)

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:InsertNewTPData", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Turns a time string and value into a point whose X is a date serial in days. The time is
    ''' added to the row's own date, or to StartDay when no date is given.
    ''' </summary>
    Private Function CreateNewTSVertex(ByVal strXValue As String, ByVal strYValue As String, Optional ByVal strDate As String = "") As unEdPoint
        Dim x1, y1 As Double
        ' "H:MM" becomes decimal hours before parsing: "1:30" → 1.5 → 0.0625 days.
        If (strXValue.Contains(":")) Then
            Dim pos As Integer = strXValue.IndexOf(":")
            Dim strHour As String = strXValue.Substring(0, pos)
            Dim strMinute As String = strXValue.Substring(pos + 1)

            Dim hh As Integer = CInt(strHour)
            Dim mm As Integer = CInt(strMinute)
            Dim aux As Double
            aux = hh + (mm / 60)
            strXValue = aux.ToString
        End If
        x1 = StringToNumber(strXValue)
        x1 /= 24 '1h = 1/24d

        If (strDate.Length > 0) Then
            Dim dateValue As DateTime = Date.MinValue
            ' Date.TryParse uses the current culture. When it fails, the text is split on '/' or
            ' '-' and read as month, day, year. Anything else falls back to a fixed date in the
            ' code.
            If (Date.TryParse(strDate, dateValue) = False) Then
                Dim arrField As String() = strDate.Split(New String() {"/", "-"}, StringSplitOptions.RemoveEmptyEntries)
                If (arrField IsNot Nothing AndAlso arrField.Length = 3) Then
                    Dim yyyy As Integer = CInt(arrField(2))
                    Dim mm As Integer = CInt(arrField(0))
                    Dim dd As Integer = CInt(arrField(1))
                    dateValue = New DateTime(yyyy, mm, dd)
                Else
                    dateValue = New Date(2010, 6, 13)
                End If
            End If

            ' ToOADate gives days as a Double, so adding the day fraction yields the full
            ' timestamp.
            x1 += dateValue.ToOADate

        Else
            x1 += StartDay.ToOADate
        End If

        y1 = StringToNumber(strYValue)

        Return New unEdPoint(x1, y1, 0)
    End Function

    ''' <summary>
    ''' Adds a new "c_data" row for a time series, with "typ" 4 and time against value encoded as a
    ''' line string in "h1". Both arrays must have the same length.
    ''' </summary>
    Friend Sub InsertNewTSData(ByRef sTableStructData As IFeatureTable, ByVal nazev As String, ByVal dTime() As Double, ByVal dValue() As Double)
        Try
            Dim dbRow As DataRow
            dbRow = sTableStructData.DataTable.NewRow
            dbRow.Item("nazev") = nazev
            dbRow.Item("typ") = 4

            Dim lenArr As Integer = 9 + (dValue.Length * 16)
            Dim arrBytes(lenArr - 1) As Byte

            lenArr = 0
            SetWKBLineStringToByteArray(dTime, dValue, lenArr, arrBytes)

            dbRow.Item("h1") = arrBytes
            sTableStructData.DataTable.Rows.Add(dbRow)

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:InsertNewTSData", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a new "c_data" row for a pattern, with "typ" 5 and its 1-based index against value
    ''' encoded as a line string in "h1".
    ''' </summary>
    Friend Sub InsertNewPatternData(ByRef sTableStructData As IFeatureTable, ByVal nazev As String, ByVal dStep() As Double, ByVal dValue() As Double)
        Try
            Dim dbRow As DataRow
            dbRow = sTableStructData.DataTable.NewRow
            dbRow.Item("nazev") = nazev
            dbRow.Item("typ") = 5

            Dim lenArr As Integer = 9 + (dValue.Length * 16)
            Dim arrBytes(lenArr - 1) As Byte

            lenArr = 0
            SetWKBLineStringToByteArray(dStep, dValue, lenArr, arrBytes)

            dbRow.Item("h1") = arrBytes
            sTableStructData.DataTable.Rows.Add(dbRow)

        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:InsertNewPatternData", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Converts a flow from the file's FLOW_UNITS to cubic metres per second. Units not listed here
    ''' return the value unchanged.
    ''' </summary>
    Private Function FlowUnitsTranslation(ByVal dInflow As Double) As Double
        Dim dAux As Double
        dAux = dInflow
        Select Case FlowUnits
            Case "CFS"
                '1ft3s-1 = 0.028316846592m3s-1
                dAux *= 0.028316846592
            Case "GPM"
                '1gal/min = 0.003785411784m3 / 60s
                dAux *= 0.003785411784 / 60
            Case "MGD"
                '1mil gal per day = 3785.411784m3 / 86400s
                dAux *= 3785.411784 / 86400
            Case "CMS"
                'm3s-1
                dAux *= 1
            Case "LPS"
                '1ls-1 = 0.001m3s-1
                dAux *= 0.001
            Case "MLD"
                '1 million liters per day = 1000m3 / 86400s
                dAux *= 1000 / 86400
        End Select

        Return dAux
    End Function

End Module
