/*
 * Builds a planar network of shared points and segments from outlines, and merges outline
 * polygons. NewColumn.AddLine keeps Lines free of crossings and overlaps: each new segment is cut
 * where it crosses or touches existing ones, and collinear overlaps are re-cut at every endpoint.
 * ColPoint instances are reused through AddPoint, so connected segments share the same objects,
 * and each point's Lower list records its neighbours. ColLine supplies the geometric tests
 * (crossing classification, collinear overlap, parallel strips, ray counting) and keeps neighbour
 * links in step through its constructor and Separate. join walks the network back into a point
 * chain, while ArcZhu and MergeZhu pass outlines through PolygonList and Polygon.Correction.
 */
using System.Collections.Generic;
using System.Linq;
using Snow;
using System;
using System.Drawing;

namespace Template
{
    public class NewColumn
    {
        /// <summary>
        /// Bounds of the input points; ArcZhu grows it in place as it gathers lines.
        /// </summary>
        public Bound2d Box;
        public SnowDraw draw;
        /// <summary>
        /// Shared vertices. AddPoint reuses an entry whose X and Y both lie within ColPoint.TOL, so
        /// segments meeting there share one ColPoint object.
        /// </summary>
        public List<ColPoint> Points = new List<ColPoint>();
        /// <summary>
        /// Segments with no crossings between them, kept so by AddLine.
        /// </summary>
        public List<ColLine> Lines = new List<ColLine>();

        public NewColumn()
        {
            
        }

        /// <summary>
        /// Box is built after addNew, which can remove the first point from ps (the caller's own
        /// list) when the outline repeats it at the end.
        /// </summary>
        public NewColumn(List<Point2d> ps)
        {
            addNew(ps);

            Box = new Bound2d(ps);
        }

        #region 添加多段线
        /// <summary>
        /// Points and Lines are reset first, so earlier content is discarded. Example: [A, B, C, A]
        /// loses its first A, then yields segments B-C, C-A and the closing A-B.
        /// </summary>
        private void addNew(List<Point2d> ps, bool isa = false)
        {
            Points = new List<ColPoint>();
            Lines = new List<ColLine>();


            if (ECommon.PtSame(ps[0], ps.Last(), 2)) ps.RemoveAt(0);

            // With fewer than two points left, nothing is added.
            if (ps.Count < 2) return;

            Point2d SP = ps[0];

            for (int i = 1; i < ps.Count; i++)
            {
                Point2d EP = ps[i];
                AddLine(SP, EP);
                // On the last point the closing edge back to ps[0] is added too, so the outline is
                // always closed.
                if (i == ps.Count - 1)
                {
                    AddLine(EP, ps[0]);
                    break;
                }
                SP = EP;
            }
            if (isa)
            {
                AddLine(ps.Last(),ps[0]);
            }

        }
        /// <summary>
        /// Linear search, so each call costs one pass over Points.
        /// </summary>
        private ColPoint AddPoint(Point2d pt)
        {
            for (int i = 0; i < Points.Count; i++)
            {
                if (EqualPoint(pt, Points[i].Point)) return Points[i];
            }
            var P = new ColPoint(pt);
            Points.Add(P);
            return P;
        }
        /// <summary>
        /// Same lookup as AddPoint, but returns null instead of creating a point.
        /// </summary>
        private ColPoint getPoint(Point2d pt)
        {
            for (int i = 0; i < Points.Count; i++)
            {
                if (EqualPoint(pt, Points[i].Point)) return Points[i];
            }
            return null;
        }
        /// <summary>
        /// Per-axis test: points match when both |dx| and |dy| are below ColPoint.TOL (5 by
        /// default), so the matching region is a square.
        /// </summary>
        bool EqualPoint(Point2d sp, Point2d ep)
        {
            Vector2d v = ep - sp;
            if (Math.Abs(v.X) < ColPoint.TOL && Math.Abs(v.Y) < ColPoint.TOL) return true;
            return false;
        }

