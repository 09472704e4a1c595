// Stand-in of the AutoCAD user at the keyboard and mouse: the prompts of the .NET API take their
// answers from the CAD stand-in's script (stubs/CAD, CadCore.CadScript: "point x,y", "int n",
// "string s", "pick x,y" / "pick #id", "window x1,y1 x2,y2", "select id id", "cancel"), ids being
// the drawing's (an entity's handle); selections also take "crossing x1,y1 x2,y2", "all" and "last",
// a point prompt a "string" keyword, and an integer prompt an empty "string" (Enter). The arguments of a
// LISP (command ...) answer the prompts of the command it runs before the script does.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using CadCore;

namespace Autodesk.AutoCAD
{
    public static class ScriptedInput
    {
        internal const double PickBox = 10;

        /// <summary>Answers that a LISP (command ...) hands to the command it runs, taken before the script's.</summary>
        internal static readonly Queue<CadAnswer> Given = new Queue<CadAnswer>();

        /// <summary>The next answer of the given kinds (a given one, else the CAD script's); null for a cancel.</summary>
        internal static CadAnswer Next(string prompt, params string[] kinds)
        {
            prompt = (prompt ?? "").Replace("\n", "").Trim();
            CadAnswer a;
            if (Given.Count == 0) a = CadScript.Current.Next(prompt, kinds);
            else if (!kinds.Contains((a = Given.Dequeue()).Keyword)) throw new CadScriptException("(command) argument '" + a.Argument + "' answers no " + string.Join("/", kinds) + " prompt (" + prompt + ")");
            Host.Log("  " + prompt + " <- " + a.Keyword + " " + a.Argument);
            return a.Cancelled ? null : a;
        }

        internal static Entity ById(Database db, string arg) =>
            long.TryParse(arg.TrimStart('#'), NumberStyles.Integer, CultureInfo.InvariantCulture, out long h) ? db.GetObjectId(false, new Handle(h), 0).Obj as Entity : null;

        internal static Point3d Point(string s) { var c = CadPoint.Parse(s.Trim()); return new Point3d(c.X, c.Y, c.Z); }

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

        internal static bool Inside(IList<Point3d> poly, Point3d p)
        {
            bool c = false;
            for (int i = 0, j = poly.Count - 1; i < poly.Count; j = i++)
                if ((poly[i].Y > p.Y) != (poly[j].Y > p.Y) && p.X < (poly[j].X - poly[i].X) * (p.Y - poly[i].Y) / (poly[j].Y - poly[i].Y) + poly[i].X) c = !c;
            return c;
        }

        internal static List<ObjectId> Select(Editor ed, CadAnswer ans, SelectionFilter f)
        {
            var w = ans.Argument.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            var kw = ans.Keyword;
            if ((kw == "window" || kw == "crossing") && w.Length == 2 && TryPoint(w[0], out var a) && TryPoint(w[1], out var b)) return ed.Window(a, b, kw == "crossing", f);
            if (kw == "all") return ed.All(f);
            IEnumerable<Entity> found;
            if (kw == "last") found = ed.All(null).Select(i => (Entity)i.Obj).Reverse().Take(1);
            else if (kw == "pick") found = new[] { ed.Picked(ans.Argument) };
            else found = w.Select(x => ById(ed.Document.Database, x));
            return found.Where(e => e != null && !e.IsErased && (f == null || f.Matches(e))).Select(e => e.ObjectId).Distinct().ToList();
        }
    }
}
