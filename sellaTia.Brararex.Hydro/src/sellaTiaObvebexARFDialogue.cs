/*
 * Runs a five-page wizard that turns rain-gauge time series into ARF points, isolines and
 * catchment scale factors. It clears four working tables, builds direction vectors from one
 * examined gauge to the compared gauges, and picks storm events from the examined series. It then
 * pairs those events with events at each compared gauge and writes event and depth rows. Each
 * handler reads the fields filled by earlier handlers, and only the next button is enabled after a
 * step succeeds, so the steps can only run in order. The calculations and table writes go through
 * static methods of sellaTiaObvebexARF, while this form holds the state between steps.
 */
namespace sellaTia.Brararex.Hydro
{
    using sellaTia.Common;
    using zedgraph = ZedGraph;
    using System.Collections.Generic;
    using System;
    using System.Data;
    using System.Drawing;
    using System.Windows.Forms;
    using sellaTia.TypeLib;


    /// <summary>
    /// This wizard runs in a fixed order: clear tables, direction vectors, examined gauge events,
    /// pairing with neighbouring gauges, ARF points and isolines, and finally catchment scale
    /// factors. Each page and button opens only after the previous step has finished.
    /// </summary>
    public class sellaTiaObvebexARFDialogue : Form
    {
        #region "Code managed by sellaTia"
        /// <summary>
        /// The lists below are parallel. Gauge j in list_of_compared_rain_gauges matches entry j in
        /// list_of_compared_ppList, in the compared event lists and in the paired lists. Each Point
        /// holds the start index (X) and end index (Y) of one event in the matching PointPairList.
        /// </summary>
        private sellaTia.TypeLib.IFeature examinated_rain_gauge = null;
        /// <summary>
        /// Series of the examined gauge, filled by btnLoadExaminatedTS_Click. Each point's X is
        /// read as an OLE Automation date through DateTime.FromOADate, and every event Point
        /// indexes into this list.
        /// </summary>
        private ZedGraph.PointPairList examinated_ppList = null;
        /// <summary>
        /// Built by the gap filter in btnSelectEvents_Click, then narrowed by the length and volume
        /// filters and by Delete key presses. Its count sets how many rows both save steps write.
        /// </summary>
        private List<Point> examinated_event_start_end_indexes_list = null;
        /// <summary>
        /// Filled from the current selection in btnListOfSelectedRaingauges_Click. The examined
        /// gauge is then removed from it, and every j-indexed list below is built after that
        /// removal.
        /// </summary>
        private List<sellaTia.TypeLib.IFeature> list_of_compared_rain_gauges = null;
        private List<zedgraph.PointPairList> list_of_compared_ppList = null;
        private List<List<Point>> list_of_compared_event_start_end_indexes_list = null;
        /// <summary>
        /// Filled by btnEvaluatePairedTS_Click. btnSavePairedEvents_Click reads it as [j][i], where
        /// i is the position of an examined event.
        /// </summary>
        private List<List<Point>> list_of_paired_event_start_end_indexes_list = null;

        /// <summary>
        /// InitializeComponent never assigns this container, so it stays null and Dispose skips it.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
        internal System.Windows.Forms.Button bApply;
        internal System.Windows.Forms.Button bCancel;
        private System.Windows.Forms.ProgressBar pbShowProgress;
        private System.Windows.Forms.TabPage tabPage4;
        private System.Windows.Forms.TabPage tabPage3;
        internal System.Windows.Forms.Button btnSavePairedEvents;
        internal System.Windows.Forms.Button btnEvaluatePairedTS;
        private System.Windows.Forms.GroupBox gbPairedTS;
        internal System.Windows.Forms.Button btnLoadPairedTS;
        private System.Windows.Forms.ListBox lbPairedTS;
        private System.Windows.Forms.TabPage tabPage2;
        internal System.Windows.Forms.Button btnSaveSelectedEvents;
        private System.Windows.Forms.GroupBox gbLoadExaminatedTS;
        internal System.Windows.Forms.Button btnLoadExaminatedTS;
        private System.Windows.Forms.ListBox lbSelectedEvents;
        private System.Windows.Forms.GroupBox gbSelectedEvents;
        internal System.Windows.Forms.Button btnSelectEvents;
        private System.Windows.Forms.CheckBox cbVolumeValue;
        private System.Windows.Forms.TextBox tbVolumeValue;
        private System.Windows.Forms.CheckBox cbLengthValue;
        private System.Windows.Forms.TextBox tbLengthValue;
        private System.Windows.Forms.Label lblGapValue;
        private System.Windows.Forms.TextBox tbGapValue;
        private System.Windows.Forms.TabPage tabPage1;
        internal System.Windows.Forms.Button btnCreateDirectionalVectors;
        private System.Windows.Forms.GroupBox gbExaminatedRaingauge;
        internal System.Windows.Forms.Button btnExaminatedRaingauge;
        internal System.Windows.Forms.TextBox txtExaminatedRaingauge;
        private System.Windows.Forms.GroupBox gbListOfSelectedRaingauges;
        internal System.Windows.Forms.Button btnListOfSelectedRaingauges;
        private System.Windows.Forms.ListBox lbListOfSelectedRaingauges;
        private System.Windows.Forms.TabPage tabPage0;
        internal System.Windows.Forms.Button btnClearTables;
        private System.Windows.Forms.Label lblAlert;
        private System.Windows.Forms.CheckBox cbDeleteRecordsInTableARFPoints;
        private System.Windows.Forms.CheckBox cbDeleteRecordsInTableStormEventsData;
        private System.Windows.Forms.CheckBox cbDeleteRecordsInTableStormEvents;
        private System.Windows.Forms.CheckBox cbDeleteRecordsInTableDirectionVectors;
        private System.Windows.Forms.TabControl tcTab;
        private System.Windows.Forms.GroupBox gbCreateARFPoints;
        private System.Windows.Forms.RadioButton rbCreateARFPointsAverage;
        private System.Windows.Forms.RadioButton rbCreateARFPointsAllEvents;
        internal System.Windows.Forms.Button btnCreateARFPoints;
        internal System.Windows.Forms.Button btnScaleFactorForCatchments;
        private System.Windows.Forms.GroupBox gbCreateARFIsolines;
        private System.Windows.Forms.RadioButton rbCreateARFIsolinesAverage;
        private System.Windows.Forms.RadioButton rbCreateARFIsolinesAllPoints;
        internal System.Windows.Forms.Button btnCreateARFIsolines;
        internal System.Windows.Forms.Button btnIdentifyEventsOfPairedTS;
        private System.Windows.Forms.ListBox lbARFIsolinesTables;
        private System.Windows.Forms.ListBox lbARFPointsEvents;
        private System.Windows.Forms.GroupBox gbEvaluatePairedTS;
        private System.Windows.Forms.Label lblEvaluatePairedTS;
        private System.Windows.Forms.TextBox tbEvaluatePairedTS;

        public sellaTiaObvebexARFDialogue()
        {
            // Builds all five pages inside tcTab. The Load handler then strips this down to the
            // first page.
            InitializeComponent();
        }

        private void sellaTiaObvebexARFDialogue_Load(object sender, System.EventArgs e)
        {
            // UpdateLanguageOfForm runs before SetDialogueInitialState, so the Apply text assigned
            // there from "prompt_next" is the one left on the button.
            sellaTiaObvebexMain.UpdateLanguageOfForm(this);
            SetDialogueInitialState();
        }

        #endregion

        #region "Events managed by operator"

        /// <summary>
        /// Moves from the current page to the next one and enables only the first step button on
        /// the new page. When tabPage4 is selected no branch matches, so there is no page after the
        /// last one.
        /// </summary>
        private void bApply_Click(System.Object sender, System.EventArgs e)
        {
            if (tcTab.SelectedTab == tabPage0)
            {
                // The next page is added and selected before the current one is removed, so the
                // tab control never has zero pages. Apply stays disabled until the last step on
                // the new page finishes.
                tcTab.TabPages.Add(tabPage1);
                tcTab.SelectedTab = tabPage1;
                tcTab.TabPages.Remove(tabPage0);
                bApply.Enabled = false;
                btnListOfSelectedRaingauges.Enabled = true;
            }
            else if (tcTab.SelectedTab == tabPage1)
            {
                tcTab.TabPages.Add(tabPage2);
                tcTab.SelectedTab = tabPage2;
                tcTab.TabPages.Remove(tabPage1);
                bApply.Enabled = false;
                btnLoadExaminatedTS.Enabled = true;
            }
            else if (tcTab.SelectedTab == tabPage2)
            {
                tcTab.TabPages.Add(tabPage3);
                tcTab.SelectedTab = tabPage3;
                tcTab.TabPages.Remove(tabPage2);
                bApply.Enabled = false;
                btnLoadPairedTS.Enabled = true;
            }
            else if (tcTab.SelectedTab == tabPage3)
            {
                tcTab.TabPages.Add(tabPage4);
                tcTab.SelectedTab = tabPage4;
                tcTab.TabPages.Remove(tabPage3);
                bApply.Enabled = false;
                btnCreateARFPoints.Enabled = true;
            }
        }

        /// <summary>
        /// Rows already added to tables by earlier steps are not removed here.
        /// </summary>
        private void bCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        // krok 1: mazani v tabulkach
        private void btnClearTables_Click(System.Object sender, System.EventArgs e)
        {
            // The check boxes start checked and disabled, and no shown code changes them, so all
            // four tables are cleared. The button is then disabled, so this runs only once.
            if (cbDeleteRecordsInTableDirectionVectors.Checked)
                sellaTiaObvebexARF.DeleteAllRecordsInTable("rg_direction_vectors");
            if (cbDeleteRecordsInTableStormEvents.Checked)
                sellaTiaObvebexARF.DeleteAllRecordsInTable("rg_storm_events");
            if (cbDeleteRecordsInTableStormEventsData.Checked)
                sellaTiaObvebexARF.DeleteAllRecordsInTable("rg_storm_events_data");
            if (cbDeleteRecordsInTableARFPoints.Checked)
                sellaTiaObvebexARF.DeleteAllRecordsInTable("rg_arf_points");

            // Disabling the button stops the tables from being cleared again once later steps have
            // written rows into them.
            this.btnClearTables.Enabled = false;
            this.bApply.Enabled = true;
        }

