/*
 * Draws a longitudinal profile onto a GDI+ Graphics: link outlines with their node markers,
 * per-link-type labels along links, and node tables laid out as rows whose columns sit at each
 * node's stationing. Positions pass through two conversions: RecalculateMetersTo10MM turns meters
 * into 10 mm units, and RecalculateUnitsToPixels turns those units into pixels. DrawNodeTable
 * walks the section's node chain and hands each node to DrawNodeTableItem. That method writes
 * values through DrawNodeTableText and adds the dynamic or non-dynamic layer, or a direction
 * glyph. The shared m_StandardBrush, the table's StringFormat and m_DictionaryOfVerticalText carry
 * state between these calls.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Linq;
using System.Windows.Forms;

namespace sellaTia.LongProfile
{
    internal partial class sellaTiaLPCanvas
    {
        #region Drawing methods ---

        /// <summary>
        /// Draws a small mark around (mm10x, mm10y), given in 10 mm units. Values 0 and 1 give an
        /// open chevron whose arms reach 20 units along x and 10 units either way along y, on the
        /// lower-x or higher-x side of the point. Value 2 gives two triangles meeting at the point.
        /// A selected mark is drawn in red, and the pen argument is then ignored.
        /// </summary>
        private void DrawNode_ConnectedObjectUpperMark_ARROWHEAD(Graphics g, Pen pen, float mm10x, float mm10y, int left_right_both, bool is_selected = false)
        {
            // The array has four slots so DrawLines gets one array in every case. The chevron
            // cases copy the last point into slot 3, which only adds a zero-length segment.
            Point[] points = new Point[4];
            int ix = 0;
            int iy = 0;
            if (left_right_both == 0)
            {//left
                // Each corner is converted separately into ix/iy, which are reused, so each result
                // must be copied out before the next conversion overwrites it.
                RecalculateUnitsToPixels(mm10x - 20.0f, mm10y + 10.0f, ref ix, ref iy);
                points[0].X = ix;
                points[0].Y = iy;
                RecalculateUnitsToPixels(mm10x, mm10y, ref ix, ref iy);
                points[1].X = ix;
                points[1].Y = iy;
                RecalculateUnitsToPixels(mm10x - 20.0f, mm10y - 10.0f, ref ix, ref iy);
                points[2].X = ix;
                points[2].Y = iy;
                points[3].X = points[2].X;
                points[3].Y = points[2].Y;
            }
            else if (left_right_both == 1)
            {//right
                RecalculateUnitsToPixels(mm10x + 20.0f, mm10y + 10.0f, ref ix, ref iy);
                points[0].X = ix;
                points[0].Y = iy;
                RecalculateUnitsToPixels(mm10x, mm10y, ref ix, ref iy);
                points[1].X = ix;
                points[1].Y = iy;
                RecalculateUnitsToPixels(mm10x + 20.0f, mm10y - 10.0f, ref ix, ref iy);
                points[2].X = ix;
                points[2].Y = iy;
                points[3].X = points[2].X;
                points[3].Y = points[2].Y;
            }
            else if (left_right_both == 2)
            {//both
                // Corners 0 and 1, and corners 2 and 3, lie on opposite diagonals. The paired
                // DrawLine calls below therefore draw two crossing diagonals closed by the
                // vertical edges at x-20 and x+20, not a quadrilateral outline.
                RecalculateUnitsToPixels(mm10x - 20.0f, mm10y + 10.0f, ref ix, ref iy);
                points[0].X = ix;
                points[0].Y = iy;
                RecalculateUnitsToPixels(mm10x + 20.0f, mm10y - 10.0f, ref ix, ref iy);
                points[1].X = ix;
                points[1].Y = iy;
                RecalculateUnitsToPixels(mm10x + 20.0f, mm10y + 10.0f, ref ix, ref iy);
                points[2].X = ix;
                points[2].Y = iy;
                RecalculateUnitsToPixels(mm10x - 20.0f, mm10y - 10.0f, ref ix, ref iy);
                points[3].X = ix;
                points[3].Y = iy;
            }

            if (is_selected == true)
            {
                if (left_right_both == 2)
                {
                    g.DrawLine(System.Drawing.Pens.Red, points[0], points[1]);
                    g.DrawLine(System.Drawing.Pens.Red, points[2], points[3]);
                    g.DrawLine(System.Drawing.Pens.Red, points[0], points[3]);
                    g.DrawLine(System.Drawing.Pens.Red, points[2], points[1]);
                }
                else
                {
                    // In the chevron cases DrawLines draws the segments 0-1 and 1-2, which meet at
                    // the tip point; the duplicate in slot 3 adds nothing visible.
                    g.DrawLines(System.Drawing.Pens.Red, points);
                }
            }
            else
            {
                if (left_right_both == 2)
                {
                    g.DrawLine(pen, points[0], points[1]);
                    g.DrawLine(pen, points[2], points[3]);
                    g.DrawLine(pen, points[0], points[3]);
                    g.DrawLine(pen, points[2], points[1]);
                }
                else
                {
                   g.DrawLines(pen, points);
                }
            }
        }

        /// <summary>
        /// Draws one link's outline from its region polyline. The nodes attached to the link are
        /// drawn before it and its elevation breakpoint nodes after it, so breakpoints end up on
        /// top. A link missing either end node is skipped entirely.
        /// </summary>
        private void DrawLink(Graphics g, cLink link, bool is_selected = false)
        {
            if (link.StartNode != null && link.EndNode != null)
            {
                int count = 0;
                // A null list and an empty list both skip the node loop.
                List<cNode> nodelist = link.ConnectedNode_GetList();
                if (nodelist != null && nodelist.Count > 0)
                {
                    count = nodelist.Count;
                    for (int i = 0; i < count; i++)
                    {
                        DrawNode(g, nodelist[i]);
                    }
                }
                // The region polyline is in meters. Each point goes to 10 mm units and then to
                // pixels, keeping the polyline's order.
                List<PointF> pointlist = link.GetRegionPolyline();
                Point[] pl = new Point[pointlist.Count];
                int ix = 0, iy = 0;
                float mm10x = 0.0f, mm10y = 0.0f;
                count = pointlist.Count;
                for (int i = 0; i < count; i++)
                {
                    RecalculateMetersTo10MM(pointlist[i].X, pointlist[i].Y, ref mm10x, ref mm10y);
                    RecalculateUnitsToPixels(mm10x, mm10y, ref ix, ref iy);
                    pl[i].X = ix;
                    pl[i].Y = iy;
                }
                // Logical connections and reaches use only the first two polyline points, so their
                // polylines need at least two.
                if (link.Type == eLinkType.LogicalConnection)
                {
                    if (is_selected == true)
                    {
                        g.DrawLine(System.Drawing.Pens.Red, pl[0].X, pl[0].Y, pl[1].X, pl[1].Y);
                    }
                    else
                    {
                        g.DrawLine(System.Drawing.Pens.Black, pl[0].X, pl[0].Y, pl[1].X, pl[1].Y);
                    }
                }
                else if (link.Type == eLinkType.Duct
                    || link.Type == eLinkType.HouseConnection
                    )
                {
                    // Duct and house-connection polylines are split at their midpoint, and each
                    // half is drawn as an open chain, so the segments joining the halves are not
                    // drawn. With 8 points, count is 4 and the loops draw 0-1, 1-2, 2-3 and 4-5,
                    // 5-6, 6-7. With 7 points, count is 3, and the segment between points 2 and 3
                    // is also left out.
                    count = pl.Count() / 2;
                    if (is_selected == true)
                    {
                        for (int i = 0; i < count - 1; i++)
                        {
                            g.DrawLine(System.Drawing.Pens.Red, pl[i].X, pl[i].Y, pl[i + 1].X, pl[i + 1].Y);
                        }
                        for (int i = count; i < pl.Count() - 1; i++)
                        {
                            g.DrawLine(System.Drawing.Pens.Red, pl[i].X, pl[i].Y, pl[i + 1].X, pl[i + 1].Y);
                        }
                    }
                    else
                    {
                        for (int i = 0; i < count - 1; i++)
                        {
                            g.DrawLine(System.Drawing.Pens.Black, pl[i].X, pl[i].Y, pl[i + 1].X, pl[i + 1].Y);
                        }
                        for (int i = count; i < pl.Count() - 1; i++)
                        {
                            g.DrawLine(System.Drawing.Pens.Black, pl[i].X, pl[i].Y, pl[i + 1].X, pl[i + 1].Y);
                        }
                    }
                }
                else if (link.Type == eLinkType.Reach)
                {
                    // A reach gets no outline of its own; only its selection is shown, as a red
                    // segment between the first two points.
                    if (is_selected == true)
                    {
                        g.DrawLine(System.Drawing.Pens.Red, pl[0].X, pl[0].Y, pl[1].X, pl[1].Y);
                    }
                }

                // Breakpoints are fetched here with the flags false, true, while DrawNodeTable
                // calls the same helper with true, false.
                nodelist = sellaTiaLPMain.ListOfNodesFromLinkElevationDirectionalBreakpoints(link, false, true);
                if (nodelist != null && nodelist.Count > 0)
                {
                    count = nodelist.Count;
                    for (int i = 0; i < count; i++)
                    {
                        DrawNode(g, nodelist[i]);
                    }
                }
            }
        }

        /// <summary>
        /// Labels every link in m_LongitudinalSectionDefinition in list order. One scaled font is
        /// shared by all labels and disposed once they are drawn.
        /// </summary>
        private void DrawLinkLabelDirectly(Graphics g)
        {
            int num_of_links_in_reach = m_LongitudinalSectionDefinition.Count;
            Font name_font = GetFontInProperSize(m_Settings.LinkTableTextFont);

            for (int i = 0; i < num_of_links_in_reach; i++)
            {
                DrawLinkDirectLabel(g, name_font, m_LongitudinalSectionDefinition[i]);
            }

            name_font.Dispose();
        }

        /// <summary>
        /// Draws the direct label of one link when its link type enables it, the configured link
        /// table exists, and the table yields non-empty text. The anchor is the midpoint of two
        /// pixel-converted polyline points. It is optionally rotated along the link and then
        /// shifted by a scaled offset.
        /// </summary>
        private void DrawLinkDirectLabel(Graphics g, System.Drawing.Font name_font, cLink link)
        {
            if (m_Settings.LinkTypeDirectLabel[link.Type].Show == true)
            {
                if (m_Def_LinkTables.ContainsKey(m_Settings.LinkTypeDirectLabel[link.Type].TableName) == true)
                {
                    string label_text = sellaTiaLPMain.GetLinkTableText(m_Def_LinkTables[m_Settings.LinkTypeDirectLabel[link.Type].TableName], link);
                    if (label_text.Length > 0)
                    {
                        List<PointF> point_list = link.GetRegionPolyline();
                        Point[] point_array = new Point[4];
                        int ix = 0;
                        int iy = 0;
                        int px = 0;
                        int py = 0;
                        float mm10x = 0.0f;
                        float mm10y = 0.0f;
                        // The first four polyline points are read for every link type, so the
                        // region polyline must have at least four points, even for logical
                        // connections that use only two.
                        for (int i = 0; i < 4; i++)
                        {
                            RecalculateMetersTo10MM(point_list[i].X, point_list[i].Y, ref mm10x, ref mm10y);
                            RecalculateUnitsToPixels(mm10x, mm10y, ref ix, ref iy);
                            point_array[i].X = ix;
                            point_array[i].Y = iy;
                        }
                        if (link.Type == eLinkType.LogicalConnection)
                        {
                            // For example, pixel points (100, 50) and (200, 70) give the anchor
                            // (150, 60); integer division drops any half pixel.
                            px = (point_array[0].X + point_array[1].X) / 2;
                            py = (point_array[0].Y + point_array[1].Y) / 2;
                        }
                        else
                        {
                            px = (point_array[2].X + point_array[3].X) / 2;
                            py = (point_array[2].Y + point_array[3].Y) / 2;
                        }
                        if (m_Settings.LinkTypeDirectLabel[link.Type].IsHorizontal == false)
                        {
                            // Moving the origin to the anchor before rotating makes the text turn
                            // about the anchor, and px and py become the origin of the rotated
                            // frame. The rotation uses the negated angle of the segment from point
                            // 0 to point 1.
                            g.TranslateTransform(px, py);
                            px = 0;
                            py = 0;
                            double angle = sellaTiaLPMain.GetAngle(point_array[0], point_array[1]);
                            g.RotateTransform((float)(-1.0 * angle));
                        }
                        // The shift is scaled by m_ScaleRate and truncated to whole pixels.
                        // Because it is added after any rotation, it moves along the rotated axes.
                        // A shift of (3, -5) at a rate of 2 adds (6, -10).
                        ix = (int)(m_ScaleRate * m_Settings.LinkTypeDirectLabel[link.Type].Shift.X);
                        iy = (int)(m_ScaleRate * m_Settings.LinkTypeDirectLabel[link.Type].Shift.Y);
                        px += ix;
                        py += iy;
                        // m_StandardBrush is shared, so its color is set here for each label from
                        // the link type's pen color.
                        m_StandardBrush.Color = m_Settings.LinkTypePen[link.Type].Color;
                        List<cVerticalText> list_of_text = null;
                        DrawStringLocalVersion( ref list_of_text, g, label_text, name_font, m_StandardBrush, px, py, m_Settings.LinkTypeDirectLabel[link.Type].Format);
                        if (m_Settings.LinkTypeDirectLabel[link.Type].IsHorizontal == false)
                        {
                            // ResetTransform restores the identity transform, not whatever
                            // transform the Graphics had before this call.
                            g.ResetTransform();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Fills one node table row by walking the section's node chain. The walk starts at the end
        /// node of the first section link and follows each node's incoming link back to that link's
        /// start node. For each node it draws the node, then, for non-dynamic tables, the nodes
        /// attached to the incoming link, then that link's breakpoints. A table hidden both
        /// statically and dynamically draws nothing.
        /// </summary>
        private void DrawNodeTable(Graphics g, cTable table, bool is_selected = false)
        {
            if (table.Show == true || table.ShowDynamic == true)
            {
                int px0 = 0, py0 = 0;
                int px1 = 0, py1 = 0;
                float mmx = 0, mmy = 0;

                // This StringFormat is passed to every item of the table, and DrawNodeTableText
                // changes its alignments. Later items therefore see the alignment left by earlier
                // ones.
                StringFormat sf = new StringFormat();
                sf.Alignment = table.TextAlignment;
                sf.LineAlignment = table.TextLineAlignment;
                Font table_font = GetFontInProperSize(m_Settings.NodeTableTextFont);

                // All table text is drawn with the shared m_StandardBrush, so its color is set
                // once here for this table.
                m_StandardBrush.Color = table.DisplayColor;

                cNode node_in = null;
                List<cNode> nodelist_of_node_in = null;
                List<cNode> nodelist_of_of_links_breakpoints = null;
                // Example: the section links chain N0 to N1 to N2, so the first link ends at N2
                // and the last starts at N0. The walk visits N2, N1 and N0, and stops once N0 is
                // drawn.
                node_in = m_LongitudinalSectionDefinition[0].EndNode;
                while (node_in != null )
                {
                    // The current node is drawn before the stop test, so the final node of the
                    // walk is drawn too.
                    DrawNodeTableItem(g, table, node_in, sf, table_font);
                    if (node_in.LinkIn != null)
                    {
                        // Reaching the last link's start node ends the walk, even if that node has
                        // an incoming link further on.
                        if (node_in != m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode)
                        {
                            if (table.IsDynamic == false)
                            {
                                nodelist_of_node_in = node_in.LinkIn.ConnectedNode_GetList();
                                if (nodelist_of_node_in != null && nodelist_of_node_in.Count > 0)
                                {
                                    int count1 = nodelist_of_node_in.Count;
                                    for (int i = 0; i < count1; i++)
                                    {
                                        DrawNodeTableItem(g, table, nodelist_of_node_in[i], sf, table_font);
                                    }
                                }
                            }
                            nodelist_of_of_links_breakpoints = sellaTiaLPMain.ListOfNodesFromLinkElevationDirectionalBreakpoints(node_in.LinkIn, true, false);
                            if (nodelist_of_of_links_breakpoints != null && nodelist_of_of_links_breakpoints.Count > 0)
                            {
                                int count1 = nodelist_of_of_links_breakpoints.Count;
                                for (int i = 0; i < count1; i++)
                                {
                                    DrawNodeTableItem( g, table, nodelist_of_of_links_breakpoints[i], sf, table_font);
                                }
                            }
                            // Steps one link back along the chain.
                            node_in = node_in.LinkIn.StartNode;
                        }
                        else
                        {
                            node_in = null;
                        }
                    }
                    else
                    {
                        node_in = null;
                    }
                }

                if (table.Show == true)
                {
                    if (table.DrawBoundary == true)
                    {
                        node_in = m_LongitudinalSectionDefinition[0].EndNode;
                        // Only the x of the meter conversion is used. The row's y comes from
                        // PageEdgeToZero.Y plus DisplayPosition, and the other edge subtracts
                        // DisplayHeight.
                        RecalculateMetersTo10MM(node_in.Stationing, m_GridRect.Bottom, ref mmx, ref mmy);
                        RecalculateUnitsToPixels(mmx, m_Settings.PageEdgeToZero.Y + table.DisplayPosition, ref px0, ref py0);

                        node_in = m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode;
                        RecalculateMetersTo10MM(node_in.Stationing, m_GridRect.Bottom, ref mmx, ref mmy);
                        RecalculateUnitsToPixels(mmx, m_Settings.PageEdgeToZero.Y + table.DisplayPosition - table.DisplayHeight, ref px1, ref py1);

                        // The frame spans in stationing from the first link's end node to the last
                        // link's start node.
                        g.DrawRectangle(m_StandardPen, px0, py0
                            , px1 - px0, py1 - py0);
                    }

 
                    // A caption is drawn only for a table with a non-empty display name.
                    if (table.DisplayName.Length > 0)
                    {
                        DrawTableCaption(g, table, m_Settings.NodeTableCaptionFont
                            , m_Settings.NodeTableCaptionAlignment
                            );
                    }
                }
                // The font and StringFormat created for this table are disposed here, after every
                // item has used them.
                table_font.Dispose();
                sf.Dispose();
            }
        }

        /// <summary>
        /// Draws one node's cell in a table row, but only for node types listed in table.Types.
        /// Plain tables get text values, or text plus the dynamic or non-dynamic layer. Graphic
        /// tables get a direction or extern-connection glyph; any other graphic style draws
        /// nothing.
        /// </summary>
        private void DrawNodeTableItem( Graphics g, cTable table, cNode node, StringFormat sf, System.Drawing.Font table_font)
        {
            if (table.Types.Contains((int)node.Type) )
            {
                // list_of_text2 stays null, so horizontal text goes straight to the Graphics.
                // list_of_text is taken from the row's vertical-text stripe, so vertical text is
                // collected there instead.
                List<cVerticalText> list_of_text2 = null;
                List<cVerticalText> list_of_text = null;

                    int px0 = 0;
                    int py0 = 0;
                    int px1 = 0;
                    int py1 = 0;
                    float mmx = 0, mmy = 0;
                    // px0 is the node's stationing in pixels. py0 and py1 are the row's two pixel
                    // edges, derived from DisplayPosition and from DisplayPosition minus
                    // DisplayHeight.
                    RecalculateMetersTo10MM(node.Stationing, m_GridRect.Bottom, ref mmx, ref mmy);
                    RecalculateUnitsToPixels(mmx, m_Settings.PageEdgeToZero.Y + table.DisplayPosition, ref px0, ref py0);
                    RecalculateUnitsToPixels(mmx, m_Settings.PageEdgeToZero.Y + table.DisplayPosition - table.DisplayHeight, ref px1, ref py1);

                    if (table.GraphicStyle == eTableGraphic.None)
                    {
                        if (table.TextIsHorizontal == false)
                        {
                            // Vertical text is collected per row in m_DictionaryOfVerticalText,
                            // keyed by the row's pixel y, py0. The stripe is created once per key
                            // with its own scaled font, and later items at the same py0 share it.
                            // The dictionary lookups below rely on this entry existing, which the
                            // same TextIsHorizontal test guarantees.
                            if (m_DictionaryOfVerticalText.ContainsKey(py0) == false)
                            {
                                cTextStripe ts = new cTextStripe(py0, py1, GetFontInProperSize(m_Settings.NodeTableTextFont));
                                m_DictionaryOfVerticalText.Add(py0, ts);
                            }
                        }
                        if (table.DrawBoundary == true)
                        {
                            if (table.TextIsHorizontal == false)
                            {
                                // Vertical tables get a tick line across the row at the node's
                                // stationing.
                                g.DrawLine(m_StandardPen, px0, py0, px1, py1);
                            }
                        }

                        float value_in = 0.0f;
                        float value_out = 0.0f;
                        // A true result means the table shows numeric incoming and outgoing values
                        // for this node; otherwise the table's text for the node is used.
                        if (sellaTiaLPMain.FillNodeTableValuesOfNode(table, node, ref value_in, ref value_out) == true)
                        {
                            if (table.Show == true)
                            {
                                if (table.TextIsHorizontal == false)
                                {
                                    list_of_text = m_DictionaryOfVerticalText[py0].list_of_text;
                                    // The text is centered in the row at (py1 + py0) / 2; for
                                    // example, edges 200 and 170 give 185.
                                    DrawNodeTableText(ref list_of_text, g, table, node, table_font, sf
                                        , px0, (py1 + py0) / 2
                                        , value_in, value_out, "");
                                    // The dynamic layer is skipped at the last section link's
                                    // start node and whenever either value is NaN.
                                    if (table.IsDynamic == true && node != m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode
                                        && (float.IsNaN(value_in) == false) && (float.IsNaN(value_out) == false)
                                        )
                                    {
                                        DrawNodeTableDynamicLayer(ref list_of_text, g, table, node, table_font, sf, value_in, value_out);
                                    }
                                }
                                else
                                {
                                    DrawNodeTableText(ref list_of_text2, g, table, node, table_font, sf
                                        , px0, (py1 + py0) / 2
                                        , value_in, value_out, "");
                                    if (table.IsDynamic == true && node != m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode
                                        && (float.IsNaN(value_in) == false) && (float.IsNaN(value_out) == false)
                                        )
                                    {
                                        DrawNodeTableDynamicLayer(ref list_of_text2, g, table, node, table_font, sf, value_in, value_out);
                                    }
                                }
                            }
                            else
                            {
                                // When only the dynamic view is on, no cell text is drawn and only
                                // the layer is added.
                                if (table.ShowDynamic == true && table.IsDynamic == true && node != m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode
                                      && (float.IsNaN(value_in) == false) && (float.IsNaN(value_out) == false)
                                    )
                                {
                                    DrawNodeTableDynamicLayer( ref list_of_text, g, table, node, table_font, sf, value_in, value_out);
                                }
                            }
                        }
                        else
                        {
                            if (table.Show == true)
                            {
                                string text_to_draw = "";
                                text_to_draw = sellaTiaLPMain.GetNodeTableText(table, node);
                                if (text_to_draw.Length > 0)
                                {
                                    if (table.TextIsHorizontal == false)
                                    {
                                        list_of_text = m_DictionaryOfVerticalText[py0].list_of_text;
                                        DrawNodeTableText(ref list_of_text, g, table, node, table_font, sf
                                            , px0, (py1 + py0) / 2
                                           , value_in, value_out, text_to_draw);
                                        // For text tables, the nodes attached to the incoming link
                                        // are written through the non-dynamic layer, again except
                                        // at the walk's final node.
                                        if (node != m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode
                                            )
                                        {
                                            DrawNodeTableNonDynamicLayer(ref list_of_text, g, table, node, table_font, sf);
                                        }
                                    }
                                    else
                                    {
                                        DrawNodeTableText(ref list_of_text2, g, table, node, table_font, sf
                                            , px0, (py1 + py0) / 2
                                            , value_in, value_out, text_to_draw);
                                        if (node != m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode
                                            )
                                        {
                                            DrawNodeTableNonDynamicLayer(ref list_of_text2, g, table, node, table_font, sf);
                                        }
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        if (table.GraphicStyle == eTableGraphic.NodeDirection)
                        {
                            DrawNodeTableGraphic_NodeDirections(g, table, node
                                , px0, py0
                                , px1, py1);
                        }
                        else if (table.GraphicStyle == eTableGraphic.NodeExternConnection)
                        {
                            DrawNodeTableGraphic_NodeExternConnections(g, table, node, table_font, sf
                                , px0, py0
                                , px1, py1);
                        }
                    }
            }
        }

        /// <summary>
        /// Writes a node's cell text or values at (px, py); vertical text rotates the Graphics by
        /// -90 degrees about that point. With a non-null list_of_text, text goes through
        /// DrawStringLocalVersion and values are stored as cVerticalText with the unrotated
        /// coordinates. With a null list, values are drawn directly in the current frame.
        /// </summary>
        private void DrawNodeTableText(ref List<cVerticalText>  list_of_text, Graphics g, cTable table, cNode node, System.Drawing.Font table_font, System.Drawing.StringFormat sf
            , int px, int py
            , float value_in, float value_out, string text_to_draw = "")
        {
            // Keeps the page coordinates before px and py are zeroed for the rotated frame;
            // collected entries use these.
            int py_for_text = py;
            int px_for_text = px;
            if (table.TextIsHorizontal == false)
            {
                g.TranslateTransform(px, py);
                px = 0;
                py = 0;
                g.RotateTransform((-1.0f) * 90);
            }
            // Non-empty text takes precedence over the numeric values, which are then ignored.
            if (text_to_draw.Length > 0)
            {
                if (list_of_text != null)
                {
                    DrawStringLocalVersion(ref list_of_text, g, text_to_draw, table_font, m_StandardBrush, px_for_text, py_for_text, sf);
                }
                else
                {
                    DrawStringLocalVersion(ref list_of_text, g, text_to_draw, table_font, m_StandardBrush, px, py, sf);
                }
            }
            else
            {
                SizeF size_of_text;
                // Equal values are written once, centered. NaN never equals NaN, so a pair of NaN
                // values takes the else branch, where both range tests fail and nothing is drawn.
                if (value_in == value_out)
                {
                    if (table.TextIsHorizontal == true)
                    {
                        if (table.Show == true && table.IsPartOfLongitudinalSection == true)
                        {
                            // These assignments persist in the shared StringFormat and affect
                            // later items of the same table.
                            if (sf.Alignment != StringAlignment.Center)
                            {
                                sf.Alignment = StringAlignment.Center;
                            }
                            if (sf.LineAlignment != StringAlignment.Center)
                            {
                                sf.LineAlignment = StringAlignment.Center;
                            }
                        }
                    }
                    else
                    {
                        sf.Alignment = StringAlignment.Center;
                        sf.LineAlignment = StringAlignment.Center;
                    }

                    // A value is drawn only when strictly inside (MinValue, MaxValue); a value
                    // equal to either bound is hidden.
                    if (table.MinValue < value_in && value_in < table.MaxValue)
                    {
                        if (list_of_text != null)
                        {
                            // A collected entry stores its width as the measured text height minus
                            // 2, measured with GenericTypographic. For example, a height of 14.6
                            // gives 12.6.
                            cVerticalText vt = new cVerticalText(string.Format(table.DisplayFormat, value_in), px_for_text, py_for_text, sf, m_StandardBrush);
                            size_of_text = g.MeasureString(vt.text, table_font, 0, StringFormat.GenericTypographic);
                            vt.width = size_of_text.Height - 2;
                            list_of_text.Add(vt);
                        }
                        else
                        {
                            g.DrawString(string.Format(table.DisplayFormat, value_in), table_font,
                                m_StandardBrush, px, py, sf);
                        }
                    }
                }
                else
                {
                    // Different values are split: the incoming value is aligned Near and the
                    // outgoing value Far. Horizontal text uses Alignment. Vertical text uses
                    // LineAlignment, which under the -90 degree rotation runs along the page's x.
                    if (table.TextIsHorizontal == true)
                    {
                        sf.Alignment = StringAlignment.Near;
                    }
                    else
                    {
                        sf.LineAlignment = StringAlignment.Near;
                    }

                    if (table.MinValue < value_in && value_in < table.MaxValue)
                    {
                        if (list_of_text != null)
                        {
                        cVerticalText vt = new cVerticalText(string.Format(table.DisplayFormat, value_in), px_for_text, py_for_text, sf, m_StandardBrush);
                        size_of_text = g.MeasureString(vt.text, table_font, 0, StringFormat.GenericTypographic);
                        vt.width = size_of_text.Height - 2;
                        list_of_text.Add(vt);
                        }
                        else
                        {
                            g.DrawString( string.Format( table.DisplayFormat, value_in), table_font, 
                                m_StandardBrush, px, py, sf);
                        }
                    }

                    if (table.TextIsHorizontal == true)
                    {
                        sf.Alignment = StringAlignment.Far;
                    }
                    else
                    {
                        sf.LineAlignment = StringAlignment.Far;
                    }

                    if (table.MinValue < value_out && value_out < table.MaxValue)
                    {
                        if (list_of_text != null)
                        {
                        // The outgoing entry is stored one pixel left of the incoming one.
                        cVerticalText vt = new cVerticalText(string.Format(table.DisplayFormat, value_out), px_for_text - 1, py_for_text, sf, m_StandardBrush);
                        size_of_text = g.MeasureString(vt.text, table_font, 0, StringFormat.GenericTypographic);
                        vt.width = size_of_text.Height - 2;
                        list_of_text.Add(vt);
                        }
                        else
                        {
                            g.DrawString(string.Format(table.DisplayFormat, value_out), table_font,
                                m_StandardBrush, px, py, sf);
                        }
                    }
                }
            }

            // Drops the rotation; this also clears any transform the caller had set.
            if (table.TextIsHorizontal == false)
            {
                g.ResetTransform();
            }
        }

        /// <summary>
        /// Draws the table's value line for the node's incoming link with table.DrawPen, in
        /// (stationing, value) space. The line runs from the node's region edge at value_in,
        /// through the link's attached nodes, to the link start node's region at the link's
        /// outgoing value. When the table is shown, the attached nodes also get their tick and cell
        /// text.
        /// </summary>
        private void DrawNodeTableDynamicLayer(ref List<cVerticalText> list_of_text, Graphics g, cTable table, cNode node, 
            Font table_font, 
            StringFormat sf, 
            float value_in, float value_out)
        {
            List<PointF> station_list = new List<PointF>();
            PointF start_point = new PointF();
            // Region point 2 is used when the node's region has more than two points, otherwise
            // point 1, so the region must have at least two points.
            if (node.Region.Count > 2)
            {
                start_point = new PointF(node.Region[2].X, value_in);
            }
            else
            {
                start_point = new PointF(node.Region[1].X, value_in);
            }
            station_list.Add(start_point);
            if (node.LinkIn != null)
            {
                // value_in and value_out are by-value parameters. Overwriting them with the link's
                // values, and then with each attached node's values, does not reach the caller.
                if (sellaTiaLPMain.FillNodeTableValuesOfLink(table, node.LinkIn, ref value_in, ref value_out) == true)
                {

                    // The end x is taken from point 1 of the link start node's region.
                    PointF pf_end = new PointF(node.LinkIn.StartNode.Region[1].X, value_out);
                    List<cNode> nodelist = node.LinkIn.ConnectedNode_GetList();
                    if (nodelist != null && nodelist.Count > 0)
                    {
                        int count1 = nodelist.Count;
                        int px0 = 0, py0 = 0, px1 = 0, py1 = 0;
                        float mmx = 0.0f, mmy = 0.0f;
                        for (int i = 0; i < count1; i++)
                        {
                            if (table.Types.Contains((int)nodelist[i].Type) == true)
                            {
                                if (sellaTiaLPMain.FillNodeTableValuesOfNode(table, nodelist[i], ref value_in, ref value_out) == true)
                                {
                                    PointF pfX = new PointF(nodelist[i].Stationing, value_out);
                                    // Only stations strictly between the start and end x are kept,
                                    // so if the end lies at a smaller x than the start, no
                                    // attached node enters the line. For a node with different
                                    // values, the outgoing value is added before the incoming one
                                    // at the same stationing, which gives a vertical step. Both
                                    // points share the stationing, so one range test serves both.
                                    if (start_point.X < pfX.X && pfX.X < pf_end.X)
                                    {
                                        station_list.Add(pfX);
                                    }
                                    if (value_in.Equals(value_out) == false)
                                    {
                                        PointF pfY = new PointF(nodelist[i].Stationing, value_in);
                                        if (start_point.X < pfY.X && pfX.X < pf_end.X)
                                        {
                                            station_list.Add(pfY);
                                        }
                                    }

                                    if (table.Show == true)
                                    {
                                        RecalculateMetersTo10MM(nodelist[i].Stationing, m_GridRect.Bottom, ref mmx, ref mmy);
                                        RecalculateUnitsToPixels(mmx, m_Settings.PageEdgeToZero.Y + table.DisplayPosition, ref px0, ref py0);
                                        RecalculateUnitsToPixels(mmx, m_Settings.PageEdgeToZero.Y + table.DisplayPosition - table.DisplayHeight, ref px1, ref py1);
                                        if (table.DrawBoundary == true)
                                        {
                                            if (table.TextIsHorizontal == false)
                                            {
                                                g.DrawLine(m_StandardPen, px0, py0, px1, py1);
                                            }
                                        }
                                        DrawNodeTableText(ref list_of_text, g, table, nodelist[i], table_font, sf
                                            , px0, (py1 + py0) / 2
                                            , value_in, value_out, ""
                                            );
                                    }
                                }
                            }
                        }
                    }
                    // The end point is appended only when the link's values were found. Without
                    // them the list holds just the start point, and no line is drawn.
                    station_list.Add(pf_end);
                }
            }
            if (station_list.Count > 0)
            {
                int ix = 0;
                int iy = 0;
                int ix2 = 0;
                int iy2 = 0;
                float mmx = 0.0f, mmy = 0.0f;
                // Draws consecutive segments; each point's stationing and value are converted like
                // meters to 10 mm units and then to pixels. A single point gives no segment.
                for (int i = 0, count = station_list.Count - 1; i < count; i++)
                {
                    RecalculateMetersTo10MM(station_list[i].X, station_list[i].Y, ref mmx, ref mmy);
                    RecalculateUnitsToPixels(mmx, mmy, ref ix, ref iy);
                    RecalculateMetersTo10MM(station_list[i + 1].X, station_list[i + 1].Y, ref mmx, ref mmy);
                    RecalculateUnitsToPixels(mmx, mmy, ref ix2, ref iy2);
                    // When IsThereChangeOfStationingReferencePlanePoint holds at the node, the
                    // first segment's end y is recomputed with the start point's stationing and
                    // the second point's value, while its end x is kept. This matters only where
                    // the y conversion depends on stationing.
                    if (
                        i == 0 &&
                        IsThereChangeOfStationingReferencePlanePoint(node.Stationing) == true
                       )
                    {
                        int saved_ix2 = ix2;
                        RecalculateMetersTo10MM(station_list[i].X, station_list[i + 1].Y, ref mmx, ref mmy);
                        RecalculateUnitsToPixels(mmx, mmy, ref ix2, ref iy2);
                        ix2 = saved_ix2;
                    }
                    g.DrawLine(table.DrawPen, ix, iy, ix2, iy2);
                }
            }
        }

        /// <summary>
        /// Writes the table text of each node attached to the node's incoming link, for types in
        /// table.Types with non-empty text. Each gets a row tick when the table is vertical with a
        /// boundary. NaN values are passed because non-empty text is drawn instead of values.
        /// </summary>
        private void DrawNodeTableNonDynamicLayer(ref List<cVerticalText> list_of_text, Graphics g, cTable table, cNode node, Font table_font, StringFormat sf)
        {
            if (node.LinkIn != null)
            {
                List<cNode> nodelist = node.LinkIn.ConnectedNode_GetList();
                if (nodelist != null && nodelist.Count > 0)
                {
                    int count1 = nodelist.Count;
                    int px0 = 0, py0 = 0, px1 = 0, py1 = 0;
                    float mmx = 0.0f, mmy = 0.0f;
                    for (int i = 0; i < count1; i++)
                    {
                        if (table.Types.Contains((int)nodelist[i].Type) == true)
                        {
                            string text_to_draw = sellaTiaLPMain.GetNodeTableText(table, nodelist[i]);
                            if (text_to_draw.Length > 0)
                            {
                                RecalculateMetersTo10MM(nodelist[i].Stationing, m_GridRect.Bottom, ref mmx, ref mmy);
                                RecalculateUnitsToPixels(mmx, m_Settings.PageEdgeToZero.Y + table.DisplayPosition, ref px0, ref py0);
                                RecalculateUnitsToPixels(mmx, m_Settings.PageEdgeToZero.Y + table.DisplayPosition - table.DisplayHeight, ref px1, ref py1);
                                if (table.DrawBoundary == true)
                                {
                                    if (table.TextIsHorizontal == false)
                                    {
                                        g.DrawLine(m_StandardPen, px0, py0, px1, py1);
                                    }
                                }
                                DrawNodeTableText(ref list_of_text, g, table, nodelist[i], table_font, sf
                                , px0, (py1 + py0) / 2
                                , float.NaN, float.NaN, text_to_draw
                                );
                            }
                        }
                    }

                }

            }
        }

        /// <summary>
        /// Draws a glyph in the node's column: the node symbol at the row's center, with radial
        /// stubs and arrowheads for the incoming link, the outgoing link and every other connected
        /// link. Angles are taken relative to the incoming link, which is always drawn toward +x.
        /// </summary>
        private void DrawNodeTableGraphic_NodeDirections(Graphics g, cTable table, cNode node, int px0, int py0, int px1, int py1)
        {
            PointF center = new PointF(px0, (py0 + py1) / 2);
            PointF shift = new PointF();
            PointF intersection = new PointF();
            // The radius is half the row height and the symbol size a third of the radius. A
            // 30-pixel row gives radius 15 and a 5-pixel symbol; because of integer division, a
            // 31-pixel row also gives radius 15.
            int radius_pixels = Math.Abs((py1 - py0) / 2);
            float hPen_width = radius_pixels / 3f;
            // The symbol is centered on center; shapes other than circle and rectangle get no
            // symbol.
            RectangleF rectf = new RectangleF(center.X - hPen_width / 2, center.Y - hPen_width / 2, hPen_width, hPen_width);
            if (node.Shape == eShape.Circle)
            {
                g.DrawEllipse(m_StandardPen, rectf);
            }
            else if (node.Shape == eShape.Rectangle)
            {
                g.DrawRectangle(m_StandardPen, rectf.X, rectf.Y, rectf.Width, rectf.Height);
            }

            double angle1 = 0.0;
            double angle2 = 0.0;
            cPoint3D point_in = new cPoint3D();
            cPoint3D point_center = new cPoint3D();
            point_center.x = node.X;
            point_center.y = node.Y;
            if (node.LinkIn != null)
            {
                point_in.x = node.LinkIn.StartNode.X;
                point_in.y = node.LinkIn.StartNode.Y;
                angle2 = sellaTiaLPMain.AngleOfLine_Smernice(point_in, point_center);

                shift.X = center.X + radius_pixels;
                shift.Y = center.Y;
                // Each stub runs from its outer end to the point half a symbol size from the
                // center, which is the symbol's edge.
                intersection = sellaTiaLPMain.PointOnLineSegmentByDistance(center, shift, hPen_width / 2);
                g.DrawLine(m_StandardPen, shift.X, shift.Y, intersection.X, intersection.Y);

                // sellaTiaLPMain.DataReversed flips the arrow. Normally the incoming arrow points
                // at the symbol and stops at its edge; when reversed, it points out to the stub
                // end.
                if (sellaTiaLPMain.DataReversed == false)
                {
                    DrawArrowhead(g, m_StandardPen, shift, center, hPen_width, hPen_width / 2);
                }
                else
                {
                    DrawArrowhead(g, m_StandardPen, center, shift, hPen_width, 0);
                }
            }
            else
            {
                angle2 = double.NaN;
            }

            if (node.LinkOut != null)
            {
                point_in.x = node.LinkOut.EndNode.X;
                point_in.y = node.LinkOut.EndNode.Y;
                angle1 = sellaTiaLPMain.AngleOfLine_Smernice(point_in, point_center);
                if (double.IsNaN(angle2) == true)
                {
                    // Without an incoming link, angle2 is set so the outgoing link's relative
                    // angle is 180, which places it toward -x. With an incoming link, angle2 = 90
                    // and an outgoing angle of 30 give angle1 = 60 degrees.
                    angle2 = 180.0 + angle1;
                }
                angle1 = angle2 - angle1;

                // The relative angle, in degrees, becomes a stub end on the circle. Pixel y grows
                // downward in GDI+ by default, so a positive sine places the stub below center.
                shift.X = center.X + (float)(radius_pixels * Math.Cos(angle1 * Math.PI / 180.0));
                shift.Y = center.Y + (float)(radius_pixels * Math.Sin(angle1 * Math.PI / 180.0));
                intersection = sellaTiaLPMain.PointOnLineSegmentByDistance(center, shift, hPen_width / 2);
                g.DrawLine(m_StandardPen, shift.X, shift.Y, intersection.X, intersection.Y);

                if (sellaTiaLPMain.DataReversed == false)
                {
                    DrawArrowhead(g, m_StandardPen, center, shift, hPen_width, 0);
                }
                else
                {
                    DrawArrowhead(g, m_StandardPen, shift, center, hPen_width, hPen_width / 2);
                }
            }

            List<cLink> linklist = node.ConnectedLink_GetList();
            if (linklist != null && linklist.Count > 0)
            {
                int count1 = linklist.Count;
                for (int i = 0; i < count1; i++)
                {
                    // For each connected link, the far endpoint gives the direction. The arrow
                    // points out of the symbol when the node starts the link and into it when the
                    // node ends it.
                    if (node == linklist[i].StartNode)
                    {
                        point_in.x = linklist[i].EndNode.X;
                        point_in.y = linklist[i].EndNode.Y;
                    }
                    else if (node == linklist[i].EndNode)
                    {
                        point_in.x = linklist[i].StartNode.X;
                        point_in.y = linklist[i].StartNode.Y;
                    }
                    angle1 = sellaTiaLPMain.AngleOfLine_Smernice(point_in, point_center);
                    angle1 = angle2 - angle1;

                    shift.X = center.X + (float)(radius_pixels * Math.Cos(angle1 * Math.PI / 180.0));
                    shift.Y = center.Y + (float)(radius_pixels * Math.Sin(angle1 * Math.PI / 180.0));
                    intersection = sellaTiaLPMain.PointOnLineSegmentByDistance(center, shift, hPen_width / 2);
                    g.DrawLine(m_StandardPen, shift.X, shift.Y, intersection.X, intersection.Y);

                    if (node == linklist[i].StartNode)
                    {
                        DrawArrowhead(g, m_StandardPen, center, shift, hPen_width, 0);
                    }
                    else if (node == linklist[i].EndNode)
                    {
                        DrawArrowhead(g, m_StandardPen, shift, center, hPen_width, hPen_width / 2);
                    }
                }
            }
        }

        /// <summary>
        /// Draws an open arrowhead on the line from p_start to p_end, with its tip
        /// distance_from_end back from p_end and its base length further back. The wings are the
        /// unit direction rotated to either side and scaled by length/2. They are added to the base
        /// point Arr2 and then pulled halfway toward the tip.
        /// </summary>
        private void DrawArrowhead(Graphics g, Pen hPen, System.Drawing.PointF p_start, System.Drawing.PointF p_end, float length, float distance_from_end = 0.0f)
        {
            System.Drawing.PointF PointUnitvector = sellaTiaLPMain.UnitVector_PointF(p_start, p_end);
            System.Drawing.PointF[] hArrowPoints = null;
            // For the direction (1, 0) and length 4, arX = -2 and arY = 2. The first wing is then
            // Arr2 + (-2, 2) and the third Arr2 + (-2, -2), symmetric about the line.
            float arX = (float)((-PointUnitvector.Y - PointUnitvector.X) * (length / 2));
            float arY = (float)((PointUnitvector.X - PointUnitvector.Y) * (length / 2));
            System.Drawing.PointF Arr1 = sellaTiaLPMain.PointOnLineSegmentByDistance(p_end, p_start, distance_from_end);
            System.Drawing.PointF Arr2 = sellaTiaLPMain.PointOnLineSegmentByDistance(p_end, p_start, distance_from_end + length);
            hArrowPoints = new System.Drawing.PointF[] { new System.Drawing.PointF(Arr2.X + arX, Arr2.Y + arY), Arr1,
		                                            new System.Drawing.PointF(Arr2.X - arY, Arr2.Y + arX)};
            // Averaging each wing with the tip halves its reach.
            hArrowPoints[0].X = (hArrowPoints[0].X + Arr1.X) / 2;
            hArrowPoints[0].Y = (hArrowPoints[0].Y + Arr1.Y) / 2;
            hArrowPoints[2].X = (hArrowPoints[2].X + Arr1.X) / 2;
            hArrowPoints[2].Y = (hArrowPoints[2].Y + Arr1.Y) / 2;
            // Drawn as an open polyline, wing to tip to wing; the head is not filled.
            g.DrawLines(hPen, hArrowPoints);
        }
        #endregion
    }
}
