/*
 * Holds the back ends that turn what an entity draws into an answer rather than pixels. They
 * override the Seg, Fill, Round and Words hooks of WorldGeometry. Picking maps each piece to
 * screen pixels and clips it against the selection box. Naming, snapping and text editing build on
 * picking: they narrow or reinterpret what a hit means while keeping the accumulated hit state
 * intact. The bounds back end grows a box from every point, and the explode back end rebuilds each
 * piece as a new entity in the current colour. All of them keep state across calls, so each
 * instance serves one pass of drawing.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

namespace Snow
{
    /// <summary>
    /// 拾取: tests what an entity draws against a screen box (p1, p2 in pixels). isL false is a
    /// crossing test (anything touching the box), true a window test (everything inside it).
    /// isOK() answers for what was drawn since the last call.
    /// </summary>
    internal class GeometryPick : WorldGeometry
    {
        /// <summary>
        /// The projection and model matrices are combined once, so Screen needs one product per
        /// point.
        /// </summary>
        protected Matrax3d view;
        protected double Width, Height;
        protected bool isL;
        protected double X1, Y1, X2, Y2;
        protected bool hit, outside;

        public GeometryPick(Dictionary<string, DimType> dims, Matrax3d proj, Matrax3d model, int w, int h, bool isL, Point p1, Point p2)
            : base(dims)
        {
            view = proj * model;
            Width = w;
            Height = h;
            this.isL = isL;
            // Sorting the corners makes a box dragged in any direction work the same.
            X1 = Math.Min(p1.X, p2.X);
            X2 = Math.Max(p1.X, p2.X);
            Y1 = Math.Min(p1.Y, p2.Y);
            Y2 = Math.Max(p1.Y, p2.Y);
        }

        /// <summary>世界坐标 -> 屏幕像素, as SnowDraw.FormPoint</summary>
        protected Point2d Screen(Point2d p)
        {
            Point2d q = view * p;
            // Maps -1..1 device coordinates to 0..Width and Height..0 pixels, with y flipped so +1
            // is the top row; (0, 0) lands at (Width/2, Height/2).
            return new Point2d((Width + q.X * Width) * 0.5, (Height - q.Y * Height) * 0.5);
        }

        public bool isOK()
        {
            // A crossing test passes on any touch. A window test also fails if any piece left the
            // box. Both flags reset here, so call it once after each entity's drawing; an entity
            // that drew nothing never passes.
            bool r = hit && !(isL && outside);
            hit = outside = false;
            return r;
        }

        bool Inside(Point2d p)
        {
            return p.X >= X1 && p.X <= X2 && p.Y >= Y1 && p.Y <= Y2;
        }

        /// <summary>Whether the screen segment a-b touches the box.</summary>
        protected bool Touches(Point2d a, Point2d b)
        {
            // Liang-Barsky clipping: the segment a + t(b - a), with t in 0..1, is cut by each box
            // edge. A zero p means the segment is parallel to that edge, and a negative q there
            // means it lies outside. For a = (0, 5), b = (10, 5) and x limits 2..4, t0 becomes 0.2
            // and t1 0.4, so it touches.
            if (Inside(a) || Inside(b))
                return true;
            double t0 = 0, t1 = 1, dx = b.X - a.X, dy = b.Y - a.Y;
            double[] p = { -dx, dx, -dy, dy };
            double[] q = { a.X - X1, X2 - a.X, a.Y - Y1, Y2 - a.Y };
            for (int i = 0; i < 4; i++)
            {
                if (p[i] == 0)
                {
                    if (q[i] < 0)
                        return false;
                }
                else
                {
                    double t = q[i] / p[i];
                    if (p[i] < 0)
                        t0 = Math.Max(t0, t);
                    else
                        t1 = Math.Min(t1, t);
                    if (t0 > t1)
                        return false;
                }
            }
            return true;
        }

        protected virtual void Hit(Point2d a, Point2d b)
        {
            Point2d sa = Screen(a), sb = Screen(b);
            if (Touches(sa, sb))
                hit = true;
            // One endpoint out of the box is enough to mark the drawing as not wholly inside.
            if (!Inside(sa) || !Inside(sb))
                outside = true;
        }

        protected override void Seg(Point2d a, Point2d b)
        {
            Hit(a, b);
        }

        protected override void Fill(Point2d[] ring)
        {
            base.Fill(ring);
            // a box lying wholly inside a filled ring touches it too
            Polygon p = new Polygon();
            foreach (Point2d q in ring)
                p.Add(Screen(q));
            // Only for crossing tests: the box centre inside the ring's screen polygon counts as a
            // hit, even when no edge reaches the box.
            if (!isL && p.Count > 2 && p.PointInPolygon(new Point2d((X1 + X2) * 0.5, (Y1 + Y2) * 0.5)) != 0)
                hit = true;
        }

        /// <summary>Mode 0 strokes the outline; any other mode draws the polygon filled.</summary>
        public override void DrawPolygon(Polygon ps, int mod)
        {
            // FillPolyline is given the polygon's points directly.
            if (mod == 0)
                base.DrawPolygon(ps, mod);
            else
                FillPolyline(ps);
        }
    }

    /// <summary>拾取名称: the StartName/EndName tags whose drawing touches the box.</summary>
    internal class GeometryName : GeometryPick
    {
        /// <summary>
        /// Tags whose drawing touched the box, each listed once, in the order of their first hit.
        /// </summary>
        public List<object> DataList = new List<object>();
        /// <summary>
        /// Tags can nest; a hit is credited only to the innermost open one.
        /// </summary>
        Stack<object> names = new Stack<object>();

        public GeometryName(Dictionary<string, DimType> dims, Matrax3d proj, Matrax3d model, int w, int h, bool isL, Point p1, Point p2)
            : base(dims, proj, model, w, h, isL, p1, p2)
        {
        }

        public override void StartName(object data) { names.Push(data); }

        public override void EndName()
        {
            if (names.Count > 0)
                names.Pop();
        }

        protected override void Hit(Point2d a, Point2d b)
        {
            // This piece's hit is tested alone so it can be credited to its tag, then merged back
            // so isOK still sees the whole entity's result.
            bool was = hit;
            hit = false;
            base.Hit(a, b);
            if (hit && names.Count > 0 && !DataList.Contains(names.Peek()))
                DataList.Add(names.Peek());
            hit |= was;
        }
    }

    /// <summary>
    /// 捕捉: the end, middle, centre or perpendicular point nearest the mouse within 10 pixels.
    /// </summary>
    internal class GeometryCatch : GeometryPick
    {
        Point2d mouse;
        Point3d begin;
        bool hasBegin;
        CatchPoint best;
        /// <summary>
        /// Only candidates strictly nearer than 10 pixels, and than the best so far, replace it; on
        /// a tie the earlier one stays.
        /// </summary>
        double bestD = 10;

        public GeometryCatch(Dictionary<string, DimType> dims, Matrax3d proj, Matrax3d model, int w, int h, Point mousePt, Point3d pt, CatchPoint beginPt)
            : base(dims, proj, model, w, h, false, mousePt, mousePt)
        {
            mouse = new Point2d(mousePt.X, mousePt.Y);
            mousePoint = pt;
            if (beginPt != null)
            {
                begin = beginPt.getPoint();
                hasBegin = true;
            }
        }

        public CatchPoint getCatchPoint()
        {
            return best;
        }

        void Try(Point2d p, string name)
        {
            double d = (Screen(p) - mouse).Length();
            if (d < bestD)
            {
                bestD = d;
                best = new CatchPoint(p.To3d()) { name = name };
            }
        }

        protected override void Seg(Point2d a, Point2d b)
        {
            Try(a, "端点");
            Try(b, "端点");
            Try(new Point2d((a.X + b.X) * 0.5, (a.Y + b.Y) * 0.5), "中点");
            // A perpendicular foot is offered only when a start point was given and the segment
            // has length, and only if the foot lies on the segment.
            if (hasBegin && (b - a).Length() > 0)
            {
                Point2d f = new Line2d(a, b).LatelyPoint(begin.To2d());
                if (new SegmentLine2d(a, b).Within(f))
                    Try(f, "垂足");
            }
        }

        /// <summary>
        /// Filled areas give no snap points.
        /// </summary>
        protected override void Fill(Point2d[] ring)
        {
        }

        protected override void Round(Point2d c, double r, double sa, double sweep, bool fill)
        {
            Try(c, "圆心");
            // A full circle gives only its centre; an arc also gives its two ends and its middle.
            if (sweep < 2 * Math.PI)
            {
                Arc2d a = new Arc2d(c, sa, sa + sweep, r);
                Try(a.StartPoint(), "端点");
                Try(a.EndPoint(), "端点");
                Try(a.MidPoint(), "中点");
            }
        }

        /// <summary>
        /// Text gives no snap points.
        /// </summary>
        protected override void Words(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
        }
    }

    /// <summary>范围: the box round everything drawn (0 when nothing is).</summary>
    internal class GeometryRegion : WorldGeometry
    {
        /// <summary>
        /// These stay at 0 when nothing is drawn.
        /// </summary>
        public double X1, Y1, Z1, X2, Y2, Z2;
        bool any;

        public GeometryRegion(Dictionary<string, DimType> dims) : base(dims)
        {
        }

        void Add(Point2d p, double z)
        {
            // The first point seeds the box so the zero defaults are not taken in.
            if (!any)
            {
                X1 = X2 = p.X;
                Y1 = Y2 = p.Y;
                Z1 = Z2 = z;
                any = true;
            }
            X1 = Math.Min(X1, p.X); X2 = Math.Max(X2, p.X);
            Y1 = Math.Min(Y1, p.Y); Y2 = Math.Max(Y2, p.Y);
            Z1 = Math.Min(Z1, z); Z2 = Math.Max(Z2, z);
        }

        protected override void Seg(Point2d a, Point2d b)
        {
            // Plain 2D pieces count at height 0.
            Add(a, 0);
            Add(b, 0);
        }

        public override void DrawLine(Point3d sp, Point3d ep)
        {
            // XY goes through W, and Z through worldMatrax, so 3D lines extend the box in depth
            // too.
            Add(W(sp), (worldMatrax * sp).Z);
            Add(W(ep), (worldMatrax * ep).Z);
        }

        public override void FillFace(Point3d a, Point3d b, Point3d c)
        {
            // Two edges already cover all three corners, which is all a bounding box needs.
            DrawLine(a, b);
            DrawLine(b, c);
        }
    }

    /// <summary>
    /// 文字编辑: finds the text drawn after an EditText tag whose box holds the mouse, and keeps
    /// what the editor needs to show and change it.
    /// </summary>
    internal class GeometryEdit : GeometryPick
    {
        /// <summary>
        /// Set by the first tagged text whose box holds the mouse; later texts are then ignored.
        /// </summary>
        public bool END;
        public object Data;
        public string Text;
        public Point3d point;
        public double height;
        public double text_a;
        public double xscale;
        public int alignment;
        /// <summary>
        /// The caret is placed after the last character of the text found.
        /// </summary>
        public int text_inde;
        public bool Multi;
        bool tagged;
        object tag;

        public GeometryEdit(Dictionary<string, DimType> dims, Matrax3d proj, Matrax3d model, int w, int h, Point pt)
            : base(dims, proj, model, w, h, false, pt, pt)
        {
        }

        public override void EditText(object data)
        {
            // The tag applies to the next text drawn and is cleared after it.
            tagged = true;
            tag = data;
        }

        public override void DrawMString(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            bool t = tagged;
            base.DrawMString(txt, pt, H, A, Xz, alignment);
            // A hit records the one line that was struck. When that line belongs to this
            // multi-line string, the whole string replaces it and Multi is set.
            if (END && t && Data == tag && Text != txt)
            {
                Text = txt;
                Multi = true;
            }
        }

        protected override void Words(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            if (!tagged || END)
                return;
            // The pick state is saved and restored so finding the text does not change isOK for
            // the entity.
            bool was = hit;
            hit = false;
            base.Words(txt, pt, H, A, Xz, alignment);
            if (hit)
            {
                END = true;
                Data = tag;
                Text = txt;
                // The position, height and angle are stored after the current transform, so the
                // editor sees them in world terms.
                point = worldMatrax * pt;
                height = H * worldMatrax.Zoom();
                text_a = worldMatrax.TAngle(A);
                xscale = Xz;
                this.alignment = alignment;
                text_inde = txt.Length;
            }
            hit = was;
            tagged = false;
        }
    }

    /// <summary>分解: what is drawn, as lines, arcs, circles, texts and filled outlines in world coordinates.</summary>
    internal class ExplodeGeometry : WorldGeometry
    {
        public List<Entity> EntityS = new List<Entity>();

        public ExplodeGeometry(Dictionary<string, DimType> dims) : base(dims)
        {
        }

        void Add(Entity e)
        {
            // Each piece takes the colour set last, which Entity.Explode sets to the entity's own.
            e.color = mColor;
            EntityS.Add(e);
        }

        protected override void Seg(Point2d a, Point2d b)
        {
            Add(new DbLine(a.To3d(), b.To3d()));
        }

        protected override void Fill(Point2d[] ring)
        {
            Add(new DbPolyline(ring, 0, true));
        }

        protected override void Round(Point2d c, double r, double sa, double sweep, bool fill)
        {
            // Filled rounds go to the base handling; open ones become a circle when the sweep is a
            // full turn, or an arc otherwise.
            if (fill)
                base.Round(c, r, sa, sweep, true);
            else if (sweep >= 2 * Math.PI)
                Add(new DbCircle(c.To3d(), r));
            else
                Add(new DbArc(c.To3d(), r, sa, sa + sweep));
        }

        public override void DrawLine(Point2d sp, Point2d ep, double startW, double endW)
        {
            // A constant non-zero width becomes a two-point polyline of that width; a tapered or
            // zero-width line goes to the base handling.
            if (startW == endW && startW != 0)
                Add(new DbPolyline(new Point2d[] { W(sp), W(ep) }, startW, false));
            else
                base.DrawLine(sp, ep, startW, endW);
        }

        protected override void Words(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            // The alignment number is cast to TextAlign, and the height and angle are converted
            // through the current transform.
            Add(new DbText((worldMatrax * pt), txt, H * worldMatrax.Zoom(), (TextAlign)alignment, worldMatrax.TAngle(A), Xz));
        }
    }
}
