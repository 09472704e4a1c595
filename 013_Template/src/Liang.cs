/*
 * Models beam paths and round columns: LiangPoint holds one beam vertex (position, bulge, width,
 * height, side split, angle), saves lists of vertices to a SnowFile, and builds the two side edges
 * of the segment to the next vertex. A zero bulge gives straight offset lines; any other bulge
 * gives concentric arcs. Every edge method splits the width with getBianW, offsets by the two
 * parts, and most clip the edges against boundary lines passed in by the caller. Two grip classes
 * draw square handles that turn red when selected, and ZhuStu stores a column's center and integer
 * radius, samples it as a polygon and saves it in the same file format.
 */
using System;
using System.Collections.Concurrent;
using System.Runtime.CompilerServices;
using System.Collections.Generic;
using System.Linq;
using Snow;
using C = Template.ECommon;

namespace Template
{
    /// <summary>
    /// One vertex of a beam path; the segment it describes runs from this vertex to the next one,
    /// which every geometry method takes as a parameter.
    /// </summary>
    public struct LiangPoint
    {
        public Point2d PT;
        /// <summary>
        /// Bulge of the segment to the next vertex: it feeds PolyPoint and Arc2d.CreatorArc, and
        /// zero makes GetPoints treat the segment as straight.
        /// </summary>
        public double C;

        /// <summary> 梁宽 </summary>
        public ushort Width;
        /// <summary> 梁高 </summary>
        public ushort Height;

        /// <summary> For Cap </summary>
        public double BiaoGao;
        /// <summary> 内侧边 </summary>
        public Single M;

        // 切线与圆弧切线的夹角
        public float Angle;

