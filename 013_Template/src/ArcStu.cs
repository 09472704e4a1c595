/*
 * Models circular arcs by center, integer radius and start and end angles, and compares, merges,
 * samples and labels them. Constructors and setters fix the angles, and ResetPoint must then run
 * to refresh the cached midpoint, endpoints, chord, Nomarl and bounding box that the pairing and
 * sampling code reads. The merging operators and methods overwrite the angles of both arcs they
 * are given, so callers see those shared instances change. ArcGroup buckets arcs from several
 * lists by angular containment into ArcHelp results. The labeling methods match the arc's IdenLine
 * against IdenJM and IdenTxt lists, write PxJL into those items and remove matched labels from the
 * caller's list.
 */
using Snow;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Template
{
    /// <summary>
    /// GroupZhu empties and removes the lists SL refers to, so a second call on the same lists sees
    /// different data.
    /// </summary>
    public struct ArcGroup
    {
        public List<List<ArcStu>> SL;
        public ArcGroup(List<List<ArcStu>> sl)
        {
            SL = sl;
        }
        /// <summary>
        /// Arcs of SL[0] act as seeds, and each seed gathers every arc in the other lists that
        /// seed.Equal accepts. A seed with no matches yields an ArcHelp of its own sampled
        /// segments, and a group keeps only its largest and smallest radius for ArcHelp.Create.
        /// Arcs that no seed claims are emitted singly at the end. SL must contain at least one
        /// list.
        /// </summary>
        public List<ArcHelp> GroupZhu()
        {
            List<ArcStu> list = SL[0];
            List<ArcHelp> R = new List<ArcHelp>();
            // Dropping the seed list first stops the inner scan from matching a seed against
            // itself or the other seeds.
            SL.RemoveAt(0);
            while (list.Count > 0)
            {
                ArcStu Ar = list[0];
                list.RemoveAt(0);
                List<ArcStu> templist = new List<ArcStu>() { Ar };
                for (int i = 0; i < SL.Count; i++)
                {
                    List<ArcStu> list1 = SL[i];
                    for (int j = 0; j < list1.Count; j++)
                    {
                        if (Ar.Equal(list1[j]))
                        {
                            templist.Add(list1[j]);
                            // j-- re-checks the slot the next element slides into, so two adjacent
                            // matches are both taken.
                            list1.RemoveAt(j--);
                        }
                    }
                    // Emptied lists are dropped, with i-- for the same reason, so later seeds and
                    // the final loop skip them.
                    if (list1.Count == 0)
                        SL.RemoveAt(i--);
                }
                if (templist.Count == 1)
                {
                    R.Add(new ArcHelp(false, templist[0].GetLines()));
                    continue;
                }
                // Example: radii 120, 100, 80 sort to 120, 100, 80, and removing index 1 until two
                // remain leaves 120 and 80, the outer and inner arc.
                templist = templist.OrderByDescending(F => F.Radius).ToList();
                while (templist.Count > 2)
                    templist.RemoveAt(1);
                R.Add(ArcHelp.Create(templist));
            }
            foreach (List<ArcStu> item in SL)
            {
                foreach (ArcStu item1 in item)
                    R.Add(new ArcHelp(false, item1.GetLines()));
            }
            return R;
        }
    }
    public class ArcStu
    {
        /// <summary>
        /// Both are unit vectors from the center, built from cos and sin of the angle. GetPoint
        /// starts its walk along the arc from StartVec.
        /// </summary>
        public Vector2d StartVec => new Vector2d(Math.Cos(StartAngle), Math.Sin(StartAngle));
        public Vector2d EndVec => new Vector2d(Math.Cos(EndAngle), Math.Sin(EndAngle));
        /// <summary>
        /// Counterclockwise sweep in [0, 2π). Example: start 5.5, end 0.5 gives -5 % 2π = -5, plus
        /// 2π ≈ 1.283. Equal angles give 0, not a full turn.
        /// </summary>
        public double Angle
        {
            get
            {
                double a = (EndAngle - StartAngle) % (Math.PI * 2);
                return a < 0 ? a + Math.PI * 2 : a;
            }
        }

        /// <summary>
        /// Vector, Nomarl and Box are caches that ResetPoint fills from the endpoints. They go
        /// stale whenever the angles change without a following ResetPoint.
        /// </summary>
        Vector2d Vector;
        Vector2d Nomarl;
        Bound2d Box;
        /// <summary>
        /// Radius is an int, so each constructor passes the incoming radius through _1() before
        /// storing it.
        /// </summary>
        public int Radius;
        public Point2d Mpt;
        public double StartAngle;
        public double EndAngle;
        public Point2d MidPoint;
        public Point2d EndPoint;
        public Point2d StartPoint;
        /// <summary>
        /// GetLiangByPt and the three-argument GetLiang write this field on the other arc, and
        /// HaveLine writes it on this arc.
        /// </summary>
        public double LaterLen;
        /// <summary>
        /// GetMin and JieMianBiaoZhu read Line.LatelyLen, and getJm and getTxt use its SP and N, so
        /// Line must be assigned before those calls.
        /// </summary>
        public IdenLine Line;

        /// <summary>
        /// &amp; and HeBing set this flag on the arc that received the union.
        /// </summary>
        public bool IsRemove = false;
        public ArcStu()
        {

        }
        public ArcStu(DbArc dbc)
        {
            Mpt = dbc.Circle.To2d();
            Radius = dbc.Radius._1();
            StartAngle = dbc.StartAngle;
            EndAngle = dbc.EndAngle;
            // ResetPoint runs last because the cached points depend on the center, radius and
            // angles set just above.
            ResetPoint();
        }
        public ArcStu(Arc2d dbc)
        {
            Mpt = dbc.Circle;
            Radius = dbc.Radius._1();
            StartAngle = dbc.StartAngle;
            EndAngle = dbc.EndAngle;
            ResetPoint();
        }
        /// <summary>
        /// sp and ep only fix directions from mp. Their distance from mp is ignored, and Radius
        /// decides where the cached endpoints lie.
        /// </summary>
        public ArcStu(Point2d sp, Point2d ep, Point2d mp, double radius)
        {
            Mpt = mp;
            Radius = radius._1();
            StartAngle = (sp - mp).Angle();
            EndAngle = (ep - mp).Angle();
            ResetPoint();
        }
        /// <summary>
        /// Returns the sagitta divided by half the chord. A semicircle gives r/r = 1, and a quarter
        /// arc gives about 0.293r/0.707r ≈ 0.414. Coinciding endpoints make the divisor zero, which
        /// yields infinity or NaN.
        /// </summary>
        public double GetTuDu()
        {
            double LenMp = (MidPoint - new Point2d(StartPoint.X + (EndPoint.X - StartPoint.X) * 0.5,
                   StartPoint.Y + (EndPoint.Y - StartPoint.Y) * 0.5)).Length();
            double LenMa = (StartPoint - EndPoint).Length() * 0.5;
            return LenMp / LenMa;
        }
        /// <summary>
        /// Only the angle changes here, so ResetPoint is needed before any cached point is used.
        /// </summary>
        public void SetStartPoint(Point2d pt)
        {
            StartAngle = (pt - Mpt).Angle();
        }
        public void SetEndPoint(Point2d pt)
        {
            EndAngle = (pt - Mpt).Angle();
        }
        /// <summary>
        /// The midpoint and both endpoints are computed before Vector and Box, because both of
        /// those read the endpoints.
        /// </summary>
        public void ResetPoint()
        {
            setMidPoint();
            setStartPoint();
            setEndPoint();
            Vector = EndPoint - StartPoint;
            Nomarl = Vector.Normal();
            Box = new Bound2d(new Point2d[] { StartPoint, EndPoint, MidPoint });
        }
        /// <summary>
        /// Copies only the cached geometry into arc and leaves its center, radius and angles
        /// untouched.
        /// </summary>
        void resetPoint(ArcStu arc)
        {
            arc.MidPoint = MidPoint;
            arc.StartPoint = StartPoint;
            arc.EndPoint = EndPoint;
            arc.Vector = Vector;
            arc.Nomarl = Nomarl;
            arc.Box = Box;
        }
        void setMidPoint()
        {
            Point2d MPT = Mpt;
            var arc = new Arc2d(MPT, StartAngle, EndAngle, Radius);
            MidPoint = arc.MidPoint();
        }
        /// <summary>
        /// Rotates the x axis by EndAngle about z, scales it by Radius and offsets it from the
        /// center. setStartPoint does the same with StartAngle.
        /// </summary>
        void setEndPoint()
        {
            Vector3d V0 = new Vector3d(0, 0, 1);
            Vector3d Vx = new Vector3d(1, 0, 0);
            Vector3d StartVe = (Vx).Rotate(V0, EndAngle) * Radius;
            EndPoint = Mpt + StartVe;
        }
        /// <summary>
        /// Pairs this arc with arc when their radius gap lies in [MinW, MaxW], their centers are
        /// within 20 units, and their chords overlap along Nomarl within wc. It then requires
        /// exactly one crossing of Line with a circle of arc's radius over this arc's angles, and
        /// stores that hit's position along Line in arc.LaterLen.
        /// </summary>
        public bool GetLiangByPt(ArcStu arc, double MaxW, double MinW, double wc, Line2d Line)
        {
            double wx = Radius - arc.Radius;
            if (wx > MaxW || wx < MinW || !Mpt.PtSame(arc.Mpt, 20))//圆心需要近似
                return false;
            double Jd = Nomarl * arc.Nomarl;
            Point2d Sp = arc.StartPoint;
            Point2d Ep = arc.EndPoint;
            // When the two Nomarl vectors point opposite ways, arc's endpoints are swapped so that
            // both chords are measured in the same direction.
            if (Jd < 0)
            {
                Sp = arc.EndPoint;
                Ep = arc.StartPoint;
            }
            // [Jd1, Jd2] is arc's chord and [0, Jd3] is this chord, both projected on Nomarl from
            // StartPoint. Example: Jd3 = 1000, Jd1 = -50, Jd2 = 900 give Max 0 and Min 900, so the
            // overlap test passes.
            double Jd1 = Nomarl * (Sp - StartPoint);        //小
            double Jd2 = Nomarl * (Ep - StartPoint);        //大
            double Jd3 = Nomarl * Vector;
            double Max = Math.Max(0, Jd1);
            double Min = Math.Min(Jd3, Jd2);
            if (Max > Min + wc)
                return false;
            // Uses arc's center and radius with this arc's angle span. A null result or two
            // crossings both reject the pair.
            Arc2d Arc = new Arc2d(arc.Mpt, StartAngle, EndAngle, arc.Radius);
            Point2d[] Pts = Arc.IntersectPoint(Line);
            if (Pts == null)
                return false;
            if (Pts.Length == 2)
                return false;
            
            arc.LaterLen= (Pts[0] - Line.Point) * Line.Vector;
            return true;
        }
        /// <summary>
        /// Same radius and overlap test as GetLiangByPt, with a center tolerance of 5 and no Line
        /// crossing, so nothing is written to LaterLen.
        /// </summary>
        public bool GetLiang(ArcStu arc, double MaxW, double MinW, double wc)
        {
            double wx = Radius - arc.Radius;
            if (wx > MaxW || wx < MinW || !Mpt.PtSame(arc.Mpt, 5))//圆心需要近似
                return false;
            double Jd = Nomarl * arc.Nomarl;
            Point2d Sp = arc.StartPoint;
            Point2d Ep = arc.EndPoint;
            if (Jd < 0)
            {
                Sp = arc.EndPoint;
                Ep = arc.StartPoint;
            }
            double Jd1 = Nomarl * (Sp - StartPoint);        //小
            double Jd2 = Nomarl * (Ep - StartPoint);        //大
            double Jd3 = Nomarl * Vector;
            double Max = Math.Max(0, Jd1);
            double Min = Math.Min(Jd3, Jd2);
            return Max < Min + wc;
        }
        /// <summary>
        /// Needs a real overlap of at least 5 units, with no tolerance added. It then measures the
        /// offset across Nomarl from this chord's halfway point to the point on arc's chord line
        /// that LatelyPoint returns, storing it in arc.LaterLen.
        /// </summary>
        public bool GetLiang(ArcStu arc, double MaxW, double MinW)
        {
            double wx = Radius - arc.Radius;
            if (wx > MaxW || wx < MinW || !Mpt.PtSame(arc.Mpt, 5))//圆心需要近似
                return false;
            double Jd = Nomarl * arc.Nomarl;
            Point2d Sp = arc.StartPoint;
            Point2d Ep = arc.EndPoint;
            if (Jd < 0)
            {
                Sp = arc.EndPoint;
                Ep = arc.StartPoint;
            }
            double Jd1 = Nomarl * (Sp - StartPoint);        //小
            double Jd2 = Nomarl * (Ep - StartPoint);        //大
            double Jd3 = Nomarl * Vector;
            double Max = Math.Max(0, Jd1);
            double Min = Math.Min(Jd3, Jd2);
            if (Min < Max + 5)
                return false;
            Line2d Line = new Line2d(arc.StartPoint, arc.EndPoint);
            Point2d Pt1 = StartPoint + Nomarl * (Jd3) * 0.5;
            Point2d Pt2 = Line.LatelyPoint(Pt1);
            arc.LaterLen = (Pt2 - Pt1) * Nomarl.Rotate90();
            return true;
        }
        /// <summary>
        /// Joins arcs whose endpoints touch within 8 units and writes the union span into both.
        /// Example: 0..1 and 1..2 both become 0..2. Neither arc runs ResetPoint, so their cached
        /// points still describe the old spans.
        /// </summary>
        public static bool operator +(ArcStu arc, ArcStu arc1)
        {
            if (arc.StartPoint.PtSame(arc1.EndPoint, 8) || arc1.StartPoint.PtSame(arc.EndPoint, 8))
            {
                double sa = arc.StartAngle;
                double ea = arc.EndAngle;
                double sa1 = arc1.StartAngle;
                double ea1 = arc1.EndAngle;
                double PI = Math.PI * 2;
                // Adding 2π to an end below its start makes the span increase across zero, so min
                // and max compare it correctly, and ends above 2π are folded back afterwards.
                if (sa > ea)
                    ea += PI;
                if (sa1 > ea1)
                    ea1 += PI;
                double sa2 = Math.Min(sa, sa1);
                double ea2 = Math.Max(ea, ea1);
                if (ea2 > PI)
                    ea2 -= PI;
                arc.StartAngle = sa2;
                arc.EndAngle = ea2;
                arc1.StartAngle = sa2;
                arc1.EndAngle = ea2;
                return true;
            }
            else
                return false;
        }
        /// <summary>
        /// Despite the check-only comment, a successful &amp; also writes the union span into both
        /// arcs and sets arc.IsRemove. Equal endpoints within 8 units return true and change
        /// nothing.
        /// </summary>
        public static bool operator &(ArcStu arc, ArcStu arc1)//&合并是检查是否可以合并
        {
            if (arc.StartPoint.PtSame(arc1.StartPoint, 8) && arc1.EndPoint.PtSame(arc.EndPoint, 8))//起点与终点
                return true;
            double sa = arc.StartAngle;
            double ea = arc.EndAngle;
            double sa1 = arc1.StartAngle;
            double ea1 = arc1.EndAngle;
            double PI = Math.PI * 2;
            if (sa > ea)
                ea += PI;
            if (sa1 > ea1)
                ea1 += PI;
            if (arc.StartPoint.PtSame(arc1.EndPoint, 8) || arc.EndPoint.PtSame(arc1.StartPoint, 8))
            {//计算连续
            }
            else
            {//包含
                // Arcs that don't touch merge only when arc1 lies inside arc's unwrapped span,
                // with a tolerance of 0.005 radians at each end.
                if (sa1 < sa - 0.005)
                    return false;
                if (ea1 > ea + 0.005)
                    return false;
            }
            double sa2 = Math.Min(sa, sa1);
            double ea2 = Math.Max(ea, ea1);
            if (ea2 > PI)
                ea2 -= PI;
            arc.StartAngle = sa2;
            arc.EndAngle = ea2;
            arc1.StartAngle = sa2;
            arc1.EndAngle = ea2;
            arc.IsRemove = true;
            // Only arc is refreshed, so arc1's cached points still describe its old span.
            arc.ResetPoint();
            return true;
        }
        /// <summary>
        /// Follows the same steps as &amp; without the containment test, so it merges any pair and
        /// always returns true.
        /// </summary>
        public bool HeBing(ArcStu arc)
        {
            if (StartPoint.PtSame(arc.StartPoint, 8) && arc.EndPoint.PtSame(EndPoint, 8))//起点与终点
                return true;
            double sa = StartAngle;
            double ea = EndAngle;
            double sa1 = arc.StartAngle;
            double ea1 = arc.EndAngle;
            double PI = Math.PI * 2;
            if (sa > ea)
                ea += PI;
            if (sa1 > ea1)
                ea1 += PI;
            if (StartPoint.PtSame(arc.EndPoint, 8) || EndPoint.PtSame(arc.StartPoint, 8))
            {//计算连续
            }
            double sa2 = Math.Min(sa, sa1);
            double ea2 = Math.Max(ea, ea1);
            if (ea2 > PI)
                ea2 -= PI;
            StartAngle = sa2;
            EndAngle = ea2;
            arc.StartAngle = sa2;
            arc.EndAngle = ea2;
            IsRemove = true;
            ResetPoint();
            return true;
        }
        /// <summary>
        /// Widens both arcs to the union of their spans and refreshes both caches, but only when
        /// the centers lie within 8 units; otherwise nothing changes.
        /// </summary>
        public void SetMax(ArcStu arc1)
        {
            if (!Mpt.PtSame(arc1.Mpt, 8))
                return;
            double sa = StartAngle;
            double ea = EndAngle;
            double sa1 = arc1.StartAngle;
            double ea1 = arc1.EndAngle;
            double PI = Math.PI * 2;
            if (sa > ea)
                ea += PI;
            if (sa1 > ea1)
                ea1 += PI;

            double sa2 = Math.Min(sa, sa1);
            double ea2 = Math.Max(ea, ea1);
            if (ea2 > PI)
                ea2 -= PI;
            StartAngle = sa2;
            EndAngle = ea2;
            arc1.StartAngle = sa2;
            arc1.EndAngle = ea2;
            ResetPoint();
            arc1.ResetPoint();
            return;
        }
        /// <summary>
        /// Builds the arc halfway between this arc and arc: a circle around this center with the
        /// mean radius, crossed by the lines joining the two start points and the two end points.
        /// Of the two possible directions, it keeps the one whose midpoint lies between the two
        /// arcs' midpoints.
        /// </summary>
        public ArcStu GetMin(ArcStu arc)
        {
            SegmentLine2d seg = new SegmentLine2d(StartPoint, arc.StartPoint);
            SegmentLine2d seg1 = new SegmentLine2d(EndPoint, arc.EndPoint);
            Line2d Line = new Line2d(seg);
            Line2d Line1 = new Line2d(seg1);
            // Example: radii 100 and 120 give a circle of radius 110.
            Circle2d Cir = new Circle2d(Mpt, Radius + (arc.Radius - Radius) * 0.5);
            // Takes the crossing that lies on the segment, or else the second entry, so each
            // intersection array must have two entries.
            Func<Point2d[], SegmentLine2d, Point2d> func = (Pts, SL) =>
             {
                 if (SL.IsInSL(Pts[0]))
                     return Pts[0];
                 else
                     return Pts[1];
             };
            var CirPts = Cir.IntersectPoint(Line);
            var CirPts1 = Cir.IntersectPoint(Line1);
            var Pt = func(CirPts, seg);
            var Pt1 = func(CirPts1, seg1);
            ArcStu Arc1 = new ArcStu(Pt, Pt1, Mpt, Cir.Radius);
            ArcStu Arc2 = new ArcStu(Pt1, Pt, Mpt, Cir.Radius);
            SegmentLine2d Seg3 = new SegmentLine2d(MidPoint, arc.MidPoint);
            ArcStu tArc = Arc1;
            if (Seg3.IsInSL(Arc2.MidPoint))
                tArc = Arc2;
            tArc.Line = new IdenLine(tArc.StartPoint, tArc.EndPoint);
            // The new arc's Line inherits the reversed orientation that LatelyLen == -1 marks on
            // this arc.
            if (this.Line.LatelyLen == -1)
            {
                tArc.Line.Reverse();
                tArc.Line.LatelyLen = -1;
            }

            return tArc;
        }

        void setStartPoint()
        {
            Vector3d V0 = new Vector3d(0, 0, 1);
            Vector3d Vx = new Vector3d(1, 0, 0);
            Vector3d StartVe = (Vx).Rotate(V0, StartAngle) * Radius;
            StartPoint = Mpt + StartVe;
        }

        /// <summary>
        /// Returns Num + 1 points from the start, with StartVec rotated by a/Num each step.
        /// </summary>
        public List<Point2d> GetPoint(int Num = 0)
        {
            double a = Angle;
            if (Num == 0)
            {
                // c is a.ToJiaoDu() times Radius·π/180, and one segment is allowed per 1/0.006 ≈
                // 166.7 units of c. Example: c = 1570.8 gives ceil(9.42) = 10 segments and 11
                // points. A zero sweep gives Num 0 and returns only the start point.
                double c = a.ToJiaoDu() * Radius * Math.PI * 0.005555556;
                Num = Math.Abs((int)Math.Ceiling(c * 0.006));
            }
            double bj = a / Num;
            Vector2d v = StartVec;
            List<Point2d> R = new List<Point2d>() { Mpt + v * Radius };
            for (int i = 0; i < Num; i++)
            {
                v = v.Rotate(bj);
                R.Add(Mpt + v * Radius);
            }
            return R;
        }
        /// <summary>
        /// Tests whether arc's angle range lies within this one's, with 0.01 radians of slack,
        /// after ordering each pair low to high. flag1 and flag2 record which ranges were given
        /// with the start above the end.
        /// </summary>
        public bool Equal(ArcStu arc)
        {
            double sa = StartAngle, ea = EndAngle;
            double sa1 = arc.StartAngle, ea1 = arc.EndAngle;

            bool flag1 = false, flag2 = false;
            double temp;
            if (sa > ea)
            {
                temp = sa;
                sa = ea;
                ea = temp;
                flag1 = true;
            }
            if (sa1 > ea1)
            {
                temp = sa1;
                sa1 = ea1;
                ea1 = temp;
                flag2 = true;
            }
            if (flag2 == flag1)
            {
                // Example: 1.0..2.0 accepts 1.005..1.9 but rejects 0.95..1.5.
                if (sa1 < sa - 0.01)
                    return false;
                if (ea1 > ea + 0.01)
                    return false;
                return true;
            }
            else if (flag1 && !flag2)
            {
                // Passes only when arc's range starts at least 0.01 before this arc's lower angle
                // and ends at least 0.01 beyond its upper angle.
                if (sa1 > sa - 0.01)
                    return false;
                if (ea1 < ea + 0.01)
                    return false;
                return true;
            }
            // Reached when only arc's range was given with its start above its end.
            return false;
        }
        /// <summary>
        /// Each &amp; call may widen this arc and list[i] in place, and its bool result is
        /// discarded.
        /// </summary>
        public void HeBing(List<ArcStu> list)
        {
            for (int i = 0; i < list.Count; i++)
            {
                var R = this & list[i];

            }
        }
        public bool IsHave(ArcStu arc)
        {
            if (this & arc)
            {
                // After & has merged the arcs, the raw min and max are applied again without
                // unwrapping, and no ResetPoint follows.
                double MinA = Math.Min(StartAngle, arc.StartAngle);
                double MaxA = Math.Max(EndAngle, arc.EndAngle);
                StartAngle = MinA; arc.StartAngle = MinA;
                EndAngle = MaxA; arc.EndAngle = MaxA;
                return true;
            }
            return false;
        }
        /// <summary>
        /// The same unwrapped containment test as &amp;, with a 0.01 tolerance. It changes neither
        /// arc.
        /// </summary>
        public bool HeBingArcLiang(ArcStu arc)
        {
            double sa = StartAngle, ea = EndAngle;
            double sa1 = arc.StartAngle, ea1 = arc.EndAngle;
            double PI = Math.PI * 2;
            if (sa > ea)
                ea += PI;
            if (sa1 > ea1)
                ea1 += PI;
            if (sa1 < sa - 0.01)
                return false;
            if (ea1 > ea + 0.01)
                return false;
            return true;
           
        }
        /// <summary>
        /// Joins consecutive GetPoint(0) samples, so a zero-sweep arc yields an empty list.
        /// </summary>
        public List<SegmentLine2d> GetLines()
        {
            List<Point2d> pts = GetPoint(0);
            List<SegmentLine2d> R = new List<SegmentLine2d>();
            for (int i = 0; i < pts.Count - 1; i++)
            {
                R.Add(new SegmentLine2d(pts[i], pts[i + 1]));
            }
            return R;
        }
        /// <summary>
        /// Probes the arc with lines at right angles to iLine at 100-unit steps. At the first probe
        /// that crosses the arc once, the probe point must lie within Width of the radius. The
        /// method then sets LaterLen, returns the probe point in pt and returns true.
        /// </summary>
        public bool HaveLine(IdenLine iLine, double Width, ref Point2d pt)
        {
            Line2d line = new Line2d(iLine.SP, iLine.N.Rotate90());
            // A ceiling division by 100. Example: Len 250 gives 2 + 1 = 3 probes, and Len 0 gives
            // none, so the method returns false.
            int Num = (int)(iLine.Len / 100);
            Num += iLine.Len - (Num * 100) > 0 ? 1 : 0;
            Arc2d Arc = new Arc2d(Mpt, StartAngle, EndAngle, Radius);
            for (int i = 0; i < Num; i++)
            {
                var Pts = Arc.IntersectPoint(line);
                if (Pts == null)
                {
                }
                else
                {
                    // Two crossings reject the line outright, and later probes are not tried.
                    if (Pts.Length == 2)
                        return false;
                    var V = Mpt - line.Point;
                    if (Math.Abs(Radius - V.Length()) > Width)
                        return false;
                    LaterLen = (Pts[0] - line.Point) * line.Vector;
                    pt = line.Point;
                    return true;
                }
                // The last probe is placed at EP. Example: Len 250 probes SP, SP + 100N and then
                // EP.
                if (i == Num - 2)
                    line.Point = iLine.EP;
                else
                    line.Point = iLine.SP + iLine.N * (100 * (i + 1));

            }

            return false;
        }
        /// <summary>
        /// Finds the section label (IdenJM) nearest the arc by testing each sampled chord as the
        /// arc's Line, then decides from PxJL and the nearby text stack whether to consume it from
        /// JMS. It returns a copy of the label, or null.
        /// </summary>
        public IdenJM JieMianBiaoZhu(List<IdenJM> JMS, List<IdenTxt> Text, double W)
        {
            List<Point2d> Pts = GetPoint(0);
            if (Line.LatelyLen == -1)
                Pts.Reverse();
            if (Pts.Count == 1)
                return null;
            var iiline = Line;
            IdenJM tempJM = null;
            for (int i = 0; i < Pts.Count - 1; i++)
            {
                // Line is replaced for each chord because getJM, getJm and getTxt all measure
                // against this.Line.
                Line = new IdenLine(Pts[i], Pts[i + 1]);
                tempJM = getJM(JMS, Text, W);

                if (tempJM != null)//非空
                {
                    break;
                }
            }
            // Line is restored before anything else reads it.
            Line = iiline;
            if (tempJM == null)
                return null;

            // A label from 2 up to 0.5 text heights on the negative side, or on the positive side,
            // is removed from JMS; any other label is checked against the text.
            if (-tempJM.TH * 2 <= tempJM.PxJL && tempJM.PxJL <= -tempJM.TH * 0.5)
            {//距离考虑
                JMS.Remove(tempJM);
            }
            else if (tempJM.PxJL > 0)
            {//距离考虑
                JMS.Remove(tempJM);
            }
            else
            {
                // Otherwise the label's neighbors decide, and a label standing alone among the
                // texts returns null.
                List<IdenTxt> TXTS = getTxt(tempJM, Text);

                if (TXTS.Count == 1)
                    return null;
                IdenTxt Txt0 = TXTS[0];
                if (-Txt0.TH * 2 > Txt0.PxJL)//距离考虑
                    return null;
                if (Txt0.PxJL > 0)
                    return null;
                double THJL = Txt0.TH * 1.5;
                List<IdenTxt> Nums = new List<IdenTxt>();
                for (int i = 1; i < TXTS.Count; i++)
                {
                    IdenTxt Txti = TXTS[i];
                    // The chain of texts continues while each gap in PxJL stays within 1.5 text
                    // heights of the previous entry.
                    if ((Txt0.PxJL - Txti.PxJL) > THJL)
                    {
                        break;
                    }
                    Nums.Add(Txt0);
                    Txt0 = Txti;
                }
                // The label is consumed only if it appears after the first entry of the chained
                // stack.
                if (Nums.IndexOf(tempJM) > 0)//判断
                {
                    JMS.Remove(tempJM);
                }
                else
                {
                }
            }
            // The caller receives a copy, so later changes to it leave the JMS entries alone.
            var R = tempJM.Copy();
            return R;
        }
        /// <summary>
        /// Labels that getJm accepts are split by the sign of PxJL. A label with PxJL ≤ 0 is
        /// preferred when it lies within 2.1 text heights, and otherwise the first label on the
        /// positive side is used.
        /// </summary>
        IdenJM getJM(List<IdenJM> JMS, List<IdenTxt> Text, double W)
        {
            List<IdenJM> VerJM = new List<IdenJM>();
            List<IdenJM> FJM = new List<IdenJM>();
            foreach (IdenJM item in JMS)
            {
                if (getJm(item, W))
                {

                    if (item.PxJL > 0)
                        VerJM.Add(item);
                    else
                        FJM.Add(item);
                }
            }

            if (VerJM.Count == 0 && FJM.Count == 0)
            {
                return null;
            }
            SnowTool.Sort<IdenJM>(VerJM, (a, b) => a.PxJL > b.PxJL);
            if (FJM.Count == 0 && VerJM.Count > 0)
            {
                SnowTool.Sort<IdenJM>(VerJM, (a, b) => a.PxJL > b.PxJL);
                return VerJM[0];
            }
            SnowTool.Sort<IdenJM>(FJM, (a, b) => a.PxJL < b.PxJL);
            if (FJM.Count > 0 && VerJM.Count > 0)
            {
                var FFJM = FJM[0];
                if (FFJM.PxJL > -FFJM.TH * 2.1)
                    return FFJM;
                return VerJM[0];
            }
            else if (FJM.Count < 1)
                return null;
            else
                return FJM[0];
        }

        /// <summary>
        /// 给一条线求出对最近的界面标注
        /// </summary>
        /// <param name="ejm">界面标注</param>
        /// <returns>是否在范围内</returns>
        bool getJm(IdenJM ejm, double W)
        {
            // Labels with an LName are skipped. Accepted ones get PxJL overwritten, which changes
            // entries shared with the caller.
            if (!string.IsNullOrEmpty(ejm.LName))
                return false;

            IdenLine il = new IdenLine(ejm.InPt, ejm.InPt + ejm.V * ejm.TW);
            if (!this.Line.IsParal1(il, 0))
                return false;
            Point2d pt = ejm.InPt + ejm.V * ejm.TW * 0.5;
            // DL is the label center's signed offset across Line, measured from Line.SP.
            double DL = Line.N.Rotate90() * (pt - Line.SP);//距离
            if (DL > 0)
            {
                // Example: TH 300 and W 200 accept DL up to 650, so DL 500 gives PxJL 300.
                if ((DL) > (ejm.TH * 1.5 + W))
                    return false;
                ejm.PxJL = DL - W;
                return true;
            }
            else
            {
                // Example: with TH 300 and W 200, DL -800 gives DL + W = -600, which lies within
                // [-1500, 2], so PxJL is -600.
                if (-(ejm.TH * 5)<= (DL + W) && (DL + W) <= 2)
                {
                    ejm.PxJL = DL+ W;
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// p1 is the label center shifted back across Line by PxJL. The list starts with the label
        /// itself, adds texts that JM.IsHave accepts, and drops entries with PxJL ≥ 0.
        /// </summary>
        List<IdenTxt> getTxt(IdenJM JM, List<IdenTxt> Text)
        {

            Point2d p1 = JM.InPt + JM.V * JM.TW * 0.5 - Line.N.Rotate90() * JM.PxJL;
            List<IdenTxt> R = new List<IdenTxt>() { JM };
            foreach (IdenTxt Txt in Text)
            {
                if (JM.IsHave(Line.N, Txt, p1))
                {
                    R.Add(Txt);
                }
            }
            R.RemoveAll(F => F.PxJL >= 0);

            SnowTool.Sort<IdenTxt>(R, (a, b) => a.PxJL < b.PxJL);
            return R;
        }

        /// <summary>
        /// Record layout: an Int16 written as 0, the center, the Int32 radius, then the start and
        /// end angles. readFile must read them in the same order.
        /// </summary>
        void writeFile(SnowFile f)
        {
            f.WriteInt16(0);

            f.WritePoint2d(Mpt);
            f.WriteInt32(Radius);
            f.WriteDouble(StartAngle);
            f.WriteDouble(EndAngle);
        }
        /// <summary>
        /// The Int16 is read and ignored. ResetPoint isn't called, so cached points stay at their
        /// defaults until the caller refreshes them.
        /// </summary>
        void readFile(SnowFile f)
        {
            f.ReadInt16();
            Mpt = f.ReadPoint2d();
            Radius = f.ReadInt32();
            StartAngle = f.ReadDouble();
            EndAngle = f.ReadDouble();
        }

        /// <summary>
        /// Writes a count prefix before the records, which ReadFile uses to know how many records
        /// follow.
        /// </summary>
        public static void WriteFile(IList<ArcStu> Data, SnowFile f)
        {
            f.WriteInt32(Data.Count);
            foreach (ArcStu item1 in Data)
                item1.writeFile(f);
        }
        /// <summary>
        /// A count of zero or less returns an empty list.
        /// </summary>
        public static List<ArcStu> ReadFile(SnowFile f)
        {
            int num = f.ReadInt32();
            List<ArcStu> R = new List<ArcStu>();
            while (num > 0)
            {
                ArcStu arc = new ArcStu();
                arc.readFile(f);
                R.Add(arc);
                num--;
            }
            return R;
        }

        /// <summary>
        /// The Len line is Nomarl·Vector passed through _1().
        /// </summary>
        public override string ToString()
        {
            return "A:" + Angle + "\r\n" +
                "Rad:" + Radius + "\r\n" +
                "SA:" + StartAngle + "\r\n" +
                "EA:" + EndAngle + "\r\n" +
                "SP:" + StartPoint.PtToString() +
                "EP:" + EndPoint.PtToString() + "\r\n" +
                "Len:" + (Nomarl * Vector)._1()
                ;
        }

        /// <summary>
        /// The three Draw overloads send an arc with the same center, radius and angles to
        /// different targets. Two of them set a color, and the Geometry overload does not.
        /// </summary>
        public void Draw(SnowDraw draw, System.Drawing.Color col)
        {
            DbArc Arc = new DbArc(Mpt.To3d(), Radius, StartAngle, EndAngle);
            Arc.color = col;
            draw.AddEntity(Arc);
        }

        public void Draw(Geometry e)
        {
            e.DrawArc(Mpt.To3d(), Radius, StartAngle, EndAngle);
        }

        public void Draw(Editor e, System.Drawing.Color col)
        {
            DbArc Arc = new DbArc(Mpt.To3d(), Radius, StartAngle, EndAngle);
            Arc.color = col;
            e.AddEntity(Arc);
        }
    }
}
