// Stand-in for GDAL's C# bindings, namespace OSGeo.GDAL (not served): written for sellaTia from its
// callers, with only the members they call, each handed on to Debian's GDAL C library
// (libgdal.so.32) by P/Invoke. Enum values are GDAL's own.
using System;
using System.Runtime.InteropServices;

namespace OSGeo.GDAL
{
    internal static class Native
    {
        internal const string Lib = "libgdal.so.32";
        [DllImport(Lib)] internal static extern void GDALAllRegister();
        [DllImport(Lib)] internal static extern IntPtr GDALOpen(string name, int access);
        [DllImport(Lib)] internal static extern int GDALClose(IntPtr ds);
        [DllImport(Lib)] internal static extern void CPLSetConfigOption(string key, string value);
        [DllImport(Lib)] internal static extern int GDALGetRasterXSize(IntPtr ds);
        [DllImport(Lib)] internal static extern int GDALGetRasterYSize(IntPtr ds);
        [DllImport(Lib)] internal static extern int GDALGetRasterCount(IntPtr ds);
        [DllImport(Lib)] internal static extern IntPtr GDALGetDatasetDriver(IntPtr ds);
        [DllImport(Lib)] internal static extern int GDALGetGeoTransform(IntPtr ds, [Out] double[] transform);
        [DllImport(Lib)] internal static extern IntPtr GDALGetRasterBand(IntPtr ds, int band);
        [DllImport(Lib)] internal static extern int GDALGetRasterColorInterpretation(IntPtr band);
        [DllImport(Lib)] internal static extern int GDALGetOverviewCount(IntPtr band);
        [DllImport(Lib)] internal static extern IntPtr GDALGetOverview(IntPtr band, int i);
        [DllImport(Lib)] internal static extern int GDALGetRasterBandXSize(IntPtr band);
        [DllImport(Lib)] internal static extern int GDALGetRasterBandYSize(IntPtr band);
        [DllImport(Lib)] internal static extern int GDALGetRasterDataType(IntPtr band);
        [DllImport(Lib)] internal static extern int GDALRasterIO(IntPtr band, int rw, int x, int y, int w, int h, IntPtr buf, int bufW, int bufH, int bufType, int pixelSpace, int lineSpace);
        [DllImport(Lib)] internal static extern IntPtr GDALGetRasterColorTable(IntPtr band);
        [DllImport(Lib)] internal static extern double GDALGetRasterOffset(IntPtr band, out int hasValue);
        [DllImport(Lib)] internal static extern double GDALGetRasterScale(IntPtr band, out int hasValue);
        [DllImport(Lib)] internal static extern double GDALGetRasterNoDataValue(IntPtr band, out int hasValue);
        [DllImport(Lib)] internal static extern int GDALGetRasterStatistics(IntPtr band, int approxOK, int force, out double min, out double max, out double mean, out double stdDev);
        [DllImport(Lib)] internal static extern IntPtr GDALCreateColorTable(int interp);
        [DllImport(Lib)] internal static extern IntPtr GDALCloneColorTable(IntPtr table);
        [DllImport(Lib)] internal static extern void GDALDestroyColorTable(IntPtr table);
        [DllImport(Lib)] internal static extern int GDALGetPaletteInterpretation(IntPtr table);
        [DllImport(Lib)] internal static extern IntPtr GDALGetColorEntry(IntPtr table, int i);
        [DllImport(Lib)] internal static extern void GDALSetColorEntry(IntPtr table, int i, short[] entry);

        // GDAL takes string lists as NULL-terminated char* arrays.
        internal static string[] List(string[] items)
        {
            string[] list = new string[(items == null ? 0 : items.Length) + 1];
            if (items != null) items.CopyTo(list, 0);
            return list;
        }
        internal static string Str(IntPtr p) { return p == IntPtr.Zero ? null : Marshal.PtrToStringAnsi(p); }
    }

