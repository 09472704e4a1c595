/*
 * Models a formwork slab as a list of polygons with a thickness, a label anchor point `Mp`, and an
 * elevation and quantity fields inherited from `MBBase`. It draws the polygons and two editable
 * labels: the number above `Mp` and the thickness below it. It exposes grips for every vertex and
 * for `Mp`, and serializes with a layout flag so that older files without `Mp` still load.
 * `CalcMian` builds the side faces and bottom area, and the `CalcMianJi_*` methods then adjust
 * those faces against beams, columns and other slabs that overlap the padded `Bound`.
 * `SuanShiHeBing` reads `listMian` and `DiMian`, so it expects `CalcMian` to have run first; it
 * sums the surviving formula terms into `MianJi` and builds `TiJi`.
 */
using System;
using System.Linq;
using Snow;
using System.Collections.Generic;
using System.ComponentModel;
using ICSharpCode.SharpZipLib.Zip;
using System.Windows.Forms;

namespace Template
{
    /// <summary>
    /// CAD绘图实体
    /// </summary>
    public class MBEntity : MBBase
    {
        #region 属性

        /// <summary>
        /// 中心点
        /// </summary>
        [Browsable(false)]
        public Point2d Mp { get { return iv; } set { iv = value; } }
        /// <summary>
        /// The polygon box padded by 10 on every side, used as a coarse overlap test; e.g. polygons
        /// spanning (0,0)-(100,50) give (-10,-10)-(110,60).
        /// </summary>
        [Browsable(false)]
        public Bound2d Bound
        {
            get
            {
                Bound2d bound = AreaList.Bound;
                bound.X2 = bound.X2 + 10;
                bound.Y2 = bound.Y2 + 10;
                bound.X1 = bound.X1 - 10;
                bound.Y1 = bound.Y1 - 10;
                return bound;
            }
        }
        /*-------------------------------------------*/
        /// <summary>
        /// 所有点列
        /// </summary>
        public PolygonList AreaList =new PolygonList();
        /// <summary>
        /// 厚度
        /// </summary>
        [Category("模板信息"), DisplayName("厚度(mm)")]
        public double HouDu { set { houDd = value; } get { return houDd; } }
        /// <summary>
        /// Always reports 0 and has no setter.
        /// </summary>
        [Category("模板信息"), DisplayName("边数(个)")]
        public int BianShu { get { return 0; } }
        /// <summary>
        /// Extra volume text appended to `TiJi` in `SuanShiHeBing`; `CalcMian` clears it at the
        /// start of each calculation.
        /// </summary>
        public string otherTiJi = "";//梁模板体积

        private double houDd = 0;
        #endregion

        #region 构造函数

        /// <summary>
        /// Leaves `AreaList` empty and `Mp` at its default value.
        /// </summary>
        public MBEntity()
        {
            color = System.Drawing.Color.Green;
            Layer = "E模板板";
        }
        /// <summary>
        /// `Mp` is placed at the bounding-box centre; e.g. a polygon spanning (0,0)-(200,100) gives
        /// `Mp` (100,50).
        /// </summary>
        public MBEntity(Polygon pol,  double zhuG)
        {
            AreaList.Add(pol); 
            HouDu = zhuG; 
            color = System.Drawing.Color.Green;
            Layer = "E模板板";
            Bound2d bound = AreaList.Bound;
            Mp = new Point2d(bound.X1 + (bound.X2 - bound.X1) * 0.5, bound.Y1 + (bound.Y2 - bound.Y1) * 0.5);
        }
        /// <summary>
        /// Same as the polygon constructor but also sets the number and builds the polygon from raw
        /// points.
        /// </summary>
        public MBEntity(Point2d[] pts,String bianH, double banhou)
        {
            AreaList.Add(new Polygon(pts));
            BianHao = bianH;
            HouDu = banhou; 
            Bound2d bound = AreaList.Bound;
            Mp = new Point2d(bound.X1 + (bound.X2 - bound.X1) * 0.5, bound.Y1 + (bound.Y2 - bound.Y1) * 0.5);
            color = System.Drawing.Color.Green;
            Layer = "E模板板";
        }

