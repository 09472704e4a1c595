/*
 * Models straight edges in plan and turns them into signed width-by-height terms and formula
 * strings. PLine is a bare 2D segment with tests for parallel spacing, duplicates and proper
 * crossing. EBian is an edge with two values SY and EY, whose difference is its height, and one
 * YunSuan term. IsChongHe hangs negative overlap pieces under both edges in their Bs trees, so
 * KeYong can tell when an edge's net area is used up. GetYunSuns collects edges into terms,
 * chaining isCir pieces that share endpoints, and YunSuan.HeBing groups terms of equal height or
 * width into one bracketed string. SuanShi holds three formula strings and writes and reads them
 * with a version number.
 */
using System;
using System.Collections.Generic;
using Snow;
using System.Linq;

namespace Template
{
    /// <summary>
    /// A 2D segment with its unit direction N and bounding box; Len is set only by a successful
    /// Paral call and is read later by GetPoint.
    /// </summary>
    public class PLine
    {
        public Point2d Sp;
        public Point2d Ep;
        public Vector2d N;
        public Bound2d Bound;

        /// <summary>
        /// Signed perpendicular distance from this line to the last line Paral accepted; stays 0
        /// until then.
        /// </summary>
        double Len;
        public override string ToString()
        {
            // N is the unit direction, so N·(Ep−Sp) is the segment's length, returned as text.
            return N * (Ep - Sp) + "";
        }
        /// <summary>
        /// Marks the two endpoints with circles of radius 30, adds them to the editor and redraws.
        /// </summary>
        public void Draw(Snow.Editor doc)
        {
            DbCircle dc = new DbCircle(Sp.To3d(), 30);
            dc.color = System.Drawing.Color.Blue;
            DbCircle dc2 = new DbCircle(Ep.To3d(), 30);
            doc.AddEntity(dc);
            doc.AddEntity(dc2);
            dc.Created();
            doc.Draw();
        }
        public PLine() { }
        public PLine(Point2d sp, Point2d ep)
        {
            Sp = sp;
            Ep = ep;
            N = (Ep - Sp).Normal();
            Bound = new Bound2d(Sp, Ep);
        }
        public PLine(SegmentLine2d SL)
        {
            Sp = SL.StartPoint;
            Ep = SL.EndPoint;
            N = (Ep - Sp).Normal();
            Bound = new Bound2d(Sp, Ep);
        }
        /// <summary>
        /// 判断是否与pline平行
        /// </summary>
        public bool Paral(PLine pl)
        {
            // Directions must be within about 5 degrees of each other (|cos| at least 0.996),
            // running either way.
            if (Math.Abs(N * pl.N) < 0.996)
                return false;
            // Dotting with N turns pl's ends into positions along this line, and Length is this
            // line's own extent on that axis.
            Vector2d v1 = pl.Sp - Sp;
            Vector2d v2 = pl.Ep - Sp;
            double len1 = N * ( v1) ;
            double len2 = N * ( v2);
            double Length = N * (Ep - Sp);
            // The projection of pl is clipped to this line's span [0, Length]. An empty clipped
            // range means the two lines do not overlap along their direction. The projection is
            // sorted first, so pl may run either way.
            double v1z = Math.Max(0, Math.Min(len1, len2));
            double v2z = Math.Min(Math.Max(len1, len2), Length);
            if (v1z > v2z) return false;

            // Perpendicular distance of pl.Sp from this line. Lines closer than 50 are rejected,
            // so true means parallel, overlapping along the direction and at least 50 apart.
            // Example: this from (0,0) to (100,0), pl from (20,80) to (60,80): projections 20 and
            // 60 fall inside [0,100] and |Dist| is 80, so it returns true and keeps ±80 in Len.
            double Dist = N.Rotate90() * v1;
            if (Math.Abs(Dist) < 50)
                return false;
            Len = Dist;
            return true;
        }
        /// <summary>
        /// 判断是否重复
        /// </summary>
        public bool IsRemove(PLine pl)
        {

            // The same endpoints, in the same or the reversed order, mark pl as a duplicate at
            // once.
            if ((ECommon.PtSame(Sp, pl.Sp,2) && ECommon.PtSame(Ep, pl.Ep, 2)) || (ECommon.PtSame(Sp, pl.Ep, 0)&&ECommon.PtSame(Ep, pl.Sp,2) ))
                return true;
            // Otherwise pl is a duplicate only when nearly parallel and its start lies within 5 of
            // this line's infinite extension, whatever its position along it.
            if (Math.Abs(N * pl.N) < 0.996)
                return false;
            Vector2d v1 = pl.Sp - Sp;
            var a = Math.Abs(N.Rotate90() * v1);

            return a < 5;
             
        }
        /// <summary>
        /// Sign of v, with values within NPoint.TOL taken as 0, so an end lying on the line counts
        /// as touching.
        /// </summary>
        int getdist(double v)
        {
            if (Math.Abs(v) < NPoint.TOL) return 0;
            if (v < 0) return -1;
            return 1;
        }
        /// <summary>
        ///  判断线是否相交
        /// </summary>
        public int Intersect(PLine lx, ref Point2d pt)
        {
            // dist1 and dist2 are signed distances of lx's ends from this line; both on one side,
            // or both on it (collinear), means no crossing.
            Vector2d N1 = N.Rotate90();
            double dist1 = N1 * (lx.Sp - Sp);
            double dist2 = N1 * (lx.Ep - Sp);
            int edge1 = getdist(dist1);
            int edge2 = getdist(dist2);
            if ((edge1 > 0 && edge2 > 0) || (edge1 < 0 && edge2 < 0) || (edge1 == 0 && edge2 == 0))
                return 0;
            // The same side test the other way round: this line's ends against lx.
            N1 = lx.N.Rotate90();
            double dist3 = N1 * (Sp - lx.Sp);
            double dist4 = N1 * (Ep - lx.Sp);
            int edge3 = getdist(dist3);
            int edge4 = getdist(dist4);
            if ((edge3 > 0 && edge4 > 0) || (edge3 < 0 && edge4 < 0) || (edge3 == 0 && edge4 == 0))
                return 0;
            // An end of each line lying on the other line is only a touch at the ends, so 0.
            if ((edge1 == 0 || edge2 == 0) && (edge3 == 0 || edge4 == 0))
                return 0;
            // Crossing point by interpolation along lx, where val is the fraction at which the
            // signed distance reaches 0. Example: this from (0,0) to (10,0) and lx from (5,-5) to
            // (5,5) give equal distances of opposite sign, so val = 0.5 and pt = (5,0). pt can
            // also be written when an end lies on a line, but 1 is returned only for a proper
            // crossing inside both segments.
            double val = dist1 / (dist1 - dist2);
            pt = lx.Sp + ((lx.Ep - lx.Sp) * val);
            bool IsIn1 = (edge1 > 0 && edge2 < 0) || (edge1 < 0 && edge2 > 0);
            bool IsIn2 = (edge3 > 0 && edge4 < 0) || (edge3 < 0 && edge4 > 0);
            if (IsIn1 && IsIn2)
                return 1;
            return 0;
        }
        /// <summary>
        /// 获取线上的 点 保证从小到达
        /// </summary>
        public Point2d[] GetPoint(List<PLine> LS)
        {
            // Takes the line in LS with the smallest |Len|, the distance each one kept from its
            // last successful Paral call (0 if none). Throws if LS is empty. The sign of that Len
            // and the signs of N then choose which end comes first.
            PLine pl = LS.OrderBy(F => Math.Abs(F.Len)).ToList()[0];
            if (pl.Len > 0)
            {
                // N.X within 0.0001 of 0 counts as non-negative. With Len > 0, non-negative X and
                // positive Y give Sp first, otherwise Ep; negative X swaps that. The Len ≤ 0
                // branch gives the opposite order in each case.
                if (Math.Abs(N.X) < 0.0001 || N.X >= 0)
                {
                    if (N.Y > 0)
                    {
                        return new Point2d[] { Sp, Ep };
                    }
                    else
                    {
                        return new Point2d[] { Ep, Sp };
                    }
                }
                else
                {
                    if (N.Y > 0)
                    {
                        return new Point2d[] { Ep, Sp };
                    }
                    else
                    {
                        return new Point2d[] { Sp, Ep };
                    }
                }
            }
            else
            {
                if (Math.Abs(N.X) < 0.0001 || N.X >= 0)
                {
                    if (N.Y > 0)
                    {
                        return new Point2d[] { Ep, Sp };
                    }
                    else
                    {
                        return new Point2d[] { Sp, Ep };
                    }
                }
                else
                {
                    if (N.Y > 0)
                    {
                        return new Point2d[] { Sp, Ep };
                    }
                    else
                    {
                        return new Point2d[] { Ep, Sp };
                    }
                }
            }

        }
    }
    /// <summary>
    /// An edge from Sp to Ep carrying one YunSuan whose width is its length and whose height is
    /// |EY−SY|. Bs holds overlap pieces added by IsChongHe or Add, each an EBian itself, so the
    /// edges form a tree.
    /// </summary>
    public class EBian
    {
        public Point2d Sp;
        public Point2d Ep;
        Vector2d N;
        /// <summary>
        /// VN is N crossed with the Z axis, the edge's in-plane normal as a 3D vector; IsChongHe
        /// uses it.
        /// </summary>
        Vector3d VN;
        public double SY = 0;
        public double EY = 0;
        /// <summary>
        /// Edges flagged here are skipped by IsSame and IsDelRepeat and are chained together in
        /// GetYunSuns.
        /// </summary>
        public bool isCir = false;

