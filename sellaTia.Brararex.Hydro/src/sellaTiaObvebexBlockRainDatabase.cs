/*
 * Edits a database of block rains and lets the user pick one curve as the design rain for the
 * rational method. In the database, each location name maps to return periods, and each period
 * maps to a list of duration-intensity points. On load, the design rain is read from settings and
 * the tree is built. New and Delete stay disabled until the database is loaded with the load
 * button. Selecting a tree node whose Name starts with "p=" stores that name, and every later
 * edit, refresh or delete parses it back into a period and a location to reach the shared data in
 * sellaTiaObvebexBlockRainMethod. Grid edits go straight into that data, and the graph is redrawn
 * from it after each change.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace sellaTia.Brararex.Hydro
{
    /// <summary>
    /// Dialog for editing the block rain database held by sellaTiaObvebexBlockRainMethod and for
    /// choosing one curve as the design rain. Every edit goes straight into that shared data, and
    /// only btnSave writes it out.
    /// </summary>
    public class sellaTiaObvebexBlockRainDatabase : System.Windows.Forms.Form
    {
        //Form overrides dispose to clean up the component list.
        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        //Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;
        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        internal System.Windows.Forms.ToolStripButton toolSelected;
        /// <summary>
        /// Load button; FillTreeViewByData disables it once the database holds any location.
        /// </summary>
        internal System.Windows.Forms.ToolStripButton toolLoad;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator1;
        /// <summary>
        /// Enabled only by a successful load; PrepareDialogue disables it together with toolNew.
        /// </summary>
        internal System.Windows.Forms.ToolStripButton toolDelete;
        internal System.Windows.Forms.ToolStripButton toolNew;
        internal System.Windows.Forms.ToolStrip ToolStrip2;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator2;
        internal System.Windows.Forms.Button btnSave;
        internal System.Windows.Forms.Button btnCancel;
        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
        internal System.Windows.Forms.TabControl tcTab;
        internal System.Windows.Forms.TabPage tpView;
        internal System.Windows.Forms.SplitContainer SplitContainer1;
        internal System.Windows.Forms.TreeView tvBlockRainDatabase;
        /// <summary>
        /// Column 0 holds duration (the X of each point) and column 1 holds intensity (the Y);
        /// every fill and read in this form uses these two indexes.
        /// </summary>
        internal System.Windows.Forms.DataGridView gridIDFCurve;
        internal System.Windows.Forms.DataGridViewTextBoxColumn duration;
        internal System.Windows.Forms.DataGridViewTextBoxColumn intensity;
        internal System.Windows.Forms.TabPage tpChar;
        /// <summary>
        /// Graph on the second tab, redrawn by FillGraphByBlockRainData whenever the selection or
        /// the data changes.
        /// </summary>
        internal ZedGraph.ZedGraphControl zgIDFCurve;

        /// <summary>
        /// Name of the last selected node, in the form "p=&lt;period&gt;, &lt;location&gt;" or the
        /// fixed name "p=selected_block_rain" for the design rain; it stays empty until a "p=" node
        /// is selected, and the handlers check its length before parsing it.
        /// </summary>
        private string selected_block_rain_name = string.Empty;
        /// <summary>
        /// Text of a cell as it was when editing began, so CellEndEdit can skip the update when
        /// nothing changed.
        /// </summary>
        private string just_edited_cell_value = string.Empty;

        
        public sellaTiaObvebexBlockRainDatabase()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The order matters: the design rain must be loaded before PrepareDialogue and
        /// FillTreeViewByData, because the tree reads RationalMethodBlockRainName and
        /// RationalMethodBlockRainDefinition to decide whether to show the selected node.
        /// </summary>
        private void sellaTiaObvebexBlockRainDatabase_Load(object sender, EventArgs e)
        {
            sellaTiaObvebexMain.UpdateLanguageOfForm(this);
            sellaTiaObvebexBlockRainMethod.LoadBlockRainFromRationalMethodSettings();
            PrepareDialogue();
            FillTreeViewByData();
        }

        /// <summary>
        /// Wired to Resize in InitializeComponent but has an empty body; the tab size is only set
        /// in FormClosing.
        /// </summary>
        private void sellaTiaObvebexBlockRainDatabase_Resize(object sender, EventArgs e)
        {
        }

        private void sellaTiaObvebexBlockRainDatabase_FormClosing(object sender, FormClosingEventArgs e)
        {
            //size of tab
            int h = TableLayoutPanel1.Top - tcTab.Top - 5;
            // Height runs from the tab's top down to 5 pixels above the button panel; with the
            // designer positions (panel top 393, tab top 12) this gives 376.
            tcTab.Height = h;
            // Width leaves 25 pixels between the tab's right edge and the form's outer width.
            int w = this.Width - tcTab.Left - 25;
            tcTab.Width = w;
        }


        //EVENTS
        private void btnSave_Click(object sender, EventArgs e)
        {
            try
            {
                // Status and progress are set before saving; the finally block ends the progress
                // and sets the saved status on both the normal and the error path.
                sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_saving_block_rain_database"));
                sellaTiaObvebexMain.sellaTiaService.StartProgress();
                // Writes the whole database first, then the design rain name and points to the
                // rational-method settings.
                sellaTiaObvebexBlockRainMethod.SaveBlockRainDatabase();
                sellaTiaObvebexBlockRainMethod.SaveBlockRainToRationalMethodSettings();
            }
            catch (Exception ex)
            {
                // Any exception from either save is passed to the global error writer with this
                // handler's name as the source.
                sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexBlockRainDatabase:btnSave_Click", ex, "");
            }
            finally
            {
                //ukonceni animace o prubehu
                sellaTiaObvebexMain.sellaTiaService.EndProgress();
                sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_database_saved"));
            }
        }

        /// <summary>
        /// Only closes. Edits made here are already in sellaTiaObvebexBlockRainMethod's collections
        /// and are not rolled back.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// Only nodes named with "p=" carry a curve; location and root nodes are ignored, so
        /// selected_block_rain_name keeps the previous curve when they are clicked.
        /// </summary>
        private void tvBlockRainDatabase_AfterSelect(object sender, TreeViewEventArgs e)
        {
            //vybrany typ deste pro RM
            if (e.Node.Name.StartsWith("p=", StringComparison.Ordinal)) {
                selected_block_rain_name = e.Node.Name;
                RefreshGridAndGraphBySelectedBlockRain();
            }
        }

        /// <summary>
        /// Rows are changed only through this handler, because the designer turns off adding and
        /// deleting rows by the user; each branch that changes rows calls UpdateBlockRainData so
        /// the stored curve follows the grid.
        /// </summary>
        private void gridIDFCurve_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == Keys.C & e.Control) {
                //kopirovat hodnotu bunky do schranky
                sellaTiaObvebexMain.DataGridViewCopyData(gridIDFCurve);
            }
            else if (e.KeyCode == Keys.V & e.Control) {
                //vlozit hodnotu bunky ze schranky
                sellaTiaObvebexMain.DataGridViewPasteData(ref gridIDFCurve, true);
                // The paste may have written many cells at once, so the whole grid is read back
                // into the data.
                UpdateBlockRainData();
            }
            else if (e.KeyCode == Keys.Insert && gridIDFCurve.Rows.Count > 0) {
                //vlozit do tabulky novy radek - x o 10 vetsi, y o 10 mensi
                object[] cell_values = {10.0f + Convert.ToSingle(gridIDFCurve.Rows[gridIDFCurve.Rows.Count - 1].Cells[0].Value), Convert.ToSingle(gridIDFCurve.Rows[gridIDFCurve.Rows.Count - 1].Cells[1].Value) - 10.0f};
                gridIDFCurve.Rows.Add(cell_values);
                UpdateBlockRainData();
            }
            else if (e.KeyCode == Keys.Delete) {
                //vymazat vybrane radky
                if (gridIDFCurve.SelectedRows.Count > 0) {
                    // The count is taken once, because each removal shrinks SelectedRows. Each
                    // pass removes the last selected row and stops at three rows; for example,
                    // with 5 rows and 3 selected, two rows are removed and the third pass breaks
                    // at 3.
                    int sr = gridIDFCurve.SelectedRows.Count;
                    for (int i = 0; i < sr; i++) {
                        if (gridIDFCurve.Rows.Count <= 3) {
                            //definovane bloky deste maji minimalne tri vlozene body
                            break;
                        }
                        else {
                            gridIDFCurve.Rows.RemoveAt(gridIDFCurve.SelectedRows[gridIDFCurve.SelectedRows.Count - 1].Index);
                        }
                    }
                }
                // Runs even when no row was selected or the minimum stopped the loop; the data is
                // then rewritten with the same points.
                UpdateBlockRainData();
            }
        }

        private void gridIDFCurve_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            // Stores the cell text before the edit as a string so that CellEndEdit compares like
            // with like.
            just_edited_cell_value = gridIDFCurve[e.ColumnIndex, e.RowIndex].Value.ToString();
        }

        private void gridIDFCurve_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            //update jen pokud je to nutne
            if (!gridIDFCurve[e.ColumnIndex, e.RowIndex].Value.ToString().Equals(just_edited_cell_value)) {
                // Only a changed value triggers a read of the grid, which also redraws the graph
                // and refills the grid from the stored list.
                UpdateBlockRainData();
            }
        }

        private void toolNew_Click(object sender, EventArgs e)
        {
            // Only acts once the database has at least one location and the tree shows it, which
            // in practice means after a load.
            if ((sellaTiaObvebexBlockRainMethod.BlockRainDatabase != null) && (sellaTiaObvebexBlockRainMethod.BlockRainDatabase.Count > 0) && (tvBlockRainDatabase.Nodes["nDatabase"].Nodes != null) && (tvBlockRainDatabase.Nodes["nDatabase"].Nodes.Count > 0)) {
                string defName = sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_user_block_rain");
                // The user is asked first for a location name, prefilled from a localized default,
                // and then for a return period prefilled with "2"; cancelling either dialog ends
                // the method without changes.
                if (sellaTiaObvebexMain.ShowInputDialog(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_location"), sellaTiaObvebexMain.UpdateLanguageOfTextItem("title_block_rain_definition"), ref defName) == DialogResult.OK) {
                    string period = "2";
                    if (sellaTiaObvebexMain.ShowInputDialog(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_periodicity"), sellaTiaObvebexMain.UpdateLanguageOfTextItem("title_block_rain_definition"), ref period) == DialogResult.OK) {
                        period = sellaTiaObvebexMain.StringToNumber(period);
                        float period_value = 0.0f;
                        // A period that does not parse as a float is dropped silently, and nothing
                        // is added.
                        if (float.TryParse(period, out period_value)) {
                            List<PointF> new_data_curve = new List<PointF>();
                            // Every new curve starts with the same three points, which matches the
                            // three-row minimum that the Delete key keeps.
                            new_data_curve.Add(new PointF(10.0f, 205.0f));
                            new_data_curve.Add(new PointF(20.0f, 140.0f));
                            new_data_curve.Add(new PointF(30.0f, 103.0f));
                            if (sellaTiaObvebexBlockRainMethod.BlockRainDatabase.ContainsKey(defName) && sellaTiaObvebexBlockRainMethod.BlockRainDatabase[defName] != null) {
                                // A period that already exists for the location is not
                                // overwritten; the warning is shown and the code below only
                                // selects the existing node.
                                if (sellaTiaObvebexBlockRainMethod.BlockRainDatabase[defName].ContainsKey(period_value)) {
                                    MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_block_rain_already_exists"), sellaTiaObvebexMain.UpdateLanguageOfTextItem("title_attention"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                                }
                                else {
                                    sellaTiaObvebexBlockRainMethod.BlockRainDatabase[defName].Add(period_value, new_data_curve);
                                }
                            }
                            else {
                                Dictionary<float, List<PointF>> new_period = new Dictionary<float, List<PointF>>();
                                new_period.Add(period_value, new_data_curve);
                                // A new or null location entry gets a fresh period dictionary that
                                // holds just this curve.
                                sellaTiaObvebexBlockRainMethod.BlockRainDatabase[defName] = new_period;
                            }
                            TreeNode defname_node = null;
                            // Built the same way as in FillTreeViewByData, so the node Name
                            // matches what the split in the other handlers expects: "p=2, X"
                            // splits into "2" and "X".
                            string block_rain_name = string.Format("p={0}, {1}", period_value, defName);
                            // The location node is reused when present, so a new period for a
                            // known location appears under it instead of as a second node with the
                            // same key.
                            if (tvBlockRainDatabase.Nodes["nDatabase"].Nodes.ContainsKey(defName)) {
                                int defname_index = tvBlockRainDatabase.Nodes["nDatabase"].Nodes.IndexOfKey(defName);
                                defname_node = tvBlockRainDatabase.Nodes["nDatabase"].Nodes[defname_index];
                            }
                            else {
                                defname_node = tvBlockRainDatabase.Nodes["nDatabase"].Nodes.Add(defName, defName);
                            }
                            if (!defname_node.Nodes.ContainsKey(block_rain_name)) {
                                defname_node.Nodes.Add(block_rain_name, block_rain_name);
                            }
                            defname_node.Nodes[block_rain_name].EnsureVisible();
                            tvBlockRainDatabase.SelectedNode = defname_node.Nodes[block_rain_name];
                            // Calls the selection handler directly with the new node so that
                            // selected_block_rain_name, the grid and the graph all switch to the
                            // new curve.
                            tvBlockRainDatabase_AfterSelect(null, new TreeViewEventArgs(defname_node.Nodes[block_rain_name]));
                            tvBlockRainDatabase.Focus();
                        }
                    }
                }
            }
        }

        private void toolDelete_Click(object sender, EventArgs e)
        {
            // Needs a selected "p=" name, and the design rain node is excluded, so only database
            // curves can be deleted here.
            if ((selected_block_rain_name.Length > 0) && (string.Equals(selected_block_rain_name.Substring(0, 2), "p=")) && !string.Equals(selected_block_rain_name, "p=selected_block_rain")) {
                string[] node_data = selected_block_rain_name.Split(new string[] { "p=", ", " }, StringSplitOptions.RemoveEmptyEntries);
                float period = Convert.ToSingle(node_data[0]);
                // Removes only the period entry; the location stays in the dictionary and is
                // rebuilt as a node without children.
                sellaTiaObvebexBlockRainMethod.BlockRainDatabase[node_data[1]].Remove(period);
                // The rebuild clears the tree and then selects the design rain node or the first
                // curve, which refreshes the grid and the graph.
                FillTreeViewByData();
            }
        }

        private void toolLoad_Click(object sender, EventArgs e)
        {
            try {
                sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_loading_block_rain_database"));
                sellaTiaObvebexMain.sellaTiaService.StartProgress();
                // The loaded data replaces what the tree shows; New and Delete are enabled only
                // when the load did not throw.
                sellaTiaObvebexBlockRainMethod.LoadBlockRainDatabase();
                FillTreeViewByData();
                toolNew.Enabled = true;
                toolDelete.Enabled = true;
            }
            catch (Exception ex) {
                sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexBlockRainDatabase:toolLoad_Click", ex, "");
            }
            finally {
                //ukonceni animace o prubehu
                sellaTiaObvebexMain.sellaTiaService.EndProgress();
                // Like Save, the finally block sets the loaded status whether or not loading
                // threw.
                sellaTiaObvebexMain.sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_database_loaded"));
            }
        }

        /// <summary>
        /// Makes the selected database curve the design rain; selecting the design rain node itself
        /// does nothing here.
        /// </summary>
        private void toolSelected_Click(object sender, EventArgs e)
        {
            if (selected_block_rain_name.Length > 0) {
                if (!string.Equals(selected_block_rain_name, "p=selected_block_rain")) {
                    // The node Name, such as "p=2, X", becomes the design rain name, and
                    // FillTreeViewByData later shows it as the text of the selected node.
                    sellaTiaObvebexBlockRainMethod.RationalMethodBlockRainName = selected_block_rain_name;
                    string[] node_data = selected_block_rain_name.Split(new string[] { "p=", ", " }, StringSplitOptions.RemoveEmptyEntries);
                    float period = Convert.ToSingle(node_data[0]);
                    int point_count = sellaTiaObvebexBlockRainMethod.BlockRainDatabase[node_data[1]][period].Count;
                    if (sellaTiaObvebexBlockRainMethod.RationalMethodBlockRainDefinition == null) {
                        // The existing list is cleared and refilled rather than replaced, so the
                        // design rain list keeps its identity once it exists.
                        sellaTiaObvebexBlockRainMethod.RationalMethodBlockRainDefinition = new List<PointF>();
                    }
                    else {
                        sellaTiaObvebexBlockRainMethod.RationalMethodBlockRainDefinition.Clear();
                    }
                    for (int i = 0; i < point_count; i++) {
                        // PointF is a struct, so each point is copied by value, and later grid
                        // edits of the database curve do not change the design rain.
                        PointF bodik = new PointF(sellaTiaObvebexBlockRainMethod.BlockRainDatabase[node_data[1]][period][i].X, sellaTiaObvebexBlockRainMethod.BlockRainDatabase[node_data[1]][period][i].Y);
                        sellaTiaObvebexBlockRainMethod.RationalMethodBlockRainDefinition.Add(bodik);
                    }
                    // Unlike other edits, the new design rain goes to the rational-method settings
                    // at once, without waiting for Save.
                    sellaTiaObvebexBlockRainMethod.SaveBlockRainToRationalMethodSettings();
                    FillTreeViewByData();
                }
            }
        }


        /// <summary>
        /// Resets the grid and graph, sets localized titles for the graph and its axes, turns on
        /// the major grid lines, and hides the second Y axis and the legend.
        /// </summary>
        private void PrepareDialogue()
        {
            
            //vycistit hodnoty gridu a grafu
            this.gridIDFCurve.RowCount = 0;
            this.zgIDFCurve.GraphPane.CurveList.Clear();
            //vytvoreni grafu
            var graph = this.zgIDFCurve.GraphPane;
            graph.Title.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("sellaTiaObvebexBlockRainDatabase.idf");
            graph.XAxis.Title.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("sellaTiaObvebexBlockRainDatabase.duration.HeaderText");
            graph.XAxis.MajorGrid.IsVisible = true;
            graph.YAxis.Title.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("sellaTiaObvebexBlockRainDatabase.intensity.HeaderText");
            graph.YAxis.MajorGrid.IsVisible = true;
            graph.Y2Axis.IsVisible = false;
            graph.Legend.IsVisible = false;
            // AxisChange recalculates the axis ranges for the current curves, and Invalidate
            // repaints the control.
            this.zgIDFCurve.AxisChange();
            this.zgIDFCurve.Invalidate();
            
            //nastaveni vlastnosti
            toolNew.Enabled = false;
            // Both stay disabled until toolLoad_Click succeeds.
            toolDelete.Enabled = false;

        }

        /// <summary>
        /// Rebuilds the whole tree from the shared data, with two roots: nSelected for the design
        /// rain and nDatabase for locations and their periods. It selects one node, which raises
        /// AfterSelect and so refreshes the grid and the graph.
        /// </summary>
        private void FillTreeViewByData()
        {
            bool selected_node_set = false;
            string node_name = string.Empty;
            
            this.tvBlockRainDatabase.Nodes.Clear();
            //prepare nodes
            this.tvBlockRainDatabase.Nodes.Add("nSelected", sellaTiaObvebexMain.UpdateLanguageOfTextItem("sellaTiaObvebexBlockRainDatabase.selected_block_rain"));
            this.tvBlockRainDatabase.Nodes.Add("nDatabase", sellaTiaObvebexMain.UpdateLanguageOfTextItem("sellaTiaObvebexBlockRainDatabase.block_rain_database"));
            // The design rain is listed only when it has a name and at least three points; it gets
            // the fixed Name "p=selected_block_rain" so the other handlers can tell it apart.
            if ((sellaTiaObvebexBlockRainMethod.RationalMethodBlockRainName.Length > 0) && (sellaTiaObvebexBlockRainMethod.RationalMethodBlockRainDefinition != null) && (sellaTiaObvebexBlockRainMethod.RationalMethodBlockRainDefinition.Count > 2)) {
                node_name = "p=selected_block_rain";
                this.tvBlockRainDatabase.Nodes["nSelected"].Nodes.Add(node_name, sellaTiaObvebexBlockRainMethod.RationalMethodBlockRainName);
                this.tvBlockRainDatabase.Nodes["nSelected"].Nodes[node_name].EnsureVisible();
                tvBlockRainDatabase.SelectedNode = this.tvBlockRainDatabase.Nodes["nSelected"].Nodes[node_name];
                // Once the design rain node is selected, the loop below leaves the selection
                // alone; without a design rain, the first period of the first location is
                // selected.
                selected_node_set = true;
            }
            if ((sellaTiaObvebexBlockRainMethod.BlockRainDatabase != null) && (sellaTiaObvebexBlockRainMethod.BlockRainDatabase.Count > 0)) {
                // A non-empty database means one has been loaded, so the load button is turned
                // off.
                toolLoad.Enabled = false;
                TreeNode defname_node = null;
                foreach (KeyValuePair<string, Dictionary<float, List<PointF>>> kvp in sellaTiaObvebexBlockRainMethod.BlockRainDatabase) {
                    defname_node = this.tvBlockRainDatabase.Nodes["nDatabase"].Nodes.Add(kvp.Key, kvp.Key);
                    // A location read with no return period holds null and is listed without any.
                    if (kvp.Value == null) continue;
                    foreach (KeyValuePair<float, List<PointF>> kvpin in kvp.Value) {
                        // Period and location are joined into the key that the other handlers
                        // split again; for example, period 5 under location X gives "p=5, X".
                        node_name = string.Format("p={0}, {1}", kvpin.Key, kvp.Key);
                        defname_node.Nodes.Add(node_name, node_name);
                        if (!selected_node_set) {
                            defname_node.Nodes[node_name].EnsureVisible();
                            tvBlockRainDatabase.SelectedNode = defname_node.Nodes[node_name];
                            selected_node_set = true;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The design rain is drawn from its own list; any other name is parsed into a period and a
        /// location to look up the curve in the database.
        /// </summary>
        private void RefreshGridAndGraphBySelectedBlockRain()
        {
            if (string.Equals(selected_block_rain_name, "p=selected_block_rain")) {
                FillGridByBlockRainData(sellaTiaObvebexBlockRainMethod.RationalMethodBlockRainDefinition);
                FillGraphByBlockRainData(sellaTiaObvebexBlockRainMethod.RationalMethodBlockRainDefinition);
            }
            else {
                // Splitting on both "p=" and ", " with empty entries removed turns "p=10, X" into
                // "10" and "X".
                string[] node_data = selected_block_rain_name.Split(new string[] { "p=", ", " }, StringSplitOptions.RemoveEmptyEntries);
                float period = Convert.ToSingle(node_data[0]);
                FillGridByBlockRainData(sellaTiaObvebexBlockRainMethod.BlockRainDatabase[node_data[1]][period]);
                FillGraphByBlockRainData(sellaTiaObvebexBlockRainMethod.BlockRainDatabase[node_data[1]][period]);
            }
        }

        /// <summary>
        /// Clears the grid and then sizes it to one row per point, writing X into column 0 and Y
        /// into column 1; a null or empty list leaves the grid empty.
        /// </summary>
        private void FillGridByBlockRainData(List<PointF> idf_data)
        {
            this.gridIDFCurve.RowCount = 0;
            if (idf_data != null) {
                if (idf_data.Count > 0) {
                    this.gridIDFCurve.RowCount = idf_data.Count;
                    int row_count = idf_data.Count;
                    for (int i = 0; i < row_count; i++) {
                        this.gridIDFCurve[0, i].Value = idf_data[i].X;
                        this.gridIDFCurve[1, i].Value = idf_data[i].Y;
                    }
                }
            }
        }

        /// <summary>
        /// Draws the stored points in red with circle markers and, when the method returns one, a
        /// detailed curve in blue without markers; a null or empty list leaves the graph with no
        /// curves.
        /// </summary>
        private void FillGraphByBlockRainData(List<PointF> idf_data)
        {
            this.zgIDFCurve.GraphPane.CurveList.Clear();
            if (idf_data != null) {
                if (idf_data.Count > 0) {
                    // Uses the selected tree node's text as the title, so a node must be selected
                    // before the graph is filled.
                    this.zgIDFCurve.GraphPane.Title.Text = tvBlockRainDatabase.SelectedNode.Text;
                    var pane = this.zgIDFCurve.GraphPane;
                    int row_count = idf_data.Count;
                    double[] x = new double[row_count];
                    double[] y = new double[row_count];
                    for (int i = 0; i < row_count; i++) {
                        x[i] = idf_data[i].X;
                        y[i] = idf_data[i].Y;
                    }
                    ZedGraph.PointPairList cubik = new ZedGraph.PointPairList(x, y);
                    ZedGraph.LineItem bodikyLine = pane.AddCurve(sellaTiaObvebexMain.UpdateLanguageOfTextItem("sellaTiaObvebexBlockRainDatabase.curve_basic"), cubik, Color.Red, ZedGraph.SymbolType.Circle);
                    bodikyLine.Line.Width = 2.0F;
                    bodikyLine.Symbol.Size = 5;
                    bodikyLine.Symbol.Fill = new ZedGraph.Fill(Color.White);

                    //pridat detailni krivku pokud je vypocitana
                    List<PointF> plnezpracovany_bloky_dest = sellaTiaObvebexBlockRainMethod.GetDetailedDurationIntensityCurve(idf_data);
                    if ((plnezpracovany_bloky_dest != null)  && (plnezpracovany_bloky_dest.Count > 0)) {
                        row_count = plnezpracovany_bloky_dest.Count;
                        x = new double[row_count];
                        y = new double[row_count];
                        for (int i = 0; i < row_count; i++) {
                            x[i] = plnezpracovany_bloky_dest[i].X;
                            y[i] = plnezpracovany_bloky_dest[i].Y;
                        }

                        ZedGraph.PointPairList cubik_detail = new ZedGraph.PointPairList(x, y);
                        ZedGraph.LineItem bodikyLineDetail = pane.AddCurve(sellaTiaObvebexMain.UpdateLanguageOfTextItem("sellaTiaObvebexBlockRainDatabase.curve_detail"), cubik_detail, Color.Blue, ZedGraph.SymbolType.None);
                        bodikyLineDetail.Line.Width = 1.0f;
                    }
                    
                    this.zgIDFCurve.AxisChange();
                    this.zgIDFCurve.Invalidate();
                }
            }
        }

        /// <summary>
        /// Reads the grid into a new list and stores it in place of the selected curve, then
        /// refreshes from the stored data. When no row parses, nothing is stored and the refresh
        /// restores the previous points in the grid.
        /// </summary>
        private void UpdateBlockRainData()
        {
            if (selected_block_rain_name.Length > 0) {
                List<PointF> block_rain_data = GetBlockRainDataFromGrid();
                if (block_rain_data != null) {
                    if (string.Equals(selected_block_rain_name, "p=selected_block_rain")) {
                        sellaTiaObvebexBlockRainMethod.RationalMethodBlockRainDefinition = block_rain_data;
                    }
                    else {
                        string[] node_data = selected_block_rain_name.Split(new string[] { "p=", ", " }, StringSplitOptions.RemoveEmptyEntries);
                        float period = Convert.ToSingle(node_data[0]);
                        // Assigns a new list object to the period key, replacing the old list
                        // rather than editing it.
                        sellaTiaObvebexBlockRainMethod.BlockRainDatabase[node_data[1]][period] = block_rain_data;
                    }
                }
                // The refresh rewrites the grid from the stored list, so rows that failed to parse
                // disappear from it.
                RefreshGridAndGraphBySelectedBlockRain();
            }
        }

        /// <summary>
        /// Rows whose two cells do not both parse are skipped; for example, rows 10/205, abc/140
        /// and 30/103 give two points. The result is null when the grid is empty or no row parses.
        /// </summary>
        private List<PointF> GetBlockRainDataFromGrid()
        {
            List<PointF> block_rain_data = null;
            if (this.gridIDFCurve.Rows.Count > 0) {
                string xString = string.Empty;
                string yString = string.Empty;
                float xValue = 0.0f;
                float yValue = 0.0f;
                int row_count = this.gridIDFCurve.Rows.Count;
                for (int i = 0; i < row_count; i++) {
                    // Each cell's text goes through StringToNumber before float.TryParse, the same
                    // conversion that the period input in toolNew uses.
                    xString = sellaTiaObvebexMain.StringToNumber(this.gridIDFCurve[0, i].Value.ToString());
                    yString = sellaTiaObvebexMain.StringToNumber(this.gridIDFCurve[1, i].Value.ToString());
                    if (float.TryParse(xString, out xValue) && float.TryParse(yString, out yValue)) {
                        if (block_rain_data == null) {
                            block_rain_data = new List<PointF>();
                        }
                        block_rain_data.Add(new PointF(xValue, yValue));
                    }
                }
            }
            return block_rain_data;
        }

        /// <summary>
        /// Builds the controls. The grid does not let users add, delete or sort rows, so the row
        /// order and count change only through the key handler and the fill methods. Cancel carries
        /// DialogResult.Cancel, and the form is a fixed dialog centred on its parent.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(sellaTiaObvebexBlockRainDatabase));
            this.toolSelected = new System.Windows.Forms.ToolStripButton();
            this.toolLoad = new System.Windows.Forms.ToolStripButton();
            this.ToolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.toolDelete = new System.Windows.Forms.ToolStripButton();
            this.toolNew = new System.Windows.Forms.ToolStripButton();
            this.ToolStrip2 = new System.Windows.Forms.ToolStrip();
            this.ToolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.btnSave = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.tcTab = new System.Windows.Forms.TabControl();
            this.tpView = new System.Windows.Forms.TabPage();
            this.SplitContainer1 = new System.Windows.Forms.SplitContainer();
            this.tvBlockRainDatabase = new System.Windows.Forms.TreeView();
            this.gridIDFCurve = new System.Windows.Forms.DataGridView();
            this.duration = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.intensity = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tpChar = new System.Windows.Forms.TabPage();
            this.zgIDFCurve = new ZedGraph.ZedGraphControl();
            this.ToolStrip2.SuspendLayout();
            this.TableLayoutPanel1.SuspendLayout();
            this.tcTab.SuspendLayout();
            this.tpView.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)this.SplitContainer1).BeginInit();
            this.SplitContainer1.Panel1.SuspendLayout();
            this.SplitContainer1.Panel2.SuspendLayout();
            this.SplitContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)this.gridIDFCurve).BeginInit();
            this.tpChar.SuspendLayout();
            this.SuspendLayout();
            //toolSelected
            this.toolSelected.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.toolSelected.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolSelected.Name = "toolSelected";
            this.toolSelected.Size = new System.Drawing.Size(54, 22);
            this.toolSelected.Text = "Nastavit";
            this.toolSelected.ToolTipText = "Nastavit jako vybraný déšť";
            this.toolSelected.Click += new System.EventHandler(this.toolSelected_Click);
            //toolLoad
            this.toolLoad.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolLoad.Image = (System.Drawing.Image)resources.GetObject("toolLoad.Image");
            this.toolLoad.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolLoad.Name = "toolLoad";
            this.toolLoad.Size = new System.Drawing.Size(23, 22);
            this.toolLoad.Text = "Načíst databázi blokových dešťů";
            this.toolLoad.Click += new System.EventHandler(this.toolLoad_Click);
            //ToolStripSeparator1
            this.ToolStripSeparator1.Name = "ToolStripSeparator1";
            this.ToolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            //toolDelete
            this.toolDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolDelete.Image = (System.Drawing.Image)resources.GetObject("toolDelete.Image");
            this.toolDelete.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolDelete.Name = "toolDelete";
            this.toolDelete.Size = new System.Drawing.Size(23, 22);
            this.toolDelete.Text = "Smazat aktuální profil";
            this.toolDelete.Click += new System.EventHandler(this.toolDelete_Click);
            //toolNew
            this.toolNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolNew.Image = (System.Drawing.Image)resources.GetObject("toolNew.Image");
            this.toolNew.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolNew.Name = "toolNew";
            this.toolNew.Size = new System.Drawing.Size(23, 22);
            this.toolNew.Text = "Vložit nový profil";
            this.toolNew.Click += new System.EventHandler(this.toolNew_Click);
            //ToolStrip2
            this.ToolStrip2.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.ToolStrip2.Dock = System.Windows.Forms.DockStyle.None;
            this.ToolStrip2.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolNew,
            this.toolDelete,
            this.ToolStripSeparator1,
            this.toolLoad,
            this.ToolStripSeparator2,
            this.toolSelected});
            this.ToolStrip2.Location = new System.Drawing.Point(9, 397);
            this.ToolStrip2.Name = "ToolStrip2";
            this.ToolStrip2.Size = new System.Drawing.Size(147, 25);
            this.ToolStrip2.TabIndex = 6;
            this.ToolStrip2.Text = "ToolStrip2";
            //ToolStripSeparator2
            this.ToolStripSeparator2.Name = "ToolStripSeparator2";
            this.ToolStripSeparator2.Size = new System.Drawing.Size(6, 25);
            //btnSave
            this.btnSave.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnSave.Location = new System.Drawing.Point(3, 3);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(67, 23);
            this.btnSave.TabIndex = 0;
            this.btnSave.Text = "Uložit";
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            //btnCancel
            this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnCancel.Location = new System.Drawing.Point(76, 3);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(67, 23);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "Zavřít";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            //TableLayoutPanel1
            this.TableLayoutPanel1.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0f));
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0f));
            this.TableLayoutPanel1.Controls.Add(this.btnSave, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.btnCancel, 1, 0);
            this.TableLayoutPanel1.Location = new System.Drawing.Point(383, 393);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0f));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(146, 29);
            this.TableLayoutPanel1.TabIndex = 5;
            //tcTab
            this.tcTab.Controls.Add(this.tpView);
            this.tcTab.Controls.Add(this.tpChar);
            this.tcTab.Location = new System.Drawing.Point(12, 12);
            this.tcTab.Name = "tcTab";
            this.tcTab.SelectedIndex = 0;
            this.tcTab.Size = new System.Drawing.Size(522, 373);
            this.tcTab.TabIndex = 7;
            //tpView
            this.tpView.Controls.Add(this.SplitContainer1);
            this.tpView.Location = new System.Drawing.Point(4, 22);
            this.tpView.Name = "tpView";
            this.tpView.Padding = new System.Windows.Forms.Padding(3);
            this.tpView.Size = new System.Drawing.Size(514, 347);
            this.tpView.TabIndex = 1;
            this.tpView.Text = "Zobrazení";
            this.tpView.UseVisualStyleBackColor = true;
            //SplitContainer1
            this.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SplitContainer1.Location = new System.Drawing.Point(3, 3);
            this.SplitContainer1.Name = "SplitContainer1";
            //SplitContainer1.Panel1
            this.SplitContainer1.Panel1.Controls.Add(this.tvBlockRainDatabase);
            //SplitContainer1.Panel2
            this.SplitContainer1.Panel2.Controls.Add(this.gridIDFCurve);
            this.SplitContainer1.Size = new System.Drawing.Size(508, 341);
            this.SplitContainer1.SplitterDistance = 257;
            this.SplitContainer1.TabIndex = 2;
            //tvBlockRainDatabase
            this.tvBlockRainDatabase.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tvBlockRainDatabase.Location = new System.Drawing.Point(0, 0);
            this.tvBlockRainDatabase.Name = "tvBlockRainDatabase";
            this.tvBlockRainDatabase.Size = new System.Drawing.Size(257, 341);
            this.tvBlockRainDatabase.TabIndex = 0;
            this.tvBlockRainDatabase.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvBlockRainDatabase_AfterSelect);
            //gridIDFCurve
            this.gridIDFCurve.AllowUserToAddRows = false;
            this.gridIDFCurve.AllowUserToDeleteRows = false;
            this.gridIDFCurve.AllowUserToResizeColumns = false;
            this.gridIDFCurve.AllowUserToResizeRows = false;
            this.gridIDFCurve.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells;
            this.gridIDFCurve.BackgroundColor = System.Drawing.SystemColors.ButtonFace;
            this.gridIDFCurve.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            this.gridIDFCurve.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single;
            this.gridIDFCurve.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.gridIDFCurve.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.duration,
            this.intensity});
            this.gridIDFCurve.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridIDFCurve.Location = new System.Drawing.Point(0, 0);
            this.gridIDFCurve.Name = "gridIDFCurve";
            this.gridIDFCurve.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single;
            this.gridIDFCurve.RowHeadersWidth = 15;
            this.gridIDFCurve.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            this.gridIDFCurve.RowTemplate.Height = 18;
            this.gridIDFCurve.Size = new System.Drawing.Size(247, 341);
            this.gridIDFCurve.TabIndex = 0;
            this.gridIDFCurve.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.gridIDFCurve_CellBeginEdit);
            this.gridIDFCurve.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.gridIDFCurve_CellEndEdit);
            this.gridIDFCurve.KeyUp += new System.Windows.Forms.KeyEventHandler(this.gridIDFCurve_KeyUp);
            //duration
            this.duration.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
            this.duration.HeaderText = "Doba trvání [min]";
            this.duration.Name = "duration";
            this.duration.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            //intensity
            this.intensity.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
            this.intensity.HeaderText = "Intenzita [l/s/ha]";
            this.intensity.Name = "intensity";
            this.intensity.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            //tpChar
            this.tpChar.Controls.Add(this.zgIDFCurve);
            this.tpChar.Location = new System.Drawing.Point(4, 22);
            this.tpChar.Name = "tpChar";
            this.tpChar.Padding = new System.Windows.Forms.Padding(3);
            this.tpChar.Size = new System.Drawing.Size(514, 347);
            this.tpChar.TabIndex = 2;
            this.tpChar.Text = "Průběh křivky";
            this.tpChar.UseVisualStyleBackColor = true;
            //zgIDFCurve
            this.zgIDFCurve.Dock = System.Windows.Forms.DockStyle.Fill;
            this.zgIDFCurve.Location = new System.Drawing.Point(3, 3);
            this.zgIDFCurve.Name = "zgIDFCurve";
            this.zgIDFCurve.ScrollGrace = 0;
            this.zgIDFCurve.ScrollMaxX = 0;
            this.zgIDFCurve.ScrollMaxY = 0;
            this.zgIDFCurve.ScrollMaxY2 = 0;
            this.zgIDFCurve.ScrollMinX = 0;
            this.zgIDFCurve.ScrollMinY = 0;
            this.zgIDFCurve.ScrollMinY2 = 0;
            this.zgIDFCurve.Size = new System.Drawing.Size(508, 341);
            this.zgIDFCurve.TabIndex = 0;
            this.zgIDFCurve.UseExtendedPrintDialog = true;
            //sellaTiaObvebexBlockRainDatabase
            this.AutoScaleDimensions = new System.Drawing.SizeF(6.0f, 13.0f);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(541, 434);
            this.Controls.Add(this.tcTab);
            this.Controls.Add(this.ToolStrip2);
            this.Controls.Add(this.TableLayoutPanel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "sellaTiaObvebexBlockRainDatabase";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Databáze blokových dešťů";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.sellaTiaObvebexBlockRainDatabase_FormClosing);
            this.Load += new System.EventHandler(this.sellaTiaObvebexBlockRainDatabase_Load);
            this.Resize += new System.EventHandler(this.sellaTiaObvebexBlockRainDatabase_Resize);
            this.ToolStrip2.ResumeLayout(false);
            this.ToolStrip2.PerformLayout();
            this.TableLayoutPanel1.ResumeLayout(false);
            this.tcTab.ResumeLayout(false);
            this.tpView.ResumeLayout(false);
            this.SplitContainer1.Panel1.ResumeLayout(false);
            this.SplitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)this.SplitContainer1).EndInit();
            this.SplitContainer1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)this.gridIDFCurve).EndInit();
            this.tpChar.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
