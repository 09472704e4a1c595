/*
 * Models a rectangular hole as a corner point, a direction angle and two side lengths, and lets an
 * editor draw, grip-edit, transform and save it. It also carries two integer values, a hole height
 * and a relative height difference, which are drawn as text. ZhuDong_Fun asks for two points and
 * finds MBZhu entities between them. For each one, calcHole uses ZhuDongLine.IsHave to find the
 * two polygon edges that the picked line crosses nearest on either side. Those four corner points
 * become a new Hole. Get3DMian turns a slightly widened copy into a MianDong for the 3D output.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Snow;
using System.ComponentModel;

namespace Template
{
    //洞
    public class Hole : Snow.Entity
    {


        #region 属性
        /// <summary>
        /// The first corner. Every corner comes from InPt, Angle, W and H through getPoints, so
        /// these four fields fully define the shape.
        /// </summary>
        Point2d InPt;

        /// <summary>
        /// Angle is in radians, since it feeds Math.Cos and Math.Sin. It gives the direction of the
        /// W side, and H runs along its 90-degree rotation.
        /// </summary>
        double Angle;

        /// 
        /// 横向长度 
        /// 
        public double W;

        ///
        /// 纵向
        /// 
        public double H;

        /// <summary>
        /// Anchor for the labels, the circle and the move grip. It is rebuilt with BanBox after
        /// shape edits and after reading, and it is never written to file.
        /// </summary>
        private Point2d mpt;

        [DisplayName("洞高(mm)"), Category("模板信息")]
        public int Height
        {
            get
            {
                return height;
            }
            set
            {
                height = value;
            }
        }
        private int biaoGao = 0;
        private int height = 0;//洞高 mm
        public bool IsPrint = false;    // 是否打印

        [DisplayName("相对高差(mm)"), Category("模板信息")]
        public int BiaoGao
        {
            get
            {
                return biaoGao;
            }
            set
            {
                biaoGao = value;
            }
        }

        /// <summary>
        /// Built from the current corners on every read, so it always follows the latest InPt,
        /// Angle, W and H.
        /// </summary>
        [Browsable(false)]
        public Bound2d Bound
        {
            get
            {
                return new Bound2d(this.getPoints());
            }
        }

        #endregion
        #region 构造

        public Hole()
        {
        }

        /// <summary>
        /// pts must hold at least three points in the order calcHole returns. mpt is taken from the
        /// given points before setData fills in the geometry.
        /// </summary>
        public Hole(List<Point2d> pts,int h,int bg)
        {
            color = System.Drawing.Color.White;
            biaoGao = bg;
            height = h;
            BanBox BD = new BanBox(pts);
            mpt = BD.GetModPt();
            setData(pts);
        }
        #endregion


        // 模板绘图
        public override void Draw(Geometry e)
        {
            List<Point2d> pts = this.getPoints();
            e.DrawPolyline(pts, 5, true);
            // Draws both diagonals, 0 to 2 and 1 to 3, inside the outline.
            e.DrawPolyline(new Point2d[2] { pts[0], pts[2] }, 3, false);
            e.DrawPolyline(new Point2d[2] { pts[1], pts[3] }, 3, false);

            e.SetColor(System.Drawing.Color.Lime);
            // The "GD" and "BG" keys are the same ones ReceiveInput switches on.
            e.EditText(new object[2] { "GD", this.Height });
            e.DrawString(this.Height + "", this.mpt.To3d(), 150, Angle, 0.7, 6);
            e.EditText(new object[2] { "BG", this.BiaoGao });
            e.DrawString(" " + this.BiaoGao, this.mpt.To3d(), 150, Angle, 0.7, 4);

            e.DrawCircle(mpt.To3d(), 20);

        }


        //// 计算相关

        public List<Point2d> getPoints()
        {
            // Corners come back counter to the W then H order: InPt, InPt+vW, InPt+vW+nH, InPt+nH.
            Vector2d v = new Vector2d(Math.Cos(Angle), Math.Sin(Angle));
            Vector2d n = v.Rotate90();
            Point2d pt1 = InPt + n * H;
            Point2d pt2 = this.InPt + v * W;
            Point2d pt3 = pt2 + n * H;

            return new List<Point2d>() { this.InPt, pt2, pt3, pt1 };
        }


        /// 
        ///两点计算出 InPt  Angle  H W （因为行车路线墙方向和洞口墙方向不平行）
        /// 
        private void setData(List<Point2d> pts)
        {
            this.InPt = pts[0];
            this.Angle = (pts[1] - pts[0]).Angle();
            // The += works only because W and H start at zero here. For example, points (0,0),
            // (800,0), (800,300) give Angle 0, W 800 and H 300.
            this.W += (pts[1] - pts[0]).Length();
            this.H += (pts[1] - pts[2]).Length();
        }

        public override bool ReceiveInput(string txt, object data)
        {
            string key = (string)((object[])data)[0];
            int v;
            switch (key)
            {
                case "BG":
                    // Non-numeric text keeps the previous value.
                    if (int.TryParse(txt, out v)) this.BiaoGao = v;
                    break;
                case "GD":
                    if (int.TryParse(txt, out v)) this.Height = v;
                    break;
            }
            // Returns true even for an unknown key or text that does not parse.
            return true;
        }

        public override void GetGripPoints(List<Grip> grips)
        {
            grips.Add(new Grip(this, mpt.To3d(), new object[2] { "MPT", 0 }));
            // This local W shadows the field. Half of H places the two PT grips at the midpoints
            // of the sides at corners 0 and 1.
            double W = this.H * 0.5;        //半个管道宽         
            Vector2d v = new Vector2d(Math.Cos(Angle), Math.Sin(Angle)).Rotate90();
            List<Point2d> pts = this.getPoints();
            grips.Add(new Grip(this, (pts[0] + v * W).To3d(), new object[2] { "PT", 0 }));
            grips.Add(new Grip(this, (pts[1] + v * W).To3d(), new object[2] { "PT", 1 }));
        }

        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            object[] data = (object[])(g.Data);
            string key = (string)data[0];
            switch (key)
            {
                case "PT":
                    Vector2d v = new Vector2d(Math.Cos(Angle), Math.Sin(Angle));
                    Vector2d n = v.Rotate90();

                    int index = (int)data[1];
                    // Only the offset's component along v counts. Dragging grip 0 by +200 along v
                    // makes W go from 1000 to 800 and moves InPt 200 forward, so the far side
                    // stays put.
                    if (index == 0)
                    {
                        Vector2d off = offset.To2d();
                        double kk = off * v;
                        this.W = this.W - kk;
                        this.InPt += v * kk;
                    }
                    else if (index == 1)
                    {
                        // Grip 1 moves only the far side. W grows by the offset projected on v,
                        // and any sideways movement is ignored.
                        Vector2d os = offset.To2d();
                        this.W = this.W + v * os;
                    }
                    else if (index == 3)
                    {
                        Vector2d os = offset.To2d();
                        this.W = this.W - v * os;
                        this.H = this.H + n * os;
                        this.InPt += v * (v * os);
                    }
                    else if (index == 2)
                    {
                        Vector2d os = (g.Point + offset).To2d() - this.InPt;
                        this.W = v * os;
                        this.H = n * os;
                    }
                    // Any PT edit changes the corners, so mpt is rebuilt from them.
                    BanBox BD = new BanBox(this.getPoints());
                    this.mpt = BD.GetModPt();
                    break;
                case "MPT":
                    // Moves the whole hole, the start corner and the label point alike, without
                    // reshaping it.
                    this.InPt += offset.To2d();
                    this.mpt = this.mpt + offset.To2d();
                    break;
            }
        }

        #region IO
        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            // Fields must be read in exactly the order WriteFiele writes them: version, biaoGao,
            // height, InPt, H, W, Angle.
            short ver = (f.ReadInt16());
            this.biaoGao = f.ReadInt32();
            this.height = f.ReadInt32();
            this.InPt = f.ReadPoint2d();
            this.H = f.ReadDouble();
            this.W = f.ReadDouble();
            this.Angle = f.ReadDouble();
            // mpt is not stored, so it is rebuilt from the corners once they are loaded.
            BanBox BD = new BanBox(this.getPoints());
            this.mpt = BD.GetModPt();
        }

        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            // Writes version number 0 ahead of the fields.
            f.WriteInt16(0);
            f.WriteInt32(this.biaoGao);
            f.WriteInt32(this.height);
            f.WritePoint2d(this.InPt);
            f.WriteDouble(this.H);
            f.WriteDouble(this.W);
            f.WriteDouble(this.Angle);
        }
        #endregion

        public override void Transform(Matrax3d m)
        {
            List<Point2d> pts = this.getPoints().Select(F => F.Transform(m)).ToList();
            this.mpt = this.mpt.Transform(m);
            Vector2d v = pts[1] - pts[0];
            this.W = v.Length();
            this.H = (pts[3] - pts[0]).Length();
            // A mirroring transform puts corner 3 on the negative side of v's normal. Starting
            // from corner 1 with v reversed makes corner 3's side positive again, which keeps the
            // same four corners and a positive H.
            if (v.Rotate90() * (pts[3] - pts[0]) < 0) { this.InPt = pts[1]; v = pts[0] - pts[1]; }
            else this.InPt = pts[0];
            this.Angle = v.Angle();
        }

        #region 三维数据内容
        public Bound2d To3DData(Bound2d box, ref double Max, ref double Min)
        {
            Bound2d b2d = new Bound2d();
            return b2d;

        }

        #region 生成3维的洞部分
        public List<Entity> Get3DMian()
        {
            Hole D3 = (Hole)Copy(); //得到对应的底部模板
            Vector2d v = new Vector2d(Math.Cos(D3.Angle), Math.Sin(D3.Angle)).Rotate90();
            // Shifts the copy 2 back across its width and adds 4 to H, so the 3D hole is 2 wider
            // on each long side while W stays the same.
            D3.InPt -= (v * 2);               // 往相反方向扩起啊
            D3.H += 4;

            MianDong md = new MianDong(D3.getPoints(), "柱洞",BiaoGao, Height);
            md.color = System.Drawing.Color.FromArgb(1, 1, 1);
            return new List<Entity>() { md };

        }
        #endregion

        #endregion

        #region 柱洞直接分割  2018--9-16
        public List<Entity> CalcPartLine(List<PLine> Lines, Bound2d box)
        {
            return null;
        }
        #endregion


        public static void ZhuDong_Fun(object obj)
        {
            Editor t = (Editor)obj;
            t.ClearSeleEntityS();
            // Cancelling either prompt returns before anything is cleared from the drawing or
            // added to it.
            PromptPointResult p3 = t.GetPoint("指定起点");
            if (p3.Status != PromptStatus.OK) return;

            Point2d sp = p3.Value.To2d();
            Point3d Sp = p3.Value;

            PromptPointResult p4 = t.GetPoint("指定终点", Sp);
            if (p4.Status != PromptStatus.OK) return;
            Point3d Ep = p4.Value;

            // When no MBZhu is found, nothing is added and nothing is committed.
            List<Entity> Fives = t.FindEntityAll(Sp, Ep, false, F => F is MBZhu);
            if (Fives.Count == 0) return;

            ZhuDongLine Line = new ZhuDongLine(Sp.To2d(), Ep.To2d());
            EStep es = EStep.GetModel();

            Fives.ForEach(F =>
            {
                // Columns whose outline does not give an edge on each side of the line are
                // skipped.
                List<Point2d> pts = calcHole((MBZhu)F, Line, t);
                if (null != pts)
                    t.AddEntity(new Template.Hole(pts, es.ZhuDongGD, es.ZhuDongBG));
            });

            // The new holes are finalized and committed once, after the whole loop.
            t.Created(null);
            t.Commit();


        }

        static List<Point2d> calcHole(MBZhu zhu, ZhuDongLine Line, Editor edit)
        {
            List<ZhuDongLine> Segs = new List<ZhuDongLine>();
            // Walks Area as a closed ring, so the last point pairs with the first.
            for (int i = 0; i < zhu.Area.Count; i++)
            {
                // A two-point Area tests its one edge and then gives up.
                if (zhu.Area.Count == 2 && i == 1) return null;
                Point2d p2 = i == zhu.Area.Count - 1 ? zhu.Area[0] : zhu.Area[i + 1];
                ZhuDongLine zh = new ZhuDongLine(zhu.Area[i], p2);
                if (zh.IsHave(Line)) { Segs.Add(zh); }
            }
            // Both a left-side edge and a right-side edge are needed, so fewer than two matches
            // cannot form a hole.
            if (Segs.Count < 2) return null;
            List<ZhuDongLine> XLine = new List<ZhuDongLine>();
            for (int i = 0; i < Segs.Count; i++)
            {
                // Splits by the sign of the stored offset. Positive offsets go to XLine and the
                // rest stay in Segs, while i-- keeps the index right after each removal.
                if (Segs[i].Tag.Item1 > 0)
                {
                    XLine.Add(Segs[i]);
                    Segs.RemoveAt(i--);
                }
            }
            if (XLine.Count < 1 || Segs.Count < 1) return null;

            // Picks the nearest edge on each side: the smallest positive offset and the largest
            // non-positive one.
            if (XLine.Count > 1) XLine = XLine.OrderBy(F => F.Tag.Item1).ToList();
            if (Segs.Count > 1) Segs = Segs.OrderByDescending(F => F.Tag.Item1).ToList();
            // Corners 0 and 1 lie on the Segs edge and corners 2 and 3 on the XLine edge. The
            // Hole's W therefore runs along the Segs edge and its H spans the gap.
            return new List<Point2d>() { Segs[0].Tag.Item2, Segs[0].Tag.Item3, XLine[0].Tag.Item3, XLine[0].Tag.Item2 };
        }

    }

    public class ZhuDongLine
    {
        public Point2d Sp;
        public Point2d Ep;
        /// <summary>
        /// Edge direction from Normal(). The threshold in IsHave treats its dot products as
        /// cosines.
        /// </summary>
        public Vector2d N;

        public override string ToString()
        {
            // Gives the dot of N with the segment vector, which equals the length when N is a unit
            // vector.
            return "" + (N * (Ep - Sp));
        }

        /// <summary>
        /// Reads Tag, so it needs a prior successful IsHave. Otherwise Tag is still null.
        /// </summary>
        public void Draw(Editor doc)
        {
            DbPolyline Line = new DbPolyline(new Point2d[] { Sp, Ep }, 10,false);
            doc.AddEntity(Line);
            Line.Created();
            DbCircle D = new DbCircle(Tag.Item2.To3d(), 30);
            D.color = System.Drawing.Color.Blue;
            DbCircle D2 = new DbCircle(Tag.Item3.To3d(), 30);
            doc.AddEntity(D);
            doc.AddEntity(D2);
            doc.Draw();
        }

        /// <summary>
        /// Set by IsHave: the signed offset of the line from this edge, then the line's start and
        /// end projected onto this edge.
        /// </summary>
        public Tuple<double, Point2d, Point2d> Tag = null;
        public ZhuDongLine() { }

        public ZhuDongLine(Point2d sp, Point2d ep)
        {
            this.Sp = sp;
            this.Ep = ep;
            this.N = (this.Ep - this.Sp).Normal();
        }

        public bool IsHave(ZhuDongLine Line)
        {
            double per = this.N * Line.N;
            // With unit directions, this rejects edges more than about 49 degrees off the line, in
            // either direction.
            if (Math.Abs(per) < 0.65) return false;
            Point2d sp = Sp;
            Point2d ep = this.Ep;
            // Flips the edge ends to run the same way as the line, so nn90 points to the same side
            // for every edge.
            if (per < 0) { sp = this.Ep; ep = this.Sp; }
            Snow.Vector2d wv1 = sp - Line.Sp;
            Snow.Vector2d wv2 = ep - Line.Sp;
            double d1 = Line.N * wv1;
            double d2 = Line.N * wv2;
            double d3 = Line.N * (Line.Ep - Line.Sp);
            // Checks that the edge's span along the line overlaps 0 to d3. For a line of length
            // 1000, an edge spanning -200 to 300 passes, while one spanning 1200 to 1500 fails.
            double maxd1 = Math.Max(0, d1);
            double mind2d3 = Math.Min(d2, d3);
            if (maxd1 > mind2d3) return false;   //不在Line范围内
            Vector2d nn = (ep - sp).Normal();
            Vector2d nn90 = (nn).Rotate90();      //起边
            // dd is the signed offset from Line.Sp to the edge's line, along nn90. p1 is Line.Sp
            // moved onto that line.
            double dd = nn90 * (sp - Line.Sp);
            Point2d p1 = Line.Sp + nn90 * dd;
            SegmentLine2d SL1 = new SegmentLine2d(this.Sp, this.Ep);
            // Both projected points must fall on this edge, within a tolerance of 5.
            if (!ECommon.IsInSL(SL1, p1, 5)) return false;
            d3 = nn90 * (sp - Line.Ep);
            // The line's end is shifted by its own offset d3, so p1 and p2 both fall on
            // this edge's own line.
            Point2d p2 = Line.Ep + nn90 * d3;
            if (!ECommon.IsInSL(SL1, p2, 5)) return false;

            // Stores the offset and both projected points for calcHole to sort and to build
            // corners from.
            this.Tag = new Tuple<double, Point2d, Point2d>(dd, p1, p2);
            return true;

        }
    }
}