        List<EBian> Bs = new List<EBian>();
        public YunSuan YS = null;

        public override string ToString()
        {
            return ECommon.PtToString(Sp) + ECommon.PtToString(Ep) + SY + "/" + EY + "\r\n";
        }
        /// <summary>
        /// Terms of this edge and, recursively, of every piece in Bs, with this edge's own term
        /// first.
        /// </summary>
        public List<YunSuan> YunSuans
        {
            get
            {
                List<YunSuan> lys = new List<YunSuan>() { YS };
                Bs.ForEach(F => lys.AddRange(F.YunSuans));
                return lys;
            }
        }
        /// <summary>
        /// Flattens the tree into a list, with each parent placed before its pieces.
        /// </summary>
        public List<EBian> GetBs()
        {
            List<EBian> lbs = new List<EBian>() { this };
            Bs.ForEach(F => lbs.AddRange(F.GetBs()));
            return lbs;
        }
        public EBian() { }
        public EBian(SegmentLine2d l, double sy, double ey, int u, bool f = true)
        {
            Sp = l.StartPoint;
            Ep = l.EndPoint;
            SY = sy;
            EY = ey;
            N = (Ep - Sp).Normal();
            VN = (N.To3d() % Vector3d.ZAxis).Normal();
            // Width is the length along N and height is the absolute difference of EY and SY; u
            // becomes Use and f becomes the sign fh (true is +).
            YS = new YunSuan(N * (Ep - Sp), Math.Abs(EY - SY), u, f);
        }
        public EBian(Point2d sp, Point2d ep, double sy, double ey, int u = 0, bool f = true)
        {
            Sp = sp;
            Ep = ep;
            SY = sy;
            EY = ey;
            N = (Ep - Sp).Normal();
            VN = (N.To3d() % Vector3d.ZAxis).Normal();
            YS = new YunSuan(N * (Ep - Sp), Math.Abs(EY - SY), u, f);
        }
        public void IsChongHe(EBian eb, int dengji, bool IsCir = false)
        {
            // An edge whose net area is already below 10 is skipped (see KeYong).
            if (KeYong())
                return;

            // Goes on only if min SY is at least max EY minus 10, the normals are within about 14
            // degrees (|cos| > 0.97) and eb.Sp lies within 3.5 of this edge's line.
            double d1 = Math.Min(SY, eb.SY);
            double d2 = Math.Max(EY, eb.EY);
            if (d1 < d2 - 10)
                return;
            if (!(Math.Abs(VN * eb.VN) > 0.97))
                return;
            if (Math.Abs(VN.To2d() * (eb.Sp - Sp)) > 3.5)
                return;
            // eb's ends are projected onto this edge's axis and swapped so that val1 ≤ val2,
            // whichever way eb runs.
            Point2d p1 = eb.Sp;
            Point2d p2 = eb.Ep;
            double val1 = N * (p1 - Sp);
            double val2 = N * (p2 - Sp);
            if (val1 > val2)
            {
                p2 = eb.Sp;
                p1 = eb.Ep;
                double val3 = val2;
                val2 = val1;
                val1 = val3;
            }
            // The projection is clipped to this edge's span [0, YS.w], and an overlap of 2 or less
            // adds nothing. Example: this edge 0..1000 and eb at −200..400 give the piece 0..400.
            double valz1 = Math.Max(0, val1);
            double valz2 = Math.Min(YS.w, val2);

            if (valz1 >= valz2 - 2) return;
            Point2d sp = Sp + N * valz1;
            Point2d ep = Sp + N * valz2;
            // Two equal pieces are made, one for each edge, with height |d2−d1|, Use = dengji and
            // fh = false. Their area is therefore negative and subtracts from each owner in
            // KeYong. Only the first piece copies VN from this edge.
            EBian s = new EBian(new SegmentLine2d(sp, ep), d1, d2, dengji, false);
            EBian s2 = new EBian(new SegmentLine2d(sp, ep), d1, d2, dengji, false);
            s.VN = VN;
            // IsCir flags this edge and both pieces, but not eb.
            if (IsCir)
            {
                isCir = true;
                s.isCir = true;
                s2.isCir = true;
            }
            Bs.Add(s);
            eb.Bs.Add(s2);
        }
        /// <summary>
        /// 删除相同的
        /// </summary>
        public void DelSame(List<EBian> lbs = null)
        {
            // Defaults to this edge's own pieces, and the list is changed in place. Entries with
            // Use 0 or a positive sign are neither removed nor used to remove.
            if (lbs == null) lbs = Bs;
            for (int x = 0; x < lbs.Count; x++)
            {
                var fd = lbs[x];
                if (fd.YS.Use == 0 || fd.YS.fh)
                {
                    continue;
                }

                for (int j = 0; j < lbs.Count; j++)
                {                    
                    if (x == j || lbs[j].YS.Use == 0 || lbs[j].YS.fh)
                    {
                        continue;
                    }
                    if (x > lbs.Count - 1 || x < 0)
                    {
                        break;
                    }
                    
                    // lbs[j] is dropped when lbs[x] covers it. j steps back so the next entry
                    // isn't skipped, and x steps back when the removed entry was before it, so
                    // lbs[x] stays the same object. Example: x = 3 and j = 1 removed give j = 0
                    // and x = 2.
                    if (lbs[x].IsDel(lbs[j]))
                    {
                        lbs.RemoveAt(j--);
                        if (j + 1 < x)
                        {
                            x--;
                        }
                    }
                }
            }
        }
        public bool IsDel(EBian eb)
        {
            // True when eb has the same rounded height, runs within about 2.6 degrees of this edge
            // and, turned to run the same way, projects into this edge's span widened by 1 at each
            // end. Only positions along the axis are compared.
            if (YS.H != eb.YS.H) return false;
            if (Math.Abs(N * eb.N) < 0.999) return false;
            Point2d eb2 = eb.Sp, ep2 = eb.Ep;
            if (N * eb.N < 0)
            {
                eb2 = eb.Ep; ep2 = eb.Sp;
            }
            Vector2d v1 = (eb2 - Sp);
            Vector2d v2 = (ep2 - Sp);
            double va = N * v1;
            double vb = N * v2;
            return va > -1 && vb < N * (Ep - Sp) + 1;
        }
        //判断是否重复
        public bool IsDelRepeat(EBian eb, bool isShow = false)
        {
            // Circle pieces and positive terms are never treated as repeats.
            if (isCir || eb.isCir)
                return false;
            if (YS.fh || eb.YS.fh)
                return false;
            double a = N * eb.N;
            // Needs parallel directions within about 4.4 degrees and eb.Sp within 3 of this edge's
            // line.
            if (Math.Abs(a) < 0.997) return false;
            var n1 = N.Rotate90();

            if (Math.Abs((eb.Sp - Sp) * n1) > 3) return false;
            // The level ranges must overlap by more than 5 (min SY above max EY + 5), and this
            // edge's SY may be at most 1 above eb's.
            var d1 = Math.Min(SY, eb.SY);
            var d2 = Math.Max(EY, eb.EY);
            if (d2 >= d1 - 5)
                return false;
            var y1 = SY;
            if (y1 > eb.SY + 1 || d2 < eb.EY - 1)
                return false;
            Point2d p1 = eb.Sp;
            Point2d p2 = eb.Ep;
            if (a < 0)
            {
                p1 = eb.Ep;
                p2 = eb.Sp;
            }
            // eb is turned to run like this edge and projected onto its axis: size1..size2 is eb's
            // extent and sizez is this edge's length.
            double size1 = (p1 - Sp) * N;
            double size2 = (p2 - Sp) * N;
            double sizez = (Ep - Sp) * N;
            d1 = Math.Max(0, size1);
            d2 = Math.Min(sizez, size2);
            if (d1 > d2)
                return false;
            // isChai needs both levels to be exactly equal. eb lying wholly within this edge, with
            // 1 of slack, is then a repeat.
            bool isChai = EY == eb.EY && eb.SY == SY;
            if (size1 >= -1 && size2 <= sizez + 1 && isChai)
            {
                return true;//eb也可以放上去
            }
            else if ((size1 >= -1 && size2 > sizez) || (size1 < 0 && size2 < sizez + 1))
            {
                // On a partial overlap with equal levels, eb is cut to the part outside this edge,
                // its N, VN and YS are rebuilt with Use and sign kept, and false is returned so eb
                // stays. Example: this edge 0..100 and eb 40..150 give d1 = 40 and d2 = 100, so eb
                // becomes the part from Ep to p2, width 50. eb starting before Sp keeps p1 to Sp
                // instead.
                d1 = Math.Max(0, size1);
                d2 = Math.Min(size2, sizez);
                if (isChai)
                {
                    if (d1 > 0 && d2 < size2 && d1 < sizez - 1)
                    {
                        //分开
                        eb.Sp = Sp + N * d2;
                        eb.Ep = p2;
                        eb.N = (eb.Ep - eb.Sp).Normal();
                        eb.VN = (eb.N.To3d() % Vector3d.ZAxis).Normal();

                        eb.YS = new YunSuan(eb.N * (eb.Ep - eb.Sp), Math.Abs(eb.EY - eb.SY), eb.YS.Use, eb.YS.fh);
                    }
                    else if (size1 < -1 && d2 < sizez && d2 > 1)
                    {
                        //分开
                        eb.Sp = p1;
                        eb.Ep = Sp;
                        eb.N = (eb.Ep - eb.Sp).Normal();
                        eb.VN = (eb.N.To3d() % Vector3d.ZAxis).Normal();
                        eb.YS = new YunSuan(eb.N * (eb.Ep - eb.Sp), Math.Abs(eb.EY - eb.SY), eb.YS.Use, eb.YS.fh);
                    }
                }
                return false;
            }
            else
            {
                return false;
            }
        }
        /// <summary>
        /// 判断该项是否与其他展开图有遮挡
        /// </summary>
        public bool KeYong()
        {
            // Sums this edge's own area with the areas of its direct pieces. Pieces from IsChongHe
            // are negative, so true means less than 10 square units are left uncovered.
            double mj = YS.MianJi;
            Bs.ForEach(F => mj += F.YS.MianJi);
            return mj < 10;
        }
        public void Add(EBian eb)
        {
            Bs.Add(eb);
        }
        public bool IsSame(EBian ebian)
        {
            // Circle edges never match. Otherwise a match needs the same sign, the same endpoints
            // within 2 in either order, and rounded W and H within 0.01.
            if (isCir)
                return false;
            if (YS.fh != ebian.YS.fh)
                return false;
            if ((ECommon.PtSame(Sp, ebian.Sp, 2) && ECommon.PtSame(Ep, ebian.Ep, 2)) ||
                (ECommon.PtSame(Sp, ebian.Ep, 2) && ECommon.PtSame(Ep, ebian.Sp, 2)))
            {
            }
            else
                return false;

            if (YS.H > ebian.YS.H + .01 || YS.H < ebian.YS.H - .01) return false;
            if (YS.W > ebian.YS.W + .01 || YS.W < ebian.YS.W - .01) return false;
            return true;
        }
        public static List<YunSuan> GetYunSuns(List<EBian> allBs)
        {
            // allBs is changed in place. Each non-circle edge is removed and its term kept when
            // its rounded width is non-zero, so only circle edges are left.
            List<YunSuan> back = new List<YunSuan>();
            for (int x = 0; x < allBs.Count; x++)
            {
                var fd = allBs[x];
                if (!fd.isCir)
                {
                    if (Math.Abs(fd.YS.W) > 0)
                    {
                        back.Add(fd.YS);
                        
                    }
                    allBs.RemoveAt(x--);
                }
            }
            if (allBs.Count == 1)
            {
                back.Add(allBs[0].YS);
            }
            else if (allBs.Count > 1)
            { 
                // The first remaining circle edge starts a run with ends sp and ep. Any edge
                // sharing an end within 1 and having the same h and sign is merged into its term,
                // the run's end moves to that edge's far end, and the scan restarts at index 0 (x
                // = -1, then x++). Example: pieces A–B and B–C of equal height become one term
                // with both widths, running from A to C.
                while (allBs.Count > 0)
                {
                    var fd = allBs[0];
                    var ys = fd.YS;
                    var sp = fd.Sp;
                    var ep = fd.Ep;
                    allBs.RemoveAt(0);
                    for (int x = 0; x < allBs.Count; x++)
                    {
                        var fd2 = allBs[x];
                        bool isC = false;

                        Point2d sp2 = fd2.Sp;
                        Point2d ep2 = fd2.Ep;
                        object om = null, om2 = null;
                        if (ECommon.PtSame(sp, sp2, 1))
                        {
                            om = ep2;
                            isC = true;
                        }
                        else if (ECommon.PtSame(sp, ep2, 1))
                        {
                            om = sp2;
                            isC = true;
                        }
                        else if (ECommon.PtSame(ep, sp2, 1))
                        {
                            om2 = ep2;
                            isC = true;
                        }
                        else if (ECommon.PtSame(ep, ep2, 1))
                        {
                            om2 = sp2;
                            isC = true;
                        }

                        if (isC)
                        {
                            if (ys.HeBingCir(fd2.YS))
                            {
                                if (om != null) sp = (Point2d)om;
                                if (om2 != null) ep = (Point2d)om2;
                                allBs.RemoveAt(x--);
                                x = -1;
                                continue;
                            }
                        }

                    }
                    // This is the first edge's own YunSuan object, which now holds the merged
                    // width.
                    back.Add(ys);
                }
            }



            return back;
        }
        public void Draw(Editor edit)
        {
            // A yellow polyline along the edge, on a layer named after the color's text. Unlike
            // PLine.Draw, it does not redraw.
            DbPolyline dbp = new DbPolyline(new Point2d[] { Sp, Ep },30, false);
            dbp.color = System.Drawing.Color.Yellow;
            dbp.Layer = dbp.color.ToString();

            edit.AddEntity(dbp);
        }
    }
    /// <summary>
    /// One signed rectangle term: raw width w, height h, sign fh (true is +), and Use, which
    /// chooses how HeBing groups it. W and H are these sizes scaled by 0.001 and rounded.
    /// </summary>
    public class YunSuan
    {
        public int Use;
        public bool fh;
        public double w;
        public double h;
        public double W
        {
            get
            {
                return YsMian(w);
            }
        }
        public double H
        {
            get
            {
                return YsMian(h);
            }
        }
        public double WF
        {
            get
            {
                // WF and MianJi carry the sign in raw units, while MJStr prints rounded sizes such
                // as "+2.5*3".
                return (fh ? 1 : -1) * w;
            }
        }
        public double MianJi
        {
            get
            {
                return (w * h) * (fh ? 1 : -1);
            }
        }
        public string MJStr
        {
            get
            {
                return (fh ? "+" : "-") + W + "*" + H;
            }
        }
        /// <summary>
        /// 坐标换算而已，mj换算到m
        /// </summary>
        public static double YsMian(double value)
        {
            // Example: 2345.6 scales to 2.3456 and rounds to 2.35 with the default two places.
            return Math.Round(value * 0.001, MiJiWeiShu);
        }

