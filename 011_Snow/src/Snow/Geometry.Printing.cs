/*
 * Renders the base geometry calls onto a System.Drawing Graphics for printed output. Each point
 * first goes through the model matrix worldMatrax, which PushMatrix, PopMatrix, Translated,
 * Rotated and Scaled build up. ToScreenPoint then moves the point relative to min_Pt, flips Y
 * within Extent and multiplies by the page scales. SetColor stores the colour that later pens and
 * brushes use, after swapping near-white for black and applying the ColorMode conversion. When
 * SetMode clears isPrinting, SetColor and the drawing methods return without effect.
 */
using System;
using System.Drawing;
using System.Drawing.Text;
using System.Collections.Generic;

namespace Snow
{
    //专用于打印的图元
    public class PrintingGeometry : Geometry
    {
        /// <summary>
        /// Colour for every pen and brush the draw methods create; it starts black and changes only
        /// through SetColor while printing.
        /// </summary>
        protected Color mColor;
        /// <summary>
        /// Set true by the constructor, and by SetMode when bit 1 of its argument is clear.
        /// </summary>
        protected bool isPrinting;

        /// <summary>
        /// Model transform applied to each point in ToScreenPoint before the page mapping; it
        /// starts as the identity (scale 1,1,1).
        /// </summary>
        protected Matrax3d worldMatrax;
        /// <summary>
        /// Saved transforms for PushMatrix and PopMatrix; both DrawArc methods push and pop around
        /// their own transform calls so the caller's matrix is restored afterwards.
        /// </summary>
        protected Stack<Matrax3d> worldMatraxS;

        /// <summary>
        /// World point that maps to the page origin on X; it is subtracted from every transformed
        /// point.
        /// </summary>
        protected Point2d min_Pt;
        /// <summary>
        /// Device units per world unit, taken from zs; radii and pen widths use the smaller of
        /// ScaleX and ScaleY.
        /// </summary>
        protected double ScaleX;
        protected double ScaleY;

        protected Graphics Graphics;

        protected float LineW;
        protected float TextLineW;
        protected float TextLineW2;
        /// <summary>
        /// World height of the printed area (maxPt.Y - minPt.Y), used to flip Y so larger world Y
        /// appears higher on the page, since Graphics Y grows downward.
        /// </summary>
        protected double Extent;

        /// <summary>
        /// In SetColor only 1 (gray) and 2 (all black) change the colour; other values keep it.
        /// </summary>
        protected int ColorMode; // 如果>0, 则将RGB变为黑度

        protected PointF ToScreenPoint(Point2d pt)
        {
            // 世界->设备
            pt = worldMatrax * pt;

            // Example: min_Pt (0,0), Extent 100, both scales 2 and identity matrix map world
            // (10,30) to Y 100-30 = 70 and X 10, which gives (20,140) on the page.
            pt.Y -= min_Pt.Y;
            pt.Y = Extent - pt.Y;
            pt.X -= min_Pt.X;
            pt.X *= ScaleX;
            pt.Y *= ScaleY;

            return new PointF((float)pt.X, (float)pt.Y);
        }

        /// <summary>
        /// Same mapping as the Point2d overload; the Z of the transformed point is not used.
        /// </summary>
        protected PointF ToScreenPoint(Point3d pt)
        {
            // 世界->设备
            pt = worldMatrax * pt;

            pt.Y -= min_Pt.Y;
            pt.Y = Extent - pt.Y;
            pt.X -= min_Pt.X;
            pt.X *= ScaleX;
            pt.Y *= ScaleY;

            return new PointF((float)pt.X, (float)pt.Y);
        }

        /// <summary>
        /// Only maxPt.Y is used, through Extent; zs supplies ScaleX and ScaleY, and dims goes to
        /// the base constructor.
        /// </summary>
        public PrintingGeometry(Graphics g, Point2d minPt, Point2d maxPt, Point2d zs, int colorMode, float lineW, float textLineW, Dictionary<string, DimType> dims)
            : base(dims)
        {
            this.Graphics = g;
            this.ColorMode = colorMode;
            this.TextLineW = textLineW;
            this.LineW = lineW;
            TextLineW2 = 1.0f;

            mColor = Color.Black;
            isPrinting = true;

            worldMatraxS = new Stack<Matrax3d>();
            worldMatrax = Matrax3d.CreateScaled(1.0, 1.0, 1.0);
            ScaleX = zs.X;
            ScaleY = zs.Y;
            min_Pt = minPt;
            Extent = maxPt.Y - minPt.Y;
        }

