/*
 * Shows a longitudinal profile of a chain of links in a form and keeps it in step with the feature
 * tables behind unEdObvebexMain.unEdService. Construction scans XML format files, creates the
 * sellaTiaLongProfile unEdLP, then subscribes to its events; OpenLongProf loads links afterwards.
 * Painting, mouse and key input on picPic go to unEdLP, whose events update the status bar, open
 * feature dialogues or write depths and elevations onto nodes. The
 * is_moving_data_into_long_profile flag keeps those change events from being written back while
 * RunDataTransferProcedure loads data.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq; // Pro IEnumerable.AsEnumerable()
using System.Windows.Forms;
using System.Xml; // Pro XmlDocument

using sellaTia;
using sellaTia.TypeLib;
using sellaTia.LongProfile;

namespace sellaTia.Brararex.Voda
{
    public partial class unEdObvebexLongProfDLL : System.Windows.Forms.Form
    {
        /// <summary>
        /// The profile engine that draws on picPic and raises the events handled below. It is
        /// created inside FillComboItems, either through toolFormat_SelectedIndexChanged with a
        /// format file or by the parameterless constructor, and the handlers here assume it is set.
        /// </summary>
        private sellaTiaLongProfile unEdLP = null;
        /// <summary>
        /// Copy of the links passed to OpenLongProf; null until then. Its count gates the commands:
        /// more than zero for refresh and stationing, more than one for DXF export and selection.
        /// </summary>
        private List<IFeature> m_ListOfLinks = null;
        /// <summary>
        /// Full paths of the usable format files, kept index for index with toolFormat.Items so a
        /// selected combo index picks its file. Null when no file passed the checks in
        /// FillComboItems.
        /// </summary>
        private List<string> m_ListOfLPFormatFileNames = null;
        /// <summary>
        /// True only between the two assignments in RunDataTransferProcedure; the property-changed
        /// handlers return at once while it is set.
        /// </summary>
        private bool is_moving_data_into_long_profile = false;

        /// <summary>
        /// Detaches the wheel handler and, when the profile was created, all profile event
        /// handlers. A finalizer runs on the finalizer thread, not the UI thread.
        /// </summary>
        ~unEdObvebexLongProfDLL()
        {
            this.picPic.MouseWheel -= new System.Windows.Forms.MouseEventHandler(this.picPic_MouseWheel);
            if (this.unEdLP == null)
            {
                return;
            }
            unEdLP.OnEvent_ShowStatusInfo -= UnEdLP_OnEvent_ShowStatusInfo;
            unEdLP.OnEvent_ShowPaperPositionInfo -= UnEdLP_OnEvent_ShowPaperPositionInfo;
            unEdLP.OnEvent_ShowStationingInfo -= UnEdLP_OnEvent_ShowStationingInfo;
            unEdLP.OnEvent_ShowElevationInfo -= UnEdLP_OnEvent_ShowElevationInfo;
            unEdLP.OnEvent_EditNode -= UnEdLP_OnEvent_EditNode;
            unEdLP.OnEvent_EditCrossing -= UnEdLP_OnEvent_EditCrossing;
            unEdLP.OnEvent_EditConnectedObject -= UnEdLP_OnEvent_EditConnectedObject;
            unEdLP.OnEvent_EditLink -= UnEdLP_OnEvent_EditLink;
            unEdLP.OnEvent_ContextMenu -= UnEdLP_OnEvent_ContextMenu;
            unEdLP.OnEvent_NodePropertyChanged -= UnEdLP_OnEvent_NodePropertyChanged;
            unEdLP.OnEvent_LinkPropertyChanged -= UnEdLP_OnEvent_LinkPropertyChanged;
            this.unEdLP = null;
        }

        public unEdObvebexLongProfDLL()
            : base()
        {
            InitializeComponent();
            // MouseWheel is not hooked in InitializeComponent, so it is attached here and removed
            // again in the finalizer.
            this.picPic.MouseWheel += new System.Windows.Forms.MouseEventHandler(this.picPic_MouseWheel);

            this.m_ListOfLinks = null;

            // Must run before the subscriptions below, because it is what assigns unEdLP, either
            // through the SelectedIndexChanged handler raised when it selects index 0 or directly
            // when no format file qualifies.
            FillComboItems();

            // Events handling
            unEdLP.OnEvent_ShowStatusInfo += UnEdLP_OnEvent_ShowStatusInfo;
            unEdLP.OnEvent_ShowPaperPositionInfo += UnEdLP_OnEvent_ShowPaperPositionInfo;
            unEdLP.OnEvent_ShowStationingInfo += UnEdLP_OnEvent_ShowStationingInfo;
            unEdLP.OnEvent_ShowElevationInfo += UnEdLP_OnEvent_ShowElevationInfo;
            unEdLP.OnEvent_EditNode += UnEdLP_OnEvent_EditNode;
            unEdLP.OnEvent_EditCrossing += UnEdLP_OnEvent_EditCrossing;
            unEdLP.OnEvent_EditConnectedObject += UnEdLP_OnEvent_EditConnectedObject;
            unEdLP.OnEvent_EditLink += UnEdLP_OnEvent_EditLink;
            unEdLP.OnEvent_ContextMenu += UnEdLP_OnEvent_ContextMenu;
            unEdLP.OnEvent_NodePropertyChanged += UnEdLP_OnEvent_NodePropertyChanged;
            unEdLP.OnEvent_LinkPropertyChanged += UnEdLP_OnEvent_LinkPropertyChanged;
        }

        private void unEdObvebexLongProfDLL_Load(object sender, EventArgs e)
        {
            // The title is saved and restored around the translation pass, so whatever title the
            // form carries at load survives; that title is later used in the DXF dialogue and in
            // the profile caption.
            string base_text = this.Text;
            unEdObvebexMain.UpdateLanguageOfForm(this);
            this.Text = base_text;
        }

        private void unEdObvebexLongProfDLL_Shown(object sender, EventArgs e)
        {
            // Runs the resize layout once the form is on screen at its final size, so picPic and
            // the profile's drawing area start out correctly sized.
            unEdObvebexLongProfDLL_Resize(sender, e);
        }

        private void unEdObvebexLongProfDLL_Resize(object sender, EventArgs e)
        {
            // picPic fills the band between the tool strip and the status strip; its width follows
            // the form's outer Width, not the client width.
            this.picPic.Left = 0;
            this.picPic.Width = this.Width;
            this.picPic.Top = this.tStrip.Top + this.tStrip.Height;
            this.picPic.Height = this.sStrip.Top - this.picPic.Top;
            // The status label takes what the three fixed labels leave, less 20 pixels: with a
            // 699-pixel strip that is 699 - 150 - 120 - 120 - 20 = 289.
            this.status.Width = this.sStrip.Width - this.paper_position.Width - this.stationing.Width - this.elevation.Width - 20; // 20 There are 3 dividers with width 4
            // Only once the profile exists is it told the client size of picPic, not of the form,
            // and then repainted.
            if (unEdLP != null)
            {
                unEdLP.SetDrawingArea(picPic.ClientRectangle.Width, picPic.ClientRectangle.Height);
                this.picPic.Refresh();
            }
        }

        private void unEdObvebexLongProfDLL_KeyDown(object sender, KeyEventArgs e)
        {
            // Key presses on the form go to the profile with picPic as sender;
            // RunDataTransferProcedure also calls this with a synthetic Return key.
            unEdLP.Event_KeyDown(this.picPic, e);
        }

        private void picPic_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            unEdLP.Event_MouseDown(sender, e);
        }

        private void picPic_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            unEdLP.Event_MouseUp(sender, e);
        }

        private void picPic_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            unEdLP.Event_MouseMove(sender, e);
        }

        private void picPic_MouseHover(object sender, EventArgs e)
        {
            unEdLP.Event_MouseHover(sender, e);
        }

        private void picPic_MouseWheel(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            this.unEdLP.Event_MouseWheel(sender, e);
        }

        private void picPic_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
        {
            // All drawing of the profile is done by unEdLP here, so the picPic.Refresh calls
            // elsewhere end up in this handler.
            unEdLP.Event_Paint(sender, e);
        }

        private void toolStationing_Click(object sender, EventArgs e)
        {
            // Přiřazení staničení uzlům
            ComputeAndSetStationing();
        }

        private void toolTerrainBreaks_Click(object sender, EventArgs e)
        {
            // Přiřazení podélníků - lomů terénu uzlům
            AddTerrainBreakes();
        }

        private void toolSelection_Click(object sender, EventArgs e)
        {
            SelectDataOfLongProfile();
        }

        private void toolDXF_Click(object sender, EventArgs e)
        {
            // With a single link nothing happens; export needs at least two links.
            if (this.m_ListOfLinks != null && this.m_ListOfLinks.Count > 1)
            {
                // An empty name is taken as a cancelled dialogue and ends the command.
                string file_name = unEdObvebexMain.ShowSaveFileDialogue(2/*dxf*/, this.Text, true);
                if (file_name.Length > 0)
                {
                    // Any existing file at the chosen path is deleted before DXFToFile is called.
                    if (System.IO.File.Exists(file_name))
                    {
                        System.IO.File.Delete(file_name);
                    }
                    this.unEdLP.DXFToFile(file_name);
                    MessageBox.Show(string.Format("{0}:\t{1}", this.toolDXF.Text, file_name), this.toolDXF.ToolTipText, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
        }

        private void toolToTable_Click(object sender, EventArgs e)
        {
        }

        private void toolToMemory_Click(object sender, EventArgs e)
        {
            unEdLP.BitmapToClipboard();
        }

        private void toolTools_Click(object sender, EventArgs e)
        {
            // The dialogue is obtained from the profile and shown modeless with this form as
            // owner; when it is already visible the click leaves it as it is. The settings button
            // below works the same way.
            sellaTiaLPTools dialogue = unEdLP.GetToolsDialogue(false);
            if (!dialogue.Visible)
            {
                dialogue.Show(this);
            }
        }

        private void toolSettings_Click(object sender, EventArgs e)
        {
            sellaTiaLPData dialogue = unEdLP.GetSettingsDialogue(false);
            if (!dialogue.Visible)
            {
                dialogue.Show(this);
            }
        }

        private void toolDataCheckSettings_Click(object sender, EventArgs e)
        {
            unEdLP.DataCheckSettings();
        }

        private void toolDataCheckRun_Click(object sender, EventArgs e)
        {
            unEdLP.DataCheckAndReport();
            // The picture is refreshed after the check so the canvas repaints with the profile's
            // new state; Clear below does the same.
            this.picPic.Refresh();
        }

        private void toolDataCheckClear_Click(object sender, EventArgs e)
        {
            unEdLP.DataCheckClear();
            this.picPic.Refresh();
        }

        private void toolFormat_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.unEdLP != null)
            {
                // SelectedIndex is -1 when nothing is chosen, which this condition filters out
                // before indexing the file list.
                if (this.m_ListOfLPFormatFileNames != null && this.m_ListOfLPFormatFileNames.Count > 0 && this.toolFormat.SelectedIndex >= 0)
                {
                    // Later selections swap the format on the existing profile and reload the
                    // links through RefreshData, which does nothing while no links are open.
                    this.unEdLP.ChangeFormat(this.m_ListOfLPFormatFileNames[this.toolFormat.SelectedIndex]);
                    this.RefreshData();
                }
            }
            else
            {
                if (this.m_ListOfLPFormatFileNames != null && this.m_ListOfLPFormatFileNames.Count > 0 && this.toolFormat.SelectedIndex >= 0)
                {
                    // The first selection, made by FillComboItems during construction, creates the
                    // profile with the chosen format file; no data is loaded yet.
                    this.unEdLP = new sellaTiaLongProfile(this.m_ListOfLPFormatFileNames[this.toolFormat.SelectedIndex]);
                }
            }
        }

        // Event volání texty pro bar
        private void UnEdLP_OnEvent_ShowStatusInfo(string info_text)
        {
            this.status.Text = info_text;
        }

        private void UnEdLP_OnEvent_ShowPaperPositionInfo(string info_text)
        {
            this.paper_position.Text = info_text;
        }

        private void UnEdLP_OnEvent_ShowStationingInfo(string info_text)
        {
            this.stationing.Text = info_text;
        }

        private void UnEdLP_OnEvent_ShowElevationInfo(string info_text)
        {
            this.elevation.Text = info_text;
        }

        private void UnEdLP_OnEvent_EditNode(string object_id, string object_table="")
        {
            // An empty table name falls back to the node table v_uzel; the other edit handlers
            // follow the same pattern with their own default table.
            if(object_table.Length < 1)
            {
                // Předpoklad
                object_table = "v_uzel";
            }
            // The feature is looked up by id in that table; an unknown id makes the click do
            // nothing.
            IFeature node = unEdObvebexMain.unEdService.get_Table(object_table).get_Feature(object_id);
            if (node != null)
            {
                // Grafické zvýraznění
                unEdObvebexMain.unEdService.HighlightFeature(object_table, unEdObvebexMain.unEdService.get_Table(object_table).get_Feature(object_id).Index, true);
                // Dialg na uzel
                bool try_shift_key_down = false;
                // ModifierKeys equal to Keys.Shift means Shift alone; Shift together with Ctrl or
                // Alt takes the normal path.
                if (Control.ModifierKeys == Keys.Shift)
                {
                    try_shift_key_down = true;
                }
                if (try_shift_key_down)
                {
                    // With Shift, v_uzel and v_nadrz features open the application's own object
                    // dialogue; other tables, and any click without Shift, get the generic feature
                    // properties.
                    if (object_table.Equals("v_uzel") || object_table.Equals("v_nadrz"))
                    {
                        unEdObvebexMain.ShowDialogueOfObject(object_table, node.Index);
                    }
                    else
                    {
                        unEdObvebexMain.unEdService.ShowFeatureProperties(object_table, node.Index);
                    }
                }
                else
                {
                    unEdObvebexMain.unEdService.ShowFeatureProperties(object_table, node.Index);
                }
            }
        }

        private void UnEdLP_OnEvent_EditCrossing(string object_id, string object_table="")
        {
            // The crossing's table comes from the matching entry in ListOfCrossingPoints, not from
            // the event, and the first entry whose uned_id matches decides the outcome.
            if (unEdObvebexMain.ListOfCrossingPoints != null && unEdObvebexMain.ListOfCrossingPoints.Count > 0)
            {
                foreach (unEdObvebexMain.structCrossingPoint line in unEdObvebexMain.ListOfCrossingPoints)
                {
                    if (string.Equals(line.uned_id, object_id))
                    {
                        IFeature feature = unEdObvebexMain.unEdService.get_Table(line.table).get_Feature(line.uned_id);
                        // If that feature is not found the search stops without trying later
                        // entries with the same id.
                        if (feature == null)
                        {
                            break;
                        }
                        // Grafické zvýraznění
                        unEdObvebexMain.unEdService.HighlightFeature(line.table, feature.Index, true);
                        unEdObvebexMain.unEdService.ShowFeatureProperties(line.table, feature.Index);
                        return;
                    }
                }
            }
        }

        private void UnEdLP_OnEvent_EditConnectedObject(string object_id, string object_table="")
        {
            if(object_table.Length < 1)
            {
                // Předpoklad
                object_table = "v_uzel";
            }
            // The link leading into the node is opened, not the node itself; the node is only
            // highlighted, with false as the third argument unlike the other handlers.
            IFeature node = unEdObvebexMain.unEdService.get_Table(object_table).get_Feature(object_id);
            if (node != null)
            {
                bool try_shift_key_down = false;
                if (Control.ModifierKeys == Keys.Shift)
                {
                    try_shift_key_down = true;
                }
                // Grafické zvýraznění - uzlu
                unEdObvebexMain.unEdService.HighlightFeature(object_table, node.Index, false);
                // Napřed potrubí
                List<IFeature> tmpListOFFeatures = sellaTiaObvebexFindSelect.GetPointFeatureConnectedLineFeatureLeadingIn(node, "v_potrubi", false);
                // Pipes are tried first and the pump table only when no pipe leads in; in either
                // case only the first feature found is opened.
                if (tmpListOFFeatures != null && tmpListOFFeatures.Count > 0)
                {
                    if (try_shift_key_down)
                    {
                        unEdObvebexMain.ShowDialogueOfObject("v_potrubi", tmpListOFFeatures[0].Index);
                    }
                    else
                    {
                        unEdObvebexMain.unEdService.ShowFeatureProperties("v_potrubi", tmpListOFFeatures[0].Index);
                    }
                }
                else
                {
                    // Nebo čerpadlo
                    tmpListOFFeatures = sellaTiaObvebexFindSelect.GetPointFeatureConnectedLineFeatureLeadingIn(node, "v_cerpadlo", false);
                    if (tmpListOFFeatures != null && tmpListOFFeatures.Count > 0)
                    {
                        if (try_shift_key_down)
                        {
                            unEdObvebexMain.ShowDialogueOfObject("v_cerpadlo", tmpListOFFeatures[0].Index);
                        }
                        else
                        {
                            unEdObvebexMain.unEdService.ShowFeatureProperties("v_cerpadlo", tmpListOFFeatures[0].Index);
                        }
                    }
                }
            }
        }

        private void UnEdLP_OnEvent_EditLink(string object_id, string object_table="")
        {
            if(object_table.Length < 1)
            {
                // Předpoklad
                object_table = "v_potrubi";
            }
            // Only links of the open profile are searched; a match needs both the id and the
            // parent table name, and the first match ends the loop.
            foreach (var link in this.m_ListOfLinks)
            {
                if (link.sellaTiaID.Equals(object_id) && link.Parent.Name.Equals(object_table))
                {
                    // Grafické zvýraznění
                    unEdObvebexMain.unEdService.HighlightFeature(object_table, link.Index, true);
                    // Dialg na potrubí
                    bool try_shift_key_down = false;
                    if (Control.ModifierKeys == Keys.Shift)
                    {
                        try_shift_key_down = true;
                    }
                    if (try_shift_key_down)
                    {
                        // With Shift, pipes and pumps open the application's object dialogue;
                        // other link tables get the generic properties.
                        if (object_table.Equals("v_potrubi") || object_table.Equals("v_cerpadlo"))
                        {
                            unEdObvebexMain.ShowDialogueOfObject(object_table, link.Index);
                        }
                        else
                        {
                            unEdObvebexMain.unEdService.ShowFeatureProperties(object_table, link.Index);
                        }
                    }
                    else
                    {
                        unEdObvebexMain.unEdService.ShowFeatureProperties(object_table, link.Index);
                    }
                    break;
                }
            }
        }

        private void UnEdLP_OnEvent_ContextMenu(System.Drawing.Point location, string object_id, string object_table="")
        {
        }

        // HYDROLOGICAL NODES
        private void UnEdLP_OnEvent_NodePropertyChanged(string object_id, string property_name, object property_value, string object_table="")
        {
            // Changes the profile reports while RunDataTransferProcedure is filling it are
            // ignored, so loading data does not write values back onto the features.
            if (this.is_moving_data_into_long_profile)
            {
                return;
            }

            if (object_table.Length < 1)
            {
                // Předpoklad
                object_table = "v_uzel";
            }
            // If the node is not found nothing is written, but the property grid below is still
            // updated.
            IFeature node = unEdObvebexMain.unEdService.get_Table(object_table).get_Feature(object_id);
            if (node != null)
            {
                double new_value = double.NaN;
                // Terrain is read before the switch so both cases work from the value held before
                // this change.
                double act_terrain = sellaTiaObvebexAttributes.GetNodeTerrain(node);
                switch (property_name)
                {
                    case "z":
                        // A value that does not parse as a double in the current culture leaves
                        // the node unchanged.
                        if (double.TryParse(property_value.ToString(), out new_value))
                        {
                            // The current elevation is read before the terrain is overwritten,
                            // so the node keeps its depth: terrain 102 to 104.5 moves 100 to 102.5.
                            double act_elevation = sellaTiaObvebexAttributes.GetNodeElevation(node);
                            sellaTiaObvebexAttributes.SetNodeTerrain(ref node, new_value);
                            new_value -= act_terrain - act_elevation;
                            sellaTiaObvebexAttributes.SetNodeElevation(ref node, new_value);
                        }
                        break;
                    case "depth":
                        // Depth is measured down from the terrain and the terrain itself stays:
                        // terrain 250.0 with depth 2.3 gives elevation 247.7.
                        if (double.TryParse(property_value.ToString(), out new_value))
                        {
                            // Z hloubky se spočítá dno - ke kt je potrubí napojeno 
                            new_value = act_terrain - new_value;
                            sellaTiaObvebexAttributes.SetNodeElevation(ref node, new_value);
                        }
                        break;
                    default:
                        // Není výškový atribut - necháme už na udržovacích operacích
                        break;
                }

            }
            unEdObvebexMain.unEdService.UpdatePropertyGrid(); // V regulérním režimu není v podélníku...
        }

        // EDGES
        private void UnEdLP_OnEvent_LinkPropertyChanged(string object_id, string property_name, object property_value, string object_table="")
        {
            if (this.is_moving_data_into_long_profile)
            {
                return;
            }

            if (object_table.Length < 1)
            {
                // Předpoklad
                object_table = "v_potrubi";
            }
            // Every link with matching id and table is processed; the loop does not stop at the
            // first.
            foreach (var link in this.m_ListOfLinks)
            {
                if (link.sellaTiaID.Equals(object_id) && link.Parent.Name.Equals(object_table))
                {
                    // Link depths are not stored on the link: for pipe and pump tables,
                    // start_depth and end_depth become the elevation of the upstream or downstream
                    // node as terrain minus depth, e.g. terrain 101.2 and start_depth 1.5 give
                    // 99.7. Other property names and tables are left alone.
                    switch (property_name)
                    {
                        case "start_depth":
                            // Start node
                            if (string.Equals(object_table, "v_potrubi") || string.Equals(object_table, "v_cerpadlo"))
                            {
                                IFeature node1 = sellaTiaObvebexAttributes.GetPipeUpstreamNode(link);
                                double node1_terrain = sellaTiaObvebexAttributes.GetNodeTerrain(node1);
                                double new_value = 0.0;
                                // An unparsable value leaves the node as it was.
                                if (double.TryParse(property_value.ToString(), out new_value))
                                {
                                    sellaTiaObvebexAttributes.SetNodeElevation(ref node1, node1_terrain - new_value);
                                }
                            }
                            break;
                        case "end_depth":
                            // Downstream node
                            if (string.Equals(object_table, "v_potrubi") || string.Equals(object_table, "v_cerpadlo"))
                            {
                                IFeature node2 = sellaTiaObvebexAttributes.GetPipeDownstreamNode(link);
                                double node2_terrain = sellaTiaObvebexAttributes.GetNodeTerrain(node2);
                                double new_value = 0.0;
                                if (double.TryParse(property_value.ToString(), out new_value))
                                {
                                    sellaTiaObvebexAttributes.SetNodeElevation(ref node2, node2_terrain - new_value);
                                }
                            }
                            break;
                    }
                }
            }
            unEdObvebexMain.unEdService.UpdatePropertyGrid(); // V regulérním režimu není v podélníku...
        }

        public void RefreshData()
        {
            // Reloads in update mode, so profile data is not cleared first; nothing happens until
            // OpenLongProf has supplied links.
            if (this.m_ListOfLinks != null && this.m_ListOfLinks.Count > 0)
            {
                RunDataTransferProcedure(true);
            }
        }

        public void OpenLongProf(List<IFeature> ListOfUsek)
        {
            // Null or empty input is ignored and the previously opened links stay.
            if (ListOfUsek != null && ListOfUsek.Count > 0)
            {
                // ToList makes a new list, so later changes to the caller's list don't alter the
                // profile's links; the features themselves are shared.
                this.m_ListOfLinks = ListOfUsek.ToList();
                RunDataTransferProcedure(false);
            }
        }

        /// <summary>
        /// Candidates are the default format XML in the application data folder followed by every
        /// file in the LongProf folder under My Documents, so a valid default always becomes item
        /// 0.
        /// </summary>
        private void FillComboItems()
        {
            // Připravím seznam jmén XML s popisy formátů
            List<string> files_with_formats = new List<string>();
            // Default z user data
            string format_xml_file_name = Path.Combine(unEdObvebexMain.unEdService.GetDirectoryName_SpecialFolderApplicationData(), "sellaTiaLongProfileVoda.xml");
            files_with_formats.Add(format_xml_file_name);
            // Přídavky ve složce "LongProf" v Mých dokumentech
            string alternative_dir_name = Path.Combine(unEdObvebexMain.unEdService.GetDirectoryName_SpecialFolderMyDocuments(), "LongProf");
            if (Directory.Exists(alternative_dir_name))
            {
                // Every file in the folder is tried whatever its extension; the XML checks below
                // decide which ones are offered.
                string[] files = Directory.GetFiles(alternative_dir_name);
                if (files != null && files.Length > 0)
                {
                    foreach (string file in files)
                    {
                        files_with_formats.Add(file);
                    }
                }
            }

            // Vyplnění
            this.m_ListOfLPFormatFileNames = null;
            // The combo and the file list are rebuilt together so their indices stay aligned.
            this.toolFormat.Items.Clear();
            foreach (string file_name in files_with_formats.AsEnumerable())
            {
                if (File.Exists(file_name))
                {
                    XmlDocument xmldoc = new XmlDocument();
                    // With no resolver, external DTDs and entities referenced by a file are not
                    // fetched.
                    xmldoc.XmlResolver = null;
                    try
                    {
                        xmldoc.Load(file_name);
                    }
                    catch (XmlException)
                    {
                        // A file that is not well-formed XML is skipped and the scan goes on.
                        continue;
                    }
                    XmlNode root = xmldoc.DocumentElement;
                    // Only files whose root is sellaTiaLongProfile with type "water" (compared
                    // case-insensitively) and which contain a format element are offered. Other
                    // files in the folder are ignored.
                    if (root != null && root.Name.Equals("sellaTiaLongProfile") && sellaTiaObvebexVXML.GetElementAttributeValue(root, "type").ToLower().Equals("water"))
                    {
                        // A qualifying root without a format child is skipped; the combo shows the
                        // format element's name attribute.
                        XmlNode format_node = root.SelectSingleNode("format");
                        if (format_node != null)
                        {
                            if (this.m_ListOfLPFormatFileNames == null)
                            {
                                this.m_ListOfLPFormatFileNames = new List<string>();
                            }
                            this.m_ListOfLPFormatFileNames.Add(file_name);
                            this.toolFormat.Items.Add(sellaTiaObvebexVXML.GetElementAttributeValue(format_node, "name"));
                        }
                    }
                }
            }
            // Nastavení
            if (this.toolFormat.Items.Count > 0)
            {
                // Selecting index 0 raises SelectedIndexChanged, and because unEdLP is still null
                // at this point toolFormat_SelectedIndexChanged creates it from the first file.
                this.toolFormat.SelectedIndex = 0;
            }
            else
            {
                // With no usable format file the profile is created without one, so unEdLP is
                // still set before the constructor subscribes to its events.
                this.unEdLP = new sellaTiaLongProfile();
            }
        }

        /// <summary>
        /// Do podélného profilu se vkládají přenesená data z topologie.
        /// </summary>
        /// <param name="update"></param>
        private void RunDataTransferProcedure(bool update)
        {
            // Set before any data reaches the profile so the NodePropertyChanged and
            // LinkPropertyChanged handlers ignore the changes the transfer triggers.
            is_moving_data_into_long_profile = true;
            if (!update)
            {
                // A fresh open clears old nodes and links; an update keeps them and lets the
                // transfer refresh them.
                this.unEdLP.ClearNodesAndLinksData();
            }
            sellaTiaObvebexLongitudinalSection.LongSectDataTransferProcedure(ref unEdLP, m_ListOfLinks, update, 0f);
            is_moving_data_into_long_profile = false;
            unEdLP.RedrawCanvas(this.picPic.ClientRectangle);
            // The caption is built by formatting LongProfTitle with the form title that Load
            // preserved.
            unEdLP.SetLongitudinalSectionCaption(string.Format(unEdObvebexMain.LongProfTitle, this.Text));
            // Sends a synthetic Return key through the same path as a real key press on the form.
            unEdObvebexLongProfDLL_KeyDown(this, new System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Return));
            this.picPic.Refresh();
        }

        /// <summary>
        /// Přiřazení staničení z Longitudinal Section
        /// </summary>
        private void ComputeAndSetStationing()
        {
            // Needs at least one link; the confirmation message is then shown even if no node
            // received a value.
            if (this.m_ListOfLinks != null && this.m_ListOfLinks.Count > 0)
            {
                List<string> list_of_node_names = new List<string>();
                // Node names come from the profile, and each is matched back to a feature by name
                // among the open links.
                this.unEdLP.FillListOfNodeNamesInLongitudinalSection(ref list_of_node_names);
                if (list_of_node_names.Count > 0)
                {
                    object computed_stationing_value = null;
                    float stationing_value = 0;
                    IFeature node = null;
                    int list_of_node_names_length = list_of_node_names.Count;
                    for (int i = 0; i < list_of_node_names_length; i++)
                    {
                        computed_stationing_value = this.unEdLP.GetNodeAttribute(list_of_node_names[i], "Stationing");
                        // Nodes without a Stationing value in the profile are skipped.
                        if (computed_stationing_value != null)
                        {
                            // Unboxing cast: the profile must return a boxed float here, since a
                            // boxed double or any other type throws InvalidCastException.
                            stationing_value = (float)computed_stationing_value;
                            node = sellaTiaObvebexFindSelect.GetNodeFromListOfLinksByName(this.m_ListOfLinks, list_of_node_names[i]);
                            // Names not found among the links' nodes are skipped.
                            if (node != null)
                            {
                                sellaTiaObvebexAttributes.SetNodeStationing(ref node, stationing_value);
                            }
                        }
                    }
                }
                MessageBox.Show(unEdObvebexMain.UpdateLanguageOfTextItem("prompt_stationing_saved"), unEdObvebexMain.UpdateLanguageOfTextItem("prompt_saving_stationing"), MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Přidá do Longitudinal Section podélníky
        /// </summary>
        private void AddTerrainBreakes()
        {
            // The canvas is redrawn only when the insert reports true.
            if (sellaTiaObvebexLongitudinalSection.FindAndInsertTerrainBreakes(ref unEdLP, m_ListOfLinks))
            {
                this.unEdLP.RedrawCanvas(this.picPic.ClientRectangle);
                this.picPic.Refresh();
            }
        }

        private void SelectDataOfLongProfile()
        {
            // Selection needs at least two links, like the DXF export.
            if (this.m_ListOfLinks != null && this.m_ListOfLinks.Count > 1)
            {
                IFeature tmpFeature;
                int link_count = this.m_ListOfLinks.Count;
                for (int i = 0; i < link_count; i++)
                {
                    // Adds to any existing selection: each link and its upstream and downstream
                    // nodes are marked, and a node reached from two links is simply marked twice.
                    this.m_ListOfLinks[i].Selected = true;
                    tmpFeature = sellaTiaObvebexAttributes.GetPipeUpstreamNode(this.m_ListOfLinks[i]);
                    if (tmpFeature != null)
                    {
                        tmpFeature.Selected = true;
                    }
                    tmpFeature = sellaTiaObvebexAttributes.GetPipeDownstreamNode(this.m_ListOfLinks[i]);
                    if (tmpFeature != null)
                    {
                        tmpFeature.Selected = true;
                    }
                }
                // A single map redraw follows once all features are marked.
                unEdObvebexMain.unEdService.Redraw();
            }
        }

    }
}