        /// <summary>
        /// Classifies each line of Lines against the boundary segments NLS through its Mp. Tag
        /// becomes 0 when some NL.SetTag finds it on that boundary, and 1 when the ray count in
        /// JiShu is odd (even-odd rule); otherwise it stays -1. Lines tagged 0 or 1 are returned.
        /// Tag and JiShu are reset per line because SetTag only sets or increments them.
        /// </summary>
        private List<ColLine> setTag(List<ColLine> NLS)
        {
            List<ColLine> R = new List<ColLine>();
            foreach (var L in Lines)
            {
                L.Mp.Tag = -1;
                L.Mp.JiShu = 0;
                bool op = true;
                foreach (var NL in NLS)
                {
                    // SetTag runs on the boundary segment and writes into L.Mp.
                    NL.SetTag(L);
                    if (L.Mp.Tag == 0)
                    {
                        R.Add(L);
                        op = false;
                        break;
                    }
                }
                if (op)
                {
                    int ji = L.Mp.JiShu % 2;
                    if (ji == 1)
                    {
                        L.Mp.Tag = 1;
                        R.Add(L);
                    }

                }

            }
            return R;
        }
        #endregion
        /// <summary>
        /// Consumes Lines. The first segment seeds the chain, and each segment touching either
        /// chain end (PtSame with 3) is attached and removed. Segments that never touch stay in
        /// Lines. Example: A-B, B-C, C-D, D-A gives [A,B], [A,B,C], [A,B,C,D]; then D-A matches at
        /// the front and yields [D,A,B,C,D], so a closed loop repeats its end point. An empty Lines
        /// throws at Lines[0].
        /// </summary>
        public List<Point2d> join()
        {
            Point2d sp = Lines[0].SP.Point;
            Point2d ep = Lines[0].EP.Point;
            var R = new List<Point2d>() { sp, ep };
            Lines.RemoveAt(0);

            for (int i = 0; i < Lines.Count; i++)
            {
                bool op = false;
                Point2d csp = Lines[i].SP.Point;
                Point2d cep = Lines[i].EP.Point;
                if (ECommon.PtSame(sp, csp, 3))
                {
                    sp = cep;
                    R.Insert(0, sp);
                    op = true;
                }
                else if (ECommon.PtSame(sp, cep, 3))
                {
                    sp = csp;
                    R.Insert(0, sp);
                    op = true;
                }
                else if (ECommon.PtSame(ep, csp, 3))
                {
                    ep = cep;
                    R.Add(ep);
                    op = true;
                }
                else if (ECommon.PtSame(ep, cep, 3))
                {
                    ep = csp;
                    R.Add(ep);
                    op = true;
                }
                if (op)
                {
                    Lines.RemoveAt(i);
                    // -1 becomes 0 after the increment, so segments skipped before the chain grew
                    // are tried again.
                    i = -1;
                }

            }
            return R;
        }

