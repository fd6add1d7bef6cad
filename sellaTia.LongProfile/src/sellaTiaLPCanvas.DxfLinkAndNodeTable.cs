/*
 * Writes the longitudinal profile's links, link labels and node tables as DXF entities into a
 * shared StringBuilder, converting metre coordinates to drawing units with RecalculateMetersTo10MM
 * before each entity is written. DXF_DrawNodeTable walks the section backwards, starting at the
 * first link's end node and following each LinkIn until it reaches the last link's start node. It
 * passes every node it visits, along with the connected and elevation-breakpoint nodes of each
 * incoming link, to DXF_DrawNodeTableItem. That method writes text, a dynamic value profile or a
 * direction graphic, chosen by the table's GraphicStyle and values. Vertical table texts are
 * collected in a cTextStripe held in m_DictionaryOfVerticalText, while horizontal texts are
 * written at once as TEXT entities. The colour of the shared m_StandardBrush and the StringFormat
 * handed down are set by callers and changed by DXF_DrawNodeTableText, so that state carries over
 * from one call to the next.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Text;
using WeifenLuo.WinFormsUI.Docking;

namespace sellaTia.LongProfile
{
    internal partial class sellaTiaLPCanvas
    {
        #region DXF

        /// <summary>
        /// Writes one link in three steps: its connected nodes, then its outline as LINE entities
        /// on layer Link in black pen style, then the nodes at its elevation direction changes.
        /// </summary>
        private void DXF_DrawLink(ref StringBuilder dxf_sb, cLink link)
        {
            // Returning here also skips the connected and breakpoint nodes, not only the outline.
            if (link.StartNode == null || link.EndNode == null)
            {
                return;
            }

            int collection_count = 0;

            /*Common used PenStyleCharacteristics*/
            string pen_type = "";
            float pen_thickness = 0;
            int pen_colorindex = 0;
            // Pens.Black is turned once into a DXF line type, thickness and colour index, and
            // these are reused for every segment of this link.
            sellaTiaLPDXF.GetPenStyleCharacteristics(Pens.Black, ref pen_type, ref pen_thickness, ref pen_colorindex);
            /*Common used PenStyleCharacteristics (END)*/

            List<cNode> list_nodes_link = link.ConnectedNode_GetList();
            // A null or empty node list just draws no nodes; the outline below is still written.
            if (list_nodes_link != null && list_nodes_link.Count > 0)
            {
                collection_count = list_nodes_link.Count;
                for (int i = 0; i < collection_count; i++)
                {
                    DXF_DrawNode(ref dxf_sb, list_nodes_link[i]);
                }
            }

            // The region polyline is in metres; each vertex is converted into a new array, and the
            // returned list is not modified here.
            List<PointF> pl = link.GetRegionPolyline();
            PointF[] pl_1 = new PointF[pl.Count];
            float pl_x = 0;
            float pl_y = 0;
            collection_count = pl.Count;
            for (int i = 0; i < collection_count; i++)
            {
                RecalculateMetersTo10MM(pl[i].X, pl[i].Y, ref pl_x, ref pl_y);
                pl_1[i].X = pl_x;
                pl_1[i].Y = pl_y;
            }
            /*draw*/
            if (link.Type == eLinkType.LogicalConnection)
            {
                // A logical connection is one straight segment between the first two converted
                // vertices, so the polyline needs at least two points here.
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, pl_1[0].X, pl_1[0].Y, pl_1[1].X, pl_1[1].Y,
                    "Link",
                    false, pen_type, pen_thickness, pen_colorindex);

            }
            else if (link.Type == eLinkType.Duct || link.Type == eLinkType.HouseConnection)
            {
                //drawing breakable lines 
                collection_count = pl_1.Count() / 2;
                // The vertex array is split into two halves, and each half is written as its own
                // open chain. With 8 vertices the half is 4: this loop writes 0-1, 1-2 and 2-3,
                // and the next loop writes 4-5, 5-6 and 6-7, so no segment joins 3 to 4 or 7 back
                // to 0. With 7 vertices the half is 3 and the second chain gets the extra vertex.
                for (int i = 0; i < collection_count - 1; i++)
                {
                    sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, pl_1[i].X, pl_1[i].Y, pl_1[i + 1].X, pl_1[i + 1].Y,
                        "Link",
                        false, pen_type, pen_thickness, pen_colorindex);

                }
                for (int i = collection_count; i < pl_1.Count() - 1; i++)
                {
                    sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, pl_1[i].X, pl_1[i].Y, pl_1[i + 1].X, pl_1[i + 1].Y,
                        "Link",
                        false, pen_type, pen_thickness, pen_colorindex);

                }
            }

            //direction changes
            list_nodes_link = sellaTiaLPMain.ListOfNodesFromLinkElevationDirectionalBreakpoints(link, false, true);
            // Nodes at the link's elevation direction changes are written after the outline, so
            // they follow the link lines in the DXF output.
            if (list_nodes_link != null && list_nodes_link.Count > 0)
            {
                collection_count = list_nodes_link.Count;
                for (int i = 0; i < collection_count; i++)
                {
                    DXF_DrawNode(ref dxf_sb, list_nodes_link[i]);
                }
            }
        }

        /// <summary>
        /// Labels every link of m_LongitudinalSectionDefinition in list order using the link table
        /// font; DXF_DrawLinkDirectLabel decides per link type whether a label appears.
        /// </summary>
        private void DXF_DrawLinkLabelDirectly(ref StringBuilder dxf_sb)
        {
            int collection_count = m_LongitudinalSectionDefinition.Count;
            for (int i = 0; i < collection_count; i++)
            {
                DXF_DrawLinkDirectLabel(ref dxf_sb, m_Settings.LinkTableTextFont, m_LongitudinalSectionDefinition[i]);
            }
        }

        /// <summary>
        /// Writes a link's label on layer LinkLabel. The label is anchored at the midpoint of two
        /// region vertices, can be rotated with the link, and is offset by the configured shift
        /// scaled by m_ScaleRate.
        /// </summary>
        private void DXF_DrawLinkDirectLabel(ref StringBuilder dxf_sb, Font name_font, cLink link)
        {

            // A label needs both the per-type Show switch and a matching entry in
            // m_Def_LinkTables; a missing table name skips the label instead of failing on the
            // dictionary lookup.
            if (m_Settings.LinkTypeDirectLabel[link.Type].Show && m_Def_LinkTables.ContainsKey(m_Settings.LinkTypeDirectLabel[link.Type].TableName))
            {
                string text = sellaTiaLPMain.GetLinkTableText(m_Def_LinkTables[m_Settings.LinkTypeDirectLabel[link.Type].TableName], link);

                if (text.Length > 0)
                {
                    //point on front of the start node
                    List<PointF> pl = link.GetRegionPolyline();
                    // Only the first four region vertices are read, so the region polyline needs
                    // at least four points, even for a logical connection.
                    PointF[] pl_array = new PointF[4];

                    float s_x = 0;
                    float s_y = 0;
                    float pl_x = 0;
                    float pl_y = 0;

                    for (int i = 0; i < 4; i++)
                    {
                        RecalculateMetersTo10MM(pl[i].X, pl[i].Y, ref pl_x, ref pl_y);
                        pl_array[i].X = (pl_x);
                        pl_array[i].Y = (pl_y);
                    }

                    // A logical connection is labelled at the midpoint of vertices 0 and 1; every
                    // other type is labelled at the midpoint of vertices 2 and 3.
                    if (link.Type == eLinkType.LogicalConnection)
                    {
                        s_x = (pl_array[0].X + pl_array[1].X) / 2;
                        s_y = (pl_array[0].Y + pl_array[1].Y) / 2;
                    }
                    else
                    {
                        s_x = (pl_array[2].X + pl_array[3].X) / 2;
                        s_y = (pl_array[2].Y + pl_array[3].Y) / 2;
                    }

                    float angle = 0;
                    // Horizontal labels keep angle 0. Otherwise the label takes the angle from
                    // vertex 0 to vertex 1, negated before it is used as the text rotation.
                    if (!m_Settings.LinkTypeDirectLabel[link.Type].IsHorizontal)
                    {
                        angle = (float)(sellaTiaLPMain.GetAngle(pl_array[0], pl_array[1])) * -1;
                    }

                    float shift_x = 0;
                    float shift_y = 0;
                    // The configured shift is multiplied by m_ScaleRate; a Shift of (2, 3) with a
                    // rate of 10 gives offsets of 20 and 30.
                    shift_x = (float)(m_ScaleRate * m_Settings.LinkTypeDirectLabel[link.Type].Shift.X);
                    shift_y = (float)(m_ScaleRate * m_Settings.LinkTypeDirectLabel[link.Type].Shift.Y);
                    // For a rotated label, the x offset is scaled by sin and the y offset by cos
                    // of the angle. At 30 degrees, offsets of 20 and 30 become 10 and about 25.98.
                    // At exactly 0 degrees both offsets are kept in full.
                    if (angle != 0)
                    {
                        shift_x *= (float)Math.Sin(angle * Math.PI / 180);
                        shift_y *= (float)Math.Cos(angle * Math.PI / 180);
                    }

                    // The shift is subtracted, so a positive configured shift moves the anchor
                    // toward smaller x and y.
                    s_x -= shift_x;
                    s_y -= shift_y;

                    // m_StandardBrush is shared; its colour is set here to the link type's pen
                    // colour and stays set for the next user of the brush.
                    m_StandardBrush.Color = m_Settings.LinkTypePen[link.Type].Color;

                    List<cVerticalText> list_of_text = null;
                    DXF_DrawStringLocalVersion(ref list_of_text, ref dxf_sb, text, name_font, m_StandardBrush,
                        s_x, s_y, angle, "LinkLabel", m_Settings.LinkTypeDirectLabel[link.Type].Format);

                }
            }
        }
        /// <summary>
        /// Writes one node table row. The walk visits nodes from
        /// m_LongitudinalSectionDefinition[0].EndNode back through each LinkIn until the last
        /// link's StartNode. Afterwards, a shown table also gets its boundary rectangle and
        /// caption.
        /// </summary>
        private void DXF_DrawNodeTable(ref StringBuilder dxf_sb, cTable table)
        {
            // A table that is neither shown nor dynamically shown writes nothing, not even a
            // caption.
            if (!table.Show && !table.ShowDynamic) { return; }

            float c_x = 0;
            float c_y = 0;

            /*Common used PenStyleCharacteristics*/
            string pen_type = "";
            float pen_thickness = 0;
            int pen_colorindex = 0;
            sellaTiaLPDXF.GetPenStyleCharacteristics(m_StandardPen, ref pen_type, ref pen_thickness, ref pen_colorindex);
            /*Common used PenStyleCharacteristics (END)*/
            PointF p0 = new PointF();
            PointF p1 = new PointF();

            // One StringFormat serves every item of this table. DXF_DrawNodeTableText changes its
            // alignments in place, so each node starts with whatever alignment the previous node
            // left. The format is disposed only at the end of this method.
            StringFormat node_sf = new StringFormat();
            node_sf.Alignment = table.TextAlignment;
            node_sf.LineAlignment = table.TextLineAlignment;

            // DXF_DrawNodeTableText takes its DXF colour index from this brush colour, so the
            // colour must be set before any item is drawn.
            m_StandardBrush.Color = table.DisplayColor;

            List<cNode> list = null;

            // The section definition must hold at least one link; the walk starts at the end node
            // of its first entry.
            cLink link = m_LongitudinalSectionDefinition[0];
            cNode node = link.EndNode;
            while (node != null)
            {
                DXF_DrawNodeTableItem(ref dxf_sb, table, node, node_sf, pen_type, pen_thickness, pen_colorindex);

                if (node.LinkIn != null)
                {
                    // The last link's start node is drawn, but the walk ends there, so the
                    // contents of that node's incoming link are not visited.
                    if (node != m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode)
                    {
                        // Connected nodes of the incoming link are listed here only for
                        // non-dynamic tables; for dynamic tables, DXF_DrawNodeTableDynamicLayer
                        // reaches them when it draws the profile.
                        if (!table.IsDynamic)
                        {
                            list = node.LinkIn.ConnectedNode_GetList();
                            if (list != null && list.Count > 0)
                            {
                                for (int i = 0, iCount = list.Count; i < iCount; i++)
                                {
                                    DXF_DrawNodeTableItem(ref dxf_sb, table, list[i], node_sf, pen_type, pen_thickness, pen_colorindex);
                                }
                            }
                        }

                        list = sellaTiaLPMain.ListOfNodesFromLinkElevationDirectionalBreakpoints(node.LinkIn, true, false);
                        if (list != null && list.Count > 0)
                        {
                            for (int i = 0, iCount = list.Count; i < iCount; i++)
                            {
                                DXF_DrawNodeTableItem(ref dxf_sb, table, list[i], node_sf, pen_type, pen_thickness, pen_colorindex);
                            }

                        }
                        // Step backwards: the next node is the start of the link entering the
                        // current one.
                        node = node.LinkIn.StartNode;
                    }
                    else { node = null; }
                }
                else { node = null; }
            }

            // Only a visible table gets a boundary and caption; a table shown just dynamically
            // gets neither.
            if (table.Show)
            {
                if (table.DrawBoundary)
                {
                    node = m_LongitudinalSectionDefinition[0].EndNode;
                    // Only the x result of the conversion is used. The y values come from the page
                    // offset, table position and height: PageEdgeToZero.Y 100, DisplayPosition 40
                    // and DisplayHeight 15 give a top of 140 and a bottom of 125.
                    RecalculateMetersTo10MM(node.Stationing, m_GridRect.Bottom, ref c_x, ref c_y);
                    p0.X = c_x;
                    p0.Y = m_Settings.PageEdgeToZero.Y + table.DisplayPosition;

                    node = m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode;
                    RecalculateMetersTo10MM(node.Stationing, m_GridRect.Bottom, ref c_x, ref c_y);
                    p1.X = c_x;
                    p1.Y = m_Settings.PageEdgeToZero.Y + table.DisplayPosition - table.DisplayHeight;

                    sellaTiaLPDXF.GetEntity_RECT(ref dxf_sb, p0, p1, "NodeTable", false, pen_type, pen_thickness, pen_colorindex);
                }
                DXF_DrawTableCaption(ref dxf_sb, table, "NodeTable", m_Settings.NodeTableCaptionFont,
                    m_Settings.NodeTableCaptionAlignment);
            }

            node_sf.Dispose();
        }

        /// <summary>
        /// Writes one node's column in a table. It computes the column x from stationing and the
        /// row's top and bottom y, then draws text values, the dynamic profile, or a graphic,
        /// chosen by GraphicStyle.
        /// </summary>
        private void DXF_DrawNodeTableItem(ref StringBuilder dxf_sb, cTable table, cNode node, StringFormat sf, string line_type, float thickness, int color_index)
        {
            // table.Types holds node types as integers, so the enum is cast before the lookup.
            if (!table.Types.Contains(((int)node.Type))) { return; }

            List<cVerticalText> list_of_text_horizontal = null;
            List<cVerticalText> list_of_text = null;

            float c_x = 0;
            float c_y = 0;

            PointF p0 = new PointF();
            PointF p1 = new PointF();

            float c_xf = 0;
            float c_yf = 0;

            RecalculateMetersTo10MM(node.Stationing, m_GridRect.Bottom, ref c_xf, ref c_yf);
            p0.X = c_xf;
            p0.Y = m_Settings.PageEdgeToZero.Y + table.DisplayPosition;

            p1.X = c_xf;
            p1.Y = m_Settings.PageEdgeToZero.Y + table.DisplayPosition - table.DisplayHeight;

            // The row's top y, truncated to an int, is the key of the vertical text stripe. Every
            // node of one table shares that stripe, and so would any tables whose tops truncate to
            // the same integer.
            int sta_key = (int)p0.Y;

            if (table.GraphicStyle == eTableGraphic.None)
            {
                // The stripe is created once per key, on the first node with vertical text, using
                // a new Font built from the settings font.
                if (!table.TextIsHorizontal && !m_DictionaryOfVerticalText.ContainsKey(sta_key))
                {
                    cTextStripe vText = new cTextStripe(p0.Y, p1.Y, new Font(m_Settings.NodeTableTextFont, m_Settings.NodeTableTextFont.Style));
                    m_DictionaryOfVerticalText.Add(sta_key, vText);
                }

                // The column separator is drawn only for vertical text; horizontal rows get no
                // line per node.
                if (table.DrawBoundary && !table.TextIsHorizontal)
                {
                    sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p0.X, p0.Y, p1.X, p1.Y,
                        "NodeTable",
                        false, line_type, thickness, color_index);
                }
                c_x = 0;
                c_y = 0;
                // c_x and c_y are reused to receive the node's two values, which are passed on as
                // value_in and value_out. A true result selects the numeric path; false selects
                // the plain text path below.
                if (sellaTiaLPMain.FillNodeTableValuesOfNode(table, node, ref c_x, ref c_y))
                {
                    // The profile is drawn only for dynamic tables, never at the last link's start
                    // node, and only when neither value is NaN.
                    bool draw_dynamic_layer = table.IsDynamic
                        && node != m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode
                        && !float.IsNaN(c_x) && !float.IsNaN(c_y);

                    if (table.Show)
                    {
                        // Vertical texts go into the shared stripe list for later output. The
                        // horizontal branch passes a null list, which makes DXF_DrawNodeTableText
                        // write TEXT entities immediately.
                        if (!table.TextIsHorizontal)
                        {
                            list_of_text = m_DictionaryOfVerticalText[sta_key].list_of_text;
                            DXF_DrawNodeTableText(ref list_of_text, ref dxf_sb, table, node,
                                m_Settings.NodeTableTextFont, sf,
                                p0.X, (p0.Y + p1.Y) / 2,
                                c_x, c_y, "");
                            if (draw_dynamic_layer)
                            {
                                DXF_DrawNodeTableDynamicLayer(ref list_of_text, ref dxf_sb, table, node,
                                    m_Settings.NodeTableTextFont, sf, c_x, c_y);
                            }
                        }
                        else
                        {
                            DXF_DrawNodeTableText(ref list_of_text_horizontal, ref dxf_sb, table, node,
                                m_Settings.NodeTableTextFont, sf,
                                p0.X, (p0.Y + p1.Y) / 2,
                                c_x, c_y, "");
                            if (draw_dynamic_layer)
                            {
                                DXF_DrawNodeTableDynamicLayer(ref list_of_text_horizontal, ref dxf_sb, table, node,
                                    m_Settings.NodeTableTextFont, sf, c_x, c_y);
                            }
                        }
                    }
                    else if (table.ShowDynamic && draw_dynamic_layer)
                    {
                        // With only ShowDynamic set, just the profile lines appear; list_of_text
                        // is still null here, and the dynamic layer writes texts only for shown
                        // tables.
                        DXF_DrawNodeTableDynamicLayer(ref list_of_text, ref dxf_sb, table, node,
                            m_Settings.NodeTableTextFont, sf, c_x, c_y);
                    }
                }
                else
                {
                    // Non-numeric tables write text only when Show is set; ShowDynamic alone has
                    // no effect on them.
                    if (table.Show)
                    {
                        string text = sellaTiaLPMain.GetNodeTableText(table, node);
                        if (text.Length > 0)
                        {
                            if (!table.TextIsHorizontal)
                            {
                                list_of_text = m_DictionaryOfVerticalText[sta_key].list_of_text;
                                DXF_DrawNodeTableText(ref list_of_text, ref dxf_sb, table, node,
                                    m_Settings.NodeTableTextFont, sf,
                                    p0.X, (p0.Y + p1.Y) / 2,
                                    c_x, c_y, text);
                                // The texts of nodes connected on the incoming link follow, except
                                // at the last link's start node, where the walk stops.
                                if (node != m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode)
                                {
                                    DXF_DrawNodeTableNonDynamicLayer(ref list_of_text, ref dxf_sb, table, node,
                                    m_Settings.NodeTableTextFont, sf);
                                }
                            }
                            else
                            {
                                DXF_DrawNodeTableText(ref list_of_text_horizontal, ref dxf_sb, table, node,
                                    m_Settings.NodeTableTextFont, sf,
                                    p0.X, (p0.Y + p1.Y) / 2,
                                    c_x, c_y, text);
                                if (node != m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode)
                                {
                                    DXF_DrawNodeTableNonDynamicLayer(ref list_of_text_horizontal, ref dxf_sb, table, node,
                                    m_Settings.NodeTableTextFont, sf);
                                }
                            }
                        }
                    }
                }
            }
            else if (table.GraphicStyle == eTableGraphic.NodeDirection)
            {
                // A graphic style draws only its graphic; no value text or separator line is
                // written for the node.
                DXF_DrawNodeTableGraphic_NodeDirections(ref dxf_sb, table, node, p0, p1, line_type, thickness, color_index);
            }
            else if (table.GraphicStyle == eTableGraphic.NodeExternConnection)
            {
                DXF_DrawNodeTableGraphic_NodeExternConnections(ref dxf_sb, table, node,
                    m_Settings.NodeTableTextFont, sf, p0, p1, line_type, thickness, color_index);
            }
        }

        /// <summary>
        /// Writes one cell. A non-empty text_to_draw is drawn as given. Otherwise the values are
        /// formatted with table.DisplayFormat: one centred value when value_in equals value_out, or
        /// two values aligned to opposite sides when they differ. Each text is added to
        /// list_of_text, or written at once as a TEXT entity on layer NodeTable when that list is
        /// null.
        /// </summary>
        private void DXF_DrawNodeTableText(ref List<cVerticalText> list_of_text, ref StringBuilder dxf_sb, cTable table, cNode node, Font table_font, StringFormat sf, float px, float py, float value_in, float value_out, string text_to_draw = "")
        {
            /*Common used PenStyleCharacteristics*/
            string pen_type = "";
            float pen_thickness = 0;
            int pen_colorindex = 0;
            sellaTiaLPDXF.GetPenStyleCharacteristics(m_StandardPen, ref pen_type, ref pen_thickness, ref pen_colorindex);

            // The line type and thickness come from the pen, but the colour index is replaced by
            // the one matching m_StandardBrush.
            pen_colorindex = sellaTiaLPDXF.GetACIFromColor(m_StandardBrush.Color);
            float text_rotation = 0;
            // Vertical tables rotate their text by 90 degrees.
            if (!table.TextIsHorizontal) { text_rotation = 90; }

            if (text_to_draw.Length > 0)
            {
                DXF_DrawStringLocalVersion(ref list_of_text, ref dxf_sb, text_to_draw,
                    table_font, m_StandardBrush,
                    px, py, text_rotation,
                    "NodeTable", sf);
            }
            else
            {
                // Two NaN values never compare equal, so they take the else branch; the range
                // checks there also fail for NaN, and nothing is written.
                if (value_in == value_out)
                {
                    if (table.TextIsHorizontal)
                    {
                        if (table.Show && table.IsPartOfLongitudinalSection)
                        {
                            // Horizontal text is centred only for a shown table that is part of
                            // the longitudinal section; otherwise the alignment left by earlier
                            // calls stays.
                            if (sf.Alignment != StringAlignment.Center) { sf.Alignment = StringAlignment.Center; }
                            if (sf.LineAlignment != StringAlignment.Center) { sf.LineAlignment = StringAlignment.Center; }
                        }
                    }
                    else
                    {
                        sf.Alignment = StringAlignment.Center; sf.LineAlignment = StringAlignment.Center;
                    }

                    // The bounds are exclusive: with MinValue 0 and MaxValue 100, a value of
                    // exactly 0 or 100 is not written.
                    if (table.MinValue < value_in && value_in < table.MaxValue)
                    {
                        if (list_of_text != null)
                        {
                            // A DisplayFormat such as {0:F2} would turn 312.456 into 312.46; the
                            // collected entry's width is set to the font height.
                            cVerticalText vtext = new cVerticalText(string.Format(table.DisplayFormat, value_in), px, py, sf, m_StandardBrush);
                            vtext.width = table_font.Height;
                            list_of_text.Add(vtext);
                        }
                        else
                        {
                            sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, new PointF(px, py), "NodeTable",
                                string.Format(table.DisplayFormat, value_in), table_font.Size, text_rotation, sf.Alignment, sf.LineAlignment,
                                false, pen_type, pen_thickness, pen_colorindex);
                        }
                    }
                }
                else
                {
                    // Differing values are split: value_in is aligned Near, on the axis that
                    // matches the text direction, and value_out is later aligned Far, at the same
                    // anchor.
                    if (table.TextIsHorizontal)
                    {
                        sf.Alignment = StringAlignment.Near;
                    }
                    else { sf.LineAlignment = StringAlignment.Near; }

                    // This check and the one for value_out both test value_in, so value_out is
                    // written whenever value_in is inside the range.
                    if (table.MinValue < value_in && value_in < table.MaxValue)
                    {
                        if (list_of_text != null)
                        {
                            cVerticalText vtext = new cVerticalText(string.Format(table.DisplayFormat, value_in), px, py, sf, m_StandardBrush);
                            vtext.width = table_font.Height;
                            list_of_text.Add(vtext);
                        }
                        else
                        {
                            sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, new PointF(px, py), "NodeTable",
                            string.Format(table.DisplayFormat, value_in), table_font.Size, text_rotation, sf.Alignment, sf.LineAlignment,
                            false, pen_type, pen_thickness, pen_colorindex);
                        }
                    }

                    if (table.TextIsHorizontal)
                    {
                        sf.Alignment = StringAlignment.Far;
                    }
                    else { sf.LineAlignment = StringAlignment.Far; }

                    if (table.MinValue < value_in && value_in < table.MaxValue)
                    {
                        if (list_of_text != null)
                        {
                            // The collected value_out entry is placed 1 unit left of px, while the
                            // direct TEXT entity below uses px unchanged.
                            cVerticalText vtext = new cVerticalText(string.Format(table.DisplayFormat, value_out), px - 1, py, sf, m_StandardBrush);
                            vtext.width = table_font.Height;
                            list_of_text.Add(vtext);
                        }
                        else
                        {
                            sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, new PointF(px, py), "NodeTable",
                            string.Format(table.DisplayFormat, value_out), table_font.Size, text_rotation, sf.Alignment, sf.LineAlignment,
                            false, pen_type, pen_thickness, pen_colorindex);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// For a dynamic table, draws the value profile from this node back along its incoming
        /// link. The profile is a polyline in metre space, with a region edge or stationing as x
        /// and a table value as y. It is converted and written as LINE entities in the table's
        /// DrawPen style. For a shown table, it also writes separators and texts for the nodes
        /// connected on that link.
        /// </summary>
        private void DXF_DrawNodeTableDynamicLayer(ref List<cVerticalText> list_of_text, ref StringBuilder dxf_sb, cTable table, cNode node, Font table_font, StringFormat sf, float value_in, float value_out)
        {
            /*Common used PenStyleCharacteristics*/
            string pen_type = "";
            float pen_thickness = 0;
            int pen_colorindex = 0;
            sellaTiaLPDXF.GetPenStyleCharacteristics(m_StandardPen, ref pen_type, ref pen_thickness, ref pen_colorindex);
            /*Common used PenStyleCharacteristics (END)*/

            List<PointF> point_array = new List<PointF>();

            PointF p_start = new PointF(node.Region[1].X, value_out);
            PointF p0 = new PointF();
            PointF p1 = new PointF();
            float c_x = 0;
            float c_y = 0;

            // The profile starts at this node's Region[2].X, at its incoming value.
            PointF p_end = new PointF(node.Region[2].X, value_in);
            point_array.Add(p_end);

            if (node.LinkIn != null)
            {
                // The link's values overwrite value_in and value_out. If this call returns false,
                // the profile keeps only its first point and no line is written.
                if (sellaTiaLPMain.FillNodeTableValuesOfLink(table, node.LinkIn, ref value_in, ref value_out))
                {
                    // The far end is the incoming link's start node at Region[1].X, with the
                    // link's outgoing value. PointF is a struct, so later overwrites of value_out
                    // do not move this point.
                    PointF p_node = new PointF(node.LinkIn.StartNode.Region[1].X, value_out);
                    List<cNode> list = node.LinkIn.ConnectedNode_GetList();
                    if (list != null && list.Count > 0)
                    {
                        for (int i = 0, iCount = list.Count; i < iCount; i++)
                        {
                            if (table.Types.Contains(((int)list[i].Type)))
                            {
                                // Each matching connected node overwrites value_in and value_out
                                // again with its own values.
                                if (sellaTiaLPMain.FillNodeTableValuesOfNode(table, list[i], ref value_in, ref value_out))
                                {
                                    // Only points strictly between the two ends in x are kept, in
                                    // list order rather than sorted. With ends at 10 and 50, a
                                    // node at stationing 30 with values 2.0 and 2.5 adds (30, 2.5)
                                    // and then (30, 2.0); a node at 60 is dropped.
                                    PointF p_node2 = new PointF(list[i].Stationing, value_out);
                                    if (p_end.X < p_node2.X && p_node2.X < p_node.X)
                                    {
                                        point_array.Add(p_node2);
                                    }

                                    // A second point at the same stationing is added only when the
                                    // node's two values differ, which forms a vertical step.
                                    if (!value_in.Equals(value_out))
                                    {
                                        PointF p_node1 = new PointF(list[i].Stationing, value_in);
                                        if (p_end.X < p_node1.X && p_node2.X < p_node.X)
                                        {
                                            point_array.Add(p_node1);
                                        }
                                    }
                                    if (table.Show)
                                    {
                                        RecalculateMetersTo10MM(list[i].Stationing, m_GridRect.Bottom, ref c_x, ref c_y);
                                        p0.X = c_x;
                                        p0.Y = m_Settings.PageEdgeToZero.Y + table.DisplayPosition;

                                        p1.X = c_x;
                                        p1.Y = m_Settings.PageEdgeToZero.Y + table.DisplayPosition - table.DisplayHeight;

                                        if (table.DrawBoundary && !table.TextIsHorizontal)
                                        {
                                            sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p0.X, p0.Y, p1.X, p1.Y,
                                            "NodeTable",
                                            false, pen_type, pen_thickness, pen_colorindex);
                                        }

                                        DXF_DrawNodeTableText(ref list_of_text, ref dxf_sb, table, list[i], table_font, sf, p0.X, (p0.Y + p1.Y) / 2, value_in, value_out);
                                    }
                                }
                            }
                        }
                    }
                    // The start-node point closes the list, so k inner points give k + 2 points
                    // and k + 1 segments.
                    point_array.Add(p_node);
                }
            }

            if (point_array.Count > 0)
            {
                /*Common used PenStyleCharacteristics*/
                string pen_type_1 = "";
                float pen_thickness_1 = 0;
                int pen_colorindex_1 = 0;
                sellaTiaLPDXF.GetPenStyleCharacteristics(table.DrawPen, ref pen_type_1, ref pen_thickness_1, ref pen_colorindex_1);
                /*Common used PenStyleCharacteristics (END)*/
                PointF new_p0 = new PointF();
                PointF new_p1 = new PointF();
                float n_x = 0; float n_y = 0;
                // Each point is joined to the next; n points give n - 1 segments, and a single
                // point writes nothing.
                for (int i = point_array.Count - 1, iCount = 0; iCount < i; iCount++)
                {
                    RecalculateMetersTo10MM(point_array[iCount].X, point_array[iCount].Y, ref n_x, ref n_y);
                    new_p0.X = n_x;
                    new_p0.Y = n_y;

                    RecalculateMetersTo10MM(point_array[iCount + 1].X, point_array[iCount + 1].Y, ref n_x, ref n_y);
                    new_p1.X = n_x;
                    new_p1.Y = n_y;

                    if (iCount == 0)
                    {
                        // On the first segment only, when this node's stationing has a reference
                        // plane change, the second point's y is converted using the first point's
                        // x and its own value.
                        if (IsThereChangeOfStationingReferencePlanePoint(node.Stationing))
                        {
                            /*move the second point to vertical position of the first point*/
                            RecalculateMetersTo10MM(point_array[iCount].X, point_array[iCount + 1].Y, ref n_x, ref n_y);
                            new_p1.Y = n_y;
                        }
                    }

                    sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, new_p0.X, new_p0.Y, new_p1.X, new_p1.Y,
                        "NodeTable",
                        false,
                        pen_type_1, pen_thickness_1, pen_colorindex_1);
                }
            }
        }

        /// <summary>
        /// For a non-numeric table, writes the texts of the nodes connected on this node's incoming
        /// link. Each node of a listed type with non-empty text gets an optional vertical separator
        /// and its text at the row's middle.
        /// </summary>
        private void DXF_DrawNodeTableNonDynamicLayer(ref List<cVerticalText> list_of_text, ref StringBuilder dxf_sb, cTable table, cNode node, Font table_font, StringFormat sf)
        {
            if (node.LinkIn == null) { return; }
            List<cNode> list = node.LinkIn.ConnectedNode_GetList();
            if (list == null || list.Count == 0) { return; }

            /*Common used PenStyleCharacteristics*/
            string pen_type = "";
            float pen_thickness = 0;
            int pen_colorindex = 0;
            sellaTiaLPDXF.GetPenStyleCharacteristics(m_StandardPen, ref pen_type, ref pen_thickness, ref pen_colorindex);
            /*Common used PenStyleCharacteristics (END)*/

            PointF p0 = new PointF();
            PointF p1 = new PointF();

            float c_x = 0;
            float c_y = 0;

            for (int i = list.Count, iCount = 0; iCount < i; iCount++)
            {
                if (table.Types.Contains(((int)list[iCount].Type)))
                {
                    string text = sellaTiaLPMain.GetNodeTableText(table, list[iCount]);
                    if (text.Length > 0)
                    {
                        RecalculateMetersTo10MM(list[iCount].Stationing, m_GridRect.Bottom, ref c_x, ref c_y);
                        p0.X = c_x;
                        p0.Y = m_Settings.PageEdgeToZero.Y + table.DisplayPosition;

                        p1.X = c_x;
                        p1.Y = m_Settings.PageEdgeToZero.Y + table.DisplayPosition - table.DisplayHeight;

                        if (table.DrawBoundary && !table.TextIsHorizontal)
                        {
                            sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p0.X, p0.Y, p1.X, p1.Y,
                            "NodeTable",
                            false, pen_type, pen_thickness, pen_colorindex);
                        }
                        // NaN is passed for the values because the non-empty text selects the text
                        // branch, which never reads them.
                        DXF_DrawNodeTableText(ref list_of_text, ref dxf_sb, table, list[iCount],
                                    table_font, sf,
                                    p0.X, (p0.Y + p1.Y) / 2, float.NaN, float.NaN, text);
                    }
                }
            }
        }

        /// <summary>
        /// Draws a node's direction symbol in its table cell: the node shape at the cell centre,
        /// plus an arm with an arrowhead for the incoming link, the outgoing link and each further
        /// connected link. Arm angles are measured relative to the incoming link's angle, and the
        /// incoming arm is always drawn to the right.
        /// </summary>
        private void DXF_DrawNodeTableGraphic_NodeDirections(ref StringBuilder dxf_sb, cTable table, cNode node, PointF p0, PointF p1, string line_type, float thickness, int color_index)
        {
            PointF center = new PointF(p0.X, (p0.Y + p1.Y) / 2);
            PointF pmiddle = new PointF();
            PointF pend = new PointF();

            // The arm length is half the row height and the symbol diameter is a third of that: a
            // row 30 units high gives arms of 15 and a diameter of 5. Abs keeps both positive
            // because p1 lies below p0.
            float arr_lenght = Math.Abs(p1.Y - p0.Y) / 2;
            float diameter = arr_lenght / 3;
            RectangleF rec = new RectangleF(center.X - diameter / 2, center.Y - diameter / 2, diameter, diameter);
            // Shapes other than Circle and Rectangle get no symbol, but their arms are still
            // drawn.
            if (node.Shape == eShape.Circle)
            {
                sellaTiaLPDXF.GetEntity_CIRCLE(ref dxf_sb, center, "NodeTable", Math.Abs(diameter / 2), false, line_type, thickness, color_index);
            }
            else if (node.Shape == eShape.Rectangle)
            {
                sellaTiaLPDXF.GetEntity_RECT(ref dxf_sb, rec.Location, new PointF(rec.Right, rec.Bottom), "NodeTable", false, line_type, thickness, color_index);
            }
            double angle_out = 0;
            double angle_in = 0;
            cPoint3D pC = new cPoint3D();
            cPoint3D pA = new cPoint3D();
            cPoint3D pB = new cPoint3D();

            pA.x = node.X;
            pA.y = node.Y;
            if (node.LinkIn != null)
            {
                pB.x = node.LinkIn.StartNode.X;
                pB.y = node.LinkIn.StartNode.Y;

                // Angles are computed from the nodes' plan X and Y, not from profile coordinates.
                angle_in = sellaTiaLPMain.AngleOfLine_Smernice(pB, pA);
                // The incoming arm is fixed along +x whatever its real angle; angle_in serves only
                // as the reference for the other arms.
                pmiddle.X = center.X + arr_lenght;
                pmiddle.Y = center.Y;
                // pend is taken diameter/2 along the segment from the centre toward the arm end,
                // so the arm line stops at the symbol edge.
                pend = sellaTiaLPMain.PointOnLineSegmentByDistance(center, pmiddle, diameter / 2);
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb,
                    pmiddle.X, pmiddle.Y, pend.X, pend.Y,
                    "NodeTable", false, line_type, thickness, color_index);
                // When DataReversed is set, the arrowhead's start and end arguments are swapped
                // and its offset changes from diameter/2 to 0, which flips the incoming arrow.
                if (!sellaTiaLPMain.DataReversed)
                {
                    DXF_DrawArrowhead(ref dxf_sb,
                        pmiddle, center,
                        diameter, line_type, thickness, color_index, diameter / 2);
                }
                else
                {
                    DXF_DrawArrowhead(ref dxf_sb,
                        center, pmiddle,
                        diameter, line_type, thickness, color_index, 0);
                }
            }
            else
            {
                // NaN marks a missing incoming link for the outgoing-arm step below.
                angle_in = double.NaN;
            }

            if (node.LinkOut != null)
            {
                pB.x = node.LinkOut.EndNode.X;
                pB.y = node.LinkOut.EndNode.Y;

                angle_out = sellaTiaLPMain.AngleOfLine_Smernice(pB, pA);

                // Without an incoming link, the reference becomes angle_out + 180, so the relative
                // angle is -180 and the outgoing arm points left.
                if (Double.IsNaN(angle_in))
                {
                    angle_in = 180 + angle_out;
                }
                // The arm angle works out to angle_out - angle_in: with angle_in 30 and angle_out
                // 120 it is 90, so pmiddle lies at (cx, cy + arm length).
                angle_out = angle_in - angle_out;
                angle_out = -1 * angle_out;
                pmiddle.X = center.X + (float)(arr_lenght * Math.Cos(angle_out * Math.PI / 180));
                pmiddle.Y = center.Y + (float)(arr_lenght * Math.Sin(angle_out * Math.PI / 180));

                pend = sellaTiaLPMain.PointOnLineSegmentByDistance(center, pmiddle, diameter / 2);

                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb,
                    pmiddle.X, pmiddle.Y, pend.X, pend.Y,
                    "NodeTable", false, line_type, thickness, color_index);
                // The outgoing arrow uses the opposite argument order to the incoming one, and
                // DataReversed swaps it in the same way.
                if (!sellaTiaLPMain.DataReversed)
                {
                    DXF_DrawArrowhead(ref dxf_sb,
                    center, pmiddle,
                    diameter, line_type, thickness, color_index, 0);
                }
                else
                {
                    DXF_DrawArrowhead(ref dxf_sb,
                        pmiddle, center,
                        diameter, line_type, thickness, color_index, diameter / 2);
                }
            }

            // Each further connected link gets an arm pointing toward its other end, relative to
            // angle_in. Its arrow direction depends only on whether this node is the link's start
            // or end; DataReversed is not read here.
            List<cLink> list_of_connected_links = node.ConnectedLink_GetList();
            if (list_of_connected_links != null && list_of_connected_links.Count > 0)
            {
                for (int i = list_of_connected_links.Count, iCount = 0; iCount < i; iCount++)
                {
                    if (node == list_of_connected_links[iCount].StartNode)
                    {
                        pB.x = list_of_connected_links[iCount].EndNode.X;
                        pB.y = list_of_connected_links[iCount].EndNode.Y;
                    }
                    else if (node == list_of_connected_links[iCount].EndNode)
                    {
                        pB.x = list_of_connected_links[iCount].StartNode.X;
                        pB.y = list_of_connected_links[iCount].StartNode.Y;
                    }

                    angle_out = sellaTiaLPMain.AngleOfLine_Smernice(pB, pA);

                    angle_out = angle_in - angle_out;
                    angle_out = -1 * angle_out;
                    pmiddle.X = center.X + (float)(arr_lenght * Math.Cos(angle_out * Math.PI / 180));
                    pmiddle.Y = center.Y + (float)(arr_lenght * Math.Sin(angle_out * Math.PI / 180));

                    pend = sellaTiaLPMain.PointOnLineSegmentByDistance(center, pmiddle, diameter / 2);

                    sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb,
                        pmiddle.X, pmiddle.Y, pend.X, pend.Y,
                        "NodeTable", false, line_type, thickness, color_index);

                    if (node == list_of_connected_links[iCount].StartNode)
                    {
                        DXF_DrawArrowhead(ref dxf_sb,
                        center, pmiddle,
                        diameter, line_type, thickness, color_index, 0);
                    }
                    else if (node == list_of_connected_links[iCount].EndNode)
                    {
                        DXF_DrawArrowhead(ref dxf_sb,
                        pmiddle, center,
                        diameter, line_type, thickness, color_index, diameter / 2);
                    }
                }
            }
        }

        /// <summary>
        /// Writes an arrowhead as a three-vertex polyline on layer NodeTable. Its tip lies
        /// distance_from_end back from p_end on the line through p_start, and its base lies a
        /// further length back.
        /// </summary>
        private void DXF_DrawArrowhead(ref StringBuilder dxf_sb, PointF p_start, PointF p_end,
                float length, string line_type, float thickness, int color_index, float distance_from_end = 0)
        {
            PointF unit = sellaTiaLPMain.UnitVector_PointF(p_start, p_end);
            PointF[] ArrowVertices = null;

            // The side offsets are the unit vector turned by 135 and -135 degrees and scaled by
            // halfWidth times the square root of 2. With u = (1, 0) and length 4, halfWidth is 2,
            // (dx1, dy1) is (-2, 2), and the third vertex uses (-dy1, dx1), which is (-2, -2).
            float halfWidth = (float)length / 2.0f;
            float dx1 = halfWidth * (-unit.Y - unit.X);
            float dy1 = halfWidth * (unit.X - unit.Y);

            PointF arrow_cut = sellaTiaLPMain.PointOnLineSegmentByDistance(p_end, p_start, distance_from_end);
            PointF arrow_base = sellaTiaLPMain.PointOnLineSegmentByDistance(p_end, p_start, distance_from_end + length);
            {
                ArrowVertices = new PointF[] {                                          //0-lr-upper point
							                                                
                                            new PointF(arrow_base.X + dx1, arrow_base.Y + dy1), 
                                            arrow_cut,
                                            new PointF(arrow_base.X - dy1, arrow_base.Y + dx1)
                                          };

                // Each side vertex is moved halfway toward the tip. With the tip at the origin and
                // the base at (-4, 0), the sides go from (-6, 2) and (-6, -2) to (-3, 1) and (-3,
                // -1).
                ArrowVertices[0].X = (ArrowVertices[0].X + arrow_cut.X) / 2;
                ArrowVertices[0].Y = (ArrowVertices[0].Y + arrow_cut.Y) / 2;
                ArrowVertices[2].X = (ArrowVertices[2].X + arrow_cut.X) / 2;
                ArrowVertices[2].Y = (ArrowVertices[2].Y + arrow_cut.Y) / 2;
            }
            // The vertices are written in the order side, tip, side.
            sellaTiaLPDXF.GetEntity_POLYLINE(ref dxf_sb, ArrowVertices.ToList(),
                    "NodeTable",
                    false, false,
                    line_type, thickness, color_index);
        }
        #endregion
    }
}
