/*
 * Writes the DXF text for nodes on a longitudinal profile: each node's axis line, its outline, its
 * elevation label, its direct text labels and the links that meet it, all appended to a shared
 * StringBuilder. DXF_DrawNode is the entry for one node. It calls the axis, shape and
 * elevation-label helpers, then DXF_DrawNode_ConnectedLink once per connected link.
 * DXF_DrawNodeLabelDirectly walks the whole section and calls DXF_DrawNodeDirectLabel for every
 * node it reaches. Several steps change shared state for a while and then put it back: a node's
 * Type, the pen's dash style and width in m_Settings, and the colour of m_StandardBrush. The order
 * of those calls therefore matters.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace sellaTia.LongProfile
{
    internal partial class sellaTiaLPCanvas
    {
        /// <summary>
        /// Szöveges mező feltöltése a megadott értékekkel
        /// </summary>
        /// <param name="dxf_sb">A dxf szövegmezője</param>
        /// <param name="node">A chete adatai</param>
        private void DXF_DrawNode(ref StringBuilder dxf_sb, cNode node)
        {
            // A node with a house connection is drawn twice. The first pass treats it as a
            // connected object, drawing its axis, shape and elevation label with the
            // HouseConnection subtype. Type is then set to Node and only the shape is drawn again.
            // From here on the node's Type is Node, whatever it was before.
            if (node.IsNodeWithHouseConnection())
            {
                // Type and subtype decide which pen, axis and label settings the helpers below
                // look up, so they must be set before any of those calls.
                node.Type = eNodeType.ConnectedObject;
                node.ConnectedObjectType = eConnectedObjectType.HouseConnection;

                DXF_DrawNode_Axis(ref dxf_sb, node);
                DXF_DrawNode_Shape(ref dxf_sb, node);
                DXF_DrawNode_ElevationLabel(ref dxf_sb, node);

                node.Type = eNodeType.Node;
                DXF_DrawNode_Shape(ref dxf_sb, node);
            }
            else
            {
                DXF_DrawNode_Axis(ref dxf_sb, node);
                DXF_DrawNode_Shape(ref dxf_sb, node);
                DXF_DrawNode_ElevationLabel(ref dxf_sb, node);
            }

            // Links meeting the node are drawn only for plain Node types, and only when the
            // connected-link display is switched on in the settings.
            if (node.Type == eNodeType.Node && m_Settings.NodeConnectedLink.Show)
            {
                List<cLink> list_of_link = node.ConnectedLink_GetList();
                if (list_of_link != null && list_of_link.Count > 0)
                {
                    List<cVerticalText> list_of_vert_text = null;

                    List<cVerticalText> list_of_text = null;

                    // Text stripe 0 is created on first use. Its list collects the labels placed
                    // by this and later calls, and it is shared with DXF_DrawNodeLabelDirectly.
                    if (!m_DictionaryOfVerticalText.ContainsKey(0))
                    {
                        cTextStripe text_stripe_0 = new cTextStripe(0, 0, new Font(m_Settings.NodeTableTextFont, m_Settings.NodeTableTextFont.Style));
                        m_DictionaryOfVerticalText.Add(0, text_stripe_0);
                    }
                    list_of_text = m_DictionaryOfVerticalText[0].list_of_text;

                    // This colour stays on the brush and is used later by the direct link labels
                    // in DXF_DrawNode_ConnectedLink, which do not set it themselves.
                    m_StandardBrush.Color = m_Settings.NodeTypePen[node.Type].Color;

                    // These are the same height (30) and offset (20) that
                    // DXF_DrawNode_ElevationLabel uses for node labels.
                    int mm10h = 30; // milyen legyen a felirat 
                    int mm10dy = 20;

                    // Link labels take their below/left placement from the Crossing
                    // elevation-label settings, whatever type this node has.
                    bool from_below = m_Settings.NodeTypeElevationLabel[eNodeType.Crossing].FromBelow;
                    bool to_left = m_Settings.NodeTypeElevationLabel[eNodeType.Crossing].ToLeft;

                    // draw_style is set only by the direction tests below and is never reset
                    // inside the loop. Once any link sets it to true, it stays true for every
                    // later link.
                    bool draw_style = false;

                    cNode node_looking = null;

                    int n = list_of_link.Count;
                    // House-connection links are skipped here. Every other link goes to
                    // DXF_DrawNode_ConnectedLink.
                    for (int i = 0; i < n; i++)
                    {
                        if (list_of_link[i].Type != eLinkType.HouseConnection)
                        {
                            // Side test: the far node of the link is checked against the segment
                            // from this node's outgoing link end to this node. A result of +1
                            // means left, and that turns draw_style on. With no outgoing link, the
                            // incoming link is used instead, and there -1 (right) turns it on.
                            if (node.LinkOut != null)
                            {
                                // The far node is whichever end of the link is not this node.
                                node_looking = list_of_link[i].StartNode;
                                if (node == node_looking)
                                    node_looking = list_of_link[i].EndNode;

                                if (sellaTiaLPMain.DirectionOfPointFromLineSegment(node.LinkOut.EndNode.Center, node.Center, node_looking.Center) == +1) // +1 left, -1 right, 0 inline
                                    draw_style = true;

                            }
                            else if (node.LinkIn != null)
                            {
                                node_looking = list_of_link[i].StartNode;
                                if (node == node_looking)
                                    node_looking = list_of_link[i].EndNode;

                                if (sellaTiaLPMain.DirectionOfPointFromLineSegment(node.LinkIn.StartNode.Center, node.Center, node_looking.Center) == -1) // +1 left, -1 right, 0 inline
                                    draw_style = true;
                            }

                            // With several links, every call gets left_right_both = 2 (both
                            // sides). Only the first link (i == 0) passes draw_style = true, so
                            // the upper mark is drawn once per node.
                            if (n > 1)
                            {
                                if (i == 0)
                                {
                                    // A label that is not horizontal goes into the stripe-0 list,
                                    // and a horizontal one into list_of_vert_text. The same choice
                                    // is made in DXF_DrawNodeLabelDirectly.
                                    if (!m_Settings.NodeConnectedLink.DirectLabel.IsHorizontal)
                                        DXF_DrawNode_ConnectedLink(ref list_of_text, ref dxf_sb, m_Settings.NodeTableTextFont, node, list_of_link[i], mm10h, mm10dy, from_below, to_left, 2, true); // 2=both vonalas lesz
                                    else
                                        DXF_DrawNode_ConnectedLink(ref list_of_vert_text, ref dxf_sb, m_Settings.NodeTableTextFont, node, list_of_link[i], mm10h, mm10dy, from_below, to_left, 2, true); // 2=both vonalas lesz
                                }
                                else
                                {
                                    if (!m_Settings.NodeConnectedLink.DirectLabel.IsHorizontal)
                                        DXF_DrawNode_ConnectedLink(ref list_of_text, ref dxf_sb, m_Settings.NodeTableTextFont, node, list_of_link[i], mm10h, mm10dy, from_below, to_left, 2, false); // 2=both vonalas lesz
                                    else
                                        DXF_DrawNode_ConnectedLink(ref list_of_vert_text, ref dxf_sb, m_Settings.NodeTableTextFont, node, list_of_link[i], mm10h, mm10dy, from_below, to_left, 2, false); // 2=both vonalas lesz
                                }
                            }
                            else
                            {
                                // With a single link, the side comes from draw_style converted to
                                // an int: false gives 0 and true gives 1. The upper-mark flag is
                                // always true in this case.
                                if (!m_Settings.NodeConnectedLink.DirectLabel.IsHorizontal)
                                    DXF_DrawNode_ConnectedLink(ref list_of_text, ref dxf_sb, m_Settings.NodeTableTextFont, node, list_of_link[i], mm10h, mm10dy, from_below, to_left, Convert.ToInt32(draw_style), true);
                                else
                                    DXF_DrawNode_ConnectedLink(ref list_of_vert_text, ref dxf_sb, m_Settings.NodeTableTextFont, node, list_of_link[i], mm10h, mm10dy, from_below, to_left, Convert.ToInt32(draw_style), true);
                            }
                        }
                    }
                }
            }
        }

        /// <param name="dxf_sb">A dxf szövegmezője</param>
        /// <param name="node">A chete adatai</param>
        private void DXF_DrawNode_Axis(ref StringBuilder dxf_sb, cNode node)
        {
            // Draws the vertical axis of the node: a line at one x from the topmost point down to
            // the lowest point, broken into segments by the table bands it crosses.
            int n_piont = 0;
            float x = 0;
            float y = 0;

            // Nothing is drawn when the axis is hidden for this node type.
            if (m_Settings.NodeTypeAxis[node.Type].Show)
            {
                List<PointF> point = new List<PointF>();

                List<float> list_of_axis = new List<float>();
                // The first y value is the topmost point of the node's axis on paper.
                PointF point_on_paper = GetNodeAxisPositionOnPaper_Topmost(node);
                x = point_on_paper.X;
                y = point_on_paper.Y;
                list_of_axis.Add(y);

                // These two values only fill the ref parameters of FillNodeTableValuesOfNode.
                // Their results are not used here.
                float string_size_to_height_x = 0; // it can not use useful for this function
                float string_size_to_height_y = 0; // 

                foreach (KeyValuePair<string, cTable> key in m_Def_NodeTables)
                {
                    // A table adds a band only if it is shown, belongs to the longitudinal section
                    // and lists this node type.
                    if (key.Value.Show && key.Value.IsPartOfLongitudinalSection && key.Value.Types.Contains((int)node.Type)) // if I am of of longitudinal section (important, because it was generated separatelly!)
                    {
                        // és ki lehet szedni a tartalmat a nodból
                        if (sellaTiaLPMain.FillNodeTableValuesOfNode(key.Value, node, ref string_size_to_height_x, ref string_size_to_height_y)) // a valuekban van tárolva, de nem kell itt a string
                        {
                            // A band runs from PageEdgeToZero.Y + DisplayPosition to that value
                            // minus DisplayHeight. Both ends go into the list.
                            list_of_axis.Add(m_Settings.PageEdgeToZero.Y + key.Value.DisplayPosition); // add table begin
                            list_of_axis.Add(m_Settings.PageEdgeToZero.Y + key.Value.DisplayPosition - key.Value.DisplayHeight); // add table end
                        }
                    }
                }

                // The x of the lowest point becomes the x for every segment.
                point_on_paper = GetNodeAxisPositionOnPaper_Lowest(node);
                x = point_on_paper.X;
                y = point_on_paper.Y;
                list_of_axis.Add(y); // add lowest, we stop here (filled up to the lowest point of the node)
                // The list always holds an even count: top, bottom, plus two per table. After
                // sorting, values 0–1, 2–3 and so on are paired into segments. For example, with
                // sorted values a<b<c<d, lines a–b and c–d are drawn, and nothing between b and c.
                list_of_axis.Sort();

                n_piont = list_of_axis.Count;
                for (int i = 0; i < n_piont; i++)
                {
                    point.Add(new PointF(x, list_of_axis[i]));
                }

                string pen_type_string = "";
                float pen_type_float = 0f;
                int pen_type_m10siz = 0;

                // The node pen in m_Settings is changed for a moment to the axis dash style at
                // width 1.0 to read its DXF line characteristics. Both are restored after the
                // lines are written, so later drawing with this pen is unaffected.
                DashStyle ds_node = m_Settings.NodeTypePen[node.Type].DashStyle;
                float width_of_line = m_Settings.NodeTypePen[node.Type].Width;
                m_Settings.NodeTypePen[node.Type].DashStyle = m_Settings.NodeTypeAxis[node.Type].DashStyle;
                m_Settings.NodeTypePen[node.Type].Width = 1.0f;
                sellaTiaLPDXF.GetPenStyleCharacteristics(m_Settings.NodeTypePen[node.Type], ref pen_type_string, ref pen_type_float, ref pen_type_m10siz);

                n_piont = point.Count;
                for (int i = 0; i < n_piont; i += 2)
                {
                    // Points i and i+1 form one segment. This is safe because the point count is
                    // even.
                    sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, point[i], point[i + 1], "Node", false, pen_type_string, pen_type_float, pen_type_m10siz);
                }
                m_Settings.NodeTypePen[node.Type].DashStyle = ds_node;
                m_Settings.NodeTypePen[node.Type].Width = width_of_line;
            }
        }

        /// <param name="dxf_sb">A dxf szövegmezője</param>
        /// <param name="node">A chete adatai</param>
        private void DXF_DrawNode_Shape(ref StringBuilder dxf_sb, cNode node)
        {
            string pen_type_string = "";
            float pen_type_float = 0f;
            int pen_type_m10siz = 0;
            // The outline uses the node-type pen as it is set when this is called. For a house
            // connection that means the ConnectedObject pen first and the Node pen on the second
            // call.
            sellaTiaLPDXF.GetPenStyleCharacteristics(m_Settings.NodeTypePen[node.Type], ref pen_type_string, ref pen_type_float, ref pen_type_m10siz);

            int points_n = 0;
            float x = 0f;
            float y = 0f;

            // Terrain nodes have no outline, so nothing at all is drawn for them here.
            if (node.Type != eNodeType.Terrain)                       // if he has shape, draw his shap
            {
                // Each corner of Region is converted from metres to paper coordinates.
                points_n = node.Region.Count;
                PointF[] p_shapes = new PointF[points_n];
                for (int i = 0; i < points_n; i++)
                {
                    RecalculateMetersTo10MM(node.Region[i].X, node.Region[i].Y, ref x, ref y); // rghtside
                    p_shapes[i].X = x;
                    p_shapes[i].Y = y;
                }
                // Where the stationing reference changes at this node, every point's Y is
                // recomputed with Region[0]'s X, the left side, instead of its own X. Only Y is
                // taken from this pass; X keeps the first-pass values.
                if (IsThereChangeOfStationingReferencePlanePoint(node.Stationing))
                {
                    for (int i = 0; i < points_n; i++)
                    {
                        RecalculateMetersTo10MM(node.Region[0].X, node.Region[i].Y, ref x, ref y); // rghtside, region[0] is leftside
                        p_shapes[i].Y = y; // y is changed this way
                    }
                }

                // Plain nodes are drawn by a helper that depends on their subtype, using the
                // converted corners.
                if (node.Type == eNodeType.Node)
                {
                    DXF_DrawNode_Shape_NodeTypeBySubType(ref dxf_sb, node, p_shapes, pen_type_string, pen_type_float, pen_type_m10siz);
                }
                else if (node.Type == eNodeType.ConnectedObject || node.Type == eNodeType.ElevationDirectionalBreakpoint) // connected object
                {
                    // draw circle for the connectetd objects (and possible the brakpoint)
                    if (node.Type == eNodeType.ConnectedObject)
                    {
                        // The ellipse for a connected object is sized by its height on paper, the
                        // gap between corners 2 and 1. The two corners are pushed apart sideways
                        // by that height divided by LatLongScaleRate. Example: height 40 and rate
                        // 10 give x = 4, so corner 2 moves 2 left and corner 1 moves 2 right.
                        y = Math.Abs(p_shapes[2].Y - p_shapes[1].Y);
                        x = y / m_Settings.LatLongScaleRate;
                        p_shapes[2].X -= x / 2;
                        p_shapes[1].X += x / 2;
                        sellaTiaLPDXF.GetEntity_ELLIPSE(ref dxf_sb, p_shapes[2], p_shapes[1], "Node", false, pen_type_string, pen_type_float, pen_type_m10siz);
                    }

                    // it should be here, because there slope breakpont triangles are drawed without body
                    PointF p_middle = GetNodeAxisPositionOnPaper_Topmost(node);
                    x = p_middle.X;
                    y = p_middle.Y;
                    DXF_DrawNode_ConnectedObjectUpperMark(ref dxf_sb, node, x, y, pen_type_string, pen_type_float, pen_type_m10siz);
                }
                else if (node.Type == eNodeType.Crossing && node.IsFullyAssignedCrossing()) // crossing is special, because of assigning connection
                {
                    if (node.Shape == eShape.Rectangle)
                    {
                        sellaTiaLPDXF.GetEntity_RECT(ref dxf_sb, p_shapes[0], p_shapes[2], "Node", false, pen_type_string, pen_type_float, pen_type_m10siz);
                    }
                    else
                    {
                        sellaTiaLPDXF.GetEntity_ELLIPSE(ref dxf_sb, p_shapes[0], p_shapes[2], "Node", false, pen_type_string, pen_type_float, pen_type_m10siz);
                    }
                }
            }
        }

        /// <param name="dxf_sb">A dxf szövegmezője</param>
        /// <param name="node">A chete adatai</param>
        private void DXF_DrawNode_ElevationLabel(ref StringBuilder dxf_sb, cNode node)
        {
            // Places the elevation text of a node at a Region corner chosen by the below/left
            // settings, then draws it in line or spot-height style.
            float x = 0f;
            float y = 0f;

            if (m_Settings.NodeTypeElevationLabel[node.Type].Show)
            {
                bool definable_location_for_label = true;
                bool from_below = m_Settings.NodeTypeElevationLabel[node.Type].FromBelow;
                bool to_left = m_Settings.NodeTypeElevationLabel[node.Type].ToLeft;

                // hol leszne a label pontja?
                PointF pelev = new PointF(node.Stationing, node.Z);
                if (node.Type == eNodeType.Node)
                {
                    // For plain nodes: below-left uses corner 6, below-right 5, above-left 1 and
                    // above-right 2.
                    if (from_below)
                        if (to_left)
                            pelev = node.Region[6];
                        else
                            pelev = node.Region[5];
                    else
                        if (to_left)
                        pelev = node.Region[1];
                    else
                        pelev = node.Region[2];
                }
                else if (node.Type == eNodeType.Terrain)
                {
                }
                else if (node.Type == eNodeType.ConnectedObject)
                {
                    // Connected objects always label at corner 1, whatever the below/left settings
                    // say.
                    pelev = node.Region[1];
                }
                else if (node.Type == eNodeType.Crossing)
                {
                    if (node.IsFullyAssignedCrossing()) // clearly is there a link with a crossing
                    {
                        // A fully assigned crossing whose computed terrain lies within 0.01 of its
                        // Z counts as sitting on the surface. It is not labelled unless
                        // ShowForTerrain is set. Example: Z 102.345 and terrain 102.338 differ by
                        // 0.007, so no label is drawn.
                        if (Math.Abs((float)node.GetValueOfAttribute("node_computed_terrain") - node.Z) < 0.01F && !m_Settings.NodeTypeElevationLabel[node.Type].ShowForTerrain) // hack, nodes with the same depth as the terrain are whirly around 0.001 differences, this is the remedy of this, with the attribute value
                        {
                            return; // thats it the crossing is on the surface and the settings denies the elevation display for it
                        }

                        // Crossing corners: below-left 3, below-right 2, above-left 0, above-right
                        // 1.
                        if (from_below)
                            if (to_left)
                                pelev = node.Region[3];
                            else
                                pelev = node.Region[2];
                        else
                            if (to_left)
                            pelev = node.Region[0];
                        else
                            pelev = node.Region[1];
                    }
                    else                                               // draw X like shape and nothing more
                    {
                        // A crossing that is not fully assigned has no corner to anchor a label,
                        // so nothing is drawn for it.
                        definable_location_for_label = false;
                    }
                }

                if (definable_location_for_label)
                {
                    m_StandardBrush.Color = m_Settings.NodeTypePen[node.Type].Color;
                    int mm10h = 30;        // milyen legyen a felirat 
                    int mm10dy = 20;       // plusz eltolja

                    // The point is converted to paper coordinates and then moved half of mm10dy
                    // (20/2 = 10) toward the label's side.
                    RecalculateMetersTo10MM(pelev.X, pelev.Y, ref x, ref y);

                    // eltolja
                    if (to_left)
                        x -= mm10dy / 2;
                    else
                        x += mm10dy / 2;

                    // kivalossza a szteilt
                    if (m_Settings.NodeTypeElevationLabel[node.Type].Style == eElevationLabel.Line)
                    {
                        // Coordinates are cut to int. The text is the chosen point's Y value put
                        // through the node type's format string.
                        DXF_DrawElevationLabel_Line(ref dxf_sb, (int)x, (int)y, to_left, m_Settings.NodeTableTextFont, string.Format(m_Settings.NodeTypeElevationLabel[node.Type].Format, pelev.Y));
                    }

                    if (m_Settings.NodeTypeElevationLabel[node.Type].Style == eElevationLabel.SpotHeight)
                    {
                        DXF_DrawElevationLabel_SpotHeight(ref dxf_sb, (int)x, (int)y, mm10h, mm10dy, from_below, to_left, m_Settings.NodeTableTextFont, string.Format(m_Settings.NodeTypeElevationLabel[node.Type].Format, pelev.Y));
                    }
                }
            }
        }

        /// <param name="dxf_sb">A dxf szövegmezője</param>
        private void DXF_DrawNodeLabelDirectly(ref StringBuilder dxf_sb)
        {
            // Writes the direct text labels for every node in the section definition, sending them
            // to the stripe-0 list or the horizontal list according to each node type's setting.
            List<cVerticalText> list_of_vert_text = null;

            List<cVerticalText> list_of_text = null;
            // This creates stripe 0 the same way DXF_DrawNode does, so whichever method runs first
            // owns the creation.
            if (!m_DictionaryOfVerticalText.ContainsKey(0))
            {
                cTextStripe text_stripe_0 = new cTextStripe(0, 0, new Font(m_Settings.NodeTableTextFont, m_Settings.NodeTableTextFont.Style));
                m_DictionaryOfVerticalText.Add(0, text_stripe_0);
            }
            list_of_text = m_DictionaryOfVerticalText[0].list_of_text;

            // Each entry gets a label for its end node, a second connected-object label if that
            // node has a house connection, and a label for each of its connected nodes.
            int n = m_LongitudinalSectionDefinition.Count;
            int m = 0;
            for (int i = 0; i < n; i++)
            {
                if (!m_Settings.NodeTypeDirectLabel[m_LongitudinalSectionDefinition[i].EndNode.Type].IsHorizontal)
                {
                    DXF_DrawNodeDirectLabel(ref list_of_text, ref dxf_sb, m_Settings.NodeTableTextFont, m_LongitudinalSectionDefinition[i].EndNode);
                }
                else
                {
                    DXF_DrawNodeDirectLabel(ref list_of_vert_text, ref dxf_sb, m_Settings.NodeTableTextFont, m_LongitudinalSectionDefinition[i].EndNode);
                }


                // visszajáró csőnél rajzoljanak egyet (nem a csőről fog menni a title)
                if (m_LongitudinalSectionDefinition[i].EndNode.IsNodeWithHouseConnection())
                {
                    // The same temporary type switch as in DXF_DrawNode: the lookups below use the
                    // ConnectedObject settings. The type is then set back to Node.
                    m_LongitudinalSectionDefinition[i].EndNode.Type = eNodeType.ConnectedObject;
                    m_LongitudinalSectionDefinition[i].EndNode.ConnectedObjectType = eConnectedObjectType.HouseConnection;
                    if (!m_Settings.NodeTypeDirectLabel[m_LongitudinalSectionDefinition[i].EndNode.Type].IsHorizontal)
                    {
                        DXF_DrawNodeDirectLabel(ref list_of_text, ref dxf_sb, m_Settings.NodeTableTextFont, m_LongitudinalSectionDefinition[i].EndNode);
                    }
                    else
                    {
                        DXF_DrawNodeDirectLabel(ref list_of_vert_text, ref dxf_sb, m_Settings.NodeTableTextFont, m_LongitudinalSectionDefinition[i].EndNode);
                    }
                    m_LongitudinalSectionDefinition[i].EndNode.Type = eNodeType.Node;
                }

                // The nodes connected to the entry are labelled with their own type's direct-label
                // settings.
                List<cNode> list = m_LongitudinalSectionDefinition[i].ConnectedNode_GetList();
                if (list != null && list.Count > 0)
                {
                    m = list.Count;
                    for (int j = 0; j < m; j++)
                    {
                        if (!m_Settings.NodeTypeDirectLabel[list[j].Type].IsHorizontal)
                        {
                            DXF_DrawNodeDirectLabel(ref list_of_text, ref dxf_sb, m_Settings.NodeTableTextFont, list[j]);
                        }
                        else
                        {
                            DXF_DrawNodeDirectLabel(ref list_of_vert_text, ref dxf_sb, m_Settings.NodeTableTextFont, list[j]);
                        }
                    }
                }
            }

            // last_is always an unconnected node, without any connected link hence it can be only directly labelled
            n = m_LongitudinalSectionDefinition.Count - 1;
            // The loop labels only end nodes, so the start node of the final entry is labelled
            // here. The definition must hold at least one entry, because index Count - 1 is read.
            if (!m_Settings.NodeTypeDirectLabel[m_LongitudinalSectionDefinition[n].StartNode.Type].IsHorizontal)
            {
                DXF_DrawNodeDirectLabel(ref list_of_text, ref dxf_sb, m_Settings.NodeTableTextFont, m_LongitudinalSectionDefinition[n].StartNode);
            }
            else
            {
                DXF_DrawNodeDirectLabel(ref list_of_vert_text, ref dxf_sb, m_Settings.NodeTableTextFont, m_LongitudinalSectionDefinition[n].StartNode);
            }

            // A house-connection start node gets the same extra connected-object label as the end
            // nodes in the loop.
            if (m_LongitudinalSectionDefinition[n].StartNode.IsNodeWithHouseConnection())
            {
                m_LongitudinalSectionDefinition[n].StartNode.Type = eNodeType.ConnectedObject;
                m_LongitudinalSectionDefinition[n].StartNode.ConnectedObjectType = eConnectedObjectType.HouseConnection;
                if (!m_Settings.NodeTypeDirectLabel[m_LongitudinalSectionDefinition[n].StartNode.Type].IsHorizontal)
                {
                    DXF_DrawNodeDirectLabel(ref list_of_text, ref dxf_sb, m_Settings.NodeTableTextFont, m_LongitudinalSectionDefinition[n].StartNode);
                }
                else
                {
                    DXF_DrawNodeDirectLabel(ref list_of_vert_text, ref dxf_sb, m_Settings.NodeTableTextFont, m_LongitudinalSectionDefinition[n].StartNode);
                }
                m_LongitudinalSectionDefinition[n].StartNode.Type = eNodeType.Node;
            }
        }

        /// <param name="dxf_sb">A dxf szövegmezője</param>
        /// <param name="name_font">A betü típusa</param>
        /// <param name="node">A chete adatai</param>
        private void DXF_DrawNodeDirectLabel(ref List<cVerticalText> list_of_text, ref StringBuilder dxf_sb, Font name_font, cNode node)
        {
            // A label is written only if it is enabled for the node type, its table name is known
            // and the table gives non-empty text.
            if (m_Settings.NodeTypeDirectLabel[node.Type].Show)
            {
                if (m_Def_NodeTables.ContainsKey(m_Settings.NodeTypeDirectLabel[node.Type].TableName))
                {
                    string text = sellaTiaLPMain.GetNodeTableText(m_Def_NodeTables[m_Settings.NodeTypeDirectLabel[node.Type].TableName], node);

                    if (text.Length > 0)
                    {
                        // direct text xelemento lesz!!!! nem vonal!
                        PointF point_on_paper = GetNodeAxisPositionOnPaper_Topmost(node);
                        // The text sits at the topmost axis point plus the shift set for this node
                        // type.
                        float x = point_on_paper.X + m_Settings.NodeTypeDirectLabel[node.Type].Shift.X;
                        float y = point_on_paper.Y + m_Settings.NodeTypeDirectLabel[node.Type].Shift.Y;

                        float text_rotation = 0;
                        // A label that is not horizontal is turned 90 degrees.
                        if (!m_Settings.NodeTypeDirectLabel[node.Type].IsHorizontal)
                        {
                            text_rotation = 90;
                        }

                        // The brush takes the node-type pen colour before the text goes on the
                        // "NodeLabel" layer.
                        m_StandardBrush.Color = m_Settings.NodeTypePen[node.Type].Color;
                        DXF_DrawStringLocalVersion(ref list_of_text, ref dxf_sb, text, name_font, m_StandardBrush, x, y, text_rotation, "NodeLabel", m_Settings.NodeTypeDirectLabel[node.Type].Format);
                    }
                }
            }
        }

        /// <summary>
        /// Szöveges mező feltöltése a megadott értékekkel
        /// </summary>
        /// <param name="dxf_sb">A dxf szövegmezője</param>
        /// <param name="name_font">A betü típusa</param>
        /// <param name="node">A chete adatai</param>
        /// <param name="link">A cső adatai</param>
        /// <param name="mm10h">10milimétereben a magasság</param>
        /// <param name="mm10dy">10milimétereben a szélesség (bal vagy jobb felé menjen a szöveges komponens)</param>
        /// <param name="from_below">Legyen e alul</param>
        /// <param name="to_left">Balra nyíljon e</param>
        /// <param name="left_right_both">Balra nyíljon e</param>
        private void DXF_DrawNode_ConnectedLink(ref List<cVerticalText> list_of_text, ref StringBuilder dxf_sb, Font name_font, cNode node, cLink link, int mm10h, int mm10dy, bool from_below, bool to_left, int left_right_both, bool draw_style = true)
        {
            // Draws one link where it meets the node: its duct outline, an optional invert
            // elevation label, dashed lines back to the incoming node, the upper mark and a direct
            // label.
            float x = 0f;
            float y = 0f;
            float elevation = 0;

            PointF p1 = new PointF();
            PointF p2 = new PointF();

            string pen_type_string = "";
            float pen_type_float = 0f;
            int pen_type_m10siz = 0;
            // All outlines and marks start from the link-type pen.
            sellaTiaLPDXF.GetPenStyleCharacteristics(m_Settings.LinkTypePen[link.Type], ref pen_type_string, ref pen_type_float, ref pen_type_m10siz);

            // The invert elevation is the node's Z minus the link depth at the end touching this
            // node. Example: Z 100.0 with EndDepth 2.5 gives 97.5.
            if (link.EndNode == node)
            {
                elevation = node.Z - link.EndDepth;
            }
            else
            {
                elevation = node.Z - link.StartDepth;
            }

            // A CrossSection duct collapses to one point, and no outline is drawn for it below.
            if (link.DuctShape == eShape.CrossSection)
            {
                RecalculateMetersTo10MM(node.Stationing, elevation, ref x, ref y); // rghtside
                p1.X = x;
                p1.Y = y;
                RecalculateMetersTo10MM(node.Stationing, elevation, ref x, ref y); // rghtside
                p2.X = x;
                p2.Y = y;
            }
            else
            {
                // Other ducts span a box: p1 is at the left edge and the top (invert plus
                // DuctHeight), p2 at the right edge and the invert.
                RecalculateMetersTo10MM((node.Stationing - link.DuctWidth / 2), elevation + link.DuctHeight, ref x, ref y); // rghtside
                p1.X = x;
                p1.Y = y;

                // Where the stationing reference changes, p2's Y comes from the left edge and its
                // X from the right edge. This follows the same left-side Y rule as the node
                // outline.
                if (IsThereChangeOfStationingReferencePlanePoint(node.Stationing))
                {
                    RecalculateMetersTo10MM((node.Stationing - link.DuctWidth / 2), elevation, ref x, ref y); // rghtside
                    p2.Y = y;
                    RecalculateMetersTo10MM((node.Stationing + link.DuctWidth / 2), elevation, ref x, ref y); // rghtside, width inverse, because it is changed in stationing
                    p2.X = x;
                }
                else
                {
                    RecalculateMetersTo10MM((node.Stationing + link.DuctWidth / 2), elevation, ref x, ref y); // rghtside
                    p2.X = x;
                    p2.Y = y;
                }
            }

            // Circle and Egg ducts are drawn as ellipses in the box, and Rectangle ducts as
            // rectangles. Any other shape gets no outline.
            if (link.DuctShape == eShape.Circle || link.DuctShape == eShape.Egg)
            {
                sellaTiaLPDXF.GetEntity_ELLIPSE(ref dxf_sb, p1, p2, "Node", false, pen_type_string, pen_type_float, pen_type_m10siz);
            }
            else if (link.DuctShape == eShape.Rectangle)
            {
                sellaTiaLPDXF.GetEntity_RECT(ref dxf_sb, p1, p2, "Node", false, pen_type_string, pen_type_float, pen_type_m10siz);
            }

            if (m_Settings.NodeConnectedLink.ShowElevationLabel)
            {
                // The label is anchored at the invert: at the centre for CrossSection ducts, at
                // the left edge otherwise.
                if (link.DuctShape == eShape.CrossSection)
                {
                    RecalculateMetersTo10MM(node.Stationing, elevation, ref x, ref y); // rghtside
                }
                else
                {
                    RecalculateMetersTo10MM((node.Stationing - link.DuctWidth / 2), elevation, ref x, ref y); // rghtside
                }

                // eltolja
                if (to_left)
                    x -= mm10dy / 2;
                else
                    x += mm10dy / 2;

                // kivalossza a szteilt
                if (m_Settings.NodeTypeElevationLabel[eNodeType.Crossing].Style == eElevationLabel.Line)
                {
                    DXF_DrawElevationLabel_Line(ref dxf_sb, (int)x, (int)y, to_left, m_Settings.NodeTableTextFont, string.Format(m_Settings.NodeTypeElevationLabel[eNodeType.Crossing].Format, elevation));
                }

                if (m_Settings.NodeTypeElevationLabel[eNodeType.Crossing].Style == eElevationLabel.SpotHeight)
                {
                    DXF_DrawElevationLabel_SpotHeight(ref dxf_sb, (int)x, (int)y, mm10h, mm10dy, from_below, to_left, m_Settings.NodeTableTextFont, string.Format(m_Settings.NodeTypeElevationLabel[eNodeType.Crossing].Format, elevation));
                }
            }

            // OK duct start & end elevation difference
            bool odk = false;
            // odk is true when this link joins the node to the start node of the node's incoming
            // link, in either direction.
            if (link.EndNode == node && node.LinkIn != null && link.StartNode == node.LinkIn.StartNode)
            {
                odk = true;
            }
            else if (link.StartNode == node && node.LinkIn != null && link.EndNode == node.LinkIn.StartNode)
            {
                odk = true;
            }
            // Both end stationings must be numbers to draw the dashed bottom and top lines of the
            // duct between its two nodes. The dash is forced for these lines and the pen string is
            // restored afterwards.
            if (odk && !float.IsNaN(link.EndNode.Stationing) && !float.IsNaN(link.StartNode.Stationing))
            {
                string pen_type_string_backup = pen_type_string;
                pen_type_string = "DASH";

                // When a width is known, the line runs from the wall of each node (plus or minus
                // half its width) rather than from its centre. The test reads the width of the
                // same nodes the offsets use, link.EndNode and link.StartNode.
                if (float.IsNaN(link.EndNode.Width))
                {
                    RecalculateMetersTo10MM(link.EndNode.Stationing, link.EndNode.Z - link.EndDepth, ref x, ref y); // rghtside
                }
                else
                {
                    // Example: an end node at station 50 with width 1.2 starts the line at 50.6. A
                    // start node at 30 with width 1.0 ends it at 29.5.
                    RecalculateMetersTo10MM(link.EndNode.Stationing + link.EndNode.Width / 2, link.EndNode.Z - link.EndDepth, ref x, ref y); // rghtside
                }
                p1.X = x;
                p1.Y = y;
                if (float.IsNaN(link.StartNode.Width))
                {
                    RecalculateMetersTo10MM(link.StartNode.Stationing, link.StartNode.Z - link.StartDepth, ref x, ref y); // rghtside
                }
                else
                {
                    RecalculateMetersTo10MM(link.StartNode.Stationing - link.StartNode.Width / 2, link.StartNode.Z - link.StartDepth, ref x, ref y); // rghtside
                }
                p2.X = x;
                p2.Y = y;
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p1, p2, "Node", false, pen_type_string, pen_type_float, pen_type_m10siz);

                if (float.IsNaN(link.EndNode.Width))
                {
                    // The second dashed line repeats the first, raised by DuctHeight to show the
                    // top of the duct.
                    RecalculateMetersTo10MM(link.EndNode.Stationing, link.EndNode.Z - link.EndDepth + link.DuctHeight, ref x, ref y); // rghtside
                }
                else
                {
                    RecalculateMetersTo10MM(link.EndNode.Stationing + link.EndNode.Width / 2, link.EndNode.Z - link.EndDepth + link.DuctHeight, ref x, ref y); // rghtside
                }
                p1.X = x;
                p1.Y = y;
                if (float.IsNaN(link.StartNode.Width))
                {
                    RecalculateMetersTo10MM(link.StartNode.Stationing, link.StartNode.Z - link.StartDepth + link.DuctHeight, ref x, ref y); // rghtside
                }
                else
                {
                    RecalculateMetersTo10MM(link.StartNode.Stationing - link.StartNode.Width / 2, link.StartNode.Z - link.StartDepth + link.DuctHeight, ref x, ref y); // rghtside
                }
                p2.X = x;
                p2.Y = y;
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p1, p2, "Node", false, pen_type_string, pen_type_float, pen_type_m10siz);

                pen_type_string = pen_type_string_backup;
            }

            // The upper mark and the direct label are placed from this point. It may be lowered
            // below.
            PointF point_on_paper = GetNodeAxisPositionOnPaper_Topmost(node);

            // draw connected object
            if (m_Settings.NodeConnectedLink.Style != eConnectedObjectStyle.None && draw_style)
            {
                // if endpointis above the normal, needs to draw a vertical
                cNode breakpoint = new cNode("", null, eNodeType.ElevationDirectionalBreakpoint);
                breakpoint.Stationing = node.Stationing;
                breakpoint.Z = node.Z;
                PointF breakpoint_on_paper = GetNodeAxisPositionOnPaper_Topmost(breakpoint);
                // If the node's top lies above the breakpoint's (a smaller paper Y), a vertical
                // line is drawn between them and the mark moves down to the breakpoint. The pen
                // fields are swapped and restored as in the axis method.
                if (point_on_paper.Y < breakpoint_on_paper.Y) // higher elevation wise
                {
                    DashStyle ds_node = m_Settings.NodeTypePen[node.Type].DashStyle;
                    float width_of_line = m_Settings.NodeTypePen[node.Type].Width;
                    m_Settings.NodeTypePen[node.Type].DashStyle = m_Settings.NodeTypeAxis[node.Type].DashStyle;
                    m_Settings.NodeTypePen[node.Type].Width = 1.0f;
                    // These characteristics replace the link-pen values, so the mark drawn after a
                    // vertical line uses the axis-style node pen.
                    sellaTiaLPDXF.GetPenStyleCharacteristics(m_Settings.NodeTypePen[node.Type], ref pen_type_string, ref pen_type_float, ref pen_type_m10siz);
                    sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, point_on_paper, breakpoint_on_paper, "Node", false, pen_type_string, pen_type_float, pen_type_m10siz);
                    m_Settings.NodeTypePen[node.Type].DashStyle = ds_node;
                    m_Settings.NodeTypePen[node.Type].Width = width_of_line;

                    point_on_paper.Y = breakpoint_on_paper.Y;
                }

                // The mark shape follows the connected-link style setting, with left_right_both
                // choosing the side or both sides. None draws no mark.
                if (m_Settings.NodeConnectedLink.Style == eConnectedObjectStyle.Rectangle)
                {
                    DXF_DrawNode_ConnectedObjectUpperMark_RECTANGLE(ref dxf_sb, point_on_paper.X, point_on_paper.Y, left_right_both, pen_type_string, pen_type_float, pen_type_m10siz);
                }
                else if (m_Settings.NodeConnectedLink.Style == eConnectedObjectStyle.Circle)
                {
                    DXF_DrawNode_ConnectedObjectUpperMark_CIRCLE(ref dxf_sb, point_on_paper.X, point_on_paper.Y, left_right_both, pen_type_string, pen_type_float, pen_type_m10siz);
                }
                else if (m_Settings.NodeConnectedLink.Style == eConnectedObjectStyle.Cross)
                {
                    DXF_DrawNode_ConnectedObjectUpperMark_CROSS(ref dxf_sb, point_on_paper.X, point_on_paper.Y, left_right_both, pen_type_string, pen_type_float, pen_type_m10siz);
                }
                else if (m_Settings.NodeConnectedLink.Style == eConnectedObjectStyle.Arrow)
                {
                    DXF_DrawNode_ConnectedObjectUpperMark_ARROW(ref dxf_sb, point_on_paper.X, point_on_paper.Y, left_right_both, pen_type_string, pen_type_float, pen_type_m10siz);
                }
                else if (m_Settings.NodeConnectedLink.Style == eConnectedObjectStyle.ArrowHead)
                {
                    DXF_DrawNode_ConnectedObjectUpperMark_ARROWHEAD(ref dxf_sb, point_on_paper.X, point_on_paper.Y, left_right_both, pen_type_string, pen_type_float, pen_type_m10siz);
                }
            }

            if (m_Settings.NodeConnectedLink.DirectLabel.Show)
            {
                // The link text comes from the named link table and is skipped when it is empty.
                if (m_Def_LinkTables.ContainsKey(m_Settings.NodeConnectedLink.DirectLabel.TableName))
                {
                    string text = sellaTiaLPMain.GetLinkTableText(m_Def_LinkTables[m_Settings.NodeConnectedLink.DirectLabel.TableName], link);
                    if (text.Length > 0)
                    {
                        // direct text xelemento lesz!!!! nem vonal!
                        x = point_on_paper.X + m_Settings.NodeConnectedLink.DirectLabel.Shift.X;
                        y = point_on_paper.Y + m_Settings.NodeConnectedLink.DirectLabel.Shift.Y;

                        float text_rotation = 0;
                        if (!m_Settings.NodeConnectedLink.DirectLabel.IsHorizontal)
                        {
                            text_rotation = 90;
                        }

                        // The brush colour is not set here, so it keeps the node-pen colour set by
                        // the caller.
                        DXF_DrawStringLocalVersion(ref list_of_text, ref dxf_sb, text, name_font, m_StandardBrush, x, y, text_rotation, "NodeLabel", m_Settings.NodeConnectedLink.DirectLabel.Format);
                    }
                }
            }
        }
    }
}