        /// <summary>
        /// w and h are narrowed to ushort, so only values in 0..65535 are kept as given.
        /// </summary>
        public LiangPoint(Point2d p, double c, int w, int h,float m,double biaogao,float angle)
        {
            this.PT = p;
            this.C = c;
            this.Width = (ushort)w;
            this.Height = (ushort)h;
            this.BiaoGao = biaogao;
            this.Angle = angle;
            this.M = m;
        }
        /// <summary>
        /// 多段线顶点
        /// PolyPoint.point, PolyPoint.Bulge
        /// </summary>
        /// <value>The polocal point.</value>
        public PolyPoint PolPoint
        {
            get { return new PolyPoint(PT, C); }
        }
        /// <summary>
        /// Record layout: a 16-bit zero, the point, width, height, elevation, bulge, angle, then M;
        /// readFile must read these fields in exactly this order.
        /// </summary>
        void writeFile(Snow.SnowFile f)
        {
            // Leading 16-bit field that readFile reads and discards.
            f.WriteInt16(0);
            f.WritePoint2d(PT);
            // Width and Height go through short and back to ushort in readFile, which keeps the
            // same 16 bits.
            f.WriteInt16((short)Width);
            f.WriteInt16((short)Height);
            f.WriteDouble(BiaoGao);
            f.WriteDouble(C);
            f.WriteFloat(Angle);
            f.WriteFloat(M);
        }
        void readFile(Snow.SnowFile f)
        {
            // Skips the leading field that writeFile writes as zero.
            f.ReadInt16();
            this.PT = f.ReadPoint2d();
            this.Width = (ushort)f.ReadInt16();
            this.Height = (ushort)f.ReadInt16();
            this.BiaoGao = f.ReadDouble();
            this.C = f.ReadDouble();
            this.Angle = f.ReadFloat();
            this.M = f.ReadFloat();
        }
        /// <summary>
        /// Writes a 32-bit count followed by one record per vertex, which is what ReadFile expects.
        /// </summary>
        public static void WriteFile(IList<LiangPoint> Data, Snow.SnowFile f)
        {
            f.WriteInt32(Data.Count);

            foreach (LiangPoint v in Data)
                v.writeFile(f);
        }
        public static List<LiangPoint> ReadFile(Snow.SnowFile f)
        {
            // A count of zero or less makes the loop below return an empty list.
            int counts = f.ReadInt32();
            List<LiangPoint> point = new List<LiangPoint>();
            while (counts > 0)
            {
                // A fresh local struct is filled by readFile, then added to the list.
                LiangPoint at = new LiangPoint();
                at.readFile(f);
                point.Add(at);
                counts--;
            }
            return point;
        }
        /// <summary>
        /// 获取梁与梁之间的平行边与当前直线的交点
        /// </summary>
        /// <param name="NextPt">下一个梁</param>
        /// <param name="ArcStu">收集两侧圆弧</param>
        public List<Point2d> GetArcPt(LiangPoint NextPt, List<ArcStu> ArcStu = null)
        {
            Point2d p1 = this.PT;
            Point2d p2 = NextPt.PT;
            // Returns null when CreatorArc cannot build an arc from the two vertices and the
            // bulge.
            object o = Arc2d.CreatorArc(p1, p2, C); ;
            if (o == null)
                return null;
            Arc2d arc = (Arc2d)o;

            double[] bw = getBianW();
            //内侧
            Arc2d arc1 = arc;
            //外侧
            Arc2d arc2 = arc;

            // The first arc's radius grows by bw[0] and the second's shrinks by bw[1], giving the
            // two side edges around the center arc.
            arc1.Radius += bw[0];
            arc2.Radius -= bw[1];

            // When the caller passes a list, both side arcs are also added to it.
            if (ArcStu != null)
            {
                ArcStu.Add(new ArcStu(arc1));
                ArcStu.Add(new ArcStu(arc2));
            }

            // Order: first arc start and end, second arc start and end, then the first arc's
            // midpoint.
            return new List<Point2d>()
            {
                arc1.StartPoint(),
                arc1.EndPoint(),
                arc2.StartPoint(),
                arc2.EndPoint(),
                arc1.MidPoint()

            };
        }
        /// <summary>
        /// 我们只是需要梁的两边点 
        /// </summary>
        /// <param name="NextPt">下一个梁</param>
        /// <param name="UpLine">前一个梁与此梁平行边</param>
        /// <param name="NextLine">下一个梁于此梁平行边</param>
        /// <param name="IsAll">是否计算所有点 会计算法兰筋和梁盖</param>
        /// <returns></returns>
        public List<List<Point3d>> GetPoints(LiangPoint NextPt, Line2d UpLine, Line2d NextLine, bool IsAll = true)
        {
            // A bulge of exactly zero means a straight segment; any other value goes through the
            // arc path.
            if (this.C == 0)
                return getLinePts(NextPt, UpLine, NextLine);
            else
                return getArcPts(NextPt, UpLine, NextLine, IsAll);
        }

        /// <summary>
        /// 内外侧
        /// </summary>
        public List<List<Point3d>> getLinePts(LiangPoint NetxPt, Line2d UpLine, Line2d NextLine)
        {
            Line2d sLine = new Line2d(this.PT, NetxPt.PT);

            // The perpendicular of the segment direction; the two side lines are shifted along it
            // in opposite directions.
            Vector2d lv = sLine.Vector.Rotate90();

            double[] uw = getBianW();
            // Both side lines keep the segment's direction, one shifted by uw[0] and the other the
            // opposite way by uw[1].
            Line2d l1 = new Line2d(this.PT + lv * uw[0], sLine.Vector);
            Line2d l2 = new Line2d(this.PT - lv * uw[1], sLine.Vector);

            // Each side line is cut by the previous boundary (UpLine) and the next boundary
            // (NextLine), which gives the start and end of that edge.
            Point2d Pt1 = l1.IntersectPoint(UpLine);
            Point2d Pt2 = l1.IntersectPoint(NextLine);
            Point2d Pt3 = l2.IntersectPoint(UpLine);
            Point2d Pt4 = l2.IntersectPoint(NextLine);

            // Two lists of two points, first the uw[0] edge and then the uw[1] edge, each running
            // from UpLine to NextLine.
            return new List<List<Point3d>>()
            {
                new List<Point3d>()
                {
                    Pt1.To3d(),Pt2.To3d()
                },
                new List<Point3d>()
                {
                   Pt3.To3d(), Pt4.To3d()
                }};

        }