        public override void SetMode(int v)
        {
            // Example: v = 2 or 3 stops printing, while v = 0 or 1 turns it back on; other bits
            // are ignored here.
            int v1 = (v >> 1) & 1;
            isPrinting = (v1 == 0) ? true : false; // 打印模式
        }
        public override void SetColor(Color c) { SetColor(c.R, c.G, c.B); }
        /// <summary>
        /// Alpha is dropped, so mColor is always fully opaque.
        /// </summary>
        public override void SetColor(byte r, byte g, byte b, byte a)
        {
            SetColor(r, g, b);
        }
        public override void SetColor(byte r, byte g, byte b)
        {
            // While not printing, the colour is not stored at all, so after printing is re-enabled
            // the older mColor stays until the next SetColor.
            if (isPrinting == false)
                return;

            // 如果颜色太浅, 用黑色代替
            if (r > 240 &&
                g > 240 &&
                b > 240)
            {
                // This happens before the ColorMode step, so in mode 1 such colours end up black
                // rather than light gray.
                r = 0;
                g = 0;
                b = 0;
            }

            if (ColorMode == 1)
            {
                byte c;
                // Weighted average with green counted twice: (200,100,0) gives (200+200+0)>>2 =
                // 100, and the largest sum 1020>>2 = 255 still fits a byte.
                c = (byte)((r + (g << 1) + b) >> 2);
                b = c;
                g = c;
                r = c;
            }
            else if (ColorMode == 2)
            {
                b = g = r = 0;
            }

            // The base LastColor fields receive the converted channels, not the ones passed in.
            LastColor_R = r;
            LastColor_G = g;
            LastColor_B = b;
            LastColor_A = 0;
            Color c1 = Color.FromArgb(255, r, g, b);
            mColor = c1;
        }

        public override void PushMatrix()
        {
            worldMatraxS.Push(worldMatrax);
        }
        public override void PopMatrix()
        {
            // An unmatched PopMatrix leaves the current matrix unchanged instead of failing.
            if (worldMatraxS.Count == 0)
                return;

            worldMatrax = worldMatraxS.Pop();
        }
        public override void Translated(Point3d pt)
        {
            Matrax3d ptMat = Matrax3d.CreateTranslated(new Vector3d(pt.X, pt.Y, pt.Z));
            // New transforms are multiplied on the right, and ToScreenPoint computes worldMatrax *
            // pt, so the most recent Translated, Rotated or Scaled acts on the point first.
            worldMatrax = worldMatrax * ptMat;
        }
        public override void Rotated(Vector3d n, double a)
        {
            // A zero angle would leave the matrix unchanged, so it is skipped.
            if (a == 0.0)
                return;

            Matrax3d m = Matrax3d.CreateRotate(n, a);
            worldMatrax = worldMatrax * m;
        }
        public override void Scaled(double x, double y, double z)
        {
            Matrax3d m = Matrax3d.CreateScaled(x, y, z);
            worldMatrax = worldMatrax * m;
        }

        public override void StartName(object data)
        {
        }