        #endregion
        #region 继承函数
        /// <summary>
        /// Backing field for `Mp`.
        /// </summary>
        private Point2d iv;
        /// <summary>
        /// 绘制
        /// </summary>
        /// <param name="e"></param>
        public override void Draw(Geometry e)
        {
            if (AreaList == null) return;
            // Each `EditText` tags the string drawn after it with a key ("BH" or "GD") in
            // `data[0]`; `ReceiveInput` reads that key back to decide which property the edited
            // text updates.
            e.DrawPolygonList(AreaList, 0);
            e.SetColor(System.Drawing.Color.Yellow);
            e.EditText(new object[] { "BH", this.BianHao });
            // Number is drawn 45 units above `Mp`, and the thickness 45 units below it.
            e.DrawString(BianHao, (Mp + Vector2d.YAxis * 45).To3d(), 180,0, 0.7,5);
            e.EditText(new object[] { "GD", this.BianHao });
            e.DrawString(HouDu+"", (Mp-Vector2d.YAxis*45).To3d(), 180,0, 0.7,9);
        }

        public override bool ReceiveInput(string txt, object data)
        {
            // `data` must be an `object[]` whose first element is a string, otherwise these casts
            // throw.
            string str = (string)((object[])data)[0];
            switch (str)
            {
                // Entering "?" clears the number.
                case "BH": { txt = txt.Trim(); if (txt == "?") txt = ""; BianHao = txt; } break;
                // Thickness text must parse as a number; otherwise the previous thickness is kept.
                case "GD": { double hd; if (double.TryParse(txt, out hd)) HouDu = hd; } break;                 
                default: break;
            }
            // Reports the input as handled even for unknown keys or unparsable thickness.
            return true;
        }

