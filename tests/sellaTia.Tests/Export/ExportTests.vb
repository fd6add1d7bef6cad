Imports System.Data
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports OSGeo.OGR
Imports sellaTia.TypeLib
Imports sellaTia.Export

Namespace Export

    ''' <summary>
    ''' Each export writes its file from the project of ExportProject, and the test reads it back. The menu
    ''' actions sit behind IsModuleLicenced, which refuses here: the tests call what the handlers call after the
    ''' check, with the file name the save dialog would give.
    ''' </summary>
    Public Class ExportTests
        Implements IDisposable

        Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "sellaTia_export_" & Guid.NewGuid.ToString("N"))

        Public Sub New()
            Directory.CreateDirectory(folder)
            ExportProject.Build()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Directory.Delete(folder, True)
        End Sub

        Private Function Output(name As String) As String
            Return Path.Combine(folder, name)
        End Function

        ''' <summary> The OGR layers of a vector file: layer name, then its features' geometry types. </summary>
        Private Shared Function ReadVectorFile(file_name As String) As Dictionary(Of String, List(Of String))
            Dim result As New Dictionary(Of String, List(Of String))
            Dim ds As DataSource = Ogr.Open(file_name, 0)
            For i As Integer = 0 To ds.GetLayerCount - 1
                Dim layer As Layer = ds.GetLayerByIndex(i)
                Dim f As Feature = layer.GetNextFeature
                Do While f IsNot Nothing
                    ' DXF puts every entity in one layer and names the drawing layer in the field "Layer"
                    Dim key As String = If(f.GetFieldIndex("Layer") >= 0, f.GetFieldAsString(f.GetFieldIndex("Layer")), layer.GetName)
                    If Not result.ContainsKey(key) Then result.Add(key, New List(Of String))
                    result(key).Add(f.GetGeometryRef.GetGeometryType.ToString)
                    f = layer.GetNextFeature
                Loop
            Next
            ds.Dispose()
            Return result
        End Function

        <Fact>
        Public Sub PlugIn_AddsItsMenuToFile_AndItsActionsWaitForTheLicence()
            Dim menu As ToolStripMenuItem = CType(CType(unEdExportMain.unEdService.GetMainForm.Controls.OfType(Of MenuStrip).First.Items("mnuFile"), ToolStripMenuItem).DropDownItems("PlugIn_EXPORT"), ToolStripMenuItem)
            Assert.Equal("PlugIn_EXPORT_ExportToVectorFile", menu.DropDownItems(0).Name)
            Assert.Equal("sellaTia.Export.dll", ExportProject.Plugin.AssemblyName)
            Assert.False(unEdExportMain.unEdService.IsModuleLicenced(enumLicenceType.HVDSP_Expert))
        End Sub

        ''' <summary>
        ''' EXPORT_EPANET_INP, as Voda calls it: every junction, reservoir and pipe, and the file solves in the
        ''' EPANET stand-in. EXPORT_EPANET_RC_INP, as BOBO calls it, adds the investigated demand to its node.
        ''' </summary>
        <Fact>
        Public Sub EpanetExport_WritesTheNetwork_AndItSolves()
            ' an inflow into a sewer manhole is the sewer model's, not a demand of the water network
            ExportProject.Connect(ExportProject.AddFeature("uzlovy_vtok", enumGraphicObjectType.POINT, "Q2", "q_konst=8.64", 0, 5), "", "", "k_uzel", "N1")
            Assert.True(ExportProject.Plugin.RunFunction("EXPORT_EPANET_INP", Output("net.inp")))
            Dim inp As String = File.ReadAllText(Output("net.inp"))
            For Each row As String In {"J1\s+100\s+1\s", "J2\s+100\s+0.5\s", "R1\s+120\s", "W1\s+R1\s+J1\s+100\s+150\s+0.1\s", "W2\s+J1\s+J2\s", "J2\s+0.1\s+;domestic"}
                Assert.Matches(row, inp)
            Next
            Dim epanet As New Diagnostics.ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "stubs", "epanet", "epanet2d.exe"), String.Format("""{0}"" ""{1}""", Output("net.inp"), Output("net.rpt"))) With {.UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = folder}
            Using p As Diagnostics.Process = Diagnostics.Process.Start(epanet)
                Dim message As String = p.StandardOutput.ReadToEnd
                p.WaitForExit()
                Assert.True(p.ExitCode = 0, message)
            End Using
            Assert.DoesNotContain("Error", File.ReadAllText(Output("net.rpt")))
            ' J2's own demand (0.5 L/s) stays beside its inflow (0.1 L/s): R1 feeds 1 + 0.5 + 0.1
            Assert.Matches("R1\s+-1.600\s", File.ReadAllText(Output("net.rpt")))

            Assert.True(ExportProject.Plugin.RunFunction("EXPORT_EPANET_RC_INP", Output("rc.inp"), "J1", "2.5"))
            Assert.Matches("J1\s+2.5\s+;ADD_DATA", File.ReadAllText(Output("rc.inp")))

            ' a pressure reducing valve's fractional setting under a decimal-comma culture: a point, as every other number
            Dim valve As IFeature = ExportProject.AddFeature("v_potrubi", enumGraphicObjectType.UsekObjekt, "V1", "prumer=0.1 c_typ_uzaver=1 vypocet_hodnota=2.5", 100, 200, 200, 200)
            valve.SubType = 2
            ExportProject.Connect(valve, "v_uzel", "J1", "v_uzel", "J2")
            Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("cs-CZ")
            Try
                Assert.True(ExportProject.Plugin.RunFunction("EXPORT_EPANET_INP", Output("valve.inp")))
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try
            Assert.Matches("V1\s+J1\s+J2\s+100\s+PRV\s+2\.5\s+0\s", File.ReadAllText(Output("valve.inp")))
        End Sub

        ''' <summary>
        ''' Answers the export's questions: each message box that opens gets the next answer.
        ''' </summary>
        Private Shared Function AnswerMessageBoxes(ParamArray answers() As DialogResult) As Timer
            Dim queue As New Queue(Of DialogResult)(answers)
            Dim t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
                                       If f.GetType.Name = "MessageBoxForm" AndAlso queue.Count > 0 Then f.DialogResult = queue.Dequeue
                                   Next
                               End Sub
            t.Start()
            Return t
        End Function

        ''' <summary>
        ''' All manholes (not only the selected), in English: each with its levels and pipes; the inflow angle
        ''' of N2 is 180 degrees, the pipes run straight through.
        ''' </summary>
        <Fact>
        Public Sub PrecastManholesXmlExport_HoldsEveryManholeAndPipe()
            Using AnswerMessageBoxes(DialogResult.No, DialogResult.No)
                unEdExportXML.SaveXMLPrecastSewerManholesFile(Output("manholes.xml"))
            End Using
            Dim root As XElement = XDocument.Load(Output("manholes.xml")).Root
            Assert.Equal("EN", root.Element("language").Value)
            Assert.Equal({"N1", "N2", "N3"}, root.Element("manholes").Elements("manhole").Select(Function(m) m.Attribute("name").Value))
            Dim n2 As XElement = root.Element("manholes").Elements("manhole")(1)
            Assert.Equal({"101.75", "P1", "180"}, {n2.Element("bottom_level").Value, n2.Element("inflow_pipe").Attribute("name").Value, n2.Element("inflow_pipe").Element("angle").Value})
            Assert.Equal(2, root.Element("pipes").Elements.Count)
        End Sub

        ''' <summary> Beside the sewer, river reaches R1 and R2 (100 m) from RJ1 to RJ2 go out as conduits with the transect of XS1, the section on RJ1, written once: bed 100 there, 103 at its ends, 10 m either side, with no bank marked, so that the whole section is channel. </summary>
        <Fact>
        Public Sub SwmmExport_HoldsEveryNodeLinkAndCatchment()
            For Each j As String() In {({"RJ1", "2", "0", "300", " c_r_cross_section=XS1"}), ({"RJ2", "2", "100", "300", ""})}
                ExportProject.AddFeature("r_junction", enumGraphicObjectType.POINT, j(0), "dno=100" & j(4), CDbl(j(2)), CDbl(j(3))).SubType = CInt(j(1))
            Next
            Dim section As IFeature = ExportProject.AddFeature("r_cross_section", enumGraphicObjectType.UsekObjekt, "XS1", "", 0, 290, 0, 300, 0, 310)
            section.GraphicObject.Vertexes.ForEach(Sub(v) v.Z = If(v.Y = 300, 100, 103))
            For Each r As String In {"R1", "R2"}
                ExportProject.Connect(ExportProject.AddFeature("r_reach", enumGraphicObjectType.UsekObjekt, r, "length=100", 0, 300, 100, 300), "r_junction", "RJ1", "r_junction", "RJ2")
            Next
            unEdExportSWMM.SaveSWMM_INPFile(Output("sewer.inp"), False)
            Dim inp As String = File.ReadAllText(Output("sewer.inp"))
            For Each row As String In {"\[JUNCTIONS\][^\[]*N1\s+102.00[^\[]*N2\s+101.75[^\[]*N3\s+101.50", "\[CONDUITS\][^\[]*P1\s+N1\s+N2\s+50.00[^\[]*P2\s+N2\s+N3",
                                       "\[XSECTIONS\][^\[]*P1\s+CIRCULAR\s+0.300", "\[SUBCATCHMENTS\][^\[]*C1\s+\S+\s+N1\s+0.5",
                                       "\[CONDUITS\][^\[]*R1\s+RJ1\s+RJ2\s+100.00\s+0.0140\s+0.00\s+0.00", "\[XSECTIONS\][^\[]*R1\s+IRREGULAR\s+XS1\s+0\s+0\s+0\s+1",
                                       "\[TRANSECTS\]\s+NC\s+0.1\s+0.1\s+0.02\s+X1\s+XS1\s+3\s+-10.000\s+10.000\s+0 0 0 0 0 0\s+GR\s+103.000\s+-10.000\s+100.000\s+0.000\s+103.000\s+10.000\s+\["}
                Assert.Matches(row, inp)
            Next
            ' under a decimal-comma culture the file is the same: SWMM reads numbers with a point only
            Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("cs-CZ")
            Try
                unEdExportSWMM.SaveSWMM_INPFile(Output("cs.inp"), False)
                Assert.Equal("cs-CZ", Threading.Thread.CurrentThread.CurrentCulture.Name)
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try
            Assert.Equal(inp, File.ReadAllText(Output("cs.inp")))
        End Sub

        ''' <summary> Side-flow weir W1, then W2 without a type: each its own type, both open rectangles. </summary>
        <Fact>
        Public Sub SwmmExport_WritesEachWeirWithItsTypeAndAnOpenRectangle()
            For Each w As String() In {({"W1", "N1", "N2", "1"}), ({"W2", "N2", "N3", "0"})}
                Dim weir As IFeature = ExportProject.AddFeature("k_preliv", enumGraphicObjectType.UsekObjekt, w(0), "uroven_hrany=102.5 vyska=0.5 sirka=2", 0, 0, 50, 0)
                weir.SubType = CInt(w(3))
                ExportProject.Connect(weir, "k_uzel", w(1), "k_uzel", w(2))
            Next
            unEdExportSWMM.SaveSWMM_INPFile(Output("weirs.inp"), False)
            Dim inp As String = File.ReadAllText(Output("weirs.inp"))
            Assert.Matches("\[WEIRS\][^\[]*W1\s+N1\s+N2\s+SIDEFLOW\s[^\[]*W2\s+N2\s+N3\s+TRANSVERSE\s", inp)
            Assert.Matches("\[XSECTIONS\][^\[]*W1\s+RECT_OPEN\s+0.500\s+2.000\s[^\[]*W2\s+RECT_OPEN\s+0.500\s+2.000\s", inp)
        End Sub

        ''' <summary> The water network's inflow Q1 (on J2) and pump curve PC1 stay out of the sewer model. </summary>
        <Fact>
        Public Sub SwmmExport_LeavesOutTheWaterNetwork()
            Dim curve As DataRow = objTables("c_data").DataTable.Rows.Add()
            ExportProject.SetValues(curve, "nazev=PC1 typ=3")
            curve("h1") = {1, 2, 0, 0, 0, 2, 0, 0, 0}.Select(Function(b) CByte(b)).Concat({0.02, 15, 0.0, 30}.SelectMany(Function(v) BitConverter.GetBytes(v))).ToArray
            ExportProject.AddFeature("v_cerpadlo", enumGraphicObjectType.UsekObjekt, "PU1", "c_qh_nazev=PC1", 0, 200, 0, 210)
            unEdExportSWMM.SaveSWMM_INPFile(Output("sewer.inp"), False)
            Assert.DoesNotMatch("J2|PC1", File.ReadAllText(Output("sewer.inp")))
            objTables("uzlovy_vtok").Feature("Q1").SubType = 2
            unEdExportSWMM.SaveSWMM_INPFile(Output("sewer.inp"), False)
            Assert.DoesNotMatch("J2", File.ReadAllText(Output("sewer.inp")))
        End Sub

        ''' <summary> A time series of the relation data (x as a date, y as the value) is written with its dates. </summary>
        <Fact>
        Public Sub SwmmExport_WritesTheTimeSeriesWithTheirDates()
            Dim series As DataRow = objTables("c_data").DataTable.Rows.Add()
            ExportProject.SetValues(series, "nazev=TS1 typ=4")
            Dim start As Double = New DateTime(2024, 6, 1).ToOADate
            series("h1") = {1, 2, 0, 0, 0, 2, 0, 0, 0}.Select(Function(b) CByte(b)).Concat({start, 0, start + 1 / 48, 40}.SelectMany(Function(v) BitConverter.GetBytes(v))).ToArray
            unEdExportSWMM.SaveSWMM_INPFile(Output("rain.inp"), False)
            Assert.Matches("\[TIMESERIES\][^\[]*TS1\s+06/01/2024 00:00\s+0.0000\s+TS1\s+06/01/2024 00:30\s+40.0000", File.ReadAllText(Output("rain.inp")))
        End Sub

        ''' <summary> Pump curve PC1, stored as the SWMM import stores it (flow as x, head as y), goes out head first, as SWMM reads it. </summary>
        <Fact>
        Public Sub SwmmExport_WritesTheCurvesWithTheHeadFirst()
            Dim curve As DataRow = objTables("c_data").DataTable.Rows.Add()
            ExportProject.SetValues(curve, "nazev=PC1 typ=2")
            curve("h1") = {1, 2, 0, 0, 0, 3, 0, 0, 0}.Select(Function(b) CByte(b)).Concat({0.01, 1, 0.008, 2, 0.004, 3}.SelectMany(Function(v) BitConverter.GetBytes(v))).ToArray
            ExportProject.AddFeature("k_cerpadlo", enumGraphicObjectType.UsekObjekt, "PU1", "c_qh_nazev=PC1", 0, 0, 50, 0)
            unEdExportSWMM.SaveSWMM_INPFile(Output("pump.inp"), False)
            Assert.Matches("\[CURVES\][^\[]*PC1\s+PUMP3\s+1.000\s+0.01000\s+PC1\s+2.000\s+0.00800\s+3.000\s+0.00400\s", File.ReadAllText(Output("pump.inp")))
        End Sub

        ''' <summary> The exported file comes back whole in a new project: both outfalls, N2 and N3, and the weir between them. </summary>
        <Fact>
        Public Sub SwmmExport_ImportsAgainWithItsOutfallsAndWeirs()
            objTables("k_uzel").Feature("N2").SubType = 300
            objTables("k_uzel").Feature("N3").SubType = 300
            ExportProject.Connect(ExportProject.AddFeature("k_preliv", enumGraphicObjectType.UsekObjekt, "W1", "uroven_hrany=102.5 vyska=0.5 sirka=2", 50, 0, 100, 0), "k_uzel", "N2", "k_uzel", "N3")
            unEdExportSWMM.SaveSWMM_INPFile(Output("sewer.inp"), False)
            ExportProject.MainForm.LoadNewEmptyProject()
            Dim import As New Global.sellaTia.Import.unEdImport
            Global.sellaTia.Import.unEdImportSWMM.OpenINPFile(Output("sewer.inp"))
            Assert.Equal({"N2", "N3"}, objTables("k_uzel").Features.Where(Function(f) f.SubType = 300).Select(Function(f) f.sellaTiaID))
            Assert.NotNull(objTables("k_preliv").Feature("W1"))
        End Sub

        <Fact>
        Public Sub MouseExport_HoldsEveryNodeLinkAndCatchment()
            unEdExportMOUSE.SaveUNDFile(Output("sewer.und"))
            Dim und As String = File.ReadAllText(Output("sewer.und"))
            Assert.Matches("NODE = 'N1', 1, 0.00, 0.00, 1.00, 102.00, 105.00", und)
            Assert.Matches("NODE = 'N3', 1, 100.00", und)
            Assert.Matches("LINK = 'P1', 'N1', 'N2', 1, '', 1, 0.300", und)
            Assert.Matches("LINK = 'P2', 'N2', 'N3'", und)
            unEdExportMOUSE.SaveHGFFile(Output("sewer.hgf"))
            Assert.Matches("Line = 'N1', 'C1', 1, 120, 0.50000", File.ReadAllText(Output("sewer.hgf")))
            ' under a decimal-comma culture both files are the same: a comma there parts the values
            Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("cs-CZ")
            Try
                unEdExportMOUSE.SaveUNDFile(Output("cs.und"))
                unEdExportMOUSE.SaveHGFFile(Output("cs.hgf"))
                Assert.Equal("cs-CZ", Threading.Thread.CurrentThread.CurrentCulture.Name)
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try
            Assert.Equal(und, File.ReadAllText(Output("cs.und")))
            Assert.Equal(File.ReadAllText(Output("sewer.hgf")), File.ReadAllText(Output("cs.hgf")))
        End Sub

        ''' <summary> A tabular weir names its Q-H dataset in c_qh_nazev; the dataset goes into the file as a weir's (TypeNo 6). </summary>
        <Fact>
        Public Sub MouseExport_WritesTheDatasetOfATabularWeir()
            ExportProject.SetValues(objTables("c_data").DataTable.Rows.Add(), "nazev=QH1 typ=2")
            ExportProject.Connect(ExportProject.AddFeature("k_preliv", enumGraphicObjectType.UsekObjekt, "W1", "uroven_hrany=102.5 sirka=2 c_vypocet_typ=4 c_qh_nazev=QH1 poznamka=overflow", 0, 0, 50, 0), "k_uzel", "N1", "k_uzel", "N2")
            unEdExportMOUSE.SaveUNDFile(Output("weir.und"))
            Dim und As String = File.ReadAllText(Output("weir.und"))
            Assert.Matches("WEIR = 'W1', 'N1'.*'QH1'", und)
            Assert.Matches("DataSetID = 'QH1'\s+TypeNo = 6", und)
        End Sub

        ''' <summary>
        ''' The MIKE URBAN Simple XML groups the missing builders write: nodes, links with their ends, the
        ''' catchment, its connection and hydrology, the load allocation; geometry as WKB.
        ''' </summary>
        <Fact>
        Public Sub MikeUrbanSimpleXmlExport_HoldsEveryNodeLinkAndCatchment()
            unEdExportMikeUrbanSimpleXML.SaveMikeUrbanSimpleXMLFile(Output("mu.xml"), False)
            Dim groups As Dictionary(Of String, XElement()) = XDocument.Load(Output("mu.xml")).Root.Elements("Group").ToDictionary(
                Function(g) g.Attribute("Name").Value, Function(g) g.Elements("Rows").Elements("R").ToArray)
            Dim values = Function(group As String, attribute As String) groups(group).Select(Function(r) CStr(r.Attribute(attribute))).ToArray
            Assert.Equal({"N1", "N2", "N3"}, values("msm_Node", "MUID"))
            Assert.Equal({"102", "101.75", "101.5"}, values("msm_Node", "InvertLevel"))
            Assert.Equal({"P1", "P2"}, values("msm_Link", "MUID"))
            Assert.Equal({"N1", "N2"}, values("msm_Link", "FROMNODE"))
            Assert.Equal({"0.3", "0.3"}, values("msm_Link", "Diameter"))
            Assert.Equal({"C1"}, values("ms_Catchment", "MUID"))
            Assert.Equal({"N1"}, values("msm_CatchCon", "NodeID"))
            Assert.Equal({"40"}, values("msm_HModA", "ImpArea"))
            Assert.Equal({"J2"}, values("ms_LALoadAlloc", "MOUSENodeID"))
            ' a line string of two points: byte order, type 2, count 2, then the points
            Dim shape() As Byte = Convert.FromBase64String(values("msm_Link", "SHAPE")(1))
            Assert.Equal({1, 2, 2}, {shape(0), BitConverter.ToInt32(shape, 1), BitConverter.ToInt32(shape, 5)})
            Assert.Equal(100.0, BitConverter.ToDouble(shape, 25))
        End Sub

        Private Function SimpleXmlRows(file_name As String, group As String, attribute As String) As String()
            Return XDocument.Load(file_name).Root.Elements("Group").Where(Function(g) g.Attribute("Name").Value = group).Elements("Rows").Elements("R").Select(Function(r) CStr(r.Attribute(attribute))).ToArray
        End Function

        ''' <summary> A manhole without a width of its own takes 1 m from its pipes of 0.3 m, as do N1 and N2 theirs. </summary>
        <Fact>
        Public Sub MikeUrbanSimpleXmlExport_GivesAManholeWithoutAWidthTheDiameterOfItsPipes()
            objTables("k_uzel").Feature("N3").DataRow("sirka") = DBNull.Value
            unEdExportMikeUrbanSimpleXML.SaveMikeUrbanSimpleXMLFile(Output("mu.xml"), False)
            Assert.Equal({"1", "1", "1"}, SimpleXmlRows(Output("mu.xml"), "msm_Node", "Diameter"))
        End Sub

        ''' <summary> A pattern of one point has no time step and gets no rows; the next pattern keeps its own. </summary>
        <Fact>
        Public Sub MikeUrbanSimpleXmlExport_WritesThePatternsBesideOneOfASinglePoint()
            For Each p As String() In {({"PT1", "1"}), ({"PT2", "2"})}
                Dim pattern As DataRow = objTables("c_data").DataTable.Rows.Add()
                ExportProject.SetValues(pattern, "nazev=" & p(0) & " typ=5")
                pattern("h1") = {1, 2, 0, 0, 0, CInt(p(1)), 0, 0, 0}.Select(Function(b) CByte(b)).Concat({0, 0.5, 0.25, 1.5}.Take(2 * CInt(p(1))).SelectMany(Function(v) BitConverter.GetBytes(v))).ToArray
            Next
            unEdExportMikeUrbanSimpleXML.SaveMikeUrbanSimpleXMLFile(Output("mu.xml"), False)
            Assert.Equal({"PT2", "PT2"}, SimpleXmlRows(Output("mu.xml"), "ms_DPPatternD", "PatternID"))
            Assert.Equal({"06:00:00", "12:00:00"}, SimpleXmlRows(Output("mu.xml"), "ms_DPPatternD", "IntervalEnd"))
        End Sub

        ''' <summary>
        ''' MikeUrban synchronization, the point inflows unchecked in its dialogue (no target chosen): neither they
        ''' nor their topology are synchronized, as no other unchecked table's topology is.
        ''' </summary>
        <Fact>
        Public Sub MikeUrbanSynchronization_OfUncheckedPointInflows_LeavesOutTheirTopology()
            Using t As New Timer With {.Interval = 100}
                AddHandler t.Tick, Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
                                           If f.GetType.Name = "MessageBoxForm" Then f.DialogResult = DialogResult.OK
                                           If TypeOf f Is unEdExportSynchroMU AndAlso f.Visible Then
                                               CType(f, unEdExportSynchroMU).tvSynchro.Nodes("point_inflow").Checked = False
                                               f.DialogResult = DialogResult.OK
                                           End If
                                       Next
                                   End Sub
                t.Start()
                ExportProject.Plugin.GetType.GetMethod("SynchronizeMikeUrbanFile", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ExportProject.Plugin, Nothing)
            End Using
            Assert.Equal({True, False, False}, {unEdExportMikeUrban.ExpSynch_Node, unEdExportMikeUrban.ExpSynch_PointInflow, unEdExportMikeUrban.ExpSynch_PointInflowTopo})
        End Sub

        <Fact>
        Public Sub DxfExport_ReadsBackWithItsEntities()
            sellaTiaExportDXF.SaveDXFFile(Output("sewer.dxf"), New List(Of String) From {"k_uzel", "k_usek", "povodi"})
            Dim layers As Dictionary(Of String, List(Of String)) = ReadVectorFile(Output("sewer.dxf"))
            Assert.Equal(3, layers("k_uzel").Count)
            Assert.Equal({"wkbLineString25D", "wkbLineString25D"}, layers("k_usek"))
            Assert.Single(layers("povodi"))
        End Sub

        ''' <summary> Drawn in the table's default look, the pipes take the linetype of their layer, which is dashed. </summary>
        ''' <summary>
        ''' A text size ratio written with a decimal comma in unEdExport.xml is read as 0.8 under an English
        ''' culture, not as 8.
        ''' </summary>
        <Fact>
        Public Sub DxfSettings_ATextRatioWithADecimalComma_IsReadAsADecimal_UnderAnEnglishCulture()
            Dim settings As String = Path.Combine(unEdExportMain.unEdService.GetDirectoryName_SpecialFolderApplicationData(), "unEdExport.xml")
            Dim kept() As Byte = If(File.Exists(settings), File.ReadAllBytes(settings), Nothing)
            Dim ratio As Single = unEdExportMain.DXF_TextWidthHeightRatio
            Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
            File.WriteAllText(settings, "<settings><DXF_TextWidthHeightRatio value=""0,8"" /></settings>")
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            Try
                unEdExportMain.LoadApplicationSettings()
                Assert.Equal(0.8F, unEdExportMain.DXF_TextWidthHeightRatio)
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
                unEdExportMain.DXF_TextWidthHeightRatio = ratio
                If kept IsNot Nothing Then File.WriteAllBytes(settings, kept) Else File.Delete(settings)
            End Try
        End Sub

        <Fact>
        Public Sub DxfExport_DrawsTheDefaultLookByLayer()
            CType(objTables("k_usek").DefaultStyle, IGraphicObjectEdgeStyle).Pen.DashStyle = Drawing.Drawing2D.DashStyle.Dash
            sellaTiaExportDXF.SaveDXFFile(Output("dash.dxf"), New List(Of String) From {"k_usek"})
            Dim dxf As String = File.ReadAllText(Output("dash.dxf"))
            Assert.Matches("LAYER\s+2\s+k_usek\s+70\s+0\s+62\s+\d+\s+6\s+DASH\s", dxf)
            Assert.Equal(2, Text.RegularExpressions.Regex.Matches(dxf, "LINE\s+8\s+k_usek\s+6\s+BYLAYER\s").Count)
        End Sub

        <Fact>
        Public Sub ShpExport_ReadsBackWithItsFeatures()
            unEdExportByGdal.GeneralVectorDriverFileSave(folder, New List(Of String) From {"k_uzel", "k_usek", "povodi"}, "SHP")
            Assert.Equal({"wkbPoint", "wkbPoint", "wkbPoint"}, ReadVectorFile(Output("k_uzel.shp"))("k_uzel"))
            Assert.Equal({"wkbLineString", "wkbLineString"}, ReadVectorFile(Output("k_usek.shp"))("k_usek"))
            Assert.Equal({"wkbPolygon"}, ReadVectorFile(Output("povodi.shp"))("povodi"))
            ' the values stand under the field names used (English unless the language is CS)
            Assert.Equal({102.0, 101.75, 101.5}, ReadValues(Output("k_uzel.shp"), "invert").Select(Function(v) Double.Parse(v, Globalization.CultureInfo.InvariantCulture)))
            Assert.Equal({"DN300", "DN300"}, ReadValues(Output("k_usek.shp"), "prof_name"))
        End Sub

        ''' <summary> A second export into the same folder replaces the file it wrote first. </summary>
        <Fact>
        Public Sub ShpExport_IntoTheSameFolderAgain_WritesTheFileAnew()
            unEdExportByGdal.GeneralVectorDriverFileSave(folder, New List(Of String) From {"k_uzel"}, "SHP")
            ExportProject.AddFeature("k_uzel", enumGraphicObjectType.POINT, "N4", "dno=101 teren=104 sirka=1", 150, 0)
            unEdExportByGdal.GeneralVectorDriverFileSave(folder, New List(Of String) From {"k_uzel"}, "SHP")
            Assert.Equal(4, ReadVectorFile(Output("k_uzel.shp"))("k_uzel").Count)
        End Sub

        ''' <summary>
        ''' The vector export through its dialog, of a catchment whose outline is not drawn yet: the writer throws
        ''' on it, and redrawing is switched back on and the progress bar ended all the same.
        ''' </summary>
        <Fact>
        Public Sub VectorExport_WhenTheWriterThrows_LeavesTheHostRedrawing()
            ExportProject.AddFeature("povodi", enumGraphicObjectType.enumPolygon, "C2", "plocha=0.1")
            Using t As New Timer With {.Interval = 100}
                AddHandler t.Tick, Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
                                           If TypeOf f Is unEdExportFrmList AndAlso f.Visible Then
                                               CType(f, unEdExportFrmList).txtPath.Text = folder
                                               CType(f, unEdExportFrmList).lstList.SelectedItem = "povodi"
                                               f.DialogResult = DialogResult.OK
                                           End If
                                       Next
                                   End Sub
                t.Start()
                ExportProject.Plugin.GetType.GetMethod("ExportToVectorFile", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ExportProject.Plugin, Nothing)
            End Using
            Assert.True(File.Exists(Output("povodi.shp")))
            Assert.False(unEdExportMain.unEdService.GlobalStopRedrawing)
            Assert.Equal(Cursors.Default, unEdExportMain.unEdService.GetMainForm.Cursor)
        End Sub

        Private Shared Function ReadValues(file_name As String, field As String) As String()
            Dim values As New List(Of String)
            Dim ds As DataSource = Ogr.Open(file_name, 0)
            Dim layer As Layer = ds.GetLayerByIndex(0)
            Dim f As Feature = layer.GetNextFeature
            Do While f IsNot Nothing
                values.Add(f.GetFieldAsString(f.GetFieldIndex(field)))
                f = layer.GetNextFeature
            Loop
            ds.Dispose()
            Return values.ToArray
        End Function

        ''' <summary>
        ''' Selected objects only, with nothing selected: the files hold no feature; no table: no DXF file.
        ''' </summary>
        <Fact>
        Public Sub EmptySelection_ExportsNoFeatures()
            unEdExportByGdal.GeneralVectorDriverFileSave(folder, New List(Of String) From {"k_uzel"}, "SHP", "", True)
            Assert.Empty(ReadVectorFile(Output("k_uzel.shp")))
            sellaTiaExportDXF.SaveDXFFile(Output("selected.dxf"), New List(Of String) From {"k_usek"}, "", True)
            Assert.Empty(ReadVectorFile(Output("selected.dxf")))
            sellaTiaExportDXF.SaveDXFFile(Output("none.dxf"), New List(Of String))
            Assert.False(File.Exists(Output("none.dxf")))
        End Sub

    End Class

End Namespace