        public override void EndName()
        {   
        }
        public override void EditText(object data)
        {
        }
        public override void DrawLine(Point2d sp, Point2d ep, double startW, double endW)
        {
            if (isPrinting == false)
                return;

            Vector2d nv = (ep - sp);
            Vector2d v = nv.Normal();
            Vector2d tv = v.Rotate90();
            PointF[] pos = new PointF[4];
            PointF tp;
            Point2d p;

            // Half of each width is offset to both sides along the unit perpendicular tv, so the
            // quadrilateral is sized in world units and scales with worldMatrax and the page.
            // Example: sp (0,0), ep (10,0), startW 2, endW 4 give corners (0,±1) and (10,±2), and
            // negative widths act like positive ones.
            startW = Math.Abs(startW / 2);
            endW = Math.Abs(endW / 2);
            Vector2d pv = tv * startW;
            p = sp + pv;
            tp = ToScreenPoint(p);
            // Corners go start+, start-, end-, end+ so the polygon runs round its edge without
            // crossing itself.
            pos[0] = tp;
            Vector2d pv2 = tv * startW;
            p = sp - pv2;
            tp = ToScreenPoint(p);
            pos[1] = tp;
            Vector2d pv3 = tv * endW;
            p = ep - pv3;
            tp = ToScreenPoint(p);
            pos[2] = tp;
            Vector2d pv4 = tv * endW;
            p = ep + pv4;
            tp = ToScreenPoint(p);
            pos[3] = tp;
            Graphics.FillPolygon(new SolidBrush(mColor), pos);
        }
        public override void DrawLine(Point2d sp, Point2d ep)
        {
            if (isPrinting == false)
                return;
            Point2d p = sp;
            PointF etp = ToScreenPoint(ep);
            PointF tp = ToScreenPoint(p);
            // Plain lines use a fixed pen width of 1, whatever the page scales.
            this.Graphics.DrawLine(new Pen(mColor,1),tp,etp);
        }
        public override void DrawLine(Point3d sp, Point3d ep)
        {
            if (isPrinting == false)
                return;
            Point3d p = sp;
            PointF etp = ToScreenPoint(ep);
            PointF tp = ToScreenPoint(p);
            this.Graphics.DrawLine(new Pen(mColor, 1), tp, etp);
        }
        public override void DrawLine(double x1, double y1, double x2, double y2)
        {
            if (isPrinting == false)
                return;
            PointF etp = ToScreenPoint(new Point2d(x2,y2));
            Point2d p = new Point2d(x1,y1); 
            PointF tp = ToScreenPoint(p);
            Graphics.DrawLine(new Pen(mColor, 1), tp, etp);
        }

        public override void DrawPolyline(IList<PolyPoint> ps, double wide, bool close)
        {
            if (isPrinting == false)
                return;
            // The per-vertex form goes to the base helper DrawPolylineW, with this instance passed
            // in.
            DrawPolylineW(this, ps, wide, close);
        }

        public override void DrawPolyline(IList<Point2d> ps, double wide, bool close)
        {
            if (isPrinting == false)
                return;

            double w;
            if (ScaleX < ScaleY) w = ScaleX;
            else w = ScaleY;

            // Example: wide 0.3 with scales 2 and 3 gives 0.6, which is raised to 1.0; worldMatrax
            // does not affect the pen width.
            wide *= w;
            if (wide < 1.0)
                wide = 1.0;

            // Null or fewer than two points draws nothing.
            if (ps == null || ps.Count < 2)
                return;
            PointF[] tps = new PointF[ps.Count];
            for (int i = 0; i < ps.Count; i++)
            {
                Point2d p = ps[i];
                PointF tp = ToScreenPoint(p);
                tps[i] = tp;
            }
            if (close)
                Graphics.DrawPolygon(new Pen(mColor, (float)wide), tps);
            else
                Graphics.DrawLines(new Pen(mColor, (float)wide), tps);
        }

        public override void DrawPolyline(IList<Point2d> ps, bool close)
        {
            if (isPrinting == false)
                return;

            // Same as the widened overload, but with a fixed pen width of 1.
            if (ps == null || ps.Count < 2)
                return;

            PointF[] tps = new PointF[ps.Count];
            for (int i = 0; i < ps.Count; i++)
            {
                Point2d p = ps[i];
                PointF tp = ToScreenPoint(p);
                tps[i] = tp;
            }
            if (close)
                Graphics.DrawPolygon(new Pen(mColor, 1), tps);
            else
                Graphics.DrawLines(new Pen(mColor, 1), tps);
        }
        public override void DrawPolyline(IList<Point3d> ps, bool close)
        {
            if (isPrinting == false)
                return;

            if (ps == null || ps.Count < 2)
                return;


            PointF[] tps = new PointF[ps.Count];
            for (int i = 0; i < ps.Count; i++)
            {
                Point3d p = ps[i];
                PointF tp = ToScreenPoint(p);
                tps[i] = tp;
            }
            if (close)
                Graphics.DrawPolygon(new Pen(mColor, 1), tps);
            else
                Graphics.DrawLines(new Pen(mColor, 1), tps);
        }

