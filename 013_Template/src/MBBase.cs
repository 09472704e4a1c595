/*
 * Stores the metadata of a formwork item (number, remark, height offset, label point and text
 * angle) and a SuanShi object that holds the area, volume and base-area formula strings shown as
 * editable properties. Subclasses override CalcMian to fill listMian with EBian edges, which
 * IntersectBian can cut against a polygon. SuanShiHeBing then collapses those edges into YunSuan
 * terms and joins them into the area formula. ReadFiele and WriteFiele must keep the same field
 * order, and ToLiaoBiao copies the formulas into a table row.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Snow;
using System.Xml.Linq;



namespace Template
{
    public class MBBase : Entity
    {
        /// <summary>
        /// Stays null until CalcMian runs; IntersectBian reads it without a null check, so it needs
        /// CalcMian first.
        /// </summary>
        public List<EBian> listMian = null;
        public List<Point2d> CirZhuPts = new List<Point2d>();
        string bianGao = "";
        string beizhu = "";
        double biaoGao = 0;
        SuanShi SuanShi = new SuanShi();
        public bool IsPrint = false;
        /// <summary>
        /// Text direction as a vector. It is kept equal to (sin Zpt.Z, cos Zpt.Z) and is not saved,
        /// so ReadFiele rebuilds it from Zpt.Z.
        /// </summary>
        Vector2d Zvn;
        /// <summary>
        /// X and Y are the grip position, and Z stores the text angle in radians rather than a
        /// coordinate.
        /// </summary>
        public Point3d Zpt;
        [Category("模板信息"), Editor("System.ComponentModel.Design.MultilineStringEditor, System.Design, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(System.Drawing.Design.UITypeEditor)), DisplayName("计算式")]
        public string MianJi
        {
            get { return SuanShi.MianJi; }
            set
            {
                SuanShi.MianJi = value;
            }
        }
        [DisplayName("砼计算式(m3)"), Category("模板信息")]
        public string TiJi
        {
            get { return SuanShi.TiJi; }
            set
            {
                SuanShi.TiJi = value;
            }
        }
        [Category("模板信息"), DisplayName("底面积(m2)")]
        public string DiMian
        {
            get { return SuanShi.DiMian; }
            set
            {
                SuanShi.DiMian = value;
            }
        }
        [DisplayName("相对高差(mm)"), Category("模板信息")]
        public double BiaoGao
        {
            get { return biaoGao; }
            set { biaoGao = value; }
        }
        [DisplayName("编号"), Category("模板信息")]
        public string BianHao
        {
            get
            {
                return bianGao;
            }
            set
            {
                bianGao = value;
            }
        }
        [DisplayName("字体角度"), Category("模板信息")]
        public double JiaoDu
        {
            get
            {
                // Turns the stored direction back into the displayed angle by rotating it back a
                // quarter turn, taking the arcsine of X and passing that to ToJiaoDu. Results
                // under 0.001 in magnitude snap to exactly 0.
                double dis = ECommon.ToJiaoDu(Math.Asin(Zvn.Rotate(-Math.PI / 2).X));
                if (Math.Abs(dis) < 0.001)
                    return 0;
                return dis;
            }
            set
            {
                // The value is taken as degrees and converted to radians. The unit vector (sin a,
                // cos a) is turned a quarter turn, and atan2(X, Y) keeps Zpt.Z paired with the new
                // vector.
                double a = value * Math.PI / 180.0;
                Zvn = new Vector2d(Math.Sin(a), Math.Cos(a));
                Zvn = Zvn.Rotate90();
                Zpt.Z = Math.Atan2(Zvn.X, Zvn.Y);
            }
        }
        [Category("模板信息"), Editor("System.ComponentModel.Design.MultilineStringEditor, System.Design, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(System.Drawing.Design.UITypeEditor)), DisplayName("备注")]
        public string BeiZhu
        {
            get
            {
                return beizhu;
            }
            set
            {
                beizhu = value;
            }
        }
        public override void Draw(Geometry e)
        {


        }

        public override bool ReceiveInput(string txt, object data)
        {
            // data must be an object array whose first item is the command string; any other shape
            // throws on the cast. Only "BH" is handled and other commands are ignored, yet true is
            // returned either way.
            string command = (string)((object[])data)[0];
            switch (command)
            {
                case "BH"://编号
                    // Typing "?" clears the number.
                    txt = txt.Trim(); if (txt == "?")txt = "";
                    BianHao = txt;
                    break;
            }

            return true;
        }

        public override void GetGripPoints(List<Grip> grips)
        {

            // The single grip sits at Zpt and is tagged "BMPT" with index 0.
            grips.Add(new Grip(this, Zpt, new object[] { "BMPT", 0 }));

        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            // Version flag written by WriteFiele. Version 0 stored both strings with ReadString,
            // and any other version uses ReadText.
            int v = f.ReadInt16();
            Zpt = f.ReadPoint3d();
            biaoGao = f.ReadDouble();
            if (v == 0)
            {
                bianGao = f.ReadString();
                beizhu = f.ReadString();
            }
            else
            {
                bianGao = f.ReadText();
                beizhu = f.ReadText();
            }
            SuanShi = SuanShi.ReadFile(f);
            // Zvn is not serialized, so it is recomputed from the saved angle.
            Zvn = new Vector2d(Math.Sin(Zpt.Z), Math.Cos(Zpt.Z));
        }
        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            // Always writes version 1, so reading takes the ReadText branch.
            f.WriteInt16(1);
            f.WritePoint3d(Zpt);
            f.WriteDouble(biaoGao);
            f.WriteText(bianGao);
            f.WriteText(beizhu);
            SuanShi.WriteFile(f);

        }

        public override void Transform(Matrax3d m)
        {
            // Only the direction and the angle in Zpt.Z are updated here; Zpt's X and Y are left
            // unchanged by this method.
            Zvn = Zvn.Transform(m);
            Zpt.Z = Math.Atan2(Zvn.X, Zvn.Y);
        }

        public virtual void CalcMian(List<Snow.Entity> Ents1, List<BeamShape> Ents3 = null)
        {
            // The base version only clears the edges and resets the formulas.
            listMian = new List<EBian>();
            SuanShi.ReSet();
        }
        public void HeBing(List<EBian> ListMian, List<EBian> objBian, bool IsCir = false)
        {
            foreach (EBian eb1 in ListMian)
            {
                foreach (EBian eb2 in objBian)
                {
                    // The return value is ignored, so any merging has to happen inside EBian
                    // itself. Every edge of ListMian is tested against every edge of objBian with
                    // tolerance 1.
                    eb1.IsChongHe(eb2, 1, IsCir);
                }
            }
        }
        public void IntersectBian(Polygon Area, double Sy, double Ey)
        {
            for (int i = 0; i < listMian.Count; i++)
            {
                EBian eb1 = listMian[i];
                Bound2d box = new Bound2d(eb1.Sp, eb1.Ep);
                // Edges whose bounding box misses the polygon's box are left untouched.
                if (!box.Intersect(Area.Bound)) continue;
                Point2d mid = new Point2d(eb1.Sp.X + (eb1.Ep.X - eb1.Sp.X) * 0.5, eb1.Sp.Y + (eb1.Ep.Y - eb1.Sp.Y) * 0.5);
                int spt = Area.PointInPolygon(eb1.Sp);
                int ept = Area.PointInPolygon(eb1.Ep);
                int pt = Area.PointInPolygon(mid);
                // Codes 1 and 0 from PointInPolygon are tested directly. When the midpoint gives 1
                // and neither end gives 0, the whole edge is removed. The index is stepped back so
                // the edge that moves into slot i is not skipped.
                if (pt == 1 && spt != 0 && ept != 0)
                {
                    listMian.RemoveAt(i--);
                    continue;
                }
                List<SegmentLine2d> pline = ECommon.PtsToSL(Area);
                SegmentLine2d seg = new SegmentLine2d(eb1.Sp, eb1.Ep);
                Line2d line = new Line2d(seg);


                // Case where one end gives 1: a child edge is added from that end to where the
                // edge's line crosses a polygon side within the segment.
                if (ept ==1 || spt == 1)
                {
                    Point2d ent = spt == 1 ? eb1.Sp : eb1.Ep;
                    Point2d? spin = null;
                    foreach (SegmentLine2d p in pline)
                    {
                        Point2d[] pts = p.IntersectPoint(line);
                        if (pts == null)
                        {
                            // If a side does not intersect, the line's vector is reversed and
                            // tried once more. The reversal stays on line for the sides that
                            // follow.
                            line.Vector = line.Vector.R();
                            pts = p.IntersectPoint(line);
                            if (pts == null) continue;
                        }
                        for (int j = 0; j < pts.Length; j++)
                        {
                            if (ECommon.IsInSL(seg, pts[j], -1))
                            {
                                spin = pts[j];
                                // This break leaves only the inner loop. A later polygon side can
                                // still replace spin, so the crossing found on the last side in
                                // order is the one that is used.
                                break;
                            }
                        }
                    }
                    if (spin != null)
                    {
                        EBian nb = new EBian(ent, (Point2d)spin, Sy, Ey, 2, false);
                        eb1.Add(nb);
                    }

                }
                else
                {
                    // Otherwise the first two crossings that lie on the segment (test mode 0)
                    // become the ends of the child edge. As above, later sides can overwrite
                    // spin1.
                    Point2d? spin = null;
                    Point2d? spin1 = null;
                    foreach (SegmentLine2d p in pline)
                    {
                        Point2d[] pts = p.IntersectPoint(line);
                        if (pts == null)
                        {
                            line.Vector = line.Vector.R();
                            pts = p.IntersectPoint(line);
                            if (pts == null) continue;
                        }
                        for (int j = 0; j < pts.Length; j++)
                        {
                            if (ECommon.IsInSL(seg, pts[j], 0))
                            {
                                if (spin == null)
                                    spin = pts[j];
                                else
                                {
                                    spin1 = pts[j];
                                    break;
                                }
                            }
                        }
                    }
                    // With fewer than two crossings nothing is added.
                    if (spin != null && spin1 != null)
                    {
                        EBian nb = new EBian((Point2d)spin, (Point2d)spin1, Sy, Ey, 2, false);
                        eb1.Add(nb);
                    }


                }


            }
        }
        public virtual void SuanShiHeBing()
        {
            if (listMian == null) return;
            List<EBian> allBs = new List<EBian>();
            listMian.ForEach(F => allBs.AddRange(F.GetBs()));

            // Sub-edges are sorted by YS.fh, and for each one any later IsSame match is dropped,
            // so the first in sort order survives.
            allBs = allBs.OrderBy(F => F.YS.fh).ToList();
            for (int i = 0; i < allBs.Count; i++)
            {
                for (int j = i + 1; j < allBs.Count; j++)
                {
                    if (allBs[i].IsSame(allBs[j]))
                    {
                        allBs.RemoveAt(j--);
                    }
                }
            }

            List<YunSuan> listYS = EBian.GetYunSuns(allBs);

            for (int i = 0; i < listYS.Count; i++)
            {
                YunSuan E1 = listYS[i];
                for (int j = i + 1; j < listYS.Count; j++)
                {
                    // Two terms that match each other are both removed. j is removed first because
                    // it is greater than i, which keeps i valid. i is then stepped back so the
                    // term that moves into slot i is checked too.
                    if (E1.Same(listYS[j]))
                    {
                        listYS.RemoveAt(j);
                        listYS.RemoveAt(i--);
                        break;
                    }
                }
            }

            // GetYsGuDing consumes the Use == 0 terms and returns their grouped formula. The
            // remaining terms, sorted by Use, are taken from the front one at a time and appended
            // through their own HeBing.
            SuanShi.MianJi = GetYsGuDing(listYS);
            listYS = listYS.OrderBy(F => F.Use).ToList();
            while (listYS.Count > 0)
            {
                YunSuan E1 = listYS[0];
                listYS.RemoveAt(0);
                MianJi += E1.HeBing(listYS);

            }
            // Removes the leading '+' left by the first appended term.
            MianJi = MianJi.TrimStart(new char[] { '+' });

        }
        public void DelRepeatArea(List<EBian> allBs)
        {
            for (int i = 0; i < allBs.Count; i++)
            {
                for (int j = 0; j < allBs.Count; j++)
                {
                    if (i == j)
                        continue;
                    // Removes from the caller's list in place. Stepping j back re-checks the
                    // shifted slot. When the removed item came before i, the item at i has moved
                    // down by one, so i is also decremented to stay on the same element.
                    if (allBs[i].IsDelRepeat(allBs[j], false))
                    {
                        allBs.RemoveAt(j--);
                        if (i > j)
                            i--;
                    }
                }
            }
        }
        public virtual Bound2d To3DData(Bound2d box, ref double Max, ref double Min)
        {
            return new Bound2d();
        }
        public virtual List<Entity> Get3DMian()
        {

            return null;
        }
        public EBian IsRectangle(List<Linear2d> ls)
        {
            // Anything other than exactly four lines is rejected.
            if (ls.Count != 4) return null;
            List<Linear2d> l1 = new List<Linear2d> { ls[0] };
            List<Linear2d> l2 = new List<Linear2d>();
            for (int i = 1; i < 4; i++)
            {

                // Lines are sorted into two groups by parallelism, with tolerance 2. A line
                // parallel to neither group's last line is dropped, which makes a group count
                // wrong and returns null.
                if (l1.Last().isParallel(ls[i], 2))
                    l1.Add(ls[i]);
                else
                {
                    if (l2.Count == 0)
                        l2.Add(ls[i]);
                    else
                        if (l2.Last().isParallel(ls[i], 2))
                        l2.Add(ls[i]);
                }
            }
            if (l1.Count != 2 || l2.Count != 2) return null;
            // The casts throw if the lines are not SegmentLine2d.
            Vector2d v1 = ((SegmentLine2d)l1[0]).Vector().Normal();
            Vector2d v2 = ((SegmentLine2d)l2[0]).Vector().Normal();
            // For unit vectors the dot product is the cosine of the angle between them, so 0.017
            // allows about one degree away from square.
            if (Math.Abs(v1 * v2) > 0.017) return null;
            v2 = ((SegmentLine2d)l2[1]).Vector().Normal();
            if (Math.Abs(v1 * v2) > 0.017) return null;
            SegmentLine2d seg = (SegmentLine2d)l1[0];
            SegmentLine2d seg1 = (SegmentLine2d)l2[0];
            // The longer side becomes the edge, and the shorter side's length is passed to EBian
            // as its width.
            if (seg.Length() < seg1.Length())
            {
                SegmentLine2d seg2 = seg1;
                seg1 = seg;
                seg = seg2;
            }
            return new EBian(seg, 0, seg1.Length(), 0, true);
        }
        public virtual List<Entity> CalcPartLine(List<PLine> Lines, Bound2d box)
        {
            return null;
        }

        public string GetYsGuDing(List<YunSuan> listYS)
        {
            string retn;

            // A single term is used as it is. Otherwise only Use == 0 terms are grouped. Used
            // terms are removed from the caller's list.
            if (listYS.Count == 1)
            {
                retn = listYS[0].MJStr;
                listYS.RemoveAt(0);
            }
            else
            {
                List<Tuple<List<double>, double>> data = new List<Tuple<List<double>, double>>();
                for (int i = 0; i < listYS.Count; i++)
                {
                    YunSuan yun = listYS[i];
                    // Only terms with Use == 0 are grouped, by exact equality of H. Their W values
                    // are collected per height, and each grouped term is removed from listYS. For
                    // example, with (W 2, H 3), (W 4, H 3) and (W 5, H 1), data holds ([2,4],3)
                    // and ([5],1).
                    if (yun.Use == 0)//定高计算
                    {
                        int index = -1;
                        for (int j = 0; j < data.Count; j++)
                        {
                            if (yun.H == data[j].Item2)
                            {
                                index = j;
                                break;
                            }
                        }
                        if (index == -1)
                        {
                            data.Add(new Tuple<List<double>, double>(new List<double> { yun.W }, yun.H));
                        }
                        else
                        {
                            Tuple<List<double>, double> tuple = data[index];
                            tuple.Item1.Add(yun.W);
                            tuple = new Tuple<List<double>, double>(tuple.Item1, tuple.Item2);
                            data[index] = tuple;
                        }
                        listYS.RemoveAt(i--);
                    }
                }
                if (data.Count == 0)
                    retn = "";
                else
                {
                    // Groups with more widths come first. The example becomes "+(2+4)*3+5*1", and
                    // its leading '+' is stripped later by the caller.
                    data = data.OrderByDescending(F => F.Item1.Count).ToList();
                    string outs = "";
                    foreach (Tuple<List<double>, double> t in data)
                    {
                        if (t.Item1.Count == 1)
                            outs += "+" + t.Item1[0] + "*" + t.Item2;
                        else
                            outs += "+(" + string.Join("+", t.Item1.ToArray()) + ")*" + t.Item2;
                    }

                    outs = outs.TrimEnd(new char[] { '+' });

                    retn = outs;
                }




            }
            return retn;
        }

        public virtual void ToLiaoBiao(System.Data.DataTable dt)
        {
            System.Data.DataRow _dr = dt.NewRow();
            // The DataTable needs at least five columns. Column 0 is the layer name with "E模板"
            // removed.
            _dr[0] = Layer.Replace("E模板", "");
            _dr[1] = BianHao;
            string ds = SuanShi.DiMian;
            // The base-area and area formulas are joined with '+'. A trailing '+' is trimmed, and
            // "+-" becomes "-" so negative terms read correctly.
            if (SuanShi.MianJi != "")
            {
                ds += (ds != "" ? "+" : "") + SuanShi.MianJi;
            }
            _dr[2] = ds.TrimEnd(new char[] { '+' }).Replace("+-", "-");
            _dr[3] = SuanShi.TiJi.TrimStart(new char[] { '+' });
            _dr[4] = BeiZhu;
            dt.Rows.Add(_dr);
        }
    }
}
