/*
 * Holds a profile-template model and a plan polyline entity that uses it, plus three grip types
 * for editing. ProModel keeps a grid object (WangGe), a list of profile lines (BLs), a height H
 * and an optional image, and reads and writes them through SnowFile in a fixed order. BELine2d
 * owns one ProModel. It draws its polyline together with offset copies taken from the profiles,
 * and computes section area and volume along the polyline. It builds a formula string from these,
 * can extrude the profiles into 3D quads and can be drawn point by point through the editor. The
 * grips draw filled squares that stay the same size on screen, and two of them pass mouse actions
 * on to a BELine entity.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using ICSharpCode.SharpZipLib.Zip;
using Snow;
using System.Data;
using System.Windows.Forms;
using System.Drawing;

namespace Template
{
    /// <summary>
    /// Template data shared by every BELine2d made from it; the file methods below differ in
    /// layout, so each reader must be paired with the writer of the same layout.
    /// </summary>
    public class ProModel
    {
        #region 属性
        /// <summary>
        /// Set only by ReadFile(SnowFile), from a length-prefixed byte block; WriteFileBL does not
        /// write it.
        /// </summary>
        public Bitmap Image = null;
        #region 模板
        public string FileUrl;
        public string FileName;
        public ProFileNet WangGe = new ProFileNet();
        public List<BELine> BLs = new List<BELine>();
        /// <summary>
        /// -1 marks an unset height; on its first Draw, BELine2d turns it into the locked-height
        /// text, and that text blocks GaoDu edits.
        /// </summary>
        public double H = -1;
        #endregion
        #endregion
        public ProModel()
        {
            WangGe = new ProFileNet();
            BLs = new List<BELine>();
        }
        #region 文件
        #region 模板
        /// <summary>
        /// Layout: grid, H, line count, then each line; ReadFileBL reads the same sequence, so the
        /// two must change together.
        /// </summary>
        public void WriteFileBL(SnowFile File)
        {
            WangGe.WriteFile(File);
            File.WriteDouble(H);
            File.WriteInt32(BLs.Count);
            BLs.ForEach(F => F.WriteFile(File));
        }
        /// <summary>
        /// Returns a fresh model; FileUrl, FileName and Image are not part of this layout and stay
        /// at their defaults.
        /// </summary>
        public static ProModel ReadFileBL(SnowFile File)
        {
            ProModel model = new ProModel();
            model.WangGe.ReadFile(File);
            model.H = File.ReadDouble();
            int count = File.ReadInt32();
            for (int i = 0; i < count; i++)
            {
                BELine L = new BELine();
                L.ReadFile(File);
                model.BLs.Add(L);
            }
            return model;
        }
        #endregion
        /// <summary>
        /// Reads a base point, H and a Count that is handed back to the caller, then a second int
        /// that sets how many lines follow; zero or a negative value gives an empty list.
        /// </summary>
        public static List<BELine> ReadFile(SnowFile File, ref Point2d basePt, ref int Count, ref double H)
        {
            List<BELine> result = new List<BELine>();
            basePt = File.ReadPoint2d();
            H = File.ReadDouble();
            Count = File.ReadInt32();
            int count = File.ReadInt32();
            while (count > 0)
            {
                result.Add(new BELine(File));
                count--;
            }
            return result;
        }
        #endregion 文件
        /// <summary>
        /// Full template layout: grid (through ReadFiele), H, counted lines, then a length-prefixed
        /// image block decoded as a Bitmap.
        /// </summary>
        public static ProModel ReadFile(SnowFile file)
        {

            ProModel model = new ProModel();
            #region 外墙
            model.WangGe = new ProFileNet();
            model.WangGe.ReadFiele(file);
            model.BLs = new List<BELine>();
            model.H = file.ReadDouble();
            int count = file.ReadInt32();
            while (count > 0)
            {
                model.BLs.Add(new BELine(file));
                count--;
            }
            #endregion

            // The length tells how many bytes of image data follow, so the whole block is read
            // before decoding.
            int len = file.ReadInt32();
            byte[] bts = new byte[len];
            file.Read(bts, len);
            using (MemoryStream ms = new MemoryStream(bts))
            {
                model.Image = new Bitmap(ms);
            }
            return model;
        }
    }
    #region BL
    /*模板绘制*/
    public class BELine2d : Entity
    {
        #region 输出属性
        /// <summary>
        /// Attributes here drive the property grid: DisplayName and Category label the row, and
        /// Editor opens a multiline text box.
        /// </summary>
        [Editor("System.ComponentModel.Design.MultilineStringEditor, System.Design, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(System.Drawing.Design.UITypeEditor))]
        [DisplayName("计算式(m2)")]
        [Category("模板信息")]
        public string MianJi
        {
            // Backed by JsStr, which CalcMian regenerates through SuanShiHeBing, replacing text
            // entered by hand or in DoubleClickEdit.
            get { return JsStr; }
            set { JsStr = value; }
        }
        [DisplayName("砼计算式(m3)")]
        [Category("模板信息")]
        public double TiJi
        {
            get { return tiji; }
            set { tiji = value; }
        }
        [DisplayName("剖面面积(m2)")]
        [Category("模板信息")]
        public string PouMian
        {
            // Shows the section area times the grid count, e.g. pouMian 1.25 with count 4 gives
            // "1.25*4"; before CalcMian it shows the fixed not-calculated text.
            get { if (pouMian == 0)return "未计算"; else return pouMian + "*" + model.WangGe.count; }
        }
        [DisplayName("高度(mm)")]
        [Category("模板信息")]
        public string GaoDu
        {
            get { return gaodu; }
            set
            {
                // Edits are refused while gaodu holds the locked text, when the value does not
                // parse to exactly one integer, or when that integer is below 50; "300" stores
                // "300" and calls UpdateH(300) on the first profile.
                if (gaodu == "不可修改") return;
                List<int> hs = value.ToInts();
                if (hs == null || hs.Count != 1) return;
                if (hs[0] < 50) return;
                gaodu = hs[0] + "";
                model.BLs[0].UpdateH(hs[0]);
            }
        }
        [Category("模板信息")]
        [DisplayName("相对高差(mm)")]
        public double BiaoGao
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
        [Category("模板信息")]
        [DisplayName("三维封侧面")]
        public bool FengMian
        {
            get
            {
                return fengmian;
            }
            set
            {
                fengmian = value;
            }
        }
        [DisplayName("可用面数(个)")]
        [Category("模板信息")]
        public int MianCount
        {
            // Read-only here; filled by CalcMian and ReadFiele.
            get { return mianCount; }
        }
        [DisplayName("编号")]
        [Category("模板信息")]
        public string BianHao { get { return bianhao; } set { bianhao = value; } }
        [DisplayName("备注")]
        [Editor("System.ComponentModel.Design.MultilineStringEditor, System.Design, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(System.Drawing.Design.UITypeEditor))]
        [Category("模板信息")]
        public string BeiZhu { get { return beizhu; } set { beizhu = value; } }
        #endregion
        /// <summary>
        /// Plan vertices of the path; every offset, grip, bound and 3D result is derived from them.
        /// </summary>
        List<Point2d> _pts = new List<Point2d>();
        /// <summary>
        /// Filled by CalcMian with one item per profile line and emptied again by SuanShiHeBing.
        /// </summary>
        List<YunSuan> listMian = new List<YunSuan>();
        /// <summary>
        /// The default constructor keeps this empty model until ReadFiele replaces it.
        /// </summary>
        ProModel model = new ProModel();
        string JsStr = "";
        string beizhu = "";
        double pouMian = 0;
        double biaoGao = 0;
        int mianCount = 0;
        double tiji = 0;
        string gaodu = "不可修改";
        string bianhao = "";
        bool fengmian = false;
        /// <summary>
        /// Null until the first Draw and assigned only there, so the offsets are computed once and
        /// later profile changes do not redraw different copies.
        /// </summary>
        List<int> offs = null;
        public BELine2d()
        {

        }
        /// <summary>
        /// Shares the given model rather than copying it and sets this entity's color and layer.
        /// </summary>
        public BELine2d(ProModel m)
        {
            model = m;
            color = Color.LightCoral;
            Layer = "围墙模板";
        }
        #region 绘制
        /// <summary>
        /// On the first call it collects each profile's offsets relative to the grid base X, drops
        /// zero offsets because they match the path itself, and sets gaodu from H. It then draws
        /// the path in green at width 35 and one offset copy per offset in the entity color at
        /// width 10.
        /// </summary>
        public override void Draw(Geometry e)
        {
            if (offs == null)
            {
                offs = new List<int>();
                model.BLs.ForEach(F => offs.AddRange(F.GetInts(model.WangGe.basePt.X)));
                gaodu = model.H == -1 ? "不可修改" : model.H + "";
                offs.RemoveAll(F => F == 0);
            }
            e.SetColor(Color.Green);
            e.DrawPolyline(_pts, 35, false);
            e.SetColor(color);
            foreach (var off in offs)
            {
                var newpt = SnowTool.OffsetPolyline(_pts, off, 1);
                e.DrawPolyline(newpt, 10, false);
            }
        }
        #endregion 绘制
        #region 夹点
        /// <summary>
        /// Each grip carries its vertex index in Data, which MoveGripPoints reads back.
        /// </summary>
        public override void GetGripPoints(List<Grip> grips)
        {
            for (int i = 0; i < _pts.Count; i++)
            {
                grips.Add(new Grip(this, _pts[i].To3d(), i));
            }
        }
        /// <summary>
        /// A vertex dropped within 2 units of another vertex merges with it: the match is removed
        /// and index is moved down when it came earlier. E.g. dragging C (index 2) of A,B,C onto A
        /// removes A, index becomes 1, and _pts[1] takes the new point.
        /// </summary>
        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            var index = (int)g.Data;
            var p = _pts[index];
            p += offset.To2d();
            var poss = _pts.Where(F => ECommon.PtSame(F, p, 2)).ToList();
            if (poss.Count > 0)
            {
                foreach (var pg in poss)
                {
                    var res = _pts.IndexOf(poss[0]);
                    if (res > -1 && res != index)
                    {
                        _pts.RemoveAt(res);
                        if (res < index)
                        {
                            index--;
                        }
                    }
                }
            }
            _pts[index] = p;
        }
        #endregion 夹点
        #region 双击
        /// <summary>
        /// Returns true whether or not the dialog was confirmed; MianJi text is copied into JsStr
        /// as typed.
        /// </summary>
        public override bool DoubleClickEdit()
        {
            ShowTxt st = new ShowTxt(this);
            DialogResult result = st.ShowDialog();
            if (result == DialogResult.OK)
            {
                JsStr = st.MianJi;
                // Non-numeric text for TiJi or BiaoGao keeps the old value.
                double v;
                if (double.TryParse(st.TiJi, out v)) TiJi = v;
                BeiZhu = st.BeiZhu;
                if (double.TryParse(st.BiaoGao, out v)) BiaoGao = v;
            }
            st.Dispose();
            return true;
        }
        #endregion
        #region 序列化
        /// <summary>
        /// The Int16 tag selects the format: below 2 the strings use ReadString, otherwise
        /// ReadText; biaoGao exists only when the tag is above 0.
        /// </summary>
        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            int b = f.ReadInt16();
            model = ProModel.ReadFileBL(f);
            _pts = f.ReadPoint2dArray().ToList();
            if (b < 2)
            {
                BianHao = f.ReadString();
                JsStr = f.ReadString();
                gaodu = f.ReadString();
            }
            else
            {
                BianHao = f.ReadText();
                JsStr = f.ReadText();
                gaodu = f.ReadText();
            }
            pouMian = f.ReadDouble();
            tiji = f.ReadDouble();
            mianCount = f.ReadInt32();
            fengmian = f.ReadBool();
            if (b > 0) biaoGao = f.ReadDouble();
        }
        /// <summary>
        /// Always writes tag 2, so ReadFiele takes the ReadText branch and reads biaoGao; field
        /// order must match it.
        /// </summary>
        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WriteInt16(2);
            model.WriteFileBL(f);
            f.WritePoint2dArray(_pts);
            f.WriteText(BianHao);
            f.WriteText(JsStr);
            f.WriteText(gaodu);
            f.WriteDouble(pouMian);
            f.WriteDouble(tiji);
            f.WriteInt32(mianCount);
            f.WriteBool(fengmian);
            f.WriteDouble(biaoGao);
        }
        #endregion
        /// <summary>
        /// Moves only the plan vertices; the profile data in model is unchanged.
        /// </summary>
        public override void Transform(Matrax3d m)
        {
            for (int i = 0; i < _pts.Count; i++)
            {
                var pt = _pts[i].Transform(m);
                _pts[i] = pt;
            }
        }
        #region 三维转换
        /// <summary>
        /// 转换成三维模板
        /// </summary>
        /// <param name="Z">拉伸高度</param>
        /// <param name="PouMian">3d 绘制的侧面</param>
        /// <returns></returns>
        public List<List<Point3d>> Get3DMian(double Z, List<List<Point3d>> PouMian)
        {
            List<List<Point3d>> res = new List<List<Point3d>>();
            var newpts = _pts.ToList();
            // Every 3D point is scaled by 0.25 on all three axes.
            var m = Snow.Matrax3d.CreateScaled(0.25, 0.25, 0.25);
            foreach (BELine l in model.BLs)
            {
                var lines = l.GetLine(false);
                List<Point3d> ps = new List<Point3d>();
                List<Point3d> pp3ds = new List<Point3d>();
                foreach (var line in lines)
                {
                    // A line's start X relative to the base X becomes the plan offset, and its
                    // start Y relative to the base Y plus biaoGao and Z becomes the height; the
                    // end point gives a second offset path.
                    var newpsss = SnowTool.OffsetPolyline(newpts, line.Sp.X - model.WangGe.basePt.X, 1);
                    var pts = newpsss.Select(F => m * new Point3d(F.X, F.Y, line.Sp.Y - model.WangGe.basePt.Y + biaoGao + Z)).ToList();
                    newpsss = SnowTool.OffsetPolyline(newpts, line.Ep.X - model.WangGe.basePt.X, 1);
                    var pte = newpsss.Select(F => m * new Point3d(F.X, F.Y, line.Ep.Y - model.WangGe.basePt.Y + biaoGao + Z)).ToList();
                    // With FengMian on, the first and last points of each start path are collected
                    // into two outlines that are added to the caller's PouMian list.
                    if (fengmian)
                    {
                        ps.Add(pts[0]);
                        pp3ds.Add(pts.Last());
                    }
                    // Pairs of neighbouring vertices on the start and end paths form one quad
                    // each, so a 4-vertex path and 3 profile lines give 3×3 = 9 quads.
                    while (pts.Count > 1)
                    {
                        res.Add(new List<Point3d>() { pts[0], pts[1], pte[1], pte[0] });
                        pts.RemoveAt(0);
                        pte.RemoveAt(0);
                    }
                }
                if (fengmian)
                {
                    PouMian.Add(ps);
                    PouMian.Add(pp3ds);
                }
            }
            return res;
        }
        #endregion
        /// <summary>
        /// Covers the plan vertices only, not the drawn offset copies.
        /// </summary>
        public Bound2d Bound()
        {
            return new Bound2d(_pts);
        }
        #region 计算面积
        /// <summary>
        /// 在这里计算截面积
        /// </summary>
        public void CalcMian()
        {
            var X = model.WangGe.basePt.X;
            // The totals start from zero on each call, while listMian is emptied only by
            // SuanShiHeBing at the end.
            pouMian = 0;
            tiji = 0;
            model.BLs.ForEach(F =>
            {
                var linesOld = F.GetLine(true);
                // Formula items are added for every line, even when the area step below skips this
                // profile.
                linesOld.ForEach(FF => listMian.Add(FF.GetYS(_pts, X)));
                var pts = F.GetInts(X);
                SnowTool.Sort(pts, (p1, p2) => p1 > p2);
                DbRegion db = null;
                var ptts = F.Pts().ToList();
                ptts.DelSamePt();
                // Returning here skips only the current profile; fewer than 3 distinct points
                // cannot enclose an area.
                if (ptts.Count < 3) return;
                db = new DbRegion(ptts);
                if (db == null) return;
                // Area is scaled by 0.000001 and rounded to 4 places, e.g. a 200×300 region of
                // 60000 becomes 0.06.
                var area = Math.Round(db.Area() * 0.000001, 4);
                // Mid-line offset: halfway from pts[0] to pts.Last(). With pts sorted ascending,
                // e.g. offsets 0 and 200 give 0 + (200 - 0) * 0.5 = 100.
                var len = ELine.GetPtsLen(_pts, pts[0] + (pts.Last() - pts[0]) * 0.5); //中线长度
                // The length is scaled by 0.001 and rounded to 2 places, e.g. 5000 becomes 5.00,
                // adding 0.06×5.00 = 0.3 to the volume.
                tiji += area * Math.Round(len * 0.001, 2);
                pouMian += area;
                db = null;
            });
            pouMian = Math.Round(pouMian, 2);
            tiji = Math.Round(tiji, 2);
            // Counts the items before SuanShiHeBing merges and empties the list.
            mianCount = listMian.Count;
            SuanShiHeBing();
        }
        /// <summary>
        /// Skips entities with no formula and fills columns by position 0 to 4, so the table needs
        /// at least five columns.
        /// </summary>
        public void ToLiaoBiao(DataTable dt)
        {
            if (string.IsNullOrWhiteSpace(JsStr)) return;
            DataRow dr = dt.NewRow();
            dr[0] = "造型"; dr[1] = bianhao; dr[2] = JsStr; dr[3] = TiJi; dr[4] = BeiZhu;
            dt.Rows.Add(dr);
        }
        /// <summary>
        /// Takes items from the front one at a time, letting each merge with those still left and
        /// appending its text. It then trims the leading '+' and appends the PouMian text, which is
        /// the not-calculated text when the area is zero.
        /// </summary>
        void SuanShiHeBing()
        {
            JsStr = "";
            if (listMian == null || listMian.Count < 1) return;
            while (listMian.Count > 0)
            {
                var f = listMian[0];
                listMian.RemoveAt(0);
                JsStr += f.HeBing(listMian);
            }
            JsStr = JsStr.TrimStart(new char[] { '+' }) + "+" + PouMian;
        }
        #endregion
        #region 绘制线条
        /// <summary>
        /// Rubber-band callback: moves the last vertex to the cursor while the next point is being
        /// picked.
        /// </summary>
        static void __MovePolyline(Entity e, Point3d pt)
        {
            var pl = (BELine2d)e;
            var index = pl._pts.Count;
            pl._pts[index - 1] = pt.To2d();
        }
        /// <summary>
        /// Adds the start point twice, a fixed vertex plus a moving one that follows the cursor.
        /// Cancelling drops the moving vertex and adds the entity only if at least two vertices
        /// remain, inside the StartRecord/EndRecord bracket.
        /// </summary>
        public static void DrawLine(object dc, ProModel model)
        {
            var dcc = (Snow.Editor)dc;
            dcc.ClearSeleEntityS();
            PromptPointResult r = dcc.GetPoint("指定起点");
            if (r.Status != PromptStatus.Ok)
                return;

            var pt = r.Value.To2d();

            var polyline = new BELine2d(model);
            polyline.BianHao = model.FileName;
            polyline._pts.Add(pt);
            polyline._pts.Add(pt);
            dcc.StartRecord();
            while (true)
            {
                r = dcc.GetPoint("指下一点", polyline, __MovePolyline);
                if (r.Status != PromptStatus.Ok)
                {
                    polyline._pts.RemoveAt(polyline._pts.Count - 1);
                    if (polyline._pts.Count > 1)
                    {
                        dcc.AddEntity(polyline);
                        dcc.Commit();
                    }
                    break;
                }
                var p = r.Value.To2d();
                // Clicks within 5 units of the last fixed vertex (the one before the rubber-band
                // vertex, which already follows the click) are ignored, to avoid zero-length
                // segments.
                if ((polyline._pts[polyline._pts.Count - 2] - p).Length() < 5) continue;
                else polyline._pts.Add(r.Value.To2d());
            }
            dcc.EndRecord();
            dcc.Draw();
        }
        #endregion
    }
    #endregion
    #region 夹点
    /// <summary>
    /// Small teal button grip for inserting and dragging profile points.
    /// </summary>
    public class ModelGrip : Grip
    {
        bool isSelect = false;
        public ModelGrip(Entity e, Point3d pt, object obj)
            : base(e, pt, obj)
        {
            this.isButton = true;
        }
        /// <summary>
        /// Scaling by z inside Push/PopMatrix keeps the square the same size on screen, 9 units
        /// across here.
        /// </summary>
        public override void Draw(Geometry g, double z)
        {
            g.PushMatrix();
            g.Translated(Point);
            g.Scaled(z, z, 1);
            double w = 4.5;
            double h = 4.5;
            g.SetColor(System.Drawing.Color.Teal);
            g.FillRectangle(new Point2d(-w, -h), w * 2, h * 2);
            g.PopMatrix();
        }
        public override bool Pick(Point mpt, Point gpt)
        {
            // Picks within 9 units in each axis, wider than the 4.5 half-width drawn.
            return Math.Abs(mpt.X - gpt.X) < 9 && Math.Abs(mpt.Y - gpt.Y) < 9;
        }
        public override void MouseMove(Point mpt, Point gpt)
        {
            var e = (BELine)entity;
            var index = (int)this.Data;
            // Moves the point one after the grip's own index.
            e.MovePt(index + 1, new Point2d(mpt.X, mpt.Y));
        }
        public override bool MouseDown(Point mpt, Point gpt)
        {
            // isSelect is never changed in this class, so each press inserts a point at the grip's
            // index and position.
            if (!isSelect)
            {
                BELine e = (BELine)entity;
                var index = (int)this.Data;
                e.InsertPt(index, this.Point.To2d());
            }
            return true;
        }
    }
    /// <summary>
    /// Larger red button grip; the press passes its Data index to SetUse.
    /// </summary>
    public class ProGrip : Grip
    {
        public ProGrip(Entity e, Point3d pt, object obj)
            : base(e, pt, obj)
        {
            this.isButton = true;
        }
        public override void Draw(Geometry g, double z)
        {
            g.PushMatrix();
            g.Translated(Point);
            g.Scaled(z, z, 1);
            double w = 6;
            double h = 6;
            g.SetColor(System.Drawing.Color.Red);
            g.FillRectangle(new Point2d(-w, -h), w * 2, h * 2);
            g.PopMatrix();
        }
        public override bool Pick(Point mpt, Point gpt)
        {
            return Math.Abs(mpt.X - gpt.X) < 12 && Math.Abs(mpt.Y - gpt.Y) < 12;
        }
        public override bool MouseDown(Point mpt, Point gpt)
        {
            var e = (BELine)entity;
            e.SetUse((int)this.Data);
            // Created is called after SetUse so the entity can react to the change.
            entity.Created();
            return true;
        }
    }
    #endregion
    #region  基点
    /// <summary>
    /// Yellow 16-unit square grip; it is not a button and has no mouse handlers here.
    /// </summary>
    public class BaseGrip : Grip
    {
        public BaseGrip(Entity e, Point3d pt, object obj)
            : base(e, pt, obj)
        {
        }
        public override void Draw(Geometry g, double z)
        {
            g.PushMatrix();
            g.Translated(Point);
            g.Scaled(z, z, 1);
            double w = 8;
            double h = 8;
            g.SetColor(System.Drawing.Color.Yellow);
            g.FillRectangle(new Point2d(-w, -h), w * 2, h * 2);
            g.PopMatrix();
        }
        public override bool Pick(Point mpt, Point gpt)
        {

            return Math.Abs(mpt.X - gpt.X) < 16 && Math.Abs(mpt.Y - gpt.Y) < 16;
        }
    }
    #endregion
}
