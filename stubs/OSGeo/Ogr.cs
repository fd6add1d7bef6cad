// Stand-in for GDAL's C# bindings, namespace OSGeo.OGR (not served): written for sellaTia from its
// callers, with only the members they call, each handed on to Debian's GDAL C library
// (libgdal.so.32) by P/Invoke. Enum values are GDAL's own. An object made here (new, a hull, a
// buffer, a read feature) owns its handle and frees it; one got by reference keeps its owner alive.
using System;
using System.Runtime.InteropServices;
using GdalNative = OSGeo.GDAL.Native;

namespace OSGeo.OGR
{
    internal static class Native
    {
        const string Lib = GdalNative.Lib;
        [DllImport(Lib)] internal static extern void OGRRegisterAll();
        [DllImport(Lib)] internal static extern IntPtr OGROpen(string name, int update, IntPtr driver);
        [DllImport(Lib)] internal static extern IntPtr OGRGetDriverByName(string name);
        [DllImport(Lib)] internal static extern IntPtr OGR_Dr_GetName(IntPtr drv);
        [DllImport(Lib)] internal static extern IntPtr OGR_Dr_CreateDataSource(IntPtr drv, string name, string[] options);
        [DllImport(Lib)] internal static extern void OGR_DS_Destroy(IntPtr ds);
        [DllImport(Lib)] internal static extern IntPtr OGR_DS_GetDriver(IntPtr ds);
        [DllImport(Lib)] internal static extern int OGR_DS_GetLayerCount(IntPtr ds);
        [DllImport(Lib)] internal static extern IntPtr OGR_DS_GetLayer(IntPtr ds, int i);
        [DllImport(Lib)] internal static extern IntPtr OGR_DS_GetLayerByName(IntPtr ds, string name);
        [DllImport(Lib)] internal static extern IntPtr OGR_DS_CreateLayer(IntPtr ds, string name, IntPtr srs, int type, string[] options);
        [DllImport(Lib)] internal static extern void GDALFlushCache(IntPtr ds);
        [DllImport(Lib)] internal static extern IntPtr OGR_L_GetName(IntPtr l);
        [DllImport(Lib)] internal static extern int OGR_L_GetGeomType(IntPtr l);
        [DllImport(Lib)] internal static extern IntPtr OGR_L_GetLayerDefn(IntPtr l);
        [DllImport(Lib)] internal static extern int OGR_L_CreateField(IntPtr l, IntPtr fld, int approxOK);
        [DllImport(Lib)] internal static extern int OGR_L_CreateFeature(IntPtr l, IntPtr f);
        [DllImport(Lib)] internal static extern void OGR_L_ResetReading(IntPtr l);
        [DllImport(Lib)] internal static extern long OGR_L_GetFeatureCount(IntPtr l, int force);
        [DllImport(Lib)] internal static extern IntPtr OGR_L_GetNextFeature(IntPtr l);
        [DllImport(Lib)] internal static extern IntPtr OGR_FD_GetName(IntPtr fd);
        [DllImport(Lib)] internal static extern int OGR_FD_GetFieldCount(IntPtr fd);
        [DllImport(Lib)] internal static extern IntPtr OGR_FD_GetFieldDefn(IntPtr fd, int i);
        [DllImport(Lib)] internal static extern IntPtr OGR_Fld_Create(string name, int type);
        [DllImport(Lib)] internal static extern void OGR_Fld_Destroy(IntPtr fld);
        [DllImport(Lib)] internal static extern void OGR_Fld_SetWidth(IntPtr fld, int width);
        [DllImport(Lib)] internal static extern int OGR_Fld_GetWidth(IntPtr fld);
        [DllImport(Lib)] internal static extern IntPtr OGR_Fld_GetNameRef(IntPtr fld);
        [DllImport(Lib)] internal static extern int OGR_Fld_GetType(IntPtr fld);
        [DllImport(Lib)] internal static extern int OGR_Fld_GetSubType(IntPtr fld);
        [DllImport(Lib)] internal static extern IntPtr OGR_F_Create(IntPtr fd);
        [DllImport(Lib)] internal static extern void OGR_F_Destroy(IntPtr f);
        [DllImport(Lib)] internal static extern long OGR_F_GetFID(IntPtr f);
        [DllImport(Lib)] internal static extern int OGR_F_GetFieldCount(IntPtr f);
        [DllImport(Lib)] internal static extern int OGR_F_GetFieldIndex(IntPtr f, string name);
        [DllImport(Lib)] internal static extern IntPtr OGR_F_GetFieldDefnRef(IntPtr f, int i);
        [DllImport(Lib)] internal static extern int OGR_F_IsFieldSet(IntPtr f, int i);
        [DllImport(Lib)] internal static extern IntPtr OGR_F_GetFieldAsString(IntPtr f, int i);
        [DllImport(Lib)] internal static extern int OGR_F_GetFieldAsInteger(IntPtr f, int i);
        [DllImport(Lib)] internal static extern long OGR_F_GetFieldAsInteger64(IntPtr f, int i);
        [DllImport(Lib)] internal static extern double OGR_F_GetFieldAsDouble(IntPtr f, int i);
        [DllImport(Lib)] internal static extern void OGR_F_SetFieldString(IntPtr f, int i, string value);
        [DllImport(Lib)] internal static extern void OGR_F_SetFieldInteger(IntPtr f, int i, int value);
        [DllImport(Lib)] internal static extern void OGR_F_SetFieldDouble(IntPtr f, int i, double value);
        [DllImport(Lib)] internal static extern void OGR_F_SetFieldDateTime(IntPtr f, int i, int year, int month, int day, int hour, int minute, int second, int tzFlag);
        [DllImport(Lib)] internal static extern int OGR_F_SetGeometry(IntPtr f, IntPtr g);
        [DllImport(Lib)] internal static extern IntPtr OGR_F_GetGeometryRef(IntPtr f);
        [DllImport(Lib)] internal static extern IntPtr OGR_F_GetStyleString(IntPtr f);
        [DllImport(Lib)] internal static extern IntPtr OGR_G_CreateGeometry(int type);
        [DllImport(Lib)] internal static extern void OGR_G_DestroyGeometry(IntPtr g);
        [DllImport(Lib)] internal static extern int OGR_G_GetGeometryType(IntPtr g);
        [DllImport(Lib)] internal static extern void OGR_G_AddPoint(IntPtr g, double x, double y, double z);
        [DllImport(Lib)] internal static extern int OGR_G_AddGeometry(IntPtr g, IntPtr sub);
        [DllImport(Lib)] internal static extern int OGR_G_GetGeometryCount(IntPtr g);
        [DllImport(Lib)] internal static extern IntPtr OGR_G_GetGeometryRef(IntPtr g, int i);
        [DllImport(Lib)] internal static extern int OGR_G_GetPointCount(IntPtr g);
        [DllImport(Lib)] internal static extern void OGR_G_GetPoint(IntPtr g, int i, out double x, out double y, out double z);
        [DllImport(Lib)] internal static extern int OGR_G_IsRing(IntPtr g);
        [DllImport(Lib)] internal static extern int OGR_G_Intersects(IntPtr g, IntPtr other);
        [DllImport(Lib)] internal static extern IntPtr OGR_G_Intersection(IntPtr g, IntPtr other);
        [DllImport(Lib)] internal static extern IntPtr OGR_G_ConvexHull(IntPtr g);
        [DllImport(Lib)] internal static extern IntPtr OGR_G_Buffer(IntPtr g, double dist, int quadSegs);
        [DllImport(Lib)] internal static extern IntPtr OGR_G_DelaunayTriangulation(IntPtr g, double tolerance, int onlyEdges);
    }

