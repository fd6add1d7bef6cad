/*
 * Computes the layout of a longitudinal profile and maps it to the screen.
 * RecalculateGridSpecification turns the elevation range, the table band heights and the
 * stationing span into m_GridRect and the grid steps.
 * RecalculateListOfStationingReferencePlanePoints then splits the profile into stationing
 * segments, each with its own vertical datum. Coordinates pass from meters to paper units through
 * that datum list, then to pixels via m_ZoomRect and m_ScaleRate, so the grid must be computed
 * before the list and both before any conversion. Hit-testing, info strings, sender helpers and
 * page drawing share the same state.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Collections.Generic;
using System.Windows.Forms;

namespace sellaTia.LongProfile
{
	internal partial class sellaTiaLPCanvas
	{
		/// <summary>
		/// Derives the grid rectangle and both grid steps from the elevation range m_MinH..m_MaxH,
		/// the table band heights and the stationing span of the section definition.
		/// m_LongitudinalSectionDefinition must hold at least one link.
		/// </summary>
		private void RecalculateGridSpecification()
		{
			// These defaults apply when no table qualifies. The lower band then stays at zero and
			// the upper at 10000 paper units, which the next two statements turn into one full
			// ScaleVertical of elevation.
			float minPositionOfTables = 0f;
			float maxPositionOfTables = 10000f;
			this.RecalculateMaxMinPositionOfTables(ref minPositionOfTables, ref maxPositionOfTables);
			// Paper positions become elevation spans with the factor that RecalculateMetersTo10MM
			// inverts: ScaleVertical times position over 10000. For example, ScaleVertical 100 and
			// position 2000 give 20.
			this.m_MaxHeightByTables = this.m_Settings.ScaleVertical * (maxPositionOfTables / 10000f);
			this.m_MinHeightByTables = this.m_Settings.ScaleVertical * (minPositionOfTables / 10000f);
			// The lowest elevation is extended downward by the lower table band, so the grid
			// leaves room beneath the data.
			float min_elevation = this.m_MinH - this.m_MinHeightByTables;
			// This aims at about ten lines over the full range, truncated to an int and held at 1
			// or more. For example, m_MaxH 250 and min_elevation 225 give 2.
			this.m_Grid_VerticalStep = (int)((this.m_MaxH - min_elevation) / 10f);
			if (this.m_Grid_VerticalStep < 1)
			{
				this.m_Grid_VerticalStep = 1;
			}
			// The cast binds before the division, so the band difference is truncated first and
			// then integer-divided: a band of 15.7 gives 15/10 = 1. The smaller of the two steps
			// wins, so the table band also gets about ten lines.
			int table_band_step = (int)(this.m_MaxHeightByTables - this.m_MinHeightByTables) / 10;
			if (table_band_step < 1)
			{
				table_band_step = 1;
			}
			if (table_band_step < this.m_Grid_VerticalStep)
			{
				this.m_Grid_VerticalStep = table_band_step;
			}
			// This snaps the lowest grid line to a whole multiple of the step at or just below
			// min_elevation. The loop and the following check keep the line within one step of it.
			float x = (int)Math.Floor(min_elevation - this.m_Grid_VerticalStep);
			// Because x starts at least one step below min_elevation, this loop body does not run
			// for the value just computed. The check after it lifts x by one step when that stays
			// below min_elevation. For example, min_elevation 225.4 and step 2 give x = 223, then
			// 225.
			while (min_elevation < x)
			{
				x -= this.m_Grid_VerticalStep;
			}
			if (x + this.m_Grid_VerticalStep < min_elevation)
			{
				x += this.m_Grid_VerticalStep;
			}
			// top holds the lowest line and bottom will hold the highest; the names match the
			// argument order of the rectangle built at the end, not elevation.
			float top = x;
			x += this.m_Grid_VerticalStep;
			float bottom = x;
			// bottom ends on the last line below m_MaxH plus one step, which is the first line at
			// or above m_MaxH. For example, start 225, step 1 and m_MaxH 250.5 give 251. If the
			// loop does not run, bottom stays one step above top.
			for (; x < this.m_MaxH + this.m_Grid_VerticalStep; x += this.m_Grid_VerticalStep)
			{
				bottom = x;
			}
			// left comes from the first link's end node and right from the last link's start node.
			cNode endNode = this.m_LongitudinalSectionDefinition[0].EndNode;
			float left = endNode.Stationing;
			cNode startNode = this.m_LongitudinalSectionDefinition[this.m_LongitudinalSectionDefinition.Count - 1].StartNode;
			float right = startNode.Stationing;
			// The raw step, a tenth of the span, is rounded down to the series 1, 2, 5, 10, 20,
			// 50, 100, 200, 500; zero or negative spans fall into 1. For example, a span of 340
			// gives 34 and then 20.
			this.m_Grid_HorizontalStep = (int)((right - left) / 10f);
			if (this.m_Grid_HorizontalStep < 2)
			{
				this.m_Grid_HorizontalStep = 1;
			}
			else if (this.m_Grid_HorizontalStep < 5)
			{
				this.m_Grid_HorizontalStep = 2;
			}
			else if (this.m_Grid_HorizontalStep < 10)
			{
				this.m_Grid_HorizontalStep = 5;
			}
			else if (this.m_Grid_HorizontalStep < 20)
			{
				this.m_Grid_HorizontalStep = 10;
			}
			else if (this.m_Grid_HorizontalStep < 50)
			{
				this.m_Grid_HorizontalStep = 20;
			}
			else if (this.m_Grid_HorizontalStep < 100)
			{
				this.m_Grid_HorizontalStep = 50;
			}
			else if (this.m_Grid_HorizontalStep < 200)
			{
				this.m_Grid_HorizontalStep = 100;
			}
			else if (this.m_Grid_HorizontalStep < 500)
			{
				this.m_Grid_HorizontalStep = 200;
			}
			else
			{
				this.m_Grid_HorizontalStep = 500;
			}
			// Truncation toward zero snaps left to a multiple of the step; for positive stationing
			// this moves it down, so 13.7 with step 20 gives 0. The empty loop then advances right
			// from left in whole steps until it reaches or passes the last start node's
			// stationing, e.g. 340 for a span of 0 to 340.
			left = (int)(left / this.m_Grid_HorizontalStep) * this.m_Grid_HorizontalStep;
			for (right = left; right < startNode.Stationing; right += this.m_Grid_HorizontalStep)
			{
			}
			// FromLTRB receives the higher elevation as its top argument and the lower as its
			// bottom, so the rectangle has a negative height. m_GridRect.Top therefore holds the
			// highest grid line and m_GridRect.Bottom the lowest, which the rest of the class
			// relies on.
			this.m_GridRect = RectangleF.FromLTRB(left, bottom, right, top);
		}

		/// <summary>
		/// The ref values act as seeds: minPositionOfTables only moves up, to the largest
		/// DisplayPosition of shown tables in the longitudinal section, and maxPositionOfTables
		/// only moves down, to the smallest lower edge among other shown tables. Hidden tables and
		/// tables with zero or negative DisplayPosition are ignored.
		/// </summary>
		private void RecalculateMaxMinPositionOfTables(ref float minPositionOfTables, ref float maxPositionOfTables)
		{
			foreach (KeyValuePair<string, cTable> node_table in this.m_Def_NodeTables)
			{
				if (node_table.Value.Show)
				{
					if (node_table.Value.IsPartOfLongitudinalSection)
					{
						if (minPositionOfTables < node_table.Value.DisplayPosition && node_table.Value.DisplayPosition > 0)
						{
							minPositionOfTables = node_table.Value.DisplayPosition;
						}
					}
					else
					{
						// The test compares the table's lower edge, position minus height, which is
						// also the value stored. The result therefore does not depend on table order.
						if (maxPositionOfTables > node_table.Value.DisplayPosition - node_table.Value.DisplayHeight && node_table.Value.DisplayPosition > 0)
						{
							maxPositionOfTables = node_table.Value.DisplayPosition - node_table.Value.DisplayHeight;
						}
					}
				}
			}
			// Link tables follow the same rules as node tables and continue from the values the
			// node tables left.
			foreach (KeyValuePair<string, cTable> link_table in this.m_Def_LinkTables)
			{
				if (link_table.Value.Show)
				{
					if (link_table.Value.IsPartOfLongitudinalSection)
					{
						if (minPositionOfTables < link_table.Value.DisplayPosition && link_table.Value.DisplayPosition > 0)
						{
							minPositionOfTables = link_table.Value.DisplayPosition;
						}
					}
					else
					{
						if (maxPositionOfTables > link_table.Value.DisplayPosition - link_table.Value.DisplayHeight && link_table.Value.DisplayPosition > 0)
						{
							maxPositionOfTables = link_table.Value.DisplayPosition - link_table.Value.DisplayHeight;
						}
					}
				}
			}
		}

		/// <summary>
		/// Starts from the grid's lower-left corner and walks upstream along LinkIn, adding a point
		/// wherever a node's highest elevation rises above the current band top. The new point sits
		/// at the stationing of that node's downstream neighbour. Its level is snapped to the grid
		/// line below that neighbour's lowest elevation, then reduced by the lower band height.
		/// </summary>
		private void RecalculateListOfStationingReferencePlanePoints_old()
		{
			this.m_ListOfStationingReferencePlanePoints.Clear();
			this.m_ListOfStationingReferencePlanePoints.Add(new PointF(this.m_GridRect.Left, this.m_GridRect.Bottom));
			PointF reference_point = this.m_ListOfStationingReferencePlanePoints[0];
			if (reference_point.Y + this.m_MaxHeightByTables < this.m_GridRect.Top)
			{
				cNode endNode = this.m_LongitudinalSectionDefinition[0].EndNode;
				float max_elevation = endNode.GetMaxElevation();
				while (endNode.LinkIn != null)
				{
					endNode = endNode.LinkIn.StartNode;
					max_elevation = endNode.GetMaxElevation();
					// The comparison uses the most recently added point, since reference_point is
					// replaced each time one is added.
					if (reference_point.Y + this.m_MaxHeightByTables >= max_elevation)
					{
						continue;
					}
					reference_point = default(PointF);
					reference_point.X = endNode.LinkOut.EndNode.Stationing;
					reference_point.Y = endNode.LinkOut.EndNode.GetMinElevation();
					// Walks up from the grid bottom to the first line at or above the level, then
					// steps back one line and subtracts the lower band height. For example, bottom
					// 225, step 1 and level 231.4 give 232, then 231 minus m_MinHeightByTables.
					int grid_line = (int)this.m_GridRect.Bottom;
					while (grid_line < reference_point.Y)
					{
						grid_line += this.m_Grid_VerticalStep;
					}
					reference_point.Y = grid_line - this.m_Grid_VerticalStep - this.m_MinHeightByTables;
					this.m_ListOfStationingReferencePlanePoints.Add(reference_point);
				}
			}
		}

		/// <summary>
		/// Splits the profile along stationing into segments, each with its own datum, so a band of
		/// height m_MaxHeightByTables can follow the data when the grid is taller than the band.
		/// RecalculateGridSpecification must run first, and this method may overwrite
		/// m_MaxHeightByTables.
		/// </summary>
		private void RecalculateListOfStationingReferencePlanePoints()
		{
			this.m_ListOfStationingReferencePlanePoints.Clear();
			// The first point always exists, at the grid's left edge and lowest line;
			// GetCurrentIndexOfStationingReferencePlanePoint falls back to it for any stationing.
			this.m_ListOfStationingReferencePlanePoints.Add(new PointF(this.m_GridRect.Left, this.m_GridRect.Bottom));
			PointF reference_point = this.m_ListOfStationingReferencePlanePoints[0];
			// When the whole grid height fits in the band, one datum serves the entire profile.
			if (this.m_GridRect.Top - reference_point.Y <= this.m_MaxHeightByTables)
			{
				return;
			}
			// startNode begins at the end node of the first link, and that link's own extremes are
			// folded into the range.
			cNode startNode = this.m_LongitudinalSectionDefinition[0].EndNode;
			float max_elevation = startNode.GetMaxElevation();
			float min_elevation = startNode.GetMinElevation();
			float link_max_elevation = 0f;
			float link_min_elevation = 0f;
			this.GetMaxMinElevationOfLink(this.m_LongitudinalSectionDefinition[0], ref link_max_elevation, ref link_min_elevation);
			if (max_elevation < link_max_elevation)
			{
				max_elevation = link_max_elevation;
			}
			if (min_elevation > link_min_elevation)
			{
				min_elevation = link_min_elevation;
			}
			// If the first segment's top would be cut off, the first datum is raised. The code
			// starts at max_elevation minus the band, walks down from the grid top to the first
			// line at or below that value, then takes the line above. For example, Top 260, step
			// 1, max 250 and band 15 give a target of 235; the walk stops at 235 and the datum
			// becomes 236.
			if (max_elevation - reference_point.Y > this.m_MaxHeightByTables)
			{
				reference_point.Y = max_elevation - this.m_MaxHeightByTables;
				int grid_line = (int)this.m_GridRect.Top;
				while (grid_line > reference_point.Y)
				{
					grid_line -= this.m_Grid_VerticalStep;
				}
				reference_point.Y = grid_line + this.m_Grid_VerticalStep;
				this.m_ListOfStationingReferencePlanePoints[0] = reference_point;
			}
			// If the first link alone, plus one step, is taller than the band, no single band can
			// hold it. The band is then widened to the full grid height and the single datum is
			// kept.
			if (max_elevation - min_elevation + this.m_Grid_VerticalStep > this.m_MaxHeightByTables - this.m_MinHeightByTables)
			{
				this.m_MaxHeightByTables = this.m_GridRect.Top - this.m_GridRect.Bottom;
				return;
			}
			float reference_level = reference_point.Y;
			// Walks upstream through each node's incoming link. The body runs only for nodes that
			// have a LinkIn, and each node is combined with that link's extremes.
			for (startNode = startNode.LinkIn.StartNode; startNode.LinkIn != null; startNode = startNode.LinkIn.StartNode)
			{
				// reference_level tracks the latest datum, because reference_point is replaced
				// whenever a point is added.
				reference_level = reference_point.Y;
				max_elevation = startNode.GetMaxElevation();
				min_elevation = startNode.GetMinElevation();
				this.GetMaxMinElevationOfLink(startNode.LinkIn, ref link_max_elevation, ref link_min_elevation);
				if (max_elevation < link_max_elevation)
				{
					max_elevation = link_max_elevation;
				}
				if (min_elevation > link_min_elevation)
				{
					min_elevation = link_min_elevation;
				}
				// A node and link taller than the band cannot be fitted by moving the datum, so no
				// point is added for them.
				if (max_elevation - min_elevation + this.m_Grid_VerticalStep > this.m_MaxHeightByTables - this.m_MinHeightByTables)
				{
					continue;
				}
				// For data above the band, the new datum is the grid line just below the node's
				// own lowest elevation, lowered by the lower band height. It uses the same upward
				// walk from the grid bottom as the older method.
				if (max_elevation > reference_level + this.m_MaxHeightByTables)
				{
					reference_point = default(PointF);
					reference_point.X = startNode.Stationing;
					reference_point.Y = startNode.GetMinElevation();
					int grid_line = (int)this.m_GridRect.Bottom;
					while (grid_line < reference_point.Y)
					{
						grid_line += this.m_Grid_VerticalStep;
					}
					reference_point.Y = grid_line - this.m_Grid_VerticalStep - this.m_MinHeightByTables;
					this.m_ListOfStationingReferencePlanePoints.Add(reference_point);
				}
				else
				{
					// For data dipping below the lower band edge, the new datum puts the band top
					// at the node's highest elevation. It is snapped with the downward walk from
					// the grid top, as for the first point.
					if (min_elevation < reference_level + this.m_MinHeightByTables)
					{
						reference_point = default(PointF);
						reference_point.X = startNode.Stationing;
						reference_point.Y = startNode.GetMaxElevation() - this.m_MaxHeightByTables;
						int grid_line = (int)this.m_GridRect.Top;
						while (grid_line > reference_point.Y)
						{
							grid_line -= this.m_Grid_VerticalStep;
						}
						reference_point.Y = grid_line + this.m_Grid_VerticalStep;
						this.m_ListOfStationingReferencePlanePoints.Add(reference_point);
					}
				}
				max_elevation = startNode.GetMaxElevation();
				min_elevation = startNode.GetMinElevation();
			}
		}

		/// <summary>
		/// Returns the extremes of the link's two end nodes, widened by the z of each route vertex
		/// when the route has more than two points. For example, nodes spanning 101/99 and 100/98
		/// with a vertex at 97.5 give 101 and 97.5. The incoming ref values are overwritten, not
		/// merged.
		/// </summary>
		private void GetMaxMinElevationOfLink(cLink link, ref float h_max, ref float h_min)
		{
			float end_max = link.EndNode.GetMaxElevation();
			float end_min = link.EndNode.GetMinElevation();
			float start_max = link.StartNode.GetMaxElevation();
			float start_min = link.StartNode.GetMinElevation();
			h_max = Math.Max(end_max, start_max);
			h_min = Math.Min(end_min, start_min);
			if (link.Route != null && link.Route.Count > 2)
			{
				int count = link.Route.Count;
				for (int i = 0; i < count; i++)
				{
					if (link.Route[i].z > h_max)
					{
						h_max = link.Route[i].z;
					}
					if (link.Route[i].z < h_min)
					{
						h_min = link.Route[i].z;
					}
				}
			}
		}

		/// <summary>
		/// Maps paper units to pixels relative to the zoom rectangle. y is flipped so larger paper
		/// y lands higher on screen, and both results are truncated to int. For example,
		/// m_ScaleRate 0.1, ZoomRect.Left 1000 and x 1500 give px 50.
		/// </summary>
		private void RecalculateUnitsToPixels(float x, float y, ref int px, ref int py)
		{
			px = (int)(this.m_ScaleRate * (x - this.m_ZoomRect.Left));
			py = (int)(this.m_ScaleRate * (this.m_ZoomRect.Top - y));
		}

		/// <summary>
		/// Inverse of RecalculateUnitsToPixels, apart from the truncation that method applies.
		/// </summary>
		private void RecalculatePixelsToUnits(int px, int py, ref float x, ref float y)
		{
			x = (float)(this.m_ZoomRect.Left + px / this.m_ScaleRate);
			y = (float)(this.m_ZoomRect.Top - py / this.m_ScaleRate);
		}

		/// <summary>
		/// Stationing is always measured from the first reference point's X, while elevation is
		/// measured from the datum of the segment holding mx. For example, ScaleHorizontal 1000,
		/// first X 0 and mx 250 give PageEdgeToZero.X + 2500.
		/// </summary>
		private void RecalculateMetersTo10MM(float mx, float my, ref float mm10x, ref float mm10y)
		{
			int currentIndexOfStationingReferencePlanePoint = this.GetCurrentIndexOfStationingReferencePlanePoint(mx);
			mm10x = this.m_Settings.PageEdgeToZero.X + 10000f * ((mx - this.m_ListOfStationingReferencePlanePoints[0].X) / this.m_Settings.ScaleHorizontal);
			mm10y = this.m_Settings.PageEdgeToZero.Y + 10000f * ((my - this.m_ListOfStationingReferencePlanePoints[currentIndexOfStationingReferencePlanePoint].Y) / this.m_Settings.ScaleVertical);
		}

		/// <summary>
		/// x is converted first so the recovered stationing can pick the segment whose datum
		/// converts y, mirroring RecalculateMetersTo10MM.
		/// </summary>
		private void Recalculate10MMToMeters(float mm10x, float mm10y, ref float mx, ref float my)
		{
			mx = this.m_ListOfStationingReferencePlanePoints[0].X + this.m_Settings.ScaleHorizontal * ((mm10x - this.m_Settings.PageEdgeToZero.X) / 10000f);
			int currentIndexOfStationingReferencePlanePoint = this.GetCurrentIndexOfStationingReferencePlanePoint(mx);
			my = this.m_ListOfStationingReferencePlanePoints[currentIndexOfStationingReferencePlanePoint].Y + this.m_Settings.ScaleVertical * ((mm10y - this.m_Settings.PageEdgeToZero.Y) / 10000f);
		}

		/// <summary>
		/// Fills ap[0] and ap[1] with the pixel positions of both ends, so ap needs at least two
		/// elements. Each end is converted with the datum of its own segment.
		/// </summary>
		private void RecalculateLinePoints(float start_x, float start_y, float end_x, float end_y, ref Point[] ap)
		{
			int px = 0;
			int py = 0;
			float mm10x = 0f;
			float mm10y = 0f;
			this.RecalculateMetersTo10MM(start_x, start_y, ref mm10x, ref mm10y);
			this.RecalculateUnitsToPixels(mm10x, mm10y, ref px, ref py);
			ap[0].X = px;
			ap[0].Y = py;
			this.RecalculateMetersTo10MM(end_x, end_y, ref mm10x, ref mm10y);
			this.RecalculateUnitsToPixels(mm10x, mm10y, ref px, ref py);
			ap[1].X = px;
			ap[1].Y = py;
		}

		/// <summary>
		/// Scales the font size by m_ScaleRate, then by the family's line spacing over its em
		/// height for the Regular style. It returns a new pixel-unit Font that the caller owns and
		/// should dispose. A non-positive size becomes 1 pixel, since Font rejects sizes of zero or
		/// less.
		/// </summary>
		private Font GetFontInProperSize(Font source_font)
		{
			float pixel_size = (float)(this.m_ScaleRate * source_font.Size);
			if (pixel_size > 0f)
			{
				pixel_size *= source_font.FontFamily.GetLineSpacing(FontStyle.Regular) / source_font.FontFamily.GetEmHeight(FontStyle.Regular);
			}
			else
			{
				pixel_size = 1f;
			}
			return new Font(source_font.FontFamily, pixel_size, source_font.Style, GraphicsUnit.Pixel);
		}

		/// <summary>
		/// Returns the highest index whose X is strictly below stationing, scanning the whole list.
		/// A stationing exactly on a point's X stays in the previous segment, and anything at or
		/// left of the first point gets 0.
		/// </summary>
		private int GetCurrentIndexOfStationingReferencePlanePoint(float stationing)
		{
			int count = this.m_ListOfStationingReferencePlanePoints.Count;
			int result = 0;
			for (int i = 0; i < count; i++)
			{
				if (this.m_ListOfStationingReferencePlanePoints[i].X < stationing)
				{
					result = i;
				}
			}
			return result;
		}

		/// <summary>
		/// Exact float equality is used because added points take their X from a node's Stationing.
		/// The first point is skipped, so only datum changes after the start count.
		/// </summary>
		private bool IsThereChangeOfStationingReferencePlanePoint(float stationing)
		{
			int count = this.m_ListOfStationingReferencePlanePoints.Count;
			for (int i = 1; i < count; i++)
			{
				if (this.m_ListOfStationingReferencePlanePoints[i].X == stationing)
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Returns the upper end of a node's axis in paper units, chosen by the node type's Top
		/// setting. Grid and Link both give the reference level plus the band, clamped to
		/// the grid top.
		/// </summary>
		private PointF GetNodeAxisPositionOnPaper_Topmost(cNode node)
		{
			// Both coordinates stay 0 when the Top setting matches none of the branches.
			float mm10x = 0f;
			float mm10y = 0f;
			if (this.m_Settings.NodeTypeAxis[node.Type].Top == eAxisPosition.Grid)
			{
				int currentIndexOfStationingReferencePlanePoint = this.GetCurrentIndexOfStationingReferencePlanePoint(node.Stationing);
				float band_top = this.m_ListOfStationingReferencePlanePoints[currentIndexOfStationingReferencePlanePoint].Y + this.m_MaxHeightByTables;
				if (band_top > this.m_GridRect.Top)
				{
					band_top = this.m_GridRect.Top;
				}
				this.RecalculateMetersTo10MM(node.Stationing, band_top, ref mm10x, ref mm10y);
			}
			else if (this.m_Settings.NodeTypeAxis[node.Type].Top == eAxisPosition.Link)
			{
				int currentIndexOfStationingReferencePlanePoint = this.GetCurrentIndexOfStationingReferencePlanePoint(node.Stationing);
				float band_top = this.m_ListOfStationingReferencePlanePoints[currentIndexOfStationingReferencePlanePoint].Y + this.m_MaxHeightByTables;
				if (band_top > this.m_GridRect.Top)
				{
					band_top = this.m_GridRect.Top;
				}
				this.RecalculateMetersTo10MM(node.Stationing, band_top, ref mm10x, ref mm10y);
			}
			else
			{
				if (this.m_Settings.NodeTypeAxis[node.Type].Top == eAxisPosition.Z)
				{
					// Crossing nodes place the axis top at Z plus DepthOrHeight; other nodes place
					// it at Z.
					if (node.Type != eNodeType.Crossing)
					{
						this.RecalculateMetersTo10MM(node.Stationing, node.Z, ref mm10x, ref mm10y);
					}
					else
					{
						this.RecalculateMetersTo10MM(node.Stationing, node.Z + node.DepthOrHeight, ref mm10x, ref mm10y);
					}
				}
				else
				{
					if (this.m_Settings.NodeTypeAxis[node.Type].Top == eAxisPosition.Terrain)
					{
						float terrain = sellaTiaLPMain.GetNodeTerrain(node, this.m_LongitudinalSectionDefinition);
						this.RecalculateMetersTo10MM(node.Stationing, terrain, ref mm10x, ref mm10y);
					}
					else
					{
						if (this.m_Settings.NodeTypeAxis[node.Type].Top == eAxisPosition.Table)
						{
							// This branch keeps x from the node but replaces y with the table's
							// lower edge on paper, so y is independent of the segment datum.
							// Without a named, known table it falls back to the band top.
							if (this.m_Settings.NodeTypeAxis[node.Type].TopTableName.Length > 0 && this.m_Def_NodeTables.ContainsKey(this.m_Settings.NodeTypeAxis[node.Type].TopTableName))
							{
								this.RecalculateMetersTo10MM(node.Stationing, node.Z, ref mm10x, ref mm10y);
								mm10y = this.m_Settings.PageEdgeToZero.Y + (float)this.m_Def_NodeTables[this.m_Settings.NodeTypeAxis[node.Type].TopTableName].DisplayPosition - this.m_Def_NodeTables[this.m_Settings.NodeTypeAxis[node.Type].TopTableName].DisplayHeight;
							}
							else
							{
								int currentIndexOfStationingReferencePlanePoint = this.GetCurrentIndexOfStationingReferencePlanePoint(node.Stationing);
								float band_top = this.m_ListOfStationingReferencePlanePoints[currentIndexOfStationingReferencePlanePoint].Y + this.m_MaxHeightByTables;
								if (band_top > this.m_GridRect.Top)
								{
									band_top = this.m_GridRect.Top;
								}
								this.RecalculateMetersTo10MM(node.Stationing, band_top, ref mm10x, ref mm10y);
							}
						}
					}
				}
			}
			// Only a positive AddDistance shifts the result, and it is added after every branch,
			// including the table case.
			if (this.m_Settings.NodeTypeAxis[node.Type].AddDistance > 0)
			{
				mm10y += this.m_Settings.NodeTypeAxis[node.Type].AddDistance;
			}
			return new PointF(mm10x, mm10y);
		}

		/// <summary>
		/// Grid and Link both give the segment datum itself, Z gives node.Z, and Table gives the
		/// table's DisplayPosition plus the page offset. A missing table falls back to the band
		/// top, and an unmatched setting leaves (0, 0). No AddDistance is applied here.
		/// </summary>
		private PointF GetNodeAxisPositionOnPaper_Lowest(cNode node)
		{
			float mm10x = 0f;
			float mm10y = 0f;
			if (this.m_Settings.NodeTypeAxis[node.Type].Bottom == eAxisPosition.Grid)
			{
				int currentIndexOfStationingReferencePlanePoint = this.GetCurrentIndexOfStationingReferencePlanePoint(node.Stationing);
				this.RecalculateMetersTo10MM(node.Stationing, this.m_ListOfStationingReferencePlanePoints[currentIndexOfStationingReferencePlanePoint].Y, ref mm10x, ref mm10y);
			}
			else if (this.m_Settings.NodeTypeAxis[node.Type].Bottom == eAxisPosition.Link)
			{
				int currentIndexOfStationingReferencePlanePoint = this.GetCurrentIndexOfStationingReferencePlanePoint(node.Stationing);
				this.RecalculateMetersTo10MM(node.Stationing, this.m_ListOfStationingReferencePlanePoints[currentIndexOfStationingReferencePlanePoint].Y, ref mm10x, ref mm10y);
			}
			else if (this.m_Settings.NodeTypeAxis[node.Type].Bottom == eAxisPosition.Z)
			{
				this.RecalculateMetersTo10MM(node.Stationing, node.Z, ref mm10x, ref mm10y);
			}
			else if (this.m_Settings.NodeTypeAxis[node.Type].Bottom == eAxisPosition.Table)
			{
				if (this.m_Settings.NodeTypeAxis[node.Type].BottomTableName.Length > 0 && this.m_Def_NodeTables.ContainsKey(this.m_Settings.NodeTypeAxis[node.Type].BottomTableName))
				{
					this.RecalculateMetersTo10MM(node.Stationing, node.Z, ref mm10x, ref mm10y);
					mm10y = this.m_Settings.PageEdgeToZero.Y + (float)this.m_Def_NodeTables[this.m_Settings.NodeTypeAxis[node.Type].BottomTableName].DisplayPosition;
				}
				else
				{
					int currentIndexOfStationingReferencePlanePoint = this.GetCurrentIndexOfStationingReferencePlanePoint(node.Stationing);
					float band_top = this.m_ListOfStationingReferencePlanePoints[currentIndexOfStationingReferencePlanePoint].Y + this.m_MaxHeightByTables;
					if (band_top > this.m_GridRect.Top)
					{
						band_top = this.m_GridRect.Top;
					}
					this.RecalculateMetersTo10MM(node.Stationing, band_top, ref mm10x, ref mm10y);
				}
			}
			return new PointF(mm10x, mm10y);
		}

		/// <summary>
		/// Hit-tests pt in stationing and elevation in a fixed order and returns the first match.
		/// The order is: node shapes of every link's end node and of the last link's start node;
		/// vertical strips two units wide at those nodes; then terrain, connected object and
		/// crossing nodes. It returns null when nothing matches.
		/// </summary>
		private cNode GetNodeByPoint(PointF pt)
		{
			int count = this.m_LongitudinalSectionDefinition.Count;
			if (count > 0)
			{
				PointF[] corners = new PointF[2];
				for (int i = 0; i < count; i++)
				{
					if (this.m_LongitudinalSectionDefinition[i].EndNode.Region != null && this.m_LongitudinalSectionDefinition[i].EndNode.Region.Count > 0)
					{
						// Region[1] and Region[5] serve as opposite corners; cross-section shapes
						// are widened by 0.5 on each side before testing.
						if (this.m_LongitudinalSectionDefinition[i].EndNode.Shape == eShape.CrossSection)
						{
							corners[0] = this.m_LongitudinalSectionDefinition[i].EndNode.Region[1];
							corners[0].X -= 0.5f;
							corners[1] = this.m_LongitudinalSectionDefinition[i].EndNode.Region[5];
							corners[1].X += 0.5f;
							if (sellaTiaLPMain.PointInRectBounds(corners[0], corners[1], pt))
							{
								return this.m_LongitudinalSectionDefinition[i].EndNode;
							}
						}
						else
						{
							if (sellaTiaLPMain.PointInRectBounds(this.m_LongitudinalSectionDefinition[i].EndNode.Region[1], this.m_LongitudinalSectionDefinition[i].EndNode.Region[5], pt))
							{
								return this.m_LongitudinalSectionDefinition[i].EndNode;
							}
						}
					}
				}
				// The last link's start node is checked separately, since the loop covers only end
				// nodes.
				if (this.m_LongitudinalSectionDefinition[count - 1].StartNode.Region != null && this.m_LongitudinalSectionDefinition[count - 1].StartNode.Region.Count > 0)
				{
					if (this.m_LongitudinalSectionDefinition[count - 1].StartNode.Shape == eShape.CrossSection)
					{
						corners[0] = this.m_LongitudinalSectionDefinition[count - 1].StartNode.Region[1];
						corners[0].X -= 0.5f;
						corners[1] = this.m_LongitudinalSectionDefinition[count - 1].StartNode.Region[5];
						corners[1].X += 0.5f;
						if (sellaTiaLPMain.PointInRectBounds(corners[0], corners[1], pt))
						{
							return this.m_LongitudinalSectionDefinition[count - 1].StartNode;
						}
					}
					else
					{
						if (sellaTiaLPMain.PointInRectBounds(this.m_LongitudinalSectionDefinition[count - 1].StartNode.Region[1], this.m_LongitudinalSectionDefinition[count - 1].StartNode.Region[5], pt))
						{
							return this.m_LongitudinalSectionDefinition[count - 1].StartNode;
						}
					}
				}
				// The strip spans the whole grid height, so a point anywhere within ±1 of a node's
				// stationing selects that node.
				corners[0].Y = this.m_GridRect.Top;
				corners[1].Y = this.m_GridRect.Bottom;
				for (int j = 0; j < count; j++)
				{
					corners[0].X = this.m_LongitudinalSectionDefinition[j].EndNode.Stationing - 1f;
					corners[1].X = this.m_LongitudinalSectionDefinition[j].EndNode.Stationing + 1f;
					if (sellaTiaLPMain.PointInRectBounds(corners[0], corners[1], pt))
					{
						return this.m_LongitudinalSectionDefinition[j].EndNode;
					}
				}
				corners[0].X = this.m_LongitudinalSectionDefinition[count - 1].StartNode.Stationing - 1f;
				corners[1].X = this.m_LongitudinalSectionDefinition[count - 1].StartNode.Stationing + 1f;
				if (sellaTiaLPMain.PointInRectBounds(corners[0], corners[1], pt))
				{
					return this.m_LongitudinalSectionDefinition[count - 1].StartNode;
				}
			}
			cNode nodeByPoint_Terrain = this.GetNodeByPoint_Terrain(pt);
			if (nodeByPoint_Terrain != null)
			{
				return nodeByPoint_Terrain;
			}
			cNode nodeByPoint_ConnectedObject = this.GetNodeByPoint_ConnectedObject(pt);
			if (nodeByPoint_ConnectedObject != null)
			{
				return nodeByPoint_ConnectedObject;
			}
			cNode nodeByPoint_Crossing = this.GetNodeByPoint_Crossing(pt);
			if (nodeByPoint_Crossing != null)
			{
				return nodeByPoint_Crossing;
			}
			return null;
		}

		private cNode GetNodeByPoint_Terrain(PointF pt)
		{
			int count = this.m_ListOfNodes.Count;
			PointF[] corners = new PointF[2];
			corners[0].Y = this.m_GridRect.Top;
			corners[1].Y = this.m_GridRect.Bottom;
			for (int i = 0; i < count; i++)
			{
				if (this.m_ListOfNodes[i].Type == eNodeType.Terrain)
				{
					corners[0].X = this.m_ListOfNodes[i].Stationing - 1f;
					corners[1].X = this.m_ListOfNodes[i].Stationing + 1f;
					if (sellaTiaLPMain.PointInRectBounds(corners[0], corners[1], pt))
					{
						return this.m_ListOfNodes[i];
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Every crossing's drawn region, Region[0] to Region[2], is checked before any strip test,
		/// so a shape hit wins over a nearby crossing's strip.
		/// </summary>
		private cNode GetNodeByPoint_Crossing(PointF pt)
		{
			int count = this.m_ListOfNodes.Count;
			for (int i = 0; i < count; i++)
			{
				if (this.m_ListOfNodes[i].Type == eNodeType.Crossing && this.m_ListOfNodes[i].Region != null && this.m_ListOfNodes[i].Region.Count > 3 && sellaTiaLPMain.PointInRectBounds(this.m_ListOfNodes[i].Region[0], this.m_ListOfNodes[i].Region[2], pt))
				{
					return this.m_ListOfNodes[i];
				}
			}
			PointF[] corners = new PointF[2];
			corners[0].Y = this.m_GridRect.Top;
			corners[1].Y = this.m_GridRect.Bottom;
			for (int j = 0; j < count; j++)
			{
				if (this.m_ListOfNodes[j].Type == eNodeType.Crossing)
				{
					corners[0].X = this.m_ListOfNodes[j].Stationing - 1f;
					corners[1].X = this.m_ListOfNodes[j].Stationing + 1f;
					if (sellaTiaLPMain.PointInRectBounds(corners[0], corners[1], pt))
					{
						return this.m_ListOfNodes[j];
					}
				}
			}
			return null;
		}

		private cNode GetNodeByPoint_ConnectedObject(PointF pt)
		{
			int count = this.m_ListOfNodes.Count;
			PointF[] corners = new PointF[2];
			corners[0].Y = this.m_GridRect.Top;
			corners[1].Y = this.m_GridRect.Bottom;
			for (int i = 0; i < count; i++)
			{
				if (this.m_ListOfNodes[i].Type == eNodeType.ConnectedObject)
				{
					corners[0].X = this.m_ListOfNodes[i].Stationing - 1f;
					corners[1].X = this.m_ListOfNodes[i].Stationing + 1f;
					if (sellaTiaLPMain.PointInRectBounds(corners[0], corners[1], pt))
					{
						return this.m_ListOfNodes[i];
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Returns the first link, in list order, whose region polyline contains pt, or null.
		/// </summary>
		private cLink GetLinkByPoint(PointF pt)
		{
			int count = this.m_LongitudinalSectionDefinition.Count;
			for (int i = 0; i < count; i++)
			{
				if (sellaTiaLPMain.PointInPolygon(this.m_LongitudinalSectionDefinition[i].GetRegionPolyline(), pt))
				{
					return this.m_LongitudinalSectionDefinition[i];
				}
			}
			return null;
		}

		/// <summary>
		/// Only Form and PictureBox senders are handled; any other sender is ignored.
		/// </summary>
		private void InvalidateSender(object sender)
		{
			if (sender is Form)
			{
				((Form)sender).Invalidate();
			}
			else
			{
				if (sender is PictureBox)
				{
					((PictureBox)sender).Invalidate();
				}
			}
		}

		/// <summary>
		/// As with invalidation, senders other than Form or PictureBox are ignored.
		/// </summary>
		private void FocusToSender(object sender)
		{
			if (sender is Form)
			{
				((Form)sender).Focus();
			}
			else
			{
				if (sender is PictureBox)
				{
					((PictureBox)sender).Focus();
				}
			}
		}

		/// <summary>
		/// Returns null for senders other than Form or PictureBox; the caller owns the returned
		/// Graphics and must dispose it.
		/// </summary>
		private Graphics CreateGraphicFromSender(object sender)
		{
			if (sender is Form)
			{
				return ((Form)sender).CreateGraphics();
			}
			if (sender is PictureBox)
			{
				return ((PictureBox)sender).CreateGraphics();
			}
			return null;
		}

		/// <summary>
		/// "n2" formats with two decimals and group separators in the current culture.
		/// Cross-section nodes show Region[0].Y and Region[1].Y; other plain nodes show Z and Z
		/// minus DepthOrHeight.
		/// </summary>
		private string GetInfo_Node(cNode node)
		{
			if (node.Type == eNodeType.Node)
			{
				if (node.Shape == eShape.CrossSection)
				{
					return string.Concat(new string[]
					{
						node.Name,
						" (",
						node.Z.ToString("n2"),
						") - ",
						node.Region[0].Y.ToString("n2"),
						" / ",
						node.Region[1].Y.ToString("n2"),
						" m n.m."
					});
				}
				return string.Concat(new string[]
				{
					node.Name,
					" (",
					node.Description,
					") - ",
					node.Z.ToString("n2"),
					" / ",
					(node.Z - node.DepthOrHeight).ToString("n2"),
					" m n.m."
				});
			}
			else if (node.Type == eNodeType.Terrain)
			{
				return node.Z.ToString("n2") + "m n.m.";
			}
			else if (node.Type == eNodeType.ConnectedObject)
			{
				return string.Concat(new string[]
				{
					node.Name,
					" (",
					node.Description,
					") - ",
					node.ConnectedObjectType.ToString()
				});
			}
			else
			{
				if (node.Type == eNodeType.Crossing)
				{
					if (node.Shape == eShape.Circle)
					{
						// The DN figure is DepthOrHeight times 1000, truncated, so 0.3 gives 300.
						return string.Concat(new string[]
						{
							node.Name,
							" (",
							node.Description,
							") - DN",
							((int)(node.DepthOrHeight * 1000f)).ToString(),
							", ",
							node.Z.ToString("n2"),
							" m n.m."
						});
					}
					return string.Concat(new string[]
					{
						node.Name,
						" (",
						node.Description,
						") - ",
						node.Width.ToString(),
						"/",
						node.DepthOrHeight.ToString(),
						" m, ",
						node.Z.ToString("n2"),
						" m n.m."
					});
				}
				return node.Name + " (" + node.Description + ")";
			}
		}

		/// <summary>
		/// Length is start stationing minus end stationing. Slope is the drop between the inverts,
		/// Z minus depth at each end, per unit length in per mille. For example, start 101 − 1 =
		/// 100, end 100.5 − 1 = 99.5 and length 100 give 5.00. A zero length yields infinity or NaN
		/// from float division rather than an exception.
		/// </summary>
		private string GetInfo_Link(cLink link)
		{
			float length = link.StartNode.Stationing - link.EndNode.Stationing;
			float slope = link.StartNode.Z - link.StartDepth - (link.EndNode.Z - link.EndDepth);
			slope = 1000f * (slope / length);
			if (link.Type == eLinkType.Reach)
			{
				return string.Concat(new string[]
				{
					link.Name,
					" - L = ",
					length.ToString("n2"),
					" m, i = ",
					slope.ToString("n2"),
					" ‰"
				});
			}
			return string.Concat(new string[]
			{
				link.Name,
				" - H = ",
				link.DuctHeight.ToString(),
				" m, L = ",
				length.ToString("n2"),
				" m, i = ",
				slope.ToString("n2"),
				" ‰"
			});
		}

		/// <summary>
		/// Draws the page outline from the paper origin to PageSize and a dotted margin box inset
		/// by PageMargins, both converted through RecalculateUnitsToPixels, so y grows upward on
		/// paper.
		/// </summary>
		private void DrawPageEdgesAndMargins(Graphics g)
		{
			if (this.m_Settings.PageShow)
			{
				int left = 0;
				int top = 0;
				int right = 0;
				int bottom = 0;
				this.RecalculateUnitsToPixels(0f, this.m_Settings.PageSize.Height, ref left, ref top);
				this.RecalculateUnitsToPixels(this.m_Settings.PageSize.Width, 0f, ref right, ref bottom);
				g.DrawRectangle(this.m_StandardPen, left, top, right - left, bottom - top);
				this.RecalculateUnitsToPixels(this.m_Settings.PageMargins.Width, this.m_Settings.PageSize.Height - this.m_Settings.PageMargins.Height, ref left, ref top);
				this.RecalculateUnitsToPixels(this.m_Settings.PageSize.Width - this.m_Settings.PageMargins.Width, this.m_Settings.PageMargins.Height, ref right, ref bottom);
				// The shared pen's dash style is switched for the margin box and restored
				// afterwards, so later drawing with m_StandardPen is unaffected.
				DashStyle dashStyle = this.m_StandardPen.DashStyle;
				this.m_StandardPen.DashStyle = DashStyle.Dot;
				g.DrawRectangle(this.m_StandardPen, left, top, right - left, bottom - top);
				this.m_StandardPen.DashStyle = dashStyle;
			}
		}
	}
}
