/*
 * Drives a hydrology plug-in inside its host program, with no user input. The static fields load
 * the host's main form, create the plug-in on it and keep one service for tables, the object
 * factory and the main window; every test shares them. Each test starts a new project, fills the
 * host's tables through the service, then opens editors through the plug-in's RunFunction or runs
 * form handlers by reflection, and checks controls, rows and features. Modal windows are answered
 * by a polling timer armed before the click that shows them. The block rain tests write an XML
 * file under the user's Personal folder and restore what was there in their finally blocks.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using sellaTia.Brararex.Hydro;
using sellaTia.Common;
using sellaTia.TypeLib;
using Xunit;

namespace sellaTia.CSharp.Tests.Hydro
{
    /// <summary>
    /// The plug-in as the program joins it: the host's main window is loaded (not shown) and the
    /// plug-in is created on it; a project is built in the host's tables. The menu actions wait
    /// for the licence, which refuses here, so the jobs are run through what their handlers call.
    /// </summary>
    public class HydroTests : IDisposable
    {
        /// <summary>
        /// Static initializers run in textual order, so the host's main form is obtained before the
        /// plug-in below is created on it.
        /// </summary>
        private static readonly Form MainForm = MainWindow.Form;
        /// <summary>
        /// One plug-in instance serves every test in the class, because xUnit creates a new class
        /// instance per test but statics stay.
        /// </summary>
        private static readonly IPlugin Plugin = new unEdObvebexHydro();
        private static readonly unEdServis Service = new unEdServis();


        /// <summary>
        /// xUnit calls Dispose after each test. Closing every form except the host's own lets the
        /// next test find its editor with Single().
        /// </summary>
        public void Dispose()
        {
            // ToList copies the list first, because each Close removes a form from
            // Application.OpenForms while it is being enumerated.
            foreach (Form form in Application.OpenForms.Cast<Form>().Where(f => f.Name != "unEdMDIForm").ToList()) form.Close();
        }

        /// <summary>
        /// Turns a flat list of coordinates into vertices: AddFeature(gauges, "X1", 200, 600) makes
        /// one point at (200, 600, 0). The list must have an even count, or xy[i + 1] throws.
        /// </summary>
        private static IFeature AddFeature(IFeatureTable table, string id, params double[] xy)
        {
            List<unEdPoint> points = new List<unEdPoint>();
            for (int i = 0; i < xy.Length; i += 2) points.Add(new unEdPoint(xy[i], xy[i + 1], 0));
            // Region tables get a polygon; every other feature type gets a point geometry.
            enumGraphicObjectType type = table.FeatureType == enumFeatureType.Region ? enumGraphicObjectType.enumPolygon : enumGraphicObjectType.POINT;
            IFeature feature = Service.GetObjectFactory().GetNewFeature(Service.GetObjectFactory().GetNewGraphicObject(type, points), 0, id);
            // The feature is passed by ref, and the method returns whatever FeatureAdd leaves in
            // the variable.
            table.FeatureAdd(ref feature);
            return feature;
        }

        /// <summary>
        /// A new project's three edited layers, catchments (squares of 100 m), point inflows and
        /// rain gauges, each with a feature X1 and X2; district 1 is "one".
        /// </summary>
        private static void BuildProject()
        {
            // The new project is created first, so the rows added below start from the tables of a
            // fresh project.
            MainWindow.NewProject();
            DataRow district = Service.get_Table("c_oblast").DataTable.NewRow();
            // The node inflow tests read this row: code 1 is shown as the name "one".
            district["hodnota"] = 1; district["nazev"] = "one";
            district.Table.Rows.Add(district);
            IFeatureTable catchments = Service.get_Table("povodi"), inflows = Service.get_Table("uzlovy_vtok"), gauges = Service.get_Table("rain_gauge");
            for (int i = 1; i <= 2; i++)
            {
                // For i = 1 the square runs from (200, 0) to (300, 100), and for i = 2 from (400,
                // 0) to (500, 100). Each is 100 m × 100 m = 10 000 m², which matches the stored
                // area of 1.0 ha.
                IFeature catchment = AddFeature(catchments, "X" + i, 200 * i, 0, 200 * i + 100, 0, 200 * i + 100, 100, 200 * i, 100);
                catchment.DataRow["plocha"] = 1.0;
                catchment.DataRow["c_system_odvodneni"] = 1;
                // The inflows lie at y = 300 and the gauges at y = 600, so the gauge X2 is at
                // (400, 600), the target of the map click test.
                AddFeature(inflows, "X" + i, 200 * i, 300);
                AddFeature(gauges, "X" + i, 200 * i, 600);
            }
        }

        /// <summary>
        /// Find searches child controls recursively. Single throws when no control or more than one
        /// has the name, and the cast throws when the control is of another type.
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
            // Handlers are private instance methods with a (sender, EventArgs) signature, so they
            // are called with a null sender. An exception thrown in the handler arrives wrapped in
            // a TargetInvocationException.
            form.GetType().GetMethod(handler, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(form, new object[] { null, EventArgs.Empty });
        }

        /// <summary>
        /// Answers the next modal window that matches, once it is shown, on the modal loop.
        /// </summary>
        private static void AnswerModal(Func<Form, bool> which, Action<Form> answer)
        {
            // A WinForms timer ticks on the UI thread's message loop. It therefore fires inside
            // the modal loop of a ShowDialog started by the next Click, which is why it is armed
            // before that click.
            System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 100 };
            timer.Tick += (sender, e) =>
            {
                // Only visible forms count, so forms that are loaded but hidden, such as the
                // host's main window, are never answered.
                Form form = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Visible && which(f));
                if (form == null) return;
                // The timer stops before the answer runs, so one modal window is answered only
                // once even if answering it pumps more ticks.
                timer.Stop();
                answer(form);
            };
            timer.Start();
        }

        [Fact]
        public void PlugIn_AddsItsMenus_ItsActionsWaitForTheLicence_AndAMapClickOpensTheNearestGauge()
        {
            BuildProject();
            // The host's menus are the items of the first MenuStrip on its main form. The
            // plug-in's items are looked up by name under them.
            MenuStrip menu = Service.GetMainForm().Controls.OfType<MenuStrip>().First();
            ToolStripMenuItem edit = (ToolStripMenuItem)menu.Items["mnuEdit"];
            ToolStripMenuItem tools = (ToolStripMenuItem)menu.Items["mnuTools"];
            foreach (string item in new[] { "_Catchment", "_NodeInflow", "_RainGauge" }) Assert.True(edit.DropDownItems.ContainsKey("PlugIn_OBVEBEX_HYDRO" + item));
            Assert.True(tools.DropDownItems.ContainsKey("PlugIn_OBVEBEX_HYDRO_BlockRainDB"));
            // The isoline tool item is a submenu with exactly two entries.
            Assert.Equal(2, ((ToolStripMenuItem)tools.DropDownItems["PlugIn_OBVEBEX_HYDRO_SFIsolines"]).DropDownItems.Count);

            // No key: the menu action opens nothing.
            edit.DropDownItems["PlugIn_OBVEBEX_HYDRO_RainGauge"].PerformClick();
            // PerformClick runs the handler synchronously, so the refusal can be checked on the
            // next line.
            Assert.Empty(Application.OpenForms.OfType<sellaTiaObvebexRainGauge>());

            // Info mode, 2 px a metre: X2 at (400, 600) is 1.5 m from the click, within 5 px.
            List<string> layers = new List<string> { "rain_gauge", "uzlovy_vtok", "povodi" };
            // In select mode the click returns false even at the spot that opens the gauge in info
            // mode.
            Assert.False(Plugin.Event_MouseUp(null, new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0), enumWorkingMode.wmSelect, 2, new unEdPoint(401.5, 600, 0), layers));
            // At x = 404 the gauge X2 is 4 m away, 4 × 2 = 8 px, beyond the 5 px limit, so nothing
            // opens.
            Assert.False(Plugin.Event_MouseUp(null, new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0), enumWorkingMode.wmInfo, 2, new unEdPoint(404, 600, 0), layers));
            Assert.True(Plugin.Event_MouseUp(null, new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0), enumWorkingMode.wmInfo, 2, new unEdPoint(401.5, 600, 0), layers));
            // The editor opened by the click shows the nearest gauge's id, X2; X1 at (200, 600) is
            // 200 m away.
            Assert.Equal("X2", Control<TextBox>(Application.OpenForms.OfType<sellaTiaObvebexRainGauge>().Single(), "tbSellaTiaId").Text);
        }

        [Theory]
        [InlineData("povodi", "txtNote")]
        [InlineData("uzlovy_vtok", "txtNote")]
        [InlineData("rain_gauge", "txtDescription")]
        public void Editor_OpensOnAFeature_AndSavesItsValuesToTheFeatureTable(string table, string note_box)
        {
            BuildProject();
            // All three edited layers are accepted for dialogue editing, while the other table
            // name is refused.
            Assert.True(Plugin.RunFunction("CanBeEditedByDialogue", table));
            Assert.False(Plugin.RunFunction("CanBeEditedByDialogue", "k_uzel"));
            Assert.True(Plugin.RunFunction("EditByDialogue", table, "X2"));
            // Only one form from the plug-in's assembly can be open, because Dispose closed those
            // of earlier tests.
            Form form = Application.OpenForms.Cast<Form>().Single(f => f.GetType().Assembly == typeof(unEdObvebexHydro).Assembly);
            Assert.Equal("", Control<TextBox>(form, note_box).Text);

            Control<TextBox>(form, note_box).Text = "new note";
            // Apply copies the note box into the poznamka column of the feature shown, X2 only. X1
            // keeps DBNull, the value of a new row.
            Click(form, "bApply_Click");
            IFeature feature = Service.get_Table(table).get_Feature("X2");
            Assert.Equal("new note", feature.DataRow["poznamka"]);
            Assert.Equal(DBNull.Value, Service.get_Table(table).get_Feature("X1").DataRow["poznamka"]);

            // A change made in the property grid is shown by the open dialogue.
            feature.DataRow["poznamka"] = "from the grid";
            // The row is changed directly, outside the dialogue. The call asks the open dialogue
            // to reload X2, and the box then shows the new text.
            Assert.True(Plugin.RunFunction("UpdateData_FromPropertyGrid", table, "X2"));
            Assert.Equal("from the grid", Control<TextBox>(form, note_box).Text);
        }

        [Fact]
        public void RainGaugeEditor_PutsTheTimeSeriesChosenFromTheList_IntoItsBox()
        {
            BuildProject();
            DataTable data = Service.get_Table("c_data").DataTable;
            // Two of the three rows share typ 4. The list opened below shows TS-South as its
            // second item, so Pattern, with typ 1, is not among its items.
            foreach (object[] values in new[] { new object[] { "Pattern", 1 }, new object[] { "TS-North", 4 }, new object[] { "TS-South", 4 } })
            {
                DataRow row = data.NewRow();
                row["nazev"] = values[0]; row["typ"] = values[1];
                data.Rows.Add(row);
            }
            Assert.True(Plugin.RunFunction("EditByDialogue", "rain_gauge", "X2"));
            sellaTiaObvebexRainGauge form = Application.OpenForms.OfType<sellaTiaObvebexRainGauge>().Single();
            // The gauge's sub type is chosen through the combo's SelectedValue, by the enum value
            // cast to int, before the series button is pressed.
            Control<ComboBox>(form, "cbSubType").SelectedValue = (int)sellaTiaObvebexMain.sellaTiaRainGaugeSubType.urgstCasovyRadKlimatDataOut;

            // The list holds the time series only: TS-South is its second item.
            AnswerModal(f => f is sellaTiaList, f => { ((sellaTiaList)f).SetSelectedByListedText("TS-South"); f.DialogResult = DialogResult.OK; });
            Click(form, "btnTS_Click");
            // The confirmed name is written into the series box.
            Assert.Equal("TS-South", Control<TextBox>(form, "txtTS").Text);
        }

        [Fact]
        public void RainGaugeEditor_KeepsAMissingTypeEmpty()
        {
            BuildProject();
            // The reference to X2 is taken before editing, so its SubType can be read after Apply
            // without a new lookup.
            IFeature untyped = Service.get_Table("rain_gauge").get_Feature("X2");
            Service.get_Table("rain_gauge").get_Feature("X1").SubType = 3;
            Assert.True(Plugin.RunFunction("EditByDialogue", "rain_gauge", "X1"));
            sellaTiaObvebexRainGauge form = Application.OpenForms.OfType<sellaTiaObvebexRainGauge>().Single();
            // The second call loads X2 into the editor already open for X1. The same form object
            // is then checked for X2's values.
            Assert.True(Plugin.RunFunction("EditByDialogue", "rain_gauge", "X2"));
            // X1's sub type 3 must not stay in the combo. X2's missing type shows as no selection,
            // index -1.
            Assert.Equal(-1, Control<ComboBox>(form, "cbSubType").SelectedIndex);
            Click(form, "bApply_Click");
            // Applying with no selection stores -1 as the sub type.
            Assert.Equal(-1, untyped.SubType);
        }

        [Fact]
        public void NodeInflowEditor_ShowsTheStoredDistrict_AndSavesTheChosenOne()
        {
            BuildProject();
            // Code 1 refers to the district row named "one" that BuildProject added.
            Service.get_Table("uzlovy_vtok").get_Feature("X1").DataRow["c_oblast"] = 1;
            Assert.True(Plugin.RunFunction("EditByDialogue", "uzlovy_vtok", "X1"));
            sellaTiaObvebexNodeInflow form = Application.OpenForms.OfType<sellaTiaObvebexNodeInflow>().Single();
            Assert.Equal("one", Control<TextBox>(form, "txtDistrict").Text);

            Assert.True(Plugin.RunFunction("EditByDialogue", "uzlovy_vtok", "X2"));
            // Switching to X2, which has no district, clears the box instead of keeping X1's name.
            Assert.Equal("", Control<TextBox>(form, "txtDistrict").Text);
            Control<TextBox>(form, "txtDistrict").Text = "one";
            Click(form, "bApply_Click");
            // The typed name is looked up in the district table and its code, 1, is stored in
            // c_oblast.
            Assert.Equal(1, Service.get_Table("uzlovy_vtok").get_Feature("X2").DataRow["c_oblast"]);
        }

        [Theory]
        [InlineData("povodi", "txtUnEdID")]
        [InlineData("uzlovy_vtok", "txtSellaTiaID")]
        [InlineData("rain_gauge", "tbSellaTiaId")]
        public void Editor_RenamedOnApply_ListsTheNewNameInItsGrid(string table, string id_box)
        {
            BuildProject();
            Assert.True(Plugin.RunFunction("EditByDialogue", table, "X2"));
            Form form = Application.OpenForms.Cast<Form>().Single(f => f.GetType().Assembly == typeof(unEdObvebexHydro).Assembly);
            // Each layer's editor has its own name for the id box; the test passes it in.
            Control<TextBox>(form, id_box).Text = "Y2";
            Click(form, "bApply_Click");
            DataGridView grid = Control<DataGridView>(form, "DataGrid");
            // After Apply renames X2 to Y2, the grid of listed features shows the new id in its
            // UNEDID column.
            Assert.Contains("Y2", grid.Rows.Cast<DataGridViewRow>().Select(r => r.Cells["UNEDID"].Value));
        }

        [Theory]
        [InlineData("povodi", "txtUnEdID")]
        [InlineData("uzlovy_vtok", "txtSellaTiaID")]
        [InlineData("rain_gauge", "tbSellaTiaId")]
        public void Editor_AppliedAfterAQueryWithoutMatch_LeavesTheFeatureShownBefore(string table, string id_box)
        {
            BuildProject();
            Assert.True(Plugin.RunFunction("EditByDialogue", table, "X2"));
            Form form = Application.OpenForms.Cast<Form>().Single(f => f.GetType().Assembly == typeof(unEdObvebexHydro).Assembly);
            // Query mode makes the boxes selection criteria. The id "none" matches no feature.
            Click(form, "toolQuery_Click");
            Control<TextBox>(form, id_box).Text = "none";
            Click(form, "toolSelect_Click");
            Click(form, "bApply_Click");
            // After the empty selection, Apply must still act on the feature shown before: X2 is
            // still found under its own name.
            Assert.NotNull(Service.get_Table(table).get_Feature("X2"));
        }

        [Fact]
        public void NodeInflowEditor_SelectsByTheTypedConstantFlowCriterion()
        {
            BuildProject();
            // Only X1 exceeds 100, so the criterion ">100" must list X1 alone.
            Service.get_Table("uzlovy_vtok").get_Feature("X1").DataRow["q_konst"] = 216.0;
            Service.get_Table("uzlovy_vtok").get_Feature("X2").DataRow["q_konst"] = 50.0;
            Assert.True(Plugin.RunFunction("EditByDialogue", "uzlovy_vtok", "X1"));
            sellaTiaObvebexNodeInflow form = Application.OpenForms.OfType<sellaTiaObvebexNodeInflow>().Single();
            Click(form, "toolQuery_Click");
            Control<TextBox>(form, "txtConstantFlow").Text = ">100";
            Click(form, "toolSelect_Click");
            DataGridView grid = Control<DataGridView>(form, "DataGrid");
            Assert.Equal(1, grid.RowCount);
            Assert.Equal("X1", grid["UNEDID", 0].Value);
        }

        [Theory]
        [InlineData("uzlovy_vtok", "txtTimePattern", "txtNote")]
        [InlineData("rain_gauge", "txtTS", "txtDescription")]
        public void Editor_SelectsByTheTimeSeriesName_AndByTheNote(string table, string series_box, string note_box)
        {
            BuildProject();
            for (int i = 1; i <= 2; i++)
            {
                DataRow row = Service.get_Table(table).get_Feature("X" + i).DataRow;
                row["c_ts_nazev"] = "TS" + i; row["poznamka"] = "note " + i;
            }
            Assert.True(Plugin.RunFunction("EditByDialogue", table, "X1"));
            Form form = Application.OpenForms.Cast<Form>().Single(f => f.GetType().Assembly == typeof(unEdObvebexHydro).Assembly);
            DataGridView grid = Control<DataGridView>(form, "DataGrid");
            // Each criterion is run in its own query round, because a selection leaves query mode.
            // "TS2" matches the series name exactly. "%2" matches a note ending in 2, so "note 2"
            // but not "note 1".
            foreach (string[] criterion in new[] { new[] { series_box, "TS2" }, new[] { note_box, "%2" } })
            {
                Click(form, "toolQuery_Click");
                Control<TextBox>(form, criterion[0]).Text = criterion[1];
                Click(form, "toolSelect_Click");
                Assert.Equal(new object[] { "X2" }, grid.Rows.Cast<DataGridViewRow>().Select(r => r.Cells["UNEDID"].Value));
            }
        }

        [Fact]
        public void Catchment_WithNoArea_ShowsNone_UntilTheAreaIsRecalculatedFromItsPolygon()
        {
            BuildProject();
            IFeature catchment = Service.get_Table("povodi").get_Feature("X2");
            // X2's area is cleared, while X1 keeps the 1.0 from BuildProject.
            catchment.DataRow["plocha"] = DBNull.Value;
            Assert.True(Plugin.RunFunction("EditByDialogue", "povodi", "X2"));
            unEdObvebexCatchment form = Application.OpenForms.OfType<unEdObvebexCatchment>().Single();
            DataGridView grid = Control<DataGridView>(form, "DataGrid");
            // The grid shows areas as text with five decimals. Row 0 is X1; row 1 is X2 with no
            // value.
            Assert.Equal("1.00000", grid["plocha", 0].Value);
            Assert.Null(grid["plocha", 1].Value);
            Assert.Equal("", Control<TextBox>(form, "txtPlocha").Text);

            // Saving keeps it empty; the area tool of the listed catchments fills it: 100 m x 100 m = 1 ha.
            Click(form, "bApply_Click");
            Assert.Equal(DBNull.Value, catchment.DataRow["plocha"]);
            Click(form, "toolArea_Click");
            // The computed 10 000 m² is stored as 1.0 ha, compared to five decimal places.
            Assert.Equal(1.0, Convert.ToDouble(catchment.DataRow["plocha"]), 5);
            // The recalculated area is also shown in the open editor's box.
            Assert.Equal("1.00000", Control<TextBox>(form, "txtPlocha").Text);
        }

        [Fact]
        public void CatchmentEditor_KeepsAMissingSystemEmpty_AndItsSelectionAddsNoSystem()
        {
            BuildProject();
            IFeatureTable catchments = Service.get_Table("povodi");
            // X1 is given system 3, listed third in the combo. X2 gets no system at all.
            catchments.get_Feature("X1").DataRow["c_system_odvodneni"] = 3;
            catchments.get_Feature("X2").DataRow["c_system_odvodneni"] = DBNull.Value;
            Assert.True(Plugin.RunFunction("EditByDialogue", "povodi", "X1"));
            unEdObvebexCatchment form = Application.OpenForms.OfType<unEdObvebexCatchment>().Single();
            Assert.True(Plugin.RunFunction("EditByDialogue", "povodi", "X2"));
            // Both catchments are listed in the grid; X2, in row 1, keeps its area of 1.0.
            Assert.Equal("1.00000", Control<DataGridView>(form, "DataGrid")["plocha", 1].Value);
            Click(form, "bApply_Click");
            // Applying X2 with an empty combo stores -1 as the system, not X1's 3.
            Assert.Equal(-1, catchments.get_Feature("X2").DataRow["c_system_odvodneni"]);
            // The -1 it stored is listed neither: from X1 the box is empty again.
            Assert.True(Plugin.RunFunction("EditByDialogue", "povodi", "X1"));
            Assert.True(Plugin.RunFunction("EditByDialogue", "povodi", "X2"));
            // Stored as -1, the value matches no item, so the combo shows no selection even after
            // X1's 3 was shown.
            Assert.Equal(-1, Control<ComboBox>(form, "cbSystem").SelectedIndex);

            // From X1, whose system is listed third: the selection "area > 0.5" finds both catchments.
            Assert.True(Plugin.RunFunction("EditByDialogue", "povodi", "X1"));
            Click(form, "toolQuery_Click");
            Control<TextBox>(form, "txtPlocha").Text = ">0.5";
            Click(form, "toolSelect_Click");
            // Both areas are 1.0, above 0.5, and two rows show that the combo, still showing X1's
            // system, added no criterion that X2's -1 would fail.
            Assert.Equal(2, Control<DataGridView>(form, "DataGrid").RowCount);
        }

        [Fact]
        public void BlockRainDatabase_GivesTheIntensityOfADurationAndReturnPeriod()
        {
            // Two return periods; the 5-year table lies on i = 2000 / (t + 5)^0.8 (t in minutes), at
            // the durations t, 2t, 3t for which the curve through three points is fitted.
            string folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "BraraRex 4.x", "RationalMethod");
            string file = Path.Combine(folder, "BlockRainDatabase.xml");
            // The user's own file is kept as bytes and written back in finally; if there was none,
            // the test file is deleted.
            byte[] kept = File.Exists(file) ? File.ReadAllBytes(file) : null;
            Directory.CreateDirectory(folder);
            // Example: t = 10 gives 2000 / 15^0.8 ≈ 229.2, and t = 20 gives 2000 / 25^0.8 ≈ 152.3.
            // These are written with three decimals in the invariant culture.
            Func<double, double> idf = t => 2000 / Math.Pow(t + 5, 0.8);
            File.WriteAllText(file, "<database><block_rain_set name=\"Praha\">"
                + "<periodicity value=\"2\"><duration value=\"10\">150</duration><duration value=\"20\">100</duration><duration value=\"30\">75</duration></periodicity>"
                + "<periodicity value=\"5\">" + string.Concat(new[] { 10, 20, 30 }.Select(t => string.Format(CultureInfo.InvariantCulture, "<duration value=\"{0}\">{1:0.000}</duration>", t, idf(t))))
                + "</periodicity></block_rain_set></database>");
            try
            {
                MainWindow.NewProject();
                // The database is held in a static field. Clearing it makes the load read the file
                // just written.
                sellaTiaObvebexBlockRainMethod.BlockRainDatabase = null;
                sellaTiaObvebexBlockRainDatabase form = new sellaTiaObvebexBlockRainDatabase();
                // The form is shown so that its controls are created before their handlers run.
                form.Show();
                Click(form, "toolLoad_Click");
                // The tree nests the database node, then the location, then one node for each
                // return period, named "p=5, Praha".
                form.tvBlockRainDatabase.SelectedNode = form.tvBlockRainDatabase.Nodes["nDatabase"].Nodes["Praha"].Nodes["p=5, Praha"];

                Assert.Equal(3, form.gridIDFCurve.RowCount);
                ZedGraph.IPointList detailed = form.zgIDFCurve.GraphPane.CurveList[1].Points;
                // The fitted curve has 180 points, one per minute: index k holds minute k + 1,
                // which is why minute - 1 is used below.
                Assert.Equal(180, detailed.Count);
                // The fitted curve is compared with the formula at the three table durations and
                // at 15 and 60 minutes, to one decimal place.
                foreach (int minute in new[] { 10, 15, 20, 30, 60 }) Assert.Equal(idf(minute), detailed[minute - 1].Y, 1);
            }
            finally
            {
                if (kept != null) File.WriteAllBytes(file, kept); else File.Delete(file);
            }
        }

        [Fact]
        public void BlockRainDatabase_WithDecimalCommas_IsReadAsDecimals_UnderAnEnglishCulture()
        {
            // A database saved under a comma culture, as the save writes it, loaded under an English one.
            string file = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "BraraRex 4.x", "RationalMethod", "BlockRainDatabase.xml");
            byte[] kept = File.Exists(file) ? File.ReadAllBytes(file) : null;
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            File.WriteAllText(file, "<database><block_rain_set name=\"Praha\"><periodicity value=\"0,5\">"
                + "<duration value=\"10\">150,5</duration><duration value=\"20\">100,5</duration></periodicity></block_rain_set></database>");
            // The culture in use is saved, so it can be set back after the load and again in
            // finally.
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            try
            {
                MainWindow.NewProject();
                sellaTiaObvebexBlockRainMethod.BlockRainDatabase = null;
                sellaTiaObvebexBlockRainDatabase form = new sellaTiaObvebexBlockRainDatabase();
                form.Show();
                // Only the load runs under en-US.
                Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");
                Click(form, "toolLoad_Click");
                Thread.CurrentThread.CurrentCulture = culture;
                // The database maps a location name to its return periods; each period has its
                // durations as X and intensities as Y.
                KeyValuePair<float, List<System.Drawing.PointF>> period = sellaTiaObvebexBlockRainMethod.BlockRainDatabase["Praha"].Single();
                // The test expects 0.5 and 150.5, not the 5 and 1505 that en-US parsing gives when
                // a comma is taken as a group separator.
                Assert.Equal(0.5f, period.Key);
                Assert.Equal(new[] { 150.5f, 100.5f }, period.Value.Select(p => p.Y));
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
                if (kept != null) File.WriteAllBytes(file, kept); else File.Delete(file);
            }
        }

        [Fact]
        public void BlockRainDatabase_IsSavedWithALocationThatHasNoReturnPeriod()
        {
            // A location whose last return period was deleted is stored with none.
            string file = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "BraraRex 4.x", "RationalMethod", "BlockRainDatabase.xml");
            byte[] kept = File.Exists(file) ? File.ReadAllBytes(file) : null;
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            // The location "Empty" is written as a self-closing element with no return period.
            File.WriteAllText(file, "<database><block_rain_set name=\"Empty\" /><block_rain_set name=\"Praha\"><periodicity value=\"2\">"
                + "<duration value=\"10\">150</duration><duration value=\"20\">100</duration><duration value=\"30\">75</duration></periodicity></block_rain_set></database>");
            try
            {
                MainWindow.NewProject();
                sellaTiaObvebexBlockRainMethod.BlockRainDatabase = null;
                sellaTiaObvebexBlockRainDatabase form = new sellaTiaObvebexBlockRainDatabase();
                form.Show();
                Click(form, "toolLoad_Click");
                // Both locations are loaded as tree nodes named after them, in file order.
                Assert.Equal(new[] { "Empty", "Praha" }, form.tvBlockRainDatabase.Nodes["nDatabase"].Nodes.Cast<TreeNode>().Select(node => node.Name));
                Click(form, "btnSave_Click");

                // Saving writes every set again, with its type.
                System.Xml.XmlDocument saved = new System.Xml.XmlDocument();
                saved.Load(file);
                // For each set the check joins its name, its type attribute and its number of
                // periodicity elements. The source file had no type attribute, so the save wrote 0
                // for both.
                Assert.Equal(new[] { "Empty 0 0", "Praha 0 1" }, saved.SelectNodes("/database/block_rain_set").Cast<System.Xml.XmlElement>()
                    .Select(set => string.Join(" ", set.GetAttribute("name"), set.GetAttribute("type"), set.SelectNodes("periodicity").Count)));
            }
            finally
            {
                if (kept != null) File.WriteAllBytes(file, kept); else File.Delete(file);
            }
        }

        [Fact]
        public void StormEvents_RunUntilADrySpellOfAtLeastTheGap()
        {
            // 10-minute steps: rain, a 10-minute break (within the 15-minute gap), rain, 30 dry minutes, rain to the end.
            double[] rain = { 0, 0, 2, 3, 0, 1, 0, 0, 0, 4, 4 };
            ZedGraph.PointPairList series = new ZedGraph.PointPairList();
            // The times are OLE Automation dates in days, 10 minutes apart, while the gap and
            // length arguments below are in seconds.
            for (int i = 0; i < rain.Length; i++) series.Add(new DateTime(2020, 6, 1).AddMinutes(10 * i).ToOADate(), rain[i]);

            // Each event is a Point of step indices: X is the dry step before the first rain, Y
            // the step after the last rain, capped at the last step. The break at step 4 is 10
            // minutes, under the 900 s gap, so steps 2 to 5 join. The dry steps 6 to 8 last 30
            // minutes and split the events.
            List<System.Drawing.Point> events = sellaTiaObvebexARF.IdentifyEventsInTS_ByNonZeroValueAndGap(series, 15 * 60);
            Assert.Equal(new[] { new System.Drawing.Point(1, 6), new System.Drawing.Point(8, 10) }, events);

            // Events shorter than 30 minutes are dropped: the first lasts 50, the last 20.
            sellaTiaObvebexARF.CheckAndUpdateEventsInTS_ByEventLength(series, 30 * 60, ref events);
            Assert.Equal(new[] { new System.Drawing.Point(1, 6) }, events);
        }

        [Fact]
        public void EventPairing_MatchesTheNeighboursEventThatStartsInTheSameStep()
        {
            // One 10-minute grid at both gauges: rain from the third step, four steps at the gauge and three at its neighbour.
            List<ZedGraph.PointPairList> series = new List<ZedGraph.PointPairList>();
            List<List<System.Drawing.Point>> events = new List<List<System.Drawing.Point>>();
            // Both gauges first get rain at step 2, so both events start at step 1.
            foreach (double[] rain in new[] { new double[] { 0, 0, 2, 2, 2, 2, 0, 0, 0 }, new double[] { 0, 0, 1, 1, 1, 0, 0, 0, 0 } })
            {
                ZedGraph.PointPairList ts = new ZedGraph.PointPairList();
                for (int i = 0; i < rain.Length; i++) ts.Add(new DateTime(2020, 6, 1).AddMinutes(10 * i).ToOADate(), rain[i]);
                series.Add(ts);
                events.Add(sellaTiaObvebexARF.IdentifyEventsInTS_ByNonZeroValueAndGap(ts, 15 * 60));
            }
            Assert.Equal(events[0][0].X, events[1][0].X);
            // Pairing finds, for each event at the first gauge, the event at its neighbour that
            // starts in the same step. Here the result is the neighbour's whole event list.
            Assert.Equal(events[1], sellaTiaObvebexARF.FindPairsOfEventsInTS(series[0], events[0], series[1], events[1], sellaTiaObvebexARF.enumValueTimeSeriesType.MeanStep));
        }

        [Fact]
        public void ArfPoints_AlongAVector_ReachTheLowestFactorLevel()
        {
            MainWindow.NewProject();
            // A 1000 m vector whose end gauge gets half the rain: the factor falls by 0.1 every 200 m, to 0.6 at 800 m.
            IFeature vector = sellaTiaObvebexMain.CreateNewEdgeFeature("V", new List<unEdPoint> { new unEdPoint(0, 0, 0), new unEdPoint(1000, 0, 0) }, "rg_direction_vectors");
            // The length is set in the row directly; the points are spaced from it.
            vector.DataRow["length"] = 1000.0;
            // From 1 at the start to 0.5 at the end, the factor falls 0.5 over 1000 m, that is 0.1
            // per 200 m. The points stop at the lowest level, 0.6.
            List<unEdPoint> points = sellaTiaObvebexARF.GetARFPointsOfDirectionVector(vector, 1, 0.5f, false, 0.6f);
            Assert.Equal(new[] { 0.9, 0.8, 0.7, 0.6 }, points.Select(p => p.Z));
            // The 0.6 point lies 800 m along the vector, on the x axis.
            Assert.Equal(800, points.Last().X, 3);
        }

        [Fact]
        public void ArfDialogue_PointsFromAllEvents_OfferIsolinesFromAllPoints()
        {
            MainWindow.NewProject();
            sellaTiaObvebexARF.OpenAndRunARFDialogue();
            sellaTiaObvebexARFDialogue form = Application.OpenForms.OfType<sellaTiaObvebexARFDialogue>().Single();
            // The radio buttons are private fields of the form, so they are read by reflection.
            Func<string, RadioButton> option = name => (RadioButton)form.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form);
            option("rbCreateARFPointsAllEvents").Checked = true;
            // The message box is found by its type name and answered No on the modal loop that the
            // button's handler starts.
            AnswerModal(f => f.GetType().Name == "MessageBoxForm", f => f.DialogResult = DialogResult.No);
            Click(form, "btnCreateARFPoints_Click");
            // After points are created from all events, the option to draw isolines from all
            // points becomes available.
            Assert.True(option("rbCreateARFIsolinesAllPoints").Enabled);
        }

        [Fact]
        public void ArfWorkflow_FindsStormEvents_AndWritesItsTablesIsolinesAndCatchmentFactors()
        {
            MainWindow.NewProject();
            // Gauge RG0 and four neighbours 1000 m away; each storm gives them half of RG0's rain, 10 minutes later.
            IFeatureTable gauges = Service.get_Table("rain_gauge"), arf_points = Service.get_Table("rg_arf_points"), catchments = Service.get_Table("povodi");
            DataTable events_data = Service.get_Table("rg_storm_events_data").DataTable;
            // NEAR is a 100 m square centred on RG0. FAR is centred 700 m east of it, on the
            // vector towards RG1.
            AddFeature(catchments, "NEAR", -50, -50, 50, -50, 50, 50, -50, 50);
            AddFeature(catchments, "FAR", 650, -50, 750, -50, 750, 50, 650, 50);
            // RG1 to RG4 lie east, north, west and south of RG0, each 1000 m away.
            double[][] xy = { new double[] { 0, 0 }, new double[] { 1000, 0 }, new double[] { 0, 1000 }, new double[] { -1000, 0 }, new double[] { 0, -1000 } };
            for (int g = 0; g < xy.Length; g++)
            {
                IFeature gauge = AddFeature(gauges, "RG" + g, xy[g]);
                // Each gauge gets sub type 2, is selected and names its own time series.
                gauge.SubType = 2;
                gauge.Selected = true;
                gauge.DataRow["c_ts_nazev"] = "TS" + g;
                List<double> time = new List<double>(), value = new List<double>();
                for (int k = 0; k < 36; k++)
                {
                    // For the neighbours the step is shifted by one, so each wet spell starts 10
                    // minutes later than at RG0.
                    int step = g == 0 ? k : k - 1;
                    time.Add(new DateTime(2020, 6, 1).AddMinutes(10 * k).ToOADate());
                    // Steps 3 to 8 and 21 to 26 are wet: six steps each, with 2.0 at RG0 and 1.0
                    // at the neighbours. All other steps of the 6 hours are dry.
                    value.Add((step >= 3 && step <= 8) || (step >= 21 && step <= 26) ? (g == 0 ? 2.0 : 1.0) : 0.0);
                }
                // The time and value lists are stored as a time series under the name the gauge
                // refers to.
                new CommonData().SetRelationData("TS" + g, enumDataType.TimeSeries, new List<List<double>> { time, value });
            }

            sellaTiaObvebexARF.OpenAndRunARFDialogue();
            sellaTiaObvebexARFDialogue form = Application.OpenForms.OfType<sellaTiaObvebexARFDialogue>().Single();
            Click(form, "btnClearTables_Click");
            Click(form, "bApply_Click");
            Click(form, "btnListOfSelectedRaingauges_Click");
            // The list of gauges is answered on the modal loop of the next click: RG0 becomes the
            // examined gauge.
            AnswerModal(f => f is sellaTiaList, f => { ((sellaTiaList)f).SetSelectedBySellaTiaId("RG0"); f.DialogResult = DialogResult.OK; });
            Click(form, "btnExaminatedRaingauge_Click");
            Click(form, "btnCreateDirectionalVectors_Click");
            Click(form, "bApply_Click");
            // The steps run in the order their buttons appear in the workflow, with Apply after
            // the examined gauge's events and again after the paired ones.
            foreach (string step in new[] { "btnLoadExaminatedTS_Click", "btnSelectEvents_Click", "btnSaveSelectedEvents_Click", "bApply_Click",
                "btnLoadPairedTS_Click", "btnIdentifyEventsOfPairedTS_Click", "btnEvaluatePairedTS_Click", "btnSavePairedEvents_Click", "bApply_Click" })
                Click(form, step);
            // "Allow ARF over 1?" No.
            AnswerModal(f => f.GetType().Name == "MessageBoxForm", f => f.DialogResult = DialogResult.No);
            Click(form, "btnCreateARFPoints_Click");
            Click(form, "btnCreateARFIsolines_Click");
            Click(form, "btnScaleFactorForCatchments_Click");

            IFeatureTable vectors = Service.get_Table("rg_direction_vectors");
            Assert.Equal(new[] { "RG0_RG1", "RG0_RG2", "RG0_RG3", "RG0_RG4" }, vectors.Features.Select(f => f.sellaTiaID));
            // The angles follow the neighbours' positions, counted counter-clockwise from east:
            // RG1 is at 0, RG2 at 90, RG3 at 180 and RG4 at 270.
            Assert.Equal(new[] { 0.0, 90, 180, 270 }, vectors.Features.Select(f => Math.Round((double)f.DataRow["angle"], 3)));
            // The ids carry the step before the first rain: step 2 is 00:20, and step 20 is 03:20.
            Assert.Equal(new[] { "RG0_20200601_0020", "RG0_20200601_0320" }, Service.get_Table("rg_storm_events").DataTable.Rows.Cast<DataRow>().Select(r => r["event_id"]));
            // Rain of 2 for six 10-minute steps at RG0: 7.2; half as much at each neighbour.
            Assert.Equal(10, events_data.Rows.Count);
            Assert.Equal(new[] { 7.2, 3.6, 3.6, 3.6, 3.6 }, events_data.Select("event_id='RG0_20200601_0320'").Select(r => Math.Round((double)r["rainfall_depth"], 3)));

            // Along each vector the factor falls from 1 at RG0 to 0.5 at the neighbour: 0.7 at 600 m, 0.6 at 800 m.
            IFeature arf_07 = arf_points.SelectFeatures("vector_id='RG0_RG1' and arf_value>0.69 and arf_value<0.71").Single();
            // The 0.7 point on the eastward vector lies 600 m from RG0, at x = 600.
            Assert.Equal(600, arf_07.GraphicObject.Vertexes[0].X, 3);
            IFeatureTable isolines = Service.get_Table("AVERAGE_ARF_Isolines");
            Assert.Contains(0.6, isolines.Features.Select(f => Math.Round((double)f.DataRow["arf_value"], 3)));
            // NEAR lies within every isoline, FAR (700 m east) between those of 0.7 and 0.6.
            Assert.Equal("SF1", catchments.get_Feature("NEAR").DataRow["poznamka"]);
            Assert.Equal("SF0.7", catchments.get_Feature("FAR").DataRow["poznamka"]);
        }
    }
}