        #region 添加的线必须是没有交叉线，所以必须轮询判断交叉
        /// <summary>
        /// Zero-length requests (within TOL) are dropped. Intersect codes drive the cutting. With
        /// 1, both segments cross, so both are cut at pt. With 2, the new segment passes through an
        /// end of l, so only the new one is cut. With 3, an end of the new segment lies inside l,
        /// so only l is cut and the scan goes on. Cut pieces of the new segment are added by
        /// recursion, which reruns every test for them.
        /// </summary>
        public void AddLine(Point2d sp, Point2d ep)
        {
            if (EqualPoint(sp, ep)) return;
            var SP = AddPoint(sp);
            var EP = AddPoint(ep);
            var lx = new ColLine(SP, EP);
            Bound2d b = lx.Bound;
            Point2d pt = default(Point2d);
            for (int i = 0; i < Lines.Count; i++)
            {
                ColLine l = Lines[i];
                if (!ECommon.IntersectBound(b, l.Bound)) continue;
                int op = l.Intersect(lx, ref pt);
                if (op == 0) continue;
                // The crossing point is registered before the case check, so the recursive calls
                // find and reuse it.
                ColPoint tpt = AddPoint(pt);
                if (op == 1)
                {
                    // Separate drops the neighbour links of the old segments; the new ColLine
                    // pieces add their own.
                    l.Separate(); lx.Separate();
                    Lines[i] = new ColLine(l.SP, tpt);
                    // The appended piece sits at the end of Lines and is visited later in this
                    // same loop.
                    Lines.Add(new ColLine(tpt, l.EP));
                    AddLine(sp, pt);
                    AddLine(pt, ep);
                    return;
                }
                else if (op == 2)
                {
                    lx.Separate();
                    AddLine(sp, pt);
                    AddLine(pt, ep);
                    return;
                }
                else if (op == 3)
                {
                    l.Separate();
                    Lines[i] = new ColLine(l.SP, tpt);
                    Lines.Add(new ColLine(tpt, l.EP));
                    // Building the pieces of l can overwrite Dit on a point shared with lx. SetDit
                    // restores lx's values, because Coincide below reads EP.Dit as lx's length.
                    lx.SetDit();
                }

            }
            // Coincide also writes each candidate's endpoint Dit as its position along lx, which
            // the sort below uses. ToList makes all of them run before sorting.
            var ls = Lines.Where(k => ECommon.IntersectBound(b, k.Bound) && lx.Coincide(k)).ToList();
            if (ls.Count == 0)
            {
                Lines.Add(lx);
                return;
            }
            else
            {
                // Overlapping segments are replaced by consecutive pieces between all distinct
                // endpoints. Example: lx from x 0 to 100, overlapping an existing 50-to-150
                // segment, collects Dit 0, 100, 50, 150; once ordered, these give pieces 0-50,
                // 50-100 and 100-150.
                lx.Separate();
                List<ColPoint> a = new List<ColPoint>() { lx.SP, lx.EP };
                for (int i = 0; i < ls.Count; i++)
                {
                    Lines.Remove(ls[i]);
                    ls[i].Separate();
                    a.Add(ls[i].SP);
                    a.Add(ls[i].EP);
                }
                // ColPoint does not override Equals, so duplicates are removed by reference;
                // AddPoint has already made nearby ends the same object.
                var arry = SnowTool.Distinct(a, (p1, p2) => p1.Equals(p2));
                SnowTool.Sort(arry, (p1, p2) => p1.Dit > p2.Dit);
                for (int i = 0; i < arry.Length - 1; i++)
                {
                    Lines.Add(new ColLine(arry[i], arry[i + 1]));
                }
            }

        }
        #endregion

        #region 封闭区域合并多段线
        /// <summary>
        /// Gathers each IdenLine linked to Box by a chain of overlapping bounding boxes, growing
        /// Box by each gathered line's ends. If IdenLine.GetPts yields nothing, aHelp.Pts is
        /// returned alone. Otherwise the aHelp.Pts polygon and each result's Item2 polygon are
        /// combined with PolygonList's +=, and each non-null Polygon.Correction result is returned
        /// as a point list.
        /// </summary>
        public List<List<Point2d>> ArcZhu(ArcHelp aHelp, List<IdenLine> iLine)
        {
            List<IdenLine> ls = new List<IdenLine>();
            for (int i = 0; i < iLine.Count; i++)
            {
                IdenLine l = iLine[i];
                if (ls.IndexOf(l)>-1) continue;
                if (!ECommon.IntersectBound(Box, l.Box)) continue;

                ls.Add(l);
                Box.Add(l.SP);
                Box.Add(l.EP);
                // Restarting at 0 rechecks lines rejected before Box grew; the IndexOf check keeps
                // a line from being added twice.
                i = -1;
            }
            var PLs = IdenLine.GetPts(ls);
            if(PLs.Count<1) return new List<List<Point2d>>(){aHelp.Pts};
            ls = new List<IdenLine>();
            var nc = new NewColumn();
            nc.draw = draw;
            var Pol = new PolygonList() { new Polygon(aHelp.Pts.ToArray()) };
            PLs.ForEach(F => Pol += new Polygon(F.Item2.ToArray()));

            PolygonList pols = new PolygonList();
            foreach (var v in Pol)
            {
                var co = v.Correction();
                if (co != null) pols.AddRange(co);
            }
            List<List<Point2d>> R = new List<List<Point2d>>();
            foreach (var v in pols)
            {
                R.Add(v.ToArray().ToList());
            }
            return R;
        }


