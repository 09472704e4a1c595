/*
 * Defines the drawing's entity classes and a few small helpers. The stored entities share one
 * pattern: Draw issues Geometry calls, and grips carry an integer in Data that MoveGripPoints
 * reads where it matters. Transform sends each point through a Matrax3d and adjusts angles with
 * TAngle and sizes with Zoom. WriteFiele writes the base Entity fields and then its own, in an
 * order ReadFiele must repeat exactly. DbRectangle, MeasureTool, DbShirrLine and DbSelectionBox
 * have no file code.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;

namespace Snow
{
    /// <summary>直线</summary>
    public class DbLine : Entity
    {
        Point3d sp, ep;

        DbLine()
        {
        }

        public DbLine(Point3d sp, Point3d ep)
        {
            this.sp = sp;
            this.ep = ep;
        }

        public Point3d StartPoint() { return sp; }
        public Point3d EndPoint() { return ep; }

        public override void Draw(Geometry g) { g.DrawLine(sp, ep); }

        public override void GetGripPoints(List<Grip> grips)
        {
            grips.Add(new Grip(this, sp, 0));
            // Data 0, 1 and 2 mark the start, middle and end; MoveGripPoints relies on these
            // values.
            grips.Add(new Grip(this, sp + (ep - sp) * 0.5, 1));
            grips.Add(new Grip(this, ep, 2));
        }

        /// <summary>Grip 0 moves the start, 2 the end, 1 (the middle) the whole line.</summary>
        public override void MoveGripPoints(Grip g, Vector3d v)
        {
            int i = (int)g.Data;
            if (i != 2) sp = sp + v;
            // For the middle grip both tests pass, so a drag of (5, 0) shifts both sp and ep by
            // (5, 0).
            if (i != 0) ep = ep + v;
        }

        public override void Transform(Matrax3d m)
        {
            sp = m * sp;
            ep = m * ep;
        }

        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WritePoint3d(sp);
            // ReadFiele reads sp and then ep after the base fields, matching this order.
            f.WritePoint3d(ep);
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            sp = f.ReadPoint3d();
            ep = f.ReadPoint3d();
        }
    }

    /// <summary>多段线: vertices with bulges, a constant width, open or closed.</summary>
    public class DbPolyline : Entity
    {
        List<PolyPoint> pts = new List<PolyPoint>();
        double width;
        bool closed;

        DbPolyline()
        {
        }

        public DbPolyline(IList<Point2d> ps, double width = 0, bool closed = false)
        {
            foreach (Point2d p in ps)
                pts.Add(new PolyPoint(p));
            this.width = width;
            this.closed = closed;
        }

        [Category("多段线"), DisplayName("线宽")]
        public double Width { get { return width; } set { width = value; } }

        [Category("多段线"), DisplayName("闭合")]
        public bool Colsed { get { return closed; } set { closed = value; } }

        [Browsable(false)]
        public int PointCount { get { return pts.Count; } }

        /// <summary>
        /// The vertex keeps its bulge C; only the position is replaced.
        /// </summary>
        public void SetPoint(int i, Point2d p) { pts[i] = new PolyPoint(p, pts[i].C); }

        public PolyPoint P_Point(int i) { return pts[i]; }

        public Point2d[] GetPoints() { return pts.Select(p => p.Point()).ToArray(); }

        public void AddPoint(Point2d p, double bulge = 0) { pts.Add(new PolyPoint(p, bulge)); }

        public void RemoveAt(int i) { pts.RemoveAt(i); }

        /// <summary>第 i 段 (from vertex i to the next, round to the first when closed)</summary>
        public SegmentLine2d Line(int i)
        {
            // The index wraps with %, so for the last vertex the segment runs back to vertex 0
            // whether or not the polyline is closed; the segment is straight, built from positions
            // only.
            return new SegmentLine2d(pts[i].Point(), pts[(i + 1) % pts.Count].Point());
        }

        /// <summary>Where p lies against the closed outline: 1 inside, 0 outside, -1 on it.</summary>
        public int Classify(Point2d p)
        {
            // The test uses vertex positions only, without bulges or the closed flag.
            return new Polygon(GetPoints()).PointInPolygon(p);
        }

        public override void Draw(Geometry g) { g.DrawPolyline(pts, width, closed); }

        public override void GetGripPoints(List<Grip> grips)
        {
            for (int i = 0; i < pts.Count; i++)
                grips.Add(new Grip(this, pts[i].To3d(), i));
        }

        public override void MoveGripPoints(Grip g, Vector3d v)
        {
            int i = (int)g.Data;
            // Data is the vertex index; the 3D drag is flattened with To2d, and SetPoint keeps the
            // bulge.
            SetPoint(i, pts[i].Point() + v.To2d());
        }

        public override void Transform(Matrax3d m)
        {
            // Positions are transformed one by one; bulges and width stay as they were.
            for (int i = 0; i < pts.Count; i++)
                SetPoint(i, m * pts[i].Point());
        }

        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WriteDouble(width);
            f.WriteBool(closed);
            // The count comes before the vertices, so ReadFiele knows how many PolyPoints to read
            // back.
            f.WriteInt32(pts.Count);
            foreach (PolyPoint p in pts)
                f.WritePolyPoint(p);
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            width = f.ReadDouble();
            closed = f.ReadBool();
            int n = f.ReadInt32();
            // The list is replaced, not appended to, so reading into an entity that already has
            // vertices leaves only the file's vertices.
            pts = new List<PolyPoint>();
            for (int i = 0; i < n; i++)
                pts.Add(f.ReadPolyPoint());
        }
    }

    /// <summary>单行文字</summary>
    public class DbText : Entity
    {
        [Category("文字"), DisplayName("内容")]
        public string Text { get; set; } = "";
        [Browsable(false)]
        public Point3d Point { get; set; }
        [Category("文字"), DisplayName("高度")]
        public double Height { get; set; } = 250;
        [Category("文字"), DisplayName("角度")]
        public double Angle { get; set; }
        [Category("文字"), DisplayName("宽度系数")]
        public double XScale { get; set; } = 1.0;
        /// <summary>A TextAlign code.</summary>
        [Category("文字"), DisplayName("对齐")]
        public int Alignment { get; set; }

        public DbText()
        {
        }

        public DbText(Point3d pt, string text, double h, TextAlign align, double angle, double xscale)
        {
            Point = pt;
            Text = text;
            Height = h;
            Alignment = (int)align;
            Angle = angle;
            XScale = xscale;
        }

        /// <summary>The text is tagged for in-place editing (tag null: the text itself).</summary>
        public override void Draw(Geometry g)
        {
            g.EditText(null);
            g.DrawString(Text, Point, Height, Angle, XScale, Alignment);
        }

        public override void GetGripPoints(List<Grip> grips) { grips.Add(new Grip(this, Point, 0)); }
        public override void MoveGripPoints(Grip g, Vector3d v) { Point = Point + v; }

        public override void Transform(Matrax3d m)
        {
            Point = m * Point;
            Angle = m.TAngle(Angle);
            // Height scales by the matrix's Zoom and the angle goes through TAngle; XScale and
            // Alignment are left unchanged.
            Height *= m.Zoom();
        }

        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WriteString(Text);
            f.WritePoint3d(Point);
            f.WriteDouble(Height);
            f.WriteDouble(Angle);
            f.WriteDouble(XScale);
            // ReadFiele reads these six values in this order after the base fields; a new field
            // must go in the same place in both methods.
            f.WriteInt32(Alignment);
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            Text = f.ReadString();
            Point = f.ReadPoint3d();
            Height = f.ReadDouble();
            Angle = f.ReadDouble();
            XScale = f.ReadDouble();
            Alignment = f.ReadInt32();
        }
    }

    /// <summary>多行文字: lines split at '\n'; oblique is the angle of the lines.</summary>
    public class DbMText : Entity
    {
        public Point3d Pt;
        public string Text = "";
        public double Height = 250;
        public double oblique;
        /// <summary>
        /// The default is top left, unlike DbText, whose default of 0 is bottom left.
        /// </summary>
        public int alignment = (int)TextAlign.TopLeft;

        DbMText()
        {
        }

        public DbMText(Point3d pt, string text, double h, TextAlign align, double angle)
        {
            Pt = pt;
            Text = text;
            Height = h;
            alignment = (int)align;
            oblique = angle;
        }

        public string GetText() { return Text; }

        public override void Draw(Geometry g)
        {
            g.EditText(null);
            // The width factor is fixed at 1.0, since DbMText has no XScale.
            g.DrawMString(Text, Pt, Height, oblique, 1.0, alignment);
        }

        public override void Transform(Matrax3d m)
        {
            Pt = m * Pt;
            oblique = m.TAngle(oblique);
            Height *= m.Zoom();
        }

        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WriteString(Text);
            f.WritePoint3d(Pt);
            f.WriteDouble(Height);
            f.WriteDouble(oblique);
            f.WriteInt32(alignment);
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            Text = f.ReadString();
            Pt = f.ReadPoint3d();
            Height = f.ReadDouble();
            oblique = f.ReadDouble();
            alignment = f.ReadInt32();
        }
    }

    /// <summary>圆</summary>
    public class DbCircle : Entity
    {
        public Point3d Circle;
        public double Radius;

        protected DbCircle()
        {
        }

        public DbCircle(Point3d c, double r)
        {
            Circle = c;
            Radius = r;
        }

        public override void Draw(Geometry g) { g.DrawCircle(Circle, Radius); }
        /// <summary>
        /// Grip 0 is the centre; grip 1 is the point at angle 0 on the circle.
        /// </summary>
        public override void GetGripPoints(List<Grip> grips) { grips.Add(new Grip(this, Circle, 0)); grips.Add(new Grip(this, Circle + new Vector3d(Radius, 0, 0), 1)); }

        public override void MoveGripPoints(Grip g, Vector3d v)
        {
            // Any grip other than 0 sets the radius to the distance from the centre to where the
            // grip was dragged: with centre (0, 0), grip at (10, 0) and drag (5, 5), the radius
            // becomes sqrt(250), about 15.81.
            if ((int)g.Data == 0)
                Circle = Circle + v;
            else
                Radius = (g.Point + v - Circle).Length();
        }

        public override void Transform(Matrax3d m)
        {
            Circle = m * Circle;
            // The radius scales by the single factor that Zoom returns.
            Radius *= m.Zoom();
        }

        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WritePoint3d(Circle);
            f.WriteDouble(Radius);
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            Circle = f.ReadPoint3d();
            Radius = f.ReadDouble();
        }
    }

    /// <summary>圆弧, counter-clockwise from StartAngle to EndAngle</summary>
    public class DbArc : DbCircle
    {
        public double StartAngle;
        public double EndAngle;

        DbArc()
        {
        }

        public DbArc(Point3d c, double r, double sa, double ea) : base(c, r)
        {
            StartAngle = sa;
            EndAngle = ea;
        }

        /// <summary>
        /// Grips come from DbCircle: the centre, and the point at angle 0, which lies on the arc
        /// only when the arc covers angle 0.
        /// </summary>
        public override void Draw(Geometry g) { g.DrawArc(Circle, Radius, StartAngle, EndAngle); }

        public override void Transform(Matrax3d m)
        {
            base.Transform(m);
            // DbCircle transforms the centre and radius first; then both end angles go through
            // TAngle.
            StartAngle = m.TAngle(StartAngle);
            EndAngle = m.TAngle(EndAngle);
        }

        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WriteDouble(StartAngle);
            // The file holds the base Entity fields, then the centre and radius from DbCircle,
            // then StartAngle and EndAngle.
            f.WriteDouble(EndAngle);
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            StartAngle = f.ReadDouble();
            EndAngle = f.ReadDouble();
        }
    }

    /// <summary>面域: the area inside an outline</summary>
    public class DbRegion : Entity
    {
        Polygon region = new Polygon();

        DbRegion()
        {
        }

        public DbRegion(IList<Point2d> ps)
        {
            region = new Polygon(ps);
        }

        public double Area() { return region.Area(); }

        public override void Draw(Geometry g) { g.DrawPolygon(region, 0); }

        public override void Transform(Matrax3d m)
        {
            for (int i = 0; i < region.Count; i++)
                region[i] = m * region[i];
        }

        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WritePolygon(region);
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            // A null from ReadPolygon becomes an empty polygon, so Area and Draw have a region to
            // use.
            region = f.ReadPolygon() ?? new Polygon();
        }
    }

    /// <summary>矩形 being drawn: the corners as dragged.</summary>
    public class DbRectangle : Entity
    {
        Point3d sp, ep;

        public DbRectangle(Point3d sp, Point3d ep)
        {
            this.sp = sp;
            this.ep = ep;
        }

        /// <summary>Lower left corner.</summary>
        public Point3d startPoint() { return new Point3d(Math.Min(sp.X, ep.X), Math.Min(sp.Y, ep.Y), sp.Z); }
        /// <summary>Upper right corner.</summary>
        public Point3d endPoint() { return new Point3d(Math.Max(sp.X, ep.X), Math.Max(sp.Y, ep.Y), sp.Z); }
        public void SetEndPoint(Point3d p) { ep = p; }

        public override void Draw(Geometry g)
        {
            // The outline uses sp and ep as given, so it looks the same whichever way the corners
            // were dragged.
            g.DrawPolyline(new Point2d[] { sp.To2d(), new Point2d(ep.X, sp.Y), ep.To2d(), new Point2d(sp.X, ep.Y) }, true);
        }
    }

    /// <summary>转角标注: p1-p2 measured along Angle, the dimension line through FangPoint.</summary>
    public class DbRotatedDim : Entity
    {
        public Point2d P1, P2;
        public Point2d FangPoint;
        public double Angle;

        protected DbRotatedDim()
        {
        }

        public DbRotatedDim(Point2d p1, Point2d p2)
        {
            P1 = p1;
            P2 = p2;
            // The dimension line passes through p2 until its grip is moved.
            FangPoint = p2;
        }

        public override void Draw(Geometry g)
        {
            // Without a document the default DimType is used; otherwise the document's
            // GetDimType("") result.
            DimType t = Doc() == null ? new DimType() : Doc().GetDimType("");
            Geometry.DrawRotatedDim(g, t, P1, P2, FangPoint, "", Angle);
        }

        public override void GetGripPoints(List<Grip> grips) { grips.Add(new Grip(this, FangPoint.To3d(), 0)); }
        /// <summary>
        /// Only FangPoint has a grip; P1 and P2 change only through Transform.
        /// </summary>
        public override void MoveGripPoints(Grip g, Vector3d v) { FangPoint = FangPoint + v.To2d(); }

        public override void Transform(Matrax3d m)
        {
            P1 = m * P1;
            P2 = m * P2;
            FangPoint = m * FangPoint;
            // All three points and the angle go through the matrix, so the dimension moves with
            // what it measures.
            Angle = m.TAngle(Angle);
        }

        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WritePoint2d(P1);
            f.WritePoint2d(P2);
            f.WritePoint2d(FangPoint);
            f.WriteDouble(Angle);
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            P1 = f.ReadPoint2d();
            P2 = f.ReadPoint2d();
            FangPoint = f.ReadPoint2d();
            Angle = f.ReadDouble();
        }
    }

    /// <summary>对齐标注: measured along p1-p2.</summary>
    public class DbAlignedDim : DbRotatedDim
    {
        DbAlignedDim()
        {
        }

        public DbAlignedDim(Point2d p1, Point2d p2) : base(p1, p2)
        {
            // Angle follows p1 to p2 at construction; after that it changes only through the
            // inherited Transform.
            Angle = (p2 - p1).Angle();
        }
    }

    /// <summary>
    /// 测量: the dimension being placed. Its angle follows PT_3: beside the points it measures
    /// vertically, above or below them horizontally, elsewhere along them.
    /// </summary>
    public class MeasureTool : Entity
    {
        public Point2d PT_1, PT_2, PT_3;

        public MeasureTool(Point2d p1, Point2d p2)
        {
            PT_1 = p1;
            PT_2 = p2;
            PT_3 = p2;
        }

        public double Angle()
        {
            // The tests are strict. With PT_1 (0, 0) and PT_2 (100, 50), PT_3 at (50, 80) sets inX
            // only and gives 0; at (120, 25), inY only gives PI/2; at (50, 25) both hold, so the
            // result is the angle from PT_1 to PT_2.
            bool inX = PT_3.X > Math.Min(PT_1.X, PT_2.X) && PT_3.X < Math.Max(PT_1.X, PT_2.X);
            bool inY = PT_3.Y > Math.Min(PT_1.Y, PT_2.Y) && PT_3.Y < Math.Max(PT_1.Y, PT_2.Y);
            if (inX && !inY)
                return 0.0;
            if (inY && !inX)
                return Math.PI / 2;
            return (PT_2 - PT_1).Angle();
        }

        public override void Draw(Geometry g)
        {
            // Angle() is recomputed on every draw, so moving PT_3 can switch the dimension between
            // horizontal, vertical and aligned.
            Geometry.DrawRotatedDim(g, Doc() == null ? new DimType() : Doc().GetDimType(""), PT_1, PT_2, PT_3, "", Angle());
        }
    }

    /// <summary>橡皮线 from the base point to the mouse.</summary>
    public class DbShirrLine : Entity
    {
        Point3d sp, ep;

        public DbShirrLine(Point3d sp, Point3d ep)
        {
            this.sp = sp;
            this.ep = ep;
        }

        public Point3d StartPoint() { return sp; }
        /// <summary>
        /// Sets the far end; the start stays where it was built.
        /// </summary>
        public void EndPoint(Point3d p) { ep = p; }
        public override void Draw(Geometry g) { g.DrawLine(sp, ep); }
    }

    /// <summary>
    /// 选择框: dragged to the right it is a window (isL, all inside), to the left a crossing box.
    /// </summary>
    public class DbSelectionBox : Entity
    {
        Point3d sp, ep;

        public DbSelectionBox(Point3d sp, Point3d ep)
        {
            this.sp = sp;
            this.ep = ep;
        }

        public Point3d startPoint() { return sp; }
        public Point3d endPoint() { return ep; }
        public void SetEndPoint(Point3d p) { ep = p; }
        /// <summary>
        /// A purely vertical drag, with equal X, also counts as a window.
        /// </summary>
        public bool isL() { return ep.X >= sp.X; }

        public override void Draw(Geometry g)
        {
            Point2d[] r = { sp.To2d(), new Point2d(ep.X, sp.Y), ep.To2d(), new Point2d(sp.X, ep.Y) };
            // Window boxes are drawn blue and crossing boxes green.
            g.SetColor(isL() ? Color.FromArgb(60, 120, 255) : Color.FromArgb(60, 200, 90));
            g.DrawPolyline(r, true);
        }
    }

    /// <summary>捕捉点</summary>
    public class CatchPoint
    {
        Point3d pt;
        public string name = "";

        public CatchPoint(Point3d p)
        {
            pt = p;
        }

        public Point3d getPoint() { return pt; }
    }

    /// <summary>Holds the collection's monitor until disposed.</summary>
    public class Lock : IDisposable
    {
        object o;

        public Lock(object collection)
        {
            o = collection;
            // The monitor is taken in the constructor, so a Lock belongs in a using block on the
            // thread that disposes it; Monitor.Exit from another thread throws.
            System.Threading.Monitor.Enter(o);
        }

        public void Dispose()
        {
            if (o != null)
                System.Threading.Monitor.Exit(o);
            // Clearing o makes a second Dispose do nothing.
            o = null;
        }
    }

    /// <summary>选择区域 in world coordinates.</summary>
    public class Rectang
    {
        public Point2d P1, P2;

        public Rectang(Point2d p1, Point2d p2)
        {
            P1 = p1;
            P2 = p2;
        }
    }
}
