/*
 * Edits the attributes of the nodes in the v_uzel table through a grid of matching nodes and a
 * panel of fields for the node picked in it. FillGridByTableData builds the grid from a filter,
 * either ENABLED=True plus the query in _mQuery or the selected nodes, and loads row 0 through
 * GetDataUzlu. GetDataUzlu reads that row's UNEDID, highlights the feature and fills the fields
 * from it. Apply then calls SetDataUzlu, which writes the fields back into the same feature and
 * into its grid row. The methods share _mSellaTiaID, _mRowIndex, _mQuery and _mSqlDataGrid.
 * Because SetQueryState empties _mQuery, any query has to be set after that call and before the
 * fill that uses it.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Data;
using sellaTia.TypeLib;
using System.Linq;
namespace sellaTia.Brararex.Voda
{
    /// <summary>
    /// Edit dialog for v_uzel nodes: the grid lists enabled nodes, the upper panel edits the chosen
    /// one, and query mode reuses the same fields as query criteria.
    /// </summary>
    public class sellaTiaObvebexUzel : Form
    {

        /// <summary>
        /// True while the grid is empty and the edit fields act as query criteria. toolQuery_Click
        /// flips it, and SetQueryState mirrors it into the toolbar, the coordinate fields and the
        /// button panel.
        /// </summary>
        private bool _mIsQuery = false;
        /// <summary>
        /// -1 while no grid row is loaded into the edit fields.
        /// </summary>
        private int _mRowIndex = -1;
        /// <summary>
        /// Empty while no node is loaded. Closing and query toggling test it before removing a
        /// highlight.
        /// </summary>
        private string _mSellaTiaID = string.Empty;
        /// <summary>
        /// Column index that ShowFeature uses for FirstDisplayedCell and CurrentCell. Each fill
        /// that reaches the feature lookup resets it to -1, and it becomes 0, the UNEDID column,
        /// only when that fill finds rows.
        /// </summary>
        private int _mFirstVisibleColumnIndex = -1;
        /// <summary>
        /// Extra filter added to ENABLED=True on the next fill.
        /// </summary>
        private string _mQuery = string.Empty;
        /// <summary>
        /// Filter of the last grid fill, reused when marking nodes as selected.
        /// </summary>
        private string _mSqlDataGrid = string.Empty;
        /// <summary>
        /// Set by AccelerateDialogueLoad so Load keeps the one-node grid.
        /// </summary>
        private bool _mAcceleratedLoad = false;

        /// <summary>
        /// Only the controls are created here. The combo box binding and the grid fill come later,
        /// either in the Load handler or in AccelerateDialogueLoad.
        /// </summary>
        public sellaTiaObvebexUzel()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Runs when the form is first shown, with translation, combo binding and grid fill in that
        /// order. An exception in any step is logged and the handler returns normally, so the form
        /// still appears.
        /// </summary>
        private void sellaTiaObvebexUzel_Load(object sender, EventArgs e)
        {
            try
            {
                // The tag is set before UpdateLanguageOfForm runs, so the marker is already on the
                // grid during that pass.
                DataGrid.Tag = "DONOTTRANSLATE";
                // The translation pass runs before PrepareDialogueBeforeDisplay empties the three
                // group titles, so those titles end up empty whatever text this pass gives them.
                unEdObvebexMain.UpdateLanguageOfForm(this);
                // Combo boxes are bound before the grid fill, because the fill loads row 0 and
                // sets their values.
                PrepareDialogueBeforeDisplay();
                // After AccelerateDialogueLoad the grid already holds the one requested node, so
                // the refill is skipped here. SetQueryState would also wipe the query that
                // produced that grid.
                if (!_mAcceleratedLoad)
                {
                    // Leaves query mode and empties _mQuery, so the fill below lists every enabled
                    // node without extra criteria.
                    SetQueryState(false);
                    FillGridByTableData();
                }
                // The one-node filter is dropped once it has been used, so the next refill lists
                // all enabled nodes again.
                if (_mAcceleratedLoad)
                {
                    _mQuery = string.Empty;
                    _mAcceleratedLoad = false;
                }
            }
            catch(Exception ex)
            {
                // Each handler in this class logs errors this way, with the class and method name
                // as the tag, and does not rethrow.
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:sellaTiaObvebexUzel_Load", ex, "");
            }
        }

        private void sellaTiaObvebexUzel_Resize(object sender, EventArgs e)
        {
            try
            {
                // Keeps a 25 px right margin and a 5 px gap above the button panel. The handler is
                // wired to ResizeEnd, so it runs once when the user stops resizing.
                scMain.Width = this.Width - scMain.Left - 25;
                // TableLayoutPanel1 is anchored to the bottom, so after a resize its Top gives the
                // lower limit. With Top 391 and scMain.Top 12, the height is 391 - 12 - 5 = 374.
                scMain.Height = TableLayoutPanel1.Top - scMain.Top - 5;
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:sellaTiaObvebexUzel_Resize", ex, "");
            }
        }

        /// <summary>
        /// Runs on every close path, both btnCancel and the window's close box.
        /// </summary>
        private void sellaTiaObvebexUzel_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                // Removes the highlight of the shown node. This is skipped when no node was
                // loaded.
                if (_mSellaTiaID.Length > 0)
                {
                    // The node is looked up by its id through get_Feature, and its Index is what
                    // HighlightFeature takes. GetDataUzlu makes the same call with true.
                    unEdObvebexMain.unEdService.HighlightFeature("v_uzel", unEdObvebexMain.unEdService.get_Table("v_uzel").get_Feature(_mSellaTiaID).Index, false);
                }
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:sellaTiaObvebexUzel_FormClosing", ex, "");
            }
        }


        /// <summary>
        /// Apply keeps the dialog open and does not set DialogResult. Only btnCancel and the close
        /// box end it.
        /// </summary>
        private void btnApply_Click(object sender, EventArgs e)
        {
            // Nothing is written before a node has been loaded. The property grid is refreshed
            // after the write.
            if (_mSellaTiaID != null && _mSellaTiaID.Length > 0)
            {
                // SetDataUzlu writes to the feature named by _mSellaTiaID and to grid row
                // _mRowIndex, so both must still refer to the same node. A fill resets _mRowIndex,
                // and a rename remaps _mSellaTiaID.
                SetDataUzlu();
                unEdObvebexMain.unEdService.UpdatePropertyGrid();
            }
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // btnCancel also has DialogResult.Cancel from InitializeComponent. Setting it here and
            // calling Close also ends the form when it was opened with Show rather than
            // ShowDialog.
            DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// Runs on every selection change, including those made by code in GetDataUzlu, so loading
        /// a node also switches the visible group.
        /// </summary>
        private void cbSubType_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The three groups sit at the same place in the panel. All of them are hidden first,
            // and at most the one for subtype 2, 3 or 4 is shown; none while no subtype is chosen.
            gb2.Visible = false;
            gb3.Visible = false;
            gb4.Visible = false;
            // SelectedItem is a DataRowView because the combo is bound to a DataTable. With no
            // selection, the null-conditional yields null and Convert.ToInt64(null) gives 0, which
            // falls to the default branch.
            long sub_type = Convert.ToInt64(((DataRowView)cbSubType.SelectedItem)?.Row["hodnota"]);
            switch (sub_type)
            {
                // Subtype values outside 2, 3 and 4, such as 1, reach the default branch and leave
                // every group hidden.
                case 2: { gb2.Visible = true; break; }
                case 3: { gb3.Visible = true; break; }
                case 4: { gb4.Visible = true; break; }
                default: { break; }
            }

        }

        /// <summary>
        /// Lets the user pick a demand pattern from a modal list of c_data rows and copies the
        /// chosen id into the read-only pattern field.
        /// </summary>
        private void btnDemandPattern_Click(object sender, EventArgs e)
        {
            try
            {
                sellaTia.Common.sellaTiaList ListaPrvek = new sellaTia.Common.sellaTiaList();
                ListaPrvek.Text = unEdObvebexMain.UpdateLanguageOfTextItem("list_of_patterns");
                // The enum member is cast to int, so the filter compares typ with its number
                // rather than with the member name.
                ListaPrvek.ListAllFeatures("c_data", "nazev", string.Format("typ={0}", (int)sellaTia.Common.enumDataType.Pattern), null);
                // The current value is preselected in the list.
                if (txtDemandPattern.Text.Length > 0)
                {
                    ListaPrvek.SetSelectedByListedText(txtDemandPattern.Text);
                }
                // ShowDialog(this) makes the list modal and owned by this dialog, so the result
                // checks below run only after the list has closed.
                ListaPrvek.ShowDialog(this);
                // OK without a selection clears the field, and cancelling leaves it unchanged. The
                // text box is disabled, so this list is the only way to set the value.
                if (ListaPrvek.DialogResult == DialogResult.OK)
                {
                    if (ListaPrvek.SelectedIndex > -1)
                    {
                        // Unlike the pressure zone and district pickers, this one stores
                        // SelectedSellatiaID rather than reading nazev from a table row by index.
                        txtDemandPattern.Text = ListaPrvek.SelectedSellatiaID;
                    }
                    else
                    {
                        txtDemandPattern.Text = string.Empty;
                    }
                }
                // Dispose is called explicitly because a form shown with ShowDialog is not
                // disposed when it closes.
                ListaPrvek.Close();
                ListaPrvek.Dispose();
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:btnDemandPattern_Click", ex, "");
            }
        }
        /// <summary>
        /// Same picker flow as btnDemandPattern_Click, over c_tlakove_pasmo and without a filter.
        /// The field receives the nazev text of the chosen row.
        /// </summary>
        private void btnPressureZone_Click(object sender, EventArgs e)
        {
            try
            {
                sellaTia.Common.sellaTiaList ListaPrvek = new sellaTia.Common.sellaTiaList();
                ListaPrvek.Text = unEdObvebexMain.UpdateLanguageOfTextItem("list_of_pressure_zones");
                ListaPrvek.ListAllFeatures("c_tlakove_pasmo", "nazev", null, null);
                if (txtPressureZone.Text.Length > 0)
                {
                    // The current zone name is preselected, so OK without a change writes back the
                    // same text.
                    ListaPrvek.SetSelectedByListedText(txtPressureZone.Text);
                }
                ListaPrvek.ShowDialog(this);
                if (ListaPrvek.DialogResult == DialogResult.OK)
                {
                    // The selected index is used directly as a row index into c_tlakove_pasmo, so
                    // the list must show the rows in table order.
                    if (ListaPrvek.SelectedIndex > -1)
                    {
                        txtPressureZone.Text = unEdObvebexMain.unEdService.get_Table("c_tlakove_pasmo").DataTable.Rows[ListaPrvek.SelectedIndex]["nazev"].ToString();
                    }
                    else
                    {
                        txtPressureZone.Text = string.Empty;
                    }
                }
                ListaPrvek.Close();
                ListaPrvek.Dispose();
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:btnPressureZone_Click", ex, "");
            }
        }

        /// <summary>
        /// Same picker flow over c_oblast. The list title uses the list_of_streets text item, and
        /// the field receives the nazev of the chosen row.
        /// </summary>
        private void btnDistrict_Click(object sender, EventArgs e)
        {
            try
            {
                sellaTia.Common.sellaTiaList ListaPrvek = new sellaTia.Common.sellaTiaList();
                ListaPrvek.Text = unEdObvebexMain.UpdateLanguageOfTextItem("list_of_streets");
                ListaPrvek.ListAllFeatures("c_oblast", "nazev", null, null);
                if (txtDistrict.Text.Length > 0)
                {
                    ListaPrvek.SetSelectedByListedText(txtDistrict.Text);
                }
                ListaPrvek.ShowDialog(this);
                if (ListaPrvek.DialogResult == DialogResult.OK)
                {
                    // The selected index is used directly as a row index into c_oblast, so the
                    // list must show the rows in table order.
                    if (ListaPrvek.SelectedIndex > -1)
                    {
                        txtDistrict.Text = unEdObvebexMain.unEdService.get_Table("c_oblast").DataTable.Rows[ListaPrvek.SelectedIndex]["nazev"].ToString();
                    }
                    else
                    {
                        txtDistrict.Text = string.Empty;
                    }
                }
                ListaPrvek.Close();
                ListaPrvek.Dispose();
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:btnDistrict_Click", ex, "");
            }
        }

        /// <summary>
        /// The clicked row becomes the loaded node. GetDataUzlu overwrites every field, so edits
        /// that were not applied are dropped.
        /// </summary>
        private void DataGrid_CellMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            GetDataUzlu(e.RowIndex);
        }

        /// <summary>
        /// The grid's ClipboardCopyMode is EnableWithoutHeaderText, which matches this copy.
        /// </summary>
        private void DataGrid_KeyUp(object sender, KeyEventArgs e)
        {
            // Ctrl+C copies the grid content without header text.
            if (e.KeyCode == Keys.C && e.Control)
            {
                unEdObvebexMain.DataGridViewCopyData(DataGrid);
            }
        }

        /// <summary>
        /// Toggles between edit mode and query mode and removes the current highlight first.
        /// </summary>
        private void toolQuery_Click(object sender, EventArgs e)
        {
            try
            {
                // The highlight of the last shown node is removed before the grid content changes.
                if (_mSellaTiaID.Length > 0)
                {
                    unEdObvebexMain.unEdService.HighlightFeature("v_uzel", unEdObvebexMain.unEdService.get_Table("v_uzel").get_Feature(_mSellaTiaID).Index, false);
                }
                // Leaving query mode refills the grid. Entering it empties the grid and the fields
                // so they serve as the query form.
                if (_mIsQuery)
                {
                    _mIsQuery = false;
                    // _mQuery was emptied by SetQueryState when query mode began, so unless
                    // AccelerateDialogueLoad set a query in the meantime, this refill lists the
                    // enabled nodes without extra criteria.
                    FillGridByTableData();
                }
                else
                {
                    _mIsQuery = true;
                    // Emptying the id makes btnApply, FormClosing and SetDataUzlu treat the dialog
                    // as having no loaded node while in query mode.
                    _mSellaTiaID = string.Empty;
                    DataGrid.DataSource = null;
                    // DataSource is cleared before RowCount is set, because a DataGridView does
                    // not accept a RowCount while it is data-bound.
                    DataGrid.RowCount = 0;
                    txtSellaTiaID.Text = string.Empty;
                    txtXCoor.Text = string.Empty;
                    txtYCoor.Text = string.Empty;
                    txtElevation.Text = string.Empty;
                    txtTerrain.Text = string.Empty;
                    txtOverpressure.Text = string.Empty;
                    txtPressureZone.Text = string.Empty;
                    txtDistrict.Text = string.Empty;
                    txtYear.Text = string.Empty;
                    txtNote.Text = string.Empty;
                    unEdObvebexMain.ClearComboBox(cbSubType);
                    unEdObvebexMain.ClearComboBox(cbState);
                    // The subtype-specific fields are emptied as well, so no value from the last
                    // node shows while the fields serve as a query form.
                    txtDemand.Text = string.Empty;
                    txtFlowCoef.Text = string.Empty;
                    txtDiameter.Text = string.Empty;
                    txtCompValue.Text = string.Empty;
                    unEdObvebexMain.ClearComboBox(cbStatus);
                }
                // Applies the new mode to the toolbar and fields in both branches, and empties
                // _mQuery each time.
                SetQueryState(_mIsQuery);
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:toolQuery_Click", ex, "");
            }
        }
        /// <summary>
        /// Builds a filter string from the query fields, refills the grid with it and returns to
        /// edit mode.
        /// </summary>
        private void toolSelect_Click(object sender, EventArgs e)
        {
            try
            {
                _mQuery = string.Empty;
                // Criteria from non-empty fields are joined with " and ", and each field is
                // cleared once it has been read. Fields not read here take no part in the query.
                string[] sArr = { "=", ">", "<" };

                if (txtSellaTiaID.Text.Length > 0)
                {
                    if (_mQuery.Length > 0) { _mQuery = _mQuery + " and "; }
                    // Doubling single quotes keeps a name such as O'K inside the pattern as
                    // 'O''K'.
                    _mQuery = _mQuery + string.Format("UNEDID like '{0}'", txtSellaTiaID.Text.Replace("'", "''"));
                }
                txtSellaTiaID.Text = string.Empty;

                // A value is used only when its first character is =, > or <. The length test
                // guards Substring against an empty field.
                if (txtElevation.Text.Length > 0 && sArr.Contains(txtElevation.Text.Substring(0, 1)))
                {
                    if (_mQuery.Length > 0) { _mQuery = _mQuery + " and "; }
                    // The typed sign stays in the text, so >250 becomes dno>250 and =0 becomes
                    // dno=0.
                    _mQuery = _mQuery + string.Format("dno{0}", txtElevation.Text);
                }
                txtElevation.Text = string.Empty;

                if (txtTerrain.Text.Length > 0 && sArr.Contains(txtTerrain.Text.Substring(0, 1)))
                {
                    if (_mQuery.Length > 0) { _mQuery = _mQuery + " and "; }
                    _mQuery = _mQuery + string.Format("teren{0}", txtTerrain.Text);
                }
                txtTerrain.Text = string.Empty;

                if (txtOverpressure.Text.Length > 0 && sArr.Contains(txtOverpressure.Text.Substring(0, 1)))
                {
                    if (_mQuery.Length > 0) { _mQuery = _mQuery + " and "; }
                    _mQuery = _mQuery + string.Format("pretlak{0}", txtOverpressure.Text);
                }
                txtOverpressure.Text = string.Empty;

                if (txtYear.Text.Length > 0 && sArr.Contains(txtYear.Text.Substring(0, 1)))
                {
                    if (_mQuery.Length > 0) { _mQuery = _mQuery + " and "; }
                    // Only the first character is tested, so >=2000 passes and becomes rok>=2000.
                    _mQuery = _mQuery + string.Format("rok{0}", txtYear.Text);
                }
                txtYear.Text = string.Empty;

                if (txtNote.Text.Length > 0)
                {
                    if (_mQuery.Length > 0) { _mQuery = _mQuery + " and "; }
                    // Single quotes are doubled the same way as for the id, so the text stays
                    // inside the quoted pattern.
                    _mQuery = _mQuery + string.Format("poznamka like '{0}'", txtNote.Text.Replace("'", "''"));
                }
                txtNote.Text = string.Empty;

                if (cbSubType.SelectedIndex > -1)
                {
                    if (_mQuery.Length > 0) { _mQuery = _mQuery + " and "; }
                    // SelectedValue is inserted unquoted as a numeric key.
                    _mQuery = _mQuery + string.Format("SUB_TYPE={0}", cbSubType.SelectedValue);
                }
                unEdObvebexMain.ClearComboBox(cbSubType);

                if (cbState.SelectedIndex > -1)
                {
                    if (_mQuery.Length > 0) { _mQuery = _mQuery + " and "; }
                    // The state key is inserted unquoted, like SUB_TYPE, and compared with c_stav.
                    _mQuery = _mQuery + string.Format("c_stav={0}", cbState.SelectedValue);
                }
                unEdObvebexMain.ClearComboBox(cbState);

                // With name U% and elevation >250, _mQuery is UNEDID like 'U%' and dno>250, and
                // the fill turns it into ENABLED=True and UNEDID like 'U%' and dno>250.
                FillGridByTableData();
                // FillGridByTableData must run before SetQueryState(false), because SetQueryState
                // empties _mQuery and the grid would then list every enabled node instead of the
                // query result.
                SetQueryState(false);
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:toolSelect_Click", ex, "");
            }
        }
        /// <summary>
        /// Lists the nodes that are both selected and enabled, and leaves query mode first.
        /// </summary>
        private void toolDataIn_Click(object sender, EventArgs e)
        {
            try
            {
                SetQueryState(false);
                // Lists only nodes that are both selected and enabled. _mQuery takes no part in
                // this mode.
                FillGridByTableData(true);
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:toolDataIn_Click", ex, "");
            }
        }
        private void toolDataOut_Click(object sender, EventArgs e)
        {
            try
            {
                // Marks every node matching the filter of the last grid fill, without clearing
                // other selections, then redraws. Before the first fill the filter is empty and
                // nothing happens.
                if (_mSqlDataGrid.Length > 0)
                {
                    // The filter is the one the grid was built from, so the nodes marked are those
                    // it matches now, which are the listed nodes if the table has not changed
                    // since the fill.
                    List<IFeature> ListOfFeatures = unEdObvebexMain.unEdService.get_Table("v_uzel").SelectFeatures(_mSqlDataGrid);
                    if (ListOfFeatures.Count > 0)
                    {
                        for (int i = 0, loopTo = ListOfFeatures.Count - 1; i <= loopTo; i++)
                            ListOfFeatures[i].Selected = true;
                    }
                    // The redraw runs even when no feature matched.
                    unEdObvebexMain.unEdService.Redraw();
                }
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:toolDataOut_Click", ex, "");
            }
        }
        /// <summary>
        /// Renames the nodes matched by the grid's filter in one pass through RenameListOfFeatures.
        /// It then carries the new names into the loaded id, the grid cells and the relation data.
        /// </summary>
        private void toolDataRename_Click(object sender, EventArgs e)
        {
            if (DataGrid.DataSource != null)
            {
                string Filtr = ((BindingSource)DataGrid.DataSource).Filter;
                // SelectFeatures decides which nodes are renamed. The row-count test below checks
                // that the grid and this set have the same size before any cell is touched.
                List<IFeature> ListOfFeatures = unEdObvebexMain.unEdService.get_Table("v_uzel").SelectFeatures(Filtr);
                if (ListOfFeatures != null && ListOfFeatures.Count > 0)
                {
                    List<string> ListOfOldNames = null;
                    // The returned old names run parallel to ListOfFeatures: the name at index j
                    // belonged to the feature at j. A null list is taken to mean that no renaming
                    // happened.
                    unEdObvebexMain.RenameListOfFeatures(this, ref ListOfFeatures, ref ListOfOldNames);
                    if (ListOfOldNames != null)
                    {
                        if (_mSellaTiaID.Length > 0)
                        {
                            // The current node's id is remapped so later lookups by _mSellaTiaID
                            // find it under its new name.
                            int j = ListOfOldNames.IndexOf(_mSellaTiaID);
                            if (j > -1)
                                _mSellaTiaID = ListOfFeatures[j].sellaTiaID;
                        }
                        // Grid cells are rewritten only when the grid row count equals the renamed
                        // set. Relation data is renamed for each matching row.
                        if (DataGrid.RowCount == ListOfFeatures.Count)
                        {
                            int j = 0;
                            for (int i = 0, loopTo = DataGrid.RowCount - 1; i <= loopTo; i++)
                            {
                                // Each grid id is looked up among the old names. For ids A and B
                                // renamed to A1 and B1, the row holding B gets j = 1 and its cell
                                // becomes B1.
                                j = ListOfOldNames.IndexOf(DataGrid["UNEDID", i].Value.ToString());
                                if (j > -1)
                                {
                                    DoRenamingInConnectedObjects(ListOfOldNames[j], ListOfFeatures[j].sellaTiaID);
                                    DataGrid["UNEDID", i].Value = ListOfFeatures[j].sellaTiaID;
                                }
                            }
                        }
                        // Reloads the current row so the edit fields show the new name.
                        if (_mRowIndex > -1)
                        {
                            GetDataUzlu(_mRowIndex);
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Opens the dialog on one node. It fills the grid with that node alone and sets
        /// _mAcceleratedLoad so the Load handler keeps this grid. ShowFeature or the Load handler
        /// later drops the one-node filter.
        /// </summary>
        public void AccelerateDialogueLoad(string sellatia_id)
        {
            if (!Visible)
            {
                // When the dialog is not yet visible the query state is reset here. The Load
                // handler then skips its own reset because _mAcceleratedLoad is set.
                SetQueryState(false);
            }
            _mAcceleratedLoad = true;
            // _mQuery is set after SetQueryState, which always empties it. Single quotes are
            // doubled and a null id becomes empty, so the id A'1 gives the filter UNEDID = 'A''1'.
            _mQuery = string.Format("UNEDID = '{0}'", (sellatia_id ?? string.Empty).Replace("'", "''"));
            // The fill combines this filter with ENABLED=True, so the grid holds the node only if
            // it is enabled. Row 0 is then loaded into the fields.
            FillGridByTableData();
        }
        /// <summary>
        /// Scrolls to, selects and loads the grid row whose UNEDID equals the id, then drops any
        /// one-node filter left by AccelerateDialogueLoad.
        /// </summary>
        public void ShowFeature(string sellatia_id)
        {
            // The match is ordinal and case-sensitive. With no match, or with more than one, the
            // grid is left as it is.
            var rows = from r in DataGrid.Rows.Cast<DataGridViewRow>() where string.Equals(r.Cells["UNEDID"].Value.ToString(), sellatia_id) select r;
            if (rows.Count() == 1)
            {
                int rowIndex = rows.First().Index;
                // The row is scrolled into view before FirstDisplayedCell and CurrentCell point at
                // its id cell.
                DataGrid.FirstDisplayedScrollingRowIndex = rowIndex;
                // _mFirstVisibleColumnIndex is 0 only after a fill that produced rows.
                DataGrid.FirstDisplayedCell = DataGrid.Rows[rowIndex].Cells[_mFirstVisibleColumnIndex];
                DataGrid.CurrentCell = DataGrid.Rows[rowIndex].Cells[_mFirstVisibleColumnIndex];
                // GetDataUzlu is called directly because setting CurrentCell from code raises no
                // CellMouseClick.
                GetDataUzlu(rowIndex);
                DataGrid.Focus();
            }
            // This is the same reset as in the Load handler, for the case where the dialog was
            // already shown.
            if (_mAcceleratedLoad)
            {
                _mQuery = string.Empty;
                _mAcceleratedLoad = false;
            }
        }
        /// <summary>
        /// When the id matches the loaded node, ShowFeature finds its row again and reloads the
        /// fields, which replaces any edits not yet applied.
        /// </summary>
        public void RefreshFeatureData(string sellatia_id)
        {
            // Only the node currently in the edit fields is reloaded.
            if (string.Equals(_mSellaTiaID, sellatia_id))
            {
                ShowFeature(sellatia_id);
            }
        }
        /// <summary>
        /// Binds the three lookup combo boxes to their tables, with hodnota as the value and nazev
        /// as the display text, then empties the group titles.
        /// </summary>
        private void PrepareDialogueBeforeDisplay()
        {
            try
            {
                // inicializace comboBoxu pro typy komponent
                cbSubType.Items.Clear();
                // Items are cleared before binding, since a data-bound ComboBox does not allow its
                // Items to be changed.
                cbSubType.DataSource = unEdObvebexMain.unEdService.get_Table("c_v_uzel_subtype").DataTable;
                cbSubType.ValueMember = "hodnota";
                cbSubType.DisplayMember = "nazev";

                // inicializace comboBoxu pro stav
                cbState.Items.Clear();
                // cbState and cbStatus are bound the same way, so the SelectedValue assignments in
                // GetDataUzlu are matched against hodnota keys.
                cbState.DataSource = unEdObvebexMain.unEdService.get_Table("c_stav").DataTable;
                cbState.ValueMember = "hodnota";
                cbState.DisplayMember = "nazev";

                // inicializace comboBoxu pro stav uzávěru
                cbStatus.Items.Clear();
                cbStatus.DataSource = unEdObvebexMain.unEdService.get_Table("c_status").DataTable;
                cbStatus.ValueMember = "hodnota";
                cbStatus.DisplayMember = "nazev";

                // Group titles are emptied so the designer placeholder text does not show.
                gb2.Text = string.Empty;
                gb3.Text = string.Empty;
                gb4.Text = string.Empty;
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:PrepareDialogueBeforeDisplay", ex, "");
            }
        }
        /// <summary>
        /// Rebuilds the grid from v_uzel using either the selected nodes or ENABLED=True plus
        /// _mQuery.
        /// </summary>
        private void FillGridByTableData(bool boolSelectedRecords = false)
        {
            // Any exception stops the fill where it happened, and the grid keeps whatever columns
            // and rows were created up to that point.
            try
            {
                // These are reset first. With no columns or no matching nodes the grid stays empty
                // and no row is loaded, while the edit fields keep their previous values.
                _mRowIndex = -1;
                // _mSqlDataGrid is cleared first, so toolDataOut_Click does nothing if this fill
                // ends before a filter is set.
                _mSqlDataGrid = string.Empty;
                IFeatureTable FeatureTable = unEdObvebexMain.unEdService.get_Table("v_uzel");
                DataGrid.DataSource = null;
                // ColumnCount 0 removes the columns of the previous fill, including the SUB_TYPE
                // combo column, so the column can be inserted again without a duplicate name.
                DataGrid.ColumnCount = 0;
                DataGrid.RowCount = 0;
                if (FeatureTable.DataTable.Columns.Count > 0)
                {
                    // Selected mode ignores _mQuery. Otherwise the query is added to ENABLED=True,
                    // e.g. ENABLED=True and UNEDID = 'U1'.
                    if (boolSelectedRecords)
                    {
                        _mSqlDataGrid = "SELECTED=True and ENABLED=True";
                    }
                    else
                    {
                        _mSqlDataGrid = "ENABLED=True";
                        if (_mQuery.Length > 0) { _mSqlDataGrid = _mSqlDataGrid + " and " + _mQuery; }
                    }
                    _mFirstVisibleColumnIndex = -1;
                    // The filter is built, and is kept in _mSqlDataGrid for toolDataOut_Click,
                    // before the result is known, so it is kept even when no node matches.
                    List<IFeature> lstFeature = FeatureTable.SelectFeatures(_mSqlDataGrid);
                    if (lstFeature != null && lstFeature.Count > 0)
                    {
                        // Three text columns are created first and the combo column is added after
                        // them, so the grid ends with four columns.
                        DataGrid.ColumnCount = 3;
                        // RowCount creates one unbound row per feature, and row i shows
                        // lstFeature[i].
                        DataGrid.RowCount = lstFeature.Count;
                        DataGrid.Columns[0].Name = "UNEDID";
                        DataGrid.Columns[0].HeaderText = FeatureTable.DataTable.Columns["UNEDID"].Caption;
                        // Sorting is disabled so grid rows keep the order of lstFeature and
                        // _mRowIndex keeps naming the same node.
                        DataGrid.Columns[0].SortMode = DataGridViewColumnSortMode.NotSortable;
                        // ostatni zobrazene sloupce
                        DataGrid.Columns[1].Name = "dno";
                        DataGrid.Columns[1].HeaderText = FeatureTable.DataTable.Columns["dno"].Caption;
                        DataGrid.Columns[1].SortMode = DataGridViewColumnSortMode.NotSortable;
                        DataGrid.Columns[2].Name = "teren";
                        DataGrid.Columns[2].HeaderText = FeatureTable.DataTable.Columns["teren"].Caption;
                        DataGrid.Columns[2].SortMode = DataGridViewColumnSortMode.NotSortable;

                        DataGridViewComboBoxColumn col = new DataGridViewComboBoxColumn();
                        col.Name = "SUB_TYPE";
                        col.HeaderText = FeatureTable.DataTable.Columns["SUB_TYPE"].Caption;
                        col.SortMode = DataGridViewColumnSortMode.NotSortable;
                        col.DataSource = unEdObvebexMain.unEdService.get_Table("c_v_uzel_subtype").DataTable;
                        col.ValueMember = "hodnota";
                        col.ValueType = unEdObvebexMain.unEdService.get_Table("c_v_uzel_subtype").DataTable.Columns["hodnota"].DataType;
                        col.DisplayMember = "nazev";
                        // The grid is edited only from code (EditMode EditProgrammatically), so
                        // the drop-down button only shows the subtype name.
                        col.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton;
                        col.FlatStyle = FlatStyle.Flat;
                        // The combo column is inserted at index 1, which gives the order UNEDID,
                        // SUB_TYPE, dno, teren. Cells are addressed by name, so the position only
                        // affects display.
                        DataGrid.Columns.Insert(1, col);
                        // Column 0 is still UNEDID after the insert, so ShowFeature's column index
                        // points at the id cell.
                        _mFirstVisibleColumnIndex = 0;

                        bool boolTypeCode;
                        // A combo box column matches a cell value against its lookup rows only
                        // when the value has the column's ValueType. SUB_TYPE is therefore
                        // converted to Int64 or Int32 to follow the type of hodnota.
                        if (unEdObvebexMain.unEdService.get_Table("c_v_uzel_subtype").DataTable.Columns["hodnota"].DataType == typeof(long))
                        {
                            boolTypeCode = true;
                        }
                        else
                        {
                            boolTypeCode = false;
                        }

                        double dblValue;
                        for (int i = 0, loopTo1 = DataGrid.RowCount - 1; i <= loopTo1; i++)
                        {
                            // The id is copied as the raw DataRow value. Later code reads it back
                            // with Value.ToString.
                            DataGrid.Rows[i].Cells["UNEDID"].Value = lstFeature[i].DataRow["UNEDID"];
                            if (boolTypeCode)
                            {
                                // Convert.ToInt64 or Convert.ToInt32 throws on a DBNull SUB_TYPE.
                                // That ends the loop and reaches the catch below, and
                                // GetDataUzlu(0) is then not called.
                                DataGrid.Rows[i].Cells["SUB_TYPE"].Value = Convert.ToInt64(lstFeature[i].DataRow["SUB_TYPE"]);
                            }
                            else
                            {
                                DataGrid.Rows[i].Cells["SUB_TYPE"].Value = Convert.ToInt32(lstFeature[i].DataRow["SUB_TYPE"]);
                            }
                            // Elevation and terrain go through the attribute getters rather than
                            // the DataRow, so the int.MaxValue test below covers values that are
                            // not set.
                            dblValue = sellaTiaObvebexAttributes.GetNodeElevation(lstFeature[i]);
                            // The attribute getters return int.MaxValue for a value that is not
                            // set, and such a value shows as an empty cell. A set value is rounded
                            // and formatted with N3, so 1234.5 becomes 1,234.500 under en-US.
                            if (dblValue != int.MaxValue)
                            {
                                DataGrid.Rows[i].Cells["dno"].Value = Math.Round(dblValue, 3).ToString("N3");
                            }
                            else
                            {
                                DataGrid.Rows[i].Cells["dno"].Value = null;
                            }
                            dblValue = sellaTiaObvebexAttributes.GetNodeTerrain(lstFeature[i]);
                            if (dblValue != int.MaxValue)
                            {
                                DataGrid.Rows[i].Cells["teren"].Value = Math.Round(dblValue, 3).ToString("N3");
                            }
                            else
                            {
                                DataGrid.Rows[i].Cells["teren"].Value = null;
                            }
                        }
                    }
                }
                // After each fill, the first row is loaded into the edit fields.
                if (DataGrid.RowCount > 0)
                {
                    GetDataUzlu(0);
                }
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:FillGridByTableData", ex, "");
            }
        }

        /// <summary>
        /// Switches every mode-dependent control in one place. toolQuery_Click, toolSelect_Click,
        /// toolDataIn_Click, AccelerateDialogueLoad and the Load handler all go through it.
        /// </summary>
        private void SetQueryState(bool boolQuery)
        {
            // Every call empties _mQuery, so a caller that needs a query must set it after this
            // call.
            _mQuery = string.Empty;
            _mIsQuery = boolQuery;
            // toolQuery shows as pressed for as long as query mode is on.
            toolQuery.Checked = _mIsQuery;
            // In query mode the coordinates are disabled and the Apply/Close panel is hidden, so
            // fields holding query criteria cannot be written back into a node.
            toolSelect.Visible = _mIsQuery;
            txtXCoor.Enabled = !_mIsQuery;
            txtYCoor.Enabled = !_mIsQuery;
            TableLayoutPanel1.Visible = !_mIsQuery;
        }

        /// <summary>
        /// Loads the node in the given grid row into the edit fields and highlights it.
        /// </summary>
        private void GetDataUzlu(int row_index)
        {
            try
            {
                // _mRowIndex is set before the lookup, so it names this row even if a later step
                // throws.
                _mRowIndex = row_index;
                // A fill that found no nodes leaves the grid without columns, and in that case no
                // field changes here.
                if (DataGrid.Columns.Contains("UNEDID"))
                {
                    // The row's UNEDID becomes the key for later writes and for removing the
                    // highlight on close.
                    _mSellaTiaID = DataGrid.Rows[row_index].Cells["UNEDID"].Value.ToString();
                    // The node is looked up by id rather than by row position, so the feature
                    // table and the grid do not have to share an order.
                    IFeature ZvolenyPrvek = unEdObvebexMain.unEdService.get_Table("v_uzel").get_Feature(_mSellaTiaID);
                    unEdObvebexMain.unEdService.HighlightFeature("v_uzel", ZvolenyPrvek.Index, true);
                    txtSellaTiaID.Text = ZvolenyPrvek.sellaTiaID;
                    // typ uzlu
                    int intType = ZvolenyPrvek.SubType;
                    unEdObvebexMain.ClearComboBox(cbSubType);
                    cbSubType.SelectedValue = intType;
                    // A node's position is its first vertex, shown to 3 decimals.
                    txtXCoor.Text = Math.Round(ZvolenyPrvek.GraphicObject.Vertexes[0].X, 3).ToString();
                    txtYCoor.Text = Math.Round(ZvolenyPrvek.GraphicObject.Vertexes[0].Y, 3).ToString();
                    // dno
                    double dblValue = sellaTiaObvebexAttributes.GetNodeElevation(ZvolenyPrvek);
                    if (dblValue != int.MaxValue)
                    {
                        txtElevation.Text = Math.Round(dblValue, 3).ToString();
                    }
                    else
                    {
                        txtElevation.Text = string.Empty;
                    }
                    dblValue = sellaTiaObvebexAttributes.GetNodeTerrain(ZvolenyPrvek);
                    if (dblValue != int.MaxValue)
                    {
                        txtTerrain.Text = Math.Round(dblValue, 3).ToString();
                    }
                    else
                    {
                        txtTerrain.Text = string.Empty;
                    }
                    dblValue = sellaTiaObvebexAttributes.GetNodeDesiredOverpressure(ZvolenyPrvek);
                    if (dblValue != int.MaxValue)
                    {
                        txtOverpressure.Text = Math.Round(dblValue, 3).ToString();
                    }
                    else
                    {
                        txtOverpressure.Text = string.Empty;
                    }
                    // The pressure zone and district are stored as text and shown unchanged. Their
                    // pickers write the same nazev text back.
                    txtPressureZone.Text = sellaTiaObvebexAttributes.GetNodePressureZone(ZvolenyPrvek);
                    txtDistrict.Text = sellaTiaObvebexAttributes.GetNodeDistrict(ZvolenyPrvek);
                    // intType is reused for the building year, which is shown without rounding.
                    intType = sellaTiaObvebexAttributes.GetNodeBuildingYear(ZvolenyPrvek);
                    if (intType != int.MaxValue)
                    {
                        txtYear.Text = intType.ToString();
                    }
                    else
                    {
                        txtYear.Text = string.Empty;
                    }
                    intType = sellaTiaObvebexAttributes.GetNodeState(ZvolenyPrvek);
                    unEdObvebexMain.ClearComboBox(cbState);
                    if (intType != int.MaxValue)
                    {
                        cbState.SelectedValue = intType;
                    }
                    else
                    {
                        cbState.SelectedValue = -1;
                    }
                    txtNote.Text = sellaTiaObvebexAttributes.GetNodeNote(ZvolenyPrvek);
                    // spotřeba / potrubí vysekající se z otevřeného konce
                    dblValue = sellaTiaObvebexAttributes.GetNodeDemand(ZvolenyPrvek);
                    if (dblValue != int.MaxValue)
                    {
                        // Demand, flow coefficient and computation value keep 5 decimals, e.g.
                        // 0.1234567 shows as 0.12346. The other values keep 3.
                        txtDemand.Text = Math.Round(dblValue, 5).ToString();
                    }
                    else
                    {
                        txtDemand.Text = string.Empty;
                    }
                    // The pattern id is shown as stored. btnDemandPattern_Click is the only place
                    // where the user can change it.
                    txtDemandPattern.Text = sellaTiaObvebexAttributes.GetNodeDemandPattern(ZvolenyPrvek);
                    // Koeficient průtoku pro výpustě
                    dblValue = sellaTiaObvebexAttributes.GetNodeFlowCoeff(ZvolenyPrvek);
                    if (dblValue != int.MaxValue)
                    {
                        txtFlowCoef.Text = Math.Round(dblValue, 5).ToString();
                    }
                    else
                    {
                        txtFlowCoef.Text = string.Empty;
                    }
                    // Průměr uzávěru
                    dblValue = sellaTiaObvebexAttributes.GetNodeValveDiameter(ZvolenyPrvek);
                    if (dblValue != int.MaxValue)
                    {
                        txtDiameter.Text = Math.Round(dblValue, 3).ToString();
                    }
                    else
                    {
                        txtDiameter.Text = string.Empty;
                    }
                    // Hodnota uzávěru pro výpočet
                    dblValue = sellaTiaObvebexAttributes.GetNodeCompValue(ZvolenyPrvek);
                    if (dblValue != int.MaxValue)
                    {
                        txtCompValue.Text = Math.Round(dblValue, 5).ToString();
                    }
                    else
                    {
                        txtCompValue.Text = string.Empty;
                    }
                    // Stav uzávěru
                    intType = sellaTiaObvebexAttributes.GetNodeValveStatus(ZvolenyPrvek);
                    unEdObvebexMain.ClearComboBox(cbStatus);
                    if (intType != int.MaxValue)
                    {
                        cbStatus.SelectedValue = intType;
                    }
                    else
                    {
                        cbStatus.SelectedValue = -1;
                    }
                }
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:GetDataUzlu", ex, "");
            }
        }
        /// <summary>
        /// Writes the edit fields back into the loaded node and mirrors the changed values into its
        /// grid row.
        /// </summary>
        private void SetDataUzlu()
        {
            // Returns at once when no node is loaded, as in query mode, where _mSellaTiaID is
            // emptied.
            if (_mSellaTiaID.Length < 1)
            {
                return;
            }
            try
            {
                int intType = -1;
                double dblValue = 0d;
                // The node is fetched under the id loaded last, before any rename below takes
                // effect.
                IFeature ZvolenyPrvek = unEdObvebexMain.unEdService.get_Table("v_uzel").get_Feature(_mSellaTiaID);
                // The old name is kept to detect a rename and to move relation data to the new
                // name.
                string strOldName = ZvolenyPrvek.sellaTiaID;
                // název uzlu
                ZvolenyPrvek.sellaTiaID = txtSellaTiaID.Text;
                _mSellaTiaID = ZvolenyPrvek.sellaTiaID;
                // The field is rewritten from the feature, so it shows the name the feature
                // actually holds after the assignment.
                txtSellaTiaID.Text = _mSellaTiaID;
                // A new name goes to the grid row and to the node's relation data, as in
                // toolDataRename_Click, so that a later click on the row finds the node.
                if (!string.Equals(strOldName, _mSellaTiaID))
                {
                    DataGrid.Rows[_mRowIndex].Cells["UNEDID"].Value = _mSellaTiaID;
                    DoRenamingInConnectedObjects(strOldName, _mSellaTiaID);
                }
                // typ uzlu
                intType = -1;
                // While ValueMember is empty or nothing is selected, the subtype counts as -1.
                if (cbSubType.SelectedItem != null && cbSubType.ValueMember.Length > 0)
                {
                    // The key is read through ToString and int.TryParse so both Int32 and Int64
                    // hodnota columns work. No selection or an unparsable key gives -1.
                    if (!int.TryParse(((DataRowView)cbSubType.SelectedItem).Row[cbSubType.ValueMember].ToString(), out intType))
                        intType = -1;
                }
                // The subtype and its grid cell are written only when the value differs from the
                // stored one.
                if (ZvolenyPrvek.SubType != intType)
                {
                    ZvolenyPrvek.SubType = intType;
                    // The cell keeps the type it already holds, Int32 or Int64, so it still
                    // matches the ValueType of the combo column.
                    if (DataGrid.Rows[_mRowIndex].Cells["SUB_TYPE"].Value.GetType() == typeof(int))
                    {
                        DataGrid.Rows[_mRowIndex].Cells["SUB_TYPE"].Value = intType;
                    }
                    else if (DataGrid.Rows[_mRowIndex].Cells["SUB_TYPE"].Value.GetType() == typeof(long))
                    {
                        DataGrid.Rows[_mRowIndex].Cells["SUB_TYPE"].Value = (long)intType;
                    }
                }
                // vrchol geometrie
                List<unEdPoint> lstOriginVertexes = ZvolenyPrvek.GraphicObject.Vertexes;
                // The copy keeps the original Z. X and Y are replaced only by fields that parse.
                unEdPoint newPosition = new unEdPoint(lstOriginVertexes[0].X, lstOriginVertexes[0].Y, lstOriginVertexes[0].Z);
                // double.TryParse here and ToString in GetDataUzlu both use the current culture,
                // so the decimal separator shown is the one accepted.
                if (double.TryParse(txtXCoor.Text, out dblValue))
                {
                    newPosition.X = dblValue;
                }
                if (double.TryParse(txtYCoor.Text, out dblValue))
                {
                    newPosition.Y = dblValue;
                }
                // Geometry is rewritten only when the point actually moved. Extents are refreshed
                // before the object is assigned back.
                if (unEdObvebexMain.PointToPointDistance(lstOriginVertexes[0], newPosition) > 0d)
                {
                    lstOriginVertexes[0] = newPosition;
                    IGraphicObject gO = ZvolenyPrvek.GraphicObject;
                    gO.Vertexes = lstOriginVertexes;
                    gO.ExtendsRefresh();
                    ZvolenyPrvek.GraphicObject = gO;
                }
                // dno
                if (txtElevation.Text.Length > 0 && double.TryParse(txtElevation.Text, out dblValue))
                {
                    sellaTiaObvebexAttributes.SetNodeElevation(ref ZvolenyPrvek, dblValue);
                    DataGrid.Rows[_mRowIndex].Cells["dno"].Value = Math.Round(dblValue, 3).ToString("N3");
                }
                else
                {
                    sellaTiaObvebexAttributes.SetNodeElevation(ref ZvolenyPrvek, int.MaxValue);
                }
                // terén
                if (txtTerrain.Text.Length > 0 && double.TryParse(txtTerrain.Text, out dblValue))
                {
                    sellaTiaObvebexAttributes.SetNodeTerrain(ref ZvolenyPrvek, dblValue);
                    DataGrid.Rows[_mRowIndex].Cells["teren"].Value = Math.Round(dblValue, 3).ToString("N3");
                }
                else
                {
                    sellaTiaObvebexAttributes.SetNodeTerrain(ref ZvolenyPrvek, int.MaxValue);
                }
                // požadovaný přetlak
                if (txtOverpressure.Text.Length > 0 && double.TryParse(txtOverpressure.Text, out dblValue))
                {
                    // Overpressure has no grid column, so only the attribute changes.
                    sellaTiaObvebexAttributes.SetNodeDesiredOverpressure(ref ZvolenyPrvek, dblValue);
                }
                else
                {
                    sellaTiaObvebexAttributes.SetNodeDesiredOverpressure(ref ZvolenyPrvek, int.MaxValue);
                }
                // tlakové pásmo
                sellaTiaObvebexAttributes.SetNodePressureZone(ref ZvolenyPrvek, txtPressureZone.Text);
                // ulice a číslo
                sellaTiaObvebexAttributes.SetNodeDistrict(ref ZvolenyPrvek, txtDistrict.Text);
                // rok výstavby
                if (txtYear.Text.Length > 0 && int.TryParse(txtYear.Text, out intType))
                {
                    sellaTiaObvebexAttributes.SetNodeBuildingYear(ref ZvolenyPrvek, intType);
                }
                else
                {
                    sellaTiaObvebexAttributes.SetNodeBuildingYear(ref ZvolenyPrvek, int.MaxValue);
                }
                // stav
                intType = -1;
                if (cbState.SelectedItem != null && cbState.ValueMember.Length > 0)
                {
                    if (!int.TryParse(((DataRowView)cbState.SelectedItem).Row[cbState.ValueMember].ToString(), out intType))
                        intType = -1;
                }
                sellaTiaObvebexAttributes.SetNodeState(ref ZvolenyPrvek, intType);
                // poznámka
                sellaTiaObvebexAttributes.SetNodeNote(ref ZvolenyPrvek, txtNote.Text);
                // spotřeba / potrubí vysekající se z otevřeného konce
                if (txtDemand.Text.Length > 0 && double.TryParse(txtDemand.Text, out dblValue))
                {
                    sellaTiaObvebexAttributes.SetNodeDemand(ref ZvolenyPrvek, dblValue);
                }
                else
                {
                    sellaTiaObvebexAttributes.SetNodeDemand(ref ZvolenyPrvek, int.MaxValue);
                }
                // The pattern text is stored as shown, including an empty text left by OK without
                // a selection.
                sellaTiaObvebexAttributes.SetNodeDemandPattern(ref ZvolenyPrvek, txtDemandPattern.Text);
                // Koeficient průtoku pro výpustě
                if (txtFlowCoef.Text.Length > 0 && double.TryParse(txtFlowCoef.Text, out dblValue))
                {
                    sellaTiaObvebexAttributes.SetNodeFlowCoeff(ref ZvolenyPrvek, dblValue);
                }
                else
                {
                    sellaTiaObvebexAttributes.SetNodeFlowCoeff(ref ZvolenyPrvek, int.MaxValue);
                }
                // Průměr uzávěru
                if (txtDiameter.Text.Length > 0 && double.TryParse(txtDiameter.Text, out dblValue))
                {
                    sellaTiaObvebexAttributes.SetNodeValveDiameter(ref ZvolenyPrvek, dblValue);
                }
                else
                {
                    sellaTiaObvebexAttributes.SetNodeValveDiameter(ref ZvolenyPrvek, int.MaxValue);
                }
                // Hodnota uzávěru pro výpočet
                if (txtCompValue.Text.Length > 0 && double.TryParse(txtCompValue.Text, out dblValue))
                {
                    sellaTiaObvebexAttributes.SetNodeCompValue(ref ZvolenyPrvek, dblValue);
                }
                else
                {
                    sellaTiaObvebexAttributes.SetNodeCompValue(ref ZvolenyPrvek, int.MaxValue);
                }
                // Stav uzávěru
                intType = -1;
                if (cbStatus.SelectedItem != null && cbStatus.ValueMember.Length > 0)
                {
                    if (!int.TryParse(((DataRowView)cbStatus.SelectedItem).Row[cbStatus.ValueMember].ToString(), out intType))
                        intType = -1;
                }
                sellaTiaObvebexAttributes.SetNodeValveStatus(ref ZvolenyPrvek, intType);
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:GetDataUzlu", ex, "");
            }
        }
        /// <summary>
        /// Called from SetDataUzlu and toolDataRename_Click after a node name has changed.
        /// </summary>
        private void DoRenamingInConnectedObjects(string old_name, string new_name)
        {
            // Only relation data of type TimeSeries is checked and moved. Other relation types
            // keep the old name.
            if (unEdObvebexMain.CommonData.IsRelationDataDefined(old_name, sellaTia.Common.enumDataType.TimeSeries))
            {
                // Only demand relation data follows a rename, and only when it exists for the old
                // name.
                unEdObvebexMain.CommonData.RenameRelationData(old_name, new_name, sellaTia.Common.enumDataType.TimeSeries);
            }
        }
        /// <summary>
        /// Returns null rather than an empty list when the grid shows no node. Ids not found in
        /// v_uzel are skipped.
        /// </summary>
        private List<IFeature> GetListOfDisplayedFeatures()
        {
            List<IFeature> lstFeature = null;
            try
            {
                if (DataGrid.RowCount > 0 && DataGrid.ColumnCount > 0 && DataGrid.Columns.Contains("UNEDID"))
                {
                    string strID = string.Empty;
                    IFeature ZvolenyPrvek = null;
                    for (int i = 0, loopTo = DataGrid.RowCount - 1; i <= loopTo; i++)
                    {
                        strID = DataGrid.Rows[i].Cells["UNEDID"].Value.ToString();
                        ZvolenyPrvek = unEdObvebexMain.unEdService.get_Table("v_uzel").get_Feature(strID);
                        if (ZvolenyPrvek != null)
                        {
                            if (lstFeature == null)
                            {
                                // Creating the list only on the first hit is what makes the result
                                // null, rather than empty, when no id is found.
                                lstFeature = new List<IFeature>();
                            }
                            lstFeature.Add(ZvolenyPrvek);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexUzel:GetListOfDisplayedFeatures", ex, "");
            }
            return lstFeature;
        }


        /// <summary>
        /// The controls below are created in InitializeComponent. The internal ones are reachable
        /// from other classes in the same assembly.
        /// </summary>
        internal TableLayoutPanel TableLayoutPanel1;
        internal Button btnApply;
        internal Button btnCancel;
        internal System.Windows.Forms.SplitContainer scMain;
        internal Label lblState;
        internal ComboBox cbState;
        internal TextBox txtNote;
        internal Label lblName;
        internal Label lblNote;
        internal TextBox txtTerrain;
        internal Label lblXCoor;
        internal Label lblTerrain;
        internal TextBox txtXCoor;
        internal TextBox txtSellaTiaID;
        internal TextBox txtElevation;
        internal Label lblYCoor;
        internal Label lblSubType;
        internal Label lblElevation;
        internal TextBox txtYCoor;
        internal ComboBox cbSubType;
        internal DataGridView DataGrid;
        /// <summary>
        /// InitializeComponent never assigns this container, so Dispose only passes on to the base
        /// class.
        /// </summary>
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// gb2, gb3 and gb4 hold the fields for subtypes 2, 3 and 4. cbSubType_SelectedIndexChanged
        /// shows at most one of them.
        /// </summary>
        private GroupBox gb2;
        internal TextBox txtDemandPattern;
        internal Label lblDemandPattern;
        internal TextBox txtDemand;
        internal Label lblDemand;
        internal Button btnDemandPattern;
        private GroupBox gb3;
        internal TextBox txtFlowCoef;
        internal Label lblFlowCoef;
        internal Button btnPressureZone;
        internal TextBox txtPressureZone;
        internal Label lblPressureZone;
        internal TextBox txtOverpressure;
        internal Label lblOverpressure;
        private GroupBox gb4;
        internal TextBox txtCompValue;
        internal Label lblCompValue;
        internal Label lblStatus;
        internal TextBox txtDiameter;
        internal Label lblDiameter;
        internal TextBox txtYear;
        internal Label lblYear;
        internal Button btnDistrict;
        internal TextBox txtDistrict;
        internal Label lblDistrict;
        internal ToolStrip ToolStrip1;
        /// <summary>
        /// Drop-down that holds toolDataIn, toolDataOut and toolDataRename.
        /// </summary>
        internal ToolStripSplitButton toolFce;
        internal ToolStripMenuItem toolDataIn;
        internal ToolStripMenuItem toolDataOut;
        internal ToolStripSeparator ToolStripSeparator1;
        internal ToolStripButton toolQuery;
        internal ToolStripButton toolSelect;
        internal ToolStripSeparator ToolStripSeparator3;
        internal ComboBox cbStatus;
        private ToolStripMenuItem toolDataRename;
        /// <summary>
        /// Only the components container is disposed here. The base class disposes the controls
        /// added to the form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// gb2, gb3 and gb4 share one location, and only the subtype handler decides which one is
        /// visible.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(sellaTiaObvebexUzel));
            TableLayoutPanel1 = new TableLayoutPanel();
            btnApply = new Button();
            btnApply.Click += new EventHandler(btnApply_Click);
            btnCancel = new Button();
            btnCancel.Click += new EventHandler(btnCancel_Click);
            scMain = new System.Windows.Forms.SplitContainer();
            gb3 = new GroupBox();
            txtFlowCoef = new TextBox();
            lblFlowCoef = new Label();
            gb2 = new GroupBox();
            btnDemandPattern = new Button();
            btnDemandPattern.Click += new EventHandler(btnDemandPattern_Click);
            txtDemandPattern = new TextBox();
            lblDemandPattern = new Label();
            txtDemand = new TextBox();
            lblDemand = new Label();
            gb4 = new GroupBox();
            cbStatus = new ComboBox();
            txtCompValue = new TextBox();
            lblCompValue = new Label();
            lblStatus = new Label();
            txtDiameter = new TextBox();
            lblDiameter = new Label();
            txtYear = new TextBox();
            lblYear = new Label();
            btnDistrict = new Button();
            btnDistrict.Click += new EventHandler(btnDistrict_Click);
            txtDistrict = new TextBox();
            lblDistrict = new Label();
            btnPressureZone = new Button();
            btnPressureZone.Click += new EventHandler(btnPressureZone_Click);
            txtPressureZone = new TextBox();
            lblPressureZone = new Label();
            txtOverpressure = new TextBox();
            lblOverpressure = new Label();
            lblState = new Label();
            cbState = new ComboBox();
            txtNote = new TextBox();
            lblName = new Label();
            lblNote = new Label();
            txtTerrain = new TextBox();
            lblXCoor = new Label();
            lblTerrain = new Label();
            txtXCoor = new TextBox();
            txtSellaTiaID = new TextBox();
            txtElevation = new TextBox();
            lblYCoor = new Label();
            lblSubType = new Label();
            lblElevation = new Label();
            txtYCoor = new TextBox();
            cbSubType = new ComboBox();
            cbSubType.SelectedIndexChanged += new EventHandler(cbSubType_SelectedIndexChanged);
            DataGrid = new DataGridView();
            DataGrid.CellMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(DataGrid_CellMouseClick);
            DataGrid.KeyUp += new System.Windows.Forms.KeyEventHandler(DataGrid_KeyUp);
            ToolStrip1 = new ToolStrip();
            toolFce = new ToolStripSplitButton();
            toolDataIn = new ToolStripMenuItem();
            toolDataIn.Click += new EventHandler(toolDataIn_Click);
            toolDataOut = new ToolStripMenuItem();
            toolDataOut.Click += new EventHandler(toolDataOut_Click);
            ToolStripSeparator1 = new ToolStripSeparator();
            toolQuery = new ToolStripButton();
            toolQuery.Click += new EventHandler(toolQuery_Click);
            toolSelect = new ToolStripButton();
            toolSelect.Click += new EventHandler(toolSelect_Click);
            ToolStripSeparator3 = new ToolStripSeparator();
            toolDataRename = new ToolStripMenuItem();
            toolDataRename.Click += new EventHandler(toolDataRename_Click);
            TableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)scMain).BeginInit();
            scMain.Panel1.SuspendLayout();
            scMain.Panel2.SuspendLayout();
            scMain.SuspendLayout();
            gb3.SuspendLayout();
            gb2.SuspendLayout();
            gb4.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)DataGrid).BeginInit();
            ToolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // TableLayoutPanel1
            // 
            TableLayoutPanel1.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            TableLayoutPanel1.ColumnCount = 2;
            TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50.0f));
            TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50.0f));
            TableLayoutPanel1.Controls.Add(btnApply, 0, 0);
            TableLayoutPanel1.Controls.Add(btnCancel, 1, 0);
            TableLayoutPanel1.Location = new System.Drawing.Point(368, 391);
            TableLayoutPanel1.Name = "TableLayoutPanel1";
            TableLayoutPanel1.RowCount = 1;
            TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 50.0f));
            TableLayoutPanel1.Size = new System.Drawing.Size(146, 29);
            TableLayoutPanel1.TabIndex = 3;
            // 
            // btnApply
            // 
            btnApply.Anchor = AnchorStyles.None;
            btnApply.FlatStyle = FlatStyle.Flat;
            btnApply.Location = new System.Drawing.Point(3, 3);
            btnApply.Name = "btnApply";
            btnApply.Size = new System.Drawing.Size(67, 23);
            btnApply.TabIndex = 0;
            btnApply.Text = "Použít";
            // 
            // btnCancel
            // 
            btnCancel.Anchor = AnchorStyles.None;
            btnCancel.DialogResult = DialogResult.Cancel;
            btnCancel.FlatStyle = FlatStyle.Flat;
            btnCancel.Location = new System.Drawing.Point(76, 3);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new System.Drawing.Size(67, 23);
            btnCancel.TabIndex = 1;
            btnCancel.Text = "Zavřít";
            // 
            // scMain
            // 
            scMain.FixedPanel = FixedPanel.Panel1;
            scMain.Location = new System.Drawing.Point(12, 12);
            scMain.Name = "scMain";
            scMain.Orientation = Orientation.Horizontal;
            // 
            // scMain.Panel1
            // 
            scMain.Panel1.Controls.Add(gb3);
            scMain.Panel1.Controls.Add(gb2);
            scMain.Panel1.Controls.Add(gb4);
            scMain.Panel1.Controls.Add(txtYear);
            scMain.Panel1.Controls.Add(lblYear);
            scMain.Panel1.Controls.Add(btnDistrict);
            scMain.Panel1.Controls.Add(txtDistrict);
            scMain.Panel1.Controls.Add(lblDistrict);
            scMain.Panel1.Controls.Add(btnPressureZone);
            scMain.Panel1.Controls.Add(txtPressureZone);
            scMain.Panel1.Controls.Add(lblPressureZone);
            scMain.Panel1.Controls.Add(txtOverpressure);
            scMain.Panel1.Controls.Add(lblOverpressure);
            scMain.Panel1.Controls.Add(lblState);
            scMain.Panel1.Controls.Add(cbState);
            scMain.Panel1.Controls.Add(txtNote);
            scMain.Panel1.Controls.Add(lblName);
            scMain.Panel1.Controls.Add(lblNote);
            scMain.Panel1.Controls.Add(txtTerrain);
            scMain.Panel1.Controls.Add(lblXCoor);
            scMain.Panel1.Controls.Add(lblTerrain);
            scMain.Panel1.Controls.Add(txtXCoor);
            scMain.Panel1.Controls.Add(txtSellaTiaID);
            scMain.Panel1.Controls.Add(txtElevation);
            scMain.Panel1.Controls.Add(lblYCoor);
            scMain.Panel1.Controls.Add(lblSubType);
            scMain.Panel1.Controls.Add(lblElevation);
            scMain.Panel1.Controls.Add(txtYCoor);
            scMain.Panel1.Controls.Add(cbSubType);
            // 
            // scMain.Panel2
            // 
            scMain.Panel2.Controls.Add(DataGrid);
            scMain.Size = new System.Drawing.Size(502, 370);
            scMain.SplitterDistance = 238;
            scMain.TabIndex = 5;
            // 
            // gb3
            // 
            gb3.Controls.Add(txtFlowCoef);
            gb3.Controls.Add(lblFlowCoef);
            gb3.Location = new System.Drawing.Point(255, -5);
            gb3.Name = "gb3";
            gb3.Size = new System.Drawing.Size(244, 40);
            gb3.TabIndex = 27;
            gb3.TabStop = false;
            gb3.Text = "sybtyp=3";
            // 
            // txtFlowCoef
            // 
            txtFlowCoef.Location = new System.Drawing.Point(151, 13);
            txtFlowCoef.Name = "txtFlowCoef";
            txtFlowCoef.Size = new System.Drawing.Size(65, 20);
            txtFlowCoef.TabIndex = 16;
            // 
            // lblFlowCoef
            // 
            lblFlowCoef.AutoSize = true;
            lblFlowCoef.Location = new System.Drawing.Point(6, 16);
            lblFlowCoef.Name = "lblFlowCoef";
            lblFlowCoef.Size = new System.Drawing.Size(96, 13);
            lblFlowCoef.TabIndex = 15;
            lblFlowCoef.Text = "Koeficient průtoku:";
            // 
            // gb2
            // 
            gb2.Controls.Add(btnDemandPattern);
            gb2.Controls.Add(txtDemandPattern);
            gb2.Controls.Add(lblDemandPattern);
            gb2.Controls.Add(txtDemand);
            gb2.Controls.Add(lblDemand);
            gb2.Location = new System.Drawing.Point(255, -5);
            gb2.Name = "gb2";
            gb2.Size = new System.Drawing.Size(244, 65);
            gb2.TabIndex = 6;
            gb2.TabStop = false;
            gb2.Text = "sybtyp=2";
            // 
            // btnDemandPattern
            // 
            btnDemandPattern.FlatAppearance.BorderSize = 0;
            btnDemandPattern.FlatStyle = FlatStyle.Flat;
            btnDemandPattern.Image = (System.Drawing.Image)resources.GetObject("btnDemandPattern.Image");
            btnDemandPattern.Location = new System.Drawing.Point(219, 37);
            btnDemandPattern.Margin = new Padding(0);
            btnDemandPattern.Name = "btnDemandPattern";
            btnDemandPattern.Size = new System.Drawing.Size(20, 20);
            btnDemandPattern.TabIndex = 26;
            btnDemandPattern.TextAlign = System.Drawing.ContentAlignment.TopLeft;
            btnDemandPattern.UseVisualStyleBackColor = true;
            // 
            // txtDemandPattern
            // 
            txtDemandPattern.Enabled = false;
            txtDemandPattern.Location = new System.Drawing.Point(95, 39);
            txtDemandPattern.Name = "txtDemandPattern";
            txtDemandPattern.Size = new System.Drawing.Size(121, 20);
            txtDemandPattern.TabIndex = 18;
            // 
            // lblDemandPattern
            // 
            lblDemandPattern.AutoSize = true;
            lblDemandPattern.Location = new System.Drawing.Point(6, 42);
            lblDemandPattern.Name = "lblDemandPattern";
            lblDemandPattern.Size = new System.Drawing.Size(83, 13);
            lblDemandPattern.TabIndex = 17;
            lblDemandPattern.Text = "Průběh potřeby:";
            // 
            // txtDemand
            // 
            txtDemand.Location = new System.Drawing.Point(151, 13);
            txtDemand.Name = "txtDemand";
            txtDemand.Size = new System.Drawing.Size(65, 20);
            txtDemand.TabIndex = 16;
            // 
            // lblDemand
            // 
            lblDemand.AutoSize = true;
            lblDemand.Location = new System.Drawing.Point(6, 16);
            lblDemand.Name = "lblDemand";
            lblDemand.Size = new System.Drawing.Size(123, 13);
            lblDemand.TabIndex = 15;
            lblDemand.Text = "Potřeba vody [m3/den] :";
            // 
            // gb4
            // 
            gb4.Controls.Add(cbStatus);
            gb4.Controls.Add(txtCompValue);
            gb4.Controls.Add(lblCompValue);
            gb4.Controls.Add(lblStatus);
            gb4.Controls.Add(txtDiameter);
            gb4.Controls.Add(lblDiameter);
            gb4.Location = new System.Drawing.Point(255, -5);
            gb4.Name = "gb4";
            gb4.Size = new System.Drawing.Size(244, 92);
            gb4.TabIndex = 27;
            gb4.TabStop = false;
            gb4.Text = "sybtyp=4";
            // 
            // cbStatus
            // 
            cbStatus.DropDownStyle = ComboBoxStyle.DropDownList;
            cbStatus.FormattingEnabled = true;
            cbStatus.Location = new System.Drawing.Point(95, 65);
            cbStatus.Name = "cbStatus";
            cbStatus.Size = new System.Drawing.Size(120, 21);
            cbStatus.TabIndex = 45;
            // 
            // txtCompValue
            // 
            txtCompValue.Location = new System.Drawing.Point(151, 39);
            txtCompValue.Name = "txtCompValue";
            txtCompValue.Size = new System.Drawing.Size(65, 20);
            txtCompValue.TabIndex = 28;
            // 
            // lblCompValue
            // 
            lblCompValue.AutoSize = true;
            lblCompValue.Location = new System.Drawing.Point(6, 42);
            lblCompValue.Name = "lblCompValue";
            lblCompValue.Size = new System.Drawing.Size(110, 13);
            lblCompValue.TabIndex = 27;
            lblCompValue.Text = "Hodnota pro výpočet:";
            // 
            // lblStatus
            // 
            lblStatus.AutoSize = true;
            lblStatus.Location = new System.Drawing.Point(6, 68);
            lblStatus.Name = "lblStatus";
            lblStatus.Size = new System.Drawing.Size(73, 13);
            lblStatus.TabIndex = 17;
            lblStatus.Text = "Stav uzávěru:";
            // 
            // txtDiameter
            // 
            txtDiameter.Location = new System.Drawing.Point(151, 13);
            txtDiameter.Name = "txtDiameter";
            txtDiameter.Size = new System.Drawing.Size(65, 20);
            txtDiameter.TabIndex = 16;
            // 
            // lblDiameter
            // 
            lblDiameter.AutoSize = true;
            lblDiameter.Location = new System.Drawing.Point(6, 16);
            lblDiameter.Name = "lblDiameter";
            lblDiameter.Size = new System.Drawing.Size(60, 13);
            lblDiameter.TabIndex = 15;
            lblDiameter.Text = "Průměr [m]:";
            // 
            // txtYear
            // 
            txtYear.Location = new System.Drawing.Point(406, 159);
            txtYear.Name = "txtYear";
            txtYear.Size = new System.Drawing.Size(65, 20);
            txtYear.TabIndex = 54;
            // 
            // lblYear
            // 
            lblYear.AutoSize = true;
            lblYear.Location = new System.Drawing.Point(261, 162);
            lblYear.Name = "lblYear";
            lblYear.Size = new System.Drawing.Size(75, 13);
            lblYear.TabIndex = 53;
            lblYear.Text = "Rok výstavby:";
            // 
            // btnDistrict
            // 
            btnDistrict.FlatAppearance.BorderSize = 0;
            btnDistrict.FlatStyle = FlatStyle.Flat;
            btnDistrict.Image = (System.Drawing.Image)resources.GetObject("btnDistrict.Image");
            btnDistrict.Location = new System.Drawing.Point(474, 131);
            btnDistrict.Margin = new Padding(0);
            btnDistrict.Name = "btnDistrict";
            btnDistrict.Size = new System.Drawing.Size(20, 20);
            btnDistrict.TabIndex = 52;
            btnDistrict.TextAlign = System.Drawing.ContentAlignment.TopLeft;
            btnDistrict.UseVisualStyleBackColor = true;
            // 
            // txtDistrict
            // 
            txtDistrict.Enabled = false;
            txtDistrict.Location = new System.Drawing.Point(350, 133);
            txtDistrict.Name = "txtDistrict";
            txtDistrict.Size = new System.Drawing.Size(121, 20);
            txtDistrict.TabIndex = 51;
            // 
            // lblDistrict
            // 
            lblDistrict.AutoSize = true;
            lblDistrict.Location = new System.Drawing.Point(261, 136);
            lblDistrict.Name = "lblDistrict";
            lblDistrict.Size = new System.Drawing.Size(65, 13);
            lblDistrict.TabIndex = 50;
            lblDistrict.Text = "Oblast, ulice";
            // 
            // btnPressureZone
            // 
            btnPressureZone.FlatAppearance.BorderSize = 0;
            btnPressureZone.FlatStyle = FlatStyle.Flat;
            btnPressureZone.Image = (System.Drawing.Image)resources.GetObject("btnPressureZone.Image");
            btnPressureZone.Location = new System.Drawing.Point(474, 105);
            btnPressureZone.Margin = new Padding(0);
            btnPressureZone.Name = "btnPressureZone";
            btnPressureZone.Size = new System.Drawing.Size(20, 20);
            btnPressureZone.TabIndex = 49;
            btnPressureZone.TextAlign = System.Drawing.ContentAlignment.TopLeft;
            btnPressureZone.UseVisualStyleBackColor = true;
            // 
            // txtPressureZone
            // 
            txtPressureZone.Enabled = false;
            txtPressureZone.Location = new System.Drawing.Point(350, 107);
            txtPressureZone.Name = "txtPressureZone";
            txtPressureZone.Size = new System.Drawing.Size(121, 20);
            txtPressureZone.TabIndex = 48;
            // 
            // lblPressureZone
            // 
            lblPressureZone.AutoSize = true;
            lblPressureZone.Location = new System.Drawing.Point(261, 110);
            lblPressureZone.Name = "lblPressureZone";
            lblPressureZone.Size = new System.Drawing.Size(83, 13);
            lblPressureZone.TabIndex = 47;
            lblPressureZone.Text = "Tlakové pásmo:";
            // 
            // txtOverpressure
            // 
            txtOverpressure.Location = new System.Drawing.Point(184, 159);
            txtOverpressure.Name = "txtOverpressure";
            txtOverpressure.Size = new System.Drawing.Size(65, 20);
            txtOverpressure.TabIndex = 46;
            // 
            // lblOverpressure
            // 
            lblOverpressure.AutoSize = true;
            lblOverpressure.Location = new System.Drawing.Point(3, 162);
            lblOverpressure.Name = "lblOverpressure";
            lblOverpressure.Size = new System.Drawing.Size(122, 13);
            lblOverpressure.TabIndex = 45;
            lblOverpressure.Text = "Požadovaný přetlak [m]:";
            // 
            // lblState
            // 
            lblState.AutoSize = true;
            lblState.Location = new System.Drawing.Point(3, 188);
            lblState.Name = "lblState";
            lblState.Size = new System.Drawing.Size(32, 13);
            lblState.TabIndex = 43;
            lblState.Text = "Stav:";
            // 
            // cbState
            // 
            cbState.DropDownStyle = ComboBoxStyle.DropDownList;
            cbState.FormattingEnabled = true;
            cbState.Location = new System.Drawing.Point(129, 185);
            cbState.Name = "cbState";
            cbState.Size = new System.Drawing.Size(120, 21);
            cbState.TabIndex = 44;
            // 
            // txtNote
            // 
            txtNote.Location = new System.Drawing.Point(129, 212);
            txtNote.Name = "txtNote";
            txtNote.Size = new System.Drawing.Size(342, 20);
            txtNote.TabIndex = 18;
            // 
            // lblName
            // 
            lblName.AutoSize = true;
            lblName.Location = new System.Drawing.Point(3, 6);
            lblName.Name = "lblName";
            lblName.Size = new System.Drawing.Size(41, 13);
            lblName.TabIndex = 0;
            lblName.Text = "Název:";
            // 
            // lblNote
            // 
            lblNote.AutoSize = true;
            lblNote.Location = new System.Drawing.Point(3, 215);
            lblNote.Name = "lblNote";
            lblNote.Size = new System.Drawing.Size(60, 13);
            lblNote.TabIndex = 17;
            lblNote.Text = "Poznámka:";
            // 
            // txtTerrain
            // 
            txtTerrain.Location = new System.Drawing.Point(184, 133);
            txtTerrain.Name = "txtTerrain";
            txtTerrain.Size = new System.Drawing.Size(65, 20);
            txtTerrain.TabIndex = 14;
            // 
            // lblXCoor
            // 
            lblXCoor.AutoSize = true;
            lblXCoor.Location = new System.Drawing.Point(3, 58);
            lblXCoor.Name = "lblXCoor";
            lblXCoor.Size = new System.Drawing.Size(111, 13);
            lblXCoor.TabIndex = 2;
            lblXCoor.Text = "X-ová souřadnice [m]:";
            // 
            // lblTerrain
            // 
            lblTerrain.AutoSize = true;
            lblTerrain.Location = new System.Drawing.Point(3, 136);
            lblTerrain.Name = "lblTerrain";
            lblTerrain.Size = new System.Drawing.Size(78, 13);
            lblTerrain.TabIndex = 13;
            lblTerrain.Text = "Terén [m n.m.]:";
            // 
            // txtXCoor
            // 
            txtXCoor.Location = new System.Drawing.Point(129, 55);
            txtXCoor.Name = "txtXCoor";
            txtXCoor.Size = new System.Drawing.Size(120, 20);
            txtXCoor.TabIndex = 3;
            // 
            // txtSellaTiaID
            // 
            txtSellaTiaID.Location = new System.Drawing.Point(129, 3);
            txtSellaTiaID.Name = "txtSellaTiaID";
            txtSellaTiaID.Size = new System.Drawing.Size(120, 20);
            txtSellaTiaID.TabIndex = 1;
            // 
            // txtElevation
            // 
            txtElevation.Location = new System.Drawing.Point(184, 107);
            txtElevation.Name = "txtElevation";
            txtElevation.Size = new System.Drawing.Size(65, 20);
            txtElevation.TabIndex = 11;
            // 
            // lblYCoor
            // 
            lblYCoor.AutoSize = true;
            lblYCoor.Location = new System.Drawing.Point(3, 84);
            lblYCoor.Name = "lblYCoor";
            lblYCoor.Size = new System.Drawing.Size(111, 13);
            lblYCoor.TabIndex = 6;
            lblYCoor.Text = "Y-ová souřadnice [m]:";
            // 
            // lblSubType
            // 
            lblSubType.AutoSize = true;
            lblSubType.Location = new System.Drawing.Point(3, 31);
            lblSubType.Name = "lblSubType";
            lblSubType.Size = new System.Drawing.Size(28, 13);
            lblSubType.TabIndex = 4;
            lblSubType.Text = "Typ:";
            // 
            // lblElevation
            // 
            lblElevation.AutoSize = true;
            lblElevation.Location = new System.Drawing.Point(3, 110);
            lblElevation.Name = "lblElevation";
            lblElevation.Size = new System.Drawing.Size(141, 13);
            lblElevation.TabIndex = 10;
            lblElevation.Text = "Úroveň osy potrubí [m n.m.]:";
            // 
            // txtYCoor
            // 
            txtYCoor.Location = new System.Drawing.Point(129, 81);
            txtYCoor.Name = "txtYCoor";
            txtYCoor.Size = new System.Drawing.Size(120, 20);
            txtYCoor.TabIndex = 7;
            // 
            // cbSubType
            // 
            cbSubType.DropDownStyle = ComboBoxStyle.DropDownList;
            cbSubType.FormattingEnabled = true;
            cbSubType.Location = new System.Drawing.Point(129, 28);
            cbSubType.Name = "cbSubType";
            cbSubType.Size = new System.Drawing.Size(120, 21);
            cbSubType.TabIndex = 5;
            // 
            // DataGrid
            // 
            DataGrid.AccessibleRole = AccessibleRole.None;
            DataGrid.AllowUserToAddRows = false;
            DataGrid.AllowUserToDeleteRows = false;
            DataGrid.AllowUserToResizeRows = false;
            DataGrid.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            DataGrid.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single;
            DataGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            DataGrid.Dock = DockStyle.Fill;
            DataGrid.EditMode = DataGridViewEditMode.EditProgrammatically;
            DataGrid.Location = new System.Drawing.Point(0, 0);
            DataGrid.Name = "DataGrid";
            DataGrid.RowHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single;
            DataGrid.RowHeadersWidth = 20;
            DataGrid.RowTemplate.Height = 18;
            DataGrid.Size = new System.Drawing.Size(502, 128);
            DataGrid.TabIndex = 19;
            // 
            // ToolStrip1
            // 
            ToolStrip1.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            ToolStrip1.Dock = DockStyle.None;
            ToolStrip1.Items.AddRange(new ToolStripItem[] { toolFce, ToolStripSeparator1, toolQuery, toolSelect, ToolStripSeparator3 });
            ToolStrip1.Location = new System.Drawing.Point(12, 392);
            ToolStrip1.Name = "ToolStrip1";
            ToolStrip1.Size = new System.Drawing.Size(247, 25);
            ToolStrip1.TabIndex = 6;
            ToolStrip1.Text = "ToolStrip1";
            // 
            // toolFce
            // 
            toolFce.DisplayStyle = ToolStripItemDisplayStyle.Text;
            toolFce.DropDownItems.AddRange(new ToolStripItem[] { toolDataIn, toolDataOut, toolDataRename });
            toolFce.ImageTransparentColor = System.Drawing.Color.Magenta;
            toolFce.Name = "toolFce";
            toolFce.Size = new System.Drawing.Size(61, 22);
            toolFce.Text = "Funkce";
            // 
            // toolDataIn
            // 
            toolDataIn.Image = (System.Drawing.Image)resources.GetObject("toolDataIn.Image");
            toolDataIn.Name = "toolDataIn";
            toolDataIn.Size = new System.Drawing.Size(213, 22);
            toolDataIn.Text = "Vybraná data do dialogu";
            toolDataIn.ToolTipText = "Vybraná data do dialogu";
            // 
            // toolDataOut
            // 
            toolDataOut.Image = (System.Drawing.Image)resources.GetObject("toolDataOut.Image");
            toolDataOut.Name = "toolDataOut";
            toolDataOut.Size = new System.Drawing.Size(213, 22);
            toolDataOut.Text = "Nastavit data jako vybraná";
            toolDataOut.ToolTipText = "Nastavit data jako vybraná";
            // 
            // ToolStripSeparator1
            // 
            ToolStripSeparator1.Name = "ToolStripSeparator1";
            ToolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // toolQuery
            // 
            toolQuery.Image = (System.Drawing.Image)resources.GetObject("toolQuery.Image");
            toolQuery.ImageTransparentColor = System.Drawing.Color.Magenta;
            toolQuery.Name = "toolQuery";
            toolQuery.Size = new System.Drawing.Size(49, 22);
            toolQuery.Text = "QBE";
            toolQuery.ToolTipText = "Nastavit dialog pro dotaz";
            // 
            // toolSelect
            // 
            toolSelect.DisplayStyle = ToolStripItemDisplayStyle.Text;
            toolSelect.Image = (System.Drawing.Image)resources.GetObject("toolSelect.Image");
            toolSelect.ImageTransparentColor = System.Drawing.Color.Magenta;
            toolSelect.Name = "toolSelect";
            toolSelect.Size = new System.Drawing.Size(82, 22);
            toolSelect.Text = "Provést dotaz";
            // 
            // ToolStripSeparator3
            // 
            ToolStripSeparator3.Name = "ToolStripSeparator3";
            ToolStripSeparator3.Size = new System.Drawing.Size(6, 25);
            // 
            // toolDataRename
            // 
            toolDataRename.Name = "toolDataRename";
            toolDataRename.Size = new System.Drawing.Size(213, 22);
            toolDataRename.Text = "Přejmenovat vše";
            // 
            // sellaTiaObvebexUzel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6.0f, 13.0f);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(521, 427);
            this.Controls.Add(ToolStrip1);
            this.Controls.Add(scMain);
            this.Controls.Add(TableLayoutPanel1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "sellaTiaObvebexUzel";
            this.ShowInTaskbar = false;
            this.Text = "Editace uzlu";
            this.FormClosing += new FormClosingEventHandler(sellaTiaObvebexUzel_FormClosing);
            this.Load += new EventHandler(sellaTiaObvebexUzel_Load);
            this.ResizeEnd += new EventHandler(sellaTiaObvebexUzel_Resize);
            TableLayoutPanel1.ResumeLayout(false);
            scMain.Panel1.ResumeLayout(false);
            scMain.Panel1.PerformLayout();
            scMain.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)scMain).EndInit();
            scMain.ResumeLayout(false);
            gb3.ResumeLayout(false);
            gb3.PerformLayout();
            gb2.ResumeLayout(false);
            gb2.PerformLayout();
            gb4.ResumeLayout(false);
            gb4.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)DataGrid).EndInit();
            ToolStrip1.ResumeLayout(false);
            ToolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
