/*
 * Builds a longitudinal section (long profile) of a water pipeline network from line features and
 * fills a sellaTiaLongProfile object with its nodes, links, attributes, crossings and area values.
 * ShowLongProfileOfSelection collects the ordered selection of line features, opens a profile form
 * of version 5 or 6 and hands the lines to it. LongSectDataTransferProcedure walks a list of
 * ordered links and, for each link, pushes its end node with the side pipes and pumps attached
 * there, then the link itself, its optional attributes, crossing points and area-table values.
 * Node and line transfer each run through one routine with an add-or-update flag, so the same walk
 * can build a new profile or refresh an existing one. Neighbouring pipes and pumps are found with
 * text filters on the v_potrubi and v_cerpadlo tables, with values escaped by QuoteFilterValue.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows;
using System.Windows.Forms;

namespace sellaTia.Brararex.Voda
{
    /// <summary>
    /// Operations with Longitudinal Section of Brararex VODA
    /// </summary>
    static class sellaTiaObvebexLongitudinalSection
    {
        /// <summary>
        /// Create longitudinal section from selected features
        /// </summary>
        internal static void ShowLongProfileOfSelection()
        {
            // Status text and the progress indicator are started inside the try, so the finally
            // block clears them whether the profile opens, the selection is empty or an exception
            // is thrown.
            try
            {
                unEdObvebexMain.unEdService.StatusValue(unEdObvebexMain.UpdateLanguageOfTextItem("status_creating_selection_long_prof"));
                unEdObvebexMain.unEdService.StartProgress();
                // The selection is read from the line tables listed for the "voda" system and
                // returned in path order; a null result means nothing usable is selected and leads
                // to the warning box below.
                List<sellaTia.TypeLib.IFeature> selected_lines = sellaTiaObvebexFindSelect.GetLineFeaturesSelectionInTheRightOrder(sellaTiaObvebexFindSelect.GetListOfLineSystemFeatureTableNames("voda").ToArray());
                if (selected_lines != null)
                {
                    // The form class depends on LongProfVersion: 5 creates unEdObvebexLongProf, 6
                    // creates unEdObvebexLongProfDLL. The variable is typed as Form, so
                    // OpenLongProf must be called through a cast to the concrete class, which is
                    // why the version test is repeated below.
                    Form sellatiaObvebexLP = null;
                    if (unEdObvebexMain.LongProfVersion == 5)
                    {
                        sellatiaObvebexLP = new unEdObvebexLongProf();
                    }
                    else if (unEdObvebexMain.LongProfVersion == 6)
                    {
                        sellatiaObvebexLP = new unEdObvebexLongProfDLL();
                    }
                    // The caption is looked up through the language table, like every other
                    // user-facing text in this method.
                    sellatiaObvebexLP.Text = unEdObvebexMain.UpdateLanguageOfTextItem("water_pipeline_selection");
                    if (unEdObvebexMain.LongProfVersion == 5)
                    {
                        ((unEdObvebexLongProf)sellatiaObvebexLP).OpenLongProf(selected_lines);
                    }
                    else if (unEdObvebexMain.LongProfVersion == 6)
                    {
                        ((unEdObvebexLongProfDLL)sellatiaObvebexLP).OpenLongProf(selected_lines);
                    }
                    // Show is non-modal with the main form as owner, so the method returns at once
                    // and the finally block clears the progress while the profile window stays
                    // open.
                    sellatiaObvebexLP.Show(unEdObvebexMain.unEdService.GetMainForm());
                }
                else
                {
                    MessageBox.Show(unEdObvebexMain.UpdateLanguageOfTextItem("prompt_no_selection_in_line_feature_table"), unEdObvebexMain.UpdateLanguageOfTextItem("prompt_error"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }
            catch (Exception ex)
            {
                // Exceptions are logged with the method name and not rethrown, so the caller sees
                // a normal return.
                unEdObvebexMain.GlobalWriteError("sellaTiaObvebexMain:ShowLongProfileOfSelection", ex);
            }
            finally
            {
                unEdObvebexMain.unEdService.EndProgress();
                unEdObvebexMain.unEdService.ClearStatus();
            }
        }

        #region LongSect

        /// <summary>
        /// Escapes a value used inside a quoted feature filter
        /// </summary>
        /// <param name="value">Value to be placed between apostrophes</param>
        /// <returns>Value with doubled apostrophes</returns>
        static string QuoteFilterValue(object value)
        {
            // Apostrophes are doubled so a value can sit inside a quoted filter literal; for
            // example a name a'b becomes a''b. A null text result from Convert.ToString is turned
            // into an empty string.
            string text = Convert.ToString(value);
            return text == null ? string.Empty : text.Replace("'", "''");
        }

        /// <summary>
        /// Data transfer from long section of BRARAREX VODA to long section of sellaTia
        /// </summary>
        /// <param name="sellaTiaLP">Long section of sellaTia</param>
        /// <param name="ListOfLinks">List of selected links</param>
        /// <param name="is_it_update">True - update, false - add</param>
        /// <param name="Stationing">Start stationing (default 0 in case of selection)</param>
        internal static void LongSectDataTransferProcedure(ref sellaTia.LongProfile.sellaTiaLongProfile sellaTiaLP, List<sellaTia.TypeLib.IFeature> ListOfLinks, bool is_it_update, float Stationing = 0f)
        {
            // bResult carries the outcome of the latest node add or update and decides whether
            // node attributes are transferred for that node.
            bool bResult = false;
            sellaTia.TypeLib.IFeature node_from_line = null;
            List<sellaTia.TypeLib.IFeature> lst_of_to = null;
            List<sellaTia.TypeLib.IFeature> lst_of_from = null;
            List<sellaTia.TypeLib.IFeature> lst_of_pumps = null;
            // Neighbours of a node are searched in two tables: pipes in v_potrubi and pumps in
            // v_cerpadlo; both lists are merged so pumps are treated as links too.
            sellaTia.TypeLib.IFeatureTable potrubi = unEdObvebexMain.unEdService.get_Table("v_potrubi");
            sellaTia.TypeLib.IFeatureTable cerpadlo = unEdObvebexMain.unEdService.get_Table("v_cerpadlo");
            List<int> list_of_cross_indexes = null;
            List<string> lst_tb_nm = null;
            List<string> lst_att_nm = null;
            // Fills two parallel lists: lst_tb_nm[i] names an area table and lst_att_nm[i] the
            // attribute read from it. When the list is null or empty no area data is added.
            sellaTiaLP.GetAreaStyleTablesDefinition(ref lst_tb_nm, ref lst_att_nm);
            // ListOfLinks must not be null; an empty list skips the loop, and nothing is
            // transferred.
            int cntOfULinks = ListOfLinks.Count;
            int itemsCount = 0;
            // Each iteration handles one selected link: its node from GetPipeUpstreamNode with
            // side branches, the link itself and its attributes, crossings and the section link
            // entry in add mode, the start stationing when Stationing is above zero, and finally
            // the area-table values of that link.
            for (int indOfLk = 0; indOfLk < cntOfULinks; indOfLk++) // pipeline curves
            {
                // Only the first link also contributes the node returned by GetPipeDownstreamNode;
                // later links get their second node in the block after this one, so this start
                // node is handled exactly once.
                if (indOfLk == 0) // nodes to the first line first
                {
                    // upstream
                    node_from_line = sellaTiaObvebexAttributes.GetPipeDownstreamNode(ListOfLinks[indOfLk]);
                    if (node_from_line != null)
                    {
                        // Pipes whose TO_FEATURE and TO_FEATURE_ID match this node's table name
                        // and ID end at the node; SelectFeatures may return null when there is no
                        // match, which the following checks allow for.
                        lst_of_to = potrubi.SelectFeatures($"TO_FEATURE='{QuoteFilterValue(node_from_line.Parent.Name)}' and TO_FEATURE_ID='{QuoteFilterValue(node_from_line.sellaTiaID)}'");
                        lst_of_pumps = cerpadlo.SelectFeatures($"TO_FEATURE='{QuoteFilterValue(node_from_line.Parent.Name)}' and TO_FEATURE_ID='{QuoteFilterValue(node_from_line.sellaTiaID)}'");
                        if (lst_of_to == null)
                        {
                            if (lst_of_pumps != null)
                                lst_of_to = new List<sellaTia.TypeLib.IFeature>();
                        }
                        // If the pipe query gave null but pumps were found, a new list is created
                        // so the pumps can be appended; if both are null the list stays null. The
                        // first selected link itself is then removed so it is not drawn again as a
                        // side branch.
                        if (lst_of_pumps != null)
                            lst_of_to.AddRange(lst_of_pumps);
                        // selected line must be removed - ukno = unid_to_node
                        if (lst_of_to != null && lst_of_to.Count > 0)
                            lst_of_to.Remove(ListOfLinks[indOfLk]);

                        // downstream
                        lst_of_from = potrubi.SelectFeatures($"FROM_FEATURE='{QuoteFilterValue(node_from_line.Parent.Name)}' and FROM_FEATURE_ID='{QuoteFilterValue(node_from_line.sellaTiaID)}'");
                        // Outgoing pipes and pumps of the start node are merged with the same null
                        // rules; nothing is removed from this list.
                        lst_of_pumps = cerpadlo.SelectFeatures($"FROM_FEATURE='{QuoteFilterValue(node_from_line.Parent.Name)}' and FROM_FEATURE_ID='{QuoteFilterValue(node_from_line.sellaTiaID)}'");
                        if (lst_of_from == null)
                        {
                            if (lst_of_pumps != null)
                                lst_of_from = new List<sellaTia.TypeLib.IFeature>();
                        }
                        if (lst_of_pumps != null)
                            lst_of_from.AddRange(lst_of_pumps);

                        // is_it_update switches between refreshing existing profile items and
                        // adding new ones; neighbour nodes and links in the lists are handled
                        // inside the called routine.
                        if (is_it_update)
                            bResult = UpdateNodeToLongProfile(ref sellaTiaLP, node_from_line, lst_of_to, lst_of_from);
                        else
                            bResult = AddNodeToLongProfile(ref sellaTiaLP, node_from_line, lst_of_to, lst_of_from);

                        // Node attributes are transferred only when the node itself was added or
                        // updated. The first outgoing link, if any, is passed as from_link and the
                        // first selected link as to_link.
                        if (bResult)
                        {
                            if (lst_of_from != null && lst_of_from.Count > 0)
                                UpdateNodeData(ref sellaTiaLP, node_from_line, lst_of_from[0], ListOfLinks[indOfLk], true);
                            else
                                UpdateNodeData(ref sellaTiaLP, node_from_line, null, ListOfLinks[indOfLk], true);
                        }
                    }
                }

                // downstream - to second node always
                node_from_line = sellaTiaObvebexAttributes.GetPipeUpstreamNode(ListOfLinks[indOfLk]);
                // A null node skips all node work for this link, but the link itself is still
                // added or updated below.
                if (node_from_line != null)
                {
                    // upstream
                    lst_of_to = potrubi.SelectFeatures($"TO_FEATURE='{QuoteFilterValue(node_from_line.Parent.Name)}' and TO_FEATURE_ID='{QuoteFilterValue(node_from_line.sellaTiaID)}'");
                    lst_of_pumps = cerpadlo.SelectFeatures($"TO_FEATURE='{QuoteFilterValue(node_from_line.Parent.Name)}' and TO_FEATURE_ID='{QuoteFilterValue(node_from_line.sellaTiaID)}'");
                    if (lst_of_to == null)
                    {
                        if (lst_of_pumps != null)
                            lst_of_to = new List<sellaTia.TypeLib.IFeature>();
                    }
                    // The same merge rules apply. When a next selected link exists it is removed
                    // from the incoming list, because it is part of the main path and is added by
                    // the next iteration rather than as a side branch.
                    if (lst_of_pumps != null)
                        lst_of_to.AddRange(lst_of_pumps);
                    // selected line must be removed - ukno = unid_to_node
                    if (lst_of_to != null && lst_of_to.Count > 0 && indOfLk < cntOfULinks - 1)
                        lst_of_to.Remove(ListOfLinks[indOfLk + 1]);

                    // downstream
                    lst_of_from = potrubi.SelectFeatures($"FROM_FEATURE='{QuoteFilterValue(node_from_line.Parent.Name)}' and FROM_FEATURE_ID='{QuoteFilterValue(node_from_line.sellaTiaID)}'");
                    lst_of_pumps = cerpadlo.SelectFeatures($"FROM_FEATURE='{QuoteFilterValue(node_from_line.Parent.Name)}' and FROM_FEATURE_ID='{QuoteFilterValue(node_from_line.sellaTiaID)}'");
                    if (lst_of_from == null)
                    {
                        if (lst_of_pumps != null)
                            lst_of_from = new List<sellaTia.TypeLib.IFeature>();
                    }
                    // The current selected link is removed from the outgoing list of this node for
                    // the same reason: it is already on the main path.
                    if (lst_of_pumps != null)
                        lst_of_from.AddRange(lst_of_pumps);
                    // selected line must be removed - ukno = unid_from_node
                    if (lst_of_from != null && lst_of_from.Count > 0)
                        lst_of_from.Remove(ListOfLinks[indOfLk]);

                    // Add or update of the node and its remaining neighbours, in the same way as
                    // for the start node.
                    if (is_it_update)
                        bResult = UpdateNodeToLongProfile(ref sellaTiaLP, node_from_line, lst_of_to, lst_of_from);
                    else
                        bResult = AddNodeToLongProfile(ref sellaTiaLP, node_from_line, lst_of_to, lst_of_from);

                    if (bResult)
                    {
                        // to_link is the next selected link when there is one; at the last link
                        // the first remaining incoming link is used, and null when none is left.
                        // For example with three links, iterations 0 and 1 pass links 1 and 2,
                        // iteration 2 uses lst_of_to[0] or null.
                        if (indOfLk < cntOfULinks - 1)
                            UpdateNodeData(ref sellaTiaLP, node_from_line, ListOfLinks[indOfLk], ListOfLinks[indOfLk + 1], true);
                        else if (lst_of_to != null && lst_of_to.Count > 0)
                            UpdateNodeData(ref sellaTiaLP, node_from_line, ListOfLinks[indOfLk], lst_of_to[0], true);
                        else
                            UpdateNodeData(ref sellaTiaLP, node_from_line, ListOfLinks[indOfLk], null, true);
                    }
                }

                // The link is added or updated after its end nodes, which it references by their
                // IDs.
                if (is_it_update)
                    UpdateLineToLongProfile(ref sellaTiaLP, ListOfLinks[indOfLk]);
                else
                    AddLineToLongProfile(ref sellaTiaLP, ListOfLinks[indOfLk]);

                // Optional link attributes are copied in both modes.
                UpdateLineData(ref sellaTiaLP, ListOfLinks[indOfLk]);

                // crossing needed + index to find all crossing points relation with appropriate line links
                if (!is_it_update)
                {
                    // Crossings are added only in add mode; in update mode the existing crossing
                    // entries are left as they are.
                    list_of_cross_indexes = null;
                    list_of_cross_indexes = unEdObvebexMain.GetIndexesOfCrossingPointsOnLine(ListOfLinks[indOfLk]);
                    if (list_of_cross_indexes != null && list_of_cross_indexes.Count > 0)
                    {
                        itemsCount = list_of_cross_indexes.Count;
                        for (int ind = 0; ind < itemsCount; ind++)
                        {
                            // The index of the crossing in ListOfCrossingPoints is passed as well
                            // and becomes part of the crossing ID.
                            AddCrossingToLongProfile(ref sellaTiaLP, unEdObvebexMain.ListOfCrossingPoints[list_of_cross_indexes[ind]], list_of_cross_indexes[ind]);
                        }
                    }

                    // The selected link's ID is recorded as part of the section, again only in add
                    // mode.
                    sellaTiaLP.AddSectionLink(ListOfLinks[indOfLk].sellaTiaID);
                }

                // stationing, switch to user draw
                if (Stationing > 0)
                    sellaTiaLP.SetStartStationing(Stationing);

                // add area tables
                if (lst_tb_nm != null && lst_tb_nm.Count > 0)
                    AddAreaTableDataOfLine(ref sellaTiaLP, ListOfLinks[indOfLk], lst_tb_nm, lst_att_nm);
            }
        }

        #region NODE_DATA

        /// <summary>
        /// Add Brararex node features to long section of sellaTia
        /// </summary>
        /// <param name="sellaTiaLP">Long section</param>
        /// <param name="node">Brararex point feature - node (junction)</param>
        /// <param name="lst_of_to_connected">Brararex link features - downstreams (input)</param>
        /// <param name="lst_of_from_connected">Brararex linbk features - upstreams (output)</param>
        /// <returns>True == operation successful</returns>
        static bool AddNodeToLongProfile(ref sellaTia.LongProfile.sellaTiaLongProfile sellaTiaLP, sellaTia.TypeLib.IFeature node, List<sellaTia.TypeLib.IFeature> lst_of_to_connected, List<sellaTia.TypeLib.IFeature> lst_of_from_connected)
        {
            // Add mode of Node_ToLongProfile; used both for nodes on the selected path and for
            // neighbour nodes.
            return Node_ToLongProfile(ref sellaTiaLP, node, lst_of_to_connected, lst_of_from_connected, true);
        }
        /// <summary>
        /// Add Brararex node features to long section of sellaTia
        /// </summary>
        /// <param name="sellaTiaLP">Long section</param>
        /// <param name="node">Brararex point feature - node (junction)</param>
        /// <param name="lst_of_to_connected">Brararex link features - downstreams (input)</param>
        /// <param name="lst_of_from_connected">Brararex linbk features - upstreams (output)</param>
        /// <returns>True == operation successful</returns>
        internal static bool UpdateNodeToLongProfile(ref sellaTia.LongProfile.sellaTiaLongProfile sellaTiaLP, sellaTia.TypeLib.IFeature node, List<sellaTia.TypeLib.IFeature> lst_of_to_connected, List<sellaTia.TypeLib.IFeature> lst_of_from_connected)
        {
            // Update mode of Node_ToLongProfile; other code can refresh a single node with its
            // neighbours through this method.
            return Node_ToLongProfile(ref sellaTiaLP, node, lst_of_to_connected, lst_of_from_connected, false);
        }

        /// <summary>
        /// Node to long section in drawing oriented direction ("<-" or "->")
        /// </summary>
        /// <param name="sellaTiaLP">Selected longitudinal section</param>
        /// <param name="node">Brararex node as sellaTia.TypeLib.IFeature</param>
        /// <param name="lst_of_to_connected">List of upstreams</param>
        /// <param name="lst_of_from_connected">List of downstreams</param>
        /// <param name="bAdd">True - add, false - update</param>
        /// <returns>True == successful</returns>
        static bool Node_ToLongProfile(ref sellaTia.LongProfile.sellaTiaLongProfile sellaTiaLP, sellaTia.TypeLib.IFeature node, List<sellaTia.TypeLib.IFeature> lst_of_to_connected, List<sellaTia.TypeLib.IFeature> lst_of_from_connected, bool bAdd = false)
        {
            // A null node returns false without touching the profile, so callers skip the node's
            // attribute transfer.
            bool bResult = false;
            if (node != null)
            {
                // Terrain, node elevation and diameter are read as numbers and narrowed to float
                // for the profile API.
                float terrain_elev = (float)sellaTiaObvebexAttributes.GetNodeTerrain(node);
                float lp_node_elev = (float)sellaTiaObvebexAttributes.GetNodeElevation(node);
                float diameter = (float)sellaTiaObvebexAttributes.GetNodeValveDiameter(node);
                // A diameter equal to Int32.MaxValue is replaced by 0.1 before it is passed on.
                if (diameter == Int32.MaxValue)
                    diameter = 0.1f;
                int fxt = 0;
                // Nodes from the v_nadrz table get fxt 2, every other node 0.
                if (node.Parent.Name.Equals("v_nadrz"))
                    fxt = 2;

                string node_note = sellaTiaObvebexAttributes.GetNodeNote(node);

                // Position is the first vertex of the node's geometry. The depth argument is
                // terrain minus node elevation; for example terrain 250.0 and elevation 247.5 give
                // 2.5.
                if (bAdd)
                    bResult = sellaTiaLP.NodeAdd(node.sellaTiaID, node.GraphicObject.Vertexes[0].X, node.GraphicObject.Vertexes[0].Y, terrain_elev, terrain_elev - lp_node_elev, diameter, fxt, node_note, node.Parent.Name);
                else
                    bResult = sellaTiaLP.NodeUpdate(node.sellaTiaID, node.GraphicObject.Vertexes[0].X, node.GraphicObject.Vertexes[0].Y, terrain_elev, terrain_elev - lp_node_elev, diameter, fxt, node_note, node.Parent.Name);

                // upstreams in drawing direction "<-"
                if (bResult)
                {
                    // Neighbour nodes are passed with null neighbour lists, so this recursion
                    // stops one level deep: the far node of each side link and the link itself are
                    // added, but nothing beyond.
                    sellaTia.TypeLib.IFeature neighb_node = null;

                    #region NODE_DATA_TRANSFER
                    // For links that end at this node, the far end is the node returned by
                    // GetPipeUpstreamNode; the link is added or updated only if that node
                    // succeeded.
                    if (lst_of_to_connected != null && lst_of_to_connected.Count > 0)
                    {
                        foreach (sellaTia.TypeLib.IFeature to_connected in lst_of_to_connected)
                        {
                            neighb_node = null;
                            neighb_node = sellaTiaObvebexAttributes.GetPipeUpstreamNode(to_connected);
                            if (bAdd)
                            {
                                if (AddNodeToLongProfile(ref sellaTiaLP, neighb_node, null, null))
                                {
                                    AddLineToLongProfile(ref sellaTiaLP, to_connected);
                                    UpdateLineData(ref sellaTiaLP, to_connected);
                                }
                            }
                            else
                            {
                                if (UpdateNodeToLongProfile(ref sellaTiaLP, neighb_node, null, null))
                                {
                                    UpdateLineToLongProfile(ref sellaTiaLP, to_connected);
                                    UpdateLineData(ref sellaTiaLP, to_connected);
                                }
                            }
                        }
                    }

                    // downstreams in drawing direction "->"
                    if (lst_of_from_connected != null && lst_of_from_connected.Count > 0)
                    {
                        // For links that start at this node, the far end comes from
                        // GetPipeDownstreamNode, with the same success rule.
                        foreach (sellaTia.TypeLib.IFeature from_connected in lst_of_from_connected)
                        {
                            neighb_node = null;
                            neighb_node = sellaTiaObvebexAttributes.GetPipeDownstreamNode(from_connected);
                            if (bAdd)
                            {
                                if (AddNodeToLongProfile(ref sellaTiaLP, neighb_node, null, null))
                                {
                                    AddLineToLongProfile(ref sellaTiaLP, from_connected);
                                    UpdateLineData(ref sellaTiaLP, from_connected);
                                }
                            }
                            else
                            {
                                if (UpdateNodeToLongProfile(ref sellaTiaLP, neighb_node, null, null))
                                {
                                    UpdateLineToLongProfile(ref sellaTiaLP, from_connected);
                                    UpdateLineData(ref sellaTiaLP, from_connected);
                                }
                            }
                        }
                    }
                    #endregion //NODE_DATA_TRANSFER
                }
            }

            // The result reflects only this node's own add or update, not the outcome for its
            // neighbours.
            return bResult;
        }

        /// <summary>
        /// Transfer of node attributes to long section
        /// </summary>
        /// <param name="sellaTiaLP"></param>
        /// <param name="node"></param>
        /// <param name="from_link"></param>
        /// <param name="to_link"></param>
        /// <param name="update_subtype"></param>
        /// <returns></returns>
        static bool UpdateNodeData(ref sellaTia.LongProfile.sellaTiaLongProfile sellaTiaLP, sellaTia.TypeLib.IFeature node, sellaTia.TypeLib.IFeature from_link, sellaTia.TypeLib.IFeature to_link, bool update_subtype = true)
        {
            // Returns the result of the last NodeDataUpdate call; with a null node or an empty
            // attribute list it stays false.
            bool status = false;
            if (node != null)
            {
                float UPvalue = 0f;
                float DOWNvalue = 0f;
                string OPTNodeInName = string.Empty;
                string OPTNodeOutName = string.Empty;
                List<string> lstSourceNodes = new List<string>();
                // The profile supplies the names of node attributes it shows; for each one it may
                // also name a matching attribute on incoming and outgoing links.
                sellaTiaLP.GetListOfOptionalAttributes_Nodes(ref lstSourceNodes);
                if (lstSourceNodes != null)
                {
                    int lstCount = lstSourceNodes.Count;
                    for (int ind = 0; ind < lstCount; ind++)
                    {
                        // NULL_VALUE marks a value not found yet. A real attribute equal to it
                        // would be treated as missing.
                        UPvalue = sellaTiaObvebexAttributes.NULL_VALUE;
                        OPTNodeInName = sellaTiaLP.GetNodeOptionalAttributName_In(lstSourceNodes[ind]);
                        // The incoming value is taken from to_link's attribute named by
                        // GetNodeOptionalAttributName_In, only when that name is not empty,
                        // to_link exists, the column exists and the value is not DBNull.
                        if (OPTNodeInName.Length > 0 && to_link != null && to_link.Parent.DataTable.Columns.Contains(OPTNodeInName) && to_link.DataRow[OPTNodeInName].GetType() != typeof(DBNull))
                            UPvalue = Convert.ToSingle(to_link.DataRow[OPTNodeInName]);

                        // If the link gave nothing, the node's own column with the source name is
                        // used as the incoming value.
                        if (UPvalue == sellaTiaObvebexAttributes.NULL_VALUE && node.Parent.DataTable.Columns.Contains(lstSourceNodes[ind]) && node.DataRow[lstSourceNodes[ind]].GetType() != typeof(DBNull))
                            UPvalue = Convert.ToSingle(node.DataRow[lstSourceNodes[ind]]);

                        DOWNvalue = sellaTiaObvebexAttributes.NULL_VALUE;
                        OPTNodeOutName = sellaTiaLP.GetNodeOptionalAttributName_Out(lstSourceNodes[ind]);
                        // The outgoing value is read the same way from from_link using the name
                        // from GetNodeOptionalAttributName_Out.
                        if (OPTNodeOutName.Length > 0 && from_link != null && from_link.Parent.DataTable.Columns.Contains(OPTNodeOutName) && from_link.DataRow[OPTNodeOutName].GetType() != typeof(DBNull))
                            DOWNvalue = Convert.ToSingle(from_link.DataRow[OPTNodeOutName]);

                        // Same fallback to the node's own column for the outgoing value.
                        if (DOWNvalue == sellaTiaObvebexAttributes.NULL_VALUE && node.Parent.DataTable.Columns.Contains(lstSourceNodes[ind]) && node.DataRow[lstSourceNodes[ind]].GetType() != typeof(DBNull))
                            DOWNvalue = Convert.ToSingle(node.DataRow[lstSourceNodes[ind]]);

                        // Missing sides are filled from the other side, and when both are missing
                        // the node elevation is used for both. For example incoming missing and
                        // outgoing 245.3 gives 245.3 for both; both missing with elevation 247.0
                        // gives 247.0 twice.
                        if (UPvalue == sellaTiaObvebexAttributes.NULL_VALUE && DOWNvalue == sellaTiaObvebexAttributes.NULL_VALUE)
                        {
                            UPvalue = Convert.ToSingle(sellaTiaObvebexAttributes.GetNodeElevation(node));
                            DOWNvalue = UPvalue;
                        }
                        else if (UPvalue == sellaTiaObvebexAttributes.NULL_VALUE && DOWNvalue != sellaTiaObvebexAttributes.NULL_VALUE)
                            UPvalue = DOWNvalue;
                        else if (UPvalue != sellaTiaObvebexAttributes.NULL_VALUE && DOWNvalue == sellaTiaObvebexAttributes.NULL_VALUE)
                            DOWNvalue = UPvalue;

                        // status is overwritten on each attribute, so only the last attribute's
                        // result is returned.
                        status = sellaTiaLP.NodeDataUpdate(node.sellaTiaID, lstSourceNodes[ind], UPvalue, DOWNvalue);


                        // subtype of nodes
                        if (update_subtype)
                        {
                            // Nodes of the v_nadrz table and subtypes below 100 map to value 0.
                            // Higher subtypes are shifted by 100, so subtype 105 becomes enum
                            // value 5.
                            if (node.Parent.Name.Equals("v_nadrz"))
                                sellaTiaLP.NodeSubTypeUpdate(node.sellaTiaID, sellaTia.LongProfile.eNodeSubType.SewerManhole);
                            else if (node.SubType < 100)
                                sellaTiaLP.NodeSubTypeUpdate(node.sellaTiaID, sellaTia.LongProfile.eNodeSubType.SewerManhole);
                            else
                                sellaTiaLP.NodeSubTypeUpdate(node.sellaTiaID, (sellaTia.LongProfile.eNodeSubType)(node.SubType - 100));
                        }
                    }
                }
            }

            return status;
        }

        #endregion //NODE_DATA

        #region LINE_DATA

        /// <summary>
        /// Adding line features to long section
        /// </summary>
        /// <param name="sellaTiaLP">Long section</param>
        /// <param name="link">Brararex line feature</param>
        /// <returns>True == successful</returns>
        static bool AddLineToLongProfile(ref sellaTia.LongProfile.sellaTiaLongProfile sellaTiaLP, sellaTia.TypeLib.IFeature link)
        {
            // Add mode of Line_ToLongProfile.
            return Line_ToLongProfile(ref sellaTiaLP, link, true);
        }

        /// <summary>
        /// Updating line features to long section
        /// </summary>
        /// <param name="sellaTiaLP">Long section</param>
        /// <param name="link">Brararex line feature</param>
        /// <returns>True == successful</returns>
        static bool UpdateLineToLongProfile(ref sellaTia.LongProfile.sellaTiaLongProfile sellaTiaLP, sellaTia.TypeLib.IFeature link)
        {
            // Update mode of Line_ToLongProfile.
            return Line_ToLongProfile(ref sellaTiaLP, link, false);
        }

        /// <summary>
        /// Line to long section
        /// </summary>
        /// <param name="sellaTiaLP">Selected long section</param>
        /// <param name="link">Brararex line feature</param>
        /// <param name="bAdd">True - add, false - update</param>
        /// <returns>True == successful</returns>
        static bool Line_ToLongProfile(ref sellaTia.LongProfile.sellaTiaLongProfile sellaTiaLP, sellaTia.TypeLib.IFeature link, bool bAdd = false)
        {
            // Returns false for a null link or when either end node cannot be found; in those
            // cases nothing is written to the profile.
            bool bResult = false;
            if (link != null)
            {
                // node_up, node_down 
                sellaTia.TypeLib.IFeature node_up = sellaTiaObvebexAttributes.GetPipeUpstreamNode(link);
                // Both end nodes must exist, because the link is stored by the IDs of its up and
                // down nodes.
                sellaTia.TypeLib.IFeature node_down = sellaTiaObvebexAttributes.GetPipeDownstreamNode(link);
                if (node_up != null && node_down != null)
                {
                    // Terrain and elevation are read at both ends; the depth at each end is
                    // terrain minus elevation, for example 251.2 minus 248.7 gives 2.5.
                    float up_terrain = (float)(sellaTiaObvebexAttributes.GetNodeTerrain(node_up));
                    float down_terrain = (float)(sellaTiaObvebexAttributes.GetNodeTerrain(node_down));
                    float up_elevation = (float)(sellaTiaObvebexAttributes.GetNodeElevation(node_up));
                    float down_elevation = (float)(sellaTiaObvebexAttributes.GetNodeElevation(node_down));

                    // Both end diameters default to 0.01; only v_potrubi links read the pipe
                    // diameter, so pumps keep 0.01. A diameter equal to Int32.MaxValue also falls
                    // back to 0.01. fxt and fxt_2 stay 0 here.
                    float up_diameter = 0.01f;
                    float down_diameter = 0.01f;
                    int fxt = 0;
                    int fxt_2 = 0;
                    if (link.Parent.Name.Equals("v_potrubi"))
                    {
                        up_diameter = (float)sellaTiaObvebexAttributes.GetPipeDiameter(link);
                        if (up_diameter == Int32.MaxValue)
                            up_diameter = 0.01f;
                        down_diameter = (float)sellaTiaObvebexAttributes.GetPipeDiameter(link);
                        if (down_diameter == Int32.MaxValue)
                            down_diameter = 0.01f;
                    }

                    // Add or update of the link record with both end depths and diameters.
                    if (bAdd)
                        bResult = sellaTiaLP.LinkAdd(link.sellaTiaID, node_up.sellaTiaID, node_down.sellaTiaID, up_terrain - up_elevation, down_terrain - down_elevation, up_diameter, down_diameter, fxt, link.Parent.Name, fxt_2);
                    else
                        bResult = sellaTiaLP.LinkUpdate(link.sellaTiaID, node_up.sellaTiaID, node_down.sellaTiaID, up_terrain - up_elevation, down_terrain - down_elevation, up_diameter, down_diameter, fxt, link.Parent.Name, fxt_2);

                    // With more than two vertexes the link is not straight, so its full route is
                    // sent as well; in that case bResult holds the route update result instead of
                    // the link add or update result.
                    if (link.GraphicObject.Vertexes.Count > 2)
                    {
                        List<sellaTia.LongProfile.cPoint3D> list_of_points = new List<sellaTia.LongProfile.cPoint3D>();
                        int cn = link.GraphicObject.Vertexes.Count;
                        for (int ind = 0; ind < cn; ind++)
                        {
                            // Each vertex becomes a 3D point, with Z narrowed to float.
                            sellaTia.LongProfile.cPoint3D point3d = new sellaTia.LongProfile.cPoint3D(link.GraphicObject.Vertexes[ind].X, link.GraphicObject.Vertexes[ind].Y,(float) link.GraphicObject.Vertexes[ind].Z);
                            list_of_points.Add(point3d);
                        }

                        bResult = sellaTiaLP.LinkRouteUpdate(link.sellaTiaID, list_of_points);
                    }
                }
            }

            // False when the link or an end node is missing or the profile call failed.
            return bResult;
        }

        /// <summary>
        /// Transfer of line attributes to long section
        /// </summary>
        /// <param name="sellaTiaLP"></param>
        /// <param name="link"></param>
        /// <returns></returns>
        static bool UpdateLineData(ref sellaTia.LongProfile.sellaTiaLongProfile sellaTiaLP, sellaTia.TypeLib.IFeature link)
        {
            // Returns the result of the last LinkDataUpdate call; false when the link is null, not
            // from v_potrubi or v_cerpadlo, or has no matching attributes.
            bool status = false;
            if (link != null)
            {
                // Only pipe and pump links carry optional attributes into the profile.
                if (link.Parent.Name.Equals("v_potrubi") || link.Parent.Name.Equals("v_cerpadlo"))
                {
                    object attribute_value = null;
                    List<string> lstSourceLinks = new List<string>();
                    // The profile gives the list of link attribute names it shows; each is copied
                    // when the link's table has that column and the value is not DBNull.
                    sellaTiaLP.GetListOfOptionalAttributes_Links(ref lstSourceLinks);
                    if (lstSourceLinks != null)
                    {
                        int lstCount = lstSourceLinks.Count;
                        for (int ind = 0; ind < lstCount; ind++)
                        {
                            if (link.Parent.DataTable.Columns.Contains(lstSourceLinks[ind]) && link.DataRow[lstSourceLinks[ind]].GetType() != typeof(DBNull))
                            {
                                attribute_value = link.DataRow[lstSourceLinks[ind]];
                                status = sellaTiaLP.LinkDataUpdate(link.sellaTiaID, lstSourceLinks[ind], attribute_value);
                            }
                        }
                    }
                }
            }

            return status;
        }

        #endregion //LINE_DATA

        #region AREAS

        /// <summary>
        /// Pairs an intersection point with its distance along the line, so points can be sorted
        /// into line order.
        /// </summary>
        struct strDistanceOfPoint
        {
            public double distance;
            public sellaTia.TypeLib.unEdPoint pt;
        }

        /// <summary>
        /// Find all intersections of line features with all area feature tables which are defined in long section table by User 
        /// In case of n-intersections of area with one line, the explicite value of attribute in centroid is taken
        /// </summary>
        /// <param name="sellaTiaLP"></param>
        /// <param name="link"></param>
        /// <param name="list_of_area_style_table_names"></param>
        /// <param name="list_of_area_style_attribute_names"></param>
        static void AddAreaTableDataOfLine(ref sellaTia.LongProfile.sellaTiaLongProfile sellaTiaLP, sellaTia.TypeLib.IFeature link, List<string> list_of_area_style_table_names, List<string> list_of_area_style_attribute_names)
        {
            // For every configured area table, the line is cut where it crosses that table's
            // areas, and one entry per cut point plus one for the last vertex is added. Each entry
            // carries the attribute value of the area covering the stretch that ends at that
            // point.
            sellaTia.TypeLib.IFeatureTable sellaTia_geom_table = null;
            List<sellaTia.TypeLib.IFeature> list_of_areas = null;
            List<sellaTia.TypeLib.unEdPoint> list_of_intersection_points = null;
            List<strDistanceOfPoint> list_of_dist_and_arear_att =null;
            double prev_dist = 0;
            double dist = 0;
            sellaTia.TypeLib.unEdPoint dist_pt = new sellaTia.TypeLib.unEdPoint();
            sellaTia.LongProfile.cPoint3D pt3d = new sellaTia.LongProfile.cPoint3D();
            int seg_ind = 0;
            string str_att = string.Empty;

            // The table name list and attribute name list are read with the same index, so they
            // must be of equal length and in matching order.
            int tbCount = list_of_area_style_table_names.Count;
            int cnt = 0;
            for (int ind_tb = 0; ind_tb < tbCount; ind_tb++)
            {
                // A table is processed only if it is loaded, holds region features and has the
                // configured attribute column; other entries are skipped without notice.
                if (unEdObvebexMain.unEdService.Tables.ContainsKey(list_of_area_style_table_names[ind_tb]))
                {
                    sellaTia_geom_table = unEdObvebexMain.unEdService.get_Table(list_of_area_style_table_names[ind_tb]);
                    if (sellaTia_geom_table.FeatureType == sellaTia.TypeLib.enumFeatureType.Region)
                    {
                        if (sellaTia_geom_table.DataTable != null && sellaTia_geom_table.DataTable.Columns.Contains(list_of_area_style_attribute_names[ind_tb]))
                        {
                            //find areas wich cross the line
                            list_of_areas = new List<sellaTia.TypeLib.IFeature>();
                            // Only features whose ENABLED field is true take part in the
                            // intersection and in the value lookup.
                            list_of_areas = sellaTia_geom_table.SelectFeatures("ENABLED=true");  // first param is SQL string for features
                            list_of_intersection_points = new List<sellaTia.TypeLib.unEdPoint>();
                            // Intersection points of the line with all those areas, with
                            // near-duplicates merged; null or empty when the line crosses none.
                            list_of_intersection_points = GetPipeIntersectionPointsWithAreaTable(ref list_of_areas, link);
                            if (list_of_intersection_points!= null && list_of_intersection_points.Count > 0)
                            {
                                list_of_dist_and_arear_att = new List<strDistanceOfPoint>();
                                prev_dist = 0;
                                cnt = list_of_intersection_points.Count;
                                for (int ind_point = 0; ind_point < cnt; ind_point++)
                                {
                                    // dist receives the distance of the intersection point along
                                    // the line's vertexes, used only for ordering and for the
                                    // midpoint sampling below.
                                    unEdObvebexMain.PointToPolylineDistance(link.GraphicObject.Vertexes, list_of_intersection_points[ind_point], ref dist_pt, ref dist);
                                    strDistanceOfPoint dpt; dpt = new strDistanceOfPoint();
                                    dpt.distance = dist; dpt.pt = list_of_intersection_points[ind_point];
                                    list_of_dist_and_arear_att.Add(dpt);
                                }

                                // keys are not important - duplicated keys for casing didn't allowed - need to be this order for output in table
                                var sort_list_of_dist_and_arear_att = list_of_dist_and_arear_att.OrderBy(dpt => dpt.distance).ToList();

                                // i have to find atts attributable to segments - centroid input
                                prev_dist = 0;
                                // Points are walked in line order; prev_dist starts at 0, the
                                // start of the line.
                                for (int ind_point = 0; ind_point < cnt; ind_point++)
                                {
                                    dist = sort_list_of_dist_and_arear_att[ind_point].distance;
                                    // The area value for a stretch is sampled at the middle of it.
                                    // For intersections at 12 and 30 along the line the samples
                                    // are taken at (12+0)/2 = 6 and (30+12)/2 = 21.
                                    dist_pt = unEdObvebexMain.PointOnPolylineFromDistance(link.GraphicObject.Vertexes, (dist + prev_dist) / 2, ref seg_ind);
                                    // Returns the value of the first area containing the sample
                                    // point, or an empty string when no area covers it.
                                    str_att = GetPointValueInAreaTable(ref list_of_areas, dist_pt, list_of_area_style_attribute_names[ind_tb]);
                                    // The entry is placed at the intersection point itself, with
                                    // the value of the stretch that ends there.
                                    pt3d.x = sort_list_of_dist_and_arear_att[ind_point].pt.X; pt3d.y = sort_list_of_dist_and_arear_att[ind_point].pt.Y; pt3d.z = (float)sort_list_of_dist_and_arear_att[ind_point].pt.Z;
                                    sellaTiaLP.LinkAreaTableDataAdd(link.sellaTiaID, list_of_area_style_table_names[ind_tb], pt3d, str_att);
                                    // The current distance becomes the start of the next stretch.
                                    prev_dist = dist;
                                }
                            }

                            // read in the last vertex - close long prof
                            seg_ind = link.GraphicObject.Vertexes.Count - 1;
                            // The stretch after the last intersection is closed at the last
                            // vertex, sampled at that vertex itself; with no intersections at all
                            // this single entry covers the whole line.
                            str_att = GetPointValueInAreaTable(ref list_of_areas, link.GraphicObject.Vertexes[seg_ind], list_of_area_style_attribute_names[ind_tb]);
                            pt3d.x = link.GraphicObject.Vertexes[seg_ind].X; pt3d.y = link.GraphicObject.Vertexes[seg_ind].Y; pt3d.z = (float)link.GraphicObject.Vertexes[seg_ind].Z;
                            sellaTiaLP.LinkAreaTableDataAdd(link.sellaTiaID, list_of_area_style_table_names[ind_tb], pt3d, str_att);
                        }
                    }
                }
            }

        }

        /// <summary>
        /// Get all points of intersection of line feature with list of areas in PLUNEDGE (centroid as middle point)
        /// </summary>
        /// <param name="list_of_areas"></param>
        /// <param name="usek"></param>
        /// <returns></returns>
        static List<sellaTia.TypeLib.unEdPoint> GetPipeIntersectionPointsWithAreaTable(ref List<sellaTia.TypeLib.IFeature> list_of_areas, sellaTia.TypeLib.IFeature usek)
        {
            // Returns null when no area crosses the line, otherwise every crossing point with
            // points closer than 0.01 to an earlier one left out.
            List<sellaTia.TypeLib.unEdPoint> list_of_intersection_points = null;   // seznam všech vertexů, kde dochází k průniku
            List<sellaTia.TypeLib.unEdPoint> trasa = usek.GraphicObject.Vertexes;   // trasa geometrie usek (IPolyline)
            List<sellaTia.TypeLib.unEdPoint> po = null;         //pomocný seznam vertexů protínající pliny - nastavuje se také obsah v cyklu
            List<sellaTia.TypeLib.unEdPoint> tip = null;        // temporal intersection points
            List<double> list_of_distances_on_uzel = null;          //vzdálenost bodů průniku podél usek A
            // The line route stays the same for all areas; each area outline is tested against it
            // in turn.
            int APolyCount = list_of_areas.Count;
            int cnt = 0;
            int cmp_cnt = 0;
            for (int jj = 0; jj < APolyCount; jj++)        // project polilines loop
            {
                // Areas with null entries or three or fewer vertexes are skipped.
                if (list_of_areas[jj] != null && list_of_areas[jj].GraphicObject.Vertexes.Count > 2)
                {
                    po = list_of_areas[jj].GraphicObject.Vertexes;
                    // When the first and last vertex of the outline are more than 0.1 apart, a
                    // copy of the first vertex is appended so the ring is closed before the
                    // intersection test.
                    if (unEdObvebexMain.PointToPointDistance(po[0], po[po.Count - 1]) > 0.1f)
                        po.Add(new sellaTia.TypeLib.unEdPoint(po[0]));
                    // calculations
                    unEdObvebexMain.IntersectionOfTwoPolylines(trasa, po, ref tip, ref list_of_distances_on_uzel, true, true); //podel celé délky
                    // tip holds the crossings with the current area; list_of_intersection_points
                    // is created only at the first area that yields any.
                    if (tip != null && tip.Count > 0)  // tip = temporal intersection points
                    {
                        if (list_of_intersection_points == null)
                            list_of_intersection_points = new List<sellaTia.TypeLib.unEdPoint>();

                        // The first non-empty batch is added as a whole; points from later areas
                        // are compared against all points collected so far.
                        if (list_of_intersection_points.Count > 0)  // check redundancies
                        {
                            bool add_to_list_of_intersection = false;
                            cnt = tip.Count;
                            for (int ind = 0; ind < cnt; ind++)
                            {
                                add_to_list_of_intersection = true;
                                cmp_cnt = list_of_intersection_points.Count;
                                for (int cmp_ind = 0; cmp_ind < cmp_cnt; cmp_ind++)
                                {
                                    // A point closer than 0.01 to a collected point is treated as
                                    // the same crossing, which happens where two neighbouring
                                    // areas share a border.
                                    if (unEdObvebexMain.PointToPointDistance(tip[ind], list_of_intersection_points[cmp_ind]) < 0.01f)
                                    {
                                        add_to_list_of_intersection = false;
                                        break;
                                    }
                                }

                                if (add_to_list_of_intersection)
                                    list_of_intersection_points.Add(tip[ind]);

                            }
                        }
                        else
                        {
                            // First batch of crossings, added without a duplicate check.
                            list_of_intersection_points.AddRange(tip);  // next polylines
                        }
                    }
                }
            }

            // The points are not sorted here; the caller orders them by distance along the line.
            return list_of_intersection_points;
        }

        /// <summary>
        /// Get point value of specific area features - first attribute!
        /// </summary>
        /// <param name="list_of_areas">IPolygon - area features</param>
        /// <param name="pt">Intersection point on the pipe</param>
        /// <param name="str_attribute">In this case from D360WaterTank</param> 
        /// <returns></returns>
        static string GetPointValueInAreaTable(ref List<sellaTia.TypeLib.IFeature> list_of_areas, sellaTia.TypeLib.unEdPoint pt, string str_attribute)
        {
            // An empty area list returns an empty string.
            int APolyCount = list_of_areas.Count;
            if (APolyCount > 0)
            {
                // Areas are checked in list order and the first match wins, so with overlapping
                // areas the earlier one in the list decides the value.
                for (int jj = 0; jj < APolyCount; jj++)        // project polilines loop
                {
                    if (list_of_areas[jj] != null && list_of_areas[jj].GraphicObject.Vertexes.Count > 2)
                    {
                        // An area counts only if it contains the point and its attribute is not
                        // DBNull; otherwise the search goes on with the next area.
                        if (unEdObvebexMain.PointInPolygon(list_of_areas[jj].GraphicObject.Vertexes, pt, false) && list_of_areas[jj].DataRow[str_attribute].GetType() != typeof(DBNull))
                            return list_of_areas[jj].DataRow[str_attribute].ToString();
                    }
                }
            }

            // Empty string when no area covers the point with a value.
            return string.Empty;
        }

        #endregion //AREAS

        #region CROSSING

        /// <summary>
        /// The crossing ID joins cs.uned_id and the crossing's index with an underscore, for
        /// example 57 and 3 give "57_3", so the same feature crossing a line more than once still
        /// gets distinct IDs.
        /// </summary>
        static void AddCrossingToLongProfile(ref sellaTia.LongProfile.sellaTiaLongProfile sellaTiaLP, unEdObvebexMain.structCrossingPoint cs, int unique_id)
        {
            // Only codes 0 and 2 are chosen in this method.
            int crossType = 2; // 0 - circe, 1 -rectangle, 2 - standard
            // A crossing with cs.vyska above zero and equal to cs.sirka gets type 0; for example
            // 0.5 by 0.5 gives 0, while 0.5 by 0.8 or 0 by 0 keeps 2.
            if (cs.vyska > 0.0 && cs.vyska == cs.sirka)
                crossType = 0;

            // Position is the crossing point with Z narrowed to float; both sizes and the
            // description are passed unchanged.
            sellaTiaLP.CrossingAdd($"{cs.uned_id}_{unique_id}", cs.point.X, cs.point.Y, (float)(cs.point.Z), cs.vyska, cs.sirka, crossType, cs.description);
        }
        #endregion //CROSSING

        #region IN_PROGRESS
        /// <summary>
        /// Allowed only for internal use - function GetTerrainBreaks is not implemented for all users, but this method is 
        /// available to test this function on the server of sellaTia
        /// </summary>
        /// <param name="sellaTiaLP"></param>
        /// <param name="ListOfUsek"></param>
        /// <returns></returns>
        internal static bool FindAndInsertTerrainBreakes(ref sellaTia.LongProfile.sellaTiaLongProfile sellaTiaLP, List<sellaTia.TypeLib.IFeature> ListOfUsek)
        {
            // Returns true once the DMT plug-in is present and reports is_dmt, even if no terrain
            // breaks are found; false for a null or empty list or without the plug-in.
            bool status = false;
            if (ListOfUsek != null && ListOfUsek.Count > 0)
            {
                // The plug-in is looked up by file name and used only through RunFunction calls
                // named by text.
                sellaTia.TypeLib.IPlugin sellatiaDMT = unEdObvebexMain.unEdService.GetPlugIn("sellaTia.DMT.dll");
                if (sellatiaDMT != null && sellatiaDMT.RunFunction("is_dmt"))
                {
                    // brakes_coords is reused for every segment and filled by the plug-in call.
                    List<sellaTia.TypeLib.unEdPoint> brakes_coords = new List<sellaTia.TypeLib.unEdPoint>();
                    int cntOfUsek = ListOfUsek.Count;
                    int vertexesCount = 0;
                    int terr_br_ind = 0;
                    for (int indUs = 0; indUs < cntOfUsek; indUs++)
                    {
                        // Count minus one gives the number of segments; a line with a single
                        // vertex yields none.
                        vertexesCount = ListOfUsek[indUs].GraphicObject.Vertexes.Count - 1;
                        for (int indV = 0; indV < vertexesCount; indV++)
                        {
                            // The list is cleared before each segment so breaks from the previous
                            // segment are not added twice.
                            brakes_coords.Clear();
                            // The plug-in receives both segment end vertexes and the list, and
                            // fills the list with break points between them.
                            sellatiaDMT.RunFunction("get_terrain_breaks", new object[] { ListOfUsek[indUs].GraphicObject.Vertexes[indV], ListOfUsek[indUs].GraphicObject.Vertexes[indV + 1], brakes_coords });
                            if (brakes_coords.Count > 0)
                            {
                                // terr_br_ind keeps the next free number across all segments and
                                // lines, so IDs do not repeat: two breaks on the first segment
                                // give T0 and T1, three on the next give T2 to T4.
                                AddTerrainNodesToLongProfile(ref sellaTiaLP, brakes_coords, terr_br_ind);
                                terr_br_ind = terr_br_ind + brakes_coords.Count;
                            }
                        }
                    }

                    // Reached only when the plug-in is available; the per-segment results do not
                    // change it.
                    status = true;
                }
            }

            return status;
        }

        /// <summary>
        /// Allowed only for internal use - function GetTerrainBreaks is not implemented for all users, but this method is 
        /// used as a developing tool for calculation of reservoir heights in testing box
        /// </summary>
        /// <param name="sellaTiaLP"></param>
        /// <param name="list_of_points"></param>
        /// <param name="index"></param>
        internal static void AddTerrainNodesToLongProfile(ref sellaTia.LongProfile.sellaTiaLongProfile sellaTiaLP, List<sellaTia.TypeLib.unEdPoint> list_of_points, int index)
        {
            // index is passed by value, so the increments below do not reach the caller, which
            // advances its own counter by the list count.
            int itemsCount = list_of_points.Count;
            for (int ind = 0; ind < itemsCount; ind++)
            {
                // Each break becomes a node with ID "T" plus the running index, its Z used as
                // terrain elevation, NaN for depth and diameter, and type -1.
                sellaTiaLP.NodeAdd($"T{index.ToString()}", list_of_points[ind].X, list_of_points[ind].Y, (float)list_of_points[ind].Z, float.NaN, float.NaN, -1);
                // The next break point gets the next number.
                index++;
            }
        }
        #endregion //IN_PROGRESS

        #endregion // LongSect
    }
}
