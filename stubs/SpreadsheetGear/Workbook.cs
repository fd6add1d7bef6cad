// Stand-in for the commercial SpreadsheetGear library, which is not served: the workbook, worksheet
// and formula members that sellaTia calls, and no others, doing the work over ClosedXML. Written
// from the callers (the main program's unEdParser/unEdFrmSheet, BOBO's sellaTiaBOBOSheet, Common's
// unEdSheet, the sewer plug-in's Obvebex classes).
using System;
using System.Globalization;
using System.IO;
using System.Text;
using ClosedXML.Excel;

namespace SpreadsheetGear
{
    public static class Factory
    {
        /// <summary>A new workbook with one sheet; formulas and typed numbers follow the culture.</summary>
        public static IWorkbook GetWorkbook(CultureInfo cultureInfo)
        {
            return new Workbook(cultureInfo);
        }
    }

    public interface ISheets
    {
        int Count { get; }
    }

    public interface IWorksheets : ISheets
    {
        IWorksheet this[int index] { get; }
        /// <summary>The sheet of that name, or null.</summary>
        IWorksheet this[string name] { get; }
        IWorksheet Add();
    }

    public interface IWorkbook
    {
        IWorksheets Worksheets { get; }
        ISheets Sheets { get; }
        void SaveAs(string filename, FileFormat fileFormat);
    }

    public interface IWorksheet
    {
        string Name { get; set; }
        IWorkbook Workbook { get; }
        IRange Cells { get; }
        IRange UsedRange { get; }
        IPageSetup PageSetup { get; }
        /// <summary>The value of a formula: a number, text, Boolean, ValueError, or null when it is not a formula.</summary>
        object EvaluateValue(string formula);
    }

    public enum FileFormat
    {
        Excel8
    }

    /// <summary>The error values of a formula; the numbers are ClosedXML's.</summary>
    public enum ValueError
    {
        Null = XLError.NullValue,
        Div0 = XLError.DivisionByZero,
        Value = XLError.IncompatibleValue,
        Ref = XLError.CellReference,
        Name = XLError.NameNotRecognized,
        Num = XLError.NumberInvalid,
        NA = XLError.NoValueAvailable
    }

    internal sealed class Workbook : IWorkbook, IWorksheets
    {
        internal readonly XLWorkbook Xl = new XLWorkbook();
        internal readonly CultureInfo Culture;
        internal Worksheet ActiveSheet;

        internal Workbook(CultureInfo culture)
        {
            this.Culture = culture;
            this.ActiveSheet = (Worksheet)this.Add();
        }

        public IWorksheets Worksheets => this;

        public ISheets Sheets => this;

        public int Count => this.Xl.Worksheets.Count;

        public IWorksheet this[int index] => new Worksheet(this, this.Xl.Worksheet(index + 1));

        public IWorksheet this[string name] => this.Xl.TryGetWorksheet(name, out IXLWorksheet ws) ? new Worksheet(this, ws) : null;

        public IWorksheet Add()
        {
            return new Worksheet(this, this.Xl.Worksheets.Add());
        }

        /// <summary>
        /// ClosedXML writes only the Open XML workbook, so that is what the file holds, under the
        /// name the caller gave (Excel and LibreOffice open it whatever its extension).
        /// </summary>
        public void SaveAs(string filename, FileFormat fileFormat)
        {
            using (FileStream stream = File.Create(filename))
            {
                this.Xl.SaveAs(stream);
            }
        }

        /// <summary>
        /// Turns a formula between this workbook's culture and ClosedXML's (list separator ",",
        /// decimal point "."), outside string literals. In cs-CZ "ROUND(2,5;0)" is "ROUND(2.5,0)".
        /// </summary>
        internal string Translate(string formula, bool toInvariant)
        {
            char list = this.Culture.TextInfo.ListSeparator[0];
            char point = this.Culture.NumberFormat.NumberDecimalSeparator[0];
            char fromList = toInvariant ? list : ',', fromPoint = toInvariant ? point : '.';
            char toList = toInvariant ? ',' : list, toPoint = toInvariant ? '.' : point;
            var result = new StringBuilder(formula.Length);
            bool quoted = false;
            foreach (char ch in formula)
            {
                if (ch == '"') quoted = !quoted;
                result.Append(quoted ? ch : ch == fromList ? toList : ch == fromPoint ? toPoint : ch);
            }
            return result.ToString();
        }
    }

    internal sealed class Worksheet : IWorksheet
    {
        internal readonly Workbook Book;
        internal readonly IXLWorksheet Xl;

        internal Worksheet(Workbook book, IXLWorksheet ws)
        {
            this.Book = book;
            this.Xl = ws;
        }

        public string Name
        {
            get => this.Xl.Name;
            set => this.Xl.Name = value;
        }

        public IWorkbook Workbook => this.Book;

        public IRange Cells => new Range(this, 0, 0, XLHelper.MaxRowNumber - 1, XLHelper.MaxColumnNumber - 1);

        public IRange UsedRange
        {
            get
            {
                IXLRange used = this.Xl.RangeUsed();
                if (used == null) return new Range(this, 0, 0, 0, 0);
                IXLRangeAddress a = used.RangeAddress;
                return new Range(this, a.FirstAddress.RowNumber - 1, a.FirstAddress.ColumnNumber - 1, a.LastAddress.RowNumber - 1, a.LastAddress.ColumnNumber - 1);
            }
        }

        public IPageSetup PageSetup => new PageSetup(this.Xl.PageSetup);

        public object EvaluateValue(string formula)
        {
            XLCellValue value;
            try
            {
                value = this.Xl.Evaluate(this.Book.Translate(formula, true), null);
            }
            catch (Exception)
            {
                // Text that does not parse as a formula has no value.
                return null;
            }
            switch (value.Type)
            {
                case XLDataType.Blank: return null;
                case XLDataType.Boolean: return value.GetBoolean();
                case XLDataType.Text: return value.GetText();
                case XLDataType.Error: return (ValueError)value.GetError();
                default: return value.GetUnifiedNumber();
            }
        }

        /// <summary>
        /// Puts a value into a cell the way typed text is taken: text stays text in a cell formatted
        /// "@", "=..." becomes a formula (one that does not parse throws and leaves the cell empty),
        /// and a number written in the workbook's culture becomes a number.
        /// </summary>
        internal void Enter(IXLCell cell, object value)
        {
            string text = value as string;
            if (text == null)
            {
                cell.Value = XLCellValue.FromObject(value is DBNull ? null : value, this.Book.Culture);
            }
            else if (cell.Style.NumberFormat.Format == "@")
            {
                cell.Value = text;
            }
            else if (text.Length > 1 && text[0] == '=')
            {
                try
                {
                    cell.FormulaA1 = this.Book.Translate(text.Substring(1), true);
                    _ = cell.Value;
                }
                catch (Exception)
                {
                    cell.Value = Blank.Value;
                    throw;
                }
            }
            else if (double.TryParse(text, NumberStyles.Float, this.Book.Culture, out double number))
            {
                cell.Value = number;
            }
            else
            {
                cell.Value = text;
            }
        }
    }
}
