' Builds an EPANET input text from the enabled features of the network tables held by unEdService
' and writes it to the chosen path. SaveEPANET_INPFile appends every section to one shared
' StringBuilder in a fixed order, each GetINPSection_ method adding its header, a caption line
' starting with ';', its rows and a blank line. Rows refer to each other only through the text IDs
' they print, such as pump curve names in [PUMPS] and [CURVES], both read from c_qh_nazev. The
' options, times and report blocks come from the first row of epanet_settings, and [DEMANDS] also
' takes the two optional arguments. Most section methods catch and log their own exceptions, so a
' failing section leaves a partial block while the file is still written; a failure outside them,
' such as parsing a setting, means no file is written.
Option Strict Off
Option Explicit On

Imports sellaTia
Imports sellaTia.TypeLib
Imports sellaTia.Common
Imports System.Text

''' <summary>
''' The module has no fields: each method works only through its arguments, the shared builder and
''' the tables read from unEdService, so the export can be run again without any reset.
''' </summary>
Module unEdExportEpanet

#Region "INP File"

    ''' <summary>
    ''' Builds the whole text in memory and writes it to strFileName only at the end.
    ''' junction_add_demand_id and dDemand add one extra [DEMANDS] row, and only when dDemand is not
    ''' zero.
    ''' </summary>
    Public Sub SaveEPANET_INPFile(ByVal strFileName As String, Optional ByVal junction_add_demand_id As String = "", Optional ByVal dDemand As Single = 0.0F)
        Try
            ' The single builder passed ByRef to every section method, so the sections appear in
            ' the file in the order of the calls below.
            Dim inp_sb As New StringBuilder

            '1] General Info
            inp_sb.AppendLine("[TITLE]")
            ' The title line is followed by an empty line, like every other section, so the blocks
            ' stay separated.
            inp_sb.AppendLine("Data export form BraraRex 4")
            inp_sb.AppendLine()

            '2] Network Elements Info
            GetINPSection_JUNCTIONS(inp_sb)
            ' Reservoirs and tanks both come from v_nadrz, told apart by SUB_TYPE 1 and 2 in their
            ' own methods; pipes and valves likewise share v_potrubi, split by SUB_TYPE.
            GetINPSection_RESERVOIRS(inp_sb)
            GetINPSection_TANKS(inp_sb)
            GetINPSection_PIPES(inp_sb)
            ' Pump rows can name a curve from c_qh_nazev; the [CURVES] block written later lists
            ' the same names.
            GetINPSection_PUMPS(inp_sb)
            GetINPSection_VALVES(inp_sb)
            ' Emitters are the v_uzel nodes with SUB_TYPE 3, so they were already written as
            ' junctions above and only get their flow coefficient here.
            GetINPSection_EMITTERS(inp_sb)

            '3] Curves Info
            GetINPSection_CURVES(inp_sb)

            '4] Time Series Info
            GetINPSection_PATTERNS(inp_sb)

            '5] Control Sections Info
            GetINPSection_STATUS(inp_sb)

            '6] Controls section info
            GetINPSection_CONTROLS(inp_sb)

            '7] Rule-based Control Info
            GetINPSection_RULES(inp_sb)

            '8] Demands Section Info
            GetINPSection_DEMANDS(inp_sb, junction_add_demand_id, dDemand)

            '9] Epanet Parameters Info
            Dim EpanetOptionsTable As DataTable = unEdService.Table("epanet_settings").DataTable

            ' Only the first row of epanet_settings is read. An empty table or a value that does
            ' not parse throws here, the catch at the end logs it, and no file is written.
            Dim CalculationAuthor As Integer = Integer.Parse(EpanetOptionsTable.Rows(0).Item("calculation_author").ToString)
            Dim DefaultPattern As String = EpanetOptionsTable.Rows(0).Item("default_pattern").ToString
            ' TimeSpan.Parse takes text such as "01:00:00" as one hour, while a bare "1" would be
            ' read as one day.
            Dim CalcDuration As TimeSpan = TimeSpan.Parse(EpanetOptionsTable.Rows(0).Item("calc_duration").ToString)
            Dim CalcStep As TimeSpan = TimeSpan.Parse(EpanetOptionsTable.Rows(0).Item("calc_step").ToString)
            Dim PatternStep As TimeSpan = TimeSpan.Parse(EpanetOptionsTable.Rows(0).Item("pattern_step").ToString)
            Dim ReportStep As TimeSpan = TimeSpan.Parse(EpanetOptionsTable.Rows(0).Item("report_step").ToString)
            ' Single.Parse uses the current culture, so the decimal separator stored in
            ' demand_multiplier must match it.
            Dim DemandMultiplier As Single = Single.Parse(EpanetOptionsTable.Rows(0).Item("demand_multiplier").ToString)

            'check settings
            If (CalcDuration.TotalMinutes = 0) Then DefaultPattern = String.Empty

            ' When calc_duration is zero the default pattern has just been cleared, so no PATTERN
            ' line is written; the same zero duration gives DURATION 0 in [TIMES] and the full
            ' node and link tables in [REPORT].
            GetINPSection_OPTIONS(inp_sb, CalculationAuthor, DefaultPattern, DemandMultiplier)
            GetINPSection_TIMES(inp_sb, CalcDuration, CalcStep, PatternStep, ReportStep)
            ' The report file name is derived from strFileName, so the target path must already be
            ' final when this is called.
            GetINPSection_REPORT(inp_sb, strFileName, CalcDuration)

            '10] coordinates
            GetINPSection_COORDINATES(inp_sb)
            ' Vertices come after coordinates and use the same enabled links as the link sections
            ' above.
            GetINPSection_VERTICES(inp_sb)

            ' [END] closes the input; the empty line after it matches the other blocks.
            inp_sb.AppendLine("[END]")
            inp_sb.AppendLine()

            ' StreamWriter on a path creates the file or overwrites an existing one, writing UTF-8
            ' by default.
            Using writer As New System.IO.StreamWriter(strFileName)
                writer.Write(inp_sb.ToString)
                writer.Close()
            End Using
        Catch ex As Exception
            ' The error is logged and not rethrown, so the caller cannot tell from the call itself
            ' whether the file was written.
            GlobalWriteError("unEdExportEpanet:SaveINPFile", ex, String.Empty)
        End Try
    End Sub


#Region "INP File sections"

    ''' <summary>
    ''' Writes one row per enabled v_uzel feature with elevation from dno and base demand from
    ''' potreba; the pattern column is left empty.
    ''' </summary>
    Private Sub GetINPSection_JUNCTIONS(ByRef inp_sb As StringBuilder)
        Try
            ' Negative widths left-align each value and pad it to that many characters; longer
            ' values are not cut. The note follows ';', so EPANET reads it as a comment.
            Dim line As String = "{0,-20}{1,-15}{2,-15}{3,-20};{4}"
            inp_sb.AppendLine("[JUNCTIONS]")
            ' The caption starts with ';' and is therefore a comment line for EPANET; String.Empty
            ' fills the note slot, leaving a bare ';' at the end.
            inp_sb.AppendLine(String.Format(line, ";ID", "Elev", "Demand", "Pattern", String.Empty))

            ' The filter is ENABLED only, so nodes of every SUB_TYPE are written here, including
            ' SUB_TYPE 3 nodes that [EMITTERS] lists again.
            Dim JunctionList As List(Of TypeLib.IFeature) = unEdService.Table("v_uzel").SelectFeatures("ENABLED=True")
            If (JunctionList IsNot Nothing) AndAlso (JunctionList.Count > 0) Then
                Dim elevation As Double = 0.0F
                Dim demand As Double = 0.0F
                Dim note As String = String.Empty
                For i As Integer = 0 To JunctionList.Count - 1
                    ' Values are reset for every node, so a DBNull column is written as 0 rather
                    ' than the previous node's value.
                    elevation = 0.0F
                    demand = 0.0F
                    ' The GetType check tests for DBNull. With Option Strict Off the next line
                    ' converts the Object late; a value that is not numeric throws, the catch logs
                    ' it and the remaining junctions are not written.
                    If (Not JunctionList(i).DataRow("dno").GetType() Is GetType(DBNull)) Then
                        elevation = JunctionList(i).DataRow("dno")
                    End If
                    If (Not JunctionList(i).DataRow("potreba").GetType() Is GetType(DBNull)) Then
                        demand = JunctionList(i).DataRow("potreba")
                        ' Dividing by 86.4 gives l/s as the note says, matching UNITS LPS in
                        ' [OPTIONS]: a potreba of 864 becomes 10, rounded to five decimals below.
                        demand = demand / 86.4 'convert to l/s
                    End If

                    ' The note joins the optional descriptive columns of the feature; an empty
                    ' note leaves just the ';' at the line end.
                    note = GetNoteGlobalFormat(JunctionList(i))

                    ' The ID column is sellaTiaID; elevation keeps two decimals and demand five.
                    inp_sb.AppendLine(String.Format(line,
                                                    JunctionList(i).sellaTiaID,
                                                    GetSQLFormOfNumber(Math.Round(elevation, 2)),
                                                    GetSQLFormOfNumber(Math.Round(demand, 5)),
                                                    String.Empty,
                                                    note))
                Next
            End If
            ' The blank separator is written even when no node matched, so the header and caption
            ' always appear.
            inp_sb.AppendLine()
        Catch ex As Exception
            ' Each section logs under its own name, which tells which block of the file is
            ' incomplete.
            GlobalWriteError("unEdExportEpanet:GetINPSection_JUNCTIONS", ex, String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Writes enabled v_nadrz features with SUB_TYPE 1 as reservoirs, with the fixed head taken
    ''' from tlak_vyska.
    ''' </summary>
    Private Sub GetINPSection_RESERVOIRS(ByRef inp_sb As StringBuilder)
        Try
            Dim line As String = "{0,-20}{1,-15}{2,-20};{3}"
            inp_sb.AppendLine("[RESERVOIRS]")
            inp_sb.AppendLine(String.Format(line, ";ID", "Head", "Pattern", String.Empty))

            ' SUB_TYPE 1 selects reservoirs here; [TANKS] reads SUB_TYPE 2 from the same table.
            Dim ReservoirList As List(Of TypeLib.IFeature) = unEdService.Table("v_nadrz").SelectFeatures("ENABLED=True AND SUB_TYPE=1")
            If (ReservoirList IsNot Nothing) AndAlso (ReservoirList.Count > 0) Then
                Dim Head As Double = 0.0F
                Dim note As String = String.Empty
                For i As Integer = 0 To ReservoirList.Count - 1
                    Head = 0.0F
                    If (Not ReservoirList(i).DataRow("tlak_vyska").GetType() Is GetType(DBNull)) Then
                        ' A DBNull tlak_vyska leaves the head at 0, written as 0 after rounding to
                        ' two decimals.
                        Head = ReservoirList(i).DataRow("tlak_vyska")
                    End If

                    note = GetNoteGlobalFormat(ReservoirList(i))

                    ' The pattern column is always empty, so every reservoir keeps a constant
                    ' head.
                    inp_sb.AppendLine(String.Format(line,
                                                    ReservoirList(i).sellaTiaID,
                                                    GetSQLFormOfNumber(Math.Round(Head, 2)),
                                                    String.Empty,
                                                    note))
                Next
            End If
            inp_sb.AppendLine()
        Catch ex As Exception
            GlobalWriteError("unEdExportEpanet:GetINPSection_RESERVOIRS", ex, String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Writes enabled v_nadrz features with SUB_TYPE 2 as tanks, from dno, the hloubka_ columns,
    ''' prumer and min_objem.
    ''' </summary>
    Private Sub GetINPSection_TANKS(ByRef inp_sb As StringBuilder)
        Try
            ' Unlike the other sections this format has no ';' note slot, so the note goes on its
            ' own comment line above the tank.
            Dim line As String = "{0,-20}{1,-15}{2,-15}{3,-15}{4,-15}{5,-15}{6,-15}{7,-20}"
            inp_sb.AppendLine("[TANKS]")
            inp_sb.AppendLine(String.Format(line, ";ID", "Elevation", "InitLevel", "MinLevel", "MaxLevel", "Diameter", "MinVol", "VolCurve"))

            ' Every tank listed here also gets a coordinate row, since [COORDINATES] reads all
            ' enabled v_nadrz features.
            Dim TankList As List(Of TypeLib.IFeature) = unEdService.Table("v_nadrz").SelectFeatures("ENABLED=True AND SUB_TYPE=2")
            If (TankList IsNot Nothing) AndAlso (TankList.Count > 0) Then
                Dim Elevation As Double = 0.0F
                Dim InitLevel As Double = 0.0F
                Dim MinLevel As Double = 0.0F
                Dim MaxLevel As Double = 0.0F
                Dim Diameter As Double = 0.0F
                Dim MinVol As Double = 0.0F
                Dim note As String = String.Empty
                For i As Integer = 0 To TankList.Count - 1
                    Elevation = 0.0F
                    InitLevel = 0.0F
                    MinLevel = 0.0F
                    MaxLevel = 0.0F
                    Diameter = 0.0F
                    MinVol = 0.0F
                    ' Each of the six values falls back to 0 when its column is DBNull; values are
                    ' reset at the top of every pass.
                    If (Not TankList(i).DataRow("dno").GetType() Is GetType(DBNull)) Then
                        Elevation = TankList(i).DataRow("dno")
                    End If
                    If (Not TankList(i).DataRow("hloubka_start").GetType() Is GetType(DBNull)) Then
                        InitLevel = TankList(i).DataRow("hloubka_start")
                    End If
                    If (Not TankList(i).DataRow("hloubka_min").GetType() Is GetType(DBNull)) Then
                        MinLevel = TankList(i).DataRow("hloubka_min")
                    End If
                    If (Not TankList(i).DataRow("hloubka_max").GetType() Is GetType(DBNull)) Then
                        MaxLevel = TankList(i).DataRow("hloubka_max")
                    End If
                    If (Not TankList(i).DataRow("prumer").GetType() Is GetType(DBNull)) Then
                        Diameter = TankList(i).DataRow("prumer")
                    End If
                    If (Not TankList(i).DataRow("min_objem").GetType() Is GetType(DBNull)) Then
                        MinVol = TankList(i).DataRow("min_objem")
                    End If
                    note = GetNoteGlobalFormat(TankList(i))
                    ' The note is written only when not empty, as a separate line starting with
                    ' ';' just before the tank row it belongs to.
                    If (note.Length > 0) Then inp_sb.AppendLine(";" + note)

                    ' Levels and diameter keep two decimals, MinVol five, and VolCurve stays
                    ' empty, so no volume curve is referenced.
                    inp_sb.AppendLine(String.Format(line,
                                                    TankList(i).sellaTiaID,
                                                    GetSQLFormOfNumber(Math.Round(Elevation, 2)),
                                                    GetSQLFormOfNumber(Math.Round(InitLevel, 2)),
                                                    GetSQLFormOfNumber(Math.Round(MinLevel, 2)),
                                                    GetSQLFormOfNumber(Math.Round(MaxLevel, 2)),
                                                    GetSQLFormOfNumber(Math.Round(Diameter, 2)),
                                                    GetSQLFormOfNumber(Math.Round(MinVol, 5)),
                                                    String.Empty))
                Next
            End If
            inp_sb.AppendLine()
        Catch ex As Exception
            GlobalWriteError("unEdExportEpanet:GetINPSection_TANKS", ex, String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Writes enabled v_potrubi features below SUB_TYPE 2 as pipes, with the end nodes, length,
    ''' diameter, roughness looked up by material, minor loss and status.
    ''' </summary>
    Private Sub GetINPSection_PIPES(ByRef inp_sb As StringBuilder)
        Try
            Dim line As String = "{0,-20}{1,-20}{2,-20}{3,-15}{4,-15}{5,-15}{6,-15}{7,-20};{8}"
            inp_sb.AppendLine("[PIPES]")
            inp_sb.AppendLine(String.Format(line, ";ID", "Node1", "Node2", "Length", "Diameter", "Roughness", "MinorLoss", "Status", String.Empty))

            ' SUB_TYPE<2 keeps ordinary pipes; SUB_TYPE 2 features of the same table are written
            ' in [VALVES].
            Dim PipeList As List(Of TypeLib.IFeature) = unEdService.Table("v_potrubi").SelectFeatures("ENABLED=True AND SUB_TYPE<2")
            If (PipeList IsNot Nothing) AndAlso (PipeList.Count > 0) Then
                Dim MaterialRow() As DataRow = Nothing
                Dim Length As Double = 0.0F
                Dim Diameter As Double = 0.0F
                Dim Roughness As Double = 0.0F
                Dim MinorLoss As Double = 0.0F
                Dim Status As String = String.Empty
                Dim Note As String = String.Empty
                For i As Integer = 0 To PipeList.Count - 1
                    Length = 0.0F
                    Diameter = 0.0F
                    Roughness = 0.0F
                    MinorLoss = 0.0F
                    If (Not PipeList(i).DataRow("delka").GetType() Is GetType(DBNull)) Then
                        ' delka is written as given, rounded to two decimals.
                        Length = PipeList(i).DataRow("delka")
                    End If
                    If (Not PipeList(i).DataRow("prumer").GetType() Is GetType(DBNull)) Then
                        Diameter = PipeList(i).DataRow("prumer")
                        ' prumer is multiplied by 1000 for mm, so 0.15 becomes 150.
                        Diameter = Diameter * 1000 'mm
                    End If
                    If (Not PipeList(i).DataRow("c_material").GetType() Is GetType(DBNull)) Then
                        ' Looks up the material by its nazev equal to the pipe's c_material text;
                        ' single quotes are doubled so the value cannot break the filter
                        ' expression.
                        MaterialRow = unEdService.Table("c_material").DataTable.Select(String.Format("ENABLED=True AND nazev='{0}'", PipeList(i).DataRow("c_material").ToString.Replace("'", "''")))
                        ' Exactly one enabled matching material with a non-null k is required; no
                        ' match or several matches leave the roughness at 0.
                        If (MaterialRow IsNot Nothing) AndAlso (MaterialRow.Length = 1) AndAlso (Not MaterialRow(0).Item("k").GetType() Is GetType(DBNull)) Then
                            Roughness = MaterialRow(0).Item("k")
                            ' k is multiplied by 1000 for mm, so 0.0001 becomes 0.1, written with
                            ' five decimals.
                            Roughness = Roughness * 1000  'mm
                        End If
                    End If
                    If (Not PipeList(i).DataRow("mz").GetType() Is GetType(DBNull)) Then
                        ' mz is the minor loss coefficient written as is; DBNull keeps 0.
                        MinorLoss = PipeList(i).DataRow("mz")
                    End If

                    If (Not PipeList(i).DataRow("c_status").GetType() Is GetType(DBNull)) Then
                        ' Maps c_status to the EPANET status word: 1, 4 and -1 give OPEN, 2 gives
                        ' CLOSED and 3 gives CV.
                        Select Case CInt(PipeList(i).DataRow("c_status"))
                            Case 1, 4, -1
                                Status = "OPEN"
                            Case 2
                                Status = "CLOSED"
                            Case 3
                                Status = "CV"
                            Case Else

                        End Select
                    Else
                        ' A pipe without c_status is written as OPEN.
                        Status = "OPEN"
                    End If

                    Note = GetNoteGlobalFormat(PipeList(i))

                    inp_sb.AppendLine(String.Format(line,
                                                    PipeList(i).sellaTiaID,
                                                    PipeList(i).FromConnection.FeatureID,
                                                    PipeList(i).ToConnection.FeatureID,
                                                    GetSQLFormOfNumber(Math.Round(Length, 2)),
                                                    GetSQLFormOfNumber(Math.Round(Diameter, 2)),
                                                    GetSQLFormOfNumber(Math.Round(Roughness, 5)),
                                                    GetSQLFormOfNumber(Math.Round(MinorLoss, 5)),
                                                    Status,
                                                    Note))
                Next
            End If
            inp_sb.AppendLine()
        Catch ex As Exception
            GlobalWriteError("unEdExportEpanet:GetINPSection_PIPES", ex, String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Writes enabled v_cerpadlo features as pumps, building the parameter text from SubType: POWER
    ''' for 1, HEAD with a curve name for 2.
    ''' </summary>
    Private Sub GetINPSection_PUMPS(ByRef inp_sb As StringBuilder)
        Try
            ' The parameter column has no width, since its text varies in length; the note still
            ' follows ';'.
            Dim line As String = "{0,-20}{1,-20}{2,-20}{3};{4}"
            inp_sb.AppendLine("[PUMPS]")
            inp_sb.AppendLine(String.Format(line, ";ID", "Node1", "Node2", "Parameters", String.Empty))

            Dim PumpList As List(Of TypeLib.IFeature) = unEdService.Table("v_cerpadlo").SelectFeatures("ENABLED=True")
            If (PumpList IsNot Nothing) AndAlso (PumpList.Count > 0) Then
                Dim value As Double = 0.0F
                Dim Parameters As String = String.Empty
                Dim Note As String = String.Empty
                For i As Integer = 0 To PumpList.Count - 1
                    ' SubType is read from the feature, not from a DataRow column, to choose the
                    ' parameter form.
                    Select Case PumpList(i).SubType
                        Case 1
                            ' POWER takes q_konst rounded to five decimals, so a q_konst of 7.5
                            ' gives POWER 7.5.
                            Parameters = "POWER "
                            If (Not PumpList(i).DataRow("q_konst").GetType() Is GetType(DBNull)) Then
                                value = PumpList(i).DataRow("q_konst")
                                Parameters = Parameters + GetSQLFormOfNumber(Math.Round(value, 5))
                            Else
                                ' A missing q_konst writes POWER 0.
                                Parameters = Parameters + "0"
                            End If

                        Case 2
                            ' HEAD needs a curve ID, taken from c_qh_nazev; [CURVES] writes the
                            ' points of each such name.
                            Parameters = "HEAD "
                            'The curve name is required. 
                            If (Not PumpList(i).DataRow("c_qh_nazev").GetType() Is GetType(DBNull)) AndAlso (PumpList(i).DataRow("c_qh_nazev").ToString.Length > 0) Then
                                Parameters = Parameters + PumpList(i).DataRow("c_qh_nazev").ToString
                            Else
                                ' When c_qh_nazev is empty or DBNull a ? is written after HEAD.
                                Parameters = Parameters + "?"
                            End If

                            If (Not PumpList(i).DataRow("rychlost").GetType() Is GetType(DBNull)) Then
                                value = PumpList(i).DataRow("rychlost")
                                ' SPEED is added only when rychlost is present, rounded to two
                                ' decimals, giving for example HEAD C1 SPEED 1.
                                Parameters = Parameters + " SPEED " + GetSQLFormOfNumber(Math.Round(value, 2))
                                'PATTERN
                                If (Not PumpList(i).DataRow("c_ts_nazev").GetType() Is GetType(DBNull)) AndAlso (PumpList(i).DataRow("c_ts_nazev").ToString.Length > 0) Then
                                    ' PATTERN is added only inside the SPEED branch, so a pump
                                    ' without rychlost gets no pattern even when c_ts_nazev is
                                    ' set.
                                    Parameters = Parameters + " PATTERN " + PumpList(i).DataRow("c_ts_nazev").ToString
                                End If
                            End If
                        Case Else

                    End Select

                    Note = GetNoteGlobalFormat(PumpList(i))

                    ' End nodes use FeatureID of the connections, as in [PIPES].
                    inp_sb.AppendLine(String.Format(line,
                                                    PumpList(i).sellaTiaID,
                                                    PumpList(i).FromConnection.FeatureID,
                                                    PumpList(i).ToConnection.FeatureID,
                                                    Parameters,
                                                    Note))
                Next
            End If
            inp_sb.AppendLine()
        Catch ex As Exception
            GlobalWriteError("unEdExportEpanet:GetINPSection_PUMPS", ex, String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Writes enabled v_potrubi features with SUB_TYPE 2 as valves, with diameter, type from
    ''' c_typ_uzaver, setting from vypocet_hodnota and minor loss from mz.
    ''' </summary>
    Private Sub GetINPSection_VALVES(ByRef inp_sb As StringBuilder)
        Try
            ' The Type column is only ten characters wide, enough for the three-letter EPANET
            ' valve codes.
            Dim line As String = "{0,-20}{1,-20}{2,-20}{3,-15}{4,-10}{5,-20}{6,-15};{7}"
            inp_sb.AppendLine("[VALVES]")
            inp_sb.AppendLine(String.Format(line, ";ID", "Node1", "Node2", "Diameter", "Type", "Setting", "MinorLoss", String.Empty))

            ' SUB_TYPE 2 selects valves; the pipe section took the lower subtypes of the same
            ' table.
            Dim ValveList As List(Of TypeLib.IFeature) = unEdService.Table("v_potrubi").SelectFeatures("ENABLED=True AND SUB_TYPE=2")
            If (ValveList IsNot Nothing) AndAlso (ValveList.Count > 0) Then
                Dim Diameter As Double = 0.0F
                Dim Setting As Double = 0.0F
                Dim MinorLoss As Double = 0.0F
                Dim Type As String = String.Empty
                Dim vValue As String = String.Empty
                Dim Note As String = String.Empty

                For i As Integer = 0 To ValveList.Count - 1
                    Diameter = 0.0F
                    Setting = 0.0F
                    MinorLoss = 0.0F
                    Type = String.Empty
                    vValue = String.Empty

                    If (Not ValveList(i).DataRow("prumer").GetType() Is GetType(DBNull)) Then
                        Diameter = ValveList(i).DataRow("prumer")
                        ' prumer times 1000 for mm, as for pipes: 0.2 becomes 200.
                        Diameter = Diameter * 1000 'mm
                    End If

                    'TYPE
                    If (Not ValveList(i).DataRow("c_typ_uzaver").GetType() Is GetType(DBNull)) Then
                        ' Maps c_typ_uzaver to the valve code: -1 and 1 give PRV, then 2 to 6 give
                        ' PSV, PBV, FCV, TCV and GPV.
                        Select Case CInt(ValveList(i).DataRow("c_typ_uzaver"))
                            Case -1, 1
                                Type = "PRV"
                            Case 2
                                Type = "PSV"
                            Case 3
                                Type = "PBV"
                            Case 4
                                Type = "FCV"
                            Case 5
                                Type = "TCV"
                            Case 6
                                Type = "GPV"
                            Case Else
                        End Select
                    Else
                        ' A valve without c_typ_uzaver is written as PRV.
                        Type = "PRV"
                    End If

                    'SETTING
                    If (Not ValveList(i).DataRow("vypocet_hodnota").GetType() Is GetType(DBNull)) Then
                        ' vypocet_hodnota is the valve setting; DBNull gives 0.
                        Setting = ValveList(i).DataRow("vypocet_hodnota")
                    Else
                        Setting = 0.0
                    End If

                    If String.Equals(Type, "GPV") Then
                        ' For GPV the setting column gets the fixed text ID_head_loss_curve
                        ' instead of a number.
                        vValue = "ID_head_loss_curve"
                    Else
                        ' Other types write the setting rounded to five decimals.
                        vValue = GetSQLFormOfNumber(Math.Round(Setting, 5))
                    End If

                    'Minor Loss
                    If (Not ValveList(i).DataRow("mz").GetType() Is GetType(DBNull)) Then
                        MinorLoss = ValveList(i).DataRow("mz")
                    Else
                        ' A missing mz gives a minor loss of 0.
                        MinorLoss = 0.0
                    End If

                    Note = GetNoteGlobalFormat(ValveList(i))

                    ' Diameter keeps two decimals and minor loss five, as in [PIPES].
                    inp_sb.AppendLine(String.Format(line,
                                                    ValveList(i).sellaTiaID,
                                                    ValveList(i).FromConnection.FeatureID,
                                                    ValveList(i).ToConnection.FeatureID,
                                                    GetSQLFormOfNumber(Math.Round(Diameter, 2)),
                                                    Type,
                                                    vValue,
                                                    GetSQLFormOfNumber(Math.Round(MinorLoss, 5)),
                                                    Note))
                Next
            End If
            inp_sb.AppendLine()
        Catch ex As Exception
            GlobalWriteError("unEdExportEpanet:GetINPSection_VALVES", ex, String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the flow coefficient of every enabled v_uzel node with SUB_TYPE 3; these nodes are
    ''' already in [JUNCTIONS].
    ''' </summary>
    Private Sub GetINPSection_EMITTERS(ByRef inp_sb As StringBuilder)
        Try
            Dim line As String = "{0,-20}{1,-15};{2}"
            inp_sb.AppendLine("[EMITTERS]")
            inp_sb.AppendLine(String.Format(line, ";ID", "Flow Coeff.", String.Empty))

            ' Only SUB_TYPE 3 nodes get an emitter row; other junctions have none.
            Dim EmitterList As List(Of TypeLib.IFeature) = unEdService.Table("v_uzel").SelectFeatures("ENABLED=True AND SUB_TYPE=3")
            If (EmitterList IsNot Nothing) AndAlso (EmitterList.Count > 0) Then
                Dim FlowCoeff As Double = 0.0F
                Dim Note As String = String.Empty
                For i As Integer = 0 To EmitterList.Count - 1
                    FlowCoeff = 0.0F
                    If (Not EmitterList(i).DataRow("koef_prutoku").GetType() Is GetType(DBNull)) Then
                        ' koef_prutoku is written with five decimals; DBNull gives 0.
                        FlowCoeff = EmitterList(i).DataRow("koef_prutoku")
                    End If
                    Note = GetNoteGlobalFormat(EmitterList(i))
                    ' The row ID is sellaTiaID, the same ID used in [JUNCTIONS].
                    inp_sb.AppendLine(String.Format(line, EmitterList(i).sellaTiaID, GetSQLFormOfNumber(Math.Round(FlowCoeff, 5)), Note))
                Next
            End If
            inp_sb.AppendLine()
        Catch ex As Exception
            GlobalWriteError("unEdExportEpanet:GetINPSection_EMITTERS", ex, String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the points of every distinct pump curve named by enabled HEAD pumps, reading the
    ''' values through CommonData by curve name.
    ''' </summary>
    Private Sub GetINPSection_CURVES(ByRef inp_sb As StringBuilder)
        Try
            Dim line As String = "{0,-20}{1,-15}{2,-15}"
            inp_sb.AppendLine("[CURVES]")
            inp_sb.AppendLine(String.Format(line, ";ID", "X-Value", "Y-Value"))

            ' A new CommonData is created for this section alone; [PATTERNS] makes its own.
            Dim CommonDataService As New CommonData
            Dim CurveValues As List(Of List(Of Double)) = Nothing
            ' Uses DataTable.Select on the raw rows with the same SUB_TYPE=2 filter that gives
            ' HEAD pumps in [PUMPS], so only curves those pumps name are written.
            Dim list As DataRow() = unEdService.Table("v_cerpadlo").DataTable.Select("ENABLED=True AND SUB_TYPE=2")
            If (list IsNot Nothing) AndAlso (list.Length > 0) Then
                Dim LastIndex As Integer = list.Length - 1
                Dim HQFunction As String = String.Empty
                ' Names already written are kept here, so a curve shared by several pumps is
                ' written once.
                Dim HQExportList As New List(Of String)
                For i As Integer = 0 To LastIndex

                    If (Not list(i).Item("c_qh_nazev").GetType() Is GetType(DBNull)) Then
                        HQFunction = list(i).Item("c_qh_nazev").ToString

                        If (Not HQExportList.Contains(HQFunction)) Then
                            HQExportList.Add(HQFunction)

                            ' On a True result the code reads CurveValues(0) and CurveValues(1) as
                            ' two parallel lists of equal length.
                            If (CommonDataService.GetRelationData(HQFunction, enumDataType.HQ, CurveValues)) Then
                                ' A comment line ;PUMP: is written before each curve's points.
                                inp_sb.AppendLine(";PUMP:")
                                ' Points are written from the last index down to the first, X
                                ' being 1000 times list 1 and Y list 0: lists (0)=[50,40] and
                                ' (1)=[0.01,0.02] give rows 20 40 and then 10 50.
                                For n As Integer = CurveValues(0).Count - 1 To 0 Step -1
                                    inp_sb.AppendLine(String.Format(line,
                                                                    HQFunction,
                                                                    GetSQLFormOfNumber(1000 * CurveValues(1)(n)),
                                                                    GetSQLFormOfNumber(CurveValues(0)(n))))
                                Next
                            End If
                        End If

                    End If
                Next
            End If

            inp_sb.AppendLine()
        Catch ex As Exception
            GlobalWriteError("unEdExportEpanet:GetINPSection_CURVES", ex, String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every pattern known to CommonData, each preceded by a comment line with its name and
    ''' its multipliers split into rows of at most six.
    ''' </summary>
    Private Sub GetINPSection_PATTERNS(ByRef inp_sb As StringBuilder)
        Try
            Dim pattern_title As String = "{0,-20}{1}"
            inp_sb.AppendLine("[PATTERNS]")
            inp_sb.AppendLine(String.Format(pattern_title, ";ID", "Multipliers"))

            Dim CommonDataService As New CommonData
            Dim PatternValues As List(Of List(Of Double)) = Nothing
            Dim pattern_line As String = "{0,-20}"
            Dim n As Integer = 0
            ' The list of pattern names comes from CommonData, not from the features, so unused
            ' patterns are written too.
            Dim PatternList As List(Of String) = CommonDataService.GetListOfRelationData(enumDataType.Pattern)
            If (PatternList IsNot Nothing) AndAlso (PatternList.Count > 0) Then
                For i As Integer = 0 To PatternList.Count - 1

                    ' Only patterns whose values are found are written; otherwise nothing is added
                    ' for that name.
                    If (CommonDataService.GetRelationData(PatternList(i), enumDataType.Pattern, PatternValues)) Then
                        inp_sb.AppendLine(String.Format(";{0}", PatternList(i)))
                        ' n is the last index of the multiplier list PatternValues(1).
                        n = PatternValues(1).Count - 1
                        For m As Integer = 0 To n
                            inp_sb.AppendFormat(pattern_line, PatternList(i))
                            ' Writes up to six values per row, the bounds m to m+5 being fixed
                            ' when the inner loop starts. With 14 values rows hold indexes 0–5,
                            ' 6–11 and 12–13.
                            For p As Integer = m To m + 5
                                If (p <= n) Then
                                    ' Setting m to the last written index makes the outer Next
                                    ' move on to the first unwritten one, so no value is repeated
                                    ' or skipped.
                                    m = p
                                    inp_sb.AppendFormat("{0,-15}", GetSQLFormOfNumber(Math.Round(PatternValues(1)(m), 5)))
                                End If
                            Next
                            ' Ends the row begun with the pattern name, each row repeating the ID
                            ' as EPANET expects for long patterns.
                            inp_sb.AppendLine()
                        Next
                    End If

                    ' The list is cleared before the next name is looked up.
                    PatternValues.Clear()
                Next
            End If
            inp_sb.AppendLine()
        Catch ex As Exception
            GlobalWriteError("unEdExportEpanet:GetINPSection_PATTERNS", ex, String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Writes CLOSED for every enabled link whose c_status is 2, first pipes and valves from
    ''' v_potrubi, then pumps from v_cerpadlo.
    ''' </summary>
    Private Sub GetINPSection_STATUS(ByRef inp_sb As StringBuilder)
        Try
            Dim line As String = "{0,-20}{1,-20}"
            inp_sb.AppendLine("[STATUS]")
            inp_sb.AppendLine(String.Format(line, ";Link", "Status/Setting"))

            ' The filter has no SUB_TYPE term, so valves with c_status 2 are included as well as
            ' pipes.
            Dim LinkList As List(Of TypeLib.IFeature) = unEdService.Table("v_potrubi").SelectFeatures("ENABLED=True AND c_status=2")
            If (LinkList IsNot Nothing) AndAlso (LinkList.Count > 0) Then
                ' The status text is fixed, since only c_status 2 is selected.
                Dim Status As String = "CLOSED"
                For i As Integer = 0 To LinkList.Count - 1
                    inp_sb.AppendLine(String.Format(line, LinkList(i).sellaTiaID, Status))
                Next
            End If

            ' The same list variable is reused for pumps; pump rows follow the pipe and valve
            ' rows.
            LinkList = unEdService.Table("v_cerpadlo").SelectFeatures("ENABLED=True AND c_status=2")
            If (LinkList IsNot Nothing) AndAlso (LinkList.Count > 0) Then
                Dim Status As String = "CLOSED"
                For i As Integer = 0 To LinkList.Count - 1
                    inp_sb.AppendLine(String.Format(line, LinkList(i).sellaTiaID, Status))
                Next
            End If

            inp_sb.AppendLine()
        Catch ex As Exception
            GlobalWriteError("unEdExportEpanet:GetINPSection_STATUS", ex, String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Writes simple controls from control_simple, one LINK line per row, using the index columns
    ''' c_condition, c_link_status and c_node_status to pick keywords from the lists below.
    ''' </summary>
    Private Sub GetINPSection_CONTROLS(ByRef inp_sb As StringBuilder)
        Try

            ' Without a control_simple table the whole section, header included, is left out.
            If (unEdService.Tables.ContainsKey("control_simple")) Then

                Dim DT As DataTable = unEdService.Table("control_simple").DataTable
                ' With no rows the header is also left out.
                If (DT.Rows.Count > 0) Then

                    inp_sb.AppendLine("[CONTROLS]")

                    ' c_condition indexes this list: 0 gives IF NODE, 1 AT TIME and 2 AT
                    ' CLOCKTIME; an index beyond 2 throws and ends the section.
                    Dim conditions As New List(Of String) From {
                        "IF NODE",
                        "AT TIME",
                        "AT CLOCKTIME"
                    }

                    ' c_link_status indexes this list; 0 gives OPEN and 1 CLOSED.
                    Dim links As New List(Of String) From {
                        "OPEN",
                        "CLOSED",
                        "pump speed setting",
                        "control valve setting"
                    }

                    ' c_node_status 0 gives ABOVE and 1 gives BELOW.
                    Dim nodes As New List(Of String) From {
                        "ABOVE",
                        "BELOW"
                    }

                    Dim rowCount As Integer = DT.Rows.Count - 1
                    ' When link_settings exists, a c_link_status above 1 writes its value in place
                    ' of a word from the links list.
                    If (DT.Columns.Contains("link_settings")) Then

                        For i As Integer = 0 To rowCount
                            ' c_condition 0 is the node form, with node, ABOVE or BELOW and
                            ' node_value; other conditions use time_value.
                            If (Integer.Parse(DT.Rows(i).Item("c_condition").ToString) = 0) Then

                                ' Status 2 and above take the numeric setting text from
                                ' link_settings.
                                If (Integer.Parse(DT.Rows(i).Item("c_link_status").ToString) > 1) Then

                                    ' A row with link P1, link_settings 0.8, node N1,
                                    ' c_node_status 1 and node_value 20 gives LINK P1 0.8 IF NODE
                                    ' N1 BELOW 20.
                                    inp_sb.AppendLine(String.Format("LINK {0} {1} {2} {3} {4} {5}",
                                                                    DT.Rows(i).Item("link").ToString,
                                                                    DT.Rows(i).Item("link_settings").ToString,
                                                                    conditions(Integer.Parse(DT.Rows(i).Item("c_condition").ToString)),
                                                                    DT.Rows(i).Item("node").ToString,
                                                                    nodes(Integer.Parse(DT.Rows(i).Item("c_node_status").ToString)),
                                                                    GetSQLFormOfNumber(DT.Rows(i).Item("node_value").ToString)))

                                Else

                                    ' For status 0 or 1 the link word comes from the list: LINK P1
                                    ' OPEN IF NODE N1 ABOVE 20.
                                    inp_sb.AppendLine(String.Format("LINK {0} {1} {2} {3} {4} {5}",
                                                                    DT.Rows(i).Item("link").ToString,
                                                                    links(Integer.Parse(DT.Rows(i).Item("c_link_status").ToString)),
                                                                    conditions(Integer.Parse(DT.Rows(i).Item("c_condition").ToString)),
                                                                       DT.Rows(i).Item("node").ToString,
                                                                       nodes(Integer.Parse(DT.Rows(i).Item("c_node_status").ToString)),
                                                                       GetSQLFormOfNumber(DT.Rows(i).Item("node_value").ToString)))

                                End If


                            Else

                                ' Time forms end with time_value as stored, such as LINK P1 CLOSED
                                ' AT TIME 6.
                                If (Integer.Parse(DT.Rows(i).Item("c_link_status").ToString) > 1) Then

                                    inp_sb.AppendLine(String.Format("LINK {0} {1} {2} {3}",
                                                                    DT.Rows(i).Item("link").ToString,
                                                                    DT.Rows(i).Item("link_settings").ToString,
                                                                    conditions(Integer.Parse(DT.Rows(i).Item("c_condition").ToString)),
                                                                    DT.Rows(i).Item("time_value").ToString))

                                Else

                                    ' Same time form with OPEN or CLOSED from the list.
                                    inp_sb.AppendLine(String.Format("LINK {0} {1} {2} {3}",
                                                                    DT.Rows(i).Item("link").ToString,
                                                                    links(Integer.Parse(DT.Rows(i).Item("c_link_status").ToString)),
                                                                    conditions(Integer.Parse(DT.Rows(i).Item("c_condition").ToString)),
                                                                    DT.Rows(i).Item("time_value").ToString))

                                End If
                            End If

                        Next

                    Else

                        ' Without link_settings every status is looked up in the links list,
                        ' including 2 and 3.
                        For i As Integer = 0 To rowCount

                            If (Integer.Parse(DT.Rows(i).Item("c_condition").ToString) = 0) Then
                                inp_sb.AppendLine(String.Format("LINK {0} {1} {2} {3} {4} {5}",
                                                                DT.Rows(i).Item("link").ToString,
                                                                links(Integer.Parse(DT.Rows(i).Item("c_link_status").ToString)),
                                                                conditions(Integer.Parse(DT.Rows(i).Item("c_condition").ToString)),
                                                                DT.Rows(i).Item("node").ToString,
                                                                nodes(Integer.Parse(DT.Rows(i).Item("c_node_status").ToString)),
                                                                GetSQLFormOfNumber(DT.Rows(i).Item("node_value").ToString)))
                            Else

                                inp_sb.AppendLine(String.Format("LINK {0} {1} {2} {3}",
                                                                DT.Rows(i).Item("link").ToString,
                                                                links(Integer.Parse(DT.Rows(i).Item("c_link_status").ToString)),
                                                                conditions(Integer.Parse(DT.Rows(i).Item("c_condition").ToString)),
                                                                DT.Rows(i).Item("time_value").ToString))

                            End If

                        Next

                    End If

                    ' The blank separator is written only when the header was.
                    inp_sb.AppendLine()

                End If

            End If

        Catch ex As Exception
            GlobalWriteError("unEdExportEpanet:GetINPSection_CONTROLS", ex, String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Writes rule-based controls from control_rule_based, grouping rows by rule_id and writing
    ''' each enabled rule's lines in rule_seq order.
    ''' </summary>
    Private Sub GetINPSection_RULES(ByRef inp_sb As StringBuilder)
        Try
            ' A missing table leaves the section out entirely.
            If (unEdService.Tables.ContainsKey("control_rule_based")) Then

                Dim DT As DataTable = unEdService.Table("control_rule_based").DataTable
                If (DT.Rows.Count > 0) Then

                    ' Gives distinct pairs of rule_id and ENABLED, so a rule appears once per
                    ' ENABLED value whatever its number of lines.
                    Dim rules_ids As DataTable = DT.DefaultView.ToTable(True, "rule_id", "ENABLED")
                    If (rules_ids.Rows.Count > 0) Then

                        ' Only enabled pairs are kept, so each rule_id occurs here at most once.
                        Dim rules As DataRow() = rules_ids.Select("ENABLED=true")
                        If (rules IsNot Nothing) AndAlso (rules.Length > 0) Then

                            Dim IDs As New List(Of String)
                            For i As Integer = 0 To rules.Length - 1

                                ' IDs follow the order of the distinct table, which keeps the
                                ' first appearance of each pair in the source rows.
                                IDs.Add(rules(i).Item("rule_id").ToString)

                            Next

                            ' The header is written only when at least one enabled rule exists.
                            inp_sb.AppendLine("[RULES]")

                            For x As Integer = 0 To IDs.Count - 1

                                ' Single quotes in the ID are doubled for the filter; rows come
                                ' back sorted by rule_seq.
                                rules = DT.Select(String.Format("rule_id='{0}' AND ENABLED=true", IDs(x).Replace("'", "''")), "rule_seq ASC")
                                If (rules IsNot Nothing) AndAlso (rules.Length > 0) Then

                                    ' Each rule starts with RULE and its ID, followed by its
                                    ' lines.
                                    inp_sb.AppendLine(String.Format("RULE {0}", IDs(x)))
                                    For i As Integer = 0 To rules.Length - 1

                                        ' rule_line is copied as stored, so each row must already
                                        ' hold valid EPANET rule text such as an IF or THEN
                                        ' clause.
                                        inp_sb.AppendLine(rules(i).Item("rule_line").ToString)

                                    Next

                                End If


                            Next

                            ' One blank line closes the whole section, not each rule.
                            inp_sb.AppendLine()
                        End If


                    End If

                End If

            End If

        Catch ex As Exception
            GlobalWriteError("unEdExportEpanet:GetINPSection_RULES", ex, String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one demand row per enabled inflow, plus an optional extra one. A [DEMANDS] row replaces
    ''' the junction's demand of [JUNCTIONS], so each junction named here gets its own demand first.
    ''' </summary>
    Private Sub GetINPSection_DEMANDS(ByRef inp_sb As StringBuilder, Optional ByVal junction_add_demand_id As String = "", Optional ByVal dAddDemand As Single = 0.0F)
        ' The section always has its header and caption, even with no inflows.
        Try
            Dim line As String = "{0,-20}{1,-15}{2,-20};{3}"
            inp_sb.AppendLine("[DEMANDS]")
            inp_sb.AppendLine(String.Format(line, ";Junction", "Demand", "Pattern", "Category"))

            ' Inflows come from uzlovy_vtok; each is tied to a node through ToConnection.
            Dim DemandList As List(Of TypeLib.IFeature) = unEdService.Table("uzlovy_vtok").SelectFeatures("ENABLED=True")
            ' Shared with AppendJunctionDemand to remember which junctions already got their own
            ' demand row.
            Dim junctions As New List(Of String)
            If (DemandList IsNot Nothing) AndAlso (DemandList.Count > 0) Then
                Dim demand As Double = 0.0F
                Dim pattern As String = String.Empty
                Dim category As String = String.Empty
                For i As Integer = 0 To DemandList.Count - 1

                    ' Inflows without a valid target node, or into another network's node (a sewer
                    ' manhole), are skipped. Each row is keyed by that node's FeatureID.
                    If (DemandList(i).ToConnection IsNot Nothing) AndAlso (DemandList(i).ToConnection.IsValid) AndAlso DemandList(i).ToConnection.FeatureTable.Equals("v_uzel") Then
                        AppendJunctionDemand(inp_sb, line, DemandList(i).ToConnection.FeatureID, junctions)
                        demand = 0.0F
                        pattern = String.Empty
                        category = String.Empty

                        If (Not DemandList(i).DataRow("q_konst").GetType() Is GetType(DBNull)) Then
                            demand = DemandList(i).DataRow("q_konst")
                            ' q_konst divided by 86.4 as in [JUNCTIONS]: 432 becomes 5.
                            demand = demand / 86.4

                        End If

                        ' Only SubType 2 inflows carry a pattern, taken from c_ts_nazev; others
                        ' use the default pattern.
                        If (DemandList(i).SubType = 2) Then
                            If (Not DemandList(i).DataRow("c_ts_nazev").GetType() Is GetType(DBNull)) Then
                                pattern = DemandList(i).DataRow("c_ts_nazev").ToString
                            End If
                        End If

                        'Category
                        If (Not DemandList(i).DataRow("c_kategorie").GetType() Is GetType(DBNull)) Then

                            ' The category name is looked up in c_kategorie; no unique match gives
                            ' an empty category.
                            category = GetDemandCategory(CInt(DemandList(i).DataRow("c_kategorie")))

                        End If

                        ' Rows are keyed by the target node's FeatureID, with the category after
                        ' ';'.
                        inp_sb.AppendLine(String.Format(line,
                                                        DemandList(i).ToConnection.FeatureID,
                                                        GetSQLFormOfNumber(Math.Round(demand, 5)),
                                                        pattern,
                                                        category))

                    End If


                Next

                ' The extra demand sits inside the non-empty check, so it is written only when at
                ' least one enabled inflow exists.
                If (dAddDemand <> 0.0F) Then

                    AppendJunctionDemand(inp_sb, line, junction_add_demand_id, junctions)
                    ' dAddDemand is written as given, without the 86.4 division, with ADD_DATA
                    ' after ';'.
                    inp_sb.AppendLine(String.Format(line,
                                                    junction_add_demand_id,
                                                    GetSQLFormOfNumber(Math.Round(dAddDemand, 5)),
                                    String.Empty,
                                    "ADD_DATA"))

                End If

            End If

            inp_sb.AppendLine()
        Catch ex As Exception
            GlobalWriteError("unEdExportEpanet:GetINPSection_DEMANDS", ex, String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' The junction's own demand (potreba, as in [JUNCTIONS]) as a [DEMANDS] row, once per junction.
    ''' </summary>
    Private Sub AppendJunctionDemand(ByRef inp_sb As StringBuilder, ByVal line As String, ByVal junction_id As String, ByVal junctions As List(Of String))
        ' The ID is recorded before the lookup, so a junction that is missing or has no potreba is
        ' not looked up again.
        If junctions.Contains(junction_id) Then Exit Sub
        junctions.Add(junction_id)
        ' The junction is found by FeatureID, the same key the demand rows use.
        Dim junction As TypeLib.IFeature = unEdService.Table("v_uzel").Feature(junction_id)
        If (junction IsNot Nothing) AndAlso (Not junction.DataRow("potreba").GetType() Is GetType(DBNull)) Then
            ' potreba 864 gives a row of 10. With two inflows into J1 the rows are J1 10, then one
            ' row for each inflow.
            inp_sb.AppendLine(String.Format(line, junction_id, GetSQLFormOfNumber(Math.Round(CDbl(junction.DataRow("potreba")) / 86.4, 5)), String.Empty, String.Empty))
        End If
    End Sub

    ''' <summary>
    ''' Writes [OPTIONS] from the settings passed in; there is no Try here, so an exception reaches
    ''' the catch in SaveEPANET_INPFile and no file is written.
    ''' </summary>
    Private Sub GetINPSection_OPTIONS(ByRef inp_sb As StringBuilder, ByVal HydraulicCalculationAuthor As Integer, ByVal DefaultPattern As String, ByVal DemandMultiplier As Double)
        inp_sb.AppendLine("[OPTIONS]")
        'Define internal units
        inp_sb.AppendLine("UNITS          LPS")

        'Define Head Loss
        If (HydraulicCalculationAuthor = 0) Then

            ' calculation_author 0 selects the D-W head loss formula.
            inp_sb.AppendLine("HEADLOSS       D-W")

        ElseIf (HydraulicCalculationAuthor = 1) Then

            ' 1 selects C-M; any other value writes no HEADLOSS line.
            inp_sb.AppendLine("HEADLOSS       C-M")

        End If

        ' The quality line is fixed and does not depend on the settings.
        inp_sb.AppendLine("QUALITY     Age mg/L")
        ' The UNBALANCED line is fixed text.
        inp_sb.AppendLine("UNBALANCED  CONTINUE  10 ")

        'export default pattern name, if is set and we define duration
        If (DefaultPattern.Length > 0) Then
            ' Written only when a default pattern is set; SaveEPANET_INPFile clears it for zero
            ' duration.
            inp_sb.AppendLine("PATTERN        " + DefaultPattern)
        End If

        'Demand Multiplier
        inp_sb.AppendLine("DEMAND MULTIPLIER   " + GetSQLFormOfNumber(DemandMultiplier))

        ' GetSQLFormOfNumber formats the multiplier for the DEMAND MULTIPLIER line above.
        inp_sb.AppendLine()
    End Sub

    ''' <summary>
    ''' Writes [TIMES] from the parsed settings; the quality step is derived from the hydraulic
    ''' step. No Try, so errors stop the export.
    ''' </summary>
    Private Sub GetINPSection_TIMES(ByRef inp_sb As StringBuilder,
                                    ByVal CalcDuration As TimeSpan,
                                    ByVal CalcStep As TimeSpan,
                                    ByVal PatternStep As TimeSpan,
                                    ByVal ReportStep As TimeSpan)

        inp_sb.AppendLine("[TIMES]")

        ' Zero duration writes DURATION 0.
        If (CalcDuration.TotalMinutes = 0) Then
            inp_sb.AppendLine("DURATION            0")
        Else
            ' Otherwise hours include whole days: 1 day 2 hours 30 minutes gives 26:30; seconds
            ' are dropped.
            inp_sb.AppendLine("DURATION            " + String.Format("{0}:{1}", (CalcDuration.Days * 24) + CalcDuration.Hours, CalcDuration.Minutes))
        End If

        ' The hh:mm format shows only hours and minutes of the step.
        inp_sb.AppendLine("HYDRAULIC TIMESTEP  " + CalcStep.ToString("hh\:mm"))

        Dim days As Integer = 0
        Dim hour As Integer = 0
        Dim minutes As Integer = 0
        Dim seconds As Integer = 0
        ' The quality step is a tenth of the hydraulic step, split below into days, hours and
        ' minutes.
        Dim dvalue As Double = CalcStep.TotalSeconds
        'relevat quality step
        dvalue = dvalue / 10
        If ((dvalue >= (24 * 3600))) Then
            ' Fix truncates, so only whole units are taken at each level.
            days = CType(Fix(dvalue / (24 * 3600)), Integer)
            dvalue = dvalue - (days * (24 * 3600))
        End If
        If ((dvalue >= 3600)) Then
            hour = CType(Fix(dvalue / (3600)), Integer)
            dvalue = dvalue - (hour * 3600)
        End If
        If ((dvalue >= 60)) Then
            minutes = CType(Fix(dvalue / 60), Integer)
            dvalue = dvalue - (minutes * 60)
        End If
        ' A step under one minute is raised to one minute: a 5-minute hydraulic step gives 30 s,
        ' written as 00:01.
        If ((days = 0) AndAlso (hour = 0) AndAlso (minutes = 0)) Then
            minutes = 1
        End If
        ' seconds stays 0, so leftover seconds are dropped: a 12-hour step gives 4320 s, that is 1
        ' hour 12 minutes, written 01:12.
        Dim qualityStep As New TimeSpan(days, hour, minutes, seconds)

        inp_sb.AppendLine("QUALITY TIMESTEP    " + qualityStep.ToString("hh\:mm"))
        inp_sb.AppendLine("PATTERN TIMESTEP    " + PatternStep.ToString("hh\:mm"))
        ' Patterns and reporting both start at time zero.
        inp_sb.AppendLine("PATTERN START       0:00")
        inp_sb.AppendLine("REPORT TIMESTEP     " + ReportStep.ToString("hh\:mm"))
        inp_sb.AppendLine("REPORT START        0:00")

        inp_sb.AppendLine()
    End Sub

    ''' <summary>
    ''' Writes [REPORT] with a .rpt name derived from strFileName and, by duration, full tables or
    ''' summaries only.
    ''' </summary>
    Private Sub GetINPSection_REPORT(ByRef inp_sb As StringBuilder, ByVal strFileName As String, ByVal calcDuration As TimeSpan)
        inp_sb.AppendLine("[REPORT]")
        ' PAGESIZE 0 sets no page length.
        inp_sb.AppendLine("PAGESIZE  0")

        'file report 
        Dim iLastSeparatorIndex As Integer = strFileName.LastIndexOfAny({"\"c, "/"c})
        ' Keeps only the name after the last backslash or slash and replaces its last four characters with
        ' ".rpt", expecting a three-letter extension: C:\data\net.inp becomes net.rpt. A name
        ' shorter than four characters throws and ends the export.
        strFileName = strFileName.Substring(iLastSeparatorIndex + 1)
        strFileName = strFileName.Substring(0, strFileName.Length - 4)
        strFileName = strFileName + ".rpt"

        ' Only the bare name is written, so the report location is not fixed by this line.
        inp_sb.AppendLine("FILE      " + strFileName)

        ' Zero duration writes every node and link with its precision; longer runs write status
        ' and summary but no node or link tables.
        If (calcDuration.TotalMinutes = 0) Then
            inp_sb.AppendLine("STATUS    NO")
            inp_sb.AppendLine("SUMMARY   NO")
            inp_sb.AppendLine("ENERGY    YES")
            inp_sb.AppendLine("NODES     ALL")
            inp_sb.AppendLine("LINKS     ALL")
            inp_sb.AppendLine("DEMAND    YES")
            inp_sb.AppendLine("DEMAND    PRECISION 3")
            inp_sb.AppendLine("HEAD      YES")
            inp_sb.AppendLine("HEAD      PRECISION 1")
            inp_sb.AppendLine("PRESSURE  YES")
            inp_sb.AppendLine("PRESSURE  PRECISION 1")
            inp_sb.AppendLine("QUALITY   YES")
            inp_sb.AppendLine("QUALITY   PRECISION 2")
            inp_sb.AppendLine("FLOW      YES")
            inp_sb.AppendLine("FLOW      PRECISION 3")
            inp_sb.AppendLine("VELOCITY  YES")
            inp_sb.AppendLine("VELOCITY  PRECISION 3")
            inp_sb.AppendLine("HEADLOSS  YES")
            inp_sb.AppendLine("HEADLOSS  PRECISION 5")
        Else
            ' For timed runs ENERGY stays on, like the zero-duration branch.
            inp_sb.AppendLine("STATUS    YES")
            inp_sb.AppendLine("SUMMARY   YES")
            inp_sb.AppendLine("ENERGY    YES")
            inp_sb.AppendLine("NODES     NONE")
            inp_sb.AppendLine("LINKS     NONE")
        End If


        inp_sb.AppendLine()
    End Sub

    ''' <summary>
    ''' Writes the first vertex of every enabled node, first v_uzel nodes and then all v_nadrz
    ''' reservoirs and tanks.
    ''' </summary>
    Private Sub GetINPSection_COORDINATES(ByRef inp_sb As StringBuilder)
        Try
            Dim line As String = "{0,-20}{1,-15}{2,-15}"
            inp_sb.AppendLine("[COORDINATES]")
            inp_sb.AppendLine(String.Format(line, ";Node", "X-Coord", "Y-Coord"))

            Dim NodesList As List(Of TypeLib.IFeature) = unEdService.Table("v_uzel").SelectFeatures("ENABLED=True")
            If (NodesList IsNot Nothing) AndAlso (NodesList.Count > 0) Then

                For i As Integer = 0 To NodesList.Count - 1

                    ' Uses vertex 0 with two decimals; a node with no vertex throws and ends the
                    ' section.
                    inp_sb.AppendLine(String.Format(line, NodesList(i).sellaTiaID, GetSQLFormOfNumber(Math.Round(NodesList(i).GraphicObject.Vertexes(0).X, 2)), GetSQLFormOfNumber(Math.Round(NodesList(i).GraphicObject.Vertexes(0).Y, 2))))

                Next

            End If

            ' No SUB_TYPE filter here, so reservoirs and tanks both get coordinates.
            NodesList = unEdService.Table("v_nadrz").SelectFeatures("ENABLED=True")
            If (NodesList IsNot Nothing) AndAlso (NodesList.Count > 0) Then

                For i As Integer = 0 To NodesList.Count - 1

                    inp_sb.AppendLine(String.Format(line, NodesList(i).sellaTiaID, GetSQLFormOfNumber(Math.Round(NodesList(i).GraphicObject.Vertexes(0).X, 2)), GetSQLFormOfNumber(Math.Round(NodesList(i).GraphicObject.Vertexes(0).Y, 2))))

                Next

            End If

            inp_sb.AppendLine()
        Catch ex As Exception
            GlobalWriteError("unEdExportEpanet:GetINPSection_COORDINATES", ex, String.Empty)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the inner bend points of links, so EPANET draws them with the same shape.
    ''' </summary>
    Private Sub GetINPSection_VERTICES(ByRef inp_sb As StringBuilder)
        Try

            Dim line As String = "{0,-20}{1,-15}{2,-15}"
            inp_sb.AppendLine("[VERTICES]")
            inp_sb.AppendLine(String.Format(line, ";Link", "X-Coord", "Y-Coord"))

            Dim LinkList As List(Of TypeLib.IFeature) = unEdService.Table("v_potrubi").SelectFeatures("ENABLED=True")
            If (LinkList IsNot Nothing) AndAlso (LinkList.Count > 0) Then

                For u As Integer = 0 To LinkList.Count - 1

                    ' Only links with more than two vertices have inner points.
                    If LinkList(u).GraphicObject.Vertexes.Count > 2 Then

                        ' The first and last vertex are the end nodes and are skipped: five
                        ' vertices write indexes 1 to 3.
                        For i As Integer = 1 To LinkList(u).GraphicObject.Vertexes.Count - 2

                            inp_sb.AppendLine(String.Format(line, LinkList(u).sellaTiaID, GetSQLFormOfNumber(Math.Round(LinkList(u).GraphicObject.Vertexes(i).X, 2)), GetSQLFormOfNumber(Math.Round(LinkList(u).GraphicObject.Vertexes(i).Y, 2))))

                        Next

                    End If

                Next

            End If

            ' Pumps follow pipes and valves; their shape is written the same way.
            LinkList = unEdService.Table("v_cerpadlo").SelectFeatures("ENABLED=True")
            If (LinkList IsNot Nothing) AndAlso (LinkList.Count > 0) Then

                For u As Integer = 0 To LinkList.Count - 1

                    If LinkList(u).GraphicObject.Vertexes.Count > 2 Then

                        For i As Integer = 1 To LinkList(u).GraphicObject.Vertexes.Count - 2

                            inp_sb.AppendLine(String.Format(line, LinkList(u).sellaTiaID, GetSQLFormOfNumber(Math.Round(LinkList(u).GraphicObject.Vertexes(i).X, 2)), GetSQLFormOfNumber(Math.Round(LinkList(u).GraphicObject.Vertexes(i).Y, 2))))

                        Next

                    End If

                Next

            End If

            inp_sb.AppendLine()
        Catch ex As Exception
            GlobalWriteError("unEdExportEpanet:GetINPSection_VERTICES", ex, String.Empty)
        End Try

    End Sub

#End Region

#Region "helper methods"

    ''' <summary>
    ''' Joins gis_zdroj_tabulka, gis_popis_typu, gis_popis_funkce and poznamka with ", ", skipping
    ''' DBNull values, to make the comment text of a row.
    ''' </summary>
    Private Function GetNoteGlobalFormat(ByVal f As TypeLib.IFeature) As String
        Dim note As String = String.Empty

        Try

            ' The three gis_ columns are optional and checked for first, so tables without them
            ' still work.
            If (f.DataRow.Table.Columns.Contains("gis_zdroj_tabulka")) Then

                If (Not f.DataRow("gis_zdroj_tabulka").GetType() Is GetType(DBNull)) Then
                    note = f.DataRow("gis_zdroj_tabulka").ToString
                End If

            End If

            If (f.DataRow.Table.Columns.Contains("gis_popis_typu")) Then

                If (Not f.DataRow("gis_popis_typu").GetType() Is GetType(DBNull)) Then
                    If (note.Length > 0) Then
                        note = note + ", " + f.DataRow("gis_popis_typu").ToString
                    Else
                        note = f.DataRow("gis_popis_typu").ToString
                    End If
                End If

            End If

            If (f.DataRow.Table.Columns.Contains("gis_popis_funkce")) Then

                If (Not f.DataRow("gis_popis_funkce").GetType() Is GetType(DBNull)) Then
                    If (note.Length > 0) Then
                        note = note + ", " + f.DataRow("gis_popis_funkce").ToString
                    Else
                        note = f.DataRow("gis_popis_funkce").ToString
                    End If
                End If

            End If

            ' poznamka is read without a column check; if it is missing the error is logged and
            ' the text built so far is returned.
            If (Not f.DataRow("poznamka").GetType() Is GetType(DBNull)) Then
                If (note.Length > 0) Then
                    note = note + ", " + f.DataRow("poznamka").ToString
                Else
                    note = f.DataRow("poznamka").ToString
                End If
            End If
        Catch ex As Exception
            ' Logged and not rethrown, so a bad note never stops the section calling this.
            GlobalWriteError("unEdExportEpanet:GetNoteGlobalFormat", ex, String.Empty)
        End Try

        ' Example: gis_zdroj_tabulka A, gis_popis_funkce B and a DBNull poznamka give A, B.
        Return note
    End Function

    ''' <summary>
    ''' Looks up the category name by its number in c_kategorie.
    ''' </summary>
    Private Function GetDemandCategory(ByVal id As Integer) As String
        Dim cat As String = String.Empty
        Try

            ' hodnota is compared with the integer id placed directly into the filter.
            Dim row() As DataRow = unEdService.Table("c_kategorie").DataTable.Select(String.Format("ENABLED=True AND hodnota={0}", id))
            ' Exactly one enabled row with a non-null nazev is needed; otherwise the result is
            ' empty.
            If (row.Length = 1) AndAlso (Not row(0).Item("nazev").GetType() Is GetType(DBNull)) Then
                cat = row(0).Item("nazev").ToString
            End If

        Catch ex As Exception
            GlobalWriteError("unEdExportEpanet:GetDemandCategory", ex, String.Empty)
        End Try

        Return cat
    End Function

#End Region

#End Region


End Module
