// Stand-in of the AutoCAD user at the keyboard and mouse: answers to prompts from a plain text
// script, one answer a line ("x,y[,z]" a point or a pick, a number, a word; "window x1,y1 x2,y2",
// "crossing x1,y1 x2,y2", "all", "last" or picks "x,y;x,y" a selection; an empty line is Enter;
// "cancel" is Esc). Lines starting with '#' are comments. When the script runs out, prompts are cancelled.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD
{
    public class ScriptedInput
    {
        readonly LinkedList<string> answers = new LinkedList<string>();
        internal const double PickBox = 10;
        public ScriptedInput(params string[] lines) { foreach (var l in lines) Add(l); }
        public static ScriptedInput FromFile(string path) => new ScriptedInput(File.ReadAllLines(path));
        public bool IsEmpty => answers.Count == 0;
        public void Add(string line) { if (!line.TrimStart().StartsWith("#")) answers.AddLast(line.Trim()); }
        internal void Push(IEnumerable<string> first) { foreach (var s in first.Reverse()) answers.AddFirst(s); }

        /// <summary>The next answer; null for a cancel (or no answer left).</summary>
        internal string Next(string kind, string prompt)
        {
            string s = null;
            if (answers.Count > 0) { s = answers.First.Value; answers.RemoveFirst(); }
            if (s != null && s.Equals("cancel", StringComparison.OrdinalIgnoreCase)) s = null;
            Host.Log("  " + kind + " " + (prompt ?? "").Replace("\n", "").Trim() + " <- " + (s ?? "(cancel)"));
            return s;
        }

        public static bool TryPoint(string s, out Point3d p)
        {
            p = default(Point3d);
            var a = s.Split(',');
            if (a.Length < 2 || a.Length > 3) return false;
            var v = new double[3];
            for (int i = 0; i < a.Length; i++) if (!double.TryParse(a[i], NumberStyles.Float, CultureInfo.InvariantCulture, out v[i])) return false;
            p = new Point3d(v[0], v[1], v[2]);
            return true;
        }

        internal static double Distance(Entity e, Point3d p)
        {
            var segs = e.Segments.ToList();
            if (e is Line || e is Polyline) return segs.Count == 0 ? double.MaxValue : segs.Min(s => new LineSegment2d(new Point2d(s.StartPoint.X, s.StartPoint.Y), new Point2d(s.EndPoint.X, s.EndPoint.Y)).GetDistanceTo(new Point2d(p.X, p.Y)));
            var pts = e.Points.ToList(); if (pts.Count == 0) return double.MaxValue;
            var b = Extents3d.Of(pts);
            double dx = Math.Max(Math.Max(b.MinPoint.X - p.X, 0), p.X - b.MaxPoint.X), dy = Math.Max(Math.Max(b.MinPoint.Y - p.Y, 0), p.Y - b.MaxPoint.Y);
            return Math.Sqrt(dx * dx + dy * dy);
        }

        internal static bool CrossesBox(Entity e, double x1, double y1, double x2, double y2)
        {
            var box = new Polyline(); box.Closed = true;
            box.AddVertexAt(0, new Point2d(x1, y1), 0, 0, 0); box.AddVertexAt(1, new Point2d(x2, y1), 0, 0, 0);
            box.AddVertexAt(2, new Point2d(x2, y2), 0, 0, 0); box.AddVertexAt(3, new Point2d(x1, y2), 0, 0, 0);
            var pts = new Point3dCollection(); e.IntersectWith(box, Intersect.OnBothOperands, pts, 0, 0);
            return pts.Count > 0;
        }

        internal static bool TouchesPolygon(Entity e, Point3dCollection poly)
        {
            var pl = new Polyline(); pl.Closed = true;
            for (int i = 0; i < poly.Count; i++) pl.AddVertexAt(i, new Point2d(poly[i].X, poly[i].Y), 0, 0, 0);
            if (e.Points.Any(p => Inside(poly, p))) return true;
            var pts = new Point3dCollection(); e.IntersectWith(pl, Intersect.OnBothOperands, pts, 0, 0);
            return pts.Count > 0;
        }

        static bool Inside(Point3dCollection poly, Point3d p)
        {
            bool c = false;
            for (int i = 0, j = poly.Count - 1; i < poly.Count; j = i++)
                if ((poly[i].Y > p.Y) != (poly[j].Y > p.Y) && p.X < (poly[j].X - poly[i].X) * (p.Y - poly[i].Y) / (poly[j].Y - poly[i].Y) + poly[i].X) c = !c;
            return c;
        }

        internal static List<ObjectId> Select(Editor ed, string s, SelectionFilter f)
        {
            var w = s.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            if (w.Length == 0) return new List<ObjectId>();
            var kw = w[0].ToLowerInvariant();
            if ((kw == "window" || kw == "crossing") && w.Length == 3 && TryPoint(w[1], out var a) && TryPoint(w[2], out var b)) return ed.Window(a, b, kw == "crossing", f);
            if (kw == "all") return ed.All(f);
            if (kw == "last") { var l = ed.All(null).LastOrDefault(); return l.IsNull || (f != null && !f.Matches((Entity)l.GetObject(OpenMode.ForRead))) ? new List<ObjectId>() : new List<ObjectId> { l }; }
            var ids = new List<ObjectId>();
            foreach (var pick in s.Split(';'))
                if (TryPoint(pick.Trim(), out var p) && ed.Pick(p) is Entity e && (f == null || f.Matches(e)) && !ids.Contains(e.ObjectId)) ids.Add(e.ObjectId);
            return ids;
        }
    }
}
