/*
 * Writes the long profile's grid, reference plane, elevation markers and vertical scale as DXF
 * entities, appending them all to one shared StringBuilder. Each method reads linetype, linetype
 * scale and color index from a settings pen, maps stationing/height pairs to drawing coordinates
 * through RecalculateMetersTo10MM, and appends LINE, TEXT, POLYLINE or rectangle entities on the
 * "Grid" or "AxisPlaneScale" layers. StringFormat objects here only carry alignment values that
 * are passed on to the text writer. m_StandardBrush.Color is shared state: callers set it before
 * calling the spot-height, line-label and scale helpers, which read it for their text color.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using System.Windows.Forms;
using sellaTia;
using System.Text;

namespace sellaTia.LongProfile
{
    internal partial class sellaTiaLPCanvas
    {
        #region DXF
        /// <summary>
        /// Draws one vertical line per horizontal grid step and one horizontal line per vertical
        /// grid step, with optional value labels. All lines share the grid pen style; the labels
        /// get a color index derived from the same pen color.
        /// </summary>
        private void DXF_DrawGrid(ref StringBuilder dxf_sb)
        {
            // lt, sc and ac describe the lines, while f_ac is filled separately and is used only
            // for text.
            string lt = ""; float sc = 0; int ac = 0; int f_ac = 0;
            sellaTiaLPDXF.GetPenStyleCharacteristics(m_Settings.GridPen, ref lt, ref sc, ref ac);

            PointF p1 = new PointF(), p2 = new PointF();                           //Рисовальные точки
            float dx = 0, dy = 0;                                                  //Временные смещения
            StringFormat sf = null;

            // The StringFormat exists only when some labels are drawn, and every later use of sf
            // sits behind one of these two flags, so sf is never dereferenced while null.
            if (m_Settings.GridShowHorizontalLabels || m_Settings.GridShowVerticalLabels)
            {
                sf = new StringFormat();
                f_ac = sellaTiaLPDXF.GetACIFromColor(m_Settings.GridPen.Color);
            }
            if (m_Settings.GridShowHorizontalLabels)
            {
                sf.Alignment = StringAlignment.Center; sf.LineAlignment = StringAlignment.Near;
            }
            // x starts at the truncated left edge and stops before the right edge. For example,
            // with Left = 0, Right = 100 and step 20, lines are drawn at 0, 20, 40, 60 and 80, but
            // not at 100.
            for (int x = (int)m_GridRect.Left; x < m_GridRect.Right; x += m_Grid_HorizontalStep)	//Заносим разметку
            {
                // Both ends share the same stationing x, one at the grid bottom and one at the
                // grid top, so every line is vertical in the drawing.
                RecalculateMetersTo10MM(x, m_GridRect.Bottom, ref dx, ref dy);
                p1.X = dx; p1.Y = dy;
                RecalculateMetersTo10MM(x, m_GridRect.Top, ref dx, ref dy);
                p2.X = dx; p2.Y = dy;
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p1, p2, "Grid", false, lt, sc, ac);
                if (m_Settings.GridShowHorizontalLabels)
                {
                    // The label is anchored at the bottom end of the line, centered horizontally,
                    // and shows the stationing in data units rather than in drawing units.
                    sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, p1, "Grid", String.Format("{0:n1}", x), m_Settings.GridFont.Size,
                        0, sf.Alignment, sf.LineAlignment,false, lt, sc, f_ac);
                }
            }
            if (m_Settings.GridShowVerticalLabels)
            {
                sf.Alignment = StringAlignment.Far; sf.LineAlignment = StringAlignment.Center;
            }
            // The right end of every horizontal line is the stationing of the start node of the
            // last section entry, so the collection must hold at least one entry.
            float stationing = m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode.Stationing;	//Заносим столбец
            // The limit is m_MaxH plus one step, so the top line reaches the first step at or
            // above the maximum height. For example, Bottom = 100, m_MaxH = 145 and step 10 give
            // lines at 100 through 150.
            for (int y = (int)m_GridRect.Bottom; y < m_MaxH + m_Grid_VerticalStep; y += m_Grid_VerticalStep)
            {
                RecalculateMetersTo10MM(m_GridRect.Left, y, ref dx, ref dy);
                p1.X = dx; p1.Y = dy;
                RecalculateMetersTo10MM(stationing, y, ref dx, ref dy);
                p2.X = dx; p2.Y = dy;
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p1, p2, "Grid", false, lt, sc, ac);
                // The bottom row is left unlabelled, while every row above it gets its height
                // value, right-aligned at the left end.
                if ((m_Settings.GridShowVerticalLabels) && (y != (int)m_GridRect.Bottom))
                {
                    sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, p1, "Grid", String.Format("{0:n1}", y), m_Settings.GridFont.Size,
                        0, sf.Alignment, sf.LineAlignment, false, lt, sc, f_ac);
                }
            }
            if (sf != null)
            {
                sf.Dispose();
            }
        }
        /// <summary>
        /// Draws the horizontal reference plane line from left of the zero edge to the last
        /// stationing, then its height label, then spot heights at later points, and optionally
        /// stationing ticks along it.
        /// </summary>
        private void DXF_DrawReferencePlane(ref StringBuilder dxf_sb)
        {
            string lt = ""; float sc = 0; int ac = 0; int f_ac = 0;
            sellaTiaLPDXF.GetPenStyleCharacteristics(m_Settings.ReferencePlanePen, ref lt, ref sc, ref ac);
            PointF p1 = new PointF(), p2 = new PointF();										//Рисовальные точки
            float dx = 0, dy = 0;																//Временные смещения

            // The line starts ReferencePlaneOffset to the left of the page zero point, and its
            // label is anchored at the same spot.
            p1.X = m_Settings.PageEdgeToZero.X - m_Settings.ReferencePlaneOffset;
            p1.Y = m_Settings.PageEdgeToZero.Y;

            float stationing = m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode.Stationing;	//Определяем последнюю точку
            // Only the converted X is used. The Y stays at the page zero level, so the plane line
            // is horizontal regardless of the height of the first point.
            this.RecalculateMetersTo10MM(stationing, m_ListOfStationingReferencePlanePoints[0].Y, ref dx, ref dy);
            p2.X = dx;
            p2.Y = m_Settings.PageEdgeToZero.Y;

            sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p1, p2, "AxisPlaneScale", false, lt, sc, ac);

            StringFormat sf = new StringFormat();
            sf.Alignment = StringAlignment.Near;
            sf.LineAlignment = StringAlignment.Far;
            // This brush color is what DXF_DrawElevationLabel_SpotHeight reads for its text color,
            // so it must be set before the calls below.
            m_StandardBrush.Color = m_Settings.ReferencePlanePen.Color;
            f_ac = sellaTiaLPDXF.GetACIFromColor(m_Settings.ReferencePlanePen.Color);

            string s_real_height = String.Format(m_Settings.ReferencePlaneFormat, m_ListOfStationingReferencePlanePoints[0].Y);
            // Styles other than Text and SpotHeight draw no label at the start of the plane.
            if (m_Settings.ReferencePlaneStyle == eReferencePlaneStyle.Text)
            {
                sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, p1, "AxisPlaneScale", s_real_height, m_Settings.ReferencePlaneFont.Size,
                    0, sf.Alignment, sf.LineAlignment, false, lt, sc, f_ac);
            }
            else if (m_Settings.ReferencePlaneStyle == eReferencePlaneStyle.SpotHeight)
            {
                // The marker is 50 units tall with a 30-unit triangle, larger than the 20/15
                // markers used at the later points.
                DXF_DrawElevationLabel_SpotHeight(ref dxf_sb, m_Settings.PageEdgeToZero.X - m_Settings.ReferencePlaneOffset,
                                                m_Settings.PageEdgeToZero.Y, 50, 30, false, false,m_Settings.ReferencePlaneFont, s_real_height);
            }

            // Each point after the first marks a change of reference height, and each of these
            // gets its own smaller spot-height marker.
            if (m_ListOfStationingReferencePlanePoints.Count > 1)				// Если есть плавные переходы
            {
                int im_count = m_ListOfStationingReferencePlanePoints.Count;
                for (int i = 1; i < im_count; i++)
                {
                    // The Y is taken one stationing unit past the point and the X at the point
                    // itself, so the marker stands at the change position but at the height of the
                    // segment that follows it.
                    this.RecalculateMetersTo10MM(m_ListOfStationingReferencePlanePoints[i].X + 1, m_ListOfStationingReferencePlanePoints[i].Y, ref dx, ref dy);
                    float temp_y = dy;
                    this.RecalculateMetersTo10MM(m_ListOfStationingReferencePlanePoints[i].X, m_ListOfStationingReferencePlanePoints[i].Y, ref dx, ref dy);
                    dy = temp_y;

                    // Coordinates are truncated to int, and X is nudged one unit to the right of
                    // the point.
                    DXF_DrawElevationLabel_SpotHeight(ref dxf_sb, (int)dx + 1, (int)dy, 20, 15, false, false,
                                                                        m_Settings.ReferencePlaneFont, String.Format(m_Settings.ReferencePlaneFormat, m_ListOfStationingReferencePlanePoints[i].Y));
                }
            }

            if (m_Settings.ReferencePlaneShowScaleLabels)
            {
                sf.Alignment = StringAlignment.Center;
                sf.LineAlignment = StringAlignment.Near;
                // The limit adds one extra step, so a tick can appear one step beyond the grid's
                // right edge. For example, Left = 0, Right = 100 and step 20 give ticks at 0
                // through 100.
                for (int x = (int)m_GridRect.Left; x < (m_GridRect.Right + m_Grid_HorizontalStep); x += m_Grid_HorizontalStep)
                {
                    RecalculateMetersTo10MM(x, m_ListOfStationingReferencePlanePoints[0].Y, ref dx, ref dy);
                    p1.X = dx;
                    // Each tick spans 10 units on either side of the plane height, and its label
                    // is anchored at the p1 end.
                    p1.Y = dy - 10;
                    p2.X = dx;
                    p2.Y = dy + 10;
                    sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p1, p2, "AxisPlaneScale", false, lt, sc, ac);
                    sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, p1, "AxisPlaneScale", String.Format("{0:n1}", x), m_Settings.ReferencePlaneFont.Size,
                        0, sf.Alignment, sf.LineAlignment, false, lt, sc, f_ac);
                }
            }

            sf.Dispose();
        }
        /// <summary>
        /// Draws a spot-height marker with its tip at (mm10x, mm10y): a stem of length mm10h, a
        /// horizontal shelf at the stem's far end, a closed triangle of size mm10dy at the tip, and
        /// an optional text. All arguments are already in drawing units.
        /// </summary>
        private void DXF_DrawElevationLabel_SpotHeight(ref StringBuilder dxf_sb, int mm10x, int mm10y, int mm10h, int mm10dy,
                                                            bool from_below = false, bool to_left = false, Font f = null, string text = "")
        {
            string lt = ""; float sc = 0; int ac = 0; int f_ac = 0;
            sellaTiaLPDXF.GetPenStyleCharacteristics(m_StandardPen, ref lt, ref sc, ref ac);

            PointF p1, p2;
            p1 = new PointF();
            p2 = new PointF();
            p1.X = mm10x;
            p1.Y = mm10y;
            // from_below sends the stem toward smaller Y, and otherwise toward larger Y.
            if (from_below)
            {
                p2.X = mm10x;
                p2.Y = mm10y - mm10h;
            }
            else
            {
                p2.X = mm10x;
                p2.Y = mm10y + mm10h;
            }
            sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p1.X, p1.Y, p2.X, p2.Y, "AxisPlaneScale", false, lt, sc, ac);

            if (f != null && text.Length > 0)
            {
                // MeasureText returns pixels, so the size is rescaled so that its height equals
                // the font size. For example, font size 10 measured as 40×15 px gives d = 0.667
                // and a shelf about 26.7 units long.
                Size sm = TextRenderer.MeasureText(text, f);
                double d = f.Size / sm.Height;
                SizeF text_size = new SizeF((float)(sm.Width * d), (float)(sm.Height * d));
                if (to_left)
                {
                    sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p2.X, p2.Y, p2.X - text_size.Width, p2.Y, "AxisPlaneScale", false, lt, sc, ac);
                }
                else
                {
                    sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p2.X, p2.Y, p2.X + text_size.Width, p2.Y, "AxisPlaneScale", false, lt, sc, ac);
                }
            }
            else
            {
                // Without text, the shelf length equals the stem length mm10h.
                if (to_left)
                {
                    sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p2.X, p2.Y, p2.X - Math.Abs(p2.Y - p1.Y), p2.Y, "AxisPlaneScale", false, lt, sc, ac);
                }
                else
                {
                    sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p2.X, p2.Y, p2.X + Math.Abs(p2.Y - p1.Y), p2.Y, "AxisPlaneScale", false, lt, sc, ac);
                }
            }

            // The triangle's apex is the tip point, and its base lies mm10dy away along the stem
            // with half-width mm10dy/2. The first point is repeated at the end to close the
            // outline.
            List<PointF> lst = new List<PointF>();
            lst.Add(new PointF(p1.X, p1.Y));
            if (from_below)
            {
                // mm10dy / 2 is integer division, so an odd size such as 15 gives a half-width of
                // 7.
                lst.Add(new PointF(mm10x - mm10dy / 2, mm10y - mm10dy));
            }
            else
            {
                lst.Add(new PointF(mm10x - mm10dy / 2, mm10y + mm10dy));
            }
            if (from_below)
            {
                lst.Add(new PointF(mm10x + mm10dy / 2, mm10y - mm10dy));
            }
            else
            {
                lst.Add(new PointF(mm10x + mm10dy / 2, mm10y + mm10dy));
            }
            lst.Add(new PointF(p1.X, p1.Y));
            sellaTiaLPDXF.GetEntity_POLYLINE(ref dxf_sb, lst, "AxisPlaneScale", true, false, lt, sc, ac);

            if (f != null && text.Length > 0)
            {
                StringFormat sf = new StringFormat();
                // Every combination uses Far line alignment, and only to_left changes the
                // horizontal alignment. The four branches therefore reduce to Far for to_left and
                // Near otherwise.
                if (to_left && from_below)
                {
                    sf.Alignment = StringAlignment.Far;
                    sf.LineAlignment = StringAlignment.Far;
                }
                else if (!to_left && from_below)
                {
                    sf.Alignment = StringAlignment.Near;
                    sf.LineAlignment = StringAlignment.Far;
                }
                else if (to_left && !from_below)
                {
                    sf.Alignment = StringAlignment.Far;
                    sf.LineAlignment = StringAlignment.Far;
                }
                else if (!to_left && !from_below)
                {
                    sf.Alignment = StringAlignment.Near;
                    sf.LineAlignment = StringAlignment.Far;
                }
                // From below, the text sits at the stem end, shifted half the triangle width
                // toward the label side. From above, it sits exactly at the stem end whatever
                // to_left is.
                if (from_below)
                {
                    if (to_left)
                    {
                        p1.X = mm10x - mm10dy / 2;
                        p1.Y = mm10y - mm10h;
                    }
                    else
                    {
                        p1.X = mm10x + mm10dy / 2;
                        p1.Y = mm10y - mm10h;
                    }
                }
                else
                {
                    p1.X = mm10x;
                    p1.Y = mm10y + mm10h;
                }
                // The text color comes from m_StandardBrush, which the caller sets, while the line
                // color comes from m_StandardPen.
                f_ac = sellaTiaLPDXF.GetACIFromColor(m_StandardBrush.Color);
                sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, p1, "AxisPlaneScale", text, f.Size, 0, sf.Alignment, sf.LineAlignment, false, lt, sc, f_ac);
                sf.Dispose();
            }
        }
        /// <summary>
        /// Draws an elevation mark as a single horizontal line from (mm10x, mm10y), with no stem or
        /// triangle. The line is sized to the text when text and font are given, and has a fixed
        /// length of 50 units otherwise.
        /// </summary>
        private void DXF_DrawElevationLabel_Line(ref StringBuilder dxf_sb, int mm10x, int mm10y, 
                                                                     bool to_left = false, Font f = null, string text = "")
        {
            string lt = ""; float sc = 0; int ac = 0; int f_ac = 0;
            sellaTiaLPDXF.GetPenStyleCharacteristics(m_StandardPen, ref lt, ref sc, ref ac);

            PointF p;
            p = new PointF();
            p.X = mm10x;
            p.Y = mm10y;
            if (f != null && text.Length > 0)
            {
                Size sm = TextRenderer.MeasureText(text, f);
                // The same pixel-to-font-size scaling is used here as in the spot-height marker,
                // so the line matches the text width.
                double d = f.Size / sm.Height;
                SizeF text_size = new SizeF((float)(sm.Width * d), (float)(sm.Height * d));
                if (to_left)
                {
                    sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p.X, p.Y, p.X - text_size.Width, p.Y, "AxisPlaneScale", false, lt, sc, ac);
                }
                else
                {
                    sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p.X, p.Y, p.X + text_size.Width, p.Y, "AxisPlaneScale", false, lt, sc, ac);
                }

                // The text is anchored at the line's start point, sitting on the line because of
                // Far line alignment, and extends in the same direction as the line.
                StringFormat s = new StringFormat();
                s.LineAlignment = StringAlignment.Far;
                if (to_left)
                {
                    s.Alignment = StringAlignment.Far;
                }
                else
                {
                    s.Alignment = StringAlignment.Near;
                }
                f_ac = sellaTiaLPDXF.GetACIFromColor(m_StandardBrush.Color);
                sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, p, "AxisPlaneScale", text, f.Size, 0, s.Alignment, s.LineAlignment, false, lt, sc, f_ac);
                s.Dispose();
            }
            else
            {
                if (to_left)
                {
                    sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p.X, p.Y, p.X - 50, p.Y, "AxisPlaneScale", false, lt, sc, ac);
                }
                else
                {
                    sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p.X, p.Y, p.X + 50, p.Y, "AxisPlaneScale", false, lt, sc, ac);
                }
            }
        }
        /// <summary>
        /// Picks the vertical scale style from settings, with unknown values falling back to
        /// Simple, then adds the optional rotated caption.
        /// </summary>
        private void DXF_DrawVerticalScale(ref StringBuilder dxf_sb)
        {
            // Far/Center places each scale label to the left of its tick end, vertically centered
            // on the tick.
            StringFormat s = new StringFormat();
            s.Alignment = StringAlignment.Far;
            s.LineAlignment = StringAlignment.Center;
            // Every style helper reads m_StandardBrush.Color for its label color, so it is set
            // before the switch.
            m_StandardBrush.Color = m_Settings.VerticalScalePen.Color;

            switch (m_Settings.VerticalScaleStyle)
            {
                case eVerticalScaleStyle.Axis:
                    DXF_DrawVerticalScale_Axis(ref dxf_sb, m_Settings.VerticalScaleFont, s);
                    break;
                case eVerticalScaleStyle.AxisArrow:
                    DXF_DrawVerticalScale_Axis(ref dxf_sb, m_Settings.VerticalScaleFont, s, true);
                    break;
                case eVerticalScaleStyle.Simple:
                    DXF_DrawVerticalScale_Simple(ref dxf_sb, m_Settings.VerticalScaleFont, s);
                    break;
                case eVerticalScaleStyle.Ruler:
                    DXF_DrawVerticalScale_Ruler(ref dxf_sb, m_Settings.VerticalScaleFont, s);
                    break;
                case eVerticalScaleStyle.Map:
                    DXF_DrawVerticalScale_Map(ref dxf_sb, m_Settings.VerticalScaleFont, s);
                    break;
                default:
                    DXF_DrawVerticalScale_Simple(ref dxf_sb, m_Settings.VerticalScaleFont, s);
                    break;
            }

            if (m_Settings.VerticalScaleCaption.Length > 0)
            {
                string lt = ""; float sc = 0; int ac = 0; int f_ac = 0;
                // The caption takes its linetype and scale from the reference plane pen, but its
                // color index from the vertical scale pen below.
                sellaTiaLPDXF.GetPenStyleCharacteristics(m_Settings.ReferencePlanePen, ref lt, ref sc, ref ac);

                PointF p = new PointF();
                PointF p2 = new PointF();
                float dx = 0, dy = 0;
                p.X = m_Settings.PageEdgeToZero.X / 2;
                p.Y = m_Settings.PageEdgeToZero.Y;
                // Only the converted Y is used: the caption is centered on the grid's mid-height,
                // halfway between the page edge and the zero X.
                RecalculateMetersTo10MM(m_GridRect.Left, (m_GridRect.Bottom + m_GridRect.Top)/2, ref dx, ref dy);
                p2.X = dx;
                p2.Y = dy;
                                
                // The shared StringFormat is re-aligned only after the style helper has used it,
                // so the scale labels keep Far/Center.
                s.Alignment = StringAlignment.Center;
                s.LineAlignment = StringAlignment.Near;
                m_StandardBrush.Color = m_Settings.VerticalScalePen.Color;
                f_ac = sellaTiaLPDXF.GetACIFromColor(m_Settings.VerticalScalePen.Color);
                p.Y = p2.Y;
                // The caption is rotated 90 degrees and sized from NodeTableCaptionFont rather
                // than VerticalScaleFont.
                sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, p, "AxisPlaneScale", m_Settings.VerticalScaleCaption, m_Settings.NodeTableCaptionFont.Size,
                    90, s.Alignment, s.LineAlignment, false, lt, sc, f_ac);
            }
            s.Dispose();
        }
        /// <summary>
        /// Draws a vertical axis line with 30-unit centered ticks and labels at each vertical grid
        /// step. With draw_arrow, the tick exactly at the grid top is replaced by a chevron.
        /// </summary>
        private void DXF_DrawVerticalScale_Axis(ref StringBuilder dxf_sb, Font vs_font, StringFormat sf, bool draw_arrow = false)
        {
            string lt = ""; float sc = 0; int ac = 0; int f_ac = 0;
            sellaTiaLPDXF.GetPenStyleCharacteristics(m_Settings.VerticalScalePen, ref lt, ref sc, ref ac);
            f_ac = sellaTiaLPDXF.GetACIFromColor(m_StandardBrush.Color);

            PointF p1, p2;										//Рисовальные точки
            p1 = new PointF();
            p2 = new PointF();
            float dx = 0, dy = 0;								//Временные смещения
            p1.X = m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset;
            p1.Y = m_Settings.PageEdgeToZero.Y;
            RecalculateMetersTo10MM(m_GridRect.Left, m_GridRect.Top, ref dx, ref dy);
            p2.X = dx; p2.Y = dy;
            // The axis runs from the page zero level up to the converted grid top, at a fixed X
            // offset to the left of zero.
            sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p1.X, p1.Y, p1.X, p2.Y, "AxisPlaneScale", false, lt, sc, ac);

            // When the reference plane is shown, the first tick moves one step up, so the bottom
            // height is not marked here.
            int ii = (int)m_GridRect.Bottom;
            if (m_Settings.ReferencePlaneShow)
            {
                ii += m_Grid_VerticalStep;
            }
            // The loop runs up to the top plus one step. For example, Bottom = 100, Top = 150 and
            // step 10 give ticks 100 through 150, but Top = 155 gives ticks up to 160.
            for (; ii < m_GridRect.Top + m_Grid_VerticalStep; ii += m_Grid_VerticalStep)
            {
                RecalculateMetersTo10MM(m_GridRect.Left, ii, ref dx, ref dy);
                p1.X = m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset + 15;
                p1.Y = dy;
                p2.X = m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset - 15;
                p2.Y = dy;
                // The chevron replaces a tick only when a step lands exactly on m_GridRect.Top.
                // With Top = 155 and step 10, no tick equals it, so no arrow appears.
                if (draw_arrow && ii == m_GridRect.Top)
                {
                    // fdx is -15, half the tick width with sign. The two strokes meet on the axis
                    // at the tick height, and their outer ends lie 15 units higher in drawing Y.
                    float fdx = (p2.X - p1.X) / 2;
                    sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p1.X, p1.Y - fdx, p1.X + fdx, p2.Y, "AxisPlaneScale", false, lt, sc, ac);
                    sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p1.X + fdx, p2.Y, p2.X, p2.Y - fdx, "AxisPlaneScale", false, lt, sc, ac);
                }
                else
                {
                    sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p1.X, p1.Y, p2.X, p2.Y, "AxisPlaneScale", false, lt, sc, ac);
                }
                if (m_Settings.VerticalScaleShowLabels)
                {
                    // Labels are anchored at the left end of each tick and, with Far alignment,
                    // extend further left.
                    sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, p2, "AxisPlaneScale", ii.ToString("N1"),
                        vs_font.Size, 0, sf.Alignment, sf.LineAlignment, false, lt, sc, f_ac);
                }
            }
        }
        /// <summary>
        /// Same axis and tick stepping as the Axis style, but each tick runs 25 units from the axis
        /// toward the left instead of being centered.
        /// </summary>
        private void DXF_DrawVerticalScale_Simple(ref StringBuilder dxf_sb, Font vs_font, StringFormat sf)
        {
            string lt = ""; float sc = 0; int ac = 0; int f_ac = 0;
            sellaTiaLPDXF.GetPenStyleCharacteristics(m_Settings.VerticalScalePen, ref lt, ref sc, ref ac);
            f_ac = sellaTiaLPDXF.GetACIFromColor(m_StandardBrush.Color);

            PointF p1, p2;										//Рисовальные точки
            p1 = new PointF();
            p2 = new PointF();
            float dx = 0, dy = 0;								//Временные смещения
            p1.X = m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset;
            p1.Y = m_Settings.PageEdgeToZero.Y;
            RecalculateMetersTo10MM(m_GridRect.Left, m_GridRect.Top, ref dx, ref dy);
            p2.X = dx; p2.Y = dy;
            sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p1.X, p1.Y, p1.X, p2.Y, "AxisPlaneScale", false, lt, sc, ac);

            int ii = (int)m_GridRect.Bottom;
            if (m_Settings.ReferencePlaneShow)
            {
                ii += m_Grid_VerticalStep;
            }
            for (; ii < m_GridRect.Top + m_Grid_VerticalStep; ii += m_Grid_VerticalStep)
            {
                RecalculateMetersTo10MM(m_GridRect.Left, ii, ref dx, ref dy);
                p1.X = m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset;
                p1.Y = dy;
                p2.X = m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset - 25;
                p2.Y = dy;
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p1.X, p1.Y, p2.X, p2.Y, "AxisPlaneScale", false, lt, sc, ac);
                if (m_Settings.VerticalScaleShowLabels)
                {
                    sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, p2, "AxisPlaneScale", ii.ToString("N1"),
                        vs_font.Size, 0, sf.Alignment, sf.LineAlignment, false, lt, sc, f_ac);
                }
            }
        }
        /// <summary>
        /// Ruler style: a 50-unit major tick with a label at each grid step, plus four 25-unit
        /// minor ticks splitting the step below it into fifths.
        /// </summary>
        private void DXF_DrawVerticalScale_Ruler(ref StringBuilder dxf_sb, Font vs_font, StringFormat sf)
        {
            string lt = ""; float sc = 0; int ac = 0; int f_ac = 0;
            sellaTiaLPDXF.GetPenStyleCharacteristics(m_Settings.VerticalScalePen, ref lt, ref sc, ref ac);
            f_ac = sellaTiaLPDXF.GetACIFromColor(m_StandardBrush.Color);

            PointF p1, p2;										//Рисовальные точки
            p1 = new PointF();
            p2 = new PointF();
            float dx = 0, dy = 0;								//Временные смещения
            p1.X = m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset;
            p1.Y = m_Settings.PageEdgeToZero.Y;
            RecalculateMetersTo10MM(m_GridRect.Left, m_GridRect.Top, ref dx, ref dy);
            p2.X = dx; p2.Y = dy;
            sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p1.X, p1.Y, p1.X, p2.Y, "AxisPlaneScale", false, lt, sc, ac);

            int ii = (int)m_GridRect.Bottom;
            if (m_Settings.ReferencePlaneShow)
            {
                ii += m_Grid_VerticalStep;
            }
            for (; ii < m_GridRect.Top + m_Grid_VerticalStep; ii += m_Grid_VerticalStep)
            {
                RecalculateMetersTo10MM(m_GridRect.Left, ii, ref dx, ref dy);
                p1.X = m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset;
                p1.Y = dy;
                p2.X = m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset - 50;
                p2.Y = dy;
                sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p1.X, p1.Y, p2.X, p2.Y, "AxisPlaneScale", false, lt, sc, ac);
                if (m_Settings.VerticalScaleShowLabels)
                {
                    sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, p2, "AxisPlaneScale", ii.ToString("N1"),
                        vs_font.Size, 0, sf.Alignment, sf.LineAlignment, false, lt, sc, f_ac);
                }
                // Dividing by 5f keeps fractional positions. For example, step 10 gives minor
                // ticks at ii-2, ii-4, ii-6 and ii-8.
                float fdy = m_Grid_VerticalStep / 5f;

                for (int i = 1; i < 5; i++)
                {
                    // The minor ticks go below each major tick, so the lowest major tick also gets
                    // minor ticks beneath its own height.
                    RecalculateMetersTo10MM(m_GridRect.Left, ii - i * fdy, ref dx, ref dy);
                    p1.X = m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset;
                    p1.Y = dy;
                    p2.X = m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset - 25;
                    p2.Y = dy;
                    sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p1.X, p1.Y, p2.X, p2.Y, "AxisPlaneScale", false, lt, sc, ac);
                }
            }
        }
        private void DXF_DrawVerticalScale_Map(ref StringBuilder dxf_sb, Font vs_font, StringFormat sf)
        {
            string lt = ""; float sc = 0; int ac = 0; int f_ac = 0;
            sellaTiaLPDXF.GetPenStyleCharacteristics(m_Settings.VerticalScalePen, ref lt, ref sc, ref ac);
            f_ac = sellaTiaLPDXF.GetACIFromColor(m_StandardBrush.Color);

            PointF p1, p2;										//Рисовальные точки
            p1 = new PointF();
            p2 = new PointF();
            float dx = 0, dy = 0;								//Временные смещения

            p1.X = m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset;
            p1.Y = m_Settings.PageEdgeToZero.Y;
            RecalculateMetersTo10MM(m_GridRect.Left, m_GridRect.Top, ref dx, ref dy);
            p2.X = dx; p2.Y = dy;
            sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p1.X, p1.Y, p1.X, p2.Y, "AxisPlaneScale", false, lt, sc, ac);

            // The second line is the inner edge of the band, 20 units further left than the axis.
            p1.X = m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset - 20;
            p1.Y = m_Settings.PageEdgeToZero.Y;
            RecalculateMetersTo10MM(m_GridRect.Left, m_GridRect.Top, ref dx, ref dy);
            p2.X = dx; p2.Y = dy;
            sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p1.X, p1.Y, p1.X, p2.Y, "AxisPlaneScale", false, lt, sc, ac);

            int ii = (int)m_GridRect.Bottom;
            if (m_Settings.ReferencePlaneShow)
            {
                ii += m_Grid_VerticalStep;
            }
            // mark_box alternates the crosses; the first box drawn is left open.
            bool mark_box = false;
            for (; ii < m_GridRect.Top + m_Grid_VerticalStep; ii += m_Grid_VerticalStep)
            {
                RecalculateMetersTo10MM(m_GridRect.Left, ii, ref dx, ref dy);
                // Each box spans from the tick height ii down to one step below it, so the first
                // box starts below ii's starting value.
                p1.X = m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset - 20;
                p1.Y = dy;
                RecalculateMetersTo10MM(m_GridRect.Left, ii - m_Grid_VerticalStep, ref dx, ref dy);
                p2.X = m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset;
                p2.Y = dy;
                sellaTiaLPDXF.GetEntity_RECT(ref dxf_sb, p1, p2, "AxisPlaneScale", false, lt, sc, ac);

                if (mark_box)
                    {
                        // The cross joins opposite corners of the box just drawn.
                        sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p1.X, p1.Y, p2.X, p2.Y, "AxisPlaneScale", false, lt, sc, ac);
                        sellaTiaLPDXF.GetEntity_LINE(ref dxf_sb, p1.X, p2.Y, p2.X, p1.Y, "AxisPlaneScale", false, lt, sc, ac);
                    }
                    mark_box = !mark_box;

                if (m_Settings.VerticalScaleShowLabels)
                {
                    // The label is anchored on the band's left edge at height ii and, with Far
                    // alignment, extends leftward away from the band.
                    RecalculateMetersTo10MM(m_GridRect.Left, ii, ref dx, ref dy);
                    p2.X = m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset - 20;
                    p2.Y = dy;
                    sellaTiaLPDXF.GetEntity_TEXT(ref dxf_sb, p2, "AxisPlaneScale", ii.ToString("N1"),
                        vs_font.Size, 0, sf.Alignment, sf.LineAlignment, false, lt, sc, f_ac);
                }
            }
        }
        #endregion

    }
}