        // krok 2: pripraveni seznamu posuzovanych a sousednich srazkomeru
        private void btnListOfSelectedRaingauges_Click(object sender, EventArgs e)
        {
            // The list box is emptied first, so a retry after a failed selection does not show
            // stale entries.
            lbListOfSelectedRaingauges.Items.Clear();

            list_of_compared_rain_gauges = sellaTiaObvebexARF.GetListOfSelectedRainGauges();
            // A null or empty selection leaves the step open, and the next button stays disabled.
            if (list_of_compared_rain_gauges != null)
            {
                if (list_of_compared_rain_gauges.Count > 0)
                {
                    int itemCount = list_of_compared_rain_gauges.Count;
                    for (int i = 0; i < itemCount; i++)
                    {
                        // The list box shows each gauge's sellaTiaID in list order, which is also
                        // the order used by every j index later.
                        lbListOfSelectedRaingauges.Items.Add(list_of_compared_rain_gauges[i].sellaTiaID);
                    }

                    btnListOfSelectedRaingauges.Enabled = false;
                    btnExaminatedRaingauge.Enabled = true;
                }
            }
        }

        // krok 3: pripraveni seznamu posuzovaneho srazkomeru
        private void btnExaminatedRaingauge_Click(object sender, EventArgs e)
        {
            string rgSellatiaId = string.Empty;
            sellaTiaList dialog = new sellaTiaList();
            dialog.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("title_investigated_raingauge_selection");
            // Only the compared gauges are offered, so the examined gauge is always one of the
            // selected gauges.
            dialog.ListData_SellaTiaIDsOfListOfFeatures(list_of_compared_rain_gauges);
            dialog.ShowDialog(sellaTiaObvebexMain.sellaTiaService.GetMainForm());
            if (dialog.DialogResult == DialogResult.OK)
            {
                // If the dialog is cancelled or nothing is chosen, rgSellatiaId stays empty. In
                // that case the step completes only if GetRainGaugeByName returns a gauge.
                if (dialog.SelectedSellatiaID.Length > 0)
                    rgSellatiaId = dialog.SelectedSellatiaID;
            }
            // ShowDialog does not dispose the form it shows, so it is closed and disposed here
            // after SelectedSellatiaID has been read.
            dialog.Close();
            dialog.Dispose();

            this.txtExaminatedRaingauge.Text = rgSellatiaId;
            // The text box shows the chosen id even if this lookup returns null. In that case the
            // step stays open and the button can be pressed again.
            examinated_rain_gauge = sellaTiaObvebexARF.GetRainGaugeByName(rgSellatiaId);

            if (examinated_rain_gauge != null)
            {
                // The examined gauge is removed from the compared list so it is never paired with
                // itself or given a direction vector to itself.
                if (list_of_compared_rain_gauges.Contains(examinated_rain_gauge))
                {
                    list_of_compared_rain_gauges.Remove(examinated_rain_gauge);
                }

                btnExaminatedRaingauge.Enabled = false;
                btnCreateDirectionalVectors.Enabled = true;
            }
        }

        // krok 4: vytvoreni smerovych vektoru
        private void btnCreateDirectionalVectors_Click(object sender, EventArgs e)
        {
            // The wizard advances only when vector creation reports success. Otherwise this button
            // stays enabled so the step can be retried.
            if (sellaTiaObvebexARF.CreateDirectionVectors(list_of_compared_rain_gauges, examinated_rain_gauge))
            {
                this.btnCreateDirectionalVectors.Enabled = false;
                this.bApply.Enabled = true;
            }
        }

        // krok 5: nacitani casove rady posuzovaneho srazkomeru
        private void btnLoadExaminatedTS_Click(object sender, EventArgs e)
        {
            // The examined series must load and contain points before event selection is offered.
            examinated_ppList = sellaTiaObvebexARF.FillListOfStormEvents(examinated_rain_gauge);

            // A null series and an empty series both keep this step open.
            if (examinated_ppList != null)
            {
                if (examinated_ppList.Count > 0)
                {
                    this.btnLoadExaminatedTS.Enabled = false;
                    this.btnSelectEvents.Enabled = true;
                }
            }
        }

        // krok 6: vyber dotycnych udalosti
        private void btnSelectEvents_Click(object sender, System.EventArgs e)
        {
            lbSelectedEvents.Items.Clear();

            // TryParse accepts any integer, including zero or a negative number. Only non-numeric
            // text stops the step.
            int min_time_gap = 0;
            // A value that cannot be parsed stops the step.
            if (!int.TryParse(tbGapValue.Text, out min_time_gap)) {
                MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_min_time_gap_issue"), sellaTiaObvebexMain.UpdateLanguageOfTextItem("title_attention"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return;
            }            
            // A value of -1 turns this filter off. It stays -1 when the box is unchecked.
            int min_event_length = -1;
            // When the box is unchecked, the && short-circuits, so the text is never parsed and
            // invalid text there is ignored.
            if (cbLengthValue.Checked && !int.TryParse(tbLengthValue.Text, out min_event_length))
            {
                MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_min_event_length_issue"), sellaTiaObvebexMain.UpdateLanguageOfTextItem("title_attention"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return;
            }
            // float.TryParse uses the current culture, so the decimal separator expected in the
            // volume box follows the system settings.
            float min_event_volume = -1;
            if (cbVolumeValue.Checked && !float.TryParse(tbVolumeValue.Text, out min_event_volume))
            {
                MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_min_event_volume_issue"), sellaTiaObvebexMain.UpdateLanguageOfTextItem("title_attention"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return;
            }

            // The gap box is in minutes and is multiplied by 60 before the call, so the default 15
            // becomes 900.
            examinated_event_start_end_indexes_list = sellaTiaObvebexARF.IdentifyEventsInTS_ByNonZeroValueAndGap(examinated_ppList, min_time_gap * 60);
            // The filters run in order: gap, then length, then volume. Each one narrows the same
            // list in place through ref.
            if (examinated_event_start_end_indexes_list.Count > 0 && min_event_length > -1)
            {
                // The length box is also in minutes and is multiplied by 60, so the default 5
                // becomes 300.
                sellaTiaObvebexARF.CheckAndUpdateEventsInTS_ByEventLength(examinated_ppList, min_event_length * 60, ref examinated_event_start_end_indexes_list);
            }
            if (examinated_event_start_end_indexes_list.Count > 0 && min_event_volume > -1)
            {
                // The box is in mm and is scaled by 1000 before the call, so 4 becomes 4000.
                sellaTiaObvebexARF.CheckAndUpdateEventsInTS_ByEventVolume(examinated_ppList, sellaTiaObvebexARF.enumValueTimeSeriesType.MeanStep, min_event_volume * 1000f, ref examinated_event_start_end_indexes_list);
            }
            // Nothing is listed, and the step stays open, when every event has been filtered out.
            if (examinated_event_start_end_indexes_list.Count == 0)
            {
                MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_no_matching_events_identified"), sellaTiaObvebexMain.UpdateLanguageOfTextItem("title_attention"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return;
            }

            // Entries are added in the same order as the event index list, which lets the Delete
            // handler remove the same position from both.
            int item_count = examinated_event_start_end_indexes_list.Count;
            for (int i = 0; i < item_count; i++)
            {
                // Each entry shows the start and end times, taken from the X of the event's start
                // point and end point and formatted as day.month.year hour:minute.
                lbSelectedEvents.Items.Add(
                    String.Format(
                        "{0:dd.MM.yyyy HH:mm} / {1:dd.MM.yyyy HH:mm}",
                        DateTime.FromOADate(examinated_ppList[examinated_event_start_end_indexes_list[i].X].X),
                        DateTime.FromOADate(examinated_ppList[examinated_event_start_end_indexes_list[i].Y].X)
                    )
                );
            }

            // After a successful run the filters cannot be applied again. Manual Delete edits
            // remain possible until the events are saved.
            btnSelectEvents.Enabled = false;
            btnSaveSelectedEvents.Enabled = true;

        }

