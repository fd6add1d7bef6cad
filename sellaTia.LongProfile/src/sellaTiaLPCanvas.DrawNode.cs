/*
 * Renders a node of the longitudinal profile: its vertical axis, its outline, its elevation label
 * and, for plain nodes, the cross-sections and labels of the links that meet it. DrawNode_Axis,
 * DrawNode_Shape and DrawNode_ElevationLabel run in that order, and DrawNode then calls
 * DrawNode_ConnectedLink once for each connected link. DrawNodeLabelDirectly walks the section
 * definition separately and writes each node's table text through DrawNodeDirectLabel. The shared
 * pens in m_Settings are given other dash styles or widths for one call and then set back.
 * m_StandardBrush takes its colour from the node pen before text is drawn. A node with a house
 * connection is switched to ConnectedObject for a while and then set to Node.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace sellaTia.LongProfile;

internal partial class sellaTiaLPCanvas
{
    /// <summary>
    /// Draws one node. A node with a house connection is drawn twice: first as a ConnectedObject
    /// (axis, mark and label), then its outline again as a Node. After that, the node's connected
    /// links are drawn when connected-link display is switched on.
    /// </summary>
    private void DrawNode(Graphics g, cNode node, bool is_selected = false)
    {
        if (node.IsNodeWithHouseConnection())
        {
            // The switch to ConnectedObject makes the three helpers read the ConnectedObject pens,
            // axis and label settings. ConnectedObjectType is not cleared afterwards.
            node.Type = eNodeType.ConnectedObject;
            node.ConnectedObjectType = eConnectedObjectType.HouseConnection;
            DrawNode_Axis(g, node, is_selected);
            DrawNode_Shape(g, node, is_selected);
            DrawNode_ElevationLabel(g, node, is_selected);
            // The type is set to Node before the second outline is drawn. Because of this, the
            // check below sees Node, so a house-connection node also gets its connected links
            // drawn.
            node.Type = eNodeType.Node;
            DrawNode_Shape(g, node, is_selected);
        }
        else
        {
            DrawNode_Axis(g, node, is_selected);
            DrawNode_Shape(g, node, is_selected);
            DrawNode_ElevationLabel(g, node, is_selected);
        }

        // Connected links are drawn only for the Node type, and only when NodeConnectedLink.Show
        // is set. Every other type ends after its elevation label.
        if (node.Type != eNodeType.Node || !m_Settings.NodeConnectedLink.Show)
        {
            return;
        }

        List<cLink> connectedLinks = node.ConnectedLink_GetList();
        if (connectedLinks == null || connectedLinks.Count <= 0)
        {
            return;
        }

        List<cVerticalText> horizontalTexts = null;
        List<cVerticalText> verticalTexts = null;
        // Entry 0 of the vertical-text dictionary is created the first time it is needed, with a
        // stripe at 0,0. Its list_of_text collects vertical labels. The horizontal list stays
        // null, so horizontal labels go to DrawStringLocalVersion with a null list.
        if (!m_DictionaryOfVerticalText.ContainsKey(0))
        {
            cTextStripe value = new cTextStripe(0f, 0f, GetFontInProperSize(m_Settings.NodeTableTextFont));
            m_DictionaryOfVerticalText.Add(0, value);
        }

        verticalTexts = m_DictionaryOfVerticalText[0].list_of_text;
        // This font belongs to this call only and is disposed at the end. The font inside the
        // stripe created above is a separate object.
        Font fontInProperSize = GetFontInProperSize(m_Settings.NodeTableTextFont);
        // The brush colour set here is the one DrawNode_ConnectedLink uses for link labels. The
        // helper itself never sets it.
        m_StandardBrush.Color = m_Settings.NodeTypePen[node.Type].Color;
        // mm10h and mm10dy go to the spot-height label drawer. Half of mm10dy (10 units) moves
        // each label sideways.
        int mm10h = 30;
        int mm10dy = 20;
        // Elevation labels for connected links take their direction from the Crossing label
        // settings, not from the node's own type.
        bool fromBelow = m_Settings.NodeTypeElevationLabel[eNodeType.Crossing].FromBelow;
        bool toLeft = m_Settings.NodeTypeElevationLabel[eNodeType.Crossing].ToLeft;
        // This flag is declared outside the loop and is only ever set to true. Once one link sets
        // it, it stays true for the rest of the links.
        bool isOtherSide = false;
        cNode otherNode = null;
        int count = connectedLinks.Count;
        for (int i = 0; i < count; i++)
        {
            // House-connection links are skipped here. The house connection is drawn through the
            // ConnectedObject pass above.
            if (connectedLinks[i].Type == eLinkType.HouseConnection)
            {
                continue;
            }

            // The other end of the link is tested against the line from this node to the end node
            // of its outgoing link. A result of 1 marks the other side.
            if (node.LinkOut != null)
            {
                // The other node is whichever end of the link is not this node. The check works
                // the same whatever the link's direction.
                otherNode = connectedLinks[i].StartNode;
                if (node == otherNode)
                {
                    otherNode = connectedLinks[i].EndNode;
                }

                if (sellaTiaLPMain.DirectionOfPointFromLineSegment(node.LinkOut.EndNode.Center, node.Center, otherNode.Center) == 1)
                {
                    isOtherSide = true;
                }
            }
            else if (node.LinkIn != null)
            {
                otherNode = connectedLinks[i].StartNode;
                if (node == otherNode)
                {
                    otherNode = connectedLinks[i].EndNode;
                }

                if (sellaTiaLPMain.DirectionOfPointFromLineSegment(node.LinkIn.StartNode.Center, node.Center, otherNode.Center) == -1)
                {
                    isOtherSide = true;
                }
            }

            // With several links, each one gets left_right_both = 2. Only the first (i == 0) draws
            // the upper mark; the others pass draw_style false so the mark is not drawn more than
            // once.
            if (count > 1)
            {
                if (i == 0)
                {
                    if (!m_Settings.NodeConnectedLink.DirectLabel.IsHorizontal)
                    {
                        DrawNode_ConnectedLink(ref verticalTexts, g, node, connectedLinks[i], fontInProperSize, mm10h, mm10dy, fromBelow, toLeft, 2);
                    }
                    else
                    {
                        DrawNode_ConnectedLink(ref horizontalTexts, g, node, connectedLinks[i], fontInProperSize, mm10h, mm10dy, fromBelow, toLeft, 2);
                    }
                }
                else if (!m_Settings.NodeConnectedLink.DirectLabel.IsHorizontal)
                {
                    DrawNode_ConnectedLink(ref verticalTexts, g, node, connectedLinks[i], fontInProperSize, mm10h, mm10dy, fromBelow, toLeft, 2, draw_style: false);
                }
                else
                {
                    DrawNode_ConnectedLink(ref horizontalTexts, g, node, connectedLinks[i], fontInProperSize, mm10h, mm10dy, fromBelow, toLeft, 2, draw_style: false);
                }
            }
            else if (!m_Settings.NodeConnectedLink.DirectLabel.IsHorizontal)
            {
                DrawNode_ConnectedLink(ref verticalTexts, g, node, connectedLinks[i], fontInProperSize, mm10h, mm10dy, fromBelow, toLeft, Convert.ToInt32(isOtherSide));
            }
            else
            {
                DrawNode_ConnectedLink(ref horizontalTexts, g, node, connectedLinks[i], fontInProperSize, mm10h, mm10dy, fromBelow, toLeft, Convert.ToInt32(isOtherSide));
            }
        }

        fontInProperSize.Dispose();
    }

    /// <summary>
    /// Draws the node's axis as vertical pieces that stop at the node table bands they cross. The
    /// pieces run from the topmost axis point down to the lowest one.
    /// </summary>
    private void DrawNode_Axis(Graphics g, cNode node, bool is_selected = false)
    {
        int count = 0;
        int x = 0;
        int y = 0;
        float axisX = 0f;
        float axisY = 0f;
        if (!m_Settings.NodeTypeAxis[node.Type].Show)
        {
            return;
        }

        List<Point> points = new List<Point>();
        List<float> positions = new List<float>();
        // The topmost axis point starts the list of heights. Its X is replaced later by the X of
        // the lowest point, and all pieces use that X.
        PointF axisPositionOnPaper = GetNodeAxisPositionOnPaper_Topmost(node);
        axisX = axisPositionOnPaper.X;
        axisY = axisPositionOnPaper.Y;
        positions.Add(axisY);
        float Z = 0f;
        float YB = 0f;
        // Z and YB are overwritten for each table by FillNodeTableValuesOfNode. They serve here
        // only to make that call, whose true result, together with Show, section membership and
        // node type, decides whether the band counts.
        foreach (KeyValuePair<string, cTable> m_Def_NodeTable in m_Def_NodeTables)
        {
            if (m_Def_NodeTable.Value.Show && m_Def_NodeTable.Value.IsPartOfLongitudinalSection && m_Def_NodeTable.Value.Types.Contains((int)node.Type) && sellaTiaLPMain.FillNodeTableValuesOfNode(m_Def_NodeTable.Value, node, ref Z, ref YB))
            {
                // Each band that counts adds two heights, its lower and upper edge. The list
                // therefore always has an even length: two ends plus two per band. This keeps
                // points[j + 1] valid below.
                positions.Add(m_Settings.PageEdgeToZero.Y + m_Def_NodeTable.Value.DisplayPosition);
                positions.Add(m_Settings.PageEdgeToZero.Y + m_Def_NodeTable.Value.DisplayPosition - m_Def_NodeTable.Value.DisplayHeight);
            }
        }

        axisPositionOnPaper = GetNodeAxisPositionOnPaper_Lowest(node);
        axisX = axisPositionOnPaper.X;
        axisY = axisPositionOnPaper.Y;
        positions.Add(axisY);
        // Sorting puts the heights in order, so the pairs (0-1, 2-3, …) cover the gaps between
        // bands. Example: top 100, one band at 40 with height 10, lowest 10 gives the list
        // 10,30,40,100. That draws 10–30 and 40–100 and leaves the band 30–40 empty.
        positions.Sort();
        count = positions.Count;
        for (int i = 0; i < count; i++)
        {
            RecalculateUnitsToPixels(axisX, positions[i], ref x, ref y);
            points.Add(new Point(x, y));
        }

        count = points.Count;
        for (int j = 0; j < count; j += 2)
        {
            // A selected node gets its axis drawn with the 1-pixel red stock pen. The settings pen
            // is not touched.
            if (is_selected)
            {
                g.DrawLine(Pens.Red, points[j].X, points[j].Y, points[j + 1].X, points[j + 1].Y);
                continue;
            }

            // The node type's pen is shared with outline drawing. Its dash style and width are
            // saved, set to the axis dash and a width of 1 for this piece, and then restored.
            DashStyle dashStyle = m_Settings.NodeTypePen[node.Type].DashStyle;
            float width = m_Settings.NodeTypePen[node.Type].Width;
            m_Settings.NodeTypePen[node.Type].DashStyle = m_Settings.NodeTypeAxis[node.Type].DashStyle;
            m_Settings.NodeTypePen[node.Type].Width = 1f;
            g.DrawLine(m_Settings.NodeTypePen[node.Type], points[j].X, points[j].Y, points[j + 1].X, points[j + 1].Y);
            m_Settings.NodeTypePen[node.Type].DashStyle = dashStyle;
            m_Settings.NodeTypePen[node.Type].Width = width;
        }
    }

    /// <summary>
    /// Turns the node's Region corners from metres into 10 mm units and then into pixels, and draws
    /// the outline for the node type. Terrain nodes have no outline. ConnectedObject and
    /// ElevationDirectionalBreakpoint nodes also get an upper mark at the top of their axis.
    /// </summary>
    private void DrawNode_Shape(Graphics g, cNode node, bool is_selected = false)
    {
        int count = 0;
        int x = 0;
        int y = 0;
        float ix = 0f;
        float iy = 0f;
        if (node.Type == eNodeType.Terrain)
        {
            return;
        }

        count = node.Region.Count;
        Point[] points = new Point[count];
        for (int i = 0; i < count; i++)
        {
            RecalculateMetersTo10MM(node.Region[i].X, node.Region[i].Y, ref ix, ref iy);
            RecalculateUnitsToPixels(ix, iy, ref x, ref y);
            points[i].X = x;
            points[i].Y = y;
        }

        // Where the stationing reference plane changes, only the Y of each point is worked out
        // again, using the station of the first Region point. This keeps all corners on one
        // vertical reference. X keeps the values from the first loop.
        if (IsThereChangeOfStationingReferencePlanePoint(node.Stationing))
        {
            for (int j = 0; j < count; j++)
            {
                RecalculateMetersTo10MM(node.Region[0].X, node.Region[j].Y, ref ix, ref iy);
                RecalculateUnitsToPixels(ix, iy, ref x, ref y);
                points[j].Y = y;
            }
        }

        if (node.Type == eNodeType.Node)
        {
            DrawNode_Shape_NodeTypeBySubType(g, node, points, is_selected);
            return;
        }

        if (node.Type == eNodeType.ConnectedObject || node.Type == eNodeType.ElevationDirectionalBreakpoint)
        {
            // The ellipse height is the pixel distance between corners 1 and 2. Its width is that
            // height divided by LatLongScaleRate, so an integer result is kept. Example: height 40
            // and rate 10 give width 4, centred on corner 2 with corner 2 as its top. Region needs
            // at least three points.
            if (node.Type == eNodeType.ConnectedObject)
            {
                y = Math.Abs(points[2].Y - points[1].Y);
                x = y / m_Settings.LatLongScaleRate;
                if (is_selected)
                {
                    g.DrawEllipse(Pens.Red, points[2].X - x / 2, points[2].Y, x, y);
                }
                else
                {
                    g.DrawEllipse(m_Settings.NodeTypePen[node.Type], points[2].X - x / 2, points[2].Y, x, y);
                }
            }

            // The upper mark is placed at the topmost axis position in paper units, not at a
            // Region corner.
            PointF nodeAxisPositionOnPaper_Topmost = GetNodeAxisPositionOnPaper_Topmost(node);
            ix = nodeAxisPositionOnPaper_Topmost.X;
            iy = nodeAxisPositionOnPaper_Topmost.Y;
            DrawNode_ConnectedObjectUpperMark(g, node, ix, iy, is_selected);
        }
        else if (node.Type == eNodeType.Crossing && node.IsFullyAssignedCrossing())
        {
            if (is_selected)
            {
                if (node.Shape == eShape.Rectangle)
                {
                    g.DrawRectangle(Pens.Red, points[0].X, points[0].Y, points[2].X - points[0].X, points[2].Y - points[0].Y);
                }
                else
                {
                    g.DrawEllipse(m_Settings.NodeTypePen[node.Type], points[0].X, points[0].Y, points[2].X - points[0].X, points[2].Y - points[0].Y);
                }
            }
            else if (node.Shape == eShape.Rectangle)
            {
                g.DrawRectangle(Pens.Violet, points[0].X, points[0].Y, points[2].X - points[0].X, points[2].Y - points[0].Y);
            }
            else
            {
                g.DrawEllipse(m_Settings.NodeTypePen[node.Type], points[0].X, points[0].Y, points[2].X - points[0].X, points[2].Y - points[0].Y);
            }
        }
    }

    /// <summary>
    /// Draws the elevation label of a node. The anchor is a Region corner picked by type and by the
    /// FromBelow/ToLeft settings. The text is the anchor's Y (the elevation), formatted with the
    /// type's Format string.
    /// </summary>
    private void DrawNode_ElevationLabel(Graphics g, cNode node, bool is_selected = false)
    {
        float ix = 0f;
        float iy = 0f;
        if (!m_Settings.NodeTypeElevationLabel[node.Type].Show)
        {
            return;
        }

        bool hasPosition = true;
        bool fromBelow = m_Settings.NodeTypeElevationLabel[node.Type].FromBelow;
        bool toLeft = m_Settings.NodeTypeElevationLabel[node.Type].ToLeft;
        // Terrain and any type without its own branch keep this default anchor, the node's
        // stationing and Z.
        PointF position = new PointF(node.Stationing, node.Z);
        if (node.Type == eNodeType.Node)
        {
            if (fromBelow)
            {
                // For a Node the corners are as follows: from below, 6 on the left and 5 on the
                // right; from above, 1 on the left and 2 on the right.
                position = ((!toLeft) ? node.Region[5] : node.Region[6]);
            }
            else
            {
                position = ((!toLeft) ? node.Region[2] : node.Region[1]);
            }
        }
        else if (node.Type != eNodeType.Terrain)
        {
            if (node.Type == eNodeType.ConnectedObject)
            {
                position = node.Region[1];
            }
            else if (node.Type == eNodeType.Crossing)
            {
                if (node.IsFullyAssignedCrossing())
                {
                    // A crossing whose Z is within 0.01 of the computed terrain counts as lying on
                    // the terrain. Its label is left out unless ShowForTerrain is set.
                    if (Math.Abs((float)node.GetValueOfAttribute("node_computed_terrain") - node.Z) < 0.01f && !m_Settings.NodeTypeElevationLabel[node.Type].ShowForTerrain)
                    {
                        return;
                    }

                    // For a crossing: from above, corner 0 on the left and 1 on the right; from
                    // below, 3 on the left and 2 on the right. A crossing that is not fully
                    // assigned gets no label.
                    position = ((!fromBelow) ? ((!toLeft) ? node.Region[1] : node.Region[0]) : ((!toLeft) ? node.Region[2] : node.Region[3]));
                }
                else
                {
                    hasPosition = false;
                }
            }
        }

        if (!hasPosition)
        {
            return;
        }

        Font fontInProperSize = GetFontInProperSize(m_Settings.NodeTableTextFont);
        m_StandardBrush.Color = m_Settings.NodeTypePen[node.Type].Color;
        int mm10h = 30;
        int mm10dy = 20;
        RecalculateMetersTo10MM(position.X, position.Y, ref ix, ref iy);
        // The anchor moves half of mm10dy (10 units) toward the side the label faces, so the text
        // clears the outline.
        if (toLeft)
        {
            ix -= mm10dy / 2;
        }
        else
        {
            ix += mm10dy / 2;
        }

        // The two style checks are separate ifs. A style that is neither Line nor SpotHeight draws
        // nothing.
        if (m_Settings.NodeTypeElevationLabel[node.Type].Style == eElevationLabel.Line)
        {
            DrawElevationLabel_Line(g, (int)ix, (int)iy, toLeft, fontInProperSize, string.Format(m_Settings.NodeTypeElevationLabel[node.Type].Format, position.Y));
        }

        if (m_Settings.NodeTypeElevationLabel[node.Type].Style == eElevationLabel.SpotHeight)
        {
            DrawElevationLabel_SpotHeight(g, (int)ix, (int)iy, mm10h, mm10dy, fromBelow, toLeft, fontInProperSize, string.Format(m_Settings.NodeTypeElevationLabel[node.Type].Format, position.Y));
        }

        fontInProperSize.Dispose();
    }

    /// <summary>
    /// Writes the table-driven direct labels for every node of the section. Each entry's EndNode is
    /// labelled, then a second label follows for a house connection, then the entry's connected
    /// nodes. Last comes the StartNode of the last entry. The section definition must hold at least
    /// one entry.
    /// </summary>
    private void DrawNodeLabelDirectly(Graphics g)
    {
        List<cVerticalText> horizontalTexts = null;
        List<cVerticalText> verticalTexts = null;
        if (!m_DictionaryOfVerticalText.ContainsKey(0))
        {
            cTextStripe value = new cTextStripe(0f, 0f, GetFontInProperSize(m_Settings.NodeTableTextFont));
            m_DictionaryOfVerticalText.Add(0, value);
        }

        verticalTexts = m_DictionaryOfVerticalText[0].list_of_text;
        Font fontInProperSize = GetFontInProperSize(m_Settings.NodeTableTextFont);
        int count = m_LongitudinalSectionDefinition.Count;
        for (int i = 0; i < count; i++)
        {
            if (!m_Settings.NodeTypeDirectLabel[m_LongitudinalSectionDefinition[i].EndNode.Type].IsHorizontal)
            {
                DrawNodeDirectLabel(ref verticalTexts, g, fontInProperSize, m_LongitudinalSectionDefinition[i].EndNode);
            }
            else
            {
                DrawNodeDirectLabel(ref horizontalTexts, g, fontInProperSize, m_LongitudinalSectionDefinition[i].EndNode);
            }

            if (m_LongitudinalSectionDefinition[i].EndNode.IsNodeWithHouseConnection())
            {
                // The type is switched to ConnectedObject so the label, and its choice of list,
                // follow the ConnectedObject settings. Afterwards it is set to Node.
                m_LongitudinalSectionDefinition[i].EndNode.Type = eNodeType.ConnectedObject;
                m_LongitudinalSectionDefinition[i].EndNode.ConnectedObjectType = eConnectedObjectType.HouseConnection;
                if (!m_Settings.NodeTypeDirectLabel[m_LongitudinalSectionDefinition[i].EndNode.Type].IsHorizontal)
                {
                    DrawNodeDirectLabel(ref verticalTexts, g, fontInProperSize, m_LongitudinalSectionDefinition[i].EndNode);
                }
                else
                {
                    DrawNodeDirectLabel(ref horizontalTexts, g, fontInProperSize, m_LongitudinalSectionDefinition[i].EndNode);
                }

                m_LongitudinalSectionDefinition[i].EndNode.Type = eNodeType.Node;
            }

            List<cNode> connectedNodes = m_LongitudinalSectionDefinition[i].ConnectedNode_GetList();
            if (connectedNodes == null || connectedNodes.Count <= 0)
            {
                continue;
            }

            int connectedCount = connectedNodes.Count;
            for (int j = 0; j < connectedCount; j++)
            {
                if (!m_Settings.NodeTypeDirectLabel[connectedNodes[j].Type].IsHorizontal)
                {
                    DrawNodeDirectLabel(ref verticalTexts, g, fontInProperSize, connectedNodes[j]);
                }
                else
                {
                    DrawNodeDirectLabel(ref horizontalTexts, g, fontInProperSize, connectedNodes[j]);
                }
            }
        }

        // The loop labels only end nodes, so the start node of the last entry is labelled here on
        // its own, with the same house-connection handling.
        count = m_LongitudinalSectionDefinition.Count - 1;
        if (!m_Settings.NodeTypeDirectLabel[m_LongitudinalSectionDefinition[count].StartNode.Type].IsHorizontal)
        {
            DrawNodeDirectLabel(ref verticalTexts, g, fontInProperSize, m_LongitudinalSectionDefinition[count].StartNode);
        }
        else
        {
            DrawNodeDirectLabel(ref horizontalTexts, g, fontInProperSize, m_LongitudinalSectionDefinition[count].StartNode);
        }

        if (m_LongitudinalSectionDefinition[count].StartNode.IsNodeWithHouseConnection())
        {
            m_LongitudinalSectionDefinition[count].StartNode.Type = eNodeType.ConnectedObject;
            m_LongitudinalSectionDefinition[count].StartNode.ConnectedObjectType = eConnectedObjectType.HouseConnection;
            if (!m_Settings.NodeTypeDirectLabel[m_LongitudinalSectionDefinition[count].StartNode.Type].IsHorizontal)
            {
                DrawNodeDirectLabel(ref verticalTexts, g, fontInProperSize, m_LongitudinalSectionDefinition[count].StartNode);
            }
            else
            {
                DrawNodeDirectLabel(ref horizontalTexts, g, fontInProperSize, m_LongitudinalSectionDefinition[count].StartNode);
            }

            m_LongitudinalSectionDefinition[count].StartNode.Type = eNodeType.Node;
        }

        fontInProperSize.Dispose();
    }

    /// <summary>
    /// Writes one node's table text next to the top of its axis. Nothing is drawn when the type's
    /// label is hidden, when its table name is not among the node tables, or when the text is
    /// empty.
    /// </summary>
    private void DrawNodeDirectLabel(ref List<cVerticalText> list_of_text, Graphics g, Font name_font, cNode node)
    {
        if (!m_Settings.NodeTypeDirectLabel[node.Type].Show || !m_Def_NodeTables.ContainsKey(m_Settings.NodeTypeDirectLabel[node.Type].TableName))
        {
            return;
        }

        string nodeTableText = sellaTiaLPMain.GetNodeTableText(m_Def_NodeTables[m_Settings.NodeTypeDirectLabel[node.Type].TableName], node);
        if (nodeTableText.Length <= 0)
        {
            return;
        }

        PointF nodeAxisPositionOnPaper_Topmost = GetNodeAxisPositionOnPaper_Topmost(node);
        // The Shift offset is added in paper units before the conversion to pixels. pageX/pageY
        // keep those pixel values before any transform.
        float ix = nodeAxisPositionOnPaper_Topmost.X + m_Settings.NodeTypeDirectLabel[node.Type].Shift.X;
        float iy = nodeAxisPositionOnPaper_Topmost.Y + m_Settings.NodeTypeDirectLabel[node.Type].Shift.Y;
        int x = 0;
        int y = 0;
        RecalculateUnitsToPixels(ix, iy, ref x, ref y);
        int pageX = x;
        int pageY = y;
        m_StandardBrush.Color = m_Settings.NodeTypePen[node.Type].Color;
        // A vertical label moves the origin to the anchor and turns it by −90°, so the text is
        // drawn at 0,0 and runs upward.
        if (!m_Settings.NodeTypeDirectLabel[node.Type].IsHorizontal)
        {
            g.TranslateTransform(x, y);
            x = 0;
            y = 0;
            g.RotateTransform(-90f);
        }

        // With a list, the page coordinates are passed whatever the rotation. With a null list,
        // the local coordinates are passed: 0,0 when rotated, otherwise the same page values.
        if (list_of_text != null)
        {
            DrawStringLocalVersion(ref list_of_text, g, nodeTableText, name_font, m_StandardBrush, pageX, pageY, m_Settings.NodeTypeDirectLabel[node.Type].Format);
        }
        else
        {
            DrawStringLocalVersion(ref list_of_text, g, nodeTableText, name_font, m_StandardBrush, x, y, m_Settings.NodeTypeDirectLabel[node.Type].Format);
        }

        if (!m_Settings.NodeTypeDirectLabel[node.Type].IsHorizontal)
        {
            // ResetTransform sets the matrix to identity. Any transform g carried before this call
            // is dropped too.
            g.ResetTransform();
        }
    }

    /// <summary>
    /// Draws one connected link where it meets the node. It draws the duct outline at the node's
    /// stationing, an optional elevation label at the duct bottom, dashed invert and crown lines
    /// when the link runs alongside the incoming link, the upper mark, and a table label.
    /// </summary>
    private void DrawNode_ConnectedLink(ref List<cVerticalText> list_of_text, Graphics g, cNode node, cLink link, Font spot_height_font, int mm10h, int mm10dy, bool from_below, bool to_left, int left_right_both, bool draw_style = true)
    {
        float bottom = 0f;
        // The bottom uses the depth at the end of the link that touches this node. Example: Z
        // 100.00 and EndDepth 2.50 give a bottom of 97.50.
        if (link.EndNode == node)
        {
            bottom = node.Z - link.EndDepth;
        }
        else
        {
            bottom = node.Z - link.StartDepth;
        }

        int x = 0;
        int y = 0;
        int xEnd = 0;
        int yEnd = 0;
        float ix = 0f;
        float iy = 0f;
        // A CrossSection has both corners at the same point, with no size. Outlines are drawn only
        // for Circle, Egg and Rectangle, so no outline appears for it.
        if (link.DuctShape == eShape.CrossSection)
        {
            RecalculateMetersTo10MM(node.Stationing, bottom, ref ix, ref iy);
            RecalculateUnitsToPixels(ix, iy, ref x, ref y);
            RecalculateMetersTo10MM(node.Stationing, bottom, ref ix, ref iy);
            RecalculateUnitsToPixels(ix, iy, ref xEnd, ref yEnd);
        }
        else
        {
            // The top-left corner is half the duct width before the station at bottom + height.
            // The bottom-right is half the width after it at bottom. Example: width 0.6 spans
            // station −0.3 to +0.3.
            RecalculateMetersTo10MM(node.Stationing - link.DuctWidth / 2f, bottom + link.DuctHeight, ref ix, ref iy);
            RecalculateUnitsToPixels(ix, iy, ref x, ref y);
            // Where the reference plane changes, the bottom corner's Y is taken from the left-edge
            // conversion and only its X from the right edge. Both corners then share the left
            // side's vertical reference.
            if (IsThereChangeOfStationingReferencePlanePoint(node.Stationing))
            {
                RecalculateMetersTo10MM(node.Stationing - link.DuctWidth / 2f, bottom, ref ix, ref iy);
                RecalculateUnitsToPixels(ix, iy, ref xEnd, ref yEnd);
                int xRight = 0;
                int yRight = 0;
                RecalculateMetersTo10MM(node.Stationing + link.DuctWidth / 2f, bottom, ref ix, ref iy);
                RecalculateUnitsToPixels(ix, iy, ref xRight, ref yRight);
                xEnd = xRight;
            }
            else
            {
                RecalculateMetersTo10MM(node.Stationing + link.DuctWidth / 2f, bottom, ref ix, ref iy);
                RecalculateUnitsToPixels(ix, iy, ref xEnd, ref yEnd);
            }
        }

        // Egg shapes are drawn as ellipses in the same box as circles.
        if (link.DuctShape == eShape.Circle || link.DuctShape == eShape.Egg)
        {
            g.DrawEllipse(m_Settings.LinkTypePen[link.Type], x, y, xEnd - x, yEnd - y);
        }
        else if (link.DuctShape == eShape.Rectangle)
        {
            g.DrawRectangle(m_Settings.LinkTypePen[link.Type], x, y, xEnd - x, yEnd - y);
        }

        if (m_Settings.NodeConnectedLink.ShowElevationLabel)
        {
            // The label anchor is the duct's bottom-left, or the station for a CrossSection. It
            // then moves half of mm10dy toward the label side, as node labels do.
            if (link.DuctShape == eShape.CrossSection)
            {
                RecalculateMetersTo10MM(node.Stationing, bottom, ref ix, ref iy);
            }
            else
            {
                RecalculateMetersTo10MM(node.Stationing - link.DuctWidth / 2f, bottom, ref ix, ref iy);
            }

            if (to_left)
            {
                ix -= mm10dy / 2;
            }
            else
            {
                ix += mm10dy / 2;
            }

            if (m_Settings.NodeTypeElevationLabel[eNodeType.Crossing].Style == eElevationLabel.Line)
            {
                DrawElevationLabel_Line(g, (int)ix, (int)iy, to_left, spot_height_font, string.Format(m_Settings.NodeTypeElevationLabel[eNodeType.Crossing].Format, bottom));
            }

            if (m_Settings.NodeTypeElevationLabel[eNodeType.Crossing].Style == eElevationLabel.SpotHeight)
            {
                DrawElevationLabel_SpotHeight(g, (int)ix, (int)iy, mm10h, mm10dy, from_below, to_left, spot_height_font, string.Format(m_Settings.NodeTypeElevationLabel[eNodeType.Crossing].Format, bottom));
            }

            bool isParallelToLinkIn = false;
            // The link counts as parallel when it joins the same two nodes as the node's incoming
            // link, in either direction.
            if (link.EndNode == node && node.LinkIn != null && link.StartNode == node.LinkIn.StartNode)
            {
                isParallelToLinkIn = true;
            }
            else if (link.StartNode == node && node.LinkIn != null && link.EndNode == node.LinkIn.StartNode)
            {
                isParallelToLinkIn = true;
            }

            // A NaN stationing at either end leaves no X to draw to, so the dashed lines are
            // skipped.
            if (isParallelToLinkIn && !float.IsNaN(link.EndNode.Stationing) && !float.IsNaN(link.StartNode.Stationing))
            {
                DashStyle linkDashStyle = m_Settings.LinkTypePen[link.Type].DashStyle;
                // The link pen is dashed for the invert and crown lines only. Its own dash style
                // is restored after the second line.
                m_Settings.LinkTypePen[link.Type].DashStyle = DashStyle.Dash;
                // A NaN width means the node has no size, so the line starts at the station;
                // otherwise it starts at the wall. The width tested is that of the node it offsets.
                if (float.IsNaN(link.EndNode.Width))
                {
                    // The first line joins the inverts, from the right wall of the end node to the
                    // left wall of the start node.
                    RecalculateMetersTo10MM(link.EndNode.Stationing, link.EndNode.Z - link.EndDepth, ref ix, ref iy);
                }
                else
                {
                    RecalculateMetersTo10MM(link.EndNode.Stationing + link.EndNode.Width / 2f, link.EndNode.Z - link.EndDepth, ref ix, ref iy);
                }

                RecalculateUnitsToPixels(ix, iy, ref x, ref y);
                if (float.IsNaN(link.StartNode.Width))
                {
                    RecalculateMetersTo10MM(link.StartNode.Stationing, link.StartNode.Z - link.StartDepth, ref ix, ref iy);
                }
                else
                {
                    RecalculateMetersTo10MM(link.StartNode.Stationing - link.StartNode.Width / 2f, link.StartNode.Z - link.StartDepth, ref ix, ref iy);
                }

                RecalculateUnitsToPixels(ix, iy, ref xEnd, ref yEnd);
                g.DrawLine(m_Settings.LinkTypePen[link.Type], x, y, xEnd, yEnd);
                // The second line repeats the first one DuctHeight higher, along the crown of the
                // duct.
                if (float.IsNaN(link.EndNode.Width))
                {
                    RecalculateMetersTo10MM(link.EndNode.Stationing, link.EndNode.Z - link.EndDepth + link.DuctHeight, ref ix, ref iy);
                }
                else
                {
                    RecalculateMetersTo10MM(link.EndNode.Stationing + link.EndNode.Width / 2f, link.EndNode.Z - link.EndDepth + link.DuctHeight, ref ix, ref iy);
                }

                RecalculateUnitsToPixels(ix, iy, ref x, ref y);
                if (float.IsNaN(link.StartNode.Width))
                {
                    RecalculateMetersTo10MM(link.StartNode.Stationing, link.StartNode.Z - link.StartDepth + link.DuctHeight, ref ix, ref iy);
                }
                else
                {
                    RecalculateMetersTo10MM(link.StartNode.Stationing - link.StartNode.Width / 2f, link.StartNode.Z - link.StartDepth + link.DuctHeight, ref ix, ref iy);
                }

                RecalculateUnitsToPixels(ix, iy, ref xEnd, ref yEnd);
                g.DrawLine(m_Settings.LinkTypePen[link.Type], x, y, xEnd, yEnd);
                m_Settings.LinkTypePen[link.Type].DashStyle = linkDashStyle;
            }
        }

        PointF nodeAxisPositionOnPaper_Topmost = GetNodeAxisPositionOnPaper_Topmost(node);
        // The upper mark is drawn only when a style is set and the caller passed draw_style. For
        // several links, only the first call does both.
        if (m_Settings.NodeConnectedLink.Style != eConnectedObjectStyle.None && draw_style)
        {
            // A temporary ElevationDirectionalBreakpoint at the same station and Z gives the axis
            // top for that type. If the node's own top Y is smaller, a thin axis piece joins the
            // two, and the mark moves to the temporary node's Y.
            cNode topNode = new cNode("", null, eNodeType.ElevationDirectionalBreakpoint);
            topNode.Stationing = node.Stationing;
            topNode.Z = node.Z;
            PointF topNodeAxisPosition = GetNodeAxisPositionOnPaper_Topmost(topNode);
            if (nodeAxisPositionOnPaper_Topmost.Y < topNodeAxisPosition.Y)
            {
                RecalculateUnitsToPixels(nodeAxisPositionOnPaper_Topmost.X, nodeAxisPositionOnPaper_Topmost.Y, ref x, ref y);
                RecalculateUnitsToPixels(topNodeAxisPosition.X, topNodeAxisPosition.Y, ref xEnd, ref yEnd);
                // The node pen gets the axis dash and width 1 for this piece and is then restored,
                // as in DrawNode_Axis.
                DashStyle dashStyle = m_Settings.NodeTypePen[node.Type].DashStyle;
                float width = m_Settings.NodeTypePen[node.Type].Width;
                m_Settings.NodeTypePen[node.Type].DashStyle = m_Settings.NodeTypeAxis[node.Type].DashStyle;
                m_Settings.NodeTypePen[node.Type].Width = 1f;
                g.DrawLine(m_Settings.NodeTypePen[node.Type], x, y, xEnd, yEnd);
                m_Settings.NodeTypePen[node.Type].DashStyle = dashStyle;
                m_Settings.NodeTypePen[node.Type].Width = width;
                nodeAxisPositionOnPaper_Topmost.Y = topNodeAxisPosition.Y;
            }

            if (m_Settings.NodeConnectedLink.Style == eConnectedObjectStyle.Rectangle)
            {
                // The link pen draws the mark. left_right_both (0, 1 or 2) is passed on to the
                // mark drawer as it is.
                DrawNode_ConnectedObjectUpperMark_RECTANGLE(g, m_Settings.LinkTypePen[link.Type], nodeAxisPositionOnPaper_Topmost.X, nodeAxisPositionOnPaper_Topmost.Y, left_right_both, false);
            }
            else if (m_Settings.NodeConnectedLink.Style == eConnectedObjectStyle.Circle)
            {
                DrawNode_ConnectedObjectUpperMark_CIRCLE(g, m_Settings.LinkTypePen[link.Type], nodeAxisPositionOnPaper_Topmost.X, nodeAxisPositionOnPaper_Topmost.Y, left_right_both, false);
            }
            else if (m_Settings.NodeConnectedLink.Style == eConnectedObjectStyle.Cross)
            {
                DrawNode_ConnectedObjectUpperMark_CROSS(g, m_Settings.LinkTypePen[link.Type], nodeAxisPositionOnPaper_Topmost.X, nodeAxisPositionOnPaper_Topmost.Y, left_right_both, false);
            }
            else if (m_Settings.NodeConnectedLink.Style == eConnectedObjectStyle.Arrow)
            {
                DrawNode_ConnectedObjectUpperMark_ARROW(g, m_Settings.LinkTypePen[link.Type], nodeAxisPositionOnPaper_Topmost.X, nodeAxisPositionOnPaper_Topmost.Y, left_right_both, false);
            }
            else if (m_Settings.NodeConnectedLink.Style == eConnectedObjectStyle.ArrowHead)
            {
                DrawNode_ConnectedObjectUpperMark_ARROWHEAD(g, m_Settings.LinkTypePen[link.Type], nodeAxisPositionOnPaper_Topmost.X, nodeAxisPositionOnPaper_Topmost.Y, left_right_both, false);
            }
        }

        // The link label needs DirectLabel.Show and a table name among the link tables. Its colour
        // is the m_StandardBrush colour set by the caller.
        if (!m_Settings.NodeConnectedLink.DirectLabel.Show || !m_Def_LinkTables.ContainsKey(m_Settings.NodeConnectedLink.DirectLabel.TableName))
        {
            return;
        }

        string linkTableText = sellaTiaLPMain.GetLinkTableText(m_Def_LinkTables[m_Settings.NodeConnectedLink.DirectLabel.TableName], link);
        if (linkTableText.Length > 0)
        {
            // The anchor is the mark position, which the step above may have moved, plus the Shift
            // in paper units.
            ix = nodeAxisPositionOnPaper_Topmost.X + m_Settings.NodeConnectedLink.DirectLabel.Shift.X;
            iy = nodeAxisPositionOnPaper_Topmost.Y + m_Settings.NodeConnectedLink.DirectLabel.Shift.Y;
            int labelX = 0;
            int labelY = 0;
            RecalculateUnitsToPixels(ix, iy, ref labelX, ref labelY);
            x = labelX;
            y = labelY;
            if (!m_Settings.NodeConnectedLink.DirectLabel.IsHorizontal)
            {
                g.TranslateTransform(labelX, labelY);
                labelX = 0;
                labelY = 0;
                g.RotateTransform(-90f);
            }

            // With a list, the unrotated page pixels x,y are passed. With a null list,
            // labelX/labelY are passed, which are 0,0 after rotation.
            if (list_of_text != null)
            {
                DrawStringLocalVersion(ref list_of_text, g, linkTableText, spot_height_font, m_StandardBrush, x, y, m_Settings.NodeConnectedLink.DirectLabel.Format);
            }
            else
            {
                DrawStringLocalVersion(ref list_of_text, g, linkTableText, spot_height_font, m_StandardBrush, labelX, labelY, m_Settings.NodeConnectedLink.DirectLabel.Format);
            }

            if (!m_Settings.NodeConnectedLink.DirectLabel.IsHorizontal)
            {
                // This resets g to the identity matrix, not to the transform it had before the
                // call.
                g.ResetTransform();
            }
        }
    }
}
