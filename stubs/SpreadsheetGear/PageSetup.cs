// Stand-in for SpreadsheetGear (not served): the page setup members that Common's unEdSheet calls,
// written into ClosedXML's page setup of the sheet, so they are saved with the workbook.
using ClosedXML.Excel;

namespace SpreadsheetGear
{
    public interface IPageSetup
    {
        string PrintTitleRows { set; }
        string PrintTitleColumns { set; }
        string PrintArea { set; }
        string LeftHeader { get; set; }
        string CenterHeader { set; }
        string RightHeader { set; }
        string LeftFooter { set; }
        string CenterFooter { set; }
        string RightFooter { set; }
        /// <summary>The margins are in points.</summary>
        double LeftMargin { set; }
        double RightMargin { set; }
        double TopMargin { set; }
        double BottomMargin { set; }
        double HeaderMargin { set; }
        double FooterMargin { set; }
        bool CenterHorizontally { set; }
        bool CenterVertically { set; }
        PageOrientation Orientation { set; }
        PaperSize PaperSize { set; }
        int FitToPagesWide { set; }
        int FitToPagesTall { set; }
    }

    // The numbers of these enums are ClosedXML's, so that a cast maps them.
    public enum PageOrientation
    {
        /// <summary>
        /// Only Landscape is defined here. SpreadsheetGear's PageOrientation also has Portrait.
        /// </summary>
        Landscape = XLPageOrientation.Landscape
    }

    public enum PaperSize
    {
        /// <summary>
        /// Only A4 is defined here. SpreadsheetGear's PaperSize lists many more sizes.
        /// </summary>
        PaperA4 = XLPaperSize.A4Paper
    }

    internal sealed class PageSetup : IPageSetup
    {
        private readonly IXLPageSetup xl;

        internal PageSetup(IXLPageSetup xl)
        {
            this.xl = xl;
        }

        private static void SetText(IXLHFItem item, string text)
        {
            item.Clear(XLHFOccurrence.AllPages);
            item.AddText(text, XLHFOccurrence.AllPages);
        }

        // An empty string leaves no title rows, columns or print area; ClosedXML takes only ranges.
        public string PrintTitleRows
        {
            set { if (value.Length > 0) this.xl.SetRowsToRepeatAtTop(value); }
        }

        public string PrintTitleColumns
        {
            set { if (value.Length > 0) this.xl.SetColumnsToRepeatAtLeft(value); }
        }

        public string PrintArea
        {
            set
            {
                this.xl.PrintAreas.Clear();
                if (value.Length > 0) this.xl.PrintAreas.Add(value);
            }
        }

        public string LeftHeader
        {
            get => this.xl.Header.Left.GetText(XLHFOccurrence.OddPages);
            set => SetText(this.xl.Header.Left, value);
        }

        public string CenterHeader { set => SetText(this.xl.Header.Center, value); }

        public string RightHeader { set => SetText(this.xl.Header.Right, value); }

        public string LeftFooter { set => SetText(this.xl.Footer.Left, value); }

        public string CenterFooter { set => SetText(this.xl.Footer.Center, value); }

        public string RightFooter { set => SetText(this.xl.Footer.Right, value); }

        // ClosedXML keeps margins in inches, 72 points each.
        public double LeftMargin { set => this.xl.Margins.Left = value / 72; }

        public double RightMargin { set => this.xl.Margins.Right = value / 72; }

        public double TopMargin { set => this.xl.Margins.Top = value / 72; }

        public double BottomMargin { set => this.xl.Margins.Bottom = value / 72; }

        public double HeaderMargin { set => this.xl.Margins.Header = value / 72; }

        public double FooterMargin { set => this.xl.Margins.Footer = value / 72; }

        public bool CenterHorizontally { set => this.xl.CenterHorizontally = value; }

        public bool CenterVertically { set => this.xl.CenterVertically = value; }

        public PageOrientation Orientation { set => this.xl.PageOrientation = (XLPageOrientation)value; }

        public PaperSize PaperSize { set => this.xl.PaperSize = (XLPaperSize)value; }

        public int FitToPagesWide { set => this.xl.PagesWide = value; }

        public int FitToPagesTall { set => this.xl.PagesTall = value; }
    }
}
