/*
 * Snaps a selected polyline onto the centre line between pairs of parallel guide segments and
 * records the gap width for each polyline segment. Guide segments come in through AddLiang, are
 * shifted by Trans, and are merged with collinear overlapping ones. Calculation then runs GuDing
 * on each consecutive pair of Sele points. GuDing finds guide pieces on both sides of that
 * segment, moves both endpoints onto the midline and stores the width; afterwards the points are
 * shifted back by Trans. The two-point subclass instead builds Sele from where lines cross one
 * fixed line, sorted along that line.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Earth
{
    public class LineSeleLiang
    {
        /// <summary>
        /// One guide piece overlapping a selection segment: Dit is its signed perpendicular offset
        /// from the segment midpoint, and Pin counts the other same-direction pieces lying more
        /// than 10 units away from it.
        /// </summary>
        protected class DATA
        {
            public LINE Line;
            public double Dit;
            public int Pin;
            public DATA(LINE l)
            {
                Line = l;
            }
        }

        /// <summary>
        /// Segment with unit direction V from SP to EP; operators use * as dot product and R90 as
        /// the perpendicular of V.
        /// </summary>
        protected struct LINE
        {
            public Arith.Point2D SP;
            public Arith.Point2D EP;
            public Arith.Vector2D V;
            public LINE(Arith.Point2D sp, Arith.Point2D ep)
            {
                SP = sp;
                EP = ep;
                V = (ep - sp).GetNormalize();
            }
            public Arith.Point2D? Jao(LINE l)
            {
                // Signed distances of this segment's ends from the carrier of l; when both fall in
                // the same ThreeState class, the segments are not reported as crossing.
                double k = l.V.R90 * (SP - l.SP);
                double h = l.V.R90 * (EP - l.SP);
                int kj = Arith.MathUtil.ThreeState(k, 1e-08);
                int hj = Arith.MathUtil.ThreeState(h, 1e-08);
                if (kj == hj) return null;

                double k2 = V.R90 * (l.SP - SP);
                double h2 = V.R90 * (l.EP - SP);
                kj = Arith.MathUtil.ThreeState(k2, 1e-08);
                hj = Arith.MathUtil.ThreeState(h2, 1e-08);
                if (kj == hj) return null;

                // Parameter along l where the distance from this line reaches zero, e.g. k2 = 3
                // and h2 = -1 give t = 0.75, three quarters of the way from l.SP.
                double t = k2 / (k2 - h2);
                return (l.SP + (l.EP - l.SP) * t);
            }
            public double Len()
            {
                // Because V is normalized, projecting EP - SP onto it gives the segment length.
                return V * (EP - SP);
            }
            public DATA Coinc(LINE l)
            {
                // Only near-parallel lines count (|cos| > 0.999). The perpendicular distance is
                // not checked here; GuDing handles it through Dit.
                if (!(Math.Abs(V * l.V) > 0.999)) return null;

                // Projects l's ends onto this line's axis and clips the range to [0, Len]. For
                // example, Len 100, t1 -20 and t2 60 give a piece from 0 to 60 lying on this line,
                // not on l.
                double t1 = V * (l.SP - SP);
                double t2 = V * (l.EP - SP);
                if (t1 > t2) Utility.Swap(ref t1, ref t2);

                double len = Len();
                double ks = Math.Max(0, t1);
                double ee = Math.Min(len, t2);

                if (ks < ee)
                {
                    l.SP = SP + V * ks;
                    l.EP = SP + V * ee;
                    l.V = V;
                    return new DATA(l);
                }
                return null;
            }
        }

        /// <summary>
        /// Trans is applied to every incoming point and removed again at the end of Calculation.
        /// </summary>
        protected Arith.Bound2D m_box = Arith.Bound2D.Infinity();
        protected Arith.Vector2D Trans;
        public Arith.Point2D[] Sele = null;
        protected List<LINE> LiangLines = new List<LINE>();
        /// <summary>
        /// One entry per Sele segment, left at 0 where GuDing could not fix that segment.
        /// </summary>
        public int[] Widths;
        public virtual void AddLiang(Arith.Point2D sp, Arith.Point2D ep)
        {
            Addlines(new LINE(sp + Trans, ep + Trans));
        }
        private void Addlines(LINE l)
        {
            for (int i = 0; i < LiangLines.Count; ++i)
            {
                // Merging is tried only when Fang gives 0 for both ends of l relative to this
                // existing line.
                int sp = LiangLines[i].V.Fang(l.SP - LiangLines[i].SP);
                int ep = LiangLines[i].V.Fang(l.EP - LiangLines[i].SP);
                if (sp != 0 || sp != ep) continue;

                double t1 = LiangLines[i].V * (l.SP - LiangLines[i].SP);
                double t2 = LiangLines[i].V * (l.EP - LiangLines[i].SP);
                if (t1 > t2) Utility.Swap(ref t1, ref t2);

                double len = LiangLines[i].Len();
                // Needs a strictly positive overlap; segments that only touch end to end stay
                // separate. The union is rebuilt along the existing line, e.g. existing length 100
                // with t1 80 and t2 150 becomes 0..150.
                if (Math.Max(0, t1) < Math.Min(len, t2))
                {
                    t1 = Math.Min(0, t1);
                    t2 = Math.Max(len, t2);
                    l.SP = LiangLines[i].SP + LiangLines[i].V * t1;
                    l.EP = LiangLines[i].SP + LiangLines[i].V * t2;
                    LiangLines.RemoveAt(i);
                    // The merged, longer segment may now overlap other stored lines, so it is
                    // re-inserted from the start instead of being added directly.
                    Addlines(l);
                    return;
                }
            }
            LiangLines.Add(l);
        }

        public virtual void Calculation()
        {
            // Needs at least three points; a shorter or null Sele leaves Widths unchanged.
            if (Sele == null || Sele.Length < 3) return;
            Widths = new int[Sele.Length - 1];
            for (int i = 1; i < Sele.Length; ++i)
            {
                // GuDing may overwrite both Sele[i-1] and Sele[i]. The next iteration starts from
                // the adjusted Sele[i], so a point is shifted back only after its last use.
                GuDing(i - 1, i);
                Sele[i - 1] -= Trans;
            }
            Sele[Sele.Length - 1] -= Trans;
        }
        private void GuDing(int si, int ei)
        {
            Arith.Point2D s = Sele[si];
            Arith.Point2D e = Sele[ei];
            LINE l = new LINE(s, e);
            List<DATA> data = new List<DATA>();
            List<DATA> datap = new List<DATA>();
            // datap keeps one representative per direction (|cos| > 0.99999). A later piece in the
            // same direction that lies more than 10 units away perpendicularly raises that
            // representative's Pin.
            for (int i = 0; i < LiangLines.Count; ++i)
            {
                var k = LiangLines[i];
                var ll = k.Coinc(l);
                if (ll != null)
                {
                    bool isl = true;
                    for (int j = 0; j < datap.Count; ++j)
                    {
                        if (Math.Abs(ll.Line.V * datap[j].Line.V) > 0.99999)
                        {
                            if (Math.Abs(datap[j].Line.V.R90 * (ll.Line.SP - datap[j].Line.SP)) > 10)
                            {
                                datap[j].Pin++;
                            }
                            isl = false;
                            break;
                        }
                    }
                    if (isl)
                    {
                        datap.Add(ll);
                    }
                    data.Add(ll);
                }
            }
            // datap is non-empty whenever data has at least one entry, so datap[0] below is valid.
            if (data.Count < 2) return;

            var kk = datap[0];
            for (int i = 1; i < datap.Count; ++i)
            {
                if(datap[i].Pin > kk.Pin)
                {
                    kk = datap[i];
                }
            }
            // The direction with the most parallel partners wins; if no direction has a partner,
            // the segment is left alone.
            if (kk.Pin == 0) return;
            data.RemoveAll(u => !(Math.Abs(u.Line.V * kk.Line.V) > 0.99999));


            Arith.Point2D mid = s + (e - s) * 0.5;
            Arith.Vector2D v = kk.Line.V.R90;
            for (int i = 0; i < data.Count; ++i)
            {
                data[i].Dit = v * (data[i].Line.SP - mid);
            }
            // Pieces whose offsets differ by less than 10 are treated as equal by
            // Utility.Distinct, so near-identical guides count once.
            Utility.Sort(data, (a, b) => a.Dit > b.Dit);
            DATA[] da = Utility.Distinct(data, (a, b) => Math.Abs(a.Dit - b.Dit) < 10);
            if (da.Length < 2) return;

            // d1 is a piece on the positive side of the midpoint and d2 one on the negative side;
            // at least one of them must be 50 or longer.
            DATA d1 = da.FirstOrDefault(u => u.Dit > 0);
            if (d1 == null) return;
            DATA d2 = da.LastOrDefault(u => u.Dit < 0);
            if (d2 == null) return;
            if (d1.Line.Len() < 50 && d2.Line.Len() < 50) return;
            // Width is the full gap, truncated to int, e.g. Dit 120 and -80 give 200.
            Widths[si] = (int)(d1.Dit - d2.Dit);

            double j1 = (d1.Dit - d2.Dit) / 2;
            // Projects s onto d2's line and moves it half the gap along v, onto the midline; in
            // the example j1 = 100 takes offset -80 to +20.
            Arith.Point2D s2 = d2.Line.SP + d2.Line.V * (d2.Line.V * (s - d2.Line.SP));
            s2 = s2 + v * j1;
            Arith.Point2D e2 = d2.Line.SP + d2.Line.V * (d2.Line.V * (e - d2.Line.SP));
            e2 = e2 + v * j1;

            Sele[si] = s2;
            Sele[ei] = e2;

        }

    }

    //两个固定点
    public class LineSeleLiangTwoPoint : LineSeleLiang
    {
        /// <summary>
        /// The fixed line, oriented so that V points from SP to EP even after a reversal.
        /// </summary>
        private LINE SeleLine;
        private List<Arith.Point2D> SeleJao = new List<Arith.Point2D>();
        public LineSeleLiangTwoPoint(Arith.Point2D sp, Arith.Point2D ep)
        {
            m_box.Add(sp);
            m_box.Add(ep);
            // Trans is built from m_box.X1 and X2 negated; every later input point is shifted by
            // it.
            Trans = new Arith.Vector2D(-m_box.X1, -m_box.X2);
            SeleLine = new LINE(sp + Trans, ep + Trans);
            // When isReading reports true, the line is reversed by swapping SP and EP and negating
            // V together, so V still runs from SP to EP.
            if (SeleLine.V.isReading())
            {
                SeleLine.V = -SeleLine.V;
                Arith.Point2D kk = SeleLine.SP;
                SeleLine.SP = SeleLine.EP;
                SeleLine.EP = kk;
            }
        }

        private void AddSelePoint(Arith.Point2D pt)
        {
            for(int i = 0; i < SeleJao.Count; ++i)
            {
                var kk = SeleJao[i];
                // Crossings within 50 of one already stored are dropped.
                if (kk.Equals(pt, 50)) return;
            }
            SeleJao.Add(pt);
        }

        public void AddZiZuo(Arith.Point2D sp, Arith.Point2D ep)
        {
            LINE l = new LINE(sp + Trans, ep + Trans);
            var jao = l.Jao(SeleLine);
            if (jao != null)
            {
                AddSelePoint(jao.Value);
            }
        }

        public override void AddLiang(Arith.Point2D sp, Arith.Point2D ep)
        {
            LINE l = new LINE(sp + Trans, ep + Trans);
            var jao = l.Jao(SeleLine);
            if (jao != null)
            {
                AddSelePoint(jao.Value);
            }
            else
            {
                // Lines that do not cross the fixed line are stored directly, without the merging
                // the base class performs.
                LiangLines.Add(l);
            }
        }

        public override void Calculation()
        {
            if (SeleJao.Count < 3) return;

            // Orders the crossings using SeleLine.SP and SeleLine.V, then drops points within 50
            // of each other to form the polyline.
            Arith.Point2D.Sort(SeleJao, (p) => p, SeleLine.SP, SeleLine.V);
            Sele = Arith.Point2D.Distinct(SeleJao, (p) => p, 50);

            if (SeleJao.Count < 3) return;
            base.Calculation();
        }
    }

}