        /// <summary>柱合并，处理交叉情况的柱</summary>
        static public List<List<Point2d>> MergeZhu(List<List<Point2d>> PS)
        {
            // Same steps as ArcZhu without a seed polygon. Outlines are folded in with
            // PolygonList's +=, and polygons whose Correction returns null are left out.
            var Pol = new PolygonList();
            PS.ForEach(F => Pol += new Polygon(F.ToArray()));
            PolygonList pols = new PolygonList();
            foreach (var v in Pol)
            {
                var co = v.Correction();
                if (co != null) pols.AddRange(co);
            }
            List<List<Point2d>> R=new List<List<Point2d>>();
            foreach (var v in pols)
            {
                R.Add(v.ToArray().ToList());
            }
            return R;
        }
        #endregion
    }

    /// <summary>
    /// Segment between two shared ColPoints. N is (EP-SP).Normal(), used as the unit direction: SP
    /// + N*Len*0.5 is the point Mp starts from, paired with N.Rotate90().
    /// </summary>
    public class ColLine
    {
        public ColPoint SP;
        public ColPoint EP;
        public Vector2d N;
        public MPoint Mp;
        public override string ToString()
        {
            return Len + "\r\nSP:" + ECommon.PtToString(SP.Point) + "EP:" + ECommon.PtToString(EP.Point);
        }