        /// <summary>
        /// 获得关键点
        /// </summary>
        /// <param name="grips"></param>
        public override void GetGripPoints(List<Grip> grips)
        {
            // 多边形上的点
            for (int i = 0; i < AreaList.Count; i++)
            {
                for (int j = 0; j < AreaList[i].Count; j++)
                {
                    // Grip data `{"PT", i, j}` records the polygon and vertex index that
                    // `MoveGripPoints` decodes.
                    grips.Add(new Grip(this, AreaList[i][j].To3d(), new object[] { "PT", i, j }));
                }
            }
            // Centre grip carries only a tag, since moving it changes `Mp` alone.
            grips.Add(new Grip(this, Mp.To3d(), new object[] { "MPT", 0 }));
        }
        /// <summary>
        /// 移动关键点
        /// </summary>
        /// <param name="g"></param>
        /// <param name="offset"></param>
        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            object[] data = (object[])g.Data;
            string ss = (string)data[0];
            if (ss == "PT")
            {
                int i = (int)data[1];
                int j = (int)data[2];
                // The 3D offset is flattened to 2D and the vertex is replaced in place.
                Point2d pt = AreaList[i][j] + offset.To2d();
                AreaList[i].SetAt(j, pt);
            }
            else if (ss == "MPT")
            {
                // Only the label anchor moves; the polygons stay where they are.
                Mp = (Mp.To3d() + offset).To2d();
            }
        }
        /// <summary>
        /// 读取文件（反序列化）
        /// </summary>
        /// <param name="f"></param>
        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            // Layout flag: 0 means `Mp` was not stored and is rebuilt as the box centre; 1 means
            // `Mp` follows the thickness. Other values leave `Mp` unchanged.
            int bb = f.ReadInt16();
            AreaList = f.ReadPolygonList();
            HouDu = f.ReadDouble();
            if (bb == 0)
            {
                Bound2d bound = AreaList.Bound;
                Mp = new Point2d(bound.X1 + (bound.X2 - bound.X1) * 0.5, bound.Y1 + (bound.Y2 - bound.Y1) * 0.5);
            }
            else if (bb == 1)
            {
                Mp = f.ReadPoint2d();                
            }
        }
        /// <summary>
        /// 写入文件(序列化）
        /// </summary>
        /// <param name="f"></param>
        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);

            // Always writes flag 1. The field order (flag, polygons, thickness, `Mp`) must match
            // `ReadFiele`.
            f.WriteInt16(1);
            f.WritePolygonList(AreaList);
            f.WriteDouble(HouDu);
            f.WritePoint2d(Mp);
        }
        /// <summary>
        /// 移动
        /// </summary>
        /// <param name="m"></param>
        public override void Transform(Matrax3d m)
        {
            base.Transform(m);

            if (AreaList != null)
                foreach (var v in AreaList)
                    for (int i = 0; i < v.Count; i++)
                    {
                        // Every vertex of every polygon is transformed in place, and `Mp` is
                        // transformed after them so the labels follow the shape.
                        Point2d pt1 = v.At(i).Transform(m);
                        v.SetAt(i, pt1);
                    }
            Mp = Mp.Transform(m);
        }
        #endregion

        #region 计算方法
        /// <summary>
        /// 双击编辑
        /// </summary>
        /// <returns></returns>
        public override bool DoubleClickEdit()
        {
            // Values are copied back only when the dialog closes with OK.
            ShowTxt fx = new ShowTxt(this);
            DialogResult dr = fx.ShowDialog();
            if (dr == DialogResult.OK)
            {
                this.MianJi = fx.MianJi;
                this.DiMian = fx.DiMianJi; 
                this.TiJi = fx.TiJi;
                this.BeiZhu = fx.BeiZhu;
                // Seeded with the current elevation.
                double biaogao = BiaoGao;
                // An unparsable elevation leaves the previous value, since BiaoGao is only
                // assigned when TryParse succeeds.
                if (double.TryParse(fx.BiaoGao, out biaogao))
                    this.BiaoGao = biaogao;
            }
            // Dialog is disposed whether or not it was confirmed.
            fx.Dispose();
            return true;
        }
        /*--------------------------------------*/
        /// <summary>
        /// 计算单体模板模量
        /// </summary>
        /// <param name="Ents1"></param>
        public override void CalcMian(List<Entity> Ents1, List<BeamShape> Ents2)
        {
            //生成面
            base.CalcMian(null, null);//将外框线存入模板清单
            // Cleared so volume text from a previous run is not appended again.
            otherTiJi = "";
            List<SegmentLine2d> LS = new List<SegmentLine2d>();
            // Every polygon, holes included, is split into its edge segments.
            this.AreaList.ForEach(F => LS.AddRange(ECommon.PtsToSL(F)));
            if (LS == null) return; 
            // Edges of length 10 or less are skipped. Each kept edge becomes a face from `BiaoGao`
            // down to `BiaoGao - HouDu`; e.g. elevation 3000 and thickness 120 give a 3000 to 2880
            // face.
            LS.ForEach(f => { if (f.Length() > 10) this.listMian.Add(new EBian(f, this.BiaoGao, -HouDu + BiaoGao , 2, true)); });
            calcDiMian();
        }
        /// <summary>
        /// 计算底面体积
        /// </summary>
        private void calcDiMian()
        {
            //多边形 or 有洞 使用分块求面积
            if (this.AreaList.Count > 1 || (this.AreaList.Count == 1 && this.AreaList[0].Count != 4))
            {
                // Holed or non-quadrilateral outlines use the absolute polygon area scaled by
                // 0.001 as the bottom-area formula.
                DiMian = YunSuan.YsMian(Math.Abs(this.AreaList.Area()) * 0.001).ToString();
            }
            else//矩形
            {
                // A four-vertex outline is tested as a rectangle from its edges. If the test
                // fails, it falls back to the area formula; otherwise the rectangle's formula is
                // used with its leading '+' removed.
                EBian Rb = IsRectangle(ECommon.PtsToSL(this.AreaList[0]).Select(F => (Linear2d)F).ToList());
                if (Rb == null)
                {
                    DiMian = YunSuan.YsMian(Math.Abs(this.AreaList.Area()) * 0.001).ToString();
                }
                else DiMian = Rb.YS.MJStr.TrimStart('+');
            }
        }
        /// <summary>
        /// 模板板和梁的接面，计算面积
        /// </summary>
        /// <param name="ListLiang"></param>
        public void CalcMianJi_Liang(List<BeamShape> ListLiang)
        {
            // Only beams whose bounds meet this slab's padded box get `CalcBan` with this slab.
            Bound2d Box = this.Bound;
            foreach (BeamShape B in ListLiang)
            {
                if (Box.Intersect(B.Bound))
                {
                    B.CalcBan(this);
                }
            }
        }
        /// <summary>
        /// 与柱子发生接触
        /// </summary>
        /// <param name="ListZhu"></param>
        public void CalcMianJi_Zhu(List<MBZhu> ListZhu)
        {
            Bound2d Box = this.Bound;
            foreach (MBZhu Z in ListZhu)
            {
                if (Box.Intersect(Z.Bound))
                {
                    // Merges this slab's faces with the faces of each overlapping rectangular
                    // column; the flag is false here and true for circular columns.
                    HeBing(this.listMian, Z.listMian, false);
                }
            }
        }
        /// <summary>
        /// 圆形柱
        /// </summary>
        /// <param name="ListCirZhu"></param>
        public void CalcMianJi_CirZhu(List<CirZhu> ListCirZhu)
        {
            Bound2d Box = this.Bound;
            foreach (CirZhu Z in ListCirZhu)
            {
                if (Box.Intersect(Z.Bound))
                {
                    HeBing(this.listMian, Z.listMian, true);
                }
            }
        }
        /// <summary>
        /// 模板面积 模板板和模板板的面积合并
        /// </summary>
        /// <param name="ListBan"></param>
        public void CalcMianJi_Ban(List<MBEntity> ListBan)
        {
            // Each of this slab's faces is checked against the faces of every slab in the list via
            // `CalcBian`.
            foreach (EBian Bian in this.listMian)
            {
                foreach (MBEntity B in ListBan)
                {
                    B.CalcBian(Bian);
                }
            }
        }
        /// <summary>
        /// Splits off part of the slab using cutting lines. Returns null when the slab's padded box
        /// misses `box`, when no line meets the outline, or when no closed piece of at least 3
        /// points results.
        /// </summary>
        public override List<Entity> CalcPartLine(List<PLine> Lines, Bound2d box)
        {
            if (!ECommon.IntersectBound(this.Bound, box)) return null; 
            // Only the largest polygon by area is used as the outline to cut.
            Polygon pol = this.AreaList.OrderByDescending(F => F.Area()).ToArray()[0];
            Column col = new Column();
            List<PLine> pLines = ECommon.PtsToSL(pol).Select(F => { col.AddLine(F.StartPoint, F.EndPoint); return new PLine(F.StartPoint, F.EndPoint); }).ToList();
            List<PLine> done = new List<PLine>();
            bool isP = true;
            foreach (PLine pl in Lines)
            {
                if (done.IndexOf(pl) > -1) continue;
                // Lines with both ends inside or on the outline are added but do not count as
                // crossings. Other lines are added, and clear `isP`, when their bounds meet an
                // outline edge's bounds.
                if (pol.PointInPolygon(pl.Sp) != 0 && pol.PointInPolygon(pl.Ep) != 0)
                {
                    col.AddLine(pl.Sp, pl.Ep);
                    continue;
                }
                else foreach (PLine pp in pLines)
                    {
                        if (!pl.Bound.Intersect(pp.Bound)) continue;
                        else
                        {
                            col.AddLine(pl.Sp, pl.Ep);
                            isP=false;
                        }
                    }
            }
            if(isP) return null;
            // After pruning, the column is rebuilt from the remaining line endpoints so its points
            // match the cleaned lines.
            col.RemoveLower();
            col.RemoveSame(null);
            List<NLine> line = col.Lines.ToList();
            col.Lines = new List<NLine>();
            col.Points = new List<NPoint>();
            foreach (NLine ln in line)
            {
                col.AddLine(ln.SP.Point, ln.EP.Point);
            }
            // Clips the line network to the outline; the merged boundary points form the new
            // piece.
            Column ClpC = col.PartLine(pol);
            if (ClpC == null) return null;
            List<Point2d> points = ClpC.MergePoint(ClpC.Lines, null);
            if (points==null|| points.Count < 3) return null;
            PolygonList list = new PolygonList();
            list.Add(new Polygon(points.ToArray()));
            PolygonList oderPL = list;
            // The copy is cut after `this` has lost the piece. This order matters: the copy minus
            // the reduced slab leaves roughly the piece itself, and both then get recentred
            // labels.
            MBEntity oder = (MBEntity)Copy();
            this.AreaList -= oderPL; oder.AreaList -= AreaList;
            oder.reCalcZpt(); this.reCalcZpt();
            return new List<Entity>() { oder }; 
        }
        /// <summary>
        /// 重算
        /// </summary>
        private void reCalcZpt()
        {
            // Recentres `Mp` on the bounding box of the current polygons.
            Bound2d bound = AreaList.Bound;
            Mp = new Point2d(bound.X1 + (bound.X2 - bound.X1) * 0.5, bound.Y1 + (bound.Y2 - bound.Y1) * 0.5);
        }
        /// <summary>
        /// 该模板和该面相交的面积
        /// </summary>
        /// <param name="bian"></param>
        private void CalcBian(EBian bian)
        {
            foreach (EBian Bian in this.listMian)
            {
                // Each of this slab's faces is compared with the passed face using the same mode 2
                // as `CalcMian`.
                bian.IsChongHe(Bian, 2, false);
            }
        }
        /// <summary>
        /// 重算三维立体数据
        /// </summary>
        /// <param name="box"></param>
        /// <param name="Max"></param>
        /// <param name="Min"></param>
        /// <returns></returns>
        public override Bound2d To3DData(Bound2d box, ref double Max, ref double Min)
        {            
            // Widens the vertical range to cover this slab's top `BiaoGao` and its bottom `BiaoGao
            // - HouDu`, and merges the padded bounds into `box`.
            Max = Math.Max(Max, this.BiaoGao);
            Min = Math.Min(Min, -HouDu + BiaoGao );
            box.Merge(this.Bound);
            return box;
        }
        /// <summary>
        /// 获取3D
        /// </summary>
        /// <returns></returns>
        public override System.Collections.Generic.List<Entity> Get3DMian()
        {
            List<Entity> ml = new List<Entity>();
            foreach (Polygon pl in this.AreaList)
            {
                // One 3D panel per polygon at the slab elevation, with a quarter of the thickness
                // as its depth.
                MianBan mb = new MianBan(pl, this.BiaoGao, this.HouDu * 0.25);
                mb.color = this.color;
                ml.Add(mb);
            }
            return ml;
        }        
        /// <summary>
        /// 算式合并
        /// </summary>
        public override void   SuanShiHeBing()
        {
            if (listMian == null) return;
            //分解
            List<EBian> allBs = new List<EBian>();
            // Each face is decomposed into its parts, and those parts are turned into formula
            // terms.
            listMian.ForEach(F => allBs.AddRange(F.GetBs()));
            List<YunSuan> Ys = EBian.GetYunSuns(allBs);
            //沒啥用 某種情況會出現 好像
            for (int x = 0; x < Ys.Count; x++)
            {
                YunSuan yun = Ys[x];
                for (int y = x + 1; y < Ys.Count; y++)
                {
                    // Two terms reported as `Same` are both removed. `x--` makes the loop revisit
                    // index x; e.g. [A,B,A'] where A matches A' becomes [B].
                    if (yun.Same(Ys[y]))
                    {
                        Ys.RemoveAt(y);
                        Ys.RemoveAt(x--);
                        break;
                    }
                }
            }
            //包含重複合并
            for (int x = 0; x < Ys.Count; x++)
            {
                YunSuan yun = Ys[x];
                bool restart = false;
                for (int y = 0; y < Ys.Count && !restart; )
                {
                    if (x == y) { y++; continue; }
                    // For result 0, `Ys[y]` is dropped and the inner scan restarts at 0, shifting
                    // x when an earlier item was removed. For result 1, `Ys[x]` is dropped and the
                    // outer loop restarts at 0. Results -1 and 2 advance y.
                    switch (yun.SameMul(Ys[y]))
                    {
                        case -1: { y++; } break;
                        case 0: { Ys.RemoveAt(y); if (y < x) x--; y = -1; y++; } break;
                        case 1: { Ys.RemoveAt(x); x = -1; restart = true; } break;
                        case 2:
                        default: { y++; } break;

                    }
                }
            }
            // Terms whose `W` magnitude is at most 0.01 are discarded.
            Ys.RemoveAll(F => Math.Abs(F.W) <= 0.01);
            //計算
            Ys = Ys.OrderBy(F => F.Use).ToList();
            while (Ys.Count > 0)
            {
                YunSuan first = Ys[0];
                Ys.RemoveAt(0);
                this.MianJi += first.HeBing(Ys);
            }
            // Leading '+' signs from the first appended term are stripped.
            this.MianJi = this.MianJi.TrimStart('+');
            //梁体积
            this.TiJi = "(" + DiMian + ")*" + YunSuan.YsMian(HouDu);
            if (otherTiJi != null)
                this.TiJi += otherTiJi;
        }
        #endregion
    }
}
