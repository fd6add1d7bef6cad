/*
 * Draws the long-profile canvas's grid, reference plane, vertical elevation scale, elevation
 * labels, placed labels, data-check markers and a preview of a pending editing function over a
 * range of links. Model coordinates (stationing, elevation) go through RecalculateMetersTo10MM and
 * then RecalculateUnitsToPixels, while page-unit offsets go straight to RecalculateUnitsToPixels.
 * The routines share m_Settings for pens, fonts and offsets, m_GridRect and the grid steps for
 * extents, and m_StandardBrush, whose color is set by the routine that draws text with it. Fonts
 * from GetFontInProperSize are disposed by the routine that asked for them, and rotated text is
 * undone with ResetTransform, which also clears any transform set before the call.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace sellaTia.LongProfile
{
	internal partial class sellaTiaLPCanvas
	{
		/// <summary>
		/// Previews the effect of the selected editing function on links m_StartIndex to m_EndIndex
		/// - 1 of m_LongitudinalSectionDefinition, without changing any data. Each link is drawn
		/// from its EndNode to its StartNode, and walks move to the next link through the
		/// StartNode's LinkIn.
		/// </summary>
		private void DrawFunctionEffect(Graphics g)
		{
			// Needs a chosen function and a range of at least one link; `&` evaluates all three
			// tests, which is harmless here because none has side effects.
			if ((m_DrawFuncionEffect != enumFunctionType.None) & (m_StartIndex > -1) & (m_EndIndex > m_StartIndex))
			{
				var v = new Point[2];
				var sf = new StringFormat();
				// The range's first point is the EndNode of the first link, at its stationing and
				// at Z minus the node's DepthOrHeight.
				cLink link = m_LongitudinalSectionDefinition[m_StartIndex];
				cNode node = link.EndNode;
				float x = node.Stationing;
				float y = node.Z - node.DepthOrHeight;
				// For any shape other than CrossSection, the link's own EndDepth replaces the
				// node's depth.
				if (link.DuctShape != eShape.CrossSection)
				{
					y = node.Z - link.EndDepth;
				}
				// The range's last point is the StartNode of the last link in the range, lowered
				// by that link's StartDepth.
				link = m_LongitudinalSectionDefinition[m_EndIndex - 1];
				node = link.StartNode;
				float x2 = node.Stationing;
				float y2 = node.Z - link.StartDepth;
				switch (m_DrawFuncionEffect)
				{
					case enumFunctionType.LineUp:
						{
							RecalculateLinePoints(x, y, x2, y2, ref v);
							g.DrawLine(m_FunctionPen, v[0].X, v[0].Y, v[1].X, v[1].Y);
							sf.Alignment = StringAlignment.Center;
							sf.LineAlignment = StringAlignment.Near;
							float d = x2 - x;  // vzdálenost mezi body
							float s = 1000f * (y2 - y) / d;  // směr, sklon v promile
							// With d = 50 m and a rise of 0.25 m, s = 1000 * 0.25 / 50 = 5.0‰.
							string text = string.Format("{0:n2}m - {1:n1}‰", d, s);
							// Moves the origin to the line's pixel midpoint, so the label is drawn
							// at (0, 3) relative to it and centered on the line.
							g.TranslateTransform((v[1].X + v[0].X) / 2, (v[1].Y + v[0].Y) / 2);
							// The angle is 45 degrees times the pixel rise over run; a ratio of 1
							// gives 45 degrees. The transform stays active until ResetTransform
							// after the switch.
							g.RotateTransform(45f * (v[1].Y - v[0].Y) / (v[1].X - v[0].X));
							g.DrawString(text, SystemFonts.SmallCaptionFont, Brushes.DeepPink, 0f, 3f, sf);
							break;
						}

					case enumFunctionType.UniformSlope:
						{
							// Gap between the real end elevation and the elevation reached by
							// holding the target slope m_ValueOfFunctionEffect (in ‰) over the
							// whole length. For example, a 100 m range rising 0.5 m at a target of
							// 3‰ leaves 0.5 - 0.3 = 0.2 m.
							float shift = y2 - y - (x2 - x) * (m_ValueOfFunctionEffect / 1000f);
							// The elevation gap left over after the target slope is spread evenly
							// over the steps between the range's segments; each segment's start is raised by this share.
							// Example: gap 0.6 m over 4 links gives 0.2 m per step.
							shift /= m_EndIndex - m_StartIndex - 1;
							link = m_LongitudinalSectionDefinition[m_StartIndex];
							// Each pass draws one link at the target slope, starting from the
							// running elevation y.
							do
							{
								node = link.EndNode;
								x = node.Stationing;
								node = link.StartNode;
								x2 = node.Stationing;
								// A 40 m link at 2‰ gives y2 = y + 0.08.
								y2 = (x2 - x) * (m_ValueOfFunctionEffect / 1000f);
								y2 += y;
								RecalculateLinePoints(x, y, x2, y2, ref v);
								g.DrawLine(m_FunctionPen, v[0].X, v[0].Y, v[1].X, v[1].Y);
								sf.Alignment = StringAlignment.Near;
								sf.LineAlignment = StringAlignment.Near;
								string text = string.Format("{0:n2}m n.m.", y);
								g.DrawString(text, SystemFonts.SmallCaptionFont, Brushes.DeepPink, v[0].X, v[0].Y, sf);
								sf.Alignment = StringAlignment.Far;
								sf.LineAlignment = StringAlignment.Far;
								text = string.Format("{0:n2}m n.m.", y2);
								g.DrawString(text, SystemFonts.SmallCaptionFont, Brushes.DeepPink, v[1].X, v[1].Y, sf);
								// The next link starts from this link's end plus the shift share,
								// so the shifts absorb the gap left by the constant slope.
								y = y2 + shift;
								// The loop ends after drawing the range's last link, whose
								// StartNode is the stop node, or earlier if a node has no LinkIn.
								link = node.LinkIn;
							}
							while (link != null && node != m_LongitudinalSectionDefinition[m_EndIndex - 1].StartNode);

							break;
						}

					case enumFunctionType.AlignUp:
						{
							// Keeps the first point's elevation and derives the last from the
							// slope: with 60 m and 5‰, y2 = y + 0.3. Only the derived end is
							// labelled.
							y2 = (x2 - x) * (m_ValueOfFunctionEffect / 1000f);
							y2 += y;
							RecalculateLinePoints(x, y, x2, y2, ref v);
							g.DrawLine(m_FunctionPen, v[0].X, v[0].Y, v[1].X, v[1].Y);
							sf.Alignment = StringAlignment.Far;
							sf.LineAlignment = StringAlignment.Far;
							string text = string.Format("{0:n2}m n.m.", y2);
							g.DrawString(text, SystemFonts.SmallCaptionFont, Brushes.DeepPink, v[1].X, v[1].Y, sf);
							break;
						}

					case enumFunctionType.AlignDown:
						{
							// Mirror of AlignUp: keeps the last point's elevation and lowers the
							// first by length times slope, so only the start is labelled.
							y = (x2 - x) * (m_ValueOfFunctionEffect / 1000f);
							y = y2 - y;
							RecalculateLinePoints(x, y, x2, y2, ref v);
							g.DrawLine(m_FunctionPen, v[0].X, v[0].Y, v[1].X, v[1].Y);
							sf.Alignment = StringAlignment.Near;
							sf.LineAlignment = StringAlignment.Near;
							string text = string.Format("{0:n2}m n.m.", y);
							g.DrawString(text, SystemFonts.SmallCaptionFont, Brushes.DeepPink, v[0].X, v[0].Y, sf);
							break;
						}

					case enumFunctionType.MoveUp:
						{
							link = m_LongitudinalSectionDefinition[m_StartIndex];
							do
							{
								node = link.EndNode;
								x = node.Stationing;
								// Each link is drawn at Z minus its end and start depths, both
								// raised by m_ValueOfFunctionEffect taken directly as an elevation
								// offset.
								y = node.Z - link.EndDepth + m_ValueOfFunctionEffect;
								node = link.StartNode;
								x2 = node.Stationing;
								y2 = node.Z - link.StartDepth + m_ValueOfFunctionEffect;
								RecalculateLinePoints(x, y, x2, y2, ref v);
								g.DrawLine(m_FunctionPen, v[0].X, v[0].Y, v[1].X, v[1].Y);
								link = node.LinkIn;
							}
							while (link != null && node != m_LongitudinalSectionDefinition[m_EndIndex - 1].StartNode);

							break;
						}

					case enumFunctionType.RiverShiftElevationToMin:
						{
							link = m_LongitudinalSectionDefinition[m_StartIndex];
							do
							{
								node = link.EndNode;
								x = node.Stationing;
								// Each link is drawn between the minimum elevations reported by
								// its two nodes, which ignores link depths.
								y = node.GetMinElevation();
								node = link.StartNode;
								x2 = node.Stationing;
								y2 = node.GetMinElevation();
								RecalculateLinePoints(x, y, x2, y2, ref v);
								g.DrawLine(m_FunctionPen, v[0].X, v[0].Y, v[1].X, v[1].Y);
								link = node.LinkIn;
							}
							while (link != null && node != m_LongitudinalSectionDefinition[m_EndIndex - 1].StartNode);

							break;
						}
				}

				// Needed only after LineUp, which translated and rotated the graphics; the other
				// cases leave the transform unchanged.
				g.ResetTransform();
			}
		}

		/// <summary>
		/// Marks every flagged node and link found by the data check with a 10-pixel circle.
		/// Identifiers that the lookup does not resolve are skipped.
		/// </summary>
		private void DrawDataCheckResult(Graphics g)
		{
			int Count = 0;
			int x = 0;
			int y = 0;
			int x2 = 0;
			int y2 = 0;
			float x_still = 0f;
			float y_still = 0f;
			if (m_DataCheckNodes.Count > 0)
			{
				cNode node = null;
				Count = m_DataCheckNodes.Count();
				for (int i = 0, loopTo = Count - 1; i <= loopTo; i++)
				{
					// Looks up the node by the stored identifier in m_ListOfNodes; a null result
					// means no marker is drawn.
					node = sellaTiaLPMain.GetNodeFromListOfNodes(m_ListOfNodes, m_DataCheckNodes[i]);
					if (node is object)
					{
						RecalculateMetersTo10MM(node.Region[4].X, node.Region[4].Y, ref x_still, ref y_still);
						RecalculateUnitsToPixels(x_still, y_still, ref x, ref y);
						RecalculateMetersTo10MM(node.Region[7].X, node.Region[7].Y, ref x_still, ref y_still);
						RecalculateUnitsToPixels(x_still, y_still, ref x2, ref y2);
						// The circle is centered on the integer pixel midpoint of Region points 4
						// and 7, so subtracting 5 from each coordinate centers a 10-pixel
						// diameter.
						g.DrawEllipse(m_DataCheckPen, (x + x2) / 2 - 5f, (y + y2) / 2 - 5f, 10f, 10f);
					}
				}
			}

			if (m_DataCheckLinks.Count > 0)
			{
				cLink link = null;
				List<PointF> v1 = null;
				Count = m_DataCheckLinks.Count();
				for (int i = 0, loopTo1 = Count - 1; i <= loopTo1; i++)
				{
					link = sellaTiaLPMain.GetLinkFromListOfLinks(m_LongitudinalSectionDefinition, m_DataCheckLinks[i]);
					if (link is object)
					{
						// For links, the marker sits between polyline points 2 and 3 of the link's
						// region, which needs a polyline of at least four points.
						v1 = link.GetRegionPolyline();
						RecalculateMetersTo10MM(v1[2].X, v1[2].Y, ref x_still, ref y_still);
						RecalculateUnitsToPixels(x_still, y_still, ref x, ref y);
						RecalculateMetersTo10MM(v1[3].X, v1[3].Y, ref x_still, ref y_still);
						RecalculateUnitsToPixels(x_still, y_still, ref x2, ref y2);
						g.DrawEllipse(m_DataCheckPen, (x + x2) / 2 - 5f, (y + y2) / 2 - 5f, 10f, 10f);
					}
				}
			}
		}

		/// <summary>
		/// Draws a free-placed label at its Shift, given in page units rather than meters, with the
		/// caller's font, color and text.
		/// </summary>
		private void DrawDirectLabel(Graphics g, cDirectLabel direct_label, Font direct_label_font, Color direct_label_color, string direct_label_text)
		{
			int x = 0;
			int y = 0;
			RecalculateUnitsToPixels(direct_label.Shift.X, direct_label.Shift.Y, ref x, ref y);
			var ft = GetFontInProperSize(direct_label_font);
			m_StandardBrush.Color = direct_label_color;
			// For vertical labels the origin moves to the anchor and rotates by -90 degrees, so
			// the text runs upward from (0, 0) with the label's own StringFormat.
			if (!direct_label.IsHorizontal)
			{
				g.TranslateTransform(x, y);
				x = 0;
				y = 0;
				g.RotateTransform(-90f);
			}

			g.DrawString(direct_label_text, ft, m_StandardBrush, x, y, direct_label.Format);
			if (!direct_label.IsHorizontal)
			{
				// Clears the whole transform, including any transform that was active before this
				// method was called.
				g.ResetTransform();
			}

			if (ft is object)
			{
				ft.Dispose();
			}
		}

		/// <summary>
		/// Draws the vertical grid lines at stationing steps and the horizontal lines at elevation
		/// steps, with optional value labels.
		/// </summary>
		private void DrawGrid(Graphics g)
		{
			int x = 0;
			int y = 0;
			int x2 = 0;
			int y2 = 0;
			float x_still = 0f;
			float y_still = 0f;
			StringFormat sf = null;
			Font ft = null;
			// The font and StringFormat exist only when some label is enabled, and every later use
			// is under the same flags, so the null values are never drawn with.
			if (m_Settings.GridShowHorizontalLabels | m_Settings.GridShowVerticalLabels)
			{
				sf = new StringFormat();
				ft = GetFontInProperSize(m_Settings.GridFont);
				m_StandardBrush.Color = m_Settings.GridPen.Color;
			}

			if (m_Settings.GridShowHorizontalLabels)
			{
				sf.Alignment = StringAlignment.Center;
				sf.LineAlignment = StringAlignment.Near;
			}

			// Vertical lines start at the grid's left stationing and step by m_Grid_HorizontalStep
			// while below Right. Left 0, Right 250 and step 100 give lines at 0, 100 and 200, each
			// labelled at its bottom end.
			int j = (int)m_GridRect.Left;
			while (j < m_GridRect.Right)
			{
				RecalculateMetersTo10MM(j, m_GridRect.Bottom, ref x_still, ref y_still);
				RecalculateUnitsToPixels(x_still, y_still, ref x, ref y);
				RecalculateMetersTo10MM(j, m_GridRect.Top, ref x_still, ref y_still);
				RecalculateUnitsToPixels(x_still, y_still, ref x2, ref y2);
				g.DrawLine(m_Settings.GridPen, x, y, x2, y2);
				if (m_Settings.GridShowHorizontalLabels)
				{
					g.DrawString(string.Format("{0:n1}", j), ft, m_StandardBrush, x, y, sf);
				}

				j = j + m_Grid_HorizontalStep;
			}

			if (m_Settings.GridShowVerticalLabels)
			{
				sf.Alignment = StringAlignment.Far;
				sf.LineAlignment = StringAlignment.Center;
			}

			// Horizontal lines end at the StartNode stationing of the last link rather than at
			// m_GridRect.Right, so the definition list must not be empty.
			float stationingOfEnd = m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode.Stationing;
			j = (int)m_GridRect.Bottom;
			// Elevations run from Bottom while below m_MaxH plus one step. With Bottom 200, m_MaxH
			// 212 and step 5, lines are drawn at 200 to 215.
			for (; j < m_MaxH + m_Grid_VerticalStep; j += m_Grid_VerticalStep)
			{
				RecalculateMetersTo10MM(m_GridRect.Left, j, ref x_still, ref y_still);
				RecalculateUnitsToPixels(x_still, y_still, ref x, ref y);
				RecalculateMetersTo10MM(stationingOfEnd, j, ref x_still, ref y_still);
				RecalculateUnitsToPixels(x_still, y_still, ref x2, ref y2);
				g.DrawLine(m_Settings.GridPen, x, y, x2, y2);
				// The bottom line gets no label.
				if (m_Settings.GridShowVerticalLabels && j != (int)m_GridRect.Bottom)
				{
					g.DrawString(string.Format("{0:n1}", j), ft, m_StandardBrush, x, y, sf);
				}
			}

			if (ft is object)
			{
				ft.Dispose();
			}

			if (sf is object)
			{
				sf.Dispose();
			}
		}

		/// <summary>
		/// Draws the reference plane line with its elevation label, extra spot heights for later
		/// reference points, and optional stationing ticks along the plane.
		/// </summary>
		private void DrawReferencePlane(Graphics g)
		{
			int x = 0;
			int y = 0;
			int x2 = 0;
			int y2 = 0;
			float x_still = 0f;
			float y_still = 0f;
			// The line's left end is a page-unit point, ReferencePlaneOffset to the left of the
			// page origin PageEdgeToZero.
			RecalculateUnitsToPixels(m_Settings.PageEdgeToZero.X - m_Settings.ReferencePlaneOffset, m_Settings.PageEdgeToZero.Y, ref x, ref y);
			float stationingOfEnd = m_LongitudinalSectionDefinition[m_LongitudinalSectionDefinition.Count - 1].StartNode.Stationing;
			RecalculateMetersTo10MM(stationingOfEnd, m_ListOfStationingReferencePlanePoints[0].Y, ref x_still, ref y_still);
			RecalculateUnitsToPixels(x_still, y_still, ref x2, ref y2);
			// Uses y for both ends, so the line is horizontal at the origin's pixel height; y2 is
			// computed but not used here.
			g.DrawLine(m_Settings.ReferencePlanePen, x, y, x2, y);
			var sf = new StringFormat();
			sf.Alignment = StringAlignment.Near;
			sf.LineAlignment = StringAlignment.Far;
			Font ft = GetFontInProperSize(m_Settings.ReferencePlaneFont);
			m_StandardBrush.Color = m_Settings.ReferencePlanePen.Color;
			string text = string.Format(m_Settings.ReferencePlaneFormat, m_ListOfStationingReferencePlanePoints[0].Y);
			// Text style draws the label at the left end with its bottom on the line. SpotHeight
			// style draws the 50/30 spot-height symbol there. Any other style draws only the line.
			if (m_Settings.ReferencePlaneStyle == eReferencePlaneStyle.Text)
			{
				g.DrawString(text, ft, m_StandardBrush, x, y, sf);
			}
			else if (m_Settings.ReferencePlaneStyle == eReferencePlaneStyle.SpotHeight)
			{
				DrawElevationLabel_SpotHeight(g, m_Settings.PageEdgeToZero.X - m_Settings.ReferencePlaneOffset, m_Settings.PageEdgeToZero.Y, 50, 30, f: ft, text: text);
			}

			// Points after the first get smaller 20/15 spot heights labelled with their own
			// elevations.
			if (m_ListOfStationingReferencePlanePoints.Count > 1)
			{
				int i = 1;
				int loopTo = m_ListOfStationingReferencePlanePoints.Count - 1;
				for (; i <= loopTo; i++)
				{
					// The height comes from converting X + 1 and the horizontal position from
					// converting X. The first result's y_still is restored after the second call
					// overwrites it.
					RecalculateMetersTo10MM(m_ListOfStationingReferencePlanePoints[i].X + 1f, m_ListOfStationingReferencePlanePoints[i].Y, ref x_still, ref y_still);
					float y_still2 = y_still;
					RecalculateMetersTo10MM(m_ListOfStationingReferencePlanePoints[i].X, m_ListOfStationingReferencePlanePoints[i].Y, ref x_still, ref y_still);
					y_still = y_still2;
					DrawElevationLabel_SpotHeight(g, (int)x_still + 1, (int)y_still, 20, 15, f: ft, text: string.Format(m_Settings.ReferencePlaneFormat, m_ListOfStationingReferencePlanePoints[i].Y));
				}
			}

			// Ticks are drawn one step past the grid's right edge. Each tick spans ±10 page units
			// around the first reference point's elevation, and its stationing label is drawn at
			// the end computed from y_still - 10.
			if (m_Settings.ReferencePlaneShowScaleLabels)
			{
				sf.Alignment = StringAlignment.Center;
				sf.LineAlignment = StringAlignment.Near;
				int j = (int)m_GridRect.Left;
				// The sf set up for these labels is disposed at the end together with the font;
				// the font is always created here, so its Dispose call needs no null check.
				while (j < m_GridRect.Right + m_Grid_HorizontalStep)
				{
					RecalculateMetersTo10MM(j, m_ListOfStationingReferencePlanePoints[0].Y, ref x_still, ref y_still);
					RecalculateUnitsToPixels(x_still, y_still - 10f, ref x, ref y);
					RecalculateUnitsToPixels(x_still, y_still + 10f, ref x2, ref y2);
					g.DrawLine(m_Settings.ReferencePlanePen, x, y, x2, y2);
					g.DrawString(string.Format("{0:n1}", j), ft, m_StandardBrush, x, y, sf);
					j = j + m_Grid_HorizontalStep;
				}
			}

			ft.Dispose();
			sf.Dispose();
		}

		/// <summary>
		/// Draws a spot-height symbol from page-unit inputs: a stem of length mm10h up, or down
		/// when from_below, a leader along the stem's end, a triangle with its tip on the point,
		/// and optional text. The caller must set m_StandardBrush's color.
		/// </summary>
		private void DrawElevationLabel_SpotHeight(Graphics g, int mm10x, int mm10y, int mm10h, int mm10dy, bool from_below = false, bool to_left = false, Font f = null, string text = "")
		{
			int x = 0;
			int y = 0;
			int x2 = 0;
			int y2 = 0;
			// Converts the tip first; the stem end is mm10h page units away, subtracted when
			// from_below.
			RecalculateUnitsToPixels(mm10x, mm10y, ref x, ref y);
			if (from_below)
			{
				RecalculateUnitsToPixels(mm10x, mm10y - mm10h, ref x2, ref y2);
			}
			else
			{
				RecalculateUnitsToPixels(mm10x, mm10y + mm10h, ref x2, ref y2);
			}

			g.DrawLine(m_StandardPen, x, y, x2, y2);
			// With text, the leader is as long as the measured text so the text sits on it.
			// Without text, it is as long as the stem's pixel height.
			if (f is object && text.Length > 0)
			{
				var sz1 = g.MeasureString(text, f);
				if (to_left)
				{
					g.DrawLine(m_StandardPen, x2, y2, x2 - sz1.Width, y2);
				}
				else
				{
					g.DrawLine(m_StandardPen, x2, y2, x2 + sz1.Width, y2);
				}
			}
			else if (to_left)
			{
				g.DrawLine(m_StandardPen, x2, y2, x2 - Math.Abs(y2 - y), y2);
			}
			else
			{
				g.DrawLine(m_StandardPen, x2, y2, x2 + Math.Abs(y2 - y), y2);
			}

			// The triangle's tip is the input point, and its base lies mm10dy away with width
			// mm10dy. Integer halving truncates: mm10dy 15 gives a base from x - 7 to x + 7.
			var pl = new Point[4];
			pl[0].X = x;
			pl[0].Y = y;
			if (from_below)
			{
				RecalculateUnitsToPixels(mm10x - mm10dy / 2, mm10y - mm10dy, ref x2, ref y2);
			}
			else
			{
				RecalculateUnitsToPixels(mm10x - mm10dy / 2, mm10y + mm10dy, ref x2, ref y2);
			}

			pl[1].X = x2;
			pl[1].Y = y2;
			if (from_below)
			{
				RecalculateUnitsToPixels(mm10x + mm10dy / 2, mm10y - mm10dy, ref x2, ref y2);
			}
			else
			{
				RecalculateUnitsToPixels(mm10x + mm10dy / 2, mm10y + mm10dy, ref x2, ref y2);
			}

			pl[2].X = x2;
			pl[2].Y = y2;
			// Repeats the tip as the closing point, although DrawPolygon closes the outline on its
			// own.
			pl[3].X = x;
			pl[3].Y = y;
			g.DrawPolygon(m_StandardPen, pl);
			// Every branch sets LineAlignment to Far, so the text's bottom rests on the leader.
			// Alignment is Far when to_left and Near otherwise, so the text runs away from the
			// stem.
			if (f is object && text.Length > 0)
			{
				var sf = new StringFormat();
				if (to_left & from_below)
				{
					sf.Alignment = StringAlignment.Far;
					sf.LineAlignment = StringAlignment.Far;
				}
				else if (!to_left & from_below)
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

				// From below, the text anchor is moved sideways by half the base width toward the
				// text side. From above, it sits at the stem end.
				if (from_below)
				{
					if (to_left)
					{
						RecalculateUnitsToPixels(mm10x - mm10dy / 2, mm10y - mm10h, ref x, ref y);
					}
					else
					{
						RecalculateUnitsToPixels(mm10x + mm10dy / 2, mm10y - mm10h, ref x, ref y);
					}
				}
				else
				{
					RecalculateUnitsToPixels(mm10x, mm10y + mm10h, ref x, ref y);
				}

				g.DrawString(text, f, m_StandardBrush, x, y, sf);
				sf.Dispose();
			}
		}

		/// <summary>
		/// Draws an elevation mark as a horizontal leader from a page-unit point, with optional
		/// text resting on it. The caller must set m_StandardBrush's color.
		/// </summary>
		private void DrawElevationLabel_Line(Graphics g, int mm10x, int mm10y, bool to_left = false, Font f = null, string text = "")
		{
			int x = 0;
			int y = 0;
			RecalculateUnitsToPixels(mm10x, mm10y, ref x, ref y);
			// The leader matches the measured text width, and the text's bottom rests on it,
			// ending at the point when to_left.
			if (f is object && text.Length > 0)
			{
				var sz1 = g.MeasureString(text, f);
				if (to_left)
				{
					g.DrawLine(m_StandardPen, x, y, x - sz1.Width, y);
				}
				else
				{
					g.DrawLine(m_StandardPen, x, y, x + sz1.Width, y);
				}

				var sf = new StringFormat();
				sf.LineAlignment = StringAlignment.Far;
				if (to_left)
				{
					sf.Alignment = StringAlignment.Far;
				}
				else
				{
					sf.Alignment = StringAlignment.Near;
				}

				g.DrawString(text, f, m_StandardBrush, x, y, sf);
				sf.Dispose();
			}
			else if (to_left)
			{
				// Without text, only a 5-pixel stub is drawn on the chosen side.
				g.DrawLine(m_StandardPen, x, y, x - 5, y);
			}
			else
			{
				g.DrawLine(m_StandardPen, x, y, x + 5, y);
			}
		}

		/// <summary>
		/// Draws the vertical elevation scale in the configured style, using Simple for unknown
		/// values, then the optional rotated caption.
		/// </summary>
		private void DrawVerticalScale(Graphics g)
		{
			var sf = new StringFormat();
			sf.Alignment = StringAlignment.Far;
			sf.LineAlignment = StringAlignment.Center;
			Font ft = GetFontInProperSize(m_Settings.VerticalScaleFont);
			m_StandardBrush.Color = m_Settings.VerticalScalePen.Color;
			// Each style routine gets the same font and a StringFormat aligned Far/Center, so
			// labels end at the tick's outer end and are centered on it vertically.
			switch (m_Settings.VerticalScaleStyle)
			{
				case eVerticalScaleStyle.Axis:
					{
						DrawVerticalScale_Axis(g, ft, sf, false);
						break;
					}

				case eVerticalScaleStyle.AxisArrow:
					{
						DrawVerticalScale_Axis(g, ft, sf, true);
						break;
					}

				case eVerticalScaleStyle.Simple:
					{
						DrawVerticalScale_Simple(g, ft, sf);
						break;
					}

				case eVerticalScaleStyle.Ruler:
					{
						DrawVerticalScale_Ruler(g, ft, sf);
						break;
					}

				case eVerticalScaleStyle.Map:
					{
						DrawVerticalScale_Map(g, ft, sf);
						break;
					}

				default:
					{
						DrawVerticalScale_Simple(g, ft, sf);
						break;
					}
			}

			// The caption is placed halfway between the page edge and the origin, at the grid's
			// vertical middle, and is rotated to read upward.
			if (m_Settings.VerticalScaleCaption.Length > 0)
			{
				int x = 0;
				int y = 0;
				int x2 = 0;
				int y2 = 0;
				float x_still = 0f;
				float y_still = 0f;
				RecalculateUnitsToPixels(m_Settings.PageEdgeToZero.X / 2, m_Settings.PageEdgeToZero.Y, ref x, ref y);
				RecalculateMetersTo10MM(m_GridRect.Left, (m_GridRect.Bottom + m_GridRect.Top) / 2, ref x_still, ref y_still);
				RecalculateUnitsToPixels(x_still, y_still, ref x2, ref y2);
				sf.Alignment = StringAlignment.Center;
				sf.LineAlignment = StringAlignment.Near;
				// The scale font is released and replaced by the node-table caption font. The
				// final Dispose then frees whichever font is current.
				ft.Dispose();
				ft = GetFontInProperSize(m_Settings.NodeTableCaptionFont);
				m_StandardBrush.Color = m_Settings.VerticalScalePen.Color;
				g.TranslateTransform(x, y2);
				x = 0;
				y2 = 0;
				g.RotateTransform(-90f);
				g.DrawString(m_Settings.VerticalScaleCaption, ft, m_StandardBrush, x, y2, sf);
				g.ResetTransform();
			}

			ft.Dispose();
			sf.Dispose();
		}

		/// <summary>
		/// Draws the Axis scale: a line from the page origin row up to the grid top, with 30-unit
		/// ticks crossing it at each vertical step and, when draw_arrow is set, a chevron at the
		/// top.
		/// </summary>
		private void DrawVerticalScale_Axis(Graphics g, Font vs_font, StringFormat sf, bool draw_arrow = false)
		{
			int x = 0;
			int y = 0;
			int x2 = 0;
			int y2 = 0;
			float x_still = 0f;
			float y_still = 0f;
			// The axis sits VerticalScaleOffset page units left of PageEdgeToZero.X.
			RecalculateUnitsToPixels(m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset, m_Settings.PageEdgeToZero.Y, ref x, ref y);
			RecalculateMetersTo10MM(m_GridRect.Left, m_GridRect.Top, ref x_still, ref y_still);
			RecalculateUnitsToPixels(x_still, y_still, ref x2, ref y2);
			g.DrawLine(m_Settings.VerticalScalePen, x, y, x, y2);
			int j = (int)m_GridRect.Bottom;
			// The same rule appears in every style: the bottom tick is skipped when the reference
			// plane is shown.
			if (m_Settings.ReferencePlaneShow)
			{
				j += m_Grid_VerticalStep;
			}

			// Steps while below Top plus one step, so one value at or above Top is included. With
			// Bottom 200, Top 232 and step 5, ticks run from 200 to 235.
			while (j < m_GridRect.Top + m_Grid_VerticalStep)
			{
				RecalculateMetersTo10MM(m_GridRect.Left, j, ref x_still, ref y_still);
				RecalculateUnitsToPixels(m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset + 15, y_still, ref x, ref y);
				RecalculateUnitsToPixels(m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset - 15, y_still, ref x2, ref y2);
				// The chevron replaces the tick only when a step lands exactly on Top; its
				// half-width comes from half the tick's pixel length.
				if (draw_arrow && j == m_GridRect.Top)
				{
					int delka_sipky = (x2 - x) / 2;
					g.DrawLine(m_Settings.VerticalScalePen, x, y - delka_sipky, x + delka_sipky, y2);
					g.DrawLine(m_Settings.VerticalScalePen, x + delka_sipky, y2, x2, y2 - delka_sipky);
				}
				else
				{
					g.DrawLine(m_Settings.VerticalScalePen, x, y, x2, y2);
				}

				if (m_Settings.VerticalScaleShowLabels)
				{
					g.DrawString(j.ToString("N1"), vs_font, m_StandardBrush, x2, y2, sf);
				}

				j += m_Grid_VerticalStep;
			}
		}

		/// <summary>
		/// Draws the Simple scale: the axis line plus 25-unit ticks to its left at each step,
		/// labelled at the tick's outer end.
		/// </summary>
		private void DrawVerticalScale_Simple(Graphics g, Font vs_font, StringFormat sf)
		{
			int x = 0;
			int y = 0;
			int x2 = 0;
			int y2 = 0;
			float x_still = 0f;
			float y_still = 0f;
			RecalculateUnitsToPixels(m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset, m_Settings.PageEdgeToZero.Y, ref x, ref y);
			RecalculateMetersTo10MM(m_GridRect.Left, m_GridRect.Top, ref x_still, ref y_still);
			RecalculateUnitsToPixels(x_still, y_still, ref x2, ref y2);
			g.DrawLine(m_Settings.VerticalScalePen, x, y, x, y2);
			int j = (int)m_GridRect.Bottom;
			if (m_Settings.ReferencePlaneShow)
			{
				j += m_Grid_VerticalStep;
			}

			while (j < m_GridRect.Top + m_Grid_VerticalStep)
			{
				RecalculateMetersTo10MM(m_GridRect.Left, j, ref x_still, ref y_still);
				RecalculateUnitsToPixels(m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset, y_still, ref x, ref y);
				RecalculateUnitsToPixels(m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset - 25, y_still, ref x2, ref y2);
				g.DrawLine(m_Settings.VerticalScalePen, x, y, x2, y2);
				if (m_Settings.VerticalScaleShowLabels)
				{
					g.DrawString(j.ToString("N1"), vs_font, m_StandardBrush, x2, y2, sf);
				}

				j += m_Grid_VerticalStep;
			}
		}

		/// <summary>
		/// Draws the Ruler scale: 50-unit major ticks at each step and four 25-unit minor ticks
		/// below each of them.
		/// </summary>
		private void DrawVerticalScale_Ruler(Graphics g, Font vs_font, StringFormat sf)
		{
			int x = 0;
			int y = 0;
			int x2 = 0;
			int y2 = 0;
			float x_still = 0f;
			float y_still = 0f;
			RecalculateUnitsToPixels(m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset, m_Settings.PageEdgeToZero.Y, ref x, ref y);
			RecalculateMetersTo10MM(m_GridRect.Left, m_GridRect.Top, ref x_still, ref y_still);
			RecalculateUnitsToPixels(x_still, y_still, ref x2, ref y2);
			g.DrawLine(m_Settings.VerticalScalePen, x, y, x, y2);
			int j = (int)m_GridRect.Bottom;
			if (m_Settings.ReferencePlaneShow)
			{
				j += m_Grid_VerticalStep;
			}

			while (j < m_GridRect.Top + m_Grid_VerticalStep)
			{
				RecalculateMetersTo10MM(m_GridRect.Left, j, ref x_still, ref y_still);
				RecalculateUnitsToPixels(m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset, y_still, ref x, ref y);
				RecalculateUnitsToPixels(m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset - 50, y_still, ref x2, ref y2);
				g.DrawLine(m_Settings.VerticalScalePen, x, y, x2, y2);
				if (m_Settings.VerticalScaleShowLabels)
				{
					g.DrawString(j.ToString("N1"), vs_font, m_StandardBrush, x2, y2, sf);
				}

				// Minor ticks split one step into fifths: a step of 5 gives ticks at j - 1 to j -
				// 4. Below the first major tick they extend under the starting value.
				float step_by_half_meter = m_Grid_VerticalStep / 5f;
				for (int i = 1; i <= 4; i++)
				{
					RecalculateMetersTo10MM(m_GridRect.Left, j - i * step_by_half_meter, ref x_still, ref y_still);
					RecalculateUnitsToPixels(m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset, y_still, ref x, ref y);
					RecalculateUnitsToPixels(m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset - 25, y_still, ref x2, ref y2);
					g.DrawLine(m_Settings.VerticalScalePen, x, y, x2, y2);
				}

				j += m_Grid_VerticalStep;
			}
		}

		private void DrawVerticalScale_Map(Graphics g, Font vs_font, StringFormat sf)
		{
			int x = 0;
			int y = 0;
			int x2 = 0;
			int y2 = 0;
			float x_still = 0f;
			float y_still = 0f;
			RecalculateUnitsToPixels(m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset, m_Settings.PageEdgeToZero.Y, ref x, ref y);
			RecalculateMetersTo10MM(m_GridRect.Left, m_GridRect.Top, ref x_still, ref y_still);
			RecalculateUnitsToPixels(x_still, y_still, ref x2, ref y2);
			g.DrawLine(m_Settings.VerticalScalePen, x, y, x, y2);
			// The second line is 20 page units left of the first, and the boxes are drawn between
			// the two.
			RecalculateUnitsToPixels(m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset - 20, m_Settings.PageEdgeToZero.Y, ref x, ref y);
			RecalculateMetersTo10MM(m_GridRect.Left, m_GridRect.Top, ref x_still, ref y_still);
			RecalculateUnitsToPixels(x_still, y_still, ref x2, ref y2);
			g.DrawLine(m_Settings.VerticalScalePen, x, y, x, y2);
			int j = (int)m_GridRect.Bottom;
			if (m_Settings.ReferencePlaneShow)
			{
				j += m_Grid_VerticalStep;
			}

			// The first box is left unfilled, and each later box switches, producing the striped
			// pattern.
			bool mark_box = false;
			while (j < m_GridRect.Top + m_Grid_VerticalStep)
			{
				RecalculateMetersTo10MM(m_GridRect.Left, j, ref x_still, ref y_still);
				RecalculateUnitsToPixels(m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset - 20, y_still, ref x, ref y);
				// Each box spans from j down to j - step, so the first box lies below the starting
				// value.
				RecalculateMetersTo10MM(m_GridRect.Left, j - m_Grid_VerticalStep, ref x_still, ref y_still);
				RecalculateUnitsToPixels(m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset, y_still, ref x2, ref y2);
				g.DrawRectangle(m_Settings.VerticalScalePen, x, y, x2 - x, y2 - y);
				if (mark_box)
				{
					g.FillRectangle(m_StandardBrush, x, y, x2 - x, y2 - y);
				}

				mark_box = !mark_box;
				// Labels sit at the outer line's height for j, so each value marks the top edge of
				// its box.
				if (m_Settings.VerticalScaleShowLabels)
				{
					RecalculateMetersTo10MM(m_GridRect.Left, j, ref x_still, ref y_still);
					RecalculateUnitsToPixels(m_Settings.PageEdgeToZero.X - m_Settings.VerticalScaleOffset - 20, y_still, ref x2, ref y2);
					g.DrawString(j.ToString("N1"), vs_font, m_StandardBrush, x2, y2, sf);
				}

				j += m_Grid_VerticalStep;
			}
		}
	}
}
