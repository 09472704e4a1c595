/*
 * Models a planar network of shared vertices and the segments between them, and supplies the
 * geometry tests used on it. Each NLine joins two NPoint objects and, when built, registers each
 * end in the other's Lower list, so segments sharing an NPoint form a graph whose neighbour counts
 * drive IsRemove and NPoint.Draw. NPoint.Dit is shared scratch state written by SetDit and
 * Coincide. Parallel writes Lens and RLen onto the other line, and ToPts reads and clears them, so
 * ToPts must follow a Parallel call that returned true. MPoint holds a ray origin and direction
 * whose Tag and JiShu are set by SetTag and IsIntersect, and BanBox is an axis-aligned box with
 * tolerant containment and overlap tests.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Threading.Tasks;
using Snow;

namespace Template
{
    #region 线性管理（板式）
    /// <summary>
    /// 顶点。所有关于顶点的设置
    /// </summary>
    public class NPoint
    {
        /// <summary>
        /// 公差值
        /// </summary>
        public static double TOL = 5;

        /// <summary>
        /// 坐标点
        /// </summary>
        public Point2d Point;

        /// <summary>
        /// Position of this vertex along the axis of whichever line last wrote it: SetDit puts 0 on
        /// a line's start and the projected length on its end, and Coincide also overwrites it. A
        /// vertex shared by several lines keeps only the last value written.
        /// </summary>
        public double Dit;
        /// <summary>
        /// Adjacent vertices, each stored with the angle of the direction toward it; the NLine
        /// constructor fills it through Add, and Separate removes entries.
        /// </summary>
        public List<Node> Lower = new List<Node>();
        public NPoint()
        { }

        public NPoint(Point2d pt)
        {
            Point = pt;
        }

        /// <summary>
        /// 添加顶点，管理顶点之间的联系（不添加）
        /// </summary>
        /// <param name="pt">顶点</param>
        public void Add(NPoint pt)
        {
            // Neighbours are compared by reference because NPoint does not override Equals, so a
            // second link to the same object is ignored, while a distinct NPoint at the same
            // coordinates is still added.
            for (int i = 0; i < Lower.Count; i++)
                if (Lower[i].Point.Equals(pt))
                    return;

            // The angle of the vector from this vertex to the neighbour is computed once here;
            // moving either point afterwards does not update it.
            double ang = (pt.Point - Point).Angle();
            Lower.Add(new Node(ang, pt));
        }
        public void Separate(NPoint pt)
        {
            // Removes every link to pt, not just the first; the i-- keeps the index on the element
            // that shifted into the removed slot.
            for (int i = 0; i < Lower.Count; i++)
                if (Lower[i].Point.Equals(pt))
                    Lower.RemoveAt(i--);
        }

        /// <summary>
        /// 绘制
        /// </summary>
        /// <param name="edit"></param>
        /// <param name="color">颜色</param>

        public void Draw(SnowDraw edit, Color col)
        {
            // Marks the vertex with a circle of radius 60 and writes its neighbour count inside
            // it, both on a layer named after the colour's ToString text.
            DbCircle c = new DbCircle(Point.To3d(), 60);
            c.color = col;
            c.Layer = col.ToString();
            edit.AddEntity(c);

            DbText t = new DbText(Point.To3d(), Lower.Count + "", 50, TextAlign.MiddleCenter, 0, 0.7);
            t.color = col;
            t.Layer = col.ToString();
            edit.AddEntity(t);
        }
        public NPoint Copy()
        {
            // The coordinates are copied and new Node objects are made, but each Node still refers
            // to the original neighbour NPoint, and Dit is not carried over, so the copy starts
            // with Dit 0.
            return new NPoint()
            {
                Point = Point,
                Lower = Lower.Select(F => new Node(F.Angle, F.Point)).ToList()
            };
        }
    }
    /// <summary>
    /// 节点
    /// </summary>
    public class Node
    {
        /// <summary>
        /// Angle of the direction from the owning NPoint toward Point, as computed in NPoint.Add.
        /// </summary>
        public double Angle;
        public NPoint Point;
        public Node(double a, NPoint pt)
        {
            Angle = a;
            Point = pt;
        }
    }
    /// <summary>
    /// 中点
    /// </summary>
    public class MPoint
    {
        /// <summary>
        /// 中点
        /// </summary>
        public Point2d Pt;

        /// <summary>
        /// 方向
        /// </summary>
        public Vector2d VR;

        /// <summary>
        /// 数据
        /// </summary>
        public Line2d Line
        {
            get
            {
                // A new Line2d through Pt along VR is built on every read.
                return new Line2d(Pt, VR);
            }
        }

        /// <summary>
        /// 外部为2，内部为0，线上时为1
        /// </summary>
        public int Tag = 2;
        /// <summary>
        /// Crossing count accumulated by NLine.SetTag when a ray from Pt along VR hits a segment;
        /// nothing in this class resets it.
        /// </summary>
        public int JiShu = 0;
        public MPoint()
        { }
        public MPoint(Point2d p, Vector2d vr)
        {
            Pt = p;
            VR = vr;
        }
        public MPoint Copy()
        {
            // JiShu is not copied, so a copy restarts its count at 0.
            return new MPoint()
            {
                Tag = Tag,
                Pt = Pt,
                VR = VR
            };
        }
    }
    /// <summary>
    /// 连接线
    /// </summary>
    public class NLine
    {
        /// <summary>
        /// 起点
        /// </summary>
        public NPoint SP;

        /// <summary>
        /// 终点
        /// </summary>
        public NPoint EP;

        /// <summary>
        /// 单位向量
        /// </summary>
        public Vector2d N;

        /// <summary>
        /// 中心点
        /// </summary>
        public MPoint Mp;
        public override string ToString()
        {
            return Len + "\r\n" + "SP:" + ECommon.PtToString(SP.Point) + "EP:" + ECommon.PtToString(EP.Point);
        }
        /// <summary>
        /// 长度
        /// </summary>
        public double Len = 0;

        /// <summary>
        /// 偏移量
        /// </summary>
        public double RLen = 0;

        /// <summary>
        /// 两条线之间的距离
        /// </summary>
        public double[] Lens = null;
        /// <summary>
        /// N is the unit direction from sp to ep, Len is ECommon._1 applied to the projection of ep
        /// − sp on N, and Mp sits at SP + N·Len/2 with the perpendicular as its direction. For sp
        /// (0,0) and ep (300,400), N is (0.6,0.8), the projection is 500, and Mp.Pt is (150,200)
        /// when Len is 500.
        /// </summary>
        public NLine(NPoint sp, NPoint ep)
        {
            SP = sp;
            EP = ep;
            N = (ep.Point - sp.Point).Normal();
            Len = ECommon._1(Math.Abs(N * (ep.Point - sp.Point)));
            Mp = new MPoint(SP.Point + N * Len * 0.5, N.Rotate90());
            // Makes each end a neighbour of the other; Add skips existing links, so building a
            // line again on the same two NPoint objects adds no duplicates.
            SP.Add(EP);
            EP.Add(SP);
            // Overwrites Dit on both endpoints, which replaces any value left there by another
            // line sharing them.
            SetDit();
        }
        public Bound2d Bound
        {
            get
            {
                return new Bound2d(SP.Point, EP.Point);
            }
        }
        /// <summary>
        /// 对节点的顶点在直线上面分布的长度
        /// </summary>
        public void SetDit()
        {
            // EP.Dit becomes the signed projection of EP − SP on N, which equals the segment
            // length while N still points from SP to EP; Coincide reads it as this line's far
            // limit.
            EP.Dit = N * (EP.Point - SP.Point);
            SP.Dit = 0;
        }
        /// <summary>
        /// 节点之间的顶点分离
        /// </summary>
        public void Separate()
        {
            // Removes the link in both directions, so neither endpoint still counts the other as a
            // neighbour.
            SP.Separate(EP);
            EP.Separate(SP);
        }
        /// <summary>
        /// 点在直线的位置（+左- 右0不变，上下）
        /// </summary>
        /// <param name="NP"></param>
        /// <param name="P"></param>
        /// <returns></returns>
        public int PtPosition(NPoint NP, NPoint P)
        {
            // v2 is the unit direction from P to NP; the % product with N is classified by its
            // sign, and magnitudes under 0.1 are treated as 0.
            Vector2d v2 = (NP.Point - P.Point).Normal();
            double Angle = N % v2;
            if (Math.Abs(Angle) < 0.1)
                return 0;
            else if (Angle < 0)
                return -1;
            else if (Angle > 0)
                return 1;
            // Reached only when Angle fails every comparison, which happens when it is NaN.
            return 0;
        }
        /// <summary>
        /// 判断是否平行
        /// </summary>
        /// <param name="NL"></param>
        /// <returns></returns>
        public bool Parallel(NLine NL)
        {
            // A line is never parallel to itself; Equals here is reference identity.
            if (this.Equals(NL))
                return false;
            // Directions must agree within |N·NL.N| ≥ 0.99 in either sense; an NL pointing the
            // other way has its ends swapped, so sp2 to ep2 runs along N.
            double anl = N * NL.N;
            if (Math.Abs(anl) < 0.99)
                return false;
            double le = Len;
            Point2d sp2 = NL.SP.Point;
            Point2d ep2 = NL.EP.Point;
            if (anl < 0)
            {
                sp2 = NL.EP.Point;
                ep2 = NL.SP.Point;
            }
            // dita and ditb place NL's ends on this line's axis, measured from SP; clipping them
            // to [0, Len] gives the overlap [sp, ep].
            double dita = N * (sp2 - SP.Point);
            double ditb = N * (ep2 - SP.Point);
            double sp = Math.Max(0, dita);
            double ep = Math.Min(ditb, le);

            // Rejects pairs whose projected spans are more than 2 units apart.
            if (sp > ep + 2)
                return false;
            // The overlap must also contain this line's midpoint, Len/2, or the pair is rejected
            // even though the lines overlap elsewhere.
            double sp3 = le * 0.5;
            if (sp > sp3 || ep < sp3)
                return false;

            // anl is now NL's signed perpendicular offset from this line; only gaps from 50 to 500
            // units count as a parallel pair.
            Vector2d vex = N.Rotate90();
            anl = vex * (sp2 - SP.Point);
            if (Math.Abs(anl) < 50 || Math.Abs(anl) > 500)
                return false;
            // t1 is the far end of the combined span and t2 is NL's start on the axis; together
            // they decide which overhang pieces outside the overlap ToPts draws.
            double t1 = Math.Max(ditb, le);
            double t2 = dita;

            // Lens starts with the overlap and then gets pairs appended two at a time. ToPts draws
            // the first extra pair on this line, the next shifted onto NL, and so on alternately,
            // so each branch adds a (0,0) filler to keep that alternation; pairs with equal ends
            // are skipped when drawing.
            List<double> ds = new List<double>() { sp, ep };
            // When NL starts more than 5 units before SP, its overhang (t2, 0) lands in the
            // shifted slot, on NL's side.
            if (t2 < -5)
            {
                ds.Add(0); ds.Add(0); ds.Add(t2); ds.Add(0);
            }
            else if (t2 > 5)
            {
                // When this line starts more than 5 units before NL, the piece (0, t2) goes in the
                // unshifted slot, on this line.
                ds.Add(0); ds.Add(t2); ds.Add(0); ds.Add(0);
            }
            // When NL runs more than 5 units past EP, (t1, Len) goes in the shifted slot.
            if (t1 > le + 5)
            {
                ds.Add(0); ds.Add(0); ds.Add(t1); ds.Add(le);
            }
            else if (t1 == le && ditb < le - 5)
            {
                // t1 equals Len when ditb ≤ Len; if NL stops more than 5 units short of EP, this
                // line's overhang (ditb, Len) is drawn unshifted.
                ds.Add(ditb); ds.Add(t1); ds.Add(0); ds.Add(0);
            }
            // For this line (0,0)-(1000,0) and NL (200,100)-(1200,100), dita is 200, ditb is 1200
            // and |anl| is 100, giving Lens [200, 1000, 0, 200, 0, 0, 0, 0, 1200, 1000]. The
            // results are stored on NL, not on this line.
            NL.Lens = ds.ToArray();
            NL.RLen = anl;
            return true;
        }
        /// <summary>
        /// 判断是否平行（路边板专用）
        /// </summary>
        /// <param name="NL"></param>
        /// <returns></returns>
        public bool ParalBan(NLine NL)
        {
            // Uses a stricter direction test than Parallel. It returns true only when NL, oriented
            // along N, lies within this line's span with 1 unit of slack and its start point is
            // under 2 units off the axis. Nothing is written back.
            double anl = N * NL.N;
            if (Math.Abs(anl) < 0.998)
                return false;
            double le = Len;
            Point2d sp2 = NL.SP.Point;
            Point2d ep2 = NL.EP.Point;
            if (anl < 0)
            {
                sp2 = NL.EP.Point;
                ep2 = NL.SP.Point;
            }
            double dita = N * (sp2 - SP.Point);
            double ditb = N * (ep2 - SP.Point);
            if (dita >= -1 && ditb <= le + 1)
            {
                Vector2d vex = N.Rotate90();
                anl = vex * (sp2 - SP.Point);
                return Math.Abs(anl) < 2;
            }
            return false;
        }
        /// <summary>
        /// 判断是否合并
        /// </summary>
        /// <param name="NL"></param>
        /// <returns></returns>
        public bool HeBingBan(NLine NL)
        {
            // Merges NL into this line when the two are parallel within 0.998 and share an
            // endpoint under PtSame with tolerance 2. The first matching pairing, in the order
            // below, decides the result, and the line is rebuilt from its own unshared end to NL's
            // unshared end. For example, (0,0)-(100,0) merged with (100,0)-(250,0) becomes
            // (0,0)-(250,0).
            double anl = N * NL.N;
            if (Math.Abs(anl) < 0.998)
                return false;
            NPoint SP1 = null;
            NPoint EP1 = null;
            if (ECommon.PtSame(SP.Point, NL.SP.Point, 2))
            {
                SP1 = EP;
                EP1 = NL.EP;
            }
            else if (ECommon.PtSame(SP.Point, NL.EP.Point, 2))
            {
                SP1 = EP;
                EP1 = NL.SP;
            }
            else if (ECommon.PtSame(EP.Point, NL.EP.Point, 2))
            {
                SP1 = SP;
                EP1 = NL.SP;
            }
            else if (ECommon.PtSame(EP.Point, NL.SP.Point, 2))
            {

                SP1 = SP;
                EP1 = NL.EP;
            }
            else
                return false;
            // Only SP, EP, N, Len and Mp are replaced. The Lower links and Dit values of the
            // NPoint objects stay as they were, and NL itself is not changed.
            SP = SP1;
            EP = EP1;
            N = (EP1.Point - SP1.Point).Normal();
            Len = ECommon._1(Math.Abs(N * (EP1.Point - SP1.Point)));
            Mp = new MPoint(SP.Point + N * Len * 0.5, N.Rotate90());
            return true;
        }
        /// <summary>
        /// 转换为要绘制的点
        /// </summary>
        /// <param name="NL"></param>
        /// <param name="FFAddLine"></param>
        /// <returns></returns>
        public List<Point2d> ToPts(NLine NL, Action<Point2d, Point2d> FFAddLine)
        {
            // Needs NL.Lens and NL.RLen as left by a Parallel(NL) call on this same line that
            // returned true. Lens is set to null at the end, so a second call without a new
            // Parallel throws when it indexes the null array.
            Point2d Sp = SP.Point + N * NL.Lens[0];
            Point2d Ep = SP.Point + N * NL.Lens[1];
            // Vc is the perpendicular shift from this line onto NL, so Sp..Ep is the overlap on
            // this line and Sp+Vc..Ep+Vc is its image on NL.
            Vector2d Vc = N.Rotate90() * NL.RLen;
            if (NL.Lens.Length > 2)
            {
                bool IsTOP = false;
                // Pairs from index 2 alternate between this line (Mv = SP) and NL's line (Mv = SP
                // + Vc), matching the order in which Parallel appended them.
                for (int i = 2; i < NL.Lens.Length; i += 2)
                {
                    Point2d Mv = SP.Point;
                    if (IsTOP)
                        Mv += Vc;
                    IsTOP = !IsTOP;
                    double MX = NL.Lens[i];
                    double MY = NL.Lens[i + 1];
                    if (MX == MY)
                        continue;
                    FFAddLine(Mv + N * MX, Mv + N * MY);
                }
            }
            NL.Lens = null;
            // Corners run overlap start, overlap end, then the same two points shifted onto NL,
            // forming a closed quadrilateral; with the Parallel example it spans x 200..1000
            // between this line and the offset.
            return new List<Point2d>() { Sp, Ep, Ep + Vc, Sp + Vc };
        }

        public bool IsRemove(NPoint NP)
        {
            // True when NP has at most two neighbours and this line's far end has at most one, so
            // the far end hangs only on NP. NP must be an endpoint of this line: otherwise EqualP
            // returns null and reading PN.Lower throws.
            if (NP.Lower.Count > 2)
                return false;
            NPoint PN = EqualP(NP);
            if (PN.Lower.Count > 1)
                return false;
            return true;
        }

        /// <summary>
        /// 判断节点是否相同
        /// </summary>
        /// <param name="SN"></param>
        /// <param name="EN"></param>
        /// <returns></returns>
        public bool EqualNL(NPoint SN, NPoint EN)
        {
            // Matches either orientation, by reference identity of the NPoint objects, not by
            // coordinates.
            if (SP.Equals(SN) && EP.Equals(EN))
                return true;
            else if (SP.Equals(EN) && EP.Equals(SN))
                return true;
            return false;
        }
        /// <summary>
        /// 判断是否包含
        /// </summary>
        /// <param name="NP"></param>
        /// <returns></returns>
        public bool EqualPt(NPoint NP)
        {
            return SP.Equals(NP) || EP.Equals(NP);
        }
        /// <summary>
        /// 返回另一个节点
        /// </summary>
        /// <param name="NP"></param>
        /// <returns></returns>
        public NPoint EqualP(NPoint NP)
        {
            // Returns null when NP is neither endpoint, so callers that dereference the result
            // need NP to be an end of this line.
            if (SP.Equals(NP))
                return EP;
            else if (EP.Equals(NP))
                return SP;
            return null;
        }
        /// <summary>
        /// 判断是否为共线，不修改
        /// </summary>
        /// <param name="lx"></param>
        /// <returns></returns>
        public bool Coincide(NLine lx)
        {
            // Lines of either direction count. This call writes Dit on lx's endpoints, so it
            // changes shared NPoint state despite the summary.
            if (Math.Abs(N * lx.N) <= 0.9999)
                return false;
            // t1 and t2 place lx's ends on this line's axis and are then sorted so that t1 ≤ t2.
            lx.SP.Dit = N * (lx.SP.Point - SP.Point);
            double t1 = lx.SP.Dit;
            lx.EP.Dit = N * (lx.EP.Point - SP.Point);
            double t2 = lx.EP.Dit;
            if (t1 > t2)
            {
                double t3 = t1;
                t1 = t2;
                t2 = t3;
            }
            // The overlap with this segment, [0, EP.Dit], must exceed TOL, so EP.Dit must still
            // hold this line's length. For a line of length 100 and lx spanning 97..150, 97 is
            // greater than 100 − 5, so the result is false.
            if (Math.Max(t1, 0) > Math.Min(t2, EP.Dit) - NPoint.TOL)
                return false;
            // Both ends of lx must also lie within TOL of this line's infinite axis.
            Vector2d vx = N.Rotate90();
            t1 = vx * (lx.SP.Point - SP.Point);
            t2 = vx * (lx.EP.Point - SP.Point);
            int ii = getdist(t1);
            int jj = getdist(t2);
            if (ii != 0 || jj != 0)
                return false;
            return true;
        }
        /// <summary>
        /// 判断是否
        /// </summary>
        /// <param name="v"></param>
        /// <returns></returns>
        private int getdist(double v)
        {
            // Three-way classification of a signed distance, in which anything within TOL of zero
            // counts as on the line.
            if (Math.Abs(v) < NPoint.TOL)
                return 0;
            else if (v < 0)
                return -1;
            else
                return 1;
        }
        /// <summary>
        /// 判断是否相交，返回相交交点
        /// </summary>
        /// <param name="lx"></param>
        /// <param name="pt"></param>
        /// <returns>
        /// 0没相交
        /// 1相交
        /// 2左外
        /// 3右外
        /// </returns>
        public int Intersect(NLine lx, ref Point2d pt)
        {
            #region a
            // ii and jj classify lx's ends against this line's axis; a collinear lx, or one with
            // both ends strictly on one side, cannot cross.
            Vector2d vx = N.Rotate90();
            double t1 = vx * (lx.SP.Point - SP.Point);
            double t2 = vx * (lx.EP.Point - SP.Point);
            int ii = getdist(t1);
            int jj = getdist(t2);
            if ((ii == 0 && jj == 0) || !((ii == 0 || jj == 0) || (ii > 0 && jj < 0) || (ii < 0 && jj > 0)))
                return 0;
            #endregion

            #region b
            // Repeats the test with the roles swapped, classifying this line's ends against lx's
            // axis.
            vx = lx.N.Rotate90();
            double t3 = vx * (SP.Point - lx.SP.Point);
            double t4 = vx * (EP.Point - lx.SP.Point);
            int i = getdist(t3);
            int j = getdist(t4);
            if ((i == 0 && j == 0) || !((i == 0 || j == 0) || (i > 0 && j < 0) || (i < 0 && j > 0)))
                return 0;
            #endregion
            // When an end of each line lies on the other's axis, the lines only touch at their
            // ends, and that is reported as 0.
            if ((ii == 0 || jj == 0) && (i == 0 || j == 0))
                return 0;
            // Sx interpolates along lx to the point where its signed distance from this axis is
            // zero. t1 − t2 is nonzero here because equal values would have been classified alike
            // and rejected above. For this line (0,0)-(100,0) and lx (50,−50)-(50,50), t1 = −t2,
            // Sx is 0.5 and pt is (50,0).
            double Sx = t1 / (t1 - t2);
            pt = lx.SP.Point + (lx.EP.Point - lx.SP.Point) * Sx;
            // f means lx strictly straddles this line's axis and g that this line strictly
            // straddles lx's. Result 1 is a proper crossing, 2 means this line ends on lx, and 3
            // means lx ends on this line.
            bool f = (ii > 0 && jj < 0) || (ii < 0 && jj > 0);
            bool g = (i > 0 && j < 0) || (i < 0 && j > 0);
            if (f && g)
                return 1;
            else if (f)
                return 2;
            else if (g)
                return 3;
            else
                return 0;
        }

        public void SetTag(NLine NL)
        {
            // Tests a ray from NL.Mp.Pt along NL.Mp.VR against this segment and adds 1 to
            // NL.Mp.JiShu for each counted hit. Identical segments, with both ends within 1 unit
            // in either orientation, set Tag to 0 instead.
            Point2d SP1 = NL.SP.Point;
            Point2d EP1 = NL.EP.Point;
            if ((ECommon.PtSame(SP.Point, SP1, 1) && ECommon.PtSame(EP.Point, EP1, 1)) || (ECommon.PtSame(SP.Point, EP1, 1) && ECommon.PtSame(EP.Point, SP1, 1)))
            {
                NL.Mp.Tag = 0;
            }
            else
            {
                // A parallel segment whose interior, with a 0.5 margin at each end, passes within
                // 1 unit of NL's midpoint also sets Tag to 0, since the midpoint then lies on it.
                double Xc = N * NL.N;
                if (Math.Abs(Xc) > 0.998)
                {
                    Vector2d vc = NL.Mp.Pt - SP.Point;
                    double T = N * vc;
                    if (T >= 0.5 && T <= Len - 0.5)
                    {
                        T = Math.Abs(NL.Mp.VR * vc);
                        if (T < 1)
                        {
                            NL.Mp.Tag = 0;
                            return;
                        }
                    }
                }
                // A ray running along this line is ignored.
                Xc = N * NL.Mp.VR;
                if (Math.Abs(Xc) > 0.998)
                    return;
                // Intersects the two infinite lines and keeps the hit only if it lies inside this
                // segment's bounding box, with no tolerance.
                Line2d l1 = new Line2d(SP.Point, N);
                Line2d l2 = new Line2d(NL.Mp.Pt, NL.Mp.VR);
                Point2d Sp = l1.IntersectPoint(l2);
                double Mx = Math.Max(SP.Point.X, EP.Point.X);
                double Nx = Math.Min(SP.Point.X, EP.Point.X);
                double My = Math.Max(SP.Point.Y, EP.Point.Y);
                double Ny = Math.Min(SP.Point.Y, EP.Point.Y);
                if (Sp.X < Nx || Sp.X > Mx || Sp.Y > My || Sp.Y < Ny)
                    return;
                // The hit must be strictly ahead of the midpoint along VR; hits behind it or at it
                // are not counted.
                Xc = NL.Mp.VR * (Sp - NL.Mp.Pt);
                if (Xc <= 0)
                    return;
                // A hit at an endpoint counts only when the segment's other end is higher in Y. A
                // ray through a vertex shared by two segments is therefore counted once when they
                // lie on opposite sides of it, and zero or two times otherwise.
                if (ECommon.PtSame(Sp, SP.Point, 0.5))
                {
                    if (EP.Point.Y > Sp.Y)
                        NL.Mp.JiShu += 1;
                }
                else if (ECommon.PtSame(Sp, EP.Point, 0.5))
                {
                    if (SP.Point.Y > Sp.Y)
                        NL.Mp.JiShu += 1;
                }
                else
                    NL.Mp.JiShu += 1;
            }
        }
        /// <summary>
        /// 判断从中点向左向右做延长线与其是否相交
        /// </summary>
        /// <param name="NL"></param>
        /// <returns></returns>
        public bool IsIntersect(NLine NL)
        {
            // Returns true for the same segment (ends within 1 unit, either orientation).
            // Otherwise NL is oriented along N and its ends are projected on this line's axis, and
            // spans more than 1 unit apart give false.
            Point2d SP1 = NL.SP.Point;
            Point2d EP1 = NL.EP.Point;
            if ((ECommon.PtSame(SP.Point, SP1, 1) && ECommon.PtSame(EP.Point, EP1, 1)) || (ECommon.PtSame(SP.Point, EP1, 1) && ECommon.PtSame(EP.Point, SP1, 1)))
                return true;
            else
            {
                if ((N * NL.N) < 0)
                {
                    Point2d P = SP1;
                    SP1 = EP1;
                    EP1 = P;
                }
                Vector2d v1 = SP1 - SP.Point;
                Vector2d v2 = EP1 - SP.Point;
                double d1 = ECommon._1(N * v1);
                double d2 = ECommon._1(N * v2);
                double min = Math.Min(Len, d2);
                double max = Math.Max(0, d1);
                if (max > min + 1)
                    return false;
                // d1 and d2 become the perpendicular offsets of NL's ends through Mp.VR; if both
                // are beyond 1 unit on the same side, NL stays clear of this line.
                d1 = Mp.VR * v1;
                d2 = Mp.VR * v2;
                if (d2 < -1 && d1 < -1 || d2 > 1 && d1 > 1)
                    return false;
                // Offsets under 0.5 snap to 0. A collinear NL that overlaps by more than 5 units
                // counts as intersecting, a pair that only shares an endpoint within 1 unit does
                // not, and every other case returns true.
                if (Math.Abs(d1) < 0.5)
                    d1 = 0;
                if (Math.Abs(d2) < 0.5)
                    d2 = 0;
                if (d1 == 0 && d2 == 0 && max < min - 5)
                    return true;
                else if (ECommon.PtSame(EP.Point, SP1, 1) || (ECommon.PtSame(EP.Point, EP1, 1) || (ECommon.PtSame(SP.Point, SP1, 1) || ECommon.PtSame(SP.Point, EP1, 1))))
                    return false;
                return true;
            }
        }
        /// <summary>
        /// 判断中心线的指定向量是否与本线相交
        /// </summary>
        /// <param name="P">指定点</param>
        /// <param name="VC">指定方向</param>
        /// <returns></returns>
        public bool IsIntersect(Point2d P, Vector2d VC)
        {
            // Near-parallel directions (|VC·N| > 0.996) are rejected before the segment is
            // intersected with the infinite line through P.
            if (Math.Abs(VC * N) > 0.996)
                return false;
            SegmentLine2d l1 = new SegmentLine2d(SP.Point, EP.Point);
            Line2d l2 = new Line2d(P, VC);
            Point2d[] pts = l1.IntersectPoint(l2);
            if (pts == null || pts.Length == 0)
                return false;
            // Replaces Mp and discards the midpoint set by the constructor. The new MPoint's VR is
            // left unset, so later reads of Mp.VR or Mp.Line do not use the perpendicular. Tag
            // holds ECommon._1 of the signed distance from P to the hit along VC, not a 0/1/2
            // state.
            Mp = new MPoint();
            Mp.Pt = pts[0];
            Mp.Tag = ECommon._1(VC * (Mp.Pt - P));
            return true;
        }
        public NLine()
        {

        }
        public NLine Copy()
        {
            // The endpoints are copied separately, so two copied lines that shared an NPoint no
            // longer share one, and the copied Lower nodes still point at the original neighbours.
            // Lens and RLen are not copied, and Mp.Copy drops JiShu.
            return new NLine()
            {
                SP = SP.Copy(),
                EP = EP.Copy(),
                N = N,
                Len = Len,
                Mp = Mp.Copy()
            };
        }
        /// <summary>
        /// 判断两个
        /// </summary>
        /// <param name="NLS"></param>
        /// <param name="P"></param>
        /// <returns></returns>
        public bool IsInterectBan(Point2d P, List<NLine> NLS)
        {
            // True when any line in NLS separates P from this line's start, end or midpoint,
            // tested against that line's infinite axis rather than its segment.
            for (int i = 0; i < NLS.Count; i++)
            {
                int n1 = NLS[i].isInterectBan(P, SP.Point);
                int n2 = NLS[i].isInterectBan(P, EP.Point);
                int n3 = NLS[i].isInterectBan(P, Mp.Pt);
                if (n1 > 0 || n2 > 0 || n3 > 0)
                    return true;
            }
            return false;
        }
        /// <summary>
        /// 判断节点是否
        /// </summary>
        /// <param name="Sp"></param>
        /// <param name="Ep"></param>
        /// <returns></returns>
        private int isInterectBan(Point2d Sp, Point2d Ep)
        {
            // Returns 1 when Sp and Ep lie on opposite sides of this line's axis, each at least 1
            // unit away; -1 when they are on the same side; and 0 when either is within 1 unit.
            Vector2d v = N.Rotate90();
            double i = v * (Sp - SP.Point);
            double j = v * (Ep - SP.Point);
            if (Math.Abs(i) < 1) i = 0;
            if (Math.Abs(j) < 1) j = 0;
            if (i == 0 || j == 0)
                return 0;
            else if ((i > 0 && j > 0) || (i < 0 && j < 0))//相同
                return -1;
            return 1;
        }

        /// <summary>
        /// 判断是否无重叠线段
        /// </summary>
        /// <param name="nl"></param>
        /// <param name="wc"></param>
        /// <returns></returns>
        public bool IsSame(NLine nl, double wc = 1)
        {
            // Matches endpoint coordinates within wc in either orientation; unlike EqualNL, it
            // compares positions, not NPoint identity.
            if (ECommon.PtSame(SP.Point, nl.SP.Point, wc) && ECommon.PtSame(EP.Point, nl.EP.Point, wc))
                return true;
            else if (ECommon.PtSame(SP.Point, nl.EP.Point, wc) && ECommon.PtSame(EP.Point, nl.SP.Point, wc))
                return true;
            return false;
        }

        /// <summary>
        /// 绘制
        /// </summary>
        /// <param name="edit"></param>
        /// <param name="color">颜色</param>
        public void Draw(Editor edit, Color col)
        {
            // Draws the segment as a two-point open polyline on a layer named after the colour;
            // the SnowDraw overload below builds the same entity.
            DbPolyline l = new DbPolyline(new Point2d[] { SP.Point, EP.Point }, 30, false);
            l.color = col;
            l.Layer = col.ToString();
            edit.AddEntity(l);
        }
        public void Draw(SnowDraw edit, Color col)
        {
            DbPolyline l = new DbPolyline(new Point2d[] { SP.Point, EP.Point }, 30, false);
            l.color = col;
            l.Layer = col.ToString();
            edit.AddEntity(l);
        }
    }
    /// <summary>
    /// 边界框
    /// </summary>
    public class BanBox
    {
        /// <summary>
        ///  Mx My
        /// </summary>
        public double MX, MY;
        /// <summary>
        /// Nx Ny
        /// </summary>
        public double NX, NY;
        public static int jishu = 0;
        public BanBox()
        {
            // The bounds start inverted, with maxima at MinValue and minima at MaxValue, so the
            // first Add sets all four; until then NX is greater than MX.
            MY = MX = double.MinValue;
            NY = NX = double.MaxValue;
        }
        public Point2d MPt
        {
            get
            {
                return new Point2d(MX, MY);
            }
        }
        public Point2d NPt
        {
            get
            {
                return new Point2d(NX, NY);
            }
        }
        public BanBox(IList<Point2d> ps)
        {
            // Seeds the bounds from the first point, so ps must hold at least one element, then
            // widens them with the remaining points.
            MX = ps[0].X;
            NX = MX;
            MY = ps[0].Y;
            NY = MY;
            for (int i = 1; i < ps.Count; i++)
            {
                Point2d pt = ps[i];
                Add(pt);
            }
        }
        /// <summary>
        /// 添加
        /// </summary>
        /// <param name="pt"></param>
        public void Add(Point2d pt)
        {
            // Each bound moves only when pt lies beyond it, so the box never shrinks here.
            if (pt.X < NX)
                NX = pt.X;
            if (pt.X > MX)
                MX = pt.X;
            if (pt.Y < NY)
                NY = pt.Y;
            if (pt.Y > MY)
                MY = pt.Y;
            MX = GetMax(MX, pt.X);
            MY = GetMax(MY, pt.Y);
            NX = GetMin(NX, pt.X);
            NY = GetMin(NY, pt.Y);
        }
        /// <summary>
        /// 判断点是否在矩形内部
        /// </summary>
        /// <param name="P1"></param>
        /// <param name="P2"></param>
        /// <returns></returns>
        public bool InSide(Point2d P1, Point2d P2)
        {
            // Both ends are tested with 5 units of slack. Both inside means inside, both outside
            // means outside even if the segment passes through the box, and only the mixed case is
            // checked against the four edges with MLine.BanInSide.
            bool f1 = InSide(P1, 5);
            bool f2 = InSide(P2, 5);
            if (f1 && f2)
                return true;
            else if (!f1 && !f2)
                return false;
            MLine ML1 = new MLine(P1, P2);
            foreach (MLine ML5 in ToMLine())
            {
                if (ML5.BanInSide(ML1))
                    return true;
            }
            return false;
        }
        /// <summary>
        /// 判断点是否在矩形内部
        /// </summary>
        /// <param name="Pt"></param>
        /// <param name="wc"></param>
        /// <returns></returns>
        public bool InSide(Point2d Pt, double wc = 0)
        {
            // Bounds are inclusive, and wc widens every side; a negative wc narrows them.
            if (Pt.X > MX + wc)
                return false;
            if (Pt.X < NX - wc)
                return false;
            if (Pt.Y > MY + wc)
                return false;
            if (Pt.Y < NY - wc)
                return false;
            return true;
        }
        /// <summary>
        /// 放大
        /// </summary>
        /// <param name="value"></param>
        public void FangDa(double value)
        {
            // Grows each side by value, so width and height each increase by 2 × value.
            MX += value;
            NX -= value;
            MY += value;
            NY -= value;
        }
        private List<MLine> ToMLine()
        {
            // Lists the edges in order along the MX side, the NY side, the NX side and the MY
            // side, each starting where the previous one ends.
            return new List<MLine>() {
                new MLine(new Point2d(MX,MY),new Point2d(MX,NY)),
                new MLine(new Point2d(MX,NY),new Point2d(NX,NY)),
                new MLine(new Point2d(NX,NY),new Point2d(NX,MY)),
                new MLine(new Point2d(NX,MY),new Point2d(MX,MY))};

        }
        /// <summary>
        /// 获取中心点
        /// </summary>
        /// <returns></returns>
        public Point2d GetModPt()
        {
            return new Point2d(MX + (NX - MX) * 0.5, MY + (NY - MY) * 0.5);
        }

        public void Draw(Editor edit)
        {
            // Outlines the box as a closed yellow polyline.
            List<Point2d> PS = new List<Point2d>() { new Point2d(MX, MY), new Point2d(MX, NY), new Point2d(NX, NY), new Point2d(NX, MY) };
            DbPolyline pl = new DbPolyline(PS, 20, true);
            pl.color = Color.Yellow;
            edit.AddEntity(pl);
        }

        public void Draw(SnowDraw edit)
        {
            List<Point2d> PS = new List<Point2d>() { new Point2d(MX, MY), new Point2d(MX, NY), new Point2d(NX, NY), new Point2d(NX, MY) };
            DbPolyline pl = new DbPolyline(PS, 20, true);
            pl.color = Color.Yellow;
            edit.AddEntity(pl);
        }
        private double GetMax(double Mx, double X)
        {
            return X <= Mx ? Mx : X;
        }
        private double GetMin(double Nx, double X)
        {
            return X >= Nx ? Nx : X;
        }
        /// <summary>
        /// 从边距小到大
        /// </summary>
        /// <returns></returns>
        public List<Point2d> GetPts()
        {
            Point2d Pt1 = new Point2d(MX, MY);
            Point2d Pt2 = new Point2d(MX, NY);
            Point2d Pt3 = new Point2d(NX, NY);
            Point2d Pt4 = new Point2d(NX, MY);
            // Orders the corners so the first edge is the longer side. For width 400 and height
            // 100 the list begins (NX,MY), (MX,MY), a 400-unit edge; a taller box starts with the
            // NX side, and ties choose the horizontal side.
            if (Math.Abs(MX - NX) >= Math.Abs(MY - NY))
                return new List<Point2d>() { Pt4, Pt1, Pt2, Pt3 };
            return new List<Point2d>() { Pt3, Pt4, Pt1, Pt2 };
        }
        /// <summary>
        /// 判断边界框是否相交
        /// </summary>
        /// <param name="b1"></param>
        /// <param name="b2"></param>
        /// <returns></returns>
        static public bool IntersectBound(BanBox b1, BanBox b2)
        {
            // Requires overlap in X and then in Y, each allowing a gap of up to TOL. For X ranges
            // 0..100 and 104..200, sp 104 is not greater than 100 + 5, so the boxes still count as
            // intersecting.
            double sp = Math.Max(b1.NX, b2.NX);
            double ep = Math.Min(b1.MX, b2.MX);
            //不相交
            if (sp > ep + NPoint.TOL)
                return false;
            sp = Math.Max(b1.NY, b2.NY);
            ep = Math.Min(b1.MY, b2.MY);
            //不相交
            if (sp > ep + NPoint.TOL)
                return false;
            return true;
        }

        public override string ToString()
        {
            return "MX:" + MX + "\r\nMY:" + MY + "\r\nNX:" + NX + "\r\nNY:" + NY;
        }
    }
    #endregion
}
