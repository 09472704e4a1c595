using System;
using System.Collections.Generic;
using System.Linq;
using Clipper2Lib;

namespace Snow
{
    /// <summary>PointInPolygon results (Clipper's convention): 1 inside, 0 outside, -1 on the edge.</summary>
    public static class PointInPo
    {
        public const int InPoint = 1;
        public const int OutPoint = 0;
    }

    public static class PolPtPos
    {
        public const int In = 1;
        public const int Out = 0;
    }

    /// <summary>
    /// 多边形: a closed ring of points. The booleans and Correction run on Clipper2 with the
    /// non-zero fill rule.
    /// </summary>
    public class Polygon : List<Point2d>
    {
        public Polygon()
        {
        }

        public Polygon(IEnumerable<Point2d> ps) : base(ps)
        {
        }

        /// <summary>Index taken around the ring, so -1 is the last point and Count the first.</summary>
        public Point2d At(int i)
        {
            return this[((i % Count) + Count) % Count];
        }

        public void SetAt(int i, Point2d p)
        {
            this[((i % Count) + Count) % Count] = p;
        }

        public Bound2d Bound
        {
            get { return new Bound2d(this); }
        }

        /// <summary>面积, signed by the winding: positive counter-clockwise (the outlines the booleans
        /// give), negative clockwise (their holes)</summary>
        public double Area()
        {
            return Clipper.Area(ToPath());
        }

        /// <summary>1 inside, 0 outside, -1 on the edge</summary>
        public int PointInPolygon(Point2d p)
        {
            PointInPolygonResult r = Clipper.PointInPolygon(new PointD(p.X, p.Y), ToPath(), Precision);
            return r == PointInPolygonResult.IsInside ? 1 : r == PointInPolygonResult.IsOutside ? 0 : -1;
        }

        /// <summary>修正: resolves self-intersections into simple polygons</summary>
        public PolygonList Correction()
        {
            return PolygonList.From(Clipper.Union(new PathsD { ToPath() }, new PathsD(), FillRule.NonZero, Precision));
        }

        public static Polygon operator <<(Polygon a, Point2d p)
        {
            a.Add(p);
            return a;
        }

        public static PolygonList operator +(Polygon a, Polygon b)
        {
            return new PolygonList { a } + b;
        }

        public static PolygonList operator -(Polygon a, Polygon b)
        {
            return new PolygonList { a } - b;
        }

        /// <summary>Decimal places kept by the clipping.</summary>
        internal const int Precision = 4;

        internal PathD ToPath()
        {
            PathD p = new PathD(Count);
            foreach (Point2d pt in this)
                p.Add(new PointD(pt.X, pt.Y));
            return p;
        }
    }

    /// <summary>
    /// 多边形集: outlines and holes (holes wind the other way).
    /// </summary>
    public class PolygonList : List<Polygon>
    {
        public PolygonList()
        {
        }

        public PolygonList(IEnumerable<Polygon> ps) : base(ps)
        {
        }

        public Bound2d Bound
        {
            get
            {
                Bound2d b = new Bound2d();
                foreach (Polygon p in this)
                    b.Merge(p.Bound);
                return b;
            }
        }

        /// <summary>面积 of the union, holes taken out</summary>
        public double Area()
        {
            return Math.Abs(Clipper.Area(Clipper.Union(ToPaths(), new PathsD(), FillRule.NonZero, Polygon.Precision)));
        }

        public PolygonList Correction()
        {
            return From(Clipper.Union(ToPaths(), new PathsD(), FillRule.NonZero, Polygon.Precision));
        }

        public static PolygonList operator +(PolygonList a, PolygonList b)
        {
            return From(Clipper.Union(a.ToPaths(), b.ToPaths(), FillRule.NonZero, Polygon.Precision));
        }

        public static PolygonList operator +(PolygonList a, Polygon b)
        {
            return a + new PolygonList { b };
        }

        public static PolygonList operator -(PolygonList a, PolygonList b)
        {
            return From(Clipper.Difference(a.ToPaths(), b.ToPaths(), FillRule.NonZero, Polygon.Precision));
        }

        public static PolygonList operator -(PolygonList a, Polygon b)
        {
            return a - new PolygonList { b };
        }

        internal PathsD ToPaths()
        {
            PathsD ps = new PathsD(Count);
            foreach (Polygon p in this)
                ps.Add(p.ToPath());
            return ps;
        }

        internal static PolygonList From(PathsD ps)
        {
            PolygonList l = new PolygonList();
            foreach (PathD p in ps)
                l.Add(new Polygon(p.Select(pt => new Point2d(pt.x, pt.y))));
            return l;
        }
    }
}