        // krok 6b: uprava manualni - vyber dotycnych udalosti
        private void lbSelectedEvents_KeyUp(object sender, KeyEventArgs e)
        {
            // Both conditions are needed: RemoveAt below needs a valid selected index.
            if (lbSelectedEvents.Items.Count > 0 && lbSelectedEvents.SelectedIndex > -1) {
                if (e.KeyCode == Keys.Delete)
                {
                    int index = lbSelectedEvents.SelectedIndex;
                    DialogResult result = MessageBox.Show(
                        string.Format(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_delete_events_question"), lbSelectedEvents.SelectedItem.ToString()), 
                        sellaTiaObvebexMain.UpdateLanguageOfTextItem("title_attention"), 
                        MessageBoxButtons.YesNo, MessageBoxIcon.Question
                    );
                    if (result == DialogResult.Yes)
                    {
                        // The list box and the event index list share positions. Both must lose
                        // the same index, or the events shown would no longer match the events
                        // saved.
                        examinated_event_start_end_indexes_list.RemoveAt(index);
                        lbSelectedEvents.Items.RemoveAt(index);
                        lbSelectedEvents.Refresh();
                        // Selection is cleared, so a second Delete press needs a new, deliberate
                        // selection.
                        lbSelectedEvents.SelectedIndex = -1;
                    }
                }
            }
        }

        // krok 8: uloz vyber
        private void btnSaveSelectedEvents_Click(object sender, System.EventArgs e)
        {
            // If get_Table returns null, nothing is written and this step stays open.
            IFeatureTable storm_events = sellaTiaObvebexMain.sellaTiaService.get_Table("rg_storm_events");
            if (storm_events != null)
            {
                // One row is added per selected event, after any manual deletions made in the list
                // box.
                int item_count = examinated_event_start_end_indexes_list.Count;
                for (int i = 0; i < item_count; i++)
                {
                    // NewRow only creates a row with the table's columns. The row becomes part of
                    // the table at Rows.Add below.
                    DataRow dbRow = storm_events.DataTable.NewRow();
                    // The id is gauge id + "_" + start day (yyyyMMdd) + "_" + start time (HHmm).
                    // Two events at one gauge that start in the same minute would get the same id.
                    dbRow["event_id"] = String.Format(
                        "{0}_{1:yyyyMMdd}_{1:HHmm}",
                        examinated_rain_gauge.sellaTiaID,
                        DateTime.FromOADate(examinated_ppList[examinated_event_start_end_indexes_list[i].X].X)
                    );
                    // This is the same start time that goes into event_id, so the id and
                    // start_date always agree.
                    dbRow["start_date"] = DateTime.FromOADate(examinated_ppList[examinated_event_start_end_indexes_list[i].X].X);
                    dbRow["end_date"] = DateTime.FromOADate(examinated_ppList[examinated_event_start_end_indexes_list[i].Y].X);
                    storm_events.DataTable.Rows.Add(dbRow);
                }

                // Disabling the button stops the same events from being added to rg_storm_events
                // twice.
                this.btnSaveSelectedEvents.Enabled = false;
                this.bApply.Enabled = true;
            }
        }

        // krok 9: nacitani casovych rad sousednich (parovanych) srazkomeru
        private void btnLoadPairedTS_Click(object sender, System.EventArgs e)
        {
            lbPairedTS.Items.Clear();

            // A fresh list is built each time, so its count always equals the number of compared
            // gauges at the moment of loading.
            list_of_compared_ppList = new List<zedgraph.PointPairList>();
            int item_count = list_of_compared_rain_gauges.Count;
            for (int i = 0; i < item_count; i++)
            {
                // Uses the same loader as the examined gauge, so compared series have the same
                // point layout.
                zedgraph.PointPairList ppList = sellaTiaObvebexARF.FillListOfStormEvents(list_of_compared_rain_gauges[i]);
                // The series is added even when it is null, so its index keeps matching
                // list_of_compared_rain_gauges.
                list_of_compared_ppList.Add(ppList);
                lbPairedTS.Items.Add(list_of_compared_rain_gauges[i].sellaTiaID);
            }

            btnLoadPairedTS.Enabled = false;
            btnIdentifyEventsOfPairedTS.Enabled = true;
        }

        // krok 10: identifikace udalosti v parovanych srazkomerech
        private void btnIdentifyEventsOfPairedTS_Click(object sender, System.EventArgs e)
        {
            // The same list box is reused, and now shows an event count per gauge instead of the
            // bare ids.
            lbPairedTS.Items.Clear();

            int min_time_gap = 0;
            // This reads the same gap box as event selection, so compared series are split with
            // the same gap rule. The length and volume filters are not applied to compared gauges.
            if (!int.TryParse(tbGapValue.Text, out min_time_gap)) {
                MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_min_time_gap_issue"), sellaTiaObvebexMain.UpdateLanguageOfTextItem("title_attention"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return;
            }

            list_of_compared_event_start_end_indexes_list = new List<List<Point>>();
            int item_count = list_of_compared_rain_gauges.Count;
            for (int i = 0; i < item_count; i++)
            {
                // identifikace udalosti kandidatu
                List<Point> event_start_end_indexes_list = sellaTiaObvebexARF.IdentifyEventsInTS_ByNonZeroValueAndGap(list_of_compared_ppList[i], min_time_gap * 60);
                list_of_compared_event_start_end_indexes_list.Add(event_start_end_indexes_list);
                lbPairedTS.Items.Add(String.Format("{0} - {1} událostí", list_of_compared_rain_gauges[i].sellaTiaID, event_start_end_indexes_list.Count));
            }

            btnIdentifyEventsOfPairedTS.Enabled = false;
            btnEvaluatePairedTS.Enabled = true;
        }

        private void btnEvaluatePairedTS_Click(object sender, System.EventArgs e)
        {
            lbPairedTS.Items.Clear();

            int max_max_time_gap_between_paired_events = 0;
            // Unlike the gap boxes, this value in minutes is passed on without the ×60 scaling.
            if (!int.TryParse(tbEvaluatePairedTS.Text, out max_max_time_gap_between_paired_events)) {
                MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_max_time_gap_issue"), sellaTiaObvebexMain.UpdateLanguageOfTextItem("title_attention"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return;
            }
            
            // zastupne srazkomery
            list_of_paired_event_start_end_indexes_list = new List<List<Point>>();
            // The loop runs over the compared series, whose count and order match
            // list_of_compared_rain_gauges.
            int item_count = list_of_compared_ppList.Count;
            for (int i = 0; i < item_count; i++)
            {
                // As btnSavePairedEvents_Click reads the result, it holds one Point per examined
                // event. That Point indexes the start and end in the compared series, with an X of
                // -1 when no partner was found.
                List<Point> paired_event_start_end_indexes_list = sellaTiaObvebexARF.FindPairsOfEventsInTS(
                    examinated_ppList,
                    examinated_event_start_end_indexes_list,
                    list_of_compared_ppList[i],
                    list_of_compared_event_start_end_indexes_list[i],
                    sellaTiaObvebexARF.enumValueTimeSeriesType.MeanStep,
                    max_max_time_gap_between_paired_events
                );
                if (paired_event_start_end_indexes_list != null)
                {
                    // Shows the gauge id, the number of Points returned and the translated
                    // "prompt_events" text.
                    lbPairedTS.Items.Add(string.Format("{0} - {1} {2}", list_of_compared_rain_gauges[i].sellaTiaID, paired_event_start_end_indexes_list.Count, sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_events")));
                }
                else
                {
                    lbPairedTS.Items.Add(string.Format("{0} - NULL", list_of_compared_rain_gauges[i].sellaTiaID));
                }
                // A null result is still added so that index j stays aligned with the gauges. Such
                // a gauge appears as "NULL" in the list.
                list_of_paired_event_start_end_indexes_list.Add(paired_event_start_end_indexes_list);
            }

            btnEvaluatePairedTS.Enabled = false;
            btnSavePairedEvents.Enabled = true;
        }

        private void btnSavePairedEvents_Click(object sender, System.EventArgs e)
        {
            // If this table cannot be obtained, no rows are written and the step stays open.
            IFeatureTable rain_gauge_storm_events_data = sellaTiaObvebexMain.sellaTiaService.get_Table("rg_storm_events_data");
            if (rain_gauge_storm_events_data != null)
            {
                // These locals are reused for every row written below, and each one is overwritten
                // before it is used.
                string event_id = string.Empty;
                double rainfall_volume = 0;
                double _sTime = 0;
                double sTime=0;
                DateTime start_date;
                DateTime end_date;
                
                // The event count is taken after any manual deletions, so it matches the rows
                // written to rg_storm_events.
                int item_count = examinated_event_start_end_indexes_list.Count;
                int compared_rg_count = list_of_compared_rain_gauges.Count;
                // Each examined event writes one row for the examined gauge and then one row per
                // compared gauge, so 10 events and 4 compared gauges give 50 rows. They are all
                // tied together by the same event_id.
                for (int i = 0; i < item_count; i++)
                {
                    // puvodni srazkomer
                    event_id = string.Format(
                        "{0}_{1:yyyyMMdd}_{1:HHmm}",
                        examinated_rain_gauge.sellaTiaID,
                        DateTime.FromOADate(examinated_ppList[examinated_event_start_end_indexes_list[i].X].X)
                    );
                    DataRow dbRow = rain_gauge_storm_events_data.DataTable.NewRow();
                    dbRow["event_id"] = event_id;
                    // The examined gauge's own row comes first for each event, followed by one row
                    // per compared gauge.
                    dbRow["rain_gauge"] = examinated_rain_gauge.sellaTiaID;
                    start_date = DateTime.FromOADate(examinated_ppList[examinated_event_start_end_indexes_list[i].X].X);
                    dbRow["start_date"] = start_date;
                    end_date = DateTime.FromOADate(examinated_ppList[examinated_event_start_end_indexes_list[i].Y].X);
                    dbRow["end_date"] = end_date;
                    // The volume is passed by ref, so it is reset before every call. The result is
                    // divided by 1000, which undoes the ×1000 scaling used for the volume filter.
                    // For example, 4000 is stored as 4 (mm).
                    rainfall_volume = 0;
                    // The event's start and end indexes bound the range that AnalyseEventInTS
                    // works over, and its total comes back through rainfall_volume.
                    sellaTiaObvebexARF.AnalyseEventInTS(examinated_ppList, sellaTiaObvebexARF.enumValueTimeSeriesType.MeanStep, examinated_event_start_end_indexes_list[i].X, examinated_event_start_end_indexes_list[i].Y, ref rainfall_volume, ref sTime, ref _sTime);
                    dbRow["rainfall_depth"] = (float)(rainfall_volume / 1000);
                    rain_gauge_storm_events_data.DataTable.Rows.Add(dbRow);

                    // ostatni srazkomery
                    for (int j = 0; j < compared_rg_count; j++)
                    {
                        // The row is created for every compared gauge, even one without a paired
                        // event, so each event_id has one row per gauge.
                        dbRow = rain_gauge_storm_events_data.DataTable.NewRow();
                        dbRow["event_id"] = event_id;
                        dbRow["rain_gauge"] = list_of_compared_rain_gauges[j].sellaTiaID;
                        // Indexed [compared gauge][examined event]. An X of -1 means that gauge
                        // has no partner for this event, so the row keeps the shared event_id but
                        // gets no dates and a depth of 0.
                        if (list_of_paired_event_start_end_indexes_list[j][i].X != -1)
                        {
                            // The paired Point indexes into compared series j, not the examined
                            // series.
                            start_date = DateTime.FromOADate(list_of_compared_ppList[j][list_of_paired_event_start_end_indexes_list[j][i].X].X);
                            dbRow["start_date"] = start_date;
                            end_date = DateTime.FromOADate(list_of_compared_ppList[j][list_of_paired_event_start_end_indexes_list[j][i].Y].X);
                            dbRow["end_date"] = end_date;
                            rainfall_volume = 0;
                            // rainfall_volume was reset just above, so this total belongs only to
                            // the paired event of gauge j.
                            sellaTiaObvebexARF.AnalyseEventInTS(list_of_compared_ppList[j], sellaTiaObvebexARF.enumValueTimeSeriesType.MeanStep, list_of_paired_event_start_end_indexes_list[j][i].X, list_of_paired_event_start_end_indexes_list[j][i].Y, ref rainfall_volume, ref sTime, ref _sTime);
                            dbRow["rainfall_depth"] = (float)(rainfall_volume / 1000);
                        }
                        else
                        {
                            // start_date and end_date are left unassigned on this row. Only the
                            // depth is set.
                            dbRow["rainfall_depth"] = 0;
                        }
                        rain_gauge_storm_events_data.DataTable.Rows.Add(dbRow);
                    }
                }

                // Disabling the button stops the same paired rows from being added twice.
                this.btnSavePairedEvents.Enabled = false;
                this.bApply.Enabled = true;
            }
        }

        // krok 12: vytvoreni bodu ARF
        private void btnCreateARFPoints_Click(object sender, System.EventArgs e)
        {
            // The list is emptied, so only the ids from this run are shown.
            this.lbARFPointsEvents.Items.Clear();

            // The isoline choice is reset to the average-based option before points are built.
            this.rbCreateARFIsolinesAverage.Checked = true;

            // Defaults to true, so only an explicit No changes what CreateARFPoints receives.
            bool min_max = true;
            // Answering No sets min_max to false. That flag is what CreateARFPoints receives about
            // allowing ARF values above one.
            if (MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_allow_arf_over_one"), sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_query"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                min_max = false;

            List<string> event_id_list = null;
            if (this.rbCreateARFPointsAllEvents.Checked)
            {
                // The third argument is false here and true in the average-only branch below.
                sellaTiaObvebexARF.CreateARFPoints(examinated_rain_gauge, min_max, false);
                this.rbCreateARFIsolinesAllPoints.Enabled = true;
                // GetListOfStormEvents supplies the per-event ids to list. "AVERAGE" is added to
                // that same list.
                event_id_list = sellaTiaObvebexARF.GetListOfStormEvents();
                // "AVERAGE" is listed after the per-event ids, because this mode also produces an
                // averaged point set.
                event_id_list.Add("AVERAGE");
            }
            else if (this.rbCreateARFPointsAverage.Checked)
            {
                sellaTiaObvebexARF.CreateARFPoints(examinated_rain_gauge, min_max, true);
                event_id_list = new List<string>();
                event_id_list.Add("AVERAGE");

                // This branch creates only averaged points and no per-event points, so building
                // isolines from all points is not offered.
                this.rbCreateARFIsolinesAllPoints.Enabled = false;
            }

            // event_id_list stays null only when neither radio button is checked. In that case
            // nothing is listed, but the step still advances.
            if (event_id_list != null)
            {
                if (event_id_list.Count > 0)
                {
                    int item_count = event_id_list.Count;
                    for (int i = 0; i < item_count; i++)
                    {
                        this.lbARFPointsEvents.Items.Add(event_id_list[i]);
                    }
                }
            }

            // Point creation runs once. The isoline step is then unlocked, using the isoline
            // option chosen above.
            this.btnCreateARFPoints.Enabled = false;
            this.btnCreateARFIsolines.Enabled = true;
        }

        // krok 13: vytvoreni izolinií prostorového rozložení ARF
        private void btnCreateARFIsolines_Click(object sender, System.EventArgs e)
        {
            // Cleared so that the scale-factor step sees only the tables from this run.
            this.lbARFIsolinesTables.Items.Clear();

            List<string> event_id_list = null;
            if (this.rbCreateARFIsolinesAllPoints.Checked)
            {
                // The second argument is false here and true in the average-only branch, matching
                // the flags used for point creation.
                sellaTiaObvebexARF.CreateARFIsolines(examinated_rain_gauge, false);
                event_id_list = sellaTiaObvebexARF.GetListOfStormEvents();
                event_id_list.Add("AVERAGE");
            }
            else if (this.rbCreateARFIsolinesAverage.Checked)
            {
                sellaTiaObvebexARF.CreateARFIsolines(examinated_rain_gauge, true);
                event_id_list = new List<string>();
                event_id_list.Add("AVERAGE");
            }

            if (event_id_list != null)
            {
                if (event_id_list.Count > 0)
                {
                    int item_count = event_id_list.Count;
                    for (int i = 0; i < item_count; i++)
                    {
                        // Table names are the event id followed by "_ARF_Isolines", for example
                        // "AVERAGE_ARF_Isolines". The scale-factor step reads them back from this
                        // list box.
                        this.lbARFIsolinesTables.Items.Add(event_id_list[i] + "_ARF_Isolines");
                    }
                }
            }

            // The scale-factor step reads its choices from lbARFIsolinesTables, so it is only
            // enabled after that list has been filled.
            this.btnCreateARFIsolines.Enabled = false;
            this.btnScaleFactorForCatchments.Enabled = true;
        }

        // krok 14: priradi scale factor na zaklade load_id
        private void btnScaleFactorForCatchments_Click(object sender, System.EventArgs e)
        {
            // When no isoline tables are listed, the handler does nothing, including leaving the
            // Apply text unchanged.
            if (this.lbARFIsolinesTables.Items.Count > 0)
            {
                string arf_isoline_table_id = string.Empty;
                int isoline_table_id_count = this.lbARFIsolinesTables.Items.Count;
                // With only one isoline table it is used directly. With several, the user picks
                // one. If the dialog is cancelled, the id stays empty and nothing is assigned.
                if (isoline_table_id_count > 1)
                {
                    List<string> isoline_table_id_list = new List<string>();
                    for (int i = 0; i < isoline_table_id_count; i++)
                    {
                        isoline_table_id_list.Add(this.lbARFIsolinesTables.Items[i].ToString());
                    }

                    sellaTiaList dialog = new sellaTiaList();
                    dialog.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("title_isoline_table_selection");
                    // The dialog is filled with the table names shown in lbARFIsolinesTables, in
                    // the same order.
                    dialog.ListData_ListOfString(isoline_table_id_list);
                    dialog.ShowDialog(sellaTiaObvebexMain.sellaTiaService.GetMainForm());
                    if (dialog.DialogResult == DialogResult.OK)
                    {
                        // SelectedSellatiaID holds the chosen table name here, not a gauge id.
                        if (dialog.SelectedSellatiaID.Length > 0)
                            arf_isoline_table_id = dialog.SelectedSellatiaID;
                    }
                    dialog.Close();
                    dialog.Dispose();
                }
                else
                {
                    // Exactly one table is listed, so it is used without asking.
                    arf_isoline_table_id = this.lbARFIsolinesTables.Items[0].ToString();
                }

                if (arf_isoline_table_id.Length > 0)
                {
                    // Receives the full table name, for example "AVERAGE_ARF_Isolines".
                    sellaTiaObvebexARF.AssignARFIsolineToCatchment(arf_isoline_table_id);
                }
                // The text changes whether or not a table was assigned. Apply stays disabled,
                // because no step on the last page enables it.
                this.bApply.Text = "X";
            }
        }
        #endregion

        #region "Usefull methods"

        /// <summary>
        /// Only page 0 is left and every step button is disabled. Clearing the tables is therefore
        /// the only way into the chain, and each step then enables the next.
        /// </summary>
        private void SetDialogueInitialState()
        {
            // Pages 1 to 4 are removed and page 0 stays. bApply_Click adds each removed page back
            // when its turn comes.
            tcTab.TabPages.Remove(tabPage4);
            tcTab.TabPages.Remove(tabPage3);
            tcTab.TabPages.Remove(tabPage2);
            tcTab.TabPages.Remove(tabPage1);
            bApply.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_next");
            bApply.Enabled = false;
            btnListOfSelectedRaingauges.Enabled = false;
            btnExaminatedRaingauge.Enabled = false;
            btnCreateDirectionalVectors.Enabled = false;
            btnLoadExaminatedTS.Enabled = false;
            btnSelectEvents.Enabled = false;
            btnSaveSelectedEvents.Enabled = false;
            btnLoadPairedTS.Enabled = false;
            btnIdentifyEventsOfPairedTS.Enabled = false;
            btnEvaluatePairedTS.Enabled = false;
            btnSavePairedEvents.Enabled = false;
            btnCreateARFPoints.Enabled = false;
            btnCreateARFIsolines.Enabled = false;
            btnScaleFactorForCatchments.Enabled = false;
        }

        #endregion

        /// <summary>
        /// This disposes the designer components before the base form is disposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The designer container is disposed only on an explicit Dispose call, not when
            // finalizing. The base form then disposes its own controls.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates every control and hooks up the click, key and load handlers. It adds all five
        /// pages to tcTab and sets the default filter values: gap 15, length 5, volume 4 and
        /// pairing gap 60. The four table-clearing check boxes start checked and disabled. The
        /// average-based radio button is checked in both groups, and the isolines all-points option
        /// starts disabled. Layout is suspended while the controls are built and resumed at the
        /// end.
        /// </summary>
        private void InitializeComponent()
        {
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.bApply = new System.Windows.Forms.Button();
            this.bCancel = new System.Windows.Forms.Button();
            this.pbShowProgress = new System.Windows.Forms.ProgressBar();
            this.tabPage4 = new System.Windows.Forms.TabPage();
            this.lbARFIsolinesTables = new System.Windows.Forms.ListBox();
            this.lbARFPointsEvents = new System.Windows.Forms.ListBox();
            this.btnScaleFactorForCatchments = new System.Windows.Forms.Button();
            this.gbCreateARFIsolines = new System.Windows.Forms.GroupBox();
            this.rbCreateARFIsolinesAverage = new System.Windows.Forms.RadioButton();
            this.rbCreateARFIsolinesAllPoints = new System.Windows.Forms.RadioButton();
            this.btnCreateARFIsolines = new System.Windows.Forms.Button();
            this.gbCreateARFPoints = new System.Windows.Forms.GroupBox();
            this.rbCreateARFPointsAverage = new System.Windows.Forms.RadioButton();
            this.rbCreateARFPointsAllEvents = new System.Windows.Forms.RadioButton();
            this.btnCreateARFPoints = new System.Windows.Forms.Button();
            this.tabPage3 = new System.Windows.Forms.TabPage();
            this.btnSavePairedEvents = new System.Windows.Forms.Button();
            this.btnEvaluatePairedTS = new System.Windows.Forms.Button();
            this.gbPairedTS = new System.Windows.Forms.GroupBox();
            this.btnIdentifyEventsOfPairedTS = new System.Windows.Forms.Button();
            this.btnLoadPairedTS = new System.Windows.Forms.Button();
            this.lbPairedTS = new System.Windows.Forms.ListBox();
            this.tabPage2 = new System.Windows.Forms.TabPage();
            this.btnSaveSelectedEvents = new System.Windows.Forms.Button();
            this.gbLoadExaminatedTS = new System.Windows.Forms.GroupBox();
            this.btnLoadExaminatedTS = new System.Windows.Forms.Button();
            this.lbSelectedEvents = new System.Windows.Forms.ListBox();
            this.gbSelectedEvents = new System.Windows.Forms.GroupBox();
            this.btnSelectEvents = new System.Windows.Forms.Button();
            this.cbVolumeValue = new System.Windows.Forms.CheckBox();
            this.tbVolumeValue = new System.Windows.Forms.TextBox();
            this.cbLengthValue = new System.Windows.Forms.CheckBox();
            this.tbLengthValue = new System.Windows.Forms.TextBox();
            this.lblGapValue = new System.Windows.Forms.Label();
            this.tbGapValue = new System.Windows.Forms.TextBox();
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.btnCreateDirectionalVectors = new System.Windows.Forms.Button();
            this.gbExaminatedRaingauge = new System.Windows.Forms.GroupBox();
            this.btnExaminatedRaingauge = new System.Windows.Forms.Button();
            this.txtExaminatedRaingauge = new System.Windows.Forms.TextBox();
            this.gbListOfSelectedRaingauges = new System.Windows.Forms.GroupBox();
            this.btnListOfSelectedRaingauges = new System.Windows.Forms.Button();
            this.lbListOfSelectedRaingauges = new System.Windows.Forms.ListBox();
            this.tabPage0 = new System.Windows.Forms.TabPage();
            this.btnClearTables = new System.Windows.Forms.Button();
            this.lblAlert = new System.Windows.Forms.Label();
            this.cbDeleteRecordsInTableARFPoints = new System.Windows.Forms.CheckBox();
            this.cbDeleteRecordsInTableStormEventsData = new System.Windows.Forms.CheckBox();
            this.cbDeleteRecordsInTableStormEvents = new System.Windows.Forms.CheckBox();
            this.cbDeleteRecordsInTableDirectionVectors = new System.Windows.Forms.CheckBox();
            this.tcTab = new System.Windows.Forms.TabControl();
            this.gbEvaluatePairedTS = new System.Windows.Forms.GroupBox();
            this.tbEvaluatePairedTS = new System.Windows.Forms.TextBox();
            this.lblEvaluatePairedTS = new System.Windows.Forms.Label();
            this.TableLayoutPanel1.SuspendLayout();
            this.tabPage4.SuspendLayout();
            this.gbCreateARFIsolines.SuspendLayout();
            this.gbCreateARFPoints.SuspendLayout();
            this.tabPage3.SuspendLayout();
            this.gbPairedTS.SuspendLayout();
            this.tabPage2.SuspendLayout();
            this.gbLoadExaminatedTS.SuspendLayout();
            this.gbSelectedEvents.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.gbExaminatedRaingauge.SuspendLayout();
            this.gbListOfSelectedRaingauges.SuspendLayout();
            this.tabPage0.SuspendLayout();
            this.tcTab.SuspendLayout();
            this.gbEvaluatePairedTS.SuspendLayout();
            this.SuspendLayout();
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Controls.Add(this.bApply, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.bCancel, 1, 0);
            this.TableLayoutPanel1.Location = new System.Drawing.Point(343, 387);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(146, 29);
            this.TableLayoutPanel1.TabIndex = 2;
            // 
            // bApply
            // 
            this.bApply.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.bApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.bApply.Location = new System.Drawing.Point(3, 3);
            this.bApply.Name = "bApply";
            this.bApply.Size = new System.Drawing.Size(67, 23);
            this.bApply.TabIndex = 0;
            this.bApply.Text = "OK";
            this.bApply.Click += new System.EventHandler(this.bApply_Click);
            // 
            // bCancel
            // 
            this.bCancel.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.bCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.bCancel.Location = new System.Drawing.Point(76, 3);
            this.bCancel.Name = "bCancel";
            this.bCancel.Size = new System.Drawing.Size(67, 23);
            this.bCancel.TabIndex = 1;
            this.bCancel.Text = "Cancel";
            this.bCancel.Click += new System.EventHandler(this.bCancel_Click);
            // 
            // pbShowProgress
            // 
            this.pbShowProgress.Location = new System.Drawing.Point(4, 391);
            this.pbShowProgress.Name = "pbShowProgress";
            this.pbShowProgress.Size = new System.Drawing.Size(333, 23);
            this.pbShowProgress.Step = 1;
            this.pbShowProgress.Style = System.Windows.Forms.ProgressBarStyle.Continuous;
            this.pbShowProgress.TabIndex = 43;
            // 
            // tabPage4
            // 
            this.tabPage4.BackColor = System.Drawing.SystemColors.Control;
            this.tabPage4.Controls.Add(this.lbARFIsolinesTables);
            this.tabPage4.Controls.Add(this.lbARFPointsEvents);
            this.tabPage4.Controls.Add(this.btnScaleFactorForCatchments);
            this.tabPage4.Controls.Add(this.gbCreateARFIsolines);
            this.tabPage4.Controls.Add(this.gbCreateARFPoints);
            this.tabPage4.Location = new System.Drawing.Point(4, 22);
            this.tabPage4.Name = "tabPage4";
            this.tabPage4.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage4.Size = new System.Drawing.Size(493, 359);
            this.tabPage4.TabIndex = 4;
            this.tabPage4.Text = "5) ARF & scale factor";
            // 
            // lbARFIsolinesTables
            // 
            this.lbARFIsolinesTables.FormattingEnabled = true;
            this.lbARFIsolinesTables.Location = new System.Drawing.Point(249, 109);
            this.lbARFIsolinesTables.Name = "lbARFIsolinesTables";
            this.lbARFIsolinesTables.Size = new System.Drawing.Size(233, 212);
            this.lbARFIsolinesTables.TabIndex = 54;
            // 
            // lbARFPointsEvents
            // 
            this.lbARFPointsEvents.FormattingEnabled = true;
            this.lbARFPointsEvents.Location = new System.Drawing.Point(8, 109);
            this.lbARFPointsEvents.Name = "lbARFPointsEvents";
            this.lbARFPointsEvents.Size = new System.Drawing.Size(233, 212);
            this.lbARFPointsEvents.TabIndex = 53;
            // 
            // btnScaleFactorForCatchments
            // 
            this.btnScaleFactorForCatchments.BackColor = System.Drawing.SystemColors.Info;
            this.btnScaleFactorForCatchments.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.btnScaleFactorForCatchments.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnScaleFactorForCatchments.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.btnScaleFactorForCatchments.ForeColor = System.Drawing.SystemColors.ControlText;
            this.btnScaleFactorForCatchments.Location = new System.Drawing.Point(3, 333);
            this.btnScaleFactorForCatchments.Name = "btnScaleFactorForCatchments";
            this.btnScaleFactorForCatchments.Size = new System.Drawing.Size(487, 23);
            this.btnScaleFactorForCatchments.TabIndex = 52;
            this.btnScaleFactorForCatchments.Text = "Krok 5 : Vyhodnotit a přiřadit scale factor jednotlivým povodím";
            this.btnScaleFactorForCatchments.UseVisualStyleBackColor = false;
            this.btnScaleFactorForCatchments.Click += new System.EventHandler(this.btnScaleFactorForCatchments_Click);
            // 
            // gbCreateARFIsolines
            // 
            this.gbCreateARFIsolines.Controls.Add(this.rbCreateARFIsolinesAverage);
            this.gbCreateARFIsolines.Controls.Add(this.rbCreateARFIsolinesAllPoints);
            this.gbCreateARFIsolines.Controls.Add(this.btnCreateARFIsolines);
            this.gbCreateARFIsolines.Location = new System.Drawing.Point(247, 6);
            this.gbCreateARFIsolines.Name = "gbCreateARFIsolines";
            this.gbCreateARFIsolines.Size = new System.Drawing.Size(235, 97);
            this.gbCreateARFIsolines.TabIndex = 51;
            this.gbCreateARFIsolines.TabStop = false;
            this.gbCreateARFIsolines.Text = "ARF izolinie";
            // 
            // rbCreateARFIsolinesAverage
            // 
            this.rbCreateARFIsolinesAverage.AutoSize = true;
            this.rbCreateARFIsolinesAverage.Checked = true;
            this.rbCreateARFIsolinesAverage.Location = new System.Drawing.Point(6, 42);
            this.rbCreateARFIsolinesAverage.Name = "rbCreateARFIsolinesAverage";
            this.rbCreateARFIsolinesAverage.Size = new System.Drawing.Size(184, 17);
            this.rbCreateARFIsolinesAverage.TabIndex = 41;
            this.rbCreateARFIsolinesAverage.TabStop = true;
            this.rbCreateARFIsolinesAverage.Text = "Pouze z bodů průměrných hodnot";
            this.rbCreateARFIsolinesAverage.UseVisualStyleBackColor = true;
            // 
            // rbCreateARFIsolinesAllPoints
            // 
            this.rbCreateARFIsolinesAllPoints.AutoSize = true;
            this.rbCreateARFIsolinesAllPoints.Enabled = false;
            this.rbCreateARFIsolinesAllPoints.Location = new System.Drawing.Point(6, 19);
            this.rbCreateARFIsolinesAllPoints.Name = "rbCreateARFIsolinesAllPoints";
            this.rbCreateARFIsolinesAllPoints.Size = new System.Drawing.Size(164, 17);
            this.rbCreateARFIsolinesAllPoints.TabIndex = 40;
            this.rbCreateARFIsolinesAllPoints.Text = "Pro ARF body všech událostí";
            this.rbCreateARFIsolinesAllPoints.UseVisualStyleBackColor = true;
            // 
            // btnCreateARFIsolines
            // 
            this.btnCreateARFIsolines.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnCreateARFIsolines.Location = new System.Drawing.Point(6, 65);
            this.btnCreateARFIsolines.Name = "btnCreateARFIsolines";
            this.btnCreateARFIsolines.Size = new System.Drawing.Size(223, 23);
            this.btnCreateARFIsolines.TabIndex = 39;
            this.btnCreateARFIsolines.Text = "Vytvořit izolinie";
            this.btnCreateARFIsolines.Click += new System.EventHandler(this.btnCreateARFIsolines_Click);
            // 
            // gbCreateARFPoints
            // 
            this.gbCreateARFPoints.Controls.Add(this.rbCreateARFPointsAverage);
            this.gbCreateARFPoints.Controls.Add(this.rbCreateARFPointsAllEvents);
            this.gbCreateARFPoints.Controls.Add(this.btnCreateARFPoints);
            this.gbCreateARFPoints.Location = new System.Drawing.Point(6, 6);
            this.gbCreateARFPoints.Name = "gbCreateARFPoints";
            this.gbCreateARFPoints.Size = new System.Drawing.Size(235, 97);
            this.gbCreateARFPoints.TabIndex = 50;
            this.gbCreateARFPoints.TabStop = false;
            this.gbCreateARFPoints.Text = "ARF body podél směrových vektorů";
            // 
            // rbCreateARFPointsAverage
            // 
            this.rbCreateARFPointsAverage.AutoSize = true;
            this.rbCreateARFPointsAverage.Checked = true;
            this.rbCreateARFPointsAverage.Location = new System.Drawing.Point(6, 42);
            this.rbCreateARFPointsAverage.Name = "rbCreateARFPointsAverage";
            this.rbCreateARFPointsAverage.Size = new System.Drawing.Size(157, 17);
            this.rbCreateARFPointsAverage.TabIndex = 41;
            this.rbCreateARFPointsAverage.TabStop = true;
            this.rbCreateARFPointsAverage.Text = "Pouze z průměrných hodnot";
            this.rbCreateARFPointsAverage.UseVisualStyleBackColor = true;
            // 
            // rbCreateARFPointsAllEvents
            // 
            this.rbCreateARFPointsAllEvents.AutoSize = true;
            this.rbCreateARFPointsAllEvents.Location = new System.Drawing.Point(6, 19);
            this.rbCreateARFPointsAllEvents.Name = "rbCreateARFPointsAllEvents";
            this.rbCreateARFPointsAllEvents.Size = new System.Drawing.Size(168, 17);
            this.rbCreateARFPointsAllEvents.TabIndex = 40;
            this.rbCreateARFPointsAllEvents.Text = "Ze všech srážkových událostí";
            this.rbCreateARFPointsAllEvents.UseVisualStyleBackColor = true;
            // 
            // btnCreateARFPoints
            // 
            this.btnCreateARFPoints.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnCreateARFPoints.Location = new System.Drawing.Point(6, 65);
            this.btnCreateARFPoints.Name = "btnCreateARFPoints";
            this.btnCreateARFPoints.Size = new System.Drawing.Size(223, 23);
            this.btnCreateARFPoints.TabIndex = 39;
            this.btnCreateARFPoints.Text = "Vytvořit body";
            this.btnCreateARFPoints.Click += new System.EventHandler(this.btnCreateARFPoints_Click);
            // 
            // tabPage3
            // 
            this.tabPage3.BackColor = System.Drawing.SystemColors.Control;
            this.tabPage3.Controls.Add(this.gbEvaluatePairedTS);
            this.tabPage3.Controls.Add(this.btnSavePairedEvents);
            this.tabPage3.Controls.Add(this.gbPairedTS);
            this.tabPage3.Controls.Add(this.lbPairedTS);
            this.tabPage3.Location = new System.Drawing.Point(4, 22);
            this.tabPage3.Name = "tabPage3";
            this.tabPage3.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage3.Size = new System.Drawing.Size(493, 359);
            this.tabPage3.TabIndex = 3;
            this.tabPage3.Text = "4) Párování událostí";
            // 
            // btnSavePairedEvents
            // 
            this.btnSavePairedEvents.BackColor = System.Drawing.SystemColors.Info;
            this.btnSavePairedEvents.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.btnSavePairedEvents.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnSavePairedEvents.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.btnSavePairedEvents.ForeColor = System.Drawing.SystemColors.ControlText;
            this.btnSavePairedEvents.Location = new System.Drawing.Point(3, 333);
            this.btnSavePairedEvents.Name = "btnSavePairedEvents";
            this.btnSavePairedEvents.Size = new System.Drawing.Size(487, 23);
            this.btnSavePairedEvents.TabIndex = 45;
            this.btnSavePairedEvents.Text = "Krok 4 : Uložit párové události";
            this.btnSavePairedEvents.UseVisualStyleBackColor = false;
            this.btnSavePairedEvents.Click += new System.EventHandler(this.btnSavePairedEvents_Click);
            // 
            // btnEvaluatePairedTS
            // 
            this.btnEvaluatePairedTS.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnEvaluatePairedTS.Location = new System.Drawing.Point(6, 45);
            this.btnEvaluatePairedTS.Name = "btnEvaluatePairedTS";
            this.btnEvaluatePairedTS.Size = new System.Drawing.Size(233, 23);
            this.btnEvaluatePairedTS.TabIndex = 44;
            this.btnEvaluatePairedTS.Text = "Provést párování";
            this.btnEvaluatePairedTS.Click += new System.EventHandler(this.btnEvaluatePairedTS_Click);
            // 
            // gbPairedTS
            // 
            this.gbPairedTS.Controls.Add(this.btnIdentifyEventsOfPairedTS);
            this.gbPairedTS.Controls.Add(this.btnLoadPairedTS);
            this.gbPairedTS.Location = new System.Drawing.Point(6, 6);
            this.gbPairedTS.Name = "gbPairedTS";
            this.gbPairedTS.Size = new System.Drawing.Size(245, 80);
            this.gbPairedTS.TabIndex = 42;
            this.gbPairedTS.TabStop = false;
            this.gbPairedTS.Text = "Časové řady párovaných srážkoměrů";
            // 
            // btnIdentifyEventsOfPairedTS
            // 
            this.btnIdentifyEventsOfPairedTS.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnIdentifyEventsOfPairedTS.Location = new System.Drawing.Point(6, 48);
            this.btnIdentifyEventsOfPairedTS.Name = "btnIdentifyEventsOfPairedTS";
            this.btnIdentifyEventsOfPairedTS.Size = new System.Drawing.Size(233, 23);
            this.btnIdentifyEventsOfPairedTS.TabIndex = 40;
            this.btnIdentifyEventsOfPairedTS.Text = "Identifikovat události";
            this.btnIdentifyEventsOfPairedTS.Click += new System.EventHandler(this.btnIdentifyEventsOfPairedTS_Click);
            // 
            // btnLoadPairedTS
            // 
            this.btnLoadPairedTS.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnLoadPairedTS.Location = new System.Drawing.Point(6, 19);
            this.btnLoadPairedTS.Name = "btnLoadPairedTS";
            this.btnLoadPairedTS.Size = new System.Drawing.Size(233, 23);
            this.btnLoadPairedTS.TabIndex = 39;
            this.btnLoadPairedTS.Text = "Provést načtení";
            this.btnLoadPairedTS.Click += new System.EventHandler(this.btnLoadPairedTS_Click);
            // 
            // lbPairedTS
            // 
            this.lbPairedTS.FormattingEnabled = true;
            this.lbPairedTS.Location = new System.Drawing.Point(257, 11);
            this.lbPairedTS.Name = "lbPairedTS";
            this.lbPairedTS.Size = new System.Drawing.Size(230, 316);
            this.lbPairedTS.TabIndex = 41;
            // 
            // tabPage2
            // 
            this.tabPage2.BackColor = System.Drawing.SystemColors.Control;
            this.tabPage2.Controls.Add(this.btnSaveSelectedEvents);
            this.tabPage2.Controls.Add(this.gbLoadExaminatedTS);
            this.tabPage2.Controls.Add(this.lbSelectedEvents);
            this.tabPage2.Controls.Add(this.gbSelectedEvents);
            this.tabPage2.Location = new System.Drawing.Point(4, 22);
            this.tabPage2.Name = "tabPage2";
            this.tabPage2.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage2.Size = new System.Drawing.Size(493, 359);
            this.tabPage2.TabIndex = 2;
            this.tabPage2.Text = "3) Výběr událostí";
            // 
            // btnSaveSelectedEvents
            // 
            this.btnSaveSelectedEvents.BackColor = System.Drawing.SystemColors.Info;
            this.btnSaveSelectedEvents.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.btnSaveSelectedEvents.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnSaveSelectedEvents.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.btnSaveSelectedEvents.ForeColor = System.Drawing.SystemColors.ControlText;
            this.btnSaveSelectedEvents.Location = new System.Drawing.Point(3, 333);
            this.btnSaveSelectedEvents.Name = "btnSaveSelectedEvents";
            this.btnSaveSelectedEvents.Size = new System.Drawing.Size(487, 23);
            this.btnSaveSelectedEvents.TabIndex = 41;
            this.btnSaveSelectedEvents.Text = "Krok 3 : Uložit vybrané události (po editaci seznamu)";
            this.btnSaveSelectedEvents.UseVisualStyleBackColor = false;
            this.btnSaveSelectedEvents.Click += new System.EventHandler(this.btnSaveSelectedEvents_Click);
            // 
            // gbLoadExaminatedTS
            // 
            this.gbLoadExaminatedTS.Controls.Add(this.btnLoadExaminatedTS);
            this.gbLoadExaminatedTS.Location = new System.Drawing.Point(6, 6);
            this.gbLoadExaminatedTS.Name = "gbLoadExaminatedTS";
            this.gbLoadExaminatedTS.Size = new System.Drawing.Size(245, 50);
            this.gbLoadExaminatedTS.TabIndex = 40;
            this.gbLoadExaminatedTS.TabStop = false;
            this.gbLoadExaminatedTS.Text = "Načtení řady vyšetřovaného srážkoměru";
            // 
            // btnLoadExaminatedTS
            // 
            this.btnLoadExaminatedTS.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnLoadExaminatedTS.Location = new System.Drawing.Point(6, 19);
            this.btnLoadExaminatedTS.Name = "btnLoadExaminatedTS";
            this.btnLoadExaminatedTS.Size = new System.Drawing.Size(231, 23);
            this.btnLoadExaminatedTS.TabIndex = 39;
            this.btnLoadExaminatedTS.Text = "Provést načtení";
            this.btnLoadExaminatedTS.Click += new System.EventHandler(this.btnLoadExaminatedTS_Click);
            // 
            // lbSelectedEvents
            // 
            this.lbSelectedEvents.FormattingEnabled = true;
            this.lbSelectedEvents.Location = new System.Drawing.Point(257, 11);
            this.lbSelectedEvents.Name = "lbSelectedEvents";
            this.lbSelectedEvents.Size = new System.Drawing.Size(230, 316);
            this.lbSelectedEvents.TabIndex = 35;
            this.lbSelectedEvents.KeyUp += new System.Windows.Forms.KeyEventHandler(this.lbSelectedEvents_KeyUp);
            // 
            // gbSelectedEvents
            // 
            this.gbSelectedEvents.Controls.Add(this.btnSelectEvents);
            this.gbSelectedEvents.Controls.Add(this.cbVolumeValue);
            this.gbSelectedEvents.Controls.Add(this.tbVolumeValue);
            this.gbSelectedEvents.Controls.Add(this.cbLengthValue);
            this.gbSelectedEvents.Controls.Add(this.tbLengthValue);
            this.gbSelectedEvents.Controls.Add(this.lblGapValue);
            this.gbSelectedEvents.Controls.Add(this.tbGapValue);
            this.gbSelectedEvents.Location = new System.Drawing.Point(6, 62);
            this.gbSelectedEvents.Name = "gbSelectedEvents";
            this.gbSelectedEvents.Size = new System.Drawing.Size(245, 133);
            this.gbSelectedEvents.TabIndex = 33;
            this.gbSelectedEvents.TabStop = false;
            this.gbSelectedEvents.Text = "Výběr událostí z vyšetřovaného srážkoměru";
            // 
            // btnSelectEvents
            // 
            this.btnSelectEvents.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnSelectEvents.Location = new System.Drawing.Point(6, 101);
            this.btnSelectEvents.Name = "btnSelectEvents";
            this.btnSelectEvents.Size = new System.Drawing.Size(231, 23);
            this.btnSelectEvents.TabIndex = 39;
            this.btnSelectEvents.Text = "Provést výběr";
            this.btnSelectEvents.Click += new System.EventHandler(this.btnSelectEvents_Click);
            // 
            // cbVolumeValue
            // 
            this.cbVolumeValue.AutoSize = true;
            this.cbVolumeValue.Checked = true;
            this.cbVolumeValue.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cbVolumeValue.Location = new System.Drawing.Point(6, 73);
            this.cbVolumeValue.Name = "cbVolumeValue";
            this.cbVolumeValue.Size = new System.Drawing.Size(162, 17);
            this.cbVolumeValue.TabIndex = 38;
            this.cbVolumeValue.Text = "Minimální úhrn události [mm]:";
            this.cbVolumeValue.UseVisualStyleBackColor = true;
            // 
            // tbVolumeValue
            // 
            this.tbVolumeValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.tbVolumeValue.Location = new System.Drawing.Point(197, 75);
            this.tbVolumeValue.Name = "tbVolumeValue";
            this.tbVolumeValue.Size = new System.Drawing.Size(40, 20);
            this.tbVolumeValue.TabIndex = 37;
            this.tbVolumeValue.Text = "4";
            // 
            // cbLengthValue
            // 
            this.cbLengthValue.AutoSize = true;
            this.cbLengthValue.Checked = true;
            this.cbLengthValue.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cbLengthValue.Location = new System.Drawing.Point(6, 50);
            this.cbLengthValue.Name = "cbLengthValue";
            this.cbLengthValue.Size = new System.Drawing.Size(167, 17);
            this.cbLengthValue.TabIndex = 36;
            this.cbLengthValue.Text = "Minimální délka události [min]:";
            this.cbLengthValue.UseVisualStyleBackColor = true;
            // 
            // tbLengthValue
            // 
            this.tbLengthValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.tbLengthValue.Location = new System.Drawing.Point(197, 49);
            this.tbLengthValue.Name = "tbLengthValue";
            this.tbLengthValue.Size = new System.Drawing.Size(40, 20);
            this.tbLengthValue.TabIndex = 35;
            this.tbLengthValue.Text = "5";
            // 
            // lblGapValue
            // 
            this.lblGapValue.AutoSize = true;
            this.lblGapValue.Location = new System.Drawing.Point(3, 25);
            this.lblGapValue.Name = "lblGapValue";
            this.lblGapValue.Size = new System.Drawing.Size(188, 13);
            this.lblGapValue.TabIndex = 34;
            this.lblGapValue.Text = "Minimální mezera mezi událostmi [min]:";
            // 
            // tbGapValue
            // 
            this.tbGapValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.tbGapValue.Location = new System.Drawing.Point(197, 23);
            this.tbGapValue.Name = "tbGapValue";
            this.tbGapValue.Size = new System.Drawing.Size(40, 20);
            this.tbGapValue.TabIndex = 33;
            this.tbGapValue.Text = "15";
            // 
            // tabPage1
            // 
            this.tabPage1.BackColor = System.Drawing.SystemColors.Control;
            this.tabPage1.Controls.Add(this.btnCreateDirectionalVectors);
            this.tabPage1.Controls.Add(this.gbExaminatedRaingauge);
            this.tabPage1.Controls.Add(this.gbListOfSelectedRaingauges);
            this.tabPage1.Location = new System.Drawing.Point(4, 22);
            this.tabPage1.Name = "tabPage1";
            this.tabPage1.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage1.Size = new System.Drawing.Size(493, 359);
            this.tabPage1.TabIndex = 1;
            this.tabPage1.Text = "2) Směrové vektory";
            // 
            // btnCreateDirectionalVectors
            // 
            this.btnCreateDirectionalVectors.BackColor = System.Drawing.SystemColors.Info;
            this.btnCreateDirectionalVectors.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.btnCreateDirectionalVectors.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnCreateDirectionalVectors.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.btnCreateDirectionalVectors.ForeColor = System.Drawing.SystemColors.ControlText;
            this.btnCreateDirectionalVectors.Location = new System.Drawing.Point(3, 333);
            this.btnCreateDirectionalVectors.Name = "btnCreateDirectionalVectors";
            this.btnCreateDirectionalVectors.Size = new System.Drawing.Size(487, 23);
            this.btnCreateDirectionalVectors.TabIndex = 44;
            this.btnCreateDirectionalVectors.Text = "Krok 2 : Vytvořit směrové vektory";
            this.btnCreateDirectionalVectors.UseVisualStyleBackColor = false;
            this.btnCreateDirectionalVectors.Click += new System.EventHandler(this.btnCreateDirectionalVectors_Click);
            // 
            // gbExaminatedRaingauge
            // 
            this.gbExaminatedRaingauge.Controls.Add(this.btnExaminatedRaingauge);
            this.gbExaminatedRaingauge.Controls.Add(this.txtExaminatedRaingauge);
            this.gbExaminatedRaingauge.Location = new System.Drawing.Point(257, 6);
            this.gbExaminatedRaingauge.Name = "gbExaminatedRaingauge";
            this.gbExaminatedRaingauge.Size = new System.Drawing.Size(230, 78);
            this.gbExaminatedRaingauge.TabIndex = 43;
            this.gbExaminatedRaingauge.TabStop = false;
            this.gbExaminatedRaingauge.Text = "Vyšetřovaný srážkoměr";
            // 
            // btnExaminatedRaingauge
            // 
            this.btnExaminatedRaingauge.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnExaminatedRaingauge.Location = new System.Drawing.Point(6, 45);
            this.btnExaminatedRaingauge.Name = "btnExaminatedRaingauge";
            this.btnExaminatedRaingauge.Size = new System.Drawing.Size(218, 23);
            this.btnExaminatedRaingauge.TabIndex = 41;
            this.btnExaminatedRaingauge.Text = "Vybrat";
            this.btnExaminatedRaingauge.Click += new System.EventHandler(this.btnExaminatedRaingauge_Click);
            // 
            // txtExaminatedRaingauge
            // 
            this.txtExaminatedRaingauge.Enabled = false;
            this.txtExaminatedRaingauge.Location = new System.Drawing.Point(6, 19);
            this.txtExaminatedRaingauge.Name = "txtExaminatedRaingauge";
            this.txtExaminatedRaingauge.Size = new System.Drawing.Size(218, 20);
            this.txtExaminatedRaingauge.TabIndex = 39;
            // 
            // gbListOfSelectedRaingauges
            // 
            this.gbListOfSelectedRaingauges.Controls.Add(this.btnListOfSelectedRaingauges);
            this.gbListOfSelectedRaingauges.Controls.Add(this.lbListOfSelectedRaingauges);
            this.gbListOfSelectedRaingauges.Location = new System.Drawing.Point(6, 6);
            this.gbListOfSelectedRaingauges.Name = "gbListOfSelectedRaingauges";
            this.gbListOfSelectedRaingauges.Size = new System.Drawing.Size(245, 190);
            this.gbListOfSelectedRaingauges.TabIndex = 42;
            this.gbListOfSelectedRaingauges.TabStop = false;
            this.gbListOfSelectedRaingauges.Text = "Seznam vybraných srážkoměrů";
            // 
            // btnListOfSelectedRaingauges
            // 
            this.btnListOfSelectedRaingauges.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnListOfSelectedRaingauges.Location = new System.Drawing.Point(6, 159);
            this.btnListOfSelectedRaingauges.Name = "btnListOfSelectedRaingauges";
            this.btnListOfSelectedRaingauges.Size = new System.Drawing.Size(233, 23);
            this.btnListOfSelectedRaingauges.TabIndex = 40;
            this.btnListOfSelectedRaingauges.Text = "Obnovit výběr";
            this.btnListOfSelectedRaingauges.Click += new System.EventHandler(this.btnListOfSelectedRaingauges_Click);
            // 
            // lbListOfSelectedRaingauges
            // 
            this.lbListOfSelectedRaingauges.FormattingEnabled = true;
            this.lbListOfSelectedRaingauges.Location = new System.Drawing.Point(6, 19);
            this.lbListOfSelectedRaingauges.Name = "lbListOfSelectedRaingauges";
            this.lbListOfSelectedRaingauges.Size = new System.Drawing.Size(233, 134);
            this.lbListOfSelectedRaingauges.TabIndex = 1;
            // 
            // tabPage0
            // 
            this.tabPage0.BackColor = System.Drawing.SystemColors.Control;
            this.tabPage0.Controls.Add(this.btnClearTables);
            this.tabPage0.Controls.Add(this.lblAlert);
            this.tabPage0.Controls.Add(this.cbDeleteRecordsInTableARFPoints);
            this.tabPage0.Controls.Add(this.cbDeleteRecordsInTableStormEventsData);
            this.tabPage0.Controls.Add(this.cbDeleteRecordsInTableStormEvents);
            this.tabPage0.Controls.Add(this.cbDeleteRecordsInTableDirectionVectors);
            this.tabPage0.Location = new System.Drawing.Point(4, 22);
            this.tabPage0.Name = "tabPage0";
            this.tabPage0.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage0.Size = new System.Drawing.Size(493, 359);
            this.tabPage0.TabIndex = 0;
            this.tabPage0.Text = "1) Čištění";
            // 
            // btnClearTables
            // 
            this.btnClearTables.BackColor = System.Drawing.SystemColors.Info;
            this.btnClearTables.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.btnClearTables.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnClearTables.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.btnClearTables.ForeColor = System.Drawing.SystemColors.ControlText;
            this.btnClearTables.Location = new System.Drawing.Point(3, 333);
            this.btnClearTables.Name = "btnClearTables";
            this.btnClearTables.Size = new System.Drawing.Size(487, 23);
            this.btnClearTables.TabIndex = 40;
            this.btnClearTables.Text = "Krok 1: Provést čištění tabulek";
            this.btnClearTables.UseVisualStyleBackColor = false;
            this.btnClearTables.Click += new System.EventHandler(this.btnClearTables_Click);
            // 
            // lblAlert
            // 
            this.lblAlert.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblAlert.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, ((System.Drawing.FontStyle)((System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Underline))), System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblAlert.Location = new System.Drawing.Point(3, 3);
            this.lblAlert.Name = "lblAlert";
            this.lblAlert.Size = new System.Drawing.Size(487, 28);
            this.lblAlert.TabIndex = 4;
            this.lblAlert.Text = "!!! Nezapomeň provést update struktury pro ARF !!!";
            this.lblAlert.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // cbDeleteRecordsInTableARFPoints
            // 
            this.cbDeleteRecordsInTableARFPoints.AutoSize = true;
            this.cbDeleteRecordsInTableARFPoints.Checked = true;
            this.cbDeleteRecordsInTableARFPoints.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cbDeleteRecordsInTableARFPoints.Enabled = false;
            this.cbDeleteRecordsInTableARFPoints.Location = new System.Drawing.Point(6, 103);
            this.cbDeleteRecordsInTableARFPoints.Name = "cbDeleteRecordsInTableARFPoints";
            this.cbDeleteRecordsInTableARFPoints.Size = new System.Drawing.Size(272, 17);
            this.cbDeleteRecordsInTableARFPoints.TabIndex = 3;
            this.cbDeleteRecordsInTableARFPoints.Text = "Smazat záznamy v tabulce ARF body (rg_arf_points)";
            this.cbDeleteRecordsInTableARFPoints.UseVisualStyleBackColor = true;
            // 
            // cbDeleteRecordsInTableStormEventsData
            // 
            this.cbDeleteRecordsInTableStormEventsData.AutoSize = true;
            this.cbDeleteRecordsInTableStormEventsData.Checked = true;
            this.cbDeleteRecordsInTableStormEventsData.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cbDeleteRecordsInTableStormEventsData.Enabled = false;
            this.cbDeleteRecordsInTableStormEventsData.Location = new System.Drawing.Point(6, 80);
            this.cbDeleteRecordsInTableStormEventsData.Name = "cbDeleteRecordsInTableStormEventsData";
            this.cbDeleteRecordsInTableStormEventsData.Size = new System.Drawing.Size(437, 17);
            this.cbDeleteRecordsInTableStormEventsData.TabIndex = 2;
            this.cbDeleteRecordsInTableStormEventsData.Text = "Smazat záznamy v tabulce Data párových srážkových událostí (rg_storm_events_data)";
            this.cbDeleteRecordsInTableStormEventsData.UseVisualStyleBackColor = true;
            // 
            // cbDeleteRecordsInTableStormEvents
            // 
            this.cbDeleteRecordsInTableStormEvents.AutoSize = true;
            this.cbDeleteRecordsInTableStormEvents.Checked = true;
            this.cbDeleteRecordsInTableStormEvents.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cbDeleteRecordsInTableStormEvents.Enabled = false;
            this.cbDeleteRecordsInTableStormEvents.Location = new System.Drawing.Point(6, 57);
            this.cbDeleteRecordsInTableStormEvents.Name = "cbDeleteRecordsInTableStormEvents";
            this.cbDeleteRecordsInTableStormEvents.Size = new System.Drawing.Size(378, 17);
            this.cbDeleteRecordsInTableStormEvents.TabIndex = 1;
            this.cbDeleteRecordsInTableStormEvents.Text = "Smazat záznamy v tabulce Seznam srážkových událostí (rg_storm_events)";
            this.cbDeleteRecordsInTableStormEvents.UseVisualStyleBackColor = true;
            // 
            // cbDeleteRecordsInTableDirectionVectors
            // 
            this.cbDeleteRecordsInTableDirectionVectors.AutoSize = true;
            this.cbDeleteRecordsInTableDirectionVectors.Checked = true;
            this.cbDeleteRecordsInTableDirectionVectors.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cbDeleteRecordsInTableDirectionVectors.Enabled = false;
            this.cbDeleteRecordsInTableDirectionVectors.Location = new System.Drawing.Point(6, 34);
            this.cbDeleteRecordsInTableDirectionVectors.Name = "cbDeleteRecordsInTableDirectionVectors";
            this.cbDeleteRecordsInTableDirectionVectors.Size = new System.Drawing.Size(352, 17);
            this.cbDeleteRecordsInTableDirectionVectors.TabIndex = 0;
            this.cbDeleteRecordsInTableDirectionVectors.Text = "Smazat záznamy v tabulce Směrových vektorů (rg_direction_vectors)";
            this.cbDeleteRecordsInTableDirectionVectors.UseVisualStyleBackColor = true;
            // 
            // tcTab
            // 
            this.tcTab.Controls.Add(this.tabPage0);
            this.tcTab.Controls.Add(this.tabPage1);
            this.tcTab.Controls.Add(this.tabPage2);
            this.tcTab.Controls.Add(this.tabPage3);
            this.tcTab.Controls.Add(this.tabPage4);
            this.tcTab.Dock = System.Windows.Forms.DockStyle.Top;
            this.tcTab.Location = new System.Drawing.Point(0, 0);
            this.tcTab.Name = "tcTab";
            this.tcTab.SelectedIndex = 0;
            this.tcTab.Size = new System.Drawing.Size(501, 385);
            this.tcTab.TabIndex = 3;
            // 
            // gbEvaluatePairedTS
            // 
            this.gbEvaluatePairedTS.Controls.Add(this.lblEvaluatePairedTS);
            this.gbEvaluatePairedTS.Controls.Add(this.tbEvaluatePairedTS);
            this.gbEvaluatePairedTS.Controls.Add(this.btnEvaluatePairedTS);
            this.gbEvaluatePairedTS.Location = new System.Drawing.Point(6, 92);
            this.gbEvaluatePairedTS.Name = "gbEvaluatePairedTS";
            this.gbEvaluatePairedTS.Size = new System.Drawing.Size(245, 75);
            this.gbEvaluatePairedTS.TabIndex = 46;
            this.gbEvaluatePairedTS.TabStop = false;
            this.gbEvaluatePairedTS.Text = "Párování srážkových událostí";
            // 
            // tbEvaluatePairedTS
            // 
            this.tbEvaluatePairedTS.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.tbEvaluatePairedTS.Location = new System.Drawing.Point(199, 19);
            this.tbEvaluatePairedTS.Name = "tbEvaluatePairedTS";
            this.tbEvaluatePairedTS.Size = new System.Drawing.Size(40, 20);
            this.tbEvaluatePairedTS.TabIndex = 45;
            this.tbEvaluatePairedTS.Text = "60";
            // 
            // lblEvaluatePairedTS
            // 
            this.lblEvaluatePairedTS.AutoSize = true;
            this.lblEvaluatePairedTS.Location = new System.Drawing.Point(6, 21);
            this.lblEvaluatePairedTS.Name = "lblEvaluatePairedTS";
            this.lblEvaluatePairedTS.Size = new System.Drawing.Size(191, 13);
            this.lblEvaluatePairedTS.TabIndex = 46;
            this.lblEvaluatePairedTS.Text = "Maximální mezera mezi událostmi [min]:";
            // 
            // sellaTiaObvebexARFDialogue
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(501, 428);
            this.Controls.Add(this.pbShowProgress);
            this.Controls.Add(this.tcTab);
            this.Controls.Add(this.TableLayoutPanel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "sellaTiaObvebexARFDialogue";
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "ARF → scale factor";
            this.Load += new System.EventHandler(this.sellaTiaObvebexARFDialogue_Load);
            this.TableLayoutPanel1.ResumeLayout(false);
            this.tabPage4.ResumeLayout(false);
            this.gbCreateARFIsolines.ResumeLayout(false);
            this.gbCreateARFIsolines.PerformLayout();
            this.gbCreateARFPoints.ResumeLayout(false);
            this.gbCreateARFPoints.PerformLayout();
            this.tabPage3.ResumeLayout(false);
            this.gbPairedTS.ResumeLayout(false);
            this.tabPage2.ResumeLayout(false);
            this.gbLoadExaminatedTS.ResumeLayout(false);
            this.gbSelectedEvents.ResumeLayout(false);
            this.gbSelectedEvents.PerformLayout();
            this.tabPage1.ResumeLayout(false);
            this.gbExaminatedRaingauge.ResumeLayout(false);
            this.gbExaminatedRaingauge.PerformLayout();
            this.gbListOfSelectedRaingauges.ResumeLayout(false);
            this.tabPage0.ResumeLayout(false);
            this.tabPage0.PerformLayout();
            this.tcTab.ResumeLayout(false);
            this.gbEvaluatePairedTS.ResumeLayout(false);
            this.gbEvaluatePairedTS.PerformLayout();
            this.ResumeLayout(false);

        }
    }
}
