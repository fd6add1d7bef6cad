// Stand-in: the members of the shapelib wrapper (class ShapeLib over the shapelib C library) that sellaTia calls,
// over the served NetTopologySuite.IO.Esri.Shapefile reader. SHPOpen reads the whole .shp file; its handle holds the
// shapes read. SHPReadObject hands back, as shapelib does, an unmanaged SHPObject with unmanaged vertex arrays, which
// the callers read with Marshal and free with SHPDestroyObject.
using System;
using System.Linq;
using System.Runtime.InteropServices;
using NetTopologySuite.Geometries;
using NetTopologySuite.IO.Esri;

public class ShapeLib
{
    public enum ShapeType { Point = 1, PolyLineZ = 13, PolygonZ = 15 }

    [StructLayout(LayoutKind.Sequential)]
    public struct SHPObject
    {
        public int nVertices;
        public IntPtr padfX, padfY, padfZ;
    }

    class Shapes
    {
        public ShapeType Type;
        public Geometry[] Geometries;
    }

    public static IntPtr SHPOpen(string szShapeFile, string szAccess)
    {
        var shapes = new Shapes { Type = (ShapeType)Shapefile.GetShapeType(szShapeFile), Geometries = Shapefile.ReadAllGeometries(szShapeFile) };
        return GCHandle.ToIntPtr(GCHandle.Alloc(shapes));
    }

    public static void SHPGetInfo(IntPtr hSHP, ref int pnEntities, ref ShapeType pshpType, double[] adfMinBound, double[] adfMaxBound)
    {
        var shapes = (Shapes)GCHandle.FromIntPtr(hSHP).Target;
        pnEntities = shapes.Geometries.Length;
        pshpType = shapes.Type;
        var bounds = new Envelope();
        foreach (var g in shapes.Geometries) bounds.ExpandToInclude(g.EnvelopeInternal);
        adfMinBound[0] = bounds.MinX; adfMinBound[1] = bounds.MinY;
        adfMaxBound[0] = bounds.MaxX; adfMaxBound[1] = bounds.MaxY;
    }

    public static IntPtr SHPReadObject(IntPtr hSHP, int iShape)
    {
        var c = ((Shapes)GCHandle.FromIntPtr(hSHP).Target).Geometries[iShape].Coordinates;
        var o = new SHPObject { nVertices = c.Length, padfX = ToUnmanaged(c.Select(p => p.X)), padfY = ToUnmanaged(c.Select(p => p.Y)), padfZ = ToUnmanaged(c.Select(p => double.IsNaN(p.Z) ? 0 : p.Z)) };
        var ptr = Marshal.AllocHGlobal(Marshal.SizeOf(o));
        Marshal.StructureToPtr(o, ptr, false);
        return ptr;
    }

    public static void SHPDestroyObject(IntPtr hSHPO)
    {
        var o = Marshal.PtrToStructure<SHPObject>(hSHPO);
        Marshal.FreeHGlobal(o.padfX); Marshal.FreeHGlobal(o.padfY); Marshal.FreeHGlobal(o.padfZ);
        Marshal.FreeHGlobal(hSHPO);
    }

    public static void SHPClose(IntPtr hSHP) => GCHandle.FromIntPtr(hSHP).Free();

    static IntPtr ToUnmanaged(System.Collections.Generic.IEnumerable<double> values)
    {
        var a = values.ToArray();
        var ptr = Marshal.AllocHGlobal(8 * Math.Max(a.Length, 1));
        Marshal.Copy(a, 0, ptr, a.Length);
        return ptr;
    }
}
