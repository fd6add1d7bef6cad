// Stand-in for SpreadsheetGear (not served): the range members that sellaTia calls, over ClosedXML.
// Rows and columns are counted from 0, as the callers do; ClosedXML counts from 1.
using System;
using System.Data;
using System.Drawing;
using ClosedXML.Excel;
using SpreadsheetGear.Data;

namespace SpreadsheetGear.Data
{
    public enum SetDataFlags
    {
        /// <summary>The column names go into the first row, the rows below them.</summary>
        None
    }
}

namespace SpreadsheetGear
{
    public interface IRange
    {
        /// <summary>The cell at row, column of this range.</summary>
        IRange this[int row, int column] { get; }
        /// <summary>The block from row1, column1 to row2, column2 (inclusive) of this range.</summary>
        IRange this[int row1, int column1, int row2, int column2] { get; }
        int RowCount { get; }
        int ColumnCount { get; }
        IRange Columns { get; }
        IRange EntireColumn { get; }
        string Address { get; }
        /// <summary>A single value for every cell, or a two-dimensional array laid over the range.</summary>
        object Value { set; }
        string NumberFormat { set; }
        HAlign HorizontalAlignment { set; }
        VAlign VerticalAlignment { set; }
        bool WrapText { set; }
        bool Hidden { set; }
        IBorders Borders { get; }
        IFont Font { get; }
        void AutoFit();
        void CopyFromDataTable(DataTable dataTable, SetDataFlags flags);
    }

    public interface IBorders
    {
        IBorder this[BordersIndex index] { get; }
    }

    public interface IBorder
    {
        LineStyle LineStyle { set; }
        BorderWeight Weight { set; }
    }

    public interface IFont
    {
        Color Color { set; }
        bool Bold { set; }
    }

    public enum BordersIndex
    {
        EdgeLeft,
        EdgeTop,
        EdgeBottom,
        EdgeRight,
        InsideVertical,
        InsideHorizontal
    }

    // The numbers of these enums are ClosedXML's, so that a cast maps them.
    public enum LineStyle
    {
        /// <summary>
        /// Only None is defined here. SpreadsheetGear's LineStyle also has drawn styles such as
        /// Continuous.
        /// </summary>
        None = XLBorderStyleValues.None
    }

    public enum BorderWeight
    {
        /// <summary>
        /// Only Medium is defined here. SpreadsheetGear's BorderWeight also has Thin, Thick and
        /// Hairline.
        /// </summary>
        Medium = XLBorderStyleValues.Medium
    }

    public enum HAlign
    {
        Center = (int)XLAlignmentHorizontalValues.Center
    }

    public enum VAlign
    {
        Center = (int)XLAlignmentVerticalValues.Center
    }

    internal sealed class Range : IRange, IBorders, IFont
    {
        private readonly Worksheet sheet;
        private readonly int row1, column1, row2, column2;

        internal Range(Worksheet sheet, int row1, int column1, int row2, int column2)
        {
            this.sheet = sheet;
            this.row1 = row1;
            this.column1 = column1;
            this.row2 = row2;
            this.column2 = column2;
        }

        private IXLRange Xl => this.Part(0, 0, this.RowCount - 1, this.ColumnCount - 1);

        /// <summary>Whole columns are styled as columns, so that ClosedXML does not touch every cell.</summary>
        private IXLStyle Style => this.row1 == 0 && this.row2 == XLHelper.MaxRowNumber - 1
            ? this.sheet.Xl.Columns(this.column1 + 1, this.column2 + 1).Style
            : this.Xl.Style;

        private IXLRange Part(int r1, int c1, int r2, int c2)
        {
            return this.sheet.Xl.Range(this.row1 + r1 + 1, this.column1 + c1 + 1, this.row1 + r2 + 1, this.column1 + c2 + 1);
        }

        public IRange this[int row, int column] => this[row, column, row, column];

        public IRange this[int row1, int column1, int row2, int column2] =>
            new Range(this.sheet, this.row1 + row1, this.column1 + column1, this.row1 + row2, this.column1 + column2);

        public int RowCount => this.row2 - this.row1 + 1;

        public int ColumnCount => this.column2 - this.column1 + 1;

        public IRange Columns => this;

        public IRange EntireColumn => new Range(this.sheet, 0, this.column1, XLHelper.MaxRowNumber - 1, this.column2);

        public string Address => this.Xl.RangeAddress.ToStringFixed();

