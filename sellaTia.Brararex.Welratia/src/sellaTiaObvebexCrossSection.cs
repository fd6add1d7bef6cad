/*
 * Edits cross-section features of the "r_cross_section" table. The upper list grid shows enabled
 * records filtered by a query string, and a click loads one record into the text fields. The same
 * record fills parallel per-vertex arrays, which feed the lower vertex grid and an
 * elevation-over-distance graph. Edits made in the vertex grid are read back into those arrays and
 * redrawn. OK writes the fields and the vertex elevations back to the feature and its linked
 * junctions. Query mode empties the fields so the user can type criteria, which Provést dotaz
 * turns into a filter for the list. _mSellaTiaID names the shown record, and _mIsFillingGrid stops
 * the grid events from acting while cells are filled in code.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using ZedGraph;
using sellaTia.Common;
using sellaTia.TypeLib;

namespace sellaTia.Brararex.Welratia
{
    public partial class sellaTiaObvebexCrossSection : Form
    {
        /// <summary>
        /// Only builds the controls. Data is loaded in Load, so AccelerateDialogueLoad can be
        /// called first to choose the short path.
        /// </summary>
        public sellaTiaObvebexCrossSection()
        {
            InitializeComponent();
        }

        // definice vlastností
        // ==========================================================================================
        private String _mSellaTiaID = String.Empty;
        /// <summary>
        /// Index in DataGrid of the record shown in the fields, or -1 when none.
        /// FillGridByTableData resets it on every refill.
        /// </summary>
        private Int32 _mRowIndex = -1;
        /// <summary>
        /// Vertex row last clicked in XYZGrid, set in XYZGrid_RowHeaderMouseClick.
        /// JunctionMoveOverCrossSection uses it as the target of the row menu.
        /// </summary>
        private Int32 _mXYZRowIndex = -1;

        /// <summary>
        /// Extra filter clause joined with " and " to the ENABLED condition. toolSelect_Click or
        /// AccelerateDialogueLoad build it, and SetQueryState empties it.
        /// </summary>
        private String _mQuery = String.Empty;
        /// <summary>
        /// The full filter expression behind the current list. toolDataOut and toolDataRename reuse
        /// it to select the same features from the table.
        /// </summary>
        private String _mSqlDataGrid = String.Empty;

        /// <summary>
        /// Makes PrepareDialogueBeforeDisplay run only once; a second run would add another "type"
        /// column to XYZGrid.
        /// </summary>
        private Boolean is_loaded = false;
        /// <summary>
        /// Parallel arrays indexed by vertex position of the shown cross-section. _mX and _mY come
        /// from the vertex coordinates, and distance, elevation, junction and type come from
        /// FillCrossSectionSpecification.
        /// </summary>
        private double[] _mX;
        private double[] _mY;
        private float[] _mZ;
        private float[] _mDistance;
        private double[] _mRoughness;
        private String[] _mJunction;
        private Int32[] _mType;
        /// <summary>
        /// True while FillXYZDRTGrid writes cells, so CellValueChanged does not read a half-filled
        /// grid back and clicks on either grid are ignored.
        /// </summary>
        private Boolean _mIsFillingGrid = false;
        private Boolean _mIsQuery = false;
        /// <summary>
        /// Set by AccelerateDialogueLoad so that Load keeps the list it already filtered. Load or
        /// ShowFeature clears it again together with _mQuery.
        /// </summary>
        private Boolean _mAcceleratedLoad = false;

        // definice událostí
        // ==========================================================================================

        private void sellaTiaObvebexCrossSection_Load(Object sender, EventArgs e)
        {
            // Errors are only logged, so a failure leaves the form open in whatever state it
            // reached.
            try
            {
                DataGrid.Tag = "DONOTTRANSLATE";
                // nastavení textu dialogu a komponent
                sellaTiaObvebexMain.UpdateLanguageOfForm(this);
                // ContextMenu
                sellaTiaObvebexMain.UpdateControl(this.Name, ctxRowMenu);
                // inicializace dialogu
                PrepareDialogueBeforeDisplay();
                // On the normal path the query is cleared, every enabled record is listed and the
                // first row is shown. With an empty list GetCrossSectionData returns at once,
                // because the list then has no columns.
                if (!_mAcceleratedLoad)
                {
                    SetQueryState(false);
                    FillGridByTableData();
                    GetCrossSectionData(0);
                }
                // After an accelerated load the list keeps the single-record filter, and _mQuery
                // is emptied so later refills show all records again.
                if (_mAcceleratedLoad)
                {
                    _mQuery = string.Empty;
                    _mAcceleratedLoad = false;
                }
            }
            catch (Exception ex)
            {
                sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexCrossSection:sellaTiaObvebexCrossSection_Load", ex, "");
            }
        }

        private void sellaTiaObvebexCrossSection_Resize(Object sender, EventArgs e)
        {
            try
            {
                // Keeps a 25-pixel margin on the right and 5 pixels above the OK/Cancel panel. The
                // panel is anchored to the bottom, so its Top follows the form height.
                SplitContainer1.Width = this.Width - SplitContainer1.Left - 25;
                SplitContainer1.Height = TableLayoutPanel1.Top - SplitContainer1.Top - 5;
            }
            catch (Exception ex)
            {
                sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexCrossSection:sellaTiaObvebexCrossSection_Resize", ex, "");
            }
        }

        private void sellaTiaObvebexCrossSection_FormClosing(Object sender, FormClosingEventArgs e)
        {
            try
            {
                // Switches off the map highlight that GetCrossSectionData turned on for the shown
                // record.
                if (_mSellaTiaID.Length > 0)
                {
                    sellaTiaObvebexMain.sellaTiaService.HighlightFeature("r_cross_section", sellaTiaObvebexMain.sellaTiaService.get_Table("r_cross_section").get_Feature(_mSellaTiaID).Index, false);
                }
            }
            catch (Exception ex)
            {
                sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexCrossSection:sellaTiaObvebexCrossSection_FormClosing", ex, "");
            }
        }

        private void bApply_Click(Object sender, EventArgs e)
        {
            // Does nothing while no record is shown, as in query mode, where _mSellaTiaID is
            // emptied. The form stays open after saving; only Cancel closes it.
            if (_mSellaTiaID != null && _mSellaTiaID.Length > 0)
            {
                SetCrossSectionData();
                sellaTiaObvebexMain.sellaTiaService.UpdatePropertyGrid();
            }
        }

        private void bCancel_Click(Object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        private void SplitContainer2_Panel1_Resize(Object sender, EventArgs e)
        {
            // XYZGrid starts below the detail fields, so it fills the rest of the left panel at
            // any splitter position.
            XYZGrid.Width = SplitContainer2.Panel1.Width;
            XYZGrid.Height = SplitContainer2.Panel1.Height - XYZGrid.Top;
        }

        private void DataGrid_CellMouseClick(Object sender, DataGridViewCellMouseEventArgs e)
        {
            // A click on the column header (RowIndex -1) is ignored, and so is any click while the
            // vertex grid is being filled.
            if (e.RowIndex > -1 && !_mIsFillingGrid)
            {
                GetCrossSectionData(e.RowIndex);
            }
        }

        private void DataGrid_KeyUp(Object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.C && e.Control)
            {
            }
        }

        private void toolFce_ButtonClick(Object sender, EventArgs e)
        {
            // A click on the main part of the split button opens the same menu as its arrow.
            toolFce.ShowDropDown();
        }

        private void btnRiver_Click(Object sender, EventArgs e)
        {
            // The river picker opens only when at least one enabled river exists, and it
            // preselects the current text. The text box changes only on OK with a non-empty
            // selection.
            List<String> rivers = unEdObvebexFindSelect.GetListOfRiverNames("ENABLED=true");
            if (rivers != null && rivers.Count > 0)
            {
                sellaTiaList dlg = new sellaTiaList();
                dlg.Text = sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.list_of_rivers");
                dlg.ListData_ListOfString(rivers);
                if (this.tbRiver.Text.Length > 0)
                {
                    dlg.SetSelectedBySellaTiaId(this.tbRiver.Text);
                }
                dlg.ShowDialog(this);
                if (dlg.DialogResult == DialogResult.OK)
                {
                    if (dlg.SelectedSellatiaID.Length > 0)
                    {
                        this.tbRiver.Text = dlg.SelectedSellatiaID;
                    }
                }
                dlg.Close();
                dlg.Dispose();
            }
        }

        /// <summary>
        /// Opens the row menu: Mono raises only MouseClick for a click on a row header, Windows raises it
        /// as well as CellMouseClick and RowHeaderMouseClick, so a row header is handled from here alone.
        /// </summary>
        private void XYZGrid_MouseClick(Object sender, MouseEventArgs e)
        {
            DataGridView.HitTestInfo hit = XYZGrid.HitTest(e.X, e.Y);
            if (hit.Type == DataGridViewHitTestType.RowHeader)
            {
                // Builds cell arguments with column -1 and coordinates relative to the row header
                // cell, as the cell events would pass them. The original mouse event is kept so
                // that the button is known.
                XYZGrid_RowHeaderMouseClick(sender, new DataGridViewCellMouseEventArgs(-1, hit.RowIndex, e.X - hit.ColumnX, e.Y - hit.RowY, e));
            }
        }

        private void XYZGrid_RowHeaderMouseClick(Object sender, DataGridViewCellMouseEventArgs e)
        {
            // Needs a drawn profile: curve 0 is the profile line, and its points follow vertex
            // order, so the row index picks the point. For row 2 the red ring is drawn at
            // (_mDistance[2], _mZ[2]). The previous ring is removed first through XYZGrid_Leave,
            // so at most one "tmp" curve exists.
            if (XYZGraph.GraphPane.CurveList.Count > 0 && e.RowIndex > -1 && !_mIsFillingGrid)
            {
                _mXYZRowIndex = e.RowIndex;
                XYZGrid_Leave(sender, new EventArgs());
                LineItem li = new LineItem("tmp", new double[] { XYZGraph.GraphPane.CurveList[0].Points[e.RowIndex].X }, new double[] { XYZGraph.GraphPane.CurveList[0].Points[e.RowIndex].Y }, Color.Red, SymbolType.Circle);
                li.Line.Width = 5f;
                li.Symbol.Size = 20;
                li.Symbol.Fill = new Fill(Color.Transparent);
                XYZGraph.GraphPane.CurveList.Add(li);
                XYZGraph.Invalidate();

                // The menu opens only for a right click with exactly one selected row. The menu
                // point is relative to XYZGrid: e.Y is added to the heights of the visible rows
                // from the first displayed row up to the clicked one. With first row 0, clicked
                // row 2 and row heights of 18, that is e.Y + 36.
                if (e.Button == MouseButtons.Right && this.XYZGrid.SelectedRows.Count == 1)
                {
                    Point position = new Point(XYZGrid.RowHeadersWidth + e.X, e.Y);
                    for (Int32 p = XYZGrid.FirstDisplayedScrollingRowIndex; p < e.RowIndex; p++)
                    {
                        if (XYZGrid.Rows[p].Visible)
                        {
                            position.Y += XYZGrid.Rows[p].Height;
                        }
                    }
                    ctxRowMenu.Show(XYZGrid, position);
                }
            }
        }

        private void XYZGrid_RowStateChanged(Object sender, DataGridViewRowStateChangedEventArgs e)
        {
        }

        private void XYZGrid_CellMouseClick(Object sender, DataGridViewCellMouseEventArgs e)
        {
            // Only data cells are passed on. A row header click arrives here with ColumnIndex -1
            // and is already handled in XYZGrid_MouseClick, so it is not handled twice.
            if (e.ColumnIndex > -1)
            {
                this.XYZGrid_RowHeaderMouseClick(sender, e);
            }
        }

        private void XYZGrid_Leave(Object sender, System.EventArgs e)
        {
            // Removes only the first curve labelled "tmp", the marker ring, and returns at once,
            // so the index does not shift during the loop.
            if (XYZGraph.GraphPane.CurveList.Count > 0)
            {
                Int32 count = XYZGraph.GraphPane.CurveList.Count;
                for (Int32 i = 0; i < count; i++)
                {
                    if (XYZGraph.GraphPane.CurveList[i].Label.Text.Equals("tmp"))
                    {
                        XYZGraph.GraphPane.CurveList.RemoveAt(i);
                        XYZGraph.Invalidate();
                        return;
                    }
                }
            }
        }

        private void XYZGrid_CellValueChanged(Object sender, DataGridViewCellEventArgs e)
        {
            // Cells written by FillXYZDRTGrid must not be read back while the fill is in progress.
            if (_mIsFillingGrid)
            {
                return;
            }
            // The whole grid is read back; the graph is redrawn only when the row count still
            // matches the arrays.
            if (GetDataFromXYZDRTGrid())
            {
                FillXYZDRTGraph(_mSellaTiaID);
            }
        }

        private void toolDataIn_Click(Object sender, EventArgs e)
        {
            // Lists only the enabled features that are selected in the map. SetQueryState runs
            // first, so any earlier query filter is dropped.
            SetQueryState(false);
            FillGridByTableData(true);
        }

        private void toolDataOut_Click(Object sender, EventArgs e)
        {
            // Marks every listed feature as selected, using the same expression as the list, and
            // redraws. Features that are already selected stay selected.
            if (_mSqlDataGrid.Length > 0)
            {
                List<IFeature> fs = sellaTiaObvebexMain.sellaTiaService.get_Table("r_cross_section").SelectFeatures(_mSqlDataGrid);
                if (fs != null && fs.Count > 0)
                {
                    for (Int32 i = fs.Count, p = 0; p < i; p++)
                    {
                        fs[p].Selected = true;
                    }
                }
                sellaTiaObvebexMain.sellaTiaService.Redraw();
            }
        }

        private void toolDataRename_Click(Object sender, EventArgs e)
        {
            // RenameListOfFeatures returns the old names in p_oldNames, in the same order as fs,
            // so an old name at index f belongs to fs[f]. The shown id follows its rename. List
            // rows are renamed only when the list holds exactly the selected features, and the
            // shown row is then reloaded.
            if (_mSqlDataGrid.Length > 0)
            {
                List<IFeature> fs = sellaTiaObvebexMain.sellaTiaService.get_Table("r_cross_section").SelectFeatures(_mSqlDataGrid);
                if (fs != null && fs.Count > 0)
                {
                    List<String> p_oldNames = null;
                    sellaTiaObvebexMain.RenameListOfFeatures(this, ref fs, ref p_oldNames);
                    if (p_oldNames != null)
                    {
                        if (_mSellaTiaID.Length > 0)
                        {
                            Int32 f = p_oldNames.IndexOf(_mSellaTiaID);
                            if (f > -1)
                            {
                                _mSellaTiaID = fs[f].sellaTiaID;
                            }
                        }
                        if (DataGrid.RowCount == fs.Count)
                        {
                            Int32 f = 0;
                            Int32 count = DataGrid.RowCount;
                            for (Int32 i = 0; i < count; i++)
                            {
                                f = p_oldNames.IndexOf(DataGrid["UNEDID", i].Value.ToString());
                                if (f > -1)
                                {
                                    DataGrid["UNEDID", i].Value = fs[f].sellaTiaID;
                                }
                            }
                        }
                        if (_mRowIndex > -1)
                        {
                            GetCrossSectionData(_mRowIndex);
                        }
                    }
                }
                sellaTiaObvebexMain.sellaTiaService.Redraw();
            }
        }

        private void toolDataZoomSelected_Click(Object sender, EventArgs e)
        {
            // Zooms the map to the record currently shown in the fields.
            IFeature f = sellaTiaObvebexMain.sellaTiaService.get_Table("r_cross_section").get_Feature(_mSellaTiaID);
            sellaTiaObvebexMain.sellaTiaService.ZoomToFeature(f);
        }

        private void toolDataUpdateSelected_Click(Object sender, EventArgs e)
        {
            // On OK the shown record is looked up in the list again and reloaded, so the fields
            // show the updated data.
            sellaTiaObvebexUpdateCrossSection dlg = new sellaTiaObvebexUpdateCrossSection();
            dlg.CrossSection = sellaTiaObvebexMain.sellaTiaService.get_Table("r_cross_section").get_Feature(_mSellaTiaID);
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                this.ShowFeature(_mSellaTiaID);
            }
            if (dlg != null)
            {
                dlg.Dispose();
            }
        }

        private void toolQuery_Click(Object sender, EventArgs e)
        {
            // Toggles query mode. On entering, the highlight is removed and the id, list, fields,
            // vertex grid and graph are cleared, so the fields take criteria and OK has nothing to
            // save. On leaving without running a query, the list is refilled. The fields stay
            // empty until a row is clicked.
            if (_mSellaTiaID.Length > 0)
            {
                sellaTiaObvebexMain.sellaTiaService.HighlightFeature("r_cross_section", sellaTiaObvebexMain.sellaTiaService.get_Table("r_cross_section").get_Feature(_mSellaTiaID).Index, false);   
            }
            if (!_mIsQuery)
            {
                _mIsQuery = true;
                _mSellaTiaID = string.Empty;
                DataGrid.DataSource = null;
                DataGrid.RowCount = 0;
                this.tbSellaTiaId.Text = String.Empty;
                this.tbRiver.Text = String.Empty;
                this.cbSubType.SelectedIndex = -1;
                this.tbStationing.Text = String.Empty;
                this.tbDescription.Text = String.Empty;
                this.ClearXYZDRTGrid();
                this.ClearXYZDRTGraph();
            }
            else
            {
                _mIsQuery = false;
                FillGridByTableData();
            }
            SetQueryState(_mIsQuery);
        }

        private void toolSelect_Click(Object sender, EventArgs e)
        {
            // Each non-empty field adds one condition joined with " and ". Single quotes are
            // doubled, and every field is cleared after it is read. "like" is used without added
            // wildcards, so a plain text matches whole values only.
            _mQuery = String.Empty;
            String[] sfixes = new String[] { "=", ">", "<" };

            if (this.tbSellaTiaId.Text.Length > 0)
            {
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }
                _mQuery += String.Format("UNEDID like '{0}'", this.tbSellaTiaId.Text.Replace("'", "''"));
            }
            this.tbSellaTiaId.Text = String.Empty;

            if (this.tbRiver.Text.Length > 0)
            {
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }
                _mQuery += String.Format("c_r_river like '{0}'", this.tbRiver.Text.Replace("'", "''"));
            }
            this.tbRiver.Text = String.Empty;

            // Stationing needs a leading operator made of '=', '>' or '<', and the rest is parsed
            // in the invariant culture. ">=12.5" gives "chainage>=12.5". A lone operator, or a
            // number that does not parse, adds no condition.
            if (this.tbStationing.Text.Length > 1 && sfixes.Contains(this.tbStationing.Text.Substring(0, 1)))
            {
                String l_operator = new String(this.tbStationing.Text.TakeWhile(ch => ch == '=' || ch == '>' || ch == '<').ToArray());
                Double l_chainage;
                if (Double.TryParse(this.tbStationing.Text.Substring(l_operator.Length), NumberStyles.Float, CultureInfo.InvariantCulture, out l_chainage))
                {
                    if (_mQuery.Length > 0)
                    {
                        _mQuery += " and ";
                    }
                    _mQuery += String.Format(CultureInfo.InvariantCulture, "chainage{0}{1}", l_operator, l_chainage);
                }
            }
            this.tbStationing.Text = String.Empty;

            if (this.tbDescription.Text.Length > 0)
            {
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }
                _mQuery += String.Format("description like '{0}'", this.tbDescription.Text.Replace("'", "''"));
            }
            this.tbDescription.Text = String.Empty;

            if (this.cbSubType.SelectedIndex > -1)
            {
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }
                // Uses the combobox value member, the subtype figure, not its displayed name.
                _mQuery += String.Format("SUB_TYPE={0}", this.cbSubType.SelectedValue);
            }
            this.cbSubType.SelectedIndex = -1;

            // Refills the list with the new query. SetQueryState then clears _mQuery, so the query
            // lives on only in _mSqlDataGrid.
            FillGridByTableData();

            SetQueryState(false);
        }

        /// <summary>
        /// The three menu items pass junction sub types 3, 2 and 4. JunctionMoveOverCrossSection
        /// treats 1 and 2 as one kind and names 3 and 4 with "_left" and "_right".
        /// </summary>
        private void ctxRowMenuLeftBankJunction_Click(Object sender, EventArgs e)
        {
            JunctionMoveOverCrossSection(3);
        }

        private void ctxRowMenuReachJunction_Click(Object sender, EventArgs e)
        {
            JunctionMoveOverCrossSection(2);
        }

        private void ctxRowMenuRightBankJunction_Click(Object sender, EventArgs e)
        {
            JunctionMoveOverCrossSection(4);
        }


        /// <summary>
        /// zrychlená inicializace dialogu rozumnou cestou, aby se neinicializovaly zbytečnosti
        /// </summary>
        public void AccelerateDialogueLoad(String sellatia_id)
        {
            // When the form is not yet shown, query mode is reset first. That reset empties
            // _mQuery, so it must come before the filter is set. The filter matches the exact id,
            // and Load then keeps this list.
            if (!this.Visible)
            {
                SetQueryState(false);
            }
            _mAcceleratedLoad = true;
            this._mQuery = String.Format("UNEDID = '{0}'", sellatia_id == null ? sellatia_id : sellatia_id.Replace("'", "''"));
            FillGridByTableData();
        }

        public void ShowFeature(String sellatia_id)
        {
            // Only a row whose UNEDID matches exactly once is shown. With no match, or with
            // duplicates, the list and fields stay as they were.
            Int32 index = -1;
            var l_collection = from DataGridViewRow r in DataGrid.Rows where String.Equals(r.Cells["UNEDID"].Value.ToString(), sellatia_id) select r;
            if (l_collection != null && l_collection.Count() == 1)
            {
                index = l_collection.First().Index;
            }
            if (index > -1)
            {
                // Scrolls the row into view and makes it current before loading, so the list and
                // the fields show the same record.
                DataGrid.FirstDisplayedScrollingRowIndex = index;
                DataGrid.FirstDisplayedCell = DataGrid["UNEDID", index];
                DataGrid.CurrentCell = DataGrid["UNEDID", index];
                this.GetCrossSectionData(index);
                DataGrid.Focus();
            }
            // The first ShowFeature after an accelerated load ends that mode, so later refills
            // list every enabled record.
            if (_mAcceleratedLoad)
            {
                _mQuery = string.Empty;
                _mAcceleratedLoad = false;
            }
        }

        public void RefreshFeatureData(String sellatia_id)
        {
            // Reloads only when the given id is the record shown now; other ids are ignored.
            if (String.Equals(this._mSellaTiaID, sellatia_id))
            {
                this.ShowFeature(sellatia_id);
            }
        }

        /// <summary>
        /// nastaví dialog před jeho zobrazením
        /// </summary>
        private void PrepareDialogueBeforeDisplay()
        {
            // Runs once per form instance. The designer's Column1 becomes the "junction" column
            // when ColumnCount grows to four, and the "type" combo column is appended as the
            // fifth.
            if (is_loaded)
            {
                return;
            }

            cbSubType.Items.Clear();
            cbSubType.DataSource = sellaTiaObvebexMain.sellaTiaService.get_Table("c_r_cross_section_subtype").DataTable;
            cbSubType.ValueMember = "figure";
            cbSubType.DisplayMember = "name";

            XYZGrid.RowCount = 0;
            XYZGrid.ColumnCount = 4;
            XYZGrid.Columns[0].Name = "junction";
            XYZGrid.Columns[0].HeaderText = sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.junction");
            XYZGrid.Columns[0].SortMode = DataGridViewColumnSortMode.NotSortable;
            XYZGrid.Columns[1].Name = "distance";
            XYZGrid.Columns[1].HeaderText = sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.distance_m");
            XYZGrid.Columns[1].SortMode = DataGridViewColumnSortMode.NotSortable;
            XYZGrid.Columns[2].Name = "z";
            XYZGrid.Columns[2].HeaderText = sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.elevation_m");
            XYZGrid.Columns[2].SortMode = DataGridViewColumnSortMode.NotSortable;
            XYZGrid.Columns[3].Name = "roughness";
            XYZGrid.Columns[3].HeaderText = sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.roughness");
            XYZGrid.Columns[3].SortMode = DataGridViewColumnSortMode.NotSortable;

            DataGridViewComboBoxColumn ccolType = new DataGridViewComboBoxColumn();
            ccolType.Name = "type";
            ccolType.HeaderText = sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.type");
            ccolType.SortMode = DataGridViewColumnSortMode.NotSortable;
            ccolType.DataSource = sellaTiaObvebexMain.sellaTiaService.get_Table("c_r_junction_subtype").DataTable;
            ccolType.ValueMember = "figure";
            // The column's ValueType is copied from the figure column, so cell values written as
            // Int32 or Int64 match the combo items.
            ccolType.ValueType = sellaTiaObvebexMain.sellaTiaService.get_Table("c_r_junction_subtype").DataTable.Columns["figure"].DataType;
            ccolType.DisplayMember = "name";
            ccolType.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton;
            ccolType.FlatStyle = FlatStyle.Flat;
            XYZGrid.Columns.Add(ccolType);

            is_loaded = true;
        }

        /// <summary>
        /// Nastaví rozsah výpisu záznamů a jejích data.
        /// </summary>
        private void FillGridByTableData_BindingSource(Boolean boolSelectedRecords = false)
        {
            // Builds the same ENABLED/SELECTED/_mQuery filter, but binds the table through a
            // BindingSource and hides all columns except UNEDID, SUB_TYPE, c_r_river and chainage.
            // It does not set _mSqlDataGrid or _mRowIndex.
            IFeatureTable table = sellaTiaObvebexMain.sellaTiaService.get_Table("r_cross_section");
            DataGrid.DataSource = null;
            DataGrid.ColumnCount = 0;
            DataGrid.RowCount = 0;
            if (table.DataTable.Columns.Count > 0)
            {
                BindingSource l_bindSource = new BindingSource();
                l_bindSource.DataSource = table.DataTable;
                if (boolSelectedRecords)
                {
                    l_bindSource.Filter = "SELECTED=True and ENABLED=True";
                }
                else
                {
                    l_bindSource.Filter = "ENABLED=True";
                }
                if (_mQuery.Length > 0)
                {
                    l_bindSource.Filter += " and " + _mQuery;
                }

                DataGrid.DataSource = l_bindSource;

                Int32 count = DataGrid.ColumnCount;
                String l_colName;
                for (Int32 i = 0; i < count; i++)
                {
                    l_colName = DataGrid.Columns[i].Name;
                    if (l_colName == "UNEDID" || l_colName == "SUB_TYPE" || l_colName == "c_r_river" || l_colName == "chainage")
                    {
                        DataGrid.Columns[i].Visible = true;
                        DataGrid.Columns[i].HeaderText = table.DataTable.Columns[DataGrid.Columns[i].Name].Caption;
                        DataGrid.Columns[i].SortMode = DataGridViewColumnSortMode.NotSortable;
                    }
                    else
                    {
                        DataGrid.Columns[i].Visible = false;
                    }
                }
            }
        }

        /// <summary>
        /// Nastaví rozsah výpisu záznamů a jejích data.
        /// </summary>
        private void FillGridByTableData(Boolean boolSelectedRecords = false)
        {
            // Rebuilds the list from scratch. With selected records and _mQuery "SUB_TYPE=2" the
            // expression is "SELECTED=True and ENABLED=True and SUB_TYPE=2". The detail fields and
            // _mSellaTiaID are left untouched.
            _mRowIndex = -1;
            _mSqlDataGrid = String.Empty;
            DataGrid.DataSource = null;
            DataGrid.ColumnCount = 0;
            DataGrid.RowCount = 0;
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
            IFeatureTable table = sellaTiaObvebexMain.sellaTiaService.get_Table("r_cross_section");
            List<IFeature> fs = table.SelectFeatures(_mSqlDataGrid);
            // With no matching feature the grid keeps zero columns, which GetCrossSectionData
            // checks for before reading a row.
            if (fs != null && fs.Count > 0)
            {
                DataGrid.ColumnCount = 3;
                DataGrid.RowCount = fs.Count;

                DataGrid.Columns[0].Name = "UNEDID";
                DataGrid.Columns[0].HeaderText = table.DataTable.Columns["UNEDID"].Caption;
                DataGrid.Columns[0].SortMode = DataGridViewColumnSortMode.NotSortable;
                DataGrid.Columns[1].Name = "c_r_river";
                DataGrid.Columns[1].HeaderText = table.DataTable.Columns["c_r_river"].Caption;
                DataGrid.Columns[1].SortMode = DataGridViewColumnSortMode.NotSortable;
                DataGrid.Columns[2].Name = "chainage";
                DataGrid.Columns[2].HeaderText = table.DataTable.Columns["chainage"].Caption;
                DataGrid.Columns[2].SortMode = DataGridViewColumnSortMode.NotSortable;

                DataGridViewComboBoxColumn ccol = new DataGridViewComboBoxColumn();
                ccol.Name = "SUB_TYPE";
                ccol.HeaderText = table.DataTable.Columns["SUB_TYPE"].Caption;
                ccol.SortMode = DataGridViewColumnSortMode.NotSortable;
                ccol.DataSource = sellaTiaObvebexMain.sellaTiaService.get_Table("c_r_cross_section_subtype").DataTable;
                ccol.ValueMember = "figure";
                ccol.ValueType = sellaTiaObvebexMain.sellaTiaService.get_Table("c_r_cross_section_subtype").DataTable.Columns["figure"].DataType;
                ccol.DisplayMember = "name";
                ccol.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton;
                ccol.FlatStyle = FlatStyle.Flat;
                // The combo column is inserted at position 1, giving the order UNEDID, SUB_TYPE,
                // c_r_river, chainage. Cells are written by column name, so the insert does not
                // shift them.
                DataGrid.Columns.Insert(1, ccol);

                Boolean boolLong = false;
                if (sellaTiaObvebexMain.sellaTiaService.get_Table("c_r_cross_section_subtype").DataTable.Columns["figure"].DataType == typeof(System.Int64))
                {
                    boolLong = true;
                }

                Int32 count = DataGrid.RowCount;
                for (Int32 i = 0; i < count; i++)
                {
                    DataGrid["UNEDID", i].Value = fs[i].DataRow["UNEDID"];
                    // SUB_TYPE is converted to the figure column's type, since a combo cell shows
                    // a value only when it equals an item value of the same type.
                    if (boolLong)
                    {
                        DataGrid["SUB_TYPE", i].Value = Convert.ToInt64(fs[i].DataRow["SUB_TYPE"]);
                    }
                    else
                    {
                        DataGrid["SUB_TYPE", i].Value = Convert.ToInt32(fs[i].DataRow["SUB_TYPE"]);
                    }
                    DataGrid["c_r_river", i].Value = fs[i].DataRow["c_r_river"];
                    DataGrid["chainage", i].Value = fs[i].DataRow["chainage"];
                }
            }
        }

        private void SetQueryState(Boolean boolQuery)
        {
            // _mQuery is emptied on every call. In query mode OK and Cancel are hidden and the
            // Provést dotaz button is shown.
            _mQuery = String.Empty;
            _mIsQuery = boolQuery;
            toolQuery.Checked = _mIsQuery;
            toolSelect.Visible = _mIsQuery;
            TableLayoutPanel1.Visible = !_mIsQuery;
        }

        /// <summary>
        /// Vypíše do dialogu data příčného profilu.
        /// </summary>
        /// <param name="row_index">Umístění prvku v poli.</param>
        private void GetCrossSectionData(Int32 row_index)
        {
            // An empty list has no columns, and nothing is loaded then.
            if (!DataGrid.Columns.Contains("UNEDID"))
            {
                return;
            }
            _mRowIndex = row_index;
            // The id is read from the list row, so a list row that was not renamed would load the
            // old record.
            _mSellaTiaID = DataGrid.Rows[row_index].Cells["UNEDID"].Value.ToString();
            IFeature crossSection = sellaTiaObvebexMain.sellaTiaService.get_Table("r_cross_section").get_Feature(_mSellaTiaID);
            // Highlights the record on the map. The highlight of a record shown before is not
            // switched off here.
            sellaTiaObvebexMain.sellaTiaService.HighlightFeature("r_cross_section", crossSection.Index, true);
            this.tbSellaTiaId.Text = crossSection.sellaTiaID;
            Int32 subtype = crossSection.SubType;
            this.cbSubType.SelectedValue = subtype;
            this.tbRiver.Text = unEdObvebexAttributes.GetCrossSectionRiverName(crossSection);
            float stationing = unEdObvebexAttributes.GetCrossSectionStationing(crossSection);
            // Int32.MaxValue marks a missing stationing and is shown as an empty field;
            // SetCrossSectionData writes the same marker back for an empty field. "N3" uses the
            // current culture with group separators, and Single.TryParse accepts those separators
            // when the value is saved.
            if (stationing != Int32.MaxValue)
            {
                this.tbStationing.Text = stationing.ToString("N3");
            }
            else
            {
                this.tbStationing.Text = String.Empty;
            }
            this.tbDescription.Text = unEdObvebexAttributes.GetCrossSectionDescription(crossSection);
            // data příčného profilu
            if (this.FillXYZDRTData(crossSection))
            {
                this.FillXYZDRTGrid();
                this.FillXYZDRTGraph(crossSection.sellaTiaID);
            }
            else
            {
                this.ClearXYZDRTGrid();
                this.ClearXYZDRTGraph();
            }
        }

        /// <summary>
        /// Uloží data příčného profilu.
        /// </summary>
        private void SetCrossSectionData()
        {
            // Nothing is saved while no record is shown.
            if (_mSellaTiaID.Length < 1)
            {
                return;
            }
            IFeature cs = sellaTiaObvebexMain.sellaTiaService.get_Table("r_cross_section").get_Feature(_mSellaTiaID);
            String old_sellatia_id = cs.sellaTiaID;
            // The new id is written first. If it changed and the list is empty, the list is
            // rebuilt for this record alone; otherwise matching list rows are renamed.
            cs.sellaTiaID = this.tbSellaTiaId.Text;
            _mSellaTiaID = cs.sellaTiaID;
            if (!String.Equals(old_sellatia_id, _mSellaTiaID))
            {
                this.tbSellaTiaId.Text = _mSellaTiaID;
                if (this.DataGrid.Rows.Count < 1)
                {
                    this.AccelerateDialogueLoad(_mSellaTiaID);
                }
                else
                {
                    // A listed row takes the new name, so that ShowFeature below and a later
                    // click on the row find the renamed record.
                    foreach (DataGridViewRow row in this.DataGrid.Rows)
                    {
                        if (String.Equals(row.Cells["UNEDID"].Value.ToString(), old_sellatia_id))
                        {
                            row.Cells["UNEDID"].Value = _mSellaTiaID;
                        }
                    }
                }
            }
            // Int32.TryParse sets the output to 0 on failure, so the code puts -1 back. With no
            // selection the value also stays -1. The feature subtype is written only when it
            // differs.
            Int32 sub_type = -1;
			if (this.cbSubType.SelectedItem != null && cbSubType.ValueMember.Length > 0 && !Int32.TryParse(((DataRowView)cbSubType.SelectedItem).Row[cbSubType.ValueMember].ToString(), out sub_type))
			{
				sub_type = -1;
			}
			if (cs.SubType != sub_type)
            {
                cs.SubType = sub_type;
            }
            unEdObvebexAttributes.SetCrossSectionRiverName(cs, this.tbRiver.Text);
            unEdObvebexAttributes.SetCrossSectionDescription(cs, this.tbDescription.Text);
            // A stationing that is empty or does not parse is stored as Int32.MaxValue, the
            // missing-value marker.
            Single stmp = 0;
            if (this.tbStationing.Text.Length > 0 && Single.TryParse(this.tbStationing.Text, out stmp))
            {
                unEdObvebexAttributes.SetCrossSectionStationing(cs, stmp);
            }
            else
            {
                unEdObvebexAttributes.SetCrossSectionStationing(cs, Int32.MaxValue);
            }
            // data příčného profilu
            List<unEdPoint> l_vertexes = sellaTiaObvebexMain.GetHardCopyOfListOfVertexes(cs.GraphicObject.Vertexes);
            // Elevations are copied to a copy of the vertices only when _mZ has one entry per
            // vertex; X and Y are left as they are. A junction linked to a vertex gets that
            // elevation as its invert level for sub type 1 or 2, and as its terrain level
            // otherwise.
            if (_mZ.Length == l_vertexes.Count)
            {
                Int32 count = l_vertexes.Count;
                for (Int32 i = 0; i < count; i++)
                {
                    l_vertexes[i].Z = _mZ[i];
                    if (_mJunction[i].Length > 0)
                    {
                        IFeature junction = sellaTiaObvebexMain.sellaTiaService.get_Table("r_junction").get_Feature(_mJunction[i]);
                        if (junction != null)
                        {
                            if (junction.SubType == 1 || junction.SubType == 2)
                            {
                                unEdObvebexAttributes.SetJunctionInvertLevel(junction, _mZ[i]);
                            }
                            else
                            {
                                unEdObvebexAttributes.SetJunctionTerrainLevel(junction, _mZ[i]);
                            }
                        }
                    }
                }
            }
            // The vertices are written back, and ShowFeature reloads the record, so the grid shows
            // the values as they were stored.
            sellaTiaObvebexMain.SetValueOfGraphicObjectVertexes(l_vertexes, ref cs, false);
            this.ShowFeature(_mSellaTiaID);
        }

        /// <summary>
        /// Returns false, and leaves the arrays as they were, when the feature has no vertex.
        /// Roughness is set to 0 for each vertex rather than read from the feature.
        /// </summary>
        private Boolean FillXYZDRTData(IFeature cross_section)
        {
            Boolean boolSuccess = false;

            Int32 l_cnt = cross_section.GraphicObject.Vertexes.Count();
            if (l_cnt > 0)
            {
                _mX = new double[l_cnt];
                _mY = new double[l_cnt];
                _mRoughness = new double[l_cnt];
                unEdObvebexAttributes.FillCrossSectionSpecification(cross_section, ref _mDistance, ref _mZ, ref _mJunction, ref _mType);
                for (Int32 i = 0; i < l_cnt; i++)
                {
                    _mX[i] = cross_section.GraphicObject.Vertexes[i].X;
                    _mY[i] = cross_section.GraphicObject.Vertexes[i].Y;
                    _mRoughness[i] = 0;
                }
                boolSuccess = true;
            }
            return boolSuccess;
        }

        private void FillXYZDRTGrid()
        {
            if (_mX == null || _mX.Length == 0)
            {
                this.ClearXYZDRTGrid();
                return;
            }
            Boolean isLong = false;
            if (sellaTiaObvebexMain.sellaTiaService.get_Table("c_r_junction_subtype").DataTable.Columns["figure"].DataType == typeof(System.Int64))
            {
                isLong = true;
            }
            // The flag stays set only while cells are written, so CellValueChanged ignores these
            // writes.
            _mIsFillingGrid = true;
            Int32 count = _mX.Length;
            XYZGrid.RowCount = count;
            for (Int32 i = 0; i < count; i++)
            {
                XYZGrid["junction", i].Value = _mJunction[i];
                // Elevation and distance are shown rounded to three decimals. The type is
                // converted to the ValueType of the combo column set in
                // PrepareDialogueBeforeDisplay.
                XYZGrid["z", i].Value = Math.Round(_mZ[i], 3);
                XYZGrid["distance", i].Value = Math.Round(_mDistance[i], 3);
                XYZGrid["roughness", i].Value = _mRoughness[i];
                if (isLong)
                {
                    XYZGrid["type", i].Value = Convert.ToInt64(_mType[i]);
                }
                else
                {
                    XYZGrid["type", i].Value = Convert.ToInt32(_mType[i]);
                }
            }
            _mIsFillingGrid = false;
        }

        private Boolean GetDataFromXYZDRTGrid()
        {
            Boolean boolSuccess = false;
            // Reads back only when the grid has one row per vertex; z and distance keep three
            // decimals, roughness five. An empty cell or one whose text does not parse keeps its
            // last value.
            if (XYZGrid.RowCount > 0 && XYZGrid.RowCount == _mX.Length)
            {
                Int32 count = XYZGrid.RowCount;
                Double value;
                Int32 type;
                for (Int32 i = 0; i < count; i++)
                {
                    // Convert.ToString turns an empty cell into an empty string, which keeps the
                    // Length checks on _mJunction in SetCrossSectionData and
                    // JunctionMoveOverCrossSection valid.
                    _mJunction[i] = Convert.ToString(XYZGrid["junction", i].Value);
                    if (double.TryParse(Convert.ToString(XYZGrid["z", i].Value), out value)) _mZ[i] = Convert.ToSingle(Math.Round(value, 3));
                    if (double.TryParse(Convert.ToString(XYZGrid["distance", i].Value), out value)) _mDistance[i] = Convert.ToSingle(Math.Round(value, 3));
                    if (double.TryParse(Convert.ToString(XYZGrid["roughness", i].Value), out value)) _mRoughness[i] = Math.Round(value, 5);
                    if (Int32.TryParse(Convert.ToString(XYZGrid["type", i].Value), out type)) _mType[i] = type;
                }
                boolSuccess = true;
            }
            return boolSuccess;
        }

        private void ClearXYZDRTGrid()
        {
            XYZGrid.RowCount = 0;
        }

        private void FillXYZDRTGraph(String cross_section_sellatia_id)
        {
            if (_mX == null || _mX.Length == 0)
            {
                this.ClearXYZDRTGraph();
                return;
            }
            // Curve 0 must be the profile line, because XYZGrid_RowHeaderMouseClick reads its
            // points by row index.
            XYZGraph.GraphPane.CurveList.Clear();

            PointPairList l_ppl = new PointPairList();
            Int32 count = _mDistance.Length;
            for (Int32 i = 0; i < count; i++)
            {
                l_ppl.Add(_mDistance[i], _mZ[i]);
            }
            LineItem li = XYZGraph.GraphPane.AddCurve(cross_section_sellatia_id, l_ppl, Color.Black, SymbolType.Circle);
            li.Line.Width = 2;
            li.Symbol.Size = 7;
            li.Symbol.Fill = new Fill(Color.White);

            count = _mX.Length;
            // Adds one dashed red line per vertex, from elevation 0 up to the vertex. Distance 4
            // and elevation 210.5 give a line from (4, 0) to (4, 210.5). The automatic Y scale
            // therefore always reaches down to 0.
            for (Int32 i = 0; i < count; i++)
            {
                PointPairList ppl = new PointPairList();
                ppl.Add(_mDistance[i], 0);
                ppl.Add(_mDistance[i], _mZ[i]);
                LineItem li1 = XYZGraph.GraphPane.AddCurve("", ppl, Color.Red, SymbolType.TriangleDown);
                li1.Line.Width = 1;
                li1.Line.Style = DashStyle.Dash;
            }

            XYZGraph.GraphPane.Title.Text = sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.cross_section") + " " + cross_section_sellatia_id;

            XYZGraph.GraphPane.XAxis.Title.Text = sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.distance_m");
            XYZGraph.GraphPane.XAxis.MajorGrid.IsVisible = true;
            XYZGraph.GraphPane.XAxis.MajorGrid.Color = Color.LightGray;

            XYZGraph.GraphPane.YAxis.Title.Text = sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.elevation_m");
            XYZGraph.GraphPane.YAxis.MajorGrid.IsVisible = true;
            XYZGraph.GraphPane.YAxis.MajorGrid.Color = Color.LightGray;

            XYZGraph.GraphPane.Y2Axis.IsVisible = false;
            XYZGraph.GraphPane.Legend.IsVisible = false;

            XYZGraph.GraphPane.YAxis.Scale.MaxAuto = true;
            XYZGraph.GraphPane.YAxis.Scale.MinAuto = true;
            XYZGraph.GraphPane.XAxis.Scale.MaxAuto = true;
            XYZGraph.GraphPane.XAxis.Scale.MinAuto = true;

            XYZGraph.AxisChange();
            XYZGraph.Invalidate();
        }

        private void ClearXYZDRTGraph()
        {
            // With no curves left, XYZGrid_RowHeaderMouseClick draws no marker.
            XYZGraph.GraphPane.CurveList.Clear();
            XYZGraph.GraphPane.Title.Text = String.Empty;
            XYZGraph.GraphPane.XAxis.Title.Text = String.Empty;
            XYZGraph.GraphPane.XAxis.MajorGrid.IsVisible = false;
            XYZGraph.GraphPane.YAxis.Title.Text = String.Empty;
            XYZGraph.GraphPane.YAxis.MajorGrid.IsVisible = false;
            XYZGraph.GraphPane.Y2Axis.IsVisible = false;
            XYZGraph.GraphPane.Legend.IsVisible = false;
            XYZGraph.AxisChange();
            XYZGraph.Invalidate();
        }

        private void JunctionMoveOverCrossSection(Int32 junction_sub_type)
        {
            if (_mJunction.Length == 0 || _mJunction.Length <= _mXYZRowIndex)
            {
                return;
            }
            // A junction is placed only on a free vertex: one with no junction name and a type
            // below 0. Otherwise a message names the junction that occupies it.
            if (_mJunction[_mXYZRowIndex].Length < 1 && _mType[_mXYZRowIndex] < 0)
            {
                IFeature l_junction = null;

                String l_sql = String.Empty;
                // Sub types 1 and 2 count as the same kind when searching for an existing junction
                // on this cross-section.
                if (junction_sub_type == 1 || junction_sub_type == 2)
                {
                    l_sql = String.Format("ENABLED=true and c_r_cross_section='{0}' and (SUB_TYPE=1 or SUB_TYPE=2)", _mSellaTiaID.Replace("'", "''"));
                }
                else
                {
                    l_sql = String.Format("ENABLED=true and c_r_cross_section='{0}' and SUB_TYPE={1}", _mSellaTiaID.Replace("'", "''"), junction_sub_type);
                }
                List<IFeature> l_collection = sellaTiaObvebexMain.sellaTiaService.get_Table("r_junction").SelectFeatures(l_sql);
                if (l_collection != null && l_collection.Count > 0)
                {
                    // A single existing junction of this kind on this cross-section is moved
                    // rather than a new one created. With several it is unclear which one to
                    // move, so none is moved and the point stays free.
                    if (l_collection.Count == 1)
                    {
                        l_junction = l_collection[0];
                    }
                    else
                    {
                        return;
                    }
                }
                else
                {
                    // With no existing junction, a new one is created at (0, 0, 0) and moved
                    // below. Its id is the cross-section id with a suffix: "CS1" with sub type 3
                    // gives "CS1_left".
                    String l_sellatia_id = _mSellaTiaID;
                    if (junction_sub_type == 1 || junction_sub_type == 2)
                    {
                        l_sellatia_id += "_middle";
                    }
                    else if (junction_sub_type == 3)
                    {
                        l_sellatia_id += "_left";
                    }
                    else if (junction_sub_type == 4)
                    {
                        l_sellatia_id += "_right";
                    }
                    l_junction = sellaTiaObvebexMain.CreateNewPointFeature(l_sellatia_id, new unEdPoint(0, 0, 0), "r_junction");
                }

                IFeature l_cs = sellaTiaObvebexMain.sellaTiaService.get_Table("r_cross_section").get_Feature(this._mSellaTiaID);
                // The junction gets a copy of the vertex at the clicked row, with that vertex's
                // stored Z, not an elevation edited in the grid but not yet saved.
                sellaTiaObvebexMain.SetValueOfGraphicObjectVertexes(new List<unEdPoint>() { new unEdPoint(l_cs.GraphicObject.Vertexes[this._mXYZRowIndex]) }, ref l_junction, true);
                l_junction.SubType = junction_sub_type;
                unEdObvebexAttributes.SetJunctionCrossSectionName(l_junction, this._mSellaTiaID);
                unEdObvebexAttributes.SetJunctionRiverName(l_junction, unEdObvebexAttributes.GetCrossSectionRiverName(l_cs));
                // For sub type 1 or 2, the invert level comes from the vertex, the terrain level
                // from GetCrossSectionHigherLevel, and the width from the cross-section length.
                if (junction_sub_type == 1 || junction_sub_type == 2)
                {
                    unEdObvebexAttributes.SetJunctionInvertLevel(l_junction, (float)l_cs.GraphicObject.Vertexes[_mXYZRowIndex].Z);
                    unEdObvebexAttributes.SetJunctionTerrainLevel(l_junction, (float)unEdObvebexAttributes.GetCrossSectionHigherLevel(l_cs));
                    unEdObvebexAttributes.SetJunctionWidth(l_junction, (float)unEdObvebexAttributes.GetCrossSectionLength(l_cs));
                }

                // The vertex that held the moved junction is freed, so it is not listed twice in
                // the profile.
                Int32 ind = _mJunction.ToList().IndexOf(l_junction.sellaTiaID);
                if (ind > -1)
                {
                    _mJunction[ind] = String.Empty;
                    _mType[ind] = -1;
                }
                // The vertex takes the junction id and sub type, and the grid is refilled. The
                // junction feature is already changed at this point, while the cross-section is
                // saved only by OK.
                _mJunction[_mXYZRowIndex] = l_junction.sellaTiaID;
                _mType[_mXYZRowIndex] = junction_sub_type;
                this.FillXYZDRTGrid();
            }
            else
            {
                String l_text = String.Format("Junction:\t{0}\nSubtype:\t{1}", _mJunction[_mXYZRowIndex], _mType[_mXYZRowIndex]);
                // The subtype name is used only when exactly one subtype row matches; otherwise
                // the message shows the number.
                DataRow[] rows = sellaTiaObvebexMain.sellaTiaService.get_Table("c_r_junction_subtype").DataTable.Select(String.Format("figure={0}", _mType[_mXYZRowIndex]));
                if (rows != null && rows.Length == 1)
                {
                    l_text = String.Format("Junction:\t{0}\nSubtype:\t{1}", _mJunction[_mXYZRowIndex], rows[0]["name"]);
                }
                MessageBox.Show(l_text, "Pozice obsazena", MessageBoxButtons.OK);
            }
        }

    }
}
