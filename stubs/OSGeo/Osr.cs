// Stand-in for GDAL's C# bindings, namespace OSGeo.OSR (not served): written for sellaTia from its
// callers, with only the members they call, each handed on to Debian's GDAL C library
// (libgdal.so.32) by P/Invoke, which finds PROJ's own database.
using System;
using System.Runtime.InteropServices;
using GdalNative = OSGeo.GDAL.Native;

namespace OSGeo.OSR
{
    internal static class Native
    {
        const string Lib = GdalNative.Lib;
        [DllImport(Lib)] internal static extern void OSRSetPROJSearchPaths(string[] paths);
        [DllImport(Lib)] internal static extern IntPtr OSRNewSpatialReference(string wkt);
        [DllImport(Lib)] internal static extern void OSRRelease(IntPtr srs);
        [DllImport(Lib)] internal static extern int OSRImportFromEPSG(IntPtr srs, int code);
        [DllImport(Lib)] internal static extern void OSRSetAxisMappingStrategy(IntPtr srs, int strategy);
        [DllImport(Lib)] internal static extern IntPtr OCTNewCoordinateTransformation(IntPtr source, IntPtr target);
        [DllImport(Lib)] internal static extern void OCTDestroyCoordinateTransformation(IntPtr ct);
        [DllImport(Lib)] internal static extern int OCTTransform(IntPtr ct, int count, [In, Out] double[] x, [In, Out] double[] y, [In, Out] double[] z);
    }

    public enum AxisMappingStrategy { OAMS_TRADITIONAL_GIS_ORDER = 0 }

    public static class Osr
    {
        public static void SetPROJSearchPaths(string[] utf8_paths) { Native.OSRSetPROJSearchPaths(GdalNative.List(utf8_paths)); }
    }

    public class SpatialReference
    {
        internal readonly IntPtr h;
        public SpatialReference(string wkt) { h = Native.OSRNewSpatialReference(wkt); }
        ~SpatialReference() { Native.OSRRelease(h); }

        public int ImportFromEPSG(int arg) { return Native.OSRImportFromEPSG(h, arg); }
        public void SetAxisMappingStrategy(AxisMappingStrategy strategy) { Native.OSRSetAxisMappingStrategy(h, (int)strategy); }
    }

    public class CoordinateTransformation
    {
        internal readonly IntPtr h; // zero when PROJ finds no way between the two systems
        public CoordinateTransformation(SpatialReference src, SpatialReference dst) { h = Native.OCTNewCoordinateTransformation(src.h, dst.h); }
        ~CoordinateTransformation() { if (h != IntPtr.Zero) Native.OCTDestroyCoordinateTransformation(h); }

        // Transforms x, y and, where the array holds it, z in place; a point that cannot be
        // transformed, or a transformation that could not be made, leaves the array as it was.
        public void TransformPoint(double[] inout)
        {
            if (h == IntPtr.Zero) return;
            double[] x = { inout[0] }, y = { inout[1] }, z = { inout.Length > 2 ? inout[2] : 0 };
            if (Native.OCTTransform(h, 1, x, y, z) == 0) return;
            inout[0] = x[0]; inout[1] = y[0];
            if (inout.Length > 2) inout[2] = z[0];
        }
    }
}
