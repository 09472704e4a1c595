/*
 * Builds and edits a planar network of shared points and lines, starting from closed point
 * outlines, and then cuts rectangles out of it, merges overlapping networks, classifies lines
 * against other networks and picks frame lines. AddLine is the single way lines enter the network:
 * it splits the new line and any existing line where they meet, so ends are shared NPoint objects
 * whose Lower lists work as vertex degrees for RemoveLower, calcColumn and PartLine. Lines and
 * Points are changed in place throughout; join and JoinPoint consume Lines while chaining it, so
 * MergeNew copies the list first. Mp.Tag on each line is scratch space written by setTag, LiangZhu
 * and CirZhu and read by getBanLines, so the order of those calls decides what the tags mean.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Snow;
using System.Drawing;

namespace Template
{
    public class Column
    {
        /// <summary>
        /// Every distinct vertex of the network, deduplicated by AddPoint with the NPoint.TOL box
        /// test.
        /// </summary>
        public List<NPoint> Points = new List<NPoint>();
        /// <summary>
        /// Current edges; each one references two entries of Points, and a line is Separate-d
        /// whenever it is dropped so the end points' Lower counts stay in step.
        /// </summary>
        public List<NLine> Lines = new List<NLine>();
        /// <summary>
        /// Rectangular outlines found so far: the constructor's outline plus each piece calcColumn
        /// cuts off.
        /// </summary>
        public List<List<Point2d>> Zhus = new List<List<Point2d>>();
        /// <summary>
        /// Bounds of the construction outline, used as a quick reject in MergeNew and isDel.
        /// </summary>
        public Bound2d Box;
        /// <summary>
        /// Closed polyline for the Classify tests in isDel; only the constructor with isDpb true
        /// sets it.
        /// </summary>
        DbPolyline dbp = null;
        #region 从原始数据集创建列
        public Column() { }
        /// <summary>
        /// addNew may remove the repeated closing point from ps itself, so Box and Zhus are built
        /// from the trimmed list, and Zhus keeps a reference to that same list.
        /// </summary>
        public Column(List<Point2d> ps,bool isDpb=false) 
        {
            addNew(ps);
            Box = new Bound2d(ps);
            Zhus = new List<List<Point2d>> { ps };
            if (isDpb)
                dbp = new DbPolyline(ps, 1, true);
        }
        /// <summary>
        /// 根据标准柱长度拆分
        /// </summary>
        /// <param name="allCol"></param>
        public void MergeZhu(List<Column> allCol)
        {
            // Lines already covered by one of the other columns are dropped first, so each piece
            // is cut only once.
            DelSame(allCol);
            for (int i = 0; i < Lines.Count; i++)
            {
                // The list is re-sorted on every pass because AddLine appends new pieces at the
                // end.
                if (Lines != null && Lines.Count > 1)
                    Lines = (from F in Lines orderby F.Len descending select F).ToList();//按长度排序
                // With the list sorted longest first, the first line under 500 means every later
                // one is shorter as well, so the scan ends.
                if (Lines[i].Len < 500)
                    break;
                // Among the lines that are Parallel to Lines[i], the one with the smallest
                // absolute RLen is taken as its partner.
                var NLs = (from F in Lines where Lines[i].Parallel(F) orderby Math.Abs(F.RLen) select F).ToList();//获取相关长度
                if (NLs.Count == 0)
                    continue;
                // Tag is the rounded spread of the partner's Lens values; it is passed later to
                // DelSame as the length that lines must match.
                int Tag = ECommon._1(Math.Abs(NLs[0].Lens[1] - NLs[0].Lens[0]));
                var NLlist = Lines[i].ToPts(NLs[0], AddLine);
                // isDpb is true so the new piece has a polyline, which isDel needs when DelSame
                // checks lines against allCol.
                allCol.Add(new Column(NLlist, true));
                // Both lines are detached before they are removed so their end points' Lower
                // counts drop with them.
                Lines[i].Separate();
                NLs[0].Separate();
                Lines.RemoveAt(i);
                Lines.Remove(NLs[0]);
                // The two cross edges of the cut are added back so the remaining network stays
                // closed.
                AddLine(NLlist[0], NLlist[3]);
                AddLine(NLlist[1], NLlist[2]);
                // Only lines whose rounded length is within one of Tag are tested against allCol,
                // which now includes the new piece.
                DelSame(allCol, Tag);
                // The list has been reshaped and will be re-sorted, so the scan restarts at index
                // 0.
                i = -1;
            }
            // After the long pieces are removed, the remaining corners are cut into rectangles.
            GetColumnPts();
        }
        /// <summary>
        /// Drops every line that has an end with fewer than two links, i.e. a dangling edge; i--
        /// keeps the index on the element that moved into the freed slot.
        /// </summary>
        public void RemoveLower()
        {
            for (int i = 0; i < Lines.Count; i++)
            {
                if (Lines[i].SP.Lower.Count < 2 || Lines[i].EP.Lower.Count < 2)
                {
                    Lines[i].Separate();
                    Lines.RemoveAt(i--);
                }
            }
        }
        /// <summary>
        /// Merges col's outline into this network and returns a new Column for the union, or null
        /// when the bounds miss, no lines cross, no line lies on or inside the other outline, or
        /// nothing is left.
        /// </summary>
        public Column MergeNew(Column col)
        {
            // Quick bounds rejection before the pairwise line tests.
            if (!ECommon.IntersectBound(Box, col.Box))
                return null;
            List<NLine> InsertLs = new List<NLine>();
            List<NLine> DelLs = new List<NLine>();
            // DelLs collects this column's lines that cross col, InsertLs collects col's lines
            // that cross this one; IndexOf keeps each line once.
            for (int i = 0; i < Lines.Count; i++)
            {
                for (int j = 0; j < col.Lines.Count; j++)
                {
                    if (!Lines[i].IsIntersect(col.Lines[j]))
                        continue;
                    if (DelLs.IndexOf(Lines[i]) < 0) DelLs.Add(Lines[i]);
                    if (InsertLs.IndexOf(col.Lines[j]) < 0) InsertLs.Add(col.Lines[j]);
                }
            }
            if (InsertLs.Count == 0 && DelLs.Count == 0)
                return null;
            // Snapshots of both networks. The steps below add, split and remove lines in place,
            // and these copies, with each point's links, are restored when the outlines turn out
            // not to overlap.
            List<NLine> NLthis = new List<NLine>(Lines);
            List<NLine> NLcol = new List<NLine>(col.Lines);
            List<NPoint> Nthis = new List<NPoint>(Points);
            List<NPoint> Ncol = new List<NPoint>(col.Points);
            List<List<Node>> Lthis = Nthis.Select(F => new List<Node>(F.Lower)).ToList();
            List<List<Node>> Lcol = Ncol.Select(F => new List<Node>(F.Lower)).ToList();
            // Each network takes in the other's crossing lines so both are split at the shared
            // points.
            InsertLs.ForEach(F => AddLine(F.SP.Point, F.EP.Point));
            DelLs.ForEach(F => col.AddLine(F.SP.Point, F.EP.Point));
            // Dangling stubs left over by the insertion are removed, and so are repeated edges.
            RemoveLower();
            col.RemoveLower();
            RemoveSame();
            col.RemoveSame(null);
            // Each side now lists its lines that lie on the other's original edges (Tag 0) or
            // inside them (Tag 1).
            InsertLs = setTag(NLcol);
            DelLs = col.setTag(NLthis);
            // Neither outline reaches into the other, so both networks and every point's links are
            // put back from the snapshots.
            if (InsertLs.Count == 0 && DelLs.Count == 0)
            {
                Lines = NLthis;
                col.Lines = NLcol;
                Points = Nthis;
                col.Points = Ncol;
                for (int k = 0; k < Nthis.Count; k++) Nthis[k].Lower = Lthis[k];
                for (int k = 0; k < Ncol.Count; k++) Ncol[k].Lower = Lcol[k];
                return null;
            }
            // Lines of this column that fall inside col are removed. Those lying on col's boundary
            // with Tag 0 are collected in Nls when col has a matching Tag 0 line, because they may
            // still be needed after the merge.
            List<NLine> Nls = new List<NLine>();
            foreach (NLine Nl in InsertLs)
            {
                Nl.Separate();
                Lines.Remove(Nl);
                if (Nl.Mp.Tag != 0)
                    continue;
                foreach (NLine NL in DelLs)
                {
                    if (NL.Mp.Tag == 0 && Nl.IsSame(NL))
                    {
                        Nls.Add(Nl);
                        break;
                    }
                }
            }
            // col's lines inside this column are removed as well, and col's remaining lines are
            // added to Lines below.
            foreach (NLine Nl in DelLs)
            {
                Nl.Separate();
                col.Lines.Remove(Nl);
            }
            RemoveSame();
            Lines.AddRange(col.Lines);
            // Nothing survives the merge.
            if (Lines.Count == 0) return null;
            // With no shared boundary lines, the remaining lines form one loop, which JoinPoint
            // chains while merging collinear runs.
            if (Nls.Count == 0) return new Column(JoinPoint(), true);
            // join consumes Lines, so a copy is taken first to rebuild the network for the final
            // join.
            List<NLine> Nl2 = new List<NLine>(Lines);
            DbPolyline mdbp = new DbPolyline(join(), 1, true);
            foreach (NLine Nl in Nls)
            {
                // A shared edge is left out when both of its ends classify positive against the
                // merged outline; any other shared edge is put back before the final join.
                int Pos1 = mdbp.Classify(Nl.SP.Point); int Pos2 = mdbp.Classify(Nl.EP.Point);
                if (Pos1 > 0 && Pos2 > 0)
                    continue;
                Lines.Add(Nl);
            }
            Lines.AddRange(Nl2);
            return new Column(join(), true);
        }
        /// <summary>
        /// For each own line, resets Mp.Tag to -1 and JiShu to 0 and lets every line in NLS update
        /// them through SetTag. A line reaching Tag 0 is returned at once; otherwise an odd JiShu
        /// count, read as an even–odd parity test, sets Tag 1 and returns it. Any other line is not
        /// returned.
        /// </summary>
        List<NLine> setTag(List<NLine> NLS, Editor edit = null)
        {
            List<NLine> NLreturn = new List<NLine>();//记录交错边
            foreach (NLine NL in Lines)
            {
                NL.Mp.Tag = -1;
                NL.Mp.JiShu = 0;
                bool IsBanIntersect = true;//半截线默认不相交
                foreach (NLine NL2 in NLS)
                {
                    // The loop stops at the first line that brings the tag to 0, so later lines in
                    // NLS do not add to JiShu.
                    NL2.SetTag(NL);
                    if (NL.Mp.Tag == 0)
                    {
                        NLreturn.Add(NL);
                        IsBanIntersect = false;
                        break;
                    }
                }
                if (IsBanIntersect)
                {
                    int i = NL.Mp.JiShu % 2;
                    if (i == 1)
                    {
                        NL.Mp.Tag = 1;
                        NLreturn.Add(NL);
                    }
                }
            }
            return NLreturn;
        }
        /// <summary>
        /// 移除合并的相同线
        /// </summary>
        public void RemoveSame(List<NLine> ls = null)
        {
            // Compares every pair with a 0.5 tolerance and accepts either direction; the later
            // copy is detached and removed, and j-- rescans the slot it leaves.
            List<NLine> lss = Lines;
            if (ls != null)
                lss = ls;
            for (int i = 0; i < lss.Count; i++)
            {
                for (int j = i + 1; j < lss.Count; j++)
                {
                    if (ECommon.PtSame(lss[i].SP.Point, lss[j].SP.Point, 0.5) &&
                        ECommon.PtSame(lss[i].EP.Point, lss[j].EP.Point, 0.5) ||
                        ECommon.PtSame(lss[i].SP.Point, lss[j].EP.Point, 0.5) &&
                        ECommon.PtSame(lss[i].EP.Point, lss[j].SP.Point, 0.5))
                    {
                        lss[j].Separate();
                        lss.RemoveAt(j--);
                    }
                }
            }
        }
        /// <summary>
        /// 将线圈串联为一条封闭曲线
        /// </summary>
        /// <returns></returns>
        public List<Point2d> join()
        {
            // Chains lines into a point list from Lines[0], taking ends within 3 units and growing
            // at either end; each joined line is removed and the scan restarts. For a square AB,
            // BC, CD, DA this gives D, A, B, C, D, so a closed loop repeats its first point at the
            // end. Lines that never join stay in Lines.
            Point2d SP = Lines[0].SP.Point;
            Point2d EP = Lines[0].EP.Point;
            List<Point2d> Pts = new List<Point2d> { SP, EP };
            Lines.RemoveAt(0);
            for (int i = 0; i < Lines.Count; i++)
            {
                bool IsJoin = false;
                Point2d sp = Lines[i].SP.Point;
                Point2d ep = Lines[i].EP.Point;
                if (ECommon.PtSame(SP, sp, 3))
                {
                    SP = ep;
                    Pts.Insert(0, SP);
                    IsJoin = true;
                }
                else if (ECommon.PtSame(SP, ep, 3))
                {
                    SP = sp;
                    Pts.Insert(0, SP);
                    IsJoin = true;
                }
                else if (ECommon.PtSame(EP, sp, 3))
                {
                    EP = ep;
                    Pts.Add(EP);
                    IsJoin = true;
                }
                else if (ECommon.PtSame(EP, ep, 3))
                {
                    EP = sp;
                    Pts.Add(EP);
                    IsJoin = true;
                }
                // After a join, the free ends have changed, so the scan starts again from the
                // first remaining line.
                if (IsJoin)
                {
                    Lines.RemoveAt(i);
                    i = -1;
                }
            }
            return Pts;
        }
        /// <summary>
        /// 添加之前的点合并的处理方式
        /// </summary>
        /// <returns></returns>
        public List<Point2d> JoinPoint()
        {
            // Works like join but keeps a direction for each end (SN, EN): a line that continues
            // within |dot| > 0.998 of that direction moves the end point instead of adding one, so
            // collinear pieces become one edge. The end side is tested before the start side.
            Point2d SP = Lines[0].SP.Point;
            Point2d EP = Lines[0].EP.Point;
            List<Point2d> Pts = new List<Point2d> { SP, EP };
            Vector2d SN = Lines[0].N; Vector2d EN = Lines[0].N;
            Lines.RemoveAt(0);
            Action<Point2d, Vector2d> AddBefore = (p, v) =>
            {
                SP = p;
                if (Math.Abs(SN * v) > 0.998)
                    Pts[0] = SP;
                else
                {
                    SN = v;
                    Pts.Insert(0, SP);
                }
            };
            Action<Point2d, Vector2d> AddAfter = (p, v) =>
            {
                EP = p;
                if (Math.Abs(EN * v) > 0.998)
                    Pts[Pts.Count - 1] = EP;
                else
                {
                    EN = v;
                    Pts.Add(EP);
                }
            };
            for (int i = 0; i < Lines.Count; i++)
            {
                bool IsJoin = false;
                Point2d sp = Lines[i].SP.Point;
                Point2d ep = Lines[i].EP.Point;
                if (ECommon.PtSame(EP, sp, 3))
                {
                    AddAfter(ep, Lines[i].N);
                    IsJoin = true;
                }
                else if (ECommon.PtSame(EP, ep, 3))
                {
                    AddAfter(sp, Lines[i].N);
                    IsJoin = true;
                }
                else if (ECommon.PtSame(SP, ep, 3))
                {
                    AddBefore(sp, Lines[i].N);
                    IsJoin = true;
                }
                else if (ECommon.PtSame(SP, sp, 3))
                {
                    AddBefore(ep, Lines[i].N);
                    IsJoin = true;
                }
                if (IsJoin)
                {
                    Lines.RemoveAt(i);
                    i = -1;
                    continue;
                }               
            }
            // Two points or fewer cannot form an outline, so the list is returned as it is.
            if (Pts.Count < 3)
                return Pts;
            //去除共线部分
            if (ECommon.PtSame(Pts[0], Pts.Last(), 1))
                Pts.RemoveAt(0);
            // When the closing point repeats the first one, it is dropped; then a first point that
            // lies on a straight run between the last point and Pts[1] is removed.
            Vector2d nvF = (Pts[0] - Pts[1]).Normal();
            Vector2d nvR = (Pts.Last() - Pts[0]).Normal();
            if (Math.Abs(nvF * nvR) > 0.998)
                Pts.RemoveAt(0);
            // The same test is made at the tail, using the direction nvR taken before any front
            // removal.
            nvF = (Pts[Pts.Count - 2] - Pts.Last()).Normal();
            if (Math.Abs(nvF * nvR) > 0.998)
                Pts.RemoveAt(Pts.Count - 1);
            return Pts;
        }
        #endregion
        #region 添加线生成二分网格
        /// <summary>
        /// Rebuilds Points and Lines from a point ring. When the last point lies within 2 units of
        /// the first, the first one is removed from the caller's list, and the loop then adds each
        /// consecutive edge plus the closing edge from the last point back to ps[0].
        /// </summary>
        void addNew(List<Point2d> ps, bool isa = false)
        {
            Points = new List<NPoint>();
            Lines = new List<NLine>();
            if (ECommon.PtSame(ps[0], ps.Last(), 2))
                ps.RemoveAt(0);
            Point2d p = ps[0];
            for (int i = 1; i < ps.Count; i++)
            {
                Point2d p2 = ps[i];
                AddLine(p, p2);
                // The closing edge is added when the loop reaches the last point.
                if (i == ps.Count - 1)
                {
                    AddLine(p2, ps[0]);
                    break;
                }
                p = p2;
            }
            // With isa set, the closing edge is added once more.
            if (isa)
                AddLine(ps.Last(), ps[0]);
        }
        #region 处理圈线断开的网格
        /// <summary>
        /// Finds a point where three lines meet, walks one loop from there with getNl, rebuilds
        /// this network from what remains with join, and returns the walked loop as a new Column;
        /// null when no such point exists.
        /// </summary>
        public Column PartLine(List<Point2d> OPts)
        {
            // Only lines with an end of degree 3 can start the split.
            List<NLine> NLS = (from F in Lines where F.SP.Lower.Count == 3 || F.EP.Lower.Count == 3 select F).ToList();
            if (NLS.Count == 0)
                return null;
            // The walk starts at whichever end of the chosen line has three links.
            NPoint Np = NLS[0].SP;
            if (Np.Lower.Count < 3)
                Np = NLS[0].EP;
            NLS = getNl(Np, NLS[0], OPts);
            addNew(join());
            Column col = new Column();
            NLS.ForEach(F => col.AddLine(F.SP.Point, F.EP.Point));
            return col;
        }
        /// <summary>
        /// Walks from Np along touching lines not yet taken, and returns the loop it traces back to
        /// Np, starting with NL. Points within 0.1 of an OPts point count as lying on the original
        /// outline.
        /// </summary>
        List<NLine> getNl(NPoint Np, NLine NL, List<Point2d> OPts)
        {
            List<NLine> NLS = new List<NLine> { NL };
            NPoint np = Np;
            bool Old = false;
            bool mainline = true;
            for (int i = 0; i < Lines.Count; i++)
            {
                NLine nl = Lines[i];
                if (!nl.EqualPt(np) || NLS.IndexOf(nl) > -1)
                    continue;
                // EqualP gives the next point of the walk for the matched line.
                NPoint np1 = nl.EqualP(np);
                // Until the first step is taken, lines leading to a point on the original outline
                // are skipped, so the walk leaves along an inner line.
                if (mainline)
                {
                    List<Point2d> PS = (from F in OPts where ECommon.PtSame(F, np1.Point, 0.1) select F).ToList();
                    if (PS.Count > 0)
                        continue; //第一次遇到非主线
                    mainline = false;
                }
                NLS.Add(nl);
                np = np1;
                //判断重叠部分
                List<Point2d> ps = (from F in OPts where ECommon.PtSame(F, np.Point, 0.1) select F).ToList();
                // A line is also removed from Lines when the previous point lay on the outline;
                // Old carries that state from step to step.
                bool Old2 = ps.Count > 0;
                if (Old2 || Old)
                {
                    Lines.RemoveAt(i);
                }
                Old = Old2;
                // The loop is closed once the walk comes back to the start point.
                if (np.Equals(Np))
                {
                    // On closing, NL is taken out of the result when it is not the last line
                    // added, or when its EP has three links.
                    if (!NL.Equals(NLS[NLS.Count - 1]) || NL.EP.Lower.Count == 3 && NL.EP.Lower.Count == 3)
                        NLS.Remove(NL);
                    break;
                }
                // The walk goes on from the new point, so the scan restarts from index 0.
                i = -1;
            }
            return NLS;
        }

        #endregion
        /// <summary>
        /// 添加点（添加相同的点返回同一个点）
        /// </summary>
        /// <param name="pt"></param>
        /// <returns></returns>
        NPoint AddPoint(Point2d pt)
        {
            // Returns the existing point within NPoint.TOL on both axes when there is one, so
            // lines meeting there share a single NPoint.
            for (int i = 0; i < Points.Count; i++)
            {
                if (EqualPoint(pt, Points[i].Point))
                    return Points[i];
            }
            NPoint Np = new NPoint(pt);
            Points.Add(Np);
            return Np;
        }
        /// <summary>
        /// Looks up a point with the same tolerance as AddPoint, but never adds one; null when
        /// nothing matches.
        /// </summary>
        NPoint getPoint(Point2d pt)
        {
            for (int i = 0; i < Points.Count; i++)
            {
                if (EqualPoint(pt, Points[i].Point))
                    return Points[i];
            }
            return null;
        }
        bool EqualPoint(Point2d sp, Point2d ep)
        {
            Vector2d vec = ep - sp;
            // This is a square box test on each axis, not a distance test.
            if (Math.Abs(vec.X) < NPoint.TOL && Math.Abs(vec.Y) < NPoint.TOL)
                return true;
            return false;
        }
        /// <summary>
        /// 添加新的直线，需要拆分原有的线
        /// </summary>
        /// <param name="sp">添加直线的起点</param>
        /// <param name="ep">添加直线的终点</param>
        public void AddLine(Point2d sp, Point2d ep)
        {
            // Lines shorter than the point tolerance are ignored.
            if (EqualPoint(sp, ep))
                return;
            NPoint SP = AddPoint(sp);
            NPoint EP = AddPoint(ep);
            NLine nl = new NLine(SP, EP);
            var rect = nl.Bound;
            Point2d pt = new Point2d();
            // Each existing line whose bounds overlap the new line's bounds is tested for an
            // intersection; Num tells which case applies.
            for (int i = 0; i < Lines.Count; i++)
            {
                NLine NL = Lines[i];
                if (!ECommon.IntersectBound(rect, NL.Bound))
                    continue;
                int Num = NL.Intersect(nl, ref pt);
                if (Num == 0)
                    continue;
                NPoint pos = AddPoint(pt);
                // Both lines are cut at pt: the existing line is replaced by its two halves, and
                // the new line is re-added as sp–pt and pt–ep, each half going through this same
                // loop so later crossings are split too.
                if (Num == 1)//首尾相交
                {
                    NL.Separate();
                    nl.Separate();
                    Lines[i] = new NLine(NL.SP, pos);
                    Lines.Add(new NLine(pos, NL.EP));
                    AddLine(sp, pt);
                    AddLine(pt, ep);
                    return;
                }
                // Only the new line is cut; its two halves are re-added recursively.
                if (Num == 2)//线的内部相交
                {
                    nl.Separate();
                    AddLine(sp, pt);
                    AddLine(pt, ep);
                    return;
                }
                // The existing line is split at pos, SetDit is called on the new line, and the
                // scan goes on to the merge step below.
                if (Num == 3)//重合
                {
                    NL.Separate();
                    Lines[i] = new NLine(NL.SP, pos);
                    Lines.Add(new NLine(pos, NL.EP));
                    nl.SetDit();
                }
            }
            // Existing lines that Coincide with the new one are merged with it instead of
            // overlapping.
            List<NLine> Nll = (from k in Lines where ECommon.IntersectBound(rect, k.Bound) && nl.Coincide(k) select k).ToList();
            if (Nll.Count == 0)
            {
                Lines.Add(nl);
            }
            else
            {
                // All end points of the overlapping lines and of the new line are deduplicated,
                // ordered by Dit, and joined pairwise, so the overlap turns into one chain of
                // adjacent edges.
                nl.Separate();
                List<NPoint> KeyPts = new List<NPoint> { nl.SP, nl.EP };
                for (int i = 0; i < Nll.Count; i++)
                {
                    Lines.Remove(Nll[i]);
                    Nll[i].Separate();
                    KeyPts.Add(Nll[i].SP);
                    KeyPts.Add(Nll[i].EP);
                }
                NPoint[] KeyPts2 = SnowTool.Distinct<NPoint>(KeyPts, (NPoint p1, NPoint p2) => p1.Equals(p2));
                SnowTool.Sort<NPoint>(KeyPts2, (NPoint p1, NPoint p2) => p1.Dit > p2.Dit);
                for (int i = 0; i < KeyPts2.Length - 1; i++)
                {
                    Lines.Add(new NLine(KeyPts2[i], KeyPts2[i + 1]));
                }
            }
        }
        #endregion
        #region 查找柱网格
        /// <summary>
        /// Each point with exactly two lines is tried as a corner for calcColumn; after a
        /// successful cut the network has changed, so the scan restarts.
        /// </summary>
        void GetColumnPts()
        {
            for (int i = 0; i < Points.Count; i++)
            {
                if (Points[i].Lower.Count != 2)
                    continue;
                List<NLine> Nls = getNls(Points[i], 2);//获取关联的线
                if (Nls.Count != 2)
                    continue;
                if (calcColumn(Points[i], Nls))
                {
                    i = -1;
                    continue;
                }
            }
        }
        /// <summary>
        /// Collects the lines touching Np, stopping after Num of them when Num is not -1.
        /// </summary>
        List<NLine> getNls(NPoint Np, int Num = -1)
        {
            List<NLine> Nls = new List<NLine>();
            for (int i = 0; i < Lines.Count; i++)
            {
                if (i == -1)
                    continue;
                if (i >= Lines.Count)
                    break;
                if (Lines[i].EqualPt(Np))
                    Nls.Add(Lines[i]);
                if (Num != -1 && Nls.Count == Num)
                    break;
            }
            return Nls;
        }
        /// <summary>
        /// 计算是否能围成柱
        /// </summary>
        /// <param name="Np">中心点</param>
        /// <param name="Nls">相连接的线</param>
        /// <returns></returns>
        bool calcColumn(NPoint Np, List<NLine> Nls, bool IsR = false)
        {
            // Tries to cut a rectangle at corner Np. Parallel pairs are skipped, and Nls[0] must
            // lead to another degree-2 point np11. When a third line at np11 lies on the same side
            // of Nls[0] as Nls[1], the two legs and Nls[0] form a U, and its width is the shorter
            // leg. Otherwise the two lines are swapped and tried once more, with IsR marking that
            // retry.
            if (Math.Abs(Nls[0].N * Nls[1].N) > 0.998)//平行跳过
                return false;
            // If the far end of Nls[0] is not a degree-2 point, the pair is swapped; when neither
            // order works there is no corner.
            NPoint np11 = Nls[0].EqualP(Np);
            if (np11.Lower.Count != 2)
                Nls.Reverse();
            np11 = Nls[0].EqualP(Np);
            if (np11.Lower.Count != 2)
                return false;
            NLine nl2 = Nls[1];
            // Pos is the side of Nls[0] on which Nls[1] leaves the corner.
            int Pos = Nls[0].PtPosition(nl2.EqualP(Np), Np);//正负位置
            // N is reversed when Np is Nls[1]'s EP, so nv points from the corner along Nls[1].
            Vector2d nv = Nls[1].N;
            if (Nls[1].EP.Equals(Np))
                nv = nv.R();
            // At np11, the line other than Nls[0] is the second leg; a single line there means a
            // dead end.
            List<NLine> Nls2 = getNls(np11);
            if (Nls2.Count == 1)
                return false;
            Nls2.Remove(Nls[0]);
            // When the next line at np11 is collinear with Nls[0], the corner is tried the other
            // way round.
            if (!IsR && Math.Abs(Nls[0].N * Nls2[0].N) > 0.998)
            {
                Nls.Reverse();
                return calcColumn(Np, Nls, true);
            }
            foreach (NLine Nl in Nls2)
            {
                if (Math.Abs(Nls[0].N * Nl.N) > 0.998) continue;
                int pos = Nls[0].PtPosition(Nl.EqualP(np11), np11);//正负位置
                if (pos == 0) continue;
                // Example with a unit nv of (0,1): Nls[0] from (0,0) to (600,0) with legs of 400
                // and 500 on the same side gives dit 400 and the piece (0,400), (0,0), (600,0),
                // (600,400).
                if (Pos == pos)
                {
                    double dit = Math.Min(Nls[1].Len, Nl.Len);
                    Point2d pt1 = Nls[0].SP.Point + nv * dit;
                    Point2d pt2 = Nls[0].EP.Point + nv * dit;
                    Zhus.Add(new List<Point2d> { pt1, Nls[0].SP.Point, Nls[0].EP.Point, pt2 });
                    // AddLine cuts the legs where the new closing line meets them, so the next
                    // step removes only the parts below it.
                    AddLine(pt1, pt2);
                    Lines.Remove(Nls[0]);
                    // Drops the cut base and every line touching its two ends, then the two end
                    // points.
                    Separate(Nls[0]);
                    return true;
                }
            }
            if (!IsR)
            {
                Nls.Reverse();
                return calcColumn(Np, Nls, true);
            }
            return false;
        }

        /// <summary>
        /// Removes every line touching either end of nl, detaching each one, and then the two end
        /// points from Points.
        /// </summary>
        void Separate(NLine nl)
        {
            for (int i = 0; i < Lines.Count; i++)
            {
                NLine Nl = Lines[i];
                if (Nl.EqualPt(nl.SP) || Nl.EqualPt(nl.EP))
                {
                    Nl.Separate();
                    Lines.RemoveAt(i--);
                    continue;
                }
            }
            Points.Remove(nl.SP);
            Points.Remove(nl.EP);
        }
        #endregion
        #region 合并含有相同的子段的网格(移除已合并的线)
        /// <summary>
        /// 检查另一网格的线是否都已被本网格包含
        /// </summary>
        /// <param name="col"></param>
        /// <returns>是否已经有相同的网格</returns>
        public bool IsSame(Column col)
        {
            // True when each of col's lines is covered by this column according to isDel; an empty
            // col gives true.
            int Num = 0;
            for (int i = 0; i < col.Lines.Count; i++)
            {
                if (isDel(col.Lines[i]))
                    Num++;
            }
            return Num == col.Lines.Count;
        }
        bool isSame(NLine nl, List<NLine> NLS = null)
        {
            if (NLS == null)
                NLS = Lines;
            for (int i = 0; i < NLS.Count; i++)
            {
                if (nl.IsSame(Lines[i]))
                    return true;
            }
            return false;
        }
        /// <summary>
        /// A line counts as covered when its bounds meet Box and it either matches an existing line
        /// or both of its ends classify positive against dbp.
        /// </summary>
        bool isDel(NLine nl)
        {
            if (!ECommon.IntersectBound(Box, nl.Bound))
                return false;
            if (isSame(nl))
                return true;
            int Pos1 = dbp.Classify(nl.SP.Point);
            int Pos2 = dbp.Classify(nl.EP.Point);
            if (Pos1 > 0 && Pos2 > 0)
                return true;
            return false;
        }
        /// <summary>
        /// 去除重复的线
        /// </summary>
        /// <param name="colList">用来去比较的网格</param>
        /// <param name="len">标准长度（移除非标准长度段的最外层线）</param>
        public void DelSame(List<Column> colList, int len = -1)
        {
            // When len is positive, only lines whose rounded length is within one of it are
            // tested; e.g. len 300 checks lengths 299 to 301.
            for (int i = 0; i < Lines.Count; i++)
            {
                NLine NL = Lines[i];
                if (len > 0)
                {
                    int Num = ECommon._1(NL.Len);
                    if (Num < len - 1 || Num > len + 1)
                        continue;
                }
                for (int j = 0; j < colList.Count; j++)
                {
                    Column col = colList[j];
                    // The first column that covers the line removes it, together with any end
                    // point left with no links.
                    if (col.isDel(NL))
                    {
                        NL.Separate();
                        if (NL.SP.Lower.Count == 0)
                            Points.Remove(NL.SP);
                        if (NL.EP.Lower.Count == 0)
                            Points.Remove(NL.EP);
                        Lines.RemoveAt(i--);
                        break;
                    }
                }
            }
        }
        #endregion
        #region 描述柱，梁的关系
        /// <summary>
        /// 遍历最外框跳出交点生成的线，判断线的属性
        /// </summary>
        /// <param name="liang"></param>
        /// <param name="zhu"></param>
        /// <param name="edit"></param>
        public void LiangZhu(Column liang, Column zhu, Editor edit)
        {
            // Keeps only the lines that lie on or inside both the liang and zhu networks, then
            // gives each a Tag from 0 to 5 by how it lines up with them. With fewer than three
            // such lines, Lines is set to null. Points is set to null in both cases.
            List<NLine> El = new List<NLine>();//用来搜索线的集合
            El = setTag(liang.Lines);
            // The second setTag call resets every tag, so El and El2 serve only as membership
            // lists here.
            List<NLine> El2 = setTag(zhu.Lines);
            #region 标记分类线
            List<NLine> LList = new List<NLine>();
            El.ForEach(F =>
            {
                if (El2.IndexOf(F) > -1)
                    LList.Add(F);
            });
            Points = null;
            if (LList.Count < 3)
            {
                Lines = null;
                return;
            }
            // Lines at indexes 0 and 2 of liang are the reference lines, so liang needs at least
            // three lines; a ParalBan match with either one gives Tag 0, and any other line keeps
            // 5.
            El = new List<NLine> { liang.Lines[0], liang.Lines[2] };
            foreach (NLine NL in LList)
            {
                NL.Mp.Tag = 5;
                foreach (NLine NL2 in El)
                {
                    if (NL2.ParalBan(NL))
                    {
                        NL.Mp.Tag = 0;
                    }
                }
            }
            foreach (NLine NL in LList)
            {
                foreach (NLine NL2 in zhu.Lines)
                {
                    // A close match to a zhu line (tolerance 5) gives Tag 1; a ParalBan match
                    // gives 2, raised to 4 when some liang line is also ParalBan with it.
                    if (NL.IsSame(NL2, 5))
                    {
                        NL.Mp.Tag = 1;
                        break;
                    }
                    if (NL2.ParalBan(NL))
                    {
                        NL.Mp.Tag = 2;
                        foreach (var NL3 in liang.Lines)
                        {
                            if (NL3.ParalBan(NL))
                            {
                                NL.Mp.Tag = 4; //此线既与梁相关也能与主线对准
                                break;
                            }
                        }
                        break;
                    }
                }
            }
            // Lines still untagged by zhu get Tag 3 when both of their ends are points of zhu
            // within 2 units.
            foreach (NLine NL in LList)
            {
                if (NL.Mp.Tag == 1 || NL.Mp.Tag == 2 || NL.Mp.Tag == 4)
                    continue;
                foreach (NLine NL2 in zhu.Lines)
                {
                    if (zhu.isInPt(NL.SP) && zhu.isInPt(NL.EP))
                    {
                        NL.Mp.Tag = 3;
                    }
                }
            }
            Lines = (from F in LList select F).ToList();
            #endregion
        }
        /// <summary>
        /// Distance tolerance here is 2, unlike the box test of EqualPoint.
        /// </summary>
        bool isInPt(NPoint np)
        {
            foreach (NPoint p in Points)
            {
                if (ECommon.PtSame(p.Point, np.Point, 2))
                    return true;
            }
            return false;
        }
        /// <summary>
        /// Keeps in zhu only the lines of this network that lie on or inside zhu, dropping the ones
        /// shared with cir that have no ParalBan match in cir; false when cir and zhu share no
        /// line.
        /// </summary>
        public bool CirZhu(Column cir, Column zhu, SnowDraw draw)
        {
            List<NLine> El = new List<NLine>();//用来搜索线的集合
            List<NLine> El2 = new List<NLine>();//保存找到的线
            El = setTag(cir.Lines);
            El2 = setTag(zhu.Lines);
            List<NLine> El3 = new List<NLine>();
            // El3 gets the lines found by both setTag calls, and El is cut down to the same set.
            for (int i = 0; i < El.Count; i++)
            {
                NLine nl = El[i];
                if (El2.IndexOf(nl) > -1)
                    El3.Add(nl);
                else
                    El.RemoveAt(i--);//移除不共用线
            }
            if (El.Count == 0)
                return false;
            for (int i = 0; i < El3.Count; i++)
            {
                bool IsR = true;
                foreach (NLine nl in cir.Lines)
                {
                    if (nl.ParalBan(El3[i]))
                    {
                        IsR = false;
                        break;
                    }
                }
                if (IsR)
                {
                    El2.Remove(El3[i]);
                }
            }
            // zhu's own lines are replaced by line objects of this network.
            zhu.Lines = El2.ToList();
            return true;
        }
        #endregion
        #region 间接支撑筏板生成函数
        /// <summary>
        /// 根据梁柱的图层并进行删除相同的操作
        /// </summary>
        /// <param name="ListSL">柱图层集合</param>
        public void BanStep1(List<SegmentLine2d> ListSL)
        {
            // Segments become standalone NLines with fresh points, used only for ParalBan tests
            // and never added to the network.
            var NLS1 = (from F in ListSL select new NLine(new NPoint(F.StartPoint), new NPoint(F.EndPoint))).ToList();
            for (int i = 0; i < Lines.Count; i++)
            {
                int Num = 0;
                foreach (NLine NL in NLS1)
                {
                    if (NL.ParalBan(Lines[i]))
                    {
                        Num++;//存在梁相似相交或柱相似相交时统计数量
                    }
                    // A line is removed as soon as a second segment is ParalBan with it.
                    if (Num > 1)
                    {
                        Lines.RemoveAt(i--);
                        break;
                    }
                }
            }
        }
        public void BanStep2()
        {
            for (int i = 0; i < Lines.Count; i++)
            {
                for (int k = i + 1; k < Lines.Count; k++)
                {
                    if (i == k)
                        continue;
                    // When HeBingBan reports true for the pair, Lines[k] is dropped, Lines[i] is
                    // kept, and the inner scan starts over.
                    if (Lines[i].HeBingBan(Lines[k]))
                    {
                        Lines.RemoveAt(k);
                        // After a restart, k can be below i; removing such an entry shifts
                        // Lines[i] down by one, so i follows it.
                        if (k < i) i--;
                        k = -1;
                    }
                }
            }
        }
        #region 根据独塔获取最外边框
        /// <summary>
        /// 获取最外边框
        /// </summary>
        /// <param name="P"></param>
        /// <param name="edit"></param>
        /// <returns>所获取的边框及筏板线</returns>
        public List<List<NLine>> MergeNewBan(Point2d P, Editor edit)
        {
            // Finds up to four frame lines around P with getMust, then adds every other line lying
            // inside their box after FangDa(10); returns the frame lines and that larger set, or
            // null with fewer than four frame lines.
            List<Point2d> Pts = new List<Point2d>();
            List<NLine> xiangjiao = getMust(P, Vector2d.YAxis, Pts, edit);
            if (xiangjiao.Count < 4)
                return null;
            #region 根据最外面一圈计算边框外边的筏板线
            BanBox box = new BanBox(Pts);
            box.FangDa(10);
            List<NLine> FB = new List<NLine>();
            FB.AddRange(xiangjiao);
            banStep1(box, FB);
            return new List<List<NLine>> { xiangjiao, FB };
            #endregion
        }
        /// <summary>
        /// Sorts the lines into those IsIntersect reports along Vec from P and those along Vec
        /// turned by 90 degrees, a line going to the first group only. With isXh, it first realigns
        /// Vec to the longest line of the first group once, unless that line's N already has dot
        /// &gt; 0.998 with Vec (sign included). Each group then gives up to two lines through
        /// getBanLines, whose end points are added to Pts.
        /// </summary>
        List<NLine> getMust(Point2d P, Vector2d Vec, List<Point2d> Pts, Editor edit, bool isXh = true)
        {
            List<NLine> NLpan = new List<NLine>();//正面线
            List<NLine> NLlian = new List<NLine>();//反面线
            Vector2d VecR = Vec.Rotate90();
            foreach (NLine nl in Lines)
            {
                if (nl.IsIntersect(P, Vec))
                {
                    NLpan.Add(nl);
                    continue;
                }
                if (nl.IsIntersect(P, VecR))
                {
                    NLlian.Add(nl);
                    continue;
                }
            }      
            if (isXh)//很多时候首线并不是我们想要的线
            {
                NLine NrMax = (from F in NLpan orderby F.Len descending select F).FirstOrDefault();
                var nls = (from F in NLpan where F.Len > NrMax.Len select F).ToList();
                if (nls.Count > 0) NrMax = nls[0];
                // The retry passes isXh false, so it happens at most once, and it runs before
                // anything is added to Pts.
                if (NrMax != null && !(NrMax.N * Vec > 0.998))
                    return getMust(P, NrMax.N, Pts, edit, isXh: false);
            }
            List<NLine> mustNL = new List<NLine>();
            // The colour argument is not read; only the points and the line are recorded.
            Action<NLine, Color> addL = (nl, cl) =>
            {
                Pts.Add(nl.SP.Point);
                Pts.Add(nl.EP.Point);
                mustNL.Add(nl);
            };
            if (NLpan.Count > 0)
            {
                NLine[] ls = getBanLines(NLpan);
                if (ls != null)
                {
                    if (ls[0] != null) addL(ls[0], Color.Magenta);
                    if (ls[1] != null) addL(ls[1], Color.Magenta);
                }
            }
            if (NLlian.Count > 0)
            {
                NLine[] ls = getBanLines(NLlian);
                if (ls != null)
                {
                    if (ls[0] != null) addL(ls[0], Color.Blue);
                    if (ls[1] != null) addL(ls[1], Color.Blue);
                }
            }
            return mustNL;
        }
        /// <summary>
        /// Adds to nls each line not already in it whose two ends pass box.InSide.
        /// </summary>
        void banStep1(BanBox box, List<NLine> nls)
        {
            Lines.ForEach(F =>
            {
                if (nls.IndexOf(F) < 0)
                {
                    if (box.InSide(F.SP.Point, F.EP.Point))
                    {
                        nls.Add(F);
                    }
                }
            });
        }
        /// <summary>
        /// 展开线集合时获取的结果有一定的误差，根据Tag标记获取最外面一圈的结果
        /// </summary>
        /// <param name="NLS"></param>
        /// <returns></returns>
        NLine[] getBanLines(List<NLine> NLS)
        {
            // Returns two slots: [0] holds the line with the smallest non-negative Tag and [1] the
            // line with the largest negative Tag, so each side gets the tag closest to zero. With
            // tags 3, -2, 1, -5 the result is the lines tagged 1 and -2. A slot stays null when
            // its side has no line; null is returned for an empty or null list.
            if (NLS == null || NLS.Count < 1)
                return null;
            NLine[] NLSs = new NLine[2];
            foreach (NLine nl in NLS)
            {
                if (nl.Mp.Tag >= 0)
                {
                    if (NLSs[0] == null)
                        NLSs[0] = nl;
                    else
                        NLSs[0] = NLSs[0].Mp.Tag > nl.Mp.Tag ? nl : NLSs[0];
                    continue;
                }
                if (NLSs[1] == null)
                    NLSs[1] = nl;
                else
                    NLSs[1] = NLSs[1].Mp.Tag < nl.Mp.Tag ? nl : NLSs[1];
            }
            return NLSs;
        }
        /// <summary>
        /// 线集合合并连接成一条边框
        /// </summary>
        /// <param name="ls"></param>
        public List<Point2d> MergePoint(List<NLine> ls, Editor edit = null)
        {
            // Chains the lines forward from ls[0] only, taking ends within 5 units and merging
            // pieces with |dot| > 0.996 into one edge, and consumes ls as it goes. Lines AB, BC,
            // CD, DA give A, B, C, D, A, then B, C, D, A after the first point is dropped.
            RemoveSame(ls);
            Point2d Ept = ls[0].EP.Point;
            List<Point2d> Pt = new List<Point2d> { ls[0].SP.Point, Ept };
            Vector2d Ev = ls[0].N;
            ls.RemoveAt(0);
            for (int i = 0; i < ls.Count ; i++)
            {
                bool IsJoin = false;
                Point2d sp = ls[i].SP.Point;
                Point2d ep = ls[i].EP.Point;
                Vector2d nv = ls[i].N;
                if (ECommon.PtSame(Ept, sp, 5))
                {
                    Ept = ep;
                    if (Math.Abs(Ev * nv) > 0.996)
                        Pt[Pt.Count - 1] = Ept;
                    else
                    {
                        Pt.Add(Ept);
                        Ev = nv;
                    }
                    IsJoin = true;
                }
                else if (ECommon.PtSame(Ept, ep, 5))
                {
                    Ept = sp;
                    if (Math.Abs(Ev * nv) > 0.996)
                        Pt[Pt.Count - 1] = Ept;
                    else
                    {
                        Pt.Add(Ept);
                        Ev = nv;
                    }                   
                    IsJoin = true;
                }
                if (IsJoin)
                {
                    ls.RemoveAt(i);
                    i = -1;
                }
            }
            // A chain of fewer than three points is discarded and the search starts again from the
            // remaining lines.
            if(Pt.Count<3 && ls.Count>0)
            {
                return MergePoint(ls, edit);
            }
            // An open chain with lines left over is also discarded for a fresh start.
            if (ls.Count > 0 && !ECommon.PtSame(Pt[0], Pt.Last(), 1))
                return MergePoint(ls, edit);
            // The closing test uses a 1-unit tolerance, tighter than the 5 units used for joining.
            if (!ECommon.PtSame(Pt[0], Pt.Last(), 1))//转为封闭边框
                return null;
            // The first point repeats the last one in a closed chain, so it is removed.
            Pt.RemoveAt(0);
            return Pt;
        }
        #endregion
        #endregion
    }
}
