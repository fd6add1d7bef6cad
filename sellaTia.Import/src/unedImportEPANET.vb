' Imports an EPANET network description, read as text lines, into the editor's feature tables.
' Junctions and emitters go to v_uzel, reservoirs and tanks to v_nadrz, pipes and valves to
' v_potrubi, pumps to v_cerpadlo and demand rows to uzlovy_vtok, while curves and patterns are
' stored through CommonData. OpenINPFile makes two passes over the lines. The first reads OPTIONS
' and TIMES, which set the module's unit state and the computation settings saved to XML and to
' epanet_settings. The second hands each section header to a ReadSection_ function, which returns
' the line before the next header so the caller's loop resumes there. Points are created at the
' origin and edges take their nodes' current positions, so inflow and edge geometry is recomputed
' from the connected nodes after all sections, and every error is logged through GlobalWriteError
' instead of being thrown.
Imports sellaTia.Common
Imports sellaTia.TypeLib
Imports System.IO
Imports sellaTia.Import.unEdImportMain

Module unEdImportEPANET
    ' Input EPANET file can't have different Units, only one Flow Unit is avaible
    Private Const foot_to_meter As Double = 0.3048
    ''' <summary>
    ''' Callers divide the result by 1000, so a 12 in diameter becomes 304.8 mm and then 0.3048 m.
    ''' </summary>
    Private Const inch_to_millimeter As Single = 25.4
    Private Const square_foot_to_meter As Single = 0.09290304
    ''' <summary>
    ''' Applied to the tank minimum volume, e.g. 100 cubic feet becomes about 2.83 cubic metres.
    ''' </summary>
    Private Const cubic_foot_to_meter As Single = 0.028316846
    ''' <summary>
    ''' SI_Units and FlowUnits are module state set by a UNITS line. Each import starts from
    ''' LPS, so a file without UNITS is read in LPS.
    ''' </summary>
    Private SI_Units As Boolean = True
    ''' <summary>
    ''' Holds one of the ten flow unit words accepted in ReadSection_OPTIONS and selects the factor
    ''' used in FlowUnitsTranslation.
    ''' </summary>
    Private FlowUnits As String = "LPS"

    ''' <summary> SUB_TYPE of v_uzel (1 to 3), v_nadrz (1, 2) and uzlovy_vtok (2), as the EPANET export reads them. </summary>
    Friend Enum enumFeatureSubTypeBod
        ''' <summary>
        ''' Member values repeat across the node tables (uzel and nadrz are both 1), so a SubType
        ''' number has a meaning only together with the table its feature lives in.
        ''' </summary>
        uzel = 1
        uzel_s_potrebou = 2
        uzel_s_vydatnimu = 3
        nadrz = 1
        nadrz_vypocet = 2
        uzel_s_vtokem = 2
    End Enum

    ''' <summary> SUB_TYPE of v_potrubi (pipe 1, valve 2) and v_cerpadlo (POWER 1, HEAD 2), as the EPANET export reads them. </summary>
    Friend Enum enumFeatureSubTypeLiniovy
        ''' <summary>
        ''' potrubi_soustavy and cerpadlo share the value 1; which one applies depends on whether
        ''' the edge sits in v_potrubi or in v_cerpadlo.
        ''' </summary>
        potrubi_soustavy = 1
        regulacni_element = 2
        cerpadlo = 1
        cerpadlo_sveho_typu_SQ = 2
    End Enum

    ''' <summary>
    ''' Entry point for one EPANET file. It reads the whole file into memory, runs the settings pass
    ''' and then the feature pass, repairs geometry, and finally assigns the five tables back
    ''' through unEdService.Table. An exception anywhere skips the steps after it, including the
    ''' write-back, and is only logged, so the caller receives no signal that the import stopped.
    ''' </summary>
    Friend Sub OpenINPFile(ByVal strFile As String)
        Try
            ' Unit state outlives each call, so it is reset here. Without this reset, a US file
            ' imported earlier would make the next file's lengths be multiplied by foot_to_meter
            ' even when that file has no UNITS line.
            SI_Units = True
            FlowUnits = "LPS"
            Dim arr() As String = GetTextFileContentAsStringArray(strFile)
            ' A missing file, or one with a single line, imports nothing and leaves both the
            ' tables and the stored settings untouched.
            If Not arr Is Nothing AndAlso arr.Length > 1 Then
                Dim strLine As String = String.Empty
                ' 0 or 1, chosen by the HEADLOSS option or the stored settings; it selects the
                ' roughness column that GetMaterialName searches.
                Dim intHydraulicCalculationAuthor As Integer = 0
                ' The EPANET path and booAccelerateDialogueLoad are carried unchanged from the
                ' loaded settings to the saved ones, so the rewrite of the settings file keeps
                ' their stored values.
                Dim strEpanetPath As String = String.Empty
                Dim strDefaultPattern As String = String.Empty
                ' These defaults apply when neither the settings XML nor the file's TIMES section
                ' supplies a value; the loader and the section readers overwrite them ByRef.
                Dim tsCalcDuration As TimeSpan = TimeSpan.FromHours(0)
                Dim tsCalcStep As TimeSpan = TimeSpan.FromMinutes(30)
                Dim tsPatternStep As TimeSpan = TimeSpan.FromMinutes(30)
                Dim tsReportStep As TimeSpan = TimeSpan.FromMinutes(30)
                Dim dDemandMultiplier As Double = 1
                Dim booAccelerateDialogueLoad As Boolean = True
                ' Stored settings are loaded first, so the file's OPTIONS and TIMES override only
                ' the keys they contain. For example, a stored demand multiplier survives unless
                ' the file has a DEMAND MULTIPLIER line.
                LoadObvebexVodaSettings(intHydraulicCalculationAuthor, strEpanetPath, strDefaultPattern, tsCalcDuration, tsCalcStep, tsPatternStep, tsReportStep, dDemandMultiplier, booAccelerateDialogueLoad)
                ' Jestlize nema definovanou dobu vypoctu cile, tak nebudu nastavovat ani vzorek
                If tsCalcDuration.TotalMinutes = 0 Then
                    strDefaultPattern = String.Empty
                End If
                ' Index of the last line, used as the inclusive upper bound of both passes and of
                ' every section reader.
                Dim intCountOfLines As Integer = arr.Length - 1
                ' Options
                For i As Integer = 0 To intCountOfLines
                    ' Upper-casing here serves only header detection. Because Contains is used, a
                    ' header is also found when other text surrounds it on the same line.
                    strLine = arr(i).ToUpper.Trim
                    If strLine.Contains("[OPTIONS]") Then
                        ' The reader returns the index of the line before the next header, and the
                        ' loop's Next then lands on that header so this pass still sees it. With
                        ' no later header, the reader returns the line after this one, and the
                        ' remaining data lines are scanned without matching anything.
                        i = ReadSection_OPTIONS(arr, i, intHydraulicCalculationAuthor, strDefaultPattern, dDemandMultiplier)
                    ElseIf strLine.Contains("[TIMES]") Then
                        i = ReadSection_TIMES(arr, i, tsCalcDuration, tsCalcStep, tsPatternStep, tsReportStep)
                    End If
                Next i
                ' Saved right after the first pass, so values read from the file become the
                ' defaults for the next import and fill the project's epanet_settings row, even if
                ' the feature pass fails afterwards.
                SaveObvebexVodaSettings(intHydraulicCalculationAuthor, strEpanetPath, strDefaultPattern, tsCalcDuration, tsCalcStep, tsPatternStep, tsReportStep, dDemandMultiplier, booAccelerateDialogueLoad)
                ' Core Tables 
                Dim sTableUzel As IFeatureTable = unEdService.Table("v_uzel")
                Dim sTableNadrz As IFeatureTable = unEdService.Table("v_nadrz")
                Dim sTablePotrubi As IFeatureTable = unEdService.Table("v_potrubi")
                Dim sTableCS As IFeatureTable = unEdService.Table("v_cerpadlo")
                Dim sTableUzlovyVtok As IFeatureTable = unEdService.Table("uzlovy_vtok")
                ' Sections are handled in file order, so a section can use only features created
                ' by sections that come earlier in the file. For example, a [PIPES] line whose end
                ' nodes appear in a later [JUNCTIONS] section is skipped.
                For i As Integer = 0 To intCountOfLines
                    strLine = arr(i).ToUpper.Trim
                    If strLine.Contains("[JUNCTIONS]") Then
                        i = ReadSection_JUNCTIONS(arr, i, sTableUzel)
                    ElseIf strLine.Contains("[RESERVOIRS]") Then
                        i = ReadSection_RESERVOIRS(arr, i, sTableNadrz)
                    ElseIf strLine.Contains("[TANKS]") Then
                        i = ReadSection_TANKS(arr, i, sTableNadrz)
                    ElseIf strLine.Contains("[PIPES]") Then
                        ' The author code decides which roughness column the material lookup
                        ' compares and how the roughness value is scaled before the lookup.
                        i = ReadSection_PIPES(arr, i, sTablePotrubi, sTableUzel, sTableNadrz, intHydraulicCalculationAuthor)
                    ElseIf strLine.Contains("[PUMPS]") Then
                        i = ReadSection_PUMPS(arr, i, sTableCS, sTableUzel, sTableNadrz)
                    ElseIf strLine.Contains("[VALVES]") Then
                        i = ReadSection_VALVES(arr, i, sTablePotrubi, sTableUzel, sTableNadrz)
                    ElseIf strLine.Contains("[EMITTERS]") Then
                        i = ReadSection_EMITTERS(arr, i, sTableUzel)
                    End If
                    ' The separate If blocks never read a section twice. After a reader returns,
                    ' strLine still holds the header just handled, and no other group matches that
                    ' text.
                    If strLine.Contains("[CURVES]") Then
                        i = ReadSection_CURVES(arr, i)
                    ElseIf strLine.Contains("[PATTERNS]") Then
                        i = ReadSection_PATTERNS(arr, i)
                    ElseIf strLine.Contains("[DEMANDS]") Then
                        ' DEMANDS works only on junctions that already exist, so its effect
                        ' depends on [JUNCTIONS] coming earlier in the file.
                        i = ReadSection_DEMANDS(arr, i, sTableUzlovyVtok, sTableUzel)
                    End If
                    If strLine.Contains("[COORDINATES]") Then
                        ' COORDINATES moves nodes that already exist. Edges created earlier keep
                        ' the nodes' old positions until UpdateCoordinatesOfEdgeFeatures runs
                        ' below.
                        i = ReadSection_COORDINATES(arr, i, sTableUzel, sTableNadrz)
                    ElseIf strLine.Contains("[VERTICES]") Then
                        ' VERTICES inserts bends between an edge's two end points. This is why
                        ' only the end points are repaired afterwards, instead of the edge being
                        ' rebuilt.
                        i = ReadSection_VERTICES(arr, i, sTablePotrubi, sTableCS)
                    End If
                Next
                ' Prepocet souradnic uzloveho vtoku z prirazeneho uzlu
                UpdateCoordinatesOfNodeInflow(sTableUzlovyVtok)
                ' Prepocet souradnic cerpacky a potrubi z jejich prirazenych uzlu
                UpdateCoordinatesOfEdgeFeatures(sTablePotrubi)
                ' Valves share v_potrubi with pipes, so the call above repairs them too.
                UpdateCoordinatesOfEdgeFeatures(sTableCS)
                ' aktualizace extend vrstev
                RefreshExtendOfFeaturesInTable(sTableUzel)
                RefreshExtendOfFeaturesInTable(sTableNadrz)
                RefreshExtendOfFeaturesInTable(sTablePotrubi)
                RefreshExtendOfFeaturesInTable(sTableCS)
                RefreshExtendOfFeaturesInTable(sTableUzlovyVtok)
                ' Zapis tabulek zpet
                unEdService.Table("v_uzel") = sTableUzel
                unEdService.Table("v_nadrz") = sTableNadrz
                unEdService.Table("v_potrubi") = sTablePotrubi
                unEdService.Table("v_cerpadlo") = sTableCS
                unEdService.Table("uzlovy_vtok") = sTableUzlovyVtok
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportEPANET:OpenINPFile", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the key and value lines of [OPTIONS] into module state and into the ByRef settings
    ''' until the next header. Keys are matched case-insensitively. Keys other than UNITS, HEADLOSS,
    ''' PATTERN and DEMAND MULTIPLIER, such as TRIALS or ACCURACY, are passed over.
    ''' </summary>
    Private Function ReadSection_OPTIONS(ByVal arrFileLines() As String, ByVal position As Integer, ByRef HydraulicCalculationAuthor As Integer, ByRef DefaultPattern As String, ByRef DemandMultiplier As Double) As Integer
        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " OPTIONS")
            ' Skips the header line itself; if no later header appears, this value is returned
            ' unchanged.
            position += 1
            Dim intCountOfLines As Integer = arrFileLines.Length - 1
            Dim intProgressValue As Integer = 0
            Dim strLine As String = String.Empty
            Dim arrLine() As String = Nothing
            ' Only space and tab separate tokens. RemoveEmptyEntries collapses runs of separators,
            ' so 'UNITS    LPS' still gives exactly two tokens.
            Dim arrSplitChars() As String = {" ", vbTab}
            For i As Integer = position To intCountOfLines
                ' Pokrok
                intProgressValue = CType(((100 * i)) / (intCountOfLines + 1), Integer)
                unEdService.ProgressValue(intProgressValue)
                ' Lines are trimmed but not upper-cased here: keywords are compared in upper
                ' case, values must be written in upper case to be recognised. The caller
                ' upper-cases only to find headers.
                strLine = arrFileLines(i).Trim
                ' Preskakovat prazdne radky
                If strLine.Length > 0 AndAlso Not strLine.Substring(0, 1).Equals(";") Then
                    ' Cilova sekce (dalsi blok)
                    If strLine.Substring(0, 1).Equals("[") Then
                        ' Set one line before the header, so the caller's Next lands on the
                        ' header.
                        position = i - 1
                        Exit For
                    End If
                    ' A key with no value, such as a bare 'UNITS' line, makes arrLine(1) throw.
                    ' The catch below then ends the whole section and returns the position as it
                    ' stood, which is the line after the header.
                    arrLine = strLine.Split(arrSplitChars, StringSplitOptions.RemoveEmptyEntries)
                    ' U jednotek je nutne nastavit kroky, aby se spravne provadely prepocty mezi nimi v nasledujicich funkcich
                    If arrLine(0).ToUpper.Equals("UNITS") Then
                        ' US flow units also switch SI_Units off, so every elevation, length and
                        ' coordinate read later is scaled by foot_to_meter. SI flow units keep
                        ' metres. A unit word outside both lists leaves the previous state.
                        Select Case arrLine(1)
                            ' Flow Units
                            Case "CFS", "GPM", "MGD", "IMGD", "AFD"
                                SI_Units = False
                                FlowUnits = arrLine(1)
                            Case "LPS", "LPM", "MLD", "CMH", "CMD"
                                SI_Units = True
                                FlowUnits = arrLine(1)
                        End Select
                    ElseIf arrLine(0).ToUpper.Equals("HEADLOSS") Then
                        ' H-W and D-W both map to 0 and C-M to 1; any other formula word keeps the
                        ' author value loaded from the settings.
                        Select Case arrLine(1)
                            Case "H-W", "D-W"
                                HydraulicCalculationAuthor = 0
                            Case "C-M"
                                HydraulicCalculationAuthor = 1
                        End Select
                    ElseIf arrLine(0).ToUpper.Equals("PATTERN") Then
                        ' Set even when the duration check above cleared the default pattern,
                        ' because that check runs before this pass.
                        DefaultPattern = arrLine(1)
                    ElseIf arrLine(0).ToUpper.Equals("DEMAND") AndAlso arrLine(1).ToUpper.Equals("MULTIPLIER") Then
                        ' Only the three-token form 'DEMAND MULTIPLIER x' is read here. The value
                        ' is kept as a setting and passed to SaveObvebexVodaSettings.
                        DemandMultiplier = StringToNumber(arrLine(2))
                    End If
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportEPANET:ReadSection_OPTIONS", ex, "")
        End Try
        ' Assigned outside the Try, so a caught error still returns a usable position to the
        ' caller.
        ReadSection_OPTIONS = position
    End Function

    ''' <summary>
    ''' Reads four time keys of [TIMES] into the ByRef TimeSpans through
    ''' TransferTimesSectionInputToTimeSpanOutput. Keys such as PATTERN START or REPORT START are
    ''' passed over, because their second token is not TIMESTEP.
    ''' </summary>
    Private Function ReadSection_TIMES(ByVal arrFileLines() As String, ByVal position As Integer, ByRef CalcDuration As TimeSpan, ByRef CalcStep As TimeSpan, ByRef PatternStep As TimeSpan, ByRef ReportStep As TimeSpan) As Integer
        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " TIMES")
            position += 1
            Dim intCountOfLines As Integer = arrFileLines.Length - 1
            Dim intProgressValue As Integer = 0
            Dim strLine As String = String.Empty
            Dim arrLine() As String = Nothing
            Dim arrSplitChars() As String = {" ", vbTab}
            For i As Integer = position To intCountOfLines
                ' Pokrok
                intProgressValue = CType(((100 * i)) / (intCountOfLines + 1), Integer)
                unEdService.ProgressValue(intProgressValue)
                strLine = arrFileLines(i).Trim
                ' Preskakovat prazdne radky
                If strLine.Length > 0 AndAlso Not strLine.Substring(0, 1).Equals(";") Then
                    ' Cilova sekce (dalsi blok)
                    If strLine.Substring(0, 1).Equals("[") Then
                        position = i - 1
                        Exit For
                    End If
                    arrLine = strLine.Split(arrSplitChars, StringSplitOptions.RemoveEmptyEntries)
                    ' DURATION is one keyword, so its value starts at index 1; the two-word
                    ' keywords below start at index 2. Lines are not upper-cased: keywords are
                    ' compared in upper case, unit words must be upper case.
                    If arrLine(0).ToUpper.Equals("DURATION") Then
                        ' For example, 'DURATION 48 HOURS' gives two days and 'DURATION 24' gives
                        ' 24 decimal hours, one day.
                        CalcDuration = TransferTimesSectionInputToTimeSpanOutput(arrLine, 1)
                    ElseIf arrLine(0).ToUpper.Equals("HYDRAULIC") AndAlso arrLine(1).ToUpper.Equals("TIMESTEP") Then
                        ' For example, 'HYDRAULIC TIMESTEP 0:15' gives fifteen minutes and 'REPORT
                        ' TIMESTEP 1 HOURS' gives one hour.
                        CalcStep = TransferTimesSectionInputToTimeSpanOutput(arrLine, 2)
                    ElseIf arrLine(0).ToUpper.Equals("PATTERN") AndAlso arrLine(1).ToUpper.Equals("TIMESTEP") Then
                        PatternStep = TransferTimesSectionInputToTimeSpanOutput(arrLine, 2)
                    ElseIf arrLine(0).ToUpper.Equals("REPORT") AndAlso arrLine(1).ToUpper.Equals("TIMESTEP") Then
                        ReportStep = TransferTimesSectionInputToTimeSpanOutput(arrLine, 2)
                    End If
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportEPANET:ReadSection_TIMES", ex, "")
        End Try
        ReadSection_TIMES = position
    End Function

    ''' <summary>
    ''' Reads lines of the form 'ID elevation [demand [pattern]] [;note]' into v_uzel. An unknown ID
    ''' gets a new point, and a repeated ID updates the existing feature, so the values on the later
    ''' line win.
    ''' </summary>
    Private Function ReadSection_JUNCTIONS(ByVal arrFileLines() As String, ByVal position As Integer, ByRef sTableUzel As IFeatureTable) As Integer
        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " JUNCTIONS")
            position += 1
            Dim intCountOfLines As Integer = arrFileLines.Length - 1
            Dim intProgressValue As Integer = 0
            Dim strLine As String = String.Empty
            Dim arrLine() As String = Nothing
            Dim arrSplitChars() As String = {" ", vbTab}
            Dim objFeature As IFeature = Nothing
            Dim sDataRow As DataRow = Nothing
            Dim dValue As Double = 0
            For i As Integer = position To intCountOfLines
                ' Pokrok
                intProgressValue = CType(((100 * i)) / (intCountOfLines + 1), Integer)
                unEdService.ProgressValue(intProgressValue)
                strLine = arrFileLines(i).Trim
                ' Preskakovat prazdne radky
                If strLine.Length > 0 AndAlso Not strLine.Substring(0, 1).Equals(";") Then
                    ' Cilova sekce (dalsi blok)
                    If strLine.Substring(0, 1).Equals("[") Then
                        position = i - 1
                        Exit For
                    End If
                    arrLine = strLine.Split(arrSplitChars, StringSplitOptions.RemoveEmptyEntries)
                    ' Pokud uz uzel s danym ID existuje
                    If Not sTableUzel.Feature(arrLine(0)) Is Nothing Then
                        objFeature = sTableUzel.Feature(arrLine(0))
                    Else
                        ' New features are placed at (0,0,0) and receive the current feature count
                        ' as their index argument; COORDINATES moves them later.
                        objFeature = CreateNewPointFeature(sTableUzel.Features.Count, arrLine(0), New unEdPoint(0, 0, 0))
                        sTableUzel.FeatureAdd(objFeature)
                    End If
                    If Not objFeature Is Nothing Then
                        ' Reset to a plain junction on every line. A nonzero demand below upgrades
                        ' it, and an emitter later in the file overrides both.
                        objFeature.SubType = enumFeatureSubTypeBod.uzel
                        sDataRow = objFeature.DataRow
                        dValue = StringToNumber(arrLine(1))
                        If SI_Units = False Then
                            ' For example, an elevation of 100 ft is stored as 30.48 m.
                            dValue = dValue * foot_to_meter
                        End If
                        sDataRow.Item("dno") = dValue
                        ' (pozn. tvurce unDigu navrhl ulozit kotu jako hodnotu pro vypocet automatickeho vykresleni uzlu, kdy od hodnoty je vypocitan prumer kruhu)
                        sDataRow.Item("teren") = dValue + 2
                        ' Jestlize ma uzel definovane potrebu
                        If arrLine.Length > 2 Then
                            ' The demand is converted to L/s by FlowUnitsTranslation and then to
                            ' m3 per day. For example, 2 LPS gives 172.8, and 100 GPM gives about
                            ' 6.309 L/s and then 545.1.
                            dValue = StringToNumber(arrLine(2))
                            ' Prepocitaj prutok
                            dValue = FlowUnitsTranslation(dValue)
                            ' L/s times 86.4 gives cubic metres per day, the unit of potreba.
                            sDataRow.Item("potreba") = dValue * 86.4
                            ' Jestlize ma prirazenou potrebu, pak se pise jako typ uzlu uzel_s_potrebou
                            If dValue <> 0 Then
                                objFeature.SubType = enumFeatureSubTypeBod.uzel_s_potrebou
                            End If
                            ' Field 3 is the pattern name, or the note when it starts with ';'.
                            ' Because notes are split on spaces, only their first word is kept: ';
                            ' main' yields a lone ';' and no note, while ';main street' yields
                            ' 'main'.
                            If arrLine.Length > 3 Then
                                If Not arrLine(3).Substring(0, 1).Equals(";") Then
                                    sDataRow.Item("c_potreba_vzor") = arrLine(3)
                                    If arrLine.Length > 4 Then
                                        ' After a pattern, field 4 is read only as a note; a token
                                        ' there that does not start with ';' is ignored.
                                        If arrLine(4).Substring(0, 1).Equals(";") Then
                                            If arrLine(4).Length > 1 Then
                                                sDataRow.Item("poznamka") = arrLine(4).Substring(1)
                                            End If
                                        End If
                                    End If
                                Else
                                    If arrLine(3).Length > 1 Then
                                        sDataRow.Item("poznamka") = arrLine(3).Substring(1)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportEPANET:ReadSection_JUNCTIONS", ex, "")
        End Try
        ReadSection_JUNCTIONS = position
    End Function

    ''' <summary>
    ''' Reads lines of the form 'ID head [pattern] [;note]' into v_nadrz with subtype nadrz. The
    ''' head goes to tlak_vyska and the head pattern to c_tlak_vyska_vzor, and field 2 is told apart
    ''' from a note by its leading ';' as for junctions, one place to the left.
    ''' </summary>
    Private Function ReadSection_RESERVOIRS(ByVal arrFileLines() As String, ByVal position As Integer, ByRef sTableNadrz As IFeatureTable) As Integer
        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " RESERVOIRS")
            position += 1
            Dim intCountOfLines As Integer = arrFileLines.Length - 1
            Dim intProgressValue As Integer = 0
            Dim strLine As String = String.Empty
            Dim arrLine() As String = Nothing
            Dim arrSplitChars() As String = {" ", vbTab}
            Dim objFeature As IFeature = Nothing
            Dim sDataRow As DataRow = Nothing
            Dim dValue As Double = 0
            For i As Integer = position To intCountOfLines
                ' Pokrok
                intProgressValue = CType(((100 * i)) / (intCountOfLines + 1), Integer)
                unEdService.ProgressValue(intProgressValue)
                strLine = arrFileLines(i).Trim
                ' Preskakovat prazdne radky
                If strLine.Length > 0 AndAlso Not strLine.Substring(0, 1).Equals(";") Then
                    ' Cilova sekce (dalsi blok)
                    If strLine.Substring(0, 1).Equals("[") Then
                        position = i - 1
                        Exit For
                    End If
                    arrLine = strLine.Split(arrSplitChars, StringSplitOptions.RemoveEmptyEntries)
                    ' Pokud uz nadrz s danym ID existuje
                    If Not sTableNadrz.Feature(arrLine(0)) Is Nothing Then
                        objFeature = sTableNadrz.Feature(arrLine(0))
                    Else
                        objFeature = CreateNewPointFeature(sTableNadrz.Features.Count, arrLine(0), New unEdPoint(0, 0, 0))
                        sTableNadrz.FeatureAdd(objFeature)
                    End If
                    If Not objFeature Is Nothing Then
                        objFeature.SubType = enumFeatureSubTypeBod.nadrz
                        sDataRow = objFeature.DataRow
                        ' For example, a head of 328 ft becomes about 99.97 m.
                        dValue = StringToNumber(arrLine(1))
                        If SI_Units = False Then
                            dValue = dValue * foot_to_meter
                        End If
                        sDataRow.Item("tlak_vyska") = dValue
                        If arrLine.Length > 2 Then
                            If Not arrLine(2).Substring(0, 1).Equals(";") Then
                                sDataRow.Item("c_tlak_vyska_vzor") = arrLine(2)
                                If arrLine.Length > 3 Then
                                    If arrLine(3).Substring(0, 1).Equals(";") Then
                                        If arrLine(3).Length > 1 Then
                                            sDataRow.Item("poznamka") = arrLine(3).Substring(1)
                                        End If
                                    End If
                                End If
                            Else
                                If arrLine(2).Length > 1 Then
                                    sDataRow.Item("poznamka") = arrLine(2).Substring(1)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportEPANET:ReadSection_RESERVOIRS", ex, "")
        End Try
        ReadSection_RESERVOIRS = position
    End Function

    ''' <summary>
    ''' Reads lines of the form 'ID elevation initLevel minLevel maxLevel diameter minVolume
    ''' [volumeCurve]' into v_nadrz with subtype nadrz_vypocet. Unlike the other node readers,
    ''' comment lines are kept here: the last comment line before a tank becomes that tank's note.
    ''' </summary>
    Private Function ReadSection_TANKS(ByVal arrFileLines() As String, ByVal position As Integer, ByRef sTableNadrz As IFeatureTable) As Integer
        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " TANKS")
            position += 1
            Dim intCountOfLines As Integer = arrFileLines.Length - 1
            Dim intProgressValue As Integer = 0
            Dim strLine As String = String.Empty
            Dim strNote As String = String.Empty
            Dim arrLine() As String = Nothing
            Dim arrSplitChars() As String = {" ", vbTab}
            Dim objFeature As IFeature = Nothing
            Dim sDataRow As DataRow = Nothing
            Dim dValue As Double = 0
            For i As Integer = position To intCountOfLines
                ' Pokrok
                intProgressValue = CType(((100 * i)) / (intCountOfLines + 1), Integer)
                unEdService.ProgressValue(intProgressValue)
                strLine = arrFileLines(i).Trim
                ' Preskakovat prazdne radky
                If strLine.Length > 0 Then
                    ' Cilova sekce (dalsi blok)
                    If strLine.Substring(0, 1).Equals("[") Then
                        position = i - 1
                        Exit For
                    End If
                    ' A later comment line replaces the pending note, and a lone ';' clears it, so
                    ' only the comment line nearest to the tank counts.
                    If strLine.Substring(0, 1).Equals(";") Then
                        If strLine.Length > 1 Then
                            strNote = strLine.Substring(1)
                        Else
                            strNote = String.Empty
                        End If
                    Else
                        ' A line with fewer than seven tokens throws at the first missing field
                        ' after earlier fields are written, and the catch ends the section.
                        arrLine = strLine.Split(arrSplitChars, StringSplitOptions.RemoveEmptyEntries)
                        ' Pokud nadrz s danym ID existuje
                        If Not sTableNadrz.Feature(arrLine(0)) Is Nothing Then
                            objFeature = sTableNadrz.Feature(arrLine(0))
                        Else
                            objFeature = CreateNewPointFeature(sTableNadrz.Features.Count, arrLine(0), New unEdPoint(0, 0, 0))
                            sTableNadrz.FeatureAdd(objFeature)
                        End If
                        If Not objFeature Is Nothing Then
                            objFeature.SubType = enumFeatureSubTypeBod.nadrz_vypocet
                            sDataRow = objFeature.DataRow
                            dValue = StringToNumber(arrLine(1))
                            If SI_Units = False Then
                                dValue = dValue * foot_to_meter
                            End If
                            ' The elevation and the three levels are converted the same way. A 50
                            ' ft diameter becomes 15.24 m, and the minimum volume uses the cubic
                            ' factor instead.
                            sDataRow.Item("dno") = dValue
                            dValue = StringToNumber(arrLine(2))
                            If SI_Units = False Then
                                dValue = dValue * foot_to_meter
                            End If
                            sDataRow.Item("hloubka_start") = dValue
                            dValue = StringToNumber(arrLine(3))
                            If SI_Units = False Then
                                dValue = dValue * foot_to_meter
                            End If
                            sDataRow.Item("hloubka_min") = dValue
                            dValue = StringToNumber(arrLine(4))
                            If SI_Units = False Then
                                dValue = dValue * foot_to_meter
                            End If
                            sDataRow.Item("hloubka_max") = dValue
                            dValue = StringToNumber(arrLine(5))
                            If SI_Units = False Then
                                dValue = dValue * foot_to_meter
                            End If
                            sDataRow.Item("prumer") = dValue
                            dValue = StringToNumber(arrLine(6))
                            If SI_Units = False Then
                                dValue = dValue * cubic_foot_to_meter
                            End If
                            sDataRow.Item("min_objem") = dValue
                            If arrLine.Length > 7 Then
                                ' Field 7, when present, is stored as written as the name of the
                                ' volume curve.
                                sDataRow.Item("c_hV_nazev") = arrLine(7)
                            End If
                            If strNote.Length > 0 Then
                                sDataRow.Item("poznamka") = strNote
                            End If
                        End If
                        ' Cleared after every data line, so a note is never carried to the next
                        ' tank.
                        strNote = String.Empty
                    End If
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportEPANET:ReadSection_TANKS", ex, "")
        End Try
        ReadSection_TANKS = position
    End Function

    ''' <summary>
    ''' Reads lines of the form 'ID node1 node2 length diameter roughness minorLoss [status|;note]'
    ''' into v_potrubi. Both end nodes must already exist in v_uzel or v_nadrz, or the line is
    ''' skipped without a message. The edge starts as a straight segment between the nodes' first
    ''' vertices and is linked to them through FromConnection and ToConnection.
    ''' </summary>
    Private Function ReadSection_PIPES(ByVal arrFileLines() As String, ByVal position As Integer, ByRef sTablePotrubi As IFeatureTable, ByRef sTableUzel As IFeatureTable, ByRef sTableNadrz As IFeatureTable, ByVal HydraulicCalculationAuthor As Integer) As Integer
        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " PIPES")
            position += 1
            Dim intCountOfLines As Integer = arrFileLines.Length - 1
            Dim intProgressValue As Integer = 0
            Dim strLine As String = String.Empty
            Dim strID As String = String.Empty
            Dim strFrom As String = String.Empty
            Dim strTo As String = String.Empty
            Dim arrLine() As String = Nothing
            Dim arrSplitChars() As String = {" ", vbTab}
            Dim objFeaturePipe As IFeature = Nothing
            Dim objFeatureFrom As IFeature = Nothing
            Dim objFeatureTo As IFeature = Nothing
            Dim sDataRow As DataRow = Nothing
            Dim dValue As Double = 0
            For i As Integer = position To intCountOfLines
                ' Pokrok
                intProgressValue = CType(((100 * i)) / (intCountOfLines + 1), Integer)
                unEdService.ProgressValue(intProgressValue)
                strLine = arrFileLines(i).Trim
                ' Preskakovat prazdne radky
                If strLine.Length > 0 AndAlso Not strLine.Substring(0, 1).Equals(";") Then
                    ' Cilova sekce (dalsi blok)
                    If strLine.Substring(0, 1).Equals("[") Then
                        position = i - 1
                        Exit For
                    End If
                    arrLine = strLine.Split(arrSplitChars, StringSplitOptions.RemoveEmptyEntries)
                    strID = arrLine(0)
                    strFrom = arrLine(1)
                    strTo = arrLine(2)
                    ' Jestlize existuje Node, ktere ma potrubi vedouci, pak budi (Node, kam vede a z nej vede)
                    ' from
                    objFeatureFrom = sTableUzel.Feature(strFrom)
                    ' Junctions are searched before tanks and reservoirs, so an ID present in both
                    ' tables connects to the junction.
                    If objFeatureFrom Is Nothing Then
                        objFeatureFrom = sTableNadrz.Feature(strFrom)
                    End If
                    If Not objFeatureFrom Is Nothing Then
                        ' from:to
                        objFeatureTo = sTableUzel.Feature(strTo)
                        If objFeatureTo Is Nothing Then
                            objFeatureTo = sTableNadrz.Feature(strTo)
                        End If
                        If Not objFeatureTo Is Nothing Then
                            Dim lstPoint As New List(Of unEdPoint)
                            ' Positions are taken as they are now. If [COORDINATES] comes later
                            ' these are still the origin, which is why end points are recomputed
                            ' after all sections.
                            lstPoint.Add(New unEdPoint(objFeatureFrom.GraphicObject.Vertexes(0)))
                            lstPoint.Add(New unEdPoint(objFeatureTo.GraphicObject.Vertexes(0)))
                            ' Always adds a new edge, using the current count as its index
                            ' argument. Unlike the node readers, no lookup by ID is made first.
                            objFeaturePipe = CreateNewEdgeFeature(sTablePotrubi.Features.Count, strID, lstPoint)
                            sTablePotrubi.FeatureAdd(objFeaturePipe)
                            If Not objFeaturePipe Is Nothing Then
                                objFeaturePipe.SubType = enumFeatureSubTypeLiniovy.potrubi_soustavy
                                ' -----------------------------------
                                sDataRow = objFeaturePipe.DataRow
                                ' For example, a length of 1000 ft is stored as 304.8 m.
                                dValue = StringToNumber(arrLine(3))
                                If SI_Units = False Then
                                    dValue = dValue * foot_to_meter
                                End If
                                sDataRow.Item("delka") = dValue
                                dValue = StringToNumber(arrLine(4))
                                If SI_Units = False Then
                                    dValue = dValue * inch_to_millimeter
                                End If
                                ' Stored in metres. SI files give millimetres, so 300 becomes 0.3,
                                ' and US inches pass through millimetres first.
                                sDataRow.Item("prumer") = dValue / 1000
                                dValue = StringToNumber(arrLine(5))
                                ' With author 0, the roughness is scaled by foot_to_meter for US
                                ' units and then divided by 1000 before the lookup in column k, so
                                ' 0.1 becomes 0.0001 in SI. With author 1, it is looked up in
                                ' column n as given. GetMaterialName may add a c_material row for
                                ' an unmatched value.
                                If HydraulicCalculationAuthor = 0 Then ' HW
                                    If SI_Units = False Then
                                        dValue = dValue * foot_to_meter
                                    End If
                                    sDataRow.Item("c_material") = GetMaterialName(dValue / 1000, HydraulicCalculationAuthor)
                                ElseIf HydraulicCalculationAuthor = 1 Then
                                    sDataRow.Item("c_material") = GetMaterialName(dValue, HydraulicCalculationAuthor)
                                End If
                                dValue = StringToNumber(arrLine(6))
                                ' The minor loss coefficient has no unit and is stored without
                                ' conversion.
                                sDataRow.Item("mz") = dValue
                                If arrLine.Length > 7 Then
                                    ' Field 7 holds either a note or a status word. A note placed
                                    ' after the status, in field 8, is not read.
                                    If arrLine(7).Substring(0, 1).Equals(";") Then
                                        If arrLine(7).Length > 1 Then
                                            sDataRow.Item("poznamka") = arrLine(7).Substring(1)
                                        End If
                                    Else
                                        ' Pokud bude potrubi uzaviratelne, pak se do typu uzaverube vlozi prirazeni
                                        Select Case arrLine(7).ToUpper
                                            Case "OPEN"
                                                ' The codes 1 for OPEN, 2 for CLOSED and 3 for CV
                                                ' are written to c_status; any other word leaves it
                                                ' unset.
                                                sDataRow.Item("c_status") = 1
                                            Case "CLOSED"
                                                sDataRow.Item("c_status") = 2
                                            Case "CV"
                                                sDataRow.Item("c_status") = 3
                                        End Select
                                    End If
                                End If
                                ' Each connection stores the node's Parent.Name and ID.
                                ' UpdateCoordinatesOfEdgeFeatures uses them to find the nodes
                                ' again after coordinates are known.
                                objFeaturePipe.FromConnection = objFactory.GetNewFeatureConnection(objFeatureFrom.Parent.Name, strFrom)
                                objFeaturePipe.ToConnection = objFactory.GetNewFeatureConnection(objFeatureTo.Parent.Name, strTo)
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportEPANET:ReadSection_PIPES", ex, "")
        End Try
        ReadSection_PIPES = position
    End Function

    ''' <summary>
    ''' Reads lines of the form 'ID node1 node2 keyword value ...' into v_cerpadlo. Node lookup,
    ''' straight geometry and connections work as in ReadSection_PIPES. Field 3 chooses the form:
    ''' POWER stores its number in q_konst, while HEAD stores a curve name in c_qh_nazev and may be
    ''' followed by SPEED and PATTERN.
    ''' </summary>
    Private Function ReadSection_PUMPS(ByVal arrFileLines() As String, ByVal position As Integer, ByRef sTableCS As IFeatureTable, ByRef sTableUzel As IFeatureTable, ByRef sTableNadrz As IFeatureTable) As Integer
        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " PUMPS")
            position += 1
            Dim intCountOfLines As Integer = arrFileLines.Length - 1
            Dim intProgressValue As Integer = 0
            Dim intIndexOfRestSplit As Integer = 0
            Dim strLine As String = String.Empty
            Dim strID As String = String.Empty
            Dim strFrom As String = String.Empty
            Dim strTo As String = String.Empty
            Dim arrLine() As String = Nothing
            ' ';' also separates tokens here, so a trailing comment becomes an ordinary token
            ' without its mark. The note is therefore found by its position, not by a leading ';'.
            Dim arrSplitChars() As String = {" ", vbTab, ";"}
            Dim objFeaturePipe As IFeature = Nothing
            Dim objFeatureFrom As IFeature = Nothing
            Dim objFeatureTo As IFeature = Nothing
            Dim sDataRow As DataRow = Nothing
            Dim dValue As Double = 0
            For i As Integer = position To intCountOfLines
                ' Pokrok
                intProgressValue = CType(((100 * i)) / (intCountOfLines + 1), Integer)
                unEdService.ProgressValue(intProgressValue)
                strLine = arrFileLines(i).Trim
                ' Preskakovat prazdne radky
                If strLine.Length > 0 AndAlso Not strLine.Substring(0, 1).Equals(";") Then
                    ' Cilova sekce (dalsi blok)
                    If strLine.Substring(0, 1).Equals("[") Then
                        position = i - 1
                        Exit For
                    End If
                    ' Rozdelovaci carky, mezery, tabulatory jako oddelovace
                    arrLine = strLine.Split(arrSplitChars, StringSplitOptions.RemoveEmptyEntries)
                    strID = arrLine(0)
                    strFrom = arrLine(1)
                    strTo = arrLine(2)
                    ' Jestlize existuje Node, ktere ma vedouci CS, pak budi (Node, kam vede a z nej vede)
                    ' from
                    objFeatureFrom = sTableUzel.Feature(strFrom)
                    If objFeatureFrom Is Nothing Then
                        objFeatureFrom = sTableNadrz.Feature(strFrom)
                    End If
                    If Not objFeatureFrom Is Nothing Then
                        ' from:to
                        objFeatureTo = sTableUzel.Feature(strTo)
                        If objFeatureTo Is Nothing Then
                            objFeatureTo = sTableNadrz.Feature(strTo)
                        End If
                        If Not objFeatureTo Is Nothing Then
                            Dim lstPoint As New List(Of unEdPoint)
                            lstPoint.Add(New unEdPoint(objFeatureFrom.GraphicObject.Vertexes(0)))
                            lstPoint.Add(New unEdPoint(objFeatureTo.GraphicObject.Vertexes(0)))
                            objFeaturePipe = CreateNewEdgeFeature(sTableCS.Features.Count, strID, lstPoint)
                            sTableCS.FeatureAdd(objFeaturePipe)
                            If Not objFeaturePipe Is Nothing Then
                                sDataRow = objFeaturePipe.DataRow
                                ' Pokud je Power, pak se bere nasledujici cislo, pokud je Head, pak se bere dalsi hodnota jako odkaz na krivku
                                intIndexOfRestSplit = 0
                                ' A keyword other than POWER or HEAD sets no subtype and reads no
                                ' note, but the pump and its connections are still stored.
                                If arrLine(3).ToUpper.Equals("POWER") Then
                                    objFeaturePipe.SubType = enumFeatureSubTypeLiniovy.cerpadlo
                                    dValue = StringToNumber(arrLine(4))
                                    sDataRow.Item("q_konst") = dValue
                                    ' With POWER, a note may follow directly at index 5.
                                    intIndexOfRestSplit = 5
                                ElseIf arrLine(3).ToUpper.Equals("HEAD") Then
                                    objFeaturePipe.SubType = enumFeatureSubTypeLiniovy.cerpadlo_sveho_typu_SQ
                                    ' The curve is referenced only by name. Its points are stored
                                    ' by ReadSection_CURVES wherever that section sits in the
                                    ' file.
                                    sDataRow.Item("c_qh_nazev") = arrLine(4)
                                    ' Pokud existuje definovana rychlost/vzorek
                                    If arrLine.Length > 5 Then
                                        If arrLine(5).ToUpper.Equals("SPEED") Then
                                            dValue = StringToNumber(arrLine(6))
                                            sDataRow.Item("rychlost") = dValue
                                            ' 'HEAD C1 SPEED 1.2' with nothing after it keeps the
                                            ' index at 0, so no note is read.
                                            If arrLine.Length > 7 Then
                                                If arrLine(7).ToUpper.Equals("PATTERN") Then
                                                    sDataRow.Item("c_ts_nazev") = arrLine(8)
                                                    intIndexOfRestSplit = 9
                                                Else
                                                    intIndexOfRestSplit = 7
                                                End If
                                            End If
                                        Else
                                            ' Any other token at index 5 is taken as the note,
                                            ' including the word PATTERN when SPEED does not come
                                            ' first.
                                            intIndexOfRestSplit = 5
                                        End If
                                    End If
                                End If
                                If intIndexOfRestSplit > 0 Then
                                    If arrLine.Length > intIndexOfRestSplit Then
                                        ' Only a token longer than one character is kept, and only
                                        ' that single token, so a note of several words keeps its
                                        ' first word.
                                        If arrLine(intIndexOfRestSplit).Length > 1 Then
                                            sDataRow.Item("poznamka") = arrLine(intIndexOfRestSplit)
                                        End If
                                    End If
                                End If
                                objFeaturePipe.FromConnection = objFactory.GetNewFeatureConnection(objFeatureFrom.Parent.Name, strFrom)
                                objFeaturePipe.ToConnection = objFactory.GetNewFeatureConnection(objFeatureTo.Parent.Name, strTo)
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportEPANET:ReadSection_PUMPS", ex, "")
        End Try
        ReadSection_PUMPS = position
    End Function

    ''' <summary>
    ''' Reads lines of the form 'ID node1 node2 diameter type setting [minorLoss] [;note]' into
    ''' v_potrubi with subtype regulacni_element. Valves and pipes therefore share a table and are
    ''' told apart by subtype. Node lookup, geometry and connections match ReadSection_PIPES.
    ''' </summary>
    Private Function ReadSection_VALVES(ByVal arrFileLines() As String, ByVal position As Integer, ByRef sTablePotrubi As IFeatureTable, ByRef sTableUzel As IFeatureTable, ByRef sTableNadrz As IFeatureTable) As Integer
        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " VALVES")
            position += 1
            Dim intCountOfLines As Integer = arrFileLines.Length - 1
            Dim intProgressValue As Integer = 0
            Dim strLine As String = String.Empty
            Dim strID As String = String.Empty
            Dim strFrom As String = String.Empty
            Dim strTo As String = String.Empty
            Dim arrLine() As String = Nothing
            Dim arrSplitChars() As String = {" ", vbTab}
            Dim objFeaturePipe As IFeature = Nothing
            Dim objFeatureFrom As IFeature = Nothing
            Dim objFeatureTo As IFeature = Nothing
            Dim sDataRow As DataRow = Nothing
            Dim dValue As Double = 0
            For i As Integer = position To intCountOfLines
                ' Pokrok
                intProgressValue = CType(((100 * i)) / (intCountOfLines + 1), Integer)
                unEdService.ProgressValue(intProgressValue)
                strLine = arrFileLines(i).Trim
                ' Preskakovat prazdne radky
                If strLine.Length > 0 AndAlso Not strLine.Substring(0, 1).Equals(";") Then
                    ' Cilova sekce (dalsi blok)
                    If strLine.Substring(0, 1).Equals("[") Then
                        position = i - 1
                        Exit For
                    End If
                    arrLine = strLine.Split(arrSplitChars, StringSplitOptions.RemoveEmptyEntries)
                    strID = arrLine(0)
                    strFrom = arrLine(1)
                    strTo = arrLine(2)
                    ' Jestlize existuje Node, ktere ma vedouci potrubi, pak budi (Node, kam vede a z nej vede)
                    ' from
                    objFeatureFrom = sTableUzel.Feature(strFrom)
                    If objFeatureFrom Is Nothing Then
                        objFeatureFrom = sTableNadrz.Feature(strFrom)
                    End If
                    If Not objFeatureFrom Is Nothing Then
                        ' from:to
                        objFeatureTo = sTableUzel.Feature(strTo)
                        If objFeatureTo Is Nothing Then
                            objFeatureTo = sTableNadrz.Feature(strTo)
                        End If
                        If Not objFeatureTo Is Nothing Then
                            Dim lstPoint As New List(Of unEdPoint)
                            lstPoint.Add(New unEdPoint(objFeatureFrom.GraphicObject.Vertexes(0)))
                            lstPoint.Add(New unEdPoint(objFeatureTo.GraphicObject.Vertexes(0)))
                            objFeaturePipe = CreateNewEdgeFeature(sTablePotrubi.Features.Count, strID, lstPoint)
                            sTablePotrubi.FeatureAdd(objFeaturePipe)
                            If Not objFeaturePipe Is Nothing Then
                                objFeaturePipe.SubType = enumFeatureSubTypeLiniovy.regulacni_element
                                ' -----------------------------------
                                sDataRow = objFeaturePipe.DataRow
                                ' Diameter follows the pipe rule: 8 in becomes 203.2 mm and then
                                ' 0.2032 m.
                                dValue = StringToNumber(arrLine(3))
                                If SI_Units = False Then
                                    dValue = dValue * inch_to_millimeter
                                End If
                                sDataRow.Item("prumer") = dValue / 1000
                                ' Maps the six EPANET valve types to c_typ_uzaver codes 1 to 6. An
                                ' unknown type leaves the code unset, but the valve is still
                                ' stored.
                                Select Case arrLine(4).ToUpper
                                    ' PRV - Pressure Reducing Valve
                                    Case "PRV"
                                        sDataRow.Item("c_typ_uzaver") = 1
                                    ' PSV - Pressure Sustaining Valve
                                    Case "PSV"
                                        sDataRow.Item("c_typ_uzaver") = 2
                                    ' PBV - Pressure Breaker Valve
                                    Case "PBV"
                                        sDataRow.Item("c_typ_uzaver") = 3
                                    ' FCV - Flow Control Valve
                                    Case "FCV"
                                        sDataRow.Item("c_typ_uzaver") = 4
                                    ' TCV - Throttle Control Valve
                                    Case "TCV"
                                        sDataRow.Item("c_typ_uzaver") = 5
                                    ' GPV - General Purpose Valve
                                    Case "GPV"
                                        sDataRow.Item("c_typ_uzaver") = 6
                                End Select
                                ' Pokud je vypocet hodnota
                                If Not arrLine(4).ToUpper.Equals("GPV") Then
                                    dValue = StringToNumber(arrLine(5))
                                    ' Tahle hodnota se ukladala u potrubi, ale museli jsme ji presunout do uzaveru
                                    sDataRow.Item("vypocet_hodnota") = dValue
                                End If
                                ' Field 6 holds either a note or the minor loss; in the second
                                ' case, field 7 may hold the note.
                                If arrLine.Length > 6 Then
                                    If arrLine(6).Substring(0, 1).Equals(";") Then
                                        If arrLine(6).Length > 1 Then
                                            sDataRow.Item("poznamka") = arrLine(6).Substring(1)
                                        End If
                                    Else
                                        dValue = StringToNumber(arrLine(6))
                                        sDataRow.Item("mz") = dValue
                                        If arrLine.Length > 7 Then
                                            If arrLine(7).Substring(0, 1).Equals(";") Then
                                                If arrLine(7).Length > 1 Then
                                                    sDataRow.Item("poznamka") = arrLine(7).Substring(1)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                objFeaturePipe.FromConnection = objFactory.GetNewFeatureConnection(objFeatureFrom.Parent.Name, strFrom)
                                objFeaturePipe.ToConnection = objFactory.GetNewFeatureConnection(objFeatureTo.Parent.Name, strTo)
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportEPANET:ReadSection_VALVES", ex, "")
        End Try
        ReadSection_VALVES = position
    End Function

    ''' <summary>
    ''' Reads lines of the form 'ID coefficient [;note]' into v_uzel. A known ID gets subtype
    ''' uzel_s_vydatnimu, replacing any demand subtype set by JUNCTIONS, and its coefficient goes to
    ''' koef_prutoku without flow-unit conversion. An unknown ID creates a new junction at the
    ''' origin with no elevation.
    ''' </summary>
    Private Function ReadSection_EMITTERS(ByVal arrFileLines() As String, ByVal position As Integer, ByRef sTableUzel As IFeatureTable) As Integer
        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " EMITTERS")
            position += 1
            Dim intCountOfLines As Integer = arrFileLines.Length - 1
            Dim intProgressValue As Integer = 0
            Dim strLine As String = String.Empty
            Dim arrLine() As String = Nothing
            Dim arrSplitChars() As String = {" ", vbTab}
            Dim objFeature As IFeature = Nothing
            Dim sDataRow As DataRow = Nothing
            Dim dValue As Double = 0
            For i As Integer = position To intCountOfLines
                ' Pokrok
                intProgressValue = CType(((100 * i)) / (intCountOfLines + 1), Integer)
                unEdService.ProgressValue(intProgressValue)
                strLine = arrFileLines(i).Trim
                ' Preskakovat prazdne radky
                If strLine.Length > 0 AndAlso Not strLine.Substring(0, 1).Equals(";") Then
                    ' Cilova sekce (dalsi blok)
                    If strLine.Substring(0, 1).Equals("[") Then
                        position = i - 1
                        Exit For
                    End If
                    arrLine = strLine.Split(arrSplitChars, StringSplitOptions.RemoveEmptyEntries)
                    ' Pokud uz uzel s danym ID existuje
                    If Not sTableUzel.Feature(arrLine(0)) Is Nothing Then
                        objFeature = sTableUzel.Feature(arrLine(0))
                    Else
                        objFeature = CreateNewPointFeature(sTableUzel.Features.Count, arrLine(0), New unEdPoint(0, 0, 0))
                        sTableUzel.FeatureAdd(objFeature)
                    End If
                    If Not objFeature Is Nothing Then
                        objFeature.SubType = enumFeatureSubTypeBod.uzel_s_vydatnimu
                        sDataRow = objFeature.DataRow
                        dValue = StringToNumber(arrLine(1))
                        sDataRow.Item("koef_prutoku") = dValue
                        If arrLine.Length > 2 Then
                            If arrLine(2).Substring(0, 1).Equals(";") Then
                                If arrLine(2).Length > 1 Then
                                    sDataRow.Item("poznamka") = arrLine(2).Substring(1)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportEPANET:ReadSection_EMITTERS", ex, "")
        End Try
        ReadSection_EMITTERS = position
    End Function

    ''' <summary>
    ''' Collects points per curve ID from lines of the form 'ID x y' and stores each curve through
    ''' InsertNewCurve when the ID changes, a comment line appears or the next header is reached.
    ''' The type comes from a comment before the points, such as ';PUMP: main', matched in the
    ''' trimmed text as written, so the type word must be upper case.
    ''' </summary>
    Private Function ReadSection_CURVES(ByVal arrFileLines() As String, ByVal position As Integer) As Integer
        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " CURVES")
            position += 1
            Dim intCountOfLines As Integer = arrFileLines.Length - 1
            Dim intProgressValue As Integer = 0
            Dim strLine As String = String.Empty
            Dim strUnEdID As String = String.Empty
            Dim strType As String = String.Empty
            Dim strDescription As String = String.Empty
            Dim arrLine() As String = Nothing
            Dim arrSplitChars() As String = {" ", vbTab}
            Dim lstOfX As New List(Of Double)
            Dim lstOfY As New List(Of Double)
            Dim dValue As Double = 0
            For i As Integer = position To intCountOfLines
                ' Pokrok
                intProgressValue = CType(((100 * i)) / (intCountOfLines + 1), Integer)
                unEdService.ProgressValue(intProgressValue)
                strLine = arrFileLines(i).Trim
                ' Preskakovat prazdne radky
                If strLine.Length > 0 Then
                    ' Cilova sekce (dalsi blok)
                    If strLine.Substring(0, 1).Equals("[") Then
                        ' Jestlize nebyl posledni prvek uspesne vlozen do databaze, pak nejspis chybi nazev obrazce
                        If strUnEdID.Length > 0 Then
                            InsertNewCurve(strUnEdID, strType, lstOfX, lstOfY)
                        End If
                        position = i - 1
                        Exit For
                    End If
                    ' A comment line closes the curve in progress, so the type it sets applies
                    ' only to the points that follow.
                    If strLine.Substring(0, 1).Equals(";") Then
                        ' Jestlize nebyl posledni prvek uspesne vlozen do databaze, pak nejspis chybi nazev obrazce
                        If strUnEdID.Length > 0 Then
                            InsertNewCurve(strUnEdID, strType, lstOfX, lstOfY)
                            ' Zrusit primary key
                            strUnEdID = String.Empty
                            strType = String.Empty
                            strDescription = String.Empty
                        End If
                        If strLine.Contains("PUMP:") Then
                            strType = "PUMP"
                        ElseIf strLine.Contains("EFFICIENCY:") Then
                            strType = "EFFICIENCY"
                        ElseIf strLine.Contains("VOLUME:") Then
                            strType = "VOLUME"
                        ElseIf strLine.Contains("HEADLOSS:") Then
                            strType = "HEADLOSS"
                        Else
                            strType = String.Empty
                        End If
                        If strType.Length > 0 Then
                            strDescription = strType.Substring(strType.IndexOf(":") + 1)
                        End If
                    Else
                        arrLine = strLine.Split(arrSplitChars, StringSplitOptions.RemoveEmptyEntries)
                        ' Pokud nastal posun na dalsi krivku, pak vyradit predchozi a zacit s prozkoumanim dalsi
                        If Not String.Equals(strUnEdID, arrLine(0)) Then
                            If strUnEdID.Length > 0 Then
                                ' Vlozeni predchozi
                                InsertNewCurve(strUnEdID, strType, lstOfX, lstOfY)
                                ' Zrusit primary key
                                strUnEdID = String.Empty
                                strType = String.Empty
                                strDescription = String.Empty
                            End If
                            'Kde ID je v aktualni instanci vzestupne cislo
                            strUnEdID = arrLine(0)
                            ' Zalozeni novych list
                            lstOfX = New List(Of Double)
                            lstOfY = New List(Of Double)
                        End If
                        ' X is read from field 1 and Y from field 2; a line with fewer than three
                        ' tokens throws and ends the section.
                        dValue = StringToNumber(arrLine(1))
                        If strType.Equals("PUMP") Then
                            ' Pump curve flows are divided by 1000, e.g. 50 becomes 0.05; heads
                            ' stay in metres.
                            dValue = dValue / 1000
                        End If
                        lstOfX.Add(dValue)
                        dValue = StringToNumber(arrLine(2))
                        lstOfY.Add(dValue)
                    End If
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportEPANET:ReadSection_CURVES", ex, "")
        End Try
        ReadSection_CURVES = position
    End Function

    ''' <summary>
    ''' Reads lines of the form 'ID m1 m2 ...' into time and multiplier lists and stores each
    ''' pattern through InsertNewPattern. Several lines with the same ID continue one pattern, and a
    ''' comment line or the next header stores the pattern in progress.
    ''' </summary>
    Private Function ReadSection_PATTERNS(ByVal arrFileLines() As String, ByVal position As Integer) As Integer
        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " PATTERNS")
            position += 1
            Dim intCountOfLines As Integer = arrFileLines.Length - 1
            Dim intProgressValue As Integer = 0
            Dim strLine As String = String.Empty
            Dim strUnEdID As String = String.Empty
            Dim strDescription As String = String.Empty
            Dim arrLine() As String = Nothing
            Dim arrSplitChars() As String = {" ", vbTab}
            Dim lstOfX As New List(Of Double)
            Dim lstOfY As New List(Of Double)
            Dim tsMeasureTime As New TimeSpan(0, 0, 0)
            ' Each multiplier is placed 10 minutes after the previous one, whatever PATTERN
            ' TIMESTEP [TIMES] gave.
            Dim tsMeasureMove As New TimeSpan(0, 10, 0)
            Dim dValue As Double = 0
            For i As Integer = position To intCountOfLines
                ' Pokrok
                intProgressValue = CType(((100 * i)) / (intCountOfLines + 1), Integer)
                unEdService.ProgressValue(intProgressValue)
                strLine = arrFileLines(i).Trim
                ' Preskakovat prazdne radky
                If strLine.Length > 0 Then
                    ' Cilova sekce (dalsi blok)
                    If strLine.Substring(0, 1).Equals("[") Then
                        ' Jestlize nebyl posledni prvek uspesne vlozen do databaze, pak nejspis chybi nazev obrazce
                        If strUnEdID.Length > 0 Then
                            InsertNewPattern(strUnEdID, lstOfX, lstOfY)
                        End If
                        position = i - 1
                        Exit For
                    End If
                    If strLine.Substring(0, 1).Equals(";") Then
                        ' Jestlize nebyl posledni prvek uspesne vlozen do databaze, pak nejspis chybi nazev obrazce
                        If strUnEdID.Length > 0 Then
                            InsertNewPattern(strUnEdID, lstOfX, lstOfY)
                            ' Zrusit primary key
                            strUnEdID = String.Empty
                            strDescription = String.Empty
                        End If
                        strDescription = strLine.Substring(1)
                    Else
                        arrLine = strLine.Split(arrSplitChars, StringSplitOptions.RemoveEmptyEntries)
                        ' Pokud nastal posun na dalsi krivku, pak vyradit predchozi a zacit s prozkoumanim dalsi
                        If Not String.Equals(strUnEdID, arrLine(0)) Then
                            If strUnEdID.Length > 0 Then
                                ' Vlozeni predchozi
                                InsertNewPattern(strUnEdID, lstOfX, lstOfY)
                                ' Zrusit primary key
                                strUnEdID = String.Empty
                                strDescription = String.Empty
                            End If
                            strUnEdID = arrLine(0)
                            ' Zalozeni novych list
                            lstOfX = New List(Of Double)
                            lstOfY = New List(Of Double)
                            tsMeasureTime = New TimeSpan(0, 0, 0)
                        End If
                        ' X is the time in days, so three multipliers get 0, 10/1440 ≈ 0.00694 and
                        ' 20/1440 ≈ 0.01389. A continuation line keeps counting from where the
                        ' last line stopped, because tsMeasureTime is reset only when the ID
                        ' changes.
                        For j As Integer = 1 To arrLine.Length - 1
                            lstOfX.Add(tsMeasureTime.TotalDays)
                            tsMeasureTime = tsMeasureTime.Add(tsMeasureMove)
                            dValue = StringToNumber(arrLine(j))
                            lstOfY.Add(dValue)
                        Next
                    End If
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportEPANET:ReadSection_PATTERNS", ex, "")
        End Try
        ReadSection_PATTERNS = position
    End Function

    ''' <summary>
    ''' Each line adds a new inflow feature with an empty ID, linked to its junction through
    ''' ToConnection, and clears the junction's own demand, which its [DEMANDS] rows replace in
    ''' EPANET. Lines for IDs not in v_uzel are ignored, including tanks and reservoirs.
    ''' </summary>
    Private Function ReadSection_DEMANDS(ByVal arrFileLines() As String, ByVal position As Integer, ByRef sTableUzlovyVtok As IFeatureTable, ByRef sTableUzel As IFeatureTable) As Integer
        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " DEMANDS")
            position += 1
            Dim intCountOfLines As Integer = arrFileLines.Length - 1
            Dim intProgressValue As Integer = 0
            Dim strLine As String = String.Empty
            Dim strUnEdID As String = String.Empty
            Dim arrLine() As String = Nothing
            Dim arrSplitChars() As String = {" ", vbTab}
            Dim objFeatureInflow As IFeature = Nothing
            Dim sDataRow As DataRow = Nothing
            Dim dValue As Double = 0
            For i As Integer = position To intCountOfLines
                ' Pokrok
                intProgressValue = CType(((100 * i)) / (intCountOfLines + 1), Integer)
                unEdService.ProgressValue(intProgressValue)
                strLine = arrFileLines(i).Trim
                ' Preskakovat prazdne radky
                If strLine.Length > 0 AndAlso Not strLine.Substring(0, 1).Equals(";") Then
                    ' Cilova sekce (dalsi blok)
                    If strLine.Substring(0, 1).Equals("[") Then
                        position = i - 1
                        Exit For
                    End If
                    arrLine = strLine.Split(arrSplitChars, StringSplitOptions.RemoveEmptyEntries)
                    ' Jestlize existuje definovany subjekt Uzel
                    If Not sTableUzel.Feature(arrLine(0)) Is Nothing Then
                        sTableUzel.Feature(arrLine(0)).DataRow.Item("potreba") = DBNull.Value
                        ' Each inflow starts at the origin and is moved next to its junction by
                        ' UpdateCoordinatesOfNodeInflow; several rows for one junction each add
                        ' their own inflow.
                        objFeatureInflow = CreateNewPointFeature(sTableUzlovyVtok.Features.Count, String.Empty, New unEdPoint(0, 0, 0))
                        sTableUzlovyVtok.FeatureAdd(objFeatureInflow)
                        If Not objFeatureInflow Is Nothing Then
                            objFeatureInflow.SubType = enumFeatureSubTypeBod.uzel_s_vtokem
                            sDataRow = objFeatureInflow.DataRow
                            dValue = StringToNumber(arrLine(1))
                            dValue = FlowUnitsTranslation(dValue)
                            ' Uses the same conversion as junction demands: 0.5 LPS gives a
                            ' q_konst of 43.2 m3 per day.
                            sDataRow.Item("q_konst") = dValue * 86.4
                            If arrLine.Length > 2 Then
                                ' Field 2 is the pattern name unless it starts with ';'. The
                                ' category comes from a comment token, either after the pattern or
                                ' in its place, so ';Domestic' selects or creates the category
                                ' named 'Domestic'.
                                If Not arrLine(2).Substring(0, 1).Equals(";") Then
                                    sDataRow.Item("c_ts_nazev") = arrLine(2)
                                    If arrLine.Length > 3 Then
                                        If arrLine(3).Substring(0, 1).Equals(";") Then
                                            If arrLine(3).Length > 1 Then
                                                sDataRow.Item("c_kategorie") = GetDemandCategoryID(arrLine(3).Substring(1))
                                            End If
                                        End If
                                    End If
                                ElseIf arrLine(2).Length > 1 Then
                                    sDataRow.Item("c_kategorie") = GetDemandCategoryID(arrLine(2).Substring(1))
                                End If
                            End If
                            ' ToConnection names v_uzel and the junction ID;
                            ' UpdateCoordinatesOfNodeInflow resolves it to place the inflow.
                            objFeatureInflow.ToConnection = objFactory.GetNewFeatureConnection(sTableUzel.Name, arrLine(0))
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportEPANET:ReadSection_DEMANDS", ex, "")
        End Try
        ReadSection_DEMANDS = position
    End Function

    ''' <summary>
    ''' Moves nodes in v_uzel or v_nadrz to the positions given on lines of the form 'ID x y'. IDs
    ''' found in neither table are ignored. Only X and Y change; Z keeps its value from creation.
    ''' </summary>
    Private Function ReadSection_COORDINATES(ByVal arrFileLines() As String, ByVal position As Integer, ByRef sTableUzel As IFeatureTable, ByRef sTableNadrz As IFeatureTable) As Integer
        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " COORDINATES")
            position += 1
            Dim intCountOfLines As Integer = arrFileLines.Length - 1
            Dim intProgressValue As Integer = 0
            Dim strID As String = String.Empty
            Dim strLine As String = String.Empty
            Dim arrSplitChars() As String = {" ", vbTab}
            Dim objFeature As IFeature = Nothing
            Dim objGraficObject As IGraphicObject = Nothing
            Dim lstPoint As List(Of unEdPoint) = Nothing
            Dim geoPoint As unEdPoint = Nothing
            Dim dX As Double = 0
            Dim dY As Double = 0
            For i As Integer = position To intCountOfLines
                ' Pokrok
                intProgressValue = CType(((100 * i)) / (intCountOfLines + 1), Integer)
                unEdService.ProgressValue(intProgressValue)
                strLine = arrFileLines(i).Trim
                ' Preskakovat prazdne radky
                If strLine.Length > 0 AndAlso Not strLine.Substring(0, 1).Equals(";") Then
                    ' Cilova sekce (dalsi blok)
                    If strLine.Substring(0, 1).Equals("[") Then
                        position = i - 1
                        Exit For
                    End If
                    Dim arrLine() As String = strLine.Split(arrSplitChars, StringSplitOptions.RemoveEmptyEntries)
                    strID = arrLine(0)
                    dX = StringToNumber(arrLine(1))
                    ' Coordinates are scaled as well in US files, so x = 1000 becomes 304.8.
                    If SI_Units = False Then
                        dX = dX * foot_to_meter
                    End If
                    dY = StringToNumber(arrLine(2))
                    If SI_Units = False Then
                        dY = dY * foot_to_meter
                    End If
                    objFeature = sTableUzel.Feature(strID)
                    If objFeature Is Nothing Then
                        objFeature = sTableNadrz.Feature(strID)
                    End If
                    If Not objFeature Is Nothing Then
                        objGraficObject = objFeature.GraphicObject
                        '-------------------------------------
                        lstPoint = objGraficObject.Vertexes
                        ' The point is changed and then written back into the list, the list into
                        ' the graphic object and the object into the feature, so each level
                        ' receives the new value explicitly.
                        geoPoint = lstPoint(0)
                        geoPoint.X = dX
                        geoPoint.Y = dY
                        lstPoint(0) = geoPoint
                        objGraficObject.Vertexes = lstPoint
                        objFeature.GraphicObject = objGraficObject
                        ' Obnova extend bodove vrstvy
                        objFeature.GraphicObject.ExtendsRefresh()
                    End If
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportEPANET:ReadSection_COORDINATES", ex, "")
        End Try
        ReadSection_COORDINATES = position
    End Function

    ''' <summary>
    ''' Adds intermediate points from lines of the form 'ID x y' to the pipe or valve with that ID
    ''' in v_potrubi, or else to the pump in v_cerpadlo. Unknown IDs are ignored, and coordinates
    ''' are converted as for nodes.
    ''' </summary>
    Private Function ReadSection_VERTICES(ByVal arrFileLines() As String, ByVal position As Integer, ByRef sTablePotrubi As IFeatureTable, ByRef sTableCS As IFeatureTable) As Integer
        Try
            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_reading_block") & " VERTICES")
            position += 1
            Dim intCountOfLines As Integer = arrFileLines.Length - 1
            Dim intProgressValue As Integer = 0
            Dim strID As String = String.Empty
            Dim strLine As String = String.Empty
            Dim arrSplitChars() As String = {" ", vbTab}
            Dim objFeature As IFeature = Nothing
            Dim lstPoint As List(Of unEdPoint) = Nothing
            Dim dX As Double = 0
            Dim dY As Double = 0
            For i As Integer = position To intCountOfLines
                ' Pokrok
                intProgressValue = CType(((100 * i)) / (intCountOfLines + 1), Integer)
                unEdService.ProgressValue(intProgressValue)
                strLine = arrFileLines(i).Trim
                ' Preskakovat prazdne radky
                If strLine.Length > 0 AndAlso Not strLine.Substring(0, 1).Equals(";") Then
                    ' Cilova sekce (dalsi blok)
                    If strLine.Substring(0, 1).Equals("[") Then
                        position = i - 1
                        Exit For
                    End If
                    Dim arrLine() As String = strLine.Split(arrSplitChars, StringSplitOptions.RemoveEmptyEntries)
                    strID = arrLine(0)
                    dX = StringToNumber(arrLine(1))
                    If SI_Units = False Then
                        dX = dX * foot_to_meter
                    End If
                    dY = StringToNumber(arrLine(2))
                    If SI_Units = False Then
                        dY = dY * foot_to_meter
                    End If
                    objFeature = sTablePotrubi.Feature(strID)
                    If objFeature Is Nothing Then
                        objFeature = sTableCS.Feature(strID)
                    End If
                    If Not objFeature Is Nothing Then
                        lstPoint = objFeature.GraphicObject.Vertexes
                        ' Inserting before the last point keeps file order between the two
                        ' ends: [A, B] becomes [A, v1, B], then [A, v1, v2, B].
                        lstPoint.Insert(lstPoint.Count - 1, New unEdPoint(dX, dY, 0))
                        objFeature.GraphicObject.Vertexes = lstPoint
                        ' The extent is refreshed after each added point, since a bend can lie
                        ' outside the bounding box of the straight segment.
                        objFeature.GraphicObject.ExtendsRefresh()
                    End If
                End If
            Next
        Catch ex As Exception
            GlobalWriteError("unEdImportEPANET:ReadSection_VERTICES", ex, "")
        End Try
        ReadSection_VERTICES = position
    End Function

    ' ---------------------------------------------------------------------
    Private Sub InsertNewCurve(ByVal strUnEdID As String, ByVal strType As String, ByRef lstOfX As List(Of Double), ByRef lstOfY As List(Of Double))
        Try
            Dim cCommonData As New CommonData
            Dim lstData As List(Of List(Of Double)) = Nothing
            Select Case strType
                Case "PUMP", "EFFICIENCY"
                    lstData = cCommonData.CreateNewRelationData(enumDataType.HQ, 1, 1, 0)
                    lstData = New List(Of List(Of Double))
                    ' Stored last point first: the EPANET export writes a curve from its last point.
                    lstOfY.Reverse() : lstOfX.Reverse()
                    ' Reverse works in place, so the caller's lists are reversed as well.
                    ' ReadSection_CURVES creates new lists before it reads the next curve.
                    lstData.Add(lstOfY)
                    lstData.Add(lstOfX)
                    cCommonData.SetRelationData(strUnEdID, enumDataType.HQ, lstData)
                Case "VOLUME"
                    lstData = cCommonData.CreateNewObjectGeometryData(1, 1, 1, 1)
                    lstData = New List(Of List(Of Double))
                    lstData.Add(lstOfX)
                    lstData.Add(lstOfY)
                    cCommonData.SetRelationData(strUnEdID, enumDataType.enumObjectGeometry, lstData)
                Case "HEADLOSS"
                    lstData = cCommonData.CreateNewRelationData(enumDataType.dHQ, 1, 1, 0)
                    lstData = New List(Of List(Of Double))
                    lstData.Add(lstOfY)
                    lstData.Add(lstOfX)
                    cCommonData.SetRelationData(strUnEdID, enumDataType.dHQ, lstData)
            End Select
        Catch ex As Exception
            GlobalWriteError("unEdImportEPANET:InsertNewCurve", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Stores a pattern as Pattern relation data, with the day-fraction times as the first list and
    ''' the multipliers as the second.
    ''' </summary>
    Private Sub InsertNewPattern(ByVal strUnEdID As String, ByRef lstOfX As List(Of Double), ByRef lstOfY As List(Of Double))
        Try
            Dim cCommonData As New CommonData
            Dim lstData As List(Of List(Of Double)) = cCommonData.CreateNewRelationData(enumDataType.Pattern, 1, 1, 0)
            lstData = New List(Of List(Of Double))
            lstData.Add(lstOfX)
            lstData.Add(lstOfY)
            cCommonData.SetRelationData(strUnEdID, enumDataType.Pattern, lstData)
        Catch ex As Exception
            GlobalWriteError("unEdImportEPANET:InsertNewPattern", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the name of the enabled material whose roughness column (k for author 0, n for
    ''' author 1) equals the value. Exactly one match returns its name. No match, or several, adds a
    ''' row named 'k=' or 'n=' followed by the value, with the other coefficient set to a fixed
    ''' default, and returns that name.
    ''' </summary>
    Private Function GetMaterialName(roughness As Double, HydraulicCalculationAuthor As Integer) As String
        GetMaterialName = String.Empty
        Try
            Dim drRow() As DataRow = Nothing
            If HydraulicCalculationAuthor = 0 Then
                drRow = unEdService.Table("c_material").DataTable.Select(String.Format("ENABLED=True AND k={0}", GetSQLFormOfNumber(roughness)))
            ElseIf HydraulicCalculationAuthor = 1 Then
                drRow = unEdService.Table("c_material").DataTable.Select(String.Format("ENABLED=True AND n={0}", GetSQLFormOfNumber(roughness)))
            End If
            ' An author value other than 0 or 1 leaves drRow Nothing, so this line throws; the
            ' error is logged and an empty name is returned.
            If drRow.Length = 1 Then
                ' A single match with a null name returns an empty string and adds no row.
                If Not (drRow(0)("nazev")).GetType Is GetType(DBNull) Then
                    GetMaterialName = drRow(0)("nazev").ToString
                End If
            Else
                ' Pokud budou hodnoty drsnosti v definici potrubi zadavany jako textove hodnoty, 
                ' pak bude nutne doplnit tabulku c_material a vytvorit ID je jako hodnota doplnena
                ' do Roughness (Epanet)
                If HydraulicCalculationAuthor = 0 Then
                    GetMaterialName = String.Format("k={0}", roughness.ToString)
                ElseIf HydraulicCalculationAuthor = 1 Then
                    GetMaterialName = String.Format("n={0}", roughness.ToString)
                End If
                ' The new row sets only n, k and nazev; its other columns keep the DataTable
                ' defaults.
                Dim sDataRow As DataRow = unEdService.Table("c_material").DataTable.NewRow
                If HydraulicCalculationAuthor = 0 Then
                    sDataRow("n") = 0.014
                    sDataRow("k") = roughness
                ElseIf HydraulicCalculationAuthor = 1 Then
                    sDataRow("n") = roughness
                    sDataRow("k") = 0.0005
                End If
                sDataRow("nazev") = GetMaterialName
                unEdService.Table("c_material").DataTable.Rows.Add(sDataRow)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportEPANET:GetMaterialName", ex, "")
        End Try
    End Function

    ''' <summary>
    ''' Returns the hodnota of the enabled c_kategorie row named strCategory, or adds a row with the
    ''' next free value. Apostrophes are doubled so the name stays a valid filter literal. Existing
    ''' values 1, 2 and 5 give a new category 6. A match whose hodnota is null returns -1.
    ''' </summary>
    Private Function GetDemandCategoryID(ByVal strCategory As String) As Integer
        GetDemandCategoryID = -1
        Try
            Dim drRow() As DataRow = unEdService.Table("c_kategorie").DataTable.Select(String.Format("ENABLED=True AND nazev='{0}'", strCategory.Replace("'", "''")))
            If drRow.Length = 1 Then
                If Not (drRow(0)("hodnota")).GetType Is GetType(DBNull) Then
                    GetDemandCategoryID = CInt(drRow(0)("hodnota"))
                End If
            Else
                GetDemandCategoryID = 1
                Dim sDataRow As DataRow = unEdService.Table("c_kategorie").DataTable.NewRow
                ' Hodnota
                '--------------------------------------------------------------
                If unEdService.Table("c_kategorie").DataTable.Rows.Count > 0 Then
                    ' Only positive values count toward the maximum, so a table holding only zero
                    ' or negative values still starts new categories at 1.
                    drRow = unEdService.Table("c_kategorie").DataTable.Select("hodnota>0")
                    If drRow.Length > 0 Then
                        GetDemandCategoryID = drRow.Max(Function(dr As DataRow) CInt(dr.Item("hodnota"))) + 1
                    End If
                End If
                sDataRow("hodnota") = GetDemandCategoryID
                ' Nazev
                '--------------------------------------------------------------
                sDataRow("nazev") = strCategory
                unEdService.Table("c_kategorie").DataTable.Rows.Add(sDataRow)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportEPANET:GetDemandCategoryID", ex, "")
        End Try
    End Function

    ' ---------------------------------------------------------------------
    Private Sub LoadObvebexVodaSettings(ByRef HydraulicCalculationAuthor As Integer, ByRef EpanetPath As String, ByRef DefaultPattern As String, ByRef CalcDuration As TimeSpan, ByRef CalcStep As TimeSpan, ByRef PatternStep As TimeSpan, ByRef ReportStep As TimeSpan, ByRef DemandMultiplier As Double, ByRef AccelerateDialogueLoad As Boolean)
        Try
            Dim strFolderApplicationData As String = unEdService.GetDirectoryName_SpecialFolderApplicationData
            Dim strFile As String = My.Computer.FileSystem.CombinePath(strFolderApplicationData, "unEdObvebexVoda.xml")
            If My.Computer.FileSystem.FileExists(strFile) Then
                Dim xmlDoc As New Xml.XmlDocument
                xmlDoc.Load(strFile)
                Dim xmlRoot As Xml.XmlNode = xmlDoc.DocumentElement
                For i As Integer = 0 To xmlRoot.ChildNodes.Count - 1
                    Select Case xmlRoot.ChildNodes.Item(i).Name
                        Case "HydraulicCalculationAuthor"
                            HydraulicCalculationAuthor = Integer.Parse(xmlRoot.ChildNodes.Item(i).Attributes("value").Value)
                        Case "EpanetPath"
                            ' A stored path is accepted only if the folder still exists, and a
                            ' stored pattern only if CommonData still defines it; otherwise the
                            ' incoming value stays.
                            If Directory.Exists(xmlRoot.ChildNodes.Item(i).Attributes("value").Value) Then
                                EpanetPath = xmlRoot.ChildNodes.Item(i).Attributes("value").Value
                            End If
                        Case "DefaultPattern"
                            If New CommonData().IsRelationDataDefined(xmlRoot.ChildNodes.Item(i).Attributes("value").Value, enumDataType.Pattern) Then
                                DefaultPattern = xmlRoot.ChildNodes.Item(i).Attributes("value").Value
                            End If
                        Case "CalcDuration"
                            ' TimeSpan.Parse reads the forms written by SaveObvebexVodaSettings;
                            ' for example, '1.06:00' is 30 hours.
                            CalcDuration = TimeSpan.Parse(xmlRoot.ChildNodes.Item(i).Attributes("value").Value)
                        Case "CalcStep"
                            CalcStep = TimeSpan.Parse(xmlRoot.ChildNodes.Item(i).Attributes("value").Value)
                        Case "PatternStep"
                            PatternStep = TimeSpan.Parse(xmlRoot.ChildNodes.Item(i).Attributes("value").Value)
                        Case "ReportStep"
                            ReportStep = TimeSpan.Parse(xmlRoot.ChildNodes.Item(i).Attributes("value").Value)
                        Case "DemandMultiplier"
                            Dim dValue As Double = 0
                            ' A multiplier that does not parse leaves the incoming value in place.
                            If Double.TryParse(StringToNumber(xmlRoot.ChildNodes.Item(i).Attributes("value").Value), dValue) Then
                                DemandMultiplier = dValue
                            End If
                        Case "AccelerateDialogueLoad"
                            AccelerateDialogueLoad = Convert.ToBoolean(xmlRoot.ChildNodes.Item(i).Attributes("value").Value)
                    End Select
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportEPANET:LoadObvebexVodaSettings", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the whole file with all nine settings each time, and puts the computation settings
    ''' into the project's epanet_settings.
    ''' </summary>
    Private Sub SaveObvebexVodaSettings(ByRef HydraulicCalculationAuthor As Integer, ByRef EpanetPath As String, ByRef DefaultPattern As String, ByRef CalcDuration As TimeSpan, ByRef CalcStep As TimeSpan, ByRef PatternStep As TimeSpan, ByRef ReportStep As TimeSpan, ByRef DemandMultiplier As Double, ByRef AccelerateDialogueLoad As Boolean)
        Try
            Dim strFolderApplicationData As String = unEdService.GetDirectoryName_SpecialFolderApplicationData
            Dim strFile As String = My.Computer.FileSystem.CombinePath(strFolderApplicationData, "unEdObvebexVoda.xml")
            Dim xmlDoc As New Xml.XmlDocument
            Dim xmlDeclaration As Xml.XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", String.Empty, String.Empty)
            ' XmlDocument.Save writes the file in the encoding named by the declaration, here the
            ' system default code page.
            xmlDeclaration.Encoding = System.Text.Encoding.Default.HeaderName
            xmlDoc.AppendChild(xmlDeclaration)
            Dim xmlRoot As Xml.XmlElement = xmlDoc.CreateElement("unEdObvebexVoda")
            xmlDoc.AppendChild(xmlRoot)
            Dim xmlNode As Xml.XmlElement = Nothing
            ' HydraulicCalculationAuthor
            xmlNode = xmlDoc.CreateElement("HydraulicCalculationAuthor")
            xmlNode.SetAttribute("value", HydraulicCalculationAuthor.ToString)
            xmlRoot.AppendChild(xmlNode)
            ' EpanetPath
            xmlNode = xmlDoc.CreateElement("EpanetPath")
            xmlNode.SetAttribute("value", EpanetPath)
            xmlRoot.AppendChild(xmlNode)
            ' DefaultPattern
            xmlNode = xmlDoc.CreateElement("DefaultPattern")
            xmlNode.SetAttribute("value", DefaultPattern)
            xmlRoot.AppendChild(xmlNode)
            ' CalcDuration
            xmlNode = xmlDoc.CreateElement("CalcDuration")
            ' The duration keeps whole days. The steps below use hh:mm, which holds only the part
            ' under one day, so a 25-hour step is written as '01:00'.
            xmlNode.SetAttribute("value", CalcDuration.ToString("d\.hh\:mm"))
            xmlRoot.AppendChild(xmlNode)
            ' CalcStep
            xmlNode = xmlDoc.CreateElement("CalcStep")
            xmlNode.SetAttribute("value", CalcStep.ToString("hh\:mm"))
            xmlRoot.AppendChild(xmlNode)
            ' PatternStep
            xmlNode = xmlDoc.CreateElement("PatternStep")
            xmlNode.SetAttribute("value", PatternStep.ToString("hh\:mm"))
            xmlRoot.AppendChild(xmlNode)
            ' ReportStep
            xmlNode = xmlDoc.CreateElement("ReportStep")
            xmlNode.SetAttribute("value", ReportStep.ToString("hh\:mm"))
            xmlRoot.AppendChild(xmlNode)
            ' DemandMultiplier
            xmlNode = xmlDoc.CreateElement("DemandMultiplier")
            xmlNode.SetAttribute("value", DemandMultiplier.ToString)
            xmlRoot.AppendChild(xmlNode)
            ' AccelerateDialogueLoad
            xmlNode = xmlDoc.CreateElement("AccelerateDialogueLoad")
            xmlNode.SetAttribute("value", AccelerateDialogueLoad.ToString)
            xmlRoot.AppendChild(xmlNode)
            ' The XML is saved before epanet_settings is touched, so an epanet_settings table with
            ' no rows throws at Rows(0) after the file has already been written.
            xmlDoc.Save(strFile)
            ' The water plug-in and the EPANET export read the computation settings from the
            ' project's epanet_settings, in the forms its settings dialog writes.
            Dim settings As DataRow = unEdService.Table("epanet_settings").DataTable.Rows(0)
            ' The author is stored as the 0/1 code, and the times as the same strings the XML
            ' receives.
            settings("calculation_author") = HydraulicCalculationAuthor
            settings("default_pattern") = DefaultPattern
            settings("calc_duration") = CalcDuration.ToString("d\.hh\:mm")
            settings("calc_step") = CalcStep.ToString("hh\:mm")
            settings("pattern_step") = PatternStep.ToString("hh\:mm")
            settings("report_step") = ReportStep.ToString("hh\:mm")
            settings("demand_multiplier") = DemandMultiplier
        Catch ex As Exception
            GlobalWriteError("unEdImportEPANET:SaveObvebexVodaSettings", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Places each inflow two units left of and below its junction: a node at (100, 50, 3) puts its
    ''' inflow at (98, 48, 3). The node is found through the table name and ID held in ToConnection.
    ''' Inflows with no connection, or whose node is not found, keep their position.
    ''' </summary>
    Private Sub UpdateCoordinatesOfNodeInflow(ByRef sTableUzlovyVtok As IFeatureTable)
        Try
            If Not sTableUzlovyVtok Is Nothing Then
                If Not sTableUzlovyVtok.Features Is Nothing Then
                    If sTableUzlovyVtok.Features.Count > 0 Then
                        Dim sTableBod As IFeatureTable = Nothing
                        Dim objFeatureInflow As IFeature = Nothing
                        Dim objFeatureNode As IFeature = Nothing
                        Dim lstPoint As List(Of unEdPoint) = Nothing
                        Dim geoPoint As unEdPoint = Nothing
                        For i As Integer = 0 To sTableUzlovyVtok.Features.Count - 1
                            objFeatureInflow = sTableUzlovyVtok.Features(i)
                            If Not objFeatureInflow Is Nothing AndAlso Not objFeatureInflow.ToConnection Is Nothing Then
                                ' Podm: Node
                                sTableBod = unEdService.Table(objFeatureInflow.ToConnection.FeatureTable)
                                If Not sTableBod Is Nothing Then
                                    objFeatureNode = sTableBod.Feature(objFeatureInflow.ToConnection.FeatureID)
                                    If Not objFeatureNode Is Nothing Then
                                        lstPoint = objFeatureInflow.GraphicObject.Vertexes
                                        geoPoint = lstPoint(0)
                                        ' Z is taken from the node unchanged; only X and Y are
                                        ' offset.
                                        geoPoint.X = objFeatureNode.GraphicObject.Vertexes(0).X - 2
                                        geoPoint.Y = objFeatureNode.GraphicObject.Vertexes(0).Y - 2
                                        geoPoint.Z = objFeatureNode.GraphicObject.Vertexes(0).Z
                                        lstPoint(0) = geoPoint
                                        objFeatureInflow.GraphicObject.Vertexes = lstPoint
                                        objFeatureInflow.GraphicObject.ExtendsRefresh()
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:UpdateCoordinatesOfNodeInflow", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' The first and last vertices of each edge get X, Y and Z of the connected nodes. Nodes are
    ''' resolved through unEdService.Table by the table name stored in each connection.
    ''' </summary>
    Private Sub UpdateCoordinatesOfEdgeFeatures(ByRef sTableEdge As IFeatureTable)
        Try
            If Not sTableEdge Is Nothing Then
                If Not sTableEdge.Features Is Nothing Then
                    If sTableEdge.Features.Count > 0 Then
                        Dim sTableNode As IFeatureTable = Nothing
                        Dim objFeatureEdge As IFeature = Nothing
                        Dim objFeatureFrom As IFeature = Nothing
                        Dim objFeatureTo As IFeature = Nothing
                        Dim lstPoint As List(Of unEdPoint) = Nothing
                        Dim geoPoint As unEdPoint = Nothing
                        For i As Integer = 0 To sTableEdge.Features.Count - 1
                            objFeatureEdge = sTableEdge.Features(i)
                            If Not objFeatureEdge Is Nothing AndAlso Not objFeatureEdge.FromConnection Is Nothing AndAlso Not objFeatureEdge.ToConnection Is Nothing Then
                                ' From
                                sTableNode = unEdService.Table(objFeatureEdge.FromConnection.FeatureTable)
                                If Not sTableNode Is Nothing Then
                                    objFeatureFrom = sTableNode.Feature(objFeatureEdge.FromConnection.FeatureID)
                                    If Not objFeatureFrom Is Nothing Then
                                        ' To
                                        sTableNode = unEdService.Table(objFeatureEdge.ToConnection.FeatureTable)
                                        If Not sTableNode Is Nothing Then
                                            objFeatureTo = sTableNode.Feature(objFeatureEdge.ToConnection.FeatureID)
                                            If Not objFeatureTo Is Nothing Then
                                                lstPoint = objFeatureEdge.GraphicObject.Vertexes
                                                ' Edges with fewer than two points are left alone.
                                                ' With bends from VERTICES, only the first and last
                                                ' points move.
                                                If lstPoint.Count >= 2 Then
                                                    ' Start point
                                                    geoPoint = lstPoint(0)
                                                    ' X, Y and Z are all taken from the node, so each
                                                    ' edge ends exactly at its node's height and
                                                    ' position.
                                                    geoPoint.X = objFeatureFrom.GraphicObject.Vertexes(0).X
                                                    geoPoint.Y = objFeatureFrom.GraphicObject.Vertexes(0).Y
                                                    geoPoint.Z = objFeatureFrom.GraphicObject.Vertexes(0).Z
                                                    lstPoint(0) = geoPoint
                                                    ' End point
                                                    geoPoint = lstPoint(lstPoint.Count - 1)
                                                    geoPoint.X = objFeatureTo.GraphicObject.Vertexes(0).X
                                                    geoPoint.Y = objFeatureTo.GraphicObject.Vertexes(0).Y
                                                    geoPoint.Z = objFeatureTo.GraphicObject.Vertexes(0).Z
                                                    lstPoint(lstPoint.Count - 1) = geoPoint
                                                    objFeatureEdge.GraphicObject.Vertexes = lstPoint
                                                    objFeatureEdge.GraphicObject.ExtendsRefresh()
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportSWMM:UpdateCoordinatesOfEdgeFeatures", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Converts a flow in the file's FlowUnits to litres per second: 100 GPM gives 6.309, 120 LPM
    ''' gives 2 and 1 MGD gives about 43.81. An unlisted unit returns the value unchanged.
    ''' </summary>
    Private Function FlowUnitsTranslation(ByVal dInflow As Double) As Double
        FlowUnitsTranslation = dInflow

        Select Case FlowUnits
            Case "CFS"
                FlowUnitsTranslation *= 28.316846592
            Case "GPM"
                FlowUnitsTranslation *= 0.0630901964
            Case "MGD"
                ' Litres per million gallons divided by the 86400 seconds of a day; IMGD uses
                ' imperial gallons the same way.
                FlowUnitsTranslation *= 3785411.784 / 86400
            Case "IMGD"
                FlowUnitsTranslation *= 4546090.0 / 86400
            Case "AFD"
                FlowUnitsTranslation *= 14.270833333333334
            Case "LPS"
                FlowUnitsTranslation *= 1
            Case "LPM"
                FlowUnitsTranslation *= 0.016666666666666666
            Case "MLD"
                FlowUnitsTranslation *= 11.574074074074074
            Case "CMH"
                FlowUnitsTranslation *= 0.2777777777777778
            Case "CMD"
                FlowUnitsTranslation *= 0.011574074074074073
        End Select
    End Function

    ''' <summary>
    ''' Converts one [TIMES] value to a TimeSpan. If the value is the last token, it is either a
    ''' clock time with colons or decimal hours; otherwise, the last token names the unit. A value
    ''' that fits no branch returns Nothing, which for TimeSpan is zero.
    ''' </summary>
    Private Function TransferTimesSectionInputToTimeSpanOutput(ByVal strData() As String, ByVal value_index As Integer) As TimeSpan
        TransferTimesSectionInputToTimeSpanOutput = Nothing
        ' Jestlize nema dodatek s jednotkou
        If strData.Count = value_index + 1 Then
            ' Pokud ma hodinu, minutu, sekundu, pak je formatovano a vyuziva se TimeSpan.Parse
            If strData(value_index).Contains(":") Then
                ' TimeSpan.TryParse reads 'h:mm' and 'h:mm:ss' when each part is in range. Hours
                ' of 24 or more fail there and are built by hand, so '36:00' gives New
                ' TimeSpan(36, 0, 0), one day and twelve hours.
                If Not TimeSpan.TryParse(strData(value_index), TransferTimesSectionInputToTimeSpanOutput) Then
                    Dim arr() As String = strData(value_index).Split(":"c)
                    Dim iHours As Integer = 0
                    If Integer.TryParse(arr(0), iHours) Then
                        Dim iMinutes As Integer = 0
                        If Integer.TryParse(arr(1), iMinutes) Then
                            If arr.Length > 2 Then
                                Dim iSeconds As Integer = 0
                                If Integer.TryParse(arr(2), iSeconds) Then
                                    TransferTimesSectionInputToTimeSpanOutput = New TimeSpan(iHours, iMinutes, iSeconds)
                                End If
                            Else
                                TransferTimesSectionInputToTimeSpanOutput = New TimeSpan(iHours, iMinutes, 0)
                            End If
                        End If
                    End If
                End If
            Else
                ' Desetinne hodiny
                Dim dValue As Double = StringToDouble(strData(value_index), 0)
                ' Decimal hours: 1.75 gives 1 hour, 45 minutes and 0 seconds, and 2.5 gives 2
                ' hours and 30 minutes.
                Dim iHours As Integer = CInt(Math.Floor(dValue))
                Dim dMinutes As Double = (dValue - iHours) * 60
                Dim iMinutes As Integer = CInt(Math.Floor(dMinutes))
                Dim iSeconds As Integer = CInt(Math.Floor((dMinutes - iMinutes) * 60))
                TransferTimesSectionInputToTimeSpanOutput = New TimeSpan(iHours, iMinutes, iSeconds)
            End If
        Else
            ' CInt rounds the number to a whole count. The unit word is compared exactly as
            ' written, so '6 HOURS' gives six hours, while '6 hours' or '6 HRS' gives zero.
            Dim iValue As Integer = CInt(StringToNumber(strData(value_index)))
            Select Case strData(strData.Count - 1).Trim
                Case "SECONDS", "SEC"
                    TransferTimesSectionInputToTimeSpanOutput = New TimeSpan(0, 0, iValue)
                Case "MINUTES", "MIN"
                    TransferTimesSectionInputToTimeSpanOutput = New TimeSpan(0, iValue, 0)
                Case "HOURS"
                    TransferTimesSectionInputToTimeSpanOutput = New TimeSpan(iValue, 0, 0)
                Case "DAYS"
                    ' The four-argument constructor takes days first, so '2 DAYS' gives two days.
                    TransferTimesSectionInputToTimeSpanOutput = New TimeSpan(iValue, 0, 0, 0)
            End Select
        End If
    End Function

End Module
