/*
 * Edits the trench profiles stored in the trench_patterns table through a dialog: a grid lists the
 * enabled profiles by name, and the editor above it shows the parameters of the current one. The
 * current profile is tracked by its OBJECTID text in _mObjectID, which GetTrenchData sets whenever
 * it loads a grid row, and Apply, Delete and section selection all act on that id. Parameters are
 * read and written through unEdCalcTrench, while new and removed rows go through the table's
 * RowAdd and RowRemove. Line layers refer to a profile by name in c_trench, so a rename rewrites
 * those references and a delete clears them. FillGridByTableData rebuilds the grid on load, after
 * a create and after a delete, and then makes the first row current.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

namespace sellaTia.Common
{
    /// <summary>
    /// Only Apply writes the editor values. Loading another row overwrites the controls without
    /// saving or asking, so unapplied edits are lost.
    /// </summary>
    public class unEdTrench : Form
    {
        /// <summary>
        /// Holds the OBJECTID of the current profile as text, copied from the hidden grid column.
        /// It is null until the first row is loaded, and the Apply, Delete and select-sections
        /// handlers return early while it is null or empty.
        /// </summary>
        private string _mObjectID;

        private System.ComponentModel.IContainer components;
        internal SplitContainer scMain;
        internal TextBox txtName;
        internal Label lblName;
        internal Label lblTrenchAngleLeft;
        internal TextBox txtTrenchAngleLeft;
        /// <summary>
        /// The grid is unbound. Each FillGridByTableData call removes all of its columns and rows
        /// and creates two new columns named OBJECTID and name.
        /// </summary>
        internal DataGridView DataGrid;
        private GroupBox gbTrenchGeometry;
        internal TextBox txtTrenchAngleRight;
        internal Label lblTrenchAngleRight;
        private CheckBox chbSupport;
        internal Label lblDataset;
        internal TextBox txtCoverDepth;
        internal Label lblCoverDepth;
        private GroupBox gbSideFill;
        /// <summary>
        /// The three radio buttons share gbSideFill, so checking one unchecks the others. The
        /// handlers and GetTrenchData enable at most one of the two value boxes.
        /// </summary>
        private RadioButton rbNoHaunch;
        private RadioButton rbHaunchAngle;
        internal TextBox txtHaunchCoef;
        private RadioButton rbHaunchCoef;
        internal TextBox txtHaunchAngle;
        private GroupBox gbBedding;
        private CheckBox chbBeddingCoef;
        internal TextBox txtBeddingCoef;
        private CheckBox chbBaseFret;
        private CheckBox chbDrainage;
        internal Button btnDataset;
        /// <summary>
        /// The box is read-only from the designer, so the dataset can be changed only through
        /// btnDataset.
        /// </summary>
        internal TextBox txtDataset;
        internal TableLayoutPanel TableLayoutPanel1;
        internal Button cmdApply;
        internal Button cmdCancel;
        /// <summary>
        /// These designer columns are removed by the first FillGridByTableData, which sets
        /// ColumnCount to 0 and then creates its own columns under the same names.
        /// </summary>
        private DataGridViewTextBoxColumn OBJECTID;
        private DataGridViewTextBoxColumn name;
        internal ToolStrip ToolStrip2;
        internal ToolStripButton toolNew;
        internal ToolStripButton toolDelete;
        internal ToolStripSeparator ToolStripSeparator1;
        internal ToolStripButton toolOut;
        private ToolStripSeparator toolStripSeparator2;
        private ToolStripButton toolDatasetEdit;

        /// <summary>
        /// Only builds the controls. The profile list is read in the Load handler, so the data
        /// reflects the moment the dialog is shown, not the moment it is created.
        /// </summary>
        public unEdTrench()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Translates the control texts before filling the grid, and the fill loads the first
        /// profile into the editor. Exceptions go to GlobalWriteError instead of propagating, so
        /// the dialog can still open with an empty grid.
        /// </summary>
        private void unEdTrench_Load(object sender, EventArgs e)
        {
            try
            {
                // UpdateLanguageOfForm takes its argument by ref, and this cannot be passed by
                // ref, so the form goes through a local variable.
                Form form = this;
                unEdCommonMain.UpdateLanguageOfForm(ref form);
                FillGridByTableData(false);
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdTrench:unEdTrench_Load", exception, "");
            }
        }

        private void cmdApply_Click(object sender, EventArgs e)
        {
            // Apply does nothing until a profile row has been loaded into _mObjectID.
            if (_mObjectID != null && _mObjectID.Length > 0)
                SetTrenchData();
        }

        private void cmdCancel_Click(object sender, EventArgs e)
        {
            // Setting DialogResult ends a modal dialog only. The explicit Close also ends the form
            // when it was opened with Show.
            DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// A click on any cell of a row loads that profile. Moving the current row with the
        /// keyboard does not load it, because only mouse clicks are handled.
        /// </summary>
        private void DataGrid_CellMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            GetTrenchData(e.RowIndex);
        }

        private void DataGrid_KeyUp(object sender, KeyEventArgs e)
        {
            // The test runs on KeyUp while Control is still reported as held, so releasing Ctrl
            // before C does not copy.
            if (e.KeyCode == Keys.C && e.Control)
                unEdCommonMain.DataGridViewCopyData(DataGrid);
        }

        private void chbSupport_CheckedChanged(object sender, EventArgs e)
        {
            // Shoring and wall angles exclude each other, so the angle boxes are editable only
            // when shoring is off.
            txtTrenchAngleLeft.Enabled = !chbSupport.Checked;
            txtTrenchAngleRight.Enabled = !chbSupport.Checked;
        }

        /// <summary>
        /// The designer attaches this handler to chbBeddingCoef. Unchecking only disables the box
        /// and keeps its text, but SetTrenchData then saves 0 whatever the box contains.
        /// </summary>
        private void chbSubBaseCoef_CheckedChanged(object sender, EventArgs e)
        {
            txtBeddingCoef.Enabled = chbBeddingCoef.Checked;
        }

        /// <summary>
        /// Each radio handler acts only when its own button becomes checked. The handler of the
        /// button being unchecked sees Checked false and does nothing, so a switch sets the enable
        /// flags once.
        /// </summary>
        private void rbNoHaunch_CheckedChanged(object sender, EventArgs e)
        {
            if (rbNoHaunch.Checked)
            {
                txtHaunchCoef.Enabled = false;
                txtHaunchAngle.Enabled = false;
            }
        }

        private void rbHaunchCoef_CheckedChanged(object sender, EventArgs e)
        {
            if (rbHaunchCoef.Checked)
            {
                txtHaunchCoef.Enabled = true;
                txtHaunchAngle.Enabled = false;
            }
        }

        private void rbHaunchAngle_CheckedChanged(object sender, EventArgs e)
        {
            if (rbHaunchAngle.Checked)
            {
                txtHaunchCoef.Enabled = false;
                txtHaunchAngle.Enabled = true;
            }
        }

        /// <summary>
        /// When the dataset list is null or empty, no picker is shown and the current value stays.
        /// The chosen name is only shown in the read-only box, and it reaches storage when Apply
        /// runs SetTrenchData.
        /// </summary>
        private void btnDataset_Click(object sender, EventArgs e)
        {
            try
            {
                List<string> datasetList = unEdCalcTrench.GetTrenchPatternsData_DatasetList();

                if (datasetList != null && datasetList.Count > 0)
                {
                    // A new picker is built on each click and disposed below, because a form shown
                    // with ShowDialog is not disposed when it closes.
                    sellaTiaList listForm = new sellaTiaList();
                    // The title is looked up by key, so it follows the active language.
                    listForm.Text = unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.trench_patterns_data");
                    listForm.ListData_ListOfString(datasetList);

                    // The current dataset is preselected in the list, so confirming without a
                    // change keeps it.
                    if (txtDataset.Text.Length > 0)
                        listForm.SetSelectedByListedText(txtDataset.Text);

                    // Passing this as owner keeps the picker above this form and blocks this form
                    // until the picker closes.
                    listForm.ShowDialog(this);

                    if (listForm.DialogResult == DialogResult.OK)
                    {
                        // Confirming with no item selected clears the dataset.
                        if (listForm.SelectedIndex > -1)
                            txtDataset.Text = listForm.lstList.Items[listForm.SelectedIndex].ToString();
                        else
                            txtDataset.Text = string.Empty;
                    }

                    listForm.Close();
                    listForm.Dispose();
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdTrench:btnDataset_Click", exception, "");
            }
        }

        /// <summary>
        /// Asks for confirmation and a name, then adds a row that is given only OBJECTID and name,
        /// refreshes the grid and makes the new row current. If the stored row does not have
        /// ENABLED set to True, the refill does not list it. GetGridRowIndex then returns -1, and
        /// the first listed row stays current.
        /// </summary>
        private void toolNew_Click(object sender, EventArgs e)
        {
            // The question is formatted with the button's caption, so it names the action being
            // confirmed.
            if (MessageBox.Show(
                    string.Format(unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_run_function"), toolNew.Text),
                    unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_attention"),
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.Question) != DialogResult.Yes)
                return;

            // The variable starts as an empty string because ShowInputDialog takes it by ref, and
            // if the dialog leaves it empty the creation stops below.
            string strName = "";
            unEdCommonMain.ShowInputDialog(
                unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_enter_trench_name"),
                unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_new_trench"),
                ref strName);
            // The trimmed name is used, so input made only of spaces cancels creation.
            strName = strName.Trim();

            if (strName.Length == 0)
                return;

            sellaTia.TypeLib.IFeatureTable trenchPatterns = unEdCommonMain.unEdService.get_Table("trench_patterns");

            // Single quotes are doubled so a profile name containing an apostrophe cannot end the
            // DataTable filter literal early.
            DataRow[] rows = trenchPatterns.DataTable.Select(string.Format("name='{0}'", EscapeFilterValue(strName)));

            if (rows != null && rows.Length != 0)
            {
                // The suffix is the current date and time joined without separators or zero
                // padding, so the renamed profile does not collide with the existing name.
                string strNewName = strName + string.Format(
                    "_{0}{1}{2}{3}{4}{5}",
                    DateTime.Now.Year,
                    DateTime.Now.Month,
                    DateTime.Now.Day,
                    DateTime.Now.Hour,
                    DateTime.Now.Minute,
                    DateTime.Now.Second);

                MessageBox.Show(
                    string.Format(unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_trench_exists_will_be_changed"), strName, "\\n", strNewName),
                    unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_attention"),
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Exclamation);

                // From here on the suffixed name is used, both for the new row and for finding
                // that row again after the grid refresh.
                strName = strNewName;
            }

            // Maps column names to the values that RowAdd stores.
            Dictionary<string, object> values = new Dictionary<string, object>();
            // Max over an empty table returns DBNull, which is mapped to 0 below, so the first
            // profile gets OBJECTID 1.
            object maxObjectID = trenchPatterns.DataTable.Compute("Max(OBJECTID)", "");

            // The new id is built in the column's own type. When the column is neither long nor
            // int, no OBJECTID is added to the values.
            if (trenchPatterns.DataTable.Columns["OBJECTID"].DataType == typeof(long))
            {
                // For example, with stored ids 1, 4 and 7, Max returns 7 and the new row gets 8.
                // Gaps left by deleted rows are not reused.
                long longMaxObjectID = maxObjectID == DBNull.Value ? 0L : Convert.ToInt64(maxObjectID);
                values.Add("OBJECTID", longMaxObjectID + 1L);
            }
            else if (trenchPatterns.DataTable.Columns["OBJECTID"].DataType == typeof(int))
            {
                int intMaxObjectID = maxObjectID == DBNull.Value ? 0 : Convert.ToInt32(maxObjectID);
                values.Add("OBJECTID", intMaxObjectID + 1);
            }

            values.Add("name", strName);
            // The row is inserted through the feature table and not through DataTable.Rows.Add. If
            // the Select below cannot find it again, no row is made current.
            trenchPatterns.RowAdd(values);

            // The grid is rebuilt first, because GetGridRowIndex below searches the grid rows, not
            // the table.
            FillGridByTableData(false);

            // The row is looked up again by name to read the OBJECTID that was actually stored,
            // then that row is made current.
            rows = trenchPatterns.DataTable.Select(string.Format("name='{0}'", EscapeFilterValue(strName)));

            // When several rows share the name, the first match is used. Its OBJECTID is compared
            // as text against the grid cells, which hold the same stored values.
            if (rows != null && rows.Length != 0)
                GetTrenchData(GetGridRowIndex(rows[0]["OBJECTID"].ToString()));
        }

        /// <summary>
        /// The confirmation is asked before the id check, so the question appears even when no
        /// profile is current, and answering Yes then does nothing.
        /// </summary>
        private void toolDelete_Click(object sender, EventArgs e)
        {
            if (MessageBox.Show(
                    string.Format(unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_run_function"), toolDelete.Text),
                    unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_attention"),
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.Question) != DialogResult.Yes)
                return;

            if (_mObjectID == null || _mObjectID.Length == 0)
                return;

            sellaTia.TypeLib.IFeatureTable trenchPatterns = unEdCommonMain.unEdService.get_Table("trench_patterns");

            // OBJECTID is inserted unquoted, so the filter treats it as a number.
            DataRow[] rows = trenchPatterns.DataTable.Select(string.Format("OBJECTID={0}", _mObjectID));

            // An id whose row no longer exists ends the delete silently.
            if (rows == null || rows.Length == 0)
                return;

            // The name is read and trimmed before RowRemove, because after the row is gone it is
            // needed to find the c_trench references.
            string strName = string.Empty;

            // A DBNull name is treated as empty, so no line-table references are touched.
            if (rows[0]["name"].GetType() != typeof(DBNull))
                strName = rows[0]["name"].ToString();

            strName = strName.Trim();

            // RowRemove takes a position in DataTable.Rows, so the matching row is first converted
            // to its index.
            int rowIndex = trenchPatterns.DataTable.Rows.IndexOf(rows[0]);
            trenchPatterns.RowRemove(rowIndex);

            // Line sections that pointed at the deleted profile by name have their c_trench reset
            // to DBNull. An empty name is skipped, because it would match sections with an empty
            // c_trench.
            if (strName.Length > 0)
                ClearTrenchAttributeInLineTables(strName);

            // The refill makes the first remaining row current, which replaces the deleted id in
            // _mObjectID.
            FillGridByTableData(false);
        }

        /// <summary>
        /// Selects on the map the enabled line sections whose c_trench equals the current profile's
        /// name. The profile table is only read.
        /// </summary>
        private void toolOut_Click(object sender, EventArgs e)
        {
            if (MessageBox.Show(
                    string.Format(unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_run_function"), toolOut.Text),
                    unEdCommonMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Common.prompt_attention"),
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.Question) != DialogResult.Yes)
                return;

            if (_mObjectID == null || _mObjectID.Length == 0)
                return;

            DataRow[] rows = unEdCommonMain.unEdService.get_Table("trench_patterns").DataTable.Select(string.Format("OBJECTID={0}", _mObjectID));

            if (rows == null || rows.Length == 0)
                return;

            string strName = string.Empty;

            // DataRow stores a missing value as DBNull, never as a C# null, so testing the value's
            // type detects an empty name.
            if (rows[0]["name"].GetType() != typeof(DBNull))
                strName = rows[0]["name"].ToString();

            strName = strName.Trim();

            // Sections are matched by profile name, not by OBJECTID, so nothing is selected when
            // the name is empty.
            if (strName.Length > 0)
                SelectFeaturesByTrenchAttributeInLineTables(strName);
        }

        /// <summary>
        /// Opens the dataset editor modally and disposes it afterwards. The profile grid is not
        /// refilled, but btnDataset fetches the dataset list again on every click.
        /// </summary>
        private void toolDatasetEdit_Click(object sender, EventArgs e)
        {
            unEdTrenchData trenchDataForm = new unEdTrenchData();
            trenchDataForm.ShowDialog(this);
            trenchDataForm.Close();
            trenchDataForm.Dispose();
        }

        /// <summary>
        /// Builds the grid from the enabled rows of trench_patterns, in the order Select returns
        /// them. The parameter defaults to false and each call in this form passes false, so only
        /// ENABLED is filtered on.
        /// </summary>
        private void FillGridByTableData(bool boolSelectedRecords = false)
        {
            try
            {
                sellaTia.TypeLib.IFeatureTable trenchPatterns = unEdCommonMain.unEdService.get_Table("trench_patterns");

                // The grid is unbound and emptied before each refill, so rows from an earlier fill
                // do not remain when the filter returns fewer or no rows.
                DataGrid.DataSource = null;
                DataGrid.ColumnCount = 0;
                DataGrid.RowCount = 0;

                // When the table has no columns or the filter matches nothing, the grid stays
                // empty. The editor controls and _mObjectID then keep what the previous load put
                // there.
                if (trenchPatterns.DataTable.Columns.Count > 0)
                {
                    string strFilter;

                    // Only rows with ENABLED=True are listed. The SELECTED flag is applied only
                    // when the caller asks for selected records.
                    if (boolSelectedRecords)
                        strFilter = "SELECTED=True and ENABLED=True";
                    else
                        strFilter = "ENABLED=True";

                    // The filter refers to the ENABLED and SELECTED columns by name. If a column
                    // is missing, Select throws, the catch below reports it and the grid stays
                    // empty.
                    DataRow[] rows = trenchPatterns.DataTable.Select(strFilter);

                    if (rows != null && rows.Length != 0)
                    {
                        // Setting ColumnCount creates generic text-box columns. They are named
                        // next so that cell access by OBJECTID and name works.
                        DataGrid.ColumnCount = 2;
                        DataGrid.RowCount = rows.Length;

                        DataGrid.Columns[0].Name = "OBJECTID";
                        // Header captions come from the DataTable columns, not from the designer.
                        DataGrid.Columns[0].HeaderText = trenchPatterns.DataTable.Columns["OBJECTID"].Caption;
                        DataGrid.Columns[0].SortMode = DataGridViewColumnSortMode.NotSortable;
                        DataGrid.Columns[0].Visible = false;

                        DataGrid.Columns[1].Name = "name";
                        DataGrid.Columns[1].HeaderText = trenchPatterns.DataTable.Columns["name"].Caption;
                        DataGrid.Columns[1].SortMode = DataGridViewColumnSortMode.NotSortable;
                        DataGrid.Columns[1].Visible = true;
                        DataGrid.Columns[1].Width = 300;

                        int count = DataGrid.RowCount;

                        for (int i = 0; i < count; i++)
                        {
                            // Grid row i mirrors rows[i]. The hidden OBJECTID column is the key
                            // that GetGridRowIndex and GetTrenchData use to map back to the table.
                            DataGrid["OBJECTID", i].Value = rows[i]["OBJECTID"];
                            DataGrid["name", i].Value = rows[i]["name"];
                        }
                    }
                }

                // After every refill the first row becomes current, so _mObjectID always points at
                // a listed profile when the grid is not empty.
                if (DataGrid.RowCount > 0)
                    GetTrenchData(0);
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdTrench:FillGridByTableData", exception, "");
            }
        }

        /// <summary>
        /// Loads the profile of grid row row_index into the editor controls and stores its id in
        /// _mObjectID. A negative index, for example -1 from GetGridRowIndex or a header click,
        /// does nothing.
        /// </summary>
        private void GetTrenchData(int row_index)
        {
            try
            {
                // After a refill that found no rows the grid has no columns, and this check stops
                // any lookup on that empty grid.
                if (!DataGrid.Columns.Contains("OBJECTID") || row_index <= -1)
                    return;

                // The id is stored before the values are loaded, so Apply and Delete act on this
                // row even when the load below fails.
                _mObjectID = DataGrid.Rows[row_index].Cells["OBJECTID"].Value.ToString();

                int intObjectID = 0;
                int intHaunch_Angle = 0;
                // These defaults are shown when the id is not an integer: vertical walls at 90°,
                // shoring on, and zero coefficients.
                int intTrenchAngleLeft = 90;
                int intTrenchAngleRight = 90;
                string strName = string.Empty;
                string strDataset = string.Empty;
                float singleBedding_Coef = 0f;
                float singleHaunch_Coef = 0f;
                float singleCoverDepth = 0f;
                bool boolSupport = true;
                bool boolBaseFret = false;
                bool boolDraining = false;

                // int.TryParse accepts only values in the int range, so an id such as 3000000000
                // from a long column takes the default path.
                if (int.TryParse(_mObjectID, out intObjectID))
                {
                    // Values come back through the ref arguments, which enter holding the defaults
                    // above.
                    unEdCalcTrench.GetTrenchPatternParameters(
                        intObjectID,
                        ref strName,
                        ref strDataset,
                        ref singleBedding_Coef,
                        ref intHaunch_Angle,
                        ref singleHaunch_Coef,
                        ref singleCoverDepth,
                        ref boolSupport,
                        ref intTrenchAngleLeft,
                        ref intTrenchAngleRight,
                        ref boolBaseFret,
                        ref boolDraining);
                }

                txtName.Text = strName;
                txtDataset.Text = strDataset;

                // A bedding coefficient of 0 is the stored form of "not applied". SetTrenchData
                // writes 0 when the box is unchecked.
                if (singleBedding_Coef == 0f)
                    chbBeddingCoef.Checked = false;
                else
                    chbBeddingCoef.Checked = true;

                txtBeddingCoef.Enabled = chbBeddingCoef.Checked;
                // The coefficient text is set even when the box is unchecked, so after loading a
                // profile without bedding the disabled box shows 0.
                txtBeddingCoef.Text = singleBedding_Coef.ToString();

                // The side-fill mode is derived from which value is non-zero: a coefficient, for
                // example 0.5 with angle 0, selects the coefficient option, and an angle, for
                // example 120 with coefficient 0, selects the angle option.
                if (singleHaunch_Coef == 0f && intHaunch_Angle == 0)
                {
                    // Checking a radio button here also fires its handler, which sets the same
                    // flags. The explicit assignments cover a button that was already checked,
                    // because then no CheckedChanged event is raised.
                    rbNoHaunch.Checked = true;
                    txtHaunchCoef.Enabled = false;
                    txtHaunchAngle.Enabled = false;
                }
                else if (singleHaunch_Coef != 0f && intHaunch_Angle == 0)
                {
                    rbHaunchCoef.Checked = true;
                    txtHaunchCoef.Enabled = true;
                    txtHaunchAngle.Enabled = false;
                }
                else if (singleHaunch_Coef == 0f && intHaunch_Angle != 0)
                {
                    rbHaunchAngle.Checked = true;
                    txtHaunchCoef.Enabled = false;
                    txtHaunchAngle.Enabled = true;
                }

                // ToString uses the current culture, so 0.5 can appear as 0,5. SetTrenchData reads
                // the text back through StringToNumber.
                txtHaunchCoef.Text = singleHaunch_Coef.ToString();
                txtHaunchAngle.Text = intHaunch_Angle.ToString();
                txtCoverDepth.Text = singleCoverDepth.ToString();

                // CheckedChanged fires only when the value actually changes, so the enable flags
                // are also set explicitly.
                chbSupport.Checked = boolSupport;
                // With shoring on, the wall angles are not editable, matching SetTrenchData, which
                // then saves 90 for both.
                txtTrenchAngleLeft.Enabled = !boolSupport;
                txtTrenchAngleRight.Enabled = !boolSupport;
                txtTrenchAngleLeft.Text = intTrenchAngleLeft.ToString();
                txtTrenchAngleRight.Text = intTrenchAngleRight.ToString();

                chbDrainage.Checked = boolDraining;
                chbBaseFret.Checked = boolBaseFret;

                // The current row is highlighted and scrolled into view, because selection can
                // also come from code after New, Apply or a refill.
                DataGrid.Rows[row_index].Cells[0].Selected = true;

                // Displayed is false for a row outside the visible area. Setting
                // FirstDisplayedScrollingRowIndex scrolls that row to the top.
                if (!DataGrid.Rows[row_index].Displayed)
                    DataGrid.FirstDisplayedScrollingRowIndex = row_index;
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdTrench:GetTrenchData", exception, "");
            }
        }

        /// <summary>
        /// Writes the editor values to the profile identified by _mObjectID. When the name has
        /// changed, the sections that reference the old name are updated.
        /// </summary>
        private void SetTrenchData()
        {
            try
            {
                // The name is taken as typed, without the trimming that toolNew applies.
                string strName = txtName.Text;
                string strDataset = txtDataset.Text;

                // Options that are switched off are saved as 0, which is how GetTrenchData
                // recognises them when loading.
                float singleBedding_Coef = 0.0f;

                // StringToNumber converts the box text and Convert.ToSingle narrows it to float.
                // If either throws, the catch below reports it and SetTrenchPatternParameters is
                // not reached.
                if (chbBeddingCoef.Checked)
                    singleBedding_Coef =
                        Convert.ToSingle(unEdCommonMain.StringToNumber(txtBeddingCoef.Text));

                float singleHaunch_Coef = 0.0f;
                int intHaunch_Angle = 0;

                // Only the value of the selected side-fill option is saved, and the other one
                // stays 0. With "no haunch" selected, both stay 0.
                if (rbHaunchCoef.Checked)
                    singleHaunch_Coef =
                        Convert.ToSingle(unEdCommonMain.StringToNumber(txtHaunchCoef.Text));
                else if (rbHaunchAngle.Checked)
                    intHaunch_Angle =
                        Convert.ToInt32(unEdCommonMain.StringToNumber(txtHaunchAngle.Text));

                // txtCoverDepth starts disabled in the designer and nothing in this form enables
                // it, so the value saved is the text last loaded by GetTrenchData.
                float singleCoverDepth =
                    Convert.ToSingle(unEdCommonMain.StringToNumber(txtCoverDepth.Text));

                bool boolSupport = chbSupport.Checked;

                int intTrenchAngleLeft = 90;
                int intTrenchAngleRight = 90;

                // With shoring on, the wall angles are always saved as 90, whatever the text boxes
                // contain.
                if (!boolSupport)
                {
                    intTrenchAngleLeft =
                        Convert.ToInt32(unEdCommonMain.StringToNumber(txtTrenchAngleLeft.Text));

                    intTrenchAngleRight =
                        Convert.ToInt32(unEdCommonMain.StringToNumber(txtTrenchAngleRight.Text));
                }

                bool boolDraining = chbDrainage.Checked;
                bool boolBaseFret = chbBaseFret.Checked;

                // The same int parse as in GetTrenchData guards the write. An id that does not
                // parse saves nothing and shows no message.
                int intObjectID = 0;

                if (int.TryParse(_mObjectID, out intObjectID))
                {
                    // SetTrenchPatternParameters fills this with the name held before the update,
                    // so the rename can be detected.
                    string strOldName = string.Empty;

                    // All editor values are passed in one call, keyed by intObjectID.
                    unEdCalcTrench.SetTrenchPatternParameters(
                        intObjectID,
                        strName,
                        strDataset,
                        singleBedding_Coef,
                        intHaunch_Angle,
                        singleHaunch_Coef,
                        singleCoverDepth,
                        boolSupport,
                        intTrenchAngleLeft,
                        intTrenchAngleRight,
                        boolBaseFret,
                        boolDraining,
                        ref strOldName);

                    // The editor is reloaded from the stored data so that it shows the values as
                    // they were actually saved.
                    GetTrenchData(GetGridRowIndex(_mObjectID));

                    // This is an ordinal, case-sensitive comparison, so a change of case alone
                    // also renames the references in the line tables.
                    if (!string.Equals(strOldName, strName))
                    {
                        // The references are renamed only after SetTrenchPatternParameters has
                        // returned without throwing, so a failed save leaves the line layers
                        // untouched.
                        ChangeTrenchAttributesInLineTables(
                            strOldName,
                            strName);
                    }
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError(
                    "unEdTrench:SetTrenchData",
                    exception,
                    "");
            }
        }

        /// <summary>
        /// Returns the grid row whose hidden OBJECTID matches as text, or -1 when there is no such
        /// row or column.
        /// </summary>
        private int GetGridRowIndex(string strObjectID)
        {
            try
            {
                if (DataGrid.Columns.Contains("OBJECTID"))
                {
                    int columnIndex = DataGrid.Columns["OBJECTID"].Index;

                    if (DataGrid.Rows.Count > 0)
                    {
                        int count = DataGrid.Rows.Count;

                        for (int i = 0; i < count; i++)
                        {
                            // The comparison is ordinal text equality, so "7" matches a cell
                            // holding 7 but not one holding "07".
                            if (string.Equals(DataGrid.Rows[i].Cells[columnIndex].Value.ToString(), strObjectID))
                                return i;
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                unEdCommonMain.GlobalWriteError("unEdTrench:GetGridRowIndex", exception, "");
            }

            return -1;
        }

        /// <summary>
        /// Prepares a value for use inside a quoted DataTable filter literal. For example, O'Brien
        /// becomes O''Brien. Null is returned unchanged.
        /// </summary>
        private static string EscapeFilterValue(string value)
        {
            if (value == null)
                return null;

            return value.Replace("'", "''");
        }

        /// <summary>
        /// Called after a profile row has been removed. It walks the same layer list, with the same
        /// guards, as the rename and selection helpers.
        /// </summary>
        private void ClearTrenchAttributeInLineTables(string strName)
        {
            // Line layers whose sections reference a trench profile by name through c_trench. A
            // layer that is missing, has no data or has no such column is skipped.
            string[] strLogicalLayersOfTable =
                new string[] { "k_usek", "v_potrubi" };

            for (int i = 0; i < strLogicalLayersOfTable.Length; i++)
            {
                string logicalLayerName =
                    strLogicalLayersOfTable[i];

                sellaTia.TypeLib.IFeatureTable lineTable =
                    unEdCommonMain.unEdService.get_Table(
                        logicalLayerName);

                if (lineTable == null)
                    continue;

                if (lineTable.DataTable == null)
                    continue;

                if (!lineTable.DataTable.Columns.Contains(
                    "c_trench"))
                    continue;

                // Select compares strings according to DataTable.CaseSensitive, which is false by
                // default. In that case a reference spelled TRENCH1 also matches the name Trench1.
                DataRow[] rows =
                    lineTable.DataTable.Select(
                        string.Format(
                            "c_trench='{0}'",
                            EscapeFilterValue(strName)));

                if (rows == null || rows.Length == 0)
                    continue;

                // c_trench is set to DBNull on each matching row directly in the DataTable,
                // without going through RowRemove or RowAdd.
                for (int j = 0; j < rows.Length; j++)
                    rows[j]["c_trench"] = DBNull.Value;
            }
        }

        /// <summary>
        /// Works through each line layer on its own: a layer that is missing, has no data or has no
        /// c_trench column is skipped, and the remaining layers are still processed.
        /// </summary>
        private void SelectFeaturesByTrenchAttributeInLineTables(string strName)
        {
            string[] strLogicalLayersOfTable =
                new string[] { "k_usek", "v_potrubi" };

            for (int i = 0; i < strLogicalLayersOfTable.Length; i++)
            {
                string logicalLayerName =
                    strLogicalLayersOfTable[i];

                sellaTia.TypeLib.IFeatureTable lineTable =
                    unEdCommonMain.unEdService.get_Table(
                        logicalLayerName);

                if (lineTable == null)
                    continue;

                if (lineTable.DataTable == null)
                    continue;

                if (!lineTable.DataTable.Columns.Contains(
                    "c_trench"))
                    continue;

                // Only enabled features are selected, so disabled sections that use the profile
                // are left unselected.
                List<sellaTia.TypeLib.IFeature> features =
                    lineTable.SelectFeatures(
                        string.Format(
                            "ENABLED=True and c_trench='{0}'",
                            EscapeFilterValue(strName)));

                if (features == null || features.Count == 0)
                    continue;

                // The existing selection of a layer is cleared only when that layer has matches,
                // so a layer without matches keeps its current selection.
                unEdCommonMain.unEdService.ClearSelection(
                    logicalLayerName);

                int count = features.Count;

                for (int j = 0; j < count; j++)
                    features[j].Selected = true;

                // The view is redrawn once per layer that has matches, after its selection flags
                // are set.
                unEdCommonMain.unEdService.Redraw();
            }
        }

        /// <summary>
        /// Replaces every c_trench reference to strOldName with strNewName in the line layers,
        /// keeping sections linked to the renamed profile.
        /// </summary>
        private void ChangeTrenchAttributesInLineTables(
            string strOldName,
            string strNewName)
        {
            string[] strLogicalLayersOfTable =
                new string[] { "k_usek", "v_potrubi" };

            for (int i = 0; i < strLogicalLayersOfTable.Length; i++)
            {
                string logicalLayerName =
                    strLogicalLayersOfTable[i];

                sellaTia.TypeLib.IFeatureTable lineTable =
                    unEdCommonMain.unEdService.get_Table(
                        logicalLayerName);

                if (lineTable == null)
                    continue;

                if (lineTable.DataTable == null)
                    continue;

                if (!lineTable.DataTable.Columns.Contains(
                    "c_trench"))
                    continue;

                // With a case-insensitive table, renaming Trench1 to TRENCH1 still finds the old
                // references here and rewrites them in the new case.
                DataRow[] rows =
                    lineTable.DataTable.Select(
                        string.Format(
                            "c_trench='{0}'",
                            EscapeFilterValue(strOldName)));

                if (rows == null || rows.Length == 0)
                    continue;

                // The new name is stored without escaping, because doubling quotes is needed only
                // inside filter literals, not in stored values.
                for (int j = 0; j < rows.Length; j++)
                    rows[j]["c_trench"] = strNewName;
            }
        }

        /// <summary>
        /// Disposes the designer components when disposing is true, then lets the Form base class
        /// release its controls and window handle.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();

            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates the controls, sets their layout and attaches the event handlers while layout is
        /// suspended, and resumes layout at the end. The texts set here are defaults, and Load
        /// passes the form through UpdateLanguageOfForm before use.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(unEdTrench));
            this.scMain = new System.Windows.Forms.SplitContainer();
            this.btnDataset = new System.Windows.Forms.Button();
            this.txtDataset = new System.Windows.Forms.TextBox();
            this.lblDataset = new System.Windows.Forms.Label();
            this.txtCoverDepth = new System.Windows.Forms.TextBox();
            this.lblCoverDepth = new System.Windows.Forms.Label();
            this.gbSideFill = new System.Windows.Forms.GroupBox();
            this.rbNoHaunch = new System.Windows.Forms.RadioButton();
            this.rbHaunchAngle = new System.Windows.Forms.RadioButton();
            this.txtHaunchCoef = new System.Windows.Forms.TextBox();
            this.rbHaunchCoef = new System.Windows.Forms.RadioButton();
            this.txtHaunchAngle = new System.Windows.Forms.TextBox();
            this.gbBedding = new System.Windows.Forms.GroupBox();
            this.chbBeddingCoef = new System.Windows.Forms.CheckBox();
            this.txtBeddingCoef = new System.Windows.Forms.TextBox();
            this.gbTrenchGeometry = new System.Windows.Forms.GroupBox();
            this.chbBaseFret = new System.Windows.Forms.CheckBox();
            this.chbDrainage = new System.Windows.Forms.CheckBox();
            this.txtTrenchAngleRight = new System.Windows.Forms.TextBox();
            this.lblTrenchAngleRight = new System.Windows.Forms.Label();
            this.chbSupport = new System.Windows.Forms.CheckBox();
            this.txtTrenchAngleLeft = new System.Windows.Forms.TextBox();
            this.lblTrenchAngleLeft = new System.Windows.Forms.Label();
            this.txtName = new System.Windows.Forms.TextBox();
            this.lblName = new System.Windows.Forms.Label();
            this.DataGrid = new System.Windows.Forms.DataGridView();
            this.OBJECTID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.name = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.cmdApply = new System.Windows.Forms.Button();
            this.cmdCancel = new System.Windows.Forms.Button();
            this.ToolStrip2 = new System.Windows.Forms.ToolStrip();
            this.toolNew = new System.Windows.Forms.ToolStripButton();
            this.toolDelete = new System.Windows.Forms.ToolStripButton();
            this.ToolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.toolOut = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.toolDatasetEdit = new System.Windows.Forms.ToolStripButton();
            ((System.ComponentModel.ISupportInitialize)(this.scMain)).BeginInit();
            this.scMain.Panel1.SuspendLayout();
            this.scMain.Panel2.SuspendLayout();
            this.scMain.SuspendLayout();
            this.gbSideFill.SuspendLayout();
            this.gbBedding.SuspendLayout();
            this.gbTrenchGeometry.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DataGrid)).BeginInit();
            this.TableLayoutPanel1.SuspendLayout();
            this.ToolStrip2.SuspendLayout();
            this.SuspendLayout();
            //
            // scMain
            //
            this.scMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            this.scMain.Location = new System.Drawing.Point(12, 12);
            this.scMain.Name = "scMain";
            this.scMain.Orientation = System.Windows.Forms.Orientation.Horizontal;
            this.scMain.Panel1.Controls.Add(this.btnDataset);
            this.scMain.Panel1.Controls.Add(this.txtDataset);
            this.scMain.Panel1.Controls.Add(this.lblDataset);
            this.scMain.Panel1.Controls.Add(this.txtCoverDepth);
            this.scMain.Panel1.Controls.Add(this.lblCoverDepth);
            this.scMain.Panel1.Controls.Add(this.gbSideFill);
            this.scMain.Panel1.Controls.Add(this.gbBedding);
            this.scMain.Panel1.Controls.Add(this.gbTrenchGeometry);
            this.scMain.Panel1.Controls.Add(this.txtName);
            this.scMain.Panel1.Controls.Add(this.lblName);
            this.scMain.Panel2.Controls.Add(this.DataGrid);
            this.scMain.Size = new System.Drawing.Size(328, 446);
            this.scMain.SplitterDistance = 316;
            this.scMain.TabIndex = 3;
            //
            // btnDataset
            //
            this.btnDataset.FlatAppearance.BorderSize = 0;
            this.btnDataset.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnDataset.Image = ((System.Drawing.Image)(resources.GetObject("btnDataset.Image")));
            this.btnDataset.Location = new System.Drawing.Point(297, 290);
            this.btnDataset.Margin = new System.Windows.Forms.Padding(0);
            this.btnDataset.Name = "btnDataset";
            this.btnDataset.Size = new System.Drawing.Size(20, 20);
            this.btnDataset.TabIndex = 37;
            this.btnDataset.TextAlign = System.Drawing.ContentAlignment.TopLeft;
            this.btnDataset.UseVisualStyleBackColor = true;
            this.btnDataset.Click += new System.EventHandler(this.btnDataset_Click);
            //
            // txtDataset
            //
            this.txtDataset.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtDataset.Location = new System.Drawing.Point(137, 290);
            this.txtDataset.Name = "txtDataset";
            this.txtDataset.ReadOnly = true;
            this.txtDataset.Size = new System.Drawing.Size(157, 20);
            this.txtDataset.TabIndex = 36;
            //
            // lblDataset
            //
            this.lblDataset.AutoSize = true;
            this.lblDataset.Location = new System.Drawing.Point(8, 293);
            this.lblDataset.Name = "lblDataset";
            this.lblDataset.Size = new System.Drawing.Size(103, 13);
            this.lblDataset.TabIndex = 12;
            this.lblDataset.Text = "Sestava dat dle DN:";
            //
            // txtCoverDepth
            //
            this.txtCoverDepth.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtCoverDepth.Enabled = false;
            this.txtCoverDepth.Location = new System.Drawing.Point(285, 264);
            this.txtCoverDepth.Name = "txtCoverDepth";
            this.txtCoverDepth.Size = new System.Drawing.Size(32, 20);
            this.txtCoverDepth.TabIndex = 5;
            this.txtCoverDepth.Text = "0.1";
            //
            // lblCoverDepth
            //
            this.lblCoverDepth.AutoSize = true;
            this.lblCoverDepth.Location = new System.Drawing.Point(8, 266);
            this.lblCoverDepth.Name = "lblCoverDepth";
            this.lblCoverDepth.Size = new System.Drawing.Size(189, 13);
            this.lblCoverDepth.TabIndex = 7;
            this.lblCoverDepth.Text = "Krytí - krycí obsyp (c) - výška krytí [m]:";
            //
            // gbSideFill
            //
            this.gbSideFill.Controls.Add(this.rbNoHaunch);
            this.gbSideFill.Controls.Add(this.rbHaunchAngle);
            this.gbSideFill.Controls.Add(this.txtHaunchCoef);
            this.gbSideFill.Controls.Add(this.rbHaunchCoef);
            this.gbSideFill.Controls.Add(this.txtHaunchAngle);
            this.gbSideFill.Location = new System.Drawing.Point(5, 166);
            this.gbSideFill.Name = "gbSideFill";
            this.gbSideFill.Size = new System.Drawing.Size(318, 92);
            this.gbSideFill.TabIndex = 11;
            this.gbSideFill.TabStop = false;
            this.gbSideFill.Text = "Lože - boční obsyp (b)";
            //
            // rbNoHaunch
            //
            this.rbNoHaunch.AutoSize = true;
            this.rbNoHaunch.Location = new System.Drawing.Point(6, 19);
            this.rbNoHaunch.Name = "rbNoHaunch";
            this.rbNoHaunch.Size = new System.Drawing.Size(89, 17);
            this.rbNoHaunch.TabIndex = 9;
            this.rbNoHaunch.TabStop = true;
            this.rbNoHaunch.Text = "Neaplikuje se";
            this.rbNoHaunch.UseVisualStyleBackColor = true;
            this.rbNoHaunch.CheckedChanged += new System.EventHandler(this.rbNoHaunch_CheckedChanged);
            //
            // rbHaunchAngle
            //
            this.rbHaunchAngle.AutoSize = true;
            this.rbHaunchAngle.Location = new System.Drawing.Point(6, 65);
            this.rbHaunchAngle.Name = "rbHaunchAngle";
            this.rbHaunchAngle.Size = new System.Drawing.Size(208, 17);
            this.rbHaunchAngle.TabIndex = 8;
            this.rbHaunchAngle.TabStop = true;
            this.rbHaunchAngle.Text = "Tloušťka dána úhlem uložení - úhel [°]:";
            this.rbHaunchAngle.UseVisualStyleBackColor = true;
            this.rbHaunchAngle.CheckedChanged += new System.EventHandler(this.rbHaunchAngle_CheckedChanged);
            //
            // txtHaunchCoef
            //
            this.txtHaunchCoef.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtHaunchCoef.Enabled = false;
            this.txtHaunchCoef.Location = new System.Drawing.Point(280, 42);
            this.txtHaunchCoef.Name = "txtHaunchCoef";
            this.txtHaunchCoef.Size = new System.Drawing.Size(32, 20);
            this.txtHaunchCoef.TabIndex = 7;
            this.txtHaunchCoef.Text = "0.1";
            //
            // rbHaunchCoef
            //
            this.rbHaunchCoef.AutoSize = true;
            this.rbHaunchCoef.Location = new System.Drawing.Point(6, 42);
            this.rbHaunchCoef.Name = "rbHaunchCoef";
            this.rbHaunchCoef.Size = new System.Drawing.Size(223, 17);
            this.rbHaunchCoef.TabIndex = 6;
            this.rbHaunchCoef.TabStop = true;
            this.rbHaunchCoef.Text = "Tloušťka dána násobkem OD - koeficient:";
            this.rbHaunchCoef.UseVisualStyleBackColor = true;
            this.rbHaunchCoef.CheckedChanged += new System.EventHandler(this.rbHaunchCoef_CheckedChanged);
            //
            // txtHaunchAngle
            //
            this.txtHaunchAngle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtHaunchAngle.Enabled = false;
            this.txtHaunchAngle.Location = new System.Drawing.Point(280, 65);
            this.txtHaunchAngle.Name = "txtHaunchAngle";
            this.txtHaunchAngle.Size = new System.Drawing.Size(32, 20);
            this.txtHaunchAngle.TabIndex = 5;
            this.txtHaunchAngle.Text = "0.1";
            //
            // gbBedding
            //
            this.gbBedding.Controls.Add(this.chbBeddingCoef);
            this.gbBedding.Controls.Add(this.txtBeddingCoef);
            this.gbBedding.Location = new System.Drawing.Point(5, 117);
            this.gbBedding.Name = "gbBedding";
            this.gbBedding.Size = new System.Drawing.Size(318, 43);
            this.gbBedding.TabIndex = 10;
            this.gbBedding.TabStop = false;
            this.gbBedding.Text = "Podsyp (a)";
            //
            // chbBeddingCoef
            //
            this.chbBeddingCoef.AutoSize = true;
            this.chbBeddingCoef.Location = new System.Drawing.Point(6, 19);
            this.chbBeddingCoef.Name = "chbBeddingCoef";
            this.chbBeddingCoef.Size = new System.Drawing.Size(260, 17);
            this.chbBeddingCoef.TabIndex = 0;
            this.chbBeddingCoef.Text = "Přidaná tloušťka daná násobkem DN - koeficient:";
            this.chbBeddingCoef.UseVisualStyleBackColor = true;
            this.chbBeddingCoef.CheckedChanged += new System.EventHandler(this.chbSubBaseCoef_CheckedChanged);
            //
            // txtBeddingCoef
            //
            this.txtBeddingCoef.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtBeddingCoef.Enabled = false;
            this.txtBeddingCoef.Location = new System.Drawing.Point(280, 16);
            this.txtBeddingCoef.Name = "txtBeddingCoef";
            this.txtBeddingCoef.Size = new System.Drawing.Size(32, 20);
            this.txtBeddingCoef.TabIndex = 5;
            this.txtBeddingCoef.Text = "0.1";
            //
            // gbTrenchGeometry
            //
            this.gbTrenchGeometry.Controls.Add(this.chbBaseFret);
            this.gbTrenchGeometry.Controls.Add(this.chbDrainage);
            this.gbTrenchGeometry.Controls.Add(this.txtTrenchAngleRight);
            this.gbTrenchGeometry.Controls.Add(this.lblTrenchAngleRight);
            this.gbTrenchGeometry.Controls.Add(this.chbSupport);
            this.gbTrenchGeometry.Controls.Add(this.txtTrenchAngleLeft);
            this.gbTrenchGeometry.Controls.Add(this.lblTrenchAngleLeft);
            this.gbTrenchGeometry.Location = new System.Drawing.Point(5, 29);
            this.gbTrenchGeometry.Name = "gbTrenchGeometry";
            this.gbTrenchGeometry.Size = new System.Drawing.Size(318, 86);
            this.gbTrenchGeometry.TabIndex = 8;
            this.gbTrenchGeometry.TabStop = false;
            this.gbTrenchGeometry.Text = "Tvar a vystrojení výkopu";
            //
            // chbBaseFret
            //
            this.chbBaseFret.AutoSize = true;
            this.chbBaseFret.Location = new System.Drawing.Point(6, 65);
            this.chbBaseFret.Name = "chbBaseFret";
            this.chbBaseFret.Size = new System.Drawing.Size(110, 17);
            this.chbBaseFret.TabIndex = 9;
            this.chbBaseFret.Text = "Podkladní pražec";
            this.chbBaseFret.UseVisualStyleBackColor = true;
            //
            // chbDrainage
            //
            this.chbDrainage.AutoSize = true;
            this.chbDrainage.Location = new System.Drawing.Point(6, 42);
            this.chbDrainage.Name = "chbDrainage";
            this.chbDrainage.Size = new System.Drawing.Size(60, 17);
            this.chbDrainage.TabIndex = 8;
            this.chbDrainage.Text = "Drenáž";
            this.chbDrainage.UseVisualStyleBackColor = true;
            //
            // txtTrenchAngleRight
            //
            this.txtTrenchAngleRight.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtTrenchAngleRight.Enabled = false;
            this.txtTrenchAngleRight.Location = new System.Drawing.Point(280, 39);
            this.txtTrenchAngleRight.Name = "txtTrenchAngleRight";
            this.txtTrenchAngleRight.Size = new System.Drawing.Size(32, 20);
            this.txtTrenchAngleRight.TabIndex = 7;
            this.txtTrenchAngleRight.Text = "90";
            //
            // lblTrenchAngleRight
            //
            this.lblTrenchAngleRight.AutoSize = true;
            this.lblTrenchAngleRight.Location = new System.Drawing.Point(153, 43);
            this.lblTrenchAngleRight.Name = "lblTrenchAngleRight";
            this.lblTrenchAngleRight.Size = new System.Drawing.Size(103, 13);
            this.lblTrenchAngleRight.TabIndex = 6;
            this.lblTrenchAngleRight.Text = "Úhel pravé stěny [°]:";
            //
            // chbSupport
            //
            this.chbSupport.AutoSize = true;
            this.chbSupport.Location = new System.Drawing.Point(6, 19);
            this.chbSupport.Name = "chbSupport";
            this.chbSupport.Size = new System.Drawing.Size(60, 17);
            this.chbSupport.TabIndex = 0;
            this.chbSupport.Text = "Pažení";
            this.chbSupport.UseVisualStyleBackColor = true;
            this.chbSupport.CheckedChanged += new System.EventHandler(this.chbSupport_CheckedChanged);
            //
            // txtTrenchAngleLeft
            //
            this.txtTrenchAngleLeft.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtTrenchAngleLeft.Enabled = false;
            this.txtTrenchAngleLeft.Location = new System.Drawing.Point(280, 16);
            this.txtTrenchAngleLeft.Name = "txtTrenchAngleLeft";
            this.txtTrenchAngleLeft.Size = new System.Drawing.Size(32, 20);
            this.txtTrenchAngleLeft.TabIndex = 5;
            this.txtTrenchAngleLeft.Text = "90";
            //
            // lblTrenchAngleLeft
            //
            this.lblTrenchAngleLeft.AutoSize = true;
            this.lblTrenchAngleLeft.Location = new System.Drawing.Point(153, 20);
            this.lblTrenchAngleLeft.Name = "lblTrenchAngleLeft";
            this.lblTrenchAngleLeft.Size = new System.Drawing.Size(96, 13);
            this.lblTrenchAngleLeft.TabIndex = 4;
            this.lblTrenchAngleLeft.Text = "Úhel levé stěny [°]:";
            //
            // txtName
            //
            this.txtName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtName.Location = new System.Drawing.Point(69, 3);
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(254, 20);
            this.txtName.TabIndex = 1;
            //
            // lblName
            //
            this.lblName.AutoSize = true;
            this.lblName.Location = new System.Drawing.Point(2, 5);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(41, 13);
            this.lblName.TabIndex = 0;
            this.lblName.Text = "Název:";
            //
            // DataGrid
            //
            this.DataGrid.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
            this.DataGrid.AllowUserToAddRows = false;
            this.DataGrid.AllowUserToDeleteRows = false;
            this.DataGrid.AllowUserToResizeRows = false;
            this.DataGrid.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            this.DataGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single;
            this.DataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.DataGrid.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
                this.OBJECTID,
                this.name});
            this.DataGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DataGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically;
            this.DataGrid.Location = new System.Drawing.Point(0, 0);
            this.DataGrid.Name = "DataGrid";
            this.DataGrid.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single;
            this.DataGrid.RowHeadersWidth = 20;
            this.DataGrid.RowTemplate.Height = 18;
            this.DataGrid.Size = new System.Drawing.Size(328, 126);
            this.DataGrid.TabIndex = 2;
            this.DataGrid.CellMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.DataGrid_CellMouseClick);
            this.DataGrid.KeyUp += new System.Windows.Forms.KeyEventHandler(this.DataGrid_KeyUp);
            //
            // OBJECTID
            //
            this.OBJECTID.HeaderText = "OBJECTID";
            this.OBJECTID.Name = "OBJECTID";
            this.OBJECTID.Width = 50;
            //
            // name
            //
            this.name.HeaderText = "Name";
            this.name.Name = "name";
            this.name.Width = 200;
            //
            // TableLayoutPanel1
            //
            this.TableLayoutPanel1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Controls.Add(this.cmdApply, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.cmdCancel, 1, 0);
            this.TableLayoutPanel1.Location = new System.Drawing.Point(194, 468);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(146, 29);
            this.TableLayoutPanel1.TabIndex = 9;
            //
            // cmdApply
            //
            this.cmdApply.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.cmdApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.cmdApply.Location = new System.Drawing.Point(3, 3);
            this.cmdApply.Name = "cmdApply";
            this.cmdApply.Size = new System.Drawing.Size(67, 23);
            this.cmdApply.TabIndex = 0;
            this.cmdApply.Text = "Použít";
            this.cmdApply.Click += new System.EventHandler(this.cmdApply_Click);
            //
            // cmdCancel
            //
            this.cmdCancel.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.cmdCancel.Location = new System.Drawing.Point(76, 3);
            this.cmdCancel.Name = "cmdCancel";
            this.cmdCancel.Size = new System.Drawing.Size(67, 23);
            this.cmdCancel.TabIndex = 1;
            this.cmdCancel.Text = "Zavřít";
            this.cmdCancel.Click += new System.EventHandler(this.cmdCancel_Click);
            //
            // ToolStrip2
            //
            this.ToolStrip2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.ToolStrip2.Dock = System.Windows.Forms.DockStyle.None;
            this.ToolStrip2.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
                this.toolNew,
                this.toolDelete,
                this.ToolStripSeparator1,
                this.toolOut,
                this.toolStripSeparator2,
                this.toolDatasetEdit});
            this.ToolStrip2.Location = new System.Drawing.Point(9, 472);
            this.ToolStrip2.Name = "ToolStrip2";
            this.ToolStrip2.Size = new System.Drawing.Size(166, 25);
            this.ToolStrip2.TabIndex = 10;
            this.ToolStrip2.Text = "ToolStrip2";
            //
            // toolNew
            //
            this.toolNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolNew.Image = ((System.Drawing.Image)(resources.GetObject("toolNew.Image")));
            this.toolNew.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolNew.Name = "toolNew";
            this.toolNew.Size = new System.Drawing.Size(23, 22);
            this.toolNew.Text = "Vložit nový profil";
            this.toolNew.Click += new System.EventHandler(this.toolNew_Click);
            //
            // toolDelete
            //
            this.toolDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolDelete.Image = ((System.Drawing.Image)(resources.GetObject("toolDelete.Image")));
            this.toolDelete.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolDelete.Name = "toolDelete";
            this.toolDelete.Size = new System.Drawing.Size(23, 22);
            this.toolDelete.Text = "Smazat aktuální profil";
            this.toolDelete.Click += new System.EventHandler(this.toolDelete_Click);
            //
            // ToolStripSeparator1
            //
            this.ToolStripSeparator1.Name = "ToolStripSeparator1";
            this.ToolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            //
            // toolOut
            //
            this.toolOut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolOut.Image = ((System.Drawing.Image)(resources.GetObject("toolOut.Image")));
            this.toolOut.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolOut.Name = "toolOut";
            this.toolOut.Size = new System.Drawing.Size(23, 22);
            this.toolOut.Text = "Vybrat úseky s tímto profilem";
            this.toolOut.Click += new System.EventHandler(this.toolOut_Click);
            //
            // toolStripSeparator2
            //
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(6, 25);
            //
            // toolDatasetEdit
            //
            this.toolDatasetEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.toolDatasetEdit.Image = ((System.Drawing.Image)(resources.GetObject("toolDatasetEdit.Image")));
            this.toolDatasetEdit.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolDatasetEdit.Name = "toolDatasetEdit";
            this.toolDatasetEdit.Size = new System.Drawing.Size(73, 22);
            this.toolDatasetEdit.Text = "Dataset edit";
            this.toolDatasetEdit.Click += new System.EventHandler(this.toolDatasetEdit_Click);
            //
            // unEdTrench
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(352, 506);
            this.Controls.Add(this.ToolStrip2);
            this.Controls.Add(this.TableLayoutPanel1);
            this.Controls.Add(this.scMain);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "unEdTrench";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Definice výkopů";
            this.Load += new System.EventHandler(this.unEdTrench_Load);
            this.scMain.Panel1.ResumeLayout(false);
            this.scMain.Panel1.PerformLayout();
            this.scMain.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.scMain)).EndInit();
            this.scMain.ResumeLayout(false);
            this.gbSideFill.ResumeLayout(false);
            this.gbSideFill.PerformLayout();
            this.gbBedding.ResumeLayout(false);
            this.gbBedding.PerformLayout();
            this.gbTrenchGeometry.ResumeLayout(false);
            this.gbTrenchGeometry.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DataGrid)).EndInit();
            this.TableLayoutPanel1.ResumeLayout(false);
            this.ToolStrip2.ResumeLayout(false);
            this.ToolStrip2.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
