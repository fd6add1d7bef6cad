/*
 * Hosts an interactive longitudinal profile of a set of line features in a form and keeps that
 * profile and the map features in step. The constructor first builds the format list from XML
 * files, and choosing the first entry creates the sellaTiaLP profile object; only after that are
 * the profile's events subscribed. OpenLongProf and RefreshData copy the links into the profile
 * through RunDataTransferProcedure, while picture box and keyboard input is passed to the profile,
 * which paints itself into picPic. Events raised by the profile either show text in the status
 * strip, open the property view of the clicked map feature, or write node edits back to junction
 * attributes and cross-section vertexes. The flag is_moving_data_into_long_profile is set while
 * data is being loaded, so property-change events raised during loading are not written back.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using sellaTia.LongProfile;
using sellaTia.TypeLib;

namespace sellaTia.Brararex.Welratia
{
    /// <summary>
    /// Types of the cross-section points that mark the invert: the junction subtypes 1 and 2, as
    /// FillCrossSectionSpecification gives them.
    /// </summary>
    internal enum EditableCrossSectionPointType { LeftInvert = 1, RightInvert = 2 }

    /// <summary>
    /// Dialog that draws the longitudinal profile of the links passed to OpenLongProf. It forwards
    /// picture box input to sellaTiaLP and writes edits made in the profile back to the map
    /// features.
    /// </summary>
    public class sellaTiaObvebexLongProfDLL : Form
    {
        /// <summary>
        /// Runs InitializeComponent first so the controls exist before FillComboItems fills
        /// toolFormat and the profile handlers are attached to sellaTiaLP.
        /// </summary>
        public sellaTiaObvebexLongProfDLL()
        {
            InitializeComponent();

            // MouseWheel is not among the picPic events wired in InitializeComponent, so it is
            // attached here; Paint and the other mouse events come from the designer code.
            this.picPic.MouseWheel += new MouseEventHandler(this.picPic_MouseWheel);

            // Stays null until OpenLongProf receives a non-empty list; RefreshData, toolDXF_Click
            // and SelectDataOfLongProfile check for this and do nothing before then.
            this.m_ListOfLinks = null;

            // Must run before the subscriptions below. It is what creates sellaTiaLP, either
            // through the first combo selection or as a profile with no format. Subscribing first
            // would dereference a null profile.
            this.FillComboItems();

            this.sellaTiaLP.OnEvent_ShowStatusInfo += new EventType_Info(this.SellaTiaLP_OnEvent_ShowStatusInfo);
            this.sellaTiaLP.OnEvent_ShowPaperPositionInfo += new EventType_Info(this.SellaTiaLP_OnEvent_ShowPaperPositionInfo);
            this.sellaTiaLP.OnEvent_ShowStationingInfo += new EventType_Info(this.SellaTiaLP_OnEvent_ShowStationingInfo);
            this.sellaTiaLP.OnEvent_ShowElevationInfo += new EventType_Info(this.SellaTiaLP_OnEvent_ShowElevationInfo);
            this.sellaTiaLP.OnEvent_EditNode += new EventType_Edit(this.SellaTiaLP_OnEvent_EditNode);
            this.sellaTiaLP.OnEvent_EditCrossing += new EventType_Edit(this.SellaTiaLP_OnEvent_EditCrossing);
            this.sellaTiaLP.OnEvent_EditConnectedObject += new EventType_Edit(this.SellaTiaLP_OnEvent_EditConnectedObject);
            this.sellaTiaLP.OnEvent_EditLink += new EventType_Edit(this.SellaTiaLP_OnEvent_EditLink);
            this.sellaTiaLP.OnEvent_ContextMenu += new EventType_ContextMenu(this.SellaTiaLP_OnEvent_ContextMenu);
            // Both property-changed handlers return at once while is_moving_data_into_long_profile
            // is true, so values pushed into the profile by RunDataTransferProcedure are not
            // written back to the features.
            this.sellaTiaLP.OnEvent_NodePropertyChanged += new EventType_ObjectPropertyValueChanged(this.SellaTiaLP_OnEvent_NodePropertyChanged);
            this.sellaTiaLP.OnEvent_LinkPropertyChanged += new EventType_ObjectPropertyValueChanged(this.SellaTiaLP_OnEvent_LinkPropertyChanged);
        }

        /// <summary>
        /// A finalizer runs only when the garbage collector collects the form, not on Close or
        /// Dispose. The profile's handlers are detached only when the profile was created.
        /// </summary>
        ~sellaTiaObvebexLongProfDLL()
        {
            this.picPic.MouseWheel -= new MouseEventHandler(this.picPic_MouseWheel);
            if (this.sellaTiaLP == null)
            {
                return;
            }

            this.sellaTiaLP.OnEvent_ShowStatusInfo -= new EventType_Info(this.SellaTiaLP_OnEvent_ShowStatusInfo);
            this.sellaTiaLP.OnEvent_ShowPaperPositionInfo -= new EventType_Info(this.SellaTiaLP_OnEvent_ShowPaperPositionInfo);
            this.sellaTiaLP.OnEvent_ShowStationingInfo -= new EventType_Info(this.SellaTiaLP_OnEvent_ShowStationingInfo);
            this.sellaTiaLP.OnEvent_ShowElevationInfo -= new EventType_Info(this.SellaTiaLP_OnEvent_ShowElevationInfo);
            this.sellaTiaLP.OnEvent_EditNode -= new EventType_Edit(this.SellaTiaLP_OnEvent_EditNode);
            this.sellaTiaLP.OnEvent_EditCrossing -= new EventType_Edit(this.SellaTiaLP_OnEvent_EditCrossing);
            this.sellaTiaLP.OnEvent_EditConnectedObject -= new EventType_Edit(this.SellaTiaLP_OnEvent_EditConnectedObject);
            this.sellaTiaLP.OnEvent_EditLink -= new EventType_Edit(this.SellaTiaLP_OnEvent_EditLink);
            this.sellaTiaLP.OnEvent_ContextMenu -= new EventType_ContextMenu(this.SellaTiaLP_OnEvent_ContextMenu);

            this.sellaTiaLP = null;
        }

        #region Variables

        /// <summary>
        /// Profile engine that draws into picPic and raises the events handled in this form. It is
        /// passed by ref to the transfer and node-update helpers, so those calls may assign it.
        /// </summary>
        private sellaTiaLongProfile sellaTiaLP;
        /// <summary>
        /// New list holding the same feature references as the list given to OpenLongProf, so later
        /// changes to the caller's list do not change this one.
        /// </summary>
        private List<IFeature> m_ListOfLinks;
        /// <summary>
        /// File paths in the same order as the toolFormat items, so the combo's SelectedIndex is
        /// also an index into this list; it is null when no file was accepted.
        /// </summary>
        private List<string> m_ListOfLPFormatFileNames;

        /// <summary>
        /// Id and table of the junction last right-clicked in the profile, set by
        /// SellaTiaLP_OnEvent_ContextMenu just before the node menu opens and read by
        /// mnuEditNode_CrossSectionInvert_Click.
        /// </summary>
        private string m_edited_object_id;
        private string m_edited_object_table;

        /// <summary>
        /// True only for the duration of the LongSectDataTransferProcedure call in
        /// RunDataTransferProcedure.
        /// </summary>
        private bool is_moving_data_into_long_profile;

        #endregion // Variables

        #region Event handlers

        private void sellaTiaObvebexLongProfDLL_Load(object sender, EventArgs e)
        {
            string txt = this.Text;
            this.Text = txt;
        }

        /// <summary>
        /// Runs the resize layout once the form is shown, so the picture box and the profile's
        /// drawing area match the final window size before the first paint.
        /// </summary>
        private void sellaTiaObvebexLongProfDLL_Shown(object sender, EventArgs e)
        {
            this.sellaTiaObvebexLongProfDLL_Resize(sender, e);
        }

        /// <summary>
        /// Lays picPic out between the tool strip and the status strip. With the designer sizes
        /// (tool strip top 0, height 25, status strip top 436) the picture box gets top 25 and
        /// height 411; the status label gets 699 - 150 - 120 - 120 - 20 = 289 pixels.
        /// </summary>
        private void sellaTiaObvebexLongProfDLL_Resize(object sender, EventArgs e)
        {
            this.picPic.Left = 0;
            this.picPic.Width = this.Width;
            this.picPic.Top = this.tStrip.Top + this.tStrip.Height;
            this.picPic.Height = this.sStrip.Top - this.picPic.Top;

            this.status.Width = this.sStrip.Width - this.paper_position.Width - this.stationing.Width - this.elevation.Width - 20;

            // Resize already fires while InitializeComponent sets the form size, before
            // FillComboItems has created the profile, so the drawing area is updated only when it
            // exists.
            if (this.sellaTiaLP != null)
            {
                sellaTiaLP.SetDrawingArea(picPic.ClientRectangle.Width, picPic.ClientRectangle.Height);
                this.picPic.Refresh();
            }
        }

        private void sellaTiaObvebexLongProfDLL_KeyDown(object sender, KeyEventArgs e)
        {
            // Passes picPic as the sender rather than the form, so the profile sees the same
            // source control as for mouse events; RunDataTransferProcedure also calls this method
            // with a Return key.
            this.sellaTiaLP.Event_KeyDown(this.picPic, e);
        }

        private void picPic_MouseDown(object sender, MouseEventArgs e)
        {
            // The mouse and paint handlers only forward to the profile; all hit-testing and
            // drawing happens there, and every picPic.Refresh call in this form ends up in
            // Event_Paint.
            sellaTiaLP.Event_MouseDown(sender, e);
        }

        private void picPic_MouseUp(object sender, MouseEventArgs e)
        {
            sellaTiaLP.Event_MouseUp(sender, e);
        }

        private void picPic_MouseMove(object sender, MouseEventArgs e)
        {
            sellaTiaLP.Event_MouseMove(sender, e);
        }

        private void picPic_MouseHover(object sender, EventArgs e)
        {
            sellaTiaLP.Event_MouseHover(sender, e);
        }

        private void picPic_MouseWheel(object sender, MouseEventArgs e)
        {
            sellaTiaLP.Event_MouseWheel(sender, e);
        }

        private void picPic_Paint(object sender, PaintEventArgs e)
        {
            sellaTiaLP.Event_Paint(sender, e);
        }

        private void toolSelection_Click(object sender, EventArgs e)
        {
            this.SelectDataOfLongProfile();
        }

        private void toolDXF_Click(object sender, EventArgs e)
        {
            // Export is offered only when the profile holds more than one link. An empty file name
            // from the save dialog means no file was chosen.
            if (this.m_ListOfLinks != null && this.m_ListOfLinks.Count > 1)
            {
                string filename = sellaTiaObvebexMain.ShowSaveFileDialogue(3, this.Text, true);
                if (filename.Length > 0)
                {
                    if (File.Exists(filename))
                    {
                        // Any existing file at the chosen path is deleted first, so DXFToFile
                        // writes into a new file.
                        File.Delete(filename);
                    }
                    this.sellaTiaLP.DXFToFile(filename);

                    MessageBox.Show($"{this.toolDXF.Text}:\t{filename}", this.toolDXF.ToolTipText, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
        }

        private void toolToTable_Click(object sender, EventArgs e)
        {
        }

        private void toolToMemory_Click(object sender, EventArgs e)
        {
            // Places the rendered profile image on the clipboard.
            this.sellaTiaLP.BitmapToClipboard();
        }

        private void toolTools_Click(object sender, EventArgs e)
        {
            // The dialog returned by the profile is shown modeless and owned by this form, and
            // Show is called only when it is not already visible, so repeated clicks bring up one
            // dialog.
            sellaTiaLPTools oDlg = this.sellaTiaLP.GetToolsDialogue(false);
            if (!oDlg.Visible)
            {
                oDlg.Show(this);
            }
        }

        private void toolSettings_Click(object sender, EventArgs e)
        {
            // Same pattern as toolTools_Click, for the profile's settings dialog.
            sellaTiaLPData oDlg = this.sellaTiaLP.GetSettingsDialogue(false);
            if (!oDlg.Visible)
            {
                oDlg.Show(this);
            }
        }

        private void toolDataCheckSettings_Click(object sender, EventArgs e)
        {
            this.sellaTiaLP.DataCheckSettings();
        }

        private void toolDataCheckRun_Click(object sender, EventArgs e)
        {
            // Repaints after the check so its markers appear at once; toolDataCheckClear_Click
            // repaints for the same reason after the markers are removed.
            this.sellaTiaLP.DataCheckAndReport();
            this.picPic.Refresh();
        }

        private void toolDataCheckClear_Click(object sender, EventArgs e)
        {
            this.sellaTiaLP.DataCheckClear();
            this.picPic.Refresh();
        }

        /// <summary>
        /// Has two roles. The first selection, made by FillComboItems while sellaTiaLP is still
        /// null, creates the profile from the chosen file. Later selections switch the existing
        /// profile to the new format and reload the links through RefreshData.
        /// </summary>
        private void toolFormat_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.sellaTiaLP != null)
            {
                if (this.m_ListOfLPFormatFileNames != null && this.m_ListOfLPFormatFileNames.Count > 0 && this.toolFormat.SelectedIndex >= 0)
                {
                    this.sellaTiaLP.ChangeFormat(this.m_ListOfLPFormatFileNames[this.toolFormat.SelectedIndex]);
                    this.RefreshData();
                }
            }
            else
            {
                if (this.m_ListOfLPFormatFileNames != null && this.m_ListOfLPFormatFileNames.Count > 0 && this.toolFormat.SelectedIndex >= 0)
                {
                    this.sellaTiaLP = new sellaTiaLongProfile(this.m_ListOfLPFormatFileNames[this.toolFormat.SelectedIndex]);
                }
            }
        }

        /// <summary>
        /// Lowers the invert of the cross-section named by the junction chosen from the context
        /// menu. The id and table come from SellaTiaLP_OnEvent_ContextMenu. Only r_junction is
        /// handled.
        /// </summary>
        private void mnuEditNode_CrossSectionInvert_Click(object sender, EventArgs e)
        {
            if (this.m_edited_object_table.Length > 0 && this.m_edited_object_table.Equals("r_junction") && this.m_edited_object_id.Length > 0)
            {
                IFeature objJunction = sellaTiaObvebexMain.sellaTiaService.get_Table(this.m_edited_object_table).get_Feature(this.m_edited_object_id);
                if (objJunction != null)
                {
                    string cross_section_name = unEdObvebexAttributes.GetJunctionCrossSectionName(objJunction);
                    if (cross_section_name.Length > 0)
                    {
                        IFeature objCrossSection = sellaTiaObvebexMain.sellaTiaService.get_Table("r_cross_section").get_Feature(cross_section_name);
                        if (objCrossSection != null && objCrossSection.GraphicObject.Vertexes.Count > 0)
                        {
                            // FillCrossSectionSpecification fills these arrays by ref with one
                            // entry per vertex; h holds the elevations and t the point types, so
                            // index i in t matches index i in h and in the vertex list.
                            float[] p = null;
                            float[] h = null;
                            string[] k = null;
                            int[] t = null;

                            unEdObvebexAttributes.FillCrossSectionSpecification(objCrossSection, ref p, ref h, ref k, ref t);

                            // Uses the first point of type 1 (LeftInvert), or, when there is none,
                            // the first point of type 2 (RightInvert).
                            List<int> t_list = t.ToList();
                            int index = t_list.IndexOf(1);
                            if (index < 0)
                            {
                                index = t_list.IndexOf(2);
                            }

                            // The current invert elevation is offered as the default text of the
                            // input dialog.
                            float invert_level = h[index];

                            string input_value = sellaTiaObvebexMain.ShowInputDialog(invert_level.ToString(), "Zadejte novou hodnotu dna");
                            // A null result means the dialog was cancelled; text that does not
                            // parse as a float also leaves everything unchanged.
                            if (input_value != null)
                            {
                                if (float.TryParse(input_value, out invert_level))
                                {
                                    // Only a lower invert is applied. With a current invert of
                                    // 248.20, entering 247.90 is written, while 248.20 or 248.50
                                    // is ignored.
                                    if (h[index] > invert_level)
                                    {
                                        // The vertexes are copied, changed in the copy and written
                                        // back as a whole through SetValueOfGraphicObjectVertexes.
                                        List<unEdPoint> point_list = sellaTiaObvebexMain.GetHardCopyOfListOfVertexes(objCrossSection.GraphicObject.Vertexes);
                                        point_list[index].Z = invert_level;
                                        // Neighbours whose Z exactly equals the old invert are
                                        // lowered too, so a flat bottom of three points at 248.20
                                        // moves to 247.90 as a whole; a neighbour at any other
                                        // height keeps its elevation.
                                        if (point_list[index - 1].Z == h[index])
                                        {
                                            point_list[index - 1].Z = invert_level;
                                        }
                                        if (point_list[index + 1].Z == h[index])
                                        {
                                            point_list[index + 1].Z = invert_level;
                                        }
                                        sellaTiaObvebexMain.SetValueOfGraphicObjectVertexes(point_list, ref objCrossSection, true);

                                        // After the geometry, the junction's invert attribute is
                                        // set to the same value, the profile node is rebuilt from
                                        // the junction, and the drawing area is reset and
                                        // repainted.
                                        unEdObvebexAttributes.SetJunctionInvertLevel(objJunction, invert_level);
                                        sellaTiaObvebexLongitudinalSection.UpdateNodeToLongProfile(ref this.sellaTiaLP, objJunction, null, null);
                                        this.sellaTiaLP.SetDrawingArea(picPic.ClientRectangle.Width, picPic.ClientRectangle.Height);
                                        this.picPic.Refresh();
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        #endregion // Event handlers

        #region sellaTia Long profile event handling

        private void SellaTiaLP_OnEvent_ShowStatusInfo(string info_text)
        {
            // These four handlers copy texts sent by the profile into the status strip labels as
            // they arrive.
            this.status.Text = info_text;
        }

        private void SellaTiaLP_OnEvent_ShowPaperPositionInfo(string info_text)
        {
            this.paper_position.Text = info_text;
        }

        private void SellaTiaLP_OnEvent_ShowStationingInfo(string info_text)
        {
            this.stationing.Text = info_text;
        }

        private void SellaTiaLP_OnEvent_ShowElevationInfo(string info_text)
        {
            this.elevation.Text = info_text;
        }

        /// <summary>
        /// An empty table defaults to r_junction. The node is highlighted and its properties are
        /// shown; when Shift alone is held and the table is r_junction, the plug-in junction dialog
        /// opens instead. The test uses equality, so Shift together with Ctrl or Alt counts as no
        /// Shift.
        /// </summary>
        private void SellaTiaLP_OnEvent_EditNode(string object_id, string object_table = "")
        {
            if (object_table.Length < 1)
            {
                object_table = "r_junction";
            }
            IFeature obj = sellaTiaObvebexMain.sellaTiaService.get_Table(object_table).get_Feature(object_id);
            if (obj != null)
            {
                sellaTiaObvebexMain.sellaTiaService.HighlightFeature(object_table, sellaTiaObvebexMain.sellaTiaService.get_Table(object_table).get_Feature(object_id).Index, true);

                bool whether_to_show_access_form = false;
                if (Control.ModifierKeys == Keys.Shift)
                {
                    whether_to_show_access_form = true;
                }
                if (whether_to_show_access_form)
                {
                    if (object_table.Equals("r_junction"))
                    {
                        sellaTiaObvebexMain.ShowDialogueOfObject("PlugIn_OBVEBEX_WELRATIA_Junction", obj.Index);
                    }
                    else
                    {
                        sellaTiaObvebexMain.sellaTiaService.ShowFeatureProperties(object_table, obj.Index);
                    }
                }
                else
                {
                    sellaTiaObvebexMain.sellaTiaService.ShowFeatureProperties(object_table, obj.Index);
                }
            }
        }

        /// <summary>
        /// Looks up the first entry in the shared ListOfCrossingPoints whose sellatia_id equals
        /// object_id and takes the table from that entry. The loop stops after that first match,
        /// whether or not the feature is found in its table.
        /// </summary>
        private void SellaTiaLP_OnEvent_EditCrossing(string object_id, string object_table = "")
        {
            if (sellaTiaObvebexMain.ListOfCrossingPoints != null && sellaTiaObvebexMain.ListOfCrossingPoints.Count > 0)
            {
                foreach (sellaTiaObvebexMain.structCrossingPoint crossing in sellaTiaObvebexMain.ListOfCrossingPoints)
                {
                    if (string.Equals(crossing.sellatia_id, object_id))
                    {
                        IFeature crossed_feature = sellaTiaObvebexMain.sellaTiaService.get_Table(crossing.table).get_Feature(crossing.sellatia_id);
                        if (crossed_feature == null)
                        {
                            break;
                        }

                        sellaTiaObvebexMain.sellaTiaService.HighlightFeature(crossing.table, crossed_feature.Index, true);
                        sellaTiaObvebexMain.sellaTiaService.ShowFeatureProperties(crossing.table, crossed_feature.Index);

                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Highlights the node without the flag used by the other edit handlers, then opens the
        /// first r_reach line that leads into it, using the plug-in reach dialog when Shift alone
        /// is held. Only when no such reach exists is the first k_usek line leading in opened, and
        /// then always in the property view.
        /// </summary>
        private void SellaTiaLP_OnEvent_EditConnectedObject(string object_id, string object_table = "")
        {
            if (object_table.Length < 1)
            {
                object_table = "r_junction";
            }
            IFeature obj = sellaTiaObvebexMain.sellaTiaService.get_Table(object_table).get_Feature(object_id);
            if (obj != null)
            {
                bool whether_to_show_access_form = false;
                if (Control.ModifierKeys == Keys.Shift)
                {
                    whether_to_show_access_form = true;
                }
                sellaTiaObvebexMain.sellaTiaService.HighlightFeature(object_table, obj.Index, false);

                List<IFeature> connected_ups = unEdObvebexFindSelect.GetNodeConnectedLineFeatureLeadingIn(obj, "r_reach");
                if (connected_ups != null && connected_ups.Count > 0)
                {
                    if (whether_to_show_access_form)
                    {
                        sellaTiaObvebexMain.ShowDialogueOfObject("PlugIn_OBVEBEX_WELRATIA_Reach", connected_ups[0].Index);
                    }
                    else
                    {
                        sellaTiaObvebexMain.sellaTiaService.ShowFeatureProperties("r_reach", connected_ups[0].Index);
                    }
                }
                else
                {
                    connected_ups = unEdObvebexFindSelect.GetNodeConnectedLineFeatureLeadingIn(obj, "k_usek");
                    if (connected_ups != null && connected_ups.Count > 0)
                    {
                        sellaTiaObvebexMain.sellaTiaService.ShowFeatureProperties("k_usek", connected_ups[0].Index);
                    }
                }
            }
        }

        /// <summary>
        /// Searches only the links loaded into this profile and matches both id and table name; an
        /// empty table defaults to r_reach. A link that is not in m_ListOfLinks opens nothing, and
        /// Shift selects the plug-in dialog only for r_reach.
        /// </summary>
        private void SellaTiaLP_OnEvent_EditLink(string object_id, string object_table = "")
        {
            if (object_table.Length < 1)
            {
                object_table = "r_reach";
            }
            foreach (IFeature line in this.m_ListOfLinks)
            {
                if (line.sellaTiaID.Equals(object_id) && line.Parent.Name.Equals(object_table))
                {
                    sellaTiaObvebexMain.sellaTiaService.HighlightFeature(object_table, line.Index, true);

                    bool whether_to_show_access_form = false;
                    if (Control.ModifierKeys == Keys.Shift)
                    {
                        whether_to_show_access_form = true;
                    }
                    if (whether_to_show_access_form)
                    {
                        if (object_table.Equals("r_reach"))
                        {
                            sellaTiaObvebexMain.ShowDialogueOfObject("PlugIn_OBVEBEX_WELRATIA_Reach", line.Index);
                        }
                        else
                        {
                            sellaTiaObvebexMain.sellaTiaService.ShowFeatureProperties(object_table, line.Index);
                        }
                    }
                    else
                    {
                        sellaTiaObvebexMain.sellaTiaService.ShowFeatureProperties(object_table, line.Index);
                    }
                    break;
                }
            }
        }

        /// <summary>
        /// The menu opens only for r_junction features that exist in their table. The location
        /// comes relative to picPic; adding the form's outer position and the picture box offset
        /// gives the point passed to Show as screen coordinates.
        /// </summary>
        private void SellaTiaLP_OnEvent_ContextMenu(System.Drawing.Point location, string object_id, string object_table = "")
        {
            if (string.Equals(object_table, "r_junction") && sellaTiaObvebexMain.sellaTiaService.get_Table(object_table).get_Feature(object_id) != null)
            {
                this.m_edited_object_id = object_id;
                this.m_edited_object_table = object_table;

                location.X += this.Left + this.picPic.Left;
                location.Y += this.Top + this.picPic.Top;
                this.ctxMenuEditNode.Show(location);
            }
        }

        /// <summary>
        /// Writes a node edit made in the profile back to the junction. An empty table defaults to
        /// r_junction, and any property name other than z, depth or cross_section changes nothing.
        /// </summary>
        private void SellaTiaLP_OnEvent_NodePropertyChanged(string object_id, string property_name, object property_value, string object_table = "")
        {
            if (this.is_moving_data_into_long_profile)
            {
                return;
            }
            if (object_table.Length < 1)
            {
                object_table = "r_junction";
            }
            IFeature junction = sellaTiaObvebexMain.sellaTiaService.get_Table(object_table).get_Feature(object_id);
            if (junction != null)
            {
                float new_invert_level = float.NaN;
                // The terrain level is read before any change, so in both the z and the depth case
                // it is the old terrain level.
                float ground_level = unEdObvebexAttributes.GetJunctionTerrainLevel(junction);
                switch (property_name)
                {
                    // A new terrain level keeps the junction's depth: terrain 250.0 with invert
                    // 248.2 and z = 251.0 move the invert to 249.2.
                    case "z":
                        // In this case new_invert_level holds the new terrain level; it is written
                        // as terrain, and the invert is set to that level minus the old depth.
                        if (float.TryParse(property_value.ToString(), out new_invert_level))
                        {
                            float old_invert_level = unEdObvebexAttributes.GetJunctionInvertLevel(junction);
                            unEdObvebexAttributes.SetJunctionTerrainLevel(junction, new_invert_level);
                            unEdObvebexAttributes.SetJunctionInvertLevel(junction, new_invert_level - (ground_level - old_invert_level));
                        }
                        break;
                    case "depth":
                        if (float.TryParse(property_value.ToString(), out new_invert_level))
                        {
                            // The invert becomes terrain minus depth: terrain 250.0 and depth 1.5
                            // give an invert of 248.5.
                            unEdObvebexAttributes.SetJunctionInvertLevel(junction, ground_level - new_invert_level);
                        }
                        break;
                    case "cross_section":
                        // The value is cast directly, so it must be a List<cCrossSectionPoint> or
                        // null; null or an empty list changes nothing.
                        List<cCrossSectionPoint> user_list = (List<cCrossSectionPoint>)property_value;
                        if (user_list != null && user_list.Count > 0)
                        {
                            string cross_section_name = unEdObvebexAttributes.GetJunctionCrossSectionName(junction);
                            if (cross_section_name.Length > 0)
                            {
                                IFeature cs_feature = sellaTiaObvebexMain.sellaTiaService.get_Table("r_cross_section").get_Feature(cross_section_name);
                                if (cs_feature != null)
                                {
                                    // The edited list is applied only when it has as many points
                                    // as the stored cross-section; only Z is copied, by index, and
                                    // X and Y keep their stored values.
                                    if (cs_feature.GraphicObject.Vertexes.Count == user_list.Count)
                                    {
                                        List<unEdPoint> old_list = sellaTiaObvebexMain.GetHardCopyOfListOfVertexes(cs_feature.GraphicObject.Vertexes);
                                        new_invert_level = float.NaN;
                                        for (int i = 0, j = user_list.Count; i < j; i++)
                                        {
                                            old_list[i].Z = user_list[i].xyz.z;
                                            // When several invert points are present, the last one
                                            // in list order sets the junction invert; NaN stays as
                                            // the marker for the case where none was found.
                                            if (user_list[i].type == (int)EditableCrossSectionPointType.LeftInvert || user_list[i].type == (int)EditableCrossSectionPointType.RightInvert)
                                            {
                                                new_invert_level = user_list[i].xyz.z;
                                            }
                                        }
                                        sellaTiaObvebexMain.SetValueOfGraphicObjectVertexes(old_list, ref cs_feature, true);

                                        if (!float.IsNaN(new_invert_level))
                                        {
                                            unEdObvebexAttributes.SetJunctionInvertLevel(junction, new_invert_level);
                                        }
                                    }
                                }
                            }
                        }
                        break;
                }
            }

            // The property grid is refreshed even when the junction is missing or the property is
            // not handled, but not during data transfer.
            sellaTiaObvebexMain.sellaTiaService.UpdatePropertyGrid();
        }

        private void SellaTiaLP_OnEvent_LinkPropertyChanged(string object_id, string property_name, object property_value, string object_table = "")
        {
            if (this.is_moving_data_into_long_profile)
            {
                return;
            }

            // Link edits are not written back to features; only the property grid is refreshed.
            sellaTiaObvebexMain.sellaTiaService.UpdatePropertyGrid();
        }

        #endregion // sellaTia Long profile event handling

        #region Methods

        /// <summary>
        /// Reloads the current links into the existing profile in update mode; before OpenLongProf
        /// it does nothing.
        /// </summary>
        public void RefreshData()
        {
            if (this.m_ListOfLinks != null && this.m_ListOfLinks.Count > 0)
            {
                this.RunDataTransferProcedure(true);
            }
        }

        /// <summary>
        /// A null or empty list is ignored and the previously loaded links stay in place; otherwise
        /// the links are copied and loaded as a new profile, not as an update.
        /// </summary>
        public void OpenLongProf(List<IFeature> ListOfUsek)
        {
            if (ListOfUsek != null && ListOfUsek.Count > 0)
            {
                this.m_ListOfLinks = ListOfUsek.ToArray().ToList();
                this.RunDataTransferProcedure(false);
            }
        }

        private void FillComboItems()
        {
            List<string> all_longprof_files = new List<string>();
            // The application-data file is always the first candidate, so when it is valid it
            // becomes the default format selected at index 0.
            all_longprof_files.Add(Path.Combine(sellaTiaObvebexMain.sellaTiaService.GetDirectoryName_SpecialFolderApplicationData(), "sellaTiaLongProfileWelratia.xml"));

            string dirname = Path.Combine(sellaTiaObvebexMain.sellaTiaService.GetDirectoryName_SpecialFolderMyDocuments(), "LongProf");
            if (Directory.Exists(dirname))
            {
                // Every file in the LongProf folder is a candidate, whatever its extension;
                // subfolders are not searched.
                string[] all_xmls = Directory.GetFiles(dirname);
                if (all_xmls != null && all_xmls.Length > 0)
                {
                    foreach (string xml in all_xmls)
                    {
                        all_longprof_files.Add(xml);
                    }
                }
            }
            // The path list and the combo are reset together so they keep the same order and
            // count.
            this.m_ListOfLPFormatFileNames = null;

            this.toolFormat.Items.Clear();

            XmlNode opts = null;
            XmlNode format = null;
            foreach (string filename in all_longprof_files.AsEnumerable())
            {
                if (File.Exists(filename))
                {
                    XmlDocument doc = new XmlDocument();
                    // With no resolver, Load does not fetch external resources such as DTDs or
                    // external entities referenced by the file.
                    doc.XmlResolver = null;
                    try
                    {
                        doc.Load(filename);
                    }
                    catch (XmlException)
                    {
                        // Files that are not well-formed XML are skipped; only XmlException is
                        // caught here.
                        continue;
                    }

                    opts = doc.DocumentElement;
                    // A file is accepted only with root element sellaTiaLongProfile, a type
                    // attribute equal to river in any letter case, and a format child.
                    if (opts != null && opts.Name.Equals("sellaTiaLongProfile") && this.GetElementAttributeValue(opts, "type").ToLower().Equals("river"))
                    {
                        format = opts.SelectSingleNode("format");
                        if (format != null)
                        {
                            // A format without a name attribute is still added, with an empty text
                            // in the combo.
                            string name = this.GetElementAttributeValue(format, "name");

                            if (this.m_ListOfLPFormatFileNames == null)
                            {
                                this.m_ListOfLPFormatFileNames = new List<string>();
                            }
                            this.m_ListOfLPFormatFileNames.Add(filename);
                            this.toolFormat.Items.Add(name);
                        }
                    }
                }
            }
            // Ends with sellaTiaLP set in both branches, which the constructor relies on when it
            // subscribes to the profile's events.
            if (this.toolFormat.Items.Count > 0)
            {
                // This fires toolFormat_SelectedIndexChanged, which creates sellaTiaLP from the
                // first file.
                this.toolFormat.SelectedIndex = 0;
            }
            else
            {
                // With no usable file the profile is built without a format, so sellaTiaLP is
                // never null after this method.
                this.sellaTiaLP = new sellaTiaLongProfile();
            }
        }

        /// <summary>
        /// Returns the attribute's InnerText, or an empty string when the node is null, has no
        /// attributes or lacks that attribute, so the result is never null and callers can call
        /// ToLower on it.
        /// </summary>
        private string GetElementAttributeValue(XmlNode root, string strAttributeName)
        {
            if (root != null && root.Attributes.Count > 0)
            {
                XmlNode item = root.Attributes.GetNamedItem(strAttributeName);
                if (item != null)
                {
                    return item.InnerText;
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// Loads m_ListOfLinks into the profile, either as a new profile or as an update of the one
        /// already shown. The flag brackets only the transfer call, so later redraw and key events
        /// are handled normally.
        /// </summary>
        private void RunDataTransferProcedure(bool is_it_update)
        {
            this.is_moving_data_into_long_profile = true;
            sellaTiaObvebexLongitudinalSection.LongSectDataTransferProcedure(ref this.sellaTiaLP, this.m_ListOfLinks, is_it_update, 0f);
            this.is_moving_data_into_long_profile = false;

            this.sellaTiaLP.RedrawCanvas(picPic.ClientRectangle);
            // The caption is built from the LongProfTitle format string with the form's own title
            // as its argument.
            this.sellaTiaLP.SetLongitudinalSectionCaption(string.Format(sellaTiaObvebexMain.LongProfTitle, this.Text));

            // Sends a Return key to the profile through the same handler as a real key press,
            // before the final repaint.
            this.sellaTiaObvebexLongProfDLL_KeyDown(this, new KeyEventArgs(Keys.Return));

            this.picPic.Refresh();
        }

        /// <summary>
        /// Marks every loaded link and its upstream and downstream nodes as selected and redraws
        /// the map once at the end; it needs more than one link, like the DXF export. A node shared
        /// by two links is simply marked twice.
        /// </summary>
        private void SelectDataOfLongProfile()
        {
            if (this.m_ListOfLinks != null && this.m_ListOfLinks.Count > 1)
            {
                IFeature node = null;
                for (int i = 0, j = this.m_ListOfLinks.Count; i < j; i++)
                {
                    this.m_ListOfLinks[i].Selected = true;

                    node = unEdObvebexAttributes.GetLineUpstreamNode(this.m_ListOfLinks[i]);
                    if (node != null)
                    {
                        node.Selected = true;
                    }

                    node = unEdObvebexAttributes.GetLineDownstreamNode(this.m_ListOfLinks[i]);
                    if (node != null)
                    {
                        node.Selected = true;
                    }
                }

                sellaTiaObvebexMain.sellaTiaService.Redraw();
            }
        }

        #endregion // Methods

        #region Dispose

        /// <summary>
        /// Disposes the designer container, which also holds ctxMenuEditNode because that menu was
        /// created with this.components.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion // Dispose

        #region Windows Form Designer generated code

        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.StatusStrip sStrip;
        internal System.Windows.Forms.ToolStripStatusLabel status;
        internal System.Windows.Forms.ToolStripStatusLabel paper_position;
        internal System.Windows.Forms.ToolStripStatusLabel stationing;
        internal System.Windows.Forms.ToolStripStatusLabel elevation;
        /// <summary>
        /// Its designer location and size are replaced by sellaTiaObvebexLongProfDLL_Resize, which
        /// makes it fill the band between the two strips.
        /// </summary>
        internal System.Windows.Forms.PictureBox picPic;
        internal System.Windows.Forms.ToolStrip tStrip;
        internal System.Windows.Forms.ToolStripButton toolSelection;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator1;
        internal System.Windows.Forms.ToolStripButton toolDXF;
        internal System.Windows.Forms.ToolStripButton toolToTable;
        internal System.Windows.Forms.ToolStripButton toolToMemory;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator2;
        internal System.Windows.Forms.ToolStripDropDownButton toolDataCheck;
        internal System.Windows.Forms.ToolStripMenuItem toolDataCheckSettings;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator5;
        internal System.Windows.Forms.ToolStripMenuItem toolDataCheckRun;
        internal System.Windows.Forms.ToolStripMenuItem toolDataCheckClear;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator3;
        internal System.Windows.Forms.ToolStripButton toolTools;
        internal System.Windows.Forms.ToolStripButton toolSettings;
        internal System.Windows.Forms.ToolStripSeparator ToolStripSeparator4;
        /// <summary>
        /// Set to DropDownList in the designer, so only entries added by FillComboItems can be
        /// chosen and SelectedIndex stays an index into m_ListOfLPFormatFileNames.
        /// </summary>
        internal System.Windows.Forms.ToolStripComboBox toolFormat;
        private ContextMenuStrip ctxMenuEditNode;
        private ToolStripMenuItem mnuEditNode_CrossSectionInvert;

        /// <summary>
        /// Designer code that creates and lays out the controls and wires every form and control
        /// handler except picPic's MouseWheel, which the constructor adds.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(sellaTiaObvebexLongProfDLL));
            this.sStrip = new System.Windows.Forms.StatusStrip();
            this.status = new System.Windows.Forms.ToolStripStatusLabel();
            this.paper_position = new System.Windows.Forms.ToolStripStatusLabel();
            this.stationing = new System.Windows.Forms.ToolStripStatusLabel();
            this.elevation = new System.Windows.Forms.ToolStripStatusLabel();
            this.picPic = new System.Windows.Forms.PictureBox();
            this.tStrip = new System.Windows.Forms.ToolStrip();
            this.toolSelection = new System.Windows.Forms.ToolStripButton();
            this.ToolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.toolDXF = new System.Windows.Forms.ToolStripButton();
            this.toolToTable = new System.Windows.Forms.ToolStripButton();
            this.toolToMemory = new System.Windows.Forms.ToolStripButton();
            this.ToolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.toolDataCheck = new System.Windows.Forms.ToolStripDropDownButton();
            this.toolDataCheckSettings = new System.Windows.Forms.ToolStripMenuItem();
            this.ToolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
            this.toolDataCheckRun = new System.Windows.Forms.ToolStripMenuItem();
            this.toolDataCheckClear = new System.Windows.Forms.ToolStripMenuItem();
            this.ToolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.toolTools = new System.Windows.Forms.ToolStripButton();
            this.toolSettings = new System.Windows.Forms.ToolStripButton();
            this.ToolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.toolFormat = new System.Windows.Forms.ToolStripComboBox();
            this.ctxMenuEditNode = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.mnuEditNode_CrossSectionInvert = new System.Windows.Forms.ToolStripMenuItem();
            this.sStrip.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picPic)).BeginInit();
            this.tStrip.SuspendLayout();
            this.ctxMenuEditNode.SuspendLayout();
            this.SuspendLayout();
            // 
            // sStrip
            // 
            this.sStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.status,
            this.paper_position,
            this.stationing,
            this.elevation});
            this.sStrip.Location = new System.Drawing.Point(0, 436);
            this.sStrip.Name = "sStrip";
            this.sStrip.Size = new System.Drawing.Size(699, 24);
            this.sStrip.TabIndex = 7;
            this.sStrip.Text = "StatusStrip1";
            // 
            // status
            // 
            this.status.AutoSize = false;
            this.status.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.status.Name = "status";
            this.status.Size = new System.Drawing.Size(100, 19);
            this.status.Text = "???";
            this.status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // paper_position
            // 
            this.paper_position.AutoSize = false;
            this.paper_position.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left;
            this.paper_position.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.paper_position.Name = "paper_position";
            this.paper_position.Size = new System.Drawing.Size(150, 19);
            this.paper_position.Text = "paper position: 888;999";
            this.paper_position.ToolTipText = "Paper position";
            // 
            // stationing
            // 
            this.stationing.AutoSize = false;
            this.stationing.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left;
            this.stationing.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.stationing.Name = "stationing";
            this.stationing.Size = new System.Drawing.Size(120, 19);
            this.stationing.Text = "stationing: 3886.5";
            this.stationing.ToolTipText = "Stationing";
            // 
            // elevation
            // 
            this.elevation.AutoSize = false;
            this.elevation.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left;
            this.elevation.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.elevation.Name = "elevation";
            this.elevation.Size = new System.Drawing.Size(120, 19);
            this.elevation.Text = "elevation: 388.66";
            this.elevation.ToolTipText = "Elevation";
            // 
            // picPic
            // 
            this.picPic.Location = new System.Drawing.Point(29, 51);
            this.picPic.Name = "picPic";
            this.picPic.Size = new System.Drawing.Size(543, 301);
            this.picPic.TabIndex = 8;
            this.picPic.TabStop = false;
            this.picPic.Paint += new System.Windows.Forms.PaintEventHandler(this.picPic_Paint);
            this.picPic.MouseDown += new System.Windows.Forms.MouseEventHandler(this.picPic_MouseDown);
            this.picPic.MouseHover += new System.EventHandler(this.picPic_MouseHover);
            this.picPic.MouseMove += new System.Windows.Forms.MouseEventHandler(this.picPic_MouseMove);
            this.picPic.MouseUp += new System.Windows.Forms.MouseEventHandler(this.picPic_MouseUp);
            // 
            // tStrip
            // 
            this.tStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolSelection,
            this.ToolStripSeparator1,
            this.toolDXF,
            this.toolToTable,
            this.toolToMemory,
            this.ToolStripSeparator2,
            this.toolDataCheck,
            this.ToolStripSeparator3,
            this.toolTools,
            this.toolSettings,
            this.ToolStripSeparator4,
            this.toolFormat});
            this.tStrip.Location = new System.Drawing.Point(0, 0);
            this.tStrip.Name = "tStrip";
            this.tStrip.Size = new System.Drawing.Size(699, 25);
            this.tStrip.TabIndex = 6;
            this.tStrip.Text = "ToolStrip1";
            // 
            // toolSelection
            // 
            this.toolSelection.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolSelection.Image = ((System.Drawing.Image)(resources.GetObject("toolSelection.Image")));
            this.toolSelection.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolSelection.Name = "toolSelection";
            this.toolSelection.Size = new System.Drawing.Size(23, 22);
            this.toolSelection.ToolTipText = "Vybrat data v podélném profilu";
            this.toolSelection.Click += new System.EventHandler(this.toolSelection_Click);
            // 
            // ToolStripSeparator1
            // 
            this.ToolStripSeparator1.Name = "ToolStripSeparator1";
            this.ToolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // toolDXF
            // 
            this.toolDXF.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolDXF.Image = ((System.Drawing.Image)(resources.GetObject("toolDXF.Image")));
            this.toolDXF.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolDXF.Name = "toolDXF";
            this.toolDXF.Size = new System.Drawing.Size(23, 22);
            this.toolDXF.Text = "DXF";
            this.toolDXF.ToolTipText = "Do DXF";
            this.toolDXF.Click += new System.EventHandler(this.toolDXF_Click);
            // 
            // toolToTable
            // 
            this.toolToTable.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolToTable.Image = ((System.Drawing.Image)(resources.GetObject("toolToTable.Image")));
            this.toolToTable.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolToTable.Name = "toolToTable";
            this.toolToTable.Size = new System.Drawing.Size(23, 22);
            this.toolToTable.Text = "Tabulka";
            this.toolToTable.ToolTipText = "Do tabulky (staničení, hladina vody)";
            this.toolToTable.Click += new System.EventHandler(this.toolToTable_Click);
            // 
            // toolToMemory
            // 
            this.toolToMemory.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolToMemory.Image = ((System.Drawing.Image)(resources.GetObject("toolToMemory.Image")));
            this.toolToMemory.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolToMemory.Name = "toolToMemory";
            this.toolToMemory.Size = new System.Drawing.Size(23, 22);
            this.toolToMemory.Text = "Schránka";
            this.toolToMemory.ToolTipText = "Do schránky";
            this.toolToMemory.Click += new System.EventHandler(this.toolToMemory_Click);
            // 
            // ToolStripSeparator2
            // 
            this.ToolStripSeparator2.Name = "ToolStripSeparator2";
            this.ToolStripSeparator2.Size = new System.Drawing.Size(6, 25);
            // 
            // toolDataCheck
            // 
            this.toolDataCheck.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.toolDataCheck.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolDataCheckSettings,
            this.ToolStripSeparator5,
            this.toolDataCheckRun,
            this.toolDataCheckClear});
            this.toolDataCheck.Image = ((System.Drawing.Image)(resources.GetObject("toolDataCheck.Image")));
            this.toolDataCheck.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolDataCheck.Name = "toolDataCheck";
            this.toolDataCheck.Size = new System.Drawing.Size(78, 22);
            this.toolDataCheck.Text = "Data check";
            // 
            // toolDataCheckSettings
            // 
            this.toolDataCheckSettings.Name = "toolDataCheckSettings";
            this.toolDataCheckSettings.Size = new System.Drawing.Size(116, 22);
            this.toolDataCheckSettings.Text = "Settings";
            this.toolDataCheckSettings.Click += new System.EventHandler(this.toolDataCheckSettings_Click);
            // 
            // ToolStripSeparator5
            // 
            this.ToolStripSeparator5.Name = "ToolStripSeparator5";
            this.ToolStripSeparator5.Size = new System.Drawing.Size(113, 6);
            // 
            // toolDataCheckRun
            // 
            this.toolDataCheckRun.Name = "toolDataCheckRun";
            this.toolDataCheckRun.Size = new System.Drawing.Size(116, 22);
            this.toolDataCheckRun.Text = "Run";
            this.toolDataCheckRun.Click += new System.EventHandler(this.toolDataCheckRun_Click);
            // 
            // toolDataCheckClear
            // 
            this.toolDataCheckClear.Name = "toolDataCheckClear";
            this.toolDataCheckClear.Size = new System.Drawing.Size(116, 22);
            this.toolDataCheckClear.Text = "Clear";
            this.toolDataCheckClear.Click += new System.EventHandler(this.toolDataCheckClear_Click);
            // 
            // ToolStripSeparator3
            // 
            this.ToolStripSeparator3.Name = "ToolStripSeparator3";
            this.ToolStripSeparator3.Size = new System.Drawing.Size(6, 25);
            // 
            // toolTools
            // 
            this.toolTools.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolTools.Image = ((System.Drawing.Image)(resources.GetObject("toolTools.Image")));
            this.toolTools.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolTools.Name = "toolTools";
            this.toolTools.Size = new System.Drawing.Size(23, 22);
            this.toolTools.Text = "Nástroje";
            this.toolTools.ToolTipText = "Dialog nástrojů";
            this.toolTools.Click += new System.EventHandler(this.toolTools_Click);
            // 
            // toolSettings
            // 
            this.toolSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolSettings.Image = ((System.Drawing.Image)(resources.GetObject("toolSettings.Image")));
            this.toolSettings.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolSettings.Name = "toolSettings";
            this.toolSettings.Size = new System.Drawing.Size(23, 22);
            this.toolSettings.Text = "Nastavení";
            this.toolSettings.ToolTipText = "Dialog nastavení";
            this.toolSettings.Click += new System.EventHandler(this.toolSettings_Click);
            // 
            // ToolStripSeparator4
            // 
            this.ToolStripSeparator4.Name = "ToolStripSeparator4";
            this.ToolStripSeparator4.Size = new System.Drawing.Size(6, 25);
            // 
            // toolFormat
            // 
            this.toolFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.toolFormat.Name = "toolFormat";
            this.toolFormat.Size = new System.Drawing.Size(200, 25);
            this.toolFormat.SelectedIndexChanged += new System.EventHandler(this.toolFormat_SelectedIndexChanged);
            // 
            // ctxMenuEditNode
            // 
            this.ctxMenuEditNode.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuEditNode_CrossSectionInvert});
            this.ctxMenuEditNode.Name = "ctxMenuEditNode";
            this.ctxMenuEditNode.Size = new System.Drawing.Size(223, 48);
            // 
            // mnuEditNode_CrossSectionInvert
            // 
            this.mnuEditNode_CrossSectionInvert.Name = "mnuEditNode_CrossSectionInvert";
            this.mnuEditNode_CrossSectionInvert.Size = new System.Drawing.Size(222, 22);
            this.mnuEditNode_CrossSectionInvert.Text = "Změna dna příčného profilu";
            this.mnuEditNode_CrossSectionInvert.Click += new System.EventHandler(this.mnuEditNode_CrossSectionInvert_Click);
            // 
            // sellaTiaObvebexLongProfDLL
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(699, 460);
            this.Controls.Add(this.sStrip);
            this.Controls.Add(this.picPic);
            this.Controls.Add(this.tStrip);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "sellaTiaObvebexLongProfDLL";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.Text = "Podélný profil";
            this.Load += new System.EventHandler(this.sellaTiaObvebexLongProfDLL_Load);
            this.Shown += new System.EventHandler(this.sellaTiaObvebexLongProfDLL_Shown);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.sellaTiaObvebexLongProfDLL_KeyDown);
            this.Resize += new System.EventHandler(this.sellaTiaObvebexLongProfDLL_Resize);
            this.sStrip.ResumeLayout(false);
            this.sStrip.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picPic)).EndInit();
            this.tStrip.ResumeLayout(false);
            this.tStrip.PerformLayout();
            this.ctxMenuEditNode.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion // Windows Form Designer generated code
    }
}
