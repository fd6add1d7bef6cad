/*
 * Builds a long profile from an ordered list of pipe features and draws it in a window.
 * OpenLongProf walks the list once and fills the node and crossing lists with stationing and
 * levels. It then sets the world extent _mExtent and asks the picture box to repaint. picPic_Paint
 * and picPic_MouseMove only read those lists, and both map between world units and pixels through
 * the same margin and extent. RefreshData reruns the build on the stored copy of the list, so
 * attribute changes appear only after it is called.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using sellaTia.TypeLib;

namespace sellaTia.Brararex.Voda
{
    /// <summary>
    /// Long profile of a run of pipes drawn by the plug-in itself (LongProfVersion 5; version 6 is
    /// unEdObvebexLongProfDLL). Stationing is 0 at the downstream node of the first pipe, and each
    /// later node is the upstream node of the pipe before it. Terrain is drawn green, the pipe at the
    /// node elevations black, the pressure level blue and the crossings violet; the status bar tells
    /// of the node, pipe or crossing under the mouse.
    /// </summary>
    public class unEdObvebexLongProf : Form
    {
        /// <summary>
        /// A node of the run; levels that are not set are NaN and are not drawn.
        /// </summary>
        private struct structLongProfNode
        {
            /// <summary>
            /// Distance along the run, summed from the pipe lengths.
            /// </summary>
            public float stationing;
            /// <summary>
            /// Null when the attribute lookup gives no node; its levels then stay NaN and no name
            /// is drawn.
            /// </summary>
            public IFeature feature;
            public double terrain;
            public double elevation;
            public double pressure;
        }
        /// <summary>
        /// crossing_point_index indexes unEdObvebexMain.ListOfCrossingPoints.
        /// </summary>
        private struct structCrossing
        {
            public int crossing_point_index;
            public float stationing;
        }

        /// <summary>
        /// Entry i is the pipe between _mNodes[i] and _mNodes[i + 1], and picPic_MouseMove relies
        /// on that pairing.
        /// </summary>
        private List<IFeature> _mListOfUsek;
        /// <summary>
        /// After OpenLongProf it holds one more entry than there are pipes.
        /// </summary>
        private readonly List<structLongProfNode> _mNodes = new List<structLongProfNode>();
        private readonly List<structCrossing> _mCrossing = new List<structCrossing>();
        // world extent of the drawing (stationing, elevation)
        private RectangleF _mExtent;
        private readonly Font _mTextFont;
        /// <summary>
        /// Blank border in pixels on every side of the plot, which leaves room for names above the
        /// axes and stationing below them.
        /// </summary>
        private const int Margin_px = 40;

        private PictureBox picPic;
        private StatusStrip sStrip;
        private ToolStripStatusLabel stationing;
        private ToolStripStatusLabel status;

        public unEdObvebexLongProf()
        {
            InitializeComponent();
            // The size 10 is in pixels, not points.
            _mTextFont = new Font(unEdObvebexMain.LongProfFont, 10, GraphicsUnit.Pixel);
        }

        private void unEdObvebexLongProf_Load(object sender, EventArgs e)
        {
            // The title set by the caller is kept over the translated caption.
            string title = this.Text;
            unEdObvebexMain.UpdateLanguageOfForm(this);
            this.Text = title;
        }

        /// <summary>
        /// Does nothing until OpenLongProf has been given pipes.
        /// </summary>
        public void RefreshData()
        {
            if (_mListOfUsek != null && _mListOfUsek.Count > 0)
                OpenLongProf(_mListOfUsek);
        }

        /// <summary>
        /// Each call replaces the previous profile completely.
        /// </summary>
        public void OpenLongProf(List<IFeature> ListOfUsek)
        {
            try
            {
                _mNodes.Clear();
                _mCrossing.Clear();
                // ToList makes a new list, so later changes to the caller's list do not alter the
                // profile.
                _mListOfUsek = ListOfUsek.ToList();

                float stationing = 0f;
                for (int i = 0; i < _mListOfUsek.Count; i++)
                {
                    // The first node is added only here; every other node is the upstream end of a
                    // pipe, so a node shared by two pipes is added once.
                    if (i == 0)
                        _mNodes.Add(GetNode(sellaTiaObvebexAttributes.GetPipeDownstreamNode(_mListOfUsek[i]), stationing));

                    // Pumps have no length of their own: their line is measured.
                    double length = string.Equals(_mListOfUsek[i].Parent.Name, "v_potrubi") ? sellaTiaObvebexAttributes.GetPipeLength(_mListOfUsek[i]) : unEdObvebexMain.LengthOfPolyline(_mListOfUsek[i].GraphicObject.Vertexes);
                    // A length equal to int.MaxValue is taken as unknown and replaced by 10, so
                    // the stationing still advances.
                    if (length == int.MaxValue) length = 10;
                    stationing += (float)length;
                    _mNodes.Add(GetNode(sellaTiaObvebexAttributes.GetPipeUpstreamNode(_mListOfUsek[i]), stationing));

                    // The crossing distance is measured from the pipe's first vertex, its upstream end.
                    List<int> listOfIndex = unEdObvebexMain.GetIndexesOfCrossingPointsOnLine(_mListOfUsek[i]);
                    if (listOfIndex != null)
                        foreach (int index in listOfIndex)
                            _mCrossing.Add(new structCrossing { crossing_point_index = index, stationing = stationing - unEdObvebexMain.ListOfCrossingPoints[index].system_feature_distance });
                }

                // Levels from every node and crossing decide the vertical extent; NaN values are
                // dropped, and DefaultIfEmpty(0) keeps Min and Max from throwing when no levels
                // exist.
                IEnumerable<double> levels = _mNodes.SelectMany(n => new[] { n.terrain, n.elevation, n.pressure })
                    .Concat(_mCrossing.Select(c => unEdObvebexMain.ListOfCrossingPoints[c.crossing_point_index].point.Z))
                    .Where(h => !double.IsNaN(h)).DefaultIfEmpty(0);
                float min = (float)levels.Min(), max = (float)levels.Max();
                if (max - min < 1) max = min + 1;
                _mExtent = RectangleF.FromLTRB(0, min, Math.Max(stationing, 1), max);
                picPic.Invalidate();
            }
            catch (Exception ex)
            {
                // The error is logged and not rethrown, so the lists may be left partly filled.
                unEdObvebexMain.GlobalWriteError("unEdObvebexLongProf:OpenLongProf", ex);
            }
        }

        /// <summary>
        /// Levels of a node of v_uzel or a tank of v_nadrz; the pressure level of a node is the report
        /// value, else the simulation maximum, that of a tank its total head.
        /// </summary>
        private structLongProfNode GetNode(IFeature uzel, float stationing)
        {
            // Every level starts as NaN and stays so when the node is null.
            structLongProfNode node = new structLongProfNode { stationing = stationing, feature = uzel, terrain = double.NaN, elevation = double.NaN, pressure = double.NaN };
            if (uzel == null) return node;
            node.terrain = sellaTiaObvebexAttributes.GetNodeTerrain(uzel);
            node.elevation = sellaTiaObvebexAttributes.GetNodeElevation(uzel);
            if (string.Equals(uzel.Parent.Name, "v_nadrz"))
                node.pressure = sellaTiaObvebexAttributes.GetTankTotalHead(uzel);
            else
            {
                node.pressure = sellaTiaObvebexAttributes.GetNodePressureLevel_Report(uzel);
                // The simulation maximum is used only when the report value is int.MaxValue.
                if (node.pressure == int.MaxValue) node.pressure = sellaTiaObvebexAttributes.GetNodePressureLevel_SimulationMax(uzel);
            }
            // int.MaxValue marks a missing level, and it becomes NaN so that DrawLevel and the
            // extent skip it.
            if (node.terrain == int.MaxValue) node.terrain = double.NaN;
            if (node.elevation == int.MaxValue) node.elevation = double.NaN;
            if (node.pressure == int.MaxValue) node.pressure = double.NaN;
            return node;
        }

        private PointF UnitsToPixels(double x, double y)
        {
            // With an extent 200 wide and a box 480 wide, 400 pixels are usable, so x = 50 maps to
            // 40 + 50 * 400 / 200 = 140.
            return new PointF(Margin_px + (float)((x - _mExtent.Left) * (picPic.Width - 2 * Margin_px) / _mExtent.Width),
                              picPic.Height - Margin_px - (float)((y - _mExtent.Top) * (picPic.Height - 2 * Margin_px) / _mExtent.Height));
        }

        private void DrawLevel(Graphics g, Pen pen, Func<structLongProfNode, double> level)
        {
            // Each pair of neighbouring nodes gives one segment, and a segment is skipped when
            // either end is NaN, which leaves a gap in that line.
            for (int i = 0; i < _mNodes.Count - 1; i++)
            {
                if (!double.IsNaN(level(_mNodes[i])) && !double.IsNaN(level(_mNodes[i + 1])))
                    g.DrawLine(pen, UnitsToPixels(_mNodes[i].stationing, level(_mNodes[i])), UnitsToPixels(_mNodes[i + 1].stationing, level(_mNodes[i + 1])));
            }
        }

        private void picPic_Paint(object sender, PaintEventArgs e)
        {
            try
            {
                // Nothing is drawn before OpenLongProf has added nodes.
                if (_mNodes.Count == 0) return;
                Graphics g = e.Graphics;
                g.Clear(Color.White);
                using (Pen axesPen = new Pen(Color.Brown, 1) { DashStyle = System.Drawing.Drawing2D.DashStyle.Dot })
                {
                    // Node axes with the node name above and the stationing below.
                    foreach (structLongProfNode node in _mNodes)
                    {
                        // The highest level, _mExtent.Bottom, maps to the upper margin, so top is
                        // the upper end of the axis.
                        PointF top = UnitsToPixels(node.stationing, _mExtent.Bottom), bottom = UnitsToPixels(node.stationing, _mExtent.Top);
                        g.DrawLine(axesPen, top, bottom);
                        // The name sits half a margin above the axis.
                        g.DrawString(node.feature == null ? string.Empty : node.feature.sellaTiaID, _mTextFont, Brushes.Blue, top.X, top.Y - Margin_px / 2);
                        g.DrawString(string.Format("{0:n2}", node.stationing), _mTextFont, Brushes.Blue, bottom.X, bottom.Y + 2);
                    }
                }
                DrawLevel(g, Pens.Green, n => n.terrain);
                DrawLevel(g, Pens.Black, n => n.elevation);
                DrawLevel(g, Pens.Blue, n => n.pressure);
                foreach (structCrossing crossing in _mCrossing)
                {
                    // Each crossing is an 8 pixel circle centred on its point's Z at its
                    // stationing.
                    PointF p = UnitsToPixels(crossing.stationing, unEdObvebexMain.ListOfCrossingPoints[crossing.crossing_point_index].point.Z);
                    g.DrawEllipse(Pens.Violet, p.X - 4, p.Y - 4, 8, 8);
                }
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("unEdObvebexLongProf:picPic_Paint", ex);
            }
        }

        /// <summary>
        /// The node, crossing or pipe under the mouse, in that order, is told in the status bar.
        /// </summary>
        private void picPic_MouseMove(object sender, MouseEventArgs e)
        {
            try
            {
                if (_mNodes.Count == 0) return;
                // This reverses the x mapping of UnitsToPixels.
                float x = _mExtent.Left + (e.X - Margin_px) * _mExtent.Width / (picPic.Width - 2 * Margin_px);
                stationing.Text = string.Format("{0:n2} m", x);
                status.Text = string.Empty;

                // Both searches accept a position within 5 pixels and take the first match; the if
                // chain below then prefers a node over a crossing.
                int index = _mNodes.FindIndex(n => Math.Abs(UnitsToPixels(n.stationing, 0).X - e.X) < 5);
                int crossing = _mCrossing.FindIndex(c => Math.Abs(UnitsToPixels(c.stationing, 0).X - e.X) < 5);
                // A node with no feature falls through to the crossing and pipe cases.
                if (index > -1 && _mNodes[index].feature != null)
                {
                    IFeature uzel = _mNodes[index].feature;
                    status.Text = string.Equals(uzel.Parent.Name, "v_nadrz") ? sellaTiaObvebexAttributes.GetTankLongProfInfo(uzel) : sellaTiaObvebexAttributes.GetNodeLongProfInfo(uzel);
                }
                else if (crossing > -1)
                {
                    unEdObvebexMain.structCrossingPoint cp = unEdObvebexMain.ListOfCrossingPoints[_mCrossing[crossing].crossing_point_index];
                    status.Text = string.Format("{0} ({1:n2})", cp.description, cp.point.Z);
                }
                else
                {
                    // The first node from index 1 at or beyond x, minus one, is the pipe under the
                    // mouse; with stations 0, 100 and 250, x = 130 finds node 2 and gives pipe 1,
                    // and x beyond the last station gives -2, so no text is shown.
                    index = _mNodes.FindIndex(1, n => n.stationing >= x) - 1;
                    if (index > -1 && x >= 0)
                        status.Text = string.Equals(_mListOfUsek[index].Parent.Name, "v_potrubi") ? sellaTiaObvebexAttributes.GetPipeLongProfInfo(_mListOfUsek[index]) : sellaTiaObvebexAttributes.GetPumpLongProfInfo(_mListOfUsek[index]);
                }
            }
            catch (Exception ex)
            {
                unEdObvebexMain.GlobalWriteError("unEdObvebexLongProf:picPic_MouseMove", ex);
            }
        }

        #region " Designer"
        /// <summary>
        /// The picture box fills the form above the status strip, and Resize repaints it because
        /// the pixel mapping depends on the box size; the stationing label keeps a fixed 100 pixel
        /// width while status takes the rest.
        /// </summary>
        private void InitializeComponent()
        {
            picPic = new PictureBox();
            sStrip = new StatusStrip();
            stationing = new ToolStripStatusLabel();
            status = new ToolStripStatusLabel();
            ((System.ComponentModel.ISupportInitialize)picPic).BeginInit();
            sStrip.SuspendLayout();
            SuspendLayout();

            picPic.BackColor = Color.White;
            picPic.Dock = DockStyle.Fill;
            picPic.Name = "picPic";
            picPic.Paint += picPic_Paint;
            picPic.MouseMove += picPic_MouseMove;
            picPic.Resize += (sender, e) => picPic.Invalidate();

            sStrip.Items.AddRange(new ToolStripItem[] { stationing, status });
            sStrip.Name = "sStrip";
            stationing.Name = "stationing";
            stationing.AutoSize = false;
            stationing.Width = 100;
            status.Name = "status";
            status.Spring = true;
            status.TextAlign = ContentAlignment.MiddleLeft;

            ClientSize = new Size(800, 400);
            Controls.Add(picPic);
            Controls.Add(sStrip);
            Name = "unEdObvebexLongProf";
            Text = "unEdObvebexLongProf";
            Load += unEdObvebexLongProf_Load;
            ((System.ComponentModel.ISupportInitialize)picPic).EndInit();
            sStrip.ResumeLayout(false);
            sStrip.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }
        #endregion
    }
}
