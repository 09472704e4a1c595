/*
 * Turns loose 2D segments into slab outlines in two ways. The instance path loads segments into a
 * Column and asks it for a merged outline around a picked point. The static path filters MLine
 * segments by length and by parallelism to reference lines, then chains them end to end into point
 * lists. MLine holds a segment with its unit direction and length, plus the parallel, overlap and
 * projection tests the chaining and merging rely on.
 */
using Snow;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Template
{
    /// <summary>
    /// 合并板图例
    /// </summary>
    public class MergeBan
    {
        public Column Col = new Column();

        public MergeBan() { }

        /// <summary>
        /// Every segment is added to Col before BanStep1 runs over the same list.
        /// </summary>
        public MergeBan(List<SegmentLine2d> LS, Editor edit)
        {
            foreach(SegmentLine2d sl in LS) {
                Col.AddLine(sl.StartPoint, sl.EndPoint);
            }
            Col.BanStep1(LS);
        }

        public List<Point2d> Step(Point2d P, Editor edit)
        {
            // A non-null result is read as two lists: index 1 holds the candidate lines and index
            // 0 the reference lines they are tested against.
            List<List<NLine>> nls = Col.MergeNewBan(P, edit);
            if (nls == null) return null;
            // The first attempt passes a copy of the candidates and the editor; only a null result
            // falls through to the filtering below.
            List<Point2d> anss = Col.MergePoint(nls[1].ToList(), edit);
            if (anss != null) return anss;
            // Candidates also found in nls[0] are kept; the others are dropped when IsInterectBan
            // reports a crossing for P. The i-- keeps the index on the element that slid into the
            // removed slot.
            for (int i = 0; i < nls[1].Count; i++)
            {
                if (nls[0].IndexOf(nls[1][i]) > -1)
                {

                }
                else if (nls[1][i].IsInterectBan(P, nls[0]))
                {
                    nls[1].RemoveAt(i--);
                }
            }
            return Col.MergePoint(nls[1], null);
        }
        public static List<List<Point2d>> Step(List<MLine> BanLines, List<MLine> LZLines, Editor edit)
        {
            // Segments shorter than 3 units are discarded before any other test.
            BanLines.RemoveAll(F => F.Len < 3);
            if (LZLines.Count == 0) { }
            else
            {
                //////////////////////////////////////
                for (int i = 0; i < BanLines.Count; i++)
                {
                    bool p=true;
                    for (int j = 0; j < LZLines.Count; j++)
                    {
                        if (BanLines[i].MLParal(LZLines[j]))
                        {
                            p = false;
                            break;
                        }
                    }
                    if (p)
                    {
                        BanLines.RemoveAt(i--);
                    }
                }
            }
            return step1(BanLines);
        }

        private static void step0(List<MLine> ls)
        {
            // Greedily absorbs later segments into ls[i] when they are nearly collinear with it
            // and overlap it or leave a gap of at most 2. Absorbed segments are removed from the
            // list.
            for (int i = 0; i < ls.Count; i++)
            {
                MLine ML = ls[i];
                Vector2d V1 = ML.VN;
                Vector2d V2 = V1.Rotate90();
                for (int j=i+1;j<ls.Count;j++)
                {
                    double d1 = V1 * ls[j].VN;
                    if(Math.Abs(d1)<0.99) continue;
                    MLine ML1 = ls[j];
                    // An opposite-facing segment has its endpoints swapped in place so both are
                    // measured along V1.
                    if (d1 < 0)
                    {
                        Point2d p = ML1.SP;
                        ML1.SP = ML1.EP;
                        ML1.EP = p;
                    }
                    Vector2d V3 = ML1.SP - ML.SP;
                    Vector2d V4 = ML1.EP - ML.SP;
                    double dd = ML.Len;
                    // dd1 and dd2 are ML1's ends measured along ML from ML.SP. For example, ML
                    // from (0,0) to (10,0) and ML1 from (11,0.5) to (20,0.5) give dd1=11 and
                    // dd2=20. The overlap start max(0,11)=11 is not beyond min(10,20)+2=12, so the
                    // pair is a merge candidate.
                    double dd1 = V1 * V3;
                    double dd2 = V1 * V4;
                    double dd3 = Math.Max(0, dd1);
                    double dd4 = Math.Min(dd, dd2);
                    if (dd3 > dd4+2) continue;
                    // The merged span runs from min(0,dd1) to max(Len,dd2) along ML's own
                    // direction. In the example it runs from 0 to 20 on the x axis, and ML1's 0.5
                    // offset passes the 3-unit check.
                    dd3 = Math.Max(dd, dd2);
                    dd4 = Math.Min(0, dd1);
                    MLine nl = new MLine(ML.SP+V1*dd4, ML.SP+V1*dd3);
                    double d2 = Math.Abs(nl.VN.Rotate90()*(ML1.SP-nl.SP));
                    if (d2 > 3) continue;
                    d2 = Math.Abs(nl.VN.Rotate90()*(ML1.SP-nl.EP));
                    if (d2 > 3) continue;
                    ML = nl;
                    ls.RemoveAt(j--);
                }
                ls[i] = ML;
            }
        }
        /// <summary>
        /// Consumes Lines completely. Each outer pass starts a chain from the first remaining line
        /// and extends it only from its current end point P.
        /// </summary>
        private static List<List<Point2d>> step1(List<MLine> Lines)
        {
            List<List<Point2d>> LS=new List<List<Point2d>>();
            while (Lines.Count>0)
            {
                Point2d P = Lines[0].EP;
                List<Point2d> PS=new List<Point2d>() {Lines[0].SP,P};
                Vector2d VN = Lines[0].VN;
                Lines.RemoveAt(0);
                    for (int i = 0; i < Lines.Count; i++)
                    {
                        bool IsSame = false;
                        Point2d SP = Lines[i].SP;
                        Point2d EP = Lines[i].EP;
                        Vector2d V = Lines[i].VN;
                        // Endpoints within 5 units count as joined. Whichever end matches, the
                        // line's other end becomes the new P.
                        if (ECommon.PtSame(P, SP,5))
                        {
                            P = EP;
                            // A nearly straight continuation (|cos| above 0.996) moves the last
                            // vertex instead of adding a corner. So (0,0)-(10,0) followed by
                            // (10,0)-(20,0) yields [(0,0),(20,0)].
                            if (Math.Abs(VN * V) > 0.996)
                            {
                                PS[PS.Count - 1] = P;
                            }
                            else
                            {
                                PS.Add(P);
                                VN = V;
                            }
                            IsSame = true;
                        }
                        else if (ECommon.PtSame(P, EP,5))
                        {
                            P = SP;
                            if (Math.Abs(VN * V) > 0.996)
                            {
                                PS[PS.Count - 1] = P;
                            }
                            else
                            {
                                PS.Add(P);
                                VN = V;
                            }
                            IsSame = true;
                        }
                        if (IsSame)
                        {
                            Lines.RemoveAt(i);
                            // After each join the scan restarts from the first remaining line,
                            // because an earlier line may now touch the new end.
                            i = -1;
                        }
                    }
                delSamePt(PS);
                // A closed rectangle of four lines collects five points,
                // [(0,0),(10,0),(10,10),(0,10),(0,0)]. delSamePt drops the repeated start, leaving
                // 4, which is kept; a closed triangle ends with 3 and is dropped.
                if (PS.Count > 3)
                LS.Add(PS);
            }
            return LS;
        }

        /// <summary>
        /// Keeps the first of any points within 2 units of each other, in quadratic time,
        /// preserving order.
        /// </summary>
        public static void delSamePt(List<Point2d> PS)
        {
            for (int i = 0; i < PS.Count; i++)
            {
                for (int j = i + 1; j < PS.Count; j++)
                {
                    if (ECommon.PtSame(PS[i], PS[j], 2))
                    {
                        PS.RemoveAt(j--);
                    }
                }
            }
        }
    }
    public class MLine
    {
        public Point2d SP;
        public Point2d EP;
        /// <summary>
        /// VN is the unit direction from SP to EP, and Len is the projection of EP-SP onto it, that
        /// is the segment length.
        /// </summary>
        public Vector2d VN;
        public double Len;
        public MLine() { }
        public MLine(Point2d s,Point2d e)
        {
            SP = s; EP = e;
            Vector2d V = EP - SP;
            VN = V.Normal();
            Len = VN * V;
        }
        public bool MLParal(MLine ml)
        {
            double d1 = VN * ml.VN;
            // A |cos| of at least 0.998 counts as parallel, which allows about 3.6 degrees.
            if (Math.Abs(d1) < 0.998) return false;
            return true;
        }
        /// <summary>
        /// Returns -1 when not parallel, 0 when ml lies on this line within 3 units, and 1 when it
        /// is parallel but offset.
        /// </summary>
        public int Paral(MLine ml)
        {
            double d1=VN*ml.VN;
            if (Math.Abs(d1) < 0.997) return -1;
            Point2d p1 = ml.SP, p2 = ml.EP;
            if (d1 < 0)
            {
                p1 = ml.EP; p2 = ml.SP;
            }
            double dd1 = VN * (p1 - SP), dd2 = VN * (p2 - SP);
            // The projections land on this line, so their perpendicular distance to ml's line is
            // the gap between the two lines.
            p1 = SP + VN * dd1; p2 = SP + VN * dd2;
            Vector2d v1 = ml.VN.Rotate90();
            if (Math.Abs(v1 * (p1 - ml.SP)) < 3 && Math.Abs(v1 * (p2 - ml.EP)) < 3) return 0;
            return 1;
        }
        public bool Repeat(MLine ml)
        {
            double d1 = VN * ml.VN;
            if (Math.Abs(d1) < 0.997) return false;
            Point2d p1 = ml.SP, p2 = ml.EP;
            if (d1 < 0)
            {
                p1 = ml.EP; p2 = ml.SP;
            }
            double dd1 = VN * (p1 - SP), dd2 = VN * (p2 - SP);
            double dd3 = Math.Max(0, dd1), dd4 = Math.Min(dd2, Len);
            // True when the along-axis overlap of ml with [0,Len] exists or the gap is under 2.
            // Perpendicular distance is not checked.
            return dd4 > dd3-2;
        }
        public bool BanInSide(MLine ml)
        {
            Point2d p1 = ml.SP, p2 = ml.EP;
            if (VN * ml.VN < 0)
            {
                p2 = ml.SP;
                p1 = ml.EP;
            }
            Vector2d v1 = p1 - SP;
            Vector2d v2 = p2 - SP;
            Vector2d v3 = VN.R();
            double d1 = v3 * v1;
            double d2 = v3 * v2;
            // Cross-axis components within 5 are snapped to 0. ml then qualifies only if both ends
            // sit on the line or on opposite sides of it.
            if (Math.Abs(d1) < 5) d1 = 0;
            if (Math.Abs(d2) < 5) d2 = 0;
            if (d1 == 0 && d2 == 0) { }
            else if (((d1 < 0 && d2 > 0) || (d1 > 0 && d2 < 0)) == false) return false;
            int d3 = ECommon._1(VN * v1), d4 = ECommon._1(VN * v2), d5 = ECommon._1(Len);
            int d6 = Math.Max(0, d3), d7 = Math.Min(d5, d4);
            // The along-axis overlap, rounded through ECommon._1, must exceed 1, and the two ends
            // must differ along the axis.
            if (d6 >= d7 - 1)
            {
                return false;
            }
            if (Math.Abs(d3 - d4) < 1)
            {
                return false;
            }
            return true;
        }
        public bool MLSame(MLine ml)
        {
            if (ECommon.PtSame(SP, ml.SP, 0.1) && ECommon.PtSame(EP, ml.EP, 0.1)) return true;
            if (ECommon.PtSame(SP, ml.EP, 0.1) && ECommon.PtSame(EP, ml.SP, 0.1)) return true;
            return false;
        }
        public Point2d[] HeBing(Point2d P, Vector2d V)
        {
            double d1 = V * VN;
            // Directions with |cos| under 0.7, roughly more than 45 degrees apart, are rejected.
            if (Math.Abs(d1) < 0.7) return null;
            Point2d p1 = SP, p2 = EP;
            if (d1 < 0)
            {
                p2 = SP;
                p1 = EP;
            }
            Vector2d v1=p1-P,v2=p2-P;
            // Both endpoints are projected onto the line through P along VN. They are accepted
            // only if each lies within 5 units of that line.
            p1 = P + VN * (VN * v1);
            p2 = P + VN * (VN * v2);
            Vector2d v3 = VN.Rotate90();
            double dd1 = v3 * v1, dd2 = v3 * v2;
            if (Math.Abs(dd1) > 5 || Math.Abs(dd2) > 5) return null;
            return new Point2d[] { p1, p2 };
        }
        public Point2d[] HeBing(MLine L1)
        {
            double d1 = VN * L1.VN;
            if (Math.Abs(d1) < 0.7) return null;
            Point2d p1 = L1.SP, p2 = L1.EP;
            if (d1 < 0)
            {
                p2 = L1.SP;
                p1 = L1.EP;
            }
            Vector2d v1 = p1 - SP, v2 = p2 - SP;
            MLine ML = new MLine(SP + VN * (VN * v1), SP + VN * (VN * v2));
            Vector2d v3 = VN.Rotate90();
            double dd1 = v3 * (p1 - ML.SP), dd2 = v3 * (p2 - ML.SP);
            if (Math.Abs(dd1) > 5 || Math.Abs(dd2) > 5) return null;
            // The result covers this line's start and length and the projected ends, so its points
            // are expressed from SP along VN.
            dd1 = Math.Min(0, VN * v1);
            dd2 = Math.Max(Len, VN * v2);
            return new Point2d[] { SP + VN * dd1, SP + VN * dd2 };
        }
        public override string ToString()
        {
            // Len is appended directly after the end point with no separator.
            return "SP:" + ECommon.PtToString(SP) + "EP:" + ECommon.PtToString(EP) + Len + "\r\n";
        }
    }
}