    /// <summary>
    /// The stub names only part of GDAL's geometry types: curve types such as circular and compound
    /// curves, polyhedral surfaces, TINs and triangles, with their Z, M and ZM forms, are left out.
    /// GetGeomType and GetGeometryType still cast whatever number GDAL returns, so a layer or
    /// geometry of such a type comes back as a value with no name here. In GDAL's bindings that
    /// value has a named member.
    /// </summary>
    public enum wkbGeometryType
    {
        wkbUnknown = 0, wkbPoint = 1, wkbLineString = 2, wkbPolygon = 3, wkbMultiPoint = 4,
        wkbMultiLineString = 5, wkbMultiPolygon = 6, wkbGeometryCollection = 7, wkbCurve = 13, wkbSurface = 14,
        wkbNone = 100, wkbLinearRing = 101, wkbCurveZ = 1013, wkbSurfaceZ = 1014,
        wkbPointM = 2001, wkbLineStringM = 2002, wkbPolygonM = 2003, wkbMultiPointM = 2004,
        wkbMultiLineStringM = 2005, wkbMultiPolygonM = 2006, wkbGeometryCollectionM = 2007, wkbCurveM = 2013, wkbSurfaceM = 2014,
        wkbPointZM = 3001, wkbLineStringZM = 3002, wkbPolygonZM = 3003, wkbMultiPointZM = 3004,
        wkbMultiLineStringZM = 3005, wkbMultiPolygonZM = 3006, wkbGeometryCollectionZM = 3007, wkbCurveZM = 3013, wkbSurfaceZM = 3014,
        wkbPoint25D = unchecked((int)0x80000001), wkbLineString25D = unchecked((int)0x80000002),
        wkbPolygon25D = unchecked((int)0x80000003), wkbMultiPoint25D = unchecked((int)0x80000004),
        wkbMultiLineString25D = unchecked((int)0x80000005), wkbMultiPolygon25D = unchecked((int)0x80000006),
        wkbGeometryCollection25D = unchecked((int)0x80000007)
    }

