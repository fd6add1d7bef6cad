/*
 * Writes the DXF form of the long profile's node-table markers, its collected vertical texts, its
 * link tables, table captions and the numbered legend, appending every entity to one StringBuilder
 * passed by ref; it also runs the sewer data check. The link-table writers walk the section
 * backwards. They start at the EndNode of the first m_LongitudinalSectionDefinition entry and
 * follow LinkIn until they pass the definition's last entry or reach a node without an incoming
 * link. Neighbouring segments with equal text merge into one cell. Text too wide for its cell
 * becomes a number and is added to m_LegendOfLinkTableText, so DXF_DrawLinkTableLegend lists only
 * entries added before it runs.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Linq;
using sellaTia.LongProfile;

namespace sellaTia.LongProfile
{
    internal partial class sellaTiaLPCanvas
    {
        // =====================================================================
        // DXF NodeTable methods
        // =====================================================================

        private void DXF_DrawNodeTableGraphic_NodeExternConnections(ref System.Text.StringBuilder dxf_sb, cTable table, cNode node, Font table_font, StringFormat sf, PointF p0, PointF p1, string line_type, float thickness, int color_index)
        {
            // Draws one node's external-connection marker: a line from p0 to p1 and two wide
            // arrows centred at p0's X, halfway between the two Y values. The node's table text is
            // then placed at the first arrow, the second arrow or p1, depending on where the node
            // sits in the section. Text is written only through DXF_DrawNodeTableText;
            // list_of_text is passed to it as null.
            string text;
            bool I_Did_Draw;
            List<cVerticalText> list_of_text;
            PointF[] wide_flow_arrow_drawing;
            float arrow_half_width;
            PointF arrow_position;
            List<PointF> arrow_vertices;

            text = sellaTiaLPMain.GetNodeTableText(table, node);
            // I_Did_Draw starts true and is cleared only for non-empty text. For a node whose
            // table text is empty, the method therefore writes nothing at all, not even the line
            // or the arrows.
            I_Did_Draw = true;
            if (text.Length > 0)
            {
                I_Did_Draw = false;
            }
            if (!I_Did_Draw)
            {
                list_of_text = null;
                wide_flow_arrow_drawing = null;
                // The arrow size follows the vertical span of the marker. For example, p0.Y = 10
                // and p1.Y = 30 give a half width of 20 / 4 = 5 and an arrow centre at Y = 20 on
                // p0's X.
                arrow_half_width = Math.Abs(p1.Y - p0.Y) / 4F;
                arrow_position = new PointF(p0.X, (p0.Y + p1.Y) / 2F);
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p0.X, p0.Y, p1.X, p1.Y, "NodeTable", false, line_type, thickness, color_index);
                // FillWideArrowDrawingArray fills the shared vertex array; its bool argument
                // selects which of the two arrows is produced. Vertex index 3 of whichever arrow
                // was filled last serves as the text anchor below, so the array needs at least
                // four points.
                FillWideArrowDrawingArray(ref wide_flow_arrow_drawing, arrow_position, arrow_half_width, true);
                arrow_vertices = wide_flow_arrow_drawing.ToList<PointF>();
                sellaTiaLPDXF.GetEntity_POLYLINE(ref dxf_sb, arrow_vertices, "NodeTable", true, false, line_type, thickness, color_index);
                // The text is drawn at most once. At the last section link's start node it is
                // anchored near the first arrow; I_Did_Draw is then set so that no later placement runs.
                if (!I_Did_Draw && object.ReferenceEquals(node, m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode))
                {
                    sf.Alignment = StringAlignment.Near;
                    DXF_DrawNodeTableText(ref list_of_text, ref dxf_sb, table, node, table_font, sf, wide_flow_arrow_drawing[3].X, wide_flow_arrow_drawing[3].Y, 0F, 0F, text);
                    I_Did_Draw = true;
                }
                // The second arrow overwrites the same array. The Far placement further down
                // therefore anchors on vertex 3 of this second arrow, not the first.
                FillWideArrowDrawingArray(ref wide_flow_arrow_drawing, arrow_position, arrow_half_width, false);
                arrow_vertices = wide_flow_arrow_drawing.ToList<PointF>();
                sellaTiaLPDXF.GetEntity_POLYLINE(ref dxf_sb, arrow_vertices, "NodeTable", true, false, line_type, thickness, color_index);
                // This is reached only when the node was not the last entry's start node, so at
                // most one of the three placements runs.
                if (!I_Did_Draw)
                {
                    // This node is the walk origin used by the link-table writers: the end node of
                    // the first definition entry. Its text is right-aligned on the second arrow,
                    // and the return skips the centred fallback.
                    if (object.ReferenceEquals(node, m_LongitudinalSectionDefinition[0].EndNode))
                    {
                        sf.Alignment = StringAlignment.Far;
                        DXF_DrawNodeTableText(ref list_of_text, ref dxf_sb, table, node, table_font, sf, wide_flow_arrow_drawing[3].X, wide_flow_arrow_drawing[3].Y, 0F, 0F, text);
                        return;
                    }
                    // Any other node gets its text centred on p1, the far end of the connector
                    // line.
                    sf.Alignment = StringAlignment.Center;
                    DXF_DrawNodeTableText(ref list_of_text, ref dxf_sb, table, node, table_font, sf, p1.X, p1.Y, 0F, 0F, text);
                }
            }
        }

        // =====================================================================
        // DXF VerticalTextDictionary
        // =====================================================================

        private void DXF_DrawVerticalTextDictionary(ref System.Text.StringBuilder dxf_sb)
        {
            // Writes every collected vertical text stripe as DXF TEXT on the NodeTable layer. The
            // line type and thickness come from m_StandardPen; each text's colour comes from its
            // own brush. Stripe 0 keeps each entry's py_original as its Y, while every other
            // stripe writes all its entries on one shared row at the stripe's py.
            string linetype;
            float thickness;
            int colours_index;
            int argb;
            float dxf_text_angle;
            int count;
            float dxf_vertical_position;
            cVerticalText vt;

            // With an empty dictionary, nothing is written and the pen style is never read.
            if (m_DictionaryOfVerticalText.Count > 0)
            {
                linetype = "";
                thickness = 0F;
                argb = 0;
                colours_index = 0;
                sellaTiaLPDXF.GetPenStyleCharacteristics(m_StandardPen, ref linetype, ref thickness, ref argb);
                count = 0;
                dxf_vertical_position = 0F;
                // Every text written here is rotated 90 degrees, so the stored px runs along the
                // profile and the Y value sets the row.
                dxf_text_angle = 90F;
                vt = null;
                foreach (KeyValuePair<int, cTextStripe> kvp in m_DictionaryOfVerticalText)
                {
                    // Stripes with no text are skipped and AlignTextByPosition is not called on
                    // them.
                    if (kvp.Value.list_of_text.Count > 0)
                    {
                        // AlignTextByPosition runs on the stripe before its positions are read, so
                        // the px values written below are the ones it leaves.
                        kvp.Value.AlignTextByPosition();
                        // Key 0 is the only stripe whose entries keep individual heights; for all
                        // other keys, the stripe's py overrides each entry's own Y.
                        if (kvp.Key == 0)
                        {
                            count = kvp.Value.list_of_text.Count;
                            for (int j = 0; j < count; j++)
                            {
                                vt = kvp.Value.list_of_text[j];
                                // Each entry's brush is cast to SolidBrush to get its colour, so
                                // any other brush type throws InvalidCastException here.
                                colours_index = sellaTiaLPDXF.GetACIFromColor(((SolidBrush)vt.b).Color);
                                sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, new PointF(vt.px, vt.py_original), "NodeTable", vt.text, kvp.Value.f.Size, dxf_text_angle, vt.sf.Alignment, vt.sf.LineAlignment, false, linetype, thickness, colours_index);
                            }
                        }
                        else
                        {
                            dxf_vertical_position = kvp.Value.py;
                            count = kvp.Value.list_of_text.Count;
                            for (int j = 0; j < count; j++)
                            {
                                vt = kvp.Value.list_of_text[j];
                                colours_index = sellaTiaLPDXF.GetACIFromColor(((SolidBrush)vt.b).Color);
                                sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, new PointF(vt.px, dxf_vertical_position), "NodeTable", vt.text, kvp.Value.f.Size, dxf_text_angle, vt.sf.Alignment, vt.sf.LineAlignment, false, linetype, thickness, colours_index);
                            }
                        }
                    }
                }
            }
        }

        // =====================================================================
        // DXF LinkTable methods
        // =====================================================================

        private void DXF_DrawLinkTable(ref System.Text.StringBuilder dxf_sb, cTable table)
        {
            // Writes one link table if table.Show is set, choosing one of three cell builders and
            // then the caption. Area-style tables take precedence. Otherwise a table whose only
            // attribute key is "link_computed_slope" gets the breakpoint-aware slope builder, and
            // every other table gets the per-link builder. Boundary rectangles receive the pen's
            // argb value in their colour slot; texts receive the ACI of table.DisplayColor.
            string linetype;
            float thickness;
            int colours_index;
            int argb;
            int text_colour_index;
            StringFormat sf;

            if (table.Show)
            {
                linetype = "";
                thickness = 0F;
                argb = 0;
                colours_index = 0;
                sellaTiaLPDXF.GetPenStyleCharacteristics(m_StandardPen, ref linetype, ref thickness, ref argb);
                // The builders read only Alignment and LineAlignment from this StringFormat. It is
                // disposed after the caption, once all three possible callers are done with it.
                sf = new StringFormat();
                sf.Alignment = table.TextAlignment;
                sf.LineAlignment = table.TextLineAlignment;
                // m_StandardBrush is shared canvas state, and its colour is changed here to the
                // table colour. Later users of the brush see this value unless they set their own.
                m_StandardBrush.Color = table.DisplayColor;
                text_colour_index = sellaTiaLPDXF.GetACIFromColor(m_StandardBrush.Color);
                // An area-style table is handled here even if its only key is
                // "link_computed_slope".
                if (table.IsAreaStyle)
                {
                    DXF_DrawLinkTable_AreaStyle(ref dxf_sb, table, sf, linetype, thickness, argb, text_colour_index);
                }
                else if ((table.AttributeKeys.Count == 1) && (table.AttributeKeys[0].Equals("link_computed_slope")))
                {
                    DXF_DrawLinkTable_LinkComputedSlope(ref dxf_sb, table, sf, linetype, thickness, argb, text_colour_index);
                }
                else
                {
                    DXF_DrawLinkTable_NonAreaStyle(ref dxf_sb, table, sf, linetype, thickness, argb, text_colour_index);
                }
                // The caption is written for every shown table, whatever cell builder ran.
                DXF_DrawTableCaption(ref dxf_sb, table, "LinkTable", m_Settings.LinkTableCaptionFont, m_Settings.LinkTableCaptionAlignment);
                sf.Dispose();
            }
        }

        /// <summary>
        /// Builds slope cells that split a link at its elevation breakpoints. It first walks the
        /// section backwards, collecting one slope per segment into slopesList and the segment
        /// boundaries into stationingList, which always holds one more entry than slopesList; slope
        /// k spans stationingList[k] to stationingList[k+1]. It then merges neighbouring slopes
        /// whose formatted text is equal into one cell and writes the cells in walk order.
        /// </summary>
        private void DXF_DrawLinkTable_LinkComputedSlope(ref System.Text.StringBuilder dxf_sb, cTable table, StringFormat sf, string line_type, float thickness, int color_index, int color_text_index)
        {
            List<float> stationingList;
            List<float> slopesList;
            List<System.Drawing.PointF> pointsList;
            int count;
            float link_slope;
            PointF pt1, pt2;
            float px, py;
            object[] objs;
            float low_base_stationing;
            float high_stationing;
            string low_base_text;
            string desired_text;

            stationingList = new List<float>();
            slopesList = new List<float>();
            pointsList = null;
            count = 0;
            link_slope = 0F;
            cNode start_node = m_LongitudinalSectionDefinition[0].EndNode;
            // The first boundary is the walk origin's stationing; each slope added below appends
            // its far boundary after it.
            stationingList.Add(start_node.Stationing);
            cLink current = null;
            if (start_node != null)
            {
                current = start_node.LinkIn;
            }
            while (current != null) // backwards iteration
            {
                // If breakpoints exist, the link is split into segments between its end invert,
                // the breakpoints and its start invert. Otherwise a single slope is taken from the
                // link's "link_computed_slope" attribute.
                pointsList = current.GetElevationDirectionalBreakpoints();
                if ((pointsList != null) && (pointsList.Count > 0))
                {
                    // The invert is node Z minus the link depth at that end. The end node goes
                    // first because the walk runs from the end of each link towards its start.
                    PointF pt = new PointF(current.EndNode.Stationing, current.EndNode.Z - current.EndDepth);
                    pointsList.Insert(0, pt);
                    pt = new PointF(current.StartNode.Stationing, current.StartNode.Z - current.StartDepth);
                    pointsList.Add(pt);
                    count = pointsList.Count - 1;
                    for (int i = 0; i < count; i++)
                    {
                        if (Math.Abs(pointsList[i + 1].X - pointsList[i].X) > 0F)
                        {
                            // The slope is rise over the absolute horizontal distance, so its sign
                            // follows only the elevation change. For example, points (100, 5.0)
                            // then (80, 4.8) give (4.8 - 5.0) / 20 = -0.01, and the stationing 80
                            // is appended.
                            link_slope = (pointsList[i + 1].Y - pointsList[i].Y) / Math.Abs(pointsList[i + 1].X - pointsList[i].X);
                        }
                        else if (pointsList[i + 1].Y - pointsList[i].Y > 0F)
                        {
                            link_slope = float.MaxValue;
                        }
                        else if (pointsList[i + 1].Y - pointsList[i].Y < 0F)
                        {
                            link_slope = float.MinValue;
                        }
                        slopesList.Add(link_slope);
                        stationingList.Add(pointsList[i + 1].X);
                    }
                }
                else
                {
                    // A link without breakpoints contributes a single slope spanning up to its
                    // start node's stationing.
                    slopesList.Add((float)current.GetValueOfAttribute("link_computed_slope"));
                    stationingList.Add(current.StartNode.Stationing);
                }
                // going backwards
                if (current.StartNode.LinkIn != null)
                {
                    // The walk stops after the definition's last entry has been handled, even if
                    // that link's start node has an incoming link.
                    if (!object.ReferenceEquals(current, m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1]))
                    {
                        current = current.StartNode.LinkIn;
                    }
                    else
                    {
                        current = null;
                    }
                }
                else
                {
                    current = null;
                }
            }
            pt1 = default(PointF);
            pt2 = default(PointF);
            px = 0F;
            py = 0F;
            // The merge needs at least one walked link, because it reads slopesList[0] and
            // stationingList[1] before its loop. The first run starts with the first slope's text
            // and the first two boundaries.
            objs = new object[1] { slopesList[0] };
            low_base_stationing = stationingList[0];
            high_stationing = stationingList[1];
            low_base_text = sellaTiaLPMain.GetTableText(table, objs);
            count = slopesList.Count;
            // The loop closes a run only when the text changes. For example, texts A, A, B over
            // boundaries s0..s3 leave high at s2 when i = 2. The A cell is written from s0 to s2,
            // the new run starts at s2, and the B cell s2..s3 is written after the loop.
            for (int i = 0; i < count; i++)
            {
                objs[0] = slopesList[i];
                desired_text = sellaTiaLPMain.GetTableText(table, objs);
                if (!desired_text.Equals(low_base_text))
                {
                    // Only the converted X is used. The cell spans between the two stationings
                    // horizontally and occupies the table's band from PageEdgeToZero.Y +
                    // DisplayPosition down by DisplayHeight.
                    RecalculateMetersTo10MM(low_base_stationing, m_GridRect.Bottom, ref px, ref py);
                    pt1.X = px;
                    pt1.Y = m_Settings.PageEdgeToZero.Y + table.DisplayPosition;
                    RecalculateMetersTo10MM(high_stationing, m_GridRect.Bottom, ref px, ref py);
                    pt2.X = px;
                    pt2.Y = m_Settings.PageEdgeToZero.Y + table.DisplayPosition - table.DisplayHeight;
                    if (table.DrawBoundary)
                    {
                        sellaTiaLPDXF.GetEntity_RECT(ref dxf_sb, pt1, pt2, "LinkTable", false, line_type, thickness, color_index);
                    }
                    if (low_base_text.Length < 1)
                    {
                        low_base_text = table.EmptyText;
                    }
                    if (table.IsLengthSummary)
                    {
                        // With a length summary, the run length in stationing units is appended
                        // with two decimals. For example, text A over 50 to 80 becomes "A -
                        // 30.00".
                        low_base_text = string.Format("{0} - {1:n2}", low_base_text, high_stationing - low_base_stationing);
                    }
                    // Text narrower than the cell is centred in it. Otherwise the text goes to the
                    // shared legend and the cell shows the legend's new count, so the third
                    // overflowing text shows "3", matching the legend's "3:" entry.
                    if (sellaTiaLPMain.GetStringWidth(low_base_text, m_Settings.LinkTableTextFont) < (Math.Abs(pt1.X - pt2.X)))
                    {
                        sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, new PointF((pt1.X + pt2.X) / 2F, (pt1.Y + pt2.Y) / 2F), "LinkTable", low_base_text, m_Settings.LinkTableTextFont.Size, 0F, sf.Alignment, sf.LineAlignment, false, line_type, thickness, color_text_index);
                    }
                    else
                    {
                        m_LegendOfLinkTableText.Add(low_base_text);
                        sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, new PointF((pt1.X + pt2.X) / 2F, (pt1.Y + pt2.Y) / 2F), "LinkTable", m_LegendOfLinkTableText.Count.ToString(), m_Settings.LinkTableTextFont.Size, 0F, sf.Alignment, sf.LineAlignment, false, line_type, thickness, color_text_index);
                    }
                    // The new run starts where the closed one ended and takes the text that
                    // triggered the break.
                    low_base_text = desired_text;
                    low_base_stationing = high_stationing;
                }
                // high always moves to the far boundary of slope i, so the run's end is correct
                // whether or not a cell was just closed.
                high_stationing = stationingList[i + 1];
            }
            // The last open run is never closed inside the loop and is written here with the same
            // rules.
            RecalculateMetersTo10MM(low_base_stationing, m_GridRect.Bottom, ref px, ref py);
            pt1.X = px;
            pt1.Y = m_Settings.PageEdgeToZero.Y + table.DisplayPosition;
            RecalculateMetersTo10MM(high_stationing, m_GridRect.Bottom, ref px, ref py);
            pt2.X = px;
            pt2.Y = m_Settings.PageEdgeToZero.Y + table.DisplayPosition - table.DisplayHeight;
            if (table.DrawBoundary)
            {
                sellaTiaLPDXF.GetEntity_RECT(ref dxf_sb, pt1, pt2, "LinkTable", false, line_type, thickness, color_index);
            }
            if (low_base_text.Length < 1)
            {
                low_base_text = table.EmptyText;
            }
            if (table.IsLengthSummary)
            {
                low_base_text = string.Format("{0} - {1:n2}", low_base_text, high_stationing - low_base_stationing);
            }
            if (sellaTiaLPMain.GetStringWidth(low_base_text, m_Settings.LinkTableTextFont) < (Math.Abs(pt1.X - pt2.X)))
            {
                sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, new PointF((pt1.X + pt2.X) / 2F, (pt1.Y + pt2.Y) / 2F), "LinkTable", low_base_text, m_Settings.LinkTableTextFont.Size, 0F, sf.Alignment, sf.LineAlignment, false, line_type, thickness, color_text_index);
            }
            else
            {
                m_LegendOfLinkTableText.Add(low_base_text);
                sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, new PointF((pt1.X + pt2.X) / 2F, (pt1.Y + pt2.Y) / 2F), "LinkTable", m_LegendOfLinkTableText.Count.ToString(), m_Settings.LinkTableTextFont.Size, 0F, sf.Alignment, sf.LineAlignment, false, line_type, thickness, color_text_index);
            }
        }

        /// <summary>
        /// Builds one cell per run of consecutive links that share the same link-table text,
        /// walking the section backwards. Each cell starts at the current link's end node. The
        /// inner loop then absorbs following links while their text is equal and their start
        /// stationing does not exceed m_GridRect.Right, moving the cell's far edge to each absorbed
        /// link's start node.
        /// </summary>
        private void DXF_DrawLinkTable_NonAreaStyle(ref System.Text.StringBuilder dxf_sb, cTable table, StringFormat sf, string line_type, float thickness, int color_index, int color_text_index)
        {
            PointF pt1 = default(PointF), pt2 = default(PointF);
            float link_length = 0F;
            float px = 0F, py = 0F;
            float link_addition = 0F;
            cNode start_node = m_LongitudinalSectionDefinition[0].EndNode;
            cLink current = null;
            if (start_node != null)
            {
                current = start_node.LinkIn;
            }
            while (current != null)  // backwards iteration
            {
                // The run length sums each link's "link_computed_length" attribute instead of a
                // stationing difference. For example, links of 20 and 15 with equal text followed
                // by one of 10 with other text give cells "… - 35.00" and "… - 10.00" when
                // IsLengthSummary is set.
                link_length = (float)current.GetValueOfAttribute("link_computed_length");
                RecalculateMetersTo10MM(current.EndNode.Stationing, m_GridRect.Bottom, ref px, ref py);
                pt1.X = px;
                pt1.Y = m_Settings.PageEdgeToZero.Y + table.DisplayPosition;
                RecalculateMetersTo10MM(current.StartNode.Stationing, m_GridRect.Bottom, ref px, ref py);
                pt2.X = px;
                pt2.Y = m_Settings.PageEdgeToZero.Y + table.DisplayPosition - table.DisplayHeight;
                string cmp_txt = sellaTiaLPMain.GetLinkTableText(table, current);
                // The inner loop does not start from the definition's last entry and breaks right
                // after absorbing it, so a run never extends past the section's end.
                for (cLink next = current.StartNode.LinkIn; next != null && !object.ReferenceEquals(current, m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1]); next = next.StartNode.LinkIn)
                {
                    string desiredText = sellaTiaLPMain.GetLinkTableText(table, next);
                    if (!string.Equals(cmp_txt, desiredText) || (next.StartNode.Stationing > m_GridRect.Right))
                    {
                        break;
                    }
                    link_addition = (float)next.GetValueOfAttribute("link_computed_length");
                    link_length += link_addition;
                    RecalculateMetersTo10MM(next.StartNode.Stationing, m_GridRect.Bottom, ref px, ref py);
                    pt2.X = px;
                    pt2.Y = m_Settings.PageEdgeToZero.Y + table.DisplayPosition - table.DisplayHeight;
                    // current moves to each absorbed link, so the outer step below continues after
                    // the whole run instead of drawing those links again.
                    current = next;
                    if (object.ReferenceEquals(current, m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1]))
                    {
                        break;
                    }
                }
                if (table.DrawBoundary)
                {
                    sellaTiaLPDXF.GetEntity_RECT(ref dxf_sb, pt1, pt2, "LinkTable", false, line_type, thickness, color_index);
                }
                // Empty text is replaced by table.EmptyText after the merge, so the comparison
                // between links uses the raw text.
                if (cmp_txt.Length < 1)
                {
                    cmp_txt = table.EmptyText;
                }
                if (table.IsLengthSummary)
                {
                    cmp_txt = string.Format("{0} - {1:n2}", cmp_txt, link_length);
                }
                // Overflowing text goes to the shared legend, and its 1-based index is written in
                // the cell in its place.
                if (sellaTiaLPMain.GetStringWidth(cmp_txt, m_Settings.LinkTableTextFont) < (Math.Abs(pt1.X - pt2.X)))
                {
                    sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, new PointF((pt1.X + pt2.X) / 2F, (pt1.Y + pt2.Y) / 2F), "LinkTable", cmp_txt, m_Settings.LinkTableTextFont.Size, 0F, sf.Alignment, sf.LineAlignment, false, line_type, thickness, color_text_index);
                }
                else
                {
                    m_LegendOfLinkTableText.Add(cmp_txt);
                    sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, new PointF((pt1.X + pt2.X) / 2F, (pt1.Y + pt2.Y) / 2F), "LinkTable", m_LegendOfLinkTableText.Count.ToString(), m_Settings.LinkTableTextFont.Size, 0F, sf.Alignment, sf.LineAlignment, false, line_type, thickness, color_text_index);
                }
                // going backwards
                if (current.StartNode.LinkIn != null)
                {
                    if (!object.ReferenceEquals(current, m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1]))
                    {
                        current = current.StartNode.LinkIn;
                    }
                    else
                    {
                        current = null;
                    }
                }
                else
                {
                    current = null;
                }
            }
        }

        /// <summary>
        /// Builds cells from per-link area data stored under table.Name. The walk concatenates each
        /// link's stationings and values in backward order, and links without data add nothing.
        /// Runs of equal values then become cells. The last cell ends at high_stationing, the
        /// start-node stationing of the last link walked. Nothing is drawn when no link has data.
        /// </summary>
        private void DXF_DrawLinkTable_AreaStyle(ref System.Text.StringBuilder dxf_sb, cTable table, StringFormat sf, string line_type, float thickness, int color_index, int color_text_index)
        {
            float low_base_stationing = 0F;
            float high_stationing = 0F;
            List<float> stationingList = new List<float>();
            List<float> stationingListAdditional = null;
            List<string> valuesList = new List<string>();
            PointF pt1, pt2;
            int count;
            float px, py;
            string base_text;
            cNode start_node = m_LongitudinalSectionDefinition[0].EndNode;
            // This start is kept only in ReverseData mode. Otherwise the first run starts at the
            // first collected stationing.
            low_base_stationing = start_node.Stationing;
            cLink current = null;
            if (start_node != null)
            {
                current = start_node.LinkIn;
            }
            while (current != null) // backwards iteration
            {
                high_stationing = current.StartNode.Stationing;
                stationingListAdditional = current.AreaData_GetStationingList(table.Name);
                if (stationingListAdditional != null)
                {
                    stationingList.AddRange(stationingListAdditional);
                    // The value list is read with the same index as the stationing list, so each
                    // link must return as many values as stationings.
                    valuesList.AddRange(current.AreaData_GetValueList(table.Name));
                }
                // going backwards
                if (current.StartNode.LinkIn != null)
                {
                    if (!object.ReferenceEquals(current, m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1]))
                    {
                        current = current.StartNode.LinkIn;
                    }
                    else
                    {
                        current = null;
                    }
                }
                else
                {
                    current = null;
                }
            }
            count = stationingList.Count;
            if (count > 0)
            {
                pt1 = default(PointF);
                pt2 = default(PointF);
                px = 0F;
                py = 0F;
                if (!sellaTiaLPMain.ReverseData)
                {
                    low_base_stationing = stationingList[0];
                }
                base_text = valuesList[0];
                // Forward mode ends a run at the stationing of the first differing entry; reverse
                // mode ends it at the entry before it. With stationings 0, 10, 25, 40 and values
                // a, a, b, b, forward gives a over 0..25, while reverse gives a over the start
                // node to 10.
                for (int i = 1; i < count; i++)
                {
                    if (!base_text.Equals(valuesList[i]))
                    {
                        RecalculateMetersTo10MM(low_base_stationing, m_GridRect.Bottom, ref px, ref py);
                        pt1.X = px;
                        pt1.Y = m_Settings.PageEdgeToZero.Y + table.DisplayPosition;
                        if (sellaTiaLPMain.ReverseData)
                        {
                            RecalculateMetersTo10MM(stationingList[i - 1], m_GridRect.Bottom, ref px, ref py);
                        }
                        else
                        {
                            RecalculateMetersTo10MM(stationingList[i], m_GridRect.Bottom, ref px, ref py);
                        }
                        pt2.X = px;
                        pt2.Y = m_Settings.PageEdgeToZero.Y + table.DisplayPosition - table.DisplayHeight;
                        if (table.DrawBoundary)
                        {
                            sellaTiaLPDXF.GetEntity_RECT(ref dxf_sb, pt1, pt2, "LinkTable", false, line_type, thickness, color_index);
                        }
                        if (base_text.Length < 1)
                        {
                            base_text = table.EmptyText;
                        }
                        if (table.IsLengthSummary)
                        {
                            // The summary length uses the same run end as the cell, so the printed
                            // length matches the drawn width in both modes.
                            if (sellaTiaLPMain.ReverseData)
                            {
                                base_text = string.Format("{0} - {1:n2}", base_text, stationingList[i - 1] - low_base_stationing);
                            }
                            else
                            {
                                base_text = string.Format("{0} - {1:n2}", base_text, stationingList[i] - low_base_stationing);
                            }
                        }
                        if (sellaTiaLPMain.GetStringWidth(base_text, m_Settings.LinkTableTextFont) < (Math.Abs(pt1.X - pt2.X)))
                        {
                            sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, new PointF((pt1.X + pt2.X) / 2F, (pt1.Y + pt2.Y) / 2F), "LinkTable", base_text, m_Settings.LinkTableTextFont.Size, 0F, sf.Alignment, sf.LineAlignment, false, line_type, thickness, color_text_index);
                        }
                        else
                        {
                            m_LegendOfLinkTableText.Add(base_text);
                            sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, new PointF((pt1.X + pt2.X) / 2F, (pt1.Y + pt2.Y) / 2F), "LinkTable", m_LegendOfLinkTableText.Count.ToString(), m_Settings.LinkTableTextFont.Size, 0F, sf.Alignment, sf.LineAlignment, false, line_type, thickness, color_text_index);
                        }
                        // The next run starts at the boundary just used as this run's end, so the
                        // cells leave no gap.
                        if (sellaTiaLPMain.ReverseData)
                        {
                            low_base_stationing = stationingList[i - 1];
                        }
                        else
                        {
                            low_base_stationing = stationingList[i];
                        }
                        base_text = valuesList[i];
                    }
                }
                // The final run ends at the start stationing of the last link walked, not at the
                // last collected area stationing.
                RecalculateMetersTo10MM(low_base_stationing, m_GridRect.Bottom, ref px, ref py);
                pt1.X = px;
                pt1.Y = m_Settings.PageEdgeToZero.Y + table.DisplayPosition;
                RecalculateMetersTo10MM(high_stationing, m_GridRect.Bottom, ref px, ref py);
                pt2.X = px;
                pt2.Y = m_Settings.PageEdgeToZero.Y + table.DisplayPosition - table.DisplayHeight;
                if (table.DrawBoundary)
                {
                    sellaTiaLPDXF.GetEntity_RECT(ref dxf_sb, pt1, pt2, "LinkTable", false, line_type, thickness, color_index);
                }
                if (base_text.Length < 1)
                {
                    base_text = table.EmptyText;
                }
                if (table.IsLengthSummary)
                {
                    base_text = string.Format("{0} - {1:n2}", base_text, high_stationing - low_base_stationing);
                }
                if (sellaTiaLPMain.GetStringWidth(base_text, m_Settings.LinkTableTextFont) < (Math.Abs(pt1.X - pt2.X)))
                {
                    sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, new PointF((pt1.X + pt2.X) / 2F, (pt1.Y + pt2.Y) / 2F), "LinkTable", base_text, m_Settings.LinkTableTextFont.Size, 0F, sf.Alignment, sf.LineAlignment, false, line_type, thickness, color_text_index);
                }
                else
                {
                    m_LegendOfLinkTableText.Add(base_text);
                    sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, new PointF((pt1.X + pt2.X) / 2F, (pt1.Y + pt2.Y) / 2F), "LinkTable", m_LegendOfLinkTableText.Count.ToString(), m_Settings.LinkTableTextFont.Size, 0F, sf.Alignment, sf.LineAlignment, false, line_type, thickness, color_text_index);
                }
            }
        }

        /// <summary>
        /// Writes the numbered legend of link-table texts that did not fit their cells. It is black
        /// and left-aligned, anchored at the grid's right edge plus TextLegendHorizontalShift.
        /// Nothing is written when no text overflowed.
        /// </summary>
        private void DXF_DrawLinkTableLegend(ref System.Text.StringBuilder dxf_sb)
        {
            string linetype;
            float thickness;
            int colours_index;
            int argb;
            StringFormat sf;
            int count;
            PointF text_position;
            float dxf_j, dxf_i;
            int ttl_sub_count;
            int ttl_count;

            if (m_LegendOfLinkTableText.Count > 0)
            {
                linetype = "";
                thickness = 0F;
                argb = 0;
                colours_index = 0;
                sellaTiaLPDXF.GetPenStyleCharacteristics(m_StandardPen, ref linetype, ref thickness, ref argb);
                sf = new StringFormat();
                sf.Alignment = StringAlignment.Near;
                sf.LineAlignment = StringAlignment.Near;
                m_StandardBrush.Color = Color.Black;
                colours_index = sellaTiaLPDXF.GetACIFromColor(m_StandardBrush.Color);
                ttl_sub_count = 0;
                ttl_count = 0;
                dxf_j = 0F;
                dxf_i = 0F;
                // The legend's anchor is the grid's top-right corner converted to drawing units;
                // its Y may be replaced just below.
                RecalculateMetersTo10MM(m_GridRect.Right, m_GridRect.Top, ref dxf_j, ref dxf_i);
                text_position = new PointF(dxf_j, dxf_i);
                // int.MinValue means no fixed position is set. In that case the Y is raised to the
                // highest top edge among the shown link tables, starting from the grid-top value.
                if (m_Settings.TextLegendVerticalPosition != int.MinValue)
                {
                    text_position.Y = m_Settings.TextLegendVerticalPosition;
                }
                else
                {
                    foreach (KeyValuePair<string, cTable> kvp in m_Def_LinkTables)
                    {
                        if (kvp.Value.Show)
                        {
                            if (text_position.Y < (m_Settings.PageEdgeToZero.Y + kvp.Value.DisplayPosition))
                            {
                                text_position.Y = m_Settings.PageEdgeToZero.Y + kvp.Value.DisplayPosition;
                            }
                        }
                    }
                }
                text_position.X += m_Settings.TextLegendHorizontalShift;
                RecalculateUnitsToPixels(text_position.X, text_position.Y, ref ttl_sub_count, ref ttl_count);
                sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, text_position, "LinkTable", m_Settings.TextLegendLabel, m_Settings.LinkTableTextFont.Size, 0F, sf.Alignment, sf.LineAlignment, false, linetype, thickness, colours_index);
                // The first entry sits two font sizes below the label, and each later entry
                // another 1.25 sizes lower. For size 2.5, entries fall at Y - 5, Y - 8.125 and so
                // on.
                text_position.Y -= 2F * m_Settings.LinkTableTextFont.Size;
                count = m_LegendOfLinkTableText.Count;
                for (int i = 0; i < count; i++)
                {
                    // Numbers are i + 1, matching the counts written into the table cells when
                    // each text was added.
                    sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, text_position, "LinkTable", string.Format("{0}:     {1}", i + 1, m_LegendOfLinkTableText[i]), m_Settings.LinkTableTextFont.Size, 0F, sf.Alignment, sf.LineAlignment, false, linetype, thickness, colours_index);
                    text_position.Y -= 1.25F * m_Settings.LinkTableTextFont.Size;
                }
            }
        }

        // =====================================================================
        // DXF TableCaption method
        // =====================================================================

        private void DXF_DrawTableCaption(ref System.Text.StringBuilder dxf_sb, cTable table, string LayerName, Font table_caption_font, StringAlignment text_alignment)
        {
            // Writes a table's caption in the area left of the profile. The caption spans X from
            // PageMargins.Width to PageEdgeToZero.X minus VerticalScaleOffset, in the same
            // vertical band as the table. A boundary is drawn only when the caption is inside the
            // table and the table has boundaries. The text is vertically centred and placed at the
            // left edge, the middle or the right edge, according to text_alignment.
            string linetype;
            float thickness;
            int colours_index;
            int argb;
            PointF pt1, pt2;
            StringFormat sf;

            linetype = "";
            thickness = 0F;
            argb = 0;
            colours_index = 0;
            sellaTiaLPDXF.GetPenStyleCharacteristics(m_StandardPen, ref linetype, ref thickness, ref argb);
            pt1 = default(PointF);
            pt2 = default(PointF);
            pt1.X = m_Settings.PageMargins.Width;
            pt1.Y = m_Settings.PageEdgeToZero.Y + table.DisplayPosition;
            pt2.X = m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset;
            pt2.Y = m_Settings.PageEdgeToZero.Y + table.DisplayPosition - table.DisplayHeight;
            if (table.CaptionIsInside && table.DrawBoundary)
            {
                // The rectangle receives the pen's argb value, while the caption text below uses
                // the ACI of the table's display colour.
                sellaTiaLPDXF.GetEntity_RECT(ref dxf_sb, pt1, pt2, LayerName, false, linetype, thickness, argb);
            }
            // This also changes the shared m_StandardBrush colour to the table colour.
            m_StandardBrush.Color = table.DisplayColor;
            colours_index = sellaTiaLPDXF.GetACIFromColor(m_StandardBrush.Color);
            sf = new StringFormat();
            sf.Alignment = text_alignment;
            sf.LineAlignment = StringAlignment.Center;
            // The anchor X follows the alignment, so Near text starts at the left edge and Far
            // text ends at the right edge of the caption area.
            if (text_alignment == StringAlignment.Near)
            {
                sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, new PointF(pt1.X, (pt1.Y + pt2.Y) / 2F), LayerName, table.DisplayName, table_caption_font.Size, 0F, sf.Alignment, sf.LineAlignment, false, linetype, thickness, colours_index);
            }
            else if (text_alignment == StringAlignment.Center)
            {
                sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, new PointF((pt1.X + pt2.X) / 2F, (pt1.Y + pt2.Y) / 2F), LayerName, table.DisplayName, table_caption_font.Size, 0F, sf.Alignment, sf.LineAlignment, false, linetype, thickness, colours_index);
            }
            else if (text_alignment == StringAlignment.Far)
            {
                sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, new PointF(pt2.X, (pt1.Y + pt2.Y) / 2F), LayerName, table.DisplayName, table_caption_font.Size, 0F, sf.Alignment, sf.LineAlignment, false, linetype, thickness, colours_index);
            }
            sf.Dispose();
        }

        // =====================================================================
        // DXF DrawString_LocalVersion
        // =====================================================================

        private void DXF_DrawStringLocalVersion(ref List<cVerticalText> list_of_text, ref System.Text.StringBuilder dxf_sb, string text_to_draw, Font font, Brush brush, float px, float py, float angle, string LayerName, StringFormat sf)
        {
            // Writes a string as DXF TEXT, or collects it as cVerticalText entries when
            // list_of_text is not null; a collected string writes nothing to the builder. A string
            // is split into lines on the two-character sequence backslash-n, not on a real
            // newline, and empty pieces are dropped. For example, "a\\n\\nb" gives two lines.
            string line_type;
            float thickness;
            int colour_index;
            int argb;
            cVerticalText vt;

            line_type = "";
            thickness = 0F;
            argb = 0;
            colour_index = 0;
            sellaTiaLPDXF.GetPenStyleCharacteristics(m_StandardPen, ref line_type, ref thickness, ref argb);
            // The brush is cast to SolidBrush even when the text is only collected, so any other
            // brush throws here.
            colour_index = sellaTiaLPDXF.GetACIFromColor(((SolidBrush)brush).Color);
            if (text_to_draw.Contains("\\n"))
            {
                string[] lines = text_to_draw.Split(new string[] { "\\n" }, StringSplitOptions.RemoveEmptyEntries);
                if (angle == 0F)
                {
                    // Horizontal multi-line text is shifted up by half or all of the extra line
                    // height, so the line block is centred on or ends at py. For example, 3 lines
                    // at size 2 with Center start at py + 2 and step down to py and py - 2.
                    if (sf.LineAlignment == StringAlignment.Center)
                    {
                        py += font.Size * (lines.Length - 1) / 2F;
                    }
                    else if (sf.LineAlignment == StringAlignment.Far)
                    {
                        py += font.Size * (lines.Length - 1);
                    }
                }
                else if (angle == 90F)
                {
                    // For 90-degree text, the lines run in X, so the block is shifted left in X by
                    // the same amounts.
                    if (sf.LineAlignment == StringAlignment.Center)
                    {
                        px -= font.Size * (lines.Length - 1) / 2F;
                    }
                    else if (sf.LineAlignment == StringAlignment.Far)
                    {
                        px -= font.Size * (lines.Length - 1);
                    }
                }
                for (int j = 0; j < lines.Length; j++)
                {
                    if (list_of_text != null)
                    {
                        // Collected lines are offset by their index in X (px + j), not by the font
                        // size, and each stores the font height as its width.
                        vt = new cVerticalText(lines[j], px + j, py, sf, brush);
                        vt.width = font.Height;
                        list_of_text.Add(vt);
                    }
                    else
                    {
                        sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, new PointF(px, py), LayerName, lines[j], font.Size, angle, sf.Alignment, sf.LineAlignment, false, line_type, thickness, colour_index);
                        if (angle == 90F)
                        {
                            // Only directly written 90-degree lines advance X by one font size per
                            // line.
                            px += font.Size;
                        }
                    }
                    // Horizontal text steps downward between lines; directly written text at
                    // 90 degrees steps in X, and lines at other angles stay at the shifted position.
                    if (angle == 0F)
                    {
                        py -= font.Size;
                    }
                }
            }
            else
            {
                if (list_of_text != null)
                {
                    vt = new cVerticalText(text_to_draw, px, py, sf, brush);
                    vt.width = font.Height;
                    list_of_text.Add(vt);
                }
                else
                {
                    sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, new PointF(px, py), LayerName, text_to_draw, font.Size, angle, sf.Alignment, sf.LineAlignment, false, line_type, thickness, colour_index);
                }
            }
        }

        // =====================================================================
        // Data check methods
        // =====================================================================

        private void SewerDataCheck()
        {
            // Checks every link of the section and every node along it, then writes a report only
            // if any check produced text. The checks run only when the node list is non-empty, and
            // they also need a non-empty section definition because they read its last entry.
            int count;
            System.Text.StringBuilder sb_links, sb_nodes;

            if ((m_ListOfNodes != null) && (m_ListOfNodes.Count > 0))
            {
                // The sewer check definition is set up on first use, when FceLinkBool is still
                // null, and reused afterwards.
                if (sellaTiaLPMain.FceLinkBool == null)
                {
                    sellaTiaLPMain.DataCheckDefinition_Sewer();
                }
                count = m_LongitudinalSectionDefinition.Count;
                sb_links = new System.Text.StringBuilder();
                for (int i = 0; i < count; i++)
                {
                    sellaTiaLPMain.SewerDataCheck_Link(m_LongitudinalSectionDefinition[i], ref sb_links, ref m_DataCheckLinks);
                }
                sb_nodes = new System.Text.StringBuilder();
                // With n links in the chain, checking every end node plus the last link's start
                // node covers the n + 1 nodes of the section once each.
                for (int i = 0; i < count; i++)
                {
                    sellaTiaLPMain.SewerDataCheck_Node(m_LongitudinalSectionDefinition[i].EndNode, ref sb_nodes, ref m_DataCheckNodes);
                }
                sellaTiaLPMain.SewerDataCheck_Node(m_LongitudinalSectionDefinition[count - 1].StartNode, ref sb_nodes, ref m_DataCheckNodes);
                // When both builders are empty, no report is written, but the results already
                // gathered in m_DataCheckLinks and m_DataCheckNodes are kept.
                if ((sb_links.Length > 0) || (sb_nodes.Length > 0))
                {
                    sellaTiaLPMain.SewerDataCheck_ToFile(sb_links, sb_nodes, m_LongSectionCaption);
                }
            }
        }

        private void WaterSupplyDataCheck()
        {
        }

        private void RiverDataCheck()
        {
        }
    }
}
