Imports sellaTia.TypeLib

''' <summary>
''' Definice exportů pro SWMM program
''' </summary>
Friend Module unEdExportSWMM
#Region "Option"
    Dim SI_Units As Boolean = True
    ''' <summary>
    ''' CMS means cubic metres per second. The DWF section divides daily amounts by 86400 so
    ''' that its values are per second.
    ''' </summary>
    Dim FlowUnits As String = "CMS"
    Dim InfiltrationModel As String = "HORTON"
    ''' <summary>
    ''' This flag decides the LINK_OFFSETS option and also whether conduit inlet, orifice and
    ''' weir levels are turned into heights above the upstream node invert. The option line and
    ''' those conversions must stay in step.
    ''' </summary>
    Dim LinkOffset_Depth As Boolean = True
    ''' <summary>
    ''' Module fields are set once, when the module is first used, not on every export. The
    ''' simulation runs from midnight of that day to midnight of the next (24 hours), even if
    ''' the program stays open for days.
    ''' </summary>
    Dim StartDay As DateTime = Now.Date
    Dim EndDay As DateTime = Now.Date.AddDays(1)
#End Region

#Region "Convert values"
    ''' <summary>
    ''' FROM SI TO IMPERIAL SYSTEM
    ''' In the SWMM imperial unites are used if SI_Value = false
    ''' </summary>
    Private Const foot_to_meter As Single = 0.3048      '[m]
    Public Const inch_to_milimeter As Single = 25.4    '[mm]
    Private Const acre_to_hectare As Single = 0.4047    '[ha]
    Private Const sq_foot_to_meter As Single = 0.0929   'sq. [m2]
#End Region

#Region "Save File and Selecttion"
    ''' <summary>
    ''' Uložení definované tabulky do SWMM inp sturcture
    ''' </summary>
    ''' <param name="strFileName">cesta k SWMM INP souboru</param>
    ''' <param name="boolSelectionOnly">Ulozit jenom oznacene</param>
    ''' <remarks></remarks>
    Friend Sub SaveSWMM_INPFile(ByVal strFileName As String, Optional ByVal boolSelectionOnly As Boolean = False)
        ' The whole file is built in a StringBuilder, and the target file is opened only after
        ' every section is finished. A failure while building therefore leaves any existing
        ' file untouched. Any exception is passed to GlobalWriteError and not rethrown, so the
        ' caller receives no exception. SWMM reads numbers and dates only in the invariant form
        ' (1.5, 12/17/2026), so the file is built under the invariant culture and the caller's
        ' culture is set back after.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Try
            'definice vsech tabulek
            Dim sTablePovodi As IFeatureTable = unEdService.Table("povodi")
            Dim sTableUzlovyVtok As IFeatureTable = unEdService.Table("uzlovy_vtok")
            Dim sTableSrazkomer As IFeatureTable = unEdService.Table("rain_gauge")
            Dim sTableNode As IFeatureTable = unEdService.Table("k_uzel")
            Dim sTableLink As IFeatureTable = unEdService.Table("k_usek")
            Dim sTableCS As IFeatureTable = unEdService.Table("k_cerpadlo")
            Dim sTableOK As IFeatureTable = unEdService.Table("k_preliv")
            Dim sTableOtvor As IFeatureTable = unEdService.Table("k_otvor")
            Dim sTableRNode As IFeatureTable = unEdService.Table("r_junction")
            Dim sTableReach As IFeatureTable = unEdService.Table("r_reach")

            ' Every writer below checks its table for Nothing; in that case it writes at most
            ' its section header.
            Dim obst_sb As New Text.StringBuilder
            WriteSection_TITLE(obst_sb)
            WriteSection_OPTIONS(obst_sb)
            WriteSection_REPORT(obst_sb)

            WriteSection_RAINGAGES(obst_sb, sTableSrazkomer)
            WriteSection_EVAPORATION(obst_sb)
            WriteSection_SUBCATCHMENTS(obst_sb, sTablePovodi, boolSelectionOnly)
            WriteSection_SUBAREAS(obst_sb, sTablePovodi, boolSelectionOnly)
            WriteSection_INFILTRATION(obst_sb, sTablePovodi, boolSelectionOnly)
            ' The headers for JUNCTIONS, CONDUITS, XSECTIONS, COORDINATES and VERTICES are
            ' written here rather than in the writers. Each of those writers runs once per
            ' table, and the section must open only once; the blank line after the last call
            ' closes the section.
            obst_sb.AppendLine("[JUNCTIONS]")
            ' ";;" plus 38 characters makes 40, so the header columns line up with data rows
            ' whose first field is padded to 40. Padding only widens a field: a name longer
            ' than 40 is not cut, and it pushes the later columns to the right.
            obst_sb.AppendLine(String.Format(";;{0,-38}{1,-10}{2,-10}{3,-10}{4,-10}{5,-10}",
                                         "JunctionName",
                                         "Invert",
                                         "Depth",
                                         "InitDepth",
                                         "SurDepth",
                                         "PondingArea"))
            WriteSection_JUNCTIONS(obst_sb, sTableNode, boolSelectionOnly)
            ' r_junction nodes go into the same JUNCTIONS section as k_uzel nodes. Their
            ' SUB_TYPE filter is applied inside WriteSection_JUNCTIONS.
            WriteSection_JUNCTIONS(obst_sb, sTableRNode, boolSelectionOnly)
            obst_sb.AppendLine("")
            ' Outfalls and storage nodes come only from k_uzel.
            WriteSection_OUTFALLS(obst_sb, sTableNode, boolSelectionOnly)
            WriteSection_STORAGE(obst_sb, sTableNode, boolSelectionOnly)
            obst_sb.AppendLine("[CONDUITS]")
            obst_sb.AppendLine(String.Format(";;{0,-38}{1,-40}{2,-40}{3,-10}{4,-10}{5,-10}{6,-10}",
                                         "LinkName",
                                         "FromNode",
                                         "ToNode",
                                         "Length",
                                         "Manning",
                                         "InOffset",
                                         "OutOffset"))
            WriteSection_CONDUITS(obst_sb, sTableLink, boolSelectionOnly)
            ' r_reach links are written as conduits too. Their cross sections are IRREGULAR
            ' and refer to transects.
            WriteSection_CONDUITS(obst_sb, sTableReach, boolSelectionOnly)
            obst_sb.AppendLine("")
            WriteSection_PUMPS(obst_sb, sTableCS, boolSelectionOnly)
            WriteSection_ORIFICES(obst_sb, sTableOtvor, boolSelectionOnly)
            WriteSection_WEIRS(obst_sb, sTableOK, boolSelectionOnly)
            obst_sb.AppendLine("[XSECTIONS]")
            obst_sb.AppendLine(String.Format(";;{0,-38}{1,-20}{2,-40}{3,-10}{4,-10}{5,-10}{6}",
                                         "LinkName",
                                         "Shape",
                                         "Geom1",
                                         "Geom2",
                                         "Geom3",
                                         "Geom4",
                                         "Barrels"))
            WriteSection_XSECTIONS(obst_sb, sTableLink, boolSelectionOnly)
            ' Weirs (k_preliv) and orifices (k_otvor) also get cross-section rows; pumps
            ' (k_cerpadlo) are not passed here.
            WriteSection_XSECTIONS(obst_sb, sTableOK, boolSelectionOnly)
            WriteSection_XSECTIONS(obst_sb, sTableOtvor, boolSelectionOnly)
            WriteSection_XSECTIONS(obst_sb, sTableReach, boolSelectionOnly)
            obst_sb.AppendLine("")
            ' TRANSECTS uses the same end-node lookup as the r_reach rows in XSECTIONS, so the
            ' IRREGULAR name and the transect name agree.
            WriteSection_TRANSECTS(obst_sb, sTableReach, boolSelectionOnly)
            ' INFLOWS and DWF both read uzlovy_vtok, split by SUB_TYPE. SUB_TYPE 2 rows carry
            ' time series inflows, and SUB_TYPE 1 rows with c_kategorie 1 carry dry weather
            ' flow.
            WriteSection_INFLOWS(obst_sb, sTableUzlovyVtok, boolSelectionOnly)
            WriteSection_DWF(obst_sb, sTableUzlovyVtok, boolSelectionOnly)
            WriteSection_CURVES(obst_sb)
            WriteSection_TIMESERIES(obst_sb)
            WriteSection_PATTERNS(obst_sb)
            obst_sb.AppendLine("[COORDINATES]")
            obst_sb.AppendLine(String.Format(";;{0,-38}{1,-20}{2,-20}",  'Title
                             "NodeName",
                             "Xcoord",
                             "Ycoord"))
            ' Every enabled node gets coordinates, including outfalls and storage nodes,
            ' because this call applies no SUB_TYPE filter.
            WriteSection_COORDINATES(obst_sb, sTableNode, boolSelectionOnly)
            WriteSection_COORDINATES(obst_sb, sTableRNode, boolSelectionOnly)
            obst_sb.AppendLine("")
            obst_sb.AppendLine("[VERTICES]")
            obst_sb.AppendLine(String.Format(";;{0,-38}{1,-20}{2,-20}",  'Title
                             "LinkName",
                             "Xcoord",
                             "Ycoord"))
            WriteSection_VERTICES(obst_sb, sTableLink, boolSelectionOnly)
            ' Vertices come only from conduits and pumps.
            WriteSection_VERTICES(obst_sb, sTableCS, boolSelectionOnly)
            obst_sb.AppendLine("")
            WriteSection_POLYGONS(obst_sb, sTablePovodi, boolSelectionOnly)
            ' Gauge symbols are written regardless of the selection, matching RAINGAGES.
            WriteSection_SYMBOLS(obst_sb, sTableSrazkomer)


            'uložení
            Using objWriter As New IO.StreamWriter(strFileName)
                ' A StreamWriter opened on a path overwrites an existing file and writes UTF-8
                ' without a byte order mark.
                objWriter.Write(obst_sb.ToString)
                objWriter.Close()
            End Using

        Catch ex As Exception
            GlobalWriteError("unEdExportSWMM:SaveINPFile", ex, "")
        End Try
        Threading.Thread.CurrentThread.CurrentCulture = culture
    End Sub
#End Region

#Region "Write Section"

    Private Sub WriteSection_TITLE(ByRef inp_sb As Text.StringBuilder)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " TITLE")

        'Začátek psaní a definice do shapefilu
        inp_sb.AppendLine("[TITLE]")
        inp_sb.AppendLine("Export from BraraRex 4")
        inp_sb.AppendLine("")
    End Sub

    Private Sub WriteSection_OPTIONS(ByRef inp_sb As Text.StringBuilder)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " OPTIONS")

        'Začátek psaní a definice do shapefilu
        inp_sb.AppendLine("[OPTIONS]")
        inp_sb.AppendLine(String.Format("{0,-23}{1}",
                                    ";;Option",
                                    "Value"))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "FLOW_UNITS",
                                        FlowUnits))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "INFILTRATION",
                                        InfiltrationModel))
        ' Routing is always DYNWAVE. The lines below, down to THREADS, are fixed solver
        ' settings and do not depend on project data.
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "FLOW_ROUTING",
                                        "DYNWAVE"))
        ' LINK_OFFSETS must match how the offset columns are computed in CONDUITS, ORIFICES
        ' and WEIRS.
        If LinkOffset_Depth Then
            inp_sb.AppendLine(String.Format("{0,-25}{1}",
                            "LINK_OFFSETS",
                            "DEPTH"))
        Else
            inp_sb.AppendLine(String.Format("{0,-25}{1}",
                            "LINK_OFFSETS",
                            "ELEVATION"))
        End If
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "MIN_SLOPE",
                                        "0"))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "ALLOW_PONDING",
                                        "NO"))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "SKIP_STEADY_STATE",
                                        "NO"))
        ' The slash is escaped so it is written literally. An unescaped / would be replaced by
        ' the current culture's date separator.
        inp_sb.AppendLine(String.Format("{0,-25}{1:MM\/dd\/yyyy}",
                                        "START_DATE",
                                        StartDay))
        ' StartDay is a midnight date, so this always writes 00:00:00.
        inp_sb.AppendLine(String.Format("{0,-25}{1:HH:mm:ss}",
                                        "START_TIME",
                                        StartDay))
        inp_sb.AppendLine(String.Format("{0,-25}{1:MM\/dd\/yyyy}",
                                        "REPORT_START_DATE",
                                        StartDay))
        inp_sb.AppendLine(String.Format("{0,-25}{1:HH:mm:ss}",
                                        "REPORT_START_TIME",
                                        StartDay))
        inp_sb.AppendLine(String.Format("{0,-25}{1:MM\/dd\/yyyy}",
                                        "END_DATE",
                                        EndDay))
        inp_sb.AppendLine(String.Format("{0,-25}{1:HH:mm:ss}",
                                        "END_TIME",
                                        EndDay))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "SWEEP_START",
                                        "01/01"))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "SWEEP_END",
                                        "12/31"))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "DRY_DAYS",
                                        "0"))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "REPORT_STEP",
                                        "00:01:00"))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "WET_STEP",
                                        "00:01:00"))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "DRY_STEP",
                                        "00:01:00"))
        ' The 30-second routing step is half of the one-minute report, wet and dry steps.
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "ROUTING_STEP",
                                        "0:00:30"))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "RULE_STEP",
                                        "00:00:00"))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "INERTIAL_DAMPING",
                                        "PARTIAL"))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "NORMAL_FLOW_LIMITED",
                                        "BOTH"))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "FORCE_MAIN_EQUATION",
                                        "D-W"))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "SURCHARGE_METHOD",
                                        "SLOT"))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "VARIABLE_STEP",
                                        "0.75"))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "LENGTHENING_STEP",
                                        "0"))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "MIN_SURFAREA",
                                        "1.167"))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "MAX_TRIALS",
                                        "8"))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "HEAD_TOLERANCE",
                                        "0.0015"))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "SYS_FLOW_TOL",
                                        "5"))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "LAT_FLOW_TOL",
                                        "5"))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "MINIMUM_STEP",
                                        "0.5"))
        inp_sb.AppendLine(String.Format("{0,-25}{1}",
                                        "THREADS",
                                        "1"))
        inp_sb.AppendLine("")
    End Sub

    Private Sub WriteSection_REPORT(ByRef inp_sb As Text.StringBuilder)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " REPORT")

        'Začátek psaní a definice do shapefilu
        inp_sb.AppendLine("[REPORT]")
        inp_sb.AppendLine(String.Format("{0,-20}{1}",
                                        "INPUT",
                                        "NO"))
        inp_sb.AppendLine(String.Format("{0,-20}{1}",
                                        "CONTINUITY",
                                        "YES"))
        inp_sb.AppendLine(String.Format("{0,-20}{1}",
                                        "FLOWSTATS",
                                        "YES"))
        inp_sb.AppendLine(String.Format("{0,-20}{1}",
                                        "CONTROLS",
                                        "NO"))
        inp_sb.AppendLine(String.Format("{0,-20}{1}",
                                        "SUBCATCHMENTS",
                                        "ALL"))
        inp_sb.AppendLine(String.Format("{0,-20}{1}",
                                        "NODES",
                                        "ALL"))
        inp_sb.AppendLine(String.Format("{0,-20}{1}",
                                        "LINKS",
                                        "ALL"))
        inp_sb.AppendLine("")
    End Sub

    ''' <summary>
    ''' Every enabled gauge is written regardless of the selection, because neither this writer
    ''' nor SYMBOLS takes boolSelectionOnly. Each gauge is written as intensity data from a
    ''' named time series, with a scale factor of 1.0.
    ''' </summary>
    Private Sub WriteSection_RAINGAGES(ByRef inp_sb As Text.StringBuilder,
                                       ByVal sTableSrazkomer As IFeatureTable)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " RAINGAGES")

        ' All gauges get the same one-minute interval; it is not read from the gauge data.
        Dim Time_Interval As String = "0:01"
        'Začátek psaní a definice do shapefilu
        inp_sb.AppendLine("[RAINGAGES]")
        inp_sb.AppendLine(String.Format(";;{0,-38}{1,-15}{2,-10}{3,-5}{4,-15}{5}",
                                     "RaingageName",
                                     "RecordFormat",
                                     "TimeStep",
                                     "SCF",
                                     "Source",
                                     "Name"))
        'Je definována tabulka srazkomer v jaké podobě
        If Not sTableSrazkomer Is Nothing Then
            'a jestli jsou v ni poiovody
            If Not sTableSrazkomer.Features Is Nothing Then
                'select features
                Dim where_cl As String = "ENABLED=True"
                'Vybrani prvku podle definice
                Dim al_Features As List(Of IFeature) = sTableSrazkomer.SelectFeatures(where_cl)
                'Pokud existuji vybrane prvky
                If Not al_Features Is Nothing AndAlso al_Features.Count > 0 Then
                    'Pocet vytvaranych radku v dxfu
                    Dim intNumber As Integer = al_Features.Count - 1
                    'Hlidani procent cisla uz zapsanych
                    Dim intActualPercent As Integer = 0
                    'Zapisovany prvek
                    Dim ift As IFeature = Nothing
                    'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
                    For i As Integer = 0 To intNumber
                        'Hlaseni o pokroku
                        If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                            ' Progress is the share of rows already handled, rounded by CInt
                            ' with halves going to even. It is reported only when that whole
                            ' percentage changes, which means fewer than 100 updates per
                            ' section. Example: with 8 rows, row 1 gives 12.5 and is reported
                            ' as 12, and row 3 gives 37.5 and is reported as 38. A section
                            ' with a single row never reports progress.
                            intActualPercent = CInt((100 * i) / (intNumber + 1))
                            unEdService.ProgressValue(intActualPercent)
                        End If

                        'Zapisovany prvek
                        ift = al_Features.Item(i)
                        'Kontrola zda existuje a zda je prvek povolen
                        If Not ift Is Nothing Then
                            If ift.Enabled Then 'povolen
                                ' SubType 2 needs a time series name and is skipped without
                                ' one. SubType 3 is written with "* MM" after the series name.
                                ' Other subtypes are not written at all.
                                If ift.SubType = 2 Then
                                    If Not ift.DataRow.Item("c_ts_nazev") Is System.DBNull.Value Then
                                        inp_sb.AppendLine(String.Format("{0,-40}{1,-15}{2,-10}{3,-5}{4,-15}{5}",
                                         ift.sellaTiaID,
                                         "INTENSITY",
                                         Time_Interval,
                                         "1.0",
                                         "TIMESERIES",
                                         ift.DataRow.Item("c_ts_nazev").ToString))
                                    End If
                                ElseIf ift.SubType = 3 Then
                                    inp_sb.AppendLine(String.Format("{0,-40}{1,-15}{2,-10}{3,-5}{4,-15}{5}   *   MM",
                                         ift.sellaTiaID,
                                         "INTENSITY",
                                         Time_Interval,
                                         "1.0",
                                         "TIMESERIES",
                                         ift.DataRow.Item("c_ts_nazev").ToString))
                                End If

                            End If  'Povolen 
                        End If  'Existence prvku
                    Next    'Exist a Povolen
                End If  'Prvky exist
            End If  'Tabulky existuje
        End If  'Prvky exist

        inp_sb.AppendLine("")
    End Sub

    Private Sub WriteSection_EVAPORATION(ByRef inp_sb As Text.StringBuilder)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " EVAPORATION")

        'Začátek psaní a definice do shapefilu
        inp_sb.AppendLine("[EVAPORATION]")
        inp_sb.AppendLine(String.Format("{0,-20}{1}",
                                        "CONSTANT",
                                        "0.0"))
        inp_sb.AppendLine(String.Format("{0,-20}{1}",
                                        "DRY_ONLY",
                                        "NO"))
        inp_sb.AppendLine("")
    End Sub

    ''' <summary>
    ''' Writes one row per enabled catchment, or only the selected ones when boolSelectionOnly
    ''' is set. SUBAREAS, INFILTRATION and POLYGONS use the same filter, so all four sections
    ''' list the same catchments.
    ''' </summary>
    Private Sub WriteSection_SUBCATCHMENTS(ByRef inp_sb As Text.StringBuilder,
                                           ByVal sTablePovodi As IFeatureTable,
                                           Optional ByVal boolSelectionOnly As Boolean = False)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " SUBCATCHMENTS")

        'Začátek psaní a definice do shapefilu
        inp_sb.AppendLine("[SUBCATCHMENTS]")
        inp_sb.AppendLine(String.Format(";;{0,-38}{1,-40}{2,-40}{3,-15}{4,-10}{5,-10}{6,-10}{7,-10}",
                                    "CatchmentName",
                                    "RaingageName",
                                    "OutletName",
                                    "Area",
                                    "%Imperv",
                                     "Width",
                                     "%Slope",
                                     "CurbLength"))

        'Je definována tabulka povodi v jaké podobě
        If Not sTablePovodi Is Nothing Then
            'a jestli jsou v ni povodi
            If Not sTablePovodi.Features Is Nothing Then

                'select features
                Dim where_cl As String = "ENABLED=True"

                If boolSelectionOnly Then
                    where_cl = "ENABLED=True and SELECTED=True"
                End If
                'Vybrani prvku podle definice
                Dim al_Features As List(Of IFeature) = sTablePovodi.SelectFeatures(where_cl)
                'Pokud existuji vybrane prvky
                If Not al_Features Is Nothing Then
                    If al_Features.Count > 0 Then

                        Dim subc_raingage As String = String.Empty
                        Dim subc_outlet As String = String.Empty
                        Dim subc_area As Single = 0
                        Dim subc_imperv As Single = 0
                        Dim subc_width As Single = 0
                        Dim subc_slope As Single = 0
                        'Pocet vytvaranych radku v dxfu
                        Dim intNumber As Integer = al_Features.Count - 1
                        'Hlidani procent cisla uz zapsanych
                        Dim intActualPercent As Integer = 0
                        'Zapisovany prvek
                        Dim ift As IFeature = Nothing
                        'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
                        For i As Integer = 0 To intNumber
                            'Hlaseni o pokroku
                            If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                                intActualPercent = CInt((100 * i) / (intNumber + 1))
                                unEdService.ProgressValue(intActualPercent)
                            End If

                            'Zapisovany prvek
                            ift = al_Features(i)
                            'Kontrola zda existuje a zda je prvek povolen
                            If Not ift Is Nothing Then
                                If ift.Enabled Then 'povolen

                                    ' The optional sc_ columns are checked with
                                    ' Columns.Contains first. AndAlso stops the row from being
                                    ' read when a column is missing, since reading a missing
                                    ' column throws. plocha and kf are read without that
                                    ' check, so those two columns must exist.
                                    If sTablePovodi.DataTable.Columns.Contains("sc_raingage") AndAlso _
                                        Not ift.DataRow.Item("sc_raingage") Is System.DBNull.Value Then
                                        subc_raingage = ift.DataRow.Item("sc_raingage").ToString
                                    Else
                                        ' A catchment without a gauge name gets RG01.
                                        subc_raingage = "RG01"
                                    End If

                                    ' The outlet is the id of the connected feature. Without a
                                    ' valid connection the column is left empty.
                                    If Not ift.ToConnection Is Nothing AndAlso ift.ToConnection.IsValid Then
                                        subc_outlet = ift.ToConnection.FeatureID
                                    Else
                                        subc_outlet = String.Empty
                                    End If

                                    ' An empty plocha gives an area of 0.
                                    If Not ift.DataRow.Item("plocha") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        subc_area = ift.DataRow.Item("plocha")
                                    Else
                                        subc_area = 0
                                    End If


                                    If Not ift.DataRow.Item("kf") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        subc_imperv = CSng(ift.DataRow.Item("kf"))
                                        ' kf is a fraction and the column is a percentage, so
                                        ' kf 0.45 gives 45.00. An empty kf gives 30.
                                        subc_imperv = subc_imperv * 100
                                    Else
                                        subc_imperv = 30
                                    End If

                                    If sTablePovodi.DataTable.Columns.Contains("sc_width") AndAlso
                                        Not ift.DataRow.Item("sc_width") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        subc_width = ift.DataRow.Item("sc_width")
                                    Else
                                        subc_width = 50
                                    End If

                                    If sTablePovodi.DataTable.Columns.Contains("sc_slope") AndAlso
                                        Not ift.DataRow.Item("sc_slope") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        subc_slope = ift.DataRow.Item("sc_slope")
                                    Else
                                        subc_slope = 0.1
                                    End If

                                    ' The area keeps six decimals, while every other number
                                    ' here is rounded to two. CurbLength is always written as
                                    ' 0.
                                    inp_sb.AppendLine(String.Format("{0,-40}{1,-40}{2,-40}{3,-15:0.000000}{4,-10:0.00}{5,-10:#0.00}{6,-10:#0.00}{7,-10}",
                                                    ift.sellaTiaID,
                                                    subc_raingage,
                                                    subc_outlet,
                                                    subc_area,
                                                    subc_imperv,
                                                    subc_width,
                                                    subc_slope,
                                                    "0"))

                                End If  'Povolen 
                            End If  'Existence prvku
                        Next    'Exist a Povolen
                    End If  'Prvky exist
                End If  'Prvky exist
            End If  'Tabulky existuje
        End If  'Prvky exist

        inp_sb.AppendLine("")
    End Sub

    Private Sub WriteSection_SUBAREAS(ByRef inp_sb As Text.StringBuilder,
                                           ByVal sTablePovodi As IFeatureTable,
                                           Optional ByVal boolSelectionOnly As Boolean = False)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " SUBAREAS")

        'Začátek psaní a definice do shapefilu
        inp_sb.AppendLine("[SUBAREAS]")
        inp_sb.AppendLine(String.Format(";;{0,-38}{1,-10}{2,-10}{3,-10}{4,-10}{5,-10}{6,-20}{7,-10}",
                                    "CatchmentName",
                                    "N_imperv",
                                    "N_perv",
                                    "S_imperv",
                                    "S_perv",
                                     "%Zero",
                                     "RouteTo",
                                     "%Routed"))

        'Je definována tabulka povodi v jaké podobě
        If Not sTablePovodi Is Nothing Then
            'a jestli jsou v ni povodi
            If Not sTablePovodi.Features Is Nothing Then

                'select features
                Dim where_cl As String = "ENABLED=True"

                If boolSelectionOnly Then
                    where_cl = "ENABLED=True and SELECTED=True"
                End If
                'Vybrani prvku podle definice
                Dim al_Features As List(Of IFeature) = sTablePovodi.SelectFeatures(where_cl)
                'Pokud existuji vybrane prvky
                If Not al_Features Is Nothing Then
                    If al_Features.Count > 0 Then

                        Dim area_n_imperv As Single = 0
                        Dim area_n_perv As Single = 0
                        Dim area_s_imperv As Single = 0
                        Dim area_s_perv As Single = 0
                        Dim area_pct_zero As Single = 0
                        Dim area_pct_routed As Single = 0
                        Dim area_route As String = String.Empty
                        'Pocet vytvaranych radku v dxfu
                        Dim intNumber As Integer = al_Features.Count - 1
                        'Hlidani procent cisla uz zapsanych
                        Dim intActualPercent As Integer = 0
                        'Zapisovany prvek
                        Dim ift As IFeature = Nothing
                        'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
                        For i As Integer = 0 To intNumber
                            'Hlaseni o pokroku
                            If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                                intActualPercent = CInt((100 * i) / (intNumber + 1))
                                unEdService.ProgressValue(intActualPercent)
                            End If

                            'Zapisovany prvek
                            ift = al_Features(i)
                            'Kontrola zda existuje a zda je prvek povolen
                            If Not ift Is Nothing Then
                                If ift.Enabled Then 'povolen

                                    ' Each subarea parameter has its own default for a missing
                                    ' column or an empty field. All seven values are set on
                                    ' both branches, so nothing carries over from the previous
                                    ' catchment.
                                    If sTablePovodi.DataTable.Columns.Contains("sa_n_imperv") AndAlso
                                       (Not ift.DataRow.Item("sa_n_imperv") Is System.DBNull.Value) Then
                                        area_n_imperv = CSng(ift.DataRow.Item("sa_n_imperv"))
                                    Else
                                        area_n_imperv = 0.02
                                    End If


                                    If sTablePovodi.DataTable.Columns.Contains("sa_n_perv") AndAlso
                                        Not ift.DataRow.Item("sa_n_perv") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        area_n_perv = CSng(ift.DataRow.Item("sa_n_perv"))
                                    Else
                                        area_n_perv = 0.2
                                    End If

                                    If sTablePovodi.DataTable.Columns.Contains("sa_s_imperv") AndAlso
                                        Not ift.DataRow.Item("sa_s_imperv") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        area_s_imperv = CSng(ift.DataRow.Item("sa_s_imperv"))
                                    Else
                                        area_s_imperv = 1
                                    End If

                                    If sTablePovodi.DataTable.Columns.Contains("sa_s_perv") AndAlso
                                        Not ift.DataRow.Item("sa_s_perv") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        area_s_perv = CSng(ift.DataRow.Item("sa_s_perv"))
                                    Else
                                        area_s_perv = 3
                                    End If

                                    If sTablePovodi.DataTable.Columns.Contains("sa_pct_zero_imperv") AndAlso
                                        Not ift.DataRow.Item("sa_pct_zero_imperv") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        area_pct_zero = CSng(ift.DataRow.Item("sa_pct_zero_imperv"))
                                    Else
                                        area_pct_zero = 25
                                    End If

                                    If sTablePovodi.DataTable.Columns.Contains("sa_routing") AndAlso
                                       Not ift.DataRow.Item("sa_routing") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        area_route = ift.DataRow.Item("sa_routing").ToString()
                                    Else
                                        ' With no sa_routing value, runoff is routed to
                                        ' IMPERVIOUS, and the %Routed default below is 100.
                                        area_route = "IMPERVIOUS"
                                    End If

                                    If sTablePovodi.DataTable.Columns.Contains("sa_pct_routed") AndAlso
                                        Not ift.DataRow.Item("sa_pct_routed") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        area_pct_routed = CSng(ift.DataRow.Item("sa_pct_routed"))
                                    Else
                                        area_pct_routed = 100
                                    End If

                                    ' Roughness values keep four decimals, storage depths one
                                    ' and percentages two.
                                    inp_sb.AppendLine(String.Format("{0,-40}{1,-10:#0.0000}{2,-10:#0.0000}{3,-10:#0.0}{4,-10:#0.0}{5,-10:#0.00}{6,-20}{7,-10:#0.00}",
                                                          ift.sellaTiaID,
                                                          area_n_imperv,
                                                          area_n_perv,
                                                          area_s_imperv,
                                                          area_s_perv,
                                                          area_pct_zero,
                                                          area_route,
                                                          area_pct_routed
                                       ))

                                End If  'Povolen 
                            End If  'Existence prvku
                        Next    'Exist a Povolen
                    End If  'Prvky exist
                End If  'Prvky exist
            End If  'Tabulky existuje
        End If  'Prvky exist

        inp_sb.AppendLine("")
    End Sub

    ''' <summary>
    ''' Writes five infiltration parameters per catchment, matching INFILTRATION HORTON in
    ''' OPTIONS. si_param1 to si_param5 fill MaxRate, MinRate, Decay, DryTime and MaxInfil in
    ''' that order. A different infiltration model would take a different parameter set in these
    ''' same rows.
    ''' </summary>
    Private Sub WriteSection_INFILTRATION(ByRef inp_sb As Text.StringBuilder,
                                           ByVal sTablePovodi As IFeatureTable,
                                           Optional ByVal boolSelectionOnly As Boolean = False)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " INFILTRATION")

        'Začátek psaní a definice do shapefilu
        inp_sb.AppendLine("[INFILTRATION]")
        inp_sb.AppendLine(String.Format(";;{0,-38}{1,-10}{2,-10}{3,-10}{4,-10}{5,-10}",
                                    "CatchmentName",
                                    "MaxRate",
                                    "MinRate",
                                    "Decay",
                                     "DryTime",
                                     "MaxInfil"))

        'Je definována tabulka povodi v jaké podobě
        If Not sTablePovodi Is Nothing Then
            'a jestli jsou v ni povodi
            If Not sTablePovodi.Features Is Nothing Then

                'select features
                Dim where_cl As String = "ENABLED=True"

                If boolSelectionOnly Then
                    where_cl = "ENABLED=True and SELECTED=True"
                End If
                'Vybrani prvku podle definice
                Dim al_Features As List(Of IFeature) = sTablePovodi.SelectFeatures(where_cl)
                'Pokud existuji vybrane prvky
                If Not al_Features Is Nothing Then
                    If al_Features.Count > 0 Then

                        Dim si_param1 As Single = 0
                        Dim si_param2 As Single = 0
                        Dim si_param3 As Single = 0
                        Dim si_param4 As Single = 0
                        Dim si_param5 As Single = 0
                        'Pocet vytvaranych radku v dxfu
                        Dim intNumber As Integer = al_Features.Count - 1
                        'Hlidani procent cisla uz zapsanych
                        Dim intActualPercent As Integer = 0
                        'Zapisovany prvek
                        Dim ift As IFeature = Nothing
                        'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
                        For i As Integer = 0 To intNumber
                            'Hlaseni o pokroku
                            If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                                intActualPercent = CInt((100 * i) / (intNumber + 1))
                                unEdService.ProgressValue(intActualPercent)
                            End If

                            'Zapisovany prvek
                            ift = al_Features(i)
                            'Kontrola zda existuje a zda je prvek povolen
                            If Not ift Is Nothing Then
                                If ift.Enabled Then 'povolen

                                    If sTablePovodi.DataTable.Columns.Contains("si_param1") AndAlso
                                        Not ift.DataRow.Item("si_param1") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        si_param1 = CSng(ift.DataRow.Item("si_param1"))
                                    Else
                                        si_param1 = 75
                                    End If

                                    If sTablePovodi.DataTable.Columns.Contains("si_param2") AndAlso
                                        Not ift.DataRow.Item("si_param2") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        si_param2 = CSng(ift.DataRow.Item("si_param2"))
                                    Else
                                        si_param2 = 10
                                    End If

                                    If sTablePovodi.DataTable.Columns.Contains("si_param3") AndAlso
                                        Not ift.DataRow.Item("si_param3") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        si_param3 = CSng(ift.DataRow.Item("si_param3"))
                                    Else
                                        si_param3 = 4
                                    End If

                                    If sTablePovodi.DataTable.Columns.Contains("si_param4") AndAlso
                                        Not ift.DataRow.Item("si_param4") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        si_param4 = CSng(ift.DataRow.Item("si_param4"))
                                    Else
                                        si_param4 = 7
                                    End If

                                    If sTablePovodi.DataTable.Columns.Contains("si_param5") AndAlso
                                        Not ift.DataRow.Item("si_param5") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        si_param5 = CSng(ift.DataRow.Item("si_param5"))
                                    Else
                                        si_param5 = 0
                                    End If

                                    ' Rates and decay keep three decimals, DryTime two and
                                    ' MaxInfil one.
                                    inp_sb.AppendLine(String.Format("{0,-40}{1,-10:#0.000}{2,-10:#0.000}{3,-10:#0.000}{4,-10:#0.00}{5,-10:#0.0}",
                                                          ift.sellaTiaID,
                                                          si_param1,
                                                          si_param2,
                                                          si_param3,
                                                          si_param4,
                                                          si_param5
                                       ))

                                End If  'Povolen 
                            End If  'Existence prvku
                        Next    'Exist a Povolen
                    End If  'Prvky exist
                End If  'Prvky exist
            End If  'Tabulky existuje
        End If  'Prvky exist

        inp_sb.AppendLine("")
    End Sub

    ''' <summary>
    ''' Writes rows only. The caller writes the [JUNCTIONS] header and the closing blank line,
    ''' because this runs once for k_uzel and once for r_junction into the same section.
    ''' </summary>
    Private Sub WriteSection_JUNCTIONS(ByRef inp_sb As Text.StringBuilder,
                                       ByVal sTableNode As IFeatureTable,
                                       Optional ByVal boolSelectionOnly As Boolean = False)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " JUNCTIONS")

        'Je definována tabulka povodi v jaké podobě
        If Not sTableNode Is Nothing Then
            'a jestli jsou v ni povodi
            If Not sTableNode.Features Is Nothing Then

                'select features
                Dim where_cl As String = "ENABLED=True"

                If boolSelectionOnly Then
                    where_cl &= " and SELECTED=True"
                End If

                ' k_uzel nodes are split by SUB_TYPE: below 200 they go here, 200 to 299 go to
                ' STORAGE, and 300 and above go to OUTFALLS, so each node lands in one of the
                ' three. r_junction supplies only SUB_TYPE 1 and 2 and is not passed to the
                ' other two sections.
                If sTableNode.Name.Equals("k_uzel") Then
                    where_cl &= " and SUB_TYPE<200"
                ElseIf sTableNode.Name.Equals("r_junction") Then
                    where_cl &= " and (SUB_TYPE=1 or SUB_TYPE=2)"
                End If
                'Vybrani prvku podle definice
                Dim al_Features As List(Of IFeature) = sTableNode.SelectFeatures(where_cl)
                'Pokud existuji vybrane prvky
                If Not al_Features Is Nothing Then
                    If al_Features.Count > 0 Then

                        Dim jnc_InvertElev As Single = 0
                        Dim jnc_elevTer As Single = 0
                        Dim jnc_depth As Single = 0
                        Dim jnc_InitDepth As Single = 0.1
                        Dim jnc_SurchDepth As Single = 0.0
                        'Pocet vytvaranych radku v dxfu
                        Dim intNumber As Integer = al_Features.Count - 1
                        'Hlidani procent cisla uz zapsanych
                        Dim intActualPercent As Integer = 0
                        'Zapisovany prvek
                        Dim ift As IFeature = Nothing
                        'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
                        For i As Integer = 0 To intNumber
                            'Hlaseni o pokroku
                            If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                                intActualPercent = CInt((100 * i) / (intNumber + 1))
                                unEdService.ProgressValue(intActualPercent)
                            End If

                            'Zapisovany prvek
                            ift = al_Features(i)

                            'Kontrola zda existuje a zda je prvek povolen
                            If Not ift Is Nothing AndAlso ift.Enabled Then 'povolen

                                ' A missing dno or teren counts as 0. With the ordering rule
                                ' below, that can turn the other value into the whole depth.
                                ' Example: dno 250.0 with teren empty gives invert 0.00 and
                                ' depth 250.00.
                                If Not ift.DataRow.Item("dno") Is System.DBNull.Value Then
                                    'Jestli mame vyplnené pole
                                    jnc_InvertElev = CSng(ift.DataRow.Item("dno"))
                                Else
                                    jnc_InvertElev = 0
                                End If

                                If Not ift.DataRow.Item("teren") Is System.DBNull.Value Then
                                    'Jestli mame vyplnené pole
                                    jnc_elevTer = CSng(ift.DataRow.Item("teren"))
                                Else
                                    jnc_elevTer = 0
                                End If

                                ' Depth is terrain minus invert and must come out positive.
                                ' Values given in the wrong order are swapped back, and equal
                                ' values lower the invert by 1. Example: dno 250.0 with teren
                                ' 248.0 gives invert 248.00 and depth 2.00. Both at 250.0 give
                                ' invert 249.00 and depth 1.00.
                                If jnc_elevTer < jnc_InvertElev Then
                                    Dim jnc_num As Single
                                    jnc_num = jnc_elevTer
                                    jnc_elevTer = jnc_InvertElev
                                    jnc_InvertElev = jnc_num
                                ElseIf jnc_elevTer = jnc_InvertElev Then
                                    jnc_InvertElev -= 1
                                End If

                                inp_sb.AppendLine(String.Format("{0,-40}{1,-10:#0.00}{2,-10:#0.00}{3,-10:#0.00}{4,-10:#0.00}{5,-10:#0.00000}",
                                                            ift.sellaTiaID,
                                                            jnc_InvertElev,
                                                            jnc_elevTer - jnc_InvertElev,
                                                            jnc_depth,
                                                            jnc_InitDepth,
                                                            jnc_SurchDepth
                                           ))

                            End If  'Povolen
                        Next    'cyklus
                    End If  'Prvky exist
                End If  'Prvky exist
            End If  'Tabulky existuje
        End If  'Prvky exist
    End Sub

    Private Sub WriteSection_OUTFALLS(ByRef inp_sb As Text.StringBuilder,
                                       ByVal sTableUzel As IFeatureTable,
                                       Optional ByVal boolSelectionOnly As Boolean = False)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " OUTFALLS")

        'Začátek psaní a definice do shapefilu
        inp_sb.AppendLine("[OUTFALLS]")
        inp_sb.AppendLine(String.Format(";;{0,-38}{1,-10}{2}",
                                    "OutletName",
                                    "Elevation",
                                    "Type"))
        'Je definována tabulka povodi v jaké podobě
        If Not sTableUzel Is Nothing Then
            'a jestli jsou v ni povodi
            If Not sTableUzel.Features Is Nothing Then

                'select features
                Dim where_cl As String = "ENABLED=True and SUB_TYPE>299"

                ' Covers k_uzel nodes with SUB_TYPE 300 and above, the range that JUNCTIONS
                ' and STORAGE leave out.
                If boolSelectionOnly Then
                    where_cl = "ENABLED=True and SELECTED=True and SUB_TYPE>299"
                End If
                'Vybrani prvku podle definice
                Dim al_Features As List(Of IFeature) = sTableUzel.SelectFeatures(where_cl)
                'Pokud existuji vybrane prvky
                If Not al_Features Is Nothing Then
                    If al_Features.Count > 0 Then

                        Dim jnc_InvertElev As Single = 0
                        'Pocet vytvaranych radku v dxfu
                        Dim intNumber As Integer = al_Features.Count - 1
                        'Hlidani procent cisla uz zapsanych
                        Dim intActualPercent As Integer = 0
                        'Zapisovany prvek
                        Dim ift As IFeature = Nothing
                        'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
                        For i As Integer = 0 To intNumber
                            'Hlaseni o pokroku
                            If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                                intActualPercent = CInt((100 * i) / (intNumber + 1))
                                unEdService.ProgressValue(intActualPercent)
                            End If

                            'Zapisovany prvek
                            ift = al_Features(i)
                            'Kontrola zda existuje a zda je prvek povolen
                            If Not ift Is Nothing Then
                                If ift.Enabled Then 'povolen

                                    If Not ift.DataRow.Item("dno") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        jnc_InvertElev = CSng(ift.DataRow.Item("dno"))
                                    Else
                                        jnc_InvertElev = 0
                                    End If

                                    ' Every outfall is written as FREE and not gated, using its
                                    ' invert as the elevation. An empty dno gives 0.
                                    inp_sb.AppendLine(String.Format("{0,-40}{1,-10:#0.00}FREE      NO",
                                                            ift.sellaTiaID,
                                                            jnc_InvertElev
                                           ))

                                End If  'Povolen
                            End If  'Existence prvku
                        Next    'cyklus
                    End If  'Prvky exist
                End If  'Prvky exist
            End If  'Tabulky existuje
        End If  'Prvky exist
        inp_sb.AppendLine("")

    End Sub

    ''' <summary>
    ''' Covers k_uzel nodes with SUB_TYPE 200 to 299, the range between the JUNCTIONS and
    ''' OUTFALLS filters.
    ''' </summary>
    Private Sub WriteSection_STORAGE(ByRef inp_sb As Text.StringBuilder,
                                       ByVal sTableUzel As IFeatureTable,
                                       Optional ByVal boolSelectionOnly As Boolean = False)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " STORAGE")

        'Začátek psaní a definice do shapefilu
        inp_sb.AppendLine("[STORAGE]")
        inp_sb.AppendLine(String.Format(";;{0,-38}{1,-10}{2,-10}{3,-10}{4,-15}{5}",
                                    "StorageName",
                                    "Invert",
                                    "Depth",
                                    "InitDepth",
                                    "DataType",
                                     "Parameters"))
        'Je definována tabulka povodi v jaké podobě
        If Not sTableUzel Is Nothing Then
            'a jestli jsou v ni povodi
            If Not sTableUzel.Features Is Nothing Then

                'select features
                Dim where_cl As String = "ENABLED=True and SUB_TYPE>199 and SUB_TYPE<300"

                If boolSelectionOnly Then
                    where_cl = "ENABLED=True and SELECTED=True and SUB_TYPE>199 and SUB_TYPE<300"
                End If
                'Vybrani prvku podle definice
                Dim al_Features As List(Of IFeature) = sTableUzel.SelectFeatures(where_cl)
                'Pokud existuji vybrane prvky
                If Not al_Features Is Nothing Then
                    If al_Features.Count > 0 Then

                        Dim jnc_InvertElev As Single = 0
                        Dim jnc_elevTer As Single = 0
                        Dim jnc_InitDepth As Single = 0.0
                        'Pocet vytvaranych radku v dxfu
                        Dim intNumber As Integer = al_Features.Count - 1
                        'Hlidani procent cisla uz zapsanych
                        Dim intActualPercent As Integer = 0
                        'Zapisovany prvek
                        Dim ift As IFeature = Nothing
                        'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
                        For i As Integer = 0 To intNumber
                            'Hlaseni o pokroku
                            If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                                intActualPercent = CInt((100 * i) / (intNumber + 1))
                                unEdService.ProgressValue(intActualPercent)
                            End If

                            'Zapisovany prvek
                            ift = al_Features(i)
                            'Kontrola zda existuje a zda je prvek povolen
                            If Not ift Is Nothing Then
                                If ift.Enabled Then 'povolen

                                    If Not ift.DataRow.Item("dno") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        jnc_InvertElev = CSng(ift.DataRow.Item("dno"))
                                    Else
                                        jnc_InvertElev = 0
                                    End If

                                    If Not ift.DataRow.Item("teren") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        jnc_elevTer = CSng(ift.DataRow.Item("teren"))
                                    Else
                                        jnc_elevTer = 0
                                    End If

                                    ' Uses the same ordering rule as JUNCTIONS. Swapped dno
                                    ' and teren values are put back in order, and equal values
                                    ' lower the invert by 1 so the depth becomes 1.
                                    If jnc_elevTer < jnc_InvertElev Then
                                        Dim jnc_num As Single
                                        jnc_num = jnc_elevTer
                                        jnc_elevTer = jnc_InvertElev
                                        jnc_InvertElev = jnc_num
                                    ElseIf jnc_elevTer = jnc_InvertElev Then
                                        jnc_InvertElev -= 1
                                    End If

                                    ' The TABULAR storage curve is named after the node's own
                                    ' unEdID, and the initial depth is always 0. [CURVES]
                                    ' writes STORAGE curves from c_data rows with typ 1 under
                                    ' their nazev.
                                    inp_sb.AppendLine(String.Format("{0,-40}{1,-10:#0.00}{2,-10:#0.00}{3,-10:#0.00}{4,-15}{5}",
                                                            ift.sellaTiaID,
                                                            jnc_InvertElev,
                                                            jnc_elevTer - jnc_InvertElev,
                                                            jnc_InitDepth,
                                                            "TABULAR",
                                                            ift.sellaTiaID
                                           ))

                                End If  'Povolen
                            End If  'Existence prvku
                        Next    'cyklus
                    End If  'Prvky exist
                End If  'Prvky exist
            End If  'Tabulky existuje
        End If  'Prvky exist
        inp_sb.AppendLine("")

    End Sub

    ''' <summary>
    ''' Writes rows only. The caller writes the [CONDUITS] header because this runs once for
    ''' k_usek and once for r_reach into the same section.
    ''' </summary>
    Private Sub WriteSection_CONDUITS(ByRef inp_sb As Text.StringBuilder,
                                       ByVal sTableUsek As IFeatureTable,
                                       Optional ByVal boolSelectionOnly As Boolean = False)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " CONDUITS")

        'Je definována tabulka povodi v jaké podobě
        If Not sTableUsek Is Nothing Then
            'a jestli jsou v ni povodi
            If Not sTableUsek.Features Is Nothing Then

                'select features
                Dim where_cl As String = "ENABLED=True"

                If boolSelectionOnly Then
                    where_cl = "ENABLED=True and SELECTED=True"
                End If
                'Vybrani prvku podle definice
                Dim al_Features As List(Of IFeature) = sTableUsek.SelectFeatures(where_cl)
                'Pokud existuji vybrane prvky
                If Not al_Features Is Nothing Then
                    If al_Features.Count > 0 Then

                        Dim cnd_FromNode As String = String.Empty
                        Dim cnd_ToNode As String = String.Empty
                        Dim cnd_Length As Single = 0
                        Dim cnd_Manning As Single = 0
                        Dim cnd_InOffset As Single = 0
                        Dim cnd_OutOffset As Single = 0
                        Dim cnd_NodeInvert As Single = 0
                        ' A river reach (r_reach) keeps its length in the column length and has
                        ' no material, inlet or outlet level columns.
                        Dim col_Length As String = If(sTableUsek.Name.Equals("r_reach"), "length", "delka")
                        'Pocet vytvaranych radku v dxfu
                        Dim intNumber As Integer = al_Features.Count - 1
                        'Hlidani procent cisla uz zapsanych
                        Dim intActualPercent As Integer = 0
                        'Zapisovany prvek
                        Dim ift As IFeature = Nothing
                        'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
                        For i As Integer = 0 To intNumber
                            'Hlaseni o pokroku
                            If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                                intActualPercent = CInt((100 * i) / (intNumber + 1))
                                unEdService.ProgressValue(intActualPercent)
                            End If

                            'Zapisovany prvek
                            ift = al_Features(i)
                            'Kontrola zda existuje a zda je prvek povolen

                            If Not ift Is Nothing Then
                                If ift.Enabled Then 'povolen
                                    ' The from and to node names are reset for every conduit.
                                    ' A link without a valid connection therefore gets an
                                    ' empty name instead of the previous conduit's node.
                                    cnd_FromNode = String.Empty
                                    If Not ift.FromConnection Is Nothing AndAlso
                                        ift.FromConnection.IsValid Then
                                        cnd_FromNode = ift.FromConnection.FeatureID
                                    End If
                                    cnd_ToNode = String.Empty
                                    If Not ift.ToConnection Is Nothing AndAlso
                                       ift.ToConnection.IsValid Then
                                        cnd_ToNode = ift.ToConnection.FeatureID
                                    End If
                                    If Not ift.DataRow.Item(col_Length) Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        cnd_Length = CSng(ift.DataRow.Item(col_Length))
                                    Else
                                        cnd_Length = 0
                                    End If
                                    ' The coefficient 0.014 is used when the conduit has no
                                    ' material, or when its material name does not match
                                    ' exactly one row of c_material.
                                    cnd_Manning = 0.014
                                    If ift.DataRow.Table.Columns.Contains("c_material") AndAlso Not ift.DataRow.Item("c_material") Is System.DBNull.Value Then
                                        ' Single quotes in the material name are doubled, so
                                        ' that a name such as A'B stays one literal inside the
                                        ' DataTable.Select filter.
                                        Dim editor_materials As System.Data.DataRow() = unEdService.Table("c_material").DataTable.Select(
                                        String.Format("nazev='{0}'", ift.DataRow.Item("c_material").ToString.Replace("'", "''")))
                                        ' Zero matching rows and duplicate material names both
                                        ' keep the default coefficient.
                                        If Not editor_materials Is Nothing AndAlso editor_materials.Count = 1 Then
                                            cnd_Manning = CSng(editor_materials(0).Item("n"))
                                        End If
                                    End If

                                    If ift.DataRow.Table.Columns.Contains("vtok") AndAlso Not ift.DataRow.Item("vtok") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        cnd_InOffset = CSng(ift.DataRow.Item("vtok"))

                                        ' With LINK_OFFSETS set to DEPTH, the inlet level is
                                        ' turned into a height above the upstream node invert.
                                        ' Example: vtok 251.35 with node dno 250.80 gives
                                        ' 0.55. A level below the invert becomes NaN and is
                                        ' written as 0.00. If the node invert is unknown (NaN),
                                        ' the value is kept unchanged.
                                        If LinkOffset_Depth Then
                                            cnd_NodeInvert = GetLinkValue_NodeInvertByConnection(ift.FromConnection)
                                            If Not Single.IsNaN(cnd_NodeInvert) Then
                                                If cnd_InOffset < cnd_NodeInvert Then
                                                    cnd_InOffset = Single.NaN
                                                Else
                                                    cnd_InOffset -= cnd_NodeInvert
                                                End If
                                            End If
                                        End If
                                    Else
                                        ' An empty or missing vtok is written the same way.
                                        cnd_InOffset = Single.NaN
                                    End If

                                    If ift.DataRow.Table.Columns.Contains("vytok") AndAlso Not ift.DataRow.Item("vytok") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        cnd_OutOffset = CSng(ift.DataRow.Item("vytok"))

                                        ' The outlet level is measured from the downstream
                                        ' node invert in the same way. Example: vytok 250.90
                                        ' with dno 250.40 gives 0.50, and a level below the
                                        ' invert is written as 0.00.
                                        cnd_NodeInvert = GetLinkValue_NodeInvertByConnection(ift.ToConnection)
                                        If Not Single.IsNaN(cnd_NodeInvert) Then
                                            If cnd_OutOffset < cnd_NodeInvert Then
                                                cnd_OutOffset = Single.NaN
                                            Else
                                                cnd_OutOffset -= cnd_NodeInvert
                                            End If
                                        End If
                                    Else
                                        cnd_OutOffset = Single.NaN
                                    End If

                                    ' The offsets are formatted as text beforehand because NaN
                                    ' has to appear as 0.00 under DEPTH and as * under
                                    ' ELEVATION, the only option in which SWMM reads *. IIf
                                    ' evaluates both of its branches, so String.Format also runs
                                    ' for NaN values; that unused result is simply discarded.
                                    inp_sb.AppendLine(String.Format("{0,-40}{1,-40}{2,-40}{3,-10:#0.00}{4,-10:#0.0000}{5,-10}{6,-10}",
                                                    ift.sellaTiaID,
                                                    cnd_FromNode,
                                                    cnd_ToNode,
                                                    cnd_Length,
                                                    cnd_Manning,
                                                    IIf(Single.IsNaN(cnd_InOffset), IIf(LinkOffset_Depth, "0.00", "*"), String.Format("{0:#0.00}", cnd_InOffset)),
                                                    IIf(Single.IsNaN(cnd_OutOffset), IIf(LinkOffset_Depth, "0.00", "*"), String.Format("{0:#0.00}", cnd_OutOffset))
                                           ))

                                End If  'Povolen
                            End If  'Existence prvku
                        Next    'cyklus
                    End If  'Prvky exist
                End If  'Prvky exist
            End If  'Tabulky existuje
        End If  'Prvky exist
    End Sub

    ''' <summary>
    ''' Pumps take their curve name from c_qh_nazev. The [CURVES] section writes a c_data curve
    ''' as PUMP3 whenever an enabled pump names it there.
    ''' </summary>
    Private Sub WriteSection_PUMPS(ByRef inp_sb As Text.StringBuilder,
                                   ByVal sTableCS As IFeatureTable,
                                   Optional ByVal boolSelectionOnly As Boolean = False)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " PUMPS")

        'Začátek psaní a definice do shapefilu
        inp_sb.AppendLine("[PUMPS]")
        inp_sb.AppendLine(String.Format(";;{0,-38}{1,-40}{2,-40}{3,-40}{4,-10}{5,-10}{6,-10}",
                                    "PumpName",
                                    "FromNode",
                                    "ToNode",
                                    "PumpCurve",
                                    "Status",
                                    "StartDepth",
                                    "StopDepth"))

        'Je definována tabulka povodi v jaké podobě
        If Not sTableCS Is Nothing Then
            'a jestli jsou v ni povodi
            If Not sTableCS.Features Is Nothing Then

                'select features
                Dim where_cl As String = "ENABLED=True"

                If boolSelectionOnly Then
                    where_cl = "ENABLED=True and SELECTED=True"
                End If
                'Vybrani prvku podle definice
                Dim al_Features As List(Of IFeature) = sTableCS.SelectFeatures(where_cl)
                'Pokud existuji vybrane prvky
                If Not al_Features Is Nothing Then
                    If al_Features.Count > 0 Then

                        Dim pmp_FromNode As String = String.Empty
                        Dim pmp_ToNode As String = String.Empty
                        Dim pmp_curve As String = String.Empty
                        Dim pmp_runOn As Single = 0
                        Dim pmp_runOff As Single = 0
                        Dim pmp_nodeInv As Single = 0

                        'Pocet vytvaranych radku v dxfu
                        Dim intNumber As Integer = al_Features.Count - 1
                        'Hlidani procent cisla uz zapsanych
                        Dim intActualPercent As Integer = 0
                        'Zapisovany prvek
                        Dim ift As IFeature = Nothing
                        'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
                        For i As Integer = 0 To intNumber
                            'Hlaseni o pokroku
                            If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                                intActualPercent = CInt((100 * i) / (intNumber + 1))
                                unEdService.ProgressValue(intActualPercent)
                            End If

                            'Zapisovany prvek
                            ift = al_Features(i)
                            'Kontrola zda existuje a zda je prvek povolen
                            If Not ift Is Nothing Then
                                If ift.Enabled Then 'povolen
                                    pmp_FromNode = String.Empty
                                    If Not ift.FromConnection Is Nothing AndAlso
                                          ift.FromConnection.IsValid Then
                                        pmp_FromNode = ift.FromConnection.FeatureID
                                    End If
                                    pmp_ToNode = String.Empty
                                    If Not ift.ToConnection Is Nothing AndAlso
                                       ift.ToConnection.IsValid Then
                                        pmp_ToNode = ift.ToConnection.FeatureID
                                    End If
                                    If Not ift.DataRow.Item("c_qh_nazev") Is System.DBNull.Value Then
                                        pmp_curve = ift.DataRow.Item("c_qh_nazev").ToString
                                    Else
                                        ' The placeholder * stands for a pump without a curve.
                                        pmp_curve = "*"
                                    End If

                                    ' Pump start and stop levels are turned into depths above
                                    ' the inlet node invert. Example: zap_hladina 252.40 with
                                    ' dno 250.00 gives a start depth of 2.40. When the invert
                                    ' is unknown, the absolute level is written.
                                    pmp_nodeInv = GetLinkValue_NodeInvertByConnection(ift.FromConnection)

                                    If Not ift.DataRow.Item("zap_hladina") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        pmp_runOn = CSng(ift.DataRow.Item("zap_hladina"))

                                        If Not Single.IsNaN(pmp_nodeInv) Then
                                            pmp_runOn -= pmp_nodeInv
                                        End If
                                    Else
                                        pmp_runOn = 0
                                    End If

                                    If Not ift.DataRow.Item("vyp_hladina") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        pmp_runOff = CSng(ift.DataRow.Item("vyp_hladina"))

                                        If Not Single.IsNaN(pmp_nodeInv) Then
                                            pmp_runOff -= pmp_nodeInv
                                        End If
                                    Else
                                        pmp_runOff = 0
                                    End If

                                    ' Every pump is written with an initial status of ON.
                                    inp_sb.AppendLine(String.Format("{0,-40}{1,-40}{2,-40}{3,-40}{4,-10}{5,-10:#0.00}{6,-10:#0.00}",
                                                    ift.sellaTiaID,
                                                    pmp_FromNode,
                                                    pmp_ToNode,
                                                    pmp_curve,
                                                    "ON",
                                                    pmp_runOn,
                                                    pmp_runOff
                                           ))

                                End If  'Povolen
                            End If  'Existence prvku
                        Next    'cyklus
                    End If  'Prvky exist
                End If  'Prvky exist
            End If  'Tabulky existuje
        End If  'Prvky exist
        inp_sb.AppendLine("")
    End Sub

    ''' <summary>
    ''' Each orifice row ends with no flap gate (NO) and 0 in the TimeToOpen column.
    ''' </summary>
    Private Sub WriteSection_ORIFICES(ByRef inp_sb As Text.StringBuilder,
                                   ByVal sTableOtvor As IFeatureTable,
                                   Optional ByVal boolSelectionOnly As Boolean = False)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " ORIFICES")

        'Začátek psaní a definice do shapefilu
        inp_sb.AppendLine("[ORIFICES]")
        inp_sb.AppendLine(String.Format(";;{0,-38}{1,-40}{2,-40}{3,-20}{4,-10}{5,-10}{6,-10}{7}",  'Title
                             "OrificeName",
                             "FromNode",
                             "ToNode",
                             "Orientation",
                             "Offset",
                             "QCoeff",
                             "Flap",
                             "TimeToOpen"))
        'Je definována tabulka povodi v jaké podobě
        If Not sTableOtvor Is Nothing Then
            'a jestli jsou v ni povodi
            If Not sTableOtvor.Features Is Nothing Then

                'select features
                Dim where_cl As String = "ENABLED=True"

                If boolSelectionOnly Then
                    where_cl = "ENABLED=True and SELECTED=True"
                End If
                'Vybrani prvku podle definice
                Dim al_Features As List(Of IFeature) = sTableOtvor.SelectFeatures(where_cl)
                'Pokud existuji vybrane prvky
                If Not al_Features Is Nothing Then
                    If al_Features.Count > 0 Then

                        Dim ori_FromNode As String = String.Empty
                        Dim ori_ToNode As String = String.Empty
                        Dim ori_type As String = String.Empty
                        Dim arr_level As Single = 0
                        Dim ori_coefQ As Single = 0
                        Dim ori_nodeInv As Single = 0
                        'Pocet vytvaranych radku v dxfu
                        Dim intNumber As Integer = al_Features.Count - 1
                        'Hlidani procent cisla uz zapsanych
                        Dim intActualPercent As Integer = 0
                        'Zapisovany prvek
                        Dim ift As IFeature = Nothing
                        'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
                        For i As Integer = 0 To intNumber
                            'Hlaseni o pokroku
                            If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                                intActualPercent = CInt((100 * i) / (intNumber + 1))
                                unEdService.ProgressValue(intActualPercent)
                            End If

                            'Zapisovany prvek
                            ift = al_Features(i)
                            'Kontrola zda existuje a zda je prvek povolen
                            If Not ift Is Nothing Then
                                If ift.Enabled Then 'povolen
                                    ori_FromNode = String.Empty
                                    If Not ift.FromConnection Is Nothing AndAlso
                                          ift.FromConnection.IsValid Then
                                        ori_FromNode = ift.FromConnection.FeatureID
                                    End If
                                    ori_ToNode = String.Empty
                                    If Not ift.ToConnection Is Nothing AndAlso
                                       ift.ToConnection.IsValid Then
                                        ori_ToNode = ift.ToConnection.FeatureID
                                    End If

                                    ' SubType 1 is written as a side orifice and SubType 2 as
                                    ' a bottom orifice.
                                    If ift.SubType = 1 Then
                                        ori_type = "SIDE"
                                    ElseIf ift.SubType = 2 Then
                                        ori_type = "BOTTOM"
                                    End If

                                    If Not ift.DataRow.Item("uroven_hrany") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        arr_level = CSng(ift.DataRow.Item("uroven_hrany"))

                                        ' Uses the same rule as the conduit inlet offset. The
                                        ' edge level becomes a height above the upstream node
                                        ' invert, and an empty value or one below the invert
                                        ' is written as 0.00.
                                        If LinkOffset_Depth Then
                                            ori_nodeInv = GetLinkValue_NodeInvertByConnection(ift.FromConnection)
                                            If Not Single.IsNaN(ori_nodeInv) Then
                                                If arr_level < ori_nodeInv Then
                                                    arr_level = Single.NaN
                                                Else
                                                    arr_level -= ori_nodeInv
                                                End If
                                            End If
                                        End If
                                    Else
                                        arr_level = Single.NaN
                                    End If

                                    If Not ift.DataRow.Item("vypocet_hodnota") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        ori_coefQ = CSng(ift.DataRow.Item("vypocet_hodnota"))
                                    Else
                                        ' The discharge coefficient 0.65 is used when
                                        ' vypocet_hodnota is empty.
                                        ori_coefQ = 0.65
                                    End If

                                    inp_sb.AppendLine(String.Format("{0,-40}{1,-40}{2,-40}{3,-20}{4,-10}{5,-10:#0.000}{6,-10}{7}",
                                                    ift.sellaTiaID,
                                                    ori_FromNode,
                                                    ori_ToNode,
                                                    ori_type,
                                                    IIf(Single.IsNaN(arr_level), IIf(LinkOffset_Depth, "0.00", "*"), String.Format("{0:#0.00}", arr_level)),
                                                    ori_coefQ,
                                                    "NO",
                                                    0
                                           ))

                                End If  'Povolen
                            End If  'Existence prvku
                        Next    'cyklus
                    End If  'Prvky exist
                End If  'Prvky exist
            End If  'Tabulky existuje
        End If 'Prvky exist
        inp_sb.AppendLine("")

    End Sub

    Private Sub WriteSection_WEIRS(ByRef inp_sb As Text.StringBuilder,
                                   ByVal sTableOK As IFeatureTable,
                                   Optional ByVal boolSelectionOnly As Boolean = False)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " WEIRS")

        'Začátek psaní a definice do shapefilu
        inp_sb.AppendLine("[WEIRS]")
        inp_sb.AppendLine(String.Format(";;{0,-38}{1,-40}{2,-40}{3,-20}{4,-10}{5,-10}{6,-10}{7,-10}{8,-10}{9}",  'Title
                             "WeirName",
                             "FromNode",
                             "ToNode",
                             "WeirType",
                             "CrestH",
                             "QCoeff",
                             "Flap",
                             "NoEC",
                             "QCoeff2",
                             "Surcharge"))
        'Je definována tabulka povodi v jaké podobě
        If Not sTableOK Is Nothing Then
            'a jestli jsou v ni povodi
            If Not sTableOK.Features Is Nothing Then

                'select features
                Dim where_cl As String = "ENABLED=True"

                If boolSelectionOnly Then
                    where_cl = "ENABLED=True and SELECTED=True"
                End If
                'Vybrani prvku podle definice
                Dim al_Features As List(Of IFeature) = sTableOK.SelectFeatures(where_cl)

                'Pokud existuji vybrane prvky
                If Not al_Features Is Nothing Then
                    If al_Features.Count > 0 Then

                        Dim wei_FromNode As String = String.Empty
                        Dim wei_ToNode As String = String.Empty
                        Dim wei_type As String = String.Empty
                        Dim wei_CrestH As Single = 0
                        Dim wei_coefQ As Single = 0
                        Dim wei_nodeInv As Single = 0
                        'Pocet vytvaranych radku v dxfu
                        Dim intNumber As Integer = al_Features.Count - 1
                        'Hlidani procent cisla uz zapsanych
                        Dim intActualPercent As Integer = 0
                        'Zapisovany prvek
                        Dim ift As IFeature = Nothing
                        'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
                        For i As Integer = 0 To intNumber
                            'Hlaseni o pokroku
                            If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                                intActualPercent = CInt((100 * i) / (intNumber + 1))
                                unEdService.ProgressValue(intActualPercent)
                            End If

                            'Zapisovany prvek
                            ift = al_Features(i)
                            'Kontrola zda existuje a zda je prvek povolen
                            If Not ift Is Nothing Then
                                If ift.Enabled Then 'povolen
                                    wei_FromNode = String.Empty
                                    If Not ift.FromConnection Is Nothing AndAlso
                                          ift.FromConnection.IsValid Then
                                        wei_FromNode = ift.FromConnection.FeatureID
                                    End If
                                    wei_ToNode = String.Empty
                                    If Not ift.ToConnection Is Nothing AndAlso
                                       ift.ToConnection.IsValid Then
                                        wei_ToNode = ift.ToConnection.FeatureID
                                    End If
                                    ' SubType 1 is written as SIDEFLOW and every other as
                                    ' TRANSVERSE, as the MIKE URBAN exports take every other
                                    ' as a transverse weir.
                                    If ift.SubType = 1 Then
                                        wei_type = "SIDEFLOW"
                                    Else
                                        wei_type = "TRANSVERSE"
                                    End If

                                    If Not ift.DataRow.Item("uroven_hrany") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        wei_CrestH = CSng(ift.DataRow.Item("uroven_hrany"))

                                        ' The crest height follows the orifice rule:
                                        ' uroven_hrany minus the upstream node invert, or 0.00
                                        ' when it is empty or below the invert. Example:
                                        ' 251.20 over an invert of 250.00 gives 1.20.
                                        If LinkOffset_Depth Then
                                            wei_nodeInv = GetLinkValue_NodeInvertByConnection(ift.FromConnection)

                                            If Not Single.IsNaN(wei_nodeInv) Then
                                                If wei_CrestH < wei_nodeInv Then
                                                    wei_CrestH = Single.NaN
                                                Else
                                                    wei_CrestH -= wei_nodeInv
                                                End If
                                            End If
                                        End If
                                    Else
                                        wei_CrestH = Single.NaN
                                    End If

                                    If Not ift.DataRow.Item("vypocet_hodnota") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        wei_coefQ = CSng(ift.DataRow.Item("vypocet_hodnota"))
                                    Else
                                        ' The coefficient 1.84 is used when vypocet_hodnota is
                                        ' empty.
                                        wei_coefQ = 1.84
                                    End If

                                    ' The last four columns are fixed: NO for Flap, 0 for
                                    ' NoEC, 0 for QCoeff2 and YES for Surcharge.
                                    inp_sb.AppendLine(String.Format("{0,-40}{1,-40}{2,-40}{3,-20}{4,-10}{5,-10:#0.000}{6,-10}{7,-10}{8,-10}{9}",
                                                    ift.sellaTiaID,
                                                    wei_FromNode,
                                                    wei_ToNode,
                                                    wei_type,
                                                    IIf(Single.IsNaN(wei_CrestH), IIf(LinkOffset_Depth, "0.00", "*"), String.Format("{0:#0.00}", wei_CrestH)),
                                                    wei_coefQ,
                                                    "NO",
                                                    0,
                                                    0,
                                                    "YES"
                                           ))

                                End If  'Povolen
                            End If  'Existence prvku
                        Next    'cyklus
                    End If  'Prvky exist
                End If  'Prvky exist
            End If  'Tabulky existuje
        End If 'Prvky exist
        inp_sb.AppendLine("")
    End Sub

    ''' <summary>
    ''' Writes one cross-section row per link in the given table, with shape rules chosen by the
    ''' table name: r_reach; k_usek and k_otvor; or k_preliv. It writes rows only, and the
    ''' caller writes the section header.
    ''' </summary>
    Private Sub WriteSection_XSECTIONS(ByRef inp_sb As Text.StringBuilder,
                                       ByVal sTableLine As IFeatureTable,
                                       Optional ByVal boolSelectionOnly As Boolean = False)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " XSECTIONS")

        'Je definována tabulka povodi v jaké podobě
        If Not sTableLine Is Nothing Then
            'a jestli jsou v ni povodi
            If Not sTableLine.Features Is Nothing Then

                'select features
                Dim where_cl As String = "ENABLED=True"

                If boolSelectionOnly Then
                    where_cl = "ENABLED=True and SELECTED=True"
                End If
                'Vybrani prvku podle definice
                Dim al_Features As List(Of IFeature) = sTableLine.SelectFeatures(where_cl)
                'Pokud existuji vybrane prvky
                If Not al_Features Is Nothing Then
                    If al_Features.Count > 0 Then

                        ' The table name decides which branch runs. A link from a table with
                        ' any other name gets no row.
                        Dim prf_table As String = sTableLine.Name
                        Dim prf_shape As String = String.Empty
                        Dim prf_geom1 As Single = 0
                        Dim prf_geom2 As Single = 0
                        Dim prf_geom3 As Single = 0
                        Dim prf_geom4 As Single = 0
                        Dim prf_type As Integer = 0
                        'Pocet vytvaranych radku v dxfu
                        Dim intNumber As Integer = al_Features.Count - 1
                        'Hlidani procent cisla uz zapsanych
                        Dim intActualPercent As Integer = 0
                        'Zapisovany prvek
                        Dim ift As IFeature = Nothing
                        'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
                        For i As Integer = 0 To intNumber
                            'Hlaseni o pokroku
                            If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                                intActualPercent = CInt((100 * i) / (intNumber + 1))
                                unEdService.ProgressValue(intActualPercent)
                            End If

                            'Zapisovany prvek
                            ift = al_Features(i)
                            'Kontrola zda existuje a zda je prvek povolen
                            If Not ift Is Nothing Then
                                If ift.Enabled Then 'povolen

                                    ' A reach takes the cross-section name of its upstream
                                    ' node, or of its downstream node when the upstream one
                                    ' has none. It is written as IRREGULAR with that transect
                                    ' name.
                                    If prf_table.Equals("r_reach") Then
                                        prf_shape = GetReachValue_CrossSectionByConnection(ift.FromConnection)
                                        If prf_shape.Length < 1 Then
                                            prf_shape = GetReachValue_CrossSectionByConnection(ift.ToConnection)
                                        End If

                                        inp_sb.AppendLine(String.Format("{0,-40}{1,-20}{2,-40}{3,-10}{4,-10}{5,-10}{6}",
                                                                        ift.sellaTiaID,
                                                                        "IRREGULAR",
                                                                        prf_shape,
                                                                        0, 0, 0, 1
                                               ))
                                        Continue For
                                    Else
                                        If Not ift.DataRow.Item("vyska") Is System.DBNull.Value Then
                                            'Jestli mame vyplnené pole
                                            prf_geom1 = CSng(ift.DataRow.Item("vyska"))
                                        Else
                                            prf_geom1 = 0
                                        End If
                                        ' Geom2 to Geom4 are reset for each link, so a width
                                        ' from an earlier ARCH or RECT_CLOSED row does not
                                        ' carry over.
                                        prf_geom2 = 0
                                        prf_geom3 = 0
                                        prf_geom4 = 0

                                        If Not ift.DataRow.Item("c_profil_typ") Is System.DBNull.Value Then
                                            prf_type = CInt(ift.DataRow.Item("c_profil_typ"))
                                        Else
                                            ' An empty c_profil_typ becomes -1. That falls to
                                            ' CIRCULAR for conduits and orifices.
                                            prf_type = -1
                                        End If

                                        If prf_table.Equals("k_usek") OrElse prf_table.Equals("k_otvor") Then
                                            ' Type 0 is a custom shape. The row holds the full
                                            ' height followed by the name of a SHAPE curve, and
                                            ' a missing c_profil_nazev is written as -. [CURVES]
                                            ' names its SHAPE curves after the nazev of the
                                            ' c_profil_nazev rows.
                                            If prf_type = 0 Then
                                                'UZIVATELSKY - CUSTOM
                                                prf_shape = "CUSTOM"
                                                If Not ift.DataRow.Item("c_profil_nazev") Is System.DBNull.Value Then
                                                    prf_shape = ift.DataRow.Item("c_profil_nazev").ToString
                                                Else
                                                    prf_shape = "-"
                                                End If

                                                inp_sb.AppendLine(String.Format("{0,-40}{1,-20}{2,-10:#0.000}{3}",
                                                                ift.sellaTiaID,
                                                                "CUSTOM",
                                                                prf_geom1,
                                                                prf_shape
                                               ))

                                                Continue For
                                            Else
                                                ' Only ARCH and RECT_CLOSED take a width, read from
                                                ' sirka, as Geom2. An unknown type is written as
                                                ' CIRCULAR.
                                                Select Case prf_type
                                                    Case 1
                                                        'Kruh - Circular
                                                        prf_shape = "CIRCULAR"
                                                    Case 2
                                                        'Vejcovy - Egg
                                                        prf_shape = "EGG"
                                                    Case 3
                                                        'Klenbovy - Arch
                                                        prf_shape = "ARCH"

                                                        If Not ift.DataRow.Item("sirka") Is System.DBNull.Value Then
                                                            'Jestli mame vyplnené pole
                                                            prf_geom2 = CSng(ift.DataRow.Item("sirka"))
                                                        Else
                                                            prf_geom2 = 0
                                                        End If
                                                    Case 4
                                                        'Lichobezniky - Rect_Closed
                                                        prf_shape = "RECT_CLOSED"

                                                        If Not ift.DataRow.Item("sirka") Is System.DBNull.Value Then
                                                            'Jestli mame vyplnené pole
                                                            prf_geom2 = CSng(ift.DataRow.Item("sirka"))
                                                        Else
                                                            prf_geom2 = 0
                                                        End If
                                                    Case Else
                                                        prf_shape = "CIRCULAR"
                                                End Select

                                                inp_sb.AppendLine(String.Format("{0,-40}{1,-20}{2,-10:#0.000}{3,-10:#0.000}{4,-10:#0.000}{5,-10:#0.000}",
                                                                ift.sellaTiaID,
                                                                prf_shape,
                                                                prf_geom1,
                                                                prf_geom2,
                                                                prf_geom3,
                                                                prf_geom4
                                               ))

                                                Continue For
                                            End If
                                        ElseIf prf_table.Equals("k_preliv") Then
                                            ' [WEIRS] writes each weir as SIDEFLOW or TRANSVERSE, which SWMM
                                            ' takes only as RECT_OPEN: vyska is the height of the opening,
                                            ' sirka the length of the crest.
                                            prf_shape = "RECT_OPEN"
                                            If Not ift.DataRow.Item("sirka") Is System.DBNull.Value Then
                                                'Jestli mame vyplnené pole
                                                prf_geom2 = CSng(ift.DataRow.Item("sirka"))
                                            End If

                                            inp_sb.AppendLine(String.Format("{0,-40}{1,-20}{2,-10:#0.000}{3,-10:#0.000}{4,-10:#0.000}{5,-10:#0.000}",
                                                            ift.sellaTiaID,
                                                            prf_shape,
                                                            prf_geom1,
                                                            prf_geom2,
                                                            prf_geom3,
                                                            prf_geom4
                                           ))
                                        End If
                                    End If

                                End If  'Povolen
                            End If  'Existence prvku
                        Next    'cyklus
                    End If  'Prvky exist
                End If  'Prvky exist
            End If  'Tabulky existuje
        End If  'Prvky exist
    End Sub

    ''' <summary>
    ''' Writes one transect per enabled reach. Each transect has an NC line with roughness
    ''' values, an X1 line with the name, point count and bank stations, and GR lines with
    ''' elevation-station pairs. When the name matches no feature in r_cross_section, a fixed
    ''' six-point section with banks at stations 10 and 30 is written under that name.
    ''' </summary>
    Private Sub WriteSection_TRANSECTS(ByRef inp_sb As Text.StringBuilder,
                                       ByVal sTableReach As IFeatureTable,
                                       Optional ByVal boolSelectionOnly As Boolean = False)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " TRANSECTS")

        inp_sb.AppendLine("[TRANSECTS]")

        'Je definována tabulka povodi v jaké podobě
        If Not sTableReach Is Nothing Then
            'a jestli jsou v ni povodi
            If Not sTableReach.Features Is Nothing Then

                'select features
                Dim where_cl As String = "ENABLED=True"

                If boolSelectionOnly Then
                    where_cl = "ENABLED=True and SELECTED=True"
                End If
                'Vybrani prvku podle definice
                Dim al_Features As List(Of IFeature) = sTableReach.SelectFeatures(where_cl)
                'Pokud existuji vybrane prvky
                If Not al_Features Is Nothing Then
                    If al_Features.Count > 0 Then

                        Dim TS_Name As String = String.Empty
                        Dim TS_sta As Single()
                        Dim TS_td As Single()
                        Dim TS_index_h As Integer = -1
                        Dim TS_index_N As Integer = -1
                        Dim TS_index_h2 As Integer = -1
                        ' Names already written: reaches that share a cross section write its
                        ' transect once, as SWMM refuses a repeated transect name.
                        Dim TS_Written As New List(Of String)
                        'Pocet vytvaranych radku v dxfu
                        Dim intNumber As Integer = al_Features.Count - 1
                        'Hlidani procent cisla uz zapsanych
                        Dim intActualPercent As Integer = 0
                        Dim grLine As Integer = 0
                        'Zapisovany prvek
                        Dim ift As IFeature = Nothing
                        'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
                        For i As Integer = 0 To intNumber
                            'Hlaseni o pokroku
                            If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                                intActualPercent = CInt((100 * i) / (intNumber + 1))
                                unEdService.ProgressValue(intActualPercent)
                            End If

                            'Zapisovany prvek
                            ift = al_Features(i)
                            'Kontrola zda existuje a zda je prvek povolen
                            If Not ift Is Nothing Then
                                If ift.Enabled Then 'povolen
                                    ' Uses the same lookup as the IRREGULAR rows in XSECTIONS:
                                    ' the upstream node first, then the downstream node.
                                    TS_Name = GetReachValue_CrossSectionByConnection(ift.FromConnection)
                                    If TS_Name.Length < 1 Then
                                        TS_Name = GetReachValue_CrossSectionByConnection(ift.ToConnection)
                                    End If
                                    If TS_Written.Contains(TS_Name) Then Continue For
                                    TS_Written.Add(TS_Name)

                                    Dim crsFeature As IFeature = unEdService.Table("r_cross_section").Feature(TS_Name)
                                    If crsFeature IsNot Nothing Then
                                        unEdExportMikeUrbanSimpleXML.FillCrossSectionSpecification(crsFeature,
                                                                                            TS_sta, TS_td,
                                                                                            TS_index_h,
                                                                                            TS_index_N,
                                                                                            TS_index_h2)
                                        ' A cross section without stations writes nothing for
                                        ' that reach.
                                        If Not (TS_sta Is Nothing) AndAlso TS_sta.Count > 0 Then

                                            'Definition of channel section.
                                            ' NC is starting line for definition the roughness number
                                            inp_sb.AppendLine(String.Format("NC {0,-10}{1,-10}{2,-10}",
                                                            0.1,                    'Left over bank
                                                            0.1,                    'Right over bank
                                                            0.02                    'Channel
                                                             ))

                                            ' X1 is starting line for definition of cross section geometry
                                            '   1.columb - NAME
                                            '   2.columb - Number of GR pair line which contains a values
                                            '   3.columb - left bank x-coordinates (High elevation)
                                            '   4.columb - right bank x-coordinates  (High elevation)
                                            ' Without a marked bank, the first or last station
                                            ' bounds the channel.
                                            inp_sb.AppendLine(String.Format("X1 {0,-40}{1,-10}{2,-10:#0.000}{3,-10:#0.000}0 0 0 0 0 0",
                                                            TS_Name,
                                                            TS_sta.Count,
                                                            TS_sta(If(TS_index_h < 0, 0, TS_index_h)),
                                                             TS_sta(If(TS_index_h2 < 0, TS_sta.Count - 1, TS_index_h2))
                                                             ))

                                            ' from 1 column to column 2.x * X. columb
                                            ' X.columb is left elevation
                                            ' X.+1.columb is left station
                                            ' GR is starting line for definition of Elevation-Station pairs (Stage-TD)
                                            '   2.(X) - left stage in station 1 (td1_w)
                                            '   3.(+1) - left station (sta1_w)

                                            grLine = 0
                                            ' The first GR line is opened here without a line
                                            ' break, so the loop can keep appending pairs to it.
                                            inp_sb.Append("GR ")    'Zacatek noveho radku
                                            For j As Integer = 0 To TS_sta.Count - 1
                                                ' A GR line holds at most five pairs, and the sixth
                                                ' pair starts a new GR line. Example: 12 points give
                                                ' lines of 5, 5 and 2 pairs.
                                                If grLine < 5 Then
                                                    inp_sb.Append(String.Format("{0,-10:#0.000}{1,-10:#0.000}",
                                                     TS_td(j),
                                                     TS_sta(j)))
                                                Else
                                                    grLine = 0
                                                    inp_sb.AppendLine(String.Empty)
                                                    inp_sb.Append(String.Format("GR {0,-10:#0.000}{1,-10:#0.000}",
                                                     TS_td(j),
                                                     TS_sta(j)))
                                                End If


                                                grLine += 1
                                            Next 'pocet cyklus po poctu bodu jednoho profilu
                                            ' Closes the last GR line, however many pairs it
                                            ' holds.
                                            inp_sb.AppendLine(String.Empty) 'zakonceni posledni radky
                                        End If 'Je profil definován v Cross_Section
                                    Else
                                        'Konstantni vychoziposunuti RX TH
                                        inp_sb.AppendLine(String.Format("NC {0,-10}{1,-10}{2,-10}",
                                                        0.1,                    'Left over bank
                                                        0.1,                    'Right over bank
                                                        0.02                    'Channel
                                                         ))

                                        '           NAME     Pocet profilu           Lsta            Rsta
                                        inp_sb.AppendLine(String.Format("X1 {0,-40}{1,-10}{2,-10}{3,-10}0 0 0 0 0 0",
                                                        TS_Name,
                                                        6,
                                                        10,
                                                        30
                                                         ))

                                        'from 1 column to column 2.x * X. columb
                                        'X.columb is left elevation
                                        'X.+1.columb is left station
                                        inp_sb.AppendLine(String.Format("GR {0,-10}{1,-10}{2,-10}{3,-10}{4,-10}{5,-10}{6,-10}{7,-10}{8,-10}{9,-10}{10,-10}{11,-10}",
                                                        400,
                                                        0.0,
                                                        399,
                                                        10.0,
                                                        395,
                                                        15.0,
                                                        395,
                                                        25.0,
                                                        399,
                                                        30.0,
                                                        400,
                                                        40
                                                         ))
                                    End If 'Je profil definován v Cross_Section

                                End If  'Povolen
                            End If  'Existence prvku
                        Next    'Cyklus vybranych prvku
                    End If  'Prvky exist
                End If  'Prvky exist
            End If  'Tabulky existuje
        End If  'Prvky exist

        inp_sb.AppendLine("")
    End Sub

    Private Sub WriteSection_INFLOWS(ByRef inp_sb As Text.StringBuilder,
                                     ByVal sTableUzlovyVtok As IFeatureTable,
                                     Optional ByVal boolSelectionOnly As Boolean = False)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " INFLOWS")

        inp_sb.AppendLine("[INFLOWS]")
        inp_sb.AppendLine(String.Format(";;{0,-38}{1,-10}{2}",
                                    "NodeName",
                                    "Element",
                                    "TimeSeries"))

        'Je definována tabulka povodi v jaké podobě
        If Not sTableUzlovyVtok Is Nothing Then
            'a jestli jsou v ni povodi
            If Not sTableUzlovyVtok.Features Is Nothing Then

                'select features
                Dim where_cl As String = "ENABLED=True and SUB_TYPE=2"

                If boolSelectionOnly Then
                    where_cl = "ENABLED=True and SELECTED=True and SUB_TYPE=2"
                End If
                'Vybrani prvku podle definice
                Dim al_Features As List(Of IFeature) = sTableUzlovyVtok.SelectFeatures(where_cl)
                'Pokud existuji vybrane prvky
                If Not al_Features Is Nothing Then
                    If al_Features.Count > 0 Then

                        Dim iflwUp_Link As String = String.Empty
                        Dim iflwUp_TS As String = String.Empty

                        Dim intNumber As Integer = al_Features.Count - 1
                        'Hlidani procent cisla uz zapsanych
                        Dim intActualPercent As Integer = 0
                        'Zapisovany prvek
                        Dim ift As IFeature = Nothing
                        'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
                        For i As Integer = 0 To intNumber
                            'Hlaseni o pokroku
                            If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                                intActualPercent = CInt((100 * i) / (intNumber + 1))
                                unEdService.ProgressValue(intActualPercent)
                            End If

                            'Zapisovany prvek
                            ift = al_Features(i)

                            'Kontrola zda existuje a zda je prvek povolen
                            If Not ift Is Nothing Then
                                If ift.Enabled AndAlso IsInflowOfSewerNode(ift) Then 'povolen

                                    ' The inflow is assigned to the node it is connected to.
                                    ' An unconnected inflow is written under its own id.
                                    If Not ift.ToConnection Is Nothing AndAlso
                                        ift.ToConnection.IsValid Then
                                        iflwUp_Link = ift.ToConnection.FeatureID
                                    Else
                                        iflwUp_Link = ift.sellaTiaID
                                    End If


                                    If Not ift.DataRow.Item("c_ts_nazev") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        iflwUp_TS = ift.DataRow.Item("c_ts_nazev").ToString
                                    Else
                                        ' The placeholder - is written when the inflow has no
                                        ' time series name.
                                        iflwUp_TS = "-"
                                    End If

                                    inp_sb.AppendLine(String.Format("{0,-40}{1,-10}{2}",
                                                            iflwUp_Link,
                                                            "FLOW",
                                                            iflwUp_TS
                                           ))

                                End If  'Povolen
                            End If  'Existence prvku
                        Next    'cyklus
                    End If  'Prvky exist
                End If  'Prvky exist
            End If  'Tabulky existuje
        End If  'Prvky exist
        inp_sb.AppendLine("")
    End Sub

    Private Sub WriteSection_DWF(ByRef inp_sb As Text.StringBuilder,
                                     ByVal sTableUzlovyVtok As IFeatureTable,
                                     Optional ByVal boolSelectionOnly As Boolean = False)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " DWF")

        'Začátek psaní a definice do shapefilu

        inp_sb.AppendLine("[DWF]")
        inp_sb.AppendLine(String.Format(";;{0,-38}{1,-10}{2,-20}{3}",
                                    "NodeName",
                                    "Type",
                                    "Value",
                                    "TimePattern"))

        'Je definována tabulka povodi v jaké podobě
        If Not sTableUzlovyVtok Is Nothing Then
            'a jestli jsou v ni povodi
            If Not sTableUzlovyVtok.Features Is Nothing Then
                'select features
                Dim where_cl As String = "ENABLED=True and SUB_TYPE=1 and c_kategorie=1"

                If boolSelectionOnly Then
                    where_cl = "ENABLED=True and SELECTED=True and SUB_TYPE=1 and c_kategorie=1"
                End If
                'Vybrani prvku podle definice
                Dim al_Features As List(Of IFeature) = sTableUzlovyVtok.SelectFeatures(where_cl)
                'Pokud existuji vybrane prvky
                If Not al_Features Is Nothing Then
                    If al_Features.Count > 0 Then

                        Dim iflwDry_Link As String = String.Empty
                        Dim iflwDry_TS As String = String.Empty
                        Dim iflwDry_Value As Double = 0

                        Dim intNumber As Integer = al_Features.Count - 1
                        'Hlidani procent cisla uz zapsanych
                        Dim intActualPercent As Integer = 0
                        'Zapisovany prvek
                        Dim ift As IFeature = Nothing
                        'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
                        For i As Integer = 0 To intNumber
                            'Hlaseni o pokroku
                            If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                                intActualPercent = CInt((100 * i) / (intNumber + 1))
                                unEdService.ProgressValue(intActualPercent)
                            End If

                            'Zapisovany prvek
                            ift = al_Features(i)

                            'Kontrola zda existuje a zda je prvek povolen
                            If Not ift Is Nothing Then
                                If ift.Enabled AndAlso IsInflowOfSewerNode(ift) Then 'povolen

                                    If Not ift.ToConnection Is Nothing AndAlso
                                        ift.ToConnection.IsValid Then
                                        iflwDry_Link = ift.ToConnection.FeatureID
                                    Else
                                        iflwDry_Link = ift.sellaTiaID
                                    End If

                                    If Not ift.DataRow.Item("q_konst") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        iflwDry_Value = CDbl(ift.DataRow.Item("q_konst"))

                                        ' q_konst is a daily amount, and dividing by the 86400
                                        ' seconds in a day gives a per-second flow. Example:
                                        ' 8640 per day gives 0.1000000.
                                        iflwDry_Value /= 86400 'epd na l/s
                                    Else
                                        iflwDry_Value = 0
                                    End If

                                    If Not ift.DataRow.Item("c_ts_nazev") Is System.DBNull.Value Then
                                        'Jestli mame vyplnené pole
                                        iflwDry_TS = ift.DataRow.Item("c_ts_nazev").ToString
                                    Else
                                        ' An empty c_ts_nazev leaves the pattern column blank.
                                        iflwDry_TS = String.Empty
                                    End If

                                    ' The flow keeps seven decimals so that small values do
                                    ' not round to zero. Example: 1 per day gives 0.0000116.
                                    inp_sb.AppendLine(String.Format("{0,-40}{1,-10}{2,-20:#0.0000000}{3}",
                                                                       iflwDry_Link,
                                                                       "FLOW",
                                                                       iflwDry_Value,
                                                                       iflwDry_TS
                                                      ))

                                End If  'Povolen

                            End If  'Existence prvku
                        Next    'cyklus

                    End If  'Prvky exist
                End If  'Prvky exist
            End If  'Tabulky existuje
        End If  'Prvky exist
        inp_sb.AppendLine("")

    End Sub

    ''' <summary>
    ''' Both sources append to a single [CURVES] section: SHAPE curves from the profile table
    ''' come first, then STORAGE, PUMP3 and RATING curves from c_data.
    ''' </summary>
    Private Sub WriteSection_CURVES(ByRef inp_sb As Text.StringBuilder)
        'Zpráva o zápisu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " CURVES")

        'Začatek psaní a definice do shapefilu
        inp_sb.AppendLine("[CURVES]")
        inp_sb.AppendLine(String.Format(";;{0,-38}{1,-10}{2,-10}{3,-10}",
                                    "CurveName",
                                    "Type",
                                    "x-value",
                                    "y-value"))

        'Z profilu
        WriteSection_CURVES_FromProfiles(inp_sb)
        'Z tabulky c_data
        WriteSection_CURVES_FromDataTable(inp_sb)
        inp_sb.AppendLine("")
    End Sub

    Private Sub WriteSection_CURVES_FromProfiles(ByRef inp_sb As Text.StringBuilder)
        'Jsou definovana data vyplnena profilama
        Dim dataRowProfiles As System.Data.DataRow() = unEdService.Table("c_profil_nazev").DataTable.Select("ENABLED=True")

        If dataRowProfiles.Length > 0 Then

            Dim Profile_name As String = String.Empty

            'Pocet vytvaranych radku v dxfu
            Dim intNumber As Integer = dataRowProfiles.Length - 1
            'Hlidani procent cisla uz zapsanych
            Dim intActualPercent As Integer = 0
            Dim prfType As Integer = -1
            Dim grLine As Integer = 0
            Dim prfX() As Double = Nothing
            Dim prfY() As Double = Nothing

            'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
            unEdService.ProgressValue(intActualPercent)
            For i As Integer = 0 To intNumber
                'Hlaseni o pokroku
                If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                    intActualPercent = CInt((100 * i) / (intNumber + 1))
                    unEdService.ProgressValue(intActualPercent)
                End If

                ' Rows for which GetProfileShape returns False are skipped. Polygon profiles
                ' (type 3) are converted to heights with widths, so prfY holds heights and
                ' prfX holds widths, and each pair below is written height first.
                If unEdExportMikeUrban.GetProfileShape(dataRowProfiles(i), prfType, prfX, prfY) Then
                    Profile_name = dataRowProfiles(i).Item("nazev").ToString

                    If prfType = 3 Then     '1-Vejcovy, 2-lichobezníkový, 3-polygonový, 4-Sedlový
                        ConvertProfile_FromPolygonToLinestring(prfX, prfY)
                    End If


                    ' Profiles with fewer than three points are left out.
                    If prfX.Length > 2 Then
                        inp_sb.AppendLine(String.Format("{0,-40}{1,-10}{2,-10:#0.000}{3,-10:#0.000}",
                                                     Profile_name,
                                                     "SHAPE",
                                                     prfY(0),
                                                     prfX(0)
                                                ))

                        '   cyklus po poctu bodu jednoho profilu
                        grLine = 0
                        ' Continuation lines pad the name to 50 characters, which is the
                        ' 40-character name column plus the 10-character type column. Their
                        ' pairs therefore line up with the first line. As in TRANSECTS, each
                        ' line holds five pairs.
                        inp_sb.Append(String.Format("{0,-50}", Profile_name))    'Zacatek noveho radku
                        For j As Integer = 1 To prfX.Length - 1
                            If grLine < 5 Then
                                inp_sb.Append(String.Format("{0,-10:#0.000}{1,-10:#0.000}",
                                                             prfY(j),
                                                             prfX(j)
                                                ))
                            Else
                                grLine = 0
                                inp_sb.AppendLine(String.Empty)
                                inp_sb.Append(String.Format("{0,-50}{1,-10:#0.000}{2,-10:#0.000}",
                                                             Profile_name,
                                                             prfY(j),
                                                             prfX(j)
                                                ))
                            End If

                            grLine += 1
                        Next 'pocet cyklus po poctu bodu jednoho profilu
                        inp_sb.AppendLine(String.Empty) 'zakonceni posledni radky

                    End If  'definovan profil puvodnim nebo uzivatelskym
                End If
            Next 'Cyklus profilu
        End If
    End Sub

    Private Sub WriteSection_CURVES_FromDataTable(ByRef inp_sb As Text.StringBuilder)
        'Jsou definovana data z nejakeho zdroje
        Dim dataRowProfiles As System.Data.DataRow()
        ' c_data holds curves (typ below 4), time series (typ 4) and patterns (typ 5). Each
        ' section selects only its own typ.
        dataRowProfiles = unEdService.Table("c_data").DataTable.Select("ENABLED=True and typ<4")

        If dataRowProfiles.Length > 0 Then
            Dim arr_curve As List(Of IFeature) = Nothing
            Dim cur_name As String = String.Empty
            Dim cur_type As String = String.Empty

            'Pocet vytvaranych radku v dxfu
            Dim intNumber As Integer = dataRowProfiles.Length - 1
            'Hlidani procent cisla uz zapsanych
            Dim intActualPercent As Integer = 0
            Dim cur_Code As Integer = -1
            Dim grLine As Integer = 0

            'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
            unEdService.ProgressValue(intActualPercent)
            For i As Integer = 0 To intNumber
                'Hlaseni o pokroku
                If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                    intActualPercent = CInt((100 * i) / (intNumber + 1))
                    unEdService.ProgressValue(intActualPercent)
                End If

                cur_Code = CInt(dataRowProfiles(i).Item("typ"))
                Dim cur_y() As Double = Nothing
                Dim cur_x() As Double = Nothing
                Dim cur_az() As Double = Nothing

                ' A typ of -1 is skipped. Rows for which GetRelationData returns False are
                ' also skipped, as in TIMESERIES and PATTERNS.
                If Not cur_Code = -1 Then
                    If unEdExportMikeUrbanSimpleXML.GetRelationData(dataRowProfiles(i), cur_y, cur_x, cur_az) Then
                        cur_name = dataRowProfiles(i).Item("nazev").ToString

                        ' typ 1 is a storage curve. typ 2 and 3 become PUMP3 when any enabled
                        ' pump names the curve in c_qh_nazev, and RATING otherwise; this costs
                        ' one pump query per curve row.
                        If cur_Code = 1 Then
                            cur_type = "STORAGE"
                        ElseIf cur_Code = 2 Then
                            ' Quotes are doubled, as in the material lookup, so the curve name
                            ' stays one literal in the filter.
                            arr_curve = unEdService.Table("k_cerpadlo").SelectFeatures(
                                String.Format("ENABLED=True and c_qh_nazev='{0}'", cur_name.Replace("'", "''")))
                            If Not arr_curve Is Nothing AndAlso arr_curve.Count > 0 Then
                                cur_type = "PUMP3"
                            Else
                                cur_type = "RATING"
                            End If
                        ElseIf cur_Code = 3 Then
                            arr_curve = unEdService.Table("k_cerpadlo").SelectFeatures(
                                String.Format("ENABLED=True and c_qh_nazev='{0}'", cur_name.Replace("'", "''")))
                            If Not arr_curve Is Nothing AndAlso arr_curve.Count > 0 Then
                                cur_type = "PUMP3"
                            Else
                                cur_type = "RATING"
                            End If
                        End If
                        ' A curve that a water pump names (and no sewer pump) is the water network's.
                        If cur_type = "RATING" AndAlso unEdService.Table("v_cerpadlo") IsNot Nothing AndAlso unEdService.Table("v_cerpadlo").SelectFeatures(
                            String.Format("c_qh_nazev='{0}'", cur_name.Replace("'", "''"))).Count > 0 Then Continue For

                        ' SWMM reads the head (depth) as x and the flow (area) as y: the stored y
                        ' comes first and keeps three decimals, the stored x five.
                        inp_sb.AppendLine(String.Format("{0,-40}{1,-10}{2,-10:#0.000}{3,-10:#0.00000}",
                                                     cur_name,
                                                     cur_type,
                                                     cur_y(0),
                                                     cur_x(0)
                                                    ))
                        'cyklus po poctu bodu jednoho profilu
                        grLine = 0
                        inp_sb.Append(String.Format("{0,-50}", cur_name))    'Zacatek noveho radku
                        For j As Integer = 1 To cur_y.Length - 1
                            If grLine < 5 Then
                                inp_sb.Append(String.Format("{0,-10:#0.000}{1,-10:#0.00000}",
                                                                 cur_y(j),
                                                                 cur_x(j)
                                                    ))
                            Else
                                grLine = 0
                                inp_sb.AppendLine(String.Empty)
                                inp_sb.Append(String.Format("{0,-50}{1,-10:#0.000}{2,-10:#0.00000}",
                                                                 cur_name,
                                                                 cur_y(j),
                                                                 cur_x(j)
                                                    ))
                            End If
                            grLine += 1
                        Next 'pocet cyklus po poctu bodu jednoho profilu
                        inp_sb.AppendLine(String.Empty) 'zakonceni posledni radky
                    End If  'definovan profil puvodnim nebo uzivatelskym
                End If
            Next 'Cyklus profilu
        End If
    End Sub

    Private Sub WriteSection_TIMESERIES(ByRef inp_sb As Text.StringBuilder)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " TIMESERIES")

        'Začátek psaní a definice do shapefilu
        inp_sb.AppendLine("[TIMESERIES]")
        inp_sb.AppendLine(String.Format(";;{0,-38}{1,-11}{2,-9}{3,-10}",
                                    "TSName",
                                    "Date",
                                    "Hour",
                                    "Value"))

        'Jsou definovana data vyplnena profilama
        Dim dataRowProfiles As System.Data.DataRow()
        ' Only c_data rows with typ 4 are written as time series.
        dataRowProfiles = unEdService.Table("c_data").DataTable.Select("ENABLED=True and typ=4")
        If dataRowProfiles.Length > 0 Then
            Dim ts_nazev As String = String.Empty
            Dim ts_dtime As DateTime = DateTime.MinValue

            'Pocet vytvaranych radku v dxfu
            Dim intNumber As Integer = dataRowProfiles.Length - 1

            'Hlidani procent cisla uz zapsanych
            Dim intActualPercent As Integer = 0

            'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
            unEdService.ProgressValue(intActualPercent)
            For i As Integer = 0 To intNumber
                'Hlaseni o pokroku
                If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                    intActualPercent = CInt((100 * i) / (intNumber + 1))
                    unEdService.ProgressValue(intActualPercent)
                End If

                Dim ts_y() As Double = Nothing
                Dim ts_x() As Double = Nothing
                Dim ts_az() As Double = Nothing

                If unEdExportMikeUrbanSimpleXML.GetRelationData(dataRowProfiles(i), ts_y, ts_x, ts_az) Then
                    ts_nazev = dataRowProfiles(i).Item("nazev").ToString

                    For TS As Integer = 0 To ts_y.Length - 1
                        ts_dtime = DateTime.FromOADate(ts_x(TS))
                        ' The date and time share one field: "MM/dd/yyyy" is 10 characters
                        ' plus a space, followed by "HH:mm". The two tokens therefore fall
                        ' under the Date and Hour headers, which are 11 and 9 wide, 20 in
                        ' total. The slash is escaped so it stays literal under any culture.
                        inp_sb.AppendLine(String.Format("{0,-40}{1,-20:MM\/dd\/yyyy HH:mm}{2,-10:#0.0000}",
                                                 ts_nazev,
                                                 ts_dtime,
                                                 ts_y(TS)
                                            ))
                    Next

                End If
            Next 'Cyklus profilu
        End If
        inp_sb.AppendLine("")
    End Sub

    Private Sub WriteSection_PATTERNS(ByRef inp_sb As Text.StringBuilder)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " PATTERNS")

        'Začátek psaní a definice do shapefilu
        inp_sb.AppendLine("[PATTERNS]")
        inp_sb.AppendLine(String.Format(";;{0,-38}{1,-10}{2,-10}",
                                    "PatternName",
                                    "Type",
                                    "Values"))

        'Jsou definovana data vyplnena hodinovymi vzory
        Dim dataRowProfiles As System.Data.DataRow()
        dataRowProfiles = unEdService.Table("c_data").DataTable.Select("ENABLED=True and typ=5")
        If dataRowProfiles.Length > 0 Then
            Dim pt_name As String = String.Empty

            'Pocet vytvaranych radku v dxfu
            Dim intNumber As Integer = dataRowProfiles.Length - 1
            'Hlidani procent cisla uz zapsanych
            Dim intActualPercent As Integer = 0
            'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
            unEdService.ProgressValue(intActualPercent)
            For i As Integer = 0 To intNumber
                'Hlaseni o pokroku
                If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                    intActualPercent = CInt((100 * i) / (intNumber + 1))
                    unEdService.ProgressValue(intActualPercent)
                End If

                Dim pt_y() As Double = Nothing
                Dim pt_x() As Double = Nothing
                Dim pt_az() As Double = Nothing

                If unEdExportMikeUrbanSimpleXML.GetRelationData(dataRowProfiles(i), pt_y, pt_x, pt_az) Then
                    pt_name = dataRowProfiles(i).Item("nazev").ToString

                    ' The pattern type follows the number of values: 24 values are hourly, 12
                    ' monthly and 7 daily.
                    If pt_x.Length = 24 Then

                        'using HOURLY values
                        inp_sb.Append(String.Format("{0,-40}{1,-10}",
                                                 pt_name,
                                                 "HOURLY"
                                            ))
                    ElseIf pt_x.Length = 12 Then

                        'using MONTHLY values
                        inp_sb.Append(String.Format("{0,-40}{1,-10}",
                                                     pt_name,
                                                     "MONTHLY"
                                    ))
                    ElseIf pt_x.Length = 7 Then
                        'using DAILY values (e.g., for weekday, weekend, weekly seasonality), where the first value is for Sunday
                        inp_sb.Append(String.Format("{0,-40}{1,-10}",
                                                    pt_name,
                                                    "DAILY"
                                   ))
                    Else
                        inp_sb.Append(String.Format("{0,-40}{1,-10}",
                                                    pt_name,
                                                    "???"
                                   ))
                    End If

                    ' All values go on the same line after the name and type, each with three
                    ' decimals.
                    For PT As Integer = 0 To pt_y.Length - 1
                        inp_sb.Append(String.Format("{0,-10:#0.000}",
                                                 pt_y(PT)
                                            ))
                    Next

                    inp_sb.AppendLine(String.Empty) 'zakonceni posledni radky
                End If
            Next 'Cyklus profilu
        End If
        inp_sb.AppendLine("")
    End Sub

    ''' <summary>
    ''' Writes rows only; the caller writes the header because this runs for both k_uzel and
    ''' r_junction.
    ''' </summary>
    Private Sub WriteSection_COORDINATES(ByRef inp_sb As Text.StringBuilder,
                                       ByVal sTableNode As IFeatureTable,
                                       Optional ByVal boolSelectionOnly As Boolean = False)
        'Hlasení o stavu exportu 
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " COORDINATES")

        'Je definována tabulka
        If Not sTableNode Is Nothing Then
            'a jestli jsou v ni prvky
            If Not sTableNode.Features Is Nothing Then

                'select features
                Dim where_cl As String = "ENABLED=True"

                If boolSelectionOnly Then
                    where_cl &= " and SELECTED=True"
                End If
                'Vybrani prvku podle definice
                Dim al_Features As List(Of IFeature) = sTableNode.SelectFeatures(where_cl)
                'Pokud existuji vybrane prvky
                If Not al_Features Is Nothing Then
                    If al_Features.Count > 0 Then
                        'Pocet vytvaranych radku v dxfu
                        Dim intNumber As Integer = al_Features.Count - 1
                        'Hlidani procent cisla uz zapsanych
                        Dim intActualPercent As Integer = 0
                        'Zapisovany prvek
                        Dim ift As IFeature = Nothing
                        'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
                        For i As Integer = 0 To intNumber
                            'Hlaseni o pokroku
                            If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                                intActualPercent = CInt((100 * i) / (intNumber + 1))
                                unEdService.ProgressValue(intActualPercent)
                            End If

                            'Zapisovany prvek
                            ift = al_Features(i)

                            'Kontrola zda existuje a zda je prvek povolen
                            If Not ift Is Nothing Then
                                If ift.Enabled Then 'povolen

                                    ' Only the first vertex is written.
                                    inp_sb.AppendLine(String.Format("{0,-40}{1,-20:#0.00}{2,-20:#0.00}",
                                                        ift.sellaTiaID,
                                                        ift.GraphicObject.Vertexes(0).X,
                                                        ift.GraphicObject.Vertexes(0).Y
                                            ))

                                End If  'Povolen
                            End If  'Existence prvku
                        Next    'cyklus
                    End If  'Prvky exist
                End If  'Prvky exist
            End If  'Tabulky existuje
        End If  'Prvky exist

    End Sub

    ''' <summary>
    ''' Writes rows only; the caller writes the header because this runs for both k_usek and
    ''' k_cerpadlo.
    ''' </summary>
    Private Sub WriteSection_VERTICES(ByRef inp_sb As Text.StringBuilder,
                               ByVal sTableLink As IFeatureTable,
                               Optional ByVal boolSelectionOnly As Boolean = False)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " VERTICES")

        'Je definována tabulka povodi v jaké podobě
        If Not sTableLink Is Nothing Then
            'a jestli jsou v ni povodi
            If Not sTableLink.Features Is Nothing Then

                'select features
                Dim where_cl As String = "ENABLED=True"

                If boolSelectionOnly Then
                    where_cl &= " and SELECTED=True"
                End If
                'Vybrani prvku podle definice
                Dim al_Features As List(Of IFeature) = sTableLink.SelectFeatures(where_cl)
                'Pokud existuji vybrane prvky
                If Not al_Features Is Nothing Then
                    If al_Features.Count > 0 Then
                        'Pocet vytvaranych radku v dxfu
                        Dim intNumber As Integer = al_Features.Count - 1
                        'Hlidani procent cisla uz zapsanych
                        Dim intActualPercent As Integer = 0
                        'Zapisovany prvek
                        Dim ift As IFeature = Nothing
                        'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
                        For i As Integer = 0 To intNumber
                            'Hlaseni o pokroku
                            If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                                intActualPercent = CInt((100 * i) / (intNumber + 1))
                                unEdService.ProgressValue(intActualPercent)
                            End If

                            'Zapisovany prvek
                            ift = al_Features(i)

                            'Kontrola zda existuje a zda je prvek povolen
                            If Not ift Is Nothing AndAlso ift.Enabled Then 'povolen

                                ' The first and last vertex are skipped, so a link with only
                                ' two vertices writes no line here.
                                If ift.GraphicObject.Vertexes.Count > 2 Then
                                    For j As Integer = 1 To ift.GraphicObject.Vertexes.Count - 2
                                        inp_sb.AppendLine(String.Format("{0,-40}{1,-20:#0.00}{2,-20:#0.00}",
                                                        ift.sellaTiaID,
                                                        ift.GraphicObject.Vertexes(j).X,
                                                        ift.GraphicObject.Vertexes(j).Y
                                            ))
                                    Next
                                End If


                            End If  'Povolen
                        Next    'cyklus
                    End If  'Prvky exist
                End If  'Prvky exist
            End If  'Tabulky existuje
        End If  'Prvky exist

    End Sub

    Private Sub WriteSection_POLYGONS(ByRef inp_sb As Text.StringBuilder,
                                       ByVal sTablePovodi As IFeatureTable,
                                       Optional ByVal boolSelectionOnly As Boolean = False)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " POLYGONS")

        'Začátek psaní a definice do shapefilu
        inp_sb.AppendLine("[POLYGONS]")
        inp_sb.AppendLine(String.Format(";;{0,-38}{1,-20}{2,-20}",
                                    "CatchmentName",
                                    "Xcoord",
                                    "Ycoord"))

        'Je definována tabulka povodi v jaké podobě
        If Not sTablePovodi Is Nothing Then
            'a jestli jsou v ni povodi
            If Not sTablePovodi.Features Is Nothing Then

                'select features
                Dim where_cl As String = "ENABLED=True"

                If boolSelectionOnly Then
                    where_cl = "ENABLED=True and SELECTED=True"
                End If
                'Vybrani prvku podle definice
                Dim al_Features As List(Of IFeature) = sTablePovodi.SelectFeatures(where_cl)
                'Pokud existuji vybrane prvky
                If Not al_Features Is Nothing Then
                    If al_Features.Count > 0 Then
                        'Pocet vytvaranych radku v dxfu
                        Dim intNumber As Integer = al_Features.Count - 1
                        'Hlidani procent cisla uz zapsanych
                        Dim intActualPercent As Integer = 0
                        'Zapisovany prvek
                        Dim ift As IFeature = Nothing
                        'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
                        For i As Integer = 0 To intNumber
                            'Hlaseni o pokroku
                            If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                                intActualPercent = CInt((100 * i) / (intNumber + 1))
                                unEdService.ProgressValue(intActualPercent)
                            End If

                            'Zapisovany prvek
                            ift = al_Features(i)
                            'Kontrola zda existuje a zda je prvek povolen
                            If Not ift Is Nothing Then
                                If ift.Enabled Then 'povolen
                                    ' Every vertex of the catchment outline is written, in
                                    ' stored order.
                                    For j As Integer = 0 To ift.GraphicObject.Vertexes.Count - 1
                                        inp_sb.AppendLine(String.Format("{0,-40}{1,-20:#0.00}{2,-20:#0.00}",
                                                                        ift.sellaTiaID,
                                                                        ift.GraphicObject.Vertexes(j).X,
                                                                        ift.GraphicObject.Vertexes(j).Y
                                                    ))
                                    Next
                                End If  'Povolen
                            End If  'Existence prvku
                        Next    'Cyklus vybranych objektu
                    End If  'Prvky exist
                End If  'Prvky exist
            End If  'Tabulky existuje
        End If  'Prvky exist

        inp_sb.AppendLine("")
    End Sub

    Private Sub WriteSection_SYMBOLS(ByRef inp_sb As Text.StringBuilder,
                                    ByVal sTableSrazkomer As IFeatureTable)
        'Hlasení o stavu exportu shapefilu
        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_writing_block") & " SYMBOLS")

        'Začátek psaní a definice do shapefilu
        inp_sb.AppendLine("[SYMBOLS]")
        inp_sb.AppendLine(String.Format(";;{0,-38}{1,-20}{2,-20}",
                                    "Gage",
                                    "Xcoord",
                                    "Ycoord"))

        'Je definována tabulka srazkomer v jaké podobě
        If Not sTableSrazkomer Is Nothing Then
            'a jestli jsou v ni povodi
            If Not sTableSrazkomer.Features Is Nothing Then

                'select features
                Dim where_cl As String = "ENABLED=True"
                'Vybrani prvku podle definice
                Dim al_Features As List(Of IFeature) = sTableSrazkomer.SelectFeatures(where_cl)
                'Pokud existuji vybrane prvky
                If Not al_Features Is Nothing Then
                    If al_Features.Count > 0 Then
                        'Pocet vytvaranych radku v dxfu
                        Dim intNumber As Integer = al_Features.Count - 1
                        'Hlidani procent cisla uz zapsanych
                        Dim intActualPercent As Integer = 0
                        'Zapisovany prvek
                        Dim ift As IFeature = Nothing
                        'Postupne zapisovani jednotlivych prvku vybraneho sytemu do linií shapefilu
                        For i As Integer = 0 To intNumber
                            'Hlaseni o pokroku
                            If CInt((100 * i) / (intNumber + 1)) <> intActualPercent Then
                                intActualPercent = CInt((100 * i) / (intNumber + 1))
                                unEdService.ProgressValue(intActualPercent)
                            End If

                            'Zapisovany prvek
                            ift = al_Features(i)
                            'Kontrola zda existuje a zda je prvek povolen
                            If Not ift Is Nothing Then
                                If ift.Enabled Then 'povolen
                                    ' Only the first vertex of each gauge is written.
                                    inp_sb.AppendLine(String.Format("{0,-40}{1,-20:#0.00}{2,-20:#0.00}",
                                                        ift.sellaTiaID,
                                                        ift.GraphicObject.Vertexes(0).X,
                                                        ift.GraphicObject.Vertexes(0).Y
                                    ))
                                End If  'Povolen
                            End If  'Existence prvku
                        Next    'Cyklus vybranych objektu
                    End If  'Prvky exist
                End If  'Prvky exist
            End If  'Tabulky existuje
        End If  'Prvky exist

    End Sub

#End Region

#Region "Link and Section"

    ''' <summary>
    ''' False for an inflow connected to a node outside k_uzel and r_junction (e.g. a water junction),
    ''' which this model does not hold. An unconnected inflow is written under its own id.
    ''' </summary>
    Private Function IsInflowOfSewerNode(ByVal inflow As IFeature) As Boolean
        Return inflow.ToConnection Is Nothing OrElse Not inflow.ToConnection.IsValid OrElse
            inflow.ToConnection.FeatureTable.Equals("k_uzel") OrElse inflow.ToConnection.FeatureTable.Equals("r_junction")
    End Function

    ''' <summary>
    ''' Returns the dno of the node at the far end of a connection. It returns NaN when the
    ''' connection is missing or invalid, its table is not loaded, the feature is not found, the
    ''' table is neither k_uzel nor r_junction, or dno is empty. Callers must test Single.IsNaN
    ''' before comparing, because every comparison with NaN is False.
    ''' </summary>
    Private Function GetLinkValue_NodeInvertByConnection(ByVal link_connection As IFeatureConnection) As Single
        If Not link_connection Is Nothing AndAlso
           link_connection.IsValid AndAlso
           unEdService.Tables.ContainsKey(link_connection.FeatureTable) Then

            Dim topologyFeature As IFeature = unEdService.Table(link_connection.FeatureTable).Feature(link_connection.FeatureID)
            If Not topologyFeature Is Nothing AndAlso
                (link_connection.FeatureTable.Equals("k_uzel") OrElse
                link_connection.FeatureTable.Equals("r_junction")) Then     'UPDATE NODE

                If Not topologyFeature.DataRow.Item("dno") Is System.DBNull.Value Then
                    Return CSng(topologyFeature.DataRow.Item("dno"))
                End If
            End If
        End If
        Return Single.NaN
    End Function

    ''' <summary>
    ''' Returns the c_r_cross_section name of a connected r_junction, or an empty string in
    ''' every other case. Callers take an empty result as a signal to try the other end of the
    ''' reach.
    ''' </summary>
    Private Function GetReachValue_CrossSectionByConnection(ByVal reach_connection As IFeatureConnection) As String
        If Not reach_connection Is Nothing AndAlso
           reach_connection.IsValid AndAlso
           unEdService.Tables.ContainsKey(reach_connection.FeatureTable) Then

            Dim topologyFeature As IFeature = unEdService.Table(reach_connection.FeatureTable).Feature(reach_connection.FeatureID)
            If Not topologyFeature Is Nothing AndAlso
                reach_connection.FeatureTable.Equals("r_junction") AndAlso     'UPDATE NODE
                Not topologyFeature.DataRow.Item("c_r_cross_section") Is System.DBNull.Value Then

                Return topologyFeature.DataRow.Item("c_r_cross_section").ToString

            End If
        End If
        Return String.Empty
    End Function

