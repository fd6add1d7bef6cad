/*
 * Tests that drive the Common library through a live host. The static fields load the host's main
 * window and then build one CommonData and one unEdServis, and every test shares them. Most tests
 * first call MainWindow.NewProject, then fill project tables through NewTable, AddFeature and
 * AddRow, run a computation, dialog or reader, and check what ends up in the tables or the
 * returned values. The time-series tests write temporary files and read them back through
 * CommonData. The sheet tests find the newest docked unEdSheet and query its cells through
 * EvaluateValue.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using sellaTia.Common;
using sellaTia.TypeLib;
using Xunit;

namespace sellaTia.CSharp.Tests.Common
{
    /// <summary>
    /// The library as a plug-in uses it: the host's main window is loaded (not shown), then
    /// CommonData finds the host's unEdServis; the project's tables are those New project makes, a
    /// table of its own comes from the host's object factory.
    /// </summary>
    public class CommonTests
    {
        /// <summary>
        /// Static field initializers run in textual order, so the host window is loaded before
        /// CommonData and unEdServis are built below it. Moving this line under them would build
        /// them first.
        /// </summary>
        private static readonly Form MainForm = MainWindow.Form;
        private static readonly CommonData Data = new CommonData();
        private static readonly unEdServis Service = new unEdServis();


        /// <summary>
        /// A table of the host registered under name; the columns are numbers, a name ending in
        /// "$" is text (written without the "$").
        /// </summary>
        private static IFeatureTable NewTable(enumFeatureType type, string name, params string[] columns)
        {
            // The table comes from the host's own factory, and set_Table registers that same
            // object, so later get_Table(name) calls return what this method returns. For example,
            // "note$" gives a string column named "note", and "dno" gives a double column.
            IFeatureTable table = Service.GetObjectFactory().GetNewFeatureTable(type, name);
            foreach (string column in columns)
            {
                table.ColumnAdd(column.EndsWith("$") ? new DataColumn(column.TrimEnd('$'), typeof(string)) : new DataColumn(column, typeof(double)));
            }
            Service.set_Table(name, table);
            return table;
        }

        private static IFeature AddFeature(IFeatureTable table, string id, params double[] xy)
        {
            List<unEdPoint> points = new List<unEdPoint>();
            // The arguments are read as x, y pairs with z set to 0, so (0, 0, 20, 0) gives two
            // points. An odd count throws on the last x, because its y is missing.
            for (int i = 0; i < xy.Length; i += 2) points.Add(new unEdPoint(xy[i], xy[i + 1], 0));
            // A single point makes a POINT, and any other count makes a UsekObjekt.
            enumGraphicObjectType type = points.Count == 1 ? enumGraphicObjectType.POINT : enumGraphicObjectType.UsekObjekt;
            IFeature feature = Service.GetObjectFactory().GetNewFeature(Service.GetObjectFactory().GetNewGraphicObject(type, points), 0, id);
            // The feature is passed by ref, so if FeatureAdd replaces it, the caller gets the
            // replacement back.
            table.FeatureAdd(ref feature);
            return feature;
        }

        /// <summary>
        /// A row of a project table, its values given by column name.
        /// </summary>
        private static void AddRow(string table, params object[] names_and_values)
        {
            DataRow row = Service.get_Table(table).DataTable.NewRow();
            // The arguments alternate between a column name and a value. The row joins its table
            // only at the next line, after every value is set, so the table never holds it half
            // filled.
            for (int i = 0; i < names_and_values.Length; i += 2) row[(string)names_and_values[i]] = names_and_values[i + 1];
            row.Table.Rows.Add(row);
        }

        [Fact]
        public void Trench_OfAPipeBetweenTwoManholes_MatchesHandValues()
        {
            MainWindow.NewProject();
            IFeatureTable nodes = Service.get_Table("k_uzel"), pipes = Service.get_Table("k_usek");
            DataTable trench_pipes = Service.get_Table("trench_pipes").DataTable, trench_nodes = Service.get_Table("trench_nodes").DataTable;
            // Unsupported walls: the left one at 45 degrees, the right one vertical.
            AddRow("trench_patterns", "name", "T1", "dataset", "D1", "bedding_coef", 0, "haunch_angle", 0, "haunch_coef", 0, "cover_depth", 0,
                "trench_support", false, "trench_angle_left", 45, "trench_angle_right", 90, "base_fret", false, "drainage", false);
            // The two dataset rows are added out of sqn order. The pipe is 0.3 wide, which is
            // above the 0.2 row, so the 0.5 row applies: width_add 0.6 and bedding_depth 0.1.
            AddRow("trench_patterns_data", "dataset", "D1", "sqn", 2, "dn_max", 0.5, "width_add", 0.6, "bedding_depth", 0.1);
            AddRow("trench_patterns_data", "dataset", "D1", "sqn", 1, "dn_max", 0.2, "width_add", 0.4, "bedding_depth", 0.05);

            // U1: depth 2, U2: depth 3; both 1 m long; the pipe is 20 m long and 0.3 m wide.
            IFeature u1 = AddFeature(nodes, "U1", 0, 0);
            // U1's depth is teren minus dno: 102 - 100 = 2. U2's depth is 102 - 99 = 3.
            u1.DataRow["teren"] = 102.0; u1.DataRow["dno"] = 100.0; u1.DataRow["delka"] = 1.0;
            IFeature u2 = AddFeature(nodes, "U2", 20, 0);
            u2.DataRow["teren"] = 102.0; u2.DataRow["dno"] = 99.0; u2.DataRow["delka"] = 1.0;
            IFeature pipe = AddFeature(pipes, "S1", 0, 0, 20, 0);
            pipe.DataRow["sirka"] = 0.3; pipe.DataRow["c_trench"] = "T1";
            // The connections name the node table and node ids. The average depth checked below
            // (2.5) needs both ends, so the computation reads the nodes through these connections.
            pipe.FromConnection = Service.GetObjectFactory().GetNewFeatureConnection("k_uzel", "U1");
            pipe.ToConnection = Service.GetObjectFactory().GetNewFeatureConnection("k_uzel", "U2");

            Data.TrenchesComputation();

            // Assert.Single also checks that the computation wrote exactly one row for S1.
            DataRow row = Assert.Single(trench_pipes.Select("FEATURE_ID='S1'"));
            Assert.Equal(16.76, (double)row["trench_length"], 3);           // 20 - 2 x (0.5 + 0.12 + 1.0)
            // The average of the two node depths: (2 + 3) / 2.
            Assert.Equal(2.5, (double)row["pipe_depth_avrg"], 3);
            Assert.Equal(2.6, (double)row["trench_depth"], 3);              // 2.5 + bedding 0.1 of the 0.5 row
            Assert.Equal(0.9, (double)row["trench_bottom_width"], 3);       // 0.3 + 0.6, no support
            Assert.Equal(3.5, (double)row["trench_top_width"], 3);          // + 2.6 x tan 45
            // The bottom rectangle is 0.9 x 2.6 = 2.34, and the 45-degree wedge on the left is 2.6
            // x 2.6 / 2 = 3.38. Together they give 5.72 per metre.
            Assert.Equal(5.72 * 16.76, (double)row["trench_volume"], 2);    // (0.9 x 2.6 + 2.6 x 2.6 / 2) x length
            DataRow node = Assert.Single(trench_nodes.Select("FEATURE_ID='U2'"));
            Assert.Equal(3.24 * 3.24 * 3.45, (double)node["trench_volume"], 3); // (1 + 2.24)^2 x (3 + 0.45)
        }

        [Fact]
        public void Trench_OfAPipeWiderThanEverySizeRow_StaysEmpty_AfterAnotherPipeWasComputed()
        {
            MainWindow.NewProject();
            IFeatureTable nodes = Service.get_Table("k_uzel"), pipes = Service.get_Table("k_usek");
            DataTable trench_pipes = Service.get_Table("trench_pipes").DataTable;
            // trench_support is true and both walls are vertical, so the trench has no sloped
            // wedge.
            AddRow("trench_patterns", "name", "T1", "dataset", "D1", "bedding_coef", 0, "haunch_angle", 0, "haunch_coef", 0, "cover_depth", 0,
                "trench_support", true, "trench_angle_left", 90, "trench_angle_right", 90, "base_fret", false, "drainage", false);
            AddRow("trench_patterns_data", "dataset", "D1", "sqn", 1, "dn_max", 0.5, "width_add", 0.6, "bedding_depth", 0.1);
            foreach (string id in new[] { "U1", "U2" })
            {
                IFeature node = AddFeature(nodes, id, id == "U1" ? 0 : 20, 0);
                // Both nodes have depth 2, so S1's trench depth is 2 + 0.1 = 2.1.
                node.DataRow["teren"] = 102.0; node.DataRow["dno"] = 100.0; node.DataRow["delka"] = 1.0;
            }
            // S1 fits the 0.5 row, S2 is wider than every row.
            foreach (string id in new[] { "S1", "S2" })
            {
                // S1 is added before S2, so S2 comes after a pipe that did find a size row.
                IFeature pipe = AddFeature(pipes, id, 0, 0, 20, 0);
                pipe.DataRow["sirka"] = id == "S1" ? 0.3 : 0.8; pipe.DataRow["c_trench"] = "T1";
                pipe.FromConnection = Service.GetObjectFactory().GetNewFeatureConnection("k_uzel", "U1");
                pipe.ToConnection = Service.GetObjectFactory().GetNewFeatureConnection("k_uzel", "U2");
            }

            Data.TrenchesComputation();

            Assert.Equal(2.1, (double)Assert.Single(trench_pipes.Select("FEATURE_ID='S1'"))["trench_depth"], 3);
            DataRow wide = Assert.Single(trench_pipes.Select("FEATURE_ID='S2'"));
            // DBNull.Value is a single instance, so element-wise equality holds only if both
            // fields were left unset.
            Assert.Equal(new object[] { DBNull.Value, DBNull.Value }, new[] { wide["trench_depth"], wide["trench_volume"] });
        }

        [Fact]
        public void TrenchEditor_StoresTheAnglesTypedForANewPattern()
        {
            MainWindow.NewProject();
            // The pattern row has only a name. The editor must fill in the angles itself.
            AddRow("trench_patterns", "OBJECTID", 1, "ENABLED", true, "SELECTED", false, "name", "T2");   // as the editor's New adds it
            DataTable patterns = Service.get_Table("trench_patterns").DataTable;
            using (unEdTrench editor = new unEdTrench())
            {
                editor.Show();
                ((RadioButton)editor.Controls.Find("rbHaunchAngle", true).Single()).Checked = true;
                // The chained assignment puts "70" into all three boxes.
                editor.txtHaunchAngle.Text = editor.txtTrenchAngleLeft.Text = editor.txtTrenchAngleRight.Text = "70";
                editor.cmdApply.PerformClick();
            }
            // The values are compared as boxed objects, so the stored values must be Int32 70. A
            // double 70.0 or the string "70" would not be equal.
            Assert.Equal(new object[] { 70, 70, 70 }, new[] { "haunch_angle", "trench_angle_left", "trench_angle_right" }.Select(c => patterns.Rows[0][c]));
        }

        [Fact]
        public void TrenchDatasetEditor_RowMenuInsertsTheMidpointsBetweenRows_AndDeletesARowFromTheDataset()
        {
            MainWindow.NewProject();
            AddRow("trench_patterns_data", "dataset", "D1", "sqn", 1, "dn_max", 5, "width_add", 0.7, "bedding_depth", 0.1);
            AddRow("trench_patterns_data", "dataset", "D1", "sqn", 2, "dn_max", 10, "width_add", 0.9, "bedding_depth", 0.3);
            using (unEdTrenchData editor = new unEdTrenchData())
            {
                editor.Show();
                // Row 1 is the dn_max 10 row. The new row goes in before it, with each value
                // halfway between its neighbours: (5 + 10) / 2 = 7.5, (0.7 + 0.9) / 2 = 0.8 and
                // (0.1 + 0.3) / 2 = 0.2. dn_min takes the previous row's dn_max, which is 5.
                MainWindow.RightClickRowHeader(editor.DataGrid, 1);
                Assert.True(editor.ContextMenuStrip1.Visible);
                editor.ctxNew.PerformClick();
                // The midpoints are rounded to 5 places, because 0.7 + 0.9 and similar sums are
                // not exact in binary floating point.
                Assert.Equal(new[] { 5, 7.5, 0.8, 0.2 }, new[] { "dn_min", "dn_max", "width_add", "bedding_depth" }.Select(c => Math.Round(Convert.ToDouble(editor.DataGrid[c, 1].Value), 5)));

                // Row 0 is the dn_max 5 row, so D1 is left with 7.5 and 10 once the change is
                // applied.
                MainWindow.RightClickRowHeader(editor.DataGrid, 0);
                editor.ctxDelete.PerformClick();
                editor.cmdApply.PerformClick();
            }
            List<float> dn_max = null, width_add = null, bedding_depth = null;
            unEdCalcTrench.GetTrenchPatternDataParameters("D1", ref dn_max, ref width_add, ref bedding_depth);
            // 7.5 and 10 are exact in float, so dn_max needs no rounding.
            Assert.Equal(new[] { 7.5f, 10f }, dn_max);
            // The widths are rounded because 0.8 read as a float widens to 0.800000011920929.
            // Rounding to 5 places gives 0.8 again.
            Assert.Equal(new[] { 0.8, 0.9 }, width_add.Select(w => Math.Round(w, 5)));
        }

        [Fact]
        public void TrenchDatasetEditor_RowsAddedByTheRowMenuKeepTheirOrderAfterApply()
        {
            MainWindow.NewProject();
            AddRow("trench_patterns_data", "dataset", "D1", "sqn", 1, "dn_max", 5, "width_add", 0.7, "bedding_depth", 0.1);   // as the list menu's New adds it
            using (unEdTrenchData editor = new unEdTrenchData())
            {
                editor.Show();
                MainWindow.RightClickRowHeader(editor.DataGrid, 0);
                // Row 0 is the last row, so this appends a row rather than inserting one.
                editor.ctxNew.PerformClick();   // appends dn_max 6
                MainWindow.RightClickRowHeader(editor.DataGrid, 1);
                // Row 1 is the appended 6 row. The midpoint of 5 and 6 goes in before it.
                editor.ctxNew.PerformClick();   // inserts dn_max 5.5 before it
                editor.cmdApply.PerformClick();
            }
            List<float> dn_max = null, width_add = null, bedding_depth = null;
            unEdCalcTrench.GetTrenchPatternDataParameters("D1", ref dn_max, ref width_add, ref bedding_depth);
            Assert.Equal(new[] { 5f, 5.5f, 6f }, dn_max);
        }

        [Fact]
        public void Wkb_PolylineRoundTrips_AndAProfilePolygonComesBackClosed()
        {
            double[] x = { 0.0, 1.5, 3.0 }, y = { 10.0, 11.0, 9.5 };
            int position = 0;
            byte[] bytes = null;
            Data.SetWKBLineStringToByteArray(x, y, ref position, ref bytes);
            double[] x2 = null, y2 = null;
            // Well-known binary layout gives 1 byte for byte order, 4 for the geometry type, 4 for
            // the point count and 16 per point: 9 + 3 x 16 = 57. position ends just past the last
            // byte written.
            Assert.Equal(57, position);
            Assert.Equal(enumWKBGeometry.WKBLineString, Data.GetWKBObjectFromByteArray(ref x2, ref y2, bytes));
            Assert.Equal(x, x2);
            Assert.Equal(y, y2);

            // The profile editor stores an open outline as a polygon; the plug-ins read it back closed.
            MainWindow.NewProject();
            AddRow("c_profil_nazev", "OBJECTID", 7, "nazev", "P7");
            // old_name goes in as null and must come back as P7, the name of the row with OBJECTID
            // 7 that the "7" argument points at.
            string name = "BOX", old_name = null;
            double width = unEdCommonMain.NULL_VALUE, height = unEdCommonMain.NULL_VALUE;
            unEdCommonMain.SetProfileParameters("7", ref name, "", enumWKBGeometry.WKBPolygon, new[] { -0.5, 0.5, 0.5, -0.5 }, new[] { 0.0, 0.0, 0.8, 0.8 }, ref old_name, ref width, ref height);
            enumWKBGeometry type = enumWKBGeometry.WKBNotSet;

            Assert.True(Data.GetProfileParameters("BOX", ref width, ref height, ref type, ref x2, ref y2));
            Assert.Equal(enumWKBGeometry.WKBPolygon, type);
            // The outline was given open, with 4 points, and comes back with its first point
            // repeated at the end, 5 points in all.
            Assert.Equal(new[] { -0.5, 0.5, 0.5, -0.5, -0.5 }, x2);
            Assert.Equal(new[] { 0.0, 0.0, 0.8, 0.8, 0.0 }, y2);
            // The width is the x extent, 0.5 - (-0.5) = 1. The height is the y extent, 0.8 - 0 =
            // 0.8.
            Assert.Equal(1.0, width);
            Assert.Equal(0.8, height, 9);
            Assert.Equal("P7", old_name);
        }

        [Fact]
        public void ProfileRenamedToATakenName_IsStoredUnique_AndItsPipesFollowIt()
        {
            MainWindow.NewProject();
            AddRow("c_profil_nazev", "OBJECTID", 1, "ENABLED", true, "SELECTED", false, "nazev", "DN300");
            AddRow("c_profil_nazev", "OBJECTID", 2, "ENABLED", true, "SELECTED", false, "nazev", "DN400");
            DataTable profiles = Service.get_Table("c_profil_nazev").DataTable;
            IFeatureTable pipes = Service.get_Table("k_usek");
            // Both pipes point at DN300, the profile in row 0, which the dialog renames.
            foreach (string id in new[] { "P1", "P2" }) AddFeature(pipes, id, 0, 0, 10, 0).DataRow["c_profil_nazev"] = "DN300";
            using (sellaTiaProfileData dialog = new sellaTiaProfileData())
            {
                dialog.Show();
                // DN400 is already taken by row 1.
                dialog.tbName.Text = "DN400";
                dialog.cmdApply.PerformClick();
            }
            string renamed = profiles.Rows[0]["nazev"].ToString();
            // Only the prefix is checked, so the test does not fix the form of the unique suffix.
            Assert.StartsWith("DN400", renamed);
            // Both pipes, in table order, must carry the new stored name, not DN300 and not a bare
            // DN400.
            Assert.Equal(new[] { renamed, renamed }, pipes.DataTable.Rows.Cast<DataRow>().Select(r => r["c_profil_nazev"]));
        }

        [Fact]
        public void ProfileAddedByAnImport_OpensInTheProfilesDialogue_AndIsRenamed()
        {
            MainWindow.NewProject();
            AddRow("c_profil_nazev", "OBJECTID", 1, "ENABLED", true, "SELECTED", false, "nazev", "DN300");
            // The imported row has no OBJECTID, ENABLED or SELECTED values.
            AddRow("c_profil_nazev", "nazev", "DN250", "sirka", 0.25, "vyska", 0.25);   // as the imports add it, without an OBJECTID
            DataTable profiles = Service.get_Table("c_profil_nazev").DataTable;
            using (sellaTiaProfileData dialog = new sellaTiaProfileData())
            {
                dialog.Show();
                // The dialog opens on the imported row, not on DN300 in row 0.
                Assert.Equal("DN250", dialog.tbName.Text);
                dialog.tbName.Text = "DN200";
                dialog.cmdApply.PerformClick();
            }
            // DN300 is untouched, and the imported row keeps its place in the table under its new
            // name.
            Assert.Equal(new[] { "DN300", "DN200" }, profiles.Rows.Cast<DataRow>().Select(r => r["nazev"]));
        }

        [Fact]
        public void TimeSeries_MouseFile_SkipsAndReportsTheMalformedLine()
        {
            string file = Path.GetTempFileName();
            // The third line has month 13, and the others are five minutes apart.
            File.WriteAllText(file, string.Join(Environment.NewLine, "2004 05 17 12 45 00   49.150", "2004 05 17 12 50 00   49.250",
                "2004 13 17 12 55 00   49.300", "2004 05 17 13 00 00   49.400", "2004 05 17 13 05 00   49.500"));
            List<double> x = null, y = null;
            // The start is one second in the past, so a log written within the same second still
            // passes the time filter below.
            DateTime start = DateTime.Now.AddSeconds(-1);

            Assert.True(Data.OpenFileOfTimeSeries(file, ref x, ref y));
            Assert.Equal(new[] { 49.15, 49.25, 49.4, 49.5 }, y);
            // x[2] is 13:00, the fourth line's time, so the bad line is dropped rather than kept
            // as a gap. Times are compared as OLE Automation dates.
            Assert.Equal(new DateTime(2004, 5, 17, 13, 0, 0).ToOADate(), x[2], 9);
            // Month 13 goes to the host's error log.
            Assert.Contains(Directory.GetFiles(Service.GetDirectoryName_SpecialFolderMyDocuments(), "_error_*.log").Where(f => File.GetLastWriteTime(f) >= start), ReportsTheLine);
        }

        [Fact]
        public void TimeSeries_MouseFileWithDecimalCommas_IsReadAsDecimals_UnderAnEnglishCulture()
        {
            string file = Path.GetTempFileName();
            File.WriteAllText(file, string.Join(Environment.NewLine, "2004 05 17 12 45 00   49,15", "2004 05 17 12 50 00   49,25",
                "2004 05 17 12 55 00   49,35", "2004 05 17 13 00 00   49,45"));
            List<double> x = null, y = null;
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            // The culture is restored in the finally block, so a failed read cannot leave en-US on
            // the thread for later tests.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");
            try
            {
                Assert.True(Data.OpenFileOfTimeSeries(file, ref x, ref y));
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
            // "49,15" is 49.15, not 4915 read with "," as the thousands separator.
            Assert.Equal(new[] { 49.15, 49.25, 49.35, 49.45 }, y);
        }

        [Fact]
        public void TimeSeries_HeaderlessAndDsf0Files_KeepEveryRow()
        {
            string headerless = Path.GetTempFileName(), dsf0 = Path.GetTempFileName();
            string[] rows = { "2012-08-08 11:30:00", "2012-08-08 11:35:00", "2012-08-08 11:40:00", "2012-08-08 11:45:00" };
            // Row 0 already parses as a date, so it is data.
            File.WriteAllText(headerless, string.Join(Environment.NewLine, rows.Select((r, i) => r + " " + (10 + i))));
            // In the dsf0 file the header line is skipped, and the value taken is the last field
            // (20 + i), not the 464.5 before it.
            File.WriteAllText(dsf0, string.Join(Environment.NewLine, new[] { "Time Level [m]" }.Concat(rows.Select((r, i) => r + " 464.5 " + (20 + i)))));
            List<double> x = null, y = null;

            Assert.True(Data.OpenFileOfTimeSeries(headerless, ref x, ref y));
            Assert.Equal(new[] { 10.0, 11.0, 12.0, 13.0 }, y);
            Assert.Equal(new DateTime(2012, 8, 8, 11, 30, 0).ToOADate(), x[0], 9);
            // Each read starts from null lists, as the first one did.
            x = y = null;
            Assert.True(Data.OpenFileOfTimeSeries(dsf0, ref x, ref y));
            Assert.Equal(new[] { 20.0, 21.0, 22.0, 23.0 }, y);
            Assert.Equal(new DateTime(2012, 8, 8, 11, 30, 0).ToOADate(), x[0], 9);
            // A time followed by a separate AM/PM marker, headerless and under an ETS header (a name, then the row count).
            string ets = Path.GetTempFileName();
            string[] pmRows = rows.Select((r, i) => r + " PM " + (30 + i)).ToArray();
            // The headerless file is overwritten here and reused for the PM case.
            File.WriteAllText(headerless, string.Join(Environment.NewLine, pmRows));
            File.WriteAllText(ets, string.Join(Environment.NewLine, new[] { "Level", "4" }.Concat(pmRows)));
            foreach (string file in new[] { headerless, ets })
            {
                x = y = null;
                Assert.True(Data.OpenFileOfTimeSeries(file, ref x, ref y));
                Assert.Equal(new[] { 30.0, 31.0, 32.0, 33.0 }, y);
                // 11:30 followed by PM gives 23:30.
                Assert.Equal(new DateTime(2012, 8, 8, 23, 30, 0).ToOADate(), x[0], 9);
            }
        }

        private static bool ReportsTheLine(string log)
        {
            // FileShare.ReadWrite lets the test read a log that the host still holds open for
            // writing.
            using (StreamReader reader = new StreamReader(new FileStream(log, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)))
            {
                return reader.ReadToEnd().Contains("unEdTimeSeries:ProcessTextLineOfTimeSeries_MOUSE");
            }
        }

        [Fact]
        public void LinesClosingALoop_AreChainedEachOnce()
        {
            MainWindow.NewProject();
            IFeatureTable lines = NewTable(enumFeatureType.Edge, "loop_lines");
            string[] nodes = { "U1", "U2", "U3" };
            for (int i = 0; i < 3; i++)
            {
                AddFeature(Service.get_Table("k_uzel"), nodes[i], i, 0);
                IFeature line = AddFeature(lines, "L" + i, i, 0, i + 1, 0);
                line.FromConnection = Service.GetObjectFactory().GetNewFeatureConnection("k_uzel", nodes[i]);
                // (i + 1) % 3 sends L2 from U3 back to U1, which closes the loop.
                line.ToConnection = Service.GetObjectFactory().GetNewFeatureConnection("k_uzel", nodes[(i + 1) % 3]);
            }
            List<IFeature> chain = null;

            // A chain that never ends would hold the test, so the wait is bounded.
            Assert.True(Task.Run(() => chain = unEdCommonMain.GetTableFeaturesByQueryInTheRightOrder("loop_lines", "ENABLED=true")).Wait(10000));
            // Sorting ignores where the loop starts. With exactly three expected ids, a line
            // returned twice or left out fails the test.
            Assert.Equal(new[] { "L0", "L1", "L2" }, chain.Select(f => f.sellaTiaID).OrderBy(id => id));
        }

        [Fact]
        public void Rename_ByAnAttribute_RenamesEveryFeature_AndOneWithoutAValueKeepsItsName()
        {
            MainWindow.NewProject();
            IFeatureTable nodes = NewTable(enumFeatureType.Point, "rename_nodes");
            nodes.ColumnAdd(new DataColumn("cislo", typeof(int)));
            List<IFeature> features = new[] { "A", "B", "C" }.Select((id, i) => AddFeature(nodes, id, i, 0)).ToList();
            features[0].DataRow["cislo"] = 1;
            // B gets no cislo value.
            features[2].DataRow["cislo"] = 3;
            using (unedRename dialog = new unedRename())
            {
                dialog.ListofFeaturesToRename = features;
                dialog.Show();
                ((ComboBox)dialog.Controls.Find("cbBody", true).Single()).SelectedItem = "cislo";
                ((Button)dialog.Controls.Find("bOK", true).Single()).PerformClick();
                // B has no value and keeps its id, while A and C are renamed from their cislo
                // values 1 and 3.
                Assert.Equal(new[] { "X_1_Y", "B", "X_3_Y" }, features.Select(f => f.sellaTiaID));
                // The old names list covers every feature given to the dialog, including B, which
                // kept its name.
                Assert.Equal(new[] { "A", "B", "C" }, dialog.ListofOldNames);
            }
        }

        [Fact]
        public void RelationData_HqCurve_IsStoredListedAndReadBack()
        {
            MainWindow.NewProject();
            List<List<double>> curve = Data.CreateNewRelationData(enumDataType.HQ, 2.0, 250.0, 0.5);

            Data.SetRelationData("REG_1", enumDataType.HQ, curve);
            List<List<double>> read = null;

            Assert.True(Data.GetRelationData("REG_1", enumDataType.HQ, ref read));
            // Two levels, 250 and 252, each paired with the flow below it, 0 and 0.5.
            Assert.Equal(new[] { 250.0, 252.0 }, read[0]);   // levels
            Assert.Equal(new[] { 0.0, 0.5 }, read[1]);       // flows
            // NewProject leaves REG_1 as the only HQ relation listed.
            Assert.Equal(new[] { "REG_1" }, Data.GetListOfRelationData(enumDataType.HQ));
            // dHQ is a separate type, so storing an HQ curve defines nothing under dHQ.
            Assert.False(Data.IsRelationDataDefined("REG_1", enumDataType.dHQ));
        }

        /// <summary>
        /// A plug-in's sheet (long profile table, data check) in the main window once its handle exists.
        /// </summary>
        [Fact]
        public void Sheet_OpensDockedInTheMainWindow_AndTakesItsCaption()
        {
            // Reading Handle creates the window handle if it does not exist yet, which the docked
            // sheet needs.
            Assert.NotEqual(IntPtr.Zero, MainForm.Handle);
            unEdSheet sheet = Data.ShowFreeDockedSheetForm();
            sheet.Text = "Long profile";
            Assert.Equal("Long profile", sheet.Text);
            // Assert.Same checks that the sheet is in the host's own dock panel, not in an equal
            // copy.
            Assert.Same(Service.GetMainDockPanel(), sheet.DockPanel);
        }

        [Fact]
        public void SheetReport_IsFilledFromAFeatureTable_InADockedSheet()
        {
            // The test makes no new project and registers its own table under a name no other test
            // uses.
            IFeatureTable nodes = NewTable(enumFeatureType.Point, "report_nodes", "dno");
            AddFeature(nodes, "P1", 0, 0).DataRow["dno"] = 250.0;
            AddFeature(nodes, "P2", 5, 0).DataRow["dno"] = 100.5;
            string file = Path.GetTempFileName();
            File.WriteAllText(file, @"<obvebex4_spreadsheet_report>
  <primary_feature_table name=""report_nodes"" table_alias=""n"" select=""ENABLED=true""/>
  <spreadsheet_set name=""Nodes"">
    <item table_alias=""n"" column=""UNEDID"" caption=""ID""/>
    <item table_alias=""n"" column=""dno"" caption=""Invert""/>
    <item column_alias=""twice"" caption=""2 x invert"" formula=""[dno]*2"" denominator=""1"" format=""0.0""/>
  </spreadsheet_set>
</obvebex4_spreadsheet_report>");

            Data.OpenSpreadsheetReportTable(file);

            unEdSheet sheet = Service.GetMainDockPanel().Contents.OfType<unEdSheet>().Last();
            SpreadsheetGear.IWorksheet cells = ((SpreadsheetGear.Windows.Forms.WorkbookView)sheet.Controls["dataGrid"]).ActiveWorksheet;
            Assert.Equal("Nodes", sheet.Text);
            // Row 1 holds the captions and the features follow from row 2, so P2 is in A3.
            Assert.Equal("ID", cells.EvaluateValue("A1"));
            Assert.Equal("P2", cells.EvaluateValue("A3"));
            Assert.Equal(250.0, cells.EvaluateValue("B2"));
            // C3 is P2's dno doubled: 100.5 x 2 = 201. The boxed double must equal 201.0.
            Assert.Equal(201.0, cells.EvaluateValue("C3"));
        }

        [Fact]
        public void SheetReport_KeepsTheFractionOfADecimalFormula_UnderACommaDecimalCulture()
        {
            IFeatureTable nodes = NewTable(enumFeatureType.Point, "report_quarters", "dno");
            AddFeature(nodes, "P1", 0, 0).DataRow["dno"] = 250.0;
            string file = Path.GetTempFileName();
            File.WriteAllText(file, @"<obvebex4_spreadsheet_report>
  <primary_feature_table name=""report_quarters"" table_alias=""n"" select=""ENABLED=true""/>
  <spreadsheet_set name=""Quarters"">
    <item table_alias=""n"" column=""dno"" caption=""Invert""/>
    <item column_alias=""quarter"" caption=""invert / 4"" formula=""[dno]/4"" denominator=""1"" format=""0.00""/>
  </spreadsheet_set>
</obvebex4_spreadsheet_report>");
            CultureInfo culture = Thread.CurrentThread.CurrentUICulture;
            // Only the UI culture is switched, and it is restored in the finally block.
            Thread.CurrentThread.CurrentUICulture = new CultureInfo("cs-CZ");
            try
            {
                Data.OpenSpreadsheetReportTable(file);
            }
            finally
            {
                Thread.CurrentThread.CurrentUICulture = culture;
            }

            unEdSheet sheet = Service.GetMainDockPanel().Contents.OfType<unEdSheet>().Last();
            // B2 is P1's invert over four: 250 / 4 = 62.5. A comma-decimal culture must still
            // yield the fraction, not a whole number.
            Assert.Equal(62.5, ((SpreadsheetGear.Windows.Forms.WorkbookView)sheet.Controls["dataGrid"]).ActiveWorksheet.EvaluateValue("B2"));
        }
    }
}