        /// <summary>
        /// RLen and Lens are filled only by Parallel, on the argument line, and read by ToPts.
        /// </summary>
        public double Len = 0;
        public double RLen = 0;
        public double[] Lens = null;
        public ColLine()
        {
        }
        /// <summary>
        /// Construction links SP and EP in each other's Lower list and overwrites their Dit.
        /// Building any line on a shared point therefore changes Dit for other lines too.
        /// </summary>
        public ColLine(ColPoint sp, ColPoint ep)
        {
            SP = sp; EP = ep;
            N = (ep.Point - sp.Point).Normal();
            Len = ECommon._1(Math.Abs(N * (ep.Point - sp.Point)));
            Mp = new MPoint(SP.Point + N * Len * 0.5, N.Rotate90());
            SP.Add(EP);
            EP.Add(SP);
            SetDit();
        }
        public Bound2d Bound
        {
            get { return new Bound2d(SP.Point, EP.Point); }
        }
        /// <summary>
        /// Dit is the position along this line: 0 at SP and Len at EP. It lives on the shared
        /// points, so the latest SetDit or Coincide call wins.
        /// </summary>
        public void SetDit()
        {
            EP.Dit = N * (EP.Point - SP.Point);
            SP.Dit = 0;
        }
        /// <summary>
        /// Undoes the neighbour links made by the constructor; the line still holds its points.
        /// </summary>
        public void Separate()
        {
            SP.Separate(EP);
            EP.Separate(SP);
        }
        /// <summary>点的位置</summary>
        public int PtPosition(ColPoint NP, ColPoint P)
        {
            // Side test of the direction from P to NP against N through N % v. |d| below 0.1
            // counts as 0, so near-parallel directions give 0.
            Vector2d v = (NP.Point - P.Point).Normal();
            double d = N % v;
            if (Math.Abs(d) < 0.1) return 0;
            if (d < 0) return -1;
            else if (d > 0) return 1;
            return 0;
        }
        /// <summary>是否为平行线</summary>
        public bool Parallel(ColLine NL)
        {
            // Accepts NL when the directions agree within 0.998 (either sense), their overlap
            // along this line covers this line's midpoint, and NL sits 50 to 500 away. Example:
            // this line from (0,0) to (400,0) and NL from (100,200) to (300,200) overlap from 100
            // to 300, which covers 200, with an offset of magnitude 200. Lens becomes [100, 300]
            // and RLen the signed offset.
            if (this.Equals(NL)) return false;
            double r = N * NL.N;

            if (Math.Abs(r) < 0.998) return false;
            double SLen = Len;
            var snl = NL.SP.Point;
            var enl = NL.EP.Point;
            // An antiparallel NL is read backwards, so d0 to d1 runs along N.
            if (r < 0)
            {
                snl = NL.EP.Point;
                enl = NL.SP.Point;
            }
            double d0 = N * (snl - SP.Point);
            double d1 = N * (enl - SP.Point);


            double minx = Math.Max(0, d0);
            double maxx = Math.Min(d1, SLen);
            if (minx > maxx + 1) return false;
            if (minx > SLen * 0.5 || maxx < SLen * 0.5) return false;

            Vector2d v = N.Rotate90();
            r = v * (snl - SP.Point);
            if (Math.Abs(r) < 50 || Math.Abs(r) > 500) return false;

            NL.Lens = new double[2] { minx, maxx };
            NL.RLen = r;
            return true;
        }
        /// <summary>
        /// True when NL is parallel within 0.998, its projected ends lie within this line's extent
        /// give or take 1, and its aligned start is within 2 of this line's infinite line.
        /// </summary>
        public bool ParalLen(ColLine NL)
        {
            double r = N * NL.N;

            if (Math.Abs(r) < 0.998) return false;
            double SLen = Len;
            var snl = NL.SP.Point;
            var enl = NL.EP.Point;
            if (r < 0)
            {
                snl = NL.EP.Point;
                enl = NL.SP.Point;
            }
            double d0 = N * (snl - SP.Point);
            double d1 = N * (enl - SP.Point);
            if (d0 < -1 || d1 > SLen + 1) return false;
            Vector2d v = N.Rotate90();
            r = v * (snl - SP.Point);
            return Math.Abs(r) < 2;
        }
        /// <summary>两个重叠的线序予生成的范围</summary>
        public List<Point2d> ToPts(ColLine NL)
        {
            // Precondition: Parallel(NL) returned true since the last ToPts, or else Lens is null.
            // The result is p0 and p1 on this line plus both shifted by RLen along N.Rotate90().
            // Lens is cleared, so each Parallel result is used once.
            Point2d p0 = SP.Point + N * NL.Lens[0];
            Point2d p1 = SP.Point + N * NL.Lens[1];
            Vector2d v = N.Rotate90();

            NL.Lens = null;
            return new List<Point2d>() { p0, p1, p1 + v * NL.RLen, p0 + v * NL.RLen };
        }
        /// <summary>是否需要删除节点</summary>
        public bool IsRemove(ColPoint NP)
        {
            // NP must be an endpoint of this line; otherwise EqualP returns null and P.Lower
            // throws. The result is true when NP has at most two neighbours and the opposite end
            // at most one.
            if (NP.Lower.Count > 2) return false;
            ColPoint P = EqualP(NP);
            if (P.Lower.Count > 1) return false;
            return true;
        }
        /// <summary>是否为同一条线段</summary>
        public bool EqualNL(ColPoint SN, ColPoint EN)
        {
            // These are reference checks, so points made by Copy never match their originals.
            if (SP.Equals(SN) && EP.Equals(EN)) return true;
            else if (SP.Equals(EN) && EP.Equals(SN)) return true;
            return false;
        }
        /// <summary>线是否包含那一点</summary>
        public bool EqualPt(ColPoint NP)
        {
            return SP.Equals(NP) || EP.Equals(NP);
        }
        /// <summary>线包含的点</summary>
        public ColPoint EqualP(ColPoint NP)
        {
            if (SP.Equals(NP)) return EP;
            else if (EP.Equals(NP)) return SP;
            return null;
        }
        /// <summary>判断是否共线重叠</summary>
        public bool Coincide(ColLine lx)
        {
            // Both directions count; parallel and antiparallel lines are accepted alike.
            if (Math.Abs(N * lx.N) <= 0.9999) return false;
            double a, b, c;
            // The chained assignment stores each projection as lx's endpoint Dit, a side effect
            // AddLine relies on for ordering.
            a = lx.SP.Dit = N * (lx.SP.Point - SP.Point);
            b = lx.EP.Dit = N * (lx.EP.Point - SP.Point);

            if (a > b)
            {
                c = a;
                a = b;
                b = c;
            }

            // EP.Dit must hold this line's length, as SetDit leaves it. The overlap must be longer
            // than TOL: (0,0)-(100,0) against (98,0)-(200,0) gives 98 > 100 - 5, so a 2-unit touch
            // is not an overlap.
            if (Math.Max(a, 0) > Math.Min(b, EP.Dit) - ColPoint.TOL) return false;

            Vector2d v = N.Rotate90();
            a = v * (lx.SP.Point - SP.Point);
            b = v * (lx.EP.Point - SP.Point);
            int ai = getdist(a);
            int bi = getdist(b);
            if (ai != 0 || bi != 0) return false;
            return true;
        }
        /// <summary>
        /// Sign of v with a dead band of TOL: with the default, -5 &lt; v &lt; 5 counts as 0.
        /// </summary>
        private int getdist(double v)
        {
            if (Math.Abs(v) < ColPoint.TOL) return 0;
            if (v < 0) return -1;
            return 1;
        }
        /// <summary>返回0表示不干扰</summary>
        public int Intersect(ColLine lx, ref Point2d pt)
        {

            // a and b are lx's end offsets from this line; c and d are this line's end offsets
            // from lx. Neither pair may be both zero (collinear) or share a sign. When an end of
            // each lies on the other's line, they only touch at ends and 0 is returned. Example:
            // this (0,0)-(100,0) and lx (50,-50)-(50,50) give opposite signs both ways, t = 0.5,
            // pt = (50,0), result 1. With lx (50,0)-(50,50), a is 0, only cf holds, and the result
            // is 3.
            Vector2d v = N.Rotate90();
            double a, b;
            a = v * (lx.SP.Point - SP.Point);
            b = v * (lx.EP.Point - SP.Point);
            int ai = getdist(a);
            int bi = getdist(b);
            if (!((ai != 0 || bi != 0) && (ai <= 0 || bi <= 0) && (ai >= 0 || bi >= 0))) return 0;

            v = lx.N.Rotate90();
            double c, d;
            c = v * (SP.Point - lx.SP.Point);
            d = v * (EP.Point - lx.SP.Point);
            int ci = getdist(c);
            int di = getdist(d);
            if (!((ci != 0 || di != 0) && (ci <= 0 || di <= 0) && (ci >= 0 || di >= 0))) return 0;

            if ((ai == 0 || bi == 0) && (ci == 0 || di == 0)) return 0;

            // t locates where lx meets this line's infinite line, measured from lx.SP. a - b
            // cannot be zero, since ai and bi are neither both zero nor of one sign.
            double t = a / (a - b);

            pt = lx.SP.Point + (lx.EP.Point - lx.SP.Point) * t;
            bool ce = (ai > 0 && bi < 0) || (ai < 0 && bi > 0);
            bool cf = (ci > 0 && di < 0) || (ci < 0 && di > 0);
            if (ce && cf) return 1;//正交叉
            else if (ce) return 2;//左叉
            else if (cf) return 3;//右叉
            return 0;
        }