    /// <summary>
    /// GDAL's field types also include the list types (integer, real and string lists), the binary
    /// type and their wide-string forms, and this stub names none of them. GetFieldType still casts
    /// GDAL's number unchanged, so a field of one of these types comes back as, for example,
    /// (FieldType)1, which has no name here.
    /// </summary>
    public enum FieldType
    {
        OFTInteger = 0, OFTReal = 2, OFTString = 4, OFTWideString = 6, OFTDate = 9, OFTTime = 10, OFTDateTime = 11, OFTInteger64 = 12
    }

    /// <summary>
    /// GDAL's JSON and UUID subtypes are not named here. GetSubType on such a field returns their
    /// GDAL numbers, 4 and 5, as values with no name.
    /// </summary>
    public enum FieldSubType { OFSTNone = 0, OFSTBoolean = 1, OFSTInt16 = 2, OFSTFloat32 = 3 }

    public static class Ogr
    {
        public static void RegisterAll() { Native.OGRRegisterAll(); }

        public static DataSource Open(string utf8_path, int update)
        {
            IntPtr h = Native.OGROpen(utf8_path, update, IntPtr.Zero);
            return h == IntPtr.Zero ? null : new DataSource(h);
        }

        public static Driver GetDriverByName(string name)
        {
            IntPtr h = Native.OGRGetDriverByName(name);
            return h == IntPtr.Zero ? null : new Driver(h);
        }
    }

    public class Driver
    {
        internal readonly IntPtr h;
        internal Driver(IntPtr h) { this.h = h; }

        public string GetName() { return GdalNative.Str(Native.OGR_Dr_GetName(h)); }

        public DataSource CreateDataSource(string utf8_path, string[] options)
        {
            IntPtr ds = Native.OGR_Dr_CreateDataSource(h, utf8_path, GdalNative.List(options));
            return ds == IntPtr.Zero ? null : new DataSource(ds);
        }
    }

    public class DataSource
    {
        internal IntPtr h;
        internal DataSource(IntPtr h) { this.h = h; }
        ~DataSource() { Dispose(); }

        // Closes the data source; a new file is written out here.
        public void Dispose()
        {
            if (h != IntPtr.Zero) Native.OGR_DS_Destroy(h);
            h = IntPtr.Zero;
            GC.SuppressFinalize(this);
        }

        public void FlushCache() { Native.GDALFlushCache(h); }
        public int GetLayerCount() { return Native.OGR_DS_GetLayerCount(h); }
        public Layer GetLayerByIndex(int index) { return Layer.Wrap(Native.OGR_DS_GetLayer(h, index), this); }
        public Layer GetLayerByName(string layer_name) { return Layer.Wrap(Native.OGR_DS_GetLayerByName(h, layer_name), this); }

        public Driver GetDriver()
        {
            IntPtr d = Native.OGR_DS_GetDriver(h);
            return d == IntPtr.Zero ? null : new Driver(d);
        }

