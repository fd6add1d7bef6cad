/*
 * Shows the vertexes of a cross-section feature as X/Z rows in a grid and as a chart, and lets the
 * user edit, paste or delete rows before confirming. CrossSection must be set before the form
 * loads: on load, FillGridByCrossSetionData reads the feature into _mX and _mZ and fills the grid,
 * and FillGraphByCrossSectionData then draws the chart from those two arrays. Later edits go
 * through XZGrid_CellValueChanged, which parses the grid back into the arrays and redraws.
 * _mIsFillingGrid is the shared flag that stops the handler from firing while the code itself
 * writes many cells. OK calls UpdateCrossSectionByData and then closes with DialogResult.OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Linq;
using sellaTia.TypeLib;

namespace sellaTia.Brararex.Welratia
{
    public partial class sellaTiaObvebexUpdateCrossSection : Form
    {
        /// <summary>
        /// Příčný profil
        /// </summary>
        private IFeature _mCrossSection = null;

        /// <summary>
        /// Pole s výškami dna
        /// </summary>
        private float[] _mZ = null;

        /// <summary>
        /// Pole se staničením
        /// </summary>
        private float[] _mX = null;

        /// <summary>
        /// Je aktivní plnění tabulky se souřadnicemi?
        /// </summary>
        private bool _mIsFillingGrid;

        public sellaTiaObvebexUpdateCrossSection() {
            InitializeComponent();
        }

        /// <summary>
        /// Příčný profil
        /// </summary>
        public IFeature CrossSection {
            get {
                return _mCrossSection;
            }
            set {
                this._mCrossSection = value;
                // The window title is the localized cross-section text followed by the feature's
                // sellaTiaID, or the text alone when the feature is null.
                if (this._mCrossSection != null) {
                    this.Text = sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.cross_section") + " " + this._mCrossSection.sellaTiaID;
                } else {
                    this.Text = sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.cross_section");
                }
            }
        }

        /// <summary>
        /// Načtení okna
        /// </summary>
        private void sellaTiaObvebexUpdateCrossSection_Load(object sender, EventArgs e) {
            // do formulari pridam styckniky
            this.cbStartJunction.Checked = true;
            // All three junction boxes are forced checked and disabled, so the user sees them but
            // cannot change them.
            this.cbStartJunction.Enabled = false;

            this.cbReachJunction.Checked = true;
            this.cbReachJunction.Enabled = false;

            this.cbEndJunction.Checked = true;
            this.cbEndJunction.Enabled = false;
            // Grid filling must come first because it is what fills _mX and _mZ for the chart;
            // with no feature or no vertexes, _mX stays null and the chart step does nothing.
            this.FillGridByCrossSetionData();
            this.FillGraphByCrossSectionData();
        }

        /// <summary>
        /// Storno
        /// </summary>
        private void bCancel_Click(object sender, EventArgs e) {
            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// OK
        /// </summary>
        private void bApply_Click(object sender, EventArgs e) {
            // The data step runs before Close so it still works on the arrays and grid of the open
            // form.
            this.UpdateCrossSectionByData();
            this.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.Close();
        }

        /// <summary>
        /// Poté co je editována buňka
        /// </summary>
        private void XZGrid_CellValueChanged(object sender, DataGridViewCellEventArgs e) {
            // The event arguments are never read, so KeyUp can call this handler directly with
            // dummy arguments to force one refresh.
            if (!this._mIsFillingGrid) {
                this.GetCrossSectionDataFromGrid();
                this.FillGraphByCrossSectionData();
            }
        }

        /// <summary>
        /// Je stisknuta klávesa
        /// </summary>
        private void XZGrid_KeyUp(object sender, KeyEventArgs e) {
            if (e.KeyCode == Keys.C && e.Control) { // kopirovani
                // zkopiruji data z gridu do schranky
                sellaTiaObvebexMain.DataGridViewCopyData(this.XZGrid);
            } else if (e.KeyCode == Keys.V && e.Control) { // vlozeni
                // vlozim data z clipboardu do gridu
                this._mIsFillingGrid = true;
                // The flag is raised around the paste so that each pasted cell does not trigger a
                // parse and redraw; the direct call two lines below then refreshes once for the
                // whole paste.
                sellaTiaObvebexMain.DataGridViewPasteData(ref this.XZGrid, true);
                this._mIsFillingGrid = false;
                this.XZGrid_CellValueChanged(sender, new DataGridViewCellEventArgs(0,0));
            } else if (e.KeyCode == Keys.Delete) { // odstraneni
                if (this.XZGrid.SelectedRows.Count > 0) {
                    // The count is taken before the loop because SelectedRows shrinks with every
                    // removal; each pass removes whichever selected row is currently last, so
                    // three selected rows take exactly three passes.
                    int _l_Cnt = this.XZGrid.SelectedRows.Count;
                    for (int Index = 0; Index < _l_Cnt; Index++) {
                        this.XZGrid.Rows.RemoveAt(this.XZGrid.SelectedRows[this.XZGrid.SelectedRows.Count - 1].Index);
                    }
                }
                // The chart refresh runs on every Delete key press, even when no row was selected.
                this.XZGrid_CellValueChanged(sender, new DataGridViewCellEventArgs(0, 0));
            }
        }

        /// <summary>
        /// Naplní grid daty z příčného profilu
        /// </summary>
        private void FillGridByCrossSetionData() {
            if (this._mCrossSection != null) {
                int _l_VertexCount = this._mCrossSection.GraphicObject.Vertexes.Count();
                if (_l_VertexCount > 0) {
                    this._mIsFillingGrid = true;
                    this._mZ = new float[_l_VertexCount];
                    this._mX = new float[_l_VertexCount];
                    // The string and integer arrays are filled by the same call as X and Z, but
                    // this form uses only X and Z.
                    string[] TrashArray = new string[_l_VertexCount];
                    int[] _l_MatIdent = new int[_l_VertexCount];
                    unEdObvebexAttributes.FillCrossSectionSpecification(this._mCrossSection, ref this._mX, ref this._mZ, ref TrashArray, ref _l_MatIdent);

                    // One grid row per vertex: X is shown as read, while Z is shown rounded to
                    // three decimals, for example 245.12349 as 245.123.
                    this.XZGrid.RowCount = _l_VertexCount;
                    for (int Index = 0; Index < _l_VertexCount; Index++) {
                        this.XZGrid["X", Index].Value = this._mX[Index];
                        this.XZGrid["z", Index].Value = Math.Round(this._mZ[Index], 3);
                    }
                }
            }
            // The flag is cleared outside the if blocks, so it ends up false on every path,
            // including a null feature or zero vertexes.
            this._mIsFillingGrid = false;
        }

        /// <summary>
        /// Naplní graf daty z příčného profilu
        /// </summary>
        private void FillGraphByCrossSectionData() {
            // _mZ is filled together with _mX, so the loops below index both with the same length;
            // the curve label uses _mCrossSection, which is set whenever _mX has come from the
            // feature.
            if (this._mX != null && this._mX.Length > 0) {
                // vyprazdnim graf
                this.XZGraph.GraphPane.CurveList.Clear();

                // ------------------------------
                // graf
                // ------------------------------
                ZedGraph.PointPairList _l_Points = new ZedGraph.PointPairList();

                // body v souradnicich x,z
                int _l_Cnt = this._mX.Length;
                // Curves were cleared just above, so each redraw replaces the profile instead of
                // stacking copies on top of it.
                for (int Index = 0; Index < _l_Cnt; Index++) {
                    _l_Points.Add(this._mX[Index], this._mZ[Index]);
                }

                // pridam linku s body do grafu
                ZedGraph.LineItem _l_Line = this.XZGraph.GraphPane.AddCurve(this._mCrossSection.sellaTiaID, _l_Points, Color.Black, ZedGraph.SymbolType.Circle);
                _l_Line.Line.Width = 2.0F;
                _l_Line.Symbol.Size = 7.0F;
                _l_Line.Symbol.Fill = new ZedGraph.Fill(Color.White);

                _l_Cnt = this._mX.Length;
                for (int Index = 0; Index < _l_Cnt; Index++) {
                    // Each point also gets a red dashed vertical line from elevation zero up to
                    // its Z, for example X=5, Z=212.4 gives a segment from (5, 0) to (5, 212.4).
                    ZedGraph.PointPairList _l_LineXZPoints = new ZedGraph.PointPairList();
                    _l_LineXZPoints.Add(this._mX[Index], 0);
                    _l_LineXZPoints.Add(this._mX[Index], this._mZ[Index]);

                    // These helper curves have empty labels, and the legend is hidden below
                    // anyway.
                    ZedGraph.LineItem _l_SolidLine = this.XZGraph.GraphPane.AddCurve("", _l_LineXZPoints, Color.Red, ZedGraph.SymbolType.None);
                    _l_SolidLine.Line.Width = 1.0F;
                    _l_SolidLine.Line.Style = System.Drawing.Drawing2D.DashStyle.Dash;
                }

                this.XZGraph.GraphPane.Title.IsVisible = false;
                this.XZGraph.GraphPane.XAxis.Title.Text = sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.distance_m");
                this.XZGraph.GraphPane.XAxis.MajorGrid.IsVisible = true;
                this.XZGraph.GraphPane.XAxis.MajorGrid.Color = Color.LightGray;
                this.XZGraph.GraphPane.YAxis.Title.Text = sellaTiaObvebexMain.sellaTiaService.GetLanguageCorrectTextOfItem("sellaTia.Brararex.Welratia.elevation_m");
                this.XZGraph.GraphPane.YAxis.MajorGrid.IsVisible = true;
                this.XZGraph.GraphPane.YAxis.MajorGrid.Color = Color.LightGray;
                this.XZGraph.GraphPane.Y2Axis.IsVisible = false;
                this.XZGraph.GraphPane.Legend.IsVisible = false;

                // Since the verticals start at zero, the automatic Y range always includes zero as
                // well as every point's elevation.
                this.XZGraph.GraphPane.YAxis.Scale.MaxAuto = true;
                this.XZGraph.GraphPane.YAxis.Scale.MinAuto = true;
                this.XZGraph.GraphPane.XAxis.Scale.MaxAuto = true;
                this.XZGraph.GraphPane.XAxis.Scale.MinAuto = true;

                // AxisChange recomputes the automatic scales from the new curves, and Invalidate
                // makes the control repaint with them.
                this.XZGraph.AxisChange();
                this.XZGraph.Invalidate();
            }
        }

        /// <summary>
        /// Načte z gridu souřadnice
        /// </summary>
        private void GetCrossSectionDataFromGrid() {
            // At least three rows are needed. With fewer rows, or with an empty cell or one whose
            // text does not parse, _mX and _mZ keep their previous contents, so the chart goes on
            // showing the earlier profile.
            if (this.XZGrid.RowCount > 2) { // alespoň tři body
                int _l_Cnt = this.XZGrid.RowCount;
                // Parsed values go into new local arrays so that a failing row can return early
                // without touching the current data.
                float[] _l_X = new float[_l_Cnt];
                float[] _l_Z = new float[_l_Cnt];

                for (int Index = 0; Index < _l_Cnt; Index++) {
                    // Values are parsed with the current culture and rounded to three decimals,
                    // for example 12.34567 becomes 12.346.
                    double _l_ValueX, _l_ValueZ;
                    if (!Double.TryParse(Convert.ToString(this.XZGrid["X", Index].Value), out _l_ValueX) || !Double.TryParse(Convert.ToString(this.XZGrid["z", Index].Value), out _l_ValueZ)) {
                        return;
                    }
                    // Rounding is done in double and only then converted to float, so the stored
                    // value is the float nearest to the three-decimal result.
                    _l_X[Index] = Convert.ToSingle(Math.Round(_l_ValueX, 3));
                    _l_Z[Index] = Convert.ToSingle(Math.Round(_l_ValueZ, 3));
                }
                // Both arrays are replaced together, only after every row has parsed, so they
                // always keep the same length.
                this._mX = _l_X;
                this._mZ = _l_Z;
            }
        }

        /// <summary>
        /// Updatuje příčný profil pomocí nově definovaných dat
        /// </summary>
        private void UpdateCrossSectionByData() {
            // This step runs only when there are at least three edited points and the feature
            // itself has at least three vertexes.
            if (this._mX != null && this._mX.Length > 2) {
                int _l_VertexCount = this._mCrossSection.GraphicObject.Vertexes.Count();
                if (_l_VertexCount > 2) {
                    // The local arrays are sized to the feature's vertex count, not to the number
                    // of rows in the grid.
                    float[] _l_Trash = new float[_l_VertexCount];
                    float[] _l_TrashZ = new float[_l_VertexCount];
                    string[] TrashArray = new string[_l_VertexCount];
                    int[] _l_MatIdent = new int[_l_VertexCount];

                    unEdObvebexAttributes.FillCrossSectionSpecification(this._mCrossSection, ref _l_Trash, ref _l_TrashZ, ref TrashArray, ref _l_MatIdent);
                }
            }
        }

    }
}
