/*
 * Edits catchment polygons of the "povodi" table in a dialog. The grid lists enabled catchments:
 * all of them, only those selected on the map, or those matching a query. A click on a row loads
 * that feature's attributes into the fields, and OK writes the fields back to the feature.
 * FillGridByTableData keeps its filter in _mSqlDataGrid, and the map selection, rename and batch
 * recalculation commands reuse that filter, so they act on exactly the listed set. _mUnEdID and
 * _mRowIndex track the catchment shown in the fields: GetCatchmentData sets them, while
 * SetCatchmentData, the rename command and FormClosing read them. Query mode blanks the fields so
 * they can take search criteria, and another form can fill the grid for one catchment through
 * AccelerateDialogueLoad before the dialog is shown.
 */
#region Using directives

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using System.Linq;

using sellaTia;
using sellaTia.Common;
using sellaTia.TypeLib;

#endregion


namespace sellaTia.Brararex.Hydro
{
    public partial class unEdObvebexCatchment : Form
    {
        /// <summary>
        /// Set once the four lookup combo boxes are bound, so PrepareDialogueBeforeDisplay binds
        /// them only once per form instance.
        /// </summary>
        private bool is_loaded = false;

        /// <summary>
        /// Empty means no catchment is loaded into the fields; OK, the area button and the
        /// connected node and pipe commands then do nothing.
        /// </summary>
        private string _mUnEdID = string.Empty;     // current UNEDID
        /// <summary>
        /// Grid row last loaded by GetCatchmentData, or -1. Every refill resets it to -1, so the
        /// reload after a rename or recalculation is skipped until a row is clicked again.
        /// </summary>
        private int _mRowIndex = -1;                // current row index
        /// <summary>
        /// Extra filter appended with "and" to the grid filter. SetQueryState clears it, so it must
        /// be set after that call and consumed before the next one.
        /// </summary>
        private string _mQuery = string.Empty;      // query string
        /// <summary>
        /// Full filter of the current grid contents. toolDataOut, toolDataRename and
        /// RecalculateSelected reselect features with it, so they act on the same set the grid
        /// shows.
        /// </summary>
        private string _mSqlDataGrid = string.Empty;// SQL for data grid

        /// <summary>
        /// Row clicks are ignored while this is true; the grid click handler checks it before
        /// loading a row.
        /// </summary>
        private bool _mIsFillingGrid = false;       // flag - is filling data in grid
        private bool _mIsQuery = false;             // flag - is query
        /// <summary>
        /// Set by AccelerateDialogueLoad so that Load keeps the grid that call filled instead of
        /// refilling it. Load or ShowFeature resets it together with _mQuery.
        /// </summary>
        private bool _mAcceleratedLoad = false;     // flag - the dialogue will be loaded from another form

        /// <summary>
        /// is_loaded is reset before InitializeComponent, so the combo boxes get bound on the first
        /// Load.
        /// </summary>
        public unEdObvebexCatchment()
        {
            is_loaded = false;
            // This call is required by the Windows Form Designer.
            InitializeComponent();
        }

        /// <summary>
        /// Dialogue loading event
        /// </summary>
        private void unEdObvebexCatchment_Load(object sender, EventArgs e)
        {
            // Any failure during loading is logged through GlobalWriteError instead of being
            // thrown, and the dialog still opens with whatever was filled.
            try
            {
                DataGrid.Tag = "DONOTTRANSLATE";

                // get language dependent strings
                sellaTiaObvebexMain.UpdateLanguageOfForm(this);

                // Lookup tables must be bound before any row is loaded, because GetCatchmentData
                // selects combo entries by their code value.
                PrepareDialogueBeforeDisplay();

                // Normal open: leave query mode, list every enabled catchment and load row 0. With
                // no matching catchments the grid has no UNEDID column, and GetCatchmentData
                // returns without loading anything.
                if (_mAcceleratedLoad == false)
                {
                    SetQueryState(false);
                    FillGridByTableData();
                    GetCatchmentData(0);
                }

                // set default values after accelerated call
                if (_mAcceleratedLoad == true)
                {
                    // After an accelerated fill, the one-off UNEDID filter is dropped so that
                    // later refills list all catchments again.
                    _mQuery = string.Empty;
                    _mAcceleratedLoad = false;
                }
            }
            catch (Exception ex)
            { sellaTiaObvebexMain.GlobalWriteError("unEdObvebexCatchment:unEdObvebexCatchment_Load", ex, ""); }
        }

        private void unEdObvebexCatchment_Resize(object sender, EventArgs e)
        {
            try
            {
                // The split container stretches to the form width minus a 25 px margin; for
                // example, a form width of 439 and a left of 12 give 402. Its height reaches down
                // to 5 px above the OK/Cancel panel.
                SplitContainer1.Width = this.Width - SplitContainer1.Left - 25;
                SplitContainer1.Height = TableLayoutPanel1.Top - SplitContainer1.Top - 5;
            }
            catch (Exception ex)
            { sellaTiaObvebexMain.GlobalWriteError("unEdObvebexCatchment:unEdObvebexCatchment_Resize", ex, ""); }
        }

