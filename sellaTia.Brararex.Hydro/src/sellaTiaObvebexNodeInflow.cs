/*
 * Edits the point features of the "uzlovy_vtok" table in a form that pairs a grid of matching
 * features with edit boxes for one of them. FillGridByTableData builds a filter from
 * "ENABLED=True", an optional "SELECTED=True" and the query text in _mQuery, lists the matches,
 * and keeps the full filter in _mSqlDataGrid for the tool-menu actions. Clicking a row calls
 * GetNodeInflowData, which records the row and id in _mRowIndex and _mSellaTiaID, highlights the
 * feature and loads its attributes. Apply writes the boxes back through SetNodeInflowData, which
 * then reloads the row with ShowFeature. In query mode toolSelect turns the same boxes into
 * _mQuery and refills, and AccelerateDialogueLoad lets a caller fill the grid for one feature
 * before Load runs.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using sellaTia.Common;
using sellaTia.TypeLib;

namespace sellaTia.Brararex.Hydro
{
    /// <summary>
    /// Editor dialog for the "uzlovy_vtok" feature table. The grid lists the inflows that match the
    /// current filter, and the edit boxes above it show the row the user last clicked. In query
    /// mode the same boxes act as filter inputs instead.
    /// </summary>
    public class sellaTiaObvebexNodeInflow : Form
    {
        /// <summary>
        /// Guards PrepareDialogueBeforeDisplay, so the lookup combos are bound only once for each
        /// instance of the form.
        /// </summary>
        private bool is_loaded;
        private bool _mIsFillingGrid;
        /// <summary>
        /// True while the edit boxes serve as filter inputs. toolQuery toggles it, and
        /// SetQueryState mirrors it into the toolbar, the coordinate boxes and the button panel.
        /// </summary>
        private bool _mIsQuery;
        /// <summary>
        /// Set by AccelerateDialogueLoad when the grid was already filled for a single feature
        /// before the dialog is shown. Load and ShowFeature clear it again, together with _mQuery.
        /// </summary>
        private bool _mAcceleratedLoad;

        /// <summary>
        /// Holds designer-created components. Dispose releases it when it is not null.
        /// </summary>
        private IContainer components;
        internal ToolStrip ToolStrip1;
        internal ToolStripSplitButton toolFce;
        internal ToolStripMenuItem toolDataIn;
        internal ToolStripMenuItem toolDataOut;
        internal ToolStripMenuItem toolDataRename;
        private ToolStripSeparator toolStripSeparator2;
        private ToolStripMenuItem toolSelectConnectedNode;
        internal ToolStripSeparator ToolStripSeparator1;
        internal ToolStripButton toolQuery;
        internal ToolStripButton toolSelect;
        internal TableLayoutPanel TableLayoutPanel1;
        internal Button bApply;
        internal Button bCancel;
        internal SplitContainer SplitContainer1;
        internal TextBox txtNote;
        internal Label lblNote;
        internal DataGridView DataGrid;
        internal Label lblState;
        internal ComboBox cbState;
        internal Label lblName;
        internal Label lblXCoor;
        internal TextBox txtXCoor;
        internal TextBox txtSellaTiaID;
        internal ComboBox cbCategory;
        internal Label lblYCoor;
        internal Label lblSubType;
        internal Label lblCategory;
        internal TextBox txtYCoor;
        internal ComboBox cbSubType;
        internal Label lblToNode;
        internal TextBox txtToNode;
        internal Button btnToNode;
        internal Button btnTimePattern;
        internal TextBox txtTimePattern;
        internal Label lblTimePattern;
        internal Label lblConstantFlow;
        internal TextBox txtConstantFlow;
        internal Button btnDistrict;
        internal TextBox txtDistrict;
        internal Label lblDistrict;

        /// <summary>
        /// Id of the inflow loaded into the edit boxes, or empty when none is loaded. FormClosing
        /// and toolQuery use it to remove the highlight. Apply, the connected-node tool and
        /// btnToNode check it before they use the feature.
        /// </summary>
        private string _mSellaTiaID = string.Empty;
        /// <summary>
        /// Grid row last loaded by GetNodeInflowData. Each fill resets it to -1, and the rename
        /// tool reloads this row after renaming.
        /// </summary>
        private int _mRowIndex = -1;
        /// <summary>
        /// User filter built in query mode or by AccelerateDialogueLoad. SetQueryState empties it,
        /// so it only lasts until the next fill.
        /// </summary>
        private string _mQuery = string.Empty;
        /// <summary>
        /// Complete filter of the last grid fill. The select and rename tools re-run it so they act
        /// on exactly the listed features. It is empty only before the first fill.
        /// </summary>
        private string _mSqlDataGrid = string.Empty;

        /// <summary>
        /// is_loaded starts false, so the first Load binds the lookup combos.
        /// </summary>
        public sellaTiaObvebexNodeInflow() : base()
        {
            is_loaded = false;
            this.InitializeComponent();
        }

        /// <summary>
        /// On load the form is translated, the combos are bound once, and then either the normal
        /// fill runs or the grid from an accelerated load is kept.
        /// </summary>
        private void sellaTiaObvebexNodeInflow_Load(object sender, EventArgs e)
        {
            // Tagged before the form is translated, so the tag is already in place when
            // UpdateLanguageOfForm walks the controls.
            this.DataGrid.Tag = "DONOTTRANSLATE";

            // The grid has no columns at this point. FillGridByTableData creates them later, with
            // captions taken from the feature table.
            sellaTiaObvebexMain.UpdateLanguageOfForm(this);

            // The combos must be bound before any row is loaded, because GetNodeInflowData selects
            // items in them by SelectedValue.
            this.PrepareDialogueBeforeDisplay();

            // After an accelerated load, the grid already holds the single requested feature and
            // must not be refilled here.
            if (!_mAcceleratedLoad)
            {
                // Normal opening: leave query mode, list all enabled inflows and load the first
                // row. If the fill created no columns, loading row 0 does nothing.
                this.SetQueryState(false);
                this.FillGridByTableData();
                this.GetNodeInflowData(0);
            }

            // The one-feature filter applies only to this opening. Later fills list all enabled
            // inflows again.
            if (_mAcceleratedLoad)
            {
                _mQuery = string.Empty;
                _mAcceleratedLoad = false;
            }
        }

        private void sellaTiaObvebexNodeInflow_Resize(object sender, EventArgs e)
        {
            // Keeps the split container 25 pixels short of the form's right edge and ending 5
            // pixels above the OK/Cancel panel. The panel is anchored bottom-right, so its Top
            // already follows the resize.
            this.SplitContainer1.Width = this.Width - this.SplitContainer1.Left - 25;
            this.SplitContainer1.Height = this.TableLayoutPanel1.Top - this.SplitContainer1.Top - 5;
        }

        private void sellaTiaObvebexNodeInflow_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Removes the highlight that GetNodeInflowData put on the current inflow.
            if (_mSellaTiaID.Length > 0)
            {
                sellaTiaObvebexMain.sellaTiaService.HighlightFeature("uzlovy_vtok", sellaTiaObvebexMain.sellaTiaService.get_Table("uzlovy_vtok").get_Feature(_mSellaTiaID).Index, false);
            }
        }

        private void bApply_Click(object sender, EventArgs e)
        {
            // Writes the edits to the current inflow but leaves the dialog open. Nothing happens
            // while no inflow has been picked.
            if ((_mSellaTiaID != null) && _mSellaTiaID.Length > 0)
            {
                this.SetNodeInflowData();
                // Runs after the write so that the shared property grid shows the values just
                // stored on the feature.
                sellaTiaObvebexMain.sellaTiaService.UpdatePropertyGrid();
            }
        }

        private void bCancel_Click(object sender, EventArgs e)
        {
            // On a form shown modally, setting DialogResult already ends the dialog. The Close
            // call covers a form that is shown modelessly.
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void DataGrid_CellMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Header clicks report RowIndex -1 and are ignored here.
            if ((e.RowIndex > -1) && !_mIsFillingGrid)
            {
                this.GetNodeInflowData(e.RowIndex);
            }
        }

        private void DataGrid_KeyUp(object sender, KeyEventArgs e)
        {
            // Ctrl+C goes through the shared copy helper. The grid's ClipboardCopyMode leaves out
            // header text.
            if ((e.KeyCode == Keys.C) && e.Control)
            {
                sellaTiaObvebexMain.DataGridViewCopyData(this.DataGrid);
            }
        }

        private void btnToNode_Click(object sender, EventArgs e)
        {
            // The target table comes from three sources, each overriding the one before: the
            // default "k_uzel", the table last picked through this button, and the table of the
            // inflow's existing valid connection.
            string ftname = "k_uzel";
            // For example, with no tag set and an inflow already connected to a valid "v_uzel"
            // feature, ftname ends as "v_uzel".
            if ((this.btnToNode.Tag != null) && (this.btnToNode.Tag.ToString().Length > 0))
            {
                ftname = this.btnToNode.Tag.ToString();
            }

            if (_mSellaTiaID.Length > 0)
            {
                IFeature f = sellaTiaObvebexMain.sellaTiaService.get_Table("uzlovy_vtok").get_Feature(_mSellaTiaID);
                if ((f != null) && (f.ToConnection != null) && f.ToConnection.IsValid)
                {
                    ftname = f.ToConnection.FeatureTable;
                }
            }

            // The prompt names the description of the chosen table, and Yes keeps that table.
            if (MessageBox.Show(string.Format(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_connect_node_inflow"), sellaTiaObvebexMain.sellaTiaService.get_Table(ftname).Description), sellaTiaObvebexMain.UpdateLanguageOfTextItem("title_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
            {
                // Answering anything but Yes switches the table. "k_uzel" becomes "v_uzel", and
                // any other table becomes "k_uzel".
                if (ftname.Equals("k_uzel"))
                {
                    ftname = "v_uzel";
                }
                else
                {
                    ftname = "k_uzel";
                }
            }

            sellaTiaList list = new sellaTiaList();
            if (ftname.Equals("k_uzel"))
            {
                list.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("list_of_manholes");
            }
            else
            {
                list.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("list_of_nodes");
            }
            // Lists every feature of the chosen table by its UNEDID. The currently shown node id,
            // if any, is preselected next.
            list.ListAllFeatures(ftname, "UNEDID");

            if (this.txtToNode.Text.Length > 0)
            {
                list.SetSelectedBySellaTiaId(this.txtToNode.Text);
            }

            list.ShowDialog(this);

            // The table tag and the node id change only when the user confirms a non-empty choice.
            // Cancelling keeps the previous connection.
            if ((list.DialogResult == DialogResult.OK) && (list.SelectedSellatiaID.Length > 0))
            {
                this.btnToNode.Tag = ftname;
                this.txtToNode.Text = list.SelectedSellatiaID;
                this.txtToNode.Tag = list.SelectedSellatiaID;
            }

            // The list form is closed and disposed whatever the result, because a form shown with
            // ShowDialog is not disposed when it closes.
            list.Close();
            list.Dispose();
        }

        private void btnDistrict_Click(object sender, EventArgs e)
        {
            // Unlike the node picker, the district is chosen by its listed "nazev" text, and only
            // the name is stored in the box.
            sellaTiaList list = new sellaTiaList();
            list.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("list_of_streets");
            list.ListAllFeatures("c_oblast", "nazev");
            if (this.txtDistrict.Text.Length > 0)
            {
                list.SetSelectedByListedText(this.txtDistrict.Text);
            }
            list.ShowDialog(this);

            if (list.DialogResult == DialogResult.OK)
            {
                if (list.SelectedIndex > -1)
                {
                    // SelectedIndex is used directly as a row index into the "c_oblast" DataTable.
                    // The list must therefore show that table's rows in the same order.
                    this.txtDistrict.Text = sellaTiaObvebexMain.sellaTiaService.get_Table("c_oblast").DataTable.Rows[list.SelectedIndex]["nazev"].ToString();
                }
                else
                {
                    // OK with nothing selected clears the district. Cancel leaves it unchanged.
                    this.txtDistrict.Text = string.Empty;
                }
            }

            list.Close();
            list.Dispose();
        }

        private void btnTimePattern_Click(object sender, EventArgs e)
        {
            // DataTable.Select returns an empty array when no row matches, so the length check is
            // what stops an empty list from opening.
            System.Data.DataRow[] rows = sellaTiaObvebexMain.sellaTiaService.get_Table("c_data").DataTable.Select("typ=5");
            if ((rows != null) && (rows.Length > 0))
            {
                List<string> list_of_data = new List<string>();
                string data = string.Empty;
                int cnt = rows.Length;
                for (int i = 0; i < cnt; i++)
                {
                    // Patterns without a name are skipped. List indices therefore refer to
                    // list_of_data, not to rows. If no named pattern of typ 5 exists, no list is
                    // shown.
                    if (rows[i]["nazev"].GetType() != typeof(System.DBNull))
                    {
                        data = rows[i]["nazev"].ToString();
                        list_of_data.Add(data);
                    }
                }

                if (list_of_data.Count > 0)
                {
                    sellaTiaList list = new sellaTiaList();
                    list.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("list_of_time_patterns");
                    list.ListData_ListOfString(list_of_data);
                    if (this.txtTimePattern.Text.Length > 0)
                    {
                        list.SetSelectedByListedText(this.txtTimePattern.Text);
                    }
                    list.ShowDialog(this);

                    if (list.DialogResult == DialogResult.OK)
                    {
                        if (list.SelectedIndex > -1)
                        {
                            // SelectedIndex indexes list_of_data, whose order matches the order in
                            // which the named rows were added.
                            this.txtTimePattern.Text = list_of_data[list.SelectedIndex];
                        }
                        else
                        {
                            this.txtTimePattern.Text = string.Empty;
                        }
                    }

                    list.Close();
                    list.Dispose();
                }
            }
        }

        private void toolFce_ButtonClick(object sender, EventArgs e)
        {
            // Clicking the main part of the split button opens the same drop-down as its arrow.
            this.toolFce.ShowDropDown();
        }

        private void toolDataIn_Click(object sender, EventArgs e)
        {
            // Leaves query mode and lists only the features that are both selected and enabled.
            this.SetQueryState(false);
            // SetQueryState also empties _mQuery, so this fill uses only the SELECTED and ENABLED
            // conditions.
            this.FillGridByTableData(true);
        }

        private void toolDataOut_Click(object sender, EventArgs e)
        {
            if (_mSqlDataGrid.Length > 0)
            {
                // Selects every feature matching the filter of the current grid fill, not only the
                // rows visible on screen.
                List<IFeature> list_of_features = sellaTiaObvebexMain.sellaTiaService.get_Table("uzlovy_vtok").SelectFeatures(_mSqlDataGrid);
                if ((list_of_features != null) && (list_of_features.Count > 0))
                {
                    int cnt = list_of_features.Count;
                    for (int i = 0; i < cnt; i++)
                    {
                        // This loop only sets Selected to true and never clears the selection of
                        // any other feature.
                        list_of_features[i].Selected = true;
                    }
                }

                // Redraw runs even when the filter matched no feature.
                sellaTiaObvebexMain.sellaTiaService.Redraw();
            }
        }

        /// <summary>
        /// Renames every feature of the current fill through the shared rename helper, then carries
        /// the new ids into the loaded id, the grid cells and the edit boxes.
        /// </summary>
        private void toolDataRename_Click(object sender, EventArgs e)
        {
            if (_mSqlDataGrid.Length > 0)
            {
                // Re-runs the filter of the current fill, so the features to rename are those the
                // grid was built from.
                List<IFeature> list_of_features = sellaTiaObvebexMain.sellaTiaService.get_Table("uzlovy_vtok").SelectFeatures(_mSqlDataGrid);
                if ((list_of_features != null) && (list_of_features.Count > 0))
                {
                    List<string> rename_connected = null;

                    // On return, rename_connected[i] is read as the old id of list_of_features[i].
                    // Both lists must correspond position by position.
                    sellaTiaObvebexMain.RenameListOfFeatures(this, ref list_of_features, ref rename_connected);

                    if (rename_connected != null)
                    {
                        // The current id is updated first so that the reload below finds the
                        // renamed feature.
                        if (_mSellaTiaID.Length > 0)
                        {
                            // For example, if rename_connected holds the old ids ["A", "B"] and
                            // _mSellaTiaID is "B", idx is 1 and the current id becomes the new id
                            // of list_of_features[1].
                            int idx = rename_connected.IndexOf(_mSellaTiaID);
                            if (idx > -1)
                            {
                                _mSellaTiaID = list_of_features[idx].sellaTiaID;
                            }
                        }

                        // Grid rows are rewritten in place only while the grid and the re-run
                        // filter still return the same number of features.
                        if (this.DataGrid.RowCount == list_of_features.Count)
                        {
                            int cnt = this.DataGrid.RowCount;
                            int idx = 0;
                            for (int i = 0; i < cnt; i++)
                            {
                                // Each grid row is matched by its old UNEDID, so the grid rows do
                                // not have to be in the same order as list_of_features.
                                idx = rename_connected.IndexOf(this.DataGrid["UNEDID", i].Value.ToString());
                                if (idx > -1)
                                {
                                    this.DoRenamingInConnectedObjects(rename_connected[idx], list_of_features[idx].sellaTiaID);

                                    this.DataGrid["UNEDID", i].Value = list_of_features[idx].sellaTiaID;
                                }
                            }
                        }

                        // _mRowIndex still points at the same row, whose UNEDID cell now holds the
                        // new id, so reloading it shows the renamed inflow.
                        if (_mRowIndex > -1)
                        {
                            this.GetNodeInflowData(_mRowIndex);
                        }
                    }
                }

                sellaTiaObvebexMain.sellaTiaService.Redraw();
            }
        }

        /// <summary>
        /// Adds the node connected to the current inflow to the selection.
        /// </summary>
        private void toolSelectConnectedNode_Click(object sender, EventArgs e)
        {
            if (_mSellaTiaID.Length > 0)
            {
                // If no node comes back for the current inflow, nothing is selected and nothing is
                // redrawn.
                IFeature f = sellaTiaObvebexAttributes.GetNodeInflowConnectedNode(sellaTiaObvebexMain.sellaTiaService.get_Table("uzlovy_vtok").get_Feature(_mSellaTiaID));
                if (f != null)
                {
                    f.Selected = true;

                    sellaTiaObvebexMain.sellaTiaService.Redraw();
                }
            }
        }

        private void toolQuery_Click(object sender, EventArgs e)
        {
            if (_mSellaTiaID.Length > 0)
            {
                // Removes the highlight from the current inflow before the grid is cleared or
                // refilled.
                sellaTiaObvebexMain.sellaTiaService.HighlightFeature("uzlovy_vtok", sellaTiaObvebexMain.sellaTiaService.get_Table("uzlovy_vtok").get_Feature(_mSellaTiaID).Index, false);
            }

            // _mQuery was emptied when query mode began, so this refill lists the enabled inflows
            // without the filter typed into the boxes.
            if (_mIsQuery)
            {
                _mIsQuery = false;
                this.FillGridByTableData();
            }
            else
            {
                // Entering query mode empties the grid and every edit box, so the boxes start
                // blank as filter inputs.
                _mIsQuery = true;
                _mSellaTiaID = string.Empty;
                this.DataGrid.DataSource = null;
                this.DataGrid.RowCount = 0;

                this.txtSellaTiaID.Text = string.Empty;
                sellaTiaObvebexMain.ClearComboBox(this.cbSubType);
                this.txtToNode.Text = string.Empty;
                sellaTiaObvebexMain.ClearComboBox(this.cbCategory);
                sellaTiaObvebexMain.ClearComboBox(this.cbState);
                this.txtConstantFlow.Text = string.Empty;
                this.txtDistrict.Text = string.Empty;
                this.txtTimePattern.Text = string.Empty;
                this.txtNote.Text = string.Empty;
                this.txtXCoor.Text = string.Empty;
                this.txtYCoor.Text = string.Empty;
            }

            // Switches the toolbar, the coordinate boxes and the OK/Cancel panel to the new mode.
            // It also empties _mQuery.
            this.SetQueryState(_mIsQuery);
        }

        private void toolSelect_Click(object sender, EventArgs e)
        {
            // Each filled box adds one condition, and the conditions are joined with "and". Every
            // box is cleared after it is read, so the boxes are blank when the mode is left.
            _mQuery = string.Empty;

            // Only a constant-flow entry that starts with one of these characters becomes a
            // condition.
            string[] mark = { "=", ">", "<" };

            if (this.txtSellaTiaID.Text.Length > 0)
            {
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }

                // "like" allows DataTable wildcards in the entered name.
                _mQuery += string.Format("UNEDID like '{0}'", EscapeQuotes(this.txtSellaTiaID.Text));
            }
            this.txtSellaTiaID.Text = string.Empty;

            if (this.cbSubType.SelectedIndex > -1)
            {
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }

                // SelectedValue is the "hodnota" of the chosen item. It is written without quotes,
                // as a number.
                _mQuery += string.Format("SUB_TYPE={0}", this.cbSubType.SelectedValue);
            }
            sellaTiaObvebexMain.ClearComboBox(this.cbSubType);

            // A node filter needs both the node id and the table it belongs to. An id typed
            // without a table from btnToNode is ignored.
            if ((this.txtToNode.Text.Length > 0) && (this.btnToNode.Tag != null) && (this.btnToNode.Tag.ToString().Length > 0))
            {
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }

                // For example, table "k_uzel" and id "A%" give TO_FEATURE='k_uzel' and
                // TO_FEATURE_ID like 'A%'.
                _mQuery += string.Format("TO_FEATURE='{0}' and TO_FEATURE_ID like '{1}'", EscapeQuotes(this.btnToNode.Tag.ToString()), EscapeQuotes(this.txtToNode.Text));
            }
            this.txtToNode.Text = string.Empty;

            if (this.cbCategory.SelectedIndex > -1)
            {
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }

                _mQuery += string.Format("c_kategorie={0}", this.cbCategory.SelectedValue);
            }
            sellaTiaObvebexMain.ClearComboBox(this.cbCategory);

            if (this.cbState.SelectedIndex > -1)
            {
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }

                _mQuery += string.Format("c_stav={0}", this.cbState.SelectedValue);
            }
            sellaTiaObvebexMain.ClearComboBox(this.cbState);

            // The rest of the text is appended as it stands after the column name. For example,
            // ">10" gives "q_konst>10", while "10" adds no condition at all.
            if ((this.txtConstantFlow.Text.Length > 0) && mark.Contains(this.txtConstantFlow.Text.Substring(0, 1)))
            {
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }

                _mQuery += string.Format("q_konst{0}", EscapeQuotes(this.txtConstantFlow.Text));
            }
            this.txtConstantFlow.Text = string.Empty;

            // A district name becomes a filter only when GetDistrictCode finds a code.
            // int.MaxValue is treated as no match, and then no condition is added.
            if (this.txtDistrict.Text.Length > 1)
            {
                // Needs at least two characters of text before the name is looked up.
                int code = sellaTiaObvebexAttributes.GetDistrictCode(txtDistrict.Text);
                if (code != int.MaxValue)
                {
                    if (_mQuery.Length > 0)
                    {
                        _mQuery += " and ";
                    }

                    _mQuery += string.Format("c_oblast={0}", code);
                }
            }
            this.txtDistrict.Text = string.Empty;

            if (this.txtTimePattern.Text.Length > 0)
            {
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }

                // The time pattern and the note also use "like", so DataTable wildcards typed
                // there apply as well.
                _mQuery += string.Format("c_ts_nazev like '{0}'", EscapeQuotes(this.txtTimePattern.Text));
            }
            this.txtTimePattern.Text = string.Empty;

            if (this.txtNote.Text.Length > 0)
            {
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }

                _mQuery += string.Format("poznamka like '{0}'", EscapeQuotes(this.txtNote.Text));
            }
            this.txtNote.Text = string.Empty;

            // The fill must run before SetQueryState(false), because that call empties _mQuery. In
            // the reverse order the fill would ignore the filter.
            this.FillGridByTableData();
            this.SetQueryState(false);
        }

        /// <summary>
        /// Doubles single quotes so that a value cannot close a quoted literal in the filter. For
        /// example, O'Brien becomes O''Brien. A null value is returned unchanged.
        /// </summary>
        private static string EscapeQuotes(string value)
        {
            if (value == null)
            {
                return value;
            }

            return value.Replace("'", "''");
        }

        /// <summary>
        /// Fills the grid with only the given inflow, so that a caller can open the dialog directly
        /// on one feature.
        /// </summary>
        public void AccelerateDialogueLoad(string sellatia_id)
        {
            // When the form is already visible, the current mode is left as it is and only _mQuery
            // is replaced.
            if (!this.Visible)
            {
                // SetQueryState also empties _mQuery, so it has to run before the filter is
                // assigned below.
                this.SetQueryState(false);
            }

            _mAcceleratedLoad = true;

            // Exact match on the id, unlike the "like" used by the query form.
            _mQuery = string.Format("UNEDID = '{0}'", EscapeQuotes(sellatia_id));
            // A disabled inflow is not listed, because ENABLED=True is still part of the fill's
            // filter.
            this.FillGridByTableData();
        }

        /// <summary>
        /// Scrolls to and loads the row whose id equals sellatia_id. Nothing is selected when no
        /// row or more than one row matches.
        /// </summary>
        public void ShowFeature(string sellatia_id)
        {
            int row_index = -1;
            // Every row's UNEDID is compared ordinally, and so case-sensitively, with the given
            // id.
            var idx = DataGrid.Rows
                .Cast<DataGridViewRow>()
                .Where(r => string.Equals(r.Cells["UNEDID"].Value.ToString(), sellatia_id));
            if ((idx != null) && (idx.Count() == 1))
            {
                row_index = idx.First().Index;
            }
            if (row_index > -1)
            {
                // Scrolls the row into view and makes its UNEDID cell current before loading it,
                // so the grid's current row matches the edit boxes.
                this.DataGrid.FirstDisplayedScrollingRowIndex = row_index;
                this.DataGrid.FirstDisplayedCell = this.DataGrid["UNEDID", row_index];
                this.DataGrid.CurrentCell = this.DataGrid["UNEDID", row_index];
                this.GetNodeInflowData(row_index);
                this.DataGrid.Focus();
            }

            // Ends an accelerated load, so that later fills are no longer limited to this feature.
            if (_mAcceleratedLoad)
            {
                _mQuery = string.Empty;
                _mAcceleratedLoad = false;
            }
        }

        /// <summary>
        /// Reloads only when the given id is the inflow currently shown.
        /// </summary>
        public void RefreshFeatureData(string sellatia_id)
        {
            // string.Equals is ordinal here, so ids that differ only in case do not trigger a
            // reload.
            if (string.Equals(_mSellaTiaID, sellatia_id))
            {
                this.ShowFeature(sellatia_id);
            }
        }

        /// <summary>
        /// Binds the three lookup combos once per form instance. Items can be cleared only while no
        /// DataSource is set, and the is_loaded guard ensures this code never runs a second time.
        /// </summary>
        private void PrepareDialogueBeforeDisplay()
        {
            if (is_loaded)
            {
                return;
            }

            this.cbSubType.Items.Clear();
            this.cbSubType.DataSource = sellaTiaObvebexMain.sellaTiaService.get_Table("c_uzlovy_vtok_subtype").DataTable;
            // Each combo returns the lookup's "hodnota" as its value and shows "nazev".
            // GetNodeInflowData, toolSelect and SetNodeInflowData all rely on this mapping.
            this.cbSubType.ValueMember = "hodnota";
            this.cbSubType.DisplayMember = "nazev";

            this.cbCategory.Items.Clear();
            this.cbCategory.DataSource = sellaTiaObvebexMain.sellaTiaService.get_Table("c_kategorie").DataTable;
            this.cbCategory.ValueMember = "hodnota";
            this.cbCategory.DisplayMember = "nazev";

            this.cbState.Items.Clear();
            this.cbState.DataSource = sellaTiaObvebexMain.sellaTiaService.get_Table("c_stav").DataTable;
            this.cbState.ValueMember = "hodnota";
            this.cbState.DisplayMember = "nazev";

            is_loaded = true;
        }

        /// <summary>
        /// Rebuilds the grid from scratch. When no feature matches, the grid is left with no
        /// columns, and GetNodeInflowData relies on this to do nothing.
        /// </summary>
        private void FillGridByTableData(bool boolSelectedRecords = false)
        {
            // Reset before the refill, so no row counts as loaded until GetNodeInflowData runs
            // again.
            _mRowIndex = -1;
            _mSqlDataGrid = string.Empty;

            // The data source is detached first, because a bound DataGridView does not accept
            // changes to ColumnCount or RowCount.
            this.DataGrid.DataSource = null;

            this.DataGrid.ColumnCount = 0;
            this.DataGrid.RowCount = 0;

            if (boolSelectedRecords)
            {
                // Only enabled features are ever listed. The "selected" variant adds
                // SELECTED=True.
                _mSqlDataGrid = "SELECTED=True and ENABLED=True";
            }
            else
            {
                _mSqlDataGrid = "ENABLED=True";
            }

            // For example, with _mQuery "c_stav=2" the plain fill filter becomes "ENABLED=True and
            // c_stav=2".
            if (_mQuery.Length > 0)
            {
                _mSqlDataGrid = _mSqlDataGrid + " and " + _mQuery;
            }

            IFeatureTable ft = sellaTiaObvebexMain.sellaTiaService.get_Table("uzlovy_vtok");

            List<IFeature> list_of_features = ft.SelectFeatures(_mSqlDataGrid);

            if ((list_of_features != null) && (list_of_features.Count > 0))
            {
                // Three text columns are created first, and the combo column is inserted after
                // them. Cells are addressed by column name below, so the insertion does not shift
                // any write.
                this.DataGrid.ColumnCount = 3;
                this.DataGrid.RowCount = list_of_features.Count;

                this.DataGrid.Columns[0].Name = "UNEDID";
                this.DataGrid.Columns[0].HeaderText = ft.DataTable.Columns["UNEDID"].Caption;
                this.DataGrid.Columns[0].SortMode = DataGridViewColumnSortMode.NotSortable;

                this.DataGrid.Columns[1].Name = "q_konst";
                this.DataGrid.Columns[1].HeaderText = ft.DataTable.Columns["q_konst"].Caption;
                this.DataGrid.Columns[1].SortMode = DataGridViewColumnSortMode.NotSortable;

                this.DataGrid.Columns[2].Name = "c_ts_nazev";
                this.DataGrid.Columns[2].HeaderText = ft.DataTable.Columns["c_ts_nazev"].Caption;
                this.DataGrid.Columns[2].SortMode = DataGridViewColumnSortMode.NotSortable;

                DataGridViewComboBoxColumn dgvcmb = new DataGridViewComboBoxColumn();
                dgvcmb.Name = "SUB_TYPE";
                dgvcmb.HeaderText = ft.DataTable.Columns["SUB_TYPE"].Caption;
                dgvcmb.SortMode = DataGridViewColumnSortMode.NotSortable;
                dgvcmb.DataSource = sellaTiaObvebexMain.sellaTiaService.get_Table("c_uzlovy_vtok_subtype").DataTable;
                dgvcmb.ValueMember = "hodnota";
                // ValueType follows the type of the lookup's "hodnota" column, so that cell values
                // compare equal to the combo items.
                dgvcmb.ValueType = sellaTiaObvebexMain.sellaTiaService.get_Table("c_uzlovy_vtok_subtype").DataTable.Columns["hodnota"].DataType;
                dgvcmb.DisplayMember = "nazev";
                dgvcmb.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton;
                dgvcmb.FlatStyle = FlatStyle.Flat;
                // The combo column is inserted at position 1, so the final order is UNEDID,
                // SUB_TYPE, q_konst, c_ts_nazev.
                this.DataGrid.Columns.Insert(1, dgvcmb);

                // Cell values must have the same integer type as the lookup's "hodnota" column.
                // Otherwise the combo cell cannot match them to an item.
                var type = false;
                if (sellaTiaObvebexMain.sellaTiaService.get_Table("c_uzlovy_vtok_subtype").DataTable.Columns["hodnota"].DataType == typeof(long))
                {
                    type = true;
                }

                int cnt = this.DataGrid.RowCount;
                for (int i = 0; i < cnt; i++)
                {
                    // Grid row i holds list_of_features[i] in SelectFeatures order. The columns
                    // are not sortable, so this order stays.
                    this.DataGrid["UNEDID", i].Value = list_of_features[i].DataRow["UNEDID"];
                    if (type)
                    {
                        this.DataGrid["SUB_TYPE", i].Value = Convert.ToInt64(list_of_features[i].DataRow["SUB_TYPE"]);
                    }
                    else
                    {
                        this.DataGrid["SUB_TYPE", i].Value = Convert.ToInt32(list_of_features[i].DataRow["SUB_TYPE"]);
                    }
                    float val = sellaTiaObvebexAttributes.GetNodeInflowConstantFlow(list_of_features[i]);
                    // int.MaxValue is the "no constant flow" value. Such cells stay empty instead
                    // of showing that number.
                    if (val != int.MaxValue)
                    {
                        // N4 gives four decimals with group separators. In en-US, for example,
                        // 1234.5 becomes "1,234.5000".
                        this.DataGrid["q_konst", i].Value = val.ToString("N4");
                    }
                    else
                    {
                        this.DataGrid["q_konst", i].Value = null;
                    }

                    this.DataGrid["c_ts_nazev", i].Value = list_of_features[i].DataRow["c_ts_nazev"];
                }
            }
        }

        private void SetQueryState(bool boolQuery)
        {
            // Every mode change discards the filter text. Callers that need a filter either fill
            // before this call or set _mQuery after it.
            _mQuery = string.Empty;
            _mIsQuery = boolQuery;

            this.toolQuery.Checked = _mIsQuery;
            // The query button is visible only in query mode, and the OK/Cancel panel only outside
            // it.
            this.toolSelect.Visible = _mIsQuery;

            // The query ignores the coordinates, so their boxes are disabled while in query mode.
            this.txtXCoor.Enabled = !_mIsQuery;
            this.txtYCoor.Enabled = !_mIsQuery;

            this.TableLayoutPanel1.Visible = !_mIsQuery;
        }

        /// <summary>
        /// Loads the feature of the given row into the edit boxes and highlights it. Load calls
        /// this with 0 even when the fill found nothing. The UNEDID check covers that case.
        /// </summary>
        private void GetNodeInflowData(int row_index)
        {
            // Negative rows come from header clicks or from an _mRowIndex still unset after a
            // fill.
            if (row_index < 0)
            {
                return;
            }

            if (this.DataGrid.Columns.Contains("UNEDID"))
            {
                _mRowIndex = row_index;

                // The id is read from the grid cell, which the rename paths keep current, and is
                // then resolved to the live feature.
                _mSellaTiaID = this.DataGrid.Rows[row_index].Cells["UNEDID"].Value.ToString();
                IFeature feat = sellaTiaObvebexMain.sellaTiaService.get_Table("uzlovy_vtok").get_Feature(_mSellaTiaID);

                // Turns on the highlight for the loaded feature. FormClosing and toolQuery turn it
                // off again for the current id.
                sellaTiaObvebexMain.sellaTiaService.HighlightFeature("uzlovy_vtok", feat.Index, true);

                IFeature to_node = sellaTiaObvebexAttributes.GetNodeInflowConnectedNode(feat);
                if (to_node != null)
                {
                    this.txtToNode.Text = to_node.sellaTiaID;
                    this.txtToNode.Tag = to_node.sellaTiaID;
                    // Remembers which table the connected node belongs to, so that the id can be
                    // saved back to the same table.
                    this.btnToNode.Tag = to_node.Parent.Name;
                }
                else
                {
                    this.txtToNode.Text = string.Empty;
                    this.txtToNode.Tag = null;
                    this.btnToNode.Tag = null;
                }

                this.txtSellaTiaID.Text = feat.sellaTiaID;

                int val = feat.SubType;
                // SelectedValue picks the cbSubType item whose "hodnota" equals the stored
                // SubType.
                this.cbSubType.SelectedValue = val;

                val = sellaTiaObvebexAttributes.GetNodeInflowCategory(feat);
                // The combo is cleared before each new selection, so the category of the
                // previously loaded inflow is not carried over.
                sellaTiaObvebexMain.ClearComboBox(this.cbCategory);
                if (val != int.MaxValue)
                {
                    this.cbCategory.SelectedValue = val;
                }
                else
                {
                    // -1 is passed when no category is stored.
                    this.cbCategory.SelectedValue = -1;
                }

                val = sellaTiaObvebexAttributes.GetNodeInflowState(feat);
                sellaTiaObvebexMain.ClearComboBox(this.cbState);
                if (val != int.MaxValue)
                {
                    this.cbState.SelectedValue = val;
                }
                else
                {
                    this.cbState.SelectedValue = -1;
                }

                float constant_flow = sellaTiaObvebexAttributes.GetNodeInflowConstantFlow(feat);
                if (constant_flow != int.MaxValue)
                {
                    // The same N4 text is parsed back on Apply. float.TryParse accepts group
                    // separators by default, so "1,234.5000" returns 1234.5 in en-US.
                    this.txtConstantFlow.Text = constant_flow.ToString("N4");
                }
                else
                {
                    this.txtConstantFlow.Text = string.Empty;
                }

                // The boxes receive the getter values as returned, and Apply writes the same boxes
                // back through the matching setters.
                this.txtTimePattern.Text = sellaTiaObvebexAttributes.GetNodeInflowTimePattern(feat);
                this.txtDistrict.Text = sellaTiaObvebexAttributes.GetNodeInflowDistrict(feat);
                this.txtNote.Text = sellaTiaObvebexAttributes.GetNodeInflowNote(feat);

                // Only the first vertex is shown, rounded to three decimals. For example,
                // 1234.56789 is shown as "1234.568".
                this.txtXCoor.Text = Math.Round(feat.GraphicObject.Vertexes[0].X, 3).ToString();
                this.txtYCoor.Text = Math.Round(feat.GraphicObject.Vertexes[0].Y, 3).ToString();
            }
        }

        /// <summary>
        /// Writes all edit boxes back to the current inflow and then reloads the grid row.
        /// </summary>
        private void SetNodeInflowData()
        {
            // Nothing is written while no inflow is loaded.
            if (_mSellaTiaID.Length < 1)
            {
                return;
            }

            // The feature is resolved by the current id before that id is replaced below. The old
            // id is kept for the grid lookup.
            IFeature feat = sellaTiaObvebexMain.sellaTiaService.get_Table("uzlovy_vtok").get_Feature(_mSellaTiaID);

            // The connection is always replaced. With no node chosen, an empty connection is
            // written.
            IFeatureConnection new_connection = sellaTiaObvebexMain.objFactory.GetNewFeatureConnection(string.Empty, string.Empty);
            // txtToNode.Tag holds the id that was actually picked or loaded. The table falls back
            // to "k_uzel" when btnToNode carries no table.
            if ((this.txtToNode.Text.Length > 0) && (this.txtToNode.Tag != null))
            {
                string tbl = "k_uzel";
                if ((this.btnToNode.Tag != null) && (this.btnToNode.Tag.ToString().Length > 0))
                {
                    tbl = this.btnToNode.Tag.ToString();
                }
                new_connection.FeatureTable = tbl;
                new_connection.FeatureID = this.txtToNode.Tag.ToString();
            }
            feat.ToConnection = new_connection;

            string old_sellatia_id = feat.sellaTiaID;
            // Whatever is typed in the name box becomes the new id. The comparison below decides
            // whether grid rows need the new name.
            feat.sellaTiaID = this.txtSellaTiaID.Text;
            _mSellaTiaID = feat.sellaTiaID;

            if (!string.Equals(old_sellatia_id, _mSellaTiaID))
            {
                this.txtSellaTiaID.Text = _mSellaTiaID;

                // The grid is empty here only after query mode cleared it. It is then refilled
                // with just the renamed inflow.
                if (this.DataGrid.Rows.Count < 1)
                {
                    this.AccelerateDialogueLoad(_mSellaTiaID);
                }
                else
                {
                    // A listed row takes the new name, so that ShowFeature below and a later
                    // click on the row find the renamed inflow.
                    foreach (DataGridViewRow row in this.DataGrid.Rows)
                    {
                        if (string.Equals(row.Cells["UNEDID"].Value.ToString(), old_sellatia_id))
                        {
                            row.Cells["UNEDID"].Value = _mSellaTiaID;
                        }
                    }
                }
            }

            // -1 is written when nothing is selected or when the selected value is not an int.
            // SubType is assigned only when it actually changes.
            int val = -1;
            // The value is read from the DataRowView's ValueMember column rather than from
            // SelectedValue. For example, an item with hodnota 3 gives val 3.
            if (this.cbSubType.SelectedItem != null)
            {
                if ((this.cbSubType.ValueMember.Length > 0)
                    && !int.TryParse(((DataRowView)this.cbSubType.SelectedItem).Row[this.cbSubType.ValueMember].ToString(), out val))
                {
                    val = -1;
                }
            }
            if (feat.SubType != val)
            {
                feat.SubType = val;
            }

            val = -1;
            if (this.cbCategory.SelectedItem != null)
            {
                if ((this.cbCategory.ValueMember.Length > 0)
                    && !int.TryParse(((DataRowView)this.cbCategory.SelectedItem).Row[this.cbCategory.ValueMember].ToString(), out val))
                {
                    val = -1;
                }
            }
            // Category and state are passed to their setters every time, even when unchanged,
            // unlike SubType.
            sellaTiaObvebexAttributes.SetNodeInflowCategory(feat, val);

            val = -1;
            if (this.cbState.SelectedItem != null)
            {
                if ((this.cbState.ValueMember.Length > 0)
                    && !int.TryParse(((DataRowView)this.cbState.SelectedItem).Row[this.cbState.ValueMember].ToString(), out val))
                {
                    val = -1;
                }
            }
            sellaTiaObvebexAttributes.SetNodeInflowState(feat, val);

            float constant_flow = int.MaxValue;
            // float.TryParse uses the current culture. For example, "12.5" stores 12.5 in en-US,
            // while an empty box does not parse and so marks the flow as unset.
            if (float.TryParse(this.txtConstantFlow.Text, out constant_flow))
            {
                sellaTiaObvebexAttributes.SetNodeInflowConstantFlow(feat, constant_flow);
            }
            else
            {
                // Text that does not parse stores the same int.MaxValue that the getter is
                // compared against, marking the flow as unset.
                sellaTiaObvebexAttributes.SetNodeInflowConstantFlow(feat, int.MaxValue);
            }

            sellaTiaObvebexAttributes.SetNodeInflowTimePattern(feat, this.txtTimePattern.Text);
            sellaTiaObvebexAttributes.SetNodeInflowDistrict(ref feat, this.txtDistrict.Text);
            sellaTiaObvebexAttributes.SetNodeInflowNote(feat, this.txtNote.Text);

            System.Collections.Generic.List<unEdPoint> list_of_vertexes = sellaTiaObvebexMain.GetHardCopyOfListOfVertexes(feat.GraphicObject.Vertexes);

            // Only the first vertex is edited. The new point starts from its X, Y and Z, so Z is
            // kept unchanged.
            unEdPoint new_location = new unEdPoint(list_of_vertexes[0].X, list_of_vertexes[0].Y, list_of_vertexes[0].Z);

            // A coordinate box that does not parse keeps the feature's current value for that
            // axis.
            double coordinate = 0;
            // Parsing uses the current culture, the same culture that formats the rounded values
            // GetNodeInflowData puts into these boxes.
            if (double.TryParse(this.txtXCoor.Text, out coordinate))
            {
                new_location.X = coordinate;
            }
            if (double.TryParse(this.txtYCoor.Text, out coordinate))
            {
                new_location.Y = coordinate;
            }

            // The point moves only when the change is more than 0.1. This way the three-decimal
            // rounding of the displayed coordinates never causes a move on Apply. For example, an
            // edit of 0.05 is ignored.
            if (sellaTiaObvebexMain.PointToPointDistance(list_of_vertexes[0], new_location) > 0.1)
            {
                list_of_vertexes[0].Copy(new_location);
                sellaTiaObvebexMain.SetValueOfGraphicObjectVertexes(list_of_vertexes, ref feat, true);
            }

            // Reloads the row under the possibly new id. If that id no longer matches exactly one
            // grid row, no row is reloaded.
            this.ShowFeature(_mSellaTiaID);
        }

        private void DoRenamingInConnectedObjects(string old_name, string new_name)
        {
        }

        #region Get all displayed data in the grid as a list of features

        /// <summary>
        /// Collects the features of all grid rows, skipping ids that the table no longer finds.
        /// Returns null, not an empty list, when nothing is found.
        /// </summary>
        private List<IFeature> GetListOfDisplayedFeatures()
        {
            List<IFeature> list_of_features = null;

            if ((this.DataGrid.RowCount > 0) && (this.DataGrid.ColumnCount > 0) && this.DataGrid.Columns.Contains("UNEDID"))
            {
                string sellatia = string.Empty;
                IFeature feat = null;

                int cnt = this.DataGrid.RowCount;
                for (int i = 0; i < cnt; i++)
                {
                    sellatia = this.DataGrid.Rows[i].Cells["UNEDID"].Value.ToString();

                    feat = sellaTiaObvebexMain.sellaTiaService.get_Table("uzlovy_vtok").get_Feature(sellatia);
                    if (feat != null)
                    {
                        if (list_of_features == null)
                        {
                            list_of_features = new List<IFeature>();
                        }

                        list_of_features.Add(feat);
                    }
                }
            }

            return list_of_features;
        }

        #endregion

        /// <summary>
        /// Releases the designer components before the base form disposes its controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout: the edit boxes sit in the fixed upper panel of SplitContainer1 and the
        /// grid fills the lower panel. The node, district and time-pattern boxes are disabled, so
        /// the user changes them only through their list buttons, and the grid is edited only from
        /// code.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(sellaTiaObvebexNodeInflow));
            this.ToolStrip1 = new ToolStrip();
            this.toolFce = new ToolStripSplitButton();
            this.toolDataIn = new ToolStripMenuItem();
            this.toolDataOut = new ToolStripMenuItem();
            this.toolDataRename = new ToolStripMenuItem();
            this.toolStripSeparator2 = new ToolStripSeparator();
            this.toolSelectConnectedNode = new ToolStripMenuItem();
            this.ToolStripSeparator1 = new ToolStripSeparator();
            this.toolQuery = new ToolStripButton();
            this.toolSelect = new ToolStripButton();
            this.TableLayoutPanel1 = new TableLayoutPanel();
            this.bApply = new Button();
            this.bCancel = new Button();
            this.SplitContainer1 = new SplitContainer();
            this.btnTimePattern = new Button();
            this.txtTimePattern = new TextBox();
            this.lblTimePattern = new Label();
            this.lblConstantFlow = new Label();
            this.txtConstantFlow = new TextBox();
            this.btnDistrict = new Button();
            this.txtDistrict = new TextBox();
            this.lblDistrict = new Label();
            this.lblToNode = new Label();
            this.txtToNode = new TextBox();
            this.btnToNode = new Button();
            this.lblState = new Label();
            this.cbState = new ComboBox();
            this.lblName = new Label();
            this.lblXCoor = new Label();
            this.txtXCoor = new TextBox();
            this.txtSellaTiaID = new TextBox();
            this.cbCategory = new ComboBox();
            this.lblYCoor = new Label();
            this.lblSubType = new Label();
            this.lblCategory = new Label();
            this.txtYCoor = new TextBox();
            this.cbSubType = new ComboBox();
            this.txtNote = new TextBox();
            this.lblNote = new Label();
            this.DataGrid = new DataGridView();
            this.ToolStrip1.SuspendLayout();
            this.TableLayoutPanel1.SuspendLayout();
            ((ISupportInitialize)this.SplitContainer1).BeginInit();
            this.SplitContainer1.Panel1.SuspendLayout();
            this.SplitContainer1.Panel2.SuspendLayout();
            this.SplitContainer1.SuspendLayout();
            ((ISupportInitialize)this.DataGrid).BeginInit();
            this.SuspendLayout();
            //
            // ToolStrip1
            //
            this.ToolStrip1.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.ToolStrip1.Dock = DockStyle.None;
            this.ToolStrip1.Items.AddRange(new ToolStripItem[] { this.toolFce, this.ToolStripSeparator1, this.toolQuery, this.toolSelect });
            this.ToolStrip1.Location = new Point(9, 306);
            this.ToolStrip1.Name = "ToolStrip1";
            this.ToolStrip1.Size = new Size(184, 25);
            this.ToolStrip1.TabIndex = 7;
            this.ToolStrip1.Text = "ToolStrip1";
            //
            // toolFce
            //
            this.toolFce.DisplayStyle = ToolStripItemDisplayStyle.Text;
            this.toolFce.DropDownItems.AddRange(new ToolStripItem[] { this.toolDataIn, this.toolDataOut, this.toolDataRename, this.toolStripSeparator2, this.toolSelectConnectedNode });
            this.toolFce.Image = (Image)resources.GetObject("toolFce.Image");
            this.toolFce.ImageTransparentColor = Color.Magenta;
            this.toolFce.Name = "toolFce";
            this.toolFce.Size = new Size(61, 22);
            this.toolFce.Text = "Funkce";
            this.toolFce.ButtonClick += new EventHandler(this.toolFce_ButtonClick);
            //
            // toolDataIn
            //
            this.toolDataIn.Image = (Image)resources.GetObject("toolDataIn.Image");
            this.toolDataIn.Name = "toolDataIn";
            this.toolDataIn.Size = new Size(213, 22);
            this.toolDataIn.Text = "Vybraná data do dialogu";
            this.toolDataIn.Click += new EventHandler(this.toolDataIn_Click);
            //
            // toolDataOut
            //
            this.toolDataOut.Image = (Image)resources.GetObject("toolDataOut.Image");
            this.toolDataOut.Name = "toolDataOut";
            this.toolDataOut.Size = new Size(213, 22);
            this.toolDataOut.Text = "Nastavit data jako vybraná";
            this.toolDataOut.Click += new EventHandler(this.toolDataOut_Click);
            //
            // toolDataRename
            //
            this.toolDataRename.Name = "toolDataRename";
            this.toolDataRename.Size = new Size(213, 22);
            this.toolDataRename.Text = "Přejmenovat vše";
            this.toolDataRename.Click += new EventHandler(this.toolDataRename_Click);
            //
            // toolStripSeparator2
            //
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new Size(210, 6);
            //
            // toolSelectConnectedNode
            //
            this.toolSelectConnectedNode.Name = "toolSelectConnectedNode";
            this.toolSelectConnectedNode.Size = new Size(213, 22);
            this.toolSelectConnectedNode.Text = "Výběr připojené šachty";
            this.toolSelectConnectedNode.Click += new EventHandler(this.toolSelectConnectedNode_Click);
            //
            // ToolStripSeparator1
            //
            this.ToolStripSeparator1.Name = "ToolStripSeparator1";
            this.ToolStripSeparator1.Size = new Size(6, 25);
            //
            // toolQuery
            //
            this.toolQuery.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.toolQuery.Image = (Image)resources.GetObject("toolQuery.Image");
            this.toolQuery.ImageTransparentColor = Color.Magenta;
            this.toolQuery.Name = "toolQuery";
            this.toolQuery.Size = new Size(23, 22);
            this.toolQuery.Text = "Nastavit dialog pro dotaz";
            this.toolQuery.Click += new EventHandler(this.toolQuery_Click);
            //
            // toolSelect
            //
            this.toolSelect.DisplayStyle = ToolStripItemDisplayStyle.Text;
            this.toolSelect.Image = (Image)resources.GetObject("toolSelect.Image");
            this.toolSelect.ImageTransparentColor = Color.Magenta;
            this.toolSelect.Name = "toolSelect";
            this.toolSelect.Size = new Size(82, 22);
            this.toolSelect.Text = "Provést dotaz";
            this.toolSelect.Click += new EventHandler(this.toolSelect_Click);
            //
            // TableLayoutPanel1
            //
            this.TableLayoutPanel1.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.TableLayoutPanel1.Controls.Add(this.bApply, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.bCancel, 1, 0);
            this.TableLayoutPanel1.Location = new Point(331, 303);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 50F));
            this.TableLayoutPanel1.Size = new Size(146, 29);
            this.TableLayoutPanel1.TabIndex = 8;
            //
            // bApply
            //
            this.bApply.Anchor = AnchorStyles.None;
            this.bApply.FlatStyle = FlatStyle.Flat;
            this.bApply.Location = new Point(3, 3);
            this.bApply.Name = "bApply";
            this.bApply.Size = new Size(67, 23);
            this.bApply.TabIndex = 0;
            this.bApply.Text = "OK";
            this.bApply.Click += new EventHandler(this.bApply_Click);
            //
            // bCancel
            //
            this.bCancel.Anchor = AnchorStyles.None;
            this.bCancel.DialogResult = DialogResult.Cancel;
            this.bCancel.FlatStyle = FlatStyle.Flat;
            this.bCancel.Location = new Point(76, 3);
            this.bCancel.Name = "bCancel";
            this.bCancel.Size = new Size(67, 23);
            this.bCancel.TabIndex = 1;
            this.bCancel.Text = "Cancel";
            this.bCancel.Click += new EventHandler(this.bCancel_Click);
            //
            // SplitContainer1
            //
            this.SplitContainer1.FixedPanel = FixedPanel.Panel1;
            this.SplitContainer1.Location = new Point(12, 12);
            this.SplitContainer1.Name = "SplitContainer1";
            this.SplitContainer1.Orientation = Orientation.Horizontal;
            this.SplitContainer1.Panel1.Controls.Add(this.btnTimePattern);
            this.SplitContainer1.Panel1.Controls.Add(this.txtTimePattern);
            this.SplitContainer1.Panel1.Controls.Add(this.lblTimePattern);
            this.SplitContainer1.Panel1.Controls.Add(this.lblConstantFlow);
            this.SplitContainer1.Panel1.Controls.Add(this.txtConstantFlow);
            this.SplitContainer1.Panel1.Controls.Add(this.btnDistrict);
            this.SplitContainer1.Panel1.Controls.Add(this.txtDistrict);
            this.SplitContainer1.Panel1.Controls.Add(this.lblDistrict);
            this.SplitContainer1.Panel1.Controls.Add(this.lblToNode);
            this.SplitContainer1.Panel1.Controls.Add(this.txtToNode);
            this.SplitContainer1.Panel1.Controls.Add(this.btnToNode);
            this.SplitContainer1.Panel1.Controls.Add(this.lblState);
            this.SplitContainer1.Panel1.Controls.Add(this.cbState);
            this.SplitContainer1.Panel1.Controls.Add(this.lblName);
            this.SplitContainer1.Panel1.Controls.Add(this.lblXCoor);
            this.SplitContainer1.Panel1.Controls.Add(this.txtXCoor);
            this.SplitContainer1.Panel1.Controls.Add(this.txtSellaTiaID);
            this.SplitContainer1.Panel1.Controls.Add(this.cbCategory);
            this.SplitContainer1.Panel1.Controls.Add(this.lblYCoor);
            this.SplitContainer1.Panel1.Controls.Add(this.lblSubType);
            this.SplitContainer1.Panel1.Controls.Add(this.lblCategory);
            this.SplitContainer1.Panel1.Controls.Add(this.txtYCoor);
            this.SplitContainer1.Panel1.Controls.Add(this.cbSubType);
            this.SplitContainer1.Panel1.Controls.Add(this.txtNote);
            this.SplitContainer1.Panel1.Controls.Add(this.lblNote);
            this.SplitContainer1.Panel2.Controls.Add(this.DataGrid);
            this.SplitContainer1.Size = new Size(468, 285);
            this.SplitContainer1.SplitterDistance = 158;
            this.SplitContainer1.TabIndex = 9;
            //
            // btnTimePattern
            //
            this.btnTimePattern.FlatAppearance.BorderSize = 0;
            this.btnTimePattern.FlatStyle = FlatStyle.Flat;
            this.btnTimePattern.Image = (Image)resources.GetObject("btnTimePattern.Image");
            this.btnTimePattern.Location = new Point(322, 107);
            this.btnTimePattern.Margin = new Padding(0);
            this.btnTimePattern.Name = "btnTimePattern";
            this.btnTimePattern.Size = new Size(20, 20);
            this.btnTimePattern.TabIndex = 76;
            this.btnTimePattern.TextAlign = ContentAlignment.TopLeft;
            this.btnTimePattern.UseVisualStyleBackColor = true;
            this.btnTimePattern.Click += new EventHandler(this.btnTimePattern_Click);
            //
            // txtTimePattern
            //
            this.txtTimePattern.Enabled = false;
            this.txtTimePattern.Location = new Point(345, 107);
            this.txtTimePattern.Name = "txtTimePattern";
            this.txtTimePattern.Size = new Size(120, 20);
            this.txtTimePattern.TabIndex = 75;
            //
            // lblTimePattern
            //
            this.lblTimePattern.AutoSize = true;
            this.lblTimePattern.Location = new Point(218, 110);
            this.lblTimePattern.Name = "lblTimePattern";
            this.lblTimePattern.Size = new Size(68, 13);
            this.lblTimePattern.TabIndex = 74;
            this.lblTimePattern.Text = "Časový vzor:";
            //
            // lblConstantFlow
            //
            this.lblConstantFlow.AutoSize = true;
            this.lblConstantFlow.Location = new Point(3, 110);
            this.lblConstantFlow.Name = "lblConstantFlow";
            this.lblConstantFlow.Size = new Size(141, 13);
            this.lblConstantFlow.TabIndex = 72;
            this.lblConstantFlow.Text = "Konstantní průtok [m3/den]:";
            //
            // txtConstantFlow
            //
            this.txtConstantFlow.Location = new Point(150, 107);
            this.txtConstantFlow.Name = "txtConstantFlow";
            this.txtConstantFlow.Size = new Size(62, 20);
            this.txtConstantFlow.TabIndex = 73;
            //
            // btnDistrict
            //
            this.btnDistrict.FlatAppearance.BorderSize = 0;
            this.btnDistrict.FlatStyle = FlatStyle.Flat;
            this.btnDistrict.Image = (Image)resources.GetObject("btnDistrict.Image");
            this.btnDistrict.Location = new Point(322, 81);
            this.btnDistrict.Margin = new Padding(0);
            this.btnDistrict.Name = "btnDistrict";
            this.btnDistrict.Size = new Size(20, 20);
            this.btnDistrict.TabIndex = 71;
            this.btnDistrict.TextAlign = ContentAlignment.TopLeft;
            this.btnDistrict.UseVisualStyleBackColor = true;
            this.btnDistrict.Click += new EventHandler(this.btnDistrict_Click);
            //
            // txtDistrict
            //
            this.txtDistrict.Enabled = false;
            this.txtDistrict.Location = new Point(345, 81);
            this.txtDistrict.Name = "txtDistrict";
            this.txtDistrict.Size = new Size(120, 20);
            this.txtDistrict.TabIndex = 70;
            //
            // lblDistrict
            //
            this.lblDistrict.AutoSize = true;
            this.lblDistrict.Location = new Point(219, 85);
            this.lblDistrict.Name = "lblDistrict";
            this.lblDistrict.Size = new Size(68, 13);
            this.lblDistrict.TabIndex = 69;
            this.lblDistrict.Text = "Oblast, ulice:";
            //
            // lblToNode
            //
            this.lblToNode.AutoSize = true;
            this.lblToNode.Location = new Point(218, 58);
            this.lblToNode.Name = "lblToNode";
            this.lblToNode.Size = new Size(89, 13);
            this.lblToNode.TabIndex = 66;
            this.lblToNode.Text = "Šachta napojení:";
            //
            // txtToNode
            //
            this.txtToNode.Enabled = false;
            this.txtToNode.Location = new Point(345, 55);
            this.txtToNode.Name = "txtToNode";
            this.txtToNode.Size = new Size(120, 20);
            this.txtToNode.TabIndex = 68;
            //
            // btnToNode
            //
            this.btnToNode.FlatAppearance.BorderSize = 0;
            this.btnToNode.FlatStyle = FlatStyle.Flat;
            this.btnToNode.Image = (Image)resources.GetObject("btnToNode.Image");
            this.btnToNode.Location = new Point(322, 56);
            this.btnToNode.Margin = new Padding(0);
            this.btnToNode.Name = "btnToNode";
            this.btnToNode.Size = new Size(20, 20);
            this.btnToNode.TabIndex = 67;
            this.btnToNode.TextAlign = ContentAlignment.TopRight;
            this.btnToNode.UseVisualStyleBackColor = true;
            this.btnToNode.Click += new EventHandler(this.btnToNode_Click);
            //
            // lblState
            //
            this.lblState.AutoSize = true;
            this.lblState.Location = new Point(3, 84);
            this.lblState.Name = "lblState";
            this.lblState.Size = new Size(32, 13);
            this.lblState.TabIndex = 64;
            this.lblState.Text = "Stav:";
            //
            // cbState
            //
            this.cbState.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbState.FormattingEnabled = true;
            this.cbState.Location = new Point(92, 81);
            this.cbState.Name = "cbState";
            this.cbState.Size = new Size(120, 21);
            this.cbState.TabIndex = 65;
            //
            // lblName
            //
            this.lblName.AutoSize = true;
            this.lblName.Location = new Point(3, 6);
            this.lblName.Name = "lblName";
            this.lblName.Size = new Size(41, 13);
            this.lblName.TabIndex = 54;
            this.lblName.Text = "Název:";
            //
            // lblXCoor
            //
            this.lblXCoor.AutoSize = true;
            this.lblXCoor.Location = new Point(218, 5);
            this.lblXCoor.Name = "lblXCoor";
            this.lblXCoor.Size = new Size(111, 13);
            this.lblXCoor.TabIndex = 56;
            this.lblXCoor.Text = "X-ová souřadnice [m]:";
            //
            // txtXCoor
            //
            this.txtXCoor.Location = new Point(345, 3);
            this.txtXCoor.Name = "txtXCoor";
            this.txtXCoor.Size = new Size(120, 20);
            this.txtXCoor.TabIndex = 57;
            //
            // txtSellaTiaID
            //
            this.txtSellaTiaID.Location = new Point(92, 3);
            this.txtSellaTiaID.Name = "txtSellaTiaID";
            this.txtSellaTiaID.Size = new Size(120, 20);
            this.txtSellaTiaID.TabIndex = 55;
            //
            // cbCategory
            //
            this.cbCategory.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbCategory.FormattingEnabled = true;
            this.cbCategory.Location = new Point(92, 55);
            this.cbCategory.Name = "cbCategory";
            this.cbCategory.Size = new Size(120, 21);
            this.cbCategory.TabIndex = 63;
            //
            // lblYCoor
            //
            this.lblYCoor.AutoSize = true;
            this.lblYCoor.Location = new Point(218, 31);
            this.lblYCoor.Name = "lblYCoor";
            this.lblYCoor.Size = new Size(111, 13);
            this.lblYCoor.TabIndex = 60;
            this.lblYCoor.Text = "Y-ová souřadnice [m]:";
            //
            // lblSubType
            //
            this.lblSubType.AutoSize = true;
            this.lblSubType.Location = new Point(3, 32);
            this.lblSubType.Name = "lblSubType";
            this.lblSubType.Size = new Size(28, 13);
            this.lblSubType.TabIndex = 58;
            this.lblSubType.Text = "Typ:";
            //
            // lblCategory
            //
            this.lblCategory.AutoSize = true;
            this.lblCategory.Location = new Point(3, 58);
            this.lblCategory.Name = "lblCategory";
            this.lblCategory.Size = new Size(55, 13);
            this.lblCategory.TabIndex = 62;
            this.lblCategory.Text = "Kategorie:";
            //
            // txtYCoor
            //
            this.txtYCoor.Location = new Point(345, 29);
            this.txtYCoor.Name = "txtYCoor";
            this.txtYCoor.Size = new Size(120, 20);
            this.txtYCoor.TabIndex = 61;
            //
            // cbSubType
            //
            this.cbSubType.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbSubType.FormattingEnabled = true;
            this.cbSubType.Location = new Point(92, 28);
            this.cbSubType.Name = "cbSubType";
            this.cbSubType.Size = new Size(120, 21);
            this.cbSubType.TabIndex = 59;
            //
            // txtNote
            //
            this.txtNote.Location = new Point(92, 133);
            this.txtNote.Name = "txtNote";
            this.txtNote.Size = new Size(373, 20);
            this.txtNote.TabIndex = 53;
            //
            // lblNote
            //
            this.lblNote.AutoSize = true;
            this.lblNote.Location = new Point(3, 136);
            this.lblNote.Name = "lblNote";
            this.lblNote.Size = new Size(60, 13);
            this.lblNote.TabIndex = 52;
            this.lblNote.Text = "Poznámka:";
            //
            // DataGrid
            //
            this.DataGrid.AccessibleRole = AccessibleRole.None;
            this.DataGrid.AllowUserToAddRows = false;
            this.DataGrid.AllowUserToDeleteRows = false;
            this.DataGrid.AllowUserToResizeRows = false;
            this.DataGrid.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            this.DataGrid.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single;
            this.DataGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.DataGrid.Dock = DockStyle.Fill;
            this.DataGrid.EditMode = DataGridViewEditMode.EditProgrammatically;
            this.DataGrid.Location = new Point(0, 0);
            this.DataGrid.Name = "DataGrid";
            this.DataGrid.RowHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single;
            this.DataGrid.RowHeadersWidth = 20;
            this.DataGrid.RowTemplate.Height = 18;
            this.DataGrid.Size = new Size(468, 123);
            this.DataGrid.TabIndex = 19;
            this.DataGrid.CellMouseClick += new DataGridViewCellMouseEventHandler(this.DataGrid_CellMouseClick);
            this.DataGrid.KeyUp += new KeyEventHandler(this.DataGrid_KeyUp);
            //
            // sellaTiaObvebexNodeInflow
            //
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(489, 344);
            this.Controls.Add(this.SplitContainer1);
            this.Controls.Add(this.TableLayoutPanel1);
            this.Controls.Add(this.ToolStrip1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "sellaTiaObvebexNodeInflow";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Editor uzlových vtoků";
            this.FormClosing += new FormClosingEventHandler(this.sellaTiaObvebexNodeInflow_FormClosing);
            this.Load += new EventHandler(this.sellaTiaObvebexNodeInflow_Load);
            this.Resize += new EventHandler(this.sellaTiaObvebexNodeInflow_Resize);
            this.ToolStrip1.ResumeLayout(false);
            this.ToolStrip1.PerformLayout();
            this.TableLayoutPanel1.ResumeLayout(false);
            this.SplitContainer1.Panel1.ResumeLayout(false);
            this.SplitContainer1.Panel1.PerformLayout();
            this.SplitContainer1.Panel2.ResumeLayout(false);
            ((ISupportInitialize)this.SplitContainer1).EndInit();
            this.SplitContainer1.ResumeLayout(false);
            ((ISupportInitialize)this.DataGrid).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