        public override void FillPolyline(IList<Point2d> ps)
        {
            if (isPrinting == false)
                return;

            if (ps == null || ps.Count < 2)
                return;

            int count;
            count = ps.Count;
            PointF[] tps = new PointF[count];
            for (int i = 0; i < ps.Count; i++)
            {
                Point2d p = ps[i];
                PointF tp = ToScreenPoint(p);
                tps[i] = tp;
            }

            // Fills the area enclosed by the transformed points in the current colour.
            Graphics.FillPolygon(new SolidBrush(mColor), tps);
        }
        public override void DrawCircle(Point3d pt, double r)
        {
            if (isPrinting == false)
                return;

            double w;
            PointF bp = ToScreenPoint(pt);
            // The radius uses the smaller page scale and the average scale of worldMatrax, so a
            // non-uniform scale still does not give an ellipse.
            if (ScaleX < ScaleY) w = ScaleX;
            else w = ScaleY;

            // Example: r 5, ScaleX 2, ScaleY 3 and Zoom() 1 give 10 device units, so the box
            // starts 10 left of and above the centre and is 20 wide and high.
            r *= w * worldMatrax.Zoom();

            Graphics.DrawArc(new Pen(mColor, 1), (float)(bp.X - r), (float)(bp.Y - r), (float)(r * 2.0), (float)(r * 2.0), 0.0f, 360.0f);
        }
        public override void FillCircle(Point3d pt, double r)
        {
            if (isPrinting == false)
                return;

            double w;
            PointF bp = ToScreenPoint(pt);
            if (ScaleX < ScaleY) w = ScaleX;
            else w = ScaleY;

            r *= w * worldMatrax.Zoom();
            // Sized the same way as in DrawCircle, but filled.
            RectangleF rect = new RectangleF((float)(bp.X - r), (float)(bp.Y - r), (float)(r * 2.0), (float)(r * 2.0));
            Graphics.FillEllipse(new SolidBrush(mColor), rect);
        }
        /// <summary>
        /// Like the other draw methods, this one checks isPrinting first.
        /// </summary>
        public override void DrawArc(Point3d circle, double r, double startangle, double endangle)
        {
            if (isPrinting == false)
                return;

            PointF[] ps = null;
            
            // 要画的角度
            Vector2d sv = new Vector2d(Module1.cos(startangle), Module1.sin(startangle));
            Vector2d ev = new Vector2d(Module1.cos(endangle), Module1.sin(endangle));
            // The acos of the dot product of two unit vectors lies between 0 and π.
            double ta = Module1.acos(sv * ev);

            // In this case the arc goes the other way round, so for example ta 0.5π becomes 1.5π.
            if (ta < Math.PI && (sv % ev) <= 0.0)
                ta = 2 * Math.PI - ta;

            // 将画布移动到圆心
            PushMatrix();
            // Translating to the centre and then scaling by r places the unit-circle points below
            // on the circle of radius r.
            Translated(circle);
            Scaled(r, r, 1.0);

            // 画圆弧
            int segs = (int)((ta / Math.PI) * 2.0 * PINHUA);
            ps = null;

            // segs grows with ta, at 2·PINHUA per half turn rounded down; below 2 segments the arc
            // becomes the single chord from start to end.
            if (segs < 2)
            {
                ps = new PointF[2];
                Point2d p2 = new Point2d(sv.X, sv.Y);
                PointF p3 = ToScreenPoint(p2);
                ps[0] = p3;
                Point2d p4 = new Point2d(ev.X, ev.Y);
                PointF p5 = ToScreenPoint(p4);
                ps[1] = p5;
            }
            else
            {
                double seg;
                seg = ta / segs;
                if (segs > 1)
                {
                    ps = new PointF[segs + 1];

                    Point2d p1 = new Point2d(sv.X, sv.Y);
                    PointF p = ToScreenPoint(p1);
                    ps[0] = p;

                    // 角度偏移
                    double cosa = Module1.cos(seg);
                    // Each step rotates the previous point by seg with the standard rotation
                    // formula, so segs steps cover ta; rounding error adds up from step to step.
                    double sina = Module1.sin(seg);

                    double xx, yy;
                    for (int i = 0; i < segs; i++)
                    {
                        xx = sv.X * cosa - sv.Y * sina;
                        yy = sv.X * sina + sv.Y * cosa;

                        Point2d p2 = new Point2d(xx, yy);
                        PointF p3 = ToScreenPoint(p2);
                        ps[i + 1] = p3;

                        // sv is overwritten so the next step rotates from the newest point.
                        sv.X = xx;
                        sv.Y = yy;
                    }
                }
            }

            // 还原
            PopMatrix();

            // The points are already in device units, so PopMatrix before drawing does not move
            // them; LineW is not scaled.
            if (ps != null)
                Graphics.DrawLines(new Pen(this.mColor, LineW), ps);
        }
        public override void DrawArc(Point2d sp, Point2d ep, double tu, double wide)
        {
            if (isPrinting == false)
                return;

            double w;
            if (ScaleX < ScaleY) w = ScaleX;
            else w = ScaleY;

            // Width is scaled the same way as in DrawPolyline, with a minimum of 1.
            wide *= w;
            if (wide < 1.0)
                wide = 1.0;

            Vector2d v = ep - sp;
            double vLen = v.Length();
            // Chords of 1 world unit or less are skipped before PushMatrix, so the matrix stack
            // stays balanced.
            if (vLen <= 1.0)
                return;

            if (tu > 0.0) // 把第一个点作为交点，画出要求的图形
            {
                // For positive tu the arc starts from ep with v.R() as its direction, and after
                // that only the magnitude of tu is used.
                v = v.R();
                sp = ep;    // 交换过的起点
            }

            tu = Math.Abs(tu);
            PushMatrix();


            Point3d p = sp.To3d();
            Translated(p);

            Vector3d rv = new Vector3d(0, 0, 1);
            // After this step local x runs along the chord, with the chosen start point at the
            // origin.
            Rotated(rv, v.Angle());

            Vector2d cv = new Vector2d(vLen * 0.5, vLen * 0.5 * tu);
            Vector2d rv1 = cv * 0.5;
            Vector2d nv = rv1 / tu;
            Vector2d mv = nv.Rotate90();

            // 画弧
            PointF[] tps = null;
            double angle;
            // Starting direction angle measured from the chord: tu = 1 gives π/2 and tu = 0 gives
            // 0.
            angle = Math.Atan(tu) * 2.0;

            Vector2d rv2 = mv.R() + rv1;

            int segs = (int)(angle / ARCPINHUA);

            double seg;
            seg = angle / segs;

            // With fewer than 2 segments, including tu = 0 where seg is 0/0, nothing is drawn,
            // unlike the other DrawArc, which falls back to a chord.
            if (segs > 1)
            {
                tps = new PointF[segs + 1];

                Point2d p1 = new Point2d(0, 0);
                PointF tp = ToScreenPoint(p1);
                tps[0] = tp;

                for (int i = 0; i < segs; i++)
                {
                    // angle steps down from its start value to 0 in segs equal steps.
                    angle -= seg;
                    Vector2d rv3 = new Vector2d(Module1.cos(angle), Module1.sin(angle));

                    Vector2d rv4 = rv3;
                    // A direction u meets the circle through the origin with centre rv2 at
                    // u·2(u·rv2), which is the polar form of that circle, so the points trace it
                    // from the origin.
                    rv3 = rv4 * (rv4 * rv2 * 2.0);

                    Point2d p2 = new Point2d(rv3.X, rv3.Y);
                    PointF tp2 = ToScreenPoint(p2);
                    tps[i + 1] = tp2;
                }
                Graphics.DrawLines(new Pen(mColor, (float)wide), tps);
            }
            PopMatrix();
        }

        public override void DrawArc(Point2d sp, Point2d ep, double tu)
        {
            // The default width 1.0 is scaled by the smaller page scale and kept at least 1.
            DrawArc(sp, ep, tu, 1.0);
        }

        public override void DrawCylinder(Point3d sp, Point3d ep, double sr, double er)
        {
        }

        public override void DrawPolygonList(PolygonList ps, int mod)
        {
            if (isPrinting == false)
                return;
            // Each polygon goes through DrawPolygon, which checks isPrinting and the point count
            // again.
            for (int i = 0; i < ps.Count; i++)
            {
                DrawPolygon(ps[i], mod);
            }
        }
        public override void DrawPolygon(Polygon ps, int mod)
        {
            if (isPrinting == false)
                return;

            if (ps == null || ps.Count < 2)
                return;


            PointF[] tps = new PointF[ps.Count];
            for (int i = 0; i < ps.Count; i++)
            {
                Point2d p = ps[i];
                PointF tp = ToScreenPoint(p);
                tps[i] = tp;
            }
            // Always drawn as a closed outline with pen width LineW.
            Graphics.DrawPolygon(new Pen(mColor, this.LineW), tps);
        }
    }
}