        private void unEdObvebexCatchment_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                // Removes the map highlight that GetCatchmentData set for the current catchment,
                // provided the feature still exists in the table.
                if (_mUnEdID.Length > 0)
                {
                    IFeature objF = sellaTiaObvebexMain.sellaTiaService.get_Table("povodi").get_Feature(_mUnEdID);
                    if (!(objF == null)) { sellaTiaObvebexMain.sellaTiaService.HighlightFeature("povodi", objF.Index, false); }
                }
            }
            catch (Exception ex)
            { sellaTiaObvebexMain.GlobalWriteError("unEdObvebexCatchment:unEdObvebexCatchment_FormClosing", ex, ""); }
        }

        /// <summary>
        /// Apply actual values received by user
        /// </summary>
        private void bApply_Click(object sender, EventArgs e)
        {
            // Writes the fields to the current catchment and refreshes the host's property grid.
            // The form stays open; only Cancel or the window's own close button closes it.
            if (!(_mUnEdID == null) && _mUnEdID.Length > 0)
            {
                SetCatchmentData();
                sellaTiaObvebexMain.sellaTiaService.UpdatePropertyGrid();
            }
        }

        /// <summary>
        /// Cancel does not undo values already written by earlier OK clicks.
        /// </summary>
        private void bCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// Get catchment data to dialogue fields
        /// </summary>
        private void DataGrid_CellMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Header clicks report row -1 and are ignored.
            if (!(e.RowIndex < 0) && _mIsFillingGrid == false)
            {
                GetCatchmentData(e.RowIndex);
            }
        }

        /// <summary>
        /// Copy of selected data to clipboard by Ctrl+C
        /// </summary>
        private void DataGrid_KeyUp(object sender, KeyEventArgs e)
        {
            // Ctrl+C hands the whole grid to the shared copy helper on key release.
            if (e.KeyCode == Keys.C && e.Control)
            {
                sellaTiaObvebexMain.DataGridViewCopyData(DataGrid);
            }
        }

        /// <summary>
        /// Data grid errors
        /// </summary>
        private void DataGrid_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // Shows the column header, the rejected value and the row number. Handling this event
            // replaces the grid's default error dialog; it fires, for example, when a system cell
            // holds a value the lookup list cannot display.
            MessageBox.Show(string.Format("Column '{0}' has value {1} in row {2}",
            DataGrid.Columns[e.ColumnIndex].HeaderText,
            DataGrid.Rows[e.RowIndex].Cells[e.ColumnIndex].Value,
            e.RowIndex));
        }

        private void btnToNode_Click(object sender, EventArgs e)
        {
            // Lets the user pick the downstream manhole from a list of all "k_uzel" features, with
            // the current one preselected when the field is not empty.
            sellaTiaList objList = new sellaTiaList();
            objList.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("list_of_manholes");
            objList.ListAllFeatures("k_uzel", "UNEDID", null, null);

            // select actual feature 
            if (txtToNode.Text.Length > 0)
            { objList.SetSelectedBySellaTiaId(txtToNode.Text); }

            // ShowDialog
            objList.ShowDialog(this);

            // Only a confirmed, non-empty choice changes the field. The ID goes into both Text and
            // Tag, and SetCatchmentData then takes Tag without checking again that the node
            // exists.
            if (objList.DialogResult == DialogResult.OK)
            {
                if (objList.SelectedSellatiaID.Length > 0)
                {
                    txtToNode.Text = objList.SelectedSellatiaID;
                    txtToNode.Tag = objList.SelectedSellatiaID;
                }
            }

            // The list form is closed and disposed whatever the user chose.
            objList.Close();
            objList.Dispose();
        }

        private void btnCalcArea_Click(object sender, EventArgs e)
        {
            // get attribute of object
            if (_mUnEdID.Length > 0)
            {
                // The area is recomputed from the polygon vertices into the field only; nothing is
                // stored until OK.
                IFeature objPovodi = sellaTiaObvebexMain.sellaTiaService.get_Table("povodi").get_Feature(_mUnEdID);

                double dArea = sellaTiaObvebexMain.AreaOfPolygon(objPovodi.GraphicObject.Vertexes);
                // Abs drops any sign the polygon area routine returns, so only the magnitude is
                // kept.
                dArea = Math.Abs(dArea);
                dArea = dArea / 10000; // m2 -> ha
                // Example: 25 000 m² gives 2.5 ha, shown rounded to three decimals here, whereas
                // the batch recalculation stores five.
                txtPlocha.Text = Math.Round(dArea,3).ToString();
            }
        }

        /// <summary>
        /// SelectedIndexChanged event for subtype combobox
        /// </summary>
        private void cbSubType_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (cbSubType.SelectedItem != null)
            {
                // int.Parse requires the lookup row's "hodnota" to hold an integer.
                int i_hodnota = int.Parse(((DataRowView)cbSubType.SelectedItem).Row["hodnota"].ToString());

                // Code -1 marks the entry whose runoff coefficient is typed by hand, so the field
                // is unlocked and its current text kept.
                if (i_hodnota == -1)
                {
                    txtKf.Enabled = true;
                    return;
                }

                // default value
                txtKf.Enabled = false;
                // Any other entry locks the field and copies the coefficient stored in its lookup
                // row.
                txtKf.Text = ((DataRowView)cbSubType.SelectedItem).Row["kf"].ToString();
            }
        }

        private void cbDevelopmentType_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (cbDevelopmentType.SelectedItem != null)
            {
                // Same rule as the subtype combo, applied to water demand and building height.
                int i_hodnota = int.Parse(((DataRowView)cbDevelopmentType.SelectedItem).Row["hodnota"].ToString());

                // Code -1 unlocks both water demand and height for manual entry.
                if (i_hodnota == -1)
                {
                    txtPotreba.Enabled = true;
                    txtVyska.Enabled = true;
                    return;
                }

                // default value
                txtPotreba.Enabled = false;
                // Other entries copy demand and height from their lookup row and lock both fields.
                txtPotreba.Text = ((DataRowView)cbDevelopmentType.SelectedItem).Row["potreba"].ToString();
                txtVyska.Enabled = false;
                txtVyska.Text = ((DataRowView)cbDevelopmentType.SelectedItem).Row["vyska"].ToString();
            }
        }

        /// <summary>
        /// Shows contex menu
        /// </summary>
        private void toolFce_ButtonClick(object sender, System.EventArgs e)
        { toolFce.ShowDropDown(); }

        /// <summary>
        /// Data if selected features to dialogue tables
        /// </summary>
        private void toolDataIn_Click(object sender, EventArgs e)
        {
            // Lists only catchments selected on the map (SELECTED and ENABLED) and drops any
            // query.
            SetQueryState(false);
            FillGridByTableData(true);
        }

        /// <summary>
        /// Set data grid data to selection
        /// </summary>
        private void toolDataOut_Click(object sender, EventArgs e)
        {
            // Marks as selected on the map every catchment that matches the grid's filter.
            // Features selected elsewhere are not deselected.
            if (!(_mSqlDataGrid == null) && _mSqlDataGrid.Length > 0)
            {
                List<IFeature> lstIFeature = sellaTiaObvebexMain.sellaTiaService.get_Table("povodi").SelectFeatures(_mSqlDataGrid);
                if ((lstIFeature != null) && (lstIFeature.Count > 0))
                {
                    int ipoc = lstIFeature.Count;
                    for (int i = 0; i < ipoc; i++)
                    { lstIFeature[i].Selected = true; }
                }
                // The redraw runs even when nothing matched.
                sellaTiaObvebexMain.sellaTiaService.Redraw();
            }
        }

        private void toolArea_Click(object sender, EventArgs e)
        {
            RecalculateSelected(0);
        }

        private void toolLengthSlope_Click(object sender, EventArgs e)
        {
            RecalculateSelected(1);
        }

        private void toolToc_Click(object sender, EventArgs e)
        {
            RecalculateSelected(2);
        }

        private void toolDataRename_Click(object sender, EventArgs e)
        {
            // Renames every catchment in the grid's set through the shared rename routine. The new
            // names are then carried into the current ID, the grid rows and the pipes that
            // reference the old names.
            if (!(_mSqlDataGrid == null) && _mSqlDataGrid.Length > 0)
            {
                List<IFeature> lstIFeatureNew = sellaTiaObvebexMain.sellaTiaService.get_Table("povodi").SelectFeatures(_mSqlDataGrid);
                if ((lstIFeatureNew != null) && (lstIFeatureNew.Count > 0))
                {
                    // RenameListOfFeatures fills this with the old IDs; null means nothing was
                    // renamed. The code below treats index i as the old name of lstIFeatureNew[i].
                    List<string> lstOldUnEdID = null;
                    sellaTiaObvebexMain.RenameListOfFeatures(this, ref lstIFeatureNew, ref lstOldUnEdID);

                    if (!(lstOldUnEdID == null))
                    {
                        // rename in data grid
                        if (_mUnEdID.Length > 0)
                        {
                            // The current ID is mapped to its new name through the same index
                            // pairing.
                            int index = lstOldUnEdID.IndexOf(_mUnEdID);
                            if (index > -1)
                            {
                                _mUnEdID = lstIFeatureNew[index].sellaTiaID;
                            }
                        }

                        // Grid cells are renamed only when the grid shows as many rows as the
                        // filter returns now. Each row is matched by its old ID, not by its
                        // position.
                        if (DataGrid.RowCount == lstIFeatureNew.Count)
                        { 
                            int ix = 0;
                            for (int i = 0, ipoc = DataGrid.RowCount; i < ipoc; i++)
                            {
                                ix = lstOldUnEdID.IndexOf(DataGrid["UNEDID", i].Value.ToString());
                                if (ix > -1)
                                {
                                    // Pipe references to the catchment are renamed inside this
                                    // loop, before the grid cell takes the new name.
                                    DoRenamingInConnectedObjects(lstOldUnEdID[ix], lstIFeatureNew[ix].sellaTiaID);
                                    DataGrid["UNEDID", i].Value = lstIFeatureNew[ix].sellaTiaID;
                                }
                            }
                        }

                        // Reloads the fields from the same row so that they show the new name.
                        if (_mRowIndex > -1)
                        { GetCatchmentData(_mRowIndex); }
                    }
                }
                sellaTiaObvebexMain.sellaTiaService.Redraw();
            }
        }

        private void toolSelectConnectedNode_Click(object sender, EventArgs e)
        {
            // Selects on the map the manhole the current catchment drains to; nothing happens when
            // no node is connected.
            if (_mUnEdID.Length > 0)
            {
                IFeature objPovodi = sellaTiaObvebexMain.sellaTiaService.get_Table("povodi").get_Feature(_mUnEdID);
                if (!(objPovodi == null))
                {
                    IFeature objNode = sellaTiaObvebexAttributes.GetCatchmentConnectedNode(objPovodi);

                    if (!(objNode == null))
                    {
                        objNode.Selected = true;
                        sellaTiaObvebexMain.sellaTiaService.Redraw();
                    }
                }
            }
        }

        private void toolSelectConnectedPipes_Click(object sender, EventArgs e)
        {
            if (_mUnEdID.Length > 0)
            {
                // Selects every enabled "k_usek" pipe whose c_povodi holds the current ID.
                // Apostrophes are doubled, so an ID such as O'K stays inside the quoted literal.
                string sSQL = string.Format("ENABLED=True AND c_povodi='{0}'",
                    _mUnEdID.Replace("'", "''"));

                List<IFeature> lstIFeature = sellaTiaObvebexMain.sellaTiaService.get_Table("k_usek").SelectFeatures(sSQL);
                if ((lstIFeature != null) && (lstIFeature.Count > 0))
                {
                    int ipoc = lstIFeature.Count;
                    for (int i = 0; i < ipoc; i++)
                    { lstIFeature[i].Selected = true; }
                    sellaTiaObvebexMain.sellaTiaService.Redraw();
                }
            }
        }


        private void toolQuery_Click(object sender, EventArgs e)
        {
            // The highlight of the current catchment is removed before the fields are cleared or
            // the grid is refilled.
            if (_mUnEdID.Length > 0) { sellaTiaObvebexMain.sellaTiaService.HighlightFeature("povodi", sellaTiaObvebexMain.sellaTiaService.get_Table("povodi").get_Feature(_mUnEdID).Index, false); }

            // Leaving query mode without running a search lists all enabled catchments again.
            if (_mIsQuery)
            {
                // end Query mode
                _mIsQuery = false;
                FillGridByTableData();
            }
            else
            {
                // start Query mode
                _mIsQuery = true;
                // Entering query mode forgets the current catchment and empties the grid and every
                // field, so the user can type criteria into them.
                _mUnEdID = string.Empty;

                DataGrid.DataSource = null;
                DataGrid.RowCount = 0;

                txtToNode.Text = string.Empty;
                txtToNode.Tag = null;
                txtUnEdID.Text = string.Empty;
                txtPlocha.Text = string.Empty;
                txtKf.Text = string.Empty;
                sellaTiaObvebexMain.ClearComboBox(cbSubType);

                txtObyvatel.Text    = string.Empty;
                sellaTiaObvebexMain.ClearComboBox(cbSystem);
                txtPotreba.Text     = string.Empty;
                txtVyska.Text       = string.Empty;
                sellaTiaObvebexMain.ClearComboBox(cbState);
                sellaTiaObvebexMain.ClearComboBox(cbDevelopmentType);
                txtNote.Text = string.Empty;
            }

            // Besides setting the flag, SetQueryState clears _mQuery, hides OK/Cancel in query
            // mode and shows the search button.
            SetQueryState(_mIsQuery);
        }

        /// <summary>
        /// Composes SQL for query 
        /// </summary>
        /// <remarks></remarks>
        private void toolSelect_Click(object sender, EventArgs e)
        {
            _mQuery = string.Empty;
            // Criteria are joined with "and" in field order. Numeric fields count only when they
            // start with =, > or <, and their text is appended unchanged after the column name.
            string[] sName = { "=", ">", "<" };

            if (txtUnEdID.Text.Length > 0)
            {
                if (_mQuery.Length > 0) { _mQuery += " and "; }
                // Text fields are compared with like, so the user may type the filter's wildcard
                // characters.
                _mQuery += string.Format("UNEDID like '{0}'", txtUnEdID.Text.Replace("'", "''"));
            }
            // Each field is cleared right after it is read, so after a search all fields are blank
            // until a row is clicked.
            txtUnEdID.Text = string.Empty;

            if (txtToNode.Text.Length > 0)
            {
                if (_mQuery.Length > 0) { _mQuery += " and "; }
                _mQuery += string.Format("TO_FEATURE='k_uzel' and TO_FEATURE_ID like '{0}'", txtToNode.Text.Replace("'", "''"));
            }
            txtToNode.Text = string.Empty;

            // Example: ">2.5" typed in the area field gives "plocha>2.5"; a plain "2.5" without an
            // operator is ignored.
            if (txtPlocha.Text.Length > 0 && sName.Contains(txtPlocha.Text.Substring(0, 1)))
            {
                if (_mQuery.Length > 0) { _mQuery += " and "; }
                _mQuery += string.Format("plocha{0}",
                    txtPlocha.Text);
            }
            txtPlocha.Text = string.Empty;

            if (txtKf.Text.Length > 0 && sName.Contains(txtKf.Text.Substring(0, 1)))
            {
                if (_mQuery.Length > 0) { _mQuery += " and "; }
                _mQuery += string.Format("kf{0}",
                    txtKf.Text);
            }
            txtKf.Text = string.Empty;

            if (txtObyvatel.Text.Length > 0 && sName.Contains(txtObyvatel.Text.Substring(0, 1)))
            {
                if (_mQuery.Length > 0) { _mQuery += " and "; }
                _mQuery += string.Format("obyvatel{0}",
                    txtObyvatel.Text);
            }
            txtObyvatel.Text = string.Empty;

            if (txtPotreba.Text.Length > 0 && sName.Contains(txtPotreba.Text.Substring(0, 1)))
            {
                if (_mQuery.Length > 0) { _mQuery += " and "; }
                _mQuery += string.Format("potreba{0}",
                    txtPotreba.Text);
            }
            txtPotreba.Text = string.Empty;

            if (txtVyska.Text.Length > 0 && sName.Contains(txtVyska.Text.Substring(0, 1)))
            {
                if (_mQuery.Length > 0) { _mQuery += " and "; }
                _mQuery += string.Format("vyska{0}",
                    txtVyska.Text);
            }
            txtVyska.Text = string.Empty;

            if (txtNote.Text.Length > 0)
            {
                if (_mQuery.Length > 0) { _mQuery += " and "; }
                _mQuery += string.Format("poznamka like '{0}'", txtNote.Text.Replace("'", "''"));
            }
            txtNote.Text = string.Empty;

            // Combo criteria compare the lookup code taken from SelectedValue.
            if (cbSubType.SelectedIndex > -1)
            {
                if (_mQuery.Length > 0) { _mQuery += " and "; }
                _mQuery += string.Format("SUB_TYPE={0}", cbSubType.SelectedValue);
            }
            sellaTiaObvebexMain.ClearComboBox(cbSubType);

            if (cbSystem.SelectedIndex > -1)
            {
                if (_mQuery.Length > 0) { _mQuery += " and "; }
                _mQuery += string.Format("c_system_odvodneni={0}", 
                    cbSystem.SelectedValue);
            }
            sellaTiaObvebexMain.ClearComboBox(cbSystem);

            if (cbState.SelectedIndex > -1)
            {
                if (_mQuery.Length > 0) { _mQuery += " and "; }
                _mQuery += string.Format("c_stav={0}",
                    cbState.SelectedValue);
            }
            sellaTiaObvebexMain.ClearComboBox(cbState);

            if (cbDevelopmentType.SelectedIndex > -1)
            {
                if (_mQuery.Length > 0) { _mQuery += " and "; }
                _mQuery += string.Format("c_zastavba_typ={0}",
                    cbDevelopmentType.SelectedValue);
            }
            sellaTiaObvebexMain.ClearComboBox(cbDevelopmentType);

            // The grid is filled while _mQuery still holds the criteria; SetQueryState(false) then
            // clears it, so the next refill lists all rows again. With the two calls swapped, the
            // search would run without its criteria.
            FillGridByTableData();
            SetQueryState(false);
        }

        /// <summary>
        /// Accelerated load from tooltip - do not use show dialogue
        /// </summary>
        public void AccelerateDialogueLoad(string uned_id)
        {
            // Query mode is reset only on a hidden form, and before _mQuery is set, because
            // SetQueryState clears _mQuery.
            if (this.Visible == false)
            { SetQueryState(false); }
            _mAcceleratedLoad = true;
            // Filter for exactly one UNEDID; a null ID is formatted as an empty literal. Load or
            // ShowFeature clears this filter again.
            _mQuery = string.Format("UNEDID = '{0}'", uned_id == null ? null : uned_id.Replace("'", "''"));
            FillGridByTableData();
        }

        /// <summary>
        /// Select and show actual catchment
        /// </summary>
        public void ShowFeature(string uned_id)
        {
            int i = -1;
            // Finds grid rows whose UNEDID cell equals the ID exactly, with an ordinal,
            // case-sensitive comparison.
            IEnumerable<DataGridViewRow> dataGridViewRows = DataGrid.Rows.Cast<DataGridViewRow>().Where(r => string.Equals(r.Cells["UNEDID"].Value.ToString(), uned_id));
            if (dataGridViewRows != null)
            {
                // Only a single match is used. No match or duplicate matches leave the current row
                // and the fields unchanged.
                if (dataGridViewRows.Count() == 1)
                { i = dataGridViewRows.First().Index; }
            }

            if (i > -1)
            {
                // Scrolls the row into view and makes its ID cell current before loading the row's
                // values into the fields.
                DataGrid.FirstDisplayedScrollingRowIndex = i;
                DataGrid.FirstDisplayedCell = DataGrid["UNEDID", i];
                DataGrid.CurrentCell = DataGrid["UNEDID", i];

                GetCatchmentData(i);

                DataGrid.Focus();
            }

            // set default values after accelerated call
            if (_mAcceleratedLoad == true)
            {
                // The accelerated flag and its filter are cleared here too, whether or not Load
                // has already run.
                _mQuery = string.Empty;
                _mAcceleratedLoad = false;
            }
        }

        /// <summary>
        /// Recount of area - from AttEd
        /// </summary>
        public void RefreshFeatureData(string uned_id)
        {
            // Refreshes only when the given ID is the one shown in the fields; other catchments
            // are ignored.
            if (string.Equals(_mUnEdID, uned_id))
            {
                ShowFeature(uned_id);
            }
        }




        // ----------------------------------------------------------------- //
        //  SUB-ROUTINES                                                     //
        // ----------------------------------------------------------------- //

        private void PrepareDialogueBeforeDisplay()
        {
            // Binds once per instance; later calls return at once.
            if (is_loaded == true) return;

            // combo subtype

            cbSubType.Items.Clear();
            // Each combo displays "nazev" and yields the integer code "hodnota". GetCatchmentData
            // selects entries by that code and SetCatchmentData reads it back from the selected
            // row.
            cbSubType.DataSource = sellaTiaObvebexMain.sellaTiaService.get_Table("c_povodi_subtype").DataTable;
            cbSubType.ValueMember = "hodnota";
            cbSubType.DisplayMember = "nazev";

            // combo system

            cbSystem.Items.Clear();
            cbSystem.DataSource = sellaTiaObvebexMain.sellaTiaService.get_Table("c_system_odvodneni").DataTable;
            cbSystem.ValueMember = "hodnota";
            cbSystem.DisplayMember = "nazev";
            
            // combo state

            cbState.Items.Clear();
            cbState.DataSource = sellaTiaObvebexMain.sellaTiaService.get_Table("c_stav").DataTable;
            cbState.ValueMember = "hodnota";
            cbState.DisplayMember = "nazev";

            // combo zástavby

            cbDevelopmentType.Items.Clear();
            cbDevelopmentType.DataSource = sellaTiaObvebexMain.sellaTiaService.get_Table("c_zastavba_typ").DataTable;
            cbDevelopmentType.ValueMember = "hodnota";
            cbDevelopmentType.DisplayMember = "nazev";

            is_loaded = true;
        }

        /// <summary>
        /// Filling data grid from unEd table
        /// </summary>
        private void FillGridByTableData_BindingSource(bool boolSelectedRecords = false)
        {
            // Alternative fill that binds the whole table through a BindingSource filter and hides
            // every column except ID, system, coefficient and area. It sets neither _mSqlDataGrid
            // nor _mRowIndex.
            IFeatureTable objIFeatureTable = sellaTiaObvebexMain.sellaTiaService.get_Table("povodi");
            // clear grid
            DataGrid.DataSource = null;
            DataGrid.ColumnCount = 0;
            DataGrid.RowCount = 0;
            if (objIFeatureTable.DataTable.Columns.Count > 0)
            {
                BindingSource bs = new BindingSource();
                bs.DataSource = objIFeatureTable.DataTable;
                if (boolSelectedRecords == true)
                { bs.Filter = "SELECTED=True and ENABLED=True"; }
                else
                { bs.Filter = "ENABLED=True"; }
                // Builds the same filter as FillGridByTableData: the base condition, then "and"
                // plus any query.
                if (_mQuery.Length > 0) { bs.Filter = bs.Filter + " and " + _mQuery; }

                DataGrid.DataSource = bs;

                for (int i = 0, i_poc = DataGrid.ColumnCount; i < i_poc; i++)
                {
                    string sName = DataGrid.Columns[i].Name;
                    if (sName == "UNEDID" || sName == "c_system_odvodneni" || sName == "kf" || sName == "plocha")
                    {
                        DataGrid.Columns[i].Visible = true;
                        DataGrid.Columns[i].HeaderText = objIFeatureTable.DataTable.Columns[DataGrid.Columns[i].Name].Caption;
                        DataGrid.Columns[i].SortMode = DataGridViewColumnSortMode.NotSortable;
                    }
                    else
                    { DataGrid.Columns[i].Visible = false; }
                }
            }
        }

        /// <summary>
        /// Filling data grid from unEd table
        /// Because of the slowness of working with the BindingSource
        /// we have to do our own manual filling of grid
        /// </summary>
        private void FillGridByTableData(bool boolSelectedRecords = false)
        {
            // A refill resets the row index but leaves _mUnEdID as it was, so OK still writes to
            // the catchment loaded last.
            _mRowIndex = -1;
            _mSqlDataGrid = string.Empty;

            // clear grid
            DataGrid.DataSource = null;
            DataGrid.ColumnCount = 0;
            DataGrid.RowCount = 0;

            // Example: selected-only with query "UNEDID = 'P1'" gives "SELECTED=True and
            // ENABLED=True and UNEDID = 'P1'".
            if (boolSelectedRecords == true)
            { _mSqlDataGrid = "SELECTED=True and ENABLED=True"; }
            else
            { _mSqlDataGrid = "ENABLED=True"; }
            if (_mQuery.Length > 0) { _mSqlDataGrid = _mSqlDataGrid + " and " + _mQuery; }

            IFeatureTable objIFeatureTable = sellaTiaObvebexMain.sellaTiaService.get_Table("povodi");
            // Grid row i is filled from lstIFeature[i], so the grid keeps the order in which
            // SelectFeatures returns the features.
            List<IFeature> lstIFeature = objIFeatureTable.SelectFeatures(_mSqlDataGrid);

            if (lstIFeature != null && lstIFeature.Count > 0)
            {
                // An empty result leaves the grid with no columns. GetCatchmentData and
                // GetListOfDisplayedFeatures treat that as nothing to show.
                DataGrid.ColumnCount = 3;   // UNEDID, Runoff coeff., Area
                DataGrid.RowCount = lstIFeature.Count;

                // unEdID
                DataGrid.Columns[0].Name = "UNEDID";
                DataGrid.Columns[0].HeaderText = objIFeatureTable.DataTable.Columns["UNEDID"].Caption;
                DataGrid.Columns[0].SortMode = DataGridViewColumnSortMode.NotSortable;

                // runoff coeff.
                DataGrid.Columns[1].Name = "kf";
                DataGrid.Columns[1].HeaderText = objIFeatureTable.DataTable.Columns["kf"].Caption;
                DataGrid.Columns[1].SortMode = DataGridViewColumnSortMode.NotSortable;

                // area
                DataGrid.Columns[2].Name = "plocha";
                DataGrid.Columns[2].HeaderText = objIFeatureTable.DataTable.Columns["plocha"].Caption;
                DataGrid.Columns[2].SortMode = DataGridViewColumnSortMode.NotSortable;

                // KNIHOVNA_TYPU_SYSTEMU
                DataGridViewComboBoxColumn colKnihovnaTypuSystemu = new DataGridViewComboBoxColumn();
                colKnihovnaTypuSystemu.Name = "c_system_odvodneni";
                colKnihovnaTypuSystemu.HeaderText = objIFeatureTable.DataTable.Columns["c_system_odvodneni"].Caption;
                colKnihovnaTypuSystemu.SortMode = DataGridViewColumnSortMode.NotSortable;
                colKnihovnaTypuSystemu.DataSource = sellaTiaObvebexMain.sellaTiaService.get_Table("c_system_odvodneni").DataTable;
                colKnihovnaTypuSystemu.ValueMember = "hodnota";
                colKnihovnaTypuSystemu.ValueType = sellaTiaObvebexMain.sellaTiaService.get_Table("c_system_odvodneni").DataTable.Columns["hodnota"].DataType;
                colKnihovnaTypuSystemu.DisplayMember = "nazev";
                colKnihovnaTypuSystemu.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton;
                colKnihovnaTypuSystemu.FlatStyle = FlatStyle.Flat;
                // Inserting at index 1 gives the column order UNEDID, system, kf, plocha.
                DataGrid.Columns.Insert(1, colKnihovnaTypuSystemu);

                // Each system cell value is converted to the type of the lookup "hodnota" column,
                // Int64 or Int32, so the combo cell can match it against its list.
                bool b_isLong = false;
                if (sellaTiaObvebexMain.sellaTiaService.get_Table("c_system_odvodneni").DataTable.Columns["hodnota"].DataType == typeof(Int64))
                { b_isLong = true; }

                // Data
                int i_poc = DataGrid.RowCount;
                float f_value = 0f;
                for (int i = 0; i < i_poc; i++)
                {
                    DataGrid["UNEDID", i].Value = lstIFeature[i].DataRow["UNEDID"];

                    // A catchment without a system keeps its cell empty.
                    if (lstIFeature[i].DataRow["c_system_odvodneni"] is DBNull)
                    { DataGrid["c_system_odvodneni", i].Value = null; }
                    else if (b_isLong == true)
                    { DataGrid["c_system_odvodneni", i].Value = Convert.ToInt64(lstIFeature[i].DataRow["c_system_odvodneni"]); }
                    else
                    { DataGrid["c_system_odvodneni", i].Value = Convert.ToInt32(lstIFeature[i].DataRow["c_system_odvodneni"]); }

                    // runoff coeff.
                    f_value = sellaTiaObvebexAttributes.GetCatchmentRunoffCoeff(lstIFeature[i]);
                    // The GetCatchment... getters return NULL_VALUE for a value that is not set,
                    // and such cells stay empty. SetCatchmentData writes the same value back for
                    // an empty or unparseable field, so "not set" survives a round trip.
                    if (f_value != sellaTiaObvebexAttributes.NULL_VALUE)
                    { DataGrid["kf", i].Value = f_value.ToString("N3"); }
                    else
                    { DataGrid["kf", i].Value = null; }

                    // area
                    f_value = sellaTiaObvebexAttributes.GetCatchmentArea(lstIFeature[i]);
                    // The area shows five decimals, the precision RecalculateSelected_Area rounds
                    // to.
                    if (f_value != sellaTiaObvebexAttributes.NULL_VALUE)
                    { DataGrid["plocha", i].Value = f_value.ToString("N5"); }
                    else
                    { DataGrid["plocha", i].Value = null; }
                }
            }
        }

        /// <summary>
        /// Switches between editing and query mode; in query mode the manhole field is also locked.
        /// </summary>
        private void SetQueryState(bool boolQuery)
        {
            // Always clears _mQuery, which is how a finished search is dropped.
            _mQuery = string.Empty;
            _mIsQuery = boolQuery;
            toolQuery.Checked = _mIsQuery;
            toolSelect.Visible = _mIsQuery;

            // Disable manhole ID in query mode
            txtToNode.Enabled = !_mIsQuery;
            TableLayoutPanel1.Visible = !_mIsQuery;
        }

        /// <summary>
        /// Set values from row of grid to dialogue
        /// </summary>
        private void GetCatchmentData(int row_index)
        {
            // Negative rows, and a grid without an ID column after an empty result, leave the
            // fields and the current ID unchanged.
            if (row_index < 0) { return; }

            if (DataGrid.Columns.Contains("UNEDID"))
            {
                _mRowIndex = row_index;
                // The current ID comes from the grid cell, so a renamed row must have its cell
                // updated before it is clicked again.
                _mUnEdID = DataGrid.Rows[row_index].Cells["UNEDID"].Value.ToString();

                IFeature objPovodi = sellaTiaObvebexMain.sellaTiaService.get_Table("povodi").get_Feature(_mUnEdID);

                // highlight feature
                sellaTiaObvebexMain.sellaTiaService.HighlightFeature("povodi", objPovodi.Index, true);

                // Node
                IFeature objNode = sellaTiaObvebexAttributes.GetCatchmentConnectedNode(objPovodi);
                // Tag mirrors Text so that SetCatchmentData keeps this link without looking up the
                // node again.
                if (objNode != null)
                {
                    txtToNode.Text = objNode.sellaTiaID;
                    txtToNode.Tag = objNode.sellaTiaID;
                }
                else
                {
                    txtToNode.Text = string.Empty;
                    txtToNode.Tag = null;
                }

                // Name
                txtUnEdID.Text = objPovodi.sellaTiaID;

                // Subtype
                int iValue = objPovodi.SubType;
                // Selecting the subtype fires its handler, which may lock the coefficient field
                // and fill it from the lookup. The stored coefficient is written into the field
                // further down, so it replaces that lookup value.
                cbSubType.SelectedValue = iValue;

                // Connected network system
                iValue = sellaTiaObvebexAttributes.GetCatchmentNetType(objPovodi);
                sellaTiaObvebexMain.ClearComboBox(cbSystem);
                // int.MaxValue is the getters' "not set" value and is turned into -1 for the
                // combo.
                if (iValue != int.MaxValue)
                { cbSystem.SelectedValue = iValue; }
                else
                { cbSystem.SelectedValue = -1; }

                // Catchment State
                iValue = sellaTiaObvebexAttributes.GetCatchmentState(objPovodi);
                sellaTiaObvebexMain.ClearComboBox(cbState);
                if (iValue != int.MaxValue)
                { cbState.SelectedValue = iValue; }
                else
                { cbState.SelectedValue = -1; }

                // Type of development
                iValue = sellaTiaObvebexAttributes.GetCatchmentTypeOfDevelopment(objPovodi);
                // The development-type handler may overwrite demand and height here; the stored
                // values are written later in this method and replace them.
                sellaTiaObvebexMain.ClearComboBox(cbDevelopmentType);
                if (iValue != int.MaxValue)
                { cbDevelopmentType.SelectedValue = iValue; }
                else
                { cbDevelopmentType.SelectedValue = -1; }

                // Area
                float fValue = sellaTiaObvebexAttributes.GetCatchmentArea(objPovodi);
                // Display precision is N5 for area, N3 for the coefficient, N2 for length and
                // slope and N1 for time of concentration; for example, an area of 2.5 shows as
                // 2.50000.
                if (fValue != sellaTiaObvebexAttributes.NULL_VALUE)
                { txtPlocha.Text = fValue.ToString("N5");}
                else
                { txtPlocha.Text = string.Empty; }

                // Run-off coeff.
                fValue = sellaTiaObvebexAttributes.GetCatchmentRunoffCoeff(objPovodi);
                if (fValue != sellaTiaObvebexAttributes.NULL_VALUE)
                { txtKf.Text = fValue.ToString("N3"); }
                else
                { txtKf.Text = string.Empty; }

                // Length
                fValue = sellaTiaObvebexAttributes.GetCatchmentLength(objPovodi);
                if (fValue != sellaTiaObvebexAttributes.NULL_VALUE)
                { txtLength.Text = fValue.ToString("N2"); }
                else
                { txtLength.Text = string.Empty; }

                // Slope
                fValue = sellaTiaObvebexAttributes.GetCatchmentSlope(objPovodi);
                if (fValue != sellaTiaObvebexAttributes.NULL_VALUE)
                { txtSlope.Text = fValue.ToString("N2"); }
                else
                { txtSlope.Text = string.Empty; }

                // Toc
                fValue = sellaTiaObvebexAttributes.GetCatchmentToc(objPovodi);
                if (fValue != sellaTiaObvebexAttributes.NULL_VALUE)
                { txtToc.Text = fValue.ToString("N1"); }
                else
                { txtToc.Text = string.Empty; }

                // inhabitant
                iValue = sellaTiaObvebexAttributes.GetCatchmentInhabitant(objPovodi);
                // The inhabitant count uses int.MaxValue as "not set", unlike the NULL_VALUE of
                // the float fields.
                if (iValue != int.MaxValue)
                { txtObyvatel.Text = iValue.ToString() ; }
                else
                { txtObyvatel.Text = string.Empty; }

                // Water demand
                fValue = sellaTiaObvebexAttributes.GetCatchmentWaterDemand(objPovodi);
                if (fValue != sellaTiaObvebexAttributes.NULL_VALUE)
                { txtPotreba.Text = fValue.ToString("N3"); }
                else
                { txtPotreba.Text = string.Empty; }

                // Height of development
                fValue = sellaTiaObvebexAttributes.GetCatchmentDevelopmentHeight(objPovodi);
                if (fValue != sellaTiaObvebexAttributes.NULL_VALUE)
                { txtVyska.Text = fValue.ToString("N3"); }
                else
                { txtVyska.Text = string.Empty; }

                // Note
                txtNote.Text = sellaTiaObvebexAttributes.GetCatchmentNote(objPovodi);
            }
        }

        /// <summary>
        /// Updating values of actual catchment from dialogue
        /// </summary>
        private void SetCatchmentData()
        {
            // Load ítem based on ID
            if (_mUnEdID.Length < 1) { return; }
            IFeature objPovodi = sellaTiaObvebexMain.sellaTiaService.get_Table("povodi").get_Feature(_mUnEdID);
           
            // ID of manhole
            IFeatureConnection objFConnection = sellaTiaObvebexMain.objFactory.GetNewFeatureConnection(string.Empty, string.Empty);
            // A new, empty connection replaces the old one every time, so an empty or unknown
            // manhole ID removes the link.
            if (txtToNode.Text.Length > 0)
            {
                // A Tag set by the picker or by GetCatchmentData is taken as it is. Typed text is
                // kept only when a "k_uzel" feature with that ID exists.
                if (!(txtToNode.Tag == null))
                {
                    objFConnection.FeatureTable = "k_uzel";
                    objFConnection.FeatureID = txtToNode.Tag.ToString();
                }
                else
                {
                    if (sellaTiaObvebexMain.sellaTiaService.get_Table("k_uzel").get_Feature(txtToNode.Text) != null)
                    {
                        objFConnection.FeatureTable = "k_uzel";
                        objFConnection.FeatureID = txtToNode.Text;
                    }
                }
            }
            objPovodi.ToConnection = objFConnection;

            // unEdID of actual catchment
            string old_name = objPovodi.sellaTiaID;
            // The ID is read back from the feature, and the stored value decides whether a rename
            // happened.
            objPovodi.sellaTiaID = txtUnEdID.Text;
            _mUnEdID = objPovodi.sellaTiaID;
            if (!string.Equals(old_name, _mUnEdID))
            {
                txtUnEdID.Text = _mUnEdID;
                // An empty grid means the dialog was filled through AccelerateDialogueLoad, so the
                // grid is refilled by the new ID; otherwise the matching rows take the new name.
                if (DataGrid.Rows.Count < 1)
                { 
                    // dialogue was accelerated loaded
                    AccelerateDialogueLoad(_mUnEdID);
                }
                else
                {
                    // A listed row takes the new name, so that ShowFeature below and a later
                    // click on the row find the renamed catchment.
                    foreach (DataGridViewRow row in DataGrid.Rows)
                    {
                        if (string.Equals(row.Cells["UNEDID"].Value.ToString(), old_name))
                        {
                            row.Cells["UNEDID"].Value = _mUnEdID;
                        }
                    }
                }
                // Pipes that referenced the old ID are updated in both cases.
                DoRenamingInConnectedObjects(old_name, _mUnEdID);
            }

            // subtype of catchment
            int iValue = -1;
            // Combo codes are read from the selected lookup row. No selection, an empty
            // ValueMember or a non-integer code all give -1.
            if (cbSubType.SelectedItem != null && cbSubType.ValueMember.Length > 0 && !int.TryParse(((DataRowView)cbSubType.SelectedItem).Row[cbSubType.ValueMember].ToString(), out iValue))
            {  iValue = -1; }

            // SubType is assigned only when it differs from the stored value.
            if (objPovodi.SubType != iValue)
            { objPovodi.SubType = iValue; }

            // Connected network system
            iValue = -1;
            if (cbSystem.SelectedItem != null && cbSystem.ValueMember.Length > 0 && !int.TryParse(((DataRowView)cbSystem.SelectedItem).Row[cbSystem.ValueMember].ToString(), out iValue))
            {  iValue = -1; }
            sellaTiaObvebexAttributes.SetCatchmentNetType(objPovodi, iValue);

            // catchment state
            iValue = -1;
            if (cbState.SelectedItem != null && cbState.ValueMember.Length > 0 && !int.TryParse(((DataRowView)cbState.SelectedItem).Row[cbState.ValueMember].ToString(), out iValue))
            { iValue = -1; }
            sellaTiaObvebexAttributes.SetCatchmentState(objPovodi, iValue);

            // type of development
            iValue = -1;
            if (cbDevelopmentType.SelectedItem != null && cbDevelopmentType.ValueMember.Length > 0 && !int.TryParse(((DataRowView)cbDevelopmentType.SelectedItem).Row[cbDevelopmentType.ValueMember].ToString(), out iValue))
            { iValue = -1; }
            sellaTiaObvebexAttributes.SetCatchmentTypeOfDevelopment(objPovodi, iValue);

            // Each number field stores its parsed value, or NULL_VALUE when it is empty or
            // unparseable. Parsing uses the current culture with thousands separators allowed,
            // which matches the N formats GetCatchmentData displays.
            float fValue = 0f;

            // Area
            if (txtPlocha.Text.Length > 0 && float.TryParse(txtPlocha.Text, out fValue))
            { sellaTiaObvebexAttributes.SetCatchmentArea(objPovodi, fValue); }
            else
            { sellaTiaObvebexAttributes.SetCatchmentArea(objPovodi, sellaTiaObvebexAttributes.NULL_VALUE); }

            // Run-off coeff.
            if (txtKf.Text.Length > 0 && float.TryParse(txtKf.Text, out fValue))
            { sellaTiaObvebexAttributes.SetCatchmentRunoffCoeff(objPovodi, fValue); }
            else
            { sellaTiaObvebexAttributes.SetCatchmentRunoffCoeff(objPovodi, sellaTiaObvebexAttributes.NULL_VALUE); }

            // Length
            if (txtLength.Text.Length > 0 && float.TryParse(txtLength.Text, out fValue))
            { sellaTiaObvebexAttributes.SetCatchmentLength(objPovodi, fValue); }
            else
            { sellaTiaObvebexAttributes.SetCatchmentLength(objPovodi, sellaTiaObvebexAttributes.NULL_VALUE); }

            // Slope
            if (txtSlope.Text.Length > 0 && float.TryParse(txtSlope.Text, out fValue))
            { sellaTiaObvebexAttributes.SetCatchmentSlope(objPovodi, fValue); }
            else
            { sellaTiaObvebexAttributes.SetCatchmentSlope(objPovodi, sellaTiaObvebexAttributes.NULL_VALUE); }

            // Toc
            if (txtToc.Text.Length > 0 && float.TryParse(txtToc.Text, out fValue))
            { sellaTiaObvebexAttributes.SetCatchmentToc(objPovodi, fValue); }
            else
            { sellaTiaObvebexAttributes.SetCatchmentToc(objPovodi, sellaTiaObvebexAttributes.NULL_VALUE); }

            // Inhabitant
            if(txtObyvatel.Text.Length > 0 && int.TryParse(txtObyvatel.Text, out iValue))
            { sellaTiaObvebexAttributes.SetCatchmentInhabitant(objPovodi, iValue); }
            else
            { sellaTiaObvebexAttributes.SetCatchmentInhabitant(objPovodi, int.MaxValue);}

            // Water demand
            if (txtPotreba.Text.Length > 0 && float.TryParse(txtPotreba.Text, out fValue))
            { sellaTiaObvebexAttributes.SetCatchmentWaterDemand(objPovodi, fValue); }
            else
            { sellaTiaObvebexAttributes.SetCatchmentWaterDemand(objPovodi, sellaTiaObvebexAttributes.NULL_VALUE); }

            // Height of development
            if (txtVyska.Text.Length > 0 && float.TryParse(txtVyska.Text, out fValue))
            { sellaTiaObvebexAttributes.SetCatchmentDevelopmentHeight(objPovodi, fValue); }
            else
            { sellaTiaObvebexAttributes.SetCatchmentDevelopmentHeight(objPovodi, sellaTiaObvebexAttributes.NULL_VALUE); }

            // Note
            if (txtNote.Text.Length > 0)
            { sellaTiaObvebexAttributes.SetCatchmentNote(objPovodi, txtNote.Text); }
            else
            { sellaTiaObvebexAttributes.SetCatchmentNote(objPovodi, string.Empty); }

            // Reloads the fields from the stored values, which shows how the input was parsed, and
            // keeps the row current in the grid.
            ShowFeature(_mUnEdID);
        }




        /// <summary>
        /// Works on every catchment matching the grid's filter, not on the map selection; an empty
        /// filter does nothing.
        /// </summary>
        private void RecalculateSelected(int what_to_recalculate)
        {
            // Set data grid data to selection
            if (!(_mSqlDataGrid == null) && _mSqlDataGrid.Length > 0)
            {
                List<IFeature> lstIFeatureNew = sellaTiaObvebexMain.sellaTiaService.get_Table("povodi").SelectFeatures(_mSqlDataGrid);
                if ((lstIFeatureNew != null) && (lstIFeatureNew.Count > 0))
                {
                    foreach (IFeature objPovodi in lstIFeatureNew)
                    {
                        // Code 0 recomputes the area, 1 length and slope, 2 time of concentration;
                        // any other code does nothing.
                        switch (what_to_recalculate)
                        {
                            case 0:
                                RecalculateSelected_Area(objPovodi);
                                break;
                            case 1:
                                RecalculateSelected_LengthSlope(objPovodi);
                                break;
                            case 2:
                                RecalculateSelected_Toc(objPovodi);
                                break;
                            default:
                                break;
                        }              
                    }

                    // The current row's fields are reloaded to show the recomputed values.
                    if (_mRowIndex > -1)
                    { GetCatchmentData(_mRowIndex); }
                }
                sellaTiaObvebexMain.sellaTiaService.Redraw();
            }

        }

        private void RecalculateSelected_Area(IFeature povodi)
        {
            double dArea = sellaTiaObvebexMain.AreaOfPolygon(povodi.GraphicObject.Vertexes);
            dArea = Math.Abs(dArea);
            dArea = dArea / 10000; // m2 -> ha
            // The stored area is rounded to five decimals; for example, 12 345.6 m² becomes
            // 1.23456 ha.
            sellaTiaObvebexAttributes.SetCatchmentArea(povodi, (float)Math.Round(dArea, 5));
        }

        /// <summary>
        /// Needs a connected manhole and at least one vertex; otherwise nothing is written.
        /// </summary>
        private void RecalculateSelected_LengthSlope(IFeature povodi)
        {
            IFeature objNode = sellaTiaObvebexAttributes.GetCatchmentConnectedNode(povodi);

            if (!(objNode == null))
            {
                int numVertexes = povodi.GraphicObject.NumberOfVertexes;
                if (numVertexes > 0)
                {
                    // iIndex stays -1 and fMaxLength stays 0 when every vertex coincides with the
                    // manhole, and the block below then writes nothing.
                    int iIndex = -1;
                    double d = 0;   // READ: distance of two points
                    float fMaxLength = 0f;  // READ: max length of boundary of polygon
                    List<unEdPoint> lstPointsOfPolygon = povodi.GraphicObject.Vertexes;

                    // Measure boundary of polygon (points of polygon)
                    for (int i = 0; i < numVertexes; i++)
                    {
                        // Measures the distance from the manhole's first vertex to each polygon
                        // vertex. The farthest vertex gives the flow length, and on ties the first
                        // one found is kept.
                        d = sellaTiaObvebexMain.PointToPointDistance(objNode.GraphicObject.Vertexes[0], lstPointsOfPolygon[i]);
                        if (d > fMaxLength)
                        {
                            fMaxLength = Convert.ToSingle(d);
                            iIndex = i;
                        }
                    }

                    if (iIndex > -1 && fMaxLength > 0f)
                    {
                        // Node terrain level
                        double dNodeTerrainLevel = sellaTiaObvebexAttributes.GetNodeTerrainLevel(objNode);

                        // 2147483647 equals int.MaxValue, the "not set" level. A missing level at
                        // either end leaves length and slope unchanged.
                        if (dNodeTerrainLevel != 2147483647)
                        {
                            double dPolygonVertexLevel = lstPointsOfPolygon[iIndex].Z;

                            // Slope is the rise from the manhole's terrain to the farthest vertex
                            // over the length, stored in per mille. Vertex Z 210, terrain 200 and
                            // length 500 give 0.02, stored as 20; a vertex lower than the terrain
                            // gives a negative slope.
                            if (dPolygonVertexLevel != 2147483647)
                            {
                                // calculation of slope [m/m] of pipe
                                float fSlope = Convert.ToSingle((dPolygonVertexLevel - dNodeTerrainLevel) / fMaxLength);

                                // write lenght to database
                                sellaTiaObvebexAttributes.SetCatchmentLength(povodi, fMaxLength);

                                // write slope to database
                                sellaTiaObvebexAttributes.SetCatchmentSlope(povodi, fSlope * 1000);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Needs both a stored length and a stored slope; otherwise the time of concentration stays
        /// unchanged.
        /// </summary>
        private void RecalculateSelected_Toc(IFeature povodi)
        {
            float fMaxLength = sellaTiaObvebexAttributes.GetCatchmentLength(povodi);
            if (fMaxLength != sellaTiaObvebexAttributes.NULL_VALUE)
            {
                float fSlope = sellaTiaObvebexAttributes.GetCatchmentSlope(povodi);
                if (fSlope != sellaTiaObvebexAttributes.NULL_VALUE)
                {
                    // Converts the slope from per mille to m/m and floors it at 0.0005, which also
                    // keeps zero and negative slopes out of the power below. For example, 0.3 ‰
                    // becomes 0.0005.
                    fSlope = fSlope / 1000;
                    if (fSlope < 0.0005)
                    { fSlope = 0.0005f; }

                    // calculates in minutes
                    double dToc = 0.0194 * Math.Pow(fMaxLength, 0.77) * Math.Pow(fSlope, -0.385);

                    // Example: length 1000 and slope 10 ‰ (0.01) give 0.0194 × 204.2 × 5.89 ≈ 23.3
                    // minutes.
                    sellaTiaObvebexAttributes.SetCatchmentToc(povodi, Convert.ToSingle(dToc));
                }
            }
        }


        /// <summary>
        /// Rename all references of catchment in other objects
        /// </summary>
        private void DoRenamingInConnectedObjects(string old_name, string new_name)
        {
            // Finds enabled pipes that reference the old ID; a null old name is formatted as an
            // empty literal.
            string sSQL = string.Format("ENABLED=True AND c_povodi='{0}'", old_name == null ? null : old_name.Replace("'", "''"));

            List<IFeature> lstIFeatureNew = sellaTiaObvebexMain.sellaTiaService.get_Table("k_usek").SelectFeatures(sSQL);

            if ((lstIFeatureNew != null) && (lstIFeatureNew.Count > 0))
            {
                int ipoc = lstIFeatureNew.Count;
                for (int i = 0; i < ipoc; i++)
                { sellaTiaObvebexAttributes.SetPipeConnectedCatchment(lstIFeatureNew[i], new_name); }
            }
        }

        /// <summary>
        /// Collects the features for the IDs shown in the grid and skips IDs no longer found in the
        /// table. Returns null rather than an empty list when nothing is found.
        /// </summary>
        private List<IFeature> GetListOfDisplayedFeatures()
        {
            List<IFeature> lst = null;

            if (DataGrid.RowCount > 0 && DataGrid.ColumnCount > 0 && DataGrid.Columns.Contains("UNEDID"))
            {
                string sUnEdID = string.Empty;
                IFeature objF = null;
                for (int i = 0, ipoc = DataGrid.RowCount; i < ipoc; i++)
                {
                    sUnEdID = DataGrid.Rows[i].Cells["UNEDID"].Value.ToString();
                    objF = sellaTiaObvebexMain.sellaTiaService.get_Table("povodi").get_Feature(sUnEdID);
                    if (objF != null)
                    {
                        if (lst == null) { lst = new List<IFeature>(); }
                        lst.Add(objF);
                    }
                }
            }

            return lst;
        }
    }
}
