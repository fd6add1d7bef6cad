/*
 * Drives a dockable tool window that edits a longitudinal profile. The user opens one function
 * with a button, picks a from and to stationing in two combos and, for most functions, types a
 * value. Apply then rewrites terrain Z, node and link depths or river cross-sections in place, in
 * the shared link list. panCon.Tag holds the Name of the button whose panel is open, and both the
 * layout code and the Apply dispatch branch on it. Each change of range, function or value is
 * raised through two events so listeners can draw a preview. SetListOfLinks fills the combos, the
 * Shown handler picks buttons for sellaTiaLPMain.FormatType, and every click ends with the Resize
 * handler restacking the controls.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace sellaTia.LongProfile
{
    public partial class sellaTiaLPTools : WeifenLuo.WinFormsUI.Docking.DockContent
    {
        /// <summary>
        /// Both events carry a combo index, the chosen function and its value. They are raised each
        /// time a combo handler runs, from SetStuffVisible, and with -1 and None from
        /// InitLocalStuff(true), which tells listeners that no range is active.
        /// </summary>
        internal event EventType_FunctionIndexChange OnEvent_FunctionStartIndexChanged;
        internal event EventType_FunctionIndexChange OnEvent_FunctionEndIndexChanged;

        /// <summary>
        /// Combo indices of the range ends, -1 when none is chosen. Start index s is read at link
        /// s's EndNode and end index e at link e − 1's StartNode, so a usable range needs e &gt; s,
        /// which the combo handlers keep.
        /// </summary>
        private int m_StartIndex;
        private int m_EndIndex;
        /// <summary>
        /// Function sent with the index events; Apply does not read it but dispatches on
        /// panCon.Tag.
        /// </summary>
        private enumFunctionType m_DrawFuncionEffect;
        /// <summary>
        /// Slope in per mille, a shift in metres for MoveUp, or -1 for functions without a value.
        /// txtSlope_TextChanged keeps it equal to the parsed text, and the run methods use it for
        /// the per-link step.
        /// </summary>
        private float m_ValueOfFunctionEffect;
        /// <summary>
        /// Shown in txtCover when UniformSlope opens; RunUniformSlope parses the text box itself at
        /// apply time.
        /// </summary>
        private float m_ValueOfMinCover;

        /// <summary>
        /// Kept as the caller's list reference.
        /// </summary>
        private List<cNode> m_ListOfNodes;
        /// <summary>
        /// Links whose nodes label the combos. The run methods change these links and their nodes
        /// directly, so the edits are seen by whoever holds the same list.
        /// </summary>
        private List<cLink> m_ListOfLinks;

        public sellaTiaLPTools()
        {
            InitializeComponent();
            // Passes false so no event is raised while the constructor runs, when no handler can
            // yet be attached; it only sets the defaults and hides panCon.
            InitLocalStuff(false);
        }

        /// <summary>
        /// Lays out the buttons for the current FormatType each time the window is shown. Buttons
        /// the format uses are enabled and stacked from the top; the others are disabled and moved
        /// out of view.
        /// </summary>
        private void sellaTiaLPTools_Shown(object sender, EventArgs e)
        {
            // btn_distance is the 27 px button height from the designer plus a 6 px gap; hide puts
            // a button far above the client area.
            int margin = 12;
            int hide = -1000;
            int btn_distance = 33;

            // Width is reset to 240 here, and the Resize handler derives the button widths from
            // it.
            this.Width = 240;

            // Sewer formats get all five standard buttons in designer order, stacked 33 px apart
            // starting at y = 12.
            if(sellaTiaLPMain.FormatType == enumFormatType.SewerGravity ||  sellaTiaLPMain.FormatType == enumFormatType.SewerDelivery) // Gravitační nebo výtlaková kanalizace
            {
                #region Gravitační nebo výtlaková kanalizace

                this.btnLineUp.Enabled = true;
                this.btnLineUp.Top = margin;
                this.btnLineUp.Left = margin;

                this.btnUniformSlope.Enabled = true;
                this.btnUniformSlope.Top = this.btnLineUp.Top + btn_distance;
                this.btnUniformSlope.Left = margin;

                this.btnAlignUp.Enabled = true;
                this.btnAlignUp.Top = this.btnUniformSlope.Top + btn_distance;
                this.btnAlignUp.Left = margin;

                this.btnAlignDown.Enabled = true;
                this.btnAlignDown.Top = this.btnAlignUp.Top + btn_distance;
                this.btnAlignDown.Left = margin;

                this.btnMoveUp.Enabled = true;
                this.btnMoveUp.Top = this.btnAlignDown.Top + btn_distance;
                this.btnMoveUp.Left = margin;

                // River buttons are not used for sewers. Their Left is not touched; they are only
                // lifted out of sight.
                this.btnRiverShiftElevationToMin.Enabled = false;
                this.btnRiverShiftElevationToMin.Top = hide;

                this.btnRiverAlignUp.Enabled = false;
                this.btnRiverAlignUp.Top = hide;

                #endregion
            }
            else if (sellaTiaLPMain.FormatType == enumFormatType.WaterSupply)  // Vodovod
            {
                #region Vodovod

                // Water supply has no UniformSlope button, so AlignUp takes its slot directly
                // under LineUp.
                this.btnLineUp.Enabled = true;
                this.btnLineUp.Top = margin;
                this.btnLineUp.Left = margin;

                this.btnUniformSlope.Enabled = false;
                this.btnUniformSlope.Top = hide;

                this.btnAlignUp.Enabled = true;
                this.btnAlignUp.Top = this.btnLineUp.Top + btn_distance;
                this.btnAlignUp.Left = margin;

                this.btnAlignDown.Enabled = true;
                this.btnAlignDown.Top = this.btnAlignUp.Top + btn_distance;
                this.btnAlignDown.Left = margin;

                this.btnMoveUp.Enabled = true;
                this.btnMoveUp.Top = this.btnAlignDown.Top + btn_distance;
                this.btnMoveUp.Left = margin;

                this.btnRiverShiftElevationToMin.Enabled = false;
                this.btnRiverShiftElevationToMin.Top = hide;

                this.btnRiverAlignUp.Enabled = false;
                this.btnRiverAlignUp.Top = hide;

                #endregion
            }
            else if (sellaTiaLPMain.FormatType == enumFormatType.River) //vodní tok
            {
                #region vodní tok

                // For rivers all five standard buttons are hidden and only the two river functions
                // are shown.
                this.btnLineUp.Enabled = false;
                this.btnLineUp.Top = hide;

                this.btnUniformSlope.Enabled = false;
                this.btnUniformSlope.Top = hide;

                this.btnAlignUp.Enabled = false;
                this.btnAlignUp.Top = hide;

                this.btnAlignDown.Enabled = false;
                this.btnAlignDown.Top = hide;

                this.btnMoveUp.Enabled = false;
                this.btnMoveUp.Top = hide;


                // The designer places the river buttons at x = 218; here they move to the left
                // margin so they fit the 240 px window.
                this.btnRiverShiftElevationToMin.Enabled = true;
                this.btnRiverShiftElevationToMin.Top = margin;
                this.btnRiverShiftElevationToMin.Left = margin;

                this.btnRiverAlignUp.Enabled = true;
                this.btnRiverAlignUp.Top = this.btnRiverShiftElevationToMin.Top + btn_distance;
                this.btnRiverAlignUp.Left = margin;

                #endregion
            }

            // Resize applies the widths and the final vertical positions, including panCon when a
            // panel is open.
            this.sellaTiaLPTools_Resize(sender, e);
        }

        /// <summary>
        /// Sets button and panel widths from the form width, then hands the vertical stacking to
        /// the helper for the format. FormatType values other than the three handled leave the
        /// layout unchanged.
        /// </summary>
        private void sellaTiaLPTools_Resize(object sender, EventArgs e)
        {
            int min_width = 200;
            int this_width = 200;
            int margin = 12;

            // When the dock close button is visible, one more margin is taken off. Example: Width
            // 240 gives 240 − 24 = 216 without it and 240 − 36 = 204 with it.
            if (!this.CloseButtonVisible)
            {
                this_width = this.Width - 2 * margin;
            }
            else
            {
                this_width = this.Width - 3 * margin;
            }
            // Widths below 200 px, the designer width of the buttons, are raised to 200.
            if (this_width < min_width)
            {
                this_width = min_width;
            }

            if (sellaTiaLPMain.FormatType == enumFormatType.SewerGravity || sellaTiaLPMain.FormatType == enumFormatType.SewerDelivery) // Gravitační nebo výtlaková kanalizace
            {
                #region Gravitační nebo výtlaková kanalizace

                this.btnLineUp.Width = this_width;
                this.btnUniformSlope.Width = this_width;
                this.btnAlignUp.Width = this_width;
                this.btnAlignDown.Width = this_width;
                this.btnMoveUp.Width = this_width;
                this.panCon.Width = this_width;

                // 33 is the same button pitch used in the Shown handler.
                this.sellaTiaLPTools_Resize_FormatType_Sewer(33);

                #endregion
            }
            else if (sellaTiaLPMain.FormatType == enumFormatType.WaterSupply)  // Vodovod
            {
                #region Vodovod

                // UniformSlope is left out because it is hidden for water supply.
                this.btnLineUp.Width = this_width;
                this.btnAlignUp.Width = this_width;
                this.btnAlignDown.Width = this_width;
                this.btnMoveUp.Width = this_width;
                this.panCon.Width = this_width;

                this.sellaTiaLPTools_Resize_FormatType_Water(33);
                #endregion
            }
            else if (sellaTiaLPMain.FormatType == enumFormatType.River) //vodní tok
            {
                #region vodní tok

                // Only the river buttons and the panel are resized for rivers.
                this.btnRiverShiftElevationToMin.Width = this_width;
                this.btnRiverAlignUp.Width = this_width;
                this.panCon.Width = this_width;

                sellaTiaLPTools_Resize_FormatType_River(33);

                #endregion
            }
        }

        /// <summary>
        /// A close by the user only hides the window. State is reset, which raises the
        /// cleared-range events, the close is cancelled, and the same instance stays for the next
        /// show. A close for any other reason goes through.
        /// </summary>
        private void sellaTiaLPTools_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (e.CloseReason == CloseReason.UserClosing)
            {
                this.InitLocalStuff(true);
                e.Cancel = true;
                this.Hide();
            }
        }

        /// <summary>
        /// Closes the open panel without changing the profile, then restacks the buttons that the
        /// panel was pushing down.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.InitLocalStuff(true);
            this.sellaTiaLPTools_Resize(this, new EventArgs());
        }

        /// <summary>
        /// Runs the function whose button Name is in panCon.Tag, then resets all state and
        /// relayouts. Nothing happens when no panel is open. Each run method reads its values from
        /// the text boxes itself.
        /// </summary>
        private void btnApply_Click(object sender, EventArgs e)
        {
            if (this.panCon.Tag != null)
            {
                if (string.Equals(this.panCon.Tag.ToString(), this.btnLineUp.Name))
                {
                    this.RunLineUp();
                }
                else if (string.Equals(this.panCon.Tag.ToString(), this.btnUniformSlope.Name))
                {
                    this.RunUniformSlope();
                }
                else if (string.Equals(this.panCon.Tag.ToString(), this.btnAlignUp.Name))
                {
                    this.RunAlignUp();
                }
                else if (string.Equals(this.panCon.Tag.ToString(), this.btnAlignDown.Name))
                {
                    this.RunAlignDown();
                }
                else if (string.Equals(this.panCon.Tag.ToString(), this.btnMoveUp.Name))
                {
                    this.RunMoveUp();
                }
                else if (string.Equals(this.panCon.Tag.ToString(), this.btnRiverShiftElevationToMin.Name))
                {
                    this.RiverShiftElevationToMin();
                }
                else if (string.Equals(this.panCon.Tag.ToString(), this.btnRiverAlignUp.Name))
                {
                    // btnRiverAlignUp opens with function type AlignUp, so only the Tag keeps it
                    // apart from btnAlignUp here.
                    this.RiverAlignUp();
                }

                // The reset also tells listeners that the range is gone, so any preview is dropped
                // after the edit. This also happens when the run method's guard stopped it.
                this.InitLocalStuff(true);
                this.sellaTiaLPTools_Resize(this, new EventArgs());
            }

        }

        /// <summary>
        /// Each function button is a toggle. Clicking the button whose panel is open closes it; any
        /// other click sets panCon up for this function and shows it. The other function buttons
        /// follow the same pattern.
        /// </summary>
        private void btnLineUp_Click(object sender, EventArgs e)
        {
            if (this.panCon.Tag != null && string.Equals(this.panCon.Tag.ToString(), this.btnLineUp.Name))
            {
                this.InitLocalStuff(true);
            }
            else
            {
                this.m_DrawFuncionEffect = enumFunctionType.LineUp;
                // -1 marks that LineUp takes no value; the slope and cover rows are hidden below.
                this.m_ValueOfFunctionEffect = -1;
                this.panCon.Tag = this.btnLineUp.Name;

                this.lblFunction.Text = this.btnLineUp.Text;

                this.lblSlope.Visible = false;
                this.txtSlope.Visible = false;

                this.lblCover.Visible = false;
                this.txtCover.Visible = false;

                // The terrain option is shown for LineUp. When it is checked, RunLineUp also puts
                // terrain Z on the straight line.
                this.chbTerrain.Text = "Zahrnout terén";
                this.chbTerrain.Visible = true;

                // Fills the combos and raises the range events with this function and value.
                this.SetStuffVisible();
            }

            // Restacks so that panCon appears under this button, or disappears when it was toggled
            // off.
            this.sellaTiaLPTools_Resize(this, new EventArgs());
        }

        /// <summary>
        /// Opens UniformSlope with a 5 ‰ default, with both the slope and the minimum cover rows
        /// visible.
        /// </summary>
        private void btnUniformSlope_Click(object sender, EventArgs e)
        {
            if (this.panCon.Tag != null && string.Equals(this.panCon.Tag.ToString(), this.btnUniformSlope.Name))
            {
                this.InitLocalStuff(true);
            }
            else
            {
                this.m_DrawFuncionEffect = enumFunctionType.UniformSlope;
                // The field is set before txtSlope.Text below, so the TextChanged handler finds an
                // equal value and does not call SetStuffVisible a second time.
                this.m_ValueOfFunctionEffect = 5;
                this.panCon.Tag = this.btnUniformSlope.Name;

                this.lblFunction.Text = this.btnUniformSlope.Text;

                this.lblSlope.Visible = true;
                this.lblSlope.Text = "Hodnota sklonu [‰]:";
                this.txtSlope.Visible = true;
                this.txtSlope.Text = this.m_ValueOfFunctionEffect.ToString();

                this.lblCover.Visible = true;
                this.lblCover.Text = "Min. krytí [m]:";
                this.txtCover.Visible = true;
                 
                // After InitLocalStuff this shows 1.8 in the current culture's number format,
                // which replaces the designer's 5.
                this.txtCover.Text = this.m_ValueOfMinCover.ToString();
                this.chbTerrain.Visible = false;

                this.SetStuffVisible();
            }

            this.sellaTiaLPTools_Resize(this, new EventArgs());
        }

        /// <summary>
        /// Opens AlignUp with a 5 ‰ default; only the slope row is visible.
        /// </summary>
        private void btnAlignUp_Click(object sender, EventArgs e)
        {
            if (this.panCon.Tag != null && string.Equals(this.panCon.Tag.ToString(), this.btnAlignUp.Name))
            {
                this.InitLocalStuff(true);
            }
            else
            {
                this.m_DrawFuncionEffect = enumFunctionType.AlignUp;
                this.m_ValueOfFunctionEffect = 5;
                this.panCon.Tag = this.btnAlignUp.Name;

                this.lblFunction.Text = this.btnAlignUp.Text;

                this.lblSlope.Visible = true;
                this.lblSlope.Text = "Hodnota sklonu [‰]:";
                this.txtSlope.Visible = true;
                this.txtSlope.Text = this.m_ValueOfFunctionEffect.ToString();

                this.lblCover.Visible = false;
                this.txtCover.Visible = false;
                this.chbTerrain.Visible = false;

                this.SetStuffVisible();
            }

            this.sellaTiaLPTools_Resize(this, new EventArgs());
        }

        /// <summary>
        /// Opens AlignDown, the mirror of AlignUp, with the same 5 ‰ default and slope row.
        /// </summary>
        private void btnAlignDown_Click(object sender, EventArgs e)
        {
            if (this.panCon.Tag != null && string.Equals(this.panCon.Tag.ToString(), this.btnAlignDown.Name))
            {
                this.InitLocalStuff(true);
            }
            else
            {
                this.m_DrawFuncionEffect = enumFunctionType.AlignDown;
                this.m_ValueOfFunctionEffect = 5;
                this.panCon.Tag = this.btnAlignDown.Name;

                this.lblFunction.Text = this.btnAlignDown.Text;

                this.lblSlope.Visible = true;
                this.lblSlope.Text = "Hodnota sklonu [‰]:";
                this.txtSlope.Visible = true;
                this.txtSlope.Text = this.m_ValueOfFunctionEffect.ToString();

                this.lblCover.Visible = false;
                this.txtCover.Visible = false;
                this.chbTerrain.Visible = false;

                this.SetStuffVisible();
            }

            this.sellaTiaLPTools_Resize(this, new EventArgs());

        }

        /// <summary>
        /// Opens MoveUp. The slope text box is reused for a shift in metres, with 1 m as the
        /// default, and the terrain option is shown.
        /// </summary>
        private void btnMoveUp_Click(object sender, EventArgs e)
        {
            if (this.panCon.Tag != null && string.Equals(this.panCon.Tag.ToString(), this.btnMoveUp.Name))
            {
                this.InitLocalStuff(true);
            }
            else
            {
                this.m_DrawFuncionEffect = enumFunctionType.MoveUp;
                this.m_ValueOfFunctionEffect = 1;
                this.panCon.Tag = this.btnMoveUp.Name;

                this.lblFunction.Text = this.btnMoveUp.Text;
                
                this.lblSlope.Visible = true;
                // The label changes because the same text box now holds metres, not per mille.
                this.lblSlope.Text = "Hodnota posunu [m]:";
                this.txtSlope.Visible = true;
                this.txtSlope.Text = this.m_ValueOfFunctionEffect.ToString();

                this.lblCover.Visible = false;
                this.txtCover.Visible = false;

                this.chbTerrain.Text = "Zahrnout terén";
                this.chbTerrain.Visible = true;

                this.SetStuffVisible();
            }

            this.sellaTiaLPTools_Resize(this, new EventArgs());

        }

        /// <summary>
        /// Opens the river bottom-to-minimum function. It takes no value, so every input row is
        /// hidden and only the range combos remain.
        /// </summary>
        private void btnRiverShiftElevationToMin_Click(object sender, EventArgs e)
        {
            if (this.panCon.Tag != null && string.Equals(this.panCon.Tag.ToString(), this.btnRiverShiftElevationToMin.Name))
            {
                this.InitLocalStuff(true);
            }
            else
            {
                this.m_DrawFuncionEffect = enumFunctionType.RiverShiftElevationToMin;
                this.m_ValueOfFunctionEffect = -1;
                this.panCon.Tag = this.btnRiverShiftElevationToMin.Name;

                this.lblFunction.Text = this.btnRiverShiftElevationToMin.Text;

                this.lblSlope.Visible = false;
                this.txtSlope.Visible = false;

                this.lblCover.Visible = false;
                this.txtCover.Visible = false;

                this.chbTerrain.Visible = false;

                this.SetStuffVisible();
            }

            this.sellaTiaLPTools_Resize(this, new EventArgs());
        }

        /// <summary>
        /// Opens the river slope alignment with a 0.5 ‰ default.
        /// </summary>
        private void btnRiverAlignUp_Click(object sender, EventArgs e)
        {
            if (this.panCon.Tag != null && string.Equals(this.panCon.Tag.ToString(), this.btnRiverAlignUp.Name))
            {
                this.InitLocalStuff(true);
            }
            else
            {
                // Reuses the AlignUp function type for the listeners; Apply tells the two
                // functions apart by the Tag set below.
                this.m_DrawFuncionEffect = enumFunctionType.AlignUp;
                this.m_ValueOfFunctionEffect = 0.5f;
                this.panCon.Tag = this.btnRiverAlignUp.Name;

                this.lblFunction.Text = this.btnRiverAlignUp.Text;

                this.lblSlope.Visible = true;
                this.lblSlope.Text = "Hodnota sklonu [‰]:";
                this.txtSlope.Visible = true;
                this.txtSlope.Text = this.m_ValueOfFunctionEffect.ToString();

                this.lblCover.Visible = false;
                this.txtCover.Visible = false;
                this.chbTerrain.Visible = false;

                this.SetStuffVisible();
            }

            this.sellaTiaLPTools_Resize(this, new EventArgs());
        }

        /// <summary>
        /// Keeps the start before the end. The last item can only be an end, so choosing it moves
        /// the start one back; setting SelectedIndex re-enters this handler with the corrected
        /// index.
        /// </summary>
        private void cbStart_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.cbStart.SelectedIndex == this.cbStart.Items.Count - 1)
            {
                this.cbStart.SelectedIndex = this.cbStart.Items.Count - 2;
            }

            this.m_StartIndex = this.cbStart.SelectedIndex;
            // Example: with the end at 3 and at least five items, picking start 3 moves the end to
            // 4, which in turn runs cbEnd's handler. The start is stored first so that the check
            // there sees the new value.
            if (this.m_StartIndex != -1 && this.m_StartIndex >= this.m_EndIndex && this.cbEnd.Items.Count > 0)
            {
                this.cbEnd.SelectedIndex = this.m_StartIndex + 1;
            }

            // Listeners get the start index after any correction.
            this.OnEvent_FunctionStartIndexChanged(this.m_StartIndex, this.m_DrawFuncionEffect, this.m_ValueOfFunctionEffect);
        }
                
        /// <summary>
        /// Mirror of the start handler. Item 0 can only be a start, so choosing it as the end moves
        /// the end to 1, and an end at or before the start pulls the start back to end − 1.
        /// </summary>
        private void cbEnd_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.cbEnd.SelectedIndex == 0)
            {
                this.cbEnd.SelectedIndex = 1;
            }

            this.m_EndIndex = this.cbEnd.SelectedIndex;
            // Example: with start 2, choosing end 2 sets the start to 1.
            if (this.m_EndIndex != -1 && this.m_StartIndex >= this.m_EndIndex && this.cbStart.Items.Count > 0)
            {
                this.cbStart.SelectedIndex = this.m_EndIndex - 1;
            }

            this.OnEvent_FunctionEndIndexChanged(this.m_EndIndex, this.m_DrawFuncionEffect, this.m_ValueOfFunctionEffect);
        }

        /// <summary>
        /// Keeps m_ValueOfFunctionEffect in step with txtSlope. Text that does not parse in the
        /// current culture, such as an empty box, is put back to the last good value, which
        /// re-enters this handler with text that parses.
        /// </summary>
        private void txtSlope_TextChanged(object sender, EventArgs e)
        {
            float value = 0f;
            if (!float.TryParse(this.txtSlope.Text, out value))
            {
                this.txtSlope.Text = this.m_ValueOfFunctionEffect.ToString();
            }
            else
            {
                // Comparing the boxed floats tests exact equality, so retyping the same number
                // raises no events.
                if (!object.Equals(this.m_ValueOfFunctionEffect, value))
                {
                    this.m_ValueOfFunctionEffect = value;
                    // Refreshes the combos and re-raises both events so listeners redraw with the
                    // new value.
                    this.SetStuffVisible();
                }
            }
        }

        /// <summary>
        /// Resets the function, value, range and cover to their defaults and hides panCon. With
        /// run_events true it also tells listeners that the range is cleared and clears both combo
        /// selections.
        /// </summary>
        private void InitLocalStuff(bool run_events = true)
        {
            this.m_DrawFuncionEffect = enumFunctionType.None;
            this.m_ValueOfFunctionEffect = -1;
            // Default minimum cover in metres, shown when UniformSlope opens.
            this.m_ValueOfMinCover = 1.8f;

            this.m_StartIndex = -1;
            this.m_EndIndex = -1;

            this.panCon.Tag = null;
            this.panCon.Visible = false;

            if (run_events)
            {
                // The events are raised before the combos are cleared, with the fields already
                // reset.
                this.OnEvent_FunctionStartIndexChanged(this.m_StartIndex, this.m_DrawFuncionEffect, this.m_ValueOfFunctionEffect);
                this.OnEvent_FunctionEndIndexChanged(this.m_EndIndex, this.m_DrawFuncionEffect, this.m_ValueOfFunctionEffect);

                this.cbStart.SelectedIndex = -1;
                this.cbEnd.SelectedIndex = -1;
            }

        }

        /// <summary>
        /// Shows panCon, refills the combos from m_ListOfLinks and selects a range. It defaults to
        /// the whole profile, start 0 and end at the last item: for example, 4 links give 5 items,
        /// so the default range is 0 to 4.
        /// </summary>
        private void SetStuffVisible()
        {
            this.panCon.Visible = true;
            this.FillCombos();

            if (this.m_StartIndex == -1)
            {
                this.m_StartIndex = 0;
            }

            if (this.m_EndIndex == -1)
            {
                this.m_EndIndex = this.cbEnd.Items.Count - 1;
            }

            // Setting the selections runs the combo handlers, which can correct the pair and raise
            // the events themselves.
            this.cbStart.SelectedIndex = this.m_StartIndex;
            this.cbEnd.SelectedIndex = this.m_EndIndex;

            // Raised again here so listeners see the current function and value even when the
            // selections did not change.
            this.OnEvent_FunctionStartIndexChanged(this.m_StartIndex, this.m_DrawFuncionEffect, this.m_ValueOfFunctionEffect);
            this.OnEvent_FunctionEndIndexChanged(this.m_EndIndex, this.m_DrawFuncionEffect, this.m_ValueOfFunctionEffect);
        }

        private bool CanShiftNodeInvert(cNode node, float new_invert)
        {
            return true;
        }

        /// <summary>
        /// Lists one item per link for its EndNode, then one more for the last link's StartNode, in
        /// both combos. Each item shows the stationing with two decimals and the node name in
        /// brackets. So n links give n + 1 points, and the run methods read end item e from link e
        /// − 1's StartNode.
        /// </summary>
        private void FillCombos()
        {
            this.cbStart.Items.Clear();
            this.cbEnd.Items.Clear();

            if (this.m_ListOfLinks != null && this.m_ListOfLinks.Count > 0)
            {
                int count = this.m_ListOfLinks.Count;
                for (int i = 0; i < count; i++)
                {
                    this.cbStart.Items.Add(string.Format("{0:f2} ({1})", this.m_ListOfLinks[i].EndNode.Stationing, this.m_ListOfLinks[i].EndNode.Name));
                    this.cbEnd.Items.Add(string.Format("{0:f2} ({1})", this.m_ListOfLinks[i].EndNode.Stationing, this.m_ListOfLinks[i].EndNode.Name));
                }

                // The last item has no link of its own at index count; this is why cbStart never
                // keeps it and the run methods use m_EndIndex − 1.
                this.cbStart.Items.Add(string.Format("{0:f2} ({1})", this.m_ListOfLinks[count - 1].StartNode.Stationing, this.m_ListOfLinks[count - 1].StartNode.Name));
                this.cbEnd.Items.Add(string.Format("{0:f2} ({1})", this.m_ListOfLinks[count - 1].StartNode.Stationing, this.m_ListOfLinks[count - 1].StartNode.Name));

                // Nothing is selected after a refill; callers set the indices they want.
                this.cbStart.SelectedIndex = -1;
                this.cbEnd.SelectedIndex = -1;
            }
        }

        /// <summary>
        /// Stacks the sewer buttons under btnLineUp, which keeps the Top set in the Shown handler,
        /// and inserts panCon under the button named in its Tag. Buttons below the panel are pushed
        /// down by the panel height plus 5 px.
        /// </summary>
        private void sellaTiaLPTools_Resize_FormatType_Sewer(int button_distance)
        {
            if (this.panCon.Visible && this.panCon.Tag != null)
            {
                // Example: panCon at its designer height of 217 px gives 222. With LineUp open at
                // y 12 the panel goes to 45 and UniformSlope to 267, then the others to 300, 333
                // and 366.
                int pan_height = this.panCon.Height + 5;
                if (string.Equals(this.panCon.Tag.ToString(), this.btnLineUp.Name))
                {
                    this.panCon.Top = this.btnLineUp.Top + button_distance;
                    this.btnUniformSlope.Top = this.panCon.Top + pan_height;
                    this.btnAlignUp.Top = this.btnUniformSlope.Top + button_distance;
                    this.btnAlignDown.Top = this.btnAlignUp.Top + button_distance;
                    this.btnMoveUp.Top = this.btnAlignDown.Top + button_distance;
                }
                else if (string.Equals(this.panCon.Tag.ToString(), this.btnUniformSlope.Name))
                {
                    this.btnUniformSlope.Top = this.btnLineUp.Top + button_distance;
                    this.panCon.Top = this.btnUniformSlope.Top + button_distance;
                    this.btnAlignUp.Top = this.panCon.Top + pan_height;
                    this.btnAlignDown.Top = this.btnAlignUp.Top + button_distance;
                    this.btnMoveUp.Top = this.btnAlignDown.Top + button_distance;
                }
                else if (string.Equals(this.panCon.Tag.ToString(), this.btnAlignUp.Name))
                {
                    this.btnUniformSlope.Top = this.btnLineUp.Top + button_distance;
                    this.btnAlignUp.Top = this.btnUniformSlope.Top + button_distance;
                    this.panCon.Top = this.btnAlignUp.Top + button_distance;
                    this.btnAlignDown.Top = this.panCon.Top + pan_height;
                    this.btnMoveUp.Top = this.btnAlignDown.Top + button_distance;
                }
                else if (string.Equals(this.panCon.Tag.ToString(), this.btnAlignDown.Name))
                {
                    this.btnUniformSlope.Top = this.btnLineUp.Top + button_distance;
                    this.btnAlignUp.Top = this.btnUniformSlope.Top + button_distance;
                    this.btnAlignDown.Top = this.btnAlignUp.Top + button_distance;
                    this.panCon.Top = this.btnAlignDown.Top + button_distance;
                    this.btnMoveUp.Top = this.panCon.Top + pan_height;
                }
                else if (string.Equals(this.panCon.Tag.ToString(), this.btnMoveUp.Name))
                {
                    this.btnUniformSlope.Top = this.btnLineUp.Top + button_distance;
                    this.btnAlignUp.Top = this.btnUniformSlope.Top + button_distance;
                    this.btnAlignDown.Top = this.btnAlignUp.Top + button_distance;
                    this.btnMoveUp.Top = this.btnAlignDown.Top + button_distance;
                    this.panCon.Top = this.btnMoveUp.Top + button_distance;
                }
                else
                {
                    // A Tag that names none of these buttons closes the panel and falls back to
                    // the plain stack.
                    this.panCon.Tag = null;
                    this.panCon.Visible = false;
                    this.btnUniformSlope.Top = this.btnLineUp.Top + button_distance;
                    this.btnAlignUp.Top = this.btnUniformSlope.Top + button_distance;
                    this.btnAlignDown.Top = this.btnAlignUp.Top + button_distance;
                    this.btnMoveUp.Top = this.btnAlignDown.Top + button_distance;
                }
            }
            else
            {
                // With no open panel, the four buttons follow btnLineUp at a 33 px pitch.
                this.btnUniformSlope.Top = this.btnLineUp.Top + button_distance;
                this.btnAlignUp.Top = this.btnUniformSlope.Top + button_distance;
                this.btnAlignDown.Top = this.btnAlignUp.Top + button_distance;
                this.btnMoveUp.Top = this.btnAlignDown.Top + button_distance;
            }
        }

        /// <summary>
        /// Same stacking as the sewer helper, without btnUniformSlope.
        /// </summary>
        private void sellaTiaLPTools_Resize_FormatType_Water(int button_distance)
        {
            if (this.panCon.Visible && this.panCon.Tag != null)
            {
                int pan_height = this.panCon.Height + 5;
                if (string.Equals(this.panCon.Tag.ToString(), this.btnLineUp.Name))
                {
                    this.panCon.Top = this.btnLineUp.Top + button_distance;
                    this.btnAlignUp.Top = this.panCon.Top + pan_height;
                    this.btnAlignDown.Top = this.btnAlignUp.Top + button_distance;
                    this.btnMoveUp.Top = this.btnAlignDown.Top + button_distance;
                }
                else if (string.Equals(this.panCon.Tag.ToString(), this.btnAlignUp.Name))
                {
                    this.btnAlignUp.Top = this.btnLineUp.Top + button_distance;
                    this.panCon.Top = this.btnAlignUp.Top + button_distance;
                    this.btnAlignDown.Top = this.panCon.Top + pan_height;
                    this.btnMoveUp.Top = this.btnAlignDown.Top + button_distance;
                }
                else if (string.Equals(this.panCon.Tag.ToString(), this.btnAlignDown.Name))
                {
                    this.btnAlignUp.Top = this.btnLineUp.Top + button_distance;
                    this.btnAlignDown.Top = this.btnAlignUp.Top + button_distance;
                    this.panCon.Top = this.btnAlignDown.Top + button_distance;
                    this.btnMoveUp.Top = this.panCon.Top + pan_height;
                }
                else if (string.Equals(this.panCon.Tag.ToString(), this.btnMoveUp.Name))
                {
                    this.btnAlignUp.Top = this.btnLineUp.Top + button_distance;
                    this.btnAlignDown.Top = this.btnAlignUp.Top + button_distance;
                    this.btnMoveUp.Top = this.btnAlignDown.Top + button_distance;
                    this.panCon.Top = this.btnMoveUp.Top + button_distance;
                }
                else
                {
                    this.panCon.Tag = null;
                    this.panCon.Visible = false;
                    this.btnAlignUp.Top = this.btnLineUp.Top + button_distance;
                    this.btnAlignDown.Top = this.btnAlignUp.Top + button_distance;
                    this.btnMoveUp.Top = this.btnAlignDown.Top + button_distance;
                }
            }
            else
            {
                this.btnAlignUp.Top = this.btnLineUp.Top + button_distance;
                this.btnAlignDown.Top = this.btnAlignUp.Top + button_distance;
                this.btnMoveUp.Top = this.btnAlignDown.Top + button_distance;
            }
        }

        /// <summary>
        /// River version: two buttons under btnRiverShiftElevationToMin's position, with panCon
        /// between them or after them.
        /// </summary>
        private void sellaTiaLPTools_Resize_FormatType_River(int button_distance)
        {
            if (this.panCon.Visible && this.panCon.Tag != null)
            {
                int pan_height = this.panCon.Height + 5;
                if (string.Equals(this.panCon.Tag.ToString(), this.btnRiverShiftElevationToMin.Name))
                {
                    this.panCon.Top = this.btnRiverShiftElevationToMin.Top + button_distance;
                    this.btnRiverAlignUp.Top = this.panCon.Top + pan_height;
                }
                else if (string.Equals(this.panCon.Tag.ToString(), this.btnRiverAlignUp.Name))
                {
                    this.btnRiverAlignUp.Top = this.btnRiverShiftElevationToMin.Top + button_distance;
                    this.panCon.Top = this.btnRiverAlignUp.Top + button_distance;
                }
                else
                {
                    this.panCon.Tag = null;
                    this.panCon.Visible = false;
                }
            }
            else
            {
                this.btnRiverAlignUp.Top = this.btnRiverShiftElevationToMin.Top + button_distance;
            }
        }

        /// <summary>
        /// Stores the caller's node list.
        /// </summary>
        internal void SetListOfNodes(ref List<cNode> ListOfNodes)
        {
            this.m_ListOfNodes = ListOfNodes;
        }

        /// <summary>
        /// Takes the link list the tools edit, forgets the old range and rebuilds the combo items
        /// from the new list.
        /// </summary>
        internal void SetListOfLinks(ref List<cLink> ListOfLinks)
        {
            this.m_ListOfLinks = ListOfLinks;
            this.m_StartIndex = -1;
            this.m_EndIndex = -1;
            this.FillCombos();
        }

        /// <summary>
        /// Puts the invert of every node between the start and end points on the straight line
        /// joining the two. With the terrain option it also puts terrain Z on such a line. The two
        /// end points themselves are not changed.
        /// </summary>
        private void RunLineUp()
        {
            // All run methods share this guard: there are links, and the start comes before the
            // end.
            if (this.m_ListOfLinks != null && this.m_ListOfLinks.Count > 0 && this.m_StartIndex > -1 && this.m_EndIndex > this.m_StartIndex)
            {
                #region Real Run

                //1.) určit body A a B mezi kterýma bude přímá linie  [délka uvedena v stanič metrech]
                //2.) na nodech dopočtena pomočí sklonů vyskotni kóta terénu a výysotni kóta dna kanálu.

                cLink starter = this.m_ListOfLinks[this.m_StartIndex];
                // The start point's invert is its Z minus the start link's EndDepth.
                float start_z = starter.EndNode.Z;
                float start_invert = starter.EndNode.Z - starter.EndDepth;

                // The end point is the StartNode of link m_EndIndex − 1, as laid out in
                // FillCombos.
                cLink finisher = this.m_ListOfLinks[this.m_EndIndex - 1];
                float end_z = finisher.StartNode.Z;
                float end_invert = finisher.StartNode.Z - finisher.StartDepth;
                float diff_station = finisher.StartNode.Stationing - starter.EndNode.Stationing;

                // Rise per metre of stationing. Example: start Z 250.00 and invert 248.00, end Z
                // 254.00 and invert 249.00, 100 m apart, give sl_z 0.04 and sl_i 0.01. A node 40 m
                // along then gets invert 248.40 and, with terrain on, Z 251.60, so a depth of
                // 3.20.
                float sl_z = (end_z - start_z) / diff_station;
                float sl_i = (end_invert - start_invert) / diff_station;

                cLink link = null;
                // Walks from the start link through StartNode.LinkIn and ends after the end link;
                // a missing LinkIn stops the walk early.
                do
                {
                    if (link == null)
                    {
                        link = this.m_ListOfLinks[this.m_StartIndex];

                    }
                    else
                    {
                        link = link.StartNode.LinkIn;
                        // Each later link's EndNode is the node set in the previous pass, so
                        // copying its depth keeps both links that meet there on the same invert.
                        link.EndDepth = link.EndNode.DepthOrHeight;
                    }

                    if (link == null)
                    {
                        break;
                    }

                    // Distance is measured from the start point, not from the previous node, so
                    // each node is placed directly on the line.
                    diff_station = link.StartNode.Stationing - this.m_ListOfLinks[this.m_StartIndex].EndNode.Stationing;

                    float new_invert = start_invert + (diff_station * sl_i);
                    float new_z = start_z + (diff_station * sl_z);

                    // Without the terrain option the node keeps its Z, and only its depth changes
                    // to reach the line.
                    if (this.chbTerrain.Checked)
                    {
                        link.StartNode.Z = new_z;
                    }
                    else
                    {
                        new_z = link.StartNode.Z;
                    }

                    // The end link's StartNode is the end point of the line, so it is left as it
                    // is.
                    if (link != this.m_ListOfLinks[this.m_EndIndex - 1])
                    {
                        if (this.CanShiftNodeInvert(link.StartNode, new_invert))
                        {
                            link.StartNode.DepthOrHeight = new_z - new_invert;
                        }
                        link.StartDepth = new_z - new_invert;
                    }

                } while (link != this.m_ListOfLinks[this.m_EndIndex - 1]);

                #endregion
            }
        }

        /// <summary>
        /// Gives each link in the range the typed slope and spreads the leftover height difference
        /// as equal steps at the nodes between the links, so the walk ends on the existing end
        /// invert. When needed, the start is first deepened to the minimum cover.
        /// </summary>
        private void RunUniformSlope()
        {
            if (this.m_ListOfLinks != null && this.m_ListOfLinks.Count > 0 && this.m_StartIndex > -1 && this.m_EndIndex > this.m_StartIndex)
            {
                #region Real Run

                //1.) zjistit hodnotu sklonu k z na pate kusu kanálového tělesa [zadejte hodnotu sklonu v promilech] a minimalního krytí
                //2.) zjistit hodnoty startovní a koncové staničení
                //3.) určíme rozdil staničení v metrech pro pocatek a konec kusu kanálového tělesa
                //4.) určíme rozdíl vyškotniho Z pro pocatek a konec kusu kanálového kusu
                //5.) určíme vypocteny Z rozdil na základě předaného sklonu
                //6.) dorovnáme to mezi sebon tak, abychom se trefi do konce koncové linie (kusu)

                float slope_per_mile = 0f;
                float min_cover = 0f;
                // Both text boxes must parse, or nothing changes.
                if (float.TryParse(this.txtSlope.Text, out slope_per_mile))
                {
                    if(float.TryParse(this.txtCover.Text, out min_cover))
                    { 

                        slope_per_mile /= 1000f;


                        cLink starter = this.m_ListOfLinks[this.m_StartIndex];
                        float start_stationing = starter.EndNode.Stationing;
                        float start_invert = starter.EndNode.Z - starter.EndDepth;
                        // Minimum depth at the start is duct height plus cover, e.g. 0.30 + 1.80 =
                        // 2.10 m. It is compared with EndDepth, which is a depth.
                        float min_depth = starter.DuctHeight + min_cover;

                        // Only a start that is shallower than the minimum is changed.
                        if (starter.EndDepth < min_depth)
                        {
                            if (starter.EndNode.DepthOrHeight >= min_depth)
                            {
                                starter.EndDepth = min_depth;
                            }
                            else if (this.CanShiftNodeInvert(starter.EndNode, starter.EndNode.Z - min_depth))
                            {
                                starter.EndNode.DepthOrHeight = starter.EndNode.Z - min_depth;
                                starter.EndDepth = min_depth;
                            }
                        }

                        // Read again because the lines above may have deepened the start.
                        start_invert = starter.EndNode.Z - starter.EndDepth;

                        cLink finisher = this.m_ListOfLinks[this.m_EndIndex - 1];
                        float end_stationing = finisher.StartNode.Stationing;
                        float end_invert = finisher.StartNode.Z - finisher.StartDepth;

                        // This is the gap between the real end invert and the one the slope alone
                        // would reach. Example: start 100.00, end 101.50, 200 m at 5 ‰ gives 1.50
                        // − 1.00 = 0.50 m. With three links in the range that is 0.25 m per step.
                        float delta_invert = (end_invert - start_invert) - ((end_stationing - start_stationing) * slope_per_mile);
                        // The divisor is the number of links in the range minus one, which is the
                        // count of nodes between them where a step is added.
                        delta_invert /= (this.m_EndIndex - this.m_StartIndex - 1);

                        // Walks the range from the start link through StartNode.LinkIn, as in
                        // RunLineUp.
                        cLink link = null;
                        do
                        {
                            if (link == null)
                            {
                                link = this.m_ListOfLinks[this.m_StartIndex];
                            }
                            else
                            {
                                link = link.StartNode.LinkIn;
                            }

                            if (link == null)
                            {
                                break;
                            }
                            start_stationing = link.EndNode.Stationing;
                            end_stationing = link.StartNode.Stationing;
                            // Each link falls or rises by its own stationing length times the
                            // slope from m_ValueOfFunctionEffect, which txtSlope_TextChanged keeps
                            // equal to the text parsed above.
                            end_invert = (end_stationing - start_stationing) * (this.m_ValueOfFunctionEffect / 1000f);
                            end_invert += start_invert;

                            // Both link ends and the node depth are written. The end link is
                            // included, so its StartDepth is recomputed too.
                            link.EndDepth = link.EndNode.Z - start_invert;
                            link.StartDepth = link.StartNode.Z - end_invert;
                            if (this.CanShiftNodeInvert(link.StartNode, end_invert)) { link.StartNode.DepthOrHeight = link.StartNode.Z - end_invert; }

                            // The step is added at the node, so the next link starts delta_invert
                            // away from where this one ended. Over n links, the n − 1 steps plus
                            // the slope drops add up to the original end invert.
                            start_invert = end_invert + delta_invert;

                        } while (link != this.m_ListOfLinks[this.m_EndIndex - 1]);
                    }
                }
                #endregion
            }
        }

        /// <summary>
        /// Keeps the start point and sets each node up to and including the end point to the start
        /// invert plus its stationing distance times the slope. It writes the node depths and both
        /// ends of every link.
        /// </summary>
        private void RunAlignUp()
        {
            if (this.m_ListOfLinks != null && this.m_ListOfLinks.Count > 0 && this.m_StartIndex > -1 && this.m_EndIndex > this.m_StartIndex)
            {
                #region Real Run

                //1.) zjistit hodnotu sklonu k level na pocteku pocateční linie [zadejte hodnotu sklonu v promilech]
                //2.) zjistit hodnoty startovní a koncové staničení
                //3.) určíme rozdil staničení v metrech pro pocatek a konec kusu kanálového tělesa
                //5.) určíme vypocetní Lev na základě předaného sklonu s daným Z
                //6.) dorovnáme to mezi sebon tak, abychom se trefi do konce koncové linie (kusu)

                float slope_per_mile = 0f;
                if (float.TryParse(this.txtSlope.Text, out slope_per_mile))
                {
                    slope_per_mile /= 1000f;

                    cLink up_linker = this.m_ListOfLinks[this.m_StartIndex];
                    float start_stationing = up_linker.EndNode.Stationing;
                    float start_invert = up_linker.EndNode.Z - up_linker.EndDepth;
                    // end_invert carries the invert set at the previous node into the next link's
                    // EndDepth.
                    float end_invert = start_invert;

                    up_linker = null;
                    do
                    {
                        if (up_linker == null)
                        {
                            up_linker = this.m_ListOfLinks[this.m_StartIndex];

                        }
                        else
                        {
                            up_linker = up_linker.StartNode.LinkIn;
                            if (up_linker != null)
                            {
                                // This link shares its EndNode with the previous link's StartNode,
                                // so its end gets the invert just computed there.
                                up_linker.EndDepth = up_linker.EndNode.Z - end_invert;
                            }
                        }

                        if (up_linker == null)
                        {
                            break;
                        }

                        // Example: start invert 248.00 at stationing 100 and a 5 ‰ slope give a
                        // node at 160 the invert 248.00 + 60 × 0.005 = 248.30.
                        end_invert = (up_linker.StartNode.Stationing - start_stationing) * (this.m_ValueOfFunctionEffect / 1000f);
                        end_invert += start_invert;

                        if (this.CanShiftNodeInvert(up_linker.StartNode, end_invert)) { up_linker.StartNode.DepthOrHeight = up_linker.StartNode.Z - end_invert; }
                        up_linker.StartDepth = up_linker.StartNode.Z - end_invert;
                    } while (up_linker != this.m_ListOfLinks[this.m_EndIndex - 1]);
                }
                #endregion
            }
        }

        /// <summary>
        /// Mirror of RunAlignUp. It keeps the end point and walks through EndNode.LinkOut until the
        /// start link, setting each EndNode to the end invert minus its stationing distance times
        /// the slope. The start point is included, so it moves.
        /// </summary>
        private void RunAlignDown()
        {
            if (this.m_ListOfLinks != null && this.m_ListOfLinks.Count > 0 && this.m_StartIndex > -1 && this.m_EndIndex > this.m_StartIndex)
            {
                #region Real Run

                //1.) zjistit hodnotu sklonu k level na konci koncové linie [zadejte hodnotu sklonu v promilech]
                //2.) zjistit hodnoty startovní a koncové staničení
                //3.) určíme rozdil staničení v metrech pro pocatek a konec kusu kanálového tělesa
                //5.) určíme vypocetní Lev na základě předaného sklonu s daným Z
                //6.) dorovnáme to mezi sebon tak, abychom se trefi do konce koncové linie (kusu)

                float slope_per_mile = 0f;
                if (float.TryParse(this.txtSlope.Text, out slope_per_mile))
                {
                    slope_per_mile /= 1000f;

                    // Starts from the end point, the StartNode of link m_EndIndex − 1.
                    cLink down_linker = this.m_ListOfLinks[this.m_EndIndex - 1];
                    float start_stationing = down_linker.StartNode.Stationing;
                    float start_invert = down_linker.StartNode.Z - down_linker.StartDepth;
                    float end_stationing = start_stationing;
                    float end_invert = start_invert;

                    down_linker = null;
                    do
                    {
                        if (down_linker == null)
                        {
                            down_linker = this.m_ListOfLinks[this.m_EndIndex - 1];

                        }
                        else
                        {
                            down_linker = down_linker.EndNode.LinkOut;
                            if (down_linker != null)
                            {
                                // The link met next shares its StartNode with the previous link's
                                // EndNode, so its start depth takes the invert just set there.
                                down_linker.StartDepth = down_linker.StartNode.Z - end_invert;
                            }
                        }

                        if (down_linker == null)
                        {
                            break;
                        }

                        end_stationing = down_linker.EndNode.Stationing;
                        // Example: end invert 250.00 at stationing 300 and a 5 ‰ slope give a node
                        // at 240 the invert 250.00 − 60 × 0.005 = 249.70.
                        end_invert = (start_stationing - end_stationing) * (this.m_ValueOfFunctionEffect / 1000f);
                        end_invert = start_invert - end_invert;

                        if (this.CanShiftNodeInvert(down_linker.EndNode, end_invert)) { down_linker.EndNode.DepthOrHeight = down_linker.EndNode.Z - end_invert; }
                        down_linker.EndDepth = down_linker.EndNode.Z - end_invert;
                    } while (down_linker != this.m_ListOfLinks[this.m_StartIndex]);
                }
                #endregion
            }
        }

        /// <summary>
        /// Shifts every node from the start point to the end point by the typed value, and the same
        /// for the nodes each link reports as connected. With the terrain option Z moves and depths
        /// stay, so terrain and invert move together. Without it, depths shrink by the shift, so
        /// only the invert moves. Example: with a shift of 0.5, a depth of 3.00 becomes 2.50 and
        /// the invert rises 0.5 m; a negative shift lowers it.
        /// </summary>
        private void RunMoveUp()
        {
            if (this.m_ListOfLinks != null && this.m_ListOfLinks.Count > 0 && this.m_StartIndex > -1 && this.m_EndIndex > this.m_StartIndex)
            {
                #region Real Run

                //1.) zjistit hodnotu posunu [hodnota plus zvýší dno, mínu sníží dno]
                //2.) zjistit hodnoty startovní a koncové staničení
                //5.) podle informace o terénu spustit kód
                //6.) dorovnáme to mezi sebon tak, abychom se trefi do konce koncové linie (kusu)

                float shift = 0f;
                // The shift is in metres, so unlike a slope it is not divided by 1000.
                if (float.TryParse(this.txtSlope.Text, out shift))
                {
                    cLink up_linker = null;
                    do
                    {
                        if (up_linker == null)
                        {
                            up_linker = this.m_ListOfLinks[this.m_StartIndex];

                            // The start point is handled once here. Later passes shift only each
                            // link's StartNode, so no node is shifted twice.
                            if (this.chbTerrain.Checked)
                            {
                                up_linker.EndNode.Z += shift;
                            }
                            else
                            {
                                // Depth drops on both the link end and the node so the two stay
                                // equal.
                                up_linker.EndDepth -= shift;
                                up_linker.EndNode.DepthOrHeight -= shift;
                            }
                        }
                        else
                        {
                            // Without the terrain option only the link's EndDepth is shifted here,
                            // because its EndNode was already shifted in the previous pass.
                            up_linker = up_linker.StartNode.LinkIn;
                            if (!this.chbTerrain.Checked)
                            {
                                up_linker.EndDepth -= shift;
                            }
                        }

                        if (up_linker == null)
                        {
                            break;
                        }

                        if (this.chbTerrain.Checked)
                        {
                            up_linker.StartNode.Z += shift;
                        }
                        else
                        {
                            up_linker.StartDepth -= shift;
                            up_linker.StartNode.DepthOrHeight -= shift;
                        }

                        // The connected nodes returned by the link get the same shift, so they
                        // keep their place relative to the link.
                        List<cNode> connected_nodes = up_linker.ConnectedNode_GetList();
                        if(connected_nodes != null && connected_nodes.Count > 0)
                        {
                            int count = connected_nodes.Count;
                            for(int i = 0; i < count; i++)
                            {
                                if (this.chbTerrain.Checked)
                                {
                                    connected_nodes[i].Z += shift;
                                }
                                else
                                {
                                    connected_nodes[i].DepthOrHeight -= shift;
                                }
                            }
                        }


                    } while (up_linker != this.m_ListOfLinks[this.m_EndIndex - 1]);
                }
                #endregion
            }
        }

        /// <summary>
        /// Lowers the invert of each node from the start point to the end point, one node at a
        /// time, to the lowest elevation that the node reports.
        /// </summary>
        private void RiverShiftElevationToMin()
        {
            if (this.m_ListOfLinks != null && this.m_ListOfLinks.Count > 0 && this.m_StartIndex > -1 && this.m_EndIndex > this.m_StartIndex)
            {
                #region Real Run

                //1.) zjistit cross-section a v pripade, ze neni, zjistit index inverzniho bodu v cross-section
                //2.) posunout vsechny indexy inverzní s výškou o X metrů
                //3.) nastavit odticadlo start a koncovy node
                cNode this_node = null;
                cLink this_link = this.m_ListOfLinks[this.m_StartIndex];
                // The start point is done before the loop, which then handles each link's
                // StartNode.
                this.RiverShiftElevationToMin_OneNode(this_link.EndNode);

                do
                {
                    this_node = this_link.StartNode;
                    this.RiverShiftElevationToMin_OneNode(this_node);

                    // Stops after the end point, or where no link leads on.
                    this_link = this_node.LinkIn;
                }
                while (this_link != null && this_node != this.m_ListOfLinks[this.m_EndIndex - 1].StartNode);

                #endregion
            }
        }

        /// <summary>
        /// Only lowers. A node whose minimum is not below its current invert is left alone. The new
        /// invert is the minimum minus half a centimetre, rounded to two decimals: for example,
        /// 245.237 gives 245.232, which is stored as 245.23.
        /// </summary>
        private void RiverShiftElevationToMin_OneNode(cNode node)
        {
            float min_z = node.GetMinElevation();
            float this_node_invert = node.Z - node.DepthOrHeight;
            if (min_z < this_node_invert)
            {
                min_z = (float)Math.Round(min_z - 0.005f, 2);
                this.RivateUpdateNodeCrossSection(node, min_z);
            }
        }

        /// <summary>
        /// Sets a node's invert to new_invert. Without a cross-section this is done through
        /// DepthOrHeight. With one, the points are edited and DepthOrHeight is left as it is.
        /// </summary>
        private void RivateUpdateNodeCrossSection(cNode node, float new_invert)
        {
            float node_invert = node.Z - node.DepthOrHeight;

            if (node.CrossSection == null)
            {
                //1.) neexistuje cross-section
                node.DepthOrHeight = node.Z - new_invert;
            }
            else
            {
                //2.) zjistit ondex invertního bodu v cross-sectonu
                int invert_index = -1;
                List<cCrossSectionPoint> crossSectionPoints = node.CrossSection;
                int index_count = crossSectionPoints.Count;
                // invert_index is the first point with type 2; if there is no such point, nothing
                // is changed.
                for (int index = 0; index < index_count; index++)
                {
                    if(crossSectionPoints[index].type == 2)
                    {
                        invert_index = index;
                        break;
                    }
                }
                if(invert_index >= 0)
                {
                    node_invert = crossSectionPoints[invert_index].xyz.z;
                    // The old bottom height is kept so that neighbours at the same height, a flat
                    // bottom, move with it.
                    crossSectionPoints[invert_index].xyz.z = new_invert;

                    // znamena, ze v intervalu mam index 1.) predchozí, 2.) invert index a 3.) nasledujici index, jsou v rånci zalomeni
                    if (invert_index > 0 && crossSectionPoints[invert_index - 1].xyz.z == node_invert)
                    {
                        crossSectionPoints[invert_index - 1].xyz.z = new_invert;
                    }
                    if (invert_index + 1 < index_count && crossSectionPoints[invert_index + 1].xyz.z == node_invert)
                    {
                        crossSectionPoints[invert_index + 1].xyz.z = new_invert;
                    }

                    // projdeme si vlevo a posouvame
                    for (int i = invert_index - 1; i > 0; i--)
                    {
                        // Walks outward and lifts points lying below the new invert up to it,
                        // stopping at the first point above it; when lowering, such a point ends
                        // the walk at once. Example: with z 247, 246, 246.5, 251, the 246 point as
                        // invert and a new invert of 246.8, the 247 point on the left stops that
                        // walk. On the right, 246.5 becomes 246.8 and 251 stops the walk.
                        if (crossSectionPoints[i].xyz.z < new_invert)
                        {
                            crossSectionPoints[i].xyz.z = new_invert;
                        }
                        else if (crossSectionPoints[i].xyz.z > new_invert)
                        {
                            break;
                        }
                    }

                    // projdeme si vpravo a posouvame
                    for (int i = invert_index + 1; i < index_count; i++)
                    {
                        // Same walk to the right, up to the last point.
                        if (crossSectionPoints[i].xyz.z < new_invert)
                        {
                            crossSectionPoints[i].xyz.z = new_invert;
                        }
                        else if (crossSectionPoints[i].xyz.z > new_invert)
                        {
                            break;
                        }
                    }


                }

                // The edited list is assigned back through the CrossSection property.
                node.CrossSection = crossSectionPoints;

            }
        }

        /// <summary>
        /// Keeps the start point and sets the invert of each link's StartNode up to the end point
        /// to the start invert plus its stationing distance times the slope, through
        /// RivateUpdateNodeCrossSection. Link depths are not written.
        /// </summary>
        private void RiverAlignUp()
        {
            if (this.m_ListOfLinks != null && this.m_ListOfLinks.Count > 0 && this.m_StartIndex > -1 && this.m_EndIndex > this.m_StartIndex)
            {
                #region Real Run

                //1.) zjistit hodnotu sklonu k level na pocteku pocateční linie [zadejte hodnotu sklonu v promilech]
                //2.) zjistit hodnoty startovní a koncové staničení
                //3.) určíme rozdil staničení v metrech pro pocatek a konec kusu kanálového tělesa
                //      3.1) je to ze vztahu   h = h0 + (u * L)
                //4.) upravit kusovník cross-sectio uzlu max y = h0.
                //5.) opakovat pro viech následujících

                float slope_per_mile = 0f;
                if (float.TryParse(this.txtSlope.Text, out slope_per_mile))
                {
                    slope_per_mile /= 1000f;

                    cLink up_linker = this.m_ListOfLinks[this.m_StartIndex];
                    float start_stationing = up_linker.EndNode.Stationing;
                    // For a link whose DuctShape is CrossSection, the start invert comes from the
                    // node depth; otherwise it comes from the link's EndDepth.
                    float start_invert = up_linker.EndNode.Z - up_linker.EndNode.DepthOrHeight;
                    if(up_linker.DuctShape != eShape.CrossSection)
                    {
                        start_invert = up_linker.EndNode.Z - up_linker.EndDepth;
                    }
                   
                    float end_invert = start_invert;
                    up_linker = null;
                    do
                    {
                        if (up_linker == null)
                        {
                            up_linker = this.m_ListOfLinks[this.m_StartIndex];

                        }
                        else
                        {
                            up_linker = up_linker.StartNode.LinkIn;
                        }

                        if (up_linker == null)
                        {
                            break;
                        }

                        // Example: start invert 245.00 at stationing 0 and a 0.5 ‰ slope give a
                        // node at 400 the invert 245.20.
                        end_invert = (up_linker.StartNode.Stationing - start_stationing) * (this.m_ValueOfFunctionEffect / 1000f);
                        end_invert += start_invert;

                        // Raises or lowers the node's cross-section bottom, or changes its depth
                        // when it has no cross-section.
                        this.RivateUpdateNodeCrossSection(up_linker.StartNode, end_invert);

                    } while (up_linker != this.m_ListOfLinks[this.m_EndIndex - 1]);
                }
                #endregion
            }
        }
    }
}