        /// <summary>
        /// 获取梁的两条边
        /// <para>0 是外侧非边线(便于0 1 边移动,用作绘画) 1是内侧非边线(便于0,1边移动用作绘画) </para>
        /// </summary>
        public double[] getBianW()
        {
            // Splits the width at fraction M. For example, Width 300 and M 0.2 give {60, 240}, and
            // M 0.5 gives {150, 150}; the two parts always add up to Width.
            double mv = this.Width * M;

            return new double[] { mv, this.Width - mv };
        }

        /// <summary>
        /// 内外侧
        /// </summary>
        List<List<Point3d>> getLinePts(LiangPoint NetxPt, Line2d NextLine)
        {
            // Like the public overload, but the boundary lines are built from the vertices' own
            // Angle fields instead of being passed in.
            Line2d sLine = new Line2d(this.PT, NetxPt.PT);

            Vector2d lv = sLine.Vector.Rotate90();

            // 0 外侧 1 内侧
            double[] bian = getBianW();

            Line2d l1 = new Line2d(this.PT + lv * bian[0], sLine.Vector);
            Line2d l2 = new Line2d(this.PT - lv * bian[1], sLine.Vector);

            // Line from this vertex toward NextLine's point, turned by this vertex's Angle, to
            // serve as the start boundary.
            Line2d l3 = new Line2d(this.PT, NextLine.Point);
            l3.Vector = l3.Vector.Rotate(this.Angle);

            // The next boundary is NextLine turned by the next vertex's Angle.
            Line2d l4 = NextLine;
            l4.Vector = l4.Vector.Rotate(NetxPt.Angle);



            Point2d Pt1 = l1.IntersectPoint(l3);
            Point2d Pt2 = l1.IntersectPoint(l4);
            Point2d Pt3 = l2.IntersectPoint(l3);
            Point2d Pt4 = l2.IntersectPoint(l4);

            return new List<List<Point3d>>()
            {
                new List<Point3d>()
                {
                    Pt1.To3d(),Pt2.To3d()
                },
                new List<Point3d>()
                {
                   Pt3.To3d(), Pt4.To3d()
                }};
        }
        public void Draw(Geometry Draw, Line2d sLine)
        {
            // Math.Acos treats Angle as a cosine, so values outside -1..1 give NaN.
            sLine.Vector = sLine.Vector.Rotate(Math.Acos(Angle));

            // Draws the turned line from its base point out to 10000 times its vector.
            Draw.DrawLine(sLine.Point, sLine.Point + sLine.Vector * 10000);
        }
        /// <summary>
        /// Builds the two side arcs of a curved segment, ending each at boundaries perpendicular to
        /// the line toward NextLine's point and to NextLine; returns null if the arc or any
        /// intersection is missing.
        /// </summary>
        public List<Arc2d> GetArc(LiangPoint NetxPt, Line2d NextLine)
        {
            object o = Arc2d.CreatorArc(PT, NetxPt.PT, C); ;
            if (o == null)
                return null;
            Arc2d arc = (Arc2d)o;

            double[] bw = getBianW();


            // Concentric circles for the two sides, with radius grown by bw[0] and shrunk by
            // bw[1].
            Circle2d c1 = new Circle2d(arc.Circle, arc.Radius + bw[0]);
            Circle2d c2 = new Circle2d(arc.Circle, arc.Radius - bw[1]);

            Line2d sLine = new Line2d(this.PT, NextLine.Point);
            // A quarter-turn makes the start boundary perpendicular to the line from this vertex
            // to NextLine's point.
            sLine.Vector = sLine.Vector.Rotate(Math.PI / 2d);

            Point2d[] p11 = c1.IntersectPoint(sLine);
            if (p11 == null)
                return null;
            Point2d[] p22 = c2.IntersectPoint(sLine);
            if (p22 == null)
                return null;

            Line2d eLine = NextLine;
            eLine.Vector = eLine.Vector.Rotate(Math.PI / 2d);

            Point2d[] p111 = c1.IntersectPoint(eLine);
            if (p111 == null)
                return null;
            Point2d[] p222 = c2.IntersectPoint(eLine);
            if (p222 == null)
                return null;

            Point2d p1 = sLine.Point;
            // Intersections are sorted by the product of the line vector with their offset from
            // the line's base point, and First below takes the lowest.
            p11 = p11.OrderBy(F => (sLine.Vector) * (F - p1)).ToArray();
            p22 = p22.OrderBy(F => (sLine.Vector) * (F - p1)).ToArray();

            Point2d p2 = eLine.Point;
            p111 = p111.OrderBy(F => (eLine.Vector) * (F - p2)).ToArray();
            p222 = p222.OrderBy(F => (eLine.Vector) * (F - p2)).ToArray();


            // Start and end angles are taken from the circle center to the chosen start and end
            // intersections.
            double sr = (p11.First() - c1.Circle).Angle();
            double er = (p111.First() - c1.Circle).Angle();

            var a1 = new Arc2d(c1.Circle, sr, er, c1.Radius);

            sr = (p22.First() - c2.Circle).Angle();
            er = (p222.First() - c2.Circle).Angle();

            var a2 = new Arc2d(c2.Circle, sr, er, c2.Radius);

            return new List<Arc2d>() { a1, a2 };
        }
        /// <summary>
        /// Builds the side edges of a curved segment, clipped by UpLine and NextLine; returns null
        /// when the arc cannot be built or a boundary misses either circle.
        /// </summary>
        public List<List<Point3d>> getArcPts(LiangPoint NetxPt, Line2d UpLine, Line2d NextLine, bool IsAll = true)
        {
            object o = Arc2d.CreatorArc(this.PT, NetxPt.PT, this.C);
            if (o == null)
                return null;
            Arc2d arc = (Arc2d)o;

            double[] bw = getBianW();
            Circle2d c1 = new Circle2d(arc.Circle, arc.Radius + bw[0]);
            Circle2d c2 = new Circle2d(arc.Circle, arc.Radius - bw[1]);

            // Unlike GetArc, the boundary lines are used as given, with no rotation.
            Line2d sLine = UpLine;

            Point2d[] p11 = c1.IntersectPoint(sLine);
            if (p11 == null)
                return null;
            Point2d[] p22 = c2.IntersectPoint(sLine);
            if (p22 == null)
                return null;

            Line2d eLine = NextLine;

            Point2d[] p111 = c1.IntersectPoint(eLine);
            if (p111 == null)
                return null;
            Point2d[] p222 = c2.IntersectPoint(eLine);
            if (p222 == null)
                return null;

            // k is the bulge's sign; multiplying the sort keys by it reverses the order for
            // negative bulges, so Last below picks the intersection at the far end for either
            // direction.
            int k = C < 0 ? -1 : 1;
            Point2d p1 = sLine.Point;
            p11 = p11.OrderBy(F => sLine.Vector * (F - p1) * k).ToArray();
            p22 = p22.OrderBy(F => sLine.Vector * (F - p1) * k).ToArray();

            Point2d p2 = eLine.Point;
            p111 = p111.OrderBy(F => eLine.Vector * (F - p2) * k).ToArray();
            p222 = p222.OrderBy(F => eLine.Vector * (F - p2) * k).ToArray();

            // With IsAll false, only endpoints are returned: each edge from the UpLine end to the
            // NextLine end (reversed when k is -1), followed by the start, end and midpoint of the
            // center arc widened by bw[0].
            if (!IsAll)
            {
                arc.Radius += bw[0];
                var r = new List<List<Point3d>>();
                if (k == 1)
                {
                    r.Add(new List<Point3d>()
                    {
                        p11.Last().To3d(),
                        p111.Last().To3d()
                    });
                    r.Add(new List<Point3d>()
                    {
                        p22.Last().To3d(),
                        p222.Last().To3d(),
                    });
                    r.Add(new List<Point3d>()
                    { 
                        arc.StartPoint().To3d(),
                        arc.EndPoint().To3d(),
                        arc.MidPoint().To3d(),
                    });
                }
                else
                {
                    r.Add(new List<Point3d>()
                    {
                        p111.Last().To3d(),
                        p11.Last().To3d(),
                    });
                    r.Add(new List<Point3d>()
                    {
                        p222.Last().To3d(),
                        p22.Last().To3d(),
                    });
                    r.Add(new List<Point3d>()
                    { 
                        arc.StartPoint().To3d(),
                        arc.EndPoint().To3d(),
                        arc.MidPoint().To3d(),
                    });
                }

                return r;
            }

            // The endpoint order is swapped by k, so each ArcStu gets its points in the order that
            // matches the bulge sign.
            var pr = new ArcStu();
            var ar = new ArcStu();
            if (k == 1)
            {
                pr = new ArcStu(p111.Last(), p11.Last(), c1.Circle, c1.Radius);
                ar = new ArcStu(p222.Last(), p22.Last(), c2.Circle, c2.Radius);
            }
            else
            {
                pr = new ArcStu(p11.Last(), p111.Last(), c1.Circle, c1.Radius);
                ar = new ArcStu(p22.Last(), p222.Last(), c2.Circle, c2.Radius);
            }

            var p = pr.GetPoint(0).Select(F => F.To3d()).ToList();
            // The second edge's GetPoint call receives one less than the number of points in the
            // first edge.
            var a = ar.GetPoint(p.Count - 1).Select(F => F.To3d()).ToList();

            return new List<List<Point3d>>()
            {
                p,
                a
            };
        }
    }
    /// <summary>
    /// Grip handle: an outlined square (half-size 7 z) around a filled square (half-size 6.5 z),
    /// both scaled by z, yellow when unselected and red when selected.
    /// </summary>
    public class LiangPointGrip : Grip
    {
        public LiangPointGrip(Entity e, Point3d pt, object obj) : base(e, pt, obj) { }
        public override void Draw(Geometry g, double z)
        {
            double u = 7 * z;

            double x = 6.5 * z;

            double y = 6 * z;

            if (!isSele)
            {
                g.SetColor(System.Drawing.Color.Yellow);
            }
            else
            {
                g.SetColor(System.Drawing.Color.Red);
            }

            double x1 = Point.X - u;
            double x2 = Point.X + u;

            double y1 = Point.Y - u;
            double y2 = Point.Y + u;

            var r = new List<Point2d>()
            {
                new Point2d(x1,y1),
                new Point2d(x2,y1),
                new Point2d(x2,y2),
                new Point2d(x1,y2)
            };

            g.DrawPolyline(r, 2, true);

            x1 = Point.X - x;
            x2 = Point.X + x;

            y1 = Point.Y - x;
            y2 = Point.Y + x;

            r = new List<Point2d>()
            {
                new Point2d(x1,y1),
                new Point2d(x2,y1),
                new Point2d(x2,y2),
                new Point2d(x1,y2)
            };

            g.FillPolyline(r);

            // Data must be an object array with at least four elements; a non-null fourth element
            // must be a Point3d, which gets a connecting line and its own outlined square.
            object[] i = (object[])Data;

            if (i[3] != null)
            {
                var pt = (Point3d)i[3];
                x1 = pt.X - u;
                x2 = pt.X + u;

                y1 = pt.Y - u;
                y2 = pt.Y + u;

                g.DrawLine(Point, pt);

                r = new List<Point2d>()
                 {
                     new Point2d(x1,y1),
                     new Point2d(x2,y1),
                     new Point2d(x2,y2),
                     new Point2d(x1,y2)
                 };


                g.DrawPolyline(r, 2, true);

            }
        }
    }
    /// <summary>
    /// Grip drawn as a filled square of half-size 6 z; when selected it also outlines a square of
    /// the same size at the mouse position.
    /// </summary>
    public class ZhuAddPointGrip : Grip
    {
        public ZhuAddPointGrip(Entity e, Point3d pt, object obj) : base(e, pt, obj) { }
        public override void Draw(Geometry g, double z)
        {
            double x = 6 * z;

            if (!isSele)
            {
                g.SetColor(System.Drawing.Color.Yellow);
            }
            else
            {
                g.SetColor(System.Drawing.Color.Red);
            }

            double x1 = Point.X - x;
            double x2 = Point.X + x;

            double y1 = Point.Y - x;
            double y2 = Point.Y + x;

            var r = new List<Point2d>()
            {
                new Point2d(x1,y1),
                new Point2d(x2,y1),
                new Point2d(x2,y2),
                new Point2d(x1,y2)
            };

            g.FillPolyline(r);

            // Unselected grips stop here, so the square at the mouse point only appears while the
            // grip is selected.
            if (!isSele)
                return;
            var pt = g.MousePoint();

            x1 = pt.X - x;
            x2 = pt.X + x;

            y1 = pt.Y - x;
            y2 = pt.Y + x;

            r = new List<Point2d>()
            {
                new Point2d(x1,y1),
                new Point2d(x2,y1),
                new Point2d(x2,y2),
                new Point2d(x1,y2)
            };

            g.DrawPolyline(r, 2, true);
        }
    }
    /// <summary>
    /// Round column: center point and integer radius, with a polygon approximation and file input
    /// and output.
    /// </summary>
    public struct ZhuStu
    {
        public int Radius;
        public Point2d Mpt;
        public ZhuStu(Point2d pt, int rad)
        {
            this.Mpt = pt;
            this.Radius = rad;
        }
        public ZhuStu(DbCircle dbc)
        {
            this.Mpt = dbc.Circle.To2d();
            // C here is the ECommon alias, because ZhuStu has no member named C; it turns the
            // circle's radius into the int field.
            this.Radius = C._1(dbc.Radius);
        }
        public List<Point2d> GetPoint()
        {
            var pts = new List<Point2d>()
            {
                this.Mpt + Vector2d.XAxis * Radius
            };
            // The step is about a quarter turn (π/2) divided by 14, so 56 steps go once around the
            // circle.
            double n = 1.570796335 / 14;

            Vector2d sint = Vector2d.XAxis.Rotate(n);
            // Adds 55 points at angles n through 55n after the start point at angle 0, 56 points
            // in all, and does not repeat the start.
            for (int i = 0; i < 14 * 4 - 1; i++)
            {
                pts.Add(this.Mpt + sint * Radius);
                sint = sint.Rotate(n);
            }

            return pts;
        }
        /// <summary>
        /// Record layout: a 16-bit zero, the center point and a 32-bit radius, which ReadFile reads
        /// back in that order.
        /// </summary>
        public void WriteFile(Snow.SnowFile f)
        {
            f.WriteInt16(0);

            f.WritePoint2d(Mpt);
            f.WriteInt32(Radius);
        }
        public static ZhuStu ReadFile(Snow.SnowFile f)
        {
            // Skips the leading zero field written by WriteFile.
            f.ReadInt16();

            return new ZhuStu()
            {
                Mpt = f.ReadPoint2d(),
                Radius = f.ReadInt32()
            };
        }
    }
}
