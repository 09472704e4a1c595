/*
 * Merges beam shapes with a blank BianHao into numbered beams whose ends line up with theirs
 * across a gap. Arrangement_Fun sorts every editor entity through Add into beam, column and slab
 * lists, tracking the largest column size in the static maxZhuLen. StartRun then pairs each
 * unnumbered beam with each numbered one. find tests their end edges with the nested ILine
 * geometry and joins a match with ConnectBeam, and StartRun removes the absorbed beam from the
 * drawing and its list. All edits run between StartRecord and EndRecord, followed by Created and
 * Commit.
 */
using Snow;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Template
{
    public class Arrangement
    {
        /// <summary>
        /// Largest column size of the current run, taken from GetMaxLen of each MBZhu and Radius of
        /// each CirZhu; -1 means none. It is static so ILine can read it, which is why
        /// Arrangement_Fun resets it before each run.
        /// </summary>
        private static double maxZhuLen = -1;

        public static void Arrangement_Fun(object obj)
        {
            Editor draw = (Editor)obj;
            maxZhuLen = -1;
            Arrangement arr = new Arrangement();
            arr.draw = draw;
            draw.ForEach(F => arr.Add(F));
            // Without columns maxZhuLen stays -1, and IsUse rejects every pair because a side
            // offset is never below 0, so there is nothing to do.
            if (arr.beamBHs.Count < 1 || arr.cirZhus.Count + arr.zhus.Count == 0)
            {
                System.Windows.Forms.MessageBox.Show("未识别到梁柱图形!");
                return;
            }
            arr.StartRun();
            draw.ClearSeleEntityS();

        }
        private Editor draw = null;

        private List<BeamShape> beamBHs = null;
        private List<BeamShape> noBeamBHs = null;

        private List<MBZhu> zhus = null;
        private List<CirZhu> cirZhus = null;

        private List<MBEntity> bans = null;

        public Arrangement()
        {
            beamBHs = new List<BeamShape>();
            noBeamBHs = new List<BeamShape>();

            zhus = new List<MBZhu>();
            cirZhus = new List<CirZhu>();

            bans = new List<MBEntity>();
        }

        public void Add(Entity ent)
        {
            // Branches are tested in order, so an entity lands only in the first list whose type
            // it matches, with MBEntity as the last catch.
            if (ent is DbText || ent is DbLine || ent is DbCircle || ent is DbArc || ent is DbPolyline || ent is DbMText) return;
            if (ent is BeamShape)
            {
                BeamShape beam = (BeamShape)ent;
                if (!string.IsNullOrWhiteSpace(beam.BianHao))
                    beamBHs.Add(beam);
                else noBeamBHs.Add(beam);
            }
            else if (ent is MBZhu)
            {
                zhus.Add((MBZhu)ent);
                maxZhuLen = Math.Max(maxZhuLen, zhus.Last().GetMaxLen());
            }
            else if (ent is CirZhu)
            {
                cirZhus.Add((CirZhu)ent);
                maxZhuLen = Math.Max(maxZhuLen, cirZhus.Last().Radius);
            }
            else if (ent is MBEntity)
            {
                bans.Add((MBEntity)ent);
            }
        }
        /// <summary>
        /// Pass one calls find with isR false, which can return only 1 or 0, so the numbered beam
        /// absorbs the unnumbered one. Pass two uses isR true, which returns only -1 or 0, so the
        /// unnumbered beam absorbs the numbered one and takes its slot in beamBHs.
        /// </summary>
        public void StartRun()
        {
            this.draw.StartRecord();
            int i = 0;
            int ret; int j;
            for (; i < this.noBeamBHs.Count; i++)
            {
                for (j = 0; j < this.beamBHs.Count; j++)
                {
                    ret = this.find(this.noBeamBHs[i], this.beamBHs[j], false);
                    if (ret == 0) continue;
                    if (ret == -1)
                    {
                        this.draw.Remove(this.beamBHs[j]);
                        this.beamBHs[j] = this.noBeamBHs[i];
                        this.noBeamBHs.RemoveAt(i);
                        // After i++ the outer loop restarts at 0, because RemoveAt shifted the
                        // list. Each restart removes one unnumbered beam, so the loop ends.
                        i = -1;
                        break;
                    }
                    else if (ret == 1)
                    {
                        this.draw.Remove(this.noBeamBHs[i]);
                        this.noBeamBHs.RemoveAt(i);
                        i = -1;
                        break;
                    }
                }
            }
            i = 0;
            for (; i < this.noBeamBHs.Count; i++)
            {
                for (j = 0; j < this.beamBHs.Count; j++)
                {
                    ret = this.find(this.noBeamBHs[i], this.beamBHs[j]);
                    if (ret == 0) continue;
                    if (ret == -1)
                    {
                        this.draw.Remove(this.beamBHs[j]);
                        this.beamBHs[j] = this.noBeamBHs[i];
                        this.noBeamBHs.RemoveAt(i);
                        i = -1;
                        break;
                    }
                    else if (ret == 1)
                    {
                        this.draw.Remove(this.noBeamBHs[i]);
                        this.noBeamBHs.RemoveAt(i);
                        i = -1;
                        break;
                    }
                }
            }
            this.draw.EndRecord();
            this.draw.Created(null);
            this.draw.Commit();
        }

        /// <summary>
        /// Records both beams with RevokeModify on every call, match or not. It then tries sbeam's
        /// start edge against ebeam's end and then start edge, and next sbeam's reversed end edge
        /// against the same two. The first nonzero result wins, a null edge skips its tests, and a
        /// null sbeam end edge returns 0.
        /// </summary>
        public int find(BeamShape sbeam, BeamShape ebeam, bool isR = true)
        {
            // The candidate must pass IsUse. GetPosition 1 joins only when isR is true, and 0 only
            // when isR is false.
            Func<ILine, Point2d[], int> fun = (ILine line, Point2d[] Pts) =>
            {
                ILine iline = new ILine(Pts[0], Pts[1]);
                if (line.IsUse(iline))
                {
                    int pos = line.GetPosition(iline);
                    if (pos == 1 && isR)
                    {
                        sbeam.ConnectBeam(ebeam);
                        return -1;
                    }
                    else if (pos == 0 && !isR)
                    {
                        ebeam.ConnectBeam(sbeam);
                        return 1;
                    }
                }
                return 0;
            };
            draw.AddRecord(new RevokeModify(sbeam));
            draw.AddRecord(new RevokeModify(ebeam));
            Point2d[] SPs = sbeam.GetStart();
            if (SPs != null)
            {
                ILine sL = new ILine(SPs[0], SPs[1]);
                Point2d[] EPs = ebeam.GetEnd();
                if (EPs != null)
                {
                    int re = fun.Invoke(sL, EPs);
                    if (re != 0) return re;
                }
                EPs = ebeam.GetStart();
                if (EPs != null)
                {
                    int re = fun.Invoke(sL, EPs);
                    if (re != 0) return re;
                }
            }
            SPs = sbeam.GetEnd();
            if (SPs == null) return 0;
            ILine sr = new ILine(SPs[1], SPs[0]);
            Point2d[] er = ebeam.GetEnd();
            if (er != null)
            {
                int re = fun.Invoke(sr, er);
                if (re != 0) return re;
            }
            er = ebeam.GetStart();
            if (er != null)
            {
                int re = fun.Invoke(sr, er);
                if (re != 0) return re;
            }
            return 0;
        }
        /// <summary>
        /// Frame of a segment: start point SP, direction VN, side direction VR, and Len, the
        /// segment projected on VN. Both tests measure the other segment's end points from SP in
        /// this frame.
        /// </summary>
        public class ILine
        {
            Point2d SP;
            Point2d EP;
            Vector2d VN;
            Vector2d VR;
            double Len;

            public ILine(Point2d s, Point2d e)
            {
                SP = s;
                EP = e;
                Vector2d v = e - s;
                VN = v.Normal();
                VR = VN.Rotate90();
                this.Len = v * VN;
            }

            /// <summary>
            /// Keeps the larger projection, despite the name min. Example: with Len 3000,
            /// projections 3100 and 3150 give 1, while -200 and -150 give 0.
            /// </summary>
            public int GetPosition(ILine L)
            {
                Vector2d vs = L.SP - SP;
                Vector2d ve = L.EP - SP;
                double ds = vs * VN;
                double de = ve * VN;
                double min = Math.Max(ds, de);
                if (min >= Len - 2) return 1;
                else return 0;
            }

            /// <summary>
            /// L passes only when all of these hold: neither end projects strictly inside (0, Len);
            /// the gap along VN is within maxZhuLen + 50; the nearer side offset is within
            /// maxZhuLen; L does not cross the line; and its direction is within 44.99 of VN.
            /// </summary>
            public bool IsUse(ILine L)
            {
                Vector2d vs = L.SP - SP;
                Vector2d ve = L.EP - SP;
                double ds = vs * VN;
                double de = ve * VN;
                //该直线起点终点在另一条梁范围中则不能用
                if (ds > 0 && ds < Len || de > 0 && de < Len) return false;
                double min = Math.Min(Math.Abs(ds), Math.Abs(de));
                // The gap is the nearer projection, less Len when it lies past the far end.
                // Example: with Len 3000, projections 3300 and 3400 give 300, which passes when
                // maxZhuLen is 400.
                if (min - (min > Len ? Len : 0) > maxZhuLen + 50) return false;
                // From here ds and de are side offsets along VR.
                ds = VR * vs;
                de = VR * ve;
                if (Math.Min(Math.Abs(ds), Math.Abs(de)) > maxZhuLen) return false;
                if ((ds > 1 && de < -1) ||
                        (de > 1 && ds < -1))
                    return false;
                Vector2d v = L.VN;
                // For a nearly parallel L, a start point within 10 of the line is accepted at
                // once; otherwise a negative dot product swaps v for v.R().
                if (Math.Abs(VN * v) > 0.996)
                {
                    if (Math.Abs(ds) < 10) return true;
                    if (VN * v < 0) v = v.R();
                }
                else if (Math.Abs(ds) > Math.Abs(de))
                {
                    v = v.R();
                }
                if (Math.Abs(ECommon.ToJiaoDu(VN.Angle(v))) > 44.99) return false;
                return true;
            }
        }
    }
}
