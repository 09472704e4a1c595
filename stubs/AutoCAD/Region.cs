// Stand-in of AutoCAD's Region and Solid3d: a region is a set of closed straight-edged loops
// (outer loops counter-clockwise, holes clockwise); boolean operations split both outlines at their
// crossings and keep the pieces that bound the result. A solid is a region extruded by a height.
// The drawing (CadCore.CadLoops) keeps the loops and the height.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using CadCore;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Region : Entity
    {
        internal CadLoops R => (CadLoops)C;
        public Region() : this(new CadLoops { Kind = "REGION" }) { }
        internal Region(CadLoops r) : base(r) { }
        /// <summary>The loops in XY, as the drawing keeps them.</summary>
        internal List<List<Point2d>> Loops
        {
            get => R.Loops.Select(l => l.Select(p => new Point2d(p.X, p.Y)).ToList()).ToList();
            set { R.Loops.Clear(); R.Loops.AddRange(value.Select(l => l.Select(p => new CadPoint(p.X, p.Y)).ToList())); }
        }
        const double Eps = 1e-6;

        public static DBObjectCollection CreateFromCurves(DBObjectCollection curves)
        {
            var r = new DBObjectCollection();
            foreach (DBObject o in curves)
            {
                // Only polylines with at least three vertices become regions, and their bulges are
                // dropped because only the vertex points are read. AutoCAD also builds regions
                // from circles, arcs, ellipses, splines and lines joined end to end, and it keeps
                // arc segments curved.
                if (!(o is Polyline pl) || pl.NumberOfVertices < 3) continue;
                var loop = Enumerable.Range(0, pl.NumberOfVertices).Select(pl.GetPoint2dAt).ToList();
                if (loop.Count > 1 && loop[0].GetDistanceTo(loop[loop.Count - 1]) < Eps) loop.RemoveAt(loop.Count - 1);
                if (Signed(loop) < 0) loop.Reverse();
                if (Math.Abs(Signed(loop)) < Eps) continue;
                r.Add(new Region { Loops = new List<List<Point2d>> { loop }, Layer = pl.Layer });
            }
            if (r.Count == 0) throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput);
            return r;
        }

        static double Signed(List<Point2d> l)
        {
            double a = 0; for (int i = 0; i < l.Count; i++) { var p = l[i]; var q = l[(i + 1) % l.Count]; a += p.X * q.Y - q.X * p.Y; }
            return a / 2;
        }
        public double Area => Loops.Sum(Signed);
        public double Perimeter => Loops.Sum(l => Enumerable.Range(0, l.Count).Sum(i => l[i].GetDistanceTo(l[(i + 1) % l.Count])));

        static bool Inside(List<List<Point2d>> loops, Point2d p)
        {
            bool c = false;
            foreach (var l in loops)
                for (int i = 0, j = l.Count - 1; i < l.Count; j = i++)
                    if ((l[i].Y > p.Y) != (l[j].Y > p.Y) && p.X < (l[j].X - l[i].X) * (p.Y - l[i].Y) / (l[j].Y - l[i].Y) + l[i].X) c = !c;
            return c;
        }

        static IEnumerable<LineSegment2d> Edges(List<List<Point2d>> loops) =>
            loops.SelectMany(l => Enumerable.Range(0, l.Count).Select(i => new LineSegment2d(l[i], l[(i + 1) % l.Count])));

        /// <summary>Splits each edge at every point where an edge of either region meets it.</summary>
        static List<LineSegment2d> Split(List<LineSegment2d> edges, List<LineSegment2d> all)
        {
            var result = new List<LineSegment2d>();
            foreach (var e in edges)
            {
                var d = e.EndPoint - e.StartPoint; double len2 = d.LengthSqrd;
                var ts = new List<double> { 0, 1 };
                foreach (var o in all)
                {
                    var x = e.IntersectWith(o); if (x != null) ts.Add((x[0] - e.StartPoint).DotProduct(d) / len2);
                    foreach (var p in new[] { o.StartPoint, o.EndPoint }) if (e.GetDistanceTo(p) < Eps) ts.Add((p - e.StartPoint).DotProduct(d) / len2);
                }
                ts = ts.Where(t => t >= 0 && t <= 1).OrderBy(t => t).ToList();
                for (int i = 0; i + 1 < ts.Count; i++)
                    if ((ts[i + 1] - ts[i]) * Math.Sqrt(len2) > Eps) result.Add(new LineSegment2d(e.StartPoint + d * ts[i], e.StartPoint + d * ts[i + 1]));
            }
            return result;
        }

        public void BooleanOperation(BooleanOperationType op, Region other)
        {
            var a = Loops; var b = other.Loops;
            Func<Point2d, bool> inResult;
            switch (op)
            {
                case BooleanOperationType.BoolSubtract: inResult = p => Inside(a, p) && !Inside(b, p); break;
                case BooleanOperationType.BoolIntersect: inResult = p => Inside(a, p) && Inside(b, p); break;
                default: inResult = p => Inside(a, p) || Inside(b, p); break;
            }
            var ea = Edges(a).ToList(); var eb = Edges(b).ToList(); var all = ea.Concat(eb).ToList();
            var kept = new List<LineSegment2d>();
            foreach (var s in Split(ea, all).Concat(Split(eb, all)))
            {
                var m = s.MidPoint; var d = (s.EndPoint - s.StartPoint).GetNormal(); var n = new Vector2d(-d.Y, d.X) * 1e-4;
                bool left = inResult(m + n), right = inResult(m - n);
                var k = left && !right ? s : right && !left ? new LineSegment2d(s.EndPoint, s.StartPoint) : null;
                if (k != null && !kept.Any(x => x.StartPoint.GetDistanceTo(k.StartPoint) < Eps && x.EndPoint.GetDistanceTo(k.EndPoint) < Eps)) kept.Add(k);
            }
            Loops = Chain(kept);
            other.Loops = new List<List<Point2d>>();
        }

        static List<List<Point2d>> Chain(List<LineSegment2d> segs)
        {
            var loops = new List<List<Point2d>>();
            while (segs.Count > 0)
            {
                var loop = new List<Point2d> { segs[0].StartPoint }; var end = segs[0].EndPoint; segs.RemoveAt(0);
                while (end.GetDistanceTo(loop[0]) > Eps)
                {
                    int i = segs.FindIndex(s => s.StartPoint.GetDistanceTo(end) < Eps);
                    if (i < 0) break;
                    loop.Add(end); end = segs[i].EndPoint; segs.RemoveAt(i);
                }
                // drop vertices in the middle of straight runs
                for (int i = loop.Count - 1; i >= 0 && loop.Count > 2; i--)
                {
                    var p = loop[(i + loop.Count - 1) % loop.Count]; var q = loop[(i + 1) % loop.Count];
                    if (new LineSegment2d(p, q).GetDistanceTo(loop[i]) < Eps) loop.RemoveAt(i);
                }
                if (loop.Count > 2) loops.Add(loop);
            }
            return loops;
        }

        internal override IEnumerable<Point3d> Points => Loops.SelectMany(l => l).Select(p => new Point3d(p.X, p.Y, 0));
        internal override IEnumerable<LineSegment3d> Segments => Edges(Loops).Select(s => new LineSegment3d(new Point3d(s.StartPoint.X, s.StartPoint.Y, 0), new Point3d(s.EndPoint.X, s.EndPoint.Y, 0)));
        internal override void Transform(Matrix3d m) => Loops = Loops.Select(l => l.Select(p => { var q = m.Apply(new Point3d(p.X, p.Y, 0)); return new Point2d(q.X, q.Y); }).ToList()).ToList();
        internal override void DefaultExplode(DBObjectCollection set) { foreach (var s in Segments) set.Add(new Line(s.StartPoint, s.EndPoint) { Layer = Layer, Color = Color }); }
        internal override void Show(WorldDraw wd) { foreach (var l in Loops) wd.Lines.Add("loop " + string.Join(" ", l)); }
    }

    public class Solid3d : Entity
    {
        CadLoops S => (CadLoops)C;
        public Solid3d() : this(new CadLoops { Kind = "3DSOLID" }) { }
        internal Solid3d(CadLoops s) : base(s) { }
        /// <summary>The base region (over the same loops).</summary>
        Region Base => new Region(S);
        /// <summary>
        /// taperAngle is ignored and the base is always lifted straight along Z, unlike AutoCAD,
        /// which slopes the sides for a nonzero taper angle; Volume below relies on this straight
        /// extrusion.
        /// </summary>
        public void Extrude(Region region, double height, double taperAngle) { Base.Loops = region.Loops; S.Height = height; }
        public double Volume => Math.Abs(Base.Area * S.Height);
        internal override IEnumerable<Point3d> Points => Base.Points.Concat(Base.Points.Select(p => p + new Vector3d(0, 0, S.Height)));
        /// <summary>
        /// Only the base loops move: Height is not scaled and any Z part of the result is dropped,
        /// unlike AutoCAD, where a scaling transform scales the whole solid.
        /// </summary>
        internal override void Transform(Matrix3d m) => Base.Transform(m);
        internal override void Show(WorldDraw wd) { if (S.Loops.Count > 0) { Base.Show(wd); wd.Lines.Add("extruded " + Point2d.Fmt(S.Height)); } }
    }
}