        public Layer CreateLayer(string name, OSGeo.OSR.SpatialReference srs, wkbGeometryType geom_type, string[] options)
        {
            IntPtr s = srs == null ? IntPtr.Zero : srs.h;
            return Layer.Wrap(Native.OGR_DS_CreateLayer(h, name, s, (int)geom_type, GdalNative.List(options)), this);
        }
    }

    public class Layer
    {
        internal readonly IntPtr h;
        private readonly DataSource ds;
        private Layer(IntPtr h, DataSource ds) { this.h = h; this.ds = ds; }
        internal static Layer Wrap(IntPtr h, DataSource ds) { return h == IntPtr.Zero ? null : new Layer(h, ds); }

        public string GetName() { return GdalNative.Str(Native.OGR_L_GetName(h)); }
        public wkbGeometryType GetGeomType() { return (wkbGeometryType)Native.OGR_L_GetGeomType(h); }
        public FeatureDefn GetLayerDefn() { return new FeatureDefn(Native.OGR_L_GetLayerDefn(h), this); }
        public int CreateField(FieldDefn field_def, int approx_ok) { return Native.OGR_L_CreateField(h, field_def.h, approx_ok); }
        public int CreateFeature(Feature feature) { return Native.OGR_L_CreateFeature(h, feature.h); }
        public void ResetReading() { Native.OGR_L_ResetReading(h); }
        public long GetFeatureCount(int force) { return Native.OGR_L_GetFeatureCount(h, force); }

        public Feature GetNextFeature()
        {
            IntPtr f = Native.OGR_L_GetNextFeature(h);
            return f == IntPtr.Zero ? null : new Feature(f);
        }
    }

    public class FeatureDefn
    {
        internal readonly IntPtr h;
        private readonly object owner;
        internal FeatureDefn(IntPtr h, object owner) { this.h = h; this.owner = owner; }

        public string GetName() { return GdalNative.Str(Native.OGR_FD_GetName(h)); }
        public int GetFieldCount() { return Native.OGR_FD_GetFieldCount(h); }
        public FieldDefn GetFieldDefn(int i) { return FieldDefn.Wrap(Native.OGR_FD_GetFieldDefn(h, i), this); }
    }

    public class FieldDefn
    {
        internal readonly IntPtr h;
        private readonly object owner; // null: this object owns the handle
        private FieldDefn(IntPtr h, object owner) { this.h = h; this.owner = owner; }
        internal static FieldDefn Wrap(IntPtr h, object owner) { return h == IntPtr.Zero ? null : new FieldDefn(h, owner); }
        public FieldDefn(string name, FieldType field_type) : this(Native.OGR_Fld_Create(name, (int)field_type), null) { }
        ~FieldDefn() { if (owner == null) Native.OGR_Fld_Destroy(h); }

        public void SetWidth(int width) { Native.OGR_Fld_SetWidth(h, width); }
        public int GetWidth() { return Native.OGR_Fld_GetWidth(h); }
        public string GetNameRef() { return GdalNative.Str(Native.OGR_Fld_GetNameRef(h)); }
        public FieldType GetFieldType() { return (FieldType)Native.OGR_Fld_GetType(h); }
        public FieldSubType GetSubType() { return (FieldSubType)Native.OGR_Fld_GetSubType(h); }
    }

    public class Feature
    {
        internal IntPtr h;
        internal Feature(IntPtr h) { this.h = h; }
        public Feature(FeatureDefn feature_def) : this(Native.OGR_F_Create(feature_def.h)) { }
        ~Feature() { Dispose(); }

        // Geometries and field definitions got from this feature are not to be used afterwards.
        public void Dispose()
        {
            if (h != IntPtr.Zero) Native.OGR_F_Destroy(h);
            h = IntPtr.Zero;
            GC.SuppressFinalize(this);
        }

