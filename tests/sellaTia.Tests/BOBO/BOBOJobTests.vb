Imports System.Data
Imports System.IO
Imports System.Windows.Forms
Imports sellaTia.TypeLib
Imports sellaTia.BOBO

Namespace BOBO

    ''' <summary>
    ''' The jobs of the plug-in sellaTia.BOBO.dll as the program joins it: the main window loads the plug-ins
    ''' listed in unEdSettings.xml, and each test does what the menu handler does after its licence check
    ''' (module 31, which refuses here), on a project and result files that the test makes.
    ''' </summary>
    Public Class BOBOJobTests
        Implements IDisposable

        Private Shared ReadOnly plugin As IPlugin = OpenMainFormAndFindPlugin()
        Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "sellaTia_bobo_" & Guid.NewGuid.ToString("N"))
        Private ReadOnly times As New List(Of Double)


        ''' <summary>
        ''' The main window, loaded but not shown, loads the plug-ins; the plug-in's own service finds the
        ''' first main window opened in the process, where its menu and docked sheets are.
        ''' </summary>
        Private Shared Function OpenMainFormAndFindPlugin() As IPlugin
            MainWindow.Form()
            Return ListOfPlugins.Find(Function(p) p.AssemblyName.Equals("sellaTia.BOBO.dll"))
        End Function

        Private Shared Function Sheets() As IEnumerable(Of sellaTiaBOBOSheet)
            Return unEdService.GetMainDockPanel().Contents.OfType(Of sellaTiaBOBOSheet)
        End Function

        Public Sub New()
            Assert.NotNull(plugin)
            Directory.CreateDirectory(folder)
            MainWindow.Form().LoadNewEmptyProject()
            For i As Integer = 0 To 12
                times.Add(New DateTime(2024, 6, 1, 12, 0, 0).AddMinutes(5 * i).ToOADate)
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Sub

        Private Shared Function AddFeature(table As IFeatureTable, id As String, ParamArray xy() As Double) As IFeature
            Dim points As New List(Of unEdPoint)
            For i As Integer = 0 To xy.Length - 1 Step 2
                points.Add(New unEdPoint(xy(i), xy(i + 1), 0))
            Next
            Dim type As enumGraphicObjectType = If(table.FeatureType = enumFeatureType.Point, enumGraphicObjectType.POINT, enumGraphicObjectType.UsekObjekt)
            Dim f As IFeature = objFactory.GetNewFeature(objFactory.GetNewGraphicObject(type, points), table.Features.Count, id)
            table.FeatureAdd(f)
            Return f
        End Function

        ''' <summary>
        ''' A triangle wave over the 13 time steps, from 0 up to 6 * step and back.
        ''' </summary>
        Private Shared Function Wave(base As Single, stepValue As Single) As Single()
            Return Enumerable.Range(0, 13).Select(Function(i) base + stepValue * (6 - Math.Abs(i - 6))).ToArray
        End Function

        ''' <summary>
        ''' The sewer project (nodes N1, N2, pipe P1 from N1 to N2 with capacity 1 m3/s, orifice O1; the capacity
        ''' column as Kanal's computation makes it) in the new project, and its
        ''' MIKE 1D result as the converter leaves it beside the result file (run.M1Dres); returns run.res1d.
        ''' N2 has an empty series and N9 is not in the project.
        ''' </summary>
        Private Function MakeSewerProjectAndResult() As String
            Dim nodes As IFeatureTable = objTables("k_uzel")
            AddFeature(nodes, "N1", 0, 0).DataRow("dno") = 99.5
            AddFeature(nodes, "N2", 50, 0).DataRow("dno") = 99.0
            objTables("k_usek").ColumnAdd(New DataColumn("qkap", GetType(Double)))
            Dim pipe As IFeature = AddFeature(objTables("k_usek"), "P1", 0, 0, 50, 0)
            pipe.DataRow("delka") = 50
            pipe.DataRow("vyska") = 0.8
            pipe.DataRow("qkap") = 1.0
            AddFeature(objTables("k_otvor"), "O1", 50, 0, 60, 0)
            Dim result As String = Path.Combine(folder, "run.res1d")
            File.WriteAllText(result, "")
            Using w As New BinaryWriter(File.Create(Path.Combine(folder, "run.M1Dres")))
                w.Write(0) : w.Write(3) : w.Write(2) : w.Write(0)
                w.Write(times.Count)
                times.ForEach(Sub(t) w.Write(t))
                Dim series = Sub(values() As Single)
                                 w.Write(values.Length)
                                 For Each v As Single In values : w.Write(v) : Next
                             End Sub
                w.Write("N1") : series(Wave(100, 0.1F))
                w.Write("N2") : series({})
                w.Write("N9") : series(Wave(90, 0.1F))
                w.Write("P1") : w.Write(CByte(1))
                series(Wave(100, 0.05F)) : series(Wave(0, 0.25F)) : series(Wave(0, 0.5F)) : series(Wave(99.5, 0.05F))
                w.Write("O1") : w.Write(CByte(4)) : series(Enumerable.Repeat(0.1F, 13).ToArray)
            End Using
            Return result
        End Function

        <Fact>
        Public Sub PlugIn_IsLoadedByTheProgram_AndItsMenuWaitsForTheLicence()
            Dim menu As MenuStrip = unEdService.GetMainForm().Controls.OfType(Of MenuStrip).First
            Assert.Equal("Results", menu.Items("PlugIn_BOBO").Text)
            Assert.False(unEdService.IsModuleLicenced(31))
        End Sub

        ''' <summary>
        ''' The water project: a reservoir R1 at 60 m feeding junctions J1..J3 (demands 1, 2 and 1.5 L/s) through
        ''' the cast-iron pipes P1..P3, the building height of J2 given, for a steady state or a simulation of one
        ''' hour. The analysis has the Export plug-in write its .inp (RunFunction "EXPORT_EPANET_RC_INP").
        ''' </summary>
        Private Function MakeWaterProject(calc_duration As String, height_of_J2 As Double) As IFeatureTable
            Dim nodes As IFeatureTable = objTables("v_uzel")
            Dim elevations() As Double = {10, 12, 8}, demands() As Double = {1, 2, 1.5}, lengths() As Double = {500, 300, 400}
            For i As Integer = 0 To 2
                Dim f As IFeature = AddFeature(nodes, "J" & (i + 1), 100 * (i + 1), 0)
                f.DataRow("dno") = elevations(i)
                f.DataRow("teren") = elevations(i) + 1
                f.DataRow("tlak_vyska") = If(i = 1, height_of_J2, 3)
                f.DataRow("potreba") = 86.4 * demands(i)
            Next
            Dim reservoir As IFeature = AddFeature(objTables("v_nadrz"), "R1", 0, 0)
            reservoir.SubType = 1
            reservoir.DataRow("tlak_vyska") = 60
            objTables("c_material").DataTable.Rows.Add()("nazev") = "litina"
            objTables("c_material").DataTable.Rows(0)("k") = 0.001
            For i As Integer = 1 To 3
                Dim pipe As IFeature = AddFeature(objTables("v_potrubi"), "P" & i, 100 * (i - 1), 0, 100 * i, 0)
                pipe.FromConnection = objFactory.GetNewFeatureConnection(If(i = 1, "v_nadrz", "v_uzel"), If(i = 1, "R1", "J" & (i - 1)))
                pipe.ToConnection = objFactory.GetNewFeatureConnection("v_uzel", "J" & i)
                pipe.DataRow("delka") = lengths(i - 1)
                pipe.DataRow("prumer") = If(i = 1, 0.15, 0.1)
                pipe.DataRow("c_material") = "litina"
            Next
            objTables("epanet_settings").DataTable.Rows(0)("calc_duration") = calc_duration
            ApplicationInfo.ProjectName = Path.Combine(folder, "net.h4db")
            Return nodes
        End Function

        ''' <summary>
        ''' The remaining capacity of node J3 within 1000 m (pressure limit 15 m above the buildings), as
        ''' the dialog runs it; returns the docked sheet's grid.
        ''' </summary>
        Private Function InvestigateRemainingCapacityOfJ3() As DataGridView
            Using form As New unEdBOBOEpanetAnalysis
                form.Show()
                form.tcTab.SelectedTab = form.tpRemainingCapacity
                form.txtRCNode.Text = "J3"
                form.txtRCMaxDemand.Text = "1"
                form.txtRCRadius.Text = "1000"
                form.txtRCPressure.Text = "15"
                form.cbHeightAttribure.SelectedItem = "tlak_vyska"
                form.btnOK.PerformClick()
            End Using
            Return Sheets.Last.dataGrid.Controls.OfType(Of DataGridView).First
        End Function

        Private Shared Function Row(grid As DataGridView, index As Integer) As String()
            Return Enumerable.Range(0, 4).Select(Function(c) CStr(grid.Rows(index).Cells(c).Value)).ToArray
        End Function

        ''' <summary>
        ''' Steady state: the plug-in runs epanet2d (the stand-in over the EPANET engine) on the project's
        ''' .inp, reads the engine's report into v_uzel and lists the nodes within the radius in the sheet.
        ''' </summary>
        <Fact>
        Public Sub EpanetAnalysis_SolvesTheNetwork_AndReportsTheEnginesPressures()
            Dim nodes As IFeatureTable = MakeWaterProject("0:00", 3)
            Dim grid As DataGridView = InvestigateRemainingCapacityOfJ3()

            ' Darcy-Weisbach losses (k = 1 mm) from the reservoir at 60 m: the pressures the engine computed.
            Assert.Equal({49.6, 46.4, 50.1}, nodes.Features.Select(Function(f) Math.Round(CDbl(f.DataRow("rpt_tlak")), 2)))
            Assert.Equal({"J2", "19", (46.4).ToString, "-"}, Row(grid, 8))
        End Sub

        ''' <summary>
        ''' Simulation in time: the binary output is read period by period; J2, whose buildings need 56 m,
        ''' falls under its limit at once, and J3's demand then is the remaining capacity. J1 and J3 stay above.
        ''' </summary>
        <Fact>
        Public Sub EpanetAnalysis_InTime_ReadsTheBinaryOutput_AndFindsTheNodeUnderItsLimit()
            MakeWaterProject("1:00", 40)
            Dim grid As DataGridView = InvestigateRemainingCapacityOfJ3()

            Assert.Equal(2, TSTimeResult.Count)
            Dim j2 As clsResultTSData = TSDataResult(New structTSLocation(enumStructType.Node, "J2"))
            Assert.Equal({46.4, 46.4}, j2.TSData(j2.TSType.IndexOf(enumTSType.EPANET_NodePressure)).Select(Function(p) Math.Round(CDbl(p), 2)))
            Assert.Equal(1.5, CDbl(grid.Rows(3).Cells(1).Value))
            Assert.Equal({"J1", "19", "-", "-"}, Row(grid, 7))
            Assert.Equal({"J2", "56", (46.4).ToString, (1.5).ToString}, Row(grid, 8))
        End Sub

        ''' <summary>
        ''' A duration of one and a half report steps: the engine stores the periods at 0 and 1 h, and only those are read.
        ''' </summary>
        <Fact>
        Public Sub EpanetAnalysis_InTime_DurationBetweenReportSteps_ReadsTheStoredPeriodsOnly()
            MakeWaterProject("1:30", 40)
            InvestigateRemainingCapacityOfJ3()

            Assert.Equal(2, TSTimeResult.Count)
            Dim j2 As clsResultTSData = TSDataResult(New structTSLocation(enumStructType.Node, "J2"))
            Assert.Equal({46.4, 46.4}, j2.TSData(j2.TSType.IndexOf(enumTSType.EPANET_NodePressure)).Select(Function(p) Math.Round(CDbl(p), 2)))
        End Sub

        ''' <summary>
        ''' Standard evaluation of an extreme event: maxima into the project's tables; the context menu of a
        ''' pipe offers its series, and the graph draws the one chosen.
        ''' </summary>
        <Fact>
        Public Sub StandardEvaluation_WritesTheMaxima_AndTheGraphShowsASeries()
            Dim result As String = MakeSewerProjectAndResult()
            Using form As New unEdBOBOStandard
                form.Show()
                form.txtExtremPRF.Text = result
                form.btnOK.PerformClick()
            End Using

            Dim pipe As IFeature = objTables("k_usek").Feature("P1")
            Assert.Equal({1.5, 3.0, 100.3, 99.8}, {"qmax", "vmax", "hmax_h", "hmax_d"}.Select(Function(c) Math.Round(CDbl(pipe.DataRow(c)), 3)))
            Assert.Equal(100.6, Math.Round(CDbl(objTables("k_uzel").Feature("N1").DataRow("hmax")), 3))
            Assert.Equal(0.1, CDbl(objTables("k_otvor").Feature("O1").DataRow("qmax")), 5)
            Assert.Equal(360.1, CDbl(objTables("k_otvor").Feature("O1").DataRow("vcelk")), 1)

            Dim menu As New ContextMenuStrip
            Assert.True(plugin.RunFunction("UpdateContextMenu_PlanForm_InfoMode", pipe, menu))
            Dim items = CType(menu.Items(0), ToolStripMenuItem).DropDownItems
            Assert.Equal({"MOUSE_LinkUpstrWaterLevel", "MOUSE_LinkDischarge", "MOUSE_LinkVelocity", "MOUSE_LinkDwnstrWaterLevel"}, items.Cast(Of ToolStripItem).Select(Function(i) i.Name))
            Using graph As New unEdBOBOGraph
                Assert.True(graph.SetTSDataResult(pipe, enumTSType.MOUSE_LinkDischarge))
                graph.Show()
                Assert.Equal(1.5, graph.zg.GraphPane.CurveList(0).Points(6).Y)
                Assert.EndsWith("P1 (MOUSE_LinkDischarge)", graph.zg.GraphPane.Title.Text)
            End Using
        End Sub

        ''' <summary>
        ''' A result file that is missing, or that the MIKE 1D converter (a stand-in here) does not convert,
        ''' leaves the tables as they were.
        ''' </summary>
        <Fact>
        Public Sub StandardEvaluation_MissingResult_ChangesNothing()
            MakeSewerProjectAndResult()
            Dim unconverted As String = Path.Combine(folder, "other.res1d")
            File.WriteAllText(unconverted, "")
            For Each result As String In {Path.Combine(folder, "missing.res1d"), unconverted}
                Using form As New unEdBOBOStandard
                    form.Show()
                    form.txtExtremPRF.Text = result
                    form.btnOK.PerformClick()
                End Using
                Assert.Equal(0.0, CDbl(objTables("k_usek").Feature("P1").DataRow("qmax")))
            Next
            Assert.False(File.Exists(Path.Combine(folder, "other.M1Dres")))
        End Sub

        ''' <summary>
        ''' A MIKE 1D result with reaches but no nodes: the reaches are read all the same.
        ''' </summary>
        <Fact>
        Public Sub ResultFileWithoutNodes_ReadsTheReaches()
            Dim result As String = Path.Combine(folder, "reaches.res1d")
            File.WriteAllText(result, "")
            Using w As New BinaryWriter(File.Create(Path.Combine(folder, "reaches.M1Dres")))
                w.Write(0) : w.Write(0) : w.Write(1) : w.Write(0)
                w.Write(times.Count)
                times.ForEach(Sub(t) w.Write(t))
                w.Write("P1") : w.Write(CByte(1))
                For i As Integer = 1 To 4
                    w.Write(13)
                    For Each v As Single In Wave(0, 0.25F) : w.Write(v) : Next
                Next
            End Using
            Assert.True(OpenMouseMike1DResultFile(result))
            Assert.Equal(1.5, TSDataResult(New structTSLocation(enumStructType.Link, "P1")).TSData(0).Max, 5)
        End Sub

        ''' <summary>
        ''' A pump whose outgoing pipe P2 has no result: the time limit, set to 0 while the pumps are
        ''' evaluated, is put back.
        ''' </summary>
        <Fact>
        Public Sub StandardEvaluation_PumpWithAPipeMissingInTheResult_KeepsTheTimeLimit()
            Dim result As String = MakeSewerProjectAndResult()
            AddFeature(objTables("k_cerpadlo"), "K1", 0, 0, 0, 5).FromConnection = objFactory.GetNewFeatureConnection("k_uzel", "N1")
            AddFeature(objTables("k_usek"), "P2", 0, 0, 0, -50).FromConnection = objFactory.GetNewFeatureConnection("k_uzel", "N1")
            Dim saved As Integer = TimeLimit
            TimeLimit = 5
            Using form As New unEdBOBOStandard
                form.Show()
                form.txtExtremPRF.Text = result
                form.cbWeirPump.Checked = True
                form.btnOK.PerformClick()
            End Using
            Dim kept As Integer = TimeLimit
            TimeLimit = saved
            Assert.Equal(5, kept)
        End Sub

        ''' <summary>
        ''' Long-term series: a gap of a day splits the 13 steps into two events, the last of two steps.
        ''' </summary>
        <Fact>
        Public Sub OverloadCalculation_LongTermSeries_KeepsALastEventOfTwoSteps()
            times(11) += 1 : times(12) += 1
            Dim result As String = MakeSewerProjectAndResult()
            Using form As New unEdBOBOMPS
                form.Show()
                form.lstExtremPRF.Items.Add(result)
                form.rbMultipleEvents.Checked = True
                form.btnRunOverloading.PerformClick()
                Assert.Equal({times(0), times(11)}, ListOfEvents.Select(Function(e) e.StartDouble))
            End Using
        End Sub

        ''' <summary>
        ''' Overload by discharge: P1 carries more than 1.07 x its capacity for about 17 minutes, one
        ''' overload; "Show" fills the docked sheet with the settings, the overloads and their classes.
        ''' </summary>
        <Fact>
        Public Sub OverloadCalculation_CountsTheOverload_AndFillsTheSheet()
            Dim result As String = MakeSewerProjectAndResult()
            DischargeLimit = 1.07F
            TimeLimit = 5
            Using form As New unEdBOBOMPS
                form.Show()
                form.lstExtremPRF.Items.Add(result)
                form.btnRunOverloading.PerformClick()
                Assert.Equal(1, CInt(objTables("k_usek").Feature("P1").DataRow("mps_q")))
                Dim before As Integer = Sheets.Count
                form.btnShow.PerformClick()
                Assert.Equal(before + 1, Sheets.Count)
                Dim view As SpreadsheetGear.Windows.Forms.WorkbookView = Sheets.Last.dataGrid
                Dim workbook As SpreadsheetGear.IWorkbook = view.ActiveWorkbook
                Assert.Equal({"Settings", "Overloads by Q", "Overloads by H", "Overloads by V", "Intervals", "Classes ALL", "MPS ALL", "Representatives ALL"},
                             Enumerable.Range(0, workbook.Worksheets.Count).Select(Function(i) workbook.Worksheets(i).Name))
                ' The event's share of overloaded pipes by discharge: all of them.
                view.ActiveWorksheet = workbook.Worksheets(6)
                Assert.Equal("100", view.Controls.OfType(Of DataGridView).First.Rows(2).Cells(2).Value)
            End Using
        End Sub

        ''' <summary>
        ''' Writes the comparison definition of pipe P1's discharge against a measured series (factor times
        ''' the computed one, shifted by the given days), loads it as the dialog does and runs the comparison;
        ''' returns the report's lines.
        ''' </summary>
        Private Function CompareWithMeasured(factor As Double, shift_days As Double) As String()
            Dim result As String = MakeSewerProjectAndResult()
            Dim measured As String = Path.Combine(folder, "measured.txt")
            Dim computed() As Single = Wave(0, 0.25F)
            File.WriteAllLines(measured, Enumerable.Range(0, 13).Select(Function(i) DateTime.FromOADate(times(i) + shift_days).ToString("yyyy M d H m s ") & (factor * computed(i)).ToString))
            Dim definition As String = Path.Combine(folder, "compare.xml")
            File.WriteAllText(definition, String.Format("<sellaTia.Bobo.TSCompare><header><engine label=""MOUSE/MIKE1D""/></header><items><item name=""Q1"">" &
                "<compared_TS name=""P1"" enum_type=""20"" position=""1""/><basic_TS file_name=""{0}""/><event start=""{1}"" end=""{2}""/></item></items></sellaTia.Bobo.TSCompare>",
                measured, DateTime.FromOADate(times(0)), DateTime.FromOADate(times(12))))
            sellaTiaBOBOTimeSeries.LoadCompareDefinitionFile(definition)
            sellaTiaBOBOTimeSeries.LoadMeasuredData()
            Using form As New unEdBOBOTSCompare
                form.Show()
                OpenMouseMike1DResultFile(result)
                form.btnOK.PerformClick()
                form.btnGraph.PerformClick()
            End Using
            Dim graph As unEdBOBOGraph = Application.OpenForms.OfType(Of unEdBOBOGraph).Last
            Assert.Equal(2, graph.zg.GraphPane.CurveList.Count)
            graph.Close()
            Return File.ReadAllLines(Path.Combine(Path.GetTempPath, "TSComparsion.txt"))
        End Function

        ''' <summary>
        ''' Measured 0.8 x the computed discharge: the computed volume and peak are 25 % above the measured.
        ''' </summary>
        <Fact>
        Public Sub TimeSeriesComparison_ReportsTheDeviations_AndDrawsBothSeries()
            Dim report() As String = CompareWithMeasured(0.8, 0)
            Dim computed() As String = report(4).Split({vbTab}, StringSplitOptions.None).Select(Function(s) s.Trim).ToArray
            Assert.Equal({(2700.0).ToString("0.###"), (25.0).ToString("0.0"), (1.5).ToString("0.###"), (25.0).ToString("0.0"), "12:30", (0.0).ToString("0.0")}, computed.Skip(1))
        End Sub

        ''' <summary>
        ''' A measured series a day away from the event has nothing in the event window: its volume and peak
        ''' are 0 and the deviations are no numbers.
        ''' </summary>
        <Fact>
        Public Sub TimeSeriesComparison_MeasuredSeriesWithoutOverlap_HasNothingInTheWindow()
            Dim report() As String = CompareWithMeasured(0.8, 1)
            Dim measured() As String = report(3).Split({vbTab}, StringSplitOptions.None).Select(Function(s) s.Trim).ToArray
            Assert.Equal({"0", "", "0"}, measured.Skip(1).Take(3))
            Assert.Contains((Double.PositiveInfinity).ToString("0.0"), report(4))
        End Sub

        ''' <summary>
        ''' The plug-in's own time-series reader (the comparison reads through CommonData): rows of date, time, an
        ''' AM/PM marker and value, headerless and under an ETS header (a name, then the row count), give every point;
        ''' a DSF0 file whose header of four fields starts with "Time" still gives the fourth field of its rows.
        ''' </summary>
        <Fact>
        Public Sub TimeSeriesFile_RowsWithAnAmPmMarker_GiveEveryPoint()
            Dim rows() As String = Enumerable.Range(0, 4).Select(Function(i) String.Format("2012-08-08 11:{0}:00", 30 + 5 * i)).ToArray
            Dim pmRows() As String = rows.Select(Function(r, i) r & " PM " & (30 + i)).ToArray
            Dim headerless As String = Path.Combine(folder, "pm.txt"), ets As String = Path.Combine(folder, "ets.txt"), dsf0 As String = Path.Combine(folder, "dsf0.txt")
            File.WriteAllText(headerless, String.Join(vbCrLf, pmRows))
            File.WriteAllText(ets, String.Join(vbCrLf, {"Level", "4"}.Concat(pmRows)))
            File.WriteAllText(dsf0, String.Join(vbCrLf, {"Time Water Level [m]"}.Concat(rows.Select(Function(r, i) r & " 464.5 " & (30 + i)))))
            For Each name As String In {headerless, ets, dsf0}
                Dim x As List(Of Double) = Nothing, y As List(Of Double) = Nothing
                Assert.True(sellaTiaBOBOTimeSeries.OpenFileOfTimeSeries(name, "", x, y))
                Assert.Equal({30.0, 31.0, 32.0, 33.0}, y)
                Assert.Equal(New DateTime(2012, 8, 8, If(name = dsf0, 11, 23), 30, 0).ToOADate, x(0), 9)
            Next
        End Sub

        ''' <summary>
        ''' The host's Admin item "BOBO - export all TS": one text file per series of a feature in the project;
        ''' the empty series is listed in the error file, the one of a feature not in the project is left out.
        ''' </summary>
        <Fact>
        Public Sub ExportAllTS_WritesOneFilePerSeries()
            OpenMouseMike1DResultFile(MakeSewerProjectAndResult())
            Dim root As String = Path.Combine(folder, "export")
            plugin.RunFunction("ExportAllTS", root)

            Dim written = Directory.GetFiles(root, "*.txt", SearchOption.AllDirectories).Select(Function(f) f.Substring(root.Length + 1).Replace("\", "/")).OrderBy(Function(f) f, StringComparer.Ordinal)
            Assert.Equal({"Link/MOUSE_LinkDischarge/P1.txt", "Link/MOUSE_LinkDwnstrWaterLevel/P1.txt", "Link/MOUSE_LinkUpstrWaterLevel/P1.txt", "Link/MOUSE_LinkVelocity/P1.txt",
                          "Node/MOUSE_NodeWaterLevel/N1.txt", "Orifice/MOUSE_LinkDischarge/O1.txt", "_Error_ExportAllTSResults.txt"}, written)
            Dim lines() As String = File.ReadAllLines(Path.Combine(root, "Node", "MOUSE_NodeWaterLevel", "N1.txt"))
            Assert.Equal({"TIME" & vbTab & "N1", "01.06.2024 12:30:00" & vbTab & (100.6F).ToString}, {lines(0), lines(7)})
            Assert.Equal("Node" & vbTab & "N2" & vbTab & "MOUSE_NodeWaterLevel", File.ReadAllLines(Path.Combine(root, "_Error_ExportAllTSResults.txt"))(1))
        End Sub

        ''' <summary>
        ''' Sewer settings are saved by "Apply" and read back at the next start; the dilution shift is held to
        ''' -1..1 when read.
        ''' </summary>
        <Fact>
        Public Sub Settings_AreSavedAndReadBack()
            Dim saved() As Object = {DischargeLimit, TimeLimit, WeirDilutionRateTimeStepShift}
            Using form As New sellaTiaBOBOSettings
                form.Show()
                form.txtDischargeLimit.Text = "1.25"
                form.txtTimeLimit.Text = "7"
                form.txtWeirDilutionRateTimeStepShift.Text = "3"
                form.btnApply.PerformClick()
            End Using
            DischargeLimit = 0 : TimeLimit = 0 : WeirDilutionRateTimeStepShift = 0
            LoadApplicationSettings()
            Assert.Equal({1.25, 7, 1.0}, {CDbl(DischargeLimit), TimeLimit, WeirDilutionRateTimeStepShift})

            DischargeLimit = CSng(saved(0)) : TimeLimit = CInt(saved(1)) : WeirDilutionRateTimeStepShift = CSng(saved(2))
            SaveApplicationSettings()
        End Sub

        ''' <summary>
        ''' A discharge limit typed with a decimal comma under an English culture is 1.25, not 125.
        ''' </summary>
        <Fact>
        Public Sub Settings_DischargeLimitTypedWithADecimalComma_IsReadAsADecimal_UnderAnEnglishCulture()
            Dim saved As Single = DischargeLimit
            Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            Try
                Using form As New sellaTiaBOBOSettings
                    form.Show()
                    form.txtDischargeLimit.Text = "1,25"
                    form.btnApply.PerformClick()
                End Using
                Assert.Equal(1.25, CDbl(DischargeLimit))
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
                DischargeLimit = saved
                SaveApplicationSettings()
            End Try
        End Sub

    End Class

End Namespace
