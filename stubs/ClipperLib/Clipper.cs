// Stand-in: the members of Clipper 1 (namespace ClipperLib, clipper_library.dll) that sellaTia calls, over the
// served Clipper2 package, which does the clipping and the offsetting. Points are integers, as in Clipper 1;
// a polygon is a List<IntPoint>, a set of polygons a List<List<IntPoint>>.
using System.Collections.Generic;
using System.Linq;
using C2 = Clipper2Lib;

namespace ClipperLib
{
    public struct IntPoint
    {
        public long X;
        public long Y;
        public IntPoint(long x, long y) { X = x; Y = y; }
    }

    public enum ClipType { ctIntersection, ctUnion, ctDifference }
    public enum PolyType { ptSubject, ptClip }
    public enum PolyFillType { pftNonZero }
    public enum JoinType { jtMiter }

    public class Clipper
    {
        readonly C2.Paths64 subject = new C2.Paths64(), clip = new C2.Paths64();

        public void AddPolygon(List<IntPoint> polygon, PolyType polyType) => (polyType == PolyType.ptSubject ? subject : clip).Add(ToPath(polygon));

        public void AddPolygons(List<List<IntPoint>> polygons, PolyType polyType)
        {
            foreach (var polygon in polygons) AddPolygon(polygon, polyType);
        }

        // Clipper2 takes one fill rule for subject and clip; non-zero is the only fill type called.
        public bool Execute(ClipType clipType, List<List<IntPoint>> solution, PolyFillType subjFillType, PolyFillType clipFillType)
        {
            var clipper = new C2.Clipper64();
            clipper.AddSubject(subject);
            clipper.AddClip(clip);
            var result = new C2.Paths64();
            bool done = clipper.Execute(clipType == ClipType.ctIntersection ? C2.ClipType.Intersection
                : clipType == ClipType.ctUnion ? C2.ClipType.Union : C2.ClipType.Difference, C2.FillRule.NonZero, result);
            solution.Clear();
            solution.AddRange(ToPolygons(result));
            return done;
        }

        // Grows (delta > 0) or shrinks each closed polygon by delta; without a join type, corners are squared off.
        public static List<List<IntPoint>> OffsetPolygons(List<List<IntPoint>> polygons, double delta) =>
            Offset(polygons, delta, C2.JoinType.Square, 2);

        // jtMiter, the only join type called: sharp corners, cut where they reach past miterLimit * delta.
        public static List<List<IntPoint>> OffsetPolygons(List<List<IntPoint>> polygons, double delta, JoinType joinType, double miterLimit) =>
            Offset(polygons, delta, C2.JoinType.Miter, miterLimit);

        static List<List<IntPoint>> Offset(List<List<IntPoint>> polygons, double delta, C2.JoinType joinType, double miterLimit) =>
            ToPolygons(C2.Clipper.InflatePaths(new C2.Paths64(polygons.Select(ToPath)), delta, joinType, C2.EndType.Polygon, miterLimit, 0));

        static C2.Path64 ToPath(List<IntPoint> polygon) => new C2.Path64(polygon.Select(p => new C2.Point64(p.X, p.Y)));

        static List<List<IntPoint>> ToPolygons(C2.Paths64 paths) => paths.Select(path => path.Select(p => new IntPoint(p.X, p.Y)).ToList()).ToList();
    }
}
