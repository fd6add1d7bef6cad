// Stand-in for SpreadsheetGear's grid control (not served): a DataGridView that shows the active
// worksheet of its workbook (ClosedXML) and writes edited cells back to it.
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Globalization;
using System.Threading;
using System.Windows.Forms;
using ClosedXML.Excel;

namespace SpreadsheetGear.Windows.Forms
{
    public class WorkbookView : UserControl
    {
        private readonly DataGridView grid = new DataGridView();
        private readonly object sync = new object();
        private Workbook workbook = (Workbook)Factory.GetWorkbook(CultureInfo.CurrentCulture);
        private int locks;
        private string reference;
        private Font bold;

        public WorkbookView()
        {
            this.grid.Dock = DockStyle.Fill;
            this.grid.VirtualMode = true;
            this.grid.AllowUserToAddRows = false;
            this.grid.AllowUserToDeleteRows = false;
            this.grid.RowHeadersWidth = 56;
            this.grid.CellValueNeeded += this.Grid_CellValueNeeded;
            this.grid.CellValuePushed += this.Grid_CellValuePushed;
            this.grid.CellFormatting += this.Grid_CellFormatting;
            this.Controls.Add(this.grid);
            this.ShowSheet();
        }

        /// <summary>The designer's saved workbook state; the view starts with a new workbook.</summary>
        public string WorkbookSetState { get; set; }

        public IWorkbook ActiveWorkbook
        {
            get => this.workbook;
            set
            {
                this.workbook = (Workbook)value;
                this.ShowSheet();
            }
        }

        public IWorksheet ActiveWorksheet
        {
            get => this.workbook.ActiveSheet;
            set
            {
                this.workbook.ActiveSheet = (Worksheet)value;
                this.ShowSheet();
            }
        }

        /// <summary>The address (such as "$A$1:$C$9") whose first cell the view moves to.</summary>
        public string DisplayReference
        {
            set
            {
                this.reference = value;
                this.ShowSheet();
            }
        }

        /// <summary>Holds the workbook for this thread; the view shows the changes at the last ReleaseLock.</summary>
        public void GetLock()
        {
            Monitor.Enter(this.sync);
            this.locks++;
        }

        /// <summary>Releases one GetLock of this thread; without one it does nothing.</summary>
        public void ReleaseLock()
        {
            if (!Monitor.IsEntered(this.sync)) return;
            this.locks--;
            Monitor.Exit(this.sync);
            this.ShowSheet();
        }

        /// <summary>Shows the used cells of the active sheet as pages, in the widths of its columns.</summary>
        public void PrintPreview()
        {
            IXLWorksheet ws = this.workbook.ActiveSheet.Xl;
            IXLRange used = ws.RangeUsed();
            if (used == null) return;
            int lastRow = used.RangeAddress.LastAddress.RowNumber, lastColumn = used.RangeAddress.LastAddress.ColumnNumber;
            int row = 1;
            var document = new PrintDocument();
            document.DefaultPageSettings.Landscape = ws.PageSetup.PageOrientation == XLPageOrientation.Landscape;
            document.BeginPrint += (s, e) => row = 1;
            document.PrintPage += (s, e) =>
            {
                float height = this.Font.GetHeight(e.Graphics) + 4, y = e.MarginBounds.Top;
                for (; row <= lastRow && y + height <= e.MarginBounds.Bottom; row++, y += height)
                {
                    float x = e.MarginBounds.Left;
                    for (int c = 1; c <= lastColumn; c++)
                    {
                        if (ws.Column(c).IsHidden) continue;
                        float width = (float)ws.Column(c).Width * 7 + 5;
                        e.Graphics.DrawString(ws.Cell(row, c).GetFormattedString(this.workbook.Culture), this.Font, Brushes.Black, new RectangleF(x, y, width, height));
                        x += width;
                    }
                }
                e.HasMorePages = row <= lastRow;
            };
            using (var dialog = new PrintPreviewDialog())
            {
                dialog.Document = document;
                dialog.ShowDialog(this);
            }
        }

        /// <summary>Sizes the grid to the used cells of the active sheet, with one empty row and column for new entries.</summary>
        private void ShowSheet()
        {
            if (this.locks > 0) return;
            IXLWorksheet ws = this.workbook.ActiveSheet.Xl;
            IXLRange used = ws.RangeUsed();
            int rows = used == null ? 1 : used.RangeAddress.LastAddress.RowNumber + 1;
            int columns = used == null ? 1 : used.RangeAddress.LastAddress.ColumnNumber + 1;
            this.grid.ColumnCount = columns;
            for (int c = 0; c < columns; c++)
            {
                DataGridViewColumn column = this.grid.Columns[c];
                IXLColumn xlColumn = ws.Column(c + 1);
                column.HeaderText = XLHelper.GetColumnLetterFromNumber(c + 1);
                column.SortMode = DataGridViewColumnSortMode.NotSortable;
                // A column's width counts characters of about 7 pixels.
                column.Width = (int)(xlColumn.Width * 7) + 5;
                column.Visible = !xlColumn.IsHidden;
            }
            this.grid.RowCount = rows;
            for (int r = 0; r < rows; r++)
            {
                this.grid.Rows[r].HeaderCell.Value = (r + 1).ToString();
            }
            if (this.reference != null)
            {
                IXLAddress first = ws.Range(this.reference).RangeAddress.FirstAddress;
                this.reference = null;
                this.grid.CurrentCell = this.grid[first.ColumnNumber - 1, first.RowNumber - 1];
            }
            this.grid.Invalidate();
        }

        /// <summary>The text that editing starts from: the formula, or the value unformatted.</summary>
        private void Grid_CellValueNeeded(object sender, DataGridViewCellValueEventArgs e)
        {
            IXLCell cell = this.workbook.ActiveSheet.Xl.Cell(e.RowIndex + 1, e.ColumnIndex + 1);
            e.Value = cell.HasFormula ? "=" + this.workbook.Translate(cell.FormulaA1, false) : cell.Value.ToString(this.workbook.Culture);
        }

        /// <summary>Shows the value in its number format, font colour and weight.</summary>
        private void Grid_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.RowIndex < 0 || e.ColumnIndex < 0) return;
            IXLCell cell = this.workbook.ActiveSheet.Xl.Cell(e.RowIndex + 1, e.ColumnIndex + 1);
            e.Value = cell.GetFormattedString(this.workbook.Culture);
            e.FormattingApplied = true;
            IXLFont font = cell.Style.Font;
            if (font.Bold) e.CellStyle.Font = this.bold ?? (this.bold = new Font(this.grid.Font, FontStyle.Bold));
            if (font.FontColor.ColorType == XLColorType.Color) e.CellStyle.ForeColor = font.FontColor.Color;
        }

        private void Grid_CellValuePushed(object sender, DataGridViewCellValueEventArgs e)
        {
            try
            {
                this.workbook.ActiveSheet.Enter(this.workbook.ActiveSheet.Xl.Cell(e.RowIndex + 1, e.ColumnIndex + 1), e.Value);
            }
            catch (Exception ex)
            {
                MessageBox.Show(this, ex.Message);
            }
            // Formulas may now give other values, and an entry in the last row or column adds another.
            this.BeginInvoke(this.ShowSheet);
        }
    }
}
