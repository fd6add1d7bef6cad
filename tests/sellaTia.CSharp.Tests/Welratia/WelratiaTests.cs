/*
 * Drives the Welratia plug-in through the host's main window and its own forms, on the small river
 * network that BuildRiver rebuilds at the start of every test. Each test fills the host tables and
 * opens an editor or tool form through Plugin.RunFunction, a menu item or a static show method. It
 * then sets controls and invokes the form's private click handlers by reflection, so what is
 * checked is the handler's own code, without the event wiring. The static MainForm, Plugin and
 * Service fields are shared by every test, and Dispose closes the forms a test leaves open so that
 * Single() finds only the next test's form. Assertions read back table rows, grid cells, graph
 * points or private fields of the long profile.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using sellaTia.Brararex.Welratia;
using sellaTia.TypeLib;
using Xunit;

namespace sellaTia.CSharp.Tests.Welratia
{
    /// <summary>
    /// The plug-in as the program joins it: the host's main window is loaded (not shown) and the
    /// plug-in is created on it; a river network is built in the host's tables. The menu actions
    /// wait for the licence, which refuses here, so the jobs run through what their handlers call.
    /// </summary>
    public class WelratiaTests : IDisposable
    {
        /// <summary>
        /// Static initialisers run in textual order, so the main window exists before the plug-in
        /// below is constructed on it.
        /// </summary>
        private static readonly Form MainForm = MainWindow.Form;
        /// <summary>
        /// One plug-in instance serves every test, both for RunFunction calls and for
        /// Event_MouseUp.
        /// </summary>
        private static readonly IPlugin Plugin = new sellaTiaObvebexWelratia();
        /// <summary>
        /// Gives access to the host tables by name and to the object factory used to build features
        /// and connections.
        /// </summary>
        private static readonly unEdServis Service = new unEdServis();


        /// <summary>
        /// xUnit creates a class instance per test and calls Dispose after it, so this runs after
        /// every test.
        /// </summary>
        public void Dispose()
        {
            // ToList copies the list first, because closing a form removes it from
            // Application.OpenForms and would change the collection being enumerated; the form
            // named unEdMDIForm stays open for the next test.
            foreach (Form form in Application.OpenForms.Cast<Form>().Where(f => f.Name != "unEdMDIForm").ToList()) form.Close();
        }

        /// <summary>
        /// Reads xyz as flat x, y, z triples, so its length must be a multiple of three or the
        /// index i + 1 or i + 2 runs past the end. A single triple makes a POINT and two or more
        /// make a UsekObjekt, e.g. a junction (0, 0, 100) against a section of five vertices.
        /// </summary>
        private static IFeature AddFeature(IFeatureTable table, string id, params double[] xyz)
        {
            List<unEdPoint> points = new List<unEdPoint>();
            for (int i = 0; i < xyz.Length; i += 3) points.Add(new unEdPoint(xyz[i], xyz[i + 1], xyz[i + 2]));
            enumGraphicObjectType type = points.Count == 1 ? enumGraphicObjectType.POINT : enumGraphicObjectType.UsekObjekt;
            // The feature's index is the table's count before it is added, so the features of a
            // table are numbered 0, 1, 2 in the order they are added.
            IFeature feature = Service.GetObjectFactory().GetNewFeature(Service.GetObjectFactory().GetNewGraphicObject(type, points), table.Features.Count, id);
            // FeatureAdd takes the feature by ref, and this method returns whatever the variable
            // holds after the call.
            table.FeatureAdd(ref feature);
            return feature;
        }

        /// <summary>
        /// The from and to ids name features of r_junction; the connections are set after the
        /// feature is in the table. The river name matches the c_river row added by BuildRiver.
        /// </summary>
        private static IFeature Reach(string id, string from, string to, params double[] xyz)
        {
            IFeature reach = AddFeature(Service.get_Table("r_reach"), id, xyz);
            reach.FromConnection = Service.GetObjectFactory().GetNewFeatureConnection("r_junction", from);
            reach.ToConnection = Service.GetObjectFactory().GetNewFeatureConnection("r_junction", to);
            reach.DataRow["c_r_river"] = "Vltava";
            return reach;
        }

        /// <summary>
        /// River Vltava flows from J3 down to J1: reaches R1 (J2 to J1, 100 m along a bend through
        /// (30, 40)) and R2 (J3 to J2, 60 m). Cross section CSi lies across the river with its bed
        /// vertex on junction Ji (invert 100 + i, banks 105 + i, 20 m either side). In a new project
        /// the junction -> reach -> junction rule makes the tables the river system.
        /// </summary>
        private static void BuildRiver()
        {
            // Every test begins here, so each one starts from a new project rather than from the
            // previous test's tables.
            MainWindow.NewProject();
            // The values fill the table's columns in order, and the river name Vltava is the last
            // of them.
            Service.get_Table("c_river").DataTable.Rows.Add(null, true, false, "Vltava");
            IFeatureTable junctions = Service.get_Table("r_junction"), sections = Service.get_Table("r_cross_section");
            for (int i = 1; i <= 3; i++)
            {
                // Places J1, J2 and J3 at x = 0, 60 and 120 on the line y = 0.
                double x = 60 * (i - 1);
                IFeature junction = AddFeature(junctions, "J" + i, x, 0, 100);
                junction.SubType = 2;
                junction.DataRow["c_r_river"] = "Vltava";
                junction.DataRow["c_r_cross_section"] = "CS" + i;
                junction.DataRow["dno"] = 100.0 + i;
                junction.DataRow["teren"] = 105.0 + i;
                // Each section runs across the river in y at the junction's x. For i = 2 its
                // vertices are (60, -20, 107), (60, -5, 103), (60, 0, 102), (60, 5, 103) and (60,
                // 20, 107), the values the cross-section tests expect in the plot.
                IFeature section = AddFeature(sections, "CS" + i, x, -20, 105 + i, x, -5, 101 + i, x, 0, 100 + i, x, 5, 101 + i, x, 20, 105 + i);
                section.DataRow["c_r_river"] = "Vltava";
                // Chainage equals the section's x, so 0, 60 and 120.
                section.DataRow["chainage"] = x;
            }
            // R1 runs from (60, 0) through (30, 40) to (0, 0). Its plan distances are 50 + 50 =
            // 100 m, the length the editor and the recalculation are expected to give.
            Reach("R1", "J2", "J1", 60, 0, 102, 30, 40, 101.5, 0, 0, 101);
            // R2 runs straight from x = 120 to 60, so 60 m, and ends in J2, where R1 starts.
            Reach("R2", "J3", "J2", 120, 0, 103, 60, 0, 102);
        }

        /// <summary>
        /// The search also covers nested controls. Single throws if the name is missing or found
        /// twice, so a renamed control fails the test at this point.
        /// </summary>
        private static T Control<T>(Form form, string name) where T : Control
        {
            return (T)form.Controls.Find(name, true).Single();
        }

        /// <summary>
        /// Runs a form's event handler, as a click on the button or tool item does.
        /// </summary>
        private static void Click(Form form, string handler)
        {
            // The handler is looked up among non-public instance methods and gets a null sender. A
            // wrong name makes GetMethod return null and Invoke then throws, and an exception in
            // the handler comes back wrapped in a TargetInvocationException.
            form.GetType().GetMethod(handler, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(form, new object[] { null, EventArgs.Empty });
        }

        private static string[] Selected(string table)
        {
            // Returns the selected ids in table order, which the assertions compare as exact
            // sequences.
            return Service.get_Table(table).Features.Where(f => f.Selected).Select(f => f.sellaTiaID).ToArray();
        }

        [Fact]
        public void PlugIn_AddsItsItems_ItsActionsWaitForTheLicence_AndAMapClickOpensTheNearestJunctionOrReach()
        {
            BuildRiver();
            MenuStrip menu = MainForm.Controls.OfType<MenuStrip>().First();
            ToolStripMenuItem edit = (ToolStripMenuItem)((ToolStripMenuItem)menu.Items["mnuEdit"]).DropDownItems["PlugIn_OBVEBEX_WELRATIA_Edit_Welratia"];
            // Substring(23) drops the 23-character prefix PlugIn_OBVEBEX_WELRATIA, so an item
            // named PlugIn_OBVEBEX_WELRATIA_Junction is compared as _Junction, in menu order.
            Assert.Equal(new[] { "_Junction", "_Reach", "_CrossSection", "_River" }, edit.DropDownItems.Cast<ToolStripItem>().Select(i => i.Name.Substring(23)));
            Assert.True(((ToolStripMenuItem)menu.Items["mnuView"]).DropDownItems.ContainsKey("PlugIn_OBVEBEX_WELRATIA_View_Welratia"));
            ToolStripMenuItem tools = (ToolStripMenuItem)((ToolStripMenuItem)menu.Items["mnuTools"]).DropDownItems["PlugIn_OBVEBEX_WELRATIA_Tools_Welratia"];
            Assert.True(tools.DropDownItems.ContainsKey("PlugIn_OBVEBEX_WELRATIA_Tools"));
            // The plug-in's control must appear exactly once anywhere in the main window.
            Assert.Single(MainForm.Controls.Find("PlugIn_OBVEBEX_WELRATIA", true));

            // No key: the menu action opens nothing.
            edit.DropDownItems["PlugIn_OBVEBEX_WELRATIA_Junction"].PerformClick();
            // The junction editor must not be among the open forms after the click.
            Assert.Empty(Application.OpenForms.OfType<unEdObvebexJunction>());

            // Info mode, 2 px a metre (5 px = 2.5 m): a junction before the reach it ends.
            List<string> layers = new List<string> { "r_junction", "r_reach", "r_cross_section" };
            MouseEventArgs left = new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0);
            // In select mode the plug-in returns false for the same click that opens a junction in
            // info mode.
            Assert.False(Plugin.Event_MouseUp(null, left, enumWorkingMode.wmSelect, 2, new unEdPoint(61, 0, 0), layers));
            // The point (61, 0) is 1 m from J2 at (60, 0), where R1 also starts, and the junction
            // editor is the one that opens.
            Assert.True(Plugin.Event_MouseUp(null, left, enumWorkingMode.wmInfo, 2, new unEdPoint(61, 0, 0), layers));
            Assert.Equal("J2", Control<TextBox>(Application.OpenForms.OfType<unEdObvebexJunction>().Single(), "tbUnEdId").Text);
            // The point (90, 1) is 1 m off R2 and 30 m from J2 and J3, so the reach editor opens
            // on R2.
            Assert.True(Plugin.Event_MouseUp(null, left, enumWorkingMode.wmInfo, 2, new unEdPoint(90, 1, 0), layers));
            // The reach editor's id box is reached directly here rather than through Control.
            Assert.Equal("R2", Application.OpenForms.OfType<unEdObvebexReach>().Single().tbUnEdId.Text);
        }

        [Theory]
        [InlineData("r_junction", "J2", "tbUnEdId")]
        [InlineData("r_reach", "R2", "tbUnEdId")]
        [InlineData("r_cross_section", "CS2", "tbSellaTiaId")]
        public void Editor_AppliedAfterAQueryWithoutMatch_LeavesTheFeatureShownBefore(string table, string id, string id_box)
        {
            // The editor is opened on the given id and the query then selects nothing.
            BuildRiver();
            Assert.True(Plugin.RunFunction("EditByDialogue", table, id));
            // Exactly one visible form other than the main window must be open, namely the editor;
            // a missing editor or a leftover form fails here.
            Form form = Application.OpenForms.Cast<Form>().Single(f => f.Name != "unEdMDIForm" && f.Visible);
            Click(form, "toolQuery_Click");
            // An id that no feature has, so the selection matches nothing.
            Control<TextBox>(form, id_box).Text = "none";
            Click(form, "toolSelect_Click");
            Click(form, "bApply_Click");
            // The feature is still found under its old id after Apply.
            Assert.NotNull(Service.get_Table(table).get_Feature(id));
        }

        [Theory]
        [InlineData("r_junction", "J2", "tbUnEdId")]
        [InlineData("r_reach", "R2", "tbUnEdId")]
        [InlineData("r_cross_section", "CS2", "tbSellaTiaId")]
        public void Editor_RenamedOnApply_ListsTheNewNameInItsGrid(string table, string id, string id_box)
        {
            BuildRiver();
            Assert.True(Plugin.RunFunction("EditByDialogue", table, id));
            Form form = Application.OpenForms.Cast<Form>().Single(f => f.Name != "unEdMDIForm" && f.Visible);
            // The new id is typed into the editor's id box, which is tbUnEdId for junctions and
            // reaches and tbSellaTiaId for cross sections.
            Control<TextBox>(form, id_box).Text = "NEW";
            Click(form, "bApply_Click");
            DataGridView grid = Control<DataGridView>(form, "DataGrid");
            // The grid's UNEDID column must hold the new name after Apply.
            Assert.Contains("NEW", grid.Rows.Cast<DataGridViewRow>().Select(r => r.Cells["UNEDID"].Value));
        }

        [Theory]
        [InlineData("r_junction", "J2", "txtTerrain", "110.5", "teren", 110.5)]
        [InlineData("r_reach", "R2", "txtLength", "", "length", null)]
        [InlineData("r_cross_section", "CS2", "tbDescription", "weir", "description", "weir")]
        public void Editor_OpensOnAFeature_AndSavesItsValueToTheTable(string table, string id, string box, string text, string column, object value)
        {
            BuildRiver();
            // R2 gets a length of 59 first, so that clearing txtLength is seen as a change to
            // DBNull.
            Service.get_Table("r_reach").get_Feature("R2").DataRow["length"] = 59.0;
            Assert.True(Plugin.RunFunction("CanBeEditedByDialogue", table));
            // k_usek is not one of the plug-in's tables, so no dialogue is offered for it.
            Assert.False(Plugin.RunFunction("CanBeEditedByDialogue", "k_usek"));
            Assert.True(Plugin.RunFunction("EditByDialogue", table, id));
            Form form = Application.OpenForms.Cast<Form>().Single(f => f.Name != "unEdMDIForm" && f.Visible);

            Control<TextBox>(form, box).Text = text;
            Click(form, "bApply_Click");
            IFeature feature = Service.get_Table(table).get_Feature(id);
            // A null expected value stands for the cleared length, which the table holds as
            // DBNull.
            Assert.Equal(value ?? DBNull.Value, feature.DataRow[column]);

            // A change made in the property grid is shown by the open editor.
            feature.DataRow[column] = value == null ? 12.0 : value;
            feature.DataRow["c_r_river"] = "Labe";
            // Tells the open editor that the row changed, and its river box must then show the new
            // name.
            Assert.True(Plugin.RunFunction("UpdateData_FromPropertyGrid", table, id));
            Assert.Equal("Labe", Control<TextBox>(form, "tbRiver").Text);
        }

        [Fact]
        public void ReachLength_IsRecalculatedFromItsPolyline_AndTheFunctionsDialogueTurnsASelectedReach()
        {
            BuildRiver();
            Assert.True(Plugin.RunFunction("EditByDialogue", "r_reach", "R1"));
            unEdObvebexReach editor = Application.OpenForms.OfType<unEdObvebexReach>().Single();
            // The editor shows R1's length worked out from the polyline, 50 + 50 = 100.
            Assert.Equal("100", editor.txtCLength.Text);
            Assert.Equal(new[] { "J2", "J1" }, new[] { editor.txtFromNode.Text, editor.txtToNode.Text });
            // Recalculates every reach, so R2, which had no stored length, also gets its 60.
            Click(editor, "toolDataRecalculateAll_Click");
            Assert.Equal(new[] { 100.0, 60.0 }, Service.get_Table("r_reach").Features.Select(f => Convert.ToDouble(f.DataRow["length"])));

            IFeature reach = Service.get_Table("r_reach").get_Feature("R1");
            reach.Selected = true;
            // The length is cleared so that the tools dialogue has to write it back.
            reach.DataRow["length"] = DBNull.Value;
            sellaTiaObvebexTools tools = new sellaTiaObvebexTools();
            tools.Show();
            tools.rbRecalculateSelectedReachesLength.Checked = true;
            Click(tools, "bApply_Click");
            Assert.Equal(100.0, Convert.ToDouble(reach.DataRow["length"]));
            tools.rbChangeSelectedReachesDirection.Checked = true;
            // Turning the reach swaps its junctions and reverses its vertices, so the x values 60,
            // 30, 0 become 0, 30, 60.
            Click(tools, "bApply_Click");
            Assert.Equal(new[] { "J1", "J2" }, new[] { reach.FromConnection.FeatureID, reach.ToConnection.FeatureID });
            Assert.Equal(new[] { 0.0, 30, 60 }, reach.GraphicObject.Vertexes.Select(v => v.X));
            // R2 was not selected and still ends in J2.
            Assert.Equal("J2", Service.get_Table("r_reach").get_Feature("R2").ToConnection.FeatureID);
        }

        [Fact]
        public void CrossSection_PlotsItsPointsFromTheJunctionInTheBed()
        {
            BuildRiver();
            Assert.True(Plugin.RunFunction("EditByDialogue", "r_cross_section", "CS2"));
            sellaTiaObvebexCrossSection editor = Application.OpenForms.OfType<sellaTiaObvebexCrossSection>().Single();
            // The first curve is the profile: its X is the offset across the section from the bed
            // vertex and its Y is the vertex z.
            ZedGraph.IPointList profile = editor.XYZGraph.GraphPane.CurveList[0].Points;
            Assert.Equal(new[] { -20.0, -5, 0, 5, 20 }, Enumerable.Range(0, profile.Count).Select(i => profile[i].X));
            Assert.Equal(new[] { 107.0, 103, 102, 103, 107 }, Enumerable.Range(0, profile.Count).Select(i => profile[i].Y));
            // Apart from the profile there are five curves, as many as the section has points.
            Assert.Equal(5, editor.XYZGraph.GraphPane.CurveList.Count - 1);
            // Row 2 is the bed vertex at offset 0, which lies on J2.
            Assert.Equal("J2", editor.XYZGrid["junction", 2].Value);

            // The update dialogue of its tool menu plots the same points.
            sellaTiaObvebexUpdateCrossSection update = new sellaTiaObvebexUpdateCrossSection { CrossSection = Service.get_Table("r_cross_section").get_Feature("CS2") };
            update.Show();
            ZedGraph.IPointList points = update.XZGraph.GraphPane.CurveList[0].Points;
            Assert.Equal(Enumerable.Range(0, profile.Count).Select(i => profile[i]), Enumerable.Range(0, points.Count).Select(i => points[i]));

            // A cell typed with text or cleared, in either grid, leaves the plotted profile as it was.
            update.XZGrid["z", 1].Value = "abc";
            update.XZGrid["X", 2].Value = null;
            Assert.Equal(103.0, update.XZGraph.GraphPane.CurveList[0].Points[1].Y);
            // The same kind of entries in the editor's grid, including empty junction and type
            // cells, must leave points 1 and 2 at 103 and 102.
            editor.XYZGrid["z", 1].Value = "abc";
            editor.XYZGrid["distance", 2].Value = null;
            editor.XYZGrid["junction", 0].Value = null;
            editor.XYZGrid["type", 3].Value = null;
            Assert.Equal(new[] { 103.0, 102 }, new[] { 1, 2 }.Select(i => editor.XYZGraph.GraphPane.CurveList[0].Points[i].Y));
        }

        [Fact]
        public void Selections_SelectJunctionsOfSelectedReaches_AndAReachWithNoJunction()
        {
            BuildRiver();
            // R3 leaves J3 at (120, 0), and its end connection is then replaced by one with an
            // empty table and id.
            IFeature lone = Reach("R3", "J3", "", 120, 0, 103, 150, 30, 104);
            lone.ToConnection = Service.GetObjectFactory().GetNewFeatureConnection("", "");
            sellaTiaObvebexSelection form = new sellaTiaObvebexSelection();
            form.Show();
            Service.get_Table("r_reach").get_Feature("R1").Selected = true;
            form.rbSelectJunctionConectedToSelectedReaches.Checked = true;
            // With index 1 only J2, the junction R1 leaves, is selected; with index 2 J1, the
            // junction it ends in, is added as well.
            form.cbSelectJunctionConectedToSelectedReaches.SelectedIndex = 1;
            Click(form, "bApply_Click");
            Assert.Equal(new[] { "J2" }, Selected("r_junction"));
            form.cbSelectJunctionConectedToSelectedReaches.SelectedIndex = 2;
            Click(form, "bApply_Click");
            Assert.Equal(new[] { "J1", "J2" }, Selected("r_junction"));

            // Only the reach whose end has no junction.
            Service.ClearSelection("r_reach");
            form.rbSelectReachesWithoutConnectedJunction.Checked = true;
            Click(form, "bApply_Click");
            // R3 is the only reach selected, because its end has no junction.
            Assert.Equal(new[] { "R3" }, Selected("r_reach"));
        }

        [Fact]
        public void Rivers_ListTheRiver_SelectItsFeatures_AndRenameItEverywhere()
        {
            BuildRiver();
            sellaTiaObvebexMain.ShowDialogueOfObject("c_r_river", -1);
            unEdObvebexRivers form = Application.OpenForms.OfType<unEdObvebexRivers>().Single();
            Assert.Equal("Vltava", form.txtName.Text);
            // The basic-type combo must stand at index 2 for the river, both now and after the
            // rename.
            Assert.Equal(2, form.cbBasicTypeDescription.SelectedIndex);
            Click(form, "bSelect_Click");
            // The river's select button selects both reaches and all three cross sections, each of
            // which carries Vltava.
            Assert.Equal(new[] { "R1", "R2" }, Selected("r_reach"));
            Assert.Equal(3, Selected("r_cross_section").Length);

            // Renamed, the river is listed again under its new name, with its reaches.
            sellaTiaObvebexMain.RenameFeature_River("Vltava", "Vltava Nova");
            // The form is closed so that reopening the dialogue gives a new form and Single()
            // finds only that one.
            form.Close();
            sellaTiaObvebexMain.ShowDialogueOfObject("c_r_river", -1);
            form = Application.OpenForms.OfType<unEdObvebexRivers>().Single();
            // Only the new name is listed; the old name no longer appears.
            Assert.Equal(new[] { "Vltava Nova" }, Control<ListBox>(form, "lbRivers").Items.Cast<string>());
            Assert.Equal(2, form.cbBasicTypeDescription.SelectedIndex);
        }

        [Fact]
        public void LongProfile_OfTheSelectedRiver_DrawsItsJunctionsInStationingOrderFromTheMouth()
        {
            BuildRiver();
            foreach (IFeature reach in Service.get_Table("r_reach").Features) reach.Selected = true;
            sellaTiaObvebexLongitudinalSection.ShowLongProfileOfSelection();
            sellaTiaObvebexLongProfDLL form = Application.OpenForms.OfType<sellaTiaObvebexLongProfDLL>().Single();
            // The profile opens in the River format.
            Assert.Equal("River", form.toolFormat.Text);
            // The profile object is read from the form's private field sellaTiaLP.
            sellaTia.LongProfile.sellaTiaLongProfile profile = (sellaTia.LongProfile.sellaTiaLongProfile)typeof(sellaTiaObvebexLongProfDLL).GetField("sellaTiaLP", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form);
            List<string> nodes = new List<string>();
            profile.FillListOfNodeNamesInLongitudinalSection(ref nodes);
            Assert.Equal(new[] { "J1", "J2", "J3" }, nodes);
            // Stationing adds up the reach lengths from the mouth: J1 at 0, J2 after R1's 100 m,
            // and J3 after R2's 60 m more, at 160.
            Assert.Equal(new[] { 0f, 100f, 160f }, nodes.Select(n => (float)profile.GetNodeAttribute(n, "Stationing")));
            Assert.All(nodes, n => Assert.Equal("CrossSection", profile.GetNodeAttribute(n, "Shape").ToString()));
            // Renders the picture box to a bitmap; at least one pixel of its middle row must
            // differ from the corner pixel, which shows that something was drawn.
            System.Drawing.Bitmap picture = new System.Drawing.Bitmap(form.picPic.Width, form.picPic.Height);
            form.picPic.DrawToBitmap(picture, new System.Drawing.Rectangle(0, 0, picture.Width, picture.Height));
            Assert.Contains(Enumerable.Range(0, picture.Width).Select(x => picture.GetPixel(x, picture.Height / 2).ToArgb()), c => c != picture.GetPixel(0, 0).ToArgb());
        }

        [Fact]
        public void LongProfile_OfARiverWhoseCrossSectionsAreFlatAsDrawn_StillListsItsJunctions()
        {
            // Drawn on a map without terrain: every cross-section vertex at 0, so no junction lies in a bed.
            BuildRiver();
            foreach (IFeature section in Service.get_Table("r_cross_section").Features)
                foreach (unEdPoint vertex in section.GraphicObject.Vertexes) vertex.Z = 0;
            foreach (IFeature reach in Service.get_Table("r_reach").Features) reach.Selected = true;
            sellaTiaObvebexLongitudinalSection.ShowLongProfileOfSelection();
            sellaTiaObvebexLongProfDLL form = Application.OpenForms.OfType<sellaTiaObvebexLongProfDLL>().Single();
            sellaTia.LongProfile.sellaTiaLongProfile profile = (sellaTia.LongProfile.sellaTiaLongProfile)typeof(sellaTiaObvebexLongProfDLL).GetField("sellaTiaLP", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form);
            List<string> nodes = new List<string>();
            profile.FillListOfNodeNamesInLongitudinalSection(ref nodes);
            Assert.Equal(new[] { "J1", "J2", "J3" }, nodes);
        }

        [Fact]
        public void LongProfile_InAFormatWithNodeData_TakesAJunctionsInflowFromTheReachAboveIt()
        {
            BuildRiver();
            // Both lengths are stored explicitly, and these are the values the node data maps in.
            Service.get_Table("r_reach").get_Feature("R1").DataRow["length"] = 100.0;
            Service.get_Table("r_reach").get_Feature("R2").DataRow["length"] = 60.0;
            foreach (IFeature reach in Service.get_Table("r_reach").Features) reach.Selected = true;
            // The format file goes to a LongProf folder under My Documents, where the profile form
            // picks up extra formats.
            string folder = System.IO.Path.Combine(Service.GetDirectoryName_SpecialFolderMyDocuments(), "LongProf"), file = System.IO.Path.Combine(folder, "inflow.xml");
            System.IO.Directory.CreateDirectory(folder);
            // The Inflow format maps the dno node value to the reach length, both on the way in
            // and on the way out.
            System.IO.File.WriteAllText(file, "<sellaTiaLongProfile type=\"river\"><format name=\"Inflow\"><node_data><data name=\"dno\" name_in=\"length\" name_out=\"length\" /></node_data></format></sellaTiaLongProfile>");
            try
            {
                sellaTiaObvebexLongitudinalSection.ShowLongProfileOfSelection();
                sellaTiaObvebexLongProfDLL form = Application.OpenForms.OfType<sellaTiaObvebexLongProfDLL>().Single();
                // Selects the second entry of the format list; the assertions below rely on it
                // being Inflow.
                form.toolFormat.SelectedIndex = 1;
                object profile = typeof(sellaTiaObvebexLongProfDLL).GetField("sellaTiaLP", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form);
                // The nodes are read by reflection from the profile's private ListOfNodes field,
                // and the one named J2 is picked out.
                object node = ((System.Collections.IEnumerable)profile.GetType().GetField("ListOfNodes", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(profile)).Cast<object>().Single(n => (string)n.GetType().GetProperty("Name").GetValue(n) == "J2");
                // DataValue returns a pair whose In and Out properties hold the node's inflow and
                // outflow values for dno.
                object pair = node.GetType().GetMethod("DataValue", new[] { typeof(string) }).Invoke(node, new object[] { "dno" });
                // J2 takes its inflow from R2, which ends in it, and its outflow from R1.
                Assert.Equal(new[] { 60f, 100f }, new[] { "In", "Out" }.Select(p => (float)pair.GetType().GetProperty(p).GetValue(pair)));
            }
            finally
            {
                // The finally block removes the format file even when an assertion fails, so later
                // runs do not see it; the folder is left in place.
                System.IO.File.Delete(file);
            }
        }

        [Fact]
        public void CrossSectionEditor_RowMenuMakesTheChosenPointTheLeftBankAndTheReachJunction()
        {
            BuildRiver();
            Assert.True(Plugin.RunFunction("EditByDialogue", "r_cross_section", "CS2"));
            sellaTiaObvebexCrossSection editor = Application.OpenForms.OfType<sellaTiaObvebexCrossSection>().Single();
            // A right click on the header of row 0 must open the editor's row menu.
            MainWindow.RightClickRowHeader(editor.XYZGrid, 0);
            Assert.True(editor.ctxRowMenu.Visible);
            // Row 0 is the point (60, -20). A new junction CS2_left with subtype 3 is placed there
            // and linked to CS2.
            editor.ctxRowMenuLeftBankJunction.PerformClick();
            IFeature left = Service.get_Table("r_junction").get_Feature("CS2_left");
            Assert.Equal(new object[] { 3, 60.0, -20.0, "CS2" }, new object[] { left.SubType, left.GraphicObject.Vertexes[0].X, left.GraphicObject.Vertexes[0].Y, left.DataRow["c_r_cross_section"] });

            // The reach junction moves from the bed to the chosen point.
            MainWindow.RightClickRowHeader(editor.XYZGrid, 1);
            editor.ctxRowMenuReachJunction.PerformClick();
            // The junction column now shows CS2_left on row 0, J2 on row 1, and nothing on the bed
            // row 2.
            Assert.Equal(new object[] { "CS2_left", "J2", "" }, Enumerable.Range(0, 3).Select(i => editor.XYZGrid["junction", i].Value));
            // J2 itself is moved to the chosen point, so its y becomes -5.
            Assert.Equal(-5.0, Service.get_Table("r_junction").get_Feature("J2").GraphicObject.Vertexes[0].Y);
        }

        [Fact]
        public void CrossSectionEditor_MovesASubtypeOneJunctionAsTheReachJunction_FromItsOldPoint()
        {
            BuildRiver();
            IFeature junction = Service.get_Table("r_junction").get_Feature("J2");
            // J2 is given subtype 1 instead of 2, and it is still moved as the reach junction.
            junction.SubType = 1;
            Assert.True(Plugin.RunFunction("EditByDialogue", "r_cross_section", "CS2"));
            sellaTiaObvebexCrossSection editor = Application.OpenForms.OfType<sellaTiaObvebexCrossSection>().Single();
            MainWindow.RightClickRowHeader(editor.XYZGrid, 1);
            editor.ctxRowMenuReachJunction.PerformClick();
            Click(editor, "bApply_Click");
            Assert.Equal(new object[] { "", "J2", "", "", "" }, Enumerable.Range(0, 5).Select(i => editor.XYZGrid["junction", i].Value));
            // After Apply, J2's dno takes the z of row 1, which is 101 + 2 = 103.
            Assert.Equal(103.0, Convert.ToDouble(junction.DataRow["dno"]));

            // With a second reach junction on the section neither is moved: the chosen point stays free.
            IFeature second = AddFeature(Service.get_Table("r_junction"), "J9", 500, 500, 100);
            second.SubType = 2;
            second.DataRow["c_r_cross_section"] = "CS2";
            MainWindow.RightClickRowHeader(editor.XYZGrid, 3);
            editor.ctxRowMenuReachJunction.PerformClick();
            Assert.Equal(new object[] { "", "J2", "", "", "" }, Enumerable.Range(0, 5).Select(i => editor.XYZGrid["junction", i].Value));
            // Neither junction moves: J2 stays on row 1, and J9 keeps its x of 500.
            Assert.Equal(500.0, second.GraphicObject.Vertexes[0].X);
        }

        [Fact]
        public void JunctionEditor_KeepsAMissingSubtypeEmpty_AndItsSelectionAddsNoSubtype()
        {
            BuildRiver();
            IFeature lone = Service.get_Table("r_junction").get_Feature("J1");
            // J1's subtype is set to -1, which counts here as missing.
            lone.SubType = -1;
            Assert.True(Plugin.RunFunction("EditByDialogue", "r_junction", "J2"));
            unEdObvebexJunction form = Application.OpenForms.OfType<unEdObvebexJunction>().Single();
            // The editor is already open on J2, so J1 loads into the same form that was captured
            // above.
            Assert.True(Plugin.RunFunction("EditByDialogue", "r_junction", "J1"));
            // The subtype combo shows no selection, and Apply writes -1 back rather than a listed
            // subtype.
            Assert.Equal(-1, Control<ComboBox>(form, "cbSubType").SelectedIndex);
            Click(form, "bApply_Click");
            Assert.Equal(-1, lone.SubType);

            // From J2, whose subtype is listed second: the selection "J%" finds all three junctions.
            Assert.True(Plugin.RunFunction("EditByDialogue", "r_junction", "J2"));
            Click(form, "toolQuery_Click");
            Control<TextBox>(form, "tbUnEdId").Text = "J%";
            Click(form, "toolSelect_Click");
            // The pattern J% matches J1, J2 and J3, so the grid shows three rows.
            Assert.Equal(3, Control<DataGridView>(form, "DataGrid").RowCount);
        }
    }
}
