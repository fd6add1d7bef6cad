/*
 * Runs batch edits on pipe ("v_potrubi"), node ("v_uzel") and node-inflow ("uzlovy_vtok") features
 * chosen in a tabbed dialog. When the dialog is shown, its combo boxes are refilled from the
 * service's attribute lists and lookup tables. Apply reads the active tab and the first checked
 * radio button in its branch, then runs one operation with redrawing stopped, and finally
 * refreshes the property grid and the map. Each operation sets a status text, starts progress,
 * loops over features reporting 100*i/(N+1) percent, then ends progress. All state lives in the
 * controls and in the service's feature tables; the class keeps no fields of its own.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using sellaTia.TypeLib;

namespace sellaTia.Brararex.Voda
{
    public partial class sellaTiaObvebexTools : Form
    {
        /// <summary>
        /// Builds the dialog from the designer. The default checked options are material
        /// regeneration, the pipe join, and reversing the selected pipes' direction, and both join
        /// attribute checks start ticked.
        /// </summary>
        public sellaTiaObvebexTools()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Passes the whole form to UpdateLanguageOfForm once, on Load, before the Shown handler
        /// fills the combo boxes.
        /// </summary>
        private void sellaTiaObvebexTools_Load(object sender, EventArgs e)
        {
            unEdObvebexMain.UpdateLanguageOfForm(this);
        }

        /// <summary>
        /// Runs on every Shown event, so the lists always reflect the tables' current columns and
        /// rows, not those from an earlier opening.
        /// </summary>
        private void sellaTiaObvebexTools_Shown(object sender, EventArgs e)
        {
            // Clearing first keeps items from an earlier showing of the same form from doubling
            // up.
            cbFillNodeProperty.Items.Clear();
            cbFillPipeProperty_node.Items.Clear();
            cbFillPipeProperty_pipe.Items.Clear();
            cbJoinSelectedPipeOverSelectedConnection.Items.Clear();
            cbSelectedPipesInsertNode_SubType.Items.Clear();
            cbSelectedPipesInsertNode_location.Items.Clear();

            // The node attribute list for filling node properties is requested with the flag
            // false; the two pipe-fill lists below use true, so they may hold different names.
            List<string> sNames = unEdObvebexMain.unEdService.GetListOfTableAttributes("v_uzel", false);
            if (sNames != null && sNames.Count > 0)
            {
                int i = 0;
                int N = sNames.Count;
                for (i = 0; i < N; i++)
                {
                    cbFillNodeProperty.Items.Add(sNames[i]);
                }
            }

            // Node side of the pipe-fill pair: a pipe attribute is later copied from this node
            // attribute.
            sNames = unEdObvebexMain.unEdService.GetListOfTableAttributes("v_uzel", true);
            if (sNames != null && sNames.Count > 0)
            {
                int i = 0;
                int N = sNames.Count;
                for (i = 0; i < N; i++)
                {
                    cbFillPipeProperty_node.Items.Add(sNames[i]);
                }
            }

            sNames = unEdObvebexMain.unEdService.GetListOfTableAttributes("v_potrubi", true);
            if (sNames != null && sNames.Count > 0)
            {
                int i = 0;
                int N = sNames.Count;
                for (i = 0; i < N; i++)
                {
                    cbFillPipeProperty_pipe.Items.Add(sNames[i]);
                }
            }

            // Item order matters: cmdApply runs the From variant of the join for index 0 and the
            // To variant for any other index.
            cbJoinSelectedPipeOverSelectedConnection.Items.Add(unEdObvebexMain.UpdateLanguageOfTextItem("select_downstream"));
            cbJoinSelectedPipeOverSelectedConnection.Items.Add(unEdObvebexMain.UpdateLanguageOfTextItem("select_upstream"));

            // The subtype list is bound to the lookup table's DataTable rather than filled, so its
            // items are DataRowView objects, and SelectedPipesInsertNode reads "hodnota" from the
            // selected row.
            cbSelectedPipesInsertNode_SubType.DataSource = unEdObvebexMain.unEdService.get_Table("c_v_uzel_subtype").DataTable;
            cbSelectedPipesInsertNode_SubType.ValueMember = "hodnota";
            cbSelectedPipesInsertNode_SubType.DisplayMember = "nazev";

            // An empty subtype table leaves nothing selected, and the later cast of SelectedItem
            // in SelectedPipesInsertNode would then fail.
            if (cbSelectedPipesInsertNode_SubType.Items.Count > 0)
            {
                cbSelectedPipesInsertNode_SubType.SelectedIndex = 0;
            }

            // Index 0 means the insert distance is measured from the pipe start;
            // SelectedPipesInsertNode treats any other index as the end.
            cbSelectedPipesInsertNode_location.Items.Add(unEdObvebexMain.UpdateLanguageOfTextItem("select_pipe_start"));
            cbSelectedPipesInsertNode_location.Items.Add(unEdObvebexMain.UpdateLanguageOfTextItem("select_pipe_end"));
            cbSelectedPipesInsertNode_location.SelectedIndex = 0;

            // The attribute combos get a first selection only when they have items; otherwise
            // SelectedIndex stays -1 and the fill operations skip their work.
            if (cbFillNodeProperty.Items.Count > 0)
            {
                cbFillNodeProperty.SelectedIndex = 0;
            }

            if (cbFillPipeProperty_node.Items.Count > 0)
            {
                cbFillPipeProperty_node.SelectedIndex = 0;
            }

            if (cbFillPipeProperty_pipe.Items.Count > 0)
            {
                cbFillPipeProperty_pipe.SelectedIndex = 0;
            }


            // This combo always has the two items added above, so index 0 is always valid here.
            cbJoinSelectedPipeOverSelectedConnection.SelectedIndex = 0;
        }
        

        /// <summary>
        /// The dialog stays open after Apply, so several operations can be run in a row. Only one
        /// operation runs per click.
        /// </summary>
        private void cmdApply_Click(object sender, EventArgs e)
        {
            try
            {
                // Redrawing is held off for the whole batch. It is switched back on before the
                // property grid and the map are refreshed, or in the catch when an operation throws.
                unEdObvebexMain.unEdService.GlobalStopRedrawing = true;

                // Comparing against the TabPage objects ties dispatch to the designer's pages, not
                // to tab indexes. Radio buttons on pages that are not active are ignored.
                if (tcTab.SelectedTab == tpRegFunc)
                {
                    if (rbNodeInflowAssignment.Checked)
                    {
                        NodeInflowAssignmentToClosestNode();
                    }
                    else if (rbFillNodePropertyByNode.Checked)
                    {
                        FillNodePropertyByNode();
                    }
                    else if (rbFillPipePropertyByNode.Checked)
                    {
                        FillPipePropertyByNode();
                    }
                    else if (rbMaterialRegeneration.Checked)
                    {
                        MaterialRegeneration();
                    }
                }
                else if (tcTab.SelectedTab == tpSimplFunc)
                {
                    if (rbJoinSelectedPipeOverSelectedConnection.Checked)
                    {
                        // Index 0 runs the From variant, which merges across the selected pipe's
                        // upstream node; index 1 runs the To variant, which merges across its
                        // downstream node.
                        if (cbJoinSelectedPipeOverSelectedConnection.SelectedIndex == 0)
                        {
                            JoinSelectedPipeOverSelectedFromConnection();
                        }
                        else
                        {
                            JoinSelectedPipeOverSelectedToConnection();
                        }
                    }
                }
                else if (tcTab.SelectedTab == tpSelectionTools)
                {
                    // Reversing direction is checked first, so it wins when checked, whatever the
                    // state of the other radio buttons on this page.
                    if (rbChangeSelectedPipesDirection.Checked)
                    {
                        ChangeSelectedPipesDirection();
                    }
                    else if (!(rbSelectionShowLongProfile.Checked || rbSelectionShowLongProfileWINPLAN.Checked || rbShowTableLongProfileOfSelection.Checked))
                    {
                        // This branch is reached only when none of the three long-profile options
                        // is checked; those options start no operation in this handler.
                        if (rbSelectedPipesCutByNodeInVertexes.Checked)
                        {
                            SelectedPipesCutInVertexes(false);
                        }
                        else if (rbSelectedPipesCutInVertexes.Checked)
                        {
                            SelectedPipesCutInVertexes(true);
                        }
                        else if (rbSelectedPipesInsertNode.Checked)
                        {
                            SelectedPipesInsertNode();
                        } 
                        else if (rbUpdatePipeVertexes.Checked)
                        {
                            UpdatePipeVertexes();
                        }
                    }
                }

                // Redrawing is switched back on before the grid and map refresh, because the
                // refresh calls come after the flag is cleared and would otherwise run with
                // redrawing still stopped.
                unEdObvebexMain.unEdService.GlobalStopRedrawing = false;

                unEdObvebexMain.unEdService.UpdatePropertyGrid();

                unEdObvebexMain.unEdService.Redraw();
            }
            catch (Exception ex)
            {
                // Most operations catch their own exceptions and never reach this catch.
                // UpdatePipeVertexes has no handler, so its exceptions land here, and in that case
                // the property grid and the map are not refreshed.
                unEdObvebexMain.unEdService.GlobalStopRedrawing = false;
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexTools:MaterialRegeneration", ex, "");
            }
        }

        /// <summary>
        /// The designer also sets this button's DialogResult to Cancel; the handler sets it again
        /// and closes the form explicitly.
        /// </summary>
        private void cmdCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// Walks every pipe in the table, not just the selection, and reconciles its material text
        /// with the material lookup table by one of four cases. An empty or whitespace-only name
        /// becomes "???". A case-insensitive exact match enables that row. Failing that, a row
        /// whose name contains the pipe's text is enabled and its name is written to the pipe.
        /// Otherwise a new material row is added. Rows added during the loop take part in matches
        /// for later pipes.
        /// </summary>
        private void MaterialRegeneration()
        {
            try
            {
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_restoring_materials"));
                unEdObvebexMain.unEdService.StartProgress();

                IFeatureTable sTablePipes = unEdObvebexMain.unEdService.get_Table("v_potrubi");
                IFeatureTable sTableMaterial = unEdObvebexMain.unEdService.get_Table("c_material");
                if (sTablePipes.Features.Count > 0)
                {
                    string strNazev = string.Empty;
                    EnumerableRowCollection<DataRow> query = null;

                    int i = 0;
                    int N = sTablePipes.Features.Count;
                    int intPercentage = 0;
                    IFeature sPipe = null;
                    for (i = 0; i < N; i++)
                    {
                        // Integer arithmetic: for N = 4 the loop reports 0, 20, 40 and 60, so the
                        // bar never reaches 100 inside the loop.
                        intPercentage = 100 * i / (N + 1);
                        unEdObvebexMain.unEdService.ProgressValue(intPercentage);

                        sPipe = sTablePipes.Features[i];
                        if (sPipe != null)
                        {
                            // A DBNull or unreadable value comes back as an empty string, so it
                            // also falls into the "???" case below.
                            strNazev = GetPipeMaterialName(sPipe);
                            strNazev = strNazev.Trim();

                            // Trimming first means a value of only spaces is treated as empty and
                            // replaced with "???".
                            if (strNazev.Length < 1)
                            {
                                SetPipeMaterialName(ref sPipe, "???");
                            }
                            else
                            {
                                // Compares lowercased copies of both names. On a hit, the row's
                                // name is overwritten with the pipe's spelling, so for a pipe "pe"
                                // and a row "PE" the row becomes "pe".
                                query = sTableMaterial.DataTable.AsEnumerable()
                                                                 .Cast<DataRow>()
                                                                 .Where(a => string.Equals((a["nazev"].ToString()).ToLower(), strNazev.ToLower()));

                                if (query.Count() > 0)
                                {
                                    query.ElementAt(0)["ENABLED"] = true;
                                    query.ElementAt(0)["nazev"] = strNazev;
                                }
                                else
                                {
                                    // Substring test in one direction only: the row name must
                                    // contain the pipe text. For a pipe "pe" and a row "PE 100"
                                    // this matches, and the pipe becomes "PE 100". A pipe "PE 100"
                                    // against a row "PE" does not match.
                                    query = sTableMaterial.DataTable.AsEnumerable()
                                                                     .Cast<DataRow>()
                                                                     .Where(a => (a["nazev"].ToString()).ToLower().Contains(strNazev.ToLower()));

                                    if (query.Count() > 0)
                                    {
                                        query.ElementAt(0)["ENABLED"] = true;
                                        // Only the first matching row is used, in DataTable row
                                        // order, even when several rows contain the text.
                                        SetPipeMaterialName(ref sPipe, query.ElementAt(0)["nazev"].ToString());
                                    }
                                    else
                                    {
                                        // The short mark is the first one or two characters of the
                                        // name, for example "ocel" gives "oc". Both coefficients
                                        // start at 0, and the pipe's own text is left unchanged.
                                        this.InsertNewMaterial(ref sTableMaterial, strNazev, strNazev.Substring(0, Math.Min(2, strNazev.Length)), 0, 0);
                                    }
                                }
                            }
                        }
                    }
                }

                unEdObvebexMain.unEdService.EndProgress();
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_pipe_materials_restored"));
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexTools:MaterialRegeneration", ex, "");
            }
        }

        /// <summary>
        /// Returns the pipe's "c_material" text, or an empty string for DBNull. A non-string value
        /// makes the cast throw; the error is logged and an empty string is returned, so callers
        /// never get null.
        /// </summary>
        private string GetPipeMaterialName(IFeature usek)
        {
            try
            {
                if (usek.DataRow["c_material"].GetType() != typeof(DBNull))
                {
                    return (string)usek.DataRow["c_material"];
                }
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexAttributes:GetPipeMaterialName", ex, "");
            }
            return string.Empty;
        }

        /// <summary>
        /// An empty value writes DBNull instead of an empty string. The change goes through the
        /// feature's DataRow; the ref parameter itself is never reassigned.
        /// </summary>
        private void SetPipeMaterialName(ref IFeature usek, string value = "")
        {
            if (value.Length < 1)
            {
                usek.DataRow["c_material"] = DBNull.Value;
            }
            else
            {
                usek.DataRow["c_material"] = value;
            }
        }

        /// <summary>
        /// Adds an enabled, unselected row to the material table. A failure is logged and
        /// swallowed, so the material loop carries on with the next pipe.
        /// </summary>
        private void InsertNewMaterial(ref IFeatureTable sTableMaterial, string nazev, string znacka, double k, double n)
        {
            try
            {
                DataRow nr = sTableMaterial.DataTable.NewRow();
                // The OBJECTID comes from the helper run over the table's current OBJECTID column,
                // before the row is added.
                nr["OBJECTID"] = unEdObvebexMain.GetAutoincrementUniqueInt32(sTableMaterial.DataTable, "OBJECTID");
                nr["nazev"] = nazev;
                nr["znacka"] = znacka;
                nr["k"] = k;
                nr["n"] = n;
                nr["ENABLED"] = true;
                nr["SELECTED"] = false;
                sTableMaterial.DataTable.Rows.Add(nr);
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexTools:InsertNewMaterial", ex, "");
            }
        }

        /// <summary>
        /// For each selected node, scans every node in the "v_uzel" table in table order. The first
        /// other node that lies closer than the chosen distance and has a non-null value for the
        /// attribute gives that value, and the scan stops. Candidates are not ranked by distance.
        /// Nodes filled earlier in the run can serve as sources for later ones, because the table
        /// list contains the selected nodes too.
        /// </summary>
        private void FillNodePropertyByNode()
        {
            try
            {
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_filling_selected_attribute"));
                unEdObvebexMain.unEdService.StartProgress();

                if (cbFillNodeProperty.SelectedIndex > -1)
                {
                    string strAttributeName = cbFillNodeProperty.SelectedItem.ToString();
                    // The control's minimum and step are both 0.5 with one decimal place, so d is
                    // at least 0.5; the form labels it in metres.
                    double d = (double)nudFillNodeProperty.Value;

                    List<IFeature> lstSelectedNodes = sellaTiaObvebexFindSelect.GetSelectedFeatures(new string[] { "v_uzel" });
                    if (lstSelectedNodes != null && lstSelectedNodes.Count > 0)
                    {
                        List<IFeature> lstAllNodes = unEdObvebexMain.unEdService.get_Table("v_uzel").Features;

                        int i = 0;
                        int j = 0;
                        int M = lstSelectedNodes.Count;
                        int N = lstAllNodes.Count;
                        int intPercentage = 0;
                        for (i = 0; i < M; i++)
                        {
                            intPercentage = 100 * i / (M + 1);
                            unEdObvebexMain.unEdService.ProgressValue(intPercentage);

                            for (j = 0; j < N; j++)
                            {
                                // Distance is taken between the first vertexes of the two features
                                // and must be strictly below d. The reference check skips the node
                                // itself, since it is also in the table list.
                                if ((lstSelectedNodes[i] != lstAllNodes[j]) && unEdObvebexMain.PointToPointDistance(lstSelectedNodes[i].GraphicObject.Vertexes[0], lstAllNodes[j].GraphicObject.Vertexes[0]) < d)
                                {
                                    if (lstAllNodes[j].DataRow[strAttributeName] != DBNull.Value)
                                    {
                                        // The value is copied as it is, with no check that it is
                                        // empty or different from the current one; the break ends
                                        // the scan for this node.
                                        lstSelectedNodes[i].DataRow[strAttributeName] = lstAllNodes[j].DataRow[strAttributeName];
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }

                unEdObvebexMain.unEdService.EndProgress();
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_attribute_filled"));
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexTools:FillNodePropertyByNode", ex, "");
            }
        }

        /// <summary>
        /// Copies a node attribute into a pipe attribute. Both the pipe and the node it is copied
        /// from must be selected. The node given by GetLineFeatureConnectedFromPointFeature is
        /// tried first. The node given by GetLineFeatureConnectedToPointFeature is tried only when
        /// the first node is not selected.
        /// </summary>
        private void FillPipePropertyByNode()
        {
            try
            {
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_filling_selected_attribute"));
                unEdObvebexMain.unEdService.StartProgress();
                if (cbFillPipeProperty_pipe.SelectedIndex > -1 && cbFillPipeProperty_node.SelectedIndex > -1)
                {
                    string strAttributeName_pipe = cbFillPipeProperty_pipe.SelectedItem.ToString();
                    string strAttributeName_node = cbFillPipeProperty_node.SelectedItem.ToString();

                    List<IFeature> lstSelectedPipes = sellaTiaObvebexFindSelect.GetSelectedFeatures(new string[] { "v_potrubi" });
                    if (lstSelectedPipes != null && lstSelectedPipes.Count > 0)
                    {
                        List<IFeature> lstSelectedNodes = sellaTiaObvebexFindSelect.GetSelectedFeatures(new string[] { "v_uzel" });
                        if (lstSelectedNodes != null && lstSelectedNodes.Count > 0)
                        {
                            IFeature sNode = null;

                            int i = 0;
                            int M = lstSelectedPipes.Count;
                            for (i = 0; i < M; i++)
                            {
                                sNode = sellaTiaObvebexFindSelect.GetLineFeatureConnectedFromPointFeature(lstSelectedPipes[i]);
                                // When the first node is selected but its value is DBNull, the
                                // pipe is left unchanged and the second node is not tried.
                                if (lstSelectedNodes.Contains(sNode)) //existuje vyplněná u node-out
                                {
                                    if (sNode.DataRow[strAttributeName_node] != DBNull.Value)
                                    {
                                        lstSelectedPipes[i].DataRow[strAttributeName_pipe] = sNode.DataRow[strAttributeName_node];
                                    }
                                }
                                else //nebo u node-in
                                {
                                    // A null result is not in the selected list, so a pipe with no
                                    // node at this end is simply skipped.
                                    sNode = sellaTiaObvebexFindSelect.GetLineFeatureConnectedToPointFeature(lstSelectedPipes[i]);
                                    if (lstSelectedNodes.Contains(sNode))
                                    {
                                        if (sNode.DataRow[strAttributeName_node] != DBNull.Value)
                                        {
                                            lstSelectedPipes[i].DataRow[strAttributeName_pipe] = sNode.DataRow[strAttributeName_node];
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                unEdObvebexMain.unEdService.EndProgress();
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_attribute_filled"));
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexTools:FillPipePropertyByNode", ex, "");
            }
        }

        /// <summary>
        /// Connects each inflow to one node through its ToConnection. It first looks for the
        /// nearest pipe and takes that pipe's nearer end node. It falls back to the nearest node
        /// from the node list when no pipe is found or the pipe has neither end node.
        /// </summary>
        private void NodeInflowAssignmentToClosestNode()
        {
            try
            {
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_connecting_node_inflows"));
                unEdObvebexMain.unEdService.StartProgress();

                List<IFeature> lstNodeInflows = null;
                // Source sets: the inflows come from the selection when the box is ticked,
                // otherwise from all inflows whose ENABLED is True. The nodes are chosen the same
                // way below.
                if (cbNodeInflowAssignment_SelectedNodeInflows.Checked)
                {
                    lstNodeInflows = sellaTiaObvebexFindSelect.GetSelectedFeatures(new string[] { "uzlovy_vtok" });
                }
                else
                {
                    lstNodeInflows = unEdObvebexMain.unEdService.get_Table("uzlovy_vtok").SelectFeatures("ENABLED=True");
                }
                if (lstNodeInflows != null && lstNodeInflows.Count > 0)
                {
                    List<IFeature> lstNodes = null;

                    if (cbNodeInflowAssignment_SelectedNodes.Checked)
                    {
                        lstNodes = sellaTiaObvebexFindSelect.GetSelectedFeatures(new string[] { "v_uzel" });
                    }
                    else
                    {
                        lstNodes = unEdObvebexMain.unEdService.get_Table("v_uzel").SelectFeatures("ENABLED=True");
                    }
                    // When the node set is empty, no inflow is touched at all, and even its
                    // existing connection is kept.
                    if (lstNodes != null && lstNodes.Count > 0)
                    {
                        int i = 0;
                        int j = 0;
                        int M = lstNodeInflows.Count;
                        int N = lstNodes.Count;
                        int intPercentage = 0;
                        int closest_idx = 0;
                        double closest_dist = 0;
                        double dist = 0;
                        unEdPoint closest_point = new unEdPoint();
                        IFeature sPipe = null;
                        IFeature fromNode = null;
                        IFeature toNode = null;
                        for (i = 0; i < M; i++)
                        {
                            intPercentage = 100 * i / (M + 1);
                            unEdObvebexMain.unEdService.ProgressValue(intPercentage);

                            // The old connection is cleared first, so an inflow that finds no
                            // candidate ends up unconnected instead of keeping a stale link.
                            lstNodeInflows[i].ToConnection = null;

                            closest_idx = -1;
                            // An inflow near a pipe is tied to that pipe's nearer end node, even
                            // when only selected nodes are wanted; a missing end node is never
                            // chosen. The node list is used only when no pipe is found, or the pipe
                            // has no end node.
                            closest_dist = unEdObvebexMain.unEdService.GetClosestDistance("v_potrubi", lstNodeInflows[i].GraphicObject.get_Vertex(0), 15, ref closest_point, ref closest_idx, false);
                            // GetClosestDistance reports the pipe through closest_idx, used as an
                            // index into the pipe table's Features. The 15 is passed as given.
                            if (closest_idx > -1)
                            {
                                sPipe = unEdObvebexMain.unEdService.get_Table("v_potrubi").Features[closest_idx];
                                fromNode = sellaTiaObvebexFindSelect.GetLineFeatureConnectedFromPointFeature(sPipe);
                                toNode = sellaTiaObvebexFindSelect.GetLineFeatureConnectedToPointFeature(sPipe);
                                // A missing end node counts as double.MaxValue, so it can only win
                                // when the other end is missing as well.
                                dist = fromNode == null ? double.MaxValue : unEdObvebexMain.PointToPointDistance(lstNodeInflows[i].GraphicObject.Vertexes[0], fromNode.GraphicObject.Vertexes[0]);
                                closest_dist = toNode == null ? double.MaxValue : unEdObvebexMain.PointToPointDistance(lstNodeInflows[i].GraphicObject.Vertexes[0], toNode.GraphicObject.Vertexes[0]);
                                // A strict comparison: on a tie the from-side node wins. For
                                // example, a from node 3 m away and a to node 5 m away give the
                                // from node.
                                if (closest_dist < dist)
                                {
                                    lstNodeInflows[i].ToConnection = unEdObvebexMain.objFactory.GetNewFeatureConnection("v_uzel", toNode.sellaTiaID);
                                }
                                else if (fromNode != null)
                                {
                                    lstNodeInflows[i].ToConnection = unEdObvebexMain.objFactory.GetNewFeatureConnection("v_uzel", fromNode.sellaTiaID);
                                }
                            }
                            // fromNode and toNode keep values from earlier inflows, but they are
                            // read here only after being set for this inflow, when closest_idx >
                            // -1.
                            if (closest_idx == -1 || (fromNode == null && toNode == null)) //pokus o napojení do nejbližšího uzlu
                            {
                                closest_idx = -1;
                                for (j = 0; j < N; j++)
                                {
                                    closest_dist = unEdObvebexMain.PointToPointDistance(lstNodeInflows[i].GraphicObject.Vertexes[0], lstNodes[j].GraphicObject.Vertexes[0]);
                                    // The first node is taken without comparison, and after that
                                    // only strictly smaller distances replace it, so on a tie the
                                    // earlier node in the list wins.
                                    if ((closest_idx == -1 || closest_dist < dist))
                                    {
                                        closest_idx = j;
                                        dist = closest_dist;
                                    }
                                }
                                if (closest_idx > -1)
                                {
                                    lstNodeInflows[i].ToConnection = unEdObvebexMain.objFactory.GetNewFeatureConnection("v_uzel", lstNodes[closest_idx].sellaTiaID);
                                }
                            }
                        }
                    }
                }

                unEdObvebexMain.unEdService.EndProgress();
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_connection_finished"));
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexTools:NodeInflowAssignmentToClosestNode", ex, "");
            }
        }

        /// <summary>
        /// Merges a selected pipe into the pipe that continues past its selected downstream node.
        /// The node must have exactly one incoming line, which is this pipe, and exactly one
        /// outgoing line with matching attributes. The outgoing pipe survives with the combined
        /// geometry and the selected pipe's upstream connection, and the selected pipe is disabled.
        /// </summary>
        private void JoinSelectedPipeOverSelectedToConnection()
        {
            try
            {
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_combining_selected_pipes"));
                unEdObvebexMain.unEdService.StartProgress();

                List<IFeature> lstSelectedPipes = sellaTiaObvebexFindSelect.GetSelectedFeatures(new string[] { "v_potrubi" });
                if (lstSelectedPipes != null && lstSelectedPipes.Count > 0)
                {
                    List<IFeature> lstSelectedNodes = sellaTiaObvebexFindSelect.GetSelectedFeatures(new string[] { "v_uzel" });
                    if (lstSelectedNodes != null && lstSelectedNodes.Count > 0)
                    {
                        IFeature sharedNode = null;
                        IFeature joinedPipe = null;
                        List<IFeature> lstPipes = null;

                        int i = 0;
                        int M = lstSelectedPipes.Count;
                        int intPercentage = 0;
                        for (i = 0; i < M; i++)
                        {
                            intPercentage = 100 * i / (M + 1);
                            unEdObvebexMain.unEdService.ProgressValue(intPercentage);

                            //1. Potrubí "DOWNSTREAM" napojeno do vybraného uzlu
                            sharedNode = sellaTiaObvebexFindSelect.GetLineFeatureConnectedToPointFeature(lstSelectedPipes[i]);
                            // A null node, or one that is not selected, is skipped, so the merge
                            // only happens across nodes the user picked.
                            if (lstSelectedNodes.Contains(sharedNode))
                            {
                                //tento selektovaný node má právě dvě potrubí
                                lstPipes = sellaTiaObvebexFindSelect.GetPointFeatureConnectedLineFeatureLeadingIn(sharedNode, "", false);
                                // If any other line also enters this node, the merge is skipped to
                                // keep that connection intact.
                                if (lstPipes != null && lstPipes.Count == 1 && lstPipes[0] == lstSelectedPipes[i])
                                {
                                    lstPipes = sellaTiaObvebexFindSelect.GetPointFeatureConnectedLineFeatureLeadingOut(sharedNode, "", false);


                                    // AttributesOfPipesAreEqual compares only the attributes whose
                                    // check boxes are ticked.
                                    if (lstPipes != null && lstPipes.Count == 1 && this.AttributesOfPipesAreEqual(lstPipes[0], lstSelectedPipes[i]))
                                    {
                                        joinedPipe = lstPipes[0];

                                        // The selected pipe's vertexes are copied into a new list,
                                        // and its last vertex is removed before the continuing
                                        // pipe's vertexes are appended. For A = [a0,a1,a2] and B =
                                        // [b0,b1] the result is [a0,a1,b0,b1].
                                        List<unEdPoint> lstVertexes = this.GetHardCopyOfListOfVertexes(lstSelectedPipes[i].GraphicObject.Vertexes);
                                        lstVertexes.RemoveAt(lstVertexes.Count - 1); //jdi vyhodit zeměřický uzel
                                        lstVertexes.AddRange(joinedPipe.GraphicObject.Vertexes); //přidej vertexes těchto dvou potrubních dat

                                        // The continuing pipe's link to the shared node is dropped
                                        // before its geometry is replaced and it is relinked to
                                        // the selected pipe's start.
                                        lstPipes[0].FromConnection = null; //dropni napojení

                                        this.SetValueOfGraphicObjectVertexes(lstVertexes, ref joinedPipe); //aktualizuj vertexes V "joinedPipe"
                                        joinedPipe.FromConnection = lstSelectedPipes[i].FromConnection; //nově spoj "joinedPipe"

                                        // The selected pipe is disabled but stays in the table;
                                        // its own connections are not cleared here.
                                        lstSelectedPipes[i].Enabled = false; //vypni selektované potrubí ze simulačního modelu

                                        // Refreshes the shared node's list of connected features
                                        // after both pipes' links have changed.
                                        unEdObvebexMain.unEdService.UpdateListOfConnectedFeatures(sharedNode);
                                    }
                                }
                            }
                        }
                    }
                }

                unEdObvebexMain.unEdService.EndProgress();
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_combination_finished"));
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexTools:JoinSelectedPipeOverSelectedToConnection", ex, "");
            }
        }

        /// <summary>
        /// Mirror of the To variant across the selected pipe's upstream node. The node must have
        /// exactly one outgoing line, which is this pipe, and exactly one incoming line with
        /// matching attributes. The incoming pipe survives: its vertexes minus its last come first,
        /// followed by the selected pipe's vertexes, and it takes over the selected pipe's
        /// downstream connection.
        /// </summary>
        private void JoinSelectedPipeOverSelectedFromConnection()
        {
            try
            {
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_combining_selected_pipes"));
                unEdObvebexMain.unEdService.StartProgress();

                List<IFeature> lstSelectedPipes = sellaTiaObvebexFindSelect.GetSelectedFeatures(new string[] { "v_potrubi" });
                if (lstSelectedPipes != null && lstSelectedPipes.Count > 0)
                {
                    List<IFeature> lstSelectedNodes = sellaTiaObvebexFindSelect.GetSelectedFeatures(new string[] { "v_uzel" });
                    if (lstSelectedNodes != null && lstSelectedNodes.Count > 0)
                    {
                        IFeature sharedNode = null;
                        IFeature joinedPipe = null;
                        List<IFeature> lstPipes = null;

                        int i = 0;
                        int M = lstSelectedPipes.Count;
                        int intPercentage = 0;
                        for (i = 0; i < M; i++)
                        {
                            intPercentage = 100 * i / (M + 1);
                            unEdObvebexMain.unEdService.ProgressValue(intPercentage);

                            //1. Potrubí "UPSTREAM" napojeno ze selektovaného uzlu
                            sharedNode = sellaTiaObvebexFindSelect.GetLineFeatureConnectedFromPointFeature(lstSelectedPipes[i]);
                            if (lstSelectedNodes.Contains(sharedNode))
                            {
                                //tento selektovaný node má právě dvě potrubí
                                lstPipes = sellaTiaObvebexFindSelect.GetPointFeatureConnectedLineFeatureLeadingOut(sharedNode, "", false);
                                // If any other line also leaves this node, the merge is skipped.
                                if (lstPipes != null && lstPipes.Count == 1 && lstPipes[0] == lstSelectedPipes[i])
                                {
                                    lstPipes = sellaTiaObvebexFindSelect.GetPointFeatureConnectedLineFeatureLeadingIn(sharedNode, "", false);


                                    if (lstPipes != null && lstPipes.Count == 1 && this.AttributesOfPipesAreEqual(lstPipes[0], lstSelectedPipes[i]))
                                    {
                                        joinedPipe = lstPipes[0];

                                        // The order is reversed compared with the To variant: the
                                        // surviving upstream pipe gives the head of the list, so
                                        // for B = [b0,b1,b2] and A = [a0,a1] the result is
                                        // [b0,b1,a0,a1].
                                        List<unEdPoint> lstVertexes = this.GetHardCopyOfListOfVertexes(joinedPipe.GraphicObject.Vertexes);
                                        lstVertexes.RemoveAt(lstVertexes.Count - 1); //jdi vyhodit zeměřický uzel
                                        lstVertexes.AddRange(lstSelectedPipes[i].GraphicObject.Vertexes); //přidej vertexes těchto dvou potrubních dat

                                        lstPipes[0].ToConnection = null; //dropni napojení z uzlu joinedPipe

                                        this.SetValueOfGraphicObjectVertexes(lstVertexes, ref joinedPipe); //aktualizuj vertexes V "joinedPipe"
                                        // The surviving pipe now ends where the selected pipe
                                        // ended, and it keeps all its other attributes.
                                        joinedPipe.ToConnection = lstSelectedPipes[i].ToConnection; //nově spoj "joinedPipe"

                                        lstSelectedPipes[i].Enabled = false; //vypni selektované potrubí ze simulačního modelu

                                        unEdObvebexMain.unEdService.UpdateListOfConnectedFeatures(sharedNode);
                                    }
                                }
                            }
                        }
                    }
                }

                unEdObvebexMain.unEdService.EndProgress();
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_combination_finished"));
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexTools:JoinSelectedPipeOverSelectedFromConnection", ex, "");
            }
        }

        /// <summary>
        /// Builds a new list holding new points made with the unEdPoint copy constructor, so that
        /// changes to the merged list, such as RemoveAt, do not alter the source pipe's own list
        /// object.
        /// </summary>
        private List<unEdPoint> GetHardCopyOfListOfVertexes(List<unEdPoint> source_list)
        {
            List<unEdPoint> o = new List<unEdPoint>();
            int i = 0;
            int N = source_list.Count;
            for (i = 0; i < N; i++)
            {
                o.Add(new unEdPoint(source_list[i]));
            }
            return o;
        }

        /// <summary>
        /// Replaces the geometry's vertex list and writes the object back to the feature. The join
        /// callers leave refresh_extend false, so ExtendsRefresh is not called for merged pipes.
        /// </summary>
        private void SetValueOfGraphicObjectVertexes(List<unEdPoint> v, ref IFeature f, bool refresh_extend = false)
        {
            IGraphicObject i = f.GraphicObject;
            i.Vertexes = v;
            if (refresh_extend == true)
            {
                i.ExtendsRefresh();
            }
            f.GraphicObject = i;
        }

        /// <summary>
        /// Returns true when both check boxes are off. Each ticked check must pass, and the
        /// material check is skipped once the diameter check has failed.
        /// </summary>
        private bool AttributesOfPipesAreEqual(IFeature p1, IFeature p2)
        {
            bool o = true;

            if (cbJoinSelectedPipeOverSelectedConnection_prumer.Checked)
            {
                double v1 = 0;
                double v2 = 0;

                // DBNull counts as 0, so a pipe with no diameter equals a pipe whose diameter is
                // 0.
                if (p1.DataRow["prumer"].GetType() != typeof(DBNull))
                {
                    v1 = Convert.ToDouble(p1.DataRow["prumer"]);
                }
                if (p2.DataRow["prumer"].GetType() != typeof(DBNull))
                {
                    v2 = Convert.ToDouble(p2.DataRow["prumer"]);
                }

                if (v1 != v2)
                {
                    o = false;
                }
            }

            if (o && cbJoinSelectedPipeOverSelectedConnection_c_material.Checked)
            {
                string v1 = string.Empty;
                string v2 = string.Empty;

                // DBNull counts as an empty string, so a missing material equals an empty one.
                if (p1.DataRow["c_material"].GetType() != typeof(DBNull))
                {
                    v1 = (string)p1.DataRow["c_material"];
                }
                if (p2.DataRow["c_material"].GetType() != typeof(DBNull))
                {
                    v2 = (string)p2.DataRow["c_material"];
                }

                // string.Equals with no comparer is ordinal and case-sensitive, so "PE" and "pe"
                // count as different.
                if (!string.Equals(v1, v2))
                {
                    o = false;
                }
            }

            return o;
        }

        /// <summary>
        /// Calls SwapFeatureConnections once for each selected pipe; a pipe selected once is
        /// swapped once per click.
        /// </summary>
        private void ChangeSelectedPipesDirection()
        {
            try
            {
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_changing_flow_direction_selected_pipes"));
                unEdObvebexMain.unEdService.StartProgress();

                List<IFeature> lstSelectedPipes = sellaTiaObvebexFindSelect.GetSelectedFeatures(new string[] { "v_potrubi" });
                if (lstSelectedPipes != null && lstSelectedPipes.Count > 0)
                {
                    int i = 0;
                    int N = lstSelectedPipes.Count;
                    int intPercentage = 0;
                    for (i = 0; i < N; i++)
                    {
                        intPercentage = 100 * i / (N + 1);
                        unEdObvebexMain.unEdService.ProgressValue(intPercentage);

                        unEdObvebexMain.unEdService.SwapFeatureConnections(lstSelectedPipes[i]);
                    }
                }

                unEdObvebexMain.unEdService.EndProgress();
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_flow_direction_changed"));
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexTools:ChangeSelectedPipesDirection", ex, "");
            }
        }

        /// <summary>
        /// The flag is false when a pipe should be split only at existing nodes, and true when
        /// nodes may be created at the vertexes. The splitting itself is done by
        /// CutSelectedPipeByExistingNodesInVertexes for each selected pipe.
        /// </summary>
        private void SelectedPipesCutInVertexes(bool boolCreateNewInVertex)
        {
            try
            {
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_dividing_selected_pipes"));
                unEdObvebexMain.unEdService.StartProgress();

                List<IFeature> lstSelectedPipes = sellaTiaObvebexFindSelect.GetSelectedFeatures(new string[] { "v_potrubi" });
                if (lstSelectedPipes != null && lstSelectedPipes.Count > 0)
                {
                    IFeatureTable tblAllPipes = unEdObvebexMain.unEdService.get_Table("v_potrubi");

                    // Only enabled nodes are passed on. When there are none, no pipe is processed,
                    // even in the mode that creates nodes.
                    List<IFeature> lstAllExistinNodes = unEdObvebexMain.unEdService.get_Table("v_uzel").SelectFeatures("ENABLED=True");
                    if (lstAllExistinNodes != null && lstAllExistinNodes.Count > 0)
                    {
                        IFeature sPipe = null;
                        int i = 0;
                        int N = lstSelectedPipes.Count;
                        int intPercentage = 0;
                        for (i = 0; i < N; i++)
                        {
                            intPercentage = 100 * i / (N + 1);
                            unEdObvebexMain.unEdService.ProgressValue(intPercentage);

                            sPipe = lstSelectedPipes[i];
                            // The selection list is taken once before the loop, so pipes created
                            // by a split are not cut again in the same run.
                            unEdObvebexMain.CutSelectedPipeByExistingNodesInVertexes(ref sPipe, ref lstAllExistinNodes, ref tblAllPipes, boolCreateNewInVertex);
                        }
                    }
                }

                unEdObvebexMain.unEdService.EndProgress();
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_selected_pipes_divided"));
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexTools:SelectedPipesCutInVertexes", ex, "");
            }
        }

        /// <summary>
        /// Inserts a node of the chosen subtype into each selected pipe at the chosen distance from
        /// its start or end, through InsertNodeIntoSelectedPipeInDistance.
        /// </summary>
        private void SelectedPipesInsertNode()
        {
            try
            {
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_inserting_nodes_in_selected_pipes"));
                unEdObvebexMain.unEdService.StartProgress();

                List<IFeature> lstSelectedPipes = sellaTiaObvebexFindSelect.GetSelectedFeatures(new string[] { "v_potrubi" });
                if (lstSelectedPipes != null && lstSelectedPipes.Count > 0)
                {
                    // The subtype row's "hodnota" value is unboxed straight to int, which requires
                    // that column to hold Int32 values.
                    int type_value = (int)((DataRowView)cbSelectedPipesInsertNode_SubType.SelectedItem)["hodnota"];
                    double i_distance = (double)nudSelectedPipesInsertNode.Value;
                    bool boolFromStart = true;
                    // Index 0 of the location combo means from the start; any other index means
                    // from the end.
                    if (cbSelectedPipesInsertNode_location.SelectedIndex != 0)
                    {
                        boolFromStart = false;
                    }

                    IFeatureTable tblAllPipes = unEdObvebexMain.unEdService.get_Table("v_potrubi");

                    IFeature sPipe = null;
                    int i = 0;
                    int N = lstSelectedPipes.Count;
                    int intPercentage = 0;
                    for (i = 0; i < N; i++)
                    {
                        intPercentage = 100 * i / (N + 1);
                        unEdObvebexMain.unEdService.ProgressValue(intPercentage);

                        sPipe = lstSelectedPipes[i];
                        unEdObvebexMain.InsertNodeIntoSelectedPipeInDistance(ref sPipe, ref tblAllPipes, type_value, i_distance, boolFromStart);
                    }
                }

                unEdObvebexMain.unEdService.EndProgress();
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_nodes_inserted_into_selected_pipes"));

            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexTools:SelectedPipesInsertNode", ex, "");
            }
        }

        /// <summary>
        /// Sets a Z for each vertex of every selected pipe that has both an upstream and a
        /// downstream node. The first and last vertexes take the node elevations. Each later vertex
        /// takes a value from LinearInterpolation at its cumulative distance along the polyline.
        /// There is no try block, so a failure goes to cmdApply's catch.
        /// </summary>
        private void UpdatePipeVertexes()
        {
            unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_filling_selected_attribute"));
            unEdObvebexMain.unEdService.StartProgress();
            List<IFeature> lstSelectedPipes = sellaTiaObvebexFindSelect.GetSelectedFeatures(new string[] { "v_potrubi" });
            if (lstSelectedPipes != null && lstSelectedPipes.Count > 0)
            {
                IFeature fNode = null;
                IFeature tNode = null;
                IGraphicObject sGraphic = null;
                List<unEdPoint> vtxes = null;

                double f = 0;
                double t = 0;
                double heig = 0;
                double le = 0;
                double accle = 0;

                int i = 0;
                int j = 0;
                int M = lstSelectedPipes.Count;
                int N = 0;
                int intPercentage = 0;
                for (i = 0; i < M; i++)
                {
                    intPercentage = 100 * i / (M + 1);
                    unEdObvebexMain.unEdService.ProgressValue(intPercentage);
                    fNode = sellaTiaObvebexAttributes.GetPipeUpstreamNode(lstSelectedPipes[i]);
                    tNode = sellaTiaObvebexAttributes.GetPipeDownstreamNode(lstSelectedPipes[i]);
                    // A pipe missing either node is left unchanged.
                    if (fNode != null && tNode != null)
                    {
                        f = sellaTiaObvebexAttributes.GetNodeElevation(fNode);
                        t = sellaTiaObvebexAttributes.GetNodeElevation(tNode);

                        sGraphic = lstSelectedPipes[i].GraphicObject;
                        vtxes = sGraphic.Vertexes;
                        N = vtxes.Count;
                        // vtxes is the geometry's own list, so Z values are written into it
                        // directly before the list is reassigned below.
                        vtxes[0].Z = f;
                        vtxes[N - 1].Z = t;
                        accle = 0;
                        // The total length is the interpolation span; cumulative distance starts
                        // from vertex 0 at 0.
                        le = unEdObvebexMain.LengthOfPolyline(vtxes);
                        for (j = 1; j < N; j++)
                        {
                            accle = accle + unEdObvebexMain.PointToPointDistance(vtxes[j - 1], vtxes[j]);
                            // LinearInterpolation gets (0, f) and (le, t) with the current
                            // cumulative distance. If it interpolates linearly, f = 100, t = 98
                            // and le = 50 give 99 at 25 m. The last vertex is recomputed here at
                            // accle = le, after being set to t above.
                            heig = unEdObvebexMain.LinearInterpolation(0, f, le, t, accle);
                            vtxes[j].Z = heig;
                        }

                        // Unlike the join helpers, this path calls ExtendsRefresh after setting
                        // the vertexes, and then writes the geometry back to the feature.
                        sGraphic.Vertexes = vtxes;
                        sGraphic.ExtendsRefresh();
                        lstSelectedPipes[i].GraphicObject = sGraphic;
                    }
                }
            }
            unEdObvebexMain.unEdService.EndProgress();
            unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_attribute_filled"));
        }
    }
}