        public object Value
        {
            set
            {
                Array array = value as Array;
                bool block = array != null && array.Rank == 2;
                int rows = block ? Math.Min(this.RowCount, array.GetLength(0)) : this.RowCount;
                int columns = block ? Math.Min(this.ColumnCount, array.GetLength(1)) : this.ColumnCount;
                for (int r = 0; r < rows; r++)
                {
                    for (int c = 0; c < columns; c++)
                    {
                        this.sheet.Enter(this.sheet.Xl.Cell(this.row1 + r + 1, this.column1 + c + 1), block ? array.GetValue(r, c) : value);
                    }
                }
            }
        }

        public string NumberFormat
        {
            set => this.Style.NumberFormat.Format = value;
        }

        public HAlign HorizontalAlignment
        {
            set => this.Style.Alignment.Horizontal = (XLAlignmentHorizontalValues)value;
        }

        public VAlign VerticalAlignment
        {
            set => this.Style.Alignment.Vertical = (XLAlignmentVerticalValues)value;
        }

        public bool WrapText
        {
            set => this.Style.Alignment.WrapText = value;
        }

        /// <summary>Hides or shows the columns of the range.</summary>
        public bool Hidden
        {
            set
            {
                IXLColumns columns = this.sheet.Xl.Columns(this.column1 + 1, this.column2 + 1);
                if (value) columns.Hide(); else columns.Unhide();
            }
        }

        public IBorders Borders => this;

        public IFont Font => this;

        /// <summary>Widens the columns to the text of this range's rows.</summary>
        public void AutoFit()
        {
            this.sheet.Xl.Columns(this.column1 + 1, this.column2 + 1).AdjustToContents(this.row1 + 1, this.row2 + 1);
        }

        /// <summary>
        /// The flags argument is never read, so the column names always go into the first row with
        /// the data below. SpreadsheetGear's SetDataFlags can change this, for instance by leaving
        /// out the headers.
        /// </summary>
        public void CopyFromDataTable(DataTable dataTable, SetDataFlags flags)
        {
            for (int c = 0; c < dataTable.Columns.Count; c++)
            {
                this.sheet.Xl.Cell(this.row1 + 1, this.column1 + c + 1).Value = dataTable.Columns[c].ColumnName;
                for (int r = 0; r < dataTable.Rows.Count; r++)
                {
                    object value = dataTable.Rows[r][c];
                    this.sheet.Xl.Cell(this.row1 + r + 2, this.column1 + c + 1).Value =
                        XLCellValue.FromObject(value is DBNull ? null : value, this.sheet.Book.Culture);
                }
            }
        }

        IBorder IBorders.this[BordersIndex index] => new Border(this, index);

        Color IFont.Color
        {
            set => this.Style.Font.FontColor = XLColor.FromColor(value);
        }

        bool IFont.Bold
        {
            set => this.Style.Font.Bold = value;
        }

        /// <summary>Draws one edge, or the lines between the cells, of the range.</summary>
        internal void SetBorder(BordersIndex index, XLBorderStyleValues style)
        {
            int last = this.RowCount - 1, right = this.ColumnCount - 1;
            switch (index)
            {
                case BordersIndex.EdgeLeft: this.Part(0, 0, last, 0).Style.Border.LeftBorder = style; break;
                case BordersIndex.EdgeRight: this.Part(0, right, last, right).Style.Border.RightBorder = style; break;
                case BordersIndex.EdgeTop: this.Part(0, 0, 0, right).Style.Border.TopBorder = style; break;
                case BordersIndex.EdgeBottom: this.Part(last, 0, last, right).Style.Border.BottomBorder = style; break;
                case BordersIndex.InsideVertical:
                    if (right > 0)
                    {
                        this.Part(0, 1, last, right).Style.Border.LeftBorder = style;
                        this.Part(0, 0, last, right - 1).Style.Border.RightBorder = style;
                    }
                    break;
                case BordersIndex.InsideHorizontal:
                    if (last > 0)
                    {
                        this.Part(1, 0, last, right).Style.Border.TopBorder = style;
                        this.Part(0, 0, last - 1, right).Style.Border.BottomBorder = style;
                    }
                    break;
            }
        }
    }

    internal sealed class Border : IBorder
    {
        private readonly Range range;
        private readonly BordersIndex index;

        internal Border(Range range, BordersIndex index)
        {
            this.range = range;
            this.index = index;
        }

        public LineStyle LineStyle
        {
            set => this.range.SetBorder(this.index, (XLBorderStyleValues)value);
        }

        public BorderWeight Weight
        {
            set => this.range.SetBorder(this.index, (XLBorderStyleValues)value);
        }
    }
}
