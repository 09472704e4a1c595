/*
 * Turns Geometry drawing calls into world-space primitives for back ends that record shapes rather
 * than pixels. Each incoming point passes through worldMatrax via W before a subclass sees it.
 * Translated, Rotated and Scaled multiply on the right, so each new transform acts on local
 * coordinates before those already applied, and PushMatrix/PopMatrix bracket such changes. A
 * subclass must supply Seg and may replace Fill, Round or Words to keep richer shapes.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

namespace Snow
{
    /// <summary>
    /// Base of the back ends that work on what is drawn rather than on pixels: it keeps the
    /// transform stack and turns every primitive into world-space segments (Seg), filled rings
    /// (Fill), round pieces (Round) and text boxes (Text).
    /// </summary>
    internal abstract class WorldGeometry : Geometry
    {
        /// <summary>
        /// Local-to-world transform; starts as Matrax3d.Matrax and changes only through the
        /// transform calls and PopMatrix.
        /// </summary>
        protected Matrax3d worldMatrax = Matrax3d.Matrax;
        /// <summary>
        /// PopMatrix on an empty stack keeps the current matrix instead of throwing.
        /// </summary>
        protected Stack<Matrax3d> worldMatraxS = new Stack<Matrax3d>();
        /// <summary>
        /// Colour for later primitives; white until a SetColor overload replaces it.
        /// </summary>
        protected Color mColor = Color.White;

        protected WorldGeometry(Dictionary<string, DimType> dims) : base(dims)
        {
        }

        protected abstract void Seg(Point2d a, Point2d b);

        protected virtual void Fill(Point2d[] ring)
        {
            // The default fill only outlines the ring, wrapping the last point to the first.
            // Example: 4 points give segments 0-1, 1-2, 2-3 and 3-0.
            for (int i = 0; i < ring.Length; i++)
                Seg(ring[i], ring[(i + 1) % ring.Length]);
        }

        /// <summary>A world-space arc (sweep 2PI for a circle), flattened into segments by default.</summary>
        protected virtual void Round(Point2d c, double r, double sa, double sweep, bool fill)
        {
            // Each quarter turn gets PINHUA pieces, with at least 2 in all, so a full circle gets
            // 4 × PINHUA. The n + 1 points include both ends, so a full circle repeats its first
            // point.
            int n = Math.Max(2, (int)(sweep / (Math.PI / 2) * PINHUA));
            Point2d[] ps = new Point2d[n + 1];
            for (int i = 0; i <= n; i++)
            {
                double a = sa + sweep * i / n;
                ps[i] = new Point2d(c.X + r * Math.Cos(a), c.Y + r * Math.Sin(a));
            }
            if (fill)
                Fill(ps);
            else
                for (int i = 0; i < n; i++)
                    Seg(ps[i], ps[i + 1]);
        }

        /// <summary>A line of text as its world-space box (4 corners) by default.</summary>
        protected virtual void Words(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            Fill(TextBox(txt, pt, H, A, Xz, alignment));
        }

        protected Point2d W(Point2d p) { return worldMatrax * p; }
        protected Point2d W(Point3d p) { return (worldMatrax * p).To2d(); }

        internal Point2d[] TextBox(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            double w = GetStringWidth(txt, H, Xz);
            double dx, dy;
            Align(alignment, w, H, out dx, out dy);
            // Rotation by A applies first, then the move to pt, then the world matrix, so the box
            // turns about the insertion point.
            Matrax3d m = worldMatrax * Matrax3d.CreateTranslated(pt.ToVector()) * Matrax3d.CreateRotateZ(A);
            // Corners run counter-clockwise from the aligned corner (dx, dy), across width w and
            // up height H.
            return new Point2d[] { m * new Point2d(dx, dy), m * new Point2d(dx + w, dy), m * new Point2d(dx + w, dy + H), m * new Point2d(dx, dy + H) };
        }

        public override void SetMode(int v) { }
        public override void SetColor(Color c) { mColor = c; }
        public override void SetColor(byte r, byte g, byte b, byte a) { mColor = Color.FromArgb(a, r, g, b); }
        public override void SetColor(byte r, byte g, byte b) { mColor = Color.FromArgb(r, g, b); }
        public override void PushMatrix() { worldMatraxS.Push(worldMatrax); }

        public override void PopMatrix()
        {
            if (worldMatraxS.Count > 0)
                worldMatrax = worldMatraxS.Pop();
        }

        /// <summary>
        /// Right multiplication makes the offset act in the current local frame.
        /// </summary>
        public override void Translated(Point3d pt) { worldMatrax = worldMatrax * Matrax3d.CreateTranslated(pt.ToVector()); }

        public override void Rotated(Vector3d n, double a)
        {
            if (a != 0.0)
                worldMatrax = worldMatrax * Matrax3d.CreateRotate(n, a);
        }

        public override void Scaled(double x, double y, double z) { worldMatrax = worldMatrax * Matrax3d.CreateScaled(x, y, z); }
        public override void StartName(object data) { }
        public override void EndName() { }
        public override void EditText(object data) { }

        public override void DrawLine(Point2d sp, Point2d ep, double startW, double endW)
        {
            // Zero widths at both ends fall back to a hairline segment.
            if (startW == 0 && endW == 0)
            {
                DrawLine(sp, ep);
                return;
            }
            // t is the left-hand unit normal. When sp equals ep it is zero and the quad collapses
            // to a point.
            Vector2d t = (ep - sp).Normal().Rotate90();
            // Corners sit half a width to each side in local units before being transformed.
            // Example: (0,0) to (10,0) with widths 2 and 4 gives (0,1), (0,-1), (10,-2) and
            // (10,2).
            Fill(new Point2d[] { W(sp + t * (startW / 2)), W(sp - t * (startW / 2)), W(ep - t * (endW / 2)), W(ep + t * (endW / 2)) });
        }

        public override void DrawLine(Point2d sp, Point2d ep) { Seg(W(sp), W(ep)); }
        /// <summary>
        /// The z of the transformed point is dropped, so 3D lines become world 2D segments unless a
        /// subclass overrides this.
        /// </summary>
        public override void DrawLine(Point3d sp, Point3d ep) { Seg(W(sp), W(ep)); }
        public override void DrawLine(double x1, double y1, double x2, double y2) { DrawLine(new Point2d(x1, y1), new Point2d(x2, y2)); }
        public override void DrawPolyline(IList<PolyPoint> ps, double wide, bool close) { DrawPolylineW(this, ps, wide, close); }

        public override void DrawPolyline(IList<Point2d> ps, double wide, bool close)
        {
            DrawPolyline(ps, close);
        }

        public override void DrawPolyline(IList<Point2d> ps, bool close)
        {
            // Nothing is drawn for null or fewer than 2 points. Open paths draw Count - 1
            // segments, and closed ones add the last-to-first segment through the modulo.
            for (int i = 0; ps != null && ps.Count > 1 && i < (close ? ps.Count : ps.Count - 1); i++)
                DrawLine(ps[i], ps[(i + 1) % ps.Count]);
        }

        public override void DrawPolyline(IList<Point3d> ps, bool close)
        {
            for (int i = 0; ps != null && ps.Count > 1 && i < (close ? ps.Count : ps.Count - 1); i++)
                DrawLine(ps[i], ps[(i + 1) % ps.Count]);
        }

        public override void FillPolyline(IList<Point2d> ps)
        {
            if (ps == null || ps.Count < 2)
                return;
            Point2d[] r = new Point2d[ps.Count];
            for (int i = 0; i < r.Length; i++)
                r[i] = W(ps[i]);
            Fill(r);
        }

        /// <summary>
        /// The radius is scaled by the matrix's Zoom, while the centre goes through W.
        /// </summary>
        public override void DrawCircle(Point3d pt, double r) { Round(W(pt), r * worldMatrax.Zoom(), 0, 2 * Math.PI, false); }
        public override void FillCircle(Point3d pt, double r) { Round(W(pt), r * worldMatrax.Zoom(), 0, 2 * Math.PI, true); }

        public override void DrawArc(Point3d circle, double r, double startangle, double endangle)
        {
            Arc2d a = new Arc2d(W(circle), worldMatrax.TAngle(startangle), worldMatrax.TAngle(endangle), r * worldMatrax.Zoom());
            Round(a.Circle, a.Radius, a.StartAngle, a.Sweep(), false);
        }

        public override void DrawArc(Point2d sp, Point2d ep, double tu, double wide)
        {
            object o = Arc2d.CreatorArc(W(sp), W(ep), tu);
            // When CreatorArc returns null the ends are joined by a straight segment; the width is
            // not used in either case.
            if (o == null)
                Seg(W(sp), W(ep));
            else
            {
                Arc2d a = (Arc2d)o;
                Round(a.Circle, a.Radius, a.StartAngle, a.Sweep(), false);
            }
        }

        public override void DrawArc(Point2d sp, Point2d ep, double tu) { DrawArc(sp, ep, tu, 0); }
        /// <summary>
        /// Radii are dropped, so the cylinder is drawn as its centre line.
        /// </summary>
        public override void DrawCylinder(Point3d sp, Point3d ep, double sr, double er) { DrawLine(sp, ep); }

        public override void DrawPolygonList(PolygonList ps, int mod)
        {
            foreach (Polygon p in ps)
                DrawPolygon(p, mod);
        }

        /// <summary>
        /// The mode is not used; every polygon is outlined closed.
        /// </summary>
        public override void DrawPolygon(Polygon ps, int mod) { DrawPolyline(ps, true); }

        public override void DrawString(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            if (!string.IsNullOrEmpty(txt))
                Words(txt, pt, H, A, Xz, alignment);
        }
    }
}
