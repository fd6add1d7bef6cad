/*
 * Writes the DXF entities for node symbols in the longitudinal profile. One dispatcher picks the
 * shape helpers to run by node sub type, and each helper appends LINE, RECT or POLYLINE entities
 * on the "Node" layer to the StringBuilder passed by ref. Most shape helpers read the caller's
 * point array p (indices up to 7) and derive extra points from it with fixed offsets of 10 or 30
 * drawing units. The hydrant and riser outlet instead place a circle from the node's stationing
 * and Z. A second dispatcher draws a connected-object mark, choosing a style from settings and
 * passing a side code that each mark helper branches on. The only shared state written is the
 * node-type pen width in m_Settings, which the chamber branch doubles and then sets back.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Xml.Linq;
using System.Security.Cryptography;


using static sellaTia.LongProfile.sellaTiaLPMain;


namespace sellaTia.LongProfile
{
	internal partial class sellaTiaLPCanvas
	{
		/// <summary>
		/// Chooses the shapes for one node through an else-if chain on SubType, and a sub type with
		/// no branch writes nothing. Composite sub types run the base shape first and the valve
		/// last, so the valve entities follow the base entities in the output. For example,
		/// SewerManholeWithAirReliefValve writes the six manhole sides, any end closing line, the
		/// two blocks, then the valve stem and triangle.
		/// </summary>
		private void DXF_DrawNode_Shape_NodeTypeBySubType(ref StringBuilder dxf_sb, cNode node, PointF[] p, string line_type, float thickness, int color_index)
		{
            if (node.SubType == eNodeSubType.SewerManhole)
			{
                DXF_DrawNode_Shape_Manhole(ref dxf_sb, node, p, line_type, thickness, color_index);
                DXF_DrawNode_Shape_ManholeBlocks(ref dxf_sb, node, p, line_type, thickness, color_index);
            }
			else if (node.SubType == eNodeSubType.SewerManholeWithAirReliefValve)
			{
                DXF_DrawNode_Shape_Manhole(ref dxf_sb, node, p, line_type, thickness, color_index);
                DXF_DrawNode_Shape_ManholeBlocks(ref dxf_sb, node, p, line_type, thickness, color_index);
                DXF_DrawNode_Shape_AirReliefValve(ref dxf_sb, node, p, line_type, thickness, color_index);
            }
            else if (node.SubType == eNodeSubType.SewerManholeWithDischargeValve)
			{
                DXF_DrawNode_Shape_Manhole(ref dxf_sb, node, p, line_type, thickness, color_index);
                DXF_DrawNode_Shape_ManholeBlocks(ref dxf_sb, node, p, line_type, thickness, color_index);
                DXF_DrawNode_Shape_DischargeValve(ref dxf_sb, node, p, line_type, thickness, color_index);
            }
            else if (node.SubType == eNodeSubType.SewerDropManhole)
			{
                // SewerDropManhole is drawn exactly like SewerManhole here.
                DXF_DrawNode_Shape_Manhole(ref dxf_sb, node, p, line_type, thickness, color_index);
                DXF_DrawNode_Shape_ManholeBlocks(ref dxf_sb, node, p, line_type, thickness, color_index);
            }
            else if (node.SubType == eNodeSubType.SewerChamber)
			{
				// The pen width for this node type is kept in a local, doubled, and written back
				// after both calls return, so later nodes of the same type see the original width
				// again.
				float width = m_Settings.NodeTypePen[node.Type].Width;
                m_Settings.NodeTypePen[node.Type].Width = 2 * width;
				DXF_DrawNode_Shape_Manhole(ref dxf_sb, node, p, line_type, thickness, color_index);
                DXF_DrawNode_Shape_ManholeBlocks(ref dxf_sb, node, p, line_type, thickness, color_index);
				m_Settings.NodeTypePen[node.Type].Width = width;
            }
			else if (node.SubType == eNodeSubType.RegulatingValve)
			{
                // A regulating valve is only a stem line, with no manhole outline around it.
                DXF_DrawNode_Shape_RegulatingValve(ref dxf_sb, node, p, line_type, thickness, color_index);
			}
			else if (node.SubType == eNodeSubType.DischargeValve)
			{
                // The discharge valve reuses the regulating valve stem and adds the downward
                // triangle below it.
                DXF_DrawNode_Shape_RegulatingValve(ref dxf_sb, node, p, line_type, thickness, color_index);
                DXF_DrawNode_Shape_DischargeValve(ref dxf_sb, node, p, line_type, thickness, color_index);
            }
            else if (node.SubType == eNodeSubType.Hydrant)
			{
                DXF_DrawNode_Shape_Hydrant(ref dxf_sb, node, p, line_type, thickness, color_index);
            }
			else if (node.SubType == eNodeSubType.HydrantWithAirReliefValve)
			{
                DXF_DrawNode_Shape_Hydrant(ref dxf_sb, node, p, line_type, thickness, color_index);
                DXF_DrawNode_Shape_AirReliefValve(ref dxf_sb, node, p, line_type, thickness, color_index);
            }
			else if (node.SubType == eNodeSubType.HydrantWithDischargeValve)
			{
                DXF_DrawNode_Shape_Hydrant(ref dxf_sb, node, p, line_type, thickness, color_index);
                DXF_DrawNode_Shape_DischargeValve(ref dxf_sb, node, p, line_type, thickness, color_index);
            }
			else if (node.SubType == eNodeSubType.PavementHydrant)
			{
                // The trailing true turns on the chord drawn across the circle in the hydrant
                // helper.
                DXF_DrawNode_Shape_Hydrant(ref dxf_sb, node, p, line_type, thickness, color_index, true);
            }
			else if (node.SubType == eNodeSubType.PavementHydrantWithAirReliefValve)
			{
                DXF_DrawNode_Shape_Hydrant(ref dxf_sb, node, p, line_type, thickness, color_index, true);
                DXF_DrawNode_Shape_AirReliefValve(ref dxf_sb, node, p, line_type, thickness, color_index);
            }
			else if (node.SubType == eNodeSubType.PavementHydrantWithDischargeValve)
			{
                DXF_DrawNode_Shape_Hydrant(ref dxf_sb, node, p, line_type, thickness, color_index, true);
                DXF_DrawNode_Shape_DischargeValve(ref dxf_sb, node, p, line_type, thickness, color_index);
            }
			else if (node.SubType == eNodeSubType.RiserOutlet)
			{
                DXF_DrawNode_Shape_RiserOutlet(ref dxf_sb, node, p, line_type, thickness, color_index);
            }
            else if (node.SubType == eNodeSubType.FittingChamber)
            {
                // Fitting chambers draw the manhole outline without the two blocks that the sewer
                // manholes add.
                DXF_DrawNode_Shape_Manhole(ref dxf_sb, node, p, line_type, thickness, color_index);
            }
            else if (node.SubType == eNodeSubType.FittingChamberWithAirReliefValve)
            {
                DXF_DrawNode_Shape_Manhole(ref dxf_sb, node, p, line_type, thickness, color_index);
                DXF_DrawNode_Shape_AirReliefValve(ref dxf_sb, node, p, line_type, thickness, color_index);
            }
            else if (node.SubType == eNodeSubType.FittingChamberWithDischargeValve)
			{
                DXF_DrawNode_Shape_Manhole(ref dxf_sb, node, p, line_type, thickness, color_index);
                DXF_DrawNode_Shape_DischargeValve(ref dxf_sb, node, p, line_type, thickness, color_index);
            }
            else if (node.SubType == eNodeSubType.CrossSection)
			{
                // A cross section gets only the two lines from its helper.
                DXF_DrawNode_Shape_CrossSection(ref dxf_sb, node, p, line_type, thickness, color_index);
            }
        }

		/// <summary>
		/// Draws two three-segment outlines, p[0]→p[1]→p[2]→p[3] and p[4]→p[5]→p[6]→p[7]. The sides
		/// p[0]–p[7] and p[3]–p[4] stay undrawn unless the node sits at an end of the section
		/// definitions.
		/// </summary>
		private void DXF_DrawNode_Shape_Manhole(ref StringBuilder dxf_sb, cNode node, PointF[] p, string line_type, float thickness, int color_index)
		{
			sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[0], p[1], "Node", false, line_type, thickness, color_index);
			sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[1], p[2], "Node", false, line_type, thickness, color_index);
			sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[2], p[3], "Node", false, line_type, thickness, color_index);
			sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[4], p[5], "Node", false, line_type, thickness, color_index);
			sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[5], p[6], "Node", false, line_type, thickness, color_index);
			sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[6], p[7], "Node", false, line_type, thickness, color_index);

            // At most one closing side is added. The first definition's EndNode gets p[0]–p[7];
            // otherwise the last definition's StartNode gets p[4]–p[3]. A node matching both gets
            // only the first, and every other node gets neither. The list needs at least one
            // entry, since [0] is indexed on every call.
            if (m_LongitudinalSectionDefinition[0].EndNode == node)
            {
                // INFLOW NODE ... END OF LINE
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[0], p[7], "Node", false, line_type, thickness, color_index);
            }
            else if (m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode == node)
            {
                // OUT/DOWNFLOW NODE ... END OF LONGITUDINAL SECTION DEFINITION
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[4], p[3], "Node", false, line_type, thickness, color_index);
            }
        }

		/// <summary>
		/// Adds two rectangles, each 10 units tall, at double thickness. The top one spans p[1] to
		/// p[2] lowered by 10 in Y, and the bottom one spans p[6] to p[5] lowered by 10. Example:
		/// p[1]=(100,500) and p[2]=(140,500) give the rectangle (100,500)–(140,490).
		/// </summary>
		private void DXF_DrawNode_Shape_ManholeBlocks(ref StringBuilder dxf_sb, cNode node, PointF[] p, string line_type, float thickness, int color_index)
		{
            int block_height_10mm = 10;
            PointF p2 = new PointF(p[2].X, p[2].Y - block_height_10mm);

            // TOP TERRAIN BLOCK
            sellaTiaLPDXF.GetEntity_RECT(ref dxf_sb, p[1], p2, "Node", false, line_type, 2 * thickness, color_index);

			// p2 is a PointF struct, so reusing it for the second corner leaves the rectangle
			// already written unchanged.
			p2.X = p[5].X;
            p2.Y = p[5].Y - block_height_10mm;

            // BOTTOM BLOCK
            sellaTiaLPDXF.GetEntity_RECT(ref dxf_sb, p[6], p2, "Node", false, line_type, 2 * thickness, color_index);
        }

        /// <summary>
        /// Draws a triangle whose apex points further in +Y, plus a stem from the apex to the p[6]
        /// level. The width is the p[0]–p[3] span but at least 20. The base sits 30 units above
        /// p[0].Y and the apex one width above the base. Example: p[0].X=100, p[3].X=110,
        /// p[0].Y=200 give width 20 (raised from 10), mid 105, base (95,230)–(115,230), apex
        /// (105,250), and stem to (105,p[6].Y).
        /// </summary>
        private void DXF_DrawNode_Shape_AirReliefValve(ref StringBuilder dxf_sb, cNode node, PointF[] p, string line_type, float thickness, int color_index)
		{
            int length_10mm = 10;
            float width = Math.Abs(p[3].X - p[0].X);

            // Narrow nodes still get a 20-unit triangle, so the symbol stays readable when the
            // outline is tiny or zero wide.
            if (width < 2 * length_10mm)
            {
                width = 2 * length_10mm;
            }

            float mid_x = (p[0].X + p[3].X) / 2;

            PointF[] p2 = new PointF[3];
            p2[0].X = mid_x - (width / 2);
            p2[0].Y = p[0].Y + 3 * length_10mm;

            p2[1].X = mid_x + (width / 2);
            p2[1].Y = p[0].Y + 3 * length_10mm;

            p2[2].X = mid_x;
            p2[2].Y = p2[0].Y + width;

            // The stem shares the apex X, so it runs vertically from the triangle tip to the p[6]
            // level.
            PointF p3 = new PointF(p2[2].X, p[6].Y);

            // BOTTOM LINE OF VALVE 
            sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p2[2], p3, "Node", false, line_type, thickness, color_index);

            // UPPER TRIANGLE OF VALVE
            sellaTiaLPDXF.GetEntity_POLYLINE(ref dxf_sb, p2.ToList(), "Node", true, false, line_type, 2 * thickness, color_index);
        }

        /// <summary>
        /// Mirror image of the air relief valve, below the node. The width comes from the p[5]–p[6]
        /// span, with a minimum of 20. The base sits 30 units below p[5].Y and the apex one width
        /// further down. Example: p[5].X=100, p[6].X=140, p[5].Y=50 give width 40, mid 120, base
        /// (100,20)–(140,20), apex (120,−20).
        /// </summary>
        private void DXF_DrawNode_Shape_DischargeValve(ref StringBuilder dxf_sb, cNode node, PointF[] p, string line_type, float thickness, int color_index)
        {
            int length_10mm = 10;
            float width = Math.Abs(p[5].X - p[6].X);

            if (width < 2 * length_10mm)
            {
                width = 2 * length_10mm;
            }

            float mid_x = (p[5].X + p[6].X) / 2;

            PointF[] p2 = new PointF[3];
            p2[0].X = mid_x - (width / 2);
            p2[0].Y = p[5].Y - 3 * length_10mm;

            p2[1].X = mid_x + (width / 2);
            p2[1].Y = p[5].Y - 3 * length_10mm;

            p2[2].X = mid_x;
            p2[2].Y = p2[0].Y - width;

            // The stem starts at the p[6] level while the base uses p[5].Y, so its length depends
            // on both points.
            PointF p3 = new PointF(p2[2].X, p[6].Y);

            // BOTTOM LINE OF VALVE 
            sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p3, p2[2], "Node", false, line_type, thickness, color_index);

            // UPPER TRIANGLE OF VALVE
            sellaTiaLPDXF.GetEntity_POLYLINE(ref dxf_sb, p2.ToList(), "Node", true, false, line_type, 2 * thickness, color_index);
        }

        /// <summary>
        /// Draws one double-thickness vertical line at the midpoint of p[1].X and p[2].X. It runs
        /// from p[1].Y down to 30 units below p[6].Y, the same 30-unit offset the discharge valve
        /// uses for its base, measured there from p[5]. Example: p[1]=(100,500), p[2]=(120,500),
        /// p[6].Y=300 give (110,500)–(110,270).
        /// </summary>
        private void DXF_DrawNode_Shape_RegulatingValve(ref StringBuilder dxf_sb, cNode node, PointF[] p, string line_type, float thickness, int color_index)
		{
			int block_height_10mm = 10;

            PointF[] p2 = new PointF[2];
            p2[0] = new PointF((p[1].X + p[2].X) / 2, p[1].Y);
            p2[1] = new PointF((p[1].X + p[2].X) / 2, p[6].Y - (3 * block_height_10mm));

            // LINE FROM TERRAIN TO BOTTOM OF TRIANGLE
            sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p2[0], p2[1], "Node", false, line_type, 2 * thickness, color_index);
        }

        /// <summary>
        /// Places the symbol from the node's own stationing and Z rather than from p, and takes
        /// only p[6].Y from p, for the foot of the stem. Fixed indices pick spots on the outline
        /// from GetPointsOf_ELLIPSE. The highest index read is 45, so the list must hold at least
        /// 46 points or the indexer throws.
        /// </summary>
        private void DXF_DrawNode_Shape_Hydrant(ref StringBuilder dxf_sb, cNode node, PointF[] p, string line_type, float thickness, int color_index, bool is_paved = false)
		{
			float x_mm10 = 0;
			float y_mm10 = 0;
			// The two locals are passed by ref for the conversion to fill with drawing
			// coordinates.
			RecalculateMetersTo10MM(node.Stationing, node.Z, ref x_mm10, ref y_mm10);

			// The centre is 40 units above the converted node point, with both radii 10 and
			// rotation 0, which gives a circle of diameter 20.
			List<PointF> hydrant_ellipse = sellaTiaLPMain.GetPointsOf_ELLIPSE(new PointF(x_mm10, y_mm10 + 40), 10, 10, 0);

            // tunel is the 10-unit length of the post above point 39 and the half-width of the
            // crossbar on top of it.
            int tunel = 10;

            PointF[] p2 = new PointF[2];
            // The foot line starts at the p[6] level straight below point 13 and ends on the
            // outline at that point.
            p2[0] = new PointF(hydrant_ellipse[13].X, p[6].Y);
            p2[1] = new PointF(hydrant_ellipse[13].X, hydrant_ellipse[13].Y);

			// LINE FROM BOTTOM OF HYDRANT
			sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p2[0], p2[1], "Node", false, line_type, thickness, color_index);
			sellaTiaLPDXF.GetEntity_POLYLINE(ref dxf_sb, hydrant_ellipse, "Node", true, false, line_type, thickness, color_index);
            
			// Overwriting the struct fields of p2 after the calls leaves the lines already written
			// unchanged.
			p2[0].X = hydrant_ellipse[39].X;
            p2[0].Y = hydrant_ellipse[39].Y;

            p2[1].X = hydrant_ellipse[39].X;
            p2[1].Y = hydrant_ellipse[39].Y + tunel;

            sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p2[0], p2[1], "Node", false, line_type, thickness, color_index);

            // The crossbar runs from X−10 to X+10 at the top of the post. With point 39 at (50,90)
            // it goes from (40,100) to (60,100).
            p2[0].X = hydrant_ellipse[39].X - tunel;
            p2[0].Y = hydrant_ellipse[39].Y + tunel;

            p2[1].X = hydrant_ellipse[39].X + tunel;
            p2[1].Y = hydrant_ellipse[39].Y + tunel;

            sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p2[0], p2[1], "Node", false, line_type, thickness, color_index);

            // Pavement variants add a straight chord between outline points 19 and 45.
            if (is_paved)
            {
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, hydrant_ellipse[19], hydrant_ellipse[45], "Node", false, line_type, thickness, color_index);
            }
        }

        /// <summary>
        /// Uses the same circle, foot line and 10-unit post at point 39 as the hydrant. Instead of
        /// a crossbar, it adds two horizontal stubs of length 10: from point 0 toward +X and from
        /// point 26 toward −X. The highest index read is 39, so the point list must hold at least
        /// 40 entries.
        /// </summary>
        private void DXF_DrawNode_Shape_RiserOutlet(ref StringBuilder dxf_sb, cNode node, PointF[] p, string line_type, float thickness, int color_index)
		{
            float x_mm10 = 0;
            float y_mm10 = 0;
            RecalculateMetersTo10MM(node.Stationing, node.Z, ref x_mm10, ref y_mm10);

            List<PointF> hydrant_ellipse = sellaTiaLPMain.GetPointsOf_ELLIPSE(new PointF(x_mm10, y_mm10 + 40), 10, 10, 0);

            int tunel = 10;

            PointF[] p2 = new PointF[2];
            p2[0] = new PointF(hydrant_ellipse[13].X, p[6].Y);
            p2[1] = new PointF(hydrant_ellipse[13].X, hydrant_ellipse[13].Y);

            // LINE FROM BOTTOM OF HYDRANT
            sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p2[0], p2[1], "Node", false, line_type, thickness, color_index);
            sellaTiaLPDXF.GetEntity_POLYLINE(ref dxf_sb, hydrant_ellipse, "Node", true, false, line_type, thickness, color_index);

            p2[0].X = hydrant_ellipse[39].X;
            p2[0].Y = hydrant_ellipse[39].Y;

            p2[1].X = hydrant_ellipse[39].X;
            p2[1].Y = hydrant_ellipse[39].Y + tunel;

            sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p2[0], p2[1], "Node", false, line_type, thickness, color_index);

            // With point 0 at (60,80), the first stub runs to (70,80). The stub at point 26
            // mirrors it toward smaller X.
            p2[0].X = hydrant_ellipse[0].X;
            p2[0].Y = hydrant_ellipse[0].Y;

            p2[1].X = hydrant_ellipse[0].X + tunel;
            p2[1].Y = hydrant_ellipse[0].Y;

            sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p2[0], p2[1], "Node", false, line_type, thickness, color_index);

            p2[0].X = hydrant_ellipse[26].X;
            p2[0].Y = hydrant_ellipse[26].Y;

            p2[1].X = hydrant_ellipse[26].X - tunel;
            p2[1].Y = hydrant_ellipse[26].Y;

            sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p2[0], p2[1], "Node", false, line_type, thickness, color_index);
        }

        /// <summary>
        /// Draws only two lines, p[0]–p[1] and p[1]–p[4], joined at p[1].
        /// </summary>
        private void DXF_DrawNode_Shape_CrossSection(ref StringBuilder dxf_sb, cNode node, PointF[] p, string line_type, float thickness, int color_index)
		{
            sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[0], p[1], "Node", false, line_type, thickness, color_index);
			sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[1], p[4], "Node", false, line_type, thickness, color_index);
        }

		/// <summary>
		/// Chooses the mark by the style set for the node's ConnectedObjectType, and a style
		/// outside the five cases writes nothing. IsFromRightSide goes through Convert.ToInt32 to
		/// give the side code the helpers test. Their comments read 0 as left, 1 as right and 2 as
		/// both.
		/// </summary>
		private void DXF_DrawNode_ConnectedObjectUpperMark(ref StringBuilder dxf_sb, cNode node, float mm10x, float mm10y, string line_type, float thickness, int color_index)
		{
			switch(m_Settings.NodeType_ConnectedObject_Style[node.ConnectedObjectType])
			{
				case eConnectedObjectStyle.Rectangle:
                    DXF_DrawNode_ConnectedObjectUpperMark_RECTANGLE(ref dxf_sb, mm10x, mm10y, Convert.ToInt32(node.IsFromRightSide), line_type, thickness, color_index);
					break;

                case eConnectedObjectStyle.Circle:
                    DXF_DrawNode_ConnectedObjectUpperMark_CIRCLE(ref dxf_sb, mm10x, mm10y, Convert.ToInt32(node.IsFromRightSide), line_type, thickness, color_index);
                    break;

                case eConnectedObjectStyle.Cross:
                    DXF_DrawNode_ConnectedObjectUpperMark_CROSS(ref dxf_sb, mm10x, mm10y, Convert.ToInt32(node.IsFromRightSide), line_type, thickness, color_index);
                    break;

                case eConnectedObjectStyle.Arrow:
                    DXF_DrawNode_ConnectedObjectUpperMark_ARROW(ref dxf_sb, mm10x, mm10y, Convert.ToInt32(node.IsFromRightSide), line_type, thickness, color_index);
                    break;

                case eConnectedObjectStyle.ArrowHead:
                    DXF_DrawNode_ConnectedObjectUpperMark_ARROWHEAD(ref dxf_sb, mm10x, mm10y, Convert.ToInt32(node.IsFromRightSide), line_type, thickness, color_index);
                    break;
            }
        }

		/// <summary>
		/// The outer frame is 20 wide and 30 tall, from (x−10,y) to (x+10,y−30). The side code adds
		/// a heavy part drawn at 4× thickness, crossed by both of its diagonals. With x=0 and y=0:
		/// code 0 marks the left half (−10,0)–(0,−30). Code 1 marks the right half (0,0)–(10,−30).
		/// Code 2 marks the upper-left quarter (−10,0)–(0,−15) and the lower-right quarter
		/// (0,−15)–(10,−30). Any other code draws only the frame.
		/// </summary>
		private void DXF_DrawNode_ConnectedObjectUpperMark_RECTANGLE(ref StringBuilder dxf_sb, float mm10x, float mm10y, int left_right_both, string line_type, float thickness, int color_index)
        {
            PointF[] p = new PointF[4];
			p[0].X = mm10x - 10;
			p[0].Y = mm10y;

            p[1].X = mm10x + 10;
            p[1].Y = mm10y - 30;

			sellaTiaLPDXF.GetEntity_RECT(ref dxf_sb, p[0], p[1], "Node", false, line_type, thickness, color_index);
            // p[2] and p[3] are rewritten between calls, so one four-slot array supplies every
            // corner. Each call reads the values as they stand at that moment.
            if (left_right_both == 0)
            {
                // LEFT AND INVERTED
                p[2].X = (p[0].X + p[1].X) / 2;
                p[2].Y = p[1].Y;
                sellaTiaLPDXF.GetEntity_RECT(ref dxf_sb, p[0], p[2], "Node", false, line_type, 4 * thickness, color_index);

                // LEFT DIAGONAL
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[0], p[2], "Node", false, line_type, thickness, color_index);

                // RIGHT DIAGONAL - INVERTED
                p[3].X = p[0].X;
                p[3].Y = p[1].Y;
                // Moving p[2] to the top edge makes the second diagonal run from (−10,−30) to
                // (0,0) in the example.
                p[2].Y = p[0].Y;
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[3], p[2], "Node", false, line_type, thickness, color_index);
            }
            else if (left_right_both == 1)
            {
                // RIGHT ... NOT INVERTED
                p[2].X = (p[0].X + p[1].X) / 2;
                p[2].Y = p[0].Y;
                sellaTiaLPDXF.GetEntity_RECT(ref dxf_sb, p[2], p[1], "Node", false, line_type, 4 * thickness, color_index);

                // LEFT DIAGONAL
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[2], p[1], "Node", false, line_type, thickness, color_index);

                // RIGHT DIAGONAL
                p[3].X = p[1].X;
                p[3].Y = p[0].Y;
                p[2].Y = p[1].Y;
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[2], p[3], "Node", false, line_type, thickness, color_index);
            }
            else if (left_right_both == 2)
            {
                // BOTH - LEFT INVERTED
                p[2].X = (p[0].X + p[1].X) / 2;
                p[2].Y = (p[0].Y + p[1].Y) / 2;
                sellaTiaLPDXF.GetEntity_RECT(ref dxf_sb, p[0], p[2], "Node", false, line_type, 4 * thickness, color_index);

                // LEFT DIAGONAL
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[0], p[2], "Node", false, line_type, thickness, color_index);

				// RIGHT DIAGONAL INVERTED
				p[3].X = p[0].X;
				// The second diagonal of the upper-left quarter runs from (−10,−15) to (0,0).
				p[3].Y = p[2].Y;
                p[2].Y = p[0].Y;
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[3], p[2], "Node", false, line_type, thickness, color_index);

                // p[2] goes back to the centre (0,−15), because the lines above moved it.
                p[2].X = (p[0].X + p[1].X) / 2;
                p[2].Y = (p[0].Y + p[1].Y) / 2;
                sellaTiaLPDXF.GetEntity_RECT(ref dxf_sb, p[2], p[1], "Node", false, line_type, 4 * thickness, color_index);

                // LEFT DIAGONAL
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[2], p[1], "Node", false, line_type, thickness, color_index);

                // RIGHT DIAGONAL
                p[3].X = p[2].X;
                p[3].Y = p[1].Y;
                // This gives (0,−30)–(10,−15), the second diagonal of the lower-right quarter.
                p[2].X = p[1].X;
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[3], p[2], "Node", false, line_type, thickness, color_index);
            }
        }

        /// <summary>
        /// Draws a radius-10 circle centred 10 units below (x,y), then a heavy arc chosen by the
        /// side code, then a spoke from the middle of that arc to the centre. Point 26 is the
        /// middle of 13..39, and point 0 is the middle of the wrap-around run 39..51, 0..13. Index
        /// 51 is read, so the list needs at least 52 points.
        /// </summary>
        private void DXF_DrawNode_ConnectedObjectUpperMark_CIRCLE(ref StringBuilder dxf_sb, float mm10x, float mm10y, int left_right_both, string line_type, float thickness, int color_index)
        {
            List<PointF> circle = sellaTiaLPMain.GetPointsOf_ELLIPSE(new PointF(mm10x, mm10y - 10), 10, 10, 0);

            // BASIC CIRCLE
			sellaTiaLPDXF.GetEntity_POLYLINE(ref dxf_sb, circle, "Node", true, false, line_type, thickness, color_index);

            int k = 0;
			PointF[] p = null;

			if (left_right_both == 0)
			{
                p = new PointF[27];
                k = 0;
                for (int i = 13; i < 40; i++)
                {
                    p[k] = circle[i];
                    k++;
                }

                // ToList copies the points, so overwriting p[0] with the centre afterwards does
                // not change the arc already written.
                sellaTiaLPDXF.GetEntity_POLYLINE(ref dxf_sb, p.ToList(), "Node", true, false, line_type, 4 * thickness, color_index);
                p[0].X = mm10x;
                p[0].Y = mm10y - 10;

                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, circle[26], p[0], "Node", false, line_type, thickness, color_index);
            }
            else if (left_right_both == 1)
            {
                p = new PointF[27];
                k = 0;
                for (int i = 39; i < 52; i++)
                {
                    p[k] = circle[i];
                    k++;
                }
                // After index 51 the run continues with 0..13, giving 13+14=27 entries that fill p
                // exactly.
                for (int i = 0; i < 14; i++)
                {
                    p[k] = circle[i];
                    k++;
                }

                sellaTiaLPDXF.GetEntity_POLYLINE(ref dxf_sb, p.ToList(), "Node", true, false, line_type, 4 * thickness, color_index);
                p[0].X = mm10x;
                p[0].Y = mm10y - 10;

                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, circle[0], p[0], "Node", false, line_type, thickness, color_index);
            }
            else if (left_right_both == 2)
            {
                // Code 2 builds two 15-point wedges, each made of the centre plus 14 outline
                // points. It uses 0..13 with a spoke from point 6, then 26..39 with a spoke from
                // point 32.
                p = new PointF[15];

                p[0].X = mm10x;
                p[0].Y = mm10y - 10;
                k = 1;
                for (int i = 0; i < 14; i++)
                {
                    p[k] = circle[i];
                    k++;
                }

                sellaTiaLPDXF.GetEntity_POLYLINE(ref dxf_sb, p.ToList(), "Node", true, false, line_type, 4 * thickness, color_index);
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, circle[6], p[0], "Node", false, line_type, thickness, color_index);

                // p[0] stays the centre, and only slots 1..14 are replaced for the second wedge.
                k = 1;
                for (int i = 26; i < 40; i++)
                {
                    p[k] = circle[i];
                    k++;
                }

                sellaTiaLPDXF.GetEntity_POLYLINE(ref dxf_sb, p.ToList(), "Node", true, false, line_type, 4 * thickness, color_index);
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, circle[32], p[0], "Node", false, line_type, thickness, color_index);
            }
        }
        /// <summary>
        /// Draws the two diagonals of a 20-by-20 square centred on (x,y), from (x−10,y+10) to
        /// (x+10,y−10) and from (x−10,y−10) to (x+10,y+10). The side code has no effect on this
        /// mark.
        /// </summary>
        private void DXF_DrawNode_ConnectedObjectUpperMark_CROSS(ref StringBuilder dxf_sb, float mm10x, float mm10y, int left_right_both, string line_type, float thickness, int color_index)
        {
            PointF[] p = new PointF[4];

            p[0].X = mm10x - 10;
            p[0].Y = mm10y + 10;
            p[1].X = mm10x + 10;
            p[1].Y = mm10y - 10;

            sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[0], p[1], "Node", false, line_type, thickness, color_index);

            p[2].X = p[0].X;
            p[2].Y = p[1].Y;
            p[3].X = p[1].X;
            p[3].Y = p[0].Y;

            sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[2], p[3], "Node", false, line_type, thickness, color_index);
        }

        /// <summary>
        /// For codes 0 and 1 the tip sits at (x,y), with two barbs 10 back and 10 up or down and a
        /// shaft 20 long. Code 0 points toward +X, with back points at x−10 and x−20; code 1 points
        /// toward −X. Code 2 draws an X of two diagonals, like the cross. For any other code every
        /// point stays (0,0), so three zero-length lines at the origin are written.
        /// </summary>
        private void DXF_DrawNode_ConnectedObjectUpperMark_ARROW(ref StringBuilder dxf_sb, float mm10x, float mm10y, int left_right_both, string line_type, float thickness, int color_index)
        {
            PointF[] p = new PointF[4];
            if (left_right_both == 0)
            {
                p[0].X = mm10x - 10;
                p[0].Y = mm10y + 10;
                p[1].X = mm10x;
                p[1].Y = mm10y;
                p[2].X = mm10x - 10;
                p[2].Y = mm10y - 10;
                p[3].X = mm10x - 20;
                p[3].Y = mm10y;
            }
            else if (left_right_both == 1)
            {
                p[0].X = mm10x + 10;
                p[0].Y = mm10y + 10;
                p[1].X = mm10x;
                p[1].Y = mm10y;
                p[2].X = mm10x + 10;
                p[2].Y = mm10y - 10;
                p[3].X = mm10x + 20;
                p[3].Y = mm10y;
            }
            else if (left_right_both == 2)
            {
                p[0].X = mm10x - 10;
                p[0].Y = mm10y + 10;
                p[1].X = mm10x + 10;
                p[1].Y = mm10y - 10;
                p[2].X = mm10x + 10;
                p[2].Y = mm10y + 10;
                p[3].X = mm10x - 10;
                p[3].Y = mm10y - 10;
            }

			if (left_right_both == 2)
			{
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[0], p[1], "Node", false, line_type, thickness, color_index);
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[2], p[3], "Node", false, line_type, thickness, color_index);
            }
			else
			{
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[0], p[1], "Node", false, line_type, thickness, color_index);
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[1], p[2], "Node", false, line_type, thickness, color_index);
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[1], p[3], "Node", false, line_type, thickness, color_index);
            }
        }

        /// <summary>
        /// For codes 0 and 1 it writes a three-point chevron with its tip at (x,y) and arms
        /// reaching 20 back: to smaller X for 0 and to larger X for 1. Code 2 writes an hourglass
        /// 40 wide and 20 tall: two diagonals plus the vertical sides at x−20 and x+20. p[3] is set
        /// only for code 2, and Take(3) skips it otherwise.
        /// </summary>
        private void DXF_DrawNode_ConnectedObjectUpperMark_ARROWHEAD(ref StringBuilder dxf_sb, float mm10x, float mm10y, int left_right_both, string line_type, float thickness, int color_index)
        {
            PointF[] p = new PointF[4];
            if (left_right_both == 0)
            {
                p[0].X = mm10x - 20;
                p[0].Y = mm10y + 10;
                p[1].X = mm10x;
                p[1].Y = mm10y;
                p[2].X = mm10x - 20;
                p[2].Y = mm10y - 10;
            }
            else if (left_right_both == 1)
            {
                p[0].X = mm10x + 20;
                p[0].Y = mm10y + 10;
                p[1].X = mm10x;
                p[1].Y = mm10y;
                p[2].X = mm10x + 20;
                p[2].Y = mm10y - 10;
            }
            else if (left_right_both == 2)
            {
                p[0].X = mm10x - 20;
                p[0].Y = mm10y + 10;
                p[1].X = mm10x + 20;
                p[1].Y = mm10y - 10;
                p[2].X = mm10x + 20;
                p[2].Y = mm10y + 10;
                p[3].X = mm10x - 20;
                p[3].Y = mm10y - 10;
            }

            if (left_right_both == 2)
            {
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[0], p[1], "Node", false, line_type, thickness, color_index);
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[2], p[3], "Node", false, line_type, thickness, color_index);
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[0], p[3], "Node", false, line_type, thickness, color_index);
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p[2], p[1], "Node", false, line_type, thickness, color_index);
            }
            else
            {
                // The chevron passes false where the circle and triangles pass true, so its three
                // points are written with that other flag.
                sellaTiaLPDXF.GetEntity_POLYLINE(ref dxf_sb, p.Take(3).ToList(), "Node", false, false, line_type, thickness, color_index);
            }
        }
    }
}