        /// <summary>
        /// This is a boundary segment, and NL is the line being classified; results go into NL.Mp.
        /// Tag 0 means NL coincides with this line or its Mp.Pt lies on it. Otherwise JiShu is
        /// incremented when the ray from NL.Mp.Pt along NL.Mp.VR hits this segment ahead of its
        /// start.
        /// </summary>
        public void SetTag(ColLine NL)
        {
            Point2d p0 = NL.SP.Point;
            Point2d p1 = NL.EP.Point;
            if (ECommon.PtSame(SP.Point, p0, 1) && ECommon.PtSame(EP.Point, p1, 1) || (ECommon.PtSame(SP.Point, p1, 1) && ECommon.PtSame(EP.Point, p0, 1)))//相同的线
            {
                NL.Mp.Tag = 0;
                return;
            }
            double z = N * NL.N;
            if (Math.Abs(z) > 0.9999)//平行
            {
                Vector2d vc = NL.Mp.Pt - SP.Point;
                double d = N * vc;
                // The 0.5 margin keeps points at the segment ends out of the on-boundary test.
                if (d >= 0.5 && d <= Len - 0.5)
                {
                    d = Math.Abs(NL.Mp.VR * vc);
                    if (d < 1)
                    {
                        NL.Mp.Tag = 0;
                        return;
                    }
                }
            }
            z = N * NL.Mp.VR;
            if (Math.Abs(z) > 0.9999) return;

            var l1 = new Line2d(SP.Point, N);
            var l0 = new Line2d(NL.Mp.Pt, NL.Mp.VR);
            Point2d pt = l1.IntersectPoint(l0);

            double w1 = Math.Max(SP.Point.X, EP.Point.X);
            double w2 = Math.Min(SP.Point.X, EP.Point.X);
            double w3 = Math.Max(SP.Point.Y, EP.Point.Y);
            double w4 = Math.Min(SP.Point.Y, EP.Point.Y);
            // The hit is checked against this segment's bounding box by coordinates.
            if (pt.X < w2 || pt.X > w1 || pt.Y > w3 || pt.Y < w4) return;

            z = NL.Mp.VR * (pt - NL.Mp.Pt);
            if (z <= 0) return;
            // A hit at a vertex counts only when the other end of this segment has greater Y than
            // the hit.
            if (ECommon.PtSame(pt, SP.Point, 0.5))
            {
                if (EP.Point.Y > pt.Y) NL.Mp.JiShu += 1;
                else return;
            }
            else if (ECommon.PtSame(pt, EP.Point, 0.5))
            {
                if (SP.Point.Y > pt.Y) NL.Mp.JiShu += 1;
                else return;
            }
            else NL.Mp.JiShu += 1;
        }
        /// <summary>线段是否在另一条线段的上面</summary>
        public bool IsIntersect(ColLine NL)
        {
            // True when NL coincides with this line, or when its aligned ends project onto this
            // line's extent (within 1) without both lying more than 1 to the same side. Offsets
            // below 0.5 count as 0, a collinear overlap longer than 5 gives true, and lines
            // sharing an end within 1 give false. Mp.VR is read from the current Mp, which the ray
            // overload replaces.
            Point2d p0 = NL.SP.Point;
            Point2d p1 = NL.EP.Point;
            if (ECommon.PtSame(SP.Point, p0, 1) && ECommon.PtSame(EP.Point, p1, 1) || (ECommon.PtSame(SP.Point, p1, 1) && ECommon.PtSame(EP.Point, p0, 1)))//相同的线
            {
                return true;
            }
            if (N * NL.N < 0)
            {
                var p = p0;
                p0 = p1; p1 = p;
            }
            Vector2d v0 = p0 - SP.Point;
            Vector2d v1 = p1 - SP.Point;
            double d0 = ECommon._1(N * v0);
            double d1 = ECommon._1(N * v1);
            double minx = Math.Min(Len, d1);
            double maxx = Math.Max(0, d0);

            if (maxx > minx + 1) return false;
            d0 = Mp.VR * v0;
            d1 = Mp.VR * v1;
            if (d1 < -1 && d0 < -1 || d1 > 1 && d0 > 1) return false;

            if(Math.Abs(d0)<0.5) d0=0;
            if (Math.Abs(d1) < 0.5) d1 = 0;
            if (d0 == 0 && d1 == 0 && maxx < minx - 5) return true;
            if (ECommon.PtSame(EP.Point, p0, 1) || ECommon.PtSame(EP.Point, p1, 1) || ECommon.PtSame(SP.Point, p0, 1) || ECommon.PtSame(SP.Point, p1, 1)) return false;
            return true;
        }
        /// <summary>射线的交叉点</summary>
        public bool IsIntersect(Point2d P, Vector2d VC)
        {
            // Directions within 0.996 of parallel are rejected. The hit is taken on the whole line
            // through P, so it can lie behind P. Mp is replaced, and its Tag gets ECommon._1 of
            // the projection on VC of the offset from P.
            if (Math.Abs(VC * N) > 0.996) return false;
            SegmentLine2d sl = new SegmentLine2d(SP.Point, EP.Point);
            Line2d l = new Line2d(P, VC);
            Point2d[] pts = sl.IntersectPoint(l);
            if (pts == null || pts.Length == 0) return false;
            Mp = new MPoint();
            Mp.Pt = pts[0];
            Mp.Tag = ECommon._1(VC * (Mp.Pt - P));
            return true;
        }
        /// <summary>
        /// New ColPoint objects are made for the ends, but their Lower entries still point at the
        /// original neighbours; RLen and Lens are not carried over.
        /// </summary>
        public ColLine Copy()
        {
            return new ColLine()
            {
                SP = SP.Copy(),
                EP = EP.Copy(),
                N = N,
                Len = Len,
                Mp = Mp.Copy()
            };
        }
        /// <summary>
        /// Coordinate comparison with tolerance wc, in either order, unlike the reference checks of
        /// EqualNL.
        /// </summary>
        public bool IsSame(ColLine nl, double wc = 1)
        {
            if (ECommon.PtSame(SP.Point, nl.SP.Point, wc) && ECommon.PtSame(EP.Point, nl.EP.Point, wc)) return true;
            else if (ECommon.PtSame(SP.Point, nl.EP.Point, wc) && ECommon.PtSame(EP.Point, nl.SP.Point, wc)) return true;
            return false;
        }
        /// <summary>
        /// Both overloads add a two-point DbPolyline whose layer is named from the color's
        /// ToString.
        /// </summary>
        public void Draw(Editor edit, Color col)
        {
            var pl=new DbPolyline(new Point2d[]{SP.Point,EP.Point},30,false);
            pl.color=col;
            pl.Layer=col.ToString();
            edit.AddEntity(pl);
        }
        public void Draw(SnowDraw edit, Color col)
        {
            var pl=new DbPolyline(new Point2d[]{SP.Point,EP.Point},30,false);
            pl.color=col;
            pl.Layer=col.ToString();
            edit.AddEntity(pl);
        }
    }

