/*
 * Draws the node symbols of a longitudinal profile canvas with GDI+.
 * DrawNode_Shape_NodeTypeBySubType picks a base outline by node.SubType: manhole, hydrant, valve
 * stroke, riser outlet or cross section. It may then add overlays such as manhole blocks or air
 * relief and discharge valve triangles, all placed from the same pixel point array p.
 * DrawNode_ConnectedObjectUpperMark picks a mark style for a connected object from settings and
 * draws it around a position given in 10 mm drawing units. Selected items use the stock red pen
 * instead of the per-type pen, and all methods share m_Settings.NodeTypePen, m_StandardBrush and
 * m_ScaleRate; some widen a shared pen for a moment, and the mark methods recolour the shared
 * brush.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.Data.OleDb;
using System.Data.SqlClient;
using WeifenLuo.WinFormsUI.Docking;

namespace sellaTia.LongProfile
{
   internal partial class sellaTiaLPCanvas
   {
        /// <summary>
        /// Each subtype maps to a base shape and optional overlays, drawn in this order so overlays
        /// paint on top; e.g. a sewer manhole with discharge valve gets outline, then blocks, then
        /// the triangle below. Fitting chambers get the manhole outline without blocks, and the
        /// plain discharge valve reuses the regulating valve stroke plus the discharge triangle. A
        /// subtype not listed draws nothing. Callers must pass at least the eight outline points
        /// the shape methods index.
        /// </summary>
        private void DrawNode_Shape_NodeTypeBySubType(Graphics g, cNode node, Point[] p, bool is_selected = false)
        {
            if (node.SubType == eNodeSubType.SewerManhole)        // Manhole
            {
                DrawNode_Shape_Manhole(g, node, p, is_selected);
                DrawNode_Shape_ManholeBlocks(g, node, p, is_selected);
            }
            else if (node.SubType == eNodeSubType.SewerManholeWithAirReliefValve)    // Manhole with Air Relief Valve
            {
                DrawNode_Shape_Manhole(g, node, p, is_selected);
                DrawNode_Shape_ManholeBlocks(g, node, p, is_selected);
                DrawNode_Shape_AirReliefValve(g, node, p, is_selected);
            }
            else if (node.SubType == eNodeSubType.SewerManholeWithDischargeValve)    // Manhole with Discharge Valve
            {
                DrawNode_Shape_Manhole(g, node, p, is_selected);
                DrawNode_Shape_ManholeBlocks(g, node, p, is_selected);
                DrawNode_Shape_DischargeValve(g, node, p, is_selected);
            }
            else if (node.SubType == eNodeSubType.SewerDropManhole)   // Drop Manhole
            {
                DrawNode_Shape_Manhole(g, node, p, is_selected);
                DrawNode_Shape_ManholeBlocks(g, node, p, is_selected);
            }
            else if (node.SubType == eNodeSubType.SewerChamber)      // Chamber
            {
                // Chamber is a manhole drawn with twice the per-type pen width. That pen object is
                // shared by every node of this Type, so its width is saved and put back
                // afterwards; without the restore every later node of this type would be drawn
                // doubled. When selected the red pen is used, so the doubling has no visible
                // effect.
                float buf_width = m_Settings.NodeTypePen[node.Type].Width;
                m_Settings.NodeTypePen[node.Type].Width = 2 * buf_width;
                DrawNode_Shape_Manhole(g, node, p, is_selected);
                DrawNode_Shape_ManholeBlocks(g, node, p, is_selected);
                m_Settings.NodeTypePen[node.Type].Width = buf_width;
            }
            else if (node.SubType == eNodeSubType.RegulatingValve)        // Regulating Valve
            {
                DrawNode_Shape_RegulatingValve(g, node, p, is_selected);
            }
            else if (node.SubType == eNodeSubType.DischargeValve)        // Discharge Valve
            {
                DrawNode_Shape_RegulatingValve(g, node, p, is_selected);
                DrawNode_Shape_DischargeValve(g, node, p, is_selected);
            }
            else if (node.SubType == eNodeSubType.Hydrant)        // Hydrant
            {
                DrawNode_Shape_Hydrant(g, node, p, is_selected);
            }
            else if (node.SubType == eNodeSubType.HydrantWithAirReliefValve)    // Hydrant with Air Relief Valve
            {
                DrawNode_Shape_Hydrant(g, node, p, is_selected);
                DrawNode_Shape_AirReliefValve(g, node, p, is_selected);
            }
            else if (node.SubType == eNodeSubType.HydrantWithDischargeValve)    // Hydrant with Discharge Valve
            {
                DrawNode_Shape_Hydrant(g, node, p, is_selected);
                DrawNode_Shape_DischargeValve(g, node, p, is_selected);
            }
            else if (node.SubType == eNodeSubType.PavementHydrant)        // Pavement Hydrant
            {
                // The true flag adds the pavement chord across the hydrant circle.
                DrawNode_Shape_Hydrant(g, node, p, is_selected, true);
            }
            else if (node.SubType == eNodeSubType.PavementHydrantWithAirReliefValve)    // Pavement Hydrant with Air Relief Valve
            {
                DrawNode_Shape_Hydrant(g, node, p, is_selected, true);
                DrawNode_Shape_AirReliefValve(g, node, p, is_selected);
            }
            else if (node.SubType == eNodeSubType.PavementHydrantWithDischargeValve)    // Pavement Hydrant with Discharge Valve
            {
                DrawNode_Shape_Hydrant(g, node, p, is_selected, true);
                DrawNode_Shape_DischargeValve(g, node, p, is_selected);
            }
            else if (node.SubType == eNodeSubType.RiserOutlet)      // Riser Outlet
            {
                DrawNode_Shape_RiserOutlet(g, node, p, is_selected);
            }
            else if (node.SubType == eNodeSubType.FittingChamber)      // Fitting Chamber
            {
                DrawNode_Shape_Manhole(g, node, p, is_selected);
            }
            else if (node.SubType == eNodeSubType.FittingChamberWithAirReliefValve)    // Fitting Chamber with Air Relief Valve
            {
                DrawNode_Shape_Manhole(g, node, p, is_selected);
                DrawNode_Shape_AirReliefValve(g, node, p, is_selected);
            }
            else if (node.SubType == eNodeSubType.FittingChamberWithDischargeValve)    // Fitting Chamber with Discharge Valve
            {
                DrawNode_Shape_Manhole(g, node, p, is_selected);
                DrawNode_Shape_DischargeValve(g, node, p, is_selected);
            }
            else if (node.SubType == eNodeSubType.CrossSection)      // Cross Section
            {
                DrawNode_Shape_CrossSection(g, node, p, is_selected);
            }
        }

        /// <summary>
        /// Draws the walls as two open three-segment polylines, p0-p1-p2-p3 and p4-p5-p6-p7,
        /// leaving the gaps p3-p4 and p7-p0 open. A closing segment is added only for the profile
        /// ends: p0-p7 when the node is the end node of the first section definition, otherwise
        /// p4-p3 when it is the start node of the last one. Indexing [0] and [Count - 1] needs a
        /// non-empty m_LongitudinalSectionDefinition.
        /// </summary>
        private void DrawNode_Shape_Manhole(Graphics g, cNode node, Point[] p, bool is_selected = false)
        {
            if (is_selected)
            {
                g.DrawLine(Pens.Red, p[0].X, p[0].Y, p[1].X, p[1].Y);
                g.DrawLine(Pens.Red, p[1].X, p[1].Y, p[2].X, p[2].Y);
                g.DrawLine(Pens.Red, p[2].X, p[2].Y, p[3].X, p[3].Y);
                g.DrawLine(Pens.Red, p[4].X, p[4].Y, p[5].X, p[5].Y);
                g.DrawLine(Pens.Red, p[5].X, p[5].Y, p[6].X, p[6].Y);
                g.DrawLine(Pens.Red, p[6].X, p[6].Y, p[7].X, p[7].Y);
                // Because of the else-if, a node that matches both checks gets only the p0-p7 side
                // closed.
                if (m_LongitudinalSectionDefinition[0].EndNode == node)
                    g.DrawLine(Pens.Red, p[0].X, p[0].Y, p[7].X, p[7].Y);
                else if (m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode == node)
                    g.DrawLine(Pens.Red, p[4].X, p[4].Y, p[3].X, p[3].Y);
            }
            else
            {
                g.DrawLine(m_Settings.NodeTypePen[node.Type], p[0].X, p[0].Y, p[1].X, p[1].Y);
                g.DrawLine(m_Settings.NodeTypePen[node.Type], p[1].X, p[1].Y, p[2].X, p[2].Y);
                g.DrawLine(m_Settings.NodeTypePen[node.Type], p[2].X, p[2].Y, p[3].X, p[3].Y);
                g.DrawLine(m_Settings.NodeTypePen[node.Type], p[4].X, p[4].Y, p[5].X, p[5].Y);
                g.DrawLine(m_Settings.NodeTypePen[node.Type], p[5].X, p[5].Y, p[6].X, p[6].Y);
                g.DrawLine(m_Settings.NodeTypePen[node.Type], p[6].X, p[6].Y, p[7].X, p[7].Y);
                if (m_LongitudinalSectionDefinition[0].EndNode == node)
                    g.DrawLine(m_Settings.NodeTypePen[node.Type], p[0].X, p[0].Y, p[7].X, p[7].Y);
                else if (m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode == node)
                    g.DrawLine(m_Settings.NodeTypePen[node.Type], p[4].X, p[4].Y, p[3].X, p[3].Y);
            }
        }

        /// <summary>
        /// Draws two bars of height hatch_d hanging from p1 and from p6: the left one spans p1.X to
        /// p2.X, the right one p6.X to p5.X, so p2 must lie right of p1 and p5 right of p6 for
        /// positive widths. The fill uses m_StandardBrush in whatever colour was last assigned to
        /// it; the outline comes after the fill so it stays visible.
        /// </summary>
        private void DrawNode_Shape_ManholeBlocks(Graphics g, cNode node, Point[] p, bool is_selected = false)
        {
            // Bar height follows the zoom: m_ScaleRate 1.5 gives (int)15.0 = 15 pixels, while a
            // rate below 0.1 truncates to 0 and the bars get zero height.
            int hatch_d = (int)(m_ScaleRate * 10);

            if (is_selected)
            {
                g.FillRectangle(m_StandardBrush, p[1].X, p[1].Y, p[2].X - p[1].X, hatch_d);                 // left block
                g.DrawRectangle(Pens.Red, p[1].X, p[1].Y, p[2].X - p[1].X, hatch_d);                        // left block

                g.FillRectangle(m_StandardBrush, p[6].X, p[6].Y, p[5].X - p[6].X, hatch_d);                 // right block
                g.DrawRectangle(Pens.Red, p[6].X, p[6].Y, p[5].X - p[6].X, hatch_d);                        // right block
            }
            else
            {
                g.FillRectangle(m_StandardBrush, p[1].X, p[1].Y, p[2].X - p[1].X, hatch_d);                             // left block
                g.DrawRectangle(m_Settings.NodeTypePen[node.Type], p[1].X, p[1].Y, p[2].X - p[1].X, hatch_d);           // left block

                g.FillRectangle(m_StandardBrush, p[6].X, p[6].Y, p[5].X - p[6].X, hatch_d);                             // right block
                g.DrawRectangle(m_Settings.NodeTypePen[node.Type], p[6].X, p[6].Y, p[5].X - p[6].X, hatch_d);           // right block
            }
        }

        /// <summary>
        /// Places a filled triangle above the outline, centred between p0 and p3 with its apex
        /// pointing away from the outline, plus a stem from the apex to p6.Y that runs through the
        /// triangle.
        /// </summary>
        private void DrawNode_Shape_AirReliefValve(Graphics g, cNode node, Point[] p, bool is_selected = false)
        {
            int hatch_d = (int)(m_ScaleRate * 10);

            // The base width is the outline width but at least 2*hatch_d. Example: hatch_d 10,
            // p0.X 100, p3.X 112 gives 12, raised to 20; mid_x 106, base from 96 to 116 at p0.Y -
            // 30, apex at (106, p0.Y - 50), since the height equals the base width.
            int tri_w = Math.Abs(p[3].X - p[0].X);
            if (tri_w < 2 * hatch_d)
                tri_w = 2 * hatch_d;

            int mid_x = (p[0].X + p[3].X) / 2;
            Point[] p_tri = new Point[3];
            p_tri[0].X = mid_x - tri_w / 2;
            p_tri[0].Y = p[0].Y - 3 * hatch_d;
            p_tri[1].X = mid_x + tri_w / 2;
            p_tri[1].Y = p[0].Y - 3 * hatch_d;
            p_tri[2].X = mid_x;
            p_tri[2].Y = p_tri[0].Y - tri_w;
            // Fill first, then stem and outline, so the lines stay on top of the fill.
            g.FillPolygon(m_StandardBrush, p_tri);
            if (is_selected)
            {
                g.DrawLine(Pens.Red, p_tri[2].X, p_tri[2].Y, p_tri[2].X, p[6].Y);        // main line
                g.DrawPolygon(Pens.Red, p_tri);
            }
            else
            {
                g.DrawLine(m_Settings.NodeTypePen[node.Type], p_tri[2].X, p_tri[2].Y, p_tri[2].X, p[6].Y);        // main line
                g.DrawPolygon(m_Settings.NodeTypePen[node.Type], p_tri);
            }
        }

        /// <summary>
        /// Mirror of the air relief triangle on the other side: centred between p5 and p6, base at
        /// p5.Y + 3*hatch_d and apex tri_w further on. Example: hatch_d 10, p5.Y 200, p5.X 140,
        /// p6.X 110 gives width 30, base at Y 230 from 110 to 140, apex at (125, 260). The stem
        /// runs from p6.Y to the apex.
        /// </summary>
        private void DrawNode_Shape_DischargeValve(Graphics g, cNode node, Point[] p, bool is_selected = false)
        {
            int hatch_d = (int)(m_ScaleRate * 10);

            int tri_w = Math.Abs(p[5].X - p[6].X);
            if (tri_w < 2 * hatch_d)
                tri_w = 2 * hatch_d;

            int mid_x = (p[5].X + p[6].X) / 2;
            Point[] p_tri = new Point[3];
            p_tri[0].X = mid_x - tri_w / 2;
            p_tri[0].Y = p[5].Y + 3 * hatch_d;
            p_tri[1].X = mid_x + tri_w / 2;
            p_tri[1].Y = p[5].Y + 3 * hatch_d;
            p_tri[2].X = mid_x;
            p_tri[2].Y = p_tri[0].Y + tri_w;
            g.FillPolygon(m_StandardBrush, p_tri);

            if (is_selected)
            {
                g.DrawLine(Pens.Red, p_tri[2].X, p[6].Y, p_tri[2].X, p_tri[2].Y);        // main line
                g.DrawPolygon(Pens.Red, p_tri);
            }
            else
            {
                g.DrawLine(m_Settings.NodeTypePen[node.Type], p_tri[2].X, p[6].Y, p_tri[2].X, p_tri[2].Y);        // main line
                g.DrawPolygon(m_Settings.NodeTypePen[node.Type], p_tri);
            }
        }

        /// <summary>
        /// A single vertical stroke at the midpoint of p1.X and p2.X, from p1.Y to p6.Y +
        /// 3*hatch_d, drawn with the per-type pen at double width. Example: p1.X 100, p2.X 141
        /// gives x = 241 / 2 = 120 by integer division. The width is put back at the end because
        /// the pen is shared by all nodes of this type.
        /// </summary>
        private void DrawNode_Shape_RegulatingValve(Graphics g, cNode node, Point[] p, bool is_selected = false)
        {
            float buf_width = m_Settings.NodeTypePen[node.Type].Width;
            m_Settings.NodeTypePen[node.Type].Width = 2 * buf_width;

            int hatch_d = (int)(m_ScaleRate * 10);
            if (is_selected)
                g.DrawLine(Pens.Red, (p[1].X + p[2].X) / 2, p[1].Y, (p[1].X + p[2].X) / 2, p[6].Y + 3 * hatch_d);
            else
                g.DrawLine(m_Settings.NodeTypePen[node.Type], (p[1].X + p[2].X) / 2, p[1].Y, (p[1].X + p[2].X) / 2, p[6].Y + 3 * hatch_d);

            m_Settings.NodeTypePen[node.Type].Width = buf_width;
        }

        /// <summary>
        /// Builds the hydrant circle from the node's own Stationing and Z rather than from p. The
        /// position is converted to 10 mm units, a radius-10 circle is generated around a point
        /// shifted by 40 units in Y, and each point is converted to pixels, so the circle scales
        /// with the unit conversion. From p only p6.Y is read, as the far end of the stem to circle
        /// point 13. At point 39 a stem of r pixels ends in a crossbar 2r wide, and is_paved adds a
        /// chord from point 19 to point 45. These fixed indices need the ellipse helper to return
        /// at least 46 points.
        /// </summary>
        private void DrawNode_Shape_Hydrant(Graphics g, cNode node, Point[] p, bool is_selected = false, bool is_paved = false)
        {
            float mm10x = 0;
            float mm10y = 0;

            RecalculateMetersTo10MM(node.Stationing, node.Z, ref mm10x, ref mm10y);
            List<PointF> pts = sellaTiaLPMain.GetPointsOf_ELLIPSE(new PointF(mm10x, mm10y + 40), 10, 10, 0);
            int x_buf = 0;
            int z_buf = 0;
            int nop = pts.Count;
            // r is in pixels, m_ScaleRate*10 truncated, unlike the circle, which is sized in
            // drawing units; e.g. a scale of 0.85 gives r = 8.
            int r = (int)(m_ScaleRate * 10);
            Point[] hydrant_points = new Point[nop];

            for (int i = 0; i < nop; i++)
            {
                RecalculateUnitsToPixels(pts[i].X, pts[i].Y, ref x_buf, ref z_buf);
                hydrant_points[i].X = x_buf;
                hydrant_points[i].Y = z_buf;
            }

            if (is_selected)
            {
                g.DrawLine(Pens.Red, hydrant_points[13].X, p[6].Y, hydrant_points[13].X, hydrant_points[13].Y);
                g.DrawPolygon(Pens.Red, hydrant_points);
                g.DrawLine(Pens.Red, hydrant_points[39].X, hydrant_points[39].Y, hydrant_points[39].X, hydrant_points[39].Y - r);
                g.DrawLine(Pens.Red, hydrant_points[39].X - r, hydrant_points[39].Y - r, hydrant_points[39].X + r, hydrant_points[39].Y - r);
                if (is_paved)
                    g.DrawLine(Pens.Red, hydrant_points[19].X, hydrant_points[19].Y, hydrant_points[45].X, hydrant_points[45].Y);
            }
            else
            {
                g.DrawLine(m_Settings.NodeTypePen[node.Type], hydrant_points[13].X, p[6].Y, hydrant_points[13].X, hydrant_points[13].Y);
                g.DrawPolygon(m_Settings.NodeTypePen[node.Type], hydrant_points);
                g.DrawLine(m_Settings.NodeTypePen[node.Type], hydrant_points[39].X, hydrant_points[39].Y, hydrant_points[39].X, hydrant_points[39].Y - r);
                g.DrawLine(m_Settings.NodeTypePen[node.Type], hydrant_points[39].X - r, hydrant_points[39].Y - r, hydrant_points[39].X + r, hydrant_points[39].Y - r);
                if (is_paved)
                    g.DrawLine(m_Settings.NodeTypePen[node.Type], hydrant_points[19].X, hydrant_points[19].Y, hydrant_points[45].X, hydrant_points[45].Y);
            }
        }

        /// <summary>
        /// Uses the same circle and stem to point 13 as the hydrant, and the same stem of r pixels
        /// at point 39 without a crossbar. Instead, two ticks of r pixels run from point 0 toward
        /// +X and from point 26 toward -X.
        /// </summary>
        private void DrawNode_Shape_RiserOutlet(Graphics g, cNode node, Point[] p, bool is_selected = false)
        {
            float mm10x = 0;
            float mm10y = 0;

            RecalculateMetersTo10MM(node.Stationing, node.Z, ref mm10x, ref mm10y);
            List<PointF> pts = sellaTiaLPMain.GetPointsOf_ELLIPSE(new PointF(mm10x, mm10y + 40), 10, 10, 0);
            int x_buf = 0;
            int z_buf = 0;
            int nop = pts.Count;
            int r = (int)(m_ScaleRate * 10);
            Point[] hydrant_points = new Point[nop];

            for (int i = 0; i < nop; i++)
            {
                RecalculateUnitsToPixels(pts[i].X, pts[i].Y, ref x_buf, ref z_buf);
                hydrant_points[i].X = x_buf;
                hydrant_points[i].Y = z_buf;
            }

            if (is_selected)
            {
                g.DrawLine(Pens.Red, hydrant_points[13].X, p[6].Y, hydrant_points[13].X, hydrant_points[13].Y);
                g.DrawPolygon(Pens.Red, hydrant_points);
                g.DrawLine(Pens.Red, hydrant_points[39].X, hydrant_points[39].Y, hydrant_points[39].X, hydrant_points[39].Y - r);
                g.DrawLine(Pens.Red, hydrant_points[0].X, hydrant_points[0].Y, hydrant_points[0].X + r, hydrant_points[0].Y);
                g.DrawLine(Pens.Red, hydrant_points[26].X, hydrant_points[26].Y, hydrant_points[26].X - r, hydrant_points[26].Y);
            }
            else
            {
                g.DrawLine(m_Settings.NodeTypePen[node.Type], hydrant_points[13].X, p[6].Y, hydrant_points[13].X, hydrant_points[13].Y);
                g.DrawPolygon(m_Settings.NodeTypePen[node.Type], hydrant_points);
                g.DrawLine(m_Settings.NodeTypePen[node.Type], hydrant_points[39].X, hydrant_points[39].Y, hydrant_points[39].X, hydrant_points[39].Y - r);
                g.DrawLine(m_Settings.NodeTypePen[node.Type], hydrant_points[0].X, hydrant_points[0].Y, hydrant_points[0].X + r, hydrant_points[0].Y);
                g.DrawLine(m_Settings.NodeTypePen[node.Type], hydrant_points[26].X, hydrant_points[26].Y, hydrant_points[26].X - r, hydrant_points[26].Y);
            }
        }
        
        /// <summary>
        /// Draws only two segments, p0-p1 and p1-p4, a bent line through p1; no other points of p
        /// are read.
        /// </summary>
        private void DrawNode_Shape_CrossSection(Graphics g, cNode node, Point[] p, bool is_selected = false)
        {
            if (is_selected)
            {
                g.DrawLine(Pens.Red, p[0].X, p[0].Y, p[1].X, p[1].Y);
                g.DrawLine(Pens.Red, p[1].X, p[1].Y, p[4].X, p[4].Y);
            }
            else
            {
                g.DrawLine(m_Settings.NodeTypePen[node.Type], p[0].X, p[0].Y, p[1].X, p[1].Y);
                g.DrawLine(m_Settings.NodeTypePen[node.Type], p[1].X, p[1].Y, p[4].X, p[4].Y);
            }
        }

        /// <summary>
        /// Chooses the mark routine from the style set for node.ConnectedObjectType and always
        /// passes the node's per-type pen. Convert.ToInt32 turns IsFromRightSide into 0 for false
        /// and 1 for true, which the routines use to pick the left or right variant. A style not in
        /// this chain draws nothing, and the style lookup needs an entry for the object type.
        /// </summary>
        private void DrawNode_ConnectedObjectUpperMark(Graphics g, cNode node, float mm10x, float mm10y, bool is_selected = false)
        {
            if (m_Settings.NodeType_ConnectedObject_Style[node.ConnectedObjectType] == eConnectedObjectStyle.Rectangle)
                DrawNode_ConnectedObjectUpperMark_RECTANGLE(g, m_Settings.NodeTypePen[node.Type], mm10x, mm10y, Convert.ToInt32(node.IsFromRightSide), is_selected);

            else if (m_Settings.NodeType_ConnectedObject_Style[node.ConnectedObjectType] == eConnectedObjectStyle.Circle)
                DrawNode_ConnectedObjectUpperMark_CIRCLE(g, m_Settings.NodeTypePen[node.Type], mm10x, mm10y, Convert.ToInt32(node.IsFromRightSide), is_selected);

            else if (m_Settings.NodeType_ConnectedObject_Style[node.ConnectedObjectType] == eConnectedObjectStyle.Cross)
                DrawNode_ConnectedObjectUpperMark_CROSS(g, m_Settings.NodeTypePen[node.Type], mm10x, mm10y, Convert.ToInt32(node.IsFromRightSide), is_selected);

            else if (m_Settings.NodeType_ConnectedObject_Style[node.ConnectedObjectType] == eConnectedObjectStyle.Arrow)
                DrawNode_ConnectedObjectUpperMark_ARROW(g, m_Settings.NodeTypePen[node.Type], mm10x, mm10y, Convert.ToInt32(node.IsFromRightSide), is_selected);

            else if (m_Settings.NodeType_ConnectedObject_Style[node.ConnectedObjectType] == eConnectedObjectStyle.ArrowHead)
                DrawNode_ConnectedObjectUpperMark_ARROWHEAD(g, m_Settings.NodeTypePen[node.Type], mm10x, mm10y, Convert.ToInt32(node.IsFromRightSide), is_selected);

        }

        /// <summary>
        /// Frames the box from (mm10x-10, mm10y) to (mm10x+10, mm10y-30) after pixel conversion,
        /// then fills part of it: side 0 the half at up_p[0].X, side 1 the other half, side 2 two
        /// diagonally opposite quarters. The shared brush colour is set here to red or the pen
        /// colour and keeps that colour for later fills elsewhere that use m_StandardBrush.
        /// </summary>
        private void DrawNode_ConnectedObjectUpperMark_RECTANGLE(Graphics g, Pen pen, float mm10x, float mm10y, int left_right_both, bool is_selected = false)
        {
            Point[] up_p = new Point[4];
            int X = 0;
            int Y = 0;

            RecalculateUnitsToPixels(mm10x - 10, mm10y, ref X, ref Y);
            up_p[0].X = X;
            up_p[0].Y = Y;
            RecalculateUnitsToPixels(mm10x + 10, mm10y - 30, ref X, ref Y);
            up_p[1].X = X;
            up_p[1].Y = Y;

            if (is_selected)
            {
                g.DrawRectangle(Pens.Red, up_p[0].X, up_p[0].Y, up_p[1].X - up_p[0].X, up_p[1].Y - up_p[0].Y);
                m_StandardBrush.Color = Color.Red;
                // Half widths add 1 pixel so the halves meet at the centre without a gap after
                // integer division; e.g. X from 100 to 121 gives width 21, half 10, so the left
                // fill covers 100 to 111 and the right fill starts at 110.
                if (left_right_both == 0)
                    g.FillRectangle(m_StandardBrush, up_p[0].X, up_p[0].Y, 1 + (up_p[1].X - up_p[0].X) / 2, up_p[1].Y - up_p[0].Y);

                else if (left_right_both == 1)
                    g.FillRectangle(m_StandardBrush, (up_p[0].X + up_p[1].X) / 2, up_p[0].Y, 1 + (up_p[1].X - up_p[0].X) / 2, up_p[1].Y - up_p[0].Y);

                else if (left_right_both == 2)
                {
                    // Side 2 fills the quarter that starts at up_p[0] and the opposite quarter
                    // that starts at the box centre, leaving the other two empty.
                    g.FillRectangle(m_StandardBrush, up_p[0].X, up_p[0].Y, 1 + (up_p[1].X - up_p[0].X) / 2, (up_p[1].Y - up_p[0].Y) / 2);
                    g.FillRectangle(m_StandardBrush, (up_p[0].X + up_p[1].X) / 2, (up_p[0].Y + up_p[1].Y) / 2, 1 + (up_p[1].X - up_p[0].X) / 2, (up_p[1].Y - up_p[0].Y) / 2);
                }
            }
            else
            {
                g.DrawRectangle(pen, up_p[0].X, up_p[0].Y, up_p[1].X - up_p[0].X, up_p[1].Y - up_p[0].Y);
                m_StandardBrush.Color = pen.Color;
                if (left_right_both == 0)
                    g.FillRectangle(m_StandardBrush, up_p[0].X, up_p[0].Y, 1 + (up_p[1].X - up_p[0].X) / 2, up_p[1].Y - up_p[0].Y);

                else if (left_right_both == 1)
                    g.FillRectangle(m_StandardBrush, (up_p[0].X + up_p[1].X) / 2, up_p[0].Y, 1 + (up_p[1].X - up_p[0].X) / 2, up_p[1].Y - up_p[0].Y);

                else if (left_right_both == 2)
                {
                    g.FillRectangle(m_StandardBrush, up_p[0].X, up_p[0].Y, 1 + (up_p[1].X - up_p[0].X) / 2, (up_p[1].Y - up_p[0].Y) / 2);
                    g.FillRectangle(m_StandardBrush, (up_p[0].X + up_p[1].X) / 2, (up_p[0].Y + up_p[1].Y) / 2, 1 + (up_p[1].X - up_p[0].X) / 2, (up_p[1].Y - up_p[0].Y) / 2);
                }
            }
        }

        /// <summary>
        /// Outlines a radius-10 circle centred at (mm10x, mm10y - 10) in drawing units, then fills
        /// part of it. The index ranges treat the outline as points 0 to 51 with 51 followed by 0.
        /// </summary>
        private void DrawNode_ConnectedObjectUpperMark_CIRCLE(Graphics g, Pen pen, float mm10x, float mm10y, int left_right_both, bool is_selected = false)
        {
            List<PointF> pts = sellaTiaLPMain.GetPointsOf_ELLIPSE(new PointF(mm10x, mm10y - 10), 10, 10, 0);
            int nop = pts.Count;
            Point[] circle_points = new Point[nop];
            int X = 0;
            int Z = 0;

            for (int i = 0; i < nop; i++)
            {
                RecalculateUnitsToPixels(pts[i].X, pts[i].Y, ref X, ref Z);
                circle_points[i].X = X;
                circle_points[i].Y = Z;
            }

            if (is_selected)
                g.DrawPolygon(Pens.Red, circle_points);
            else
                g.DrawPolygon(pen, circle_points);

            int k = 0;
            Point[] args = null;

            // Side 0 fills points 13 to 39, the arc closed by the chord between them, in 27
            // points.
            if (left_right_both == 0)
            {
                args = new Point[27];
                k = 0;
                for (int i = 13; i < 40; i++)
                {
                    args[k] = circle_points[i];
                    k++;
                }

                if (is_selected)
                    m_StandardBrush.Color = Color.Red;
                else
                    m_StandardBrush.Color = pen.Color;
                g.FillPolygon(m_StandardBrush, args);
            }
            else if (left_right_both == 1)
            {
                // Side 1 fills points 39 to 51 and then 0 to 13, also 27 points, the remaining
                // part of the circle, meeting side 0 on the same chord from 13 to 39.
                args = new Point[27];
                k = 0;
                for (int i = 39; i < 52; i++)
                {
                    args[k] = circle_points[i];
                    k++;
                }
                for (int i = 0; i < 14; i++)
                {
                    args[k] = circle_points[i];
                    k++;
                }

                if (is_selected)
                    m_StandardBrush.Color = Color.Red;
                else
                    m_StandardBrush.Color = pen.Color;
                g.FillPolygon(m_StandardBrush, args);
            }
            else if (left_right_both == 2)
            {
                // Side 2 fills two pie wedges from the circle centre: slot 0 holds the centre,
                // slots 1 to 14 first hold points 0 to 13, then are overwritten with points 26 to
                // 39 for the second fill, so both wedges share the centre and have 14 arc points
                // each.
                RecalculateUnitsToPixels(mm10x, mm10y - 10, ref X, ref Z);
                args = new Point[15];
                args[0].X = X;
                args[0].Y = Z;
                k = 1;
                for (int i = 0; i < 14; i++)
                {
                    args[k] = circle_points[i];
                    k++;
                }

                if (is_selected)
                    m_StandardBrush.Color = Color.Red;
                else
                    m_StandardBrush.Color = pen.Color;
                g.FillPolygon(m_StandardBrush, args);

                k = 1;
                for (int i = 26; i < 40; i++)
                {
                    args[k] = circle_points[i];
                    k++;
                }

                if (is_selected)
                    m_StandardBrush.Color = Color.Red;
                else
                    m_StandardBrush.Color = pen.Color;
                g.FillPolygon(m_StandardBrush, args);
            }
        }

        /// <summary>
        /// Draws the two diagonals of the 20-by-20-unit square centred on (mm10x, mm10y); the side
        /// value does not change it. The second line swaps the Y ends to get the other diagonal.
        /// </summary>
        private void DrawNode_ConnectedObjectUpperMark_CROSS(Graphics g, Pen pen, float mm10x, float mm10y, int left_right_both, bool is_selected = false)
        {
            Point[] up_p = new Point[4];
            int X = 0;
            int Y = 0;

            RecalculateUnitsToPixels(mm10x - 10, mm10y + 10, ref X, ref Y);
            up_p[0].X = X;
            up_p[0].Y = Y;
            RecalculateUnitsToPixels(mm10x + 10, mm10y - 10, ref X, ref Y);
            up_p[1].X = X;
            up_p[1].Y = Y;

            if (is_selected)
            {
                g.DrawLine(Pens.Red, up_p[0].X, up_p[0].Y, up_p[1].X, up_p[1].Y);
                g.DrawLine(Pens.Red, up_p[0].X, up_p[1].Y, up_p[1].X, up_p[0].Y);
            }
            else
            {
                g.DrawLine(pen, up_p[0].X, up_p[0].Y, up_p[1].X, up_p[1].Y);
                g.DrawLine(pen, up_p[0].X, up_p[1].Y, up_p[1].X, up_p[0].Y);
            }
        }

        /// <summary>
        /// For sides 0 and 1 the tip is at (mm10x, mm10y), with barbs to points 10 units back and
        /// 10 to either side in Y and a shaft 20 units back; side 0 puts them at -X, side 1 at +X.
        /// Side 2 uses the two diagonals of the square around the point instead. Each point is
        /// converted with RecalculateUnitsToPixels before drawing.
        /// </summary>
        private void DrawNode_ConnectedObjectUpperMark_ARROW(Graphics g, Pen pen, float mm10x, float mm10y, int left_right_both, bool is_selected = false)
        {
            Point[] up_p = new Point[4];
            int X = 0;
            int Y = 0;

            if (left_right_both == 0)
            {
                RecalculateUnitsToPixels(mm10x - 10, mm10y + 10, ref X, ref Y);
                up_p[0].X = X;
                up_p[0].Y = Y;
                RecalculateUnitsToPixels(mm10x, mm10y, ref X, ref Y);
                up_p[1].X = X;
                up_p[1].Y = Y;
                RecalculateUnitsToPixels(mm10x - 10, mm10y - 10, ref X, ref Y);
                up_p[2].X = X;
                up_p[2].Y = Y;
                RecalculateUnitsToPixels(mm10x - 20, mm10y, ref X, ref Y);
                up_p[3].X = X;
                up_p[3].Y = Y;
            }
            else if (left_right_both == 1)
            {
                RecalculateUnitsToPixels(mm10x + 10, mm10y + 10, ref X, ref Y);
                up_p[0].X = X;
                up_p[0].Y = Y;
                RecalculateUnitsToPixels(mm10x, mm10y, ref X, ref Y);
                up_p[1].X = X;
                up_p[1].Y = Y;
                RecalculateUnitsToPixels(mm10x + 10, mm10y - 10, ref X, ref Y);
                up_p[2].X = X;
                up_p[2].Y = Y;
                RecalculateUnitsToPixels(mm10x + 20, mm10y, ref X, ref Y);
                up_p[3].X = X;
                up_p[3].Y = Y;
            }
            else if (left_right_both == 2)
            {
                RecalculateUnitsToPixels(mm10x - 10, mm10y + 10, ref X, ref Y);
                up_p[0].X = X;
                up_p[0].Y = Y;
                RecalculateUnitsToPixels(mm10x + 10, mm10y - 10, ref X, ref Y);
                up_p[1].X = X;
                up_p[1].Y = Y;
                RecalculateUnitsToPixels(mm10x + 10, mm10y + 10, ref X, ref Y);
                up_p[2].X = X;
                up_p[2].Y = Y;
                RecalculateUnitsToPixels(mm10x - 10, mm10y - 10, ref X, ref Y);
                up_p[3].X = X;
                up_p[3].Y = Y;
            }

            // For one side all three lines start at the tip up_p[1]; for side 2 the pairs 0-1 and
            // 2-3 are two separate crossing lines.
            if (is_selected)
            {
                if (left_right_both == 2)
                {
                    g.DrawLine(Pens.Red, up_p[0].X, up_p[0].Y, up_p[1].X, up_p[1].Y);
                    g.DrawLine(Pens.Red, up_p[2].X, up_p[2].Y, up_p[3].X, up_p[3].Y);
                }
                else
                {
                    g.DrawLine(Pens.Red, up_p[0].X, up_p[0].Y, up_p[1].X, up_p[1].Y);
                    g.DrawLine(Pens.Red, up_p[1].X, up_p[1].Y, up_p[2].X, up_p[2].Y);
                    g.DrawLine(Pens.Red, up_p[1].X, up_p[1].Y, up_p[3].X, up_p[3].Y);
                }
            }
            else
            {
                if (left_right_both == 2)
                {
                    g.DrawLine(pen, up_p[0].X, up_p[0].Y, up_p[1].X, up_p[1].Y);
                    g.DrawLine(pen, up_p[2].X, up_p[2].Y, up_p[3].X, up_p[3].Y);
                }
                else
                {
                    g.DrawLine(pen, up_p[0].X, up_p[0].Y, up_p[1].X, up_p[1].Y);
                    g.DrawLine(pen, up_p[1].X, up_p[1].Y, up_p[2].X, up_p[2].Y);
                    g.DrawLine(pen, up_p[1].X, up_p[1].Y, up_p[3].X, up_p[3].Y);
                }
            }

        }

    }
}
