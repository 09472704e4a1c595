// Stand-in of AutoCAD's Autodesk.AutoCAD.GraphicsInterface: a recording "display". Whatever an
// entity or an overrule draws is kept as text lines (the drawing dump prints them).
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public enum ArcType { ArcSimple = 0, ArcSector = 1, ArcChord = 2 }

    public class Drawable : RXObject
    {
        /// <summary>The object's own display, below any overrule.</summary>
        internal virtual void Show(WorldDraw wd) { }
        /// <summary>Draws through the overrules registered for the object's class, then its own display.</summary>
        internal static void Display(Drawable d, WorldDraw wd)
        {
            var first = Overrule.Chain<DrawableOverrule>(d).FirstOrDefault();
            if (first != null) first.WorldDraw(d, wd); else d.Show(wd);
        }
    }

    public class DrawableOverrule : Overrule
    {
        public virtual bool WorldDraw(Drawable drawable, WorldDraw wd)
        {
            var next = Next<DrawableOverrule>(drawable);
            if (next != null) return next.WorldDraw(drawable, wd);
            drawable.Show(wd);
            return true;
        }
        /// <summary>
        /// Empty here, so nothing is drawn per viewport; AutoCAD's base passes the call on to the
        /// drawable's own viewport drawing.
        /// </summary>
        public virtual void ViewportDraw(Drawable drawable, ViewportDraw vd) { }
    }

    public class SubEntityTraits
    {
        internal WorldGeometry G;
        short color;
        /// <summary>
        /// Only Color is written to the record here. TrueColor, LineWeight and Layer are stored but
        /// leave no trace, while in AutoCAD each one affects the primitives drawn after it.
        /// </summary>
        public short Color { get => color; set { color = value; G.Lines.Add("color " + value); } }
        public Colors.EntityColor TrueColor { get; set; }
        public LineWeight LineWeight { get; set; }
        public ObjectId Layer { get; set; }
    }

    public class FontDescriptor
    {
        public string TypeFace { get; }
        public bool Bold { get; }
        public bool Italic { get; }
        public FontDescriptor(string typeFace, bool bold, bool italic, int charset, int pitchAndFamily) { TypeFace = typeFace; Bold = bold; Italic = italic; }
    }

    public class TextStyle : IDisposable
    {
        public void Dispose() { }
        public double TextSize { get; set; } = 1;
        public double XScale { get; set; } = 1;
        public string FileName { get; set; } = "";
        public string BigFontFileName { get; set; } = "";
        public FontDescriptor Font { get; set; }
        /// <summary>Extents of the text in its own plane: 0.7 of the height per narrow character, a full height per wide one.</summary>
        public Extents2d ExtentsBox(string text, bool noRaw, bool ignoreLength, WorldDraw wd)
        {
            double w = (text ?? "").Sum(c => c < 0x2E80 ? 0.7 : 1.0) * TextSize * XScale;
            return new Extents2d(0, 0, w, TextSize);
        }
    }

    public class Viewport
    {
        /// <summary>
        /// Fixed to +Z here; AutoCAD reports the viewport's actual view direction.
        /// </summary>
        public Vector3d ViewDirection => Vector3d.ZAxis;
        /// <summary>Pixels per drawing unit: the stand-in's view shows one unit per pixel.</summary>
        public Point2d GetNumPixelsInUnitSquare(Point3d p) => new Point2d(1, 1);
    }

    /// <summary>Records the primitives drawn.</summary>
    public class WorldGeometry
    {
        internal readonly List<string> Lines = new List<string>();
        internal WorldDraw Owner;
        static string P(Point3d p) => p.ToString();
        public bool WorldLine(Point3d a, Point3d b) { Lines.Add("line " + P(a) + " " + P(b)); return true; }
        public bool Polyline(Point3dCollection pts, Vector3d normal, IntPtr subId) { Lines.Add("polyline " + string.Join(" ", pts.Select(P))); return true; }
        public bool Polyline(DatabaseServices.Polyline pl, int from, int segments)
        {
            var pts = new List<string>();
            for (int i = from; i <= from + segments && i < pl.NumberOfVertices + (pl.Closed ? 1 : 0); i++) pts.Add(pl.GetPoint2dAt(i % pl.NumberOfVertices).ToString());
            Lines.Add("polyline " + string.Join(" ", pts));
            return true;
        }
        public bool Polygon(Point3dCollection pts) { Lines.Add("polygon " + string.Join(" ", pts.Select(P))); return true; }
        public bool Circle(Point3d c, double r, Vector3d normal) { Lines.Add("circle " + P(c) + " r=" + Point2d.Fmt(r)); return true; }
        public bool CircularArc(Point3d c, double r, Vector3d normal, Vector3d start, double sweep, ArcType t) { Lines.Add("arc " + P(c) + " r=" + Point2d.Fmt(r) + " sweep=" + Point2d.Fmt(sweep)); return true; }
        public bool Text(Point3d pos, Vector3d normal, Vector3d direction, string text, bool raw, TextStyle style)
        {
            Lines.Add("text " + P(pos) + " h=" + Point2d.Fmt(style?.TextSize ?? 0) + " \"" + text + "\"");
            return true;
        }
        public bool Text(Point3d pos, Vector3d normal, Vector3d direction, double height, double width, double oblique, string text)
        {
            Lines.Add("text " + P(pos) + " h=" + Point2d.Fmt(height) + " \"" + text + "\"");
            return true;
        }
        public bool Draw(Drawable d) { Drawable.Display(d, Owner); return true; }
    }

    public class WorldDraw
    {
        public WorldGeometry Geometry { get; }
        public SubEntityTraits SubEntityTraits { get; }
        public WorldDraw() { Geometry = new WorldGeometry { Owner = this }; SubEntityTraits = new SubEntityTraits { G = Geometry }; }
        internal List<string> Lines => Geometry.Lines;
        /// <summary>
        /// Always false here; in AutoCAD it turns true when the regeneration is to be cut short.
        /// </summary>
        public bool RegenAbort => false;
        public bool IsDragging { get; internal set; }
    }

    public class ViewportDraw : WorldDraw
    {
        public Viewport Viewport { get; } = new Viewport();
    }

    public enum LineWeight { ByLayer = -1 }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    public struct Extents2d
    {
        public Point2d MinPoint, MaxPoint;
        public Extents2d(double x1, double y1, double x2, double y2) { MinPoint = new Point2d(x1, y1); MaxPoint = new Point2d(x2, y2); }
        public Extents2d(Point2d min, Point2d max) { MinPoint = min; MaxPoint = max; }
    }

    public struct Extents3d
    {
        public Point3d MinPoint, MaxPoint;
        public Extents3d(Point3d min, Point3d max) { MinPoint = min; MaxPoint = max; }
        public void AddPoint(Point3d p)
        {
            MinPoint = new Point3d(Math.Min(MinPoint.X, p.X), Math.Min(MinPoint.Y, p.Y), Math.Min(MinPoint.Z, p.Z));
            MaxPoint = new Point3d(Math.Max(MaxPoint.X, p.X), Math.Max(MaxPoint.Y, p.Y), Math.Max(MaxPoint.Z, p.Z));
        }
        internal static Extents3d Of(IEnumerable<Point3d> pts)
        {
            var l = pts.ToList(); var e = new Extents3d(l[0], l[0]);
            foreach (var p in l) e.AddPoint(p);
            return e;
        }
    }
}
