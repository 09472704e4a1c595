/*
 * Collects the points where drawn geometry crosses one fixed 2D line. Each drawing call maps its
 * points through the current world matrix, builds a segment or arc from them, and AddPoint appends
 * that shape's intersections with the line to PointS. PushMatrix, PopMatrix, Translated, Rotated
 * and Scaled change that matrix, so they must run before the drawing calls they are meant to
 * affect. Colour, text, fill, cylinder and polygon calls are accepted but add no points.
 */
namespace Snow
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Drawing.Design;
    using System.IO.Compression;
    using System.Runtime.InteropServices;
    using System.Runtime.Versioning;

    internal class IntersectGeometry: Geometry
    {
        /// <summary>
        /// Transform applied to every incoming point. Each transform call multiplies its new matrix
        /// on the right of this one and stores the product here.
        /// </summary>
        protected Matrax3d worldMatrax;
        /// <summary>
        /// Matrices saved by PushMatrix, so nested transforms can be undone in reverse order.
        /// </summary>
        protected Stack<Matrax3d> worldMatraxS;
        /// <summary>
        /// Line that every drawn shape is tested against. It is set once by the constructor.
        /// </summary>
        protected Line2d Line;
        /// <summary>
        /// Intersection points in the order their shapes were drawn. There is no duplicate check,
        /// so a point reported by two shapes appears twice. This class never clears the list.
        /// </summary>
        public List<Point2d> PointS;


        protected Point2d TransformPoint(Point2d pt)
        {
            Point2d tmp = worldMatrax * pt;
            return tmp;
        }

        /// <summary>
        /// The point is transformed in 3D and then reduced to 2D by To2d, so its Z value is dropped
        /// only after the matrix has been applied.
        /// </summary>
        protected Point2d TransformPoint(Point3d pt)
        {
            Point3d tmp = worldMatrax * pt;
            return tmp.To2d();
        }

        /// <summary>
        /// Asks the shape for its intersections with Line. A null result means no hit and adds
        /// nothing, while a non-null array is appended whole.
        /// </summary>
        protected void AddPoint(Linear2d lx)
        {
            Point2d[] p = null;
            p = lx.IntersectPoint(this.Line);
            if (p != null)
                this.PointS.AddRange(p);
            
        }

        public IntersectGeometry(Dictionary<string, DimType> dims, Line2d line)
            : base(dims)
        {
            this.worldMatraxS = new Stack<Matrax3d>();
            this.worldMatrax = Matrax3d.Matrax;
            this.PointS = new List<Point2d>();
            this.Line = line;
        }

        
        public override void SetMode(int v)
        {
            int fillFlag = (v >> 1) & 1;
        }

        public override void SetColor(Color c)
        {
        }

        public override void SetColor(byte r, byte g, byte b, byte a)
        {
        }

        public override void SetColor(byte r, byte g, byte b)
        {
        }

        /// <summary>
        /// Saves the current transform so that a later PopMatrix can restore it.
        /// </summary>
        public override void PushMatrix()
        {
            this.worldMatraxS.Push(this.worldMatrax);
        }

        public override void PopMatrix()
        {
            
            // An unmatched pop with an empty stack keeps the current matrix instead of throwing.
            if (this.worldMatraxS.Count == 0) return;
            Matrax3d worldCoord = this.worldMatraxS.Pop();
            this.worldMatrax = worldCoord;
        }

        public override void Translated(Point3d pt)
        {
            Matrax3d worldCoord;
            Matrax3d trMatrax;
            // The point's coordinates are used as the translation offset.
            Vector3d tmp = new Vector3d(pt.X, pt.Y, pt.Z);
            trMatrax = Matrax3d.CreateTranslated(tmp);
            worldCoord = this.worldMatrax * trMatrax;
            this.worldMatrax = worldCoord;
        }

        public override void Rotated(Vector3d n, double a)
        {
            // A zero angle returns early and leaves the matrix untouched.
            if (a == 0) return;
            Matrax3d worldCoord;
            Matrax3d rotMatrax;
            rotMatrax = Matrax3d.CreateRotate(n,a);
            worldCoord = this.worldMatrax * rotMatrax;
            this.worldMatrax = worldCoord;
        }

        public override void Scaled(double x, double y, double z)
        {
            Matrax3d worldCoord;
            Matrax3d rotMatrax;
            rotMatrax = Matrax3d.CreateScaled(x, y, z);
            worldCoord = this.worldMatrax * rotMatrax;
            this.worldMatrax = worldCoord;
        }

        public override void StartName(Object data)
        {
        }

        public override void EndName()
        {
        }

        public override void EditText(Object data)
        {
        }

        public override void DrawLine(Point2d sp, Point2d ep, double startW, double endW)
        {
        }

        public override void DrawLine(Point2d sp, Point2d ep)
        {
            // Both ends are transformed first, so the segment is tested in world coordinates.
            this.AddPoint(new SegmentLine2d(this.TransformPoint(sp), this.TransformPoint(ep)));
        }

        public override void DrawLine(Point3d sp, Point3d ep)
        {
            this.AddPoint(new SegmentLine2d(this.TransformPoint(sp), this.TransformPoint(ep)));
        }

        public override void DrawLine(double x1, double y1, double x2, double y2)
        {
            Point2d ep = new Point2d(x2, y2);
            Point2d sp = new Point2d(x1, y1);

            // Builds points from the raw coordinates and reuses the Point2d overload.
            this.DrawLine(sp, ep);
        }

        public override void DrawString(String txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
        }

        public override void DrawMString(String txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
        }

        /// <summary>
        /// Each point's C is the bulge of the piece that starts at that point. A non-zero bulge
        /// makes an arc through Arc2d.CreatorArc, and zero makes a straight segment. For example,
        /// with A(C=0), B(C=0.5) and C, the code tests segment A→B and then the arc B→C with bulge
        /// 0.5.
        /// </summary>
        public override void DrawPolyline(IList<PolyPoint> ps, double wide, [MarshalAs(UnmanagedType.U1)] bool close)
        {
            // Fewer than two points add nothing, even when close is set.
            if (ps == null || ps.Count < 2)
                return;
            Point2d tmpLast = ps[0].Point();
            // tmpNext holds the transformed start of the current piece, and tmpLast its end.
            Point2d tmpNext = this.TransformPoint(tmpLast);
            Point2d last;
            Object arc;
            double bul = ps[0].C;
            for (int i = 1; i < ps.Count;++i )
            {
                last = ps[i].Point();
                tmpLast = this.TransformPoint(last);
                if (bul != 0)//进入圆弧绘制
                {
                    arc = Arc2d.CreatorArc(tmpNext,tmpLast, bul);
                    // CreatorArc can return null, and such a piece is skipped.
                    if (arc != null) 
                        this.AddPoint((Arc2d)arc);
                    
                }
                else
                {
                    this.AddPoint( new SegmentLine2d(tmpNext, tmpLast));
                    
                    
                }
                tmpNext = tmpLast;
                // Point i's bulge is kept for the piece that starts at point i.
                bul = ps[i].C;
            }
            if (close)
            {//绘制最后一条线
                // The closing piece runs from the last point back to the first and uses the last
                // point's bulge.
                if (bul != 0)
                {

                    last = ps[0].Point();
                    tmpLast = this.TransformPoint(last);
                    arc = Arc2d.CreatorArc(tmpNext, tmpLast, bul);
                    if (arc != null)
                        this.AddPoint((Arc2d)arc);
                }
                else
                {

                    last = ps[0].Point();
                    tmpLast = this.TransformPoint(last);
                    this.AddPoint(new SegmentLine2d(tmpNext, tmpLast));
                    
                    
                }
            }
        }

        public override void DrawPolyline(IList<Point2d> ps, double wide, [MarshalAs(UnmanagedType.U1)] bool close)
        {
            // The width is ignored, and the plain Point2d overload does the work.
            this.DrawPolyline(ps, close);
            return;
        }
        
        /// <summary>
        /// Every point is a straight vertex. Three points give two segments, or three when close is
        /// set.
        /// </summary>
        public override void DrawPolyline(IList<Point2d> ps, [MarshalAs(UnmanagedType.U1)] bool close)
        {
            if (ps == null || ps.Count < 2)
                return;
            Point2d tmpLast = ps[0];
            Point2d tmpNext = this.TransformPoint(tmpLast);
            Point2d last;
            for (int i = 1; i < ps.Count; ++i)
            {
                last = ps[i];
                tmpLast = this.TransformPoint(last);
                this.AddPoint(new SegmentLine2d(tmpNext, tmpLast));
                tmpNext = tmpLast;
            }
            if (close)
            {//绘制最后一条线
                last = ps[0];
                tmpLast = this.TransformPoint(last);
                this.AddPoint(new SegmentLine2d(tmpNext, tmpLast));
                
            }
        }
        
        public override void DrawPolyline(IList<Point3d> ps, [MarshalAs(UnmanagedType.U1)] bool close)
        {
            if (ps == null || ps.Count < 2)
                return;
            // Unlike the Point2d overload, tmpLast here is each segment's start and tmpNext its
            // end.
            Point2d tmpLast = this.TransformPoint(ps[0]);
            Point2d tmpNext;
            Point3d last;
            for (int i = 1; i < ps.Count; ++i)
            {
                last = ps[i];
                tmpNext = this.TransformPoint(last);
                this.AddPoint(new SegmentLine2d(tmpLast, tmpNext));
                tmpLast = tmpNext;
            }
            if (close)
            {//绘制最后一条线
                last = ps[0];
                tmpNext = this.TransformPoint(last);
                this.AddPoint(new SegmentLine2d(tmpLast, tmpNext));

            }
        }
        
        public override void FillPolyline(IList<Point2d> ps)
        {
        }

        public override void DrawCircle(Point3d pt, double r)
        {
            Point2d tmp = this.TransformPoint(pt);

            // A full circle is a 0 to 2π arc. The radius is scaled by the transform's average
            // scale, so a non-uniform scale still does not give an ellipse.
            this.AddPoint(new Arc2d(tmp,0,2*Math.PI,r * worldMatrax.Zoom()));
        }

        public override void FillCircle(Point3d pt, double r)
        {
           
        }

        public override void DrawArc(Point3d circle, double r, double startangle, double endangle)
        {
            // The centre is transformed like any other point.
            Point2d tmp = this.TransformPoint(circle);
            // Start and end angles are turned by the transform's rotation, and the radius is scaled
            // like the circle's.
            this.AddPoint(new Arc2d(tmp, worldMatrax.TAngle(startangle), worldMatrax.TAngle(endangle), r * worldMatrax.Zoom()));
        }

        /// <summary>
        /// tu is the bulge between sp and ep. Both ends are transformed before the arc is built, so
        /// the arc lies in world coordinates. The width is ignored, and a null arc adds nothing.
        /// </summary>
        public override void DrawArc(Point2d sp, Point2d ep, double tu, double wide)
        {
            Object arc = null;

            Point2d tmpSp = this.TransformPoint(sp);
            Point2d tmpEp = this.TransformPoint(ep);
            arc = Arc2d.CreatorArc(tmpSp, tmpEp, tu);
            if (arc != null)
                this.AddPoint((Arc2d)arc);
            
        }

        public override void DrawArc(Point2d sp, Point2d ep, double tu)
        {
            // Forwards with a width of 0, which the four-argument overload ignores.
            this.DrawArc(sp, ep, tu, 0);
        }

        public override void DrawCylinder(Point3d sp, Point3d ep, double sr, double er)
        {
        }

        public override void DrawPolygonList(PolygonList ps ,int mod)
        {
        }

        public override void DrawPolygon(Polygon ps ,int mod)
        {
        }
    }
}