        public YunSuan(double _w, double _h, int u = 0, bool f = true)
        {
            w = _w;
            h = _h;
            Use = u;
            fh = f;
        }

        public bool Same(YunSuan ys)
        {
            // Matches only terms of opposite sign whose w and h each differ by at most 5.
            if (fh == ys.fh) return false;
            if (h > ys.h + 5) return false;
            if (h < ys.h - 5) return false;
            if (w > ys.w + 5) return false;
            if (w < ys.w - 5) return false;
            return true;
        }
        public int SameMul(YunSuan ys)
        {
            // For a term of opposite sign and height within 5, the smaller width by magnitude is
            // subtracted from the larger. Returns 0 if this term was reduced, 1 if ys was, -1 for
            // no match. Example: w = 300 and ys.w = 100 leave w = 200 and return 0.
            if (fh == ys.fh) return -1;
            if (h > ys.h + 5) return -1;
            if (h < ys.h - 5) return -1;

            if (Math.Abs(w) >= Math.Abs(ys.w))
            {
                w -= ys.w;
                return 0;
            }
            else
            {
                ys.w -= w;
                return 1;
            }
        }
        public bool HeBingCir(YunSuan ys)
        {
            // Merges only when the raw height is exactly equal and the sign is the same; ys keeps
            // its width.
            if (h != ys.h) return false;
            if (fh != ys.fh) return false;
            w += ys.w;
            return true;
        }
        public string LHeBing(List<YunSuan> ls)
        {
            // Removes from ls the terms equal to this one in sign and rounded size, dropping
            // zero-height entries as well. n matches give MJStr followed by "*" and n+1.
            double w = W;
            double h = H;
            List<YunSuan> YsMul = new List<YunSuan>();
            for (int x = 0; x < ls.Count; x++)
            {
                if (ls[x].H == 0)
                    ls.RemoveAt(x--);
                else if (fh == ls[x].fh && h == ls[x].H
                    && w == ls[x].W)
                {
                    YsMul.Add(ls[x]);
                    ls.RemoveAt(x--);
                }
            }
            return MJStr + (YsMul.Count > 0 ? "*" + (YsMul.Count + 1) : "");
        }
        public string HeBing(List<YunSuan> ls)
        {
            var w = W;
            var h = H;
            // A rounded zero size gives an empty string, and Use 1 counts equal terms instead of
            // grouping.
            if (w == 0 || h == 0) return "";
            if (Use == 1)
            {
                return LHeBing(ls);
            }
            // "{0}" is a placeholder that becomes "(" at the first same-sign, same-height term in
            // ls. Each such term adds "+W" and leaves ls. Example: W 2, H 3 and one + term 1.5 by
            // 3 give "+(2+1.5)*3".
            string back = (fh ? "+" : "-") + "{0}" + w;
            int jsq = 0;
            for (int x = 0; x < ls.Count; x++)
            {
                if (ls[x].H == 0)
                    ls.RemoveAt(x--);
                else if (fh == ls[x].fh && h == ls[x].H)
                {
                    if (jsq == 0)
                        back = string.Format(back, "(");

                    jsq = 1;
                    back += "+" + ls[x].W;
                    ls.RemoveAt(x--);
                }
            }
            if (back.Contains("("))
                back += ")*" + H;
            else
                back = back.Replace("{0}", "");

            // With no height group, grouping by equal rounded width is tried, summing heights:
            // "+(3+2)*2". With neither group the plain "+W*H" is returned. jsq is still 0 here,
            // since it is set only when a group forms. The first pass drops zero-height entries
            // from ls and the second drops zero-width ones.
            if (!back.Contains("("))
            {
                string back2 = (fh ? "+" : "-") + "{0}" + h;
                for (int x = 0; x < ls.Count; x++)
                {
                    if (ls[x].W == 0)
                        ls.RemoveAt(x--);
                    else if (fh == ls[x].fh && w == ls[x].W)
                    {
                        if (jsq == 0)
                            back2 = string.Format(back2, "(");
                        jsq = 1;
                        back2 += "+" + ls[x].H;
                        ls.RemoveAt(x--);
                    }
                }
                if (back2.Contains("("))
                {
                    back2 += ")*" + w;
                    back = back2;
                }
                else back = (fh ? "+" : "-") + w + "*" + H;
            }
            return back;
        }
        public override string ToString()
        {
            return MJStr + " " + Use + "\r\n";
        }
        /// <summary>
        /// 面积保留小数位数
        /// </summary>
        public static int MiJiWeiShu = 2;
    }
    /// <summary>
    /// Holds three formula strings, empty when new and after ReSet.
    /// </summary>
    public class SuanShi
    {
        public string MianJi
        {
            get { return mianji; }
            set { mianji = value; }
        }
        public string TiJi
        {
            get { return tiji; }
            set { tiji = value; }
        }
        public string DiMian
        {
            get { return dimian; }
            set { dimian = value; }
        }
        string tiji = "";
        string mianji = "";
        string dimian = "";
        public SuanShi() { }
        public void ReSet()
        {
            tiji = "";
            mianji = "";
            dimian = "";
        }
        public void WriteFile(SnowFile f)
        {
            // Writes version 1, then tiji, dimian and mianji; ReadFile must read them back in the
            // same order.
            f.WriteInt16(1);
            f.WriteText(tiji);
            f.WriteText(dimian);
            f.WriteText(mianji);

        }
        public static SuanShi ReadFile(SnowFile f)
        {
            SuanShi back = new SuanShi();
            // Version 0 data stores the three strings in the ReadString form, and any other
            // version uses ReadText, both in the order tiji, dimian, mianji.
            int version = f.ReadInt16();
            if (version == 0)
            {
                back.tiji = f.ReadString();
                back.dimian = f.ReadString();
                back.mianji = f.ReadString();
            }
            else
            {
                back.tiji = f.ReadText();
                back.dimian = f.ReadText();
                back.mianji = f.ReadText();
            }
            return back;
        }
    }
}
