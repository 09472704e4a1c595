/*
 * Wraps a 2D segment with a cached direction N, length Len and bound Box; ReSet recomputes these
 * three after the endpoints change. Most methods measure another segment in this one's frame.
 * Projecting onto N gives positions along it (0 at SP, Len at EP), and projecting onto
 * N.Rotate90() gives the offset across it. The other segment's endpoints are swapped when the
 * directions oppose, so both run the same way. On that basis the class merges, trims and aligns
 * parallel segments, splits or extends crossing ones, chains touching segments into point lists
 * and drops duplicates.
 */
using Snow;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Template
{
    public class IdenLine
    {
        public SegmentLine2d SL;
        /// <summary>
        /// Setting SP or EP changes only SL, so N, Len and Box are stale until ReSet is called.
        /// </summary>
        public Point2d SP { get { return SL.StartPoint; } set { SL.StartPoint = value; } }
        public Point2d EP { get { return SL.EndPoint; } set { SL.EndPoint = value; } }
        public Vector2d N;
        public Bound2d Box;
        /// <summary>
        /// Scratch value written by IsParal, IsChongHe and ConnZhu; its meaning depends on which
        /// one wrote it.
        /// </summary>
        public double LatelyLen = 0;
        public double Len = 0;

        public IdenLine()
        {
        }

        public IdenLine(Point2d sp, Point2d ep)
        {
            SL = new SegmentLine2d(sp, ep);
            ReSet();
        }
        public void ReSet()
        {
            Len = SL.Length();
            N = SL.Vector().Normal();
            Box = new Bound2d(new Point2d[] { SP, EP });
        }

        public static IdenLine Create(DbLine dbLine)
        {
            return Create(dbLine.StartPoint().To2d(), dbLine.EndPoint().To2d());
        }
        public static IdenLine Create(Point2d sp, Point2d ep)
        {
            // Endpoints that ECommon.PtSame treats as equal within 2 give null instead of a
            // zero-length segment, so callers must handle null.
            if (ECommon.PtSame(sp, ep, 2)) return null;
            return new IdenLine(sp, ep);
        }

        /// <summary>
        /// 合并线 好像无法将重复的循环去掉 一条线判断与大于1条线 重合 
        /// </summary>
        /// <param name="RL"></param>
        /// <returns></returns>
        public bool HeBing(IdenLine RL)
        {
            // Merges only when isIntersect returns 1. This segment is then stretched to cover both
            // spans along N, and RL is left unchanged. Example: this spans 0..100 and RL lies at
            // 80..160, so EP moves to 160.
            if (!(SL.isIntersect(RL.SL) == 1)) return false;
            Point2d p1 = RL.SP, p2 = RL.EP;

            if (N * RL.N < 0)
            {
                p2 = RL.SP;
                p1 = RL.EP;
            }
            double t3 = N * SL.Vector();
            double t1 = N * (p1 - SP);
            double t2 = N * (p2 - SP);

            double t = Math.Min(0, t1);
            double t4 = Math.Max(t3, t2);
            p1 = SP;
            // The endpoints are set directly, then ReSet refreshes Len and Box.
            SL.StartPoint = p1 + N * t;
            SL.EndPoint = p1 + N * t4;
            ReSet();
            return true;
        }

        public bool IsParal1(IdenLine Line, double W = 0)
        {
            double d = N * Line.N;
            // Requires directions within about 11.5 degrees, a perpendicular gap of at least 51
            // measured at the other line's oriented start, and overlapping spans along N.
            if (Math.Abs(d) < 0.98) return false;

            Point2d p1 = Line.SP;
            Point2d p2 = Line.EP;
            if (d < 0)
            {
                p2 = Line.SP;
                p1 = Line.EP;
            }
            Vector2d v1 = (p1 - SP);

            double l = Math.Abs(N.Rotate90() * v1);
            if (l < 51) return false;

            double t1 = N * (p1 - SP);
            double t2 = N * (p2 - SP);
            double t = Math.Max(0, t1);
            double t3 = Math.Min(Len, t2);

            return t <= t3;
        }
        /// <summary>
        /// Stretches this segment over the union of both spans, then places Line on the same span,
        /// shifted across by its original perpendicular offset. Both end up parallel, equally long
        /// and aligned.
        /// </summary>
        public void SetMax(IdenLine Line)
        {
            Point2d p1 = Line.SP;
            Point2d p2 = Line.EP;
            if (N * Line.N < 0)
            {
                p2 = Line.SP;
                p1 = Line.EP;
            }

            Vector2d v1 = (p1 - SP);
            double t1 = N * v1;
            double t2 = N * (p2 - SP);

            double t = Math.Min(0, t1);
            double t3 = Math.Max(Len, t2);
            p1 = SP;
            SL.StartPoint = p1 + N * t;
            SL.EndPoint = p1 + N * t3;

            var vn = N.Rotate90();
            // The offset is taken from v1, which was computed before SP moved. Moving along N does
            // not change it.
            t1 = vn * v1;
            Line.SL.StartPoint = SP + vn * t1;
            Line.SL.EndPoint = EP + vn * t1;
            ReSet();
            Line.ReSet();
        }
        /// <summary>
        /// Trims this segment to the overlap of both spans and moves Line onto that same overlap at
        /// its own offset. It returns the cut-off ends that are longer than the tolerance of 5.
        /// Example: this spans 0..100 and Line spans 40..160, so both become 40..100, and the
        /// pieces 0..40 and 160..100 are returned.
        /// </summary>
        public List<IdenLine> SetMin(IdenLine Line)
        {
            Point2d p1 = Line.SP;
            Point2d p2 = Line.EP;
            if (N * Line.N < 0)
            {
                p2 = Line.SP;
                p1 = Line.EP;
            }

            Vector2d v1 = (p1 - SP);
            double t1 = N * v1;
            double t2 = N * (p2 - SP);

            double t = Math.Max(0, t1);
            double t3 = Math.Min(Len, t2);
            // Original endpoints, with Line's already in oriented order, kept to build the
            // leftover pieces after both lines are reset.
            Point2d dp2 = SP;
            Point2d dp3 = EP;
            Point2d dp4 = p1;
            Point2d dp5 = p2;

            p1 = SP;
            SL.StartPoint = p1 + N * t;
            SL.EndPoint = p1 + N * t3;

            var vn = N.Rotate90();
            t1 = vn * v1;
            Line.SL.StartPoint = SP + vn * t1;
            Line.SL.EndPoint = EP + vn * t1;
            ReSet();
            Line.ReSet();
            List<IdenLine> lst = new List<IdenLine>();
            if(!ECommon.PtSame(dp2,SP,5)) lst.Add(new IdenLine(dp2, SP));
            if(!ECommon.PtSame(dp3,EP,5)) lst.Add(new IdenLine(dp3, EP));
            if (!ECommon.PtSame(dp4, Line.SP, 5)) lst.Add(new IdenLine(dp4, Line.SP));
            if (!ECommon.PtSame(dp5, Line.EP, 5)) lst.Add(new IdenLine(dp5, Line.EP));

            return lst;
        }


        public bool IsParal(IdenLine Line, double W = 0)
        {
            double d = N * Line.N;
            if (Math.Abs(d) < 0.98) return false;

            Point2d p1 = Line.SP;
            Point2d p2 = Line.EP;
            if (d < 0)
            {
                p2 = Line.SP;
                p1 = Line.EP;
            }
            Vector2d v1 = (p1 - SP);
            // A nonzero W also limits the perpendicular gap to at most W + 50.
            if (W != 0)
            {
                double l = Math.Abs(N.Rotate90() * v1);
                if (l > W + 50) return false;
            }

            double t1 = N * v1;
            double t2 = N * (p2 - SP);
            double t = Math.Max(0, t1);
            double t3 = Math.Min(Len, t2);
            if (t > t3) return false;
            // On success only, Line gets the position of its oriented start along this segment,
            // and this segment gets the position of Line's oriented end.
            Line.LatelyLen = t1;
            LatelyLen = t2;
            return true;
        }
        /// <summary>
        /// 重合检查 
        /// </summary>
        /// <param name="Line"></param>
        public void IsChongHe(IdenLine Line)
        {
            // Writes the same along-line positions as IsParal but runs no direction, gap or
            // overlap test.
            Point2d p1 = Line.SP;
            Point2d p2 = Line.EP;
            if (N * Line.N < 0)
            {
                p2 = Line.SP;
                p1 = Line.EP;
            }
            double t1 = N * (p1 - SP);
            double t2 = N * (p2 - SP);

            Line.LatelyLen = t1;
            LatelyLen = t2;
        }


        /// <summary>
        /// Signed distance of PT along N, measured from SP or, when IsS is false, from EP.
        /// </summary>
        public double GetPtLen(Point2d PT, bool IsS = true)
        {
            Vector2d v = PT - (IsS ? SP : EP);
            return N * v;
        }


        public Point2d IntersectPt(IdenLine Line)
        {
            Line2d l1 = new Line2d(this.SL);
            Line2d l2 = new Line2d(Line.SL);
            return l1.IntersectPoint(l2);
        }

        /// <summary>
        /// Swaps the endpoints and sets N to N.R() without calling ReSet.
        /// </summary>
        public void Reverse() { Point2d p1 = SP; SP = EP; EP = p1; N = N.R(); }
        public Vector2d Vector() { return EP - SP; }

        public IdenLine Copy()
        {
            // Box is not set on the copy.
            return new IdenLine() { SL = this.SL, N = this.N, LatelyLen = this.LatelyLen, Len = this.Len };
        }
        /// <summary>
        /// Empties the caller's list, chaining segments whose endpoints meet within 3. Each chain
        /// grows at the front (p1) or the back (p2), and after any attach the scan restarts from 0
        /// so that segments skipped earlier get another try. Example: A (0,0)-(10,0), B
        /// (10,0)-(10,10) and C (-5,0)-(0,0) give the points (-5,0), (0,0), (10,0), (10,10). Front
        /// matches are tested first, and chains of a single segment are discarded.
        /// </summary>
        public static List<Tuple<List<IdenLine>, List<Point2d>>> GetPts(List<IdenLine> listLine)
        {
            List<Tuple<List<IdenLine>, List<Point2d>>> llp = new List<Tuple<List<IdenLine>, List<Point2d>>>();
            while (listLine.Count > 0)
            {
                List<IdenLine> li = new List<IdenLine>() { listLine[0] };
                Point2d p1 = listLine[0].SP;
                Point2d p2 = listLine[0].EP;
                listLine.RemoveAt(0);
                List<Point2d> lp = new List<Point2d>() { p1, p2 };
                for (int i = 0; i < listLine.Count; i++)
                {
                    bool is3 = false;
                    Point2d p3 = listLine[i].SP;
                    Point2d p4 = listLine[i].EP;
                    if (ECommon.PtSame(p1, p3, 3))
                    {
                        p1 = p4;
                        lp.Insert(0, p1);
                        is3 = true;
                    }
                    else if (ECommon.PtSame(p1, p4, 3))
                    {
                        p1 = p3;
                        lp.Insert(0, p1);
                        is3 = true;
                    }
                    else if (ECommon.PtSame(p2, p3, 3))
                    {
                        p2 = p4;
                        lp.Add(p2);
                        is3 = true;
                    }
                    else if (ECommon.PtSame(p2, p4, 3))
                    {
                        p2 = p3;
                        lp.Add(p2);
                        is3 = true;
                    }

                    if (is3)
                    {
                        li.Add(listLine[i]);
                        listLine.RemoveAt(i);
                        i = -1;
                    }
                }

                if (li.Count > 1)
                {
                    llp.Add(new Tuple<List<IdenLine>, List<Point2d>>(li, lp.ToList()));
                }

            }



            return llp;
        }
        /// <summary>
        /// 删除掉重复的 
        /// </summary>
        /// <param name="List"></param>
        public static void DelSame(List<IdenLine> List)
        {
            for (int i = 0; i < List.Count; i++)
            {
                IdenLine iden1 = List[i];
                for (int j = i + 1; j < List.Count; j++)
                {
                    IdenLine iden2 = List[j];
                    if ((ECommon.PtSame(iden1.SP, iden2.SP, 2) && ECommon.PtSame(iden1.EP, iden2.EP, 2)) ||
                        (ECommon.PtSame(iden1.SP, iden2.EP, 2) && ECommon.PtSame(iden1.EP, iden2.SP, 2)))
                    {
                        // A later copy is removed in either direction, within a tolerance of 2,
                        // and the first copy is kept. j-- keeps the scan index on the next entry.
                        List.RemoveAt(j--);
                    }
                }
            }
        }
        /// <summary>
        /// 将一条梁线 打断
        /// </summary>
        /// <param name="line"></param>
        /// <returns></returns>
        public IdenLine BreakLiangLine(IdenLine line)
        {
            // Splits line where it crosses this segment. It requires an angle wider than about 14
            // degrees, line's endpoints on opposite sides of this segment by more than 5, and the
            // crossing point within 3 of this segment. line is cut back to end at the crossing,
            // and the returned segment runs from there to line's old end.
            double t1 = N * line.N;
            if (Math.Abs(t1) > 0.97) return null;
            Point2d pt;
            if (!xiangjiao(line, out pt)) return null;
            if (!ECommon.IsInSL(SL, pt, 3)) return null;

            Point2d ps = line.EP;
            line.EP = pt;
            line.ReSet();
            return new IdenLine(pt, ps);
        }
        private int getdist(double v)
        {
            // Three-way sign with a dead band: offsets under 5 in size count as on the line.
            if (Math.Abs(v) < 5) return 0;
            else if (v < 0) return -1;
            else return 1;
        }
        private bool xiangjiao(IdenLine lx, out Point2d pt)
        {
            pt = new Point2d();
            var nor = N.Rotate90();
            double v1 = nor * (lx.SP - SP);
            double v2 = nor * (lx.EP - SP);
            int dis1 = getdist(v1);
            int dis2 = getdist(v2);

            //两个点须分别在线的两侧
            if ((!(dis1 > 0 && dis2 < 0)) && (!(dis1 < 0 && dis2 > 0)))
                return false;

            // Fraction along lx where the offset reaches zero; the signs differ, so the
            // denominator is nonzero. Example: v1 = 20 and v2 = -60 give 0.25.
            double v = v1 / (v1 - v2);

            pt = lx.SP + (lx.EP - lx.SP) * v;

            return true;
        }

        public override string ToString()
        {
            string te = ECommon.PtToString(N) + "\r";
            te += ECommon.PtToString(SP);
            te += ECommon.PtToString(EP);
            return te;
        }


        /// <summary>
        /// When line is not near parallel and one of its ends lies within 5 of this segment's line,
        /// that end is moved to 1 unit past the crossing. This happens only if this segment is not
        /// wholly on one side of line. The end with the smaller offset is the one moved.
        /// </summary>
        public void YanShenZhuLine(IdenLine line)
        {
            double t1 = N * line.N;
            if (Math.Abs(t1) > 0.97) return;
            var vn = N.Rotate90();
            double v1 = vn * (line.SP - SP);
            double v2 = vn * (line.EP - SP);
            int dis1 = getdist(v1);
            int dis2 = getdist(v2);
            if (dis1 != 0 && dis2 != 0) return;
            //还要看看相交的线是否与本线有交叉
            vn = line.N.Rotate90();
            double v3 = vn * (SP - line.SP);
            double v4 = vn * (EP - line.SP);
            dis1 = getdist(v3);
            dis2 = getdist(v4);

            if (dis1 > 0 && dis2 > 0 || dis1 < 0 && dis2 < 0) return;


            double v = v1 / (v1 - v2);

            Point2d pt = line.SP + (line.EP - line.SP) * v;

            if (Math.Abs(v1) > Math.Abs(v2))
            { line.EP = pt + line.N * 1; }
            else
            { line.SP = pt - line.N * 1; }
            line.ReSet();
        }

        /// <summary>
        /// 拿梁线与 所有非梁线 试一试 
        /// </summary>
        /// <param name="List"></param>
        /// <returns></returns>
        public IdenLine ConnZhu(List<IdenLine> List)
        {
            List<IdenLine> list = new List<IdenLine>();
            foreach (var item in List)
            {
                double l1 = item.N*  N ;
                if (Math.Abs(l1) < 0.95) continue;
                Point2d p1 = l1<0? item.EP: item.SP;
                Point2d p2 = l1<0? item.SP: item.EP;
                double t1 = N * (p1 - SP);
                double t2 = N * (p2 - SP);
                double t = Math.Max(0, t1);
                double t3 = Math.Min(Len, t2);
                if (t > t3 - 10) continue;
                item.LatelyLen = N.Rotate90() * (p1 - SP);
                list.Add(item);
            }
            IdenLine il1;
            if (list.Count == 0) il1 = null;
            else  il1 = list.OrderBy(F => Math.Abs(F.LatelyLen)).ToList()[0];
            return il1;
         }
        /// <summary>
        /// Draws the segment with a circle marking SP, both on a layer named after the colour. The
        /// two overloads differ only in the drawing target.
        /// </summary>
        public void Draw(Editor edit,System.Drawing.Color col)
        {
            var pl = new DbPolyline(new Point2d[] { SP, EP }, 30, false);
            pl.color = col;
            pl.Layer = col.ToString();
            edit.AddEntity(pl);

            var pl1 = new DbCircle(SP.To3d(), 60);
            pl1.color = col;
            pl1.Layer = col.ToString();
            edit.AddEntity(pl1);
        }        public void Draw(SnowDraw edit,System.Drawing.Color col)
        {
            var pl = new DbPolyline(new Point2d[] { SP, EP }, 30, false);
            pl.color = col;
            pl.Layer = col.ToString();
            edit.AddEntity(pl);

            var pl1 = new DbCircle(SP.To3d(), 60);
            pl1.color = col;
            pl1.Layer = col.ToString();
            edit.AddEntity(pl1);
        }








    }
}
