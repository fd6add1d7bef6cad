/*
 * A Windows Forms editor for river reaches held in the "r_reach" feature table. A filter string
 * built from ENABLED/SELECTED flags and an optional query fills a grid of reaches. Clicking a row
 * loads that reach into the edit fields (GetReachData), and OK writes the fields back to the
 * feature (SetReachData). The same filter, kept in _mSqlDataGrid, later picks the features that
 * the tool-strip functions select, rename or recalculate. A query mode turns the edit fields into
 * search inputs that toolSelect_Click joins into _mQuery. AccelerateDialogueLoad and ShowFeature
 * let callers open the dialog on a single reach.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using sellaTia;
using sellaTia.TypeLib;

namespace sellaTia.Brararex.Welratia
{
    public partial class unEdObvebexReach : System.Windows.Forms.Form
    {
        /// <summary>
        /// Sentinel length compared with the value GetReachLength returns. SetReachData writes it
        /// when the length box is empty or does not parse, and GetReachData shows an empty box when
        /// it reads it back.
        /// </summary>
        private const float no_data_float = 2.1474836e+09f;

        /// <summary>
        /// Set by PrepareDialogueBeforeDisplay so the subtype combo box is bound only once per form
        /// instance.
        /// </summary>
        private bool is_loaded = false;
        /// <summary>
        /// ID of the reach now loaded in the edit fields; empty when none is loaded. Closing the
        /// form, entering query mode and OK all depend on its length.
        /// </summary>
        private string _mUnEdID = string.Empty;
        /// <summary>
        /// Grid row of the reach in _mUnEdID, or -1 after every refill; rename and recalculate
        /// reload this row.
        /// </summary>
        private int _mRowIndex = -1;
        /// <summary>
        /// Extra filter appended with " and " to the ENABLED/SELECTED condition. SetQueryState
        /// clears it, so it must be set after that call and before FillGridByTableData.
        /// </summary>
        private string _mQuery = string.Empty;
        /// <summary>
        /// The full filter string behind the current grid contents, reused by the tool-strip
        /// functions to select the same set of features.
        /// </summary>
        private string _mSqlDataGrid = string.Empty;
        private bool _mIsFillingGrid = false;
        private bool _mIsQuery = false;
        /// <summary>
        /// Set by AccelerateDialogueLoad so that Load skips its own grid fill; Load and ShowFeature
        /// reset it together with _mQuery.
        /// </summary>
        private bool _mAcceleratedLoad = false;

        public unEdObvebexReach()
        {
            is_loaded = false;
            this.InitializeComponent();
        }
        private void unEdObvebexReach_Load(object sender, System.EventArgs e)
        {
            // Translation skips the grid because its Tag is set first; column captions come from
            // the table instead.
            try
            {
                this.DataGrid.Tag = "DONOTTRANSLATE";
                sellaTiaObvebexMain.UpdateLanguageOfForm(this);

                this.PrepareDialogueBeforeDisplay();
                // On a normal open, all enabled reaches are listed and the first row is loaded.
                // After AccelerateDialogueLoad the grid already holds the filtered rows, and
                // refilling here would drop them because SetQueryState clears _mQuery.
                if (!_mAcceleratedLoad)
                {
                    this.SetQueryState(false);
                    this.FillGridByTableData(false);
                    this.GetReachData(0);
                }

                if (_mAcceleratedLoad)
                {
                    _mQuery = string.Empty;
                    _mAcceleratedLoad = false;
                }
            }
            catch (System.Exception ex)
            {
                sellaTiaObvebexMain.GlobalWriteError("unEdObvebexReach:unEdObvebexReach_Load", ex, "");
            }
        }
        private void unEdObvebexReach_Resize(object sender, System.EventArgs e)
        {
            try
            {
                // The split container follows the form's width and ends just above the OK/Cancel
                // panel, which is anchored bottom-right and moves on resize.
                this.SplitContainer1.Width = this.Width - this.SplitContainer1.Left - 25;
                this.SplitContainer1.Height = this.TableLayoutPanel1.Top - this.SplitContainer1.Top - 5;
            }
            catch (System.Exception ex)
            {
                sellaTiaObvebexMain.GlobalWriteError("unEdObvebexReach:unEdObvebexReach_Resize", ex, "");
            }
        }
        private void unEdObvebexReach_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
        {
            try
            {
                // Turns off the highlight that GetReachData put on the loaded reach.
                if (_mUnEdID.Length > 0)
                {
                    sellaTiaObvebexMain.sellaTiaService.HighlightFeature("r_reach", sellaTiaObvebexMain.sellaTiaService.get_Table("r_reach").get_Feature(_mUnEdID).Index, false);
                }
            }
            catch (System.Exception ex)
            {
                sellaTiaObvebexMain.GlobalWriteError("unEdObvebexReach:unEdObvebexReach_FormClosing", ex, "");
            }
        }
        /// <summary>
        /// OK writes the fields to the reach and refreshes the property grid but leaves the dialog
        /// open. Nothing happens when no reach is loaded.
        /// </summary>
        private void bApply_Click(object sender, System.EventArgs e)
        {
            if (_mUnEdID != null && _mUnEdID.Length > 0)
            {
                this.SetReachData();
                sellaTiaObvebexMain.sellaTiaService.UpdatePropertyGrid();
            }
        }
        private void bCancel_Click(object sender, System.EventArgs e)
        {
            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.Close();
        }
        private void DataGrid_CellMouseClick(object sender, System.Windows.Forms.DataGridViewCellMouseEventArgs e)
        {
            // Header clicks give RowIndex -1 and are ignored.
            if (e.RowIndex > -1 && !_mIsFillingGrid)
            {
                this.GetReachData(e.RowIndex);
            }
        }
        private void DataGrid_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == Keys.C)
            {
                _ = e.Control;
            }
        }
        private void toolFce_ButtonClick(object sender, System.EventArgs e)
        {
            this.toolFce.ShowDropDown();
        }
        /// <summary>
        /// Picks the upstream junction from all "r_junction" features, with the current one
        /// preselected. Text and Tag are both set because SetReachData reads the ID from Tag.
        /// Cancel or an empty pick keeps the old value.
        /// </summary>
        private void btnFromNode_Click(object sender, System.EventArgs e)
        {
            sellaTia.Common.sellaTiaList list = new sellaTia.Common.sellaTiaList();
            list.Text = sellaTiaObvebexMain.UpdateLanguageOfItem("list_of_junctions");
            list.ListAllFeatures("r_junction", "UNEDID", null, null);
            if (this.txtFromNode.Text.Length > 0)
            {
                list.SetSelectedBySellaTiaId(this.txtFromNode.Text);
            }
            list.ShowDialog(this);
            if (list.DialogResult == System.Windows.Forms.DialogResult.OK && list.SelectedSellatiaID.Length > 0)
            {
                this.txtFromNode.Text = list.SelectedSellatiaID;
                this.txtFromNode.Tag = list.SelectedSellatiaID;
            }
            list.Close();
            list.Dispose();
        }
        /// <summary>
        /// Same picker as btnFromNode_Click, for the downstream junction.
        /// </summary>
        private void btnToNode_Click(object sender, System.EventArgs e)
        {
            sellaTia.Common.sellaTiaList list = new sellaTia.Common.sellaTiaList();
            list.Text = sellaTiaObvebexMain.UpdateLanguageOfItem("list_of_junctions");
            list.ListAllFeatures("r_junction", "UNEDID", null, null);
            if (this.txtToNode.Text.Length > 0)
            {
                list.SetSelectedBySellaTiaId(this.txtToNode.Text);
            }
            list.ShowDialog(this);
            if (list.DialogResult == System.Windows.Forms.DialogResult.OK && list.SelectedSellatiaID.Length > 0)
            {
                this.txtToNode.Text = list.SelectedSellatiaID;
                this.txtToNode.Tag = list.SelectedSellatiaID;
            }
            list.Close();
            list.Dispose();
        }
        /// <summary>
        /// Copies the computed polyline length into the editable length box with at most two
        /// decimals. For example, a txtCLength of "123.457" becomes "123.46", and "100" stays
        /// "100".
        /// </summary>
        private void bLength_Click(object sender, System.EventArgs e)
        {
            double dbl = 0.0;
            if (this.txtCLength.Text.Length > 0 && double.TryParse(this.txtCLength.Text, out dbl))
            {
                this.txtLength.Text = string.Format("{0:0.##}", dbl);
            }
        }
        /// <summary>
        /// Offers the enabled river names. When that list is null or empty, no dialog opens. Only
        /// Text is set, because SetReachData reads the river from Text.
        /// </summary>
        private void btnRiver_Click(object sender, System.EventArgs e)
        {
            List<string> list_of_rivers = unEdObvebexFindSelect.GetListOfRiverNames("ENABLED=true");
            if (list_of_rivers != null && list_of_rivers.Count > 0)
            {
                sellaTia.Common.sellaTiaList list = new sellaTia.Common.sellaTiaList();
                list.Text = sellaTiaObvebexMain.UpdateLanguageOfItem("list_of_rivers");
                list.ListData_ListOfString(list_of_rivers);
                if (this.tbRiver.Text.Length > 0)
                {
                    list.SetSelectedBySellaTiaId(this.tbRiver.Text);
                }
                list.ShowDialog(this);
                if (list.DialogResult == System.Windows.Forms.DialogResult.OK && list.SelectedSellatiaID.Length > 0)
                {
                    this.tbRiver.Text = list.SelectedSellatiaID;
                }
                list.Close();
                list.Dispose();
            }
        }
        /// <summary>
        /// Lists only the reaches that are both selected and enabled. SetQueryState runs first and
        /// clears _mQuery, so no earlier query narrows the list.
        /// </summary>
        private void toolDataIn_Click(object sender, System.EventArgs e)
        {
            this.SetQueryState(false);
            this.FillGridByTableData(true);
        }

        /// <summary>
        /// Marks every feature matching the grid's filter as selected and redraws. Features outside
        /// the filter are not deselected here.
        /// </summary>
        private void toolDataOut_Click(object sender, System.EventArgs e)
        {
            if (_mSqlDataGrid.Length > 0)
            {
                List<IFeature> selected = sellaTiaObvebexMain.sellaTiaService.get_Table("r_reach").SelectFeatures(_mSqlDataGrid);
                if (selected != null && selected.Count > 0)
                {
                    for (int i = selected.Count, j = 0; j < i; j++)
                    {
                        selected[j].Selected = true;
                    }
                }
                sellaTiaObvebexMain.sellaTiaService.Redraw();
            }
        }
        /// <summary>
        /// Renames all features behind the grid at once. originalNames comes back index-aligned
        /// with selected: originalNames[k] is the old ID of selected[k]. For example, with old IDs
        /// ["A","B"] and new IDs ["X","Y"], a row showing "B" finds index 1 and becomes "Y".
        /// </summary>
        private void toolDataRename_Click(object sender, System.EventArgs e)
        {
            if (_mSqlDataGrid.Length > 0)
            {
                List<IFeature> selected = sellaTiaObvebexMain.sellaTiaService.get_Table("r_reach").SelectFeatures(_mSqlDataGrid);
                if (selected != null && selected.Count > 0)
                {
                    List<string> originalNames = null;
                    sellaTiaObvebexMain.RenameListOfFeatures(this, ref selected, ref originalNames);
                    if (originalNames != null)
                    {
                        // Keeps _mUnEdID pointing at the loaded reach under its new ID, so the
                        // reload below finds it.
                        if (_mUnEdID.Length > 0)
                        {
                            int processed_index = originalNames.IndexOf(_mUnEdID);
                            if (processed_index > -1)
                            {
                                _mUnEdID = selected[processed_index].sellaTiaID;
                            }
                        }

                        // Rows are rewritten only when the grid holds exactly the renamed set.
                        // Each renamed ID is also passed on to connected objects.
                        if (this.DataGrid.RowCount == selected.Count)
                        {
                            int renamed_index = 0;
                            for (int i = this.DataGrid.RowCount, j = 0; j < i; j++)
                            {
                                renamed_index = originalNames.IndexOf(this.DataGrid["UNEDID", j].Value.ToString());
                                if (renamed_index > -1)
                                {
                                    this.DoRenamingInConnectedObjects(originalNames[renamed_index], selected[renamed_index].sellaTiaID);
                                    this.DataGrid["UNEDID", j].Value = selected[renamed_index].sellaTiaID;
                                }
                            }
                        }
                        if (_mRowIndex > -1)
                        {
                            this.GetReachData(_mRowIndex);
                        }
                    }
                }
                sellaTiaObvebexMain.sellaTiaService.Redraw();
            }
        }
        /// <summary>
        /// Recomputes each listed reach's polyline length and stores it as the reach length. The
        /// current row is then reloaded so txtLength shows the new value; GetReachData returns at
        /// once when _mRowIndex is -1.
        /// </summary>
        private void toolDataRecalculateAll_Click(object sender, System.EventArgs e)
        {
            if (_mSqlDataGrid.Length > 0)
            {
                List<IFeature> selected = sellaTiaObvebexMain.sellaTiaService.get_Table("r_reach").SelectFeatures(_mSqlDataGrid);
                if (selected != null && selected.Count > 0)
                {
                    double dbl_length = 0.0;
                    for (int i = selected.Count, j = 0; j < i; j++)
                    {
                        dbl_length = sellaTiaObvebexMain.LengthOfPolyline(selected[j].GraphicObject.Vertexes);
                        unEdObvebexAttributes.SetReachLength(selected[j], Convert.ToSingle(dbl_length));
                    }
                    this.GetReachData(_mRowIndex);
                }
                sellaTiaObvebexMain.sellaTiaService.Redraw();
            }
        }
        /// <summary>
        /// Zooms to the reach loaded in the edit fields, found by _mUnEdID.
        /// </summary>
        private void toolDataZoomSelected_Click(object sender, System.EventArgs e)
        {
            IFeature feature = sellaTiaObvebexMain.sellaTiaService.get_Table("r_reach").get_Feature(_mUnEdID);
            sellaTiaObvebexMain.sellaTiaService.ZoomToFeature(feature);
        }
        /// <summary>
        /// Toggles query mode. Entering it clears the grid and every edit field so they can hold
        /// search criteria. Leaving it without toolSelect refills the grid using whatever _mQuery
        /// holds.
        /// </summary>
        private void toolQuery_Click(object sender, System.EventArgs e)
        {
            // The highlight goes off before _mUnEdID may be cleared below, while its ID can still
            // be looked up.
            if (_mUnEdID.Length > 0)
            {
                sellaTiaObvebexMain.sellaTiaService.HighlightFeature("r_reach", sellaTiaObvebexMain.sellaTiaService.get_Table("r_reach").get_Feature(_mUnEdID).Index, false);
            }

            if (_mIsQuery)
            {
                _mIsQuery = false;
                this.FillGridByTableData(false);
            }
            else
            {
                _mIsQuery = true;
                _mUnEdID = string.Empty;
                this.DataGrid.DataSource = null;
                this.DataGrid.RowCount = 0;

                this.tbUnEdId.Text = string.Empty;
                this.tbRiver.Text = string.Empty;
                this.txtLength.Text = string.Empty;
                this.cbSubType.SelectedIndex = -1;
                this.txtFromNode.Text = string.Empty;
                this.txtFromNode.Tag = null;
                this.txtToNode.Text = string.Empty;
                this.txtToNode.Tag = null;
            }
            this.SetQueryState(_mIsQuery);
        }
        /// <summary>
        /// Joins every filled search field into _mQuery with " and ", doubling single quotes inside
        /// values. Each field is cleared after it is read. For example, an ID of "R1" and a length
        /// of "&lt;50" give "UNEDID like 'R1' and length&lt;50".
        /// </summary>
        private void toolSelect_Click(object sender, System.EventArgs e)
        {
            _mQuery = string.Empty;

            string[] array_of_operators = new string[] { "=", ">", "<" };

            if (this.tbUnEdId.Text.Length > 0)
            {
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }
                _mQuery += string.Format("UNEDID like '{0}'", this.tbUnEdId.Text.Replace("'", "''"));
            }
            this.tbUnEdId.Text = string.Empty;

            if (this.txtFromNode.Text.Length > 0)
            {
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }
                _mQuery += string.Format("FROM_FEATURE='r_junction' and FROM_FEATURE_ID like '{0}'", this.txtFromNode.Text.Replace("'", "''"));
            }
            this.txtFromNode.Text = string.Empty;

            if (this.txtToNode.Text.Length > 0)
            {
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }
                _mQuery += string.Format("TO_FEATURE='r_junction' and TO_FEATURE_ID like '{0}'", this.txtToNode.Text.Replace("'", "''"));
            }
            this.txtToNode.Text = string.Empty;

            if (this.tbRiver.Text.Length > 0)
            {
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }
                _mQuery += string.Format("c_r_river like '{0}'", this.tbRiver.Text.Replace("'", "''"));
            }
            this.tbRiver.Text = string.Empty;

            // The length needs an operator first and at least one more character. ">100" becomes
            // "length>100", while "100" or ">" alone is skipped.
            if (this.txtLength.Text.Length > 1 && array_of_operators.Contains(this.txtLength.Text.Substring(0, 1)))
            {
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }
                _mQuery += string.Format("length{0}", this.txtLength.Text);
            }
            this.txtLength.Text = string.Empty;

            if (this.cbSubType.SelectedIndex > -1)
            {
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }
                // SelectedValue is the subtype's "figure" column, because
                // PrepareDialogueBeforeDisplay sets it as ValueMember.
                _mQuery += string.Format("SUB_TYPE={0}", this.cbSubType.SelectedValue);
            }
            this.cbSubType.SelectedIndex = -1;

            // The grid is filled while _mQuery still holds the criteria. SetQueryState then clears
            // _mQuery, but the filter survives in _mSqlDataGrid for the tool-strip functions.
            this.FillGridByTableData(false);
            this.SetQueryState(false);
        }
        /// <summary>
        /// Lets a caller fill the grid with the one reach whose UNEDID equals uned_id, typically
        /// before the form is shown; Load then skips its default fill. SetQueryState is called only
        /// while the form is hidden, because it clears _mQuery and resets the mode.
        /// </summary>
        public void AccelerateDialogueLoad(string uned_id)
        {
            if (!this.Visible)
            {
                this.SetQueryState(false);
            }
            _mAcceleratedLoad = true;
            _mQuery = string.Format("UNEDID = '{0}'", uned_id == null ? uned_id : uned_id.Replace("'", "''"));
            this.FillGridByTableData(false);
        }
        /// <summary>
        /// Loads a reach only when exactly one grid row carries the given UNEDID; with no match or
        /// duplicates, nothing is scrolled or loaded. A pending accelerated load is finished here
        /// as in Load.
        /// </summary>
        public void ShowFeature(string uned_id)
        {
            int row_index = -1;
            IEnumerable<DataGridViewRow> row_collection = DataGrid.Rows.Cast<DataGridViewRow>().Where
                                                            (
                                                                r => string.Equals(r.Cells["UNEDID"].Value.ToString(), uned_id)
                                                            );
            if (row_collection != null && row_collection.Count() == 1)
            {
                row_index = row_collection.First().Index;
            }

            if (row_index > -1)
            {
                this.DataGrid.FirstDisplayedScrollingRowIndex = row_index;
                this.DataGrid.FirstDisplayedCell = this.DataGrid["UNEDID", row_index];
                this.DataGrid.CurrentCell = this.DataGrid["UNEDID", row_index];
                this.GetReachData(row_index);
                this.DataGrid.Focus();
            }

            if (_mAcceleratedLoad)
            {
                _mQuery = string.Empty;
                _mAcceleratedLoad = false;
            }
        }
        /// <summary>
        /// Reloads the fields only when the given ID is the reach already shown, so an outside edit
        /// refreshes the dialog without switching reaches.
        /// </summary>
        public void RefreshFeatureData(string uned_id)
        {
            if (string.Equals(_mUnEdID, uned_id))
            {
                this.ShowFeature(uned_id);
            }
        }
        private void PrepareDialogueBeforeDisplay()
        {
            if (is_loaded)
            {
                return;
            }

            // The items are cleared before binding, because a bound combo box cannot have its
            // Items changed. Value is the subtype "figure" column, and the text is "name".
            this.cbSubType.Items.Clear();
            this.cbSubType.DataSource = sellaTiaObvebexMain.sellaTiaService.get_Table("c_r_reach_subtype").DataTable;
            this.cbSubType.ValueMember = "figure";
            this.cbSubType.DisplayMember = "name";
            is_loaded = true;
        }
        /// <summary>
        /// A variant of FillGridByTableData that binds the whole r_reach DataTable through a
        /// BindingSource filter built the same way. Of the bound columns, it shows only UNEDID,
        /// SUB_TYPE, the two junction IDs and c_r_river. It does not set _mSqlDataGrid or
        /// _mRowIndex.
        /// </summary>
        private void FillGridByTableData_BindingSource(bool boolSelectedRecords = false)
        {
            IFeatureTable table = sellaTiaObvebexMain.sellaTiaService.get_Table("r_reach");
            this.DataGrid.DataSource = null;

            this.DataGrid.ColumnCount = 0;
            this.DataGrid.RowCount = 0;
            if (table.DataTable.Columns.Count > 0)
            {
                BindingSource bindingSource = new BindingSource();
                bindingSource.DataSource = table.DataTable;
                if (boolSelectedRecords)
                {
                    bindingSource.Filter = "SELECTED=True and ENABLED=True";
                }
                else
                {
                    bindingSource.Filter = "ENABLED=True";
                }
                if (_mQuery.Length > 0)
                {
                    bindingSource.Filter += " and " + _mQuery;
                }
                this.DataGrid.DataSource = bindingSource;

                string str_field_name = string.Empty;
                for (int i = this.DataGrid.ColumnCount, j = 0; j < i; j++)
                {
                    str_field_name = DataGrid.Columns[j].Name;
                    if (str_field_name == "UNEDID" || str_field_name == "SUB_TYPE" ||
                        str_field_name == "FROM_FEATURE_ID" || str_field_name == "TO_FEATURE_ID" || str_field_name == "c_r_river")
                    {
                        DataGrid.Columns[j].Visible = true;
                        DataGrid.Columns[j].HeaderText = table.DataTable.Columns[DataGrid.Columns[j].Name].Caption;
                        DataGrid.Columns[j].SortMode = DataGridViewColumnSortMode.NotSortable;
                    }
                    else
                    {
                        DataGrid.Columns[j].Visible = false;
                    }
                }
            }
        }
        /// <summary>
        /// Rebuilds the grid from the features matching "ENABLED=True", or "SELECTED=True and
        /// ENABLED=True", plus " and " and _mQuery when that is set. With no match, the grid keeps
        /// zero columns, so GetReachData does nothing. _mSqlDataGrid holds the filter even when
        /// nothing matched.
        /// </summary>
        private void FillGridByTableData(bool boolSelectedRecords = false)
        {
            _mRowIndex = -1;
            _mSqlDataGrid = string.Empty;
            this.DataGrid.DataSource = null;

            this.DataGrid.ColumnCount = 0;
            this.DataGrid.RowCount = 0;
            if (boolSelectedRecords)
            {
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
            IFeatureTable table = sellaTiaObvebexMain.sellaTiaService.get_Table("r_reach");
            List<IFeature> indexed_features = table.SelectFeatures(_mSqlDataGrid);
            if (indexed_features != null && indexed_features.Count > 0)
            {
                // Rows are created with four text columns first. Inserting the combo column at
                // index 1 keeps those rows and gives the order UNEDID, SUB_TYPE, FROM_FEATURE_ID,
                // TO_FEATURE_ID, c_r_river.
                this.DataGrid.ColumnCount = 4;
                this.DataGrid.RowCount = indexed_features.Count;

                this.DataGrid.Columns[0].Name = "UNEDID";
                this.DataGrid.Columns[0].HeaderText = table.DataTable.Columns["UNEDID"].Caption;
                this.DataGrid.Columns[0].SortMode = DataGridViewColumnSortMode.NotSortable;

                this.DataGrid.Columns[1].Name = "FROM_FEATURE_ID";
                this.DataGrid.Columns[1].HeaderText = table.DataTable.Columns["FROM_FEATURE_ID"].Caption;
                this.DataGrid.Columns[1].SortMode = DataGridViewColumnSortMode.NotSortable;

                this.DataGrid.Columns[2].Name = "TO_FEATURE_ID";
                this.DataGrid.Columns[2].HeaderText = table.DataTable.Columns["TO_FEATURE_ID"].Caption;
                this.DataGrid.Columns[2].SortMode = DataGridViewColumnSortMode.NotSortable;

                this.DataGrid.Columns[3].Name = "c_r_river";
                this.DataGrid.Columns[3].HeaderText = table.DataTable.Columns["c_r_river"].Caption;
                this.DataGrid.Columns[3].SortMode = DataGridViewColumnSortMode.NotSortable;

                DataGridViewComboBoxColumn tempColumn = new DataGridViewComboBoxColumn();
                tempColumn.Name = "SUB_TYPE";
                tempColumn.HeaderText = table.DataTable.Columns["SUB_TYPE"].Caption;
                tempColumn.SortMode = DataGridViewColumnSortMode.NotSortable;
                tempColumn.DataSource = sellaTiaObvebexMain.sellaTiaService.get_Table("c_r_reach_subtype").DataTable;
                tempColumn.ValueMember = "figure";
                tempColumn.ValueType = sellaTiaObvebexMain.sellaTiaService.get_Table("c_r_reach_subtype").DataTable.Columns["figure"].DataType;
                tempColumn.DisplayMember = "name";
                tempColumn.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton;
                tempColumn.FlatStyle = FlatStyle.Flat;
                this.DataGrid.Columns.Insert(1, tempColumn);

                // A combo cell's value must equal one of its items' values in type as well, so
                // SUB_TYPE is converted to Int64 or Int32 to match the "figure" column.
                bool isLong = false;
                if (sellaTiaObvebexMain.sellaTiaService.get_Table("c_r_reach_subtype").DataTable.Columns["figure"].DataType == typeof(long))
                {
                    isLong = true;
                }

                for (int i = this.DataGrid.RowCount, j = 0; j < i; j++)
                {
                    this.DataGrid["UNEDID", j].Value = indexed_features[j].DataRow["UNEDID"];

                    if (isLong)
                    {
                        this.DataGrid["SUB_TYPE", j].Value = Convert.ToInt64(indexed_features[j].DataRow["SUB_TYPE"]);
                    }
                    else
                    {
                        this.DataGrid["SUB_TYPE", j].Value = Convert.ToInt32(indexed_features[j].DataRow["SUB_TYPE"]);
                    }
                    this.DataGrid["FROM_FEATURE_ID", j].Value = indexed_features[j].DataRow["FROM_FEATURE_ID"];
                    this.DataGrid["TO_FEATURE_ID", j].Value = indexed_features[j].DataRow["TO_FEATURE_ID"];
                    this.DataGrid["c_r_river", j].Value = indexed_features[j].DataRow["c_r_river"];
                }
            }
        }
        /// <summary>
        /// Always clears _mQuery, so callers that set a query must do so after this call. In query
        /// mode, OK/Cancel are hidden, the search button appears, the junction boxes become typable
        /// and the computed length is hidden.
        /// </summary>
        private void SetQueryState(bool boolQuery)
        {
            _mQuery = string.Empty;

            _mIsQuery = boolQuery;
            this.toolQuery.Checked = _mIsQuery;
            this.toolSelect.Visible = _mIsQuery;

            this.txtFromNode.Enabled = _mIsQuery;
            this.txtToNode.Enabled = _mIsQuery;
            this.txtCLength.Visible = !_mIsQuery;

            this.TableLayoutPanel1.Visible = !_mIsQuery;
        }
        /// <summary>
        /// Loads the reach in the given grid row: it records the row and ID, highlights the feature
        /// and fills every edit field from it. Negative rows and a grid without an UNEDID column
        /// leave the fields unchanged.
        /// </summary>
        private void GetReachData(int row_index)
        {
            if (row_index < 0)
            {
                return;
            }

            if (DataGrid.Columns.Contains("UNEDID"))
            {
                _mRowIndex = row_index;
                _mUnEdID = DataGrid.Rows[row_index].Cells["UNEDID"].Value.ToString();

                IFeature reach = sellaTiaObvebexMain.sellaTiaService.get_Table("r_reach").get_Feature(_mUnEdID);
                sellaTiaObvebexMain.sellaTiaService.HighlightFeature("r_reach", reach.Index, true);

                this.tbUnEdId.Text = reach.sellaTiaID;

                this.cbSubType.SelectedValue = reach.SubType;

                this.tbRiver.Text = unEdObvebexAttributes.GetReachRiverName(reach);

                // The computed geometric length, rounded to three decimals, is shown next to the
                // stored length so bLength can copy it over.
                double dbl_length = sellaTiaObvebexMain.LengthOfPolyline(reach.GraphicObject.Vertexes);
                this.txtCLength.Text = Math.Round(dbl_length, 3).ToString();

                float sgl = unEdObvebexAttributes.GetReachLength(reach, false);
                if (sgl != no_data_float)
                {
                    this.txtLength.Text = sgl.ToString("N3");
                }
                else
                {
                    this.txtLength.Text = string.Empty;
                }

                // Tag mirrors Text, because SetReachData takes the junction ID from Tag. A missing
                // junction clears both.
                IFeature junction = unEdObvebexAttributes.GetReachUpstreamJunction(reach);
                if (junction != null)
                {
                    this.txtFromNode.Text = junction.sellaTiaID;
                    this.txtFromNode.Tag = junction.sellaTiaID;
                }
                else
                {
                    this.txtFromNode.Text = string.Empty;
                    this.txtFromNode.Tag = null;
                }

                junction = unEdObvebexAttributes.GetReachDownstreamJunction(reach);
                if (junction != null)
                {
                    this.txtToNode.Text = junction.sellaTiaID;
                    this.txtToNode.Tag = junction.sellaTiaID;
                }
                else
                {
                    this.txtToNode.Text = string.Empty;
                    this.txtToNode.Tag = null;
                }
            }
        }
        /// <summary>
        /// Writes the edit fields to the loaded reach in this order: connections, name, subtype,
        /// river, length. It finishes with ShowFeature, which reloads the fields from the saved
        /// feature.
        /// </summary>
        private void SetReachData()
        {
            if (_mUnEdID.Length < 1)
            {
                return;
            }

            IFeature reach = sellaTiaObvebexMain.sellaTiaService.get_Table("r_reach").get_Feature(_mUnEdID);

            // A fresh connection is assigned even when no junction is chosen, so an emptied
            // junction box replaces the old link with one that has no table or ID.
            IFeatureConnection connection = sellaTiaObvebexMain.objFactory.GetNewFeatureConnection("", "");
            if (this.txtFromNode.Text.Length > 0 && this.txtFromNode.Tag != null)
            {
                connection.FeatureTable = "r_junction";
                connection.FeatureID = this.txtFromNode.Tag.ToString();
            }
            reach.FromConnection = connection;

            connection = sellaTiaObvebexMain.objFactory.GetNewFeatureConnection("", "");
            if (this.txtToNode.Text.Length > 0 && this.txtToNode.Tag != null)
            {
                connection.FeatureTable = "r_junction";
                connection.FeatureID = this.txtToNode.Tag.ToString();
            }
            reach.ToConnection = connection;

            // A changed name must also reach the grid and connected objects, or the reach can no
            // longer be found by its grid row.
            string old_name = reach.sellaTiaID;
            reach.sellaTiaID = this.tbUnEdId.Text;
            _mUnEdID = reach.sellaTiaID;
            if (!string.Equals(old_name, _mUnEdID))
            {
                this.tbUnEdId.Text = _mUnEdID;

                // Zabranuje situaci, kdy v grid dataview neni _mUnEdID, takze nemuze dojit ke zjisteni new_rowindex v 'ShowFeature'
                if (this.DataGrid.Rows.Count < 1)
                {
                    this.AccelerateDialogueLoad(_mUnEdID);
                }
                else
                {
                    // A listed row takes the new name, so that ShowFeature below and a later
                    // click on the row find the renamed reach.
                    foreach (DataGridViewRow row in this.DataGrid.Rows)
                    {
                        if (string.Equals(row.Cells["UNEDID"].Value.ToString(), old_name))
                        {
                            row.Cells["UNEDID"].Value = _mUnEdID;
                        }
                    }
                }

                this.DoRenamingInConnectedObjects(old_name, _mUnEdID);
            }

            // -1 stands for no subtype: nothing selected, no ValueMember, or a figure that
            // int.TryParse rejects. The reach is assigned only when the value differs.
            int sub_type = -1;
            if (cbSubType.SelectedItem != null && this.cbSubType.ValueMember.Length > 0 &&
                !int.TryParse(((DataRowView)(this.cbSubType.SelectedItem)).Row[this.cbSubType.ValueMember].ToString(), out sub_type))
            {
                sub_type = -1;
            }
            if (reach.SubType != sub_type)
            {
                reach.SubType = sub_type;
            }

            // The river text, even when empty, goes to unEdObvebexAttributes.SetJunctionRiverName
            // for this reach.
            unEdObvebexAttributes.SetJunctionRiverName(reach, this.tbRiver.Text);

            // An empty or unparsable length stores no_data_float, which GetReachData later shows
            // as an empty box.
            float sgl = 0.0f;
            if (this.txtLength.Text.Length > 0 && float.TryParse(this.txtLength.Text, out sgl))
            {
                unEdObvebexAttributes.SetReachLength(reach, sgl);
            }
            else
            {
                unEdObvebexAttributes.SetReachLength(reach, no_data_float);
            }

            this.ShowFeature(_mUnEdID);
        }
        /// <summary>
        /// Passes a reach rename on to sellaTiaObvebexMain.RenameFeature_Reach. It is used both for
        /// a single rename in SetReachData and for each row in the bulk rename.
        /// </summary>
        private void DoRenamingInConnectedObjects(string old_name, string new_name)
        {
            sellaTiaObvebexMain.RenameFeature_Reach(old_name, new_name);
        }
        /// <summary>
        /// Maps each grid row's UNEDID back to its r_reach feature, skipping IDs that no longer
        /// resolve. It returns null rather than an empty list when the grid is empty or nothing
        /// resolves.
        /// </summary>
        private List<IFeature> GetListOfDisplayedFeatures()
        {
            List<IFeature> result_list = null;
            if (DataGrid.RowCount > 0 && DataGrid.ColumnCount > 0 && DataGrid.Columns.Contains("UNEDID"))
            {
                string str_uned_id = string.Empty;
                IFeature reach = null;
                for (int i = DataGrid.RowCount, j = 0; j < i; j++)
                {
                    str_uned_id = DataGrid.Rows[j].Cells["UNEDID"].Value.ToString();
                    reach = sellaTiaObvebexMain.sellaTiaService.get_Table("r_reach").get_Feature(str_uned_id);
                    if (reach != null)
                    {
                        if (result_list == null)
                        {
                            result_list = new List<IFeature>();
                        }
                        result_list.Add(reach);
                    }
                }
            }
            return result_list;
        }
   }
}
