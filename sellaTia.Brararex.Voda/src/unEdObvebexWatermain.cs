/*
 * Edits named water mains kept as rows of the "c_rad" feature table, and ties each main to its
 * pipe segments in the water line tables through their c_rad attribute, which holds the main's
 * name. ListAllFeatures fills the list box and the _mObjectID array in the same order, so every
 * handler turns the selected list index into an OBJECTID and looks the row up again with
 * DataTable.Select. Renaming or deleting a main rewrites the c_rad value on the matching line
 * features. Toolbar actions select a main's segments on the map, open a long profile viewer, write
 * WINPLAN or DXF long profile files (DXF optionally split into parts), or merge each main into one
 * polyline in a new map table. A query mode narrows the list by a name pattern until the list is
 * next rebuilt.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using sellaTia.TypeLib;

namespace sellaTia.Brararex.Voda
{
    /// <summary>
    /// The constructor binds the "c_rad" table, and Load then localises the form, leaves query mode
    /// and fills the list; every later action depends on _mObjectID matching the list order set up
    /// by that first fill.
    /// </summary>
    public class unEdObvebexWatermain : Form
    {
        /// <summary>
        /// The "c_rad" table of water mains, fetched once in the constructor; all lookups, adds and
        /// removes in this form go through it.
        /// </summary>
        private IFeatureTable sTableRad;
        /// <summary>
        /// OBJECTID values as strings, one per list item and in the same order, so _mObjectID[i]
        /// belongs to lstList.Items[i]; it is null when the last fill found no rows.
        /// </summary>
        private string[] _mObjectID;
        /// <summary>
        /// True while the form is in query mode, where the name box takes a search pattern instead
        /// of an edit.
        /// </summary>
        private bool _mIsQuery;

        /// <summary>
        /// Extra filter appended to "ENABLED=True" by ListAllFeatures; it is cleared by
        /// SetQueryState, so it only affects the next list fill.
        /// </summary>
        private string _mQuery;

        private IContainer components;
        internal TableLayoutPanel tlpDialogue;
        internal Button btnSave;
        internal Button btnCancel;
        internal SplitContainer scMain;
        internal TextBox txtName;
        internal Label lblName;
        internal TextBox txtDescription;
        internal Label lblDescription;
        internal ListBox lstList;
        internal ToolStrip ToolStrip1;
        internal ToolStripButton toolNew;
        internal ToolStripButton toolDelete;
        internal ToolStripSeparator ToolStripSeparator1;
        internal ToolStripButton toolSelect;
        internal ToolStripButton toolLongProf;
        internal ToolStripButton toolWinplan;
        internal ToolStripButton toolTable;
        internal ToolStripButton toolMap;
        internal ToolStripButton toolDXF;
        internal ToolStripSeparator ToolStripSeparator3;
        internal ToolStripButton toolQuery;
        internal ToolStripButton toolRunQuery;

        /// <summary>
        /// _mQuery is set before anything reads it, so ListAllFeatures never concatenates a null
        /// filter.
        /// </summary>
        public unEdObvebexWatermain()
        {
            _mQuery = string.Empty;
            InitializeComponent();
            sTableRad = unEdObvebexMain.unEdService.get_Table("c_rad");
        }

        private void unEdObvebexWatermain_Load(object sender, EventArgs e)
        {
            // LongProfVersion picks the toolbar set: version 5 shows the WINPLAN export, version 6
            // shows the DXF export and its separator; other values leave the designer defaults.
            unEdObvebexMain.UpdateLanguageOfForm(this);
            SetQueryState(false);
            ListAllFeatures();
            if (unEdObvebexMain.LongProfVersion == 5)
            {
                toolWinplan.Visible = true;
                toolDXF.Visible = false;
                ToolStripSeparator3.Visible = false;
            }
            else if (unEdObvebexMain.LongProfVersion == 6)
            {
                toolWinplan.Visible = false;
                toolDXF.Visible = true;
                ToolStripSeparator3.Visible = true;
            }
        }

        /// <summary>
        /// Keeps the split container 25 px short of the form's right edge and 5 px above the button
        /// panel, then stretches both text boxes to the container. Example: form width 477 and
        /// scMain.Left 12 give a container width of 440, and with txtName.Left 59 the boxes become
        /// 440 - 59 - 5 = 376 px wide.
        /// </summary>
        private void unEdObvebexWatermain_Resize(object sender, EventArgs e)
        {
            scMain.Width = Width - scMain.Left - 25;
            scMain.Height = tlpDialogue.Top - scMain.Top - 5;
            int textBoxWidth = scMain.Width - txtName.Left - 5;
            // The boxes never shrink below 70 px, even when the form is made very narrow.
            if (textBoxWidth < 70)
            {
                textBoxWidth = 70;
            }
            txtName.Width = textBoxWidth;
            txtDescription.Width = txtName.Width;
        }

        /// <summary>
        /// Writes the name and description boxes back to the selected main's row and refreshes its
        /// list text.
        /// </summary>
        private void btnSave_Click(object sender, EventArgs e)
        {
            if (_mObjectID != null && _mObjectID.Length != 0 && lstList.SelectedIndex > -1)
            {
                // OBJECTID is inserted as an unquoted number, giving a filter such as
                // "OBJECTID=17".
                DataRow[] rows = sTableRad.DataTable.Select($"OBJECTID={_mObjectID[lstList.SelectedIndex].ToString()}");
                string oldName = string.Empty;
                // The old name is read before it is overwritten, because it is the key the line
                // features carry in c_rad.
                if (rows[0]["nazev"].GetType() != typeof(DBNull))
                {
                    oldName = rows[0]["nazev"].ToString();
                }
                string newName = txtName.Text.Trim();
                // A blank name leaves the row untouched, description included.
                if (newName.Length > 0)
                {
                    rows[0]["nazev"] = newName;
                    if (txtDescription.Text.Trim().Length > 0)
                    {
                        rows[0]["popis"] = txtDescription.Text.Trim();
                    }
                    else
                    {
                        // A blank description is stored as DBNull rather than an empty string, so
                        // GetWaterMainString adds no empty brackets.
                        rows[0]["popis"] = DBNull.Value;
                    }

                    // With an empty old name the filter c_rad='' would match unassigned pipes, so
                    // renaming is skipped in that case.
                    if (oldName.Length > 0)
                        RenameWaterMainAttributeInLineTables(oldName, newName);

                    // Replacing the item in place keeps its index, so _mObjectID stays aligned
                    // without refilling the list.
                    lstList.Items[lstList.SelectedIndex] = GetWaterMainString(rows[0]);
                    lstList.Refresh();
                }
            }
            // The property grid is refreshed whether or not anything was saved.
            unEdObvebexMain.unEdService.UpdatePropertyGrid();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // DialogResult is set before Close so a caller using ShowDialog sees Cancel.
            DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// Loads the selected main's name and description into the boxes; both are cleared first so
        /// DBNull fields show as empty.
        /// </summary>
        private void lstList_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The length check keeps the index inside _mObjectID, which is filled together with
            // the list items.
            if (lstList.SelectedIndex > -1 && _mObjectID.Length > lstList.SelectedIndex)
            {
                txtName.Text = string.Empty;
                txtDescription.Text = string.Empty;
                DataRow[] rows = sTableRad.DataTable.Select($"OBJECTID={_mObjectID[lstList.SelectedIndex].ToString()}");
                if (rows.Length != 0)
                {
                    if (rows[0]["nazev"].GetType() != typeof(DBNull))
                    {
                        txtName.Text = rows[0]["nazev"].ToString();
                    }
                    if (rows[0]["popis"].GetType() != typeof(DBNull))
                    {
                        txtDescription.Text = rows[0]["popis"].ToString();
                    }
                }
            }
        }

        /// <summary>
        /// Owner-draw handler for the fixed 20 px rows: alternating row shading, the item text
        /// centred vertically, a focus rectangle, and a small dot marking the selected row.
        /// </summary>
        private void lstList_DrawItem(object sender, DrawItemEventArgs e)
        {
            if (e.Index >= 0)
            {
                e.DrawBackground();
                RectangleF layoutRectangle = e.Bounds;
                // Shrinking the rectangle by one pixel on each side leaves a thin line of the
                // default background between rows.
                layoutRectangle.Inflate(-1f, -1f);
                // An odd index gives a nonzero remainder and a white row, so rows 0, 2, 4 are
                // light gray and rows 1, 3, 5 white.
                if (Convert.ToBoolean(e.Index % 2))
                {
                    e.Graphics.FillRectangle(Brushes.White, layoutRectangle);
                }
                else
                {
                    e.Graphics.FillRectangle(Brushes.LightGray, layoutRectangle);
                }
                string itemText = lstList.Items[e.Index].ToString();
                // The sum is halved in integer arithmetic before it becomes a float, e.g. Top 40
                // and Bottom 60 give a midline of 50.
                float midline = (e.Bounds.Top + e.Bounds.Bottom) / 2;
                if (itemText.Length > 0)
                {
                    SizeF sizeF = e.Graphics.MeasureString(itemText, Font);
                    // The text box starts 10 px in, leaving room for the selection dot, ends 5 px
                    // before the right edge, and is exactly one text line high around the midline.
                    layoutRectangle = RectangleF.FromLTRB(e.Bounds.Left + 10f, midline - sizeF.Height / 2f, e.Bounds.Right - 5f, midline + sizeF.Height / 2f);
                    if (e.Index == lstList.TopIndex)
                    {
                        // The item shown at the top of the visible list gets 20 px less width for
                        // its text.
                        layoutRectangle.Width -= 20f;
                    }
                    // Text that does not fit is cut with an ellipsis instead of wrapping.
                    using (StringFormat format = new StringFormat { Trimming = StringTrimming.EllipsisCharacter })
                    {
                        e.Graphics.DrawString(itemText, Font, Brushes.Black, layoutRectangle, format);
                    }
                }
                if ((e.State & DrawItemState.Focus) == DrawItemState.Focus)
                {
                    e.DrawFocusRectangle();
                }
                if ((e.State & DrawItemState.Selected) == DrawItemState.Selected)
                {
                    // The selection marker is a 4 by 4 px dark blue dot, 4 px from the left edge
                    // and centred on the midline.
                    e.Graphics.FillEllipse(Brushes.DarkBlue, e.Bounds.Left + 4f, midline - 2f, 4f, 4f);
                    e.Graphics.DrawEllipse(Pens.DarkBlue, e.Bounds.Left + 4f, midline - 2f, 4f, 4f);
                }
            }
        }

        /// <summary>
        /// Creates a new main after a confirmation, optionally assigning the currently selected map
        /// segments to it, then selects it in the refreshed list.
        /// </summary>
        private void toolNew_Click(object sender, EventArgs e)
        {
            if (MessageBox.Show(string.Format(unEdObvebexMain.UpdateLanguageOfTextItem("prompt_run_function"), toolNew.Text), unEdObvebexMain.UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
                List<IFeature> list = null;
                // Answering Yes takes the current selection from the water line tables, in the
                // order the helper returns, as the pipes of the new main.
                if (MessageBox.Show(unEdObvebexMain.UpdateLanguageOfTextItem("prompt_selection_to_new_water_main"), unEdObvebexMain.UpdateLanguageOfTextItem("prompt_new_water_main_definition"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    list = sellaTiaObvebexFindSelect.GetLineFeaturesSelectionInTheRightOrder(sellaTiaObvebexFindSelect.GetListOfLineSystemFeatureTableNames("voda").ToArray());
                }
                string value = string.Empty;
                if (unEdObvebexMain.ShowInputDialog(unEdObvebexMain.UpdateLanguageOfTextItem("prompt_enter_water_main_name"), unEdObvebexMain.UpdateLanguageOfTextItem("prompt_new_water_main"), ref value) == DialogResult.OK)
                {
                    // The entered name is trimmed only when the dialog returns OK.
                    value = value.Trim();
                }
                // An empty name ends the command without a message and without adding a row.
                if (value.Length > 0)
                {
                    // Single quotes are doubled for the DataTable filter syntax, so a name A'1 is
                    // searched as 'A''1'; an existing name shows a warning and stops.
                    if (sTableRad.DataTable.Select($"nazev='{value.Replace("'", "''")}'").Length != 0)
                    {
                        MessageBox.Show(string.Format(unEdObvebexMain.UpdateLanguageOfTextItem("prompt_water_main_already_exists"), value), unEdObvebexMain.UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        return;
                    }
                    // The description starts out equal to the name, so the new item is listed as
                    // "name (name)" until it is edited.
                    Dictionary<string, object> row = new Dictionary<string, object>
                    {
                        { "nazev", value },
                        { "popis", value }
                    };
                    sTableRad.RowAdd(row);
                    ListAllFeatures();
                    // The list is sorted by name, so the new main is found by its OBJECTID.
                    DataRow[] added = sTableRad.DataTable.Select($"nazev='{value.Replace("'", "''")}'");
                    // The last item is the fallback when the new OBJECTID cannot be found in
                    // _mObjectID.
                    int newIndex = lstList.Items.Count - 1;
                    if (added.Length != 0 && _mObjectID != null)
                    {
                        int found = Array.IndexOf(_mObjectID, added[0]["OBJECTID"].ToString());
                        if (found > -1)
                        {
                            newIndex = found;
                        }
                    }
                    lstList.SelectedIndex = newIndex;
                    // The chosen segments receive the new name directly in their data rows, after
                    // the main row exists and the list has been rebuilt.
                    if (list != null)
                    {
                        int count = list.Count;
                        for (int i = 0; i < count; i++)
                        {
                            list[i].DataRow["c_rad"] = value;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Deletes the selected main's row and clears its name from every line feature that
        /// referenced it.
        /// </summary>
        private void toolDelete_Click(object sender, EventArgs e)
        {
            // The confirmation is only shown when the list has items, and the row is only touched
            // after Yes with a valid selection.
            if (lstList.Items.Count > 0 && MessageBox.Show(string.Format(unEdObvebexMain.UpdateLanguageOfTextItem("prompt_run_function"), toolDelete.Text), unEdObvebexMain.UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes && _mObjectID != null && _mObjectID.Length != 0 && lstList.SelectedIndex > -1)
            {
                DataRow[] rows = sTableRad.DataTable.Select($"OBJECTID={_mObjectID[lstList.SelectedIndex].ToString()}");
                if (rows.Length != 0)
                {
                    // RowRemove takes the row's position in DataTable.Rows, not its OBJECTID.
                    int index = sTableRad.DataTable.Rows.IndexOf(rows[0]);
                    sTableRad.RowRemove(index);
                    string mainName = string.Empty;
                    if (rows[0]["nazev"].GetType() != typeof(DBNull))
                    {
                        mainName = rows[0]["nazev"].ToString();
                    }
                    if (mainName.Length > 0)
                    {
                        // Line features are cleared only when the deleted row had a name; an
                        // unnamed main has nothing to match in c_rad.
                        ClearWaterMainAttributeInLineTables(mainName);
                    }
                    // Refilling rebuilds _mObjectID without the deleted main and selects the first
                    // item again.
                    ListAllFeatures();
                }
            }
        }

        /// <summary>
        /// Marks every line segment whose c_rad equals the selected main's name as selected, then
        /// redraws once.
        /// </summary>
        private void toolSelect_Click(object sender, EventArgs e)
        {
            if (lstList.Items.Count > 0 && _mObjectID != null && _mObjectID.Length != 0 && lstList.SelectedIndex > -1)
            {
                DataRow[] rows = sTableRad.DataTable.Select($"OBJECTID={_mObjectID[lstList.SelectedIndex].ToString()}");
                if (rows.Length != 0 && rows[0]["nazev"].GetType() != typeof(DBNull))
                {
                    // This filter has no ENABLED condition, so disabled segments are selected as
                    // well, unlike in the export commands.
                    List<IFeature> lineFeaturesByQueryInTheRightOrder = sellaTiaObvebexFindSelect.GetLineFeaturesByQueryInTheRightOrder(sellaTiaObvebexFindSelect.GetListOfLineSystemFeatureTableNames("voda"), $"c_rad='{rows[0]["nazev"].ToString().Replace("'", "''")}'");
                    if (lineFeaturesByQueryInTheRightOrder != null && lineFeaturesByQueryInTheRightOrder.Count > 0)
                    {
                        int count = lineFeaturesByQueryInTheRightOrder.Count;
                        for (int i = 0; i < count; i++)
                        {
                            lineFeaturesByQueryInTheRightOrder[i].Selected = true;
                        }
                        // The map is redrawn once after all flags are set rather than for each
                        // segment.
                        unEdObvebexMain.unEdService.Redraw();
                    }
                }
            }
        }

        /// <summary>
        /// Opens a long profile window for the enabled segments of the selected main, using the
        /// viewer class that matches LongProfVersion.
        /// </summary>
        private void toolLongProf_Click(object sender, EventArgs e)
        {
            if (lstList.Items.Count > 0 && _mObjectID != null && _mObjectID.Length != 0 && lstList.SelectedIndex > -1)
            {
                DataRow[] rows = sTableRad.DataTable.Select($"OBJECTID={_mObjectID[lstList.SelectedIndex].ToString()}");
                if (rows.Length != 0 && rows[0]["nazev"].GetType() != typeof(DBNull))
                {
                    // Only enabled segments take part, in the order returned by the helper.
                    List<IFeature> lineFeaturesByQueryInTheRightOrder = sellaTiaObvebexFindSelect.GetLineFeaturesByQueryInTheRightOrder(sellaTiaObvebexFindSelect.GetListOfLineSystemFeatureTableNames("voda"), $"ENABLED=True and c_rad='{rows[0]["nazev"].ToString().Replace("'", "''")}'");
                    if (lineFeaturesByQueryInTheRightOrder != null && lineFeaturesByQueryInTheRightOrder.Count > 0)
                    {
                        Form form = null;
                        if (unEdObvebexMain.LongProfVersion == 5)
                        {
                            form = new unEdObvebexLongProf();
                        }
                        else if (unEdObvebexMain.LongProfVersion == 6)
                        {
                            form = new unEdObvebexLongProfDLL();
                        }
                        // The window title is the main's name.
                        form.Text = rows[0]["nazev"].ToString();
                        if (unEdObvebexMain.LongProfVersion == 5)
                        {
                            ((unEdObvebexLongProf)form).OpenLongProf(lineFeaturesByQueryInTheRightOrder);
                        }
                        else if (unEdObvebexMain.LongProfVersion == 6)
                        {
                            ((unEdObvebexLongProfDLL)form).OpenLongProf(lineFeaturesByQueryInTheRightOrder);
                        }
                        // The window is shown modeless and owned by the application's main form,
                        // so this editor stays usable.
                        form.Show(unEdObvebexMain.unEdService.GetMainForm());
                    }
                    else
                    {
                        // With no enabled segments carrying this name, an error lists the main's
                        // name instead of opening a window.
                        MessageBox.Show(string.Format(unEdObvebexMain.UpdateLanguageOfTextItem("prompt_no_water_main_in_line_tables"), rows[0]["nazev"].ToString()), unEdObvebexMain.UpdateLanguageOfTextItem("prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    }
                }
            }
        }

        /// <summary>
        /// Writes WINPLAN long profile files into a chosen folder, for every main or only for the
        /// selected one.
        /// </summary>
        private void toolWinplan_Click(object sender, EventArgs e)
        {
            if (lstList.Items.Count > 0 && _mObjectID != null && _mObjectID.Length != 0)
            {
                List<string> listOfLineSystemFeatureTableNames = sellaTiaObvebexFindSelect.GetListOfLineSystemFeatureTableNames("voda");
                DataRow[] rows = null;
                List<IFeature> list = null;
                // The folder is asked for before the scope question, so it applies to both
                // branches.
                string selectedDirectory = unEdObvebexMain.ShowFolderBrowserDialog(unEdObvebexMain.UpdateLanguageOfTextItem("save_long_profile_select_directory"), "");
                // Any answer other than Yes exports all listed mains without opening the files;
                // Yes exports only the selected main and opens its file.
                if (MessageBox.Show(unEdObvebexMain.UpdateLanguageOfTextItem("prompt_run_function_for_selected_water_main"), unEdObvebexMain.UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                {
                    int mainCount = _mObjectID.Length;
                    for (int i = 0; i < mainCount; i++)
                    {
                        rows = sTableRad.DataTable.Select($"OBJECTID={_mObjectID[i].ToString()}");
                        if (rows.Length != 0 && rows[0]["nazev"].GetType() != typeof(DBNull))
                        {
                            list = sellaTiaObvebexFindSelect.GetLineFeaturesByQueryInTheRightOrder(listOfLineSystemFeatureTableNames, $"ENABLED=True and c_rad='{rows[0]["nazev"].ToString().Replace("'", "''")}'");
                            if (list != null && list.Count > 0)
                            {
                                // Mains without enabled segments are passed over silently in the
                                // bulk export.
                                sellaTiaObvebexVXML.SaveAndOpenLongProfFile(list, rows[0]["nazev"].ToString(), bShowPressure: false, selectedDirectory, OpenAfterSaving: false);
                            }
                        }
                    }
                }
                else if (lstList.SelectedIndex > -1)
                {
                    rows = sTableRad.DataTable.Select($"OBJECTID={_mObjectID[lstList.SelectedIndex].ToString()}");
                    if (rows.Length != 0 && rows[0]["nazev"].GetType() != typeof(DBNull))
                    {
                        list = sellaTiaObvebexFindSelect.GetLineFeaturesByQueryInTheRightOrder(listOfLineSystemFeatureTableNames, $"ENABLED=True and c_rad='{rows[0]["nazev"].ToString().Replace("'", "''")}'");
                        if (list != null && list.Count > 0)
                        {
                            sellaTiaObvebexVXML.SaveAndOpenLongProfFile(list, rows[0]["nazev"].ToString(), bShowPressure: false, selectedDirectory, OpenAfterSaving: true);
                        }
                        else
                        {
                            // For the single main the error names the main and the first water
                            // line table.
                            MessageBox.Show(string.Format(unEdObvebexMain.UpdateLanguageOfTextItem("prompt_no_water_main_in_table"), rows[0]["nazev"].ToString(), listOfLineSystemFeatureTableNames[0]), unEdObvebexMain.UpdateLanguageOfTextItem("prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        }
                    }
                }
            }
        }

        private void toolTable_Click(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Builds a new edge table with one polyline per listed main, made by chaining the vertexes
        /// of its enabled segments, and adds it to the map when it received any rows.
        /// </summary>
        private void toolMap_Click(object sender, EventArgs e)
        {
            if (lstList.Items.Count > 0 && _mObjectID != null && _mObjectID.Length != 0)
            {
                IObjectFactory objectFactory = unEdObvebexMain.unEdService.GetObjectFactory();
                IFeatureTable featureTable = CreateWaterMainTable(objectFactory);
                if (featureTable != null)
                {
                    // Status text and the progress bar bracket the whole loop; EndProgress runs
                    // after it even if no main produced a feature.
                    unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_creating_water_main_table"));
                    unEdObvebexMain.unEdService.StartProgress();
                    List<string> listOfLineSystemFeatureTableNames = sellaTiaObvebexFindSelect.GetListOfLineSystemFeatureTableNames("voda");
                    IGraphicObject graphicobj = null;
                    IGraphicObjectStyle graphicstyle = null;
                    IFeature feature = null;
                    List<unEdPoint> list = new List<unEdPoint>();
                    DataRow[] rows = null;
                    int mainCount = _mObjectID.Length;
                    int progress = 0;
                    int segmentCount = 0;
                    for (int i = 0; i < mainCount; i++)
                    {
                        // Progress is the share of mains already handled, so with 4 mains it
                        // reports 0, 25, 50 and 75.
                        progress = 100 * i / mainCount;
                        unEdObvebexMain.unEdService.ProgressValue(progress);
                        rows = sTableRad.DataTable.Select($"OBJECTID={_mObjectID[i]}");
                        if (rows.Length != 0 && rows[0]["nazev"].GetType() != typeof(DBNull))
                        {
                            List<IFeature> lineFeaturesByQueryInTheRightOrder = sellaTiaObvebexFindSelect.GetLineFeaturesByQueryInTheRightOrder(listOfLineSystemFeatureTableNames, $"ENABLED=True and c_rad='{rows[0]["nazev"].ToString().Replace("'", "''")}'");
                            if (lineFeaturesByQueryInTheRightOrder != null && lineFeaturesByQueryInTheRightOrder.Count > 0)
                            {
                                // The segment order from the helper is reversed before the
                                // vertexes are chained.
                                lineFeaturesByQueryInTheRightOrder.Reverse();
                                // One vertex list is reused for each main and emptied here, since
                                // GetNewGraphicObject receives it for every feature.
                                list.Clear();
                                segmentCount = lineFeaturesByQueryInTheRightOrder.Count;
                                for (int j = 0; j < segmentCount; j++)
                                {
                                    list.AddRange(lineFeaturesByQueryInTheRightOrder[j].GraphicObject.Vertexes);
                                    if (j != segmentCount - 1)
                                    {
                                        // The last vertex of every segment but the final one is
                                        // dropped, so segments with 3, 2 and 4 vertexes give a
                                        // polyline of 2 + 1 + 4 = 7 points.
                                        list.RemoveAt(list.Count - 1);
                                    }
                                }
                                graphicobj = objectFactory.GetNewGraphicObject(enumGraphicObjectType.UsekObjekt, list);
                                graphicstyle = objectFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.UsekObjekt);
                                feature = objectFactory.GetNewFeature(graphicobj);
                                feature.Style = graphicstyle;
                                // FeatureAdd takes the feature by reference; when it is still
                                // non-null afterwards, the last feature in the table is taken as
                                // the one just added and gets the main's name in UNEDID.
                                featureTable.FeatureAdd(ref feature);
                                if (feature != null)
                                {
                                    feature = featureTable.Features[featureTable.Features.Count - 1];
                                    feature.DataRow["UNEDID"] = rows[0]["nazev"];
                                }
                            }
                            else
                            {
                                // A named main without enabled segments raises a message per main
                                // and the loop continues.
                                MessageBox.Show(string.Format(unEdObvebexMain.UpdateLanguageOfTextItem("prompt_no_water_main_in_line_tables"), rows[0]["nazev"].ToString()), unEdObvebexMain.UpdateLanguageOfTextItem("status_error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                            }
                        }
                    }
                    // An empty table is not added to the map.
                    if (featureTable.RowCount > 0)
                    {
                        unEdObvebexMain.unEdService.AddTable(featureTable);
                    }
                    unEdObvebexMain.unEdService.EndProgress();
                    unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_water_main_table_created"));
                }
            }
        }

        /// <summary>
        /// Shows the DXF export settings dialog and, on OK, runs the export with its file format,
        /// splitting options and terrain break flag under a status message and progress bar.
        /// </summary>
        private void toolDXF_Click(object sender, EventArgs e)
        {
            sellaTiaObvebexLongProfDXF unEdObvebexLongProfDXF = new sellaTiaObvebexLongProfDXF();
            if (unEdObvebexLongProfDXF.ShowDialog(this) == DialogResult.OK)
            {
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_file") + "*.DXF");
                unEdObvebexMain.unEdService.StartProgress();
                RunFunctionOfDXFExport(unEdObvebexLongProfDXF.DXFFormatFileName, unEdObvebexLongProfDXF.CutLongSectionIntoParts, unEdObvebexLongProfDXF.MaxLengthOfLongSectionPart, unEdObvebexLongProfDXF.GetTerrainBreaks);
                unEdObvebexMain.unEdService.EndProgress();
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_export_completed"));
            }
            // The settings dialog is closed and disposed whether it returned OK or not.
            unEdObvebexLongProfDXF.Close();
            unEdObvebexLongProfDXF.Dispose();
            unEdObvebexLongProfDXF = null;
        }

        /// <summary>
        /// Toggles query mode: leaving it refills the full list, entering it clears both boxes so
        /// the name box can take a search pattern.
        /// </summary>
        private void toolQuery_Click(object sender, EventArgs e)
        {
            if (_mIsQuery)
            {
                _mIsQuery = false;
                ListAllFeatures();
            }
            else
            {
                _mIsQuery = true;
                txtName.Text = string.Empty;
                txtDescription.Text = string.Empty;
            }
            SetQueryState(_mIsQuery);
        }

        /// <summary>
        /// Filters the list by the name box as a LIKE pattern, then leaves query mode.
        /// </summary>
        private void toolRunQuery_Click(object sender, EventArgs e)
        {
            _mQuery = string.Empty;
            if (txtName.Text.Length > 0)
            {
                // Only the name term exists here, so this joining step only matters if more terms
                // are added before it.
                if (_mQuery.Length > 0)
                {
                    _mQuery += " and ";
                }
                // The typed text is used as the LIKE pattern with quotes doubled, so wildcards the
                // user types reach the DataTable filter unchanged.
                _mQuery += $"nazev like '{txtName.Text.Replace("'", "''")}'";
            }
            txtName.Text = string.Empty;
            // The list is built while _mQuery still holds the pattern; SetQueryState(false) then
            // clears it, so the next refill shows all enabled mains again.
            ListAllFeatures();
            SetQueryState(false);
        }

        /// <summary>
        /// Rebuilds the list and _mObjectID from the enabled rows of "c_rad", sorted by name
        /// ascending, with the current _mQuery added.
        /// </summary>
        private void ListAllFeatures()
        {
            lstList.Items.Clear();
            string filter = "ENABLED=True";
            if (_mQuery.Length > 0)
            {
                filter = filter + " and " + _mQuery;
            }
            // The table is fetched again from the service instead of through sTableRad.
            DataRow[] rows = unEdObvebexMain.unEdService.get_Table("c_rad").DataTable.Select(filter, "nazev asc");
            if (rows.Length != 0)
            {
                int rowCount = rows.Length;
                _mObjectID = new string[rowCount];
                for (int i = 0; i < rowCount; i++)
                {
                    _mObjectID[i] = rows[i]["OBJECTID"].ToString();
                    lstList.Items.Add(GetWaterMainString(rows[i]));
                }
                // Selecting the first item raises SelectedIndexChanged, which loads its name and
                // description into the boxes.
                lstList.SelectedIndex = 0;
            }
            else
            {
                // With no matching rows the array becomes null, and the handlers that check for
                // null then do nothing.
                _mObjectID = null;
            }
        }

        /// <summary>
        /// Returns an empty edge feature table with a default section style, a localised caption
        /// for the UNEDID column and a localised table name, not bound to any data source.
        /// </summary>
        private IFeatureTable CreateWaterMainTable(IObjectFactory objFactory)
        {
            IFeatureTable newFeatureTable = objFactory.GetNewFeatureTable(enumFeatureType.Edge, true);
            IGraphicObjectStyle newGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.UsekObjekt);
            newFeatureTable.DefaultStyle = newGraphicObjectStyle;
            newFeatureTable.DataTable.Columns["UNEDID"].Caption = unEdObvebexMain.UpdateLanguageOfTextItem("name");
            newFeatureTable.Name = unEdObvebexMain.UpdateLanguageOfTextItem("water_pipelines");
            newFeatureTable.DataSourceName = string.Empty;
            newFeatureTable.DataSourceType = enumDataSourceType.dstNone;
            return newFeatureTable;
        }

        /// <summary>
        /// Builds a list label: the name if present, else "ID: " and the OBJECTID, followed by the
        /// description in brackets. Example: name DBNull, OBJECTID 17, description "old" gives "ID:
        /// 17 (old)"; name "R1" with no description gives "R1".
        /// </summary>
        private string GetWaterMainString(DataRow r)
        {
            string result = string.Empty;
            if (r != null)
            {
                result = $"ID: {r["OBJECTID"].ToString()}";
                if (r["nazev"].GetType() != typeof(DBNull))
                {
                    result = r["nazev"].ToString();
                }
                if (r["popis"].GetType() != typeof(DBNull))
                {
                    result += $" ({r["popis"].ToString()})";
                }
            }
            return result;
        }

        /// <summary>
        /// Changes the c_rad value from the old to the new name on every matching segment of the
        /// water line tables, through SetPipeWaterMainName.
        /// </summary>
        private void RenameWaterMainAttributeInLineTables(string strExistingName, string strNewName)
        {
            // No ENABLED condition is used, so disabled segments are renamed too.
            List<IFeature> lineFeaturesByQueryInTheRightOrder = sellaTiaObvebexFindSelect.GetLineFeaturesByQueryInTheRightOrder(sellaTiaObvebexFindSelect.GetListOfLineSystemFeatureTableNames("voda"), $"c_rad='{strExistingName.Replace("'", "''")}'");
            if (lineFeaturesByQueryInTheRightOrder != null && lineFeaturesByQueryInTheRightOrder.Count > 0)
            {
                int count = lineFeaturesByQueryInTheRightOrder.Count;
                for (int i = 0; i < count; i++)
                {
                    sellaTiaObvebexAttributes.SetPipeWaterMainName(lineFeaturesByQueryInTheRightOrder[i], strNewName);
                }
            }
        }

        /// <summary>
        /// Sets c_rad to an empty string on every segment carrying the given name, which detaches
        /// them from the deleted main.
        /// </summary>
        private void ClearWaterMainAttributeInLineTables(string strName)
        {
            List<IFeature> lineFeaturesByQueryInTheRightOrder = sellaTiaObvebexFindSelect.GetLineFeaturesByQueryInTheRightOrder(sellaTiaObvebexFindSelect.GetListOfLineSystemFeatureTableNames("voda"), $"c_rad='{strName.Replace("'", "''")}'");
            if (lineFeaturesByQueryInTheRightOrder != null && lineFeaturesByQueryInTheRightOrder.Count > 0)
            {
                int count = lineFeaturesByQueryInTheRightOrder.Count;
                for (int i = 0; i < count; i++)
                {
                    sellaTiaObvebexAttributes.SetPipeWaterMainName(lineFeaturesByQueryInTheRightOrder[i], "");
                }
            }
        }

        /// <summary>
        /// Switches the form between edit and query mode and always drops any stored query.
        /// </summary>
        private void SetQueryState(bool boolQuery)
        {
            _mQuery = string.Empty;
            _mIsQuery = boolQuery;
            toolQuery.Checked = _mIsQuery;
            toolRunQuery.Visible = _mIsQuery;
            txtDescription.Enabled = !_mIsQuery;
            // In query mode the Save and Close panel is hidden and the description box is
            // disabled, leaving only the name box as input.
            tlpDialogue.Visible = !_mIsQuery;
        }

        /// <summary>
        /// Exports DXF long profiles to a chosen folder, for every main or only the selected one,
        /// splitting long sections into parts when asked.
        /// </summary>
        private void RunFunctionOfDXFExport(string DXFFormatFileName, bool CutLongSectionIntoParts, int MaxLengthOfLongSectionPart, bool GetTerrainBreaks)
        {
            if (lstList.Items.Count > 0 && _mObjectID != null && _mObjectID.Length != 0)
            {
                // One profile object, created with the chosen DXF format, serves every main;
                // CreateLongSectionAndExportToDXF clears its nodes and links before each use.
                LongProfile.sellaTiaLongProfile unEdLP = new LongProfile.sellaTiaLongProfile(DXFFormatFileName);
                List<string> listOfLineSystemFeatureTableNames = sellaTiaObvebexFindSelect.GetListOfLineSystemFeatureTableNames("voda");
                DataRow[] rows = null;
                List<IFeature> list = null;
                string selectedDirectory = unEdObvebexMain.ShowFolderBrowserDialog(unEdObvebexMain.UpdateLanguageOfTextItem("save_long_profile_select_directory"), "");
                string filePath = string.Empty;
                double sectionLength = 0.0;
                // As in the WINPLAN export, any answer other than Yes exports all mains and Yes
                // exports only the selected one.
                if (MessageBox.Show(unEdObvebexMain.UpdateLanguageOfTextItem("prompt_run_function_for_selected_water_main"), unEdObvebexMain.UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                {
                    int mainCount = _mObjectID.Length;
                    int progress = 1;
                    for (int i = 0; i < mainCount; i++)
                    {
                        progress = 100 * i / mainCount;
                        unEdObvebexMain.unEdService.ProgressValue(progress);
                        rows = sTableRad.DataTable.Select($"OBJECTID={_mObjectID[i].ToString()}");
                        if (rows.Length != 0 && rows[0]["nazev"].GetType() != typeof(DBNull))
                        {
                            list = sellaTiaObvebexFindSelect.GetLineFeaturesByQueryInTheRightOrder(listOfLineSystemFeatureTableNames, $"ENABLED=True and c_rad='{rows[0]["nazev"].ToString().Replace("'", "''")}'");
                            if (list != null && list.Count > 0)
                            {
                                sectionLength = GetLengthOfLongSection(list);
                                // Splitting needs the option set, a part limit above 50 and a
                                // section longer than that limit. Example: limit 200 with a 500
                                // long section is split; a limit of 40 or 600 writes one file.
                                if (CutLongSectionIntoParts && MaxLengthOfLongSectionPart > 50 && MaxLengthOfLongSectionPart < sectionLength)
                                {
                                    filePath = CutAndCreateLonSectionAndExportToDXF(ref unEdLP, list, selectedDirectory, rows[0]["nazev"].ToString(), MaxLengthOfLongSectionPart, GetTerrainBreaks);
                                }
                                else
                                {
                                    filePath = CreateLongSectionAndExportToDXF(ref unEdLP, list, selectedDirectory, rows[0]["nazev"].ToString(), GetTerrainBreaks);
                                }
                            }
                        }
                    }
                    // After the bulk export the message shows the folder rather than single file
                    // paths.
                    MessageBox.Show($"{toolDXF.Text}:\n{selectedDirectory}", toolDXF.ToolTipText, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
                else if (lstList.SelectedIndex > -1)
                {
                    rows = sTableRad.DataTable.Select($"OBJECTID={_mObjectID[lstList.SelectedIndex].ToString()}");
                    if (rows.Length != 0 && rows[0]["nazev"].GetType() != typeof(DBNull))
                    {
                        list = sellaTiaObvebexFindSelect.GetLineFeaturesByQueryInTheRightOrder(listOfLineSystemFeatureTableNames, $"ENABLED=True and c_rad='{rows[0]["nazev"].ToString().Replace("'", "''")}'");
                        if (list != null && list.Count > 0)
                        {
                            sectionLength = GetLengthOfLongSection(list);
                            if (CutLongSectionIntoParts && MaxLengthOfLongSectionPart > 50 && MaxLengthOfLongSectionPart < sectionLength)
                            {
                                filePath = CutAndCreateLonSectionAndExportToDXF(ref unEdLP, list, selectedDirectory, rows[0]["nazev"].ToString(), MaxLengthOfLongSectionPart, GetTerrainBreaks);
                            }
                            else
                            {
                                filePath = CreateLongSectionAndExportToDXF(ref unEdLP, list, selectedDirectory, rows[0]["nazev"].ToString(), GetTerrainBreaks);
                            }
                            // When the section was split, filePath holds the path of the last part
                            // written.
                            if (filePath.Length > 0)
                            {
                                MessageBox.Show($"{toolDXF.Text}:\n{filePath}", toolDXF.ToolTipText, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                            }
                        }
                        else
                        {
                            MessageBox.Show(string.Format(unEdObvebexMain.UpdateLanguageOfTextItem("prompt_no_water_main_in_table"), rows[0]["nazev"].ToString(), listOfLineSystemFeatureTableNames[0]), unEdObvebexMain.UpdateLanguageOfTextItem("prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        }
                    }
                }
                // The reference is released only after both branches have finished with the shared
                // profile object.
                unEdLP = null;
            }
        }

        /// <summary>
        /// Splits the ordered segments into consecutive parts of at most
        /// MaxLengthOfLongSectionPart, measured with LengthOfPolyline, and writes each part as its
        /// own DXF named with the section name and a part number starting at 1.
        /// </summary>
        private string CutAndCreateLonSectionAndExportToDXF(ref LongProfile.sellaTiaLongProfile unEdLP, List<IFeature> ListOfUsek, string SelectedDirectory, string LongSectionName, int MaxLengthOfLongSectionPart, bool GetTerrainBreaks)
        {
            string result = string.Empty;
            int segmentCount = ListOfUsek.Count;
            int partNumber = 1;
            double partLength = 0.0;
            double segmentLength = 0.0;
            // Stationing is the running start distance of the current part, passed on so each
            // part's profile continues from where the previous one ended.
            float Stationing = 0f;
            List<IFeature> list = new List<IFeature>();
            for (int i = 0; i < segmentCount; i++)
            {
                segmentLength = unEdObvebexMain.LengthOfPolyline(ListOfUsek[i].GraphicObject.Vertexes);
                // When the next segment would overflow the current part, the part is written and
                // that segment starts the next one. With segments 40, 30, 50 and a limit of 60 the
                // parts are [40], [30], [50], starting at stations 0, 40 and 70. A first segment
                // longer than the limit starts part 1 on its own.
                if (list.Count > 0 && (partLength + segmentLength > MaxLengthOfLongSectionPart))
                {
                    result = CreateLongSectionAndExportToDXF(ref unEdLP, list, SelectedDirectory, $"{LongSectionName}_{partNumber}", GetTerrainBreaks, Stationing);
                    list.Clear();
                    list.Add(ListOfUsek[i]);
                    // The offset grows by the length of the part just written, before partLength
                    // is reset to the segment that opens the next part.
                    Stationing += (float)partLength;
                    partLength = segmentLength;
                    partNumber++;
                }
                else
                {
                    list.Add(ListOfUsek[i]);
                    partLength += segmentLength;
                }
            }
            // The segments still collected when the loop ends form the last part, which is written
            // here.
            if (list.Count > 0)
            {
                result = CreateLongSectionAndExportToDXF(ref unEdLP, list, SelectedDirectory, $"{LongSectionName}_{partNumber}", GetTerrainBreaks, Stationing);
            }
            // The returned path is that of the last part written, or empty when there were no
            // segments.
            return result;
        }

        /// <summary>
        /// Fills the shared profile object from the segments, optionally adds terrain breaks, draws
        /// it, captions it and writes it to SelectedDirectory with LongSectionName plus ".dxf".
        /// </summary>
        private string CreateLongSectionAndExportToDXF(ref LongProfile.sellaTiaLongProfile unEdLP, List<IFeature> ListOfUsek, string SelectedDirectory, string LongSectionName, bool GetTerrainBreaks, float Stationing = 0f)
        {
            // Clearing first keeps nodes and links of the previous main or part out of this
            // profile.
            unEdLP.ClearNodesAndLinksData();
            // Stationing shifts the profile's distances, so a part that starts 40 along the main
            // is stationed from 40 instead of 0.
            sellaTiaObvebexLongitudinalSection.LongSectDataTransferProcedure(ref unEdLP, ListOfUsek, is_it_update: false, Stationing);
            if (GetTerrainBreaks)
            {
                sellaTiaObvebexLongitudinalSection.FindAndInsertTerrainBreakes(ref unEdLP, ListOfUsek);
            }
            // The canvas is drawn into the form's client rectangle before the caption is set and
            // the DXF is written.
            unEdLP.RedrawCanvas(ClientRectangle);
            // LongProfTitle is a format string that receives the section name, part suffix
            // included.
            unEdLP.SetLongitudinalSectionCaption(string.Format(unEdObvebexMain.LongProfTitle, LongSectionName));
            string filePath = System.IO.Path.Combine(SelectedDirectory, LongSectionName) + ".dxf";
            if (filePath.Length > 0)
            {
                if (System.IO.File.Exists(filePath))
                {
                    // Any existing file with the same name is deleted before the new one is
                    // written.
                    System.IO.File.Delete(filePath);
                }
                unEdLP.DXFToFile(filePath);
                return filePath;
            }
            return string.Empty;
        }

        /// <summary>
        /// Sums LengthOfPolyline over the vertexes of every segment; an empty list gives 0, which
        /// never exceeds a part limit, so no split follows.
        /// </summary>
        private double GetLengthOfLongSection(List<IFeature> ListOfUsek)
        {
            double length = 0.0;
            int count = ListOfUsek.Count;
            for (int i = 0; i < count; i++)
            {
                length += unEdObvebexMain.LengthOfPolyline(ListOfUsek[i].GraphicObject.Vertexes);
            }
            return length;
        }

        /// <summary>
        /// Releases the designer component container before the base form is disposed.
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
        /// Designer layout: the list box is owner-drawn with fixed 20 px rows, which is why
        /// lstList_DrawItem has to paint every item, and all event handlers of the form are wired
        /// here.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(unEdObvebexWatermain));
            tlpDialogue = new TableLayoutPanel();
            btnSave = new Button();
            btnCancel = new Button();
            scMain = new SplitContainer();
            txtName = new TextBox();
            lblName = new Label();
            txtDescription = new TextBox();
            lblDescription = new Label();
            lstList = new ListBox();
            ToolStrip1 = new ToolStrip();
            toolNew = new ToolStripButton();
            toolDelete = new ToolStripButton();
            ToolStripSeparator1 = new ToolStripSeparator();
            toolSelect = new ToolStripButton();
            toolLongProf = new ToolStripButton();
            toolWinplan = new ToolStripButton();
            toolTable = new ToolStripButton();
            toolMap = new ToolStripButton();
            toolDXF = new ToolStripButton();
            ToolStripSeparator3 = new ToolStripSeparator();
            toolQuery = new ToolStripButton();
            toolRunQuery = new ToolStripButton();
            tlpDialogue.SuspendLayout();
            ((ISupportInitialize)scMain).BeginInit();
            scMain.Panel1.SuspendLayout();
            scMain.Panel2.SuspendLayout();
            scMain.SuspendLayout();
            ToolStrip1.SuspendLayout();
            SuspendLayout();
            // 
            // tlpDialogue
            // 
            tlpDialogue.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            tlpDialogue.ColumnCount = 2;
            tlpDialogue.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50f));
            tlpDialogue.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50f));
            tlpDialogue.Controls.Add(btnSave, 0, 0);
            tlpDialogue.Controls.Add(btnCancel, 1, 0);
            tlpDialogue.Location = new Point(319, 417);
            tlpDialogue.Name = "tlpDialogue";
            tlpDialogue.RowCount = 1;
            tlpDialogue.RowStyles.Add(new RowStyle(SizeType.Percent, 50f));
            tlpDialogue.Size = new Size(146, 29);
            tlpDialogue.TabIndex = 7;
            // 
            // btnSave
            // 
            btnSave.Anchor = AnchorStyles.None;
            btnSave.FlatStyle = FlatStyle.Flat;
            btnSave.Location = new Point(3, 3);
            btnSave.Name = "btnSave";
            btnSave.Size = new Size(67, 23);
            btnSave.TabIndex = 0;
            btnSave.Text = "Uložit";
            btnSave.Click += btnSave_Click;
            // 
            // btnCancel
            // 
            btnCancel.Anchor = AnchorStyles.None;
            btnCancel.DialogResult = DialogResult.Cancel;
            btnCancel.FlatStyle = FlatStyle.Flat;
            btnCancel.Location = new Point(76, 3);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new Size(67, 23);
            btnCancel.TabIndex = 1;
            btnCancel.Text = "Zavřít";
            btnCancel.Click += btnCancel_Click;
            // 
            // scMain
            // 
            scMain.FixedPanel = FixedPanel.Panel1;
            scMain.Location = new Point(12, 28);
            scMain.Name = "scMain";
            scMain.Orientation = Orientation.Horizontal;
            scMain.Panel1.Controls.Add(txtName);
            scMain.Panel1.Controls.Add(lblName);
            scMain.Panel1.Controls.Add(txtDescription);
            scMain.Panel1.Controls.Add(lblDescription);
            scMain.Panel2.Controls.Add(lstList);
            scMain.Size = new Size(451, 378);
            scMain.SplitterDistance = 56;
            scMain.TabIndex = 11;
            // 
            // txtName
            // 
            txtName.Location = new Point(59, 3);
            txtName.Name = "txtName";
            txtName.Size = new Size(389, 20);
            txtName.TabIndex = 1;
            // 
            // lblName
            // 
            lblName.AutoSize = true;
            lblName.Location = new Point(1, 6);
            lblName.Name = "lblName";
            lblName.Size = new Size(41, 13);
            lblName.TabIndex = 0;
            lblName.Text = "Název:";
            // 
            // txtDescription
            // 
            txtDescription.Location = new Point(59, 29);
            txtDescription.Name = "txtDescription";
            txtDescription.Size = new Size(389, 20);
            txtDescription.TabIndex = 3;
            // 
            // lblDescription
            // 
            lblDescription.AutoSize = true;
            lblDescription.Location = new Point(1, 32);
            lblDescription.Name = "lblDescription";
            lblDescription.Size = new Size(36, 13);
            lblDescription.TabIndex = 2;
            lblDescription.Text = "Popis:";
            // 
            // lstList
            // 
            lstList.BorderStyle = BorderStyle.FixedSingle;
            lstList.Dock = DockStyle.Fill;
            lstList.DrawMode = DrawMode.OwnerDrawFixed;
            lstList.FormattingEnabled = true;
            lstList.ItemHeight = 20;
            lstList.Location = new Point(0, 0);
            lstList.Name = "lstList";
            lstList.Size = new Size(451, 318);
            lstList.TabIndex = 4;
            lstList.DrawItem += lstList_DrawItem;
            lstList.SelectedIndexChanged += lstList_SelectedIndexChanged;
            // 
            // ToolStrip1
            // 
            ToolStrip1.Items.AddRange(new ToolStripItem[] { toolNew, toolDelete, ToolStripSeparator1, toolSelect, toolLongProf, toolWinplan, toolTable, toolMap, toolDXF, ToolStripSeparator3, toolQuery, toolRunQuery });
            ToolStrip1.LayoutStyle = ToolStripLayoutStyle.HorizontalStackWithOverflow;
            ToolStrip1.Location = new Point(0, 0);
            ToolStrip1.Name = "ToolStrip1";
            ToolStrip1.Size = new Size(477, 25);
            ToolStrip1.TabIndex = 10;
            ToolStrip1.Text = "ToolStrip1";
            // 
            // toolNew
            // 
            toolNew.DisplayStyle = ToolStripItemDisplayStyle.Image;
            toolNew.Image = (Image)resources.GetObject("toolNew.Image");
            toolNew.ImageTransparentColor = Color.Magenta;
            toolNew.Name = "toolNew";
            toolNew.Size = new Size(23, 22);
            toolNew.Text = "Nová stoka";
            toolNew.Click += toolNew_Click;
            // 
            // toolDelete
            // 
            toolDelete.DisplayStyle = ToolStripItemDisplayStyle.Image;
            toolDelete.Image = (Image)resources.GetObject("toolDelete.Image");
            toolDelete.ImageTransparentColor = Color.Magenta;
            toolDelete.Name = "toolDelete";
            toolDelete.Size = new Size(23, 22);
            toolDelete.Text = "Smazat stoku";
            toolDelete.Click += toolDelete_Click;
            // 
            // ToolStripSeparator1
            // 
            ToolStripSeparator1.Name = "ToolStripSeparator1";
            ToolStripSeparator1.Size = new Size(6, 25);
            // 
            // toolSelect
            // 
            toolSelect.DisplayStyle = ToolStripItemDisplayStyle.Image;
            toolSelect.Image = (Image)resources.GetObject("toolSelect.Image");
            toolSelect.ImageTransparentColor = Color.Magenta;
            toolSelect.Name = "toolSelect";
            toolSelect.Size = new Size(23, 22);
            toolSelect.Text = "Vybrat/označit stoku";
            toolSelect.Click += toolSelect_Click;
            // 
            // toolLongProf
            // 
            toolLongProf.DisplayStyle = ToolStripItemDisplayStyle.Image;
            toolLongProf.Image = (Image)resources.GetObject("toolLongProf.Image");
            toolLongProf.ImageTransparentColor = Color.Magenta;
            toolLongProf.Name = "toolLongProf";
            toolLongProf.Size = new Size(23, 22);
            toolLongProf.Text = "Zobrazit podélný profil";
            toolLongProf.Click += toolLongProf_Click;
            // 
            // toolWinplan
            // 
            toolWinplan.DisplayStyle = ToolStripItemDisplayStyle.Image;
            toolWinplan.Image = (Image)resources.GetObject("toolWinplan.Image");
            toolWinplan.ImageTransparentColor = Color.Magenta;
            toolWinplan.Name = "toolWinplan";
            toolWinplan.Size = new Size(23, 22);
            toolWinplan.Text = "Do PPKan (WINPLAN)";
            toolWinplan.Click += toolWinplan_Click;
            // 
            // toolTable
            // 
            toolTable.DisplayStyle = ToolStripItemDisplayStyle.Image;
            toolTable.Image = (Image)resources.GetObject("toolTable.Image");
            toolTable.ImageTransparentColor = Color.Magenta;
            toolTable.Name = "toolTable";
            toolTable.Size = new Size(23, 22);
            toolTable.Text = "Zobrazit tabulku charakteristik";
            toolTable.Click += toolTable_Click;
            // 
            // toolMap
            // 
            toolMap.DisplayStyle = ToolStripItemDisplayStyle.Image;
            toolMap.Image = (Image)resources.GetObject("toolMap.Image");
            toolMap.ImageTransparentColor = Color.Magenta;
            toolMap.Name = "toolMap";
            toolMap.Size = new Size(23, 22);
            toolMap.Text = "Převést stoky do samostatné tabulky";
            toolMap.Click += toolMap_Click;
            // 
            // toolDXF
            // 
            toolDXF.DisplayStyle = ToolStripItemDisplayStyle.Image;
            toolDXF.Image = (Image)resources.GetObject("toolDXF.Image");
            toolDXF.ImageTransparentColor = Color.Magenta;
            toolDXF.Name = "toolDXF";
            toolDXF.Size = new Size(23, 22);
            toolDXF.Text = "Do DXF";
            toolDXF.Click += toolDXF_Click;
            // 
            // ToolStripSeparator3
            // 
            ToolStripSeparator3.Name = "ToolStripSeparator3";
            ToolStripSeparator3.Size = new Size(6, 25);
            // 
            // toolQuery
            // 
            toolQuery.Image = (Image)resources.GetObject("toolQuery.Image");
            toolQuery.ImageAlign = ContentAlignment.MiddleLeft;
            toolQuery.ImageTransparentColor = Color.Magenta;
            toolQuery.Name = "toolQuery";
            toolQuery.Size = new Size(49, 22);
            toolQuery.Text = "QBE";
            toolQuery.TextAlign = ContentAlignment.MiddleRight;
            toolQuery.ToolTipText = "Nastavit dialog pro dotaz";
            toolQuery.Click += toolQuery_Click;
            // 
            // toolRunQuery
            // 
            toolRunQuery.DisplayStyle = ToolStripItemDisplayStyle.Text;
            toolRunQuery.Image = (Image)resources.GetObject("toolRunQuery.Image");
            toolRunQuery.ImageTransparentColor = Color.Magenta;
            toolRunQuery.Name = "toolRunQuery";
            toolRunQuery.Size = new Size(82, 22);
            toolRunQuery.Text = "Provést dotaz";
            toolRunQuery.Click += toolRunQuery_Click;
            // 
            // unEdObvebexWatermain
            // 
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(477, 458);
            Controls.Add(scMain);
            Controls.Add(ToolStrip1);
            Controls.Add(tlpDialogue);
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "unEdObvebexWatermain";
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Editor řadů";
            Load += unEdObvebexWatermain_Load;
            Resize += unEdObvebexWatermain_Resize;
            tlpDialogue.ResumeLayout(false);
            scMain.Panel1.ResumeLayout(false);
            scMain.Panel1.PerformLayout();
            scMain.Panel2.ResumeLayout(false);
            ((ISupportInitialize)scMain).EndInit();
            scMain.ResumeLayout(false);
            ToolStrip1.ResumeLayout(false);
            ToolStrip1.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
