/*
 * Groups parallel segments that share a direction N and a reference point JP, and pairs one group
 * with another parallel group to turn their overlapping stretches into KBox strips placed midway
 * between the two. isBrother cuts the consumed stretches out of both groups' LS lists as it goes,
 * so the groups change with every call. HeArcLiang is a separate static routine: it takes arcs
 * largest radius first, finds each one's partner through GetLiang, gathers close-centred arcs of
 * similar radii, and collects matched outer and inner arcs into HuLiang objects.
 */
using Snow;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Template
{
    public class HeLiang
    {
        //向量 逆时针的 
        public Vector2d N;
        /// <summary>
        /// Start of the first segment; perpendicular spacing to another group is measured from this
        /// point.
        /// </summary>
        public Point2d JP;
        /// <summary>
        /// Segments of this group; isBrother shortens, splits and removes entries as overlaps are
        /// consumed.
        /// </summary>
        public List<IdenLine> LS = new List<IdenLine>();

        public HeLiang(IdenLine Line)
        {
            // When Geometry.Reading returns -1 the caller's line is reversed in place, so N and JP
            // below come from the flipped segment.
            if (Geometry.Reading(Line.N) == -1) { Line.Reverse(); }
            N = Line.N;
            JP = Line.SP;
            LS.Add(Line);
        }
        /// <summary>
        /// 是否平行
        /// </summary>
        /// <param name="lx"></param>
        /// <returns></returns>
        public bool isParallel(HeLiang lx)
        {
            // With unit directions a threshold of 0.9998 allows about 1.1 degrees, and the
            // absolute value makes opposite directions count as parallel.
            return Math.Abs(lx.N * N) > 0.9998;
        }

        /// <summary>
        /// Cuts the stretch from p1 to p2, projected on n, out of ll and returns what is left, with
        /// a tolerance of 1 at each end. Example: ll is 100 long and the cut spans 30..60, so t3 =
        /// 99 and the result is [0..30] and [60..100]. A cut of 0..60 keeps only [60..100], and a
        /// cut covering 0..100 returns null. A bound landing exactly on 1 or on t3 also falls
        /// through to the final null.
        /// </summary>
        private IdenLine[] FenLine(IdenLine ll, Vector2d n, Point2d p1, Point2d p2)
        {

            double t1 = n * (p1 - ll.SP);
            double t2 = n * (p2 - ll.SP);
            double t;
            if (t1 > t2)
            {
                t = t1; t1 = t2; t2 = t;
            }
            double we = 1;
            double t3 = Math.Abs(n * ll.Vector()) - we;

            if (t1 < we && t2 > t3)
            {
                return null;
            }

            if (t1 > we && t2 < t3)
            {
                IdenLine[] li = new IdenLine[2];
                li[0] = new IdenLine(ll.SP, ll.SP + n * t1);
                li[1] = new IdenLine(ll.SP + n * t2, ll.EP);
                return li;
            }
            else if (t1 < we)
            {
                IdenLine[] li = new IdenLine[1];
                li[0] = new IdenLine(ll.SP + n * t2, ll.EP);
                return li;
            }
            else if (t2 > t3)
            {
                IdenLine[] li = new IdenLine[1];
                li[0] = new IdenLine(ll.SP, ll.SP + n * t1);
                return li;
            }

            return null;
        }


        /// <summary>
        /// 是否为兄弟 并创建夹层 此函数不可重复调用 假设两条边相等会被删除 
        /// </summary>
        /// <param name="lx"></param>
        /// <returns></returns>
        public List<KBox> isBrother(HeLiang lx, double mw, double nw)
        {
            if (LS.Count == 0 || lx.LS.Count == 0) return null;
            if (!isParallel(lx)) return null;

            // Signed perpendicular distance between the two groups. The pair is rejected unless
            // its magnitude lies within [nw, mw].
            double le = N.Rotate90() * (lx.JP - JP);
            if (Math.Abs(le) < nw || Math.Abs(le) > mw) return null;

            // Halved so the box edges are shifted onto the midline between the groups.
            le *= 0.5;

            // When the groups point opposite ways, the other segments' endpoints are swapped so
            // that p1 to p2 runs along N.
            bool is1 = lx.N * N < 0;
            List<KBox> kbs = new List<KBox>();

            for (int i = 0; i < LS.Count; i++)
            {
                double e1 = N * LS[i].Vector();
                for (int j = 0; j < lx.LS.Count; j++)
                {
                    Point2d p1 = is1 ? lx.LS[j].EP : lx.LS[j].SP;
                    Point2d p2 = is1 ? lx.LS[j].SP : lx.LS[j].EP;

                    double t1 = N * (p1 - LS[i].SP);
                    double t2 = N * (p2 - LS[i].SP);
                    // Positions along LS[i], where 0 is its start and e1 is its end. Overlap is
                    // required, but the box spans the union. Example: e1 = 100 and the other
                    // segment lies at 40..150, so 40 < 100 and the box covers 0..150.
                    if (Math.Max(0, t1) < Math.Min(e1, t2))
                    {
                        double t = Math.Min(0, t1);
                        double t3 = Math.Max(e1, t2);

                        Point2d s1 = LS[i].SP + N * t;
                        Point2d s2 = LS[i].SP + N * t3;
                        kbs.Add(new KBox(N, s1 + N.Rotate90() * le, s2 + N.Rotate90() * le, le));

                        var va = FenLine(lx.LS[j], lx.N, s1, s2);
                        if (va != null)
                        {
                            if (va.Length == 2)
                            {
                                // The two pieces go to the front of the list. Together with the
                                // loop increment, j++ moves on to the next unvisited segment, so
                                // the new pieces are not rechecked against this LS[i].
                                lx.LS.RemoveAt(j);
                                lx.LS.Insert(0, va[1]);
                                lx.LS.Insert(0, va[0]);
                                j++;
                            }
                            else if (va.Length == 1)
                            {
                                lx.LS[j] = va[0];
                            }
                        }
                        else
                        {
                            // j-- keeps the following segment from being skipped after the
                            // removal.
                            lx.LS.RemoveAt(j); j--;
                        }

                        va = FenLine(LS[i], N, s1, s2);
                        if (va == null)
                        {
                            // LS[i] is fully consumed, so it is removed and the inner loop stops.
                            // The i-- makes the next segment start at the same index.
                            LS.RemoveAt(i); i--;
                            break;
                        }
                        if (va.Length == 1)
                        {
                            LS[i] = va[0];
                        }
                        else
                        {
                            LS[i] = va[1];
                            // After the insert the first piece sits at index i, and the inner loop
                            // keeps comparing against it.
                            LS.Insert(i, va[0]);
                        }

                    }
                }
            }

            // Returns null, not an empty list, when nothing overlapped.
            if (kbs.Count == 0) return null;

            return kbs;
        }



        /// <summary>
        /// 创建梁 线
        /// </summary>
        /// <param name="MaxW"></param>
        /// <param name="MinW"></param>
        /// <returns></returns>
        public static List<HuLiang> HeArcLiang(List<ArcStu> arcList, double MaxW, double MinW)
        {
            // Fewer than two arcs gives null, not an empty list.
            if (arcList == null || arcList.Count < 2) return null;
            // Sorted largest radius first, so each round's ar1 is the largest arc still unpaired.
            arcList = arcList.OrderByDescending(F => F.Radius).ToList();
            List<HuLiang> sts = new List<HuLiang>();
            int dis = 10;
            while (arcList.Count > 0)
            {
                ArcStu ar1 = arcList[0]; arcList.RemoveAt(0);
                List<ArcStu> list = new List<ArcStu>();
                for (int i = 0; i < arcList.Count; i++)
                {
                    if (ar1.GetLiang(arcList[i], MaxW, MinW))
                    {
                        list.Add(arcList[i]);
                    }
                }
                // An arc that finds no partner is dropped for good.
                if (list.Count == 0) continue;
                if (list.Count > 1)
                {
                    list = list.OrderByDescending(F => F.Radius).ToList();
                }
                // The candidates are in descending radius order, so trimming from the front keeps
                // the smallest-radius partner. ra1 stays in arcList.
                while (list.Count > 1) { list.RemoveAt(0); }

                ArcStu ra1 = list[0];

                #region 
                List<ArcStu> max = new List<ArcStu>() { ar1 };
                List<ArcStu> min = new List<ArcStu>() { ra1 };
                // Radius windows use strict bounds with dis = 10. Example: for a radius of 500,
                // radii 491..509 are accepted.
                int MaxR1 = ar1.Radius + dis;
                int MinR1 = ar1.Radius - dis;
                int MaxR2 = ra1.Radius + dis;
                int MinR2 = ra1.Radius - dis;


                for (int i = 0; i < arcList.Count; i++)
                {
                    if (arcList[i].Equals(ar1) || arcList[i].Equals(ra1)) continue;
                    // Only arcs whose Mpt lies within 5 of ar1's Mpt can join. An arc near both
                    // radii goes to max.
                    if (!ECommon.PtSame(arcList[i].Mpt, ar1.Mpt, 5)) continue;
                    if (arcList[i].Radius < MaxR1 && arcList[i].Radius > MinR1) max.Add(arcList[i]);
                    else if (arcList[i].Radius < MaxR2 && arcList[i].Radius > MinR2) min.Add(arcList[i]);
                }
                HuLiang hl = new HuLiang();

                for (int i = 0; i < max.Count; i++)
                {
                    for (int j = 0; j < min.Count; j++)
                    {
                        // Greedy pairing: each outer arc takes the first inner arc that
                        // HeBingArcLiang accepts. Both arcs leave arcList, and i-- offsets the
                        // removal from max.
                        if (max[i].HeBingArcLiang(min[j]))
                        {
                            arcList.Remove(max[i]);
                            arcList.Remove(min[j]);
                            hl.MaxArc.Add(max[i]);
                            hl.MinArc.Add(min[j]);
                            min.RemoveAt(j);
                            max.RemoveAt(i--);
                            break;
                        }
                    }
                }
                // Only a HuLiang holding at least one matched pair is returned. If no pair
                // matched, ra1 stays available for later rounds.
                if (hl.MaxArc.Count > 0 && hl.MinArc.Count > 0)
                    sts.Add(hl);

                #endregion
            }

            return sts;
        }






    }
}
