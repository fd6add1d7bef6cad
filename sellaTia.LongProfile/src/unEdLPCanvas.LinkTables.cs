/*
 * Draws the link tables of a longitudinal profile with GDI+ and writes the profile as DXF text.
 * Each table is a band of cells along the stationing axis. The band is built by walking from the
 * first link's EndNode through StartNode.LinkIn up to the last link of
 * m_LongitudinalSectionDefinition, merging neighbours whose cell text matches. Text too wide for
 * its cell is replaced by a number and appended to m_LegendOfLinkTableText, which
 * DrawLinkTableLegend prints later as a numbered list. The drawing methods restyle or recolour the
 * shared m_StandardPen and m_StandardBrush as they go.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Text;

namespace sellaTia.LongProfile
{
    internal partial class sellaTiaLPCanvas
    {
        /// <summary>
        /// Draws a node's external-connection marker: a line between the two given points plus two
        /// wide arrows, one pointing right and one left, from (px0, mid-height), and writes the
        /// node's table text once. If GetNodeTableText returns an empty string, nothing at all is
        /// drawn. The text goes beyond the right arrow tip for the start node of the last link,
        /// before the left arrow tip for the end node of the first link, and centred on (px1, py1)
        /// for any other node. The caller's sf.Alignment is overwritten and stays changed after the
        /// call.
        /// </summary>
        private void DrawNodeTableGraphic_NodeExternConnections(Graphics g, cTable table, cNode node, Font table_font, StringFormat sf, int px0, int py0, int px1, int py1)
        {
            string text_to_display = sellaTiaLPMain.GetNodeTableText(table, node);

            // The flag starts as "drawn" so that empty text skips everything. After that it
            // ensures only one of the three branches below places the text.
            bool I_Did_Draw = true;
            if (text_to_display.Length > 0)
            {
                I_Did_Draw = false;
            }
            if (!I_Did_Draw)
            {
                List<cVerticalText> list_of_text = null;
                PointF[] point_list = null;

                // The arrow unit is a quarter of the row height, and the division is done on ints
                // before conversion to float. So py0=100 and py1=142 give 42/4 = 10, not 10.5. The
                // arrow head spans 4*d, which is the full row height apart from that truncation.
                float d = (Math.Abs(py1 - py0)) / 4;
                PointF center = new PointF(px0, (py1 + py0) / 2);
                
                // The connection line and both arrows are drawn for every node with text; only the
                // text placement depends on the node.
                g.DrawLine(this.m_StandardPen, px0, py0, px1, py1);

                // point_list gets a fresh seven-point array on each fill, and index 3 is the arrow
                // tip used below as the text anchor.
                FillWideArrowDrawingArray(ref point_list, center, d, true);
                g.DrawPolygon(this.m_StandardPen, point_list);
                if (!I_Did_Draw)
                {
                    if (node == this.m_LongitudinalSectionDefinition[this.m_LongitudinalSectionDefinition.Count - 1].StartNode)
                    {
                        // With Near alignment the text starts at the right arrow's tip and runs
                        // away from the marker.
                        sf.Alignment = StringAlignment.Near;
                        DrawNodeTableText(ref list_of_text, g, table, node, table_font, sf, (int)point_list[3].X, (int)point_list[3].Y, 0.0f, 0.0f, text_to_display);
                        I_Did_Draw = true;
                    }
                }

                // The left arrow is the mirror image of the right one about the same centre and is
                // always drawn.
                FillWideArrowDrawingArray(ref point_list, center, d, false);
                g.DrawPolygon(this.m_StandardPen, point_list);
                if (!I_Did_Draw)
                {
                    if (node == this.m_LongitudinalSectionDefinition[0].EndNode)
                    {
                        // With Far alignment the text ends at the left arrow's tip, so it extends
                        // to the left, away from the marker.
                        sf.Alignment = StringAlignment.Far;
                        DrawNodeTableText(ref list_of_text, g, table, node, table_font, sf, (int)point_list[3].X, (int)point_list[3].Y, 0.0f, 0.0f, text_to_display);
                        I_Did_Draw = true;
                        return;
                    }
                    else
                    {
                        // Any other node gets its text centred on the end point of the connection
                        // line.
                        sf.Alignment = StringAlignment.Center;
                        DrawNodeTableText(ref list_of_text, g, table, node, table_font, sf, px1, py1, 0.0f, 0.0f, text_to_display);
                        I_Did_Draw = true;
                    }
                }
            }
        }

        /// <summary>
        /// Replaces arrow_points with a new seven-point wide-arrow polygon. Its shaft starts dxy
        /// from center_point and its tip lies 5*dxy away. Passing false mirrors every X about the
        /// centre, while Y is never mirrored. Example: centre (100,50), dxy 10, pointing right
        /// gives (110,60), (130,60), (130,70), (150,50), (130,30), (130,40), (110,40). The shaft
        /// half-height is dxy, the head half-height is 2*dxy, and index 3 is the tip.
        /// </summary>
        private void FillWideArrowDrawingArray(ref PointF[] arrow_points, PointF center_point, float dxy, bool is_to_the_right = true)
        {
            int sgn = 1;
            if (!is_to_the_right)
            {
                sgn = -1;
            }

            arrow_points = new PointF[7];
            arrow_points[0].X = center_point.X + sgn*dxy;
            arrow_points[0].Y = center_point.Y + dxy;
            
            arrow_points[1].X = center_point.X + sgn*3*dxy;
            arrow_points[1].Y = center_point.Y + dxy;

            arrow_points[2].X = center_point.X + sgn*3*dxy;
            arrow_points[2].Y = center_point.Y + 2*dxy;

            arrow_points[3].X = center_point.X + sgn*5*dxy;
            arrow_points[3].Y = center_point.Y ;

            arrow_points[4].X = center_point.X + sgn*3*dxy;
            arrow_points[4].Y = center_point.Y - 2 * dxy;

            arrow_points[5].X = center_point.X + sgn*3*dxy;
            arrow_points[5].Y = center_point.Y - dxy;

            arrow_points[6].X = center_point.X + sgn*dxy;
            arrow_points[6].Y = center_point.Y - dxy;
        }

        /// <summary>
        /// Empties the per-stripe vertical text store; DXF_Redraw calls this before collecting a
        /// new pass.
        /// </summary>
        private void ClearDictionaryOfVerticalText()
        {
            if (this.m_DictionaryOfVerticalText.Count > 0)
            {
                this.m_DictionaryOfVerticalText.Clear();
            }
        }

        /// <summary>
        /// Draws every collected stripe of vertical text rotated by -90 degrees so it reads upward.
        /// Each non-empty stripe first goes through AlignTextByPosition, and its first item's px
        /// becomes the translation origin. Inside the rotated frame, an item's offset from that
        /// origin is passed as DrawString's Y argument; the rotation maps it back onto the item's
        /// own px. Stripe key 0 places each item at its own py_original, and every other stripe
        /// puts all its items on the stripe's shared py.
        /// </summary>
        private void DrawVerticalTextDictionary(Graphics g)
        {
            if (this.m_DictionaryOfVerticalText.Count > 0)
            {
                int n = 0;
                float py_initial = 0.0f;
                float py_offset = 0.0f;
                cVerticalText text_item = null;

                foreach (KeyValuePair<int, cTextStripe> stripe in this.m_DictionaryOfVerticalText)
                {
                    if (stripe.Value.list_of_text.Count > 0)
                    {
                        stripe.Value.AlignTextByPosition();

                        // Stripe 0 items can sit at different heights, so each one gets its own
                        // translation to (first px, py_original) and its own reset.
                        if (stripe.Key == 0)
                        {
                            py_initial = stripe.Value.list_of_text[0].px;
                            n = stripe.Value.list_of_text.Count;
                            for (int i = 0; i < n; i++)
                            {
                                text_item = stripe.Value.list_of_text[i];
                                py_offset = text_item.py_original;
                                g.TranslateTransform(py_initial, py_offset);
                                // The offset is zero because the translation already carries the
                                // item's height; the other branch does the same.
                                py_offset = 0.0f;
                                g.RotateTransform(-90.0f);
                                g.DrawString(text_item.text, stripe.Value.f, text_item.b, py_offset, text_item.px - py_initial, text_item.sf);
                                // ResetTransform clears the whole world transform of g, including
                                // any the caller had set, not just the translation and rotation
                                // added here.
                                g.ResetTransform();
                            }
                        }
                        else
                        {
                            // Every other stripe shares one baseline height py, so one transform
                            // serves all its items and is reset once after the loop.
                            py_offset = stripe.Value.py;
                            py_initial = stripe.Value.list_of_text[0].px;
                            g.TranslateTransform(py_initial, py_offset);
                            py_offset = 0.0f;
                            g.RotateTransform(-90.0f);
                            n = stripe.Value.list_of_text.Count;
                            for (int i = 0; i < n; i++)
                            {
                                text_item = stripe.Value.list_of_text[i];
                                g.DrawString(text_item.text, stripe.Value.f, text_item.b, py_offset, text_item.px - py_initial, text_item.sf);
                            }
                            g.ResetTransform();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Draws one link table when table.Show is set. It prepares a StringFormat from the table's
        /// alignments and a font from GetFontInProperSize, colours the shared brush, picks a
        /// drawing style, then draws the caption. IsAreaStyle is tested first. Slope style is
        /// chosen only when the table's sole attribute key is "link_computed_slope". The font and
        /// format are disposed after the caption, so the style methods must not keep them.
        /// </summary>
        private void DrawLinkTable(Graphics g, cTable table, bool is_selected = false)
        {
            if (table.Show)
            {
                StringFormat sf = new System.Drawing.StringFormat();
                {
                    sf.Alignment = table.TextAlignment;
                    sf.LineAlignment = table.TextLineAlignment;
                }

                Font table_font = GetFontInProperSize(m_Settings.LinkTableTextFont);
                // The style methods draw their cell text with this brush colour; DrawTableCaption
                // sets it again for the caption.
                this.m_StandardBrush.Color = table.DisplayColor;


                if (table.IsAreaStyle)
                {
                    DrawLinkTable_AreaStyle(g, table, table_font, sf, is_selected);
                }
                else if (table.AttributeKeys.Count == 1 && table.AttributeKeys[0].Equals("link_computed_slope"))
                {
                    DrawLinkTable_LinkComputedSlope(g, table, table_font, sf, is_selected);
                }
                else
                {
                    DrawLinkTable_NonAreaStyle(g, table, table_font, sf, is_selected);
                }
                
                DrawTableCaption(g, table, m_Settings.LinkTableCaptionFont, m_Settings.LinkTableCaptionAlignment);

                table_font.Dispose();
                sf.Dispose();
            }
        }

        /// <summary>
        /// Draws a slope table in which one cell spans each run of consecutive slopes whose
        /// formatted text is equal. A link's slopes come from its elevation directional breakpoints
        /// when it has any, otherwise from its "link_computed_slope" attribute. At least one link
        /// must be walked, since list_of_slopes[0] and list_of_stationings[1] are read
        /// unconditionally.
        /// </summary>
        private void DrawLinkTable_LinkComputedSlope(Graphics g, cTable table, Font table_font, StringFormat sf, bool is_selected = false)
        {
            List<float> list_of_stationings = new List<float>();
            List<float> list_of_slopes = new List<float>();
            
            // The walk starts at the first link's EndNode, whose stationing seeds the stationing
            // list.
            cNode n = this.m_LongitudinalSectionDefinition[0].EndNode;
            list_of_stationings.Add(n.Stationing);
            cLink l = null;
            if (n != null)
            {
                l = n.LinkIn;
            }
            List<PointF> list_of_directional_breakpoints = null;
            int count = 0;
            float d = 0;
            while (l != null)
            {
                list_of_directional_breakpoints = l.GetElevationDirectionalBreakpoints();
                if (list_of_directional_breakpoints != null && list_of_directional_breakpoints.Count > 0)
                {
                    // The breakpoints are bracketed with the link's end and start points at node Z
                    // minus depth, so the segments cover the whole link.
                    PointF p0 = new PointF(l.EndNode.Stationing, l.EndNode.Z - l.EndDepth);
                    list_of_directional_breakpoints.Insert(0, p0);

                    PointF pn = new PointF(l.StartNode.Stationing, l.StartNode.Z - l.StartDepth);
                    list_of_directional_breakpoints.Add(pn);

                    count = list_of_directional_breakpoints.Count - 1;
                    for (int i = 0; i < count; i++)
                    {
                        // The slope is rise over absolute horizontal distance, so its sign follows
                        // the Y order only. From (0, 10) to (20, 9) it gives -1/20 = -0.05.
                        if (Math.Abs(list_of_directional_breakpoints[i + 1].X - list_of_directional_breakpoints[i].X) > 0.0f)
                        {
                            d = (list_of_directional_breakpoints[i + 1].Y - list_of_directional_breakpoints[i].Y) / Math.Abs(list_of_directional_breakpoints[i + 1].X - list_of_directional_breakpoints[i].X);

                        }
                        else
                        {
                            // A vertical segment gets float.MaxValue or float.MinValue by the sign
                            // of its rise. If the rise is also zero, d keeps the value from the
                            // previous segment, or 0 on the very first.
                            if (list_of_directional_breakpoints[i + 1].Y - list_of_directional_breakpoints[i].Y > 0.0f)
                            {
                                d = float.MaxValue;
                            }
                            else if (list_of_directional_breakpoints[i + 1].Y - list_of_directional_breakpoints[i].Y < 0.0f)
                            {
                                d = float.MinValue;
                            }
                        }
                        // list_of_stationings holds one more entry than list_of_slopes:
                        // list_of_slopes[i] is the slope between list_of_stationings[i] and
                        // list_of_stationings[i+1].
                        list_of_slopes.Add(d);
                        list_of_stationings.Add(list_of_directional_breakpoints[i+1].X);
                    }

                }
                else
                {
                    // Without breakpoints the whole link is one segment, with the attribute's
                    // slope, ending at its start node.
                    list_of_slopes.Add((float)l.GetValueOfAttribute("link_computed_slope"));
                    list_of_stationings.Add(l.StartNode.Stationing);
                }
                // This steps to the next link through StartNode.LinkIn. The walk stops at the last
                // link of m_LongitudinalSectionDefinition or where the chain has no LinkIn.
                if (l.StartNode.LinkIn != null)
                {
                    if (l != this.m_LongitudinalSectionDefinition[this.m_LongitudinalSectionDefinition.Count - 1])
                    {
                        l = l.StartNode.LinkIn;
                    }
                    else
                    {
                        l = null;
                    }
                }
                else
                {
                    l = null;
                }
            }

            int x0 = 0;
            int y0 = 0;
            int x1 = 0;
            int y1 = 0;
            float f0 = 0;
            float g0 = 0;
            string t0 = null;
            // This one-element array is reused as the values passed to GetTableText. Cells are
            // compared by formatted text, so slopes that format to the same string merge into one
            // cell.
            object[] list_of_attr_values = new object[1] { list_of_slopes[0] };
            float f1 = list_of_stationings[0];
            float f2 = list_of_stationings[1];

            t0 = sellaTiaLPMain.GetTableText(table, list_of_attr_values);

            count = list_of_slopes.Count;
            // Trace with stationings 0, 10, 25, 40 and texts A, A, B. At i=0 and i=1 the texts
            // match, so f2 advances to 25. At i=2 the A cell from 0 to 25 is drawn, then t0
            // becomes B, f1 becomes 25 and f2 becomes 40. The last open cell is drawn after the
            // loop.
            for (int i = 0; i < count; i++)
            {
                list_of_attr_values[0] = list_of_slopes[i];
                string t1 = sellaTiaLPMain.GetTableText(table, list_of_attr_values);
                if (!t1.Equals(t0))
                {
                    // One corner comes from f1 on the table's line at PageEdgeToZero.Y +
                    // DisplayPosition. The opposite corner comes from f2 on that line minus
                    // DisplayHeight.
                    RecalculateMetersTo10MM(f1, this.m_GridRect.Bottom, ref f0, ref g0);
                    RecalculateUnitsToPixels(f0, m_Settings.PageEdgeToZero.Y + table.DisplayPosition, ref x0, ref y0);
                    RecalculateMetersTo10MM(f2, this.m_GridRect.Bottom, ref f0, ref g0);
                    RecalculateUnitsToPixels(f0, m_Settings.PageEdgeToZero.Y + table.DisplayPosition - table.DisplayHeight, ref x1, ref y1);
                    if (table.DrawBoundary) { g.DrawRectangle(this.m_StandardPen, x0, y0, x1 - x0, y1 - y0); }

                    // Empty formatted text is shown as table.EmptyText. With IsLengthSummary the
                    // cell length is appended with two decimals, so "A" over 0..25 becomes "A -
                    // 25.00".
                    if (t0.Length < 1) { t0 = table.EmptyText; }
                    if (table.IsLengthSummary)
                    {
                        t0 = String.Format("{0} - {1:n2}", t0, f2 - f1);
                    }
                    SizeF t_size = g.MeasureString(t0, table_font);
                    // The text is drawn centred when it is narrower than the cell. Otherwise it is
                    // appended to the legend and its 1-based position is drawn instead, which is
                    // the number DrawLinkTableLegend prints beside it.
                    if (t_size.Width < Math.Abs(x1 - x0))
                    {
                        g.DrawString(t0, table_font, m_StandardBrush, (x1 + x0) / 2, (y1 + y0) / 2, sf);
                    }
                    else
                    {
                        m_LegendOfLinkTableText.Add(t0);
                        g.DrawString(m_LegendOfLinkTableText.Count.ToString(), table_font, m_StandardBrush, (x1 + x0) / 2, (y1 + y0) / 2, sf);
                    }
                    t0 = t1;
                    f1 = f2;
                }
                f2 = list_of_stationings[i + 1];
            }
            // This draws the final run, which the loop never closes.
            RecalculateMetersTo10MM(f1, this.m_GridRect.Bottom, ref f0, ref g0);
            RecalculateUnitsToPixels(f0, m_Settings.PageEdgeToZero.Y + table.DisplayPosition, ref x0, ref y0);
            RecalculateMetersTo10MM(f2, this.m_GridRect.Bottom, ref f0, ref g0);
            RecalculateUnitsToPixels(f0, m_Settings.PageEdgeToZero.Y + table.DisplayPosition - table.DisplayHeight, ref x1, ref y1);
            if (table.DrawBoundary) { g.DrawRectangle(this.m_StandardPen, x0, y0, x1 - x0, y1 - y0); }

            if (t0.Length < 1) { t0 = table.EmptyText; }
            if (table.IsLengthSummary)
            {
                t0 = String.Format("{0} - {1:n2}", t0, f2 - f1);
            }
            SizeF fSize = g.MeasureString(t0, table_font);
            if (fSize.Width < Math.Abs(x1 - x0))
            {
                g.DrawString(t0, table_font, m_StandardBrush, (x1 + x0) / 2, (y1 + y0) / 2, sf);
            }
            else
            {
                m_LegendOfLinkTableText.Add(t0);
                g.DrawString(m_LegendOfLinkTableText.Count.ToString(), table_font, m_StandardBrush, (x1 + x0) / 2, (y1 + y0) / 2, sf);
            }
        }
        /// <summary>
        /// Draws a table with one cell per run of consecutive links whose GetLinkTableText values
        /// are equal, summing their "link_computed_length" attributes for the length summary. A run
        /// also ends at the last link of m_LongitudinalSectionDefinition, or when the next link's
        /// start stationing exceeds m_GridRect.Right. For example, texts A, A, B with lengths 10,
        /// 15, 20 give an A cell of length 25 and a B cell of length 20.
        /// </summary>
        private void DrawLinkTable_NonAreaStyle(Graphics g, cTable table, Font table_font, StringFormat sf, bool is_selected = false)
        {
            int x0 = 0;
            int y0 = 0;
            int x1 = 0;
            int y1 = 0;
            float f0 = 0;
            float g0 = 0;

            SizeF fSize;

            float link_length = 0.0f;
            float link_length_next = 0.0f;

            cNode n = this.m_LongitudinalSectionDefinition[0].EndNode;
            cLink l = null;
            if (n != null)
            {
                l = n.LinkIn;
            }
            while (l != null)
            {
                link_length = (float)l.GetValueOfAttribute("link_computed_length");
                // The cell's first corner stays fixed at the run's first link's end node. x1 and
                // y1 move forward as each following link joins the run.
                RecalculateMetersTo10MM(l.EndNode.Stationing, this.m_GridRect.Bottom, ref f0, ref g0);
                RecalculateUnitsToPixels(f0, m_Settings.PageEdgeToZero.Y + table.DisplayPosition, ref x0, ref y0);
                RecalculateMetersTo10MM(l.StartNode.Stationing, this.m_GridRect.Bottom, ref f0, ref g0);
                RecalculateUnitsToPixels(f0, m_Settings.PageEdgeToZero.Y + table.DisplayPosition - table.DisplayHeight, ref x1, ref y1);

                string t0 = sellaTiaLPMain.GetLinkTableText(table, l);
                cLink l_next = null;
                // The inner loop leaves l on the last link of the run, so the outer step continues
                // right after the run.
                for (l_next = l.StartNode.LinkIn; l_next != null && l != this.m_LongitudinalSectionDefinition[this.m_LongitudinalSectionDefinition.Count - 1]; l_next = l_next.StartNode.LinkIn)
                {
                    string t1 = sellaTiaLPMain.GetLinkTableText(table, l_next);
                    if (!String.Equals(t0, t1) || l_next.StartNode.Stationing > m_GridRect.Right) // the current value is different than the previously drawn value or we are already beyond the edge of the drawing window 
                    {
                        break;
                    }
                    link_length_next = (float)l_next.GetValueOfAttribute("link_computed_length");
                    link_length += link_length_next;

                    RecalculateMetersTo10MM(l_next.StartNode.Stationing, this.m_GridRect.Bottom, ref f0, ref g0);
                    RecalculateUnitsToPixels(f0, m_Settings.PageEdgeToZero.Y + table.DisplayPosition - table.DisplayHeight, ref x1, ref y1);
                    
                    l = l_next;
                    if (l == this.m_LongitudinalSectionDefinition[this.m_LongitudinalSectionDefinition.Count - 1])
                    {
                        break;
                    }
                }
                // The cell rectangle spans from the run's first end node to the start node of the
                // last link taken into it.
                if (table.DrawBoundary) { g.DrawRectangle(this.m_StandardPen, x0, y0, x1 - x0, y1 - y0); }

                if (t0.Length < 1) { t0 = table.EmptyText; }
                if (table.IsLengthSummary)
                {
                    t0 = String.Format("{0} - {1:n2}", t0, link_length);
                }
                fSize = g.MeasureString(t0, table_font);
                if (fSize.Width < Math.Abs(x1 - x0))
                {
                    g.DrawString(t0, table_font, m_StandardBrush, (x1 + x0) / 2, (y1 + y0) / 2, sf);
                }
                else
                {
                    m_LegendOfLinkTableText.Add(t0);
                    g.DrawString(m_LegendOfLinkTableText.Count.ToString(), table_font, m_StandardBrush, (x1 + x0) / 2, (y1 + y0) / 2, sf);
                }

                // This advances past the run; reaching the last defined link or a missing LinkIn
                // ends the table.
                if (l.StartNode.LinkIn != null)
                {
                    if (l != this.m_LongitudinalSectionDefinition[this.m_LongitudinalSectionDefinition.Count - 1])
                    {
                        l = l.StartNode.LinkIn;
                    }
                    else
                    {
                        l = null;
                    }
                }
                else
                {
                    l = null;
                }

            }
        }

        /// <summary>
        /// Draws a table from per-link area data stored under table.Name. Each link's stationing
        /// list and value list are concatenated in walk order, and f and t are paired by index. f1
        /// starts at the first node's stationing, and f2 ends as the last walked link's start-node
        /// stationing, which closes the final cell. Cells span runs of equal values. With
        /// ReverseData a change at index i closes the cell at f[i-1]; otherwise it closes at f[i],
        /// and the first cell starts at f[0].
        /// </summary>
        private void DrawLinkTable_AreaStyle(Graphics g, cTable table, Font table_font, StringFormat sf, bool is_selected = false)
        {
            float f1 = 0;
            float f2 = 0;
   
            List<float> list_of_stationings = null;
            List<float> f = new List<float>();
            List<string> t = new List<string>();
            cNode n = this.m_LongitudinalSectionDefinition[0].EndNode;
            f1 = n.Stationing;
            cLink l = null;
            if (n != null)
            {
                l = n.LinkIn;
            }
            while (l != null)
            {
                f2 = l.StartNode.Stationing;
                list_of_stationings = l.AreaData_GetStationingList(table.Name);
                // Links without area data for this table add nothing, but f2 still advances, so
                // the last cell reaches the end of the walk.
                if (list_of_stationings != null)
                {
                    f.AddRange(list_of_stationings);
                    t.AddRange(l.AreaData_GetValueList(table.Name));
                }
                if (l.StartNode.LinkIn != null)
                {
                    if (l != this.m_LongitudinalSectionDefinition[this.m_LongitudinalSectionDefinition.Count - 1])
                    {
                        l = l.StartNode.LinkIn;
                    }
                    else
                    {
                        l = null;
                    }
                }
                else
                {
                    l = null;
                }
            }

            // With no area entries at all, nothing is drawn for this table, not even an empty
            // cell.
            if (f.Count > 0)
            {
                int x0 = 0;
                int y0 = 0;
                int x1 = 0;
                int y1 = 0;
                float f0 = 0;
                float g0 = 0;
                SizeF fSize;

                if (!sellaTiaLPMain.ReverseData)
                {
                    f1 = f[0];
                }
                string t0 = t[0];
                int n_of_el = f.Count;
                // Forward example: f = 0, 5, 12 with A, A, B and f2 = 20 gives A over 0..12 and B
                // over 12..20. In reverse mode the same data gives A from the first node's
                // stationing to 5, then B over 5..20.
                for (int i = 1; i < n_of_el; i++)
                {
                    if (!t0.Equals(t[i]))
                    {
                        RecalculateMetersTo10MM(f1, this.m_GridRect.Bottom, ref f0, ref g0);
                        RecalculateUnitsToPixels(f0, m_Settings.PageEdgeToZero.Y + table.DisplayPosition, ref x0, ref y0);
                        if (sellaTiaLPMain.ReverseData)
                        {
                            RecalculateMetersTo10MM(f[i-1], this.m_GridRect.Bottom, ref f0, ref g0);
                        }
                        else
                        {
                            RecalculateMetersTo10MM(f[i], this.m_GridRect.Bottom, ref f0, ref g0);
                        }
                        RecalculateUnitsToPixels(f0, m_Settings.PageEdgeToZero.Y + table.DisplayPosition - table.DisplayHeight, ref x1, ref y1);
                        if (table.DrawBoundary) { g.DrawRectangle(this.m_StandardPen, x0, y0, x1 - x0, y1 - y0); }

                        if (t0.Length < 1) { t0 = table.EmptyText; }
                        if (table.IsLengthSummary)
                        {
                            if (sellaTiaLPMain.ReverseData)
                            {
                                t0 = String.Format("{0} - {1:n2}", t0, f[i-1] - f1);
                            }
                            else
                            {
                                t0 = String.Format("{0} - {1:n2}", t0, f[i] -f1);
                            }
                        }
                        fSize = g.MeasureString(t0, table_font);
                        if (fSize.Width < Math.Abs(x1 - x0))
                        {
                            g.DrawString(t0, table_font, m_StandardBrush, (x1 + x0) / 2, (y1 + y0) / 2, sf);
                        }
                        else
                        {
                            m_LegendOfLinkTableText.Add(t0);
                            g.DrawString(m_LegendOfLinkTableText.Count.ToString(), table_font, m_StandardBrush, (x1 + x0) / 2, (y1 + y0) / 2, sf);
                        }

                        // The next cell starts where this one closed, using the same index choice
                        // as the closing corner above.
                        if (sellaTiaLPMain.ReverseData)
                        {
                            f1 = f[i-1];
                        }
                        else
                        {
                            f1 = f[i];
                        }
                        t0 = t[i];
                    }
                }
                // This draws the last run, from its start to the final start-node stationing f2.
                RecalculateMetersTo10MM(f1, this.m_GridRect.Bottom, ref f0, ref g0);
                RecalculateUnitsToPixels(f0, m_Settings.PageEdgeToZero.Y + table.DisplayPosition, ref x0, ref y0);
                RecalculateMetersTo10MM(f2, this.m_GridRect.Bottom, ref f0, ref g0);
                RecalculateUnitsToPixels(f0, m_Settings.PageEdgeToZero.Y + table.DisplayPosition - table.DisplayHeight, ref x1, ref y1);
                if (table.DrawBoundary) { g.DrawRectangle(this.m_StandardPen, x0, y0, x1 - x0, y1 - y0); }

                if (t0.Length < 1) { t0 = table.EmptyText; }
                if (table.IsLengthSummary)
                {
                    t0 = String.Format("{0} - {1:n2}", t0, f2 - f1);
                }
                fSize = g.MeasureString(t0, table_font);
                if (fSize.Width < Math.Abs(x1 - x0))
                {
                    g.DrawString(t0, table_font, m_StandardBrush, (x1 + x0) / 2, (y1 + y0) / 2, sf);
                }
                else
                {
                    m_LegendOfLinkTableText.Add(t0);
                    g.DrawString(m_LegendOfLinkTableText.Count.ToString(), table_font, m_StandardBrush, (x1 + x0) / 2, (y1 + y0) / 2, sf);
                }
            }
        }

        /// <summary>
        /// Prints the legend of cell texts that did not fit their cells, starting from the grid's
        /// top-right corner. TextLegendVerticalPosition sets the height unless it holds
        /// Int32.MinValue. In that case the height becomes the largest PageEdgeToZero.Y +
        /// DisplayPosition among shown link tables, when that exceeds the corner's Y. The label
        /// comes first, then entries as "n:     text" numbered from 1.
        /// </summary>
        private void DrawLinkTableLegend(Graphics g)
        {
            if (m_LegendOfLinkTableText.Count > 0)
            {
                StringFormat sf = new System.Drawing.StringFormat();
                {
                    sf.Alignment = StringAlignment.Near;
                    sf.LineAlignment = StringAlignment.Near;
                }

                Font table_font = GetFontInProperSize(m_Settings.LinkTableTextFont);
                this.m_StandardBrush.Color = Color.Black;

                int x0 = 0;
                int y0 = 0;
                float f0 = 0;
                float g0 = 0;
                // The corner goes through RecalculateMetersTo10MM so that point uses the same
                // units as the table positions later handed to RecalculateUnitsToPixels.
                RecalculateMetersTo10MM(this.m_GridRect.Right, this.m_GridRect.Top, ref f0, ref g0);

                PointF point = new PointF(f0, g0);
                SizeF fSize;

                if (m_Settings.TextLegendVerticalPosition != Int32.MinValue)
                {
                    point.Y = m_Settings.TextLegendVerticalPosition;
                }
                else
                {
                    foreach (KeyValuePair<string, cTable> link_table in this.m_Def_LinkTables)
                    {
                        if (link_table.Value.Show)
                        {
                            if (point.Y < m_Settings.PageEdgeToZero.Y + link_table.Value.DisplayPosition)
                            {
                                point.Y = m_Settings.PageEdgeToZero.Y + link_table.Value.DisplayPosition;
                            }
                        }
                    }
                }
                point.X += m_Settings.TextLegendHorizontalShift;

                RecalculateUnitsToPixels(point.X, point.Y, ref x0, ref y0);
                // The line height is measured from the first entry only and reused for the label
                // line and every entry line.
                fSize = g.MeasureString(m_LegendOfLinkTableText[0], table_font);
                g.DrawString(m_Settings.TextLegendLabel, table_font, m_StandardBrush, x0, y0, sf);
                y0 += (int)fSize.Height;
                int n_of_el = m_LegendOfLinkTableText.Count;
                for (int i = 0; i < n_of_el; i++)
                {
                    g.DrawString(String.Format("{0}:     {1}", i + 1, m_LegendOfLinkTableText[i]), table_font, m_StandardBrush, x0, y0, sf);
                    y0 += (int)fSize.Height;
                }
            }
        }

        /// <summary>
        /// Draws the table's caption in the column from the left page margin to PageEdgeToZero.X
        /// minus VerticalScaleOffset, in the same vertical band as the table cells. The box is
        /// outlined only when CaptionIsInside and DrawBoundary are both set. The anchor X follows
        /// the alignment: left edge for Near, midpoint for Center, right edge for Far, always
        /// vertically centred. The font and StringFormat created here are disposed before
        /// returning.
        /// </summary>
        private void DrawTableCaption(Graphics g, cTable table, Font table_caption_font, StringAlignment text_alignment)
        {
            int x0 = 0;
            int y0 = 0;
            int x1 = 0;
            int y1 = 0;

            RecalculateUnitsToPixels(m_Settings.PageMargins.Width, m_Settings.PageEdgeToZero.Y + table.DisplayPosition, ref x0, ref y0);
            RecalculateUnitsToPixels(m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset, m_Settings.PageEdgeToZero.Y + table.DisplayPosition - table.DisplayHeight, ref x1, ref y1);
            if (table.CaptionIsInside && table.DrawBoundary) 
            {
                g.DrawRectangle(this.m_StandardPen, x0, y0, x1 - x0, y1 - y0);
            }

            Font table_font = GetFontInProperSize(table_caption_font);
            this.m_StandardBrush.Color = table.DisplayColor;
            StringFormat sf = new StringFormat();
            {
                sf.Alignment = text_alignment;
                sf.LineAlignment = StringAlignment.Center;
            }
            if (text_alignment == StringAlignment.Near)
            {
                g.DrawString(table.DisplayName, table_font, m_StandardBrush, x0, (y0 + y1) / 2, sf);
            }
            else if (text_alignment == StringAlignment.Center)
            {
                g.DrawString(table.DisplayName, table_font, m_StandardBrush, (x0 + x1) / 2, (y0 + y1) / 2, sf);
            }
            else if (text_alignment == StringAlignment.Far)
            {
                g.DrawString(table.DisplayName, table_font, m_StandardBrush, x1, (y0 + y1) / 2, sf);
            }
            table_font.Dispose();
            sf.Dispose();

        }

        /// <summary>
        /// Draws or collects text that may contain the two-character sequence backslash-n as a line
        /// marker. With list_of_text null, lines are drawn at once and stacked downward in py. With
        /// a list, each line becomes a cVerticalText entry for later rotated drawing, and stacking
        /// moves to px. Empty pieces between markers are dropped. Center and Far line alignment
        /// shift the start back by half or all of the extra lines' height: three lines of height 14
        /// with Center shift by 14*(3-1)/2 = 14.
        /// </summary>
        private void DrawStringLocalVersion(ref List<cVerticalText> list_of_text, Graphics g, String text_to_draw, Font font, Brush brush, float px, float py, StringFormat sf)
        {
            SizeF text_size;
            if (text_to_draw.Contains("\\n"))
            {
                string[] text_tokens = text_to_draw.Split(new string[] { "\\n" }, StringSplitOptions.RemoveEmptyEntries);
                // The height of the whole unsplit string, measured with no width limit, serves as
                // the height of one line.
                text_size = g.MeasureString(text_to_draw, font, 0, StringFormat.GenericTypographic);
                if (sf.LineAlignment == StringAlignment.Center)
                {
                    if (list_of_text != null)
                    {
                        px = px - (text_size.Height * (text_tokens.Length - 1) / 2);
                    }
                    else
                    {
                        py = py - (text_size.Height * (text_tokens.Length - 1) / 2);
                    }

                }
                else if (sf.LineAlignment == StringAlignment.Far)
                {
                    if (list_of_text != null)
                    {
                        px = px - (text_size.Height * (text_tokens.Length - 1));
                    }
                    else
                    {
                        py = py - (text_size.Height * (text_tokens.Length - 1));
                    }
                }
                for (int i = 0; i < text_tokens.Length; i++)
                {
                    if (list_of_text != null)
                    {
                        // Collected lines are placed i units apart in px. Their width is the
                        // measured height minus 2, the same step used when drawing directly.
                        cVerticalText text_item = new cVerticalText(text_tokens[i], px + i, py, sf, brush);
                        text_size = g.MeasureString(text_item.text, font, 0, StringFormat.GenericTypographic);
                        text_item.width = text_size.Height - 2;
                        list_of_text.Add(text_item);
                    }
                    else
                    {
                        g.DrawString(text_tokens[i], font, brush, px, py, sf);
                        // Each drawn line steps down by the measured height minus 2.
                        py += text_size.Height - 2;
                    }
                }
            }
            else
            {
                // Text without a marker is drawn or collected as a single piece at the given
                // point, with no alignment shift.
                if (list_of_text != null)
                {
                    cVerticalText text_item = new cVerticalText(text_to_draw, px, py, sf, brush);
                    text_size = g.MeasureString(text_item.text, font, 0, StringFormat.GenericTypographic);
                    text_item.width = text_size.Height - 2; 
                    list_of_text.Add(text_item);
                }
                else
                {
                    g.DrawString(text_to_draw, font, brush, px, py, sf);
                }
            }
        }

        /// <summary>
        /// Writes the whole profile as DXF into dxf_sb, but only when both the section definition
        /// and the node list are non-empty. The order is: page frame, labels and grid; then each
        /// link's end node followed by the link itself, with the last link's start node added after
        /// the loop to close the chain. Next come node labels, node tables and the vertical text
        /// store, then link labels, link tables and their legend, and finally the reference plane
        /// and vertical scale.
        /// </summary>
        private void DXF_Redraw(ref StringBuilder dxf_sb)
        {
            if (m_LongitudinalSectionDefinition != null && m_LongitudinalSectionDefinition.Count > 0 && m_ListOfNodes != null && m_ListOfNodes.Count > 0)
            {
                
                DXF_DrawPageEdgesAndMargins(ref dxf_sb);
                if (m_Settings.ScaleDirectLabel.Show)
                {
                    // The scale label's TableName is used as the format string, with {0} the
                    // horizontal and {1} the vertical scale.
                    DXF_DrawDirectLabel(ref dxf_sb, this.m_Settings.ScaleDirectLabel, this.m_Settings.ScaleFont, this.m_Settings.ScaleFontColor, string.Format(this.m_Settings.ScaleDirectLabel.TableName, this.m_Settings.ScaleHorizontal, this.m_Settings.ScaleVertical), "IndependentText");
                }
                if (m_Settings.ProfileNameDirectLabel.Show)
                {
                    DXF_DrawDirectLabel(ref dxf_sb, this.m_Settings.ProfileNameDirectLabel, this.m_Settings.ProfileNameFont, this.m_Settings.ProfileNameFontColor, this.m_LongSectionCaption, "IndependentText"); 
                }
                if (m_Settings.GridShow)
                {
                    DXF_DrawGrid(ref dxf_sb); 
                }

                // The vertical text store is emptied before nodes and node tables are written and
                // is emitted right after the node tables, so it holds only entries from this pass.
                ClearDictionaryOfVerticalText();
                for (int i = 0; i < m_LongitudinalSectionDefinition.Count; i++)
                {
                    DXF_DrawNode(ref dxf_sb, this.m_LongitudinalSectionDefinition[i].EndNode);
                    DXF_DrawLink(ref dxf_sb, this.m_LongitudinalSectionDefinition[i]);
                }
                DXF_DrawNode(ref dxf_sb, this.m_LongitudinalSectionDefinition[this.m_LongitudinalSectionDefinition.Count-1].StartNode);
                DXF_DrawNodeLabelDirectly(ref dxf_sb);
                foreach (KeyValuePair<string, cTable> nt_def in this.m_Def_NodeTables)
                {
                    DXF_DrawNodeTable(ref dxf_sb, nt_def.Value);
                }
                DXF_DrawVerticalTextDictionary(ref dxf_sb);
                DXF_DrawLinkLabelDirectly(ref dxf_sb);

                // The legend is emptied before the link tables and written after them, so it lists
                // only this pass's entries.
                m_LegendOfLinkTableText.Clear();
                foreach (KeyValuePair<string, cTable> lt_def in this.m_Def_LinkTables)
                {
                    DXF_DrawLinkTable(ref dxf_sb, lt_def.Value);
                }
                DXF_DrawLinkTableLegend(ref dxf_sb);

                // Reference plane
                if (m_Settings.ReferencePlaneShow)
                {
                    DXF_DrawReferencePlane(ref dxf_sb); 
                }
                // Vertical scale
                if (m_Settings.VerticalScaleShow)
                {
                    DXF_DrawVerticalScale(ref dxf_sb); 
                }
            }
        }

        /// <summary>
        /// Writes the page edge rectangle with the current pen style, then the margin rectangle
        /// dotted, when PageShow is set. Corners are given as (0, page height) and (page width, 0),
        /// with the margins inset on both axes for the inner rectangle.
        /// </summary>
        private void DXF_DrawPageEdgesAndMargins(ref StringBuilder dxf_sb)
        {
            if (m_Settings.PageShow)
            {
                string pen_style_name = "";
                float pen_style_length = 0.0f;
                int pen_style_tags = 0;
                sellaTiaLPDXF.GetPenStyleCharacteristics(this.m_StandardPen, ref pen_style_name, ref pen_style_length, ref pen_style_tags);

                sellaTiaLPDXF.GetEntity_RECT(ref dxf_sb, new PointF(0, m_Settings.PageSize.Height), new PointF(m_Settings.PageSize.Width, 0), "PageEdgesAndMargins", false, pen_style_name, pen_style_length, pen_style_tags);

                // The shared pen is switched to Dot only long enough to read its DXF style, then
                // restored, so later drawing keeps its dash style.
                DashStyle pen_style = this.m_StandardPen.DashStyle;
                this.m_StandardPen.DashStyle = DashStyle.Dot;
                sellaTiaLPDXF.GetPenStyleCharacteristics(this.m_StandardPen, ref pen_style_name, ref pen_style_length, ref pen_style_tags);
                sellaTiaLPDXF.GetEntity_RECT(ref dxf_sb, new PointF(m_Settings.PageMargins.Width, m_Settings.PageSize.Height - m_Settings.PageMargins.Height), new PointF(m_Settings.PageSize.Width - m_Settings.PageMargins.Width, m_Settings.PageMargins.Height), "PageEdgesAndMargins", false, pen_style_name, pen_style_length, pen_style_tags);
                this.m_StandardPen.DashStyle = pen_style;
            }
        }

        /// <summary>
        /// Writes a free-standing label at its Shift position, at 90 degrees unless IsHorizontal is
        /// set, on the given layer with the label's Format. The shared brush is recoloured to the
        /// label colour before the text is passed on, and that colour stays set after the call.
        /// </summary>
        private void DXF_DrawDirectLabel(ref StringBuilder dxf_sb, cDirectLabel direct_label, Font direct_label_font, Color direct_label_color, string direct_label_text, string LayerName)
        {
            float direct_label_px = 0;
            float direct_label_py = 0;

            direct_label_px = direct_label.Shift.X;
            direct_label_py = direct_label.Shift.Y;

            this.m_StandardBrush.Color = direct_label_color;
            float direct_label_angle = 0.0f;
            if (!direct_label.IsHorizontal)
            {
                direct_label_angle = 90.0f;
            }
            List<cVerticalText> list_of_text = null;
            DXF_DrawStringLocalVersion(ref list_of_text, ref dxf_sb, direct_label_text, direct_label_font, this.m_StandardBrush, direct_label_px, direct_label_py, direct_label_angle, LayerName, direct_label.Format);
        }
    }
}