#End Region


#Region "Work with vector"
    ''' <summary>
    ''' Turns a closed profile outline into a width-by-height table. On return y holds ascending
    ''' heights starting at 0, and x holds the full width at each of those heights. Example: a
    ''' trapezoid with corners (0,1), (1,0), (3,0), (4,1) comes back as y = {0, 1} and x = {2,
    ''' 4}. Both arrays are replaced with new ones rather than edited in place.
    ''' </summary>
    Private Sub ConvertProfile_FromPolygonToLinestring(ByRef x() As Double,
                                                       ByRef y() As Double)

        ' An empty or missing x leaves both arrays unchanged. Everywhere below, y is assumed
        ' to have the same length as x.
        If x Is Nothing OrElse x.Length <= 0 Then Exit Sub

        'Otoceni polygonu ;proti smeru hodinovych rucicek a odpod nahoru dolu 
        ReversePolygonFromUpToDownAntiClockWise(x, y)

        'Posunout k osam
        Dim poc_1 As Integer = 0
        Dim XL() As Double = New Double() {}
        Dim YL() As Double = New Double() {}
        Dim XR() As Double = New Double() {}
        Dim YR() As Double = New Double() {}

        ' Shifting by the minimum makes the lowest point exactly 0, because a value minus
        ' itself is exactly zero. The side searches below depend on this, since they look for
        ' Y = 0 with an exact comparison.
        Dim min_v As Double = y.Min
        If Not min_v = 0 Then
            poc_1 = y.Length - 1
            For i As Integer = 0 To poc_1
                y(i) -= min_v
            Next
        End If

        'nacteni leve a praveho boku profilu
        GetLeftProfileSide(x, y, XL, YL)
        ' Neither side search changes x or y. The left side is read backwards from the first
        ' bottom point and the right side forwards from the last one, so both come out listed
        ' from the bottom up.
        GetRightProfileSide(x, y, XR, YR)

        'kontola jejich vzajemne polohy, jestli mají stejne vysky;
        ' Rozsireni jejich 
        UnifyBothSidesByHeight(XL, YL, XR, YR)
        ' After unification both sides share one height list. XL, YL, XR and YR therefore all
        ' have one entry per height, and the loop below can pair them by index.
        poc_1 = YL.Length - 1

        'Prohození do profilu
        ReDim x(poc_1)
        ReDim y(poc_1)

        For i As Integer = 0 To poc_1
            ' The width at each height is the right x minus the left x. For the trapezoid
            ' above this gives 3 - 1 = 2 at the bottom and 4 - 0 = 4 at the top.
            x(i) = XR(i) - XL(i)
        Next

        ' YR already equals the merged height list, so it is copied into the new y unchanged.
        Array.Copy(YR, y, YR.Length)

    End Sub

    ''' <summary>
    ''' Collects the left side of the profile. It starts at the first point with Y = 0 and walks
    ''' backwards towards index 0, stopping at the first point at the maximum height. If no top
    ''' point is met first, the walk ends at index 0.
    ''' </summary>
    Private Sub GetLeftProfileSide(ByVal X() As Double,
                                   ByVal Y() As Double,
                                   ByRef XL() As Double,
                                   ByRef YL() As Double)
        Dim l_b_index As Integer = 0
        Dim l_top_h As Double
        Dim l_coordx As List(Of Double)
        Dim l_coordy As List(Of Double)

        'nalezeni indexu vrcholu LB;
        For i As Integer = 0 To X.Length - 1 'Y.length je stejny jako x.length
            ' The exact comparison holds because the caller shifted y by its own minimum,
            ' which makes the lowest point exactly 0.
            If (Y(i) = 0) Then
                l_b_index = i
                Exit For
            End If
        Next

        l_top_h = Y.Max
        l_coordx = New List(Of Double)
        l_coordy = New List(Of Double)

        For i As Integer = l_b_index To 0 Step -1
            l_coordx.Add(X(i))
            l_coordy.Add(Y(i))
            ' Y.Max is taken from this same array, so the exact comparison does find the top
            ' point.
            If Y(i) = l_top_h Then
                Exit For
            End If
        Next

        ReDim XL(l_coordx.Count - 1)
        ReDim YL(l_coordy.Count - 1)
        XL = l_coordx.ToArray
        YL = l_coordy.ToArray
    End Sub

    ''' <summary>
    ''' Collects the right side of the profile. It starts at the last point with Y = 0 and walks
    ''' forwards to the first point at the maximum height, so the result runs from bottom to
    ''' top.
    ''' </summary>
    Private Sub GetRightProfileSide(ByVal X() As Double,
                                    ByVal Y() As Double,
                                    ByRef XR() As Double,
                                    ByRef YR() As Double)
        Dim r_b_index As Integer = 0
        Dim r_top_h As Double
        Dim r_coordx As List(Of Double)
        Dim r_coordy As List(Of Double)

        'nalezeni indexu vrcholu RB;
        For i As Integer = X.Length - 1 To 0 Step -1 'Y.length je stejny jako x.length
            If (Y(i) = 0) Then
                r_b_index = i
                Exit For
            End If
        Next

        r_top_h = Y.Max
        r_coordx = New List(Of Double)
        r_coordy = New List(Of Double)

        For i As Integer = r_b_index To X.Length - 1
            r_coordx.Add(X(i))
            r_coordy.Add(Y(i))
            If Y(i) = r_top_h Then
                Exit For
            End If

            ' If the walk reaches the end of the array without meeting a top point, point 0 is
            ' appended as the wrap-around neighbour and the side ends there.
            If (i = X.Length - 1) Then      'Jestli jde o posledni prvek tak prvni opakuj
                r_coordx.Add(X(0))
                r_coordy.Add(Y(0))
            End If
        Next

        ReDim XR(r_coordx.Count - 1)
        ReDim YR(r_coordy.Count - 1)
        XR = r_coordx.ToArray
        YR = r_coordy.ToArray
    End Sub

    ''' <summary>
    ''' Builds one ascending list of heights that covers every point of both sides, rounded to 3
    ''' decimals and without duplicates. It then resamples both sides onto that list. Both sides
    ''' must already run from bottom to top.
    ''' </summary>
    Private Sub UnifyBothSidesByHeight(ByRef XL() As Double,
                                       ByRef YL() As Double,
                                       ByRef XR() As Double,
                                       ByRef YR() As Double,
                                       Optional ByVal MinStep As Double = -1)
        ' MinStep - nejmensi dilek, ktery ma byt v danem profilu pokryt; -1 je ignorovano, 0.1 je dilek po 0.1
        Dim XL_last_i As Integer = XL.Length - 1
        Dim XR_last_i As Integer = XR.Length - 1
        Dim result_h As New List(Of Double)
        Dim l_pozice As Integer = 0

        ''sjednoceni vsech elevaci pro obe boky
        For u As Integer = 0 To XL_last_i
            Dim kota As Double = YL(u)
            For w As Integer = l_pozice To XR_last_i
                If kota = YR(w) Then
                    l_pozice = w + 1
                    Exit For
                ElseIf kota > YR(w) Then
                    kota = YR(w)
                    ' Lowering u makes the loop visit the same left height again after a lower
                    ' right height has been taken, so no height is missed. Example: YL = {0,
                    ' 1} and YR = {0, 0.5, 1} give {0, 0.5, 1}. A height present only on the
                    ' left, such as 0.5 in YL = {0, 0.5, 1} with YR = {0, 1}, is added
                    ' unchanged.
                    u -= 1
                    l_pozice = w + 1
                    Exit For
                End If
            Next

            ' Rounding to 3 decimals lets Contains use exact equality. This includes the
            ' comparison against the rounded MinStep heights below.
            kota = Math.Round(kota, 3)
            If Not result_h.Contains(kota) Then
                result_h.Add(kota)
            End If
        Next

        ''Vytvoreni spravneho poctu vychozich bodu podle delitka MinStep
        If Not MinStep <= 0 Then
            ' The only call in this module passes no MinStep, so this filling step is skipped.
            ' With MinStep 0.25 and a top height of 1 it would add 0, 0.25, 0.5 and 0.75 where
            ' missing, then sort the list.
            Dim d_start As Double = 0
            Dim d_max As Double = result_h.Max
            Do While d_start < d_max
                If Not result_h.Contains(d_start) Then
                    result_h.Add(d_start)
                End If
                d_start = Math.Round(d_start + MinStep, 3)
            Loop
            result_h.Sort()
        End If

        'nahrazeni parametru kota; rozsireni kotami i bodem ikdyz neni na obou stranach
        ExtendCompressProfileSideByElevationList(XL, YL, result_h, False)
        ' Where several points share a height, the left side keeps the smaller x and the right
        ' side the larger x. A flat step in the outline therefore yields the widest width at
        ' that height.
        ExtendCompressProfileSideByElevationList(XR, YR, result_h, True)
    End Sub

    ''' <summary>
    ''' Replaces X and Y with one x for each height in list_of_h. A point within E of a height
    ''' supplies its x directly. Otherwise x is interpolated between the last point below that
    ''' height and the first point above it. The heights must ascend, and the first one must
    ''' match Y(0); otherwise the interpolation at w = 0 would read X(-1).
    ''' </summary>
    Private Sub ExtendCompressProfileSideByElevationList(ByRef X() As Double,
                                                        ByRef Y() As Double,
                                                        ByVal list_of_h As List(Of Double),
                                                        Optional ByVal OverwriteByMaxValue As Boolean = True)
        'optional == true, pokud pri zmenšování, kdy dva body se stejnou výškou, promisit je na vetsí posunutí
        Dim l_list_last_i As Integer = list_of_h.Count - 1
        Dim l_last_index As Integer = Y.Length - 1
        Dim l_coord As New List(Of Double)
        Dim l_pozice As Integer = 0
        Dim y_was_equal As Boolean = False
        ' The tolerance is a tenth of the 0.001 rounding step used for the height list. A
        ' point therefore matches only its own rounded height, never the next one.
        Dim E As Double = 0.0001     'je to suma odchylky pro kontrolu stejnych vysek
        ''Cyklus pres vsechny kota prvky 
        For u As Integer = 0 To l_list_last_i
            ''indentifikace existence kota 
            y_was_equal = False
            ' For each height the scan stops at the first point above it. If a match was
            ' already found, that ends the height. If not, the side is interpolated across
            ' that step.
            For w As Integer = l_pozice To l_last_index
                If Math.Abs(Y(w) - list_of_h(u)) <= E Then
                    ''Kontrola primo v danem bode; Je stejne vysoky - zmensovani profilu
                    y_was_equal = True
                    ' The first match for height u adds its x. Later matches at the same
                    ' height only move that x towards the wider side chosen by
                    ' OverwriteByMaxValue.
                    If l_coord.Count = u Then
                        l_coord.Add(X(w))
                    Else
                        If OverwriteByMaxValue Then
                            If l_coord(u) < X(w) Then
                                l_coord(u) = X(w)
                            End If
                        Else
                            If l_coord(u) > X(w) Then
                                l_coord(u) = X(w)
                            End If

                        End If
                    End If
                    ' Scanning resumes after the last match, so each side is walked only once
                    ' in total. This relies on both the points and the heights ascending.
                    l_pozice = w + 1
                ElseIf Y(w) > list_of_h(u) Then
                    ''Muze to byt rozsireni nebo zuzeni

                    If y_was_equal Then
                        ''Byl nalezen uz drive stejny kota znamena ze je to zmensovani profilu, netreba extendovat strany
                        Exit For
                    Else
                        ''Neexistuje stejny kota z predchoziho cyklu; znamena ze se to jeste rozsiruje
                        ''Prohledani o bod dale y(w) = tato kota je vetsi tj. souradnice w ma vetsi x
                        ''                       y de za sebou puvodni   souradnice w-1 ma mensi x
                        l_coord.Add(GetInterpolatedValue(X(w - 1), Y(w - 1), X(w), Y(w), list_of_h(u)))
                        Exit For
                    End If

                End If
            Next
        Next

        ' Y becomes the whole height list. X and Y have matching lengths only if every height
        ' found either a match or an interpolation.
        X = l_coord.ToArray
        Y = list_of_h.ToArray
    End Sub

    ''' <summary>
    ''' Linearly interpolates x at height y_interp on the segment (x0,y0)-(x1,y1) and rounds the
    ''' result to 3 decimals. Example: from (1,0) to (0,1) at height 0.5 it gives 0.5.
    ''' </summary>
    Private Function GetInterpolatedValue(ByVal x0 As Double, ByVal y0 As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal y_interp As Double) As Double
        Dim l_x As Double = 0

        ''prírustka pro y
        Dim d_y As Double = y_interp - y0

        ' On a horizontal segment the height difference is 0, so x1 is returned instead of
        ' dividing by zero.
        If (y1 - y0) = 0 Then
            l_x = x1 - x0
        Else
            l_x = d_y * (x1 - x0) / (y1 - y0)
        End If
        Return Math.Round(x0 + l_x, 3)
    End Function

    ''' <summary>
    ''' Reorders the outline so that it starts at a top point and runs anticlockwise with y
    ''' pointing up. This is the order that GetLeftProfileSide and GetRightProfileSide walk. The
    ''' caller's arrays are only read here; new arrays are assigned at the end.
    ''' </summary>
    Private Sub ReversePolygonFromUpToDownAntiClockWise(ByRef x() As Double,
                                                        ByRef y() As Double)

        Dim lx As List(Of Double) = x.ToList
        Dim ly As List(Of Double) = y.ToList

        'odstraneni posledniho opakujiciho se bodu, pokud existuje; na konci se znovu pokud neexistuje doda
        If ly(0) = ly(ly.Count - 1) AndAlso
           lx(0) = lx(lx.Count - 1) Then

            ' The closing point is dropped only when first and last match in both x and y. A
            ' point repeated in just one coordinate is kept, so the top point is not counted
            ' twice.
            lx.RemoveAt(lx.Count - 1)
            ly.RemoveAt(ly.Count - 1)
        End If

        ' pokud elementu ktery opakuje se je vice tak nalezni prosty prostredni, zajistI 
        ' tj. prvni je jeden zatim opakovanich...... a posledni jeden (dolni bod)
        Dim maxY As Double = ly.Max

        Dim up_a As Integer = 0
        ' When several points share the maximum height, a point between the first and the last
        ' of them is taken as the new start.
        Dim u_mid As Integer = ly.IndexOf(maxY)
        Dim u_last As Integer = ly.LastIndexOf(maxY)

        If u_mid = u_last Then
            up_a = u_mid
        Else
            ' CInt rounds halves to even, so top points at indices 0 and 3 give index 2. If
            ' the point at that index is not at the top, the first top point is used instead.
            up_a = CInt((u_mid + u_last) / 2)     'stred
            If ly(up_a) <> maxY Then
                up_a = u_mid
            End If
        End If

        ''posun podle maxima indexu (posunuti prevraceni yoblocenim pozice)
        If Not up_a = 0 Then
            Dim lx_new As New List(Of Double)
            Dim ly_new As New List(Of Double)
            ' The new list runs from the start point to the end and then from index 0 up to
            ' and including the start point. The start point therefore appears at both ends,
            ' and the rotated ring comes out closed.
            For i As Integer = up_a To ly.Count - 1
                lx_new.Add(lx(i))
                ly_new.Add(ly(i))
            Next
            For i As Integer = 0 To up_a
                lx_new.Add(lx(i))
                ly_new.Add(ly(i))
            Next
            lx = lx_new
            ly = ly_new
        End If

        ' The closing point is added only when first and last differ in both x and y. After a
        ' rotation they are already equal.
        If (Not ly(0) = ly(ly.Count - 1)) AndAlso
             (Not lx(0) = lx(lx.Count - 1)) Then
            'doplneni posledni hodnoty, kdyz neni v listu, bez kontroly zda existuje boku
            lx.Add(lx(0))
            ly.Add(ly(0))
        End If

        Dim X_inter() As Double = lx.ToArray
        Dim Y_inter() As Double = ly.ToArray

        ' A negative signed area means the points run clockwise, so both lists are reversed to
        ' make them run anticlockwise.
        Dim pol_area As Double = AreaOfPolygon(X_inter, Y_inter)
        ''Na zaver prevraceni, jestli kladne pak ano; protoze mIx=0 byl jeste kontrolovan dal
        If pol_area < 0 Then
            lx.Reverse()
            ly.Reverse()
        End If

        x = lx.ToArray
        y = ly.ToArray
    End Sub

    Private Sub PressPolygonToAxes(ByRef x() As Double,
                                   ByRef y() As Double)

        ''verze 2 -  upraveno k nule   
        Dim last_index As Integer = x.Length - 1
        Dim l_min As Double = x.Min

        If Not l_min = 0 Then
            'Stejna vyska toho bodu, ale posunuty na 0 T1 >> T2
            For i As Integer = 0 To last_index
                x(i) -= l_min
            Next
        End If

        l_min = y.Min
        If Not l_min = 0 Then
            'Stejna vyska toho bodu, ale posunuty na 0 H1 >> H2
            For i As Integer = 0 To last_index
                y(i) -= l_min
            Next
        End If

        Dim lx_l As List(Of Double)
        ''Doplneni posledniho prvku s prvnim 
        If Not x(0) = x(last_index) AndAlso
           Not y(0) = y(last_index) Then
            lx_l = x.ToList
            lx_l.Add(x(0))
            ReDim x(lx_l.Count - 1)
            x = lx_l.ToArray

            lx_l = y.ToList
            lx_l.Add(y(0))
            ReDim y(lx_l.Count - 1)
            y = lx_l.ToArray
        End If

    End Sub

    ''' <summary>
    ''' Returns the signed area of the polygon, positive when the points run anticlockwise with
    ''' y pointing up. Triangles are fanned out from point 0, so a repeated closing point adds a
    ''' triangle of zero size and leaves the result unchanged. Example: (0,0), (1,0), (1,1),
    ''' (0,1) gives 1, and the same points in reverse order give -1.
    ''' </summary>
    Private Function AreaOfPolygon(ByRef x() As Double,
                                   ByRef y() As Double) As Double
        Dim sum As Double = 0

        Dim i As Integer
        Dim A As Double

        ''zjisteni znameni profilu, jestli je proticne nebo po pred smeru hodinovych rucicek
        For i = 1 To x.Length - 2 Step 1
            A = Area2(x(0), y(0), x(i), y(i), x(i + 1), y(i + 1))
            sum += A
        Next i

        AreaOfPolygon = sum / 2
    End Function

    ''' <summary>
    ''' Returns twice the signed area of triangle a-b-c. It is positive when c lies to the left
    ''' of the direction from a to b. Example: a = (0,0), b = (1,0), c = (1,1) gives 1.
    ''' </summary>
    Private Function Area2(ByVal ax As Double, ByVal ay As Double, ByVal bx As Double, ByVal by As Double, ByVal cx As Double, ByVal cy As Double) As Double
        Dim Area As Double

        Area = (bx - ax) * (cy - ay) - (cx - ax) * (by - ay)

        Return Area
    End Function

#End Region

End Module
