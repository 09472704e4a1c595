/*
 * Models a template outline as a polygon `Area` with a height, plus a label point `Zpt` that
 * several methods reset to the centre of `Area`'s bounding box. It draws the outline and label and
 * lets the user edit them through grips, text input or a dialog. It also saves and loads itself
 * under a version tag, applies transforms, and builds face lists and a volume expression in
 * `listMian` and `TiJi`. The static `ConnZhu` command merges pairs of `MBZhu` through
 * `ConnectZhu`, and `CalcPartLine` cuts a piece off into a copy. `CalcMian` builds `listMian`
 * first; `CalcMianJi_Zhu`, `CalcMianJi_CirZhu` and `CalcHole` then compare against it or add to
 * it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using Snow;
using System.Windows.Forms;
using System.ComponentModel;

namespace Template
{
    public class MBZhu : MBBase
    {
        [DisplayName("高度(mm)")]
        [Category("模板信息")]
        public double GaoDu { get { return gaoDu; } set { gaoDu = value; } }
        [Browsable(false)]
        public Bound2d Bound
        {
            get
            {
                // Grows `Area`'s bounding box by 10 on every side, so (0,0)-(400,600) becomes
                // (-10,-10)-(410,610); the bound tests in this class all use this margin.
                var Bd = Area.Bound;
                Bd.X2 += 10;
                Bd.Y2 += 10;
                Bd.X1 -= 10;
                Bd.Y1 -= 10;
                return Bd;
            }
        }
        public Polygon Area = new Polygon();
        double gaoDu = 0;//模板高度
        public MBZhu()
        {
            this.color = Color.Magenta;
            this.Layer = "E模板柱";

        }
        public MBZhu(Polygon pol, double zhuG)
        {
            this.color = Color.Magenta;
            this.Layer = "E模板柱";
            this.gaoDu = zhuG;
            this.Area = pol;
            var bd = pol.Bound;
            // Label point at the bounding-box centre, z = 0: X 0..400 and Y 0..600 give
            // (200,300,0).
            Zpt = new Point3d(bd.X1 + (bd.X2 - bd.X1) * 0.5, bd.Y1 + (bd.Y2 - bd.Y1) * 0.5, 0);
        }
        public override void Draw(Geometry e)
        {
            e.SetMode(3);
            e.DrawPolygon(Area, 3);
            // When printing, the outline is drawn a second time as a closed polyline in mode 0,
            // over the mode 3 polygon.
            if (IsPrint)
            {
                var pys = Area.ToArray();
                e.SetMode(0);
                e.DrawPolyline(pys, 2, true);
            }

            e.SetColor(Color.Yellow);
            // The "BH" tag here is the case that `ReceiveInput` handles.
            e.EditText(new object[] { "BH", this.BianHao });
            // An empty `BianHao` shows as "?", and `ReceiveInput` turns "?" back into empty, so
            // editing the label text round-trips.
            e.DrawString(this.BianHao == "" ? "?" : this.BianHao, Zpt, 200
                , 0, 0.7, 5);

        }
        public override bool ReceiveInput(string txt, object data)
        {
            // `data` must be an object array whose first element is a string tag; any tag other
            // than "BH" is ignored, and true is returned either way.
            string txtPara = (string)((object[])data)[0];
            switch (txtPara)
            {
                case "BH":
                    txt = txt.Trim();
                    if (txt == "?") txt = "";
                    this.BianHao = txt;
                    break;
            }
            return true;
        }
        public override void GetGripPoints(List<Grip> grips)
        {
            // Each vertex gets a vertex grip and an insert grip; a two-point `Area` yields grips
            // for vertex 0 only, and the centre grip is added last.
            int nPtCount = Area.Count;
            for (int i = 0; i < Area.Count; i++)
            {
                if (nPtCount == 2 && i == 1)
                {
                    break;
                }
                var pt = Area.At(i);
                var pt1 = i == nPtCount - 1 ? Area.At(0) : Area.At(i + 1);
                Vector2d v1 = pt - pt1;
                v1 = v1.Normal();
                var ptn = v1.Rotate90() * 40;
                // Previous and next indices wrap around: with 4 vertices, i = 0 gives n = 3 and n1
                // = 1, and i = 3 gives n = 2 and n1 = 0.
                int n = i == 0 ? nPtCount - 1 : i - 1;
                int n1 = i == nPtCount - 1 ? 0 : i + 1;
                grips.Add(new Grip(this, pt.To3d(), new object[] { "PT", i, n, n1 }));
                // The insert grip sits 40 units off vertex i, perpendicular to the edge to the
                // next vertex, and stores that offset for `MoveGripPoints`.
                grips.Add(new ZhuAddPointGrip(this, (pt + ptn).To3d(), new object[] { "ZPT", i, ptn}));
            }
            grips.Add(new Grip(this, Zpt, new object[] { "MPT", 0 }));
        }
        
        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            object[] datas = (object[])g.Data;
            string sType = (string)datas[0];
            if (sType == "PT")
            {
                int nPtIndex = (int)datas[1];
                var pt = Area[(int)datas[1]] + offset.To2d();
                int nPt = (int)datas[2];
                // Dropping a vertex within tolerance 3 of its previous or next neighbour deletes
                // it instead of moving it onto that neighbour.
                if (ECommon.PtSame(Area.At(nPt), pt,3))
                {
                    Area.RemoveAt(nPtIndex);
                }
                else
                {
                    nPt = (int)datas[3];
                    if (ECommon.PtSame(Area.At(nPt), pt, 3))
                    {
                        Area.RemoveAt(nPtIndex);
                    }
                    else Area.SetAt(nPtIndex, pt);
                }
            }
            else if (sType == "MPT")
            {
                // The centre grip moves only the label point; `Area` is unchanged.
                this.Zpt += offset;
            }
            else if (sType == "ZPT")
            {
                // Only an insert grip owned by this entity may add a vertex.
                if (!g.entity.Equals(this)) return;
                int nPtIndex = (int)datas[1];
                var pt = Area[(int)datas[1]] + offset.To2d();
                pt += (Vector2d)datas[2];
                // The new vertex is the dragged position plus the stored 40-unit offset. It is
                // inserted at index i, so the original vertex i shifts to i + 1.
                Area.Insert((int)datas[1], pt);
            }
        }
        public override bool DoubleClickEdit()
        {
            // `MianJi`, `TiJi` and `BeiZhu` are copied unchanged on OK, the dialog is disposed in
            // every case, and true is always returned.
            ShowTxt sTxt = new ShowTxt(this);
            DialogResult res = sTxt.ShowDialog();
            if (res == System.Windows.Forms.DialogResult.OK)
            {
                this.MianJi = sTxt.MianJi;
                this.TiJi = sTxt.TiJi;
                this.BeiZhu = sTxt.BeiZhu;
                double output;
                // A field that fails to parse keeps its previous value.
                if (double.TryParse(sTxt.BiaoGao, out output))
                    this.BiaoGao = output;
                if (double.TryParse(sTxt.GaoDu, out output))
                    this.GaoDu = output;
            }
            sTxt.Dispose();
            return true;
        }
        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            // Field order must match `WriteFiele`: version, polygon, height. Version 0 places the
            // label at the bound centre, version 1 reads the label point from the file.
            int nV = f.ReadInt16();
            Area = f.ReadPolygon();
            GaoDu = f.ReadDouble();
            if (nV == 0)
            {
                var bd = Area.Bound;
                Zpt = new Point3d(bd.X1 + (bd.X2 - bd.X1) * 0.5, bd.Y1 + (bd.Y2 - bd.Y1) * 0.5, 0);
            }
            else if (nV == 1)
            {
                Zpt = f.ReadPoint2d().To3d();
            }//兼容之前的数据
        }
        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            // Writes version 2, then the polygon and the height, after the base fields.
            f.WriteInt16(2);
            f.WritePolygon(Area);
            f.WriteDouble(GaoDu);
        }
        public override void Transform(Matrax3d m)
        {
            base.Transform(m);

            // Vertices are replaced in place through the matrix, and the label point moves with
            // them.
            for (int i = 0; i < Area.Count; i++)
            {
                Point2d pt = Area.At(i).Transform(m);
                Area.SetAt(i, pt);
            }
            Zpt = Zpt.Transform(m);
        }
        public override void CalcMian(List<Entity> Ents1, List<BeamShape> Ents2)
        {
            base.CalcMian(null, null);
            CirZhuPts = new List<Point2d>();
            var Sls = ECommon.PtsToSL(Area);
            // One `EBian` is added per polygon edge, using `BiaoGao` and the negated `GaoDu`.
            Sls.ForEach(F => { listMian.Add(new EBian(F, BiaoGao, -GaoDu, 0)); });

            var res = this.IsRectangle(Sls.Select(F => F as Linear2d).ToList());
            var yGaodu = YunSuan.YsMian(GaoDu + BiaoGao);
            if (res != null)
            {
                // `TiJi` becomes a text expression "area*height". When the edges form a rectangle,
                // the area text comes from that rectangle with its leading '+' removed.
                TiJi = res.YS.MJStr.TrimStart(new char[] { '+' }) + "*" + yGaodu;
            }
            else TiJi = YunSuan.YsMian(Math.Abs(Area.Area()) * 0.001) + "*" + yGaodu;
        }
        /// <summary>
        /// Every face of this entity is passed to `EBian.IsChongHe` with every face of each listed
        /// column; columns whose `listMian` is null are skipped, and the call's result is not used
        /// here.
        /// </summary>
        public void CalcMianJi_Zhu(List<MBZhu> ListZhu)
        {
            foreach (var ele in listMian)
            {
                foreach (var bz in ListZhu)
                {
                    if (bz.listMian == null) continue;
                    foreach (var b in bz.listMian)
                    {
                        ele.IsChongHe(b,1);
                    }
                }
            }
        }
        public void CalcMianJi_CirZhu(List<CirZhu> ListCirZhu)
        {
            foreach (var ele in listMian)
            {
                foreach (var cir in ListCirZhu)
                {
                    if (cir.listMian == null) continue;
                    foreach (var c in cir.listMian)
                    {
                        //扣减圆弧柱是要注意到中间部分，比如双墙相连的情况，这个时候需要扣除中间部分
                        ele.IsChongHe(c, 1, true);
                    }
                }
            }
        }
        public override List<Entity> CalcPartLine(List<PLine> Lines, Bound2d box)
        {
            // Returns null when the 10-unit-grown bound misses `box`, or later when no cut piece
            // can be formed.
            if (!ECommon.IntersectBound(Bound, box)) return null;
            var col = new Column();

            // `ToList` runs the lambda at once, so every polygon edge is already in `col` when the
            // loop below starts.
            var ls = ECommon.PtsToSL(Area).Select(F => { col.AddLine(F.StartPoint, F.EndPoint); return new PLine(F.StartPoint, F.EndPoint); }).ToList();

            var QJLines = new List<PLine>();
            var newLines = new List<PLine>();//相交的线段记录下来

            bool IsAllNoIntersert = true;

            foreach (var l in Lines)
            {
                if (QJLines.IndexOf(l) > -1) continue;
                // Lines whose two endpoints are both in or on the polygon are added without
                // changing `IsAllNoIntersert`.
                if (Area.PointInPolygon(l.Sp) != PolPtPos.Out && Area.PointInPolygon(l.Ep) != PolPtPos.Out)
                {
                    col.AddLine(l.Sp, l.Ep);
                    continue;
                }

                foreach (var ll in ls)
                {
                    // Only bounding boxes are compared here, and a line is added once for each
                    // polygon edge whose box it touches.
                    if (!l.Bound.Intersect(ll.Bound)) continue;
                    col.AddLine(l.Sp, l.Ep);
                    IsAllNoIntersert = false;
                }
            }
            if (IsAllNoIntersert) return null;

            col.RemoveLower();
            col.RemoveSame();
            // The surviving lines are saved, `Lines` and `Points` are emptied, and the lines are
            // re-added, so the point set is rebuilt from the survivors only.
            var vvvvv = col.Lines.ToList();
            col.Lines = new List<NLine>();
            col.Points = new List<NPoint>();
            foreach(var itemy in vvvvv)
            {
                col.AddLine(itemy.SP.Point, itemy.EP.Point);
            }
            //以上计算快速方法

            var column = col.PartLine(Area);
            if (column == null) return null;
            var pols = column.MergePoint(column.Lines);
            // A cut outline needs at least three points to form a polygon.
            if (pols == null || pols.Count < 3) return null;
            PolygonList knifeArea = new PolygonList() { new Polygon(pols.ToArray()) };//切割边
            MBZhu newZhu = (MBZhu)this.Copy();
            PolygonList mm = new PolygonList() { Area };
            var Pols = mm - knifeArea;
            // This entity keeps the first polygon of `Area` minus the cut, the copy takes the cut
            // piece, and both labels are re-centred.
            Area = Pols[0];
            newZhu.Area = knifeArea[0];
            newZhu.reCalcZpt();
            reCalcZpt();
            return new List<Entity>() { newZhu };
        }
        void reCalcZpt()
        {
            var bd = Area.Bound;
            Zpt = new Point3d(bd.X1 + (bd.X2 - bd.X1) * 0.5, bd.Y1 + (bd.Y2 - bd.Y1) * 0.5, 0);
        }
        public override Bound2d To3DData(Bound2d box, ref double Max, ref double Min)
        {
            // Widens the height range to include `BiaoGao` and -`GaoDu`, and merges the grown
            // bound into `box`.
            Max = Math.Max(Max, BiaoGao);
            Min = Math.Min(Min, -GaoDu);
            box.Merge(this.Bound);
            return box;
        }
        public override List<Entity> Get3DMian()
        {
            // The fourth argument is a quarter of `BiaoGao` + `GaoDu`: `BiaoGao` 0 and `GaoDu`
            // 3000 give 750.
            var res = new MianLiang(Area, "柱面", BiaoGao, (BiaoGao + GaoDu) * 0.25);
            res.color = color;
            return new List<Entity> { res };
        }
        public bool IsDelKBox(Point2d Sp,Point2d Ep,Point2d Mp)
        {
            var box1 = this.Bound;
            var box2 = new Bound2d(Sp, Ep);
            if (!this.Bound.Intersect(box2)) return false;
            var n1 = this.Area.PointInPolygon(Sp);
            var n2 = this.Area.PointInPolygon(Ep);
            var n22 = this.Area.PointInPolygon(Mp);
            // True only when `Mp` lies strictly inside `Area` and `Sp` and `Ep` are inside or on
            // the boundary, once the segment's box meets the grown bound.
            return n22 == PolPtPos.In && n1 != PolPtPos.Out && n2 != PolPtPos.Out;
        }
        public double GetMaxLen()
        {
            //找到最长的边
            var sls = ECommon.PtsToSL(this.Area);
            // `Area` must yield at least one edge, since index 0 of an empty list throws.
            return sls.OrderByDescending(F => F.Length()).ToList()[0].Length();
        }
        public void CalcHole(Hole hole)
        {
            if (!this.Bound.Intersect(hole.Bound)) return;
            double b1 = this.BiaoGao, b2 = this.BiaoGao - this.GaoDu;//柱模板标高
            double b3 = hole.BiaoGao, b4 = hole.BiaoGao - hole.Height;//洞口模板标高
            // The overlap is taken between the column range [`BiaoGao`-`GaoDu`, `BiaoGao`] and the
            // hole range. Column 0..-3000 and hole -500..-1500 give `zgao` -500 and `zdi` -1500.
            double zgao = Math.Min(b3, b1);
            double zdi = Math.Max(b4, b2);
            // Ranges that do not meet are skipped; ranges that just touch still go on with zero
            // overlap.
            if (zdi > zgao) return;

            // Appends a subtraction term "-overlap*W*H" to the volume text, so 1000, W and H
            // become "-1000*W*H" after `YsMian` formatting.
            TiJi += "-" + YunSuan.YsMian(Math.Abs(zgao - zdi)) + "*" + YunSuan.YsMian(hole.W) 
                + "*" + YunSuan.YsMian(hole.H);
            // `getPoints` must return at least four corners, because indices 0 to 3 are used for
            // the six faces added below.
            List<Point2d> pps = hole.getPoints();

            listMian.Add(new EBian(pps[0], pps[1], zgao, zdi,1, false));
            listMian.Add(new EBian(pps[2], pps[3], zgao, zdi,1, false));

            listMian.Add(new EBian(pps[0], pps[3], zgao + this.BiaoGao, zdi + this.BiaoGao,0));
            listMian.Add(new EBian(pps[1], pps[2], zgao + this.BiaoGao, zdi + this.BiaoGao,0));

            listMian.Add(new EBian(pps[0], pps[1], 0, hole.H));
            listMian.Add(new EBian(pps[2], pps[3], 0, hole.H));
        }
        /// <summary>模板连接函数</summary>
        public static void ConnZhu(object obj)
        {
            // `obj` must be an `Editor`. Cancelling the first pick ends the loop, and cancelling
            // the second ends the whole command.
            var ed = (Editor)obj;
            ed.ClearSeleEntityS();
            while (true)
            {
                var res = ed.SelectEntity("请选择第一个柱墙", F => F is MBZhu);
                if (res.Status != PromptStatus.OK) break;
                MBZhu zhu1 = null;
                MBZhu zhu = (MBZhu)res.Value;
                while (true)
                {
                    var resEnt = ed.SelectEntity("请选择第二个柱墙", F => F is MBZhu);
                    if (resEnt.Status != PromptStatus.OK) return;
                    // Picking the first column again just asks for the second one again.
                    if (res.Value.Equals(resEnt.Value)) continue;
                    zhu1 = (MBZhu)resEnt.Value;
                    break;
                }

                // Both undo records are added before `ConnectZhu` changes `zhu`'s `Area`, and the
                // second column is removed only when the merge succeeds.
                ed.StartRecord();
                //撤销
                var revoke1 = new RevokeModify(zhu);
                ed.AddRecord(revoke1);
                var rev = new RevokeModify(zhu1);
                ed.AddRecord(rev);
                bool ok = zhu.ConnectZhu(zhu1);
                if (ok) ed.Remove(zhu1);
                ed.EndRecord();
                ed.ClearSeleEntityS();
                ed.Created(null);
                ed.Draw();
                ed.Commit();
            }
        }
        /// <summary>
        /// 是否墙相连
        /// </summary>
        private bool ConnectZhu(MBZhu zhu)
        {
            //方法是将2个墙柱在该方向依次向外偏，查看是否面积变化
            if (ECommon.IntersectBound(Bound, zhu.Bound,10))
            {
                Action<Polygon> action = null;
                double mianji = 0;
                // Measures how much of `zhu` lies outside this column. If more than 50 square
                // units overlap, for example 10000 total with 9900 outside, the union replaces
                // `Area`.
                var da1 = ECommon.PolCopy(zhu.Area) - this.Area;
                if (da1 != null)
                {
                    da1 = da1.Correction();
                    // The `??` creates the summing lambda once and reuses it for each polygon.
                    da1.ForEach(action??(action = F => mianji += F.Area()));
                }
                if (zhu.Area.Area() - mianji > 50)
                {
                    var cfAss = ECommon.PolCopy(this.Area) + zhu.Area;
                    cfAss = cfAss.Correction();
                    Area = cfAss[0];
                    return true;
                }
            }

            //找到每条边的链接边
            Func<Polygon, List<IdenLine>> f = para =>
            {
                var lls = new List<IdenLine>();
                for (int i = 0; i < para.Count; i++)
                {
                    // A two-point polygon yields a single edge.
                    if (para.Count == 2 && i == 1) break;
                    var pt = i == para.Count - 1 ? para.At(0) : para.At(i + 1);
                    lls.Add(new IdenLine(para.At(i), pt));
                }
                return lls;
            };
            var la1 = f(Area);
            var la2 = f(zhu.Area);

            var la = new List<Tuple<IdenLine, IdenLine, double>>();
            foreach (var la11 in la1)
            {
                var l2 = la11.ConnZhu(la2);
                if (l2 != null)
                {
                    // Each edge of this column keeps the edge of `zhu` that `ConnZhu` matches to
                    // it, with that edge's `LatelyLen` as the move distance.
                    la.Add(new Tuple<IdenLine, IdenLine, double>(la11, l2, l2.LatelyLen));
                }
            }
            if (la.Count == 0) return false;
            // The candidate with the smallest absolute distance is used.
            if (la.Count > 1) la = la.OrderBy(F => Math.Abs(F.Item3)).ToList();
            var item = la[0];
            int P1 = -1, P2 = -1;
            Point2d ptt = item.Item1.SP;
            for (int j = 0; j < Area.Count; j++)
            {
                if (ECommon.PtSame(this.Area.At(j), ptt, 2))
                {
                    if (P1 == -1)
                    {
                        ptt = item.Item1.EP;
                        P1 = j;
                        // After `SP` is found, the scan restarts from index 0 and looks for `EP`.
                        // When `SP` is never found both indices stay -1, and the equality check
                        // then returns false.
                        j = -1;
                    }
                    else
                    {
                        P2 = j;
                        break;
                    }
                }
            }
            if (P1 == P2) return false;
            Vector2d Vr = item.Item1.N.Rotate90();
            var MLen = item.Item3;
            var sp1 = this.Area.At(P1 != -1 ? P1 : 0);
            // A missing index falls back to vertex 0 only to read a point; `fFun` never moves a
            // vertex whose index is -1.
            var sp2 = this.Area.At(P2 != -1 ? P2 : 0);
            // Each call moves the edge's two vertices along the edge normal by 10*xK + MLen. Every
            // call starts from the original shape. For example, with MLen = 30, the first call
            // moves 40 and a retry with xK = -1 moves 20 from the original position.
            Func<int, PolygonList> fFun = xK =>
            {
                if (P1 != -1) this.Area.SetAt(P1, sp1 + Vr * ((10 * xK) + MLen));
                if (P2 != -1) this.Area.SetAt(P2, sp2 + Vr * ((10 * xK) + MLen));

                var cfAss1 = ECommon.PolCopy(this.Area) + zhu.Area;
                cfAss1 = cfAss1.Correction();
                return cfAss1;
            };

            // A result counts as success when the union is a single polygon; the sign of `MLen` is
            // tried first and the opposite sign second.
            var rrr = MLen > 0 ? 1 : -1;
            var res = fFun(rrr);
            if (res.Count > 1) res = fFun(-rrr);
            // On this failure path the vertices of Area are put back, because fFun edits them
            // in place.
            if (res.Count > 1)
            {
                if (P1 != -1) this.Area.SetAt(P1, sp1);
                if (P2 != -1) this.Area.SetAt(P2, sp2);
                return false;
            }
            // `Area` takes the single merged polygon.
            Area = res[0];

            return true;
        }
    }
}