    /// <summary>
    /// Only read-only access is defined. GDAL's bindings also have GA_Update.
    /// </summary>
    public enum Access { GA_ReadOnly = 0 }

    public enum DataType
    {
        GDT_Unknown = 0, GDT_Byte = 1, GDT_UInt16 = 2, GDT_Int16 = 3, GDT_UInt32 = 4, GDT_Int32 = 5,
        GDT_Float32 = 6, GDT_Float64 = 7, GDT_CInt16 = 8, GDT_CInt32 = 9, GDT_CFloat32 = 10,
        GDT_CFloat64 = 11, GDT_UInt64 = 12, GDT_Int64 = 13
    }

    public enum ColorInterp
    {
        GCI_Undefined = 0, GCI_GrayIndex = 1, GCI_PaletteIndex = 2, GCI_RedBand = 3, GCI_GreenBand = 4, GCI_BlueBand = 5
    }

    /// <summary>
    /// Only GPI_RGB is defined. GDAL also has gray, CMYK and HLS palette interpretations.
    /// </summary>
    public enum PaletteInterp { GPI_RGB = 1 }

    public static class Gdal
    {
        public static void AllRegister() { Native.GDALAllRegister(); }
        public static void SetConfigOption(string key, string value) { Native.CPLSetConfigOption(key, value); }
        public static Dataset Open(string name, Access access)
        {
            IntPtr h = Native.GDALOpen(name, (int)access);
            return h == IntPtr.Zero ? null : new Dataset(h);
        }
    }

    /// <summary>
    /// This Driver is an empty wrapper around the handle. GDAL's Driver exposes members such as
    /// ShortName and Create, which are absent here.
    /// </summary>
    public class Driver
    {
        internal readonly IntPtr h;
        internal Driver(IntPtr h) { this.h = h; }
    }

    public class Dataset
    {
        internal readonly IntPtr h;
        internal Dataset(IntPtr h) { this.h = h; }
        /// <summary>
        /// The dataset is closed only when the collector runs this finalizer. GDAL's Dataset also
        /// has Dispose to close it at once, which this stub lacks.
        /// </summary>
        ~Dataset() { Native.GDALClose(h); }

        public int RasterXSize { get { return Native.GDALGetRasterXSize(h); } }
        public int RasterYSize { get { return Native.GDALGetRasterYSize(h); } }
        public int RasterCount { get { return Native.GDALGetRasterCount(h); } }

        public Driver GetDriver()
        {
            IntPtr d = Native.GDALGetDatasetDriver(h);
            return d == IntPtr.Zero ? null : new Driver(d);
        }

        // Fills origin x, pixel width, row rotation, origin y, column rotation, pixel height.
        public void GetGeoTransform(double[] transform)
        {
            double[] t = new double[6];
            Native.GDALGetGeoTransform(h, t);
            Array.Copy(t, transform, Math.Min(6, transform.Length));
        }

        public Band GetRasterBand(int band)
        {
            IntPtr b = Native.GDALGetRasterBand(h, band);
            return b == IntPtr.Zero ? null : new Band(b, this);
        }
    }

    public class Band
    {
        internal readonly IntPtr h;
        private readonly Dataset ds; // the band lives as long as its dataset
        internal Band(IntPtr h, Dataset ds) { this.h = h; this.ds = ds; }

        public int XSize { get { return Native.GDALGetRasterBandXSize(h); } }
        public int YSize { get { return Native.GDALGetRasterBandYSize(h); } }
        public DataType DataType { get { return (DataType)Native.GDALGetRasterDataType(h); } }

        public ColorInterp GetRasterColorInterpretation() { return (ColorInterp)Native.GDALGetRasterColorInterpretation(h); }
        public int GetOverviewCount() { return Native.GDALGetOverviewCount(h); }

        public Band GetOverview(int i)
        {
            IntPtr o = Native.GDALGetOverview(h, i);
            return o == IntPtr.Zero ? null : new Band(o, ds);
        }

