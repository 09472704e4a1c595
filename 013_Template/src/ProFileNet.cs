/*
 * Draws an editable grid of column widths XLen and row heights YLen from the origin, plus a cross
 * marker at basePt with one grip for dragging it. Purpose() 2 draws grid lines; other purposes
 * draw dimensions with editable text. An edited dimension comes back through ReceiveInput, which
 * rewrites the length list and reshapes every BELine in the document through BELine.UpdatePt. The
 * lists, basePt and count are stored after a leading version number.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Snow;
using System.Data;
using System.Windows.Forms;
using System.Drawing;

namespace Template
{
    public class ProFileNet : Entity
    {
        public Point2d basePt;
        private List<double> XLen = null;
        private List<double> YLen = null;
        public int count = 0;
        public ProFileNet()
        {
            // A fresh grid has one 500 by 500 cell.
            XLen = new List<double> { 500 };
            YLen = new List<double> { 500 };
            basePt = new Point2d(0, 0);
            color = Color.Red;
        }
        public ProFileNet(List<double> X, List<double> Y)
        {
            // Keeps the caller's lists, so edits in ReceiveInput change them too.
            XLen = X;
            YLen = Y;
            basePt = new Point2d(0, 0);
            color = Color.Red;
        }
        public override void Draw(Geometry e)
        {
            // Purpose() equal to 2 draws grid lines, any other value draws dimensions; the basePt
            // marker is drawn in both cases.
            Drawing(e, e.Purpose() == 2);

        }
        public void Drawing(Geometry ge, bool DarwModel)
        {
            double x = XLen.Sum();
            double y = YLen.Sum();
            // Grid lines overhang the grid by 100 at both ends.
            Point2d sp = new Point2d(0, -100);
            Point2d ep = new Point2d(0, y + 100);
            Point2d oldx = sp;
            DimType type = new DimType();
            type.TextHeight = 40;
            type.ArrowType = DimType.ARROW_TYPE.ArrowArch;
            type.ArrowSize = 30;
            type.TextColor = Color.Green;
            if (DarwModel) ge.DrawLine(sp, ep);
            for (int i = 0; i < XLen.Count; i++)
            {
                sp += Vector2d.XAxis * XLen[i];
                ep += Vector2d.XAxis * XLen[i];
                if (DarwModel) ge.DrawLine(sp, ep);
                // Column i is tagged with i and row i with -i-1, the encoding ReceiveInput decodes
                // to tell the axes apart.
                if (!DarwModel) ge.EditText(i);
                // Each dimension spans one cell, sits 300 away from the grid's edge, and shows the
                // cell length as its text.
                if (!DarwModel) Geometry.DrawRotatedDim(ge, type, oldx, sp, sp - Vector2d.YAxis * 300, (oldx - sp).Length() + "", 0);
                oldx = sp;
            }
            Point2d sp1 = new Point2d(-100, 0);
            Point2d sp2 = new Point2d(x + 100, 0);
            oldx = sp1;
            double a = Math.PI / 2;
            if (DarwModel) ge.DrawLine(sp1, sp2);
            for (int i = 0; i < YLen.Count; i++)
            {
                sp1 += Vector2d.YAxis * YLen[i];
                sp2 += Vector2d.YAxis * YLen[i];
                if (DarwModel) ge.DrawLine(sp1, sp2);
                if (!DarwModel) ge.EditText(-i - 1);
                if (!DarwModel) Geometry.DrawRotatedDim(ge, type, oldx, sp1, sp1 - Vector2d.XAxis * 300, (sp1 - oldx).Length() + "", a);
                oldx = sp1;
            }
            // The marker is two 100-long strokes through basePt tilted by +18 and -18 degrees
            // (π/10).
            double k = Math.PI / 10;
            Vector2d v = Vector2d.XAxis.Rotate(k);
            sp = basePt + v * 50;
            ep = basePt - v * 50;
            ge.SetColor(Color.Red);
            ge.DrawPolyline(new List<Point2d> { sp, ep }, 5, false);
            v = Vector2d.XAxis.Rotate(-k);
            sp = basePt + v * 50;
            ep = basePt - v * 50;
            ge.DrawPolyline(new List<Point2d> { sp, ep }, 5, false);
        }
        public override void GetGripPoints(List<Grip> grips)
        {
            grips.Add(new BaseGrip(this, basePt.To3d(), 0));
        }
        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            int p = (int)g.Data;
            // Only basePt moves; the grid itself stays at the origin.
            basePt += offset.To2d();

        }
        /// <summary>
        /// Returns the start and end of cell p as running sums, e.g. lengths {500,300,400} with p=1
        /// give [500,800]; null when p is outside the list.
        /// </summary>
        private double[] getx(List<double> Len, int p)
        {
            double[] a = new double[2];
            double v = 0;
            for (int i = 0; i < Len.Count; i++)
            {
                if (i == p)
                {
                    a[0] = v;
                    a[1] = v + Len[i];
                    return a;
                }
                v += Len[i];
            }
            return null;
        }
        /// <summary>
        /// data names a column when non-negative, or row |data|-1 when negative. A single new value
        /// first reshapes every BELine over that cell, zero meaning delete. Several values replace
        /// the cell with that many cells and leave polygons untouched. Example: XLen {500,500} with
        /// "200 300" on column 0 becomes {200,300,500}.
        /// </summary>
        public override bool ReceiveInput(string txt, object data)
        {
            List<double> ls = ECommon.ToDoubles(txt);
            if (ls == null || ls.Count == 0) return false;
            int t = (int)data;
            bool IsX = t > -1;
            t = !IsX ? Math.Abs(t) - 1 : t;
            List<double> Lens = IsX ? XLen : YLen;
            var edit = Doc();
            if (ls.Count == 1)
            {
                // An unchanged single value returns false before anything is edited.
                if (Lens[t] == ls[0]) return false;
                double[] ints = getx(Lens, t);
                if (ints != null)
                {
                    var bs = edit.Where(F => F is BELine).Select(F => (BELine)F).ToList();
                    if (bs != null && bs.Count > 0)
                        bs.ForEach(F =>
                        {
                            // Passes new length, old length and cell start; a polygon left with
                            // fewer than three points is removed from the document.
                            if (F.UpdatePt(ints, IsX, new double[] { ls[0], Lens[t], ints[0] }))
                            {
                                edit.Remove(F);
                            }
                        });
                }
            }
            Lens[t] = ls[0];
            ls.RemoveAt(0);
            while (ls.Count > 0)
            {
                // Each extra value goes right after the previous one, so the typed order is kept.
                if (t == Lens.Count - 1)
                {
                    Lens.Add(ls[0]);
                }
                else
                    Lens.Insert(t + 1, ls[0]);
                t++;
                ls.RemoveAt(0);
            }
            // Any length under 10, including a zero used to delete a cell, is dropped.
            Lens.RemoveAll(F => F < 10);
            edit.ClearSeleEntityS();
            // After the lists change, the document view is rebuilt and redrawn.
            edit.Created(null);
            edit.Show();
            edit.ShowAll();
            return true;
        }
        public override void ReadFiele(SnowFile f)
        {
            // Version 0 holds the lengths as Int32 arrays, higher versions as double arrays; a
            // negative version reads neither and keeps the current lists.
            int v = f.ReadInt16();
            if (v == 0)
            {
                XLen = f.ReadInt32Array().Select(F => (double)F).ToList();
                YLen = f.ReadInt32Array().Select(F => (double)F).ToList();
            }
            else if (v > 0)
            {
                XLen = EHelp.ReadDoubleArray(f);
                YLen = EHelp.ReadDoubleArray(f);
            }
            ReadFile(f);
        }
        public override void WriteFiele(SnowFile f)
        {
            // Always writes version 1, so saved files take the double-array branch of ReadFiele;
            // no base-class data is written, matching ReadFiele.
            f.WriteInt16(1);
            EHelp.WriteDoubleArray(f, XLen);
            EHelp.WriteDoubleArray(f, YLen);
            WriteFile(f);
        }
        public void ReadFile(SnowFile f)
        {
            // basePt and count follow the lengths in every version.
            basePt = f.ReadPoint2d();
            count = f.ReadInt32();
        }
        public void WriteFile(SnowFile f)
        {
            f.WritePoint2d(basePt);
            f.WriteInt32(count);
        }
    }
}