    /// <summary>
    /// Neighbour entry of a ColPoint: the neighbour plus the Angle() of the vector to it.
    /// </summary>
    public class CNode
    {
        public double Angle;
        public ColPoint Point;
        public CNode(double a, ColPoint pt)
        {
            Angle = a;
            Point = pt;
        }
    }

    public class ColPoint
    {
        public Point2d Point;
        public List<CNode> Lower = new List<CNode>();
        public double Dit;
        /// <summary>
        /// Static and mutable: changing it alters point matching, overlap and side tests for every
        /// instance.
        /// </summary>
        public static double TOL = 5;
        public ColPoint()
        {
        }
        public ColPoint(Point2d pt)
        {
            Point = pt;
        }
        /// <summary>
        /// A neighbour already listed (by reference) is skipped, so building the same segment twice
        /// adds no duplicate links.
        /// </summary>
        public void Add(ColPoint pt)
        {
            for (int i = 0; i < Lower.Count; i++)
            {
                if (Lower[i].Point.Equals(pt)) return;
            }
            double a = (pt.Point - Point).Angle();
            Lower.Add(new CNode(a, pt));
        }
        /// <summary>删除列表上的线</summary>
        public void Separate(ColPoint pt)
        {
            for (int i = 0; i < Lower.Count; i++)
            {
                // i-- makes up for the removal, so the next entry is not skipped.
                if (Lower[i].Point.Equals(pt)) Lower.RemoveAt(i--);
            }

        }
        /// <summary>
        /// Dit is not copied and stays 0; the new CNodes refer to the same neighbour objects.
        /// </summary>
        public ColPoint Copy()
        {
            return new ColPoint()
            {
                Point = Point,
                Lower = Lower.Select(F => new CNode(F.Angle, F.Point)).ToList()
            };
        }
    }
}