        public long GetFID() { return Native.OGR_F_GetFID(h); }
        public int GetFieldCount() { return Native.OGR_F_GetFieldCount(h); }
        public int GetFieldIndex(string field_name) { return Native.OGR_F_GetFieldIndex(h, field_name); }
        public FieldDefn GetFieldDefnRef(int id) { return FieldDefn.Wrap(Native.OGR_F_GetFieldDefnRef(h, id), this); }
        public FieldType GetFieldType(int id) { return GetFieldDefnRef(id).GetFieldType(); }
        public bool IsFieldSet(int id) { return Native.OGR_F_IsFieldSet(h, id) != 0; }
        public string GetFieldAsString(int id) { return GdalNative.Str(Native.OGR_F_GetFieldAsString(h, id)); }
        public int GetFieldAsInteger(int id) { return Native.OGR_F_GetFieldAsInteger(h, id); }
        public long GetFieldAsInteger64(int id) { return Native.OGR_F_GetFieldAsInteger64(h, id); }
        public double GetFieldAsDouble(int id) { return Native.OGR_F_GetFieldAsDouble(h, id); }
        public void SetField(int id, string value) { Native.OGR_F_SetFieldString(h, id, value); }
        public void SetField(int id, int value) { Native.OGR_F_SetFieldInteger(h, id, value); }
        public void SetField(int id, double value) { Native.OGR_F_SetFieldDouble(h, id, value); }

        public void SetField(int id, int year, int month, int day, int hour, int minute, int second, int tzflag)
        {
            Native.OGR_F_SetFieldDateTime(h, id, year, month, day, hour, minute, second, tzflag);
        }

        // The feature keeps its own copy of the geometry; 0 means success.
        public int SetGeometry(Geometry geom) { return Native.OGR_F_SetGeometry(h, geom == null ? IntPtr.Zero : geom.h); }
        public Geometry GetGeometryRef() { return Geometry.Wrap(Native.OGR_F_GetGeometryRef(h), this); }
        public string GetStyleString() { return GdalNative.Str(Native.OGR_F_GetStyleString(h)); }
    }

    public class Geometry
    {
        internal readonly IntPtr h;
        private readonly object owner; // null: this object owns the handle
        private Geometry(IntPtr h, object owner) { this.h = h; this.owner = owner; }
        internal static Geometry Wrap(IntPtr h, object owner) { return h == IntPtr.Zero ? null : new Geometry(h, owner); }
        public Geometry(wkbGeometryType type) : this(Native.OGR_G_CreateGeometry((int)type), null) { }
        ~Geometry() { if (owner == null) Native.OGR_G_DestroyGeometry(h); }

        public wkbGeometryType GetGeometryType() { return (wkbGeometryType)Native.OGR_G_GetGeometryType(h); }
        public void AddPoint(double x, double y, double z) { Native.OGR_G_AddPoint(h, x, y, z); }

        // Adds a copy of other; 0 means success.
        public int AddGeometry(Geometry other) { return Native.OGR_G_AddGeometry(h, other.h); }
        public int GetGeometryCount() { return Native.OGR_G_GetGeometryCount(h); }
        public Geometry GetGeometryRef(int geom) { return Wrap(Native.OGR_G_GetGeometryRef(h, geom), this); }
        public int GetPointCount() { return Native.OGR_G_GetPointCount(h); }

        // Fills x, y and, where the array has room, z (0 for a 2D geometry).
        public void GetPoint(int iPoint, double[] argout)
        {
            double x, y, z;
            Native.OGR_G_GetPoint(h, iPoint, out x, out y, out z);
            argout[0] = x; argout[1] = y;
            if (argout.Length > 2) argout[2] = z;
        }

        public bool IsRing() { return Native.OGR_G_IsRing(h) != 0; }
        public bool Intersect(Geometry other) { return Native.OGR_G_Intersects(h, other.h) != 0; }
        public Geometry Intersection(Geometry other) { return Wrap(Native.OGR_G_Intersection(h, other.h), null); }
        public Geometry ConvexHull() { return Wrap(Native.OGR_G_ConvexHull(h), null); }
        public Geometry Buffer(double distance, int quadsecs) { return Wrap(Native.OGR_G_Buffer(h, distance, quadsecs), null); }

        // A collection of triangles as polygons (onlyEdges 0) or of edges as lines.
        public Geometry DelaunayTriangulation(double dfTolerance, int bOnlyEdges)
        {
            return Wrap(Native.OGR_G_DelaunayTriangulation(h, dfTolerance, bOnlyEdges), null);
        }
    }
}
