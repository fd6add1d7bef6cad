// Plain stand-in for Free Spire.Doc / Spire.XLS, which render the first page of an office document
// to an image (the main program's unEdLayoutObject, a document or sheet placed in a print layout). The
// renderer is not served, so a document shows as a white page with its file name on it. Written from the
// callers.
using System;
using System.Drawing;
using System.IO;

namespace Spire
{
    internal static class Page
    {
        /// <summary>A white A4-proportioned page with the file name on it.</summary>
        internal static Image Of(string fileName)
        {
            var bmp = new Bitmap(595, 842);
            using (var g = Graphics.FromImage(bmp))
            using (var font = new Font(FontFamily.GenericSansSerif, 36f))
            using (var pen = new Pen(Color.Gray, 6f))
            {
                g.Clear(Color.White);
                g.DrawRectangle(pen, 3, 3, bmp.Width - 6, bmp.Height - 6);
                g.DrawString(Path.GetFileName(fileName ?? ""), font, Brushes.Black, new RectangleF(30f, 30f, bmp.Width - 60, bmp.Height - 60));
            }
            return bmp;
        }
    }
}

namespace Spire.Doc.Documents
{
    public enum ImageType { Bitmap, Metafile }
}

namespace Spire.Doc
{
    public class Document : IDisposable
    {
        private string _fileName;
        public void LoadFromFile(string fileName)
        {
            if (!File.Exists(fileName)) throw new FileNotFoundException(fileName);
            _fileName = fileName;
        }
        public Image[] SaveToImages(Documents.ImageType type) { return new[] { Spire.Page.Of(_fileName) }; }
        public void Dispose() { }
    }
}

namespace Spire.Xls
{
    public class Workbook : IDisposable
    {
        private Worksheet[] _sheets = new Worksheet[0];
        public void LoadFromFile(string fileName)
        {
            if (!File.Exists(fileName)) throw new FileNotFoundException(fileName);
            _sheets = new[] { new Worksheet(fileName) };
        }
        public Worksheet[] Worksheets { get { return _sheets; } }
        public void Dispose() { }
    }

    public class Worksheet
    {
        private readonly string _fileName;
        internal Worksheet(string fileName) { _fileName = fileName; }
        public int FirstRow { get { return 1; } }
        public int FirstColumn { get { return 1; } }
        public int LastDataRow { get { return 1; } }
        public int LastDataColumn { get { return 1; } }
        public Image ToImage(int firstRow, int firstColumn, int lastRow, int lastColumn) { return Spire.Page.Of(_fileName); }
    }
}