        // A copy that the caller owns, so it outlives the dataset.
        public ColorTable GetRasterColorTable()
        {
            IntPtr t = Native.GDALGetRasterColorTable(h);
            return t == IntPtr.Zero ? null : new ColorTable(Native.GDALCloneColorTable(t));
        }

        public void GetOffset(out double val, out int hasval) { val = Native.GDALGetRasterOffset(h, out hasval); }
        public void GetScale(out double val, out int hasval) { val = Native.GDALGetRasterScale(h, out hasval); }
        public void GetNoDataValue(out double val, out int hasval) { val = Native.GDALGetRasterNoDataValue(h, out hasval); }

        public int GetStatistics(int approx_ok, int force, out double min, out double max, out double mean, out double stddev)
        {
            return Native.GDALGetRasterStatistics(h, approx_ok, force, out min, out max, out mean, out stddev);
        }

        public int ReadRaster(int xOff, int yOff, int xSize, int ySize, byte[] buffer, int buf_xSize, int buf_ySize, int pixelSpace, int lineSpace)
        { return Read(xOff, yOff, xSize, ySize, buffer, buf_xSize, buf_ySize, DataType.GDT_Byte, pixelSpace, lineSpace); }

        public int ReadRaster(int xOff, int yOff, int xSize, int ySize, int[] buffer, int buf_xSize, int buf_ySize, int pixelSpace, int lineSpace)
        { return Read(xOff, yOff, xSize, ySize, buffer, buf_xSize, buf_ySize, DataType.GDT_Int32, pixelSpace, lineSpace); }

        public int ReadRaster(int xOff, int yOff, int xSize, int ySize, float[] buffer, int buf_xSize, int buf_ySize, int pixelSpace, int lineSpace)
        { return Read(xOff, yOff, xSize, ySize, buffer, buf_xSize, buf_ySize, DataType.GDT_Float32, pixelSpace, lineSpace); }

        private int Read(int xOff, int yOff, int xSize, int ySize, Array buffer, int bufX, int bufY, DataType type, int pixelSpace, int lineSpace)
        {
            GCHandle pin = GCHandle.Alloc(buffer, GCHandleType.Pinned);
            try { return Native.GDALRasterIO(h, 0, xOff, yOff, xSize, ySize, pin.AddrOfPinnedObject(), bufX, bufY, (int)type, pixelSpace, lineSpace); }
            finally { pin.Free(); }
        }
    }

    public class ColorEntry
    {
        public short c1, c2, c3;
    }

    public class ColorTable
    {
        internal readonly IntPtr h;
        internal ColorTable(IntPtr h) { this.h = h; }
        public ColorTable(PaletteInterp palette) : this(Native.GDALCreateColorTable((int)palette)) { }
        ~ColorTable() { Native.GDALDestroyColorTable(h); }

        public PaletteInterp GetPaletteInterpretation() { return (PaletteInterp)Native.GDALGetPaletteInterpretation(h); }

        // Nothing for an index the table does not hold.
        public ColorEntry GetColorEntry(int entry)
        {
            IntPtr p = Native.GDALGetColorEntry(h, entry);
            if (p == IntPtr.Zero) return null;
            // Only c1 to c3 are read. GDAL's ColorEntry also has c4, the alpha, which this stub
            // neither holds nor reads.
            return new ColorEntry { c1 = Marshal.ReadInt16(p, 0), c2 = Marshal.ReadInt16(p, 2), c3 = Marshal.ReadInt16(p, 4) };
        }

        // Written opaque; the table grows to hold the index.
        public void SetColorEntry(int entry, ColorEntry centry)
        {
            // The alpha is always written as 255, because this ColorEntry has no c4 to take it
            // from.
            Native.GDALSetColorEntry(h, entry, new short[] { centry.c1, centry.c2, centry.c3, 255 });
        }
    }
}
