/*
 * A dialog for viewing and editing the point features of the "rain_gauge" table.
 * FillGridByTableData lists enabled features in the grid, and clicking a row (GetRainGaugeData)
 * highlights that feature and copies its name, subtype, time-series name, note and first-vertex
 * coordinates into the fields; OK (SetRainGaugeData) writes the fields back, also carrying a new
 * name into connected catchments. The toolbar switches the same fields into a query form whose
 * non-empty values become the filter clause _mQuery, and it can select or bulk-rename the listed
 * features by re-running the grid's filter _mSqlDataGrid. A caller can run AccelerateDialogueLoad
 * before showing the form, so that the Load handler keeps the single-gauge listing instead of
 * filling the grid itself.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Data;
using System.Windows.Forms;
using System.Linq;

using sellaTia.TypeLib;
using sellaTia.Common;

namespace sellaTia.Brararex.Hydro
{
    public partial class sellaTiaObvebexRainGauge : System.Windows.Forms.Form
    {
        /// <summary>
        /// Guards PrepareDialogueBeforeDisplay so that the subtype combo box is bound to its lookup
        /// table only once per form instance.
        /// </summary>
        private bool is_loaded;
        /// <summary>
        /// ID of the gauge whose data are in the fields; empty means none is loaded, and OK,
        /// closing and the query toggle then skip their feature lookups.
        /// </summary>
        private String _mSellaTiaID = String.Empty;
        /// <summary>
        /// Grid row of the loaded gauge; each refill resets it to -1, and after a bulk rename it is
        /// used to reload the fields.
        /// </summary>
        private int _mRowIndex = -1;

        /// <summary>
        /// Extra filter clause that FillGridByTableData appends to its base filter. SetQueryState
        /// empties it, so it has to be set after SetQueryState and read by a fill before
        /// SetQueryState runs again.
        /// </summary>
        private String _mQuery = String.Empty;
        private bool _mIsFillingGrid;
        /// <summary>
        /// Full filter last used to fill the grid; toolDataOut and toolDataRename re-run it to act
        /// on the same set of features the grid lists.
        /// </summary>
        private String _mSqlDataGrid = String.Empty;
        /// <summary>
        /// True while the fields act as query criteria instead of showing a gauge.
        /// </summary>
        private bool _mIsQuery;
        /// <summary>
        /// Set by AccelerateDialogueLoad; the Load handler then keeps the grid that call filled,
        /// and Load or ShowFeature clears it again together with _mQuery.
        /// </summary>
        private bool _mAcceleratedLoad = false;

        public sellaTiaObvebexRainGauge()
            : base()
        {
            // Set before InitializeComponent, so the first Load binds the subtype combo box.
            is_loaded = false;
            InitializeComponent();
        }

        private void sellaTiaObvebexRainGauge_Load(System.Object sender, System.EventArgs e)
        {
            try
            {
                // The tag is set before UpdateLanguageOfForm runs, so that call already sees this
                // marker on the grid.
                DataGrid.Tag = "DONOTTRANSLATE";

                sellaTiaObvebexMain.UpdateLanguageOfForm(this);

                // Binds the subtype list before anything tries to select a subtype in it.
                PrepareDialogueBeforeDisplay();
                //nic nehledej a naplni grid, to je chovani pri rucnim otevreni dialogu
                if (_mAcceleratedLoad == false)
                {
                    // A normal open leaves query mode and lists every enabled gauge.
                    SetQueryState(false);
                    FillGridByTableData();

                    // On an empty result the grid has no UNEDID column, so GetRainGaugeData does
                    // nothing and the fields stay empty.
                    GetRainGaugeData(0); //nastav data pro prvni nacteny riadek, neni-li prazdny
                }

                // Under an accelerated load the grid was already filled with the requested gauge;
                // only the one-off query and the flag are reset, so later refills list all gauges
                // again.
                if (_mAcceleratedLoad == true)
                {
                    _mQuery = String.Empty;
                    _mAcceleratedLoad = false;
                }
            }
            catch (Exception ex)
            {
                sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexRainGauge:sellaTiaObvebexJunction_Load", ex);
            }
        }

        private void sellaTiaObvebexRainGauge_Resize(System.Object sender, System.EventArgs e)
        {
            try
            {
                // Keeps a 25 px margin on the right of the split container; e.g. form width 400
                // and left 12 give a width of 363.
                SplitContainer1.Width = this.Width - SplitContainer1.Left - 25;

                // Ends the split container 5 px above the OK/Cancel panel, which is anchored to
                // the bottom right and moves with the form.
                SplitContainer1.Height = TableLayoutPanel1.Top - SplitContainer1.Top - 5; 
            }
            catch (Exception ex)
            {
                sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexRainGauge:sellaTiaObvebexJunction_Resize", ex);
            }
        }

        private void sellaTiaObvebexRainGauge_FormClosing(System.Object sender, System.Windows.Forms.FormClosingEventArgs e)
        {
            try
            {
                // Removes the highlight that GetRainGaugeData put on the loaded gauge; with none
                // loaded there is nothing to clear.
                if (_mSellaTiaID.Length > 0)
                {
                    int idx = sellaTiaObvebexMain.sellaTiaService.get_Table("rain_gauge").get_Feature(_mSellaTiaID).Index;
                    sellaTiaObvebexMain.sellaTiaService.HighlightFeature("rain_gauge", idx, false);
                }
            }
            catch (Exception ex)
            {
                sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexRainGauge:sellaTiaObvebexJunction_FormClosing", ex);
            }
        }

        private void bApply_Click(System.Object sender, System.EventArgs e)
        {
            // Does nothing until a grid row has been loaded. The OK button has no DialogResult and
            // this handler does not close the form, so the dialog stays open after saving.
            if (_mSellaTiaID != null && _mSellaTiaID.Length > 0)
            {
                SetRainGaugeData();

                sellaTiaObvebexMain.sellaTiaService.UpdatePropertyGrid();
            }
        }

        private void bCancel_Click(System.Object sender, System.EventArgs e)
        {
            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.Close();
        }

        private void DataGrid_CellMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // A row index of -1 is a click on the column header, which has no gauge to load.
            if (e.RowIndex > -1 && _mIsFillingGrid == false)
            {
                GetRainGaugeData(e.RowIndex); 
            }
        }

        private void DataGrid_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.C && e.Control == true)
            {
                sellaTiaObvebexMain.DataGridViewCopyData(DataGrid);
            }
        }

        private void btnTS_Click(object sender, EventArgs e)
        {
            int sub_type = -1;
            // Reads the subtype from the bound row's value column; with no selection the initial
            // -1 stays, and if parsing fails TryParse leaves 0, which is reset to -1 so the
            // default branch runs.
            if (cbSubType.SelectedItem != null && cbSubType.ValueMember.Length > 0 &&
                (Int32.TryParse
                (((DataRowView)cbSubType.SelectedItem).Row[cbSubType.ValueMember].ToString(), out sub_type)) == false)
            {
                sub_type = -1;
            }

            switch (sub_type)
            {
                case (int)sellaTiaObvebexMain.sellaTiaRainGaugeSubType.urgstVlasteni1:
                    // The subtype takes its series name from the block-rain method, and an empty
                    // name there leaves the field unchanged.
                    if (sellaTiaObvebexBlockRainMethod.RationalMethodBlockRainName.Length > 0)
                    {
                        txtTS.Text = sellaTiaObvebexBlockRainMethod.RationalMethodBlockRainName;
                    }
                    break;
                case (int)sellaTiaObvebexMain.sellaTiaRainGaugeSubType.urgstCasovyRadKlimatDataOut:
                    sellaTia.Common.sellaTiaList dlgList1 = new sellaTia.Common.sellaTiaList();
                    dlgList1.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("list_of_TS");
                    // Lists the "nazev" values of those "c_data" features whose "typ" equals the
                    // integer of the TimeSeries data type.
                    dlgList1.ListAllFeatures("c_data", "nazev", "typ=" + (int)sellaTia.Common.enumDataType.TimeSeries);
                    if (txtTS.Text.Length > 0)
                    {
                        // Preselects the series already typed in the field, so reopening the list
                        // starts at the current choice.
                        dlgList1.SetSelectedByListedText(txtTS.Text);
                    }
                    dlgList1.ShowDialog(this);
                    if (dlgList1.DialogResult == System.Windows.Forms.DialogResult.OK &&
                        dlgList1.SelectedIndex > -1)
                    {
                        txtTS.Text = dlgList1.SelectedSellatiaID;
                    }
                    // A form shown with ShowDialog is not disposed when it closes, so it is closed
                    // and disposed here.
                    dlgList1.Close();
                    dlgList1.Dispose();
                    break;
                case (int)sellaTiaObvebexMain.sellaTiaRainGaugeSubType.urgstCasovyRadOdEnvisu:
                    OpenFileDialog dlg = new OpenFileDialog();
                    dlg.Title = sellaTiaObvebexMain.UpdateLanguageOfTextItem("open_title_0");
                    dlg.Filter = sellaTiaObvebexMain.UpdateLanguageOfTextItem("open_filter_0");
                    dlg.FilterIndex = 1;
                    dlg.CheckFileExists = true;

                    // Stores the chosen file path as the series name; a cancelled dialog keeps the
                    // old text.
                    if (dlg.ShowDialog(this) == DialogResult.OK && dlg.FileName.Length > 0)
                    {
                        txtTS.Text = dlg.FileName;
                    }
                    break;
                default:
                    break;
            }
        }

        private void toolFce_ButtonClick(object sender, System.EventArgs e)
        {
            // Clicking the main part of the split button opens the same drop-down as its arrow.
            toolFce.ShowDropDown();
        }

        private void toolDataIn_Click(System.Object sender, System.EventArgs e)
        {
            // Leaving query mode first empties _mQuery, so the grid shows all enabled features
            // that are also selected, without an earlier query narrowing them.
            SetQueryState(false);
            FillGridByTableData(true);
        }

        private void toolDataOut_Click(System.Object sender, System.EventArgs e)
        {
            // Marks every feature the grid's filter returns as selected, then redraws; features
            // already selected elsewhere keep their state.
            if (_mSqlDataGrid.Length > 0)
            {
                List<IFeature> lf = sellaTiaObvebexMain.sellaTiaService.get_Table("rain_gauge").SelectFeatures(_mSqlDataGrid);
                if (lf != null && lf.Count > 0)
                {
                    int counter = lf.Count;
                    for (int i = 0; i < counter; i++)
                    {
                        lf[i].Selected = true;
                    }
                }
                sellaTiaObvebexMain.sellaTiaService.Redraw();
            }
        }

        private void toolDataRename_Click(System.Object sender, System.EventArgs e)
        {
            // Renames exactly the features the grid's filter returns, then brings the grid, the
            // loaded ID and the catchments up to date with the new names.
            if (_mSqlDataGrid.Length > 0)
            {
                List<IFeature> lf = sellaTiaObvebexMain.sellaTiaService.get_Table("rain_gauge").SelectFeatures(_mSqlDataGrid);
                if (lf != null && lf.Count > 0)
                {
                    List<string> lp = null;
                    sellaTiaObvebexMain.RenameListOfFeatures(this, ref lf, ref lp);
                    if (lp != null)
                    {
                        // Keeps the loaded gauge current after its own name changed, so OK and the
                        // closing handler still find it.
                        if (_mSellaTiaID.Length > 0)
                        {
                            // lp holds the IDs from before the rename, in the same order as lf. So
                            // lp[i] is the old name and lf[i].sellaTiaID is the new one.
                            int i = lp.IndexOf(_mSellaTiaID);
                            if (i > -1)
                            {
                                _mSellaTiaID = lf[i].sellaTiaID;
                            }
                        }

                        // The rows are updated in place only while the grid and the filter return
                        // the same number of features; otherwise the cells keep their old names.
                        if (DataGrid.RowCount == lf.Count)
                        {
                            int ip = 0;
                            int counter = DataGrid.RowCount;
                            for (int i = 0; i < counter; i++)
                            {
                                // E.g. lp = ["A","B"] and new names ["A1","B1"]: a row showing "B"
                                // gives ip = 1, catchments pointing to "B" are switched to "B1"
                                // and the cell becomes "B1".
                                ip = lp.IndexOf(DataGrid["UNEDID", i].Value.ToString());
                                if (ip > -1)
                                {
                                    DoRenamingInConnectedObjects(lp[ip], lf[ip].sellaTiaID);
                                    DataGrid["UNEDID", i].Value = lf[ip].sellaTiaID;
                                }
                            }
                        }

                        // Reloads the fields from the row that was loaded before the rename, now
                        // holding the new name.
                        if (_mRowIndex > -1)
                        {
                            GetRainGaugeData(_mRowIndex);
                        }
                    }
                }
                sellaTiaObvebexMain.sellaTiaService.Redraw();
            }
        }

        private void toolQuery_Click(object sender, EventArgs e)
        {
            if (_mSellaTiaID.Length > 0)
            {
                // Unhighlights the loaded gauge before the fields are cleared or replaced.
                int idx = sellaTiaObvebexMain.sellaTiaService.get_Table("rain_gauge").get_Feature(_mSellaTiaID).Index;
                sellaTiaObvebexMain.sellaTiaService.HighlightFeature("rain_gauge", idx, false);
            }

            if (_mIsQuery)
            {
                // In query mode SetQueryState(true) already emptied _mQuery, so leaving it refills
                // the grid with all enabled gauges.
                _mIsQuery = false;
                FillGridByTableData();
            }
            else
            {
                _mIsQuery = true;
                // Entering query mode forgets the loaded gauge and empties the grid and fields, so
                // the fields start as blank criteria.
                _mSellaTiaID = string.Empty;
                DataGrid.DataSource = null;
                DataGrid.RowCount = 0;

                tbSellaTiaId.Text = String.Empty;
                sellaTiaObvebexMain.ClearComboBox(cbSubType);
                txtTS.Text = String.Empty;
                txtDescription.Text = String.Empty;
                txtXCoor.Text = String.Empty;
                txtYCoor.Text = String.Empty;

            }
            // Also shows the "run query" button only in query mode, disables the coordinate fields
            // and hides OK/Cancel.
            SetQueryState(_mIsQuery);
        }

        private void toolSelect_Click(object sender, EventArgs e)
        {
            _mQuery = String.Empty;
            // Builds the filter from the non-empty fields joined with "and" and empties each field
            // as it is read; e.g. name "RG%" and subtype 2 give "UNEDID like 'RG%' and
            // SUB_TYPE=2".
            String[] listUse = { "=", ">", "<" };

            if (tbSellaTiaId.Text.Length > 0)
            {
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }
                // The typed text is used as a LIKE pattern, with single quotes doubled so the text
                // cannot end the literal.
                _mQuery += String.Format("UNEDID like '{0}'", EscapeFilterValue(tbSellaTiaId.Text));
            }
            tbSellaTiaId.Text = String.Empty;

            if (cbSubType.SelectedIndex > -1)
            {
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }
                // The value comes from the bound "hodnota" column and is written unquoted as a
                // number.
                _mQuery += String.Format("SUB_TYPE={0}", cbSubType.SelectedValue);
            }
            sellaTiaObvebexMain.ClearComboBox(cbSubType);

            if (txtTS.Text.Length > 0)
            {
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }
                _mQuery += String.Format("c_ts_nazev like '{0}'", EscapeFilterValue(txtTS.Text));
            }
            txtTS.Text = String.Empty;

            if (txtDescription.Text.Length > 0)
            {
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }
                _mQuery += String.Format("poznamka like '{0}'", EscapeFilterValue(txtDescription.Text));
            }
            txtDescription.Text = String.Empty;

            // The grid is filled while _mQuery still holds the criteria; SetQueryState clears
            // _mQuery, so swapping these two calls would list every gauge.
            FillGridByTableData();
            SetQueryState(false);
        }

        /// <summary>
        /// This method is called only externaly - from function that call the dialog 
        /// The method refuses standard method and demands to have special query
        /// </summary>
        /// <param name="sellatia_id"></param>
        public void AccelerateDialogueLoad(string sellatia_id)
        {
            // Resets query mode before _mQuery is set, because SetQueryState empties _mQuery; on a
            // visible form the current mode is left as it is.
            if (this.Visible == false)
            {
                SetQueryState(false);
            }

            //nemel by byt tento zapis az po ShowDialog, ale je to takto jednodussi
            _mAcceleratedLoad = true;
            // Exact match on the ID, with quotes doubled; e.g. G'1 becomes "UNEDID = 'G''1'".
            _mQuery = String.Format("UNEDID = '{0}'", EscapeFilterValue(sellatia_id));

            // Fills the grid now, so the Load handler, seeing _mAcceleratedLoad, keeps this
            // single-gauge listing.
            FillGridByTableData();
        }

        public void ShowFeature(string sellatia_id)
        {
            int row_index = -1;

            // Looks up rows whose UNEDID cell equals the ID with an ordinal comparison.
            IEnumerable<DataGridViewRow> list = (from r in DataGrid.Rows.Cast<DataGridViewRow>()
                                                 where String.Equals(r.Cells["UNEDID"].Value.ToString(), sellatia_id)
                                                 select r);
            // Only a single matching row is shown; with no match or duplicates nothing is scrolled
            // or loaded.
            if (list != null && list.Count() == 1)
            {
                row_index = list.First().Index;
            }

            if (row_index > -1)
            {
                // Scrolls the row into view and makes it current before loading its data, so the
                // grid and the fields show the same gauge.
                DataGrid.FirstDisplayedScrollingRowIndex = row_index;
                DataGrid.FirstDisplayedCell = DataGrid["UNEDID", row_index];
                DataGrid.CurrentCell = DataGrid["UNEDID", row_index];
                GetRainGaugeData(row_index);

                DataGrid.Focus();
            }

            // Ends an accelerated load here too, so later refills use no leftover query.
            if (_mAcceleratedLoad == true)
            {
                _mQuery = String.Empty;
                _mAcceleratedLoad = false;
            }
        }

        public void RefreshFeatureData(string sellatia_id)
        {
            // Reloads only when the changed gauge is the one in the fields; other IDs are ignored.
            if (String.Equals(_mSellaTiaID, sellatia_id))
            {
                ShowFeature(sellatia_id);
            }
        }

        private void PrepareDialogueBeforeDisplay()
        {
            if (is_loaded == true)
            {
                return;
            }

            // Removes any items so the list can be bound to the "c_rain_gauge_subtype" table,
            // showing "nazev" and returning "hodnota" as the value.
            cbSubType.Items.Clear();
            cbSubType.DataSource = sellaTiaObvebexMain.sellaTiaService.get_Table("c_rain_gauge_subtype").DataTable;
            cbSubType.ValueMember = "hodnota";
            cbSubType.DisplayMember = "nazev";

            is_loaded = true;
        }

        private void FillGridByTableData(bool boolSelectedRecords = false)
        {
            // Each refill forgets the loaded row, because row indexes of the old listing no longer
            // apply.
            _mRowIndex = -1;
            _mSqlDataGrid = String.Empty;

            DataGrid.DataSource = null;
            // Removing every column means an empty result leaves no UNEDID column, which
            // GetRainGaugeData checks before reading a row.
            DataGrid.ColumnCount = 0;
            DataGrid.RowCount = 0;

            if (boolSelectedRecords == true)
            {
                // E.g. with a query "UNEDID = 'R1'" this gives "SELECTED=True and ENABLED=True and
                // UNEDID = 'R1'".
                _mSqlDataGrid = "SELECTED=True and ENABLED=True";
            }
            else
            {
                _mSqlDataGrid = "ENABLED=True";
            }
            if (_mQuery.Length > 0)
            {
                _mSqlDataGrid += " and " + _mQuery;
            }

            sellaTia.TypeLib.IFeatureTable lt = sellaTiaObvebexMain.sellaTiaService.get_Table("rain_gauge");
            List<IFeature> lf = lt.SelectFeatures(_mSqlDataGrid);
            if (lf != null && lf.Count > 0)
            {
                // Two text columns are created first and the combo column is inserted at index 1,
                // giving the order UNEDID, SUB_TYPE, c_ts_nazev.
                DataGrid.ColumnCount = 2;
                DataGrid.RowCount = lf.Count;

                DataGrid.Columns[0].Name = "UNEDID";
                DataGrid.Columns[0].HeaderText = lt.DataTable.Columns["UNEDID"].Caption;
                DataGrid.Columns[0].SortMode = DataGridViewColumnSortMode.NotSortable;

                DataGrid.Columns[1].Name = "c_ts_nazev";
                DataGrid.Columns[1].HeaderText = lt.DataTable.Columns["c_ts_nazev"].Caption;
                DataGrid.Columns[1].SortMode = DataGridViewColumnSortMode.NotSortable;

                DataGridViewComboBoxColumn columnCb = new DataGridViewComboBoxColumn();
                columnCb.Name = "SUB_TYPE";
                columnCb.HeaderText = lt.DataTable.Columns["SUB_TYPE"].Caption;
                columnCb.SortMode = DataGridViewColumnSortMode.NotSortable;
                columnCb.DataSource = sellaTiaObvebexMain.sellaTiaService.get_Table("c_rain_gauge_subtype").DataTable;
                columnCb.ValueMember = "hodnota";
                columnCb.ValueType = sellaTiaObvebexMain.sellaTiaService.get_Table("c_rain_gauge_subtype").DataTable.Columns["hodnota"].DataType;
                columnCb.DisplayMember = "nazev";
                columnCb.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton;
                columnCb.FlatStyle = FlatStyle.Flat;
                DataGrid.Columns.Insert(1, columnCb);


                // SUB_TYPE is converted to the same integer type as the "hodnota" values, so the
                // combo cell's value matches an entry of its ValueMember list.
                bool boolToInt64 = false;
                if (sellaTiaObvebexMain.sellaTiaService.get_Table("c_rain_gauge_subtype").DataTable.Columns["hodnota"].DataType == typeof(Int64))
                {
                    boolToInt64 = true;
                }

                int counter = DataGrid.RowCount;
                // Rows follow the order in which SelectFeatures returned the features.
                for (int i = 0; i < counter; i++)
                {
                    DataGrid["UNEDID", i].Value = lf[i].DataRow["UNEDID"];

                    if (boolToInt64 == true)
                    {
                        DataGrid["SUB_TYPE", i].Value = Convert.ToInt64(lf[i].DataRow["SUB_TYPE"]);
                    }
                    else
                    {
                        DataGrid["SUB_TYPE", i].Value = Convert.ToInt32(lf[i].DataRow["SUB_TYPE"]);
                    }

                    DataGrid["c_ts_nazev", i].Value = lf[i].DataRow["c_ts_nazev"];
                }
            }
        }

        private void SetQueryState(bool boolQuery)
        {
            // Every mode change empties _mQuery, so a query is used for one refill only.
            _mQuery = String.Empty;

            _mIsQuery = boolQuery;
            toolQuery.Checked = _mIsQuery;
            toolSelect.Visible = _mIsQuery;

            txtXCoor.Enabled = !_mIsQuery;
            txtYCoor.Enabled = !_mIsQuery;
            TableLayoutPanel1.Visible = !_mIsQuery;
        }

        private void GetRainGaugeData(int row_index)
        {
            // Negative indexes, such as the header row, load nothing.
            if (row_index < 0)
            {
                return;
            }

            // The column exists only after a refill found features; with an empty grid the fields
            // keep their values.
            if (DataGrid.Columns.Contains("UNEDID"))
            {
                _mRowIndex = row_index;
                // Reads the ID from the grid and looks up the feature by it, so the fields show
                // the table's current values, not the cells.
                _mSellaTiaID = DataGrid.Rows[row_index].Cells["UNEDID"].Value.ToString();
                sellaTia.TypeLib.IFeature lf = sellaTiaObvebexMain.sellaTiaService.get_Table("rain_gauge").get_Feature(_mSellaTiaID);
                sellaTiaObvebexMain.sellaTiaService.HighlightFeature("rain_gauge", lf.Index, true);

                tbSellaTiaId.Text = lf.sellaTiaID;

                int sub_type = lf.SubType;
                sellaTiaObvebexMain.ClearComboBox(cbSubType);
                cbSubType.SelectedValue = sub_type;

                txtTS.Text = sellaTiaObvebexAttributes.GetRainGaugeTSName(lf);
                txtDescription.Text = sellaTiaObvebexAttributes.GetRainGaugeNote(lf);

                // Coordinates are rounded to 3 decimals and formatted with the current culture;
                // e.g. 1234.56789 becomes 1234.568.
                txtXCoor.Text = Math.Round(lf.GraphicObject.Vertexes[0].X, 3).ToString();
                txtYCoor.Text = Math.Round(lf.GraphicObject.Vertexes[0].Y, 3).ToString();
            }
        }

        private void SetRainGaugeData()
        {
            // Nothing is written until a gauge is loaded.
            if (_mSellaTiaID.Length < 1)
            {
                return;
            }

            sellaTia.TypeLib.IFeature lf = sellaTiaObvebexMain.sellaTiaService.get_Table("rain_gauge").get_Feature(_mSellaTiaID);
            // The rename comes first so that _mSellaTiaID follows the new name before the
            // catchments and ShowFeature use it.
            string oldSellaTiaId = lf.sellaTiaID;
            lf.sellaTiaID = tbSellaTiaId.Text;
            _mSellaTiaID = lf.sellaTiaID;
            if (String.Equals(oldSellaTiaId, _mSellaTiaID) == false)
            {
                // The field is set to the name the feature now has.
                tbSellaTiaId.Text = _mSellaTiaID;

                // With no rows there is nothing to rename in place, so the grid is refilled to
                // list only the renamed gauge.
                if (DataGrid.Rows.Count < 1)
                {
                    AccelerateDialogueLoad(_mSellaTiaID);
                }
                else
                {
                    // A listed row takes the new name, so that ShowFeature below and a later
                    // click on the row find the renamed gauge.
                    foreach (DataGridViewRow row in DataGrid.Rows)
                    {
                        if (String.Equals(row.Cells["UNEDID"].Value.ToString(), oldSellaTiaId))
                        {
                            row.Cells["UNEDID"].Value = _mSellaTiaID;
                        }
                    }
                }

                // Catchments that pointed to the old name are switched to the new one.
                DoRenamingInConnectedObjects(oldSellaTiaId, _mSellaTiaID);
            }

            int sub_type = -1;
            // Same parsing as in btnTS_Click; no selection or an unparsable value stores -1.
            if (cbSubType.SelectedItem != null && cbSubType.ValueMember.Length > 0 &&
                (Int32.TryParse
                (((DataRowView)cbSubType.SelectedItem).Row[cbSubType.ValueMember].ToString(), out sub_type)) == false)
            {
                sub_type = -1;
            }

            // The subtype is assigned only when it differs from the stored one.
            if (lf.SubType != sub_type)
            {
                lf.SubType = sub_type;
            }

            sellaTiaObvebexAttributes.SetRainGaugeTSName(lf, txtTS.Text);
            sellaTiaObvebexAttributes.SetRainGaugeNote(lf, txtDescription.Text);

            // Works on a copy of the vertex list so it can be changed before being written back in
            // one call.
            List<unEdPoint> list = sellaTiaObvebexMain.GetHardCopyOfListOfVertexes(lf.GraphicObject.Vertexes);
            // A separate point starts from the first vertex, keeping its Z; only X and Y can be
            // edited.
            unEdPoint vertex = new unEdPoint(list[0].X, list[0].Y, list[0].Z);

            double vCoor = 0;
            // Text that does not parse in the current culture keeps the old coordinate.
            if (Double.TryParse(txtXCoor.Text, out vCoor))
            {
                vertex.X = vCoor;
            }
            if (Double.TryParse(txtYCoor.Text, out vCoor))
            {
                vertex.Y = vCoor;
            }

            // Moves the gauge only for a shift above 0.1; e.g. from (100, 200) a typed X of 100.05
            // is ignored, while 100.2 writes the vertexes.
            if (sellaTiaObvebexMain.PointToPointDistance(list[0], vertex) > 0.1)
            {
                list[0].Copy(vertex);
                sellaTiaObvebexMain.SetValueOfGraphicObjectVertexes(list, ref lf, true);
            }

            // Reloads the row for the possibly renamed gauge, so the fields show the values as
            // stored.
            ShowFeature(_mSellaTiaID);
        }

        private void DoRenamingInConnectedObjects(string old_name, string new_name)
        {
            // Finds enabled "povodi" features whose "sc_raingage" equals the old name; the name is
            // quoted with single quotes doubled.
            string sql_connected = string.Format("ENABLED=True AND sc_raingage='{0}'", EscapeFilterValue(old_name));
            List<IFeature> cList = sellaTiaObvebexMain.sellaTiaService.get_Table("povodi").SelectFeatures(sql_connected);
            if (cList != null && cList.Count > 0)
            {
                int ccounter = cList.Count;
                for (int c = 0; c < ccounter; c++)
                {
                    sellaTiaObvebexAttributes.SetCatchmentConnectedRaingauge(cList[c], new_name);
                }
            }
        }

        private static string EscapeFilterValue(string value)
        {
            // Doubles each single quote for use inside a quoted filter literal, e.g. O'Neil
            // becomes O''Neil; null stays null.
            return value == null ? null : value.Replace("'", "''");
        }

        private List<IFeature> GetListOfDisplayedFeatures()
        {
            List<IFeature> list = null;

            if (DataGrid.RowCount > 0 && DataGrid.ColumnCount > 0 && DataGrid.Columns.Contains("UNEDID"))
            {
                string sellaTiaId = String.Empty;
                IFeature lf = null;

                int counter = DataGrid.RowCount;
                for (int r = 0; r < counter; r++)
                {
                    sellaTiaId = DataGrid.Rows[r].Cells["UNEDID"].Value.ToString();
                    lf = sellaTiaObvebexMain.sellaTiaService.get_Table("rain_gauge").get_Feature(sellaTiaId);
                    if (lf != null)
                    {
                        if (list == null)
                        {
                            list = new List<IFeature>();
                        }
                        list.Add(lf);
                    }
                }
            }
            return list;
        }
    }
}
