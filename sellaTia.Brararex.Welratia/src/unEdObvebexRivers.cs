/*
 * A dialog that lists the names of enabled rivers, shows the name and a consistency status for the
 * chosen river, and lets the user select that river's features on the map or rename it. On Load,
 * the form is localized, the status combo gets its three fixed entries, and then the list is
 * filled. Each list selection goes through GetRiverData, which sets SelectedIndex and
 * SelectedRiverName. The Select and Rename buttons act only on that pair. Renaming writes the new
 * name back into the list and reloads the river's data through the same path.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using sellaTia.TypeLib;

namespace sellaTia.Brararex.Welratia
{
    public partial class unEdObvebexRivers : Form
    {
        // class variables

        private int SelectedIndex = -1;
        /// <summary>
        /// SelectedIndex and SelectedRiverName are always set together by GetRiverData or cleared
        /// together by FillListByData. A value of -1 or an empty string means no river is chosen,
        /// and then Select and Rename do nothing.
        /// </summary>
        private string SelectedRiverName = string.Empty;

        // ------------------------------------------------------------------------------------------------------------
        // constructor
        // ------------------------------------------------------------------------------------------------------------
        public unEdObvebexRivers()
        {
            InitializeComponent();
        }

        // ------------------------------------------------------------------------------------------------------------
        // form events
        // ------------------------------------------------------------------------------------------------------------
        private void unEdObvebexRivers_Load(object sender, EventArgs e)
        {
            sellaTiaObvebexMain.UpdateLanguageOfForm(this);
            // This must run before FillListByData. Filling the list selects index 0, which raises
            // SelectedIndexChanged and sets cbBasicTypeDescription.SelectedIndex, and that only
            // works once the three combo items exist.
            PrepareDialogueBeforeDisplay();
            FillListByData();
        }

        /// <summary>
        /// The split container is stretched to the form width minus a 25-pixel margin. Its height
        /// stops 5 pixels above the button panel, which is anchored bottom-right. Both input fields
        /// then take the width of the right panel. Any layout exception is logged and not rethrown.
        /// </summary>
        private void unEdObvebexRivers_Resize(object sender, EventArgs e)
        {
            try
            {
                // zarovnání SplitContaineru
                SplitContainer1.Width = this.Width - SplitContainer1.Left - 25;
                SplitContainer1.Height = TableLayoutPanel1.Top - SplitContainer1.Top - 5;

                // zarovnání pole
                txtName.Width = SplitContainer1.Panel2.Width;
                cbBasicTypeDescription.Width = SplitContainer1.Panel2.Width;
            }
            catch (Exception ex)
            {
                sellaTiaObvebexMain.GlobalWriteError("unEdObvebexRivers:unEdObvebexRivers_Resize", ex, "");
            }
        }

        // ------------------------------------------------------------------------------------------------------------
        // button events
        // ------------------------------------------------------------------------------------------------------------
        private void bApply_Click(object sender, EventArgs e)
        {
        }

        private void bCancel_Click(object sender, EventArgs e)
        {
            // Closing with Cancel tells the caller that nothing needs to be applied.
            DialogResult = DialogResult.Cancel;
            this.Close();
        }

        // ------------------------------------------------------------------------------------------------------------
        // práce s daty
        // ------------------------------------------------------------------------------------------------------------
        private void bSelect_Click(object sender, EventArgs e)
        {
            // This needs a chosen river. Otherwise the click is ignored and map redrawing is never
            // paused.
            if ((SelectedIndex > -1) && (SelectedRiverName.Length > 0))
            {
                // zastaví vykreslování na mapě
                sellaTiaObvebexMain.sellaTiaService.GlobalStopRedrawing = true;

                // reachy
                string strSELECT = string.Format("ENABLED=true and c_r_river='{0}'", SelectedRiverName.Replace("'", "''"));
                // One filter is built and reused for the reach, cross-section and junction tables,
                // so all three must have the ENABLED and c_r_river columns. Single quotes are
                // doubled for the filter string, so a name a'b becomes 'a''b'.
                List<IFeature> colFeatures = sellaTiaObvebexMain.sellaTiaService.get_Table("r_reach").SelectFeatures(strSELECT);
                // A null or empty result is skipped. Matching features are only added to the
                // selection; nothing selected earlier is cleared here.
                if ((colFeatures != null) && (colFeatures.Count > 0))
                {
                    int intFeatureCount = colFeatures.Count;
                    for (int i = 0; i < intFeatureCount; i++)
                    {
                        // vybere prvek
                        colFeatures[i].Selected = true;
                    }
                }

                // profily
                colFeatures = sellaTiaObvebexMain.sellaTiaService.get_Table("r_cross_section").SelectFeatures(strSELECT);
                if ((colFeatures != null) && (colFeatures.Count > 0))
                {
                    int intFeatureCount = colFeatures.Count;
                    for (int i = 0; i < intFeatureCount; i++)
                    {
                        // vybere prvek
                        colFeatures[i].Selected = true;
                    }
                }

                // křižovatky
                colFeatures = sellaTiaObvebexMain.sellaTiaService.get_Table("r_junction").SelectFeatures(strSELECT);
                if ((colFeatures != null) && (colFeatures.Count > 0))
                {
                    int intFeatureCount = colFeatures.Count;
                    for (int i = 0; i < intFeatureCount; i++)
                    {
                        // vybere prvek
                        colFeatures[i].Selected = true;
                    }
                }

                // Redrawing resumes only after all three tables are processed, so the map is
                // repainted once.
                sellaTiaObvebexMain.sellaTiaService.GlobalStopRedrawing = false;
                sellaTiaObvebexMain.sellaTiaService.Redraw();
            }
        }

        private void bRename_Click(object sender, EventArgs e)
        {
            string strCurrentName = txtName.Text;
            // Renaming needs a chosen river and a non-empty new name in txtName.
            if ((SelectedIndex > -1) && (SelectedRiverName.Length > 0) && (strCurrentName.Length > 0))
            {
                // kontroluje nazvy
                if (lbRivers.Items.Contains(strCurrentName))
                {
                    // Contains compares whole list items. Leaving the name unchanged is also
                    // rejected, because the current name is itself in the list.
                    MessageBox.Show(string.Format(sellaTiaObvebexMain.UpdateLanguageOfItem("prompt_river_name_already_exists"), strCurrentName),
                        sellaTiaObvebexMain.UpdateLanguageOfItem("prompt_attention"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error);
                    return;
                }

                // Drawing is paused so the renamed features across the river's tables are
                // repainted once, at the end.
                sellaTiaObvebexMain.sellaTiaService.GlobalStopRedrawing = true;

                // prejmenuje vsechny reach, r_cross_section, r_junction tohoto toku
                sellaTiaObvebexMain.RenameFeature_River(SelectedRiverName, strCurrentName);
                SelectedRiverName = strCurrentName;
                // The list item must hold the new name before GetRiverData runs, because
                // GetRiverData rereads SelectedRiverName from this item.
                lbRivers.Items[SelectedIndex] = SelectedRiverName;

                // zobrazeni zmenene data v dialogu
                GetRiverData(SelectedIndex);

                MessageBox.Show(sellaTiaObvebexMain.UpdateLanguageOfItem("status_completed"),
                                sellaTiaObvebexMain.UpdateLanguageOfItem("prompt_attention"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Information);

                sellaTiaObvebexMain.sellaTiaService.GlobalStopRedrawing = false;
                sellaTiaObvebexMain.sellaTiaService.Redraw();
            }
        }

        private void lbRivers_SelectedIndexChanged(object sender, EventArgs e)
        {
            // An index of -1, such as after the selection is cleared, is ignored, so the previous
            // river stays chosen.
            if (lbRivers.SelectedIndex > -1)
            {
                // zobrazeni dat prvku v dialogu
                GetRiverData(lbRivers.SelectedIndex);
            }
        }

        // ------------------------------------------------------------------------------------------------------------
        // different methods
        // ------------------------------------------------------------------------------------------------------------
        public void ShowFeature(string river_name)
        {
            // Other code can use this to open the dialog on one river. It works only after Load
            // has filled the list, and it needs an exact name match. Setting SelectedIndex raises
            // SelectedIndexChanged, which loads that river's data.
            if (lbRivers.Items.Contains(river_name))
            {
                int intIndex = lbRivers.Items.IndexOf(river_name);
                lbRivers.SetSelected(intIndex, true);
                lbRivers.SelectedIndex = intIndex;
            }
        }

        private void PrepareDialogueBeforeDisplay()
        {
            // The order of these items sets the indexes used in GetRiverData: 0 for no reaches, 1
            // for reaches not in order, 2 for reaches in order.
            cbBasicTypeDescription.Items.Clear();
            cbBasicTypeDescription.Items.Add(sellaTiaObvebexMain.UpdateLanguageOfItem("river_exists_no"));
            cbBasicTypeDescription.Items.Add(sellaTiaObvebexMain.UpdateLanguageOfItem("river_exists_not_consistent"));
            cbBasicTypeDescription.Items.Add(sellaTiaObvebexMain.UpdateLanguageOfItem("river_exists_consistent"));
        }

        private void FillListByData()
        {
            lbRivers.Items.Clear();
            // Only names from features with ENABLED=true are listed.
            List<string> colRiverNames = unEdObvebexFindSelect.GetListOfRiverNames("ENABLED=true");

            // Setting SelectedIndex to 0 below raises SelectedIndexChanged, which fills txtName
            // and the combo. Because lbRivers is sorted, index 0 is the alphabetically first name,
            // not the first one returned.
            if ((colRiverNames != null) && (colRiverNames.Count > 0))
            {
                int intNames = colRiverNames.Count;
                for (int i = 0; i < intNames; i++)
                {
                    lbRivers.Items.Add(colRiverNames[i]);
                }

                // selektne prvni prvek a zobrazi string do SelectedRiverName
                lbRivers.SelectedIndex = 0;
            }
            else
            {
                // With no rivers listed, the state is reset so both action buttons stay inert.
                SelectedIndex = -1;
                SelectedRiverName = string.Empty;
            }
        }

        private void GetRiverData(int list_index)
        {
            // Out-of-range indexes leave the current state and fields unchanged.
            if ((list_index > -1) && (lbRivers.Items.Count > list_index))
            {
                SelectedIndex = list_index;
                SelectedRiverName = lbRivers.Items[SelectedIndex].ToString();

                // zobrazim Selected prvek
                txtName.Text = SelectedRiverName;

                // Obnova select dat
                bool blnRightOrder = false;
                // blnRightOrder is filled by reference, and it is read only when at least one
                // reach is returned.
                List<IFeature> colReaches = unEdObvebexFindSelect.GetLineOfRiverReachesInTheRightOrder(SelectedRiverName, ref blnRightOrder);
                if ((colReaches != null) && (colReaches.Count > 0))
                {
                    // For example, a river with reaches found in the right order shows index 2. A
                    // river with reaches out of order shows 1. A river with no reaches shows 0.
                    if (blnRightOrder)
                    {
                        cbBasicTypeDescription.SelectedIndex = 2;
                    }
                    else
                    {
                        cbBasicTypeDescription.SelectedIndex = 1;
                    }
                }
                else
                {
                    cbBasicTypeDescription.SelectedIndex = 0;
                }
            }
        }
    }
}
