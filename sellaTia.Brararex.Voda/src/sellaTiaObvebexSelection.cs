/*
 * Runs selections over the point and line feature tables of the "voda" system held by a shared
 * editing service, and moves selections between that service and XML files. On Shown the form
 * splits the table names into a point list and a line list and fills combo boxes whose indexes
 * point back into those lists; the SelectedIndexChanged handlers then bind each subtype combo to
 * the subtype table of the chosen feature table. cmbApply_Click picks one action from the visible
 * tab and the checked radio button, and each selection or load action reports through the
 * service's status text and progress bar and redraws when it ends. The selection and load code
 * here only sets Selected to true, so every result adds to whatever is already selected. Saving
 * writes a root element with one child per table that holds item elements with unedid attributes,
 * and loading reads that same shape back to select features, to write the file's base name into a
 * column, or both.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;

using System.IO;
using System.Xml;

using sellaTia.TypeLib;
using sellaTia.Common;

namespace sellaTia.Brararex.Voda
{
    /// <summary>
    /// Dialog that selects network features by topology and loads or saves selections as XML files
    /// whose child elements are named after tables and hold item elements carrying object ids.
    /// </summary>
    public class sellaTiaObvebexSelection : System.Windows.Forms.Form
    {
        #region "Controls"

            /// <summary>
            /// Disposed in Dispose when it is not null; InitializeComponent here creates no
            /// component that is added to it.
            /// </summary>
            private System.ComponentModel.IContainer components;

            /// <summary>
            /// Holds the Apply and Cancel buttons in two equal columns and is anchored bottom
            /// right, so both buttons keep their place at the lower right corner of the fixed
            /// dialog.
            /// </summary>
            internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
            /// <summary>
            /// Apply runs the action for the current tab and the checked option, then leaves the
            /// dialog open, so several selections can be built up in turn before closing.
            /// </summary>
            internal System.Windows.Forms.Button cmbApply;
            /// <summary>
            /// Also carries DialogResult.Cancel from the designer, so clicking it ends a modal
            /// showing even before its Click handler runs.
            /// </summary>
            internal System.Windows.Forms.Button cmbCancel;

            /// <summary>
            /// Its SelectedTab decides in cmbApply_Click which of the three actions runs: a
            /// selection, a load from files, or a save to a file.
            /// </summary>
            internal System.Windows.Forms.TabControl tcTab;
            internal System.Windows.Forms.TabPage tpDoSelection;
            /// <summary>
            /// Holds the descriptions of every point table followed by those of every line table;
            /// its SelectedIndex is split into the two name lists by the same arithmetic in two
            /// methods.
            /// </summary>
            internal System.Windows.Forms.ComboBox cbSelectNotConnectedFeatures;
            /// <summary>
            /// Every radio button on tpDoSelection shares that one parent, so checking one unchecks
            /// the others and cmbApply_Click finds at most one of them checked.
            /// </summary>
            internal System.Windows.Forms.RadioButton rbSelectNodeInflowsConectedToSelectedNodes;
            internal System.Windows.Forms.RadioButton rbSelectPointFeatureConectedToLineFeature;
            internal System.Windows.Forms.RadioButton rbSelectInputUpstreamRoofPointFeatures;
            /// <summary>
            /// Holds the three direction items added in Shown; only its SelectedIndex is read, by
            /// SelectPointFeaturesConectedToSelectedLineFeatures.
            /// </summary>
            internal System.Windows.Forms.ComboBox cbSelectPointFeaturesConectedToSelectedLineFeatures;
            internal System.Windows.Forms.RadioButton rbSelectPipeConectedToNodeValve;
            internal System.Windows.Forms.RadioButton rbSelectLineFeaturesConectedToSelectedPointFeatures;
            internal System.Windows.Forms.RadioButton rbSelectPointFeaturesConectedToSelectedLineFeatures;
            internal System.Windows.Forms.RadioButton rbSelectNotConnectedFeatures;
            internal System.Windows.Forms.RadioButton rbSelectOutputDownstreamPointFeatures;
            internal System.Windows.Forms.RadioButton rbSelectInputUpstreamPointFeatures;

            /// <summary>
            /// The load tab: the file list, the two check boxes and the field choice are all read
            /// by LoadSelection when Apply is clicked on this tab.
            /// </summary>
            internal System.Windows.Forms.TabPage tpLoadSelection;
            internal System.Windows.Forms.Button btnFileOut;
            internal System.Windows.Forms.Button btnFileIn;
            /// <summary>
            /// When unticked, LoadSelection passes an empty field name, so no column is added and
            /// no value is written, whatever the radio buttons below show.
            /// </summary>
            internal System.Windows.Forms.CheckBox chkSetName;
            /// <summary>
            /// Passed straight through as set_selected; ticking it marks every feature named in a
            /// loaded file as selected.
            /// </summary>
            internal System.Windows.Forms.CheckBox chkSetSelected;
            internal System.Windows.Forms.GroupBox gbSetName;
            /// <summary>
            /// Chooses the c_stoka column in LoadSelection and is also passed as set_as_water_main;
            /// btnFileIn_Click checks it for .LPF files even though the designer disables it.
            /// </summary>
            internal System.Windows.Forms.RadioButton rbSetNameLongProf;
            internal System.Windows.Forms.RadioButton rbSetNameNew;
            /// <summary>
            /// Checked by default in the designer, so with chkSetName ticked and nothing changed,
            /// the name goes into the poznamka column.
            /// </summary>
            internal System.Windows.Forms.RadioButton rbSetNamePoznamka;
            /// <summary>
            /// Its text is used as the column name only when rbSetNameNew is checked and the text
            /// is not empty.
            /// </summary>
            internal System.Windows.Forms.TextBox txtSetName;
            /// <summary>
            /// Owner-drawn, multi-select list of full file paths; LoadSelection reads its items in
            /// list order and lstFileIn_DrawItem paints each row.
            /// </summary>
            internal System.Windows.Forms.ListBox lstFileIn;

            internal System.Windows.Forms.TabPage tpSaveSelection;
            /// <summary>
            /// The four save radio buttons decide which table names SaveSelection passes to
            /// SaveSelection_XML; rbSaveSelectionPipe is checked by default.
            /// </summary>
            internal System.Windows.Forms.RadioButton rbSaveSelectionAll;
            internal System.Windows.Forms.RadioButton rbSaveSelectionNode;
            internal System.Windows.Forms.RadioButton rbSaveSelectionWaterMain;
            internal System.Windows.Forms.RadioButton rbSaveSelectionPipe;
            /// <summary>
            /// Its index maps straight into list_of_line_feature_names, because it holds only line
            /// descriptions in the same order.
            /// </summary>
            internal System.Windows.Forms.ComboBox cbSelectPointFeatureConectedToLineFeature_LineFeature;
            private System.Windows.Forms.Label lblSelectPointFeatureConectedToLineFeature;
            /// <summary>
            /// Its index maps straight into list_of_point_feature_names, because it holds only
            /// point descriptions in the same order.
            /// </summary>
            internal System.Windows.Forms.ComboBox cbSelectPointFeatureConectedToLineFeature_PointFeature;
            /// <summary>
            /// Supplies the strict upper length limit for pipes in SelectPipeConectedToNodeValve;
            /// its decimal Value is converted to double once per run.
            /// </summary>
            private System.Windows.Forms.NumericUpDown nudSelectPipeConectedToNodeValve;
            /// <summary>
            /// Bound to the subtype table of the chosen line table; its SelectedValue becomes the
            /// SUB_TYPE filter for the lines.
            /// </summary>
            internal System.Windows.Forms.ComboBox cbSelectPointFeatureConectedToLineFeature_LineSubtype;
            /// <summary>
            /// Bound to the subtype table of the chosen point table; its SelectedValue is compared
            /// with each end point's SubType.
            /// </summary>
            internal System.Windows.Forms.ComboBox cbSelectPointFeatureConectedToLineFeature_PointSubtype;
            private System.Windows.Forms.Label label1;
            private System.Windows.Forms.GroupBox groupBox1;
            /// <summary>
            /// A check box; when ticked, SelectPipeConectedToNodeValve gathers the pipes of both
            /// sides of a valve into one list and requires more than one before testing lengths.
            /// </summary>
            private System.Windows.Forms.CheckBox cbSelectPipeConectedToNodeValve;
            /// <summary>
            /// Holds the same three direction items as the point-direction combo;
            /// SelectLineFeaturesConectedToSelectedPointFeatures reads its SelectedIndex.
            /// </summary>
            internal System.Windows.Forms.ComboBox cbSelectLineFeaturesConectedToSelectedPointFeatures;
            /// <summary>
            /// When ticked, SelectNotConnectedFeatures keeps only unconnected features whose
            /// SubType equals the value chosen in cbSelectNotConnectedFeatures_SubType.
            /// </summary>
            private System.Windows.Forms.CheckBox chkbSelectNotConnectedFeatures;
            /// <summary>
            /// Bound to the subtype table of whichever point or line table is chosen in
            /// cbSelectNotConnectedFeatures.
            /// </summary>
            internal System.Windows.Forms.ComboBox cbSelectNotConnectedFeatures_SubType;
            /// <summary>
            /// Runs SelectNodesConectedToSelectedNodeInflows; it sits on tpDoSelection with the
            /// other selection options, so it shares their single-choice behaviour.
            /// </summary>
            internal System.Windows.Forms.RadioButton rbSelectNodesConectedToSelectedNodeInflows;
        #endregion

        /// <summary>
        /// Table names kept in the same order as the descriptions added to the combo boxes in
        /// Shown, so a combo SelectedIndex is also an index into these lists. Reordering or
        /// filtering either side alone breaks every lookup by SelectedIndex.
        /// </summary>
        private List<string> list_of_point_feature_names = new List<string>();
        /// <summary>
        /// Receives only tables whose FeatureType is Edge; every line combo and the second half of
        /// cbSelectNotConnectedFeatures are indexed against it.
        /// </summary>
        private List<string> list_of_line_feature_names = new List<string>();

        /// <summary>
        /// Only builds the controls; the name lists stay empty until Shown fills them, so any
        /// selection run before Shown finds no tables to search.
        /// </summary>
        public sellaTiaObvebexSelection()
        {
            // Also wires the Load, Shown, SelectedIndexChanged, Click and DrawItem handlers, so
            // none of them run for a form built without this call.
            this.InitializeComponent();
        }

        private void sellaTiaObvebexSelection_Load(object sender, EventArgs e)
        {
            // Runs on Load so the control texts are translated before the dialog is first painted.
            unEdObvebexMain.UpdateLanguageOfForm(this);
        }

        /// <summary>
        /// Filled on every Shown rather than once, so the lists follow the current set of tables.
        /// Lists and combos are cleared first so that showing the dialog again does not duplicate
        /// items.
        /// </summary>
        private void sellaTiaObvebexSelection_Shown(object sender, EventArgs e)
        {
            this.list_of_point_feature_names.Clear();
            this.list_of_line_feature_names.Clear();

            // The combos holding plain items are cleared here in step with the name lists they
            // mirror, so their indexes start again from 0.
            this.cbSelectNotConnectedFeatures.Items.Clear();
            this.cbSelectNotConnectedFeatures_SubType.Items.Clear();

            this.cbSelectPointFeaturesConectedToSelectedLineFeatures.Items.Clear();

            this.cbSelectLineFeaturesConectedToSelectedPointFeatures.Items.Clear();

            this.cbSelectPointFeatureConectedToLineFeature_PointFeature.Items.Clear();
            this.cbSelectPointFeatureConectedToLineFeature_PointSubtype.Items.Clear();

            this.cbSelectPointFeatureConectedToLineFeature_LineFeature.Items.Clear();
            this.cbSelectPointFeatureConectedToLineFeature_LineSubtype.Items.Clear();

            sellaTia.TypeLib.IFeatureTable ft = null;
            // A null or empty result leaves both lists empty; every combo then stays empty and the
            // later SelectedIndex assignments are skipped.
            List<string> names_of_tables = unEdObvebexMain.unEdService.GetListOfSystemFeatureTableNames("voda");

            // Only point and polyline tables of the "voda" system are kept; tables of other
            // feature types do not appear in any list.
            if (names_of_tables != null && names_of_tables.Count > 0)
            {
                // Names keep the order returned by the service within each list, and that order is
                // the order the combos show.
                for (int i = 0; i < names_of_tables.Count; i++)
                {
                    // The table's FeatureType decides which list receives the name; a table that
                    // is neither Point nor Edge is looked up but not kept.
                    ft = unEdObvebexMain.unEdService.get_Table(names_of_tables[i]);

                    if (ft.FeatureType == enumFeatureType.Point)
                    {
                        this.list_of_point_feature_names.Add(names_of_tables[i]);
                    }
                    else if (ft.FeatureType == enumFeatureType.Edge)
                    {
                        this.list_of_line_feature_names.Add(names_of_tables[i]);
                    }
                }
            }

            // These loops must run after both name lists are complete, because the combo items
            // have to follow the lists index for index. All point descriptions go into
            // cbSelectNotConnectedFeatures before any line description, and the index split in
            // cbSelectNotConnectedFeatures_SelectedIndexChanged and SelectNotConnectedFeatures
            // relies on that order.
            if (this.list_of_point_feature_names.Count > 0)
            {
                // The table is fetched again here only for its Description, which is what the
                // combos show; the lists keep the table names.
                for (int i = 0; i < this.list_of_point_feature_names.Count; i++)
                {
                    ft = unEdObvebexMain.unEdService.get_Table(this.list_of_point_feature_names[i]);

                    // Each point description goes into both the unconnected-feature combo and the
                    // point combo of the group box, so both combos line up with the point list.
                    this.cbSelectNotConnectedFeatures.Items.Add(ft.Description);

                    this.cbSelectPointFeatureConectedToLineFeature_PointFeature.Items.Add(ft.Description);
                }
            }

            if (this.list_of_line_feature_names.Count > 0)
            {
                for (int i = 0; i < this.list_of_line_feature_names.Count; i++)
                {
                    ft = unEdObvebexMain.unEdService.get_Table(this.list_of_line_feature_names[i]);

                    // Appended after every point description, so with 3 point tables the first
                    // line description lands at index 3 of cbSelectNotConnectedFeatures.
                    this.cbSelectNotConnectedFeatures.Items.Add(ft.Description);

                    this.cbSelectPointFeatureConectedToLineFeature_LineFeature.Items.Add(ft.Description);
                }
            }

            // The order select_all, select_upstream, select_downstream fixes the meaning of
            // selIndex 0, 1 and 2 in SelectLineFeaturesConectedToSelectedPointFeatures and
            // SelectPointFeaturesConectedToSelectedLineFeatures. Adding or moving an item changes
            // what those methods do.
            this.cbSelectPointFeaturesConectedToSelectedLineFeatures.Items.Add(unEdObvebexMain.UpdateLanguageOfTextItem("select_all"));
            this.cbSelectPointFeaturesConectedToSelectedLineFeatures.Items.Add(unEdObvebexMain.UpdateLanguageOfTextItem("select_upstream"));
            this.cbSelectPointFeaturesConectedToSelectedLineFeatures.Items.Add(unEdObvebexMain.UpdateLanguageOfTextItem("select_downstream"));

            // The line-direction combo gets the same three items in the same order, so index 0, 1
            // and 2 mean the same in both selection methods.
            this.cbSelectLineFeaturesConectedToSelectedPointFeatures.Items.Add(unEdObvebexMain.UpdateLanguageOfTextItem("select_all"));
            this.cbSelectLineFeaturesConectedToSelectedPointFeatures.Items.Add(unEdObvebexMain.UpdateLanguageOfTextItem("select_upstream"));
            this.cbSelectLineFeaturesConectedToSelectedPointFeatures.Items.Add(unEdObvebexMain.UpdateLanguageOfTextItem("select_downstream"));


            // Setting SelectedIndex raises SelectedIndexChanged, which loads the matching subtype
            // combo. This has to happen after the name lists are filled, or the handlers find no
            // table name for the index.
            if (this.cbSelectNotConnectedFeatures.Items.Count > 0)
            {
                // This raises cbSelectNotConnectedFeatures_SelectedIndexChanged for the first
                // point table, or for the first line table when there are no point tables.
                this.cbSelectNotConnectedFeatures.SelectedIndex = 0;
            }

            if (this.cbSelectPointFeaturesConectedToSelectedLineFeatures.Items.Count > 0)
            {
                // The three items were added unconditionally just above, so this check passes and
                // the first item, select_all, becomes the default.
                this.cbSelectPointFeaturesConectedToSelectedLineFeatures.SelectedIndex = 0;
            }

            if (this.cbSelectLineFeaturesConectedToSelectedPointFeatures.Items.Count > 0)
            {
                this.cbSelectLineFeaturesConectedToSelectedPointFeatures.SelectedIndex = 0;
            }

            if (this.cbSelectPointFeatureConectedToLineFeature_PointFeature.Items.Count > 0)
            {
                // Raises the point handler, which binds the point subtype combo for the first
                // point table.
                this.cbSelectPointFeatureConectedToLineFeature_PointFeature.SelectedIndex = 0;
            }

            if (this.cbSelectPointFeatureConectedToLineFeature_LineFeature.Items.Count > 0)
            {
                // Raises the line handler, which binds the line subtype combo for the first line
                // table.
                this.cbSelectPointFeatureConectedToLineFeature_LineFeature.SelectedIndex = 0;
            }
        }

        private void cmbCancel_Click(object sender, EventArgs e)
        {
            // Setting DialogResult alone would already close a modal dialog; Close also covers the
            // dialog being shown modeless.
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// Runs the action of the visible tab, and within the selection tab only the first checked
        /// option. The dialog stays open afterwards, so several actions can be run in turn.
        /// </summary>
        private void cmbApply_Click(object sender, EventArgs e)
        {
            // Any exception that escapes the chosen action, including those from
            // SelectNodesConectedToSelectedNodeInflows, is logged below and the dialog stays open.
            try
            {
                // ReferenceEquals compares the tab page objects themselves, so the visible tab
                // text or its translation plays no part in the choice.
                if (object.ReferenceEquals(this.tcTab.SelectedTab, this.tpDoSelection))
                {
                    // When none of the radio buttons is checked, no branch runs and neither the
                    // status text nor the progress bar changes.
                    if (this.rbSelectInputUpstreamPointFeatures.Checked)
                    {
                        // The named argument false keeps every upstream input point; the roof
                        // option below passes true instead.
                        SelectInputUpstreamPointFeatures(boolWatershedDividingPointOnly: false);
                    }
                    else if (this.rbSelectInputUpstreamRoofPointFeatures.Checked)
                    {
                        SelectInputUpstreamPointFeatures(boolWatershedDividingPointOnly: true);
                    }
                    else if (this.rbSelectOutputDownstreamPointFeatures.Checked)
                    {
                        SelectOutputDownstreamPointFeatures();
                    }
                    else if (this.rbSelectNodesConectedToSelectedNodeInflows.Checked)
                    {
                        SelectNodesConectedToSelectedNodeInflows();
                    }
                    else if (this.rbSelectNodeInflowsConectedToSelectedNodes.Checked)
                    {
                        SelectNodeInflowsConectedToSelectedNodes();
                    }
                    else if (this.rbSelectNotConnectedFeatures.Checked)
                    {
                        SelectNotConnectedFeatures();
                    }
                    else if (this.rbSelectLineFeaturesConectedToSelectedPointFeatures.Checked)
                    {
                        SelectLineFeaturesConectedToSelectedPointFeatures();
                    }
                    else if (this.rbSelectPointFeaturesConectedToSelectedLineFeatures.Checked)
                    {
                        SelectPointFeaturesConectedToSelectedLineFeatures();
                    }
                    else if (this.rbSelectPointFeatureConectedToLineFeature.Checked)
                    {
                        SelectPointFeatureConectedToLineFeature();
                    }
                    else if (this.rbSelectPipeConectedToNodeValve.Checked)
                    {
                        SelectPipeConectedToNodeValve();
                    }
                }
                else if (object.ReferenceEquals(this.tcTab.SelectedTab, this.tpLoadSelection))
                {
                    // LoadSelection returns without any status message when the file list is
                    // empty.
                    LoadSelection();
                }
                else if (object.ReferenceEquals(this.tcTab.SelectedTab, this.tpSaveSelection))
                {
                    // SaveSelection opens the save file dialogue each time Apply is clicked on
                    // this tab.
                    SaveSelection();
                }
            }
            catch (Exception ex)
            {
                // The log entry names this handler; the user sees whatever GlobalWriteError
                // reports and no further action is taken.
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:cmbApply_Click", ex, "");
            }
        }

        #region "Select"
        private void btnFileIn_Click(object sender, EventArgs e)
        {
            // The list is replaced, not added to, each time files are picked.
            List<string> file_in = unEdObvebexMain.ShowOpenFileDialogue(0);

            // Cleared before the count check, so a pick that returns no files still leaves the
            // list empty.
            this.lstFileIn.Items.Clear();

            if (file_in.Count > 0)
            {
                int file_count = file_in.Count;
                for (int i = 0; i < file_count; i++)
                {
                    // Paths are added exactly as returned, so the same file picked twice appears
                    // twice and is loaded twice.
                    this.lstFileIn.Items.Add(file_in[i]);
                }

                // Only the first picked file decides this: an .LPF file ticks name writing and
                // selects the water-main field option. This works even though that radio button is
                // disabled in the designer, since Checked can be set from code.
                System.IO.FileInfo fi = new System.IO.FileInfo(file_in[0]);
                // Extension keeps its leading dot, and ToUpper makes "a.lpf" and "a.LPF" match
                // alike; any other extension leaves both controls as they were.
                if (string.Equals(fi.Extension.ToUpper(), ".LPF"))
                {
                    this.chkSetName.Checked = true;
                    this.rbSetNameLongProf.Checked = true;
                }
            }
        }

        private void btnFileOut_Click(object sender, EventArgs e)
        {
            // Removing the first selected item shrinks SelectedItems, so the loop ends once every
            // selected item is gone.
            while (this.lstFileIn.SelectedItems.Count > 0)
            {
                this.lstFileIn.Items.Remove(this.lstFileIn.SelectedItem);
            }
        }

        /// <summary>
        /// Loads the subtype list of the chosen table, point or line, into
        /// cbSelectNotConnectedFeatures_SubType. An index outside both ranges leaves feature_name
        /// empty and the previous subtype list in place.
        /// </summary>
        private void cbSelectNotConnectedFeatures_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Items.Clear in Shown raises this handler with -1, which returns here and leaves the
            // bound subtype list untouched.
            if (this.cbSelectNotConnectedFeatures.SelectedIndex <= -1)
            {
               return;
            }

            // Stays empty when the index falls outside both ranges, and then no subtype binding
            // happens below.
            string feature_name = string.Empty;

            int index_of_item_first_point = 0;
            // With no point tables this is -1, so the point range is empty and every index goes to
            // the line branch; with 0 point and 2 line tables, indexes 0 and 1 read line names 0
            // and 1.
            int index_of_item_last_point  = this.list_of_point_feature_names.Count - 1;

            // Items of cbSelectNotConnectedFeatures hold all point tables first and then all line
            // tables, so the index range tells which list to read. With 3 point tables and 2 line
            // tables, indexes 0..2 map to list_of_point_feature_names[0..2] and indexes 3..4 map
            // to list_of_line_feature_names[0..1]. Index 4 therefore reads
            // list_of_line_feature_names[4 - 3] = [1].
            int index_of_item_first_line = this.list_of_point_feature_names.Count;
            int index_of_item_last_line = this.list_of_point_feature_names.Count + this.list_of_line_feature_names.Count - 1;

            if ((index_of_item_first_point <= this.cbSelectNotConnectedFeatures.SelectedIndex) 
                && (this.cbSelectNotConnectedFeatures.SelectedIndex <= index_of_item_last_point))
                {
                    feature_name = this.list_of_point_feature_names[this.cbSelectNotConnectedFeatures.SelectedIndex];
                }
                else if ((index_of_item_first_line <= this.cbSelectNotConnectedFeatures.SelectedIndex)
                    && (this.cbSelectNotConnectedFeatures.SelectedIndex <= index_of_item_last_line))
                {
                    feature_name = this.list_of_line_feature_names[this.cbSelectNotConnectedFeatures.SelectedIndex - index_of_item_first_line];
                }

            if (feature_name.Length > 0)
            {
                string sub_type_table_name = string.Empty;
                string sub_type_field_id = string.Empty;
                string sub_type_field_name = string.Empty;

                // Fills the three ref strings with the subtype table name, its id column and its
                // display column; the empty initial values are only placeholders for the out
                // parameters.
                unEdObvebexMain.unEdService.GetRelationDefinitionForFeatureTableSubType(feature_name, ref sub_type_table_name, 
                    ref sub_type_field_id, ref sub_type_field_name);

                // DataSource is set before ValueMember and DisplayMember, so SelectedValue returns
                // the id column only once ValueMember is set. The id column must hold Int32 values
                // for the casts in the select methods.
                this.cbSelectNotConnectedFeatures_SubType.DataSource = unEdObvebexMain.unEdService.get_Table(sub_type_table_name).DataTable;

                this.cbSelectNotConnectedFeatures_SubType.ValueMember = sub_type_field_id;
                this.cbSelectNotConnectedFeatures_SubType.DisplayMember = sub_type_field_name;
                // With an empty subtype table there is no item to select, so SelectedValue stays
                // without a value for the later casts.
                if (this.cbSelectNotConnectedFeatures_SubType.Items.Count > 0)
                {
                   this.cbSelectNotConnectedFeatures_SubType.SelectedIndex = 0;
                }
            }
        }

        /// <summary>
        /// Loads the subtype list of the chosen point table into the point subtype combo. The
        /// subtype id column becomes SelectedValue, which SelectPointFeatureConectedToLineFeature
        /// unboxes as int.
        /// </summary>
        private void cbSelectPointFeatureConectedToLineFeature_PointFeature_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Clearing the combo's items in Shown raises this handler with -1, which returns here.
            if (this.cbSelectPointFeatureConectedToLineFeature_PointFeature.SelectedIndex <= -1)
            {
                return;
            }

            // Used directly as an index into list_of_point_feature_names, since this combo holds
            // point descriptions only, unlike cbSelectNotConnectedFeatures.
            int index_of_item = this.cbSelectPointFeatureConectedToLineFeature_PointFeature.SelectedIndex;

            // The combo and the list are filled together, so this guard only matters if they ever
            // get out of step.
            if (this.list_of_point_feature_names.Count <= index_of_item)
            {
                return;
            }

            string sub_type_table_name = string.Empty;
            string sub_type_field_id = string.Empty;
            string sub_type_field_name = string.Empty;

            // Fills the three ref strings with the subtype table name, its id column and its
            // display column for the chosen point table.
            unEdObvebexMain.unEdService.GetRelationDefinitionForFeatureTableSubType(this.list_of_point_feature_names[index_of_item], ref sub_type_table_name,
                    ref sub_type_field_id, ref sub_type_field_name);

            // Assigning a new DataSource replaces the previously bound subtype list, so switching
            // point tables never mixes subtypes of two tables.
            this.cbSelectPointFeatureConectedToLineFeature_PointSubtype.DataSource = unEdObvebexMain.unEdService.get_Table(sub_type_table_name).DataTable;

            this.cbSelectPointFeatureConectedToLineFeature_PointSubtype.ValueMember = sub_type_field_id;
            this.cbSelectPointFeatureConectedToLineFeature_PointSubtype.DisplayMember = sub_type_field_name;
            if (this.cbSelectPointFeatureConectedToLineFeature_PointSubtype.Items.Count > 0)
            {
                this.cbSelectPointFeatureConectedToLineFeature_PointSubtype.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Same as the point handler, for the chosen line table and the line subtype combo.
        /// </summary>
        private void cbSelectPointFeatureConectedToLineFeature_LineFeature_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.cbSelectPointFeatureConectedToLineFeature_LineFeature.SelectedIndex <= -1)
            {
                return;
            }

            // Used directly as an index into list_of_line_feature_names, since this combo holds
            // line descriptions only.
            int index_of_item = this.cbSelectPointFeatureConectedToLineFeature_LineFeature.SelectedIndex;

            // Same out-of-step guard as in the point handler.
            if (this.list_of_line_feature_names.Count <= index_of_item)
            {
                return;
            }

            string sub_type_table_name = string.Empty;
            string sub_type_field_id = string.Empty;
            string sub_type_field_name = string.Empty;

            unEdObvebexMain.unEdService.GetRelationDefinitionForFeatureTableSubType(this.list_of_line_feature_names[index_of_item], ref sub_type_table_name,
                    ref sub_type_field_id, ref sub_type_field_name);

            // Assigning a new DataSource replaces the previously bound line subtype list.
            this.cbSelectPointFeatureConectedToLineFeature_LineSubtype.DataSource = unEdObvebexMain.unEdService.get_Table(sub_type_table_name).DataTable;

            this.cbSelectPointFeatureConectedToLineFeature_LineSubtype.ValueMember = sub_type_field_id;
            this.cbSelectPointFeatureConectedToLineFeature_LineSubtype.DisplayMember = sub_type_field_name;

            if (this.cbSelectPointFeatureConectedToLineFeature_LineSubtype.Items.Count > 0)
            {
                this.cbSelectPointFeatureConectedToLineFeature_LineSubtype.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// DrawMode OwnerDrawFixed with ItemHeight 20 makes the list call this once for each
        /// visible row it paints.
        /// </summary>
        private void lstFileIn_DrawItem(object sender, DrawItemEventArgs e)
        {
            // Index is -1 when the list is empty or being repainted with no item; there is nothing
            // to draw then.
            if (e.Index < 0)
            {
                return;
            }
            try
            {
                e.DrawBackground();

                // The Rectangle bounds convert implicitly to RectangleF, so Inflate below can work
                // with float offsets.
                RectangleF rc = e.Bounds;
                // Inflate with -1 shrinks each side by one pixel; a row 182 pixels wide and 20
                // high gives a 180 by 18 fill area.
                rc.Inflate(-1f, -1f);

                // Even rows are white and odd rows light grey. The fill is inset by one pixel, so
                // for a selected row only a one-pixel frame of the highlight painted by
                // DrawBackground stays visible.
                if (e.Index % 2 == 0)
                {
                    e.Graphics.FillRectangle(Brushes.White, rc);
                }
                else
                {
                    e.Graphics.FillRectangle(Brushes.LightGray, rc);
                }
                
                // Items hold the path strings added in btnFileIn_Click, so ToString returns the
                // full path.
                string text = this.lstFileIn.Items[e.Index].ToString();
                if (text.Length > 0)
                {
                    // Only the measured Height is used, to size the text box to one line; the
                    // width comes from the row bounds.
                    SizeF mr = e.Graphics.MeasureString(text, this.lstFileIn.Font);
                    // The text box is as tall as one measured line and 5 pixels in from each side.
                    // EllipsisPath shortens the middle of a long path and keeps the file name
                    // visible.
                    rc = RectangleF.FromLTRB(e.Bounds.Left + 5, e.Bounds.Top + 2, e.Bounds.Right - 5, e.Bounds.Top + 2 + mr.Height);

                    // A new StringFormat is made for each row and disposed right after DrawString.
                    StringFormat stringFormat = new StringFormat();
                    stringFormat.Trimming = StringTrimming.EllipsisPath;

                    // The text is black on the white or grey fill, whatever the selection state,
                    // since the fill covers the highlight colour.
                    e.Graphics.DrawString(text, this.lstFileIn.Font, Brushes.Black, rc, stringFormat);
                    stringFormat.Dispose();
                }

                // The focus rectangle also marks selected rows, not only the focused one.
                if ((e.State & DrawItemState.Focus) == DrawItemState.Focus || (e.State & DrawItemState.Selected) == DrawItemState.Selected)
                {
                    e.DrawFocusRectangle();
                }
            }
            catch (Exception ex)
            {
                // An exception while painting one row is logged and the handler returns; the next
                // row is painted by its own DrawItem call.
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:lstFileIn_DrawItem", ex, "");
            }
        }

        /// <summary>
        /// With boolWatershedDividingPointOnly true, used by the roof option, only
        /// watershed-dividing points are returned. Each point found is added to the current
        /// selection; nothing is deselected.
        /// </summary>
        private void SelectInputUpstreamPointFeatures(bool boolWatershedDividingPointOnly = false)
        {
            try
            {
                // The status text is looked up by key, so it follows the translation set used by
                // the rest of the dialog.
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_selecting_input_nodes"));
                unEdObvebexMain.unEdService.StartProgress();

                // The helper does the topology search; this method only marks the returned
                // features and reports progress.
                List<IFeature> input_upstream_point_features = sellaTiaObvebexFindSelect.GetInputUpstreamPointFeatures_AsListOfIFeature(boolWatershedDividingPointOnly, false);

                if (input_upstream_point_features != null && input_upstream_point_features.Count > 0)
                {
                    int iMaxCount = input_upstream_point_features.Count;
                    if (iMaxCount > 0)
                    {
                        // control process indicator
                        int iProgress = 0;
                        // Progress is reset to 0 before the loop, so a previous run's value is not
                        // left showing.
                        unEdObvebexMain.unEdService.ProgressValue(iProgress);
                        for (int i = 0; i < iMaxCount; i++)
                        {
                            // Integer progress from 0 that never reaches 100, because the divisor
                            // is one more than the count. With 4 items the values are 0, 20, 40
                            // and 60.
                            iProgress = 100 * i / (iMaxCount + 1);
                            unEdObvebexMain.unEdService.ProgressValue(iProgress);

                            // Setting Selected on a feature that is already selected leaves it
                            // selected, so repeated runs give the same result.
                            input_upstream_point_features[i].Selected = true;
                        }
                    }
                }

                // Progress is closed and the view redrawn even when nothing was found. After an
                // exception these calls are skipped.
                unEdObvebexMain.unEdService.EndProgress();
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"));
                unEdObvebexMain.unEdService.Redraw();
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SelectInputUpstreamNodes", ex, "");
            }
        }

        /// <summary>
        /// Same flow as SelectInputUpstreamPointFeatures, for the downstream output points returned
        /// by the helper, with no watershed filter.
        /// </summary>
        private void SelectOutputDownstreamPointFeatures()
        {
            try
            {
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_selecting_nodes"));
                unEdObvebexMain.unEdService.StartProgress();

                List<IFeature> output_downstream_point_features = sellaTiaObvebexFindSelect.GetOutputDownstreamPointFeatures_AsListOfIFeature(false);

                if(output_downstream_point_features != null && output_downstream_point_features.Count > 0)                
                {
                    int iMaxCount = output_downstream_point_features.Count;
                    if (iMaxCount > 0)
                    {
                        // control process indicator
                        int iProgress = 0;
                        unEdObvebexMain.unEdService.ProgressValue(iProgress);
                        for (int i = 0; i < iMaxCount; i++)
                        {
                            // Same formula as the upstream method; with 9 features the last value
                            // shown is 100 * 8 / 10 = 80.
                            iProgress = 100 * i / (iMaxCount + 1);
                            unEdObvebexMain.unEdService.ProgressValue(iProgress);

                            output_downstream_point_features[i].Selected = true;
                        }
                    }
                }

                unEdObvebexMain.unEdService.EndProgress();
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"));
                unEdObvebexMain.unEdService.Redraw();
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SelectOutputDownstreamPointFeatures", ex, "");
            }
        }

        /// <summary>
        /// Selects every v_uzel feature found downstream of each selected uzlovy_vtok. Downstream
        /// features from other tables are ignored. There is no try block here, so an exception
        /// reaches the catch in cmbApply_Click.
        /// </summary>
        private void SelectNodesConectedToSelectedNodeInflows()
        {
            unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_selecting_nodes_connected_to_selected_node_inflows"));
            unEdObvebexMain.unEdService.StartProgress();

            // Only selected features of the uzlovy_vtok table are read, so selected features of
            // other tables start no search.
            List<IFeature> node_inflows = sellaTiaObvebexFindSelect.GetSelectedFeatures(new string[] { "uzlovy_vtok" });

            if (node_inflows != null && node_inflows.Count > 0)
            {
                List<IFeature> node_connected_to_selected_node_inflow = null;

                int iMaxCount = node_inflows.Count;
                int iProgress = 0;
                int node_count = 0;

                if (iMaxCount > 0)
                {
                    iProgress = 0;
                    unEdObvebexMain.unEdService.ProgressValue(iProgress);
                    for (int i = 0; i < iMaxCount; i++)
                    {
                        iProgress = 100 * i / (iMaxCount + 1);
                        unEdObvebexMain.unEdService.ProgressValue(iProgress);

                        // Each inflow is searched separately; a feature reached from two inflows
                        // is simply marked twice.
                        node_connected_to_selected_node_inflow = unEdObvebexMain.unEdService.GetListOfDownstreamFeatures(node_inflows[i]);
                        if (node_connected_to_selected_node_inflow != null && node_connected_to_selected_node_inflow.Count > 0)
                        {
                            node_count = node_connected_to_selected_node_inflow.Count;

                            for (int j = 0; j < node_count; j++)
                            {
                                // string.Equals with no comparison argument is an exact,
                                // case-sensitive match on the parent table name.
                                if (string.Equals(node_connected_to_selected_node_inflow[j].Parent.Name, "v_uzel"))
                                {
                                    node_connected_to_selected_node_inflow[j].Selected = true;
                                }
                            }
                        }
                    }
                }
            }

            // Reached also when no uzlovy_vtok is selected, so the status still reports the
            // selection as finished.
            unEdObvebexMain.unEdService.EndProgress();
            unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"));
            unEdObvebexMain.unEdService.Redraw();
        }

        /// <summary>
        /// The mirror of SelectNodesConectedToSelectedNodeInflows: upstream of each selected
        /// v_uzel, only uzlovy_vtok features are selected.
        /// </summary>
        private void SelectNodeInflowsConectedToSelectedNodes()
        {
            try
            {
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_selecting_node_inflows_connected_to_selected_nodes"));
                unEdObvebexMain.unEdService.StartProgress();

                // Only selected features of the v_uzel table are read as the starting points.
                List<IFeature> nodes = sellaTiaObvebexFindSelect.GetSelectedFeatures(new string[] { "v_uzel" });

                if (nodes != null && nodes.Count > 0)
                {
                    List<IFeature> node_inflow_connected_to_selected_node = null;

                    int iMaxCount = nodes.Count;
                    int iProgress = 0;
                    int node_count = 0;

                    if (iMaxCount > 0)
                    {
                        iProgress = 0;
                        unEdObvebexMain.unEdService.ProgressValue(iProgress);
                        for (int i = 0; i < iMaxCount; i++)
                        {
                            iProgress = 100 * i / (iMaxCount + 1);
                            unEdObvebexMain.unEdService.ProgressValue(iProgress);

                            // Each selected node is searched separately, and only the returned
                            // features whose parent is uzlovy_vtok are marked below.
                            node_inflow_connected_to_selected_node = unEdObvebexMain.unEdService.GetListOfUpstreamFeatures(nodes[i]);
                            if (node_inflow_connected_to_selected_node != null && node_inflow_connected_to_selected_node.Count > 0)
                            {
                                node_count = node_inflow_connected_to_selected_node.Count;

                                for (int j = 0; j < node_count; j++)
                                {
                                    if (string.Equals(node_inflow_connected_to_selected_node[j].Parent.Name, "uzlovy_vtok"))
                                    {
                                        node_inflow_connected_to_selected_node[j].Selected = true;
                                    }
                                }
                            }
                        }
                    }
                }

                unEdObvebexMain.unEdService.EndProgress();
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"));
                unEdObvebexMain.unEdService.Redraw();
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SelectNodeInflowsConectedToSelectedNodes", ex, "");
            }

        }

        private void SelectPipeConectedToNodeValve()
        {
            try
            {
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_selecting_pipes_connected_to_valves"));
                unEdObvebexMain.unEdService.StartProgress();

                // Only enabled features of v_uzel matching SUB_TYPE=4 are tested as valves.
                List<IFeature> valves = unEdObvebexMain.unEdService.get_Table("v_uzel").SelectFeatures("ENABLED=True AND SUB_TYPE=4");

                if (valves != null && valves.Count > 0)
                {
                    // Read once before the loop, so the same rule applies to every valve of one
                    // run.
                    bool both_side = this.cbSelectPipeConectedToNodeValve.Checked;
                    List<IFeature> line_features = null;
                    List<IFeature> connected_line_features = null;

                    // The limit in metres comes from nudSelectPipeConectedToNodeValve. That
                    // control has one decimal place, a minimum of 0.1 and a start value of 0.5.
                    double pipe_length_max = (double)this.nudSelectPipeConectedToNodeValve.Value;

                    int iMaxCount = valves.Count;
                    int iMaxCountLine = 0;
                    int iProgress = 0;

                    // Progress follows the valve count, not the pipe count; with 3 valves the
                    // values are 0, 25 and 50.
                    for (int i = 0; i < iMaxCount; i++)
                    {
                        iProgress = 100 * i / (iMaxCount + 1);
                        unEdObvebexMain.unEdService.ProgressValue(iProgress);

                        // When the box is ticked, the valve has to have pipes leading out: the
                        // leading-in pipes are queried only when some lead out, and together there
                        // must be more than one. Unticked, the leading-out and leading-in pipes
                        // are tested separately, so one short pipe on either side is enough.
                        if (both_side)
                        {
                            // Reset for each valve, so a valve with no leading-out pipes reaches
                            // the count test below with null and is skipped.
                            connected_line_features = null;
                            line_features = sellaTiaObvebexFindSelect.GetPointFeatureConnectedLineFeatureLeadingOut(valves[i], string.Empty, false);
                            if (line_features != null && line_features.Count > 0)
                            {
                                // AddRange below appends the leading-in pipes to this same list
                                // object.
                                connected_line_features = line_features;

                                line_features = sellaTiaObvebexFindSelect.GetPointFeatureConnectedLineFeatureLeadingIn(valves[i], string.Empty, false);
                                if (line_features != null && line_features.Count > 0)
                                {
                                    connected_line_features.AddRange(line_features);
                                }
                            }

                            // A valve with one leading-out and one leading-in pipe gives 2 and
                            // both are tested; a valve with a single leading-out pipe gives 1 and
                            // nothing is selected.
                            if (connected_line_features != null && connected_line_features.Count > 1)
                            {
                                iMaxCountLine = connected_line_features.Count;
                                for (int j = 0; j < iMaxCountLine; j++)
                                {
                                    // Only pipes strictly shorter than the limit count, and only
                                    // pipes not already selected. A valve is selected only when at
                                    // least one of its pipes is newly selected here, so a valve
                                    // whose short pipes were already selected stays as it is.
                                    if (unEdObvebexMain.LengthOfPolyline(connected_line_features[j].GraphicObject.Vertexes) < pipe_length_max
                                        && !connected_line_features[j].Selected)
                                    {
                                        // With a limit of 0.5, a 0.4 pipe is selected here and a
                                        // 0.5 pipe is not, because the comparison is strict.
                                        connected_line_features[j].Selected = true;

                                        if (!valves[i].Selected)
                                        {
                                            valves[i].Selected = true;
                                        }
                                    }
                                }
                            }
                        }
                        else
                        {
                            // Unticked: leading-out pipes are tested here on their own, with no
                            // minimum count, so one short pipe is enough.
                            line_features = sellaTiaObvebexFindSelect.GetPointFeatureConnectedLineFeatureLeadingOut(valves[i], string.Empty, false);
                            if (line_features != null && line_features.Count > 0)
                            {
                                iMaxCountLine = line_features.Count;
                                for (int j = 0; j < iMaxCountLine; j++)
                                {
                                    // Same strict comparison as the ticked branch; the pipe length
                                    // comes from LengthOfPolyline over the pipe's vertexes.
                                    if (unEdObvebexMain.LengthOfPolyline(line_features[j].GraphicObject.Vertexes) < pipe_length_max
                                        && !line_features[j].Selected)
                                    {
                                        line_features[j].Selected = true;

                                        if (!valves[i].Selected)
                                        {
                                            valves[i].Selected = true;
                                        }
                                    }
                                }
                            }

                            // Queried whether or not any leading-out pipe was found, so a valve
                            // with only leading-in pipes can still be selected.
                            line_features = sellaTiaObvebexFindSelect.GetPointFeatureConnectedLineFeatureLeadingIn(valves[i], string.Empty, false);
                            if (line_features != null && line_features.Count > 0)
                            {
                                iMaxCountLine = line_features.Count;
                                for (int j = 0; j < iMaxCountLine; j++)
                                {
                                    if (unEdObvebexMain.LengthOfPolyline(line_features[j].GraphicObject.Vertexes) < pipe_length_max
                                        && !line_features[j].Selected)
                                    {
                                        line_features[j].Selected = true;

                                        if (!valves[i].Selected)
                                        {
                                            valves[i].Selected = true;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }

                // Reached also when the v_uzel query returns no valves.
                unEdObvebexMain.unEdService.EndProgress();
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"));
                unEdObvebexMain.unEdService.Redraw();
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SelectPipeConectedToNodeValve", ex, "");
            }
        }

        private void SelectLineFeaturesConectedToSelectedPointFeatures()
        {
            try
            {
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_selecting_lines_connected_to_selected_points"));
                unEdObvebexMain.unEdService.StartProgress();

                // Only the point tables listed when the dialog was last shown are searched.
                if(this.list_of_point_feature_names != null && this.list_of_point_feature_names.Count > 0)
                {
                    List<IFeature> point_features = null;
                    List<IFeature> connected_line_features = null;

                    // selIndex 0 selects lines on both sides, 1 only lines leading out and 2 only
                    // lines leading in. With -1, nothing is selected at all.
                    int selIndex = this.cbSelectLineFeaturesConectedToSelectedPointFeatures.SelectedIndex;

                    // Tables are searched one by one in list order, each with its own
                    // GetSelectedFeatures call.
                    int table_count = this.list_of_point_feature_names.Count;
                    int point_feature_cnt = 0;
                    int connected_line_features_cnt = 0;
                    int iProgress = 0;

                    for (int i = 0; i < table_count; i++)
                    {
                        // Progress restarts from 0 for every table and is measured against that
                        // table's own feature count. With 5 features it goes 0, 20, 40, 60, 80.
                        unEdObvebexMain.unEdService.ProgressValue(0);

                        // Only the selected features of the current table are read; a table with
                        // none is skipped after its progress reset.
                        point_features = sellaTiaObvebexFindSelect.GetSelectedFeatures(new string[] { this.list_of_point_feature_names[i] });
                        if (point_features != null && point_features.Count > 0)
                        {
                            point_feature_cnt = point_features.Count;
                            for (int j = 0; j < point_feature_cnt; j++)
                            {
                                iProgress = 100 * j / point_feature_cnt;
                                unEdObvebexMain.unEdService.ProgressValue(iProgress);

                                if(selIndex == 0 || selIndex == 1)
                                {
                                    // Called with the same extra arguments as in
                                    // SelectPipeConectedToNodeValve.
                                    connected_line_features = sellaTiaObvebexFindSelect.GetPointFeatureConnectedLineFeatureLeadingOut(point_features[j], string.Empty, false);
                                    if (connected_line_features != null && connected_line_features.Count > 0)
                                    {
                                        connected_line_features_cnt = connected_line_features.Count;
                                        for (int k = 0; k < connected_line_features_cnt; k++)
                                        {
                                            // Lines already selected are left as they are; only
                                            // unselected ones are changed.
                                            if (!connected_line_features[k].Selected)
                                            {
                                                connected_line_features[k].Selected = true;
                                            }
                                        }
                                    }
                                }

                                if (selIndex == 0 || selIndex == 2)
                                {
                                    // Runs for index 0 after the leading-out block, so with
                                    // select_all both sides of each point are covered.
                                    connected_line_features = sellaTiaObvebexFindSelect.GetPointFeatureConnectedLineFeatureLeadingIn(point_features[j], string.Empty, false);
                                    if (connected_line_features != null && connected_line_features.Count > 0)
                                    {
                                        connected_line_features_cnt = connected_line_features.Count;
                                        for (int k = 0; k < connected_line_features_cnt; k++)
                                        {
                                            if (!connected_line_features[k].Selected)
                                            {
                                                connected_line_features[k].Selected = true;
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }

                unEdObvebexMain.unEdService.EndProgress();
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"));
                unEdObvebexMain.unEdService.Redraw();
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SelectLineFeaturesConectedToSelectedPointFeatures", ex, "");
            }
        }

        private void SelectPointFeaturesConectedToSelectedLineFeatures()
        {
            try
            {
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_selecting_points_connected_to_selected_lines"));
                unEdObvebexMain.unEdService.StartProgress();

                // Only the line tables listed when the dialog was last shown are searched.
                if (this.list_of_line_feature_names != null && this.list_of_line_feature_names.Count > 0)
                {
                    IFeature connected_point_feature = null;
                    List<IFeature> line_features = null;

                    // selIndex 0 takes both end points, 1 only the point the line comes from and 2
                    // only the point it goes to, following the item order set in Shown.
                    int selIndex = this.cbSelectPointFeaturesConectedToSelectedLineFeatures.SelectedIndex;

                    int table_count = this.list_of_line_feature_names.Count;
                    int line_feature_cnt = 0;
                    int iProgress = 0;

                    for (int i = 0; i < table_count; i++)
                    {
                        unEdObvebexMain.unEdService.ProgressValue(0);

                        // Only the selected features of the current line table are read.
                        line_features = sellaTiaObvebexFindSelect.GetSelectedFeatures(new string[] { this.list_of_line_feature_names[i] });
                        if (line_features != null && line_features.Count > 0)
                        {
                            line_feature_cnt = line_features.Count;
                            for (int j = 0; j < line_feature_cnt; j++)
                            {
                                iProgress = 100 * j / line_feature_cnt;
                                unEdObvebexMain.unEdService.ProgressValue(iProgress);

                                if (selIndex == 0 || selIndex == 1)
                                {
                                    // Returns a single feature or null; null is tested before
                                    // Selected is read.
                                    connected_point_feature = sellaTiaObvebexFindSelect.GetLineFeatureConnectedFromPointFeature(line_features[j]);
                                    if (connected_point_feature != null && !connected_point_feature.Selected)
                                    {
                                        connected_point_feature.Selected = true;
                                    }
                                }

                                if (selIndex == 0 || selIndex == 2)
                                {
                                    // The other end of the same line; with index 0 both ends of
                                    // every selected line are marked.
                                    connected_point_feature = sellaTiaObvebexFindSelect.GetLineFeatureConnectedToPointFeature(line_features[j]);
                                    if (connected_point_feature != null && !connected_point_feature.Selected)
                                    {
                                        connected_point_feature.Selected = true;
                                    }
                                }
                            }
                        }
                    }
                }

                unEdObvebexMain.unEdService.EndProgress();
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"));
                unEdObvebexMain.unEdService.Redraw();
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SelectPointFeaturesConectedToSelectedLineFeatures", ex, "");
            }
        }

        private void SelectPointFeatureConectedToLineFeature()
        {
            try
            {
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_selecting_points_connected_to_lines"));
                unEdObvebexMain.unEdService.StartProgress();

                // A SelectedIndex of -1 makes this list index throw, and the exception ends in the
                // catch below without changing any selection.
                string pointFeatureName = this.list_of_point_feature_names[this.cbSelectPointFeatureConectedToLineFeature_PointFeature.SelectedIndex];
                // Both subtype combos need a selected Int32 value. A null SelectedValue or a value
                // of another type makes the unboxing cast throw, which ends in the catch below.
                int pointFeatureType = (int)this.cbSelectPointFeatureConectedToLineFeature_PointSubtype.SelectedValue;

                // The line table name comes from the line list by the line combo's own index.
                string lineFeatureName = this.list_of_line_feature_names[this.cbSelectPointFeatureConectedToLineFeature_LineFeature.SelectedIndex];
                int lineFeatureType = (int)this.cbSelectPointFeatureConectedToLineFeature_LineSubtype.SelectedValue;

                // Lines are filtered by the chosen subtype first. Both end points of each line are
                // then kept only if they belong to the chosen point table and have the chosen
                // point subtype.
                List<IFeature> line_features = unEdObvebexMain.unEdService.get_Table(lineFeatureName).SelectFeatures(string.Format("ENABLED=True AND SUB_TYPE={0}", lineFeatureType));

                // With no enabled line of the chosen subtype, nothing is selected and the method
                // goes straight to closing the progress.
                if (line_features != null && line_features.Count > 0)
                {
                    IFeature point_feature = null;

                    int iMaxCount = line_features.Count;
                    int iProgress = 0;

                    for (int i = 0; i < iMaxCount; i++)
                    {
                        // Progress follows the count of filtered lines; with 4 lines the values
                        // are 0, 20, 40 and 60.
                        iProgress = 100 * i / (iMaxCount + 1);
                        unEdObvebexMain.unEdService.ProgressValue(iProgress);
	
	                    point_feature = sellaTiaObvebexFindSelect.GetLineFeatureConnectedFromPointFeature(line_features[i]);
                        // Null is tested first so Parent and SubType are never read on a missing
                        // end point; the table name must match exactly, and the subtype must equal
                        // the chosen id.
                        if (point_feature != null && string.Equals(point_feature.Parent.Name, pointFeatureName) && (point_feature.SubType == pointFeatureType) && !point_feature.Selected)
                        {
                            point_feature.Selected = true;
                        }

                        // The second end of each line is tested with the same four conditions, so
                        // one line can mark both its end points.
                        point_feature = sellaTiaObvebexFindSelect.GetLineFeatureConnectedToPointFeature(line_features[i]);
                        if (point_feature != null && string.Equals(point_feature.Parent.Name, pointFeatureName) && (point_feature.SubType == pointFeatureType) && !point_feature.Selected)
                        {
                            point_feature.Selected = true;
                        }
                    }
                }

                unEdObvebexMain.unEdService.EndProgress();
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"));
                unEdObvebexMain.unEdService.Redraw();
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SelectPointFeatureConectedToLineFeature", ex, "");
            }
        }

        private void SelectNotConnectedFeatures()
        {
            try
            {
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_selecting_not_connected_features"));
                unEdObvebexMain.unEdService.StartProgress();

                // NOTE: as first in this.cbSelectNotConnectedFeatures are rast point names and
                //       than line feature names
                string feature_name = string.Empty;
                int index_of_item_first_point = 0;
                int index_of_item_last_point = this.list_of_point_feature_names.Count - 1;

                // Same split as in cbSelectNotConnectedFeatures_SelectedIndexChanged; the two must
                // stay identical or the selection runs on a different table from the subtype list
                // shown.
                int index_of_item_first_line = this.list_of_point_feature_names.Count;
                int index_of_item_last_line = this.list_of_point_feature_names.Count + this.list_of_line_feature_names.Count - 1;

                if ((index_of_item_first_point <= this.cbSelectNotConnectedFeatures.SelectedIndex)
                    && (this.cbSelectNotConnectedFeatures.SelectedIndex <= index_of_item_last_point))
                {
                    feature_name = this.list_of_point_feature_names[this.cbSelectNotConnectedFeatures.SelectedIndex];
                }
                else if ((index_of_item_first_line <= this.cbSelectNotConnectedFeatures.SelectedIndex)
                    && (this.cbSelectNotConnectedFeatures.SelectedIndex <= index_of_item_last_line))
                {
                    feature_name = this.list_of_line_feature_names[this.cbSelectNotConnectedFeatures.SelectedIndex - index_of_item_first_line];
                }

                // With SelectedIndex -1 feature_name stays empty, nothing is selected, and the
                // progress is still closed below.
                if (feature_name.Length > 0)
                {
                    // The subtype is read whether or not the filter box is ticked, so the cast
                    // needs a selected Int32 value in both cases.
                    int sub_type = (int)this.cbSelectNotConnectedFeatures_SubType.SelectedValue;

                    // With chkbSelectNotConnectedFeatures unticked, every unconnected feature of
                    // the table is selected. Ticked, only those of the chosen subtype are
                    // selected.
                    List<IFeature> not_connected_features = sellaTiaObvebexFindSelect.GetNotConnectedFeatures(feature_name, false);
                    
                    if (not_connected_features != null && not_connected_features.Count > 0)
                    {
                        // All features returned by GetNotConnectedFeatures are visited, and the
                        // subtype filter below decides which ones are marked.
                        int iMaxCount = not_connected_features.Count;

                        int iProgress = 0;
                        iProgress = 0;
                        unEdObvebexMain.unEdService.ProgressValue(iProgress);

                        for (int i = 0; i < iMaxCount; i++)
                        {
                            iProgress = 100 * i / (iMaxCount + 1);
                            unEdObvebexMain.unEdService.ProgressValue(iProgress);

                            // The check box is read in each pass; its state decides between
                            // filtering by subtype and selecting every returned feature.
                            if (this.chkbSelectNotConnectedFeatures.Checked)
                            {
                                // With sub_type 4, only unconnected features whose SubType is 4
                                // are selected and the rest are left as they were.
                                if (not_connected_features[i].SubType == sub_type)
                                {
                                    not_connected_features[i].Selected = true;
                                }
                            }
                            else
                            {
                                not_connected_features[i].Selected = true;
                            }
                        }
                    }
                }
                unEdObvebexMain.unEdService.EndProgress();
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_selection_finished"));
                unEdObvebexMain.unEdService.Redraw();
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SelectNotConnectedFeatures", ex, "");
            }
        }

        private void LoadSelection()
        {
            try
            {
                // With an empty list nothing happens at all, not even a status message or a
                // redraw.
                if (this.lstFileIn.Items.Count > 0)
                {
                    unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_loading_selection"));
                    unEdObvebexMain.unEdService.StartProgress();

                    // The target field is chosen once for all files. A custom field is used only
                    // when its text box is not empty; with the box empty, sField stays empty and
                    // no name is written.
                    string sField = string.Empty;
                    if (this.chkSetName.Checked)
                    {
                        // The radio buttons are tested in this order, so the first checked one
                        // fixes the column for every file.
                        if (this.rbSetNameLongProf.Checked)
                        {
                            sField = "c_stoka";
                        }
                        else if (this.rbSetNamePoznamka.Checked)
                        {
                            sField = "poznamka";
                        }
                        else if (this.rbSetNameNew.Checked && this.txtSetName.Text.Length > 0)
                        {
                            sField = this.txtSetName.Text;
                        }
                    }

                    // Files are processed in list order, so when two files write the same column
                    // of the same feature, the later file's name remains.
                    int iMaxCount = this.lstFileIn.Items.Count;
                    System.IO.FileInfo fi = null;
                    for (int i = 0; i < iMaxCount; i++)
                    {
                        // The full path from the list; FileInfo is used only for its Name and
                        // Extension here.
                        fi = new System.IO.FileInfo(this.lstFileIn.Items[i].ToString());

                        // control process indicator
                        unEdObvebexMain.unEdService.StatusValue("Načítám " + fi.Name);

                        // ToUpper makes the extension match regardless of case. Only the .XML case
                        // reads a file.
                        switch (fi.Extension.ToUpper())
                        {
                            // .MUS and .LPF files are accepted but not read, just as any other
                            // extension, which matches no case.
                            case ".MUS":
                                break;
                            case ".LPF":
                                break;
                            case ".XML":
                                // The selection name is the file name up to its first dot, so
                                // "net.A.xml" gives "net". An .XML extension guarantees a dot, so
                                // IndexOf never returns -1 here.
                                LoadDataSelection_XML(this.lstFileIn.Items[i].ToString(), fi.Name.Substring(0, fi.Name.IndexOf(".")), 
                                    sField, this.chkSetSelected.Checked, this.rbSetNameLongProf.Checked);
                                break;
                        }
                    }

                    // Runs once after every file, so one redraw shows the result of all files
                    // together.
                    unEdObvebexMain.unEdService.EndProgress();
                    unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_selection_loaded"));
                    unEdObvebexMain.unEdService.Redraw();
                }
            }
            catch (Exception ex)
            {
                // Exceptions from one file are already caught inside LoadDataSelection_XML, so
                // this catch sees only errors outside that call.
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:LoadSelection", ex, "");
            }
        }

        /// <summary>
        /// strSelectionName is the value written into field_name; an empty field_name skips both
        /// adding the column and writing values.
        /// </summary>
        private void LoadDataSelection_XML(string strFileName, string strSelectionName, string field_name, bool set_selected, bool set_as_water_main)
        {
            try
            {
                if (true)
                {
                    XmlDocument xmlDoc = new XmlDocument();
                    // With no resolver, external DTDs and entities named in the file are not
                    // fetched while loading.
                    xmlDoc.XmlResolver = null;
                    // Load reads the whole file; a missing file or malformed XML throws and is
                    // logged below, so LoadSelection moves on to the next file.
                    xmlDoc.Load(strFileName);

                    XmlNode xmlRoot = xmlDoc.DocumentElement;
                    // The root element must be sellaTiaSelection, the same name SaveSelection_XML
                    // writes. Any other root shows a message and loads nothing from that file. A
                    // root with no children is passed over without a message.
                    if (!string.Equals(xmlRoot.Name, "sellaTiaSelection"))
                    {
                        System.Windows.Forms.MessageBox.Show(string.Format(unEdObvebexMain.UpdateLanguageOfTextItem("prompt_file_not_contain_selection_definition"), strFileName), 
                            unEdObvebexMain.UpdateLanguageOfTextItem("prompt_error"),
                            MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    }
                    else if (xmlRoot.HasChildNodes)
                    {
                        string selection_sellatia_id = string.Empty;
                        string selection_table_name = string.Empty;
                        XmlNodeList xmlItems = null;

                        // ChildNodes also counts non-element nodes; their names are looked up like
                        // table names and are skipped unless Tables holds such a key.
                        int iMaxCount = xmlRoot.ChildNodes.Count;
                        int iMaxCountItem = 0;
                        for (int i = 0; i < iMaxCount; i++)
                        {
                            // Each child element is named after a table, as
                            // CreateSelectionListElement writes it. Elements naming a table not in
                            // sellaTiaService.Tables are skipped.
                            selection_table_name = xmlRoot.ChildNodes[i].Name;

                            // check if dataset contains given table
                            if (selection_table_name.Length > 0 && unEdObvebexMain.unEdService.Tables.ContainsKey(selection_table_name))
                            {
                                // check if a column named field_name exist
                                if(field_name.Length > 0)
                                {
                                    // The column is added before any item is written, so assigning
                                    // DataRow[field_name] below does not fail on a missing column.
                                    // A new column is a string column.
                                    if (!unEdObvebexMain.unEdService.get_Table(selection_table_name).DataTable.Columns.Contains(field_name))
                                    {
                                        // The column is added to the table's in-memory DataTable,
                                        // and later files find it there, so each table gets it at
                                        // most once.
                                        unEdObvebexMain.unEdService.get_Table(selection_table_name).DataTable.Columns.Add(unEdObvebexMain.GetNewColumn<string>(field_name, field_name, 50));
                                    }
                                }

                                // SelectNodes("item") takes only direct child elements named item;
                                // any other children of the table element are ignored.
                                xmlItems = xmlRoot.ChildNodes[i].SelectNodes("item");
                                if (xmlItems.Count > 0)
                                {
                                    iMaxCountItem = xmlItems.Count;

                                    for (int j = 0; j < iMaxCountItem; j++)
                                    {
                                        // Each item carries the object id in the unedid attribute.
                                        // Items with an empty id, or with an id the table does not
                                        // contain, are skipped without notice.
                                        selection_sellatia_id = unEdObvebexMain.GetElementAttributeValue(xmlItems.Item(j), "unedid");

                                        if (selection_sellatia_id.Length > 0)
                                        {
                                            // check if table contains object with given sellatia_id
                                            if (unEdObvebexMain.unEdService.get_Table(selection_table_name).get_Feature(selection_sellatia_id) != null)
                                            {
                                                // Marking as selected and writing the name are
                                                // independent. With neither requested, the file is
                                                // read but nothing changes.
                                                if (set_selected)
                                                {
                                                    // get_Feature is called again for each use rather
                                                    // than kept in a local, so each use looks the
                                                    // feature up by id afresh.
                                                    unEdObvebexMain.unEdService.get_Table(selection_table_name).get_Feature(selection_sellatia_id).Selected = true;
                                                }

                                                if(field_name.Length > 0)
                                                {
                                                    // Loading "net.A.xml" with the poznamka column
                                                    // chosen writes "net" into that column of every
                                                    // listed feature, replacing any earlier value.
                                                    unEdObvebexMain.unEdService.get_Table(selection_table_name).get_Feature(selection_sellatia_id).DataRow[field_name] = strSelectionName;
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Logged and swallowed here, so a bad file does not stop the remaining files in
                // LoadSelection.
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:LoadSelection", ex, "");
            }
        }

        private void SaveSelection()
        {
            try
            {
                string strFileOut = string.Empty;
                FileInfo fi = null;

                if (this.rbSaveSelectionWaterMain.Checked)
                {
                    // The default file name comes from the water_main_name text item.
                    strFileOut = unEdObvebexMain.ShowSaveFileDialogue(1, unEdObvebexMain.UpdateLanguageOfTextItem("water_main_name"), true);
                }
                else
                { 
                    // An empty default file name is passed for the node, pipe and all-tables
                    // options.
                    strFileOut = unEdObvebexMain.ShowSaveFileDialogue(1, string.Empty, true);

                    // delete output file if already exists
                    if(File.Exists(strFileOut) && string.Equals(new System.IO.FileInfo(strFileOut).Extension.ToUpper(), ".XML"))
                    {
                        // Only an existing file with an .XML extension is deleted; a file of
                        // another name is left in place.
                        File.Delete(strFileOut);
                    }

                    // FileInfo is made even when the dialogue returns an empty string; an invalid
                    // path throws and is logged below.
                    fi = new System.IO.FileInfo(strFileOut);

                    // Output is written only when the chosen name ends in .xml, in any case.
                    if (string.Equals(fi.Extension.ToUpper(), ".XML"))
                    {
                        if (this.rbSaveSelectionNode.Checked)
                        {
                            // Only the selected, enabled features of v_uzel are written.
                            SaveSelection_XML(strFileOut, new string[] {  "v_uzel" });
                        }
                        else if (this.rbSaveSelectionPipe.Checked)
                        {
                            // Only the selected, enabled features of v_potrubi are written.
                            SaveSelection_XML(strFileOut, new string[] { "v_potrubi" });
                        }
                        else if (this.rbSaveSelectionAll.Checked)
                        {
                            // The array order is the order of the table elements in the file.
                            SaveSelection_XML(strFileOut, new string[] { "v_uzel", "v_nadrz", "v_potrubi", "v_cerpadlo", "povodi", "uzlovy_vtok" });
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Errors from the dialogue, the delete or the save are logged here and the dialog
                // stays open.
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SaveSelection", ex, "");
            }
        }

        private void SaveSelection_XML(string strFileName, string[] table_name)
        {
            try
            {
                // Create an xml document with xml declaration:
                XmlDocument xmlSelectionDoc = new XmlDocument();

                //Create the xml document in RAM
                XmlDeclaration newXmlDec = xmlSelectionDoc.CreateXmlDeclaration("1.0", string.Empty, string.Empty);
                // The declaration names the system ANSI code page. XmlDocument.Save writes the
                // file in the encoding named by the declaration, so the header and the bytes
                // agree.
                newXmlDec.Encoding = System.Text.Encoding.Default.HeaderName;
                // Appended before the root element, so the declaration is the first node of the
                // document as XML requires.
                xmlSelectionDoc.AppendChild(newXmlDec);

                //Add the new node to the document.
                XmlElement xmlroot = xmlSelectionDoc.CreateElement("sellaTiaSelection");
                // This root name is the one LoadDataSelection_XML checks for; a file with any
                // other root is rejected on load.
                xmlSelectionDoc.AppendChild(xmlroot);
                                
                XmlElement xmlSelectionListElement = null;

                List<string> list_sellatia_id = null;
                // Tables are written in array order, each checked separately for selected objects.
                int iMaxCount = table_name.Length;
                for (int i = 0; i < iMaxCount; i++)
                {
                    // Only enabled, selected objects are written. A table with none gets no
                    // element, so an empty selection gives a file holding only the root, which
                    // loads without effect.
                    list_sellatia_id = unEdObvebexMain.unEdService.get_Table(table_name[i]).SelectObjectIDs("ENABLED=True and SELECTED=True");
                    if (list_sellatia_id != null && list_sellatia_id.Count > 0)
                    {
                        // The table element holds one item per id, in the order SelectObjectIDs
                        // returned them.
                        xmlSelectionListElement = this.CreateSelectionListElement(xmlSelectionDoc, table_name[i], list_sellatia_id);
                        xmlroot.AppendChild(xmlSelectionListElement);
                    }
                }

                // Save replaces any existing file of that name; a failure is logged and no partial
                // document is kept in memory.
                xmlSelectionDoc.Save(strFileName);
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SaveSelection_XML", ex, "");
            }
        }

        private XmlElement CreateSelectionListElement(XmlDocument xmlDoc, string table_name, List<string> list_sellatia_id)
        {
            // The element name is the table name itself, so it has to be a valid XML name.
            // LoadDataSelection_XML looks tables up by this name.
            XmlElement xmlTableNameElement = xmlDoc.CreateElement(table_name);
            try
            {
                //Create a new node.
                XmlElement xmlElement = null;

                // prepare output - fill string output list
                //
                int iMaxCount = list_sellatia_id.Count;
                // One item element per id; an empty id list gives a table element with no items.
                for (int i = 0; i < iMaxCount; i++)
                {
                    xmlElement = xmlDoc.CreateElement("item");
                    // SetAttribute stores the id as text, and the XML writer escapes any
                    // characters that need it.
                    xmlElement.SetAttribute("unedid", list_sellatia_id[i]);

                    //Add the node to the document.
                    xmlTableNameElement.AppendChild(xmlElement);
                }
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaDataXML:CreateSelectionListElement", ex, "");
            }

            // The table element is returned even after an exception; it then holds the items
            // appended before the failure.
            return xmlTableNameElement;
        }

        /// <summary>
        /// Writes one group per table: a header line followed by one id per line.
        /// </summary>
        private void SaveSelection_MUS(string strFileName, string[] table_name)
        {
            try
            {
                // The false argument overwrites any existing file instead of appending to it.
                System.IO.StreamWriter sw = new System.IO.StreamWriter(strFileName, false, System.Text.Encoding.Default);

                // Holds the ids written for the current table; for uzlovy_vtok it is rebuilt from
                // MUID values.
                List<string> strListSellaTiaID = null;
                // Set false by the default case below, which keeps ids of tables with no group
                // header out of the file.
                bool isMUS = true;

                int iMaxCount = table_name.Length;
                int iMaxCountFeature = 0;
                for (int i = 0; i < iMaxCount; i++)
                {
                    // check if name of table is "uzlovy_vtok", than selection itnode must be persisted via muid
                    if (string.Equals(table_name[i], "uzlovy_vtok"))
                    {
                        // Reset so ids from an earlier table in the array are never written under
                        // the ms_LALoadAlloc header.
                        strListSellaTiaID = null;

                        IFeature obj = null;
                        // Every feature of the table is visited and tested, not only those already
                        // selected.
                        iMaxCountFeature = unEdObvebexMain.unEdService.get_Table(table_name[i]).Features.Count;
                        for (int j = 0; j < iMaxCountFeature; j++)
                        {
                            obj = unEdObvebexMain.unEdService.get_Table(table_name[i]).Features[j];
                            // Only enabled, selected features with a non-empty MUID value are
                            // written, and they are written by MUID rather than by object id.
                            if(obj.Enabled && obj.Selected && (obj.DataRow.GetType() != typeof(DBNull)) && (obj.DataRow["MUID"].ToString().Length > 0))
                            {
                                // The list is created only on the first match, so a table with no
                                // match leaves it null and writes no group.
                                if (strListSellaTiaID == null)
                                {
                                    strListSellaTiaID = new List<string>();
                                }

                                strListSellaTiaID.Add(obj.DataRow["MUID"].ToString());
                            }
                        }
                        if (strListSellaTiaID != null && strListSellaTiaID.Count > 0)
                        {
                            // A blank line goes before every group header except when processing
                            // the first table in the array.
                            if (i > 0)
                            {
                                sw.WriteLine(string.Empty);
                            }

                            sw.WriteLine("ms_LALoadAlloc");

                            iMaxCountFeature = strListSellaTiaID.Count;
                            for (int j = 0; j < iMaxCountFeature; j++)
                            {
                                sw.WriteLine(strListSellaTiaID[j]);
                            }
                        }
                    }
                    else
                    {
                        // Other tables are written by object id, taken from the same filter
                        // SaveSelection_XML uses.
                        strListSellaTiaID = unEdObvebexMain.unEdService.get_Table(table_name[i]).SelectObjectIDs("ENABLED=True and SELECTED=True");
                        if (strListSellaTiaID != null && strListSellaTiaID.Count > 0)
                        {
                            // Reset for each table, because the default case leaves it false.
                            isMUS = true;
                            // Only v_uzel and v_potrubi have a group header here. Selected objects
                            // of any other table, apart from uzlovy_vtok, are not written.
                            switch (table_name[i])
                            {
                                case "v_uzel":
                                    // process for written group header
                                    if (i > 0)
                                    {
                                        sw.WriteLine(string.Empty);
                                    }
                                    sw.WriteLine("mw_Junction");
                                    break;
                                case "v_potrubi":
                                    // process for written group header
                                    if (i > 0)
                                    {
                                        // The blank line depends on the array position, not on
                                        // what was already written; with v_uzel empty and
                                        // v_potrubi selected, the file starts with a blank line
                                        // and then mw_Pipe.
                                        sw.WriteLine(string.Empty);
                                    }
                                    sw.WriteLine("mw_Pipe");
                                    break;
                                default:
                                    isMUS = false;
                                    break;
                            }

                            if (isMUS)
                            {
                                // prepare output - fill string output list
                                //
                                iMaxCountFeature = strListSellaTiaID.Count;
                                for (int j = 0; j < iMaxCountFeature; j++)
                                {
                                    sw.WriteLine(strListSellaTiaID[j]);
                                }
                            }
                        }
                    }
                }

                sw.Flush();
                sw.Close();
                sw.Dispose();
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexSelection:SaveSelection_MUS", ex, "");
            }
        }
        #endregion

        #region "Windows Form Designer generated code "
        // Form overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            // disposing is true when called through Dispose and false from the finalizer, so
            // components are disposed only in the first case.
            if (disposing)
            {
                if ((this.components != null))
                {
                    this.components.Dispose();
                }
            }
            // The base Form disposes its child controls and the window handle.
            base.Dispose(disposing);
        }
        
        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        private void InitializeComponent()
        {
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.cmbApply = new System.Windows.Forms.Button();
            this.cmbCancel = new System.Windows.Forms.Button();
            this.tcTab = new System.Windows.Forms.TabControl();
            this.tpDoSelection = new System.Windows.Forms.TabPage();
            this.cbSelectNotConnectedFeatures = new System.Windows.Forms.ComboBox();
            this.cbSelectNotConnectedFeatures_SubType = new System.Windows.Forms.ComboBox();
            this.chkbSelectNotConnectedFeatures = new System.Windows.Forms.CheckBox();
            this.cbSelectLineFeaturesConectedToSelectedPointFeatures = new System.Windows.Forms.ComboBox();
            this.cbSelectPipeConectedToNodeValve = new System.Windows.Forms.CheckBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.cbSelectPointFeatureConectedToLineFeature_PointSubtype = new System.Windows.Forms.ComboBox();
            this.cbSelectPointFeatureConectedToLineFeature_LineSubtype = new System.Windows.Forms.ComboBox();
            this.lblSelectPointFeatureConectedToLineFeature = new System.Windows.Forms.Label();
            this.cbSelectPointFeatureConectedToLineFeature_PointFeature = new System.Windows.Forms.ComboBox();
            this.cbSelectPointFeatureConectedToLineFeature_LineFeature = new System.Windows.Forms.ComboBox();
            this.nudSelectPipeConectedToNodeValve = new System.Windows.Forms.NumericUpDown();
            this.rbSelectNodeInflowsConectedToSelectedNodes = new System.Windows.Forms.RadioButton();
            this.rbSelectPointFeatureConectedToLineFeature = new System.Windows.Forms.RadioButton();
            this.rbSelectInputUpstreamRoofPointFeatures = new System.Windows.Forms.RadioButton();
            this.cbSelectPointFeaturesConectedToSelectedLineFeatures = new System.Windows.Forms.ComboBox();
            this.rbSelectPipeConectedToNodeValve = new System.Windows.Forms.RadioButton();
            this.rbSelectLineFeaturesConectedToSelectedPointFeatures = new System.Windows.Forms.RadioButton();
            this.rbSelectPointFeaturesConectedToSelectedLineFeatures = new System.Windows.Forms.RadioButton();
            this.rbSelectNotConnectedFeatures = new System.Windows.Forms.RadioButton();
            this.rbSelectOutputDownstreamPointFeatures = new System.Windows.Forms.RadioButton();
            this.rbSelectInputUpstreamPointFeatures = new System.Windows.Forms.RadioButton();
            this.label1 = new System.Windows.Forms.Label();
            this.tpLoadSelection = new System.Windows.Forms.TabPage();
            this.btnFileOut = new System.Windows.Forms.Button();
            this.btnFileIn = new System.Windows.Forms.Button();
            this.chkSetName = new System.Windows.Forms.CheckBox();
            this.chkSetSelected = new System.Windows.Forms.CheckBox();
            this.gbSetName = new System.Windows.Forms.GroupBox();
            this.rbSetNameLongProf = new System.Windows.Forms.RadioButton();
            this.rbSetNameNew = new System.Windows.Forms.RadioButton();
            this.rbSetNamePoznamka = new System.Windows.Forms.RadioButton();
            this.txtSetName = new System.Windows.Forms.TextBox();
            this.lstFileIn = new System.Windows.Forms.ListBox();
            this.tpSaveSelection = new System.Windows.Forms.TabPage();
            this.rbSaveSelectionAll = new System.Windows.Forms.RadioButton();
            this.rbSaveSelectionNode = new System.Windows.Forms.RadioButton();
            this.rbSaveSelectionWaterMain = new System.Windows.Forms.RadioButton();
            this.rbSaveSelectionPipe = new System.Windows.Forms.RadioButton();
            this.rbSelectNodesConectedToSelectedNodeInflows = new System.Windows.Forms.RadioButton();
            this.TableLayoutPanel1.SuspendLayout();
            this.tcTab.SuspendLayout();
            this.tpDoSelection.SuspendLayout();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudSelectPipeConectedToNodeValve)).BeginInit();
            this.tpLoadSelection.SuspendLayout();
            this.gbSetName.SuspendLayout();
            this.tpSaveSelection.SuspendLayout();
            this.SuspendLayout();
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Controls.Add(this.cmbApply, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.cmbCancel, 1, 0);
            this.TableLayoutPanel1.Location = new System.Drawing.Point(238, 354);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(146, 29);
            this.TableLayoutPanel1.TabIndex = 2;
            // 
            // cmbApply
            // 
            this.cmbApply.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.cmbApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.cmbApply.Location = new System.Drawing.Point(3, 3);
            this.cmbApply.Name = "cmbApply";
            this.cmbApply.Size = new System.Drawing.Size(67, 23);
            this.cmbApply.TabIndex = 0;
            this.cmbApply.Text = "Použít";
            this.cmbApply.Click += new System.EventHandler(this.cmbApply_Click);
            // 
            // cmbCancel
            // 
            this.cmbCancel.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.cmbCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cmbCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.cmbCancel.Location = new System.Drawing.Point(76, 3);
            this.cmbCancel.Name = "cmbCancel";
            this.cmbCancel.Size = new System.Drawing.Size(67, 23);
            this.cmbCancel.TabIndex = 1;
            this.cmbCancel.Text = "Zavřít";
            this.cmbCancel.Click += new System.EventHandler(this.cmbCancel_Click);
            // 
            // tcTab
            // 
            this.tcTab.Appearance = System.Windows.Forms.TabAppearance.FlatButtons;
            this.tcTab.Controls.Add(this.tpDoSelection);
            this.tcTab.Controls.Add(this.tpLoadSelection);
            this.tcTab.Controls.Add(this.tpSaveSelection);
            this.tcTab.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.tcTab.ItemSize = new System.Drawing.Size(86, 20);
            this.tcTab.Location = new System.Drawing.Point(5, 5);
            this.tcTab.Name = "tcTab";
            this.tcTab.SelectedIndex = 0;
            this.tcTab.Size = new System.Drawing.Size(386, 343);
            this.tcTab.TabIndex = 3;
            // 
            // tpDoSelection
            // 
            this.tpDoSelection.Controls.Add(this.rbSelectNodesConectedToSelectedNodeInflows);
            this.tpDoSelection.Controls.Add(this.cbSelectNotConnectedFeatures);
            this.tpDoSelection.Controls.Add(this.cbSelectNotConnectedFeatures_SubType);
            this.tpDoSelection.Controls.Add(this.chkbSelectNotConnectedFeatures);
            this.tpDoSelection.Controls.Add(this.cbSelectLineFeaturesConectedToSelectedPointFeatures);
            this.tpDoSelection.Controls.Add(this.cbSelectPipeConectedToNodeValve);
            this.tpDoSelection.Controls.Add(this.groupBox1);
            this.tpDoSelection.Controls.Add(this.nudSelectPipeConectedToNodeValve);
            this.tpDoSelection.Controls.Add(this.rbSelectNodeInflowsConectedToSelectedNodes);
            this.tpDoSelection.Controls.Add(this.rbSelectPointFeatureConectedToLineFeature);
            this.tpDoSelection.Controls.Add(this.rbSelectInputUpstreamRoofPointFeatures);
            this.tpDoSelection.Controls.Add(this.cbSelectPointFeaturesConectedToSelectedLineFeatures);
            this.tpDoSelection.Controls.Add(this.rbSelectPipeConectedToNodeValve);
            this.tpDoSelection.Controls.Add(this.rbSelectLineFeaturesConectedToSelectedPointFeatures);
            this.tpDoSelection.Controls.Add(this.rbSelectPointFeaturesConectedToSelectedLineFeatures);
            this.tpDoSelection.Controls.Add(this.rbSelectNotConnectedFeatures);
            this.tpDoSelection.Controls.Add(this.rbSelectOutputDownstreamPointFeatures);
            this.tpDoSelection.Controls.Add(this.rbSelectInputUpstreamPointFeatures);
            this.tpDoSelection.Controls.Add(this.label1);
            this.tpDoSelection.Location = new System.Drawing.Point(4, 24);
            this.tpDoSelection.Name = "tpDoSelection";
            this.tpDoSelection.Padding = new System.Windows.Forms.Padding(3);
            this.tpDoSelection.Size = new System.Drawing.Size(378, 315);
            this.tpDoSelection.TabIndex = 0;
            this.tpDoSelection.Text = "Výběry";
            this.tpDoSelection.UseVisualStyleBackColor = true;
            // 
            // cbSelectNotConnectedFeatures
            // 
            this.cbSelectNotConnectedFeatures.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSelectNotConnectedFeatures.FormattingEnabled = true;
            this.cbSelectNotConnectedFeatures.Location = new System.Drawing.Point(165, 120);
            this.cbSelectNotConnectedFeatures.Name = "cbSelectNotConnectedFeatures";
            this.cbSelectNotConnectedFeatures.Size = new System.Drawing.Size(90, 21);
            this.cbSelectNotConnectedFeatures.TabIndex = 14;
            this.cbSelectNotConnectedFeatures.SelectedIndexChanged += new System.EventHandler(this.cbSelectNotConnectedFeatures_SelectedIndexChanged);
            // 
            // cbSelectNotConnectedFeatures_SubType
            // 
            this.cbSelectNotConnectedFeatures_SubType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSelectNotConnectedFeatures_SubType.FormattingEnabled = true;
            this.cbSelectNotConnectedFeatures_SubType.Location = new System.Drawing.Point(282, 120);
            this.cbSelectNotConnectedFeatures_SubType.Name = "cbSelectNotConnectedFeatures_SubType";
            this.cbSelectNotConnectedFeatures_SubType.Size = new System.Drawing.Size(90, 21);
            this.cbSelectNotConnectedFeatures_SubType.TabIndex = 21;
            // 
            // chkbSelectNotConnectedFeatures
            // 
            this.chkbSelectNotConnectedFeatures.AutoSize = true;
            this.chkbSelectNotConnectedFeatures.Location = new System.Drawing.Point(261, 123);
            this.chkbSelectNotConnectedFeatures.Name = "chkbSelectNotConnectedFeatures";
            this.chkbSelectNotConnectedFeatures.Size = new System.Drawing.Size(15, 14);
            this.chkbSelectNotConnectedFeatures.TabIndex = 24;
            this.chkbSelectNotConnectedFeatures.UseVisualStyleBackColor = true;
            // 
            // cbSelectLineFeaturesConectedToSelectedPointFeatures
            // 
            this.cbSelectLineFeaturesConectedToSelectedPointFeatures.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSelectLineFeaturesConectedToSelectedPointFeatures.FormattingEnabled = true;
            this.cbSelectLineFeaturesConectedToSelectedPointFeatures.Location = new System.Drawing.Point(282, 143);
            this.cbSelectLineFeaturesConectedToSelectedPointFeatures.Name = "cbSelectLineFeaturesConectedToSelectedPointFeatures";
            this.cbSelectLineFeaturesConectedToSelectedPointFeatures.Size = new System.Drawing.Size(90, 21);
            this.cbSelectLineFeaturesConectedToSelectedPointFeatures.TabIndex = 23;
            // 
            // cbSelectPipeConectedToNodeValve
            // 
            this.cbSelectPipeConectedToNodeValve.AutoSize = true;
            this.cbSelectPipeConectedToNodeValve.Location = new System.Drawing.Point(23, 291);
            this.cbSelectPipeConectedToNodeValve.Name = "cbSelectPipeConectedToNodeValve";
            this.cbSelectPipeConectedToNodeValve.Size = new System.Drawing.Size(212, 17);
            this.cbSelectPipeConectedToNodeValve.TabIndex = 22;
            this.cbSelectPipeConectedToNodeValve.Text = "Uzel je napojen alespoň na dvě potrubí";
            this.cbSelectPipeConectedToNodeValve.UseVisualStyleBackColor = true;
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.cbSelectPointFeatureConectedToLineFeature_PointSubtype);
            this.groupBox1.Controls.Add(this.cbSelectPointFeatureConectedToLineFeature_LineSubtype);
            this.groupBox1.Controls.Add(this.lblSelectPointFeatureConectedToLineFeature);
            this.groupBox1.Controls.Add(this.cbSelectPointFeatureConectedToLineFeature_PointFeature);
            this.groupBox1.Controls.Add(this.cbSelectPointFeatureConectedToLineFeature_LineFeature);
            this.groupBox1.Location = new System.Drawing.Point(23, 189);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(349, 69);
            this.groupBox1.TabIndex = 4;
            this.groupBox1.TabStop = false;
            // 
            // cbSelectPointFeatureConectedToLineFeature_PointSubtype
            // 
            this.cbSelectPointFeatureConectedToLineFeature_PointSubtype.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSelectPointFeatureConectedToLineFeature_PointSubtype.FormattingEnabled = true;
            this.cbSelectPointFeatureConectedToLineFeature_PointSubtype.Location = new System.Drawing.Point(6, 40);
            this.cbSelectPointFeatureConectedToLineFeature_PointSubtype.Name = "cbSelectPointFeatureConectedToLineFeature_PointSubtype";
            this.cbSelectPointFeatureConectedToLineFeature_PointSubtype.Size = new System.Drawing.Size(130, 21);
            this.cbSelectPointFeatureConectedToLineFeature_PointSubtype.TabIndex = 19;
            // 
            // cbSelectPointFeatureConectedToLineFeature_LineSubtype
            // 
            this.cbSelectPointFeatureConectedToLineFeature_LineSubtype.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSelectPointFeatureConectedToLineFeature_LineSubtype.FormattingEnabled = true;
            this.cbSelectPointFeatureConectedToLineFeature_LineSubtype.Location = new System.Drawing.Point(213, 40);
            this.cbSelectPointFeatureConectedToLineFeature_LineSubtype.Name = "cbSelectPointFeatureConectedToLineFeature_LineSubtype";
            this.cbSelectPointFeatureConectedToLineFeature_LineSubtype.Size = new System.Drawing.Size(130, 21);
            this.cbSelectPointFeatureConectedToLineFeature_LineSubtype.TabIndex = 20;
            // 
            // lblSelectPointFeatureConectedToLineFeature
            // 
            this.lblSelectPointFeatureConectedToLineFeature.Location = new System.Drawing.Point(102, 13);
            this.lblSelectPointFeatureConectedToLineFeature.Name = "lblSelectPointFeatureConectedToLineFeature";
            this.lblSelectPointFeatureConectedToLineFeature.Size = new System.Drawing.Size(148, 33);
            this.lblSelectPointFeatureConectedToLineFeature.TabIndex = 16;
            this.lblSelectPointFeatureConectedToLineFeature.Text = "připojený na";
            this.lblSelectPointFeatureConectedToLineFeature.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // cbSelectPointFeatureConectedToLineFeature_PointFeature
            // 
            this.cbSelectPointFeatureConectedToLineFeature_PointFeature.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSelectPointFeatureConectedToLineFeature_PointFeature.FormattingEnabled = true;
            this.cbSelectPointFeatureConectedToLineFeature_PointFeature.Location = new System.Drawing.Point(6, 13);
            this.cbSelectPointFeatureConectedToLineFeature_PointFeature.Name = "cbSelectPointFeatureConectedToLineFeature_PointFeature";
            this.cbSelectPointFeatureConectedToLineFeature_PointFeature.Size = new System.Drawing.Size(90, 21);
            this.cbSelectPointFeatureConectedToLineFeature_PointFeature.TabIndex = 15;
            this.cbSelectPointFeatureConectedToLineFeature_PointFeature.SelectedIndexChanged += new System.EventHandler(this.cbSelectPointFeatureConectedToLineFeature_PointFeature_SelectedIndexChanged);
            // 
            // cbSelectPointFeatureConectedToLineFeature_LineFeature
            // 
            this.cbSelectPointFeatureConectedToLineFeature_LineFeature.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSelectPointFeatureConectedToLineFeature_LineFeature.FormattingEnabled = true;
            this.cbSelectPointFeatureConectedToLineFeature_LineFeature.Location = new System.Drawing.Point(253, 13);
            this.cbSelectPointFeatureConectedToLineFeature_LineFeature.Name = "cbSelectPointFeatureConectedToLineFeature_LineFeature";
            this.cbSelectPointFeatureConectedToLineFeature_LineFeature.Size = new System.Drawing.Size(90, 21);
            this.cbSelectPointFeatureConectedToLineFeature_LineFeature.TabIndex = 17;
            this.cbSelectPointFeatureConectedToLineFeature_LineFeature.SelectedIndexChanged += new System.EventHandler(this.cbSelectPointFeatureConectedToLineFeature_LineFeature_SelectedIndexChanged);
            // 
            // nudSelectPipeConectedToNodeValve
            // 
            this.nudSelectPipeConectedToNodeValve.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.nudSelectPipeConectedToNodeValve.DecimalPlaces = 1;
            this.nudSelectPipeConectedToNodeValve.Increment = new decimal(new int[] {
            1,
            0,
            0,
            65536});
            this.nudSelectPipeConectedToNodeValve.Location = new System.Drawing.Point(308, 268);
            this.nudSelectPipeConectedToNodeValve.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            65536});
            this.nudSelectPipeConectedToNodeValve.Name = "nudSelectPipeConectedToNodeValve";
            this.nudSelectPipeConectedToNodeValve.Size = new System.Drawing.Size(44, 20);
            this.nudSelectPipeConectedToNodeValve.TabIndex = 18;
            this.nudSelectPipeConectedToNodeValve.Value = new decimal(new int[] {
            5,
            0,
            0,
            65536});
            // 
            // rbSelectNodeInflowsConectedToSelectedNodes
            // 
            this.rbSelectNodeInflowsConectedToSelectedNodes.AutoSize = true;
            this.rbSelectNodeInflowsConectedToSelectedNodes.Location = new System.Drawing.Point(6, 98);
            this.rbSelectNodeInflowsConectedToSelectedNodes.Name = "rbSelectNodeInflowsConectedToSelectedNodes";
            this.rbSelectNodeInflowsConectedToSelectedNodes.Size = new System.Drawing.Size(211, 17);
            this.rbSelectNodeInflowsConectedToSelectedNodes.TabIndex = 12;
            this.rbSelectNodeInflowsConectedToSelectedNodes.Text = "Uzlové vtoky připojené na vybrané uzly";
            this.rbSelectNodeInflowsConectedToSelectedNodes.UseVisualStyleBackColor = true;
            // 
            // rbSelectPointFeatureConectedToLineFeature
            // 
            this.rbSelectPointFeatureConectedToLineFeature.AutoSize = true;
            this.rbSelectPointFeatureConectedToLineFeature.Location = new System.Drawing.Point(6, 193);
            this.rbSelectPointFeatureConectedToLineFeature.Name = "rbSelectPointFeatureConectedToLineFeature";
            this.rbSelectPointFeatureConectedToLineFeature.Size = new System.Drawing.Size(40, 17);
            this.rbSelectPointFeatureConectedToLineFeature.TabIndex = 11;
            this.rbSelectPointFeatureConectedToLineFeature.Text = "xxx";
            this.rbSelectPointFeatureConectedToLineFeature.UseVisualStyleBackColor = true;
            // 
            // rbSelectInputUpstreamRoofPointFeatures
            // 
            this.rbSelectInputUpstreamRoofPointFeatures.AutoSize = true;
            this.rbSelectInputUpstreamRoofPointFeatures.Location = new System.Drawing.Point(6, 29);
            this.rbSelectInputUpstreamRoofPointFeatures.Name = "rbSelectInputUpstreamRoofPointFeatures";
            this.rbSelectInputUpstreamRoofPointFeatures.Size = new System.Drawing.Size(363, 17);
            this.rbSelectInputUpstreamRoofPointFeatures.TabIndex = 10;
            this.rbSelectInputUpstreamRoofPointFeatures.Text = "Horní vstupní vrcholové bodové objekty (horní okrajové s více odtoky)";
            this.rbSelectInputUpstreamRoofPointFeatures.UseVisualStyleBackColor = true;
            // 
            // cbSelectPointFeaturesConectedToSelectedLineFeatures
            // 
            this.cbSelectPointFeaturesConectedToSelectedLineFeatures.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSelectPointFeaturesConectedToSelectedLineFeatures.FormattingEnabled = true;
            this.cbSelectPointFeaturesConectedToSelectedLineFeatures.Location = new System.Drawing.Point(282, 166);
            this.cbSelectPointFeaturesConectedToSelectedLineFeatures.Name = "cbSelectPointFeaturesConectedToSelectedLineFeatures";
            this.cbSelectPointFeaturesConectedToSelectedLineFeatures.Size = new System.Drawing.Size(90, 21);
            this.cbSelectPointFeaturesConectedToSelectedLineFeatures.TabIndex = 9;
            // 
            // rbSelectPipeConectedToNodeValve
            // 
            this.rbSelectPipeConectedToNodeValve.AutoSize = true;
            this.rbSelectPipeConectedToNodeValve.Location = new System.Drawing.Point(6, 268);
            this.rbSelectPipeConectedToNodeValve.Name = "rbSelectPipeConectedToNodeValve";
            this.rbSelectPipeConectedToNodeValve.Size = new System.Drawing.Size(245, 17);
            this.rbSelectPipeConectedToNodeValve.TabIndex = 8;
            this.rbSelectPipeConectedToNodeValve.Text = "Potrubí napojené na uzel typu uzávěr s délkou";
            this.rbSelectPipeConectedToNodeValve.UseVisualStyleBackColor = true;
            // 
            // rbSelectLineFeaturesConectedToSelectedPointFeatures
            // 
            this.rbSelectLineFeaturesConectedToSelectedPointFeatures.AutoSize = true;
            this.rbSelectLineFeaturesConectedToSelectedPointFeatures.Location = new System.Drawing.Point(6, 144);
            this.rbSelectLineFeaturesConectedToSelectedPointFeatures.Name = "rbSelectLineFeaturesConectedToSelectedPointFeatures";
            this.rbSelectLineFeaturesConectedToSelectedPointFeatures.Size = new System.Drawing.Size(267, 17);
            this.rbSelectLineFeaturesConectedToSelectedPointFeatures.TabIndex = 7;
            this.rbSelectLineFeaturesConectedToSelectedPointFeatures.Text = "Liniové prvky připojené na vybrané bodové objekty";
            this.rbSelectLineFeaturesConectedToSelectedPointFeatures.UseVisualStyleBackColor = true;
            // 
            // rbSelectPointFeaturesConectedToSelectedLineFeatures
            // 
            this.rbSelectPointFeaturesConectedToSelectedLineFeatures.AutoSize = true;
            this.rbSelectPointFeaturesConectedToSelectedLineFeatures.Location = new System.Drawing.Point(6, 167);
            this.rbSelectPointFeaturesConectedToSelectedLineFeatures.Name = "rbSelectPointFeaturesConectedToSelectedLineFeatures";
            this.rbSelectPointFeaturesConectedToSelectedLineFeatures.Size = new System.Drawing.Size(267, 17);
            this.rbSelectPointFeaturesConectedToSelectedLineFeatures.TabIndex = 6;
            this.rbSelectPointFeaturesConectedToSelectedLineFeatures.Text = "Bodové objekty připojené na vybrané liniové prvky:";
            this.rbSelectPointFeaturesConectedToSelectedLineFeatures.UseVisualStyleBackColor = true;
            // 
            // rbSelectNotConnectedFeatures
            // 
            this.rbSelectNotConnectedFeatures.AutoSize = true;
            this.rbSelectNotConnectedFeatures.Location = new System.Drawing.Point(6, 121);
            this.rbSelectNotConnectedFeatures.Name = "rbSelectNotConnectedFeatures";
            this.rbSelectNotConnectedFeatures.Size = new System.Drawing.Size(123, 17);
            this.rbSelectNotConnectedFeatures.TabIndex = 2;
            this.rbSelectNotConnectedFeatures.Text = "Nepřipojené objekty:";
            this.rbSelectNotConnectedFeatures.UseVisualStyleBackColor = true;
            // 
            // rbSelectOutputDownstreamPointFeatures
            // 
            this.rbSelectOutputDownstreamPointFeatures.AutoSize = true;
            this.rbSelectOutputDownstreamPointFeatures.Location = new System.Drawing.Point(6, 52);
            this.rbSelectOutputDownstreamPointFeatures.Name = "rbSelectOutputDownstreamPointFeatures";
            this.rbSelectOutputDownstreamPointFeatures.Size = new System.Drawing.Size(252, 17);
            this.rbSelectOutputDownstreamPointFeatures.TabIndex = 1;
            this.rbSelectOutputDownstreamPointFeatures.Text = "Dolní odtokové bodové objekty (dolní okrajové)";
            this.rbSelectOutputDownstreamPointFeatures.UseVisualStyleBackColor = true;
            // 
            // rbSelectInputUpstreamPointFeatures
            // 
            this.rbSelectInputUpstreamPointFeatures.AutoSize = true;
            this.rbSelectInputUpstreamPointFeatures.Checked = true;
            this.rbSelectInputUpstreamPointFeatures.Location = new System.Drawing.Point(6, 6);
            this.rbSelectInputUpstreamPointFeatures.Name = "rbSelectInputUpstreamPointFeatures";
            this.rbSelectInputUpstreamPointFeatures.Size = new System.Drawing.Size(307, 17);
            this.rbSelectInputUpstreamPointFeatures.TabIndex = 0;
            this.rbSelectInputUpstreamPointFeatures.TabStop = true;
            this.rbSelectInputUpstreamPointFeatures.Text = "Horní vstupní bodové objekty (horní okrajové, jeden odtok)";
            this.rbSelectInputUpstreamPointFeatures.UseVisualStyleBackColor = true;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(294, 270);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(81, 13);
            this.label1.TabIndex = 21;
            this.label1.Text = "<    00.00     [m]";
            // 
            // tpLoadSelection
            // 
            this.tpLoadSelection.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.tpLoadSelection.Controls.Add(this.btnFileOut);
            this.tpLoadSelection.Controls.Add(this.btnFileIn);
            this.tpLoadSelection.Controls.Add(this.chkSetName);
            this.tpLoadSelection.Controls.Add(this.chkSetSelected);
            this.tpLoadSelection.Controls.Add(this.gbSetName);
            this.tpLoadSelection.Controls.Add(this.lstFileIn);
            this.tpLoadSelection.ForeColor = System.Drawing.SystemColors.ControlText;
            this.tpLoadSelection.Location = new System.Drawing.Point(4, 24);
            this.tpLoadSelection.Name = "tpLoadSelection";
            this.tpLoadSelection.Padding = new System.Windows.Forms.Padding(3);
            this.tpLoadSelection.Size = new System.Drawing.Size(378, 297);
            this.tpLoadSelection.TabIndex = 1;
            this.tpLoadSelection.Text = "Načtení výběrů";
            this.tpLoadSelection.UseVisualStyleBackColor = true;
            // 
            // btnFileOut
            // 
            this.btnFileOut.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.btnFileOut.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnFileOut.Location = new System.Drawing.Point(196, 35);
            this.btnFileOut.Name = "btnFileOut";
            this.btnFileOut.Size = new System.Drawing.Size(170, 23);
            this.btnFileOut.TabIndex = 2;
            this.btnFileOut.Text = "Odstranit označené výběry";
            this.btnFileOut.Click += new System.EventHandler(this.btnFileOut_Click);
            // 
            // btnFileIn
            // 
            this.btnFileIn.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.btnFileIn.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnFileIn.Location = new System.Drawing.Point(196, 6);
            this.btnFileIn.Name = "btnFileIn";
            this.btnFileIn.Size = new System.Drawing.Size(170, 23);
            this.btnFileIn.TabIndex = 1;
            this.btnFileIn.Text = "Otevřít soubory výběrů";
            this.btnFileIn.Click += new System.EventHandler(this.btnFileIn_Click);
            // 
            // chkSetName
            // 
            this.chkSetName.AutoSize = true;
            this.chkSetName.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.chkSetName.Location = new System.Drawing.Point(201, 147);
            this.chkSetName.Name = "chkSetName";
            this.chkSetName.Size = new System.Drawing.Size(135, 17);
            this.chkSetName.TabIndex = 5;
            this.chkSetName.Text = "Zapsat název výběru ...";
            this.chkSetName.UseVisualStyleBackColor = true;
            // 
            // chkSetSelected
            // 
            this.chkSetSelected.AutoSize = true;
            this.chkSetSelected.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.chkSetSelected.Location = new System.Drawing.Point(201, 124);
            this.chkSetSelected.Name = "chkSetSelected";
            this.chkSetSelected.Size = new System.Drawing.Size(155, 17);
            this.chkSetSelected.TabIndex = 3;
            this.chkSetSelected.Text = "Nastavit prvky jako vybrané";
            this.chkSetSelected.UseVisualStyleBackColor = true;
            // 
            // gbSetName
            // 
            this.gbSetName.Controls.Add(this.rbSetNameLongProf);
            this.gbSetName.Controls.Add(this.rbSetNameNew);
            this.gbSetName.Controls.Add(this.rbSetNamePoznamka);
            this.gbSetName.Controls.Add(this.txtSetName);
            this.gbSetName.Location = new System.Drawing.Point(196, 147);
            this.gbSetName.Name = "gbSetName";
            this.gbSetName.Size = new System.Drawing.Size(170, 121);
            this.gbSetName.TabIndex = 4;
            this.gbSetName.TabStop = false;
            // 
            // rbSetNameLongProf
            // 
            this.rbSetNameLongProf.AutoSize = true;
            this.rbSetNameLongProf.Enabled = false;
            this.rbSetNameLongProf.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.rbSetNameLongProf.Location = new System.Drawing.Point(6, 23);
            this.rbSetNameLongProf.Name = "rbSetNameLongProf";
            this.rbSetNameLongProf.Size = new System.Drawing.Size(121, 17);
            this.rbSetNameLongProf.TabIndex = 0;
            this.rbSetNameLongProf.Text = "... jako definice řadu";
            this.rbSetNameLongProf.UseVisualStyleBackColor = true;
            // 
            // rbSetNameNew
            // 
            this.rbSetNameNew.AutoSize = true;
            this.rbSetNameNew.Enabled = false;
            this.rbSetNameNew.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.rbSetNameNew.Location = new System.Drawing.Point(6, 69);
            this.rbSetNameNew.Name = "rbSetNameNew";
            this.rbSetNameNew.Size = new System.Drawing.Size(113, 17);
            this.rbSetNameNew.TabIndex = 2;
            this.rbSetNameNew.Text = "... do nového pole:";
            this.rbSetNameNew.UseVisualStyleBackColor = true;
            // 
            // rbSetNamePoznamka
            // 
            this.rbSetNamePoznamka.AutoSize = true;
            this.rbSetNamePoznamka.Checked = true;
            this.rbSetNamePoznamka.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.rbSetNamePoznamka.Location = new System.Drawing.Point(6, 46);
            this.rbSetNamePoznamka.Name = "rbSetNamePoznamka";
            this.rbSetNamePoznamka.Size = new System.Drawing.Size(134, 17);
            this.rbSetNamePoznamka.TabIndex = 1;
            this.rbSetNamePoznamka.TabStop = true;
            this.rbSetNamePoznamka.Text = "... do pole \"Poznámka\"";
            this.rbSetNamePoznamka.UseVisualStyleBackColor = true;
            // 
            // txtSetName
            // 
            this.txtSetName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtSetName.Enabled = false;
            this.txtSetName.Location = new System.Drawing.Point(5, 92);
            this.txtSetName.Name = "txtSetName";
            this.txtSetName.Size = new System.Drawing.Size(156, 20);
            this.txtSetName.TabIndex = 3;
            // 
            // lstFileIn
            // 
            this.lstFileIn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lstFileIn.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.lstFileIn.FormattingEnabled = true;
            this.lstFileIn.ItemHeight = 20;
            this.lstFileIn.Location = new System.Drawing.Point(6, 6);
            this.lstFileIn.Name = "lstFileIn";
            this.lstFileIn.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.lstFileIn.Size = new System.Drawing.Size(184, 262);
            this.lstFileIn.TabIndex = 0;
            this.lstFileIn.DrawItem += new System.Windows.Forms.DrawItemEventHandler(this.lstFileIn_DrawItem);
            // 
            // tpSaveSelection
            // 
            this.tpSaveSelection.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.tpSaveSelection.Controls.Add(this.rbSaveSelectionAll);
            this.tpSaveSelection.Controls.Add(this.rbSaveSelectionNode);
            this.tpSaveSelection.Controls.Add(this.rbSaveSelectionWaterMain);
            this.tpSaveSelection.Controls.Add(this.rbSaveSelectionPipe);
            this.tpSaveSelection.Location = new System.Drawing.Point(4, 24);
            this.tpSaveSelection.Name = "tpSaveSelection";
            this.tpSaveSelection.Padding = new System.Windows.Forms.Padding(3);
            this.tpSaveSelection.Size = new System.Drawing.Size(378, 297);
            this.tpSaveSelection.TabIndex = 2;
            this.tpSaveSelection.Text = "Uložení výběrů";
            this.tpSaveSelection.UseVisualStyleBackColor = true;
            // 
            // rbSaveSelectionAll
            // 
            this.rbSaveSelectionAll.AutoSize = true;
            this.rbSaveSelectionAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.rbSaveSelectionAll.Location = new System.Drawing.Point(6, 52);
            this.rbSaveSelectionAll.Name = "rbSaveSelectionAll";
            this.rbSaveSelectionAll.Size = new System.Drawing.Size(314, 17);
            this.rbSaveSelectionAll.TabIndex = 4;
            this.rbSaveSelectionAll.Text = "kompletní výběr (včetně uzávěrů a čerpadel, uzlových vtoků)";
            this.rbSaveSelectionAll.UseVisualStyleBackColor = true;
            // 
            // rbSaveSelectionNode
            // 
            this.rbSaveSelectionNode.AutoSize = true;
            this.rbSaveSelectionNode.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.rbSaveSelectionNode.Location = new System.Drawing.Point(6, 6);
            this.rbSaveSelectionNode.Name = "rbSaveSelectionNode";
            this.rbSaveSelectionNode.Size = new System.Drawing.Size(42, 17);
            this.rbSaveSelectionNode.TabIndex = 3;
            this.rbSaveSelectionNode.Text = "uzly";
            this.rbSaveSelectionNode.UseVisualStyleBackColor = true;
            // 
            // rbSaveSelectionWaterMain
            // 
            this.rbSaveSelectionWaterMain.AutoSize = true;
            this.rbSaveSelectionWaterMain.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.rbSaveSelectionWaterMain.Location = new System.Drawing.Point(6, 75);
            this.rbSaveSelectionWaterMain.Name = "rbSaveSelectionWaterMain";
            this.rbSaveSelectionWaterMain.Size = new System.Drawing.Size(86, 17);
            this.rbSaveSelectionWaterMain.TabIndex = 1;
            this.rbSaveSelectionWaterMain.Text = "definice řadů";
            this.rbSaveSelectionWaterMain.UseVisualStyleBackColor = true;
            // 
            // rbSaveSelectionPipe
            // 
            this.rbSaveSelectionPipe.AutoSize = true;
            this.rbSaveSelectionPipe.Checked = true;
            this.rbSaveSelectionPipe.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.rbSaveSelectionPipe.Location = new System.Drawing.Point(6, 29);
            this.rbSaveSelectionPipe.Name = "rbSaveSelectionPipe";
            this.rbSaveSelectionPipe.Size = new System.Drawing.Size(58, 17);
            this.rbSaveSelectionPipe.TabIndex = 0;
            this.rbSaveSelectionPipe.TabStop = true;
            this.rbSaveSelectionPipe.Text = "potrubí";
            this.rbSaveSelectionPipe.UseVisualStyleBackColor = true;
            // 
            // rbSelectNodesConectedToSelectedNodeInflows
            // 
            this.rbSelectNodesConectedToSelectedNodeInflows.AutoSize = true;
            this.rbSelectNodesConectedToSelectedNodeInflows.Location = new System.Drawing.Point(6, 75);
            this.rbSelectNodesConectedToSelectedNodeInflows.Name = "rbSelectNodesConectedToSelectedNodeInflows";
            this.rbSelectNodesConectedToSelectedNodeInflows.Size = new System.Drawing.Size(211, 17);
            this.rbSelectNodesConectedToSelectedNodeInflows.TabIndex = 25;
            this.rbSelectNodesConectedToSelectedNodeInflows.Text = "Uzly připojené na vybrané uzlové vtoky";
            this.rbSelectNodesConectedToSelectedNodeInflows.UseVisualStyleBackColor = true;
            // 
            // sellaTiaObvebexSelection
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(396, 395);
            this.Controls.Add(this.tcTab);
            this.Controls.Add(this.TableLayoutPanel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "sellaTiaObvebexSelection";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Výběry dat";
            this.Load += new System.EventHandler(this.sellaTiaObvebexSelection_Load);
            this.Shown += new System.EventHandler(this.sellaTiaObvebexSelection_Shown);
            this.TableLayoutPanel1.ResumeLayout(false);
            this.tcTab.ResumeLayout(false);
            this.tpDoSelection.ResumeLayout(false);
            this.tpDoSelection.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.nudSelectPipeConectedToNodeValve)).EndInit();
            this.tpLoadSelection.ResumeLayout(false);
            this.tpLoadSelection.PerformLayout();
            this.gbSetName.ResumeLayout(false);
            this.gbSetName.PerformLayout();
            this.tpSaveSelection.ResumeLayout(false);
            this.tpSaveSelection.PerformLayout();
            this.ResumeLayout(false);

        }
        #endregion
    }
}
