using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using sellaTia.Brararex.Voda;
using sellaTia.TypeLib;
using Xunit;

namespace sellaTia.CSharp.Tests.Voda
{
    /// <summary>
    /// The plug-in as the program joins it: the host's main window is loaded (not shown) and the
    /// plug-in is created on it; a water network is drawn in the project New project makes. The menu
    /// actions wait for the licence, which refuses here, so the jobs run through what their handlers call.
    /// </summary>
    public class VodaTests : IDisposable
    {
        private static readonly Form MainForm = MainWindow.Form;
        private static readonly IPlugin Plugin = new unEdObvebexVoda();
        private static readonly unEdServis Service = new unEdServis();
        private static readonly string Output = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "sellaTia.Voda.Tests")).FullName;
        private static readonly List<string> Messages = AnswerMessageBoxes();
        private static readonly string Epanet = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "stubs", "epanet"));


        public void Dispose()
        {
            foreach (Form form in Application.OpenForms.Cast<Form>().Where(f => f.Name != "unEdMDIForm").ToList()) form.Close();
        }

        private static IFeature AddFeature(string table, string id, params double[] xy)
        {
            List<unEdPoint> points = new List<unEdPoint>();
            for (int i = 0; i < xy.Length; i += 2) points.Add(new unEdPoint(xy[i], xy[i + 1], 0));
            enumGraphicObjectType type = points.Count == 1 ? enumGraphicObjectType.POINT : enumGraphicObjectType.UsekObjekt;
            IFeature feature = Service.GetObjectFactory().GetNewFeature(Service.GetObjectFactory().GetNewGraphicObject(type, points), Service.get_Table(table).Features.Count, id);
            Service.get_Table(table).FeatureAdd(ref feature);
            return feature;
        }

        /// <summary>
        /// A pipe of the system (subtype 1), 100 m, DN 150, from a node (the reservoir when its name starts with "R") to a
        /// junction, along its vertices.
        /// </summary>
        private static IFeature Pipe(string id, string from, string to, params double[] xy)
        {
            IFeature pipe = AddFeature("v_potrubi", id, xy);
            pipe.SubType = 1;
            pipe.FromConnection = Service.GetObjectFactory().GetNewFeatureConnection(from.StartsWith("R") ? "v_nadrz" : "v_uzel", from);
            pipe.ToConnection = Service.GetObjectFactory().GetNewFeatureConnection("v_uzel", to);
            pipe.DataRow["delka"] = 100.0; pipe.DataRow["prumer"] = 0.15; pipe.DataRow["c_material"] = "PE"; pipe.DataRow["c_status"] = 1;
            return pipe;
        }

        /// <summary>
        /// In a new project: reservoir R1 (head 120 m) at the origin feeds junctions J1 to J3 (elevation
        /// 100 m, terrain 102 m, demands 86.4 m3/day = 1 l/s each), 100 m apart along the x axis, through
        /// the pipes W1 to W3 of PE and of the water main "A".
        /// </summary>
        private static void BuildNetwork()
        {
            MainWindow.NewProject();
            Service.get_Table("c_material").DataTable.Rows.Add(null, true, false, "PE", "PE", 0.0001, 0.011);
            Service.get_Table("c_rad").DataTable.Rows.Add(1, true, false, "A", "main A");
            IFeature reservoir = AddFeature("v_nadrz", "R1", 0, 0);
            reservoir.SubType = 1;
            reservoir.DataRow["dno"] = 110.0; reservoir.DataRow["tlak_vyska"] = 120.0;
            for (int i = 1; i <= 3; i++)
            {
                IFeature junction = AddFeature("v_uzel", "J" + i, 100 * i, 0);
                junction.SubType = 1;
                junction.DataRow["dno"] = 100.0; junction.DataRow["teren"] = 102.0; junction.DataRow["potreba"] = 86.4;
                Pipe("W" + i, i == 1 ? "R1" : "J" + (i - 1), "J" + i, 100 * (i - 1), 0, 100 * i, 0).DataRow["c_rad"] = "A";
            }
            unEdObvebexMain.ListOfCrossingPoints = null;
            Messages.Clear();
        }

        private static T Control<T>(Form form, string name) where T : Control
        {
            return (T)form.Controls.Find(name, true).Single();
        }

        /// <summary>
        /// Runs a form's event handler, as a click on the button or tool item does.
        /// </summary>
        private static void Click(Form form, string handler)
        {
            form.GetType().GetMethod(handler, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(form, new object[] { null, EventArgs.Empty });
        }

        /// <summary>
        /// Answers every message box with OK and keeps its text.
        /// </summary>
        private static List<string> AnswerMessageBoxes()
        {
            List<string> texts = new List<string>();
            System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 100 };
            timer.Tick += (sender, e) =>
            {
                foreach (Form form in Application.OpenForms.Cast<Form>().Where(f => f.Visible && f.GetType().Name == "MessageBoxForm").ToList())
                {
                    texts.Add((string)form.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form));
                    form.DialogResult = DialogResult.OK;
                }
            };
            timer.Start();
            return texts;
        }

        /// <summary>
        /// The computation dialog on its EPANET tab, EPANET's folder as the user enters it.
        /// </summary>
        private static sellaTiaObvebexComputation OpenComputation(string epanet_path)
        {
            sellaTiaObvebexComputation form = new sellaTiaObvebexComputation();
            form.Show(MainForm);
            form.tcTab.SelectedTab = form.tpEpanet;
            form.txtEpanetPath.Text = epanet_path;
            return form;
        }

        [Fact]
        public void PlugIn_AddsItsItems_ItsActionsWaitForTheLicence_AndTheNodeEditorOpensAndSaves()
        {
            BuildNetwork();
            Assert.Equal("sellaTia.Brararex.Voda.dll", Plugin.AssemblyName);
            MenuStrip menu = MainForm.Controls.OfType<MenuStrip>().First();
            ToolStripMenuItem edit = (ToolStripMenuItem)((ToolStripMenuItem)menu.Items["mnuEdit"]).DropDownItems["PlugIn_OBVEBEX_VODA_Edit_Voda"];
            ToolStripMenuItem tools = (ToolStripMenuItem)((ToolStripMenuItem)menu.Items["mnuTools"]).DropDownItems["PlugIn_OBVEBEX_VODA_Tools_Voda"];
            Assert.Equal(new[] { "_Selection", "_Tools", "_Crossing", "", "_Settings", "_Computation" }, tools.DropDownItems.Cast<ToolStripItem>().Select(i => i.Name.Replace("PlugIn_OBVEBEX_VODA", "")));
            edit.DropDownItems["PlugIn_OBVEBEX_VODA_Nodes"].PerformClick();
            Assert.Empty(Application.OpenForms.OfType<sellaTiaObvebexUzel>());

            Assert.True(Plugin.RunFunction("CanBeEditedByDialogue", "v_uzel"));
            Assert.False(Plugin.RunFunction("CanBeEditedByDialogue", "k_uzel"));
            Service.get_Table("v_uzel").get_Feature("J2").SubType = 2;
            Assert.True(Plugin.RunFunction("EditByDialogue", "v_uzel", "J2"));
            sellaTiaObvebexUzel editor = Application.OpenForms.OfType<sellaTiaObvebexUzel>().Single();
            Assert.Equal("J2", Control<TextBox>(editor, "txtSellaTiaID").Text);
            Assert.Equal("102", Control<TextBox>(editor, "txtTerrain").Text);
            // the template's subtype "uzel s potřebou" shows the demand group
            Assert.True(Control<GroupBox>(editor, "gb2").Visible);
            Control<TextBox>(editor, "txtTerrain").Text = "104.5";
            Control<TextBox>(editor, "txtDemand").Text = "43.2";
            Click(editor, "btnApply_Click");
            IFeature j2 = Service.get_Table("v_uzel").get_Feature("J2");
            Assert.Equal(104.5, (double)j2.DataRow["teren"]);
            Assert.Equal(43.2, (double)j2.DataRow["potreba"]);

            // Renamed on Apply: its grid row and its time series take the new name.
            new sellaTia.Common.CommonData().SetRelationData("J2", sellaTia.Common.enumDataType.TimeSeries, new List<List<double>> { new List<double> { 0 }, new List<double> { 1 } });
            Control<TextBox>(editor, "txtSellaTiaID").Text = "N2";
            Click(editor, "btnApply_Click");
            Assert.Contains("N2", Control<DataGridView>(editor, "DataGrid").Rows.Cast<DataGridViewRow>().Select(r => r.Cells["UNEDID"].Value));
            Assert.True(new sellaTia.Common.CommonData().IsRelationDataDefined("N2", sellaTia.Common.enumDataType.TimeSeries));
        }

        [Fact]
        public void NodeEditor_AppliedAfterAQueryWithoutMatch_LeavesTheNodeShownBefore()
        {
            BuildNetwork();
            Assert.True(Plugin.RunFunction("EditByDialogue", "v_uzel", "J2"));
            sellaTiaObvebexUzel editor = Application.OpenForms.OfType<sellaTiaObvebexUzel>().Single();
            Click(editor, "toolQuery_Click");
            Control<TextBox>(editor, "txtSellaTiaID").Text = "none";
            Click(editor, "toolSelect_Click");
            Click(editor, "btnApply_Click");
            Assert.NotNull(Service.get_Table("v_uzel").get_Feature("J2"));
        }

        /// <summary>
        /// After J2 (subtype, state and valve status past their lists' first rows) was shown, a query
        /// on the name alone lists every node, and J4, without a subtype, state or status, shows empty
        /// lists and keeps them empty on OK.
        /// </summary>
        [Fact]
        public void NodeEditor_SelectsByOneTypedCriterion_AndKeepsAnEmptySubtypeEmpty()
        {
            BuildNetwork();
            foreach (string list in new[] { "c_stav", "c_status" })
                for (int i = 1; i <= 2; i++) { DataRow row = Service.get_Table(list).DataTable.Rows.Add(); row["hodnota"] = i; row["nazev"] = list + i; }
            IFeature j2 = Service.get_Table("v_uzel").get_Feature("J2");
            j2.SubType = 2; j2.DataRow["c_stav"] = 2; j2.DataRow["c_status"] = 2;
            AddFeature("v_uzel", "J4", 400, 0).SubType = -999999;
            Assert.True(Plugin.RunFunction("EditByDialogue", "v_uzel", "J2"));
            sellaTiaObvebexUzel editor = Application.OpenForms.OfType<sellaTiaObvebexUzel>().Single();
            Click(editor, "toolQuery_Click");
            Assert.True(editor.toolSelect.Visible);
            Control<TextBox>(editor, "txtSellaTiaID").Text = "J%";
            Click(editor, "toolSelect_Click");
            Assert.Equal(new[] { "J1", "J2", "J3", "J4" }, editor.DataGrid.Rows.Cast<DataGridViewRow>().Select(r => r.Cells["UNEDID"].Value.ToString()));

            editor.ShowFeature("J2");
            editor.ShowFeature("J4");
            Assert.Equal(new[] { -1, -1, -1 }, new[] { editor.cbSubType, editor.cbState, editor.cbStatus }.Select(box => box.SelectedIndex));
            Click(editor, "btnApply_Click");
            IFeature j4 = Service.get_Table("v_uzel").get_Feature("J4");
            Assert.Equal(new object[] { -1, -1, -1 }, new object[] { j4.SubType, j4.DataRow["c_stav"], j4.DataRow["c_status"] });
        }

        /// <summary>
        /// The elevation, terrain, overpressure and building-year boxes each compare their column with the
        /// typed operator and value: only J2 meets all four.
        /// </summary>
        [Fact]
        public void NodeEditor_SelectsByTypedNumbers_OnTheirColumns()
        {
            BuildNetwork();
            for (int i = 1; i <= 3; i++)
            {
                DataRow row = Service.get_Table("v_uzel").get_Feature("J" + i).DataRow;
                row["dno"] = 95.0 + 5 * i; row["teren"] = 97.0 + 5 * i; row["pretlak"] = 20.0 + 10 * i; row["rok"] = i == 1 ? 1985 : 2008;
            }
            Assert.True(Plugin.RunFunction("EditByDialogue", "v_uzel", "J1"));
            sellaTiaObvebexUzel editor = Application.OpenForms.OfType<sellaTiaObvebexUzel>().Single();
            Click(editor, "toolQuery_Click");
            Control<TextBox>(editor, "txtElevation").Text = ">101";
            Control<TextBox>(editor, "txtTerrain").Text = "<110";
            Control<TextBox>(editor, "txtOverpressure").Text = ">30";
            Control<TextBox>(editor, "txtYear").Text = ">2000";
            Click(editor, "toolSelect_Click");
            Assert.Equal(new[] { "J2" }, editor.DataGrid.Rows.Cast<DataGridViewRow>().Select(r => r.Cells["UNEDID"].Value.ToString()));
        }

        [Fact]
        public void NodeEditor_PutsTheDemandPatternChosenFromTheList_IntoItsBox()
        {
            BuildNetwork();
            foreach (object[] values in new[] { new object[] { "TS1", 4 }, new object[] { "PAT1", 5 }, new object[] { "PAT2", 5 } })
            {
                DataRow row = Service.get_Table("c_data").DataTable.Rows.Add();
                row["nazev"] = values[0]; row["typ"] = values[1];
            }
            Assert.True(Plugin.RunFunction("EditByDialogue", "v_uzel", "J1"));
            sellaTiaObvebexUzel editor = Application.OpenForms.OfType<sellaTiaObvebexUzel>().Single();
            // The list holds the patterns only: PAT2 is its second item.
            System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 100 };
            timer.Tick += (sender, e) =>
            {
                sellaTia.Common.sellaTiaList list = Application.OpenForms.OfType<sellaTia.Common.sellaTiaList>().FirstOrDefault(f => f.Visible);
                if (list == null) return;
                timer.Stop();
                list.SetSelectedByListedText("PAT2");
                list.DialogResult = DialogResult.OK;
            };
            timer.Start();
            Click(editor, "btnDemandPattern_Click");
            Assert.Equal("PAT2", Control<TextBox>(editor, "txtDemandPattern").Text);
        }

        [Fact]
        public void SumOfDemands_AddsTheNodeInflowsToTheOwnDemand_TheSameOnEachRun()
        {
            BuildNetwork();
            foreach (double q in new[] { 0.2, 0.3 })
            {
                IFeature inflow = AddFeature("uzlovy_vtok", "I" + q, 100, 10);
                inflow.ToConnection = Service.GetObjectFactory().GetNewFeatureConnection("v_uzel", "J1");
                inflow.DataRow["q_konst"] = q;
            }
            IFeature j1 = Service.get_Table("v_uzel").get_Feature("J1");
            j1.DataRow["potreba"] = 0.5;
            sellaTiaObvebexComputation form = new sellaTiaObvebexComputation();
            form.Show(MainForm);
            form.rbSumDemand.Checked = true;
            form.cmbApply.PerformClick();
            form.cmbApply.PerformClick();
            Assert.Equal(1.0, (double)j1.DataRow["potreba"], 9);
            Assert.Equal(86.4, (double)Service.get_Table("v_uzel").get_Feature("J2").DataRow["potreba"]);
        }

        /// <summary>
        /// The selection dialog lists the subtypes of the template's code lists: nodes of type "uzel" on
        /// pipes of the system are selected, J2 of type "uzel s potřebou" is not.
        /// </summary>
        [Fact]
        public void Selection_NodesOfASubtypeOnPipesOfASubtype_AreSelected()
        {
            BuildNetwork();
            Service.get_Table("v_uzel").get_Feature("J2").SubType = 2;
            sellaTiaObvebexSelection form = new sellaTiaObvebexSelection();
            form.Show(MainForm);
            Assert.Equal("uzel", Control<ComboBox>(form, "cbSelectNotConnectedFeatures_SubType").Text);
            Control<RadioButton>(form, "rbSelectPointFeatureConectedToLineFeature").Checked = true;
            Click(form, "cmbApply_Click");

            Assert.Equal(new[] { "J1", "J3" }, Service.get_Table("v_uzel").Features.Where(f => f.Selected).Select(f => f.sellaTiaID));
        }

        /// <summary>
        /// Material regeneration adds the material of W2, missing from the project's materials, as
        /// their first numbered row.
        /// </summary>
        [Fact]
        public void Tools_MaterialRegeneration_AddsAPipesMissingMaterial()
        {
            BuildNetwork();
            Service.get_Table("v_potrubi").get_Feature("W2").DataRow["c_material"] = "litina";
            sellaTiaObvebexTools form = new sellaTiaObvebexTools();
            form.Show(MainForm);
            Control<RadioButton>(form, "rbMaterialRegeneration").Checked = true;
            Click(form, "cmdApply_Click");

            DataRow row = Assert.Single(Service.get_Table("c_material").DataTable.Select("nazev='litina'"));
            Assert.Equal(new object[] { 1, "li" }, new[] { row["OBJECTID"], row["znacka"] });
        }

        /// <summary>
        /// Each inflow is tied to an end node of the pipe next to it: I1 lies by W4, whose from node is missing, and
        /// takes its to node J2; I2 lies by W5, which has no end nodes, and takes the nearest node J1; I3 by W3 takes J3.
        /// </summary>
        [Fact]
        public void Tools_NodeInflowAssignment_TakesAnExistingEndOfTheClosestPipe_OrElseTheClosestNode()
        {
            BuildNetwork();
            Pipe("W4", "J1", "J2", 100, 0, 150, -50, 200, 0).FromConnection = null;
            IFeature w5 = Pipe("W5", "J1", "J2", 100, 100, 200, 100);
            w5.FromConnection = null; w5.ToConnection = null;
            string[] ids = { "I1", "I2", "I3" };
            double[] xy = { 140, -45, 120, 95, 260, 5 };
            for (int i = 0; i < 3; i++) AddFeature("uzlovy_vtok", ids[i], xy[2 * i], xy[2 * i + 1]);
            sellaTiaObvebexTools form = new sellaTiaObvebexTools();
            form.Show(MainForm);
            Control<RadioButton>(form, "rbNodeInflowAssignment").Checked = true;
            Click(form, "cmdApply_Click");

            Assert.Equal(new[] { "J2", "J1", "J3" }, ids.Select(id => Service.get_Table("uzlovy_vtok").get_Feature(id).ToConnection.FeatureID));
        }

        /// <summary>
        /// With node creation on, the selected pipe W4 from J1 to J2 is cut at its vertex (150, 50), which has no
        /// node near: the new node stands on that vertex and starts the rest of W4, its height and terrain halfway
        /// between those of J1 and J2 (lowered to 90 m and 98 m). The vertex-height update then
        /// fails on the selected W5, which has no vertices, and redrawing is switched back on.
        /// </summary>
        [Fact]
        public void Tools_SelectedPipeCutWithNodeCreation_PutsTheNodeOnTheVertex_AndAFailedOperationLeavesRedrawingOn()
        {
            BuildNetwork();
            IFeature w4 = Pipe("W4", "J1", "J2", 100, 0, 150, 50, 200, 0);
            w4.Selected = true;
            Service.get_Table("v_uzel").get_Feature("J2").DataRow["dno"] = 90.0;
            Service.get_Table("v_uzel").get_Feature("J2").DataRow["teren"] = 98.0;
            sellaTiaObvebexTools form = new sellaTiaObvebexTools();
            form.Show(MainForm);
            form.tcTab.SelectedTab = form.tpSelectionTools;
            form.rbSelectedPipesCutInVertexes.Checked = true;
            Click(form, "cmdApply_Click");
            IFeature node = Service.get_Table("v_uzel").get_Feature(w4.FromConnection.FeatureID);
            unEdPoint vertex = node.GraphicObject.Vertexes[0];
            Assert.Equal(new[] { 150.0, 50.0 }, new[] { vertex.X, vertex.Y });
            Assert.Equal(new[] { 95.0, 100.0 }, new[] { (double)node.DataRow["dno"], (double)node.DataRow["teren"] }.Select(v => Math.Round(v, 6)));

            w4.Selected = false;
            Pipe("W5", "J2", "J3").Selected = true;
            form.rbUpdatePipeVertexes.Checked = true;
            Click(form, "cmdApply_Click");
            Assert.False(Service.GlobalStopRedrawing);
        }

        /// <summary>
        /// The network is written through the export plug-in (joined as the program joins it) and
        /// solved by EPANET, whose output the dialog shows; the folder entered is kept.
        /// </summary>
        [Fact]
        public void Computation_WritesTheNetworkThroughTheExport_AndEpanetSolvesIt()
        {
            BuildNetwork();
            if (Service.GetPlugIn("sellaTia.Export.dll") == null)
                typeof(unEdServis).Assembly.GetType("sellaTia.unEdMain").GetMethod("LoadPlugin", BindingFlags.Static | BindingFlags.NonPublic).Invoke(null, new object[] { Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sellaTia.Export.dll") });
            unEdObvebexMain.strApplicationPath = Output;
            File.Delete(Path.Combine(Output, "net.rpt"));
            sellaTiaObvebexComputation form = OpenComputation(Epanet);
            form.txtCurrentSet.Text = "net";
            Click(form, "cmbApply_Click");

            Assert.True(Assert.Single(Messages).Contains("EPANET completed."), Messages[0]);
            string inp = File.ReadAllText(Path.Combine(Output, "net.inp"));
            foreach (string row in new[] { @"R1\s+120\s", @"J3\s+100\s+1\s", @"W1\s+R1\s+J1\s+100\s+150\s", @"W3\s+J2\s+J3\s" }) Assert.Matches(row, inp);
            string report = File.ReadAllText(Path.Combine(Output, "net.rpt"));
            Assert.Contains("Analysis ended", report);
            Assert.DoesNotContain("Error", report);
            Assert.Equal(Epanet, unEdObvebexMain.EpanetPath);
        }

        /// <summary>
        /// A demand multiplier typed with a decimal comma under an English culture is 0.5, not 5.
        /// </summary>
        [Fact]
        public void Settings_DemandMultiplierTypedWithADecimalComma_IsReadAsADecimal_UnderAnEnglishCulture()
        {
            BuildNetwork();
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");
            try
            {
                sellaTiaObvebexSettings form = new sellaTiaObvebexSettings();
                form.Show(MainForm);
                form.txtDemandMultiplier.Text = "0,5";
                Click(form, "cmbApply_Click");
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
            Assert.Equal(0.5, (double)Service.get_Table("epanet_settings").DataTable.Rows[0]["demand_multiplier"]);
        }

        /// <summary>
        /// A folder without EPANET is reported with its path; an input EPANET cannot solve is
        /// reported with EPANET's own output.
        /// </summary>
        [Fact]
        public void Computation_ReportsEpanetMissing_AndEpanetFailing()
        {
            BuildNetwork();
            string empty = Directory.CreateDirectory(Path.Combine(Output, "no_epanet")).FullName;
            string broken = Path.Combine(Output, "broken.inp");
            File.WriteAllText(broken, "[PIPES]\nP1 X Y 100 150 100 0 Open\n[END]\n");
            try
            {
                sellaTiaObvebexComputation form = OpenComputation(empty);
                form.rbInpFile.Checked = true;
                form.txtInpFile.Text = broken;
                Click(form, "cmbApply_Click");
                form.txtEpanetPath.Text = Epanet;
                Click(form, "cmbApply_Click");

                Assert.Equal(2, Messages.Count);
                Assert.Contains(empty, Messages[0]);
                Assert.Contains("EPANET completed with errors", Messages[1]);
            }
            finally
            {
                unEdObvebexMain.EpanetPath = Epanet;
                unEdObvebexMain.SaveApplicationSettings();
            }
        }

        /// <summary>
        /// Pipe X1 runs from (150, -50) to (150, 50) across W2 of the main: the crossing is found at
        /// (150, 0), 50 m along W2 from its first vertex, and drawn as a red mark on the map.
        /// </summary>
        [Fact]
        public void Crossing_OfTwoPipes_IsFoundAtItsPoint_AndDrawnOnTheMap()
        {
            BuildNetwork();
            foreach (int i in new[] { 4, 5 }) AddFeature("v_uzel", "J" + i, 150, i == 4 ? -50 : 50);
            Pipe("X1", "J4", "J5", 150, -50, 150, 50);
            unEdObvebexMain.RunCrossingComputation();

            unEdObvebexMain.structCrossingPoint crossing = unEdObvebexMain.ListOfCrossingPoints.Single(c => c.system_feature_uned_id == "W2");
            Assert.Equal("X1", crossing.uned_id);
            Assert.Equal(150, crossing.point.X, 6);
            Assert.Equal(0, crossing.point.Y, 6);
            Assert.Equal(50f, crossing.system_feature_distance, 3);
            Assert.Single(Messages);

            // 1 px = 1 m: the canvas shows x 0 to 300 m and y -100 to 100 m (hundredths of metres).
            unEdObvebexMain.bDrawCrossingPoints = true;
            using (Bitmap map = new Bitmap(300, 200))
            using (Graphics g = Graphics.FromImage(map))
            {
                g.Clear(Color.White);
                Plugin.RedrawBackground(g, new Rectangle(0, 0, 300, 200), Rectangle.FromLTRB(0, 10000, 30000, -10000), Point.Empty, 0.01);
                Assert.Equal(Color.Red.ToArgb(), map.GetPixel(150, 100).ToArgb());
                Assert.Equal(Color.White.ToArgb(), map.GetPixel(100, 100).ToArgb());
            }
            unEdObvebexMain.bDrawCrossingPoints = false;
        }

        /// <summary>
        /// The list shows the main; its map line is the main's 300 m; its long profile (version 5)
        /// runs from J3 at 0 m to R1 at 300 m and tells of the node under the mouse; its DXF holds
        /// the profile's nodes, and cut into parts of 60 m its three pipes are parts 1 to 3.
        /// </summary>
        [Fact]
        public void WaterMain_IsListed_MappedAtItsLength_AndItsLongProfileDrawsAndWritesDxf()
        {
            BuildNetwork();
            unEdObvebexWatermain form = new unEdObvebexWatermain();
            form.Show(MainForm);
            Assert.Equal(new object[] { "A (main A)" }, form.lstList.Items.Cast<object>());
            Click(form, "toolMap_Click");
            IFeatureTable map = Service.Tables.Values.Last();
            Assert.Equal(300, unEdObvebexMain.LengthOfPolyline(Assert.Single(map.Features).GraphicObject.Vertexes), 6);

            unEdObvebexMain.LongProfVersion = 5;
            Click(form, "toolLongProf_Click");
            unEdObvebexLongProf profile = Application.OpenForms.OfType<unEdObvebexLongProf>().Single();
            Assert.Equal("A", profile.Text);
            PictureBox picture = Control<PictureBox>(profile, "picPic");
            profile.ClientSize = new Size(380, 200 + profile.Controls["sStrip"].Height);
            foreach (var node in new[] { new { x = 40, id = "J3" }, new { x = 240, id = "J1" } })
            {
                profile.GetType().GetMethod("picPic_MouseMove", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(profile, new object[] { picture, new MouseEventArgs(MouseButtons.None, 0, node.x, 100, 0) });
                Assert.Contains(node.id, ((StatusStrip)profile.Controls["sStrip"]).Items["status"].Text);
            }

            MethodInfo dxf = form.GetType().GetMethod("CreateLongSectionAndExportToDXF", BindingFlags.Instance | BindingFlags.NonPublic);
            object[] arguments = { new sellaTia.LongProfile.sellaTiaLongProfile(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AppData", "BraraRex 4.x", "sellaTiaLongProfileVoda.xml")), sellaTiaObvebexFindSelect.GetLineFeaturesByQueryInTheRightOrder(sellaTiaObvebexFindSelect.GetListOfLineSystemFeatureTableNames("voda"), "ENABLED=True and c_rad='A'"), Output, "A", false, 0f };
            string file = (string)dxf.Invoke(form, arguments);
            string text = File.ReadAllText(file);
            Assert.Contains("SECTION", text);
            foreach (string id in new[] { "R1", "J1", "J2", "J3" }) Assert.Contains(id, text);

            // Cut into parts of at most 60 m, as the DXF button does for the folder chosen: each 100 m pipe is a part of its own, the first one part 1.
            string parts = Directory.CreateDirectory(Path.Combine(Output, "parts")).FullName;
            foreach (string old in Directory.GetFiles(parts)) File.Delete(old);
            form.GetType().GetMethod("CutAndCreateLonSectionAndExportToDXF", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(form, new object[] { arguments[0], arguments[1], parts, "A", 60, false });
            Assert.Equal(new[] { "A_1.dxf", "A_2.dxf", "A_3.dxf" }, Directory.GetFiles(parts).Select(Path.GetFileName).OrderBy(f => f));
        }

        /// <summary>
        /// In the long profile (version 6) of the main, J2's terrain is raised from 102 m to 104.5 m:
        /// the node keeps its depth of 2 m, so its bottom moves to 102.5 m.
        /// </summary>
        [Fact]
        public void WaterMain_TerrainEditedInItsLongProfile_KeepsTheNodeDepth()
        {
            BuildNetwork();
            unEdObvebexWatermain form = new unEdObvebexWatermain();
            form.Show(MainForm);
            unEdObvebexMain.LongProfVersion = 6;
            Click(form, "toolLongProf_Click");
            unEdObvebexLongProfDLL profile = Application.OpenForms.OfType<unEdObvebexLongProfDLL>().Single();
            profile.GetType().GetMethod("UnEdLP_OnEvent_NodePropertyChanged", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(profile, new object[] { "J2", "z", 104.5f, "v_uzel" });
            DataRow j2 = Service.get_Table("v_uzel").get_Feature("J2").DataRow;
            Assert.Equal(new[] { 104.5, 102.5 }, new[] { (double)j2["teren"], (double)j2["dno"] });
        }

        /// <summary>
        /// W4 closes the main A into a loop from J3 back to J1: its pipes are put in order once each,
        /// downstream first, as for the profile and the map of the main.
        /// </summary>
        [Fact]
        public void WaterMain_WhosePipesCloseALoop_IsOrderedOnceEach()
        {
            BuildNetwork();
            Pipe("W4", "J3", "J1", 300, 0, 100, 0).DataRow["c_rad"] = "A";
            System.Threading.Tasks.Task<List<IFeature>> order = System.Threading.Tasks.Task.Run(() => sellaTiaObvebexFindSelect.GetLineFeaturesByQueryInTheRightOrder(sellaTiaObvebexFindSelect.GetListOfLineSystemFeatureTableNames("voda"), "ENABLED=True and c_rad='A'"));
            Assert.True(order.Wait(TimeSpan.FromSeconds(20)));
            Assert.Equal(new[] { "W4", "W3", "W2", "W1" }, order.Result.Select(f => f.sellaTiaID));
        }
    }
}
