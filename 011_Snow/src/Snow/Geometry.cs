/*
 * Defines the drawing surface that every entity draws itself through, plus shared helpers built
 * only from its abstract primitives. Walls are made from triangles sent to FillFace, and
 * dimensions from lines, filled arrows and a string. Text becomes flattened glyph outlines taken
 * from a GDI+ GraphicsPath of the generic sans-serif font. These are scaled so that the digit "0"
 * is exactly H high, then aligned, turned and placed. The measured digit height is cached in a
 * static field shared by all instances, so the first text call fixes the scale for the rest of the
 * process.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Snow
{
    /// <summary>
    /// 图元绘制接口: entities draw themselves through it, and each back end (screen, print, pick,
    /// catch, bounds, intersections, explode) does its own work with the primitives.
    /// </summary>
    public abstract class Geometry
    {
        /// <summary>
        /// SetMode(DrawMode) passes the enum's position, so 线条 is 0 and IMPLIED is 3.
        /// </summary>
        public enum DrawMode { 线条, 可见, XOR, IMPLIED }

        /// <summary>圆的分段数 per quarter turn</summary>
        public static int PINHUA = 18;
        /// <summary>圆弧的步长 (radians)</summary>
        public static double ARCPINHUA = Math.PI / 36;

        public byte LastColor_R;
        public byte LastColor_G;
        public byte LastColor_B;
        public byte LastColor_A;
        /// <summary>What the drawing is for: 0 the screen, 2 picking and snapping.</summary>
        public int _Purpose;
        /// <summary>
        /// Set by the catch back end from the world point it is given; MousePoint() returns it.
        /// </summary>
        internal Point3d mousePoint;
        /// <summary>
        /// Dimension styles given to the constructor; Entity.Explode passes null when the entity
        /// has no document.
        /// </summary>
        protected Dictionary<string, DimType> DimTypeS;

        public Geometry(Dictionary<string, DimType> dims)
        {
            DimTypeS = dims;
        }

        public abstract void SetMode(int v);
        public void SetMode(DrawMode m) { SetMode((int)m); }
        public abstract void SetColor(Color c);
        public abstract void SetColor(byte r, byte g, byte b, byte a);
        public abstract void SetColor(byte r, byte g, byte b);
        public abstract void PushMatrix();
        public abstract void PopMatrix();
        public abstract void Translated(Point3d pt);
        public abstract void Rotated(Vector3d n, double a);
        public abstract void Scaled(double x, double y, double z);
        public abstract void StartName(object data);
        public abstract void EndName();
        public abstract void EditText(object data);
        public abstract void DrawLine(Point2d sp, Point2d ep, double startW, double endW);
        public abstract void DrawLine(Point2d sp, Point2d ep);
        public abstract void DrawLine(Point3d sp, Point3d ep);
        public abstract void DrawLine(double x1, double y1, double x2, double y2);
        public abstract void DrawPolyline(IList<PolyPoint> ps, double wide, bool close);
        public abstract void DrawPolyline(IList<Point2d> ps, double wide, bool close);
        public abstract void DrawPolyline(IList<Point2d> ps, bool close);
        public abstract void DrawPolyline(IList<Point3d> ps, bool close);
        public abstract void FillPolyline(IList<Point2d> ps);
        public abstract void DrawCircle(Point3d pt, double r);
        public abstract void FillCircle(Point3d pt, double r);
        public abstract void DrawArc(Point3d circle, double r, double startangle, double endangle);
        public abstract void DrawArc(Point2d sp, Point2d ep, double tu, double wide);
        public abstract void DrawArc(Point2d sp, Point2d ep, double tu);
        public abstract void DrawCylinder(Point3d sp, Point3d ep, double sr, double er);
        public abstract void DrawPolygonList(PolygonList ps, int mod);
        public abstract void DrawPolygon(Polygon ps, int mod);

        /// <summary>
        /// Overload for an open polyline of the given width.
        /// </summary>
        public void DrawPolyline(IList<Point2d> ps, double wide)
        {
            DrawPolyline(ps, wide, false);
        }

        public int Purpose()
        {
            return _Purpose;
        }

        /// <summary>鼠标所在的世界坐标</summary>
        public Point3d MousePoint()
        {
            return mousePoint;
        }

        /// <summary>
        /// By default the triangle's Z is dropped and it is filled as a flat outline; back ends
        /// that need depth override this.
        /// </summary>
        public virtual void FillFace(Point3d a, Point3d b, Point3d c)
        {
            FillPolyline(new Point2d[] { a.To2d(), b.To2d(), c.To2d() });
        }

        /// <summary>侧面: the walls from the outline to the outline moved by h along Z</summary>
        public void FillPolyline(IList<Point2d> ps, double h, bool close)
        {
            // A closed outline also gets the wall from the last point back to the first: 4 points
            // give 4 walls closed and 3 open. An empty open list gives n = -1, so nothing is
            // drawn.
            int n = close ? ps.Count : ps.Count - 1;
            Vector3d z = new Vector3d(0, 0, h);
            for (int i = 0; i < n; i++)
            {
                Point3d a = ps[i].To3d(), b = ps[(i + 1) % ps.Count].To3d();
                // Each wall is a quad split into two triangles sharing the a to b+z diagonal.
                FillFace(a, b, b + z);
                FillFace(a, b + z, a + z);
            }
        }

        public void FillRectangle(Point2d p, double w, double h)
        {
            // Corners run from p along +X, then +Y, back to p's column.
            FillPolyline(new Point2d[] { p, new Point2d(p.X + w, p.Y), new Point2d(p.X + w, p.Y + h), new Point2d(p.X, p.Y + h) });
        }

        /// <summary>
        /// 单行文字: the glyph outlines of a system font, H high (digit height), turned by A, widened
        /// by Xz, placed by alignment (see TextAlign: 0 bottom left, 5 middle centre, 9 top centre).
        /// </summary>
        public virtual void DrawString(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            // Glyph rings are stroked rather than filled, so letters appear as outlines.
            foreach (Point2d[] ring in TextOutline(txt, pt, H, A, Xz, alignment))
                DrawPolyline(ring, true);
        }

        /// <summary>多行文字: lines split at '\n', each H * 1.5 below the last.</summary>
        public virtual void DrawMString(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            if (txt == null)
                return;
            // The step is turned by A so lines stack across the text direction; with H = 2 and A =
            // 0 each line sits 3 units below the last.
            Vector2d down = new Vector2d(0, -H * 1.5).Rotate(A);
            foreach (string line in txt.Split('\n'))
            {
                // Trimming '\r' lets "\r\n" line ends work the same as '\n'.
                DrawString(line.TrimEnd('\r'), pt, H, A, Xz, alignment);
                pt = pt + down.To3d();
            }
        }

        /// <summary>
        /// Also the lock object that serialises GraphicsPath.AddString below.
        /// </summary>
        static readonly FontFamily TextFont = FontFamily.GenericSansSerif;
        /// <summary>
        /// Glyphs are built at an em size of 100 and scaled afterwards, so layout never depends on
        /// the requested height.
        /// </summary>
        const float EM = 100f;
        /// <summary>
        /// Zero means not yet measured; it is filled once by Unit() and then reused.
        /// </summary>
        static double digitHeight;

        static GraphicsPath TextPath(string txt)
        {
            GraphicsPath p = new GraphicsPath();
            // Commit2 lays texts out on a pool thread while the screen draws them: libgdiplus takes one at a time
            lock (TextFont)
                p.AddString(txt, TextFont, (int)FontStyle.Regular, EM, new PointF(0, 0), StringFormat.GenericTypographic);
            return p;
        }

        /// <summary>Scale from font units to a text height of 1.</summary>
        static double Unit()
        {
            // If the font yields no outline for "0", 70 units (0.7 em) is used. If "0" measures 70
            // high, the result is 1/70, and a height of 3.5 gives a scale s of 0.05.
            if (digitHeight == 0)
                using (GraphicsPath p = TextPath("0"))
                    digitHeight = p.PointCount > 0 ? p.GetBounds().Height : EM * 0.7;
            return 1.0 / digitHeight;
        }

        /// <summary>文字宽度 at height h</summary>
        public static double GetStringWidth(string s, double h, double xscale)
        {
            // The width is the right edge of the path bounds, so any space before the first glyph
            // counts. An xscale of 0 is read as 1.
            if (string.IsNullOrEmpty(s))
                return 0.0;
            using (GraphicsPath p = TextPath(s))
                return p.PointCount == 0 ? 0.0 : p.GetBounds().Right * Unit() * h * (xscale == 0 ? 1.0 : xscale);
        }

        internal static List<Point2d[]> TextOutline(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            List<Point2d[]> rings = new List<Point2d[]>();
            if (string.IsNullOrEmpty(txt))
                return rings;
            // A width factor of 0 means unscaled, as in GetStringWidth.
            if (Xz == 0)
                Xz = 1.0;
            double s = Unit() * H;
            // The ascent in em units, converted to path units, is the baseline's distance below
            // the path's top. Subtracting Y from it flips the y axis to point up, with the
            // baseline at 0.
            float baseLine = EM * TextFont.GetCellAscent(FontStyle.Regular) / TextFont.GetEmHeight(FontStyle.Regular);
            using (GraphicsPath p = TextPath(txt))
            {
                if (p.PointCount == 0)
                    return rings;
                // The width is taken before flattening, at the final scale, so Align sees the same
                // width GetStringWidth reports.
                double w = p.GetBounds().Right * s * Xz;
                // Flatten turns the glyphs' curves into straight pieces, with 0.5 font units of
                // tolerance.
                p.Flatten(null, 0.5f);
                double dx, dy;
                Align(alignment, w, H, out dx, out dy);
                // Built from pt and A; it places each aligned local point in the drawing.
                Matrax3d m = Matrax3d.CreateTranslated(pt.ToVector()) * Matrax3d.CreateRotateZ(A);
                PointF[] fs = p.PathPoints;
                byte[] ts = p.PathTypes;
                List<Point2d> ring = null;
                for (int i = 0; i < fs.Length; i++)
                {
                    // The low three bits of a GDI+ path type are 0 for a figure's start point, so
                    // each start closes the current ring and begins a new one. Rings of fewer than
                    // 2 points are dropped.
                    if ((ts[i] & 7) == 0)
                    {
                        if (ring != null && ring.Count > 1)
                            rings.Add(ring.ToArray());
                        ring = new List<Point2d>();
                    }
                    // x is scaled by s and the width factor, y is flipped about the baseline, then
                    // both are shifted by the alignment offset before m places them.
                    ring.Add(m * new Point2d(fs[i].X * s * Xz + dx, (baseLine - fs[i].Y) * s + dy));
                }
                if (ring != null && ring.Count > 1)
                    rings.Add(ring.ToArray());
            }
            return rings;
        }

        /// <summary>Offset of the text's lower left corner from its insertion point.</summary>
        internal static void Align(int alignment, double w, double h, out double dx, out double dy)
        {
            // The low two bits choose the horizontal place and the next two the vertical; each is
            // capped at 2. Alignment 5 gives 1 and 1, so the offsets are -w/2 and -h/2 (middle
            // centre). Alignment 9 gives 1 and 2, so -w/2 and -h (top centre). Alignment 0 gives
            // no offset.
            dx = -Math.Min(alignment & 3, 2) * w * 0.5;
            dy = -Math.Min((alignment >> 2) & 3, 2) * h * 0.5;
        }

        /// <summary>+1 or -1: the factor that turns v so text along it reads upright.</summary>
        public static int Reading(Vector2d v)
        {
            // Leftward vectors, and straight-down ones, give -1. So (-1, 0) is turned to (1, 0),
            // and text reads left to right or bottom to top.
            return v.X < -1e-9 || (Math.Abs(v.X) <= 1e-9 && v.Y < 0) ? -1 : 1;
        }

        /// <summary>带凸度的多段线: straight pieces as lines (of width w), bulged ones as arcs.</summary>
        public static void DrawPolylineW(Geometry g, IList<PolyPoint> ps, double w, bool close)
        {
            // A non-zero C on a point sends the piece to that point's successor as an arc with C
            // as its bulge. Width 0 uses the thin line overload.
            if (ps == null || ps.Count < 2)
                return;
            int n = close ? ps.Count : ps.Count - 1;
            for (int i = 0; i < n; i++)
            {
                PolyPoint a = ps[i], b = ps[(i + 1) % ps.Count];
                if (a.C != 0)
                    g.DrawArc(a.Point(), b.Point(), a.C, w);
                else if (w > 0)
                    g.DrawLine(a.Point(), b.Point(), w, w);
                else
                    g.DrawLine(a.Point(), b.Point());
            }
        }

        /// <summary>钢筋三维: a cylinder of radius r along each piece of the bar; sides is not used.</summary>
        public static void DrawCylinderPolyline(Geometry g, IList<Point3d> ps, double r, int sides)
        {
            // A null list or one of fewer than 2 points draws nothing. Both ends of each cylinder
            // get the same radius.
            for (int i = 0; ps != null && i < ps.Count - 1; i++)
                g.DrawCylinder(ps[i], ps[i + 1], r, r);
        }

        /// <summary>
        /// 转角标注: measures p1-p2 along the direction at angle a, with the dimension line through
        /// pos; txt empty gives the measured length.
        /// </summary>
        public static void DrawRotatedDim(Geometry g, DimType type, Point2d p1, Point2d p2, Point2d pos, string txt, double a)
        {
            Vector2d v = Vector2d.XAxis.Rotate(a);
            Line2d dl = new Line2d(pos, v);
            // d1 and d2 are where p1 and p2 fall on the dimension line through pos along v; the
            // extension lines join each point to its foot.
            Point2d d1 = dl.LatelyPoint(p1), d2 = dl.LatelyPoint(p2);
            g.DrawLine(p1, d1);
            g.DrawLine(p2, d2);
            g.DrawLine(d1, d2);
            Vector2d dv = (d2 - d1).Normal();
            double s = type.ArrowSize;
            foreach (Point2d d in new Point2d[] { d1, d2 })
            {
                if (type.ArrowType == DimType.ARROW_TYPE.ArrowArch)
                {
                    // The architectural tick is a stroke of length s and width 0.15 s, slanted 45
                    // degrees across the dimension line at each end.
                    Vector2d t = (dv + dv.Rotate90()).Normal() * (s * 0.5);
                    g.DrawLine(d - t, d + t, s * 0.15, s * 0.15);
                }
                else
                {
                    Vector2d inward = d == d1 ? dv : dv.R();
                    // Otherwise each end gets a filled triangle with its tip at the foot, length s
                    // and base s/3 (s/6 on each side).
                    g.FillPolyline(new Point2d[] { d, d + inward * s + inward.Rotate90() * (s / 6), d + inward * s - inward.Rotate90() * (s / 6) });
                }
            }
            if (string.IsNullOrEmpty(txt))
                txt = Math.Round((d2 - d1).Length(), 2).ToString();
            Vector2d rv = v * Reading(v);
            // The text sits at the midpoint, raised 0.3 of the text height to the upright side of
            // the line.
            Point2d mid = new Point2d((d1.X + d2.X) * 0.5, (d1.Y + d2.Y) * 0.5) + rv.Rotate90() * (type.TextHeight * 0.3);
            g.SetColor(type.TextColor);
            // Alignment 1 is bottom centre, so the text is centred on the dimension line, with
            // width factor 0.7.
            g.DrawString(txt, mid.To3d(), type.TextHeight, rv.Angle(), 0.7, 1);
        }
    }
}
