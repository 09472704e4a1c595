/*
 * Models a beam drawn as a polyline of IPoint vertices, each carrying a width W, height H, end
 * angle A, bulge C and its own BiaoGao. CreatedEvent turns the vertices into a cached DATS array
 * of bare centre-line segments and PDT pieces, which hold offset outline LINE pieces and their
 * corrected polygons. Drawing, grips, 3D output and the quantity methods all read DATS, so any
 * change to the points has to be followed by CreatedEvent. For quantities, CalcMian resets
 * otherDMJ and otherTJ and writes the edge list and the DiMian and TiJi texts. CalcMianJi_Zhu,
 * CalcMianJi_CirZhu, CalcBan and CalcMianJi_Liang then book the overlaps with columns, slabs and
 * other beams, and SuanShiHeBing folds the collected deductions into the texts. The static
 * BreakLiang and ConLiang are editor commands that split and join beams inside an undo record.
 */
using Snow;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Linq;
using System.Drawing;

namespace Template
{
    /// <summary>
    /// The geometry lives only in m_points; DATS, box and the grip layout are derived from it.
    /// Draw, the grip code and the 3D methods rebuild DATS on demand when it is null, while the
    /// quantity methods read DATS directly and expect it to be built already.
    /// </summary>
    public class BeamShape : MBBase
    {
        /// <summary>
        /// New beams start DarkRed on a fixed layer; ReceiveInput later switches the colour to Gray
        /// when BianHao is cleared and back to DarkRed when it is set.
        /// </summary>
        public BeamShape()
        {
            color = Color.DarkRed;
            Layer = "E模板梁";
        }
        #region 属性
        /// <summary>
        /// Volume deductions collected by calcZhu, calcCirZhu and calc_Liang. CalcMian creates this
        /// list and SuanShiHeBing turns it into text and sets it back to null, so those calls have
        /// to come between the two or they fail on a null list.
        /// </summary>
        List<YunSuan> otherTJ = null;// 周围构件体积
        /// <summary>
        /// Bottom deductions, each a YunSuan built from an area times 0.001 with 100 as its second
        /// argument; SuanShiHeBing groups them by W.
        /// </summary>
        List<YunSuan> otherDMJ = null;// 周围构件底模
        /// <summary>
        /// SuanShiHeBing replaces this with a new empty list.
        /// </summary>
        public List<BeamShape> InsertBeam = new List<BeamShape>();

        /// <summary>
        /// Browsable(false) keeps the property out of property grids.
        /// </summary>
        [Browsable(false)]
        public Bound2d Bound
        {
            get
            {
                // Returns the cached outline extent grown by 10 on each side, so the bound tests
                // against columns, slabs and other beams also catch pieces that only touch; for
                // example X1 = 0 and X2 = 3000 become -10 and 3010.
                Bound2d b = box;
                b.X2 += 10; b.Y2 += 10; b.X1 -= 10; b.Y1 -= 10;
                return b;
            }
        }
        #endregion

        #region 重写事件
        /// <summary>
        /// Vertex list. A point's W decides whether the span that starts there is a bare line (W ==
        /// 0) or a solid piece, and its C bends that span into an arc.
        /// </summary>
        IPoint[] m_points = null;
        /// <summary>
        /// Union of the polygon bounds of every PDT built by the last CreatedEvent; bare segments
        /// do not extend it.
        /// </summary>
        Bound2d box = new Bound2d();
        /// <summary>
        /// SegmentLine2d and PDT entries in vertex order. Null means the cache is stale, which is
        /// why several methods call CreatedEvent when they find it null.
        /// </summary>
        object[] DATS = null;
        /// <summary>
        /// Each pass of the outer loop consumes one bare span or one whole run of wide spans. For
        /// example, W = [200, 200, 0, 0] gives DATS = [a PDT over points 0 to 2 with two LINE
        /// pieces, then a SegmentLine2d from point 2 to point 3], so a DATS index is not in general
        /// a point index.
        /// </summary>
        public override void CreatedEvent()
        {
            // Cleared first so that a beam with fewer than two points is left with DATS == null,
            // which the callers test for.
            DATS = null;
            if (m_points == null || m_points.Length < 2) return;
            box = new Bound2d();
            var DAT = new List<object>();
            // The inner loop advances i itself, so after a run the outer i++ lands on the run's
            // end point.
            for (int i = 0; i < m_points.Length - 1; i++)
            {
                // A zero width turns the span to the next point into a plain centre line with no
                // outline.
                if (m_points[i].W == 0)
                {
                    DAT.Add(new SegmentLine2d(m_points[i].PT.Point(), m_points[i + 1].PT.Point()));
                    continue;
                }
                // The run takes the width of its first point; Get_LINE writes that width onto the
                // other points of the run, so a run has a single width.
                var W = m_points[i].W;
                // fa is the run's start index in m_points. It becomes the ID base of the run's
                // LINE pieces, which lets grips map back to a point.
                int fa = i;
                var ips = new List<IPoint>();
                ips.Add(m_points[i]);
                // The loop stops before the last point, so the final vertex can only end a run,
                // never start one.
                for (int j = i + 1; j < m_points.Length - 1; j++)
                {
                    if (m_points[j].W == 0) break;
                    ips.Add(m_points[j]);
                    i++;
                }
                // The point after the run closes it, even when its own W is zero.
                ips.Add(m_points[i + 1]);
                LINE[] ls = Get_LINE(ips, W, fa);
                Polygon po = new Polygon();
                // The ring walks the T edges forward from the first piece to the last, then the B
                // edges backward, so the loop closes at both ends of the run.
                for (int c = 0; c < ls.Length; c++)
                    ls[c].GetPS(po, true);
                for (int c = ls.Length - 1; c >= 0; c--)
                    ls[c].GetPS(po, false);
                // Correction turns the raw ring into a PolygonList. A null result drops the run
                // completely: it is not stored in DATS, is not drawn or counted, and does not grow
                // box.
                var pllist = po.Correction();
                if (pllist != null)
                {
                    DAT.Add(new PDT(ls, pllist));
                    box.Merge(pllist.Bound);
                }

            }
            DATS = DAT.ToArray();
        }

        /// <summary>
        /// Bare segments get a single line, while each PDT gets its polygons, a size label and an
        /// edit tag.
        /// </summary>
        public override void Draw(Geometry g)
        {
            // The second null check covers beams with fewer than two points, which draw nothing.
            if (DATS == null) CreatedEvent();
            if (DATS == null) return;
            editPt = new List<Tuple<Point2d, int>>();
            bool first = true;
            for (int i = 0; i < DATS.Length; i++)// 面
            {
                if (DATS[i] is SegmentLine2d)
                {
                    // The mode is set to 线条 for the bare line and put back to 可见 right after, so
                    // the polygons that follow are not drawn in line mode.
                    g.SetMode(Geometry.DrawMode.线条);
                    SegmentLine2d s = (SegmentLine2d)DATS[i];
                    g.DrawLine(s.StartPoint, s.EndPoint);
                    g.SetMode(Geometry.DrawMode.可见);
                    continue;
                }
                if (!(DATS[i] is PDT)) continue;
                PDT lm = (PDT)DATS[i];
                g.DrawPolygonList(lm.PLs, 0);
                g.SetColor(Color.Yellow);
                // The array {"JM", first IPoint} has the shape that ReceiveInput unpacks for its
                // "JM" case: the tag at index 0 and, at index 1, the IPoint whose W, H and BiaoGao
                // it edits.
                g.EditText(new object[] { "JM", lm.Ls[0].SP });
                // Only the first PDT is drawn with first == true, so the BianHao label and its
                // "BH" tag appear once per beam, while every piece shows its own size text.
                DrawLINE(g, lm.Ls, i, first);
                // Restores the beam colour after the yellow label so that the next piece is not
                // drawn yellow.
                g.SetColor(color);
                first = false;
            }
        }
     


        List<Tuple<Point2d, int>> editPt = new List<Tuple<Point2d, int>>();
        /// <summary>
        /// Grip payload. A selects the grip kind and B an index: 0 is a vertex (B is the point
        /// index); 1 and -1 are the start corners on the T and B sides and 2 and -2 the end corners
        /// (B is the DATS index); 3 and -3 are the outer and inner arc grips (B is the arc's ID,
        /// its start point index).
        /// </summary>
        struct GDT
        {
            public int A, B;
            public GDT(int a, int b) { A = a; B = b; }
        }

        /// <summary>
        /// 收到文字输入
        /// </summary>
        /// <param name="txt"></param>
        /// <returns></returns>
        public override bool ReceiveInput(string txt, object data)
        {
            // data is the object array registered through EditText, with the tag string at index
            // 0.
            object[] dts = (object[])data;
            string tag = (string)dts[0];
            switch (tag)
            {
                case "JM":
                    {
                        IPoint pt = (IPoint)dts[1];
                        // At least two numbers are needed, the first above 50 and the second above
                        // 100. The values 300, 700 and -50 set W = 300, H = 700 and BiaoGao = -50,
                        // while 40 and 700 are rejected and the method returns false.
                        double[] ds = txt.ToDoubleArray();
                        if (ds.Length > 1 && ds[0] > 50 && ds[1] > 100)
                        {
                            // The short cast drops any fraction, so 300.8 becomes 300.
                            pt.W = (short)ds[0];
                            pt.H = (short)ds[1];
                            // A third number is optional; without it the point keeps its BiaoGao.
                            if (ds.Length > 2)
                            {
                                pt.BiaoGao = ds[2];
                            }
                            // Rebuilds at once so that the outline and the label show the new
                            // size.
                            CreatedEvent();
                            return true;
                        }
                    }
                    break;
                case "BH":// 编号
                    // DrawLINE shows "?" for an empty BianHao, so typing "?" back clears the
                    // number.
                    txt = txt.Trim();
                    if (txt == "?") txt = "";
                    BianHao = txt;
                    // The colour follows BianHao: DarkRed when a number is set and Gray when it is
                    // cleared.
                    if (color != Color.DarkRed && !string.IsNullOrEmpty(BianHao)) color = Color.DarkRed;
                    if (string.IsNullOrEmpty(BianHao)) color = Color.Gray;
                    return true;
            }

            // False tells the caller the input was not taken; this includes "JM" values that
            // failed the range test.
            return false;
        }

        /// <summary>
        /// After the base data, writes an Int16 0 and then the point list; ReadFiele reads the same
        /// items in the same order.
        /// </summary>
        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WriteInt16(0);
            IPoint.WriteFieleS(m_points, f);
        }
        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            // The short is read only to keep the stream aligned with WriteFiele; its value is not
            // used.
            short ss = f.ReadInt16();
            // A stored count below 1 comes back as null, leaving PointCount at 0.
            m_points = IPoint.ReadFieleS(f);
        }
        public override bool DoubleClickEdit()
        {
            // The dialog is modal. On OK its MianJi, DiMianJi, TiJi and BeiZhu values are copied
            // back; it is disposed either way, and the method returns true whatever the result.
            ShowTxt f = new ShowTxt(this);
            DialogResult rs = f.ShowDialog();
            if (rs == DialogResult.OK)
            {
                MianJi = f.MianJi;
                DiMian = f.DiMianJi;
                TiJi = f.TiJi;
                BeiZhu = f.BeiZhu;
                double i = BiaoGao;
                // BiaoGao is assigned only when parsing succeeds, so invalid elevation text keeps
                // the old value.
                if (double.TryParse(f.BiaoGao, out i))
                    BiaoGao = i;
            }
            f.Dispose();
            return true;
        }
        #endregion

        #region 夹点
        /// <summary>
        /// 夹点
        /// </summary>
        /// <param name="grips"></param>
        public override void GetGripPoints(List<Grip> grips)
        {
            // Beams with fewer than two points get no grips. Past this check DATS is read
            // directly, so it must already be built.
            if (m_points == null || m_points.Length < 2) return;
            int i;
            // One vertex grip per point, tagged GDT(0, i), which MoveGripPoints uses to move
            // m_points[i].
            for (i = 0; i < m_points.Length; i++)
            {
                grips.Add(new Grip(this, m_points[i].PT.To3d(), new GDT(0, i)));
            }
            string str = "";
            editPt.ForEach(F =>
            {
                str += ECommon.PtToString(F.Item1);
                grips.Add(new BeamGrip(this, F.Item1.To3d(), new int[] { 0, F.Item2 }));
            });
            // For each PDT: four corner grips carrying the DATS index, two radial grips per arc
            // piece, and one BeamGrip at the middle piece.
            for (i = 0; i < DATS.Length; i++)
            {
                if (!(DATS[i] is PDT)) continue;
                var lm = (PDT)DATS[i];
                // The first piece's start corners and the last piece's end corners drive the end
                // angles A of the run's first and last points.
                grips.Add(new Grip(this, lm.Ls[0].TSP.To3d(), new GDT(1, i)));
                grips.Add(new Grip(this, lm.Ls[0].BSP.To3d(), new GDT(-1, i)));
                grips.Add(new Grip(this, lm.Ls[lm.Ls.Length - 1].TEP.To3d(), new GDT(2, i)));
                grips.Add(new Grip(this, lm.Ls[lm.Ls.Length - 1].BEP.To3d(), new GDT(-2, i)));
                for (int j = 0; j < lm.Ls.Length; j++)
                {
                    if (!(lm.Ls[j] is ARC)) continue;
                    var la = (ARC)lm.Ls[j];
                    // The arc grips sit on the radius through the arc midpoint, at R + W/2 and R -
                    // W/2, on the two offset arcs; with R = 5000 and W = 300 they lie 5150 and
                    // 4850 from O.
                    var v = (la.Arc.MidPoint() - la.O).Normal();
                    double w = la.SP.W / 2;
                    var sp = la.O + v * (la.R + w);
                    var ep = la.O + v * (la.R - w);
                    // The payload carries la.ID, the span's start point index, so MoveGripPoints
                    // can rewrite that point's bulge C.
                    grips.Add(new Grip(this, sp.To3d(), new GDT(3, la.ID)));
                    grips.Add(new Grip(this, ep.To3d(), new GDT(-3, la.ID)));
                }

                Point2d m_cPT = new Point2d();
                Vector2d m_cVY = new Vector2d();
                // The middle piece is LS[Length / 2]: index 1 for three pieces and index 0 for a
                // single piece.
                int m = lm.Ls.Length / 2;
                lm.Ls[m].GetPosition(ref m_cPT, ref m_cVY);
                // The payload is {0, DATS index, document, null}. The data branch of
                // MoveGripPoints reads the document at index 2 and writes the drop point into
                // index 3.
                grips.Add(new BeamGrip(this, m_cPT.To3d(), new object[] { 0, i, Doc(), null }));
            }
        }
        /// <summary>
        /// 拖动 
        /// </summary>
        /// <param name="g"></param>
        /// <param name="offset"></param>
        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            // A GDT payload means a shape edit; any other payload is the object array from a
            // BeamGrip.
            if (g.Data is GDT)// 宽度控制
            {
                var d = (GDT)g.Data;
                if (d.A == 0)// 移动中间
                {
                    // IPoint is a class, so writing pt.PT changes the stored point itself. DATS is
                    // not rebuilt here.
                    var pt = m_points[d.B];
                    var np = pt.PT.To3d() + offset;
                    pt.PT.X = np.X; pt.PT.Y = np.Y;
                    m_points[d.B] = pt;
                }
                else if (d.A == 1 || d.A == -1 || d.A == 2 || d.A == -2)
                {
                    if (DATS == null) CreatedEvent();
                    if (DATS == null) return;
                    if (DATS[d.B] is PDT)
                    {
                        var lm = (PDT)DATS[d.B];
                        // Kinds 1 and -1 go to the first piece's start and kinds 2 and -2 to the
                        // last piece's end. MoveGPont writes the result into SP.A or EP.A, so the
                        // change survives the next CreatedEvent.
                        if (Math.Abs(d.A) == 1)
                        { lm.Ls[0].MoveGPont(offset.To2d(), d.A); }
                        else
                        {
                            lm.Ls[lm.Ls.Length - 1].MoveGPont(offset.To2d(), d.A);
                        }
                    }

                }
                else if (d.A == 3 || d.A == -3)
                {
                    // The span's current arc is rebuilt from its start point only to get the
                    // centre O. If no arc can be made, Create returns a SEGMENT, the is ARC test
                    // fails and C stays as it is.
                    var sp = m_points[d.B].Point;
                    var ep = m_points[d.B + 1].Point;
                    double w = m_points[d.B].W * 0.5;
                    var l = ARC.Create(m_points[d.B], m_points[d.B + 1], 0);
                    var pt = g.Point.To2d() + offset;
                    if (l is ARC)
                    {
                        var la = (ARC)l;
                        var v = (pt - la.O).Normal();
                        // Moves the dragged point from the offset arc back onto the centre line:
                        // the 3 grip lies w outside, so it steps w toward O, and the -3 grip steps
                        // w outward.
                        pt += v * (d.A > 0 ? -w : w);
                        // The centre of the arc through sp, pt and ep is where the perpendicular
                        // bisectors of sp–pt and ep–pt cross; if they do not intersect, C is left
                        // unchanged.
                        var l1 = new SegmentLine2d(sp, pt);
                        var l2 = new SegmentLine2d(ep, pt);
                        var li1 = new Line2d(l1.MidPoint(), l1.Vector().Rotate90());
                        var li2 = new Line2d(l2.MidPoint(), l2.Vector().Rotate90());
                        if (li1.isIntersect(li2))
                        {
                            var p = li1.IntersectPoint(li2);
                            // This is the central angle between the radii to ep and sp. The dot
                            // product is clamped to [-1, 1] because rounding can push it just
                            // outside that range, where Math.Acos returns NaN.
                            var sh = Math.Acos(Math.Max(-1.0, Math.Min(1.0, (ep - p).Normal() * (sp - p).Normal())));
                            // The bulge is tan(angle / 4), the same value GetTuDu gets from
                            // sagitta over half chord. For sp = (0,0), ep = (2000,0) and pt =
                            // (1000,1000), the centre is (1000,0), the angle is π and C = tan(π/4)
                            // = 1.
                            sh /= 4;
                            m_points[d.B].C = Math.Tan(sh);
                            // The sign of C comes from the sign of the % product of (ep - sp) and
                            // (pt - sp), that is, from which side of the chord the point lies on.
                            if ((ep - sp) % (pt - sp) > 0) m_points[d.B].C *= -1;
                        }
                    }
                }
            }
            else// 数据控制
            {
                // BeamGrip path. The drop point is stored in dts[3], and a window reaching 150
                // each way from it is searched for texts and other beams.
                object[] dts = (object[])g.Data;
                var snow = (SnowDraw)dts[2];
                Point3d pt = g.Point + offset;
                dts[3] = pt; g.Data = dts;
                double d = 150;
                double minx = pt.X - d, maxx = pt.X + d, miny = pt.Y - d, maxy = pt.Y + d;
                var ls = snow.SeleEntity2(new Point3d(minx, miny, 0), new Point3d(maxx, maxy, 0), false, F => F is DbText || F is BeamShape);
                if (ls.Count > 0)
                {
                    var bs = new List<BeamShape>();
                    for (int i = 0; i < ls.Count; i++)
                    {
                        // Removes this beam and moves the other beams from ls into bs, so that ls
                        // keeps only texts; i-- makes up for each removal.
                        if (ls[i].Equals(this)) { ls.RemoveAt(i--); continue; }
                        if (ls[i] is BeamShape)
                        {
                            bs.Add((BeamShape)ls[i]);
                            ls.RemoveAt(i--);
                        }
                    }
                    // The index from the payload is used as a point index through this[fa].
                    int fa = (int)dts[1];
                    // 标注线找矩形
                    bool yes = true;
                    // Dropping inside another beam's piece copies that piece's W and H, and its
                    // BianHao when this beam has none. It also sets yes = false, which skips the
                    // text search. When several beams match, the last one wins.
                    foreach (BeamShape b in bs)
                    {
                        var dt = b.getGripData(pt.To2d());
                        if (dt != null)
                        {
                            this[fa].W = (short)dt[0]; this[fa].H = (short)dt[1];
                            yes = false;
                            if (string.IsNullOrEmpty(BianHao))
                            {
                                BianHao = b.BianHao;
                                if (color != Color.DarkRed && !string.IsNullOrEmpty(BianHao)) color = Color.DarkRed;
                            }
                        }
                    }
                    // 查找文字
                    if (yes)
                    {
                        // Each nearby text is parsed with IdenJM.CEJieMian. The sizes apply only
                        // when both are positive, a non-empty LName becomes BianHao, and later
                        // texts overwrite earlier ones.
                        foreach (var ent in ls)
                        {
                            if (ent is DbText)
                            {
                                var ijm = IdenJM.CEJieMian((DbText)ent);
                                if (ijm != null)
                                {
                                    if (ijm.W > 0 && ijm.H > 0)
                                    {
                                        this[fa].W = (short)ijm.W; this[fa].H = (short)ijm.H;
                                    }
                                    if (ijm.LName != "")
                                    {
                                        BianHao = ijm.LName;
                                        if (color != Color.DarkRed && !string.IsNullOrEmpty(BianHao)) color = Color.DarkRed;
                                    }
                                }
                            }
                        }

                    }
                }
            }
        }
        /// <summary>
        /// Returns the W and H of this[i] for the first PDT whose polygons give a non-zero
        /// PointInPolygon result for pt, or null when none does.
        /// </summary>
        private double[] getGripData(Point2d pt)
        {
            for (int i = 0; i < DATS.Length; i++)
            {
                if (!(DATS[i] is PDT)) continue;
                var lm = (PDT)DATS[i];
                foreach (Polygon po in lm.PLs)
                {
                    if (po.PointInPolygon(pt) != 0)
                    {
                        return new double[] { this[i].W, this[i].H };
                    }
                }
            }
            return null;
        }

        #endregion

        #region 函数
        /// <summary>
        /// The matrix moves each point's position only; C and A are kept, and the outline is
        /// rebuilt afterwards. An empty beam is left alone.
        /// </summary>
        public override void Transform(Matrax3d m)
        {
            if (m_points == null || m_points.Length == 0) return;
            for (int i = 0; i < m_points.Length; i++)
            {
                var ip = m_points[i];
                var pt = ip.Point.Transform(m);
                ip.PT.X = pt.X; ip.PT.Y = pt.Y;
                m_points[i] = ip;
            }
            CreatedEvent();
        }
        /// <summary>
        /// Labels one piece at the midpoint of its middle LINE, turned to the direction of that
        /// piece.
        /// </summary>
        void DrawLINE(Snow.Geometry g, LINE[] LS, int t, bool dName = false)
        {
            Point2d ctPt = new Point2d();
            Vector2d ctVX = new Vector2d();
            int m = LS.Length / 2;
            LS[m].GetPosition(ref ctPt, ref ctVX);
            // The direction is multiplied by the factor from Geometry.Reading before the angle is
            // taken.
            ctVX *= Geometry.Reading(ctVX);
            // Acos of the X part, signed by the Y part, gives a signed angle; a direction of (0,
            // -1) gives -π/2.
            double a = Math.Acos(ctVX.X) * (ctVX.Y < 0 ? -1 : 1);
            // Gives text such as "300x700 H=-50", from the first point of the piece; the H= part
            // is left out when that point's BiaoGao is zero.
            var str = LS[0].SP.W + "x" + LS[0].SP.H + (LS[0].SP.BiaoGao != 0 ? (" H=" + LS[0].SP.BiaoGao) : "");
            // Ordinary pieces get the size at height 200. The piece flagged dName gets it at 180
            // with a leading space, followed by BianHao or "?" at the same spot and the "BH" tag
            // that lets ReceiveInput edit it.
            if (!dName)
                g.DrawString(str, ctPt.To3d(), 200, a, 0.7, 5);
            else
            {
                g.DrawString(" " + str, ctPt.To3d(), 180, a, 0.7, 4);
                g.SetColor(Color.White);
                g.EditText(new object[] { "BH", BianHao });
                g.DrawString(BianHao == "" ? "?" : BianHao, ctPt.To3d(), 180, a, 0.7, 6);
            }
        }

        /// <summary>
        /// Restarts the quantity pass. It clears both deduction lists, then adds the outline edges
        /// of each piece to listMian and lets calcDiMian append the bottom and volume texts.
        /// </summary>
        public override void CalcMian(List<Entity> Ents1, List<BeamShape> Ents2)
        {
            base.CalcMian(null, null);
            // The lists are new here, so the column, slab and beam methods that add to them must
            // run after CalcMian and before SuanShiHeBing.
            otherDMJ = new List<YunSuan>();
            otherTJ = new List<YunSuan>();
            for (int i = 0; i < DATS.Length; i++)
            {
                // Sy is the piece top, the beam BiaoGao plus the point's BiaoGao, and Ey is Sy
                // minus H; BiaoGao 3000, point BiaoGao -50 and H 700 give Sy 2950 and Ey 2250.
                double Sy = BiaoGao + this[i].BiaoGao;
                double Ey = BiaoGao + this[i].BiaoGao - this[i].H;
                if (!(DATS[i] is PDT)) continue;
                PDT lm = (PDT)DATS[i];
                getEBian(lm, Sy, Ey);
            }
            calcDiMian();
        }
        /// <summary>
        /// 找交墙柱
        /// </summary>
        /// <param name="ents"></param>
        void get_JiaoMbZhu(double lSy, double lEy, PolygonList LiangArea, List<Entity> ents)
        {
            Bound2d b = LiangArea.Bound;
            foreach (Entity item in ents)
            {
                Polygon po = null;
                double Sy = 0, Ey = 0;
                Bound2d b1 = new Bound2d();
                bool isCir = false;
                #region 类型判断
                if (item is MBZhu)
                {
                    MBZhu m = (MBZhu)item;
                    po = m.Area;
                    Sy = m.BiaoGao;
                    Ey = -m.GaoDu + m.BiaoGao;
                    b1 = m.Bound;
                }
                else if (item is CirZhu)
                {
                    CirZhu m = (CirZhu)item;
                    po = m.Area;
                    Sy = m.BiaoGao;
                    Ey = -m.GaoDu + m.BiaoGao;
                    b1 = m.Bound;

                }
                else continue;
                #endregion
                double minSy = Math.Min(lSy, Sy), maxEy = Math.Max(lEy, Ey);
                if (Ey > Sy || !ECommon.IntersectBound(b, b)) continue;
                var po1 = new PolygonList(); po1.AddRange(LiangArea.ToList());
                po1 -= new PolygonList() { po };
                var mj = LiangArea.Area() - po1.Area();
                if (mj > 50)
                {
                    if (lSy <= Sy + 5 && lEy >= Ey - 5)
                    {
                        LiangArea = po1;
                    }
                    else
                    {
                        var ys = new YunSuan(mj * 0.001, 100);
                        if (ys.W > 0)
                        {
                            otherDMJ.Add(ys);
                            otherTJ.Add(new YunSuan(mj * 0.001, Math.Abs(minSy - maxEy)));
                        }
                        var tempBian = new List<EBian>();
                        po1.ForEach(F => ECommon.PtsToSL(F).ForEach(F1 => tempBian.Add(new EBian(F1, lSy, lEy, 1, true))));
                        intersectBian(po, tempBian, minSy, maxEy, isCir);
                    }
                }

            }
        }
        private void intersectBian(Polygon Area, List<EBian> ListMian, double Sy, double Ey, bool isCir = false)
        {
            for (int w = 0; w < ListMian.Count; w++)
            {
                EBian eb = ListMian[w];
                Bound2d AreaBound = new Bound2d(eb.Sp, eb.Ep);

                #region 内墙部分
                if (AreaBound.Intersect(Area.Bound))
                {
                    Point2d midpt = new Point2d(eb.Sp.X + (eb.Ep.X - eb.Sp.X) * 0.5, eb.Sp.Y + (eb.Ep.Y - eb.Sp.Y) * 0.5);
                    int start = Area.PointInPolygon(eb.Sp);
                    int end = Area.PointInPolygon(eb.Ep);
                    int mid = Area.PointInPolygon(midpt);
                    if (mid == 1 && start != 0 && end != 0)// 内墙
                    {
                        eb.YS.fh = false;
                        listMian.Add(eb);
                        ListMian.RemoveAt(w--);
                        continue;
                    }
                    var SLList = ECommon.PtsToSL(Area);
                    SegmentLine2d wall = new SegmentLine2d(eb.Sp, eb.Ep);
                    Line2d l1 = new Line2d(wall);
                    if (end == 1 || start == 1)
                    {
                        Point2d longP = start == 1 ? eb.Sp : eb.Ep;
                        object sp = null;
                        foreach (SegmentLine2d item in SLList)
                        {
                            SegmentLine2d l = item;
                            Point2d[] pp = l.IntersectPoint(l1);

                            if (pp == null)
                            {
                                l1.Vector = l1.Vector.R();
                                pp = l.IntersectPoint(l1);
                                if (pp == null)
                                    continue;
                            }
                            #region item.IntersectPoint(l1);
                            for (int i = 0; i < pp.Length; i++)
                            {
                                if (ECommon.IsInSL(wall, pp[i], -1))
                                {
                                    sp = pp[i]; break;
                                }
                            }
                            #endregion
                        }
                        if (sp != null)
                        {
                            EBian emb = new EBian(longP, (Point2d)sp, Sy, Ey, 2, false);
                            emb.isCir = isCir;
                            listMian.Add(emb);
                        }
                    }
                    else
                    {
                        object sp = null, ep = null;
                        foreach (SegmentLine2d item in SLList)
                        {
                            SegmentLine2d l = item;
                            Point2d[] pp = l.IntersectPoint(l1);

                            if (pp == null)
                            {
                                l1.Vector = l1.Vector.R();
                                pp = l.IntersectPoint(l1);
                                if (pp == null)
                                    continue;
                            }
                            #region item.IntersectPoint(l1);
                            for (int i = 0; i < pp.Length; i++)
                            {
                                if (ECommon.IsInSL(wall, pp[i], 0))
                                {
                                    if (sp == null) sp = pp[i];
                                    else { ep = pp[i]; break; }
                                }
                            }
                            #endregion
                        }
                        if (sp != null && ep != null)
                        {

                            EBian emb = new EBian((Point2d)sp, (Point2d)ep, Sy, Ey, 2, false);
                            listMian.Add(emb);

                        }
                    }
                }
                #endregion

            }
        }
        private void liang_Liang(double lSy, double lEy, PolygonList LiangArea, BeamShape liang)
        {
            Bound2d b = LiangArea.Bound;
            for (int w = 0; w < liang.DATS.Length; w++)
            {
                if (!(liang.DATS[w] is PDT)) continue;
                double Sy = liang.BiaoGao + liang[w].BiaoGao;
                double Ey = Sy - liang[w].H;
                double minSy = Math.Min(lSy, Sy), maxEy = Math.Max(lEy, Ey);
                if (maxEy > minSy) continue;
                PDT lm = (PDT)liang.DATS[w];
                if (!ECommon.IntersectBound(b, lm.PLs.Bound)) continue;
                var po1 = new PolygonList(); po1.AddRange(LiangArea.ToList());
                po1 -= lm.PLs;
            }
        }
        // 判断两梁底部高度一样宽度一样是否属于一个面
        bool getLiangIsKou(double Sy, double Ey, double W, double Sy1, double Ey1, double W1)
        {
            if (Sy <= Sy1 + 1)
            {
                if (W <= W1) return Ey >= Ey1 - 1;
            }
            return false;
        }
        /// <summary>
        /// Adds each distinct outline edge of the piece to listMian as an EBian with top sy, bottom
        /// ey, kind 0 and the given fuhao flag. calc_Liang passes false for a piece that lies
        /// wholly inside another beam.
        /// </summary>
        void getEBian(PDT LS, double sy, double ey, bool fuhao = true)
        {
            var SLlist = LS.ToSL();
            SLlist.ForEach(F =>
            {
                listMian.Add(new EBian(F, sy, ey, 0, fuhao));
            });
        }
        // 点转段
        List<SegmentLine2d> ptsToSl(Point2d[] pts)
        {
            if (pts == null || pts.Length < 3) return new List<SegmentLine2d>();
            List<SegmentLine2d> sl = new List<SegmentLine2d>();
            for (int i = 0; i < pts.Length - 1; i++)
            {
                sl.Add(new SegmentLine2d(pts[i], pts[i + 1]));
            }
            return sl;
        }
        /// <summary>
        /// Sorts each piece into one of two lists: straight pieces that IsRectangle accepts go into
        /// tdm2 as (w, h, H), and all others go into tdm as (area, H). It then groups near-equal
        /// entries and appends counted terms to DiMian and TiJi.
        /// </summary>
        void calcDiMian()
        {
            if (m_points == null || m_points.Length < 2) return;
            var tdm = new List<Tuple<double, double>>();
            var tdm2 = new List<Tuple<double, double, double>>();
            
            // Only PDT entries are read; for each one, this[i] supplies the height H.
            for (int i = 0; i < DATS.Length; i++)// 底面积
            {
                if (!(DATS[i] is PDT)) continue;
                var pdt = (PDT)DATS[i];
                var ls1 = new List<Linear2d>();
                for (int w = 0; w < pdt.Ls.Length; w++)
                {
                    pdt.Ls[w].GetLines(ls1);
                }
                // Only the first boundary curve is checked, so a run that starts with an arc goes
                // into the area list even if its later pieces are straight.
                if (ls1[0] is Arc2d)
                {
                    tdm.Add(new Tuple<double, double>(pdt.PLs.Area()._1(), this[i].H));
                    continue;
                }
                else
                {
                    // The two end caps are added so that IsRectangle sees the whole closed
                    // boundary and not just the long edges.
                    ls1.Add(new SegmentLine2d(pdt.Ls[0].TSP, pdt.Ls[0].BSP));
                    ls1.Add(new SegmentLine2d(pdt.Ls.Last().TEP, pdt.Ls.Last().BEP));
                    var eb = IsRectangle(ls1);
                    if (eb != null)
                    {
                        tdm2.Add(new Tuple<double, double, double>(eb.YS.w, eb.YS.h, this[i].H));
                        continue;
                    }
                }
                // Reached when IsRectangle returns null; the piece is counted by its polygon area.
                tdm.Add(new Tuple<double, double>(pdt.PLs.Area()._1(), this[i].H));
            }



            #region 底面积
            // 同样的底面积
            var df = new List<Tuple<double, double, int>>();
            // df groups tdm when both the area and the height are within 5 of a group's first
            // entry; (180000, 700) and (180004, 703) form one group with count 2 that keeps 180000
            // and 700.
            for (int i = 0; i < tdm.Count; i++)
            {
                var dd = tdm[i];
                bool have = true;
                for (int j = 0; j < df.Count; j++)
                {
                    var d = df[j];
                    // The test !(a - 5 > b || a + 5 < b) is true exactly when |a - b| <= 5.
                    if (!(dd.Item1 - 5 > d.Item1 || dd.Item1 + 5 < d.Item1))
                    {
                        if (!(dd.Item2 - 5 > d.Item2 || dd.Item2 + 5 < d.Item2))
                        {
                            df[j] = new Tuple<double, double, int>(d.Item1, d.Item2, d.Item3 + 1);
                            have = false;
                            break;
                        }
                    }
                }
                if (have)
                {
                    df.Add(new Tuple<double, double, int>(dd.Item1, dd.Item2, 1));
                }
            }

            // df2 groups the rectangles by w, h and H, each with the same ±5 tolerance.
            var df2 = new List<Tuple<double, double, double, int>>();
            for (int i = 0; i < tdm2.Count; i++)
            {
                var dd = tdm2[i];
                bool have = true;
                for (int j = 0; j < df2.Count; j++)
                {
                    var d = df2[j];
                    if (!(dd.Item1 - 5 > d.Item1 || dd.Item1 + 5 < d.Item1))
                    {
                        if (!(dd.Item2 - 5 > d.Item2 || dd.Item2 + 5 < d.Item2))
                        {
                            if (!(dd.Item3 - 5 > d.Item3 || dd.Item3 + 5 < d.Item3))
                            {
                                df2[j] = new Tuple<double, double, double, int>(d.Item1, d.Item2, d.Item3, d.Item4 + 1);
                                have = false;
                                break;
                            }
                        }
                    }
                }
                if (have)
                {
                    df2.Add(new Tuple<double, double, double, int>(dd.Item1, dd.Item2, dd.Item3, 1));
                }
            }

            // m2 groups areas alone, ignoring height, for the bottom text.
            var m2 = new List<Tuple<double, int>>();
            for (int i = 0; i < tdm.Count; i++)
            {
                var dd = tdm[i];
                bool have = true;
                for (int j = 0; j < m2.Count; j++)
                {
                    var d = m2[j];
                    if (!(dd.Item1 - 5 > d.Item1 || dd.Item1 + 5 < d.Item1))
                    {
                        m2[j] = new Tuple<double, int>(d.Item1, d.Item2 + 1);
                        have = false;
                        break;
                    }
                }
                if (have)
                {
                    m2.Add(new Tuple<double, int>(dd.Item1, 1));
                }
            }

            // m3 groups rectangles by w and h, ignoring height, for the bottom text.
            var m3 = new List<Tuple<double, double, int>>();
            for (int i = 0; i < tdm2.Count; i++)
            {
                var dd = tdm2[i];
                bool have = true;
                for (int j = 0; j < m3.Count; j++)
                {
                    var d = m3[j];
                    if (!(dd.Item1 - 5 > d.Item1 || dd.Item1 + 5 < d.Item1))
                    {
                        if (!(dd.Item2 - 5 > d.Item2 || dd.Item2 + 5 < d.Item2))
                        {
                            m3[j] = new Tuple<double, double, int>(d.Item1, d.Item2, d.Item3 + 1);
                            have = false;
                            break;
                        }
                    }
                }
                if (have)
                {
                    m3.Add(new Tuple<double, double, int>(dd.Item1, dd.Item2, 1));
                }
            }

            // OrderByDescending is stable, so the largest groups come first and groups with equal
            // counts keep their first-seen order.
            m3 = m3.OrderByDescending(F => F.Item3).ToList();
            foreach (var item in m3)
            {
                var d = item;
                // Each rectangle group adds "+w*h", or "+w*h*n" when n > 1, after whatever DiMian
                // already holds.
                DiMian += "+" + YunSuan.YsMian(d.Item1) + "*" + YunSuan.YsMian(d.Item2) + (d.Item3 > 1 ? ("*" + d.Item3) : "");
            }
            m2 = m2.OrderByDescending(F => F.Item2).ToList();
            foreach (var item in m2)
            {
                // Area groups are scaled by 0.001 before YsMian, unlike the w and h pairs.
                DiMian += "+" + YunSuan.YsMian(item.Item1 * 0.001) + (item.Item2 > 1 ? ("*" + item.Item2) : "");
            }
            #endregion

            #region 体积
            // Volume: each rectangle group adds w*h*H, then each area group adds area*0.001*H,
            // each with its count when above 1.
            df2 = df2.OrderByDescending(F => F.Item4).ToList();
            foreach (var item in df2)
            {
                var d = item;
                TiJi += "+" + YunSuan.YsMian(d.Item1) + "*" + YunSuan.YsMian(d.Item2) + "*" + YunSuan.YsMian(d.Item3) + (d.Item4 > 1 ? "*" + d.Item4 : "");
            }
            df = df.OrderByDescending(F => F.Item3).ToList();
            foreach (var item in df)
            {
                var d = item;
                TiJi += "+" + YunSuan.YsMian(d.Item1 * 0.001) + "*" + YunSuan.YsMian(d.Item2) + (d.Item3 > 1 ? ("*" + d.Item3) : "");
            }
            #endregion

            // Trims the leading '+', so "+a*b*2+c" becomes "a*b*2+c"; an expression that was empty
            // stays empty.
            DiMian = DiMian.TrimStart('+');
            TiJi = TiJi.TrimStart('+');
        }
        void calcDiMian1()
        {
            if (m_points == null || m_points.Length < 2) return;
            var listDiBian = new List<Tuple<EBian, double>>();
            var areas = new List<int>();
            var suanList = new List<YunSuan>();
            for (int i = 0; i < DATS.Length; i++)
            {
                if (!(DATS[i] is PDT)) continue;
                var pdt = (PDT)DATS[i];
                var ls1 = new List<Linear2d>();
                for (int w = 0; w < pdt.Ls.Length; w++)
                {
                    pdt.Ls[w].GetLines(ls1);
                }
                if (ls1[0] is Arc2d)
                {
                    areas.Add(pdt.PLs.Area()._1());
                    continue;
                }
                ls1.Add(new SegmentLine2d(pdt.Ls[0].TSP, pdt.Ls[0].BSP));
                ls1.Add(new SegmentLine2d(pdt.Ls.Last().TEP, pdt.Ls.Last().BEP));
                var eb = IsRectangle(ls1);
                if (eb != null)
                {
                    listDiBian.Add(new Tuple<EBian, double>(eb, this[i].H));
                }
                else
                {
                    int mj = pdt.PLs.Area()._1();
                    areas.Add(mj);
                    suanList.Add(new YunSuan(YunSuan.YsMian(mj), this[i].H, 0, true));
                }
            }
            DiMian = heBingTiTi(listDiBian);
            // 同样的底面积
            var groups = new List<List<int>>();
            for (int i = 0; i < areas.Count; i++)
            {
                int mj = areas[i];
                bool have = true;
                for (int j = 0; j < groups.Count; j++)
                {
                    if (mj <= groups[j][0] + 5 && mj >= groups[j][0] - 5)
                    {
                        groups[j].Add(mj);
                        have = false;
                        break;
                    }
                }
                if (have) groups.Add(new List<int>() { mj });
            }
            string str = "";
            groups = groups.OrderByDescending(F => F.Count).ToList();
            for (int i = 0; i < groups.Count; i++)
            {
                str = str + "+" + YunSuan.YsMian(groups[i][0] * 0.001) + (groups[i].Count > 1 ? ("*" + groups[i].Count) : "");
            }
            DiMian = DiMian + (!string.IsNullOrEmpty(DiMian) ? str : str.TrimStart('+'));
            string tj = GetYsGuDing(suanList).TrimStart('+');
            if (!string.IsNullOrWhiteSpace(tj))
            {
                TiJi = TiJi + (TiJi != "" ? "+" : "") + tj;
            }
        }
        string heBingTiTi(List<Tuple<EBian, double>> listDiBian)
        {
            if (listDiBian.Count == 0) return "";
            var SuanList = new List<YunSuan>();
            var Data = new List<Tuple<double, double, double, int>>();
            listDiBian.ForEach(F =>
            {
                var yy = F.Item1.YS;
                SuanList.Add(yy);
                bool have = true;
                for (int o = 0; o < Data.Count; o++)
                {
                    var d = Data[o];
                    if (yy.W == d.Item1 && yy.H == d.Item2 && d.Item3 == YunSuan.YsMian(F.Item2))
                    {
                        Data[o] = new Tuple<double, double, double, int>(d.Item1, d.Item2, d.Item3, d.Item4 + 1);
                    }
                }
                if (have)
                    Data.Add(new Tuple<double, double, double, int>(yy.W, yy.H, YunSuan.YsMian(F.Item2), 1));
            });
            for (int i = 0; i < Data.Count; i++)
            {
                string str = i > 0 ? "+" : "";
                var yy = Data[i];
                str = str + yy.Item1 + "*" + yy.Item2 + "*" + yy.Item3 + (yy.Item4 > 1 ? ("*" + yy.Item4) : "");
                TiJi += str;
            }
            return GetYsGuDing(SuanList).TrimStart('+');
        }

        /// <summary>
        /// For each MBZhu whose bound meets the padded Bound, the edge lists are merged with HeBing
        /// first and calcZhu then books the overlap piece by piece.
        /// </summary>
        public void CalcMianJi_Zhu(List<MBZhu> ListZhu)
        {
            Bound2d liangB = Bound;
            foreach (MBZhu Zhu in ListZhu)
            {
                if (liangB.Intersect(Zhu.Bound))
                {
                    HeBing(listMian, Zhu.listMian);
                    calcZhu(Zhu);
                }
            }
        }
        /// <summary>
        /// For each piece whose bound meets the column, this books bottom and volume deductions and
        /// edge changes for the part of the piece the column covers.
        /// </summary>
        bool calcZhu(MBZhu Zhu)
        {
            Bound2d b = Zhu.Bound;
            bool tr = false;
            for (int i = 0; i < DATS.Length; i++)
            {
                double Sy = BiaoGao + this[i].BiaoGao;
                double Ey = BiaoGao + this[i].BiaoGao - this[i].H;
                if (!(DATS[i] is PDT)) continue;
                PDT lm = (PDT)DATS[i];
                if (!b.Intersect(lm.PLs.Bound)) continue;

                // The vertical overlap runs from maxEy up to minSy. A piece from 2950 down to 2250
                // against a column from 3000 down to 0 overlaps over 2950 to 2250, and the piece
                // is skipped when maxEy > minSy.
                double minSy = Math.Min(Sy, Zhu.BiaoGao), maxEy = Math.Max(Ey, -Zhu.GaoDu + Zhu.BiaoGao);
                // 高度不够
                if (maxEy > minSy) continue;
                var lp = new PolygonList(); lp.AddRange(lm.PLs.ToList());
                var po = new PolygonList() { Zhu.Area };
                lp -= po;
                // A null result from the subtraction is handled as the piece lying wholly inside
                // the column.
                if (lp == null)
                {
                    double mj = lm.PLs.Area() * 0.001;
                    // The bottom deduction is added only when the column's bottom lies below the
                    // piece's bottom.
                    if (-Zhu.GaoDu + Zhu.BiaoGao < -this[i].H + BiaoGao + this[i].BiaoGao)
                    {
                        otherDMJ.Add(new YunSuan(mj, 100));
                    }
                    // The volume deduction pairs the area with the overlap height.
                    otherTJ.Add(new YunSuan(mj, Math.Abs(minSy - maxEy)));
                    // Collects the piece's outline edges, drops duplicates in pairs with IsSame,
                    // and adds the rest with the overlap range and fuhao false.
                    var pos = new List<SegmentLine2d>();
                    for (int j = 0; j < lm.PLs.Count; j++)
                    {
                        pos.AddRange(ECommon.PtsToSL(lm.PLs[j]));
                    }
                    for (int j = 0; j < pos.Count; j++)
                    {
                        for (int o = j + 1; o < pos.Count; o++)
                        {
                            if (ECommon.IsSame(pos[j], pos[o], 0))
                            {
                                pos.RemoveAt(o); o--;
                            }
                        }
                    }
                    pos.ForEach(F => listMian.Add(new EBian(F, Math.Min(Sy, Zhu.BiaoGao), Math.Max(Ey, -Zhu.GaoDu + Zhu.BiaoGao), 0, false)));
                    continue;
                }
                // l is the area that the column removes. It is booked only when it exceeds the
                // piece's W value: with W 300, a removed area of 90000 counts and one of 200 does
                // not.
                double l = lm.PLs.Area() - lp.Area();
                if (l > this[i].W)
                {
                    YunSuan ys = new YunSuan(l * 0.001, 100);
                    // A YunSuan whose W comes out as zero adds nothing to either list.
                    if (ys.W != 0)
                    {
                        otherDMJ.Add(ys);
                        otherTJ.Add(new YunSuan(l * 0.001, Math.Abs(minSy - maxEy)));
                    }
                    // Edges of the remaining part go into a temporary list. The column's outline
                    // is intersected over the overlap range, and HeBing then merges the temporary
                    // edges with the column's list.
                    var tempBian = new List<EBian>();
                    var sl = new List<SegmentLine2d>();
                    lp.ForEach(F => sl.AddRange(ECommon.PtsToSL(F)));
                    sl.ForEach(F => tempBian.Add(new EBian(F, minSy, maxEy, 0)));
                    IntersectBian(Zhu.Area, minSy, maxEy);
                    HeBing(tempBian, Zhu.listMian);
                }

            }
            return tr;
        }

        /// <summary>
        /// Runs the round-column step for each CirZhu whose bound meets the padded Bound.
        /// </summary>
        public void CalcMianJi_CirZhu(List<CirZhu> ListCirZhu)
        {
            Bound2d easebox = Bound;
            foreach (CirZhu Zhu in ListCirZhu)
            {
                if (easebox.Intersect(Zhu.Bound))
                {
                    calcCirZhu(Zhu);
                }
            }
        }
        /// <summary>
        /// Follows calcZhu, but with a fixed threshold of 50, no branch for a wholly covered piece,
        /// HeBing called with true before IntersectBian, and listMian merged with the column's list
        /// for each piece.
        /// </summary>
        void calcCirZhu(CirZhu Zhu)
        {
            Bound2d b = Zhu.Bound;
            for (int i = 0; i < DATS.Length; i++)
            {
                double Sy = BiaoGao + this[i].BiaoGao;
                double Ey = BiaoGao + this[i].BiaoGao - this[i].H;
                if (!(DATS[i] is PDT)) continue;
                PDT lm = (PDT)DATS[i];
                if (!b.Intersect(lm.PLs.Bound)) continue;

                double minSy = Math.Min(Sy, Zhu.BiaoGao), maxEy = Math.Max(Ey, -Zhu.GaoDu + Zhu.BiaoGao);
                // 高度不够
                if (maxEy > minSy) continue;
                var lp = new PolygonList(); lp.AddRange(lm.PLs.ToList());
                var po = new PolygonList() { Zhu.Area };
                lp -= po;
                double l = lm.PLs.Area() - lp.Area();
                // A removed area of 50 or less gets no deduction and no edge changes.
                if (l > 50)
                {
                    otherDMJ.Add(new YunSuan(l * 0.001, 100));
                    otherTJ.Add(new YunSuan(l * 0.001, Math.Abs(minSy - maxEy)));
                    var tempBian = new List<EBian>();
                    var sl = new List<SegmentLine2d>();
                    lp.ForEach(F => sl.AddRange(ECommon.PtsToSL(F)));
                    sl.ForEach(F => tempBian.Add(new EBian(F, minSy, maxEy, 0)));
                    HeBing(tempBian, Zhu.listMian, true);
                    IntersectBian(Zhu.Area, minSy, maxEy);
                }
                // Runs for each piece that passed the bound and height tests, even when l was too
                // small to book.
                HeBing(listMian, Zhu.listMian);
            }
        }

        /// <summary>
        /// Works in two passes. First all overlapping pieces are collected, to test whether
        /// together they take more than 101 out of the slab area; only then is each piece handled
        /// on its own.
        /// </summary>
        public void CalcBan(MBEntity Ban)
        {
            PolygonList pllist = null;
            Bound2d b = Ban.Bound;
            // DATS indices of the pieces that passed both the bound test and the height test.
            List<int> DelDATS = new List<int>();
            for (int i = 0; i < DATS.Length; i++)
            {
                double Sy = BiaoGao + this[i].BiaoGao;
                double Ey = BiaoGao + this[i].BiaoGao - this[i].H;
                if (!(DATS[i] is PDT)) continue;
                PDT lm = (PDT)DATS[i];
                if (!b.Intersect(lm.PLs.Bound)) continue;
                // The slab bottom is measured from the slab's own elevation.
                double minSy = Math.Min(Sy, Ban.BiaoGao), maxEy = Math.Max(Ey, -Ban.HouDu + Ban.BiaoGao);
                // 高度不够
                if (maxEy > minSy) continue;
                if (pllist == null) pllist = new PolygonList();
                pllist.AddRange(lm.PLs.ToList());
                DelDATS.Add(i);
            }
            if (pllist != null)
            {
                PolygonList Area1 = new PolygonList();
                Area1.AddRange(Ban.AreaList.ToList());
                // A null subtraction result returns early and also skips the final HeBing.
                Area1 -= pllist;
                if (Area1 == null) return;
                double MianJi = Ban.AreaList.Area();
                // For example, a slab area of 36,000,000 with 34,200,000 left over gives 1,800,000
                // removed.
                double JianMianJi = MianJi - Area1.Area();
                pllist = null;
                if (JianMianJi > 101)
                {
                    // Pieces come off the front of the queue, so they are handled in DATS order.
                    while (DelDATS.Count > 0)
                    {
                        int f = DelDATS[0];
                        DelDATS.RemoveAt(0);
                        double Sy = BiaoGao + this[f].BiaoGao;
                        double Ey = BiaoGao + this[f].BiaoGao - this[f].H;
                        var lm = (PDT)DATS[f];

                        double minSy = Math.Min(Sy, Ban.BiaoGao), maxEy = Math.Max(Ey, -Ban.HouDu + Ban.BiaoGao);

                        // Each piece is subtracted from the full slab area on its own, so its
                        // deduction ignores the other beams.
                        Area1 = new PolygonList();
                        Area1.AddRange(Ban.AreaList.ToList());
                        Area1 -= lm.PLs;
                        JianMianJi = MianJi - Area1.Area();
                        // A piece that removes 51 or less is skipped.
                        if (JianMianJi <= 51) continue;

                        // The area is scaled by 0.001 and formatted; a value that formats to zero
                        // is skipped, so no "-0" term is added.
                        double ys = YunSuan.YsMian(JianMianJi * 0.001);
                        if (ys == 0) continue;
                        var tempBian = new List<EBian>();
                        var sl = new List<SegmentLine2d>();
                        Area1.ForEach(F => sl.AddRange(ECommon.PtsToSL(F)));
                        sl.ForEach(F => tempBian.Add(new EBian(F, minSy, maxEy, 0)));

                        // The slab's bottom text gets "-ys", and its otherTiJi gets "+ys*"
                        // followed by the formatted overlap height.
                        Ban.DiMian = Ban.DiMian + "-" + ys;
                        Ban.otherTiJi += "+" + ys + "*" + YunSuan.YsMian(Math.Abs(minSy - maxEy));

                        // Edges of the slab's remaining area are merged into this beam's list, and
                        // each polygon of the piece is cut into the slab's edges over the piece's
                        // own top and bottom.
                        HeBing(tempBian, listMian);
                        foreach (Polygon po in lm.PLs)
                            Ban.IntersectBian(po, Sy, Ey);
                    }
                }
            }
            // Runs whether or not any piece overlapped the slab.
            HeBing(listMian, Ban.listMian);
        }

        /// <summary>
        /// First marks overlaps between each of this beam's edges and each edge of the other beams,
        /// skipping beams with no list. Then calc_Liang runs for each piece against each beam whose
        /// padded bound meets it.
        /// </summary>
        public void CalcMianJi_Liang(List<BeamShape> ListLiang)
        {
            foreach (var L1 in listMian)
            {
                foreach (var L2 in ListLiang)
                {
                    if (L2.listMian == null) continue;
                    foreach (var L3 in L2.listMian)
                        L1.IsChongHe(L3, 1);
                }
            }


            for (int i = 0; i < DATS.Length; i++)
            {
                if (!(DATS[i] is PDT)) continue;
                var lm = (PDT)DATS[i];
                foreach (BeamShape liang in ListLiang)
                {
                    if (liang.Bound.Intersect(lm.PLs.Bound))
                    {
                        calc_Liang(i, liang);
                    }
                }
            }
        }

        #region 墙
        /// <summary>
        /// Compares piece P with each piece of the other beam that overlaps it in plan and in
        /// height, and decides which beam books the shared area.
        /// </summary>
        void calc_Liang(int P, BeamShape liang)
        {
            PDT lm = (PDT)DATS[P];
            double Sy = BiaoGao + this[P].BiaoGao;
            double Ey = Sy - this[P].H;
            for (int w = 0; w < liang.DATS.Length; w++)
            {
                if (!(liang.DATS[w] is PDT)) continue;

                PDT leam = (PDT)liang.DATS[w];
                if (!lm.PLs.Bound.Intersect(leam.PLs.Bound)) continue;
                double lm1 = liang.BiaoGao + liang[w].BiaoGao;
                double lm2 = lm1 - liang[w].H;
                // Same overlap rule as calcZhu: a pair with no common height range is skipped.
                double minSy = Math.Min(Sy, lm1), maxEy = Math.Max(Ey, lm2);
                if (maxEy > minSy) continue;

                // isTuo is true when this piece's bottom is higher than the other's, and the
                // deduction then goes to this beam. Bottoms of -500 here and -800 there put it on
                // this beam; otherwise it goes on the other beam.
                var isTuo = Ey > lm2;
                // d is the overlap height; tops of 0 and 0 with bottoms of -500 and -800 give 500.
                var d = Math.Abs(maxEy - minSy);

                bool isKou = false;
                var lp = new PolygonList(); lp.AddRange(lm.PLs.ToList());
                lp -= leam.PLs;
                double mj = 0;
                // Wholly covered: the whole piece area counts, and this piece's own edges go into
                // both beams' lists with fuhao false.
                if (lp == null)
                {
                    mj = lm.PLs.Area() * 0.001;
                    getEBian(lm, minSy, maxEy, false);
                    liang.getEBian(lm, minSy, maxEy, false);
                    isKou = true;
                }
                else
                {
                    // Partial cover: mj is the removed area scaled by 0.001.
                    mj = (lm.PLs.Area() - lp.Area()) * 0.001;
                }
                // A partial overlap counts only when mj exceeds the other piece's W times 0.001
                // and formats to a non-zero value.
                if (!isKou && mj > liang[w].W * 0.001 && YunSuan.YsMian(mj) > 0)
                {
                    isKou = true;
                    var tempBian = new List<EBian>();

                    var sl = new List<SegmentLine2d>();
                    lp.ForEach(F => sl.AddRange(ECommon.PtsToSL(F)));
                    sl.ForEach(F => tempBian.Add(new EBian(F, minSy, maxEy, 0)));
                    // This piece's leftover edges are cut against the other piece's first polygon
                    // and merged into the other beam's list.
                    IntersectBian(leam.PLs[0], minSy, maxEy);
                    HeBing(tempBian, liang.listMian);

                    tempBian = new List<EBian>();
                    sl = new List<SegmentLine2d>();
                    // The reverse step: the other piece minus this one is cut against this piece
                    // and merged into this beam's list. A null difference skips it.
                    lp = new PolygonList(); lp.AddRange(leam.PLs.ToList());
                    lp -= lm.PLs;
                    if (lp != null)
                    {
                        lp.ForEach(F => sl.AddRange(ECommon.PtsToSL(F)));
                        sl.ForEach(F => tempBian.Add(new EBian(F, minSy, maxEy, 0)));
                        liang.IntersectBian(lm.PLs[0], minSy, maxEy);
                        HeBing(tempBian, listMian);
                    }
                }
                if (isKou && YunSuan.YsMian(mj) > 0)
                {
                    // The shared area and height go to only one of the two beams, chosen by isTuo.
                    if (isTuo)
                    {
                        otherDMJ.Add(new YunSuan(mj, 100));
                        otherTJ.Add(new YunSuan(mj, d));
                    }
                    else
                    {
                        liang.otherDMJ.Add(new YunSuan(mj, 100));
                        liang.otherTJ.Add(new YunSuan(mj, d));
                    }
                }
            }
        }
        #endregion
        /// <summary>
        /// 获取面
        /// </summary>
        /// <param name="box"></param>
        /// <returns></returns>
        #region 3D
        public override Bound2d To3DData(Bound2d box, ref double Max, ref double Min)
        {
            // Widens Max and Min with each top and bottom and merges the padded Bound into box.
            // The first loop reads DATS, so a beam that still has no DATS after CreatedEvent
            // cannot be passed in here.
            if (DATS == null) CreatedEvent();
            for (int i = 0; i < DATS.Length; i++)
            {
                Max = Math.Max(Max, BiaoGao + this[i].BiaoGao);
                Min = Math.Min(Min, BiaoGao + this[i].BiaoGao - this[i].H);
            }
            box.Merge(Bound);
            return box;
        }
        public override List<Entity> Get3DMian()
        {
            if (DATS == null) CreatedEvent();
            List<Entity> ents = new List<Entity>();
            for (int i = 0; i < DATS.Length; i++)
            {
                if (!(DATS[i] is PDT)) continue;
                PDT lm = (PDT)DATS[i];
                // The face level is the beam BiaoGao plus that of the piece's first point, and a
                // quarter of that point's H is passed as the last MianLiang argument.
                double ma = BiaoGao + lm.Ls[0].SP.BiaoGao;
                double mh = lm.Ls[0].SP.H * 0.25;
                foreach (var p in lm.PLs)
                {
                    // One MianLiang per polygon, using the beam's colour.
                    MianLiang ml = new MianLiang(p, "梁面", ma, mh);
                    ml.color = color;
                    ents.Add(ml);
                }
            }
            return ents;
        }
        #endregion
        /// <summary>
        /// 偏移线打梁
        /// </summary>
        /// <param name="Lines"></param>
        /// <param name="box"></param>
        public override List<Entity> CalcPartLine(List<PLine> Lines, Bound2d box)
        {
            // Splits this beam at the first place where one of the given lines crosses its centre
            // line. Beams outside the box return null at once.
            if (!ECommon.IntersectBound(Bound, box)) return null;
            // The copy loses its front point once per span with no hit, so its index 0 always
            // lines up with the span j being tested.
            BeamShape ent = (BeamShape)Copy();
            for (int j = 0; j < PointCount - 1; j++)
            {
                Linear2d l = null;
                Bound2d lbox = new Bound2d();
                // A span is straight when C is 0 and an arc from the bulge otherwise. If
                // CreatorArc fails, l stays null and no line is tested for that span.
                if (this[j].C == 0)
                {
                    SegmentLine2d s = new SegmentLine2d(this[j].Point, this[j + 1].Point);
                    l = s;
                    lbox = s.Bound();
                }
                else
                {
                    var o = Arc2d.CreatorArc(this[j].Point, this[j + 1].Point, this[j].C);
                    if (o != null)
                    {
                        Arc2d ac = (Arc2d)o;
                        l = ac;
                        lbox = new Bound2d();
                        // The arc's box is built from its start, end and mid points.
                        lbox.Add(ac.StartPoint());
                        lbox.Add(ac.EndPoint());
                        lbox.Add(ac.MidPoint());
                    }
                }
                IPoint ip = null;
                if (l != null)
                    foreach (PLine p in Lines)
                    {
                        // Accepts the first PLine whose bound meets the span and whose line
                        // crosses the span at a point on the PLine segment (IsInSL with tolerance
                        // 1). An arc with two crossings gets its second point tried when the first
                        // is off the segment.
                        SegmentLine2d s = new SegmentLine2d(p.Sp, p.Ep);
                        if (!lbox.Intersect(p.Bound)) continue;
                        Line2d ll = new Line2d(p.Sp, p.Ep);
                        Point2d[] pp = l.IntersectPoint(ll);
                        if (pp == null) continue;
                        Point2d pp2 = pp[0];
                        if (ECommon.IsInSL(s, pp2, 1)) { }
                        else
                        {
                            if (pp.Length == 1) continue;
                            pp2 = pp[1];
                            if (!ECommon.IsInSL(s, pp2, 1)) continue;
                        }
                        // The cut point copies point j, so it keeps j's width, height, bulge and
                        // BiaoGao.
                        ip = this[j].Copy();
                        ip.Point = pp2;
                        break;
                    }
                // With no hit, the copy drops its front point to stay in step for the next span.
                if (ip == null) ent.RemoveAt(0);
                else
                {
                    // With a hit, the copy starts at the cut point with angle 0. This beam's point
                    // j+1 becomes the cut point with width 0, and the following loop drops
                    // everything after it, so this beam ends at the cut.
                    ip.A = 0;
                    ent[0] = ip;
                    this[j + 1] = ip.Copy();
                    this[j + 1].W = 0;
                    while (PointCount > j + 2) RemoveAt(PointCount - 1);
                    // For an arc, the arc is split at the cut. Each half's bulge size is
                    // recomputed with GetTuDu, keeping the sign it had; here PointCount - 2 equals
                    // j.
                    if (l is Arc2d)
                    {
                        Arc2d arc = (Arc2d)l;
                        Arc2d dArc = new Arc2d(arc.Circle, arc.StartAngle, arc.EndAngle, arc.Radius);
                        arc.SetEndPoint(ip.Point); dArc.SetStartPoint(ip.Point);
                        // A negative bulge's arc runs from the end point back, so its halves swap.
                        if (this[PointCount - 2].C < 0) { Arc2d a = arc; arc = dArc; dArc = a; }
                        this[PointCount - 2].C = Math.Sign(this[PointCount - 2].C) * GetTuDu(arc);
                        ent[0].C = Math.Sign(ent[0].C) * GetTuDu(dArc);
                    }
                    CreatedEvent();
                    ent.CreatedEvent();
                    // Only the first span with a hit is split per call.
                    return new List<Entity> { ent };
                }
            }
            // No span was cut. The copy that lost its points is thrown away and this beam is
            // unchanged.
            return null;
        }
        /// <summary>
        /// Returns sagitta over half chord, which equals tan(angle / 4) of the arc and is never
        /// negative; callers add the sign. A semicircle on a 2000 chord has sagitta 1000, giving 1;
        /// a 90° arc of radius 1000 gives about 293 / 707 ≈ 0.414.
        /// </summary>
        public double GetTuDu(Arc2d arc)
        {
            Point2d sp = arc.StartPoint();
            Point2d ep = arc.EndPoint();
            double d = (arc.MidPoint() - new Point2d(sp.X + (ep.X - sp.X) * 0.5, sp.Y + (ep.Y - sp.Y) * 0.5)).Length();
            double jl = (sp - ep).Length() * 0.5;
            return d / jl;
        }
        /// <summary>
        /// The start end is adjusted only when the first span is wide and straight. The far end is
        /// adjusted only when the last span is wide and straight and the last point has zero width.
        /// Each beam in the list is tried in turn, so a later match can overwrite an earlier one.
        /// </summary>
        public void Calc_TiaoBreak(List<BeamShape> Liang)
        {
            if (this[0].W != 0 && this[0].C == 0)
            {
                for (int i = 0; i < Liang.Count; i++)
                {
                    start_BreakTiao(Liang[i]);
                }
            }
            if (this[PointCount - 2].W != 0 && this[PointCount - 1].W == 0 && this[PointCount - 2].C == 0)
            {
                for (int i = 0; i < Liang.Count; i++)
                {
                    end_BreakTiao(Liang[i]);
                }
            }
            // Both rebuild calls run whether or not an end was moved.
            base.Created();
            CreatedEvent();
        }
        /// <summary>
        /// Moves this beam's first point onto the face of a beam that meets its start and sets A so
        /// the start cut lies along that face.
        /// </summary>
        void start_BreakTiao(BeamShape Liang)
        {
            PDT pdt = (PDT)DATS[0];
            Bound2d pdtbox = pdt.PLs.Bound;
            // The piece bound is widened by 5 so that a beam that only touches the start is still
            // tested.
            pdtbox.X2 += 5; pdtbox.Y2 += 5; pdtbox.X1 -= 5; pdtbox.Y1 -= 5;
            List<Linear2d> ls = new List<Linear2d>();
            pdt.Ls[0].GetLines(ls);
            // Only a straight first piece with exactly two long edges is handled.
            if (ls.Count != 2) return;
            if (ls[0] is Arc2d) return;
            SegmentLine2d l1 = (SegmentLine2d)ls[0];
            SegmentLine2d l2 = (SegmentLine2d)ls[1];
            // The edge lines run from end to start, so ll1.Vector points out of the beam's start.
            Line2d ll1 = new Line2d(l1.EndPoint, l1.StartPoint);
            Line2d ll2 = new Line2d(l2.EndPoint, l2.StartPoint);


            for (int i = 0; i < Liang.DATS.Length; i++)
            {
                if (!(Liang.DATS[i] is PDT)) continue;
                PDT pdt2 = (PDT)Liang.DATS[i];
                // A piece with no polygons is still tested; only a piece whose known bound misses
                // the start is skipped.
                if (pdt2.PLs != null && !pdt2.PLs.Bound.Intersect(pdtbox)) continue;
                ls = new List<Linear2d>();
                pdt2.Ls[0].GetLines(ls);
                if (ls.Count != 2) continue;

                // Liang[i] reads the other beam's point at the DATS index; C == 0 means its first
                // piece is matched as straight edges.
                if (Liang[i].C == 0)// 不需要转角度
                {
                    if (ls[0] is Arc2d) continue;
                    SegmentLine2d x1 = (SegmentLine2d)ls[0];
                    SegmentLine2d x2 = (SegmentLine2d)ls[1];
                    // Both hits must lie within 5 of this piece's edge start points, so only faces
                    // already at the start are used.
                    var ps = intersect(x1, x2, ll1, ll2, l1.StartPoint, l2.StartPoint);
                    if (ps == null) continue;
                    // this[0] is the stored IPoint, so setting Point and A changes the beam
                    // directly.
                    var i1 = this[0];
                    // The new start is the middle of the two hits, pushed half of ll1.Vector
                    // further out.
                    i1.Point = new Point2d(ps[0].X + (ps[1].X - ps[0].X) * 0.5, ps[0].Y + (ps[1].Y - ps[0].Y) * 0.5) + ll1.Vector * 0.5;
                    var v1 = (ps[0] - ps[1]).Normal();
                    var v2 = ll1.Vector.Rotate(-Math.PI * 0.5);
                    // A is the angle between the hit chord and ll1's direction turned by -90°,
                    // signed by the % product. A NaN from Acos, when rounding pushes the dot
                    // product past ±1, is read as 0.
                    var ssf = Math.Acos(v1 * v2);
                    if (double.IsNaN(ssf)) ssf = 0;
                    if (ssf != 0 && v2 % v1 < 0) ssf = -ssf;
                    i1.A = (float)ssf;
                    return;
                }

                // For an arc-shaped other piece, the same steps run against its two arcs.
                if (ls[0] is SegmentLine2d) continue;
                Arc2d xx1 = (Arc2d)ls[0];
                Arc2d xx2 = (Arc2d)ls[1];
                var ps2 = intersect(xx1, xx2, ll1, ll2, l1.StartPoint, l2.StartPoint);
                if (ps2 == null) continue;
                var ii2 = this[0];
                ii2.Point = new Point2d(ps2[0].X + (ps2[1].X - ps2[0].X) * 0.5, ps2[0].Y + (ps2[1].Y - ps2[0].Y) * 0.5) + ll1.Vector * 0.5;
                var vv1 = (ps2[0] - ps2[1]).Normal();
                var vv2 = ll1.Vector.Rotate(-Math.PI * 0.5);
                var ssf2 = Math.Acos(vv1 * vv2);
                if (double.IsNaN(ssf2)) ssf2 = 0;
                if (ssf2 != 0 && vv2 % vv1 < 0) ssf2 = -ssf2;
                ii2.A = (float)ssf2;
                return;
            }

        }
        /// <summary>
        /// Intersects L1 and then L2 with the given line and keeps the first intersection point
        /// that lies within 5 of the expected point. Line1/Sp1 and Line2/Sp2 must both succeed, or
        /// null is returned.
        /// </summary>
        private Point2d[] intersect(SegmentLine2d L1, SegmentLine2d L2, Line2d Line1, Line2d Line2, Point2d Sp1, Point2d Sp2)
        {
            Func<Line2d, Point2d, object> sss = (L, PT) =>
            {
                var psss1 = L1.IntersectPoint(L);
                var psss2 = L2.IntersectPoint(L);
                if (psss1 != null && ECommon.PtSame(psss1[0], PT, 5))
                {
                    return psss1[0];
                }
                else if (psss2 != null && ECommon.PtSame(psss2[0], PT, 5))
                {
                    return psss2[0];
                }
                else return null;
            };
            var s1 = sss(Line1, Sp1);
            var s2 = sss(Line2, Sp2);
            if (s1 == null || s2 == null) return null;
            return new Point2d[] { (Point2d)s1, (Point2d)s2 };
        }

        /// <summary>
        /// 圆弧求交
        /// </summary>
        /// <param name="L1"></param>
        /// <param name="L2"></param>
        /// <param name="Line1"></param>
        /// <param name="Line2"></param>
        /// <param name="Sp1"></param>
        /// <param name="Sp2"></param>
        /// <returns></returns>
        private Point2d[] intersect(Arc2d L1, Arc2d L2, Line2d Line1, Line2d Line2, Point2d Sp1, Point2d Sp2)
        {
            // Same matching as the segment overload, on arcs. Only the first intersection of each
            // arc is compared, so a second crossing near the expected point is not found.
            Func<Line2d, Point2d, object> sss = (L, PT) =>
            {
                var psss1 = L1.IntersectPoint(L);
                var psss2 = L2.IntersectPoint(L);
                if (psss1 != null && ECommon.PtSame(psss1[0], PT, 5))
                {
                    return psss1[0];
                }
                else if (psss2 != null && ECommon.PtSame(psss2[0], PT, 5))
                {
                    return psss2[0];
                }
                else return null;
            };
            var s1 = sss(Line1, Sp1);
            var s2 = sss(Line2, Sp2);
            if (s1 == null || s2 == null) return null;
            return new Point2d[] { (Point2d)s1, (Point2d)s2 };
        }
        /// <summary>
        /// Mirror of start_BreakTiao for the far end: it uses the last PDT and its last LINE and
        /// moves the last point.
        /// </summary>
        void end_BreakTiao(BeamShape Liang)
        {
            // The as-cast returns quietly when the last entry is a bare segment.
            PDT pdt = DATS[DATS.Length - 1] as PDT;
            if (pdt == null) return;
            Bound2d pdtbox = pdt.PLs.Bound;
            pdtbox.X2 += 5; pdtbox.Y2 += 5; pdtbox.X1 -= 5; pdtbox.Y1 -= 5;
            List<Linear2d> ls = new List<Linear2d>();
            pdt.Ls[pdt.Ls.Length - 1].GetLines(ls);
            if (ls.Count != 2) return;
            if (ls[0] is Arc2d) return;
            SegmentLine2d l1 = (SegmentLine2d)ls[0];
            SegmentLine2d l2 = (SegmentLine2d)ls[1];
            // Here the edge lines run start to end, so ll1.Vector points out past the beam's end.
            Line2d ll1 = new Line2d(l1.StartPoint, l1.EndPoint);
            Line2d ll2 = new Line2d(l2.StartPoint, l2.EndPoint);


            for (int i = 0; i < Liang.DATS.Length; i++)
            {
                if (!(Liang.DATS[i] is PDT)) continue;
                PDT pdt2 = (PDT)Liang.DATS[i];
                if (pdt2.PLs != null && !pdt2.PLs.Bound.Intersect(pdtbox)) continue;
                ls = new List<Linear2d>();
                // The other beam is matched by the first LINE of its piece, as in start_BreakTiao.
                pdt2.Ls[0].GetLines(ls);
                if (ls.Count != 2) continue;

                if (Liang[i].C == 0)// 不需要转角度
                {
                    if (ls[0] is Arc2d) continue;
                    SegmentLine2d x1 = (SegmentLine2d)ls[0];
                    SegmentLine2d x2 = (SegmentLine2d)ls[1];
                    var ps = intersect(x1, x2, ll1, ll2, l1.EndPoint, l2.EndPoint);
                    if (ps == null) continue;
                    // this[PointCount - 1] is the stored last point and is changed in place.
                    var i1 = this[PointCount - 1];
                    i1.Point = new Point2d(ps[0].X + (ps[1].X - ps[0].X) * 0.5, ps[0].Y + (ps[1].Y - ps[0].Y) * 0.5) + ll1.Vector * 0.5;
                    var v1 = (ps[0] - ps[1]).Normal();
                    var v2 = ll1.Vector.Rotate(-Math.PI * 0.5);
                    var ssf = Math.Acos(v1 * v2);
                    if (double.IsNaN(ssf)) ssf = 0;
                    if (ssf != 0 && v2 % v1 < 0) ssf = -ssf;
                    i1.A = (float)ssf;
                    return;
                }

                if (ls[0] is SegmentLine2d) continue;
                Arc2d xx1 = (Arc2d)ls[0];
                Arc2d xx2 = (Arc2d)ls[1];
                var ps2 = intersect(xx1, xx2, ll1, ll2, l1.EndPoint, l2.EndPoint);
                if (ps2 == null) continue;
                var ii2 = this[PointCount - 1];
                ii2.Point = new Point2d(ps2[0].X + (ps2[1].X - ps2[0].X) * 0.5, ps2[0].Y + (ps2[1].Y - ps2[0].Y) * 0.5) + ll1.Vector * 0.5;
                var vv1 = (ps2[0] - ps2[1]).Normal();
                var vv2 = ll1.Vector.Rotate(-Math.PI * 0.5);
                var ssf2 = Math.Acos(vv1 * vv2);
                if (double.IsNaN(ssf2)) ssf2 = 0;
                if (ssf2 != 0 && vv2 % vv1 < 0) ssf2 = -ssf2;
                ii2.A = (float)ssf2;
                return;
            }
        }
        #endregion

        #region 编辑
        /// <summary>
        /// 删除为零的边
        /// </summary>
        public void DelZhu()
        {
            // Keeps the first point of each run of zero-width points and deletes the rest: W =
            // [200, 0, 0, 0, 300, 0] becomes [200, 0, 300, 0].
            bool fa = false;
            for (int i = 0; i < PointCount; i++)
            {
                // fa records that the previous point had zero width; i-- re-checks the index that
                // the next point slides into.
                if (this[i].W == 0)
                {
                    if (!fa) fa = true;
                    else if (fa) RemoveAt(i--);
                }
                else fa = false;
            }
            // && binds tighter than ||, so the beam is emptied when it has fewer than two points,
            // or exactly two with a zero-width first point.
            if (PointCount == 2 && this[0].W == 0 || PointCount < 2)
            {
                while(PointCount > 0)
                {
                    RemoveAt(0);
                }
            }
        }

        /// <summary>
        /// Adds the grouped deductions from the column, slab and beam passes to DiMian and TiJi as
        /// negative terms, then drops both lists.
        /// </summary>
        public override void SuanShiHeBing()
        {
            base.SuanShiHeBing();
            InsertBeam = new List<BeamShape>();
            var so = new List<Tuple<double, int>>();
            // Groups bottom deductions by exact W equality, unlike the ±5 tolerance used in
            // calcDiMian.
            foreach (YunSuan y in otherDMJ)
            {
                var d = y;
                bool have = true;
                for (int i = 0; i < so.Count; i++)
                {
                    var l = so[i];
                    if (l.Item1 == d.W)
                    {
                        l = new Tuple<double, int>(l.Item1, l.Item2 + 1);
                        so[i] = l;
                        have = false; break;
                    }
                }
                if (have) so.Add(new Tuple<double, int>(d.W, 1));
            }

            // The largest groups come first; two entries with W 18 produce "-18*2".
            so = so.OrderByDescending(F => F.Item2).ToList();
            foreach (var item in so)
            {
                var d = item;
                if (d.Item2 > 1)
                    DiMian += "-" + d.Item1 + "*" + d.Item2;
                else
                DiMian += "-" + d.Item1;
            }


            var stj = new List<Tuple<double, double, int>>();
            // Groups volume deductions by exact equality of both W and H.
            foreach (YunSuan y in otherTJ)
            {
                var d = y;
                bool have = true;
                for (int i = 0; i < stj.Count; i++)
                {
                    var l = stj[i];
                    if (l.Item1 == d.W && l.Item2 == d.H)
                    {
                        l = new Tuple<double, double, int>(l.Item1, l.Item2, l.Item3 + 1);
                        stj[i] = l;
                        have = false; break;
                    }
                }
                if (have) stj.Add(new Tuple<double, double, int>(d.W, d.H, 1));
            }

            stj = stj.OrderByDescending(F => F.Item3).ToList();
            foreach (var item in stj)
            {
                var y = item;
                // A single entry gives "-W*H" and repeated entries "-W*H*n".
                if (y.Item3 > 1)
                    TiJi += "-" + y.Item1 + "*" + y.Item2 + "*" + y.Item3;
                else TiJi += "-" + y.Item1 + "*" + y.Item2;
            }
            // Setting the lists to null means CalcMian must run again before the next round of
            // overlap methods.
            otherTJ = null;
            otherDMJ = null;
        }

        #endregion

        /// <summary>
        /// 获取起点
        /// </summary>
        /// <returns></returns>
        public Point2d[] GetStart()
        {
            // Returns the first point with W of at least 50 together with the next point; W = [0,
            // 300, 0] gives (p1, p2), and a beam with no wide point gives null.
            for (int i = 0; i < PointCount; i++)
            {
                if (this[i].W < 50) continue;
                return new Point2d[] { this[i].Point, this[i + 1].Point };
            }
            return null;
        }
        /// <summary>
        /// 获取终点
        /// </summary>
        /// <returns></returns>
        public Point2d[] GetEnd()
        {
            // Walks back from the end, skipping the last point and points narrower than 50. It
            // returns the following point first, so the pair points from the end back into the
            // beam; W = [0, 300, 0] gives (p2, p1).
            for (int i = PointCount; i > 0; )
            {
                i--;
                if (this[i].W < 50 || i == PointCount - 1) continue;
                return new Point2d[] { this[i + 1].Point, this[i].Point };
            }
            return null;
        }

        /// <summary>
        /// 打断梁
        /// </summary>
        /// <param name="obj"></param>
        public static void BreakLiang(object obj)
        {
            // Each picked point is handled as its own undo record, and the loop runs until the
            // point prompt is cancelled.
            Editor e = (Editor)obj;
            e.ClearSeleEntityS();
            var ent = e.SelectEntity("请选择打断的梁", F => F is BeamShape);
            if (ent.Status != PromptStatus.OK) return;
            while (true)
            {
                var pt = e.GetPoint("请选取打断点");
                if (pt.Status != PromptStatus.OK) return;
                BeamShape eMB = (BeamShape)ent.Value;
                e.StartRecord();
                // RevokeModify is recorded before any point changes, so the beam's earlier state
                // can be restored.
                var r = new RevokeModify(eMB);
                e.AddRecord(r);
                var bpt = pt.Value.To2d();
                BeamShape mb = null;
                // The first DATS entry that contains the picked point ends the search.
                for (int i = 0; i < eMB.DATS.Length; i++)
                {
                    if (eMB.DATS[i] is SegmentLine2d)
                    {
                        var ss = (SegmentLine2d)eMB.DATS[i];
                        // On a bare segment the beam splits in two. The original keeps points 0 to
                        // i and the copy keeps everything after, so the bare span between them is
                        // removed; with five points and i = 2, the original keeps 0, 1, 2 and the
                        // copy keeps 3, 4.
                        if (ECommon.IsInSL(ss, bpt, 1))
                        {
                            mb = (BeamShape)eMB.Copy();
                            int g = i + 1;
                            while (eMB.PointCount > g) eMB.RemoveAt(g);
                            for (; g > 0; g--) mb.RemoveAt(0);
                            break;
                        }
                    }
                    else if (eMB.DATS[i] is PDT)
                    {
                        var lg = (PDT)eMB.DATS[i];
                        bool b = false;
                        foreach (Polygon p in lg.PLs)
                        {
                            // A non-zero PointInPolygon result counts as a hit.
                            if (p.PointInPolygon(bpt) != 0)
                            { b = true; break; }
                        }
                        if (b)
                        {
                            var np = eMB[i];
                            var lp = eMB[i + 1];
                            // The cut line is perpendicular to the span from eMB[i] to eMB[i+1]
                            // and passes through the picked point.
                            IdenLine id = new IdenLine(np.Point, lp.Point);
                            Vector2d v = id.N.Rotate90();
                            Line2d rG = new Line2d(bpt - (v * np.W * 2), v);
                            if (np.C != 0)
                            {
                                object ht = Arc2d.CreatorArc(np.Point, lp.Point, np.C);
                                if (ht != null)
                                {
                                    Arc2d ARC2D = (Arc2d)ht;
                                    Linear2d arc = ARC2D;
                                    Point2d[] pA = arc.IntersectPoint(rG);
                                    // Exactly one crossing is required; otherwise the beam is left
                                    // unchanged.
                                    if (pA != null && pA.Length == 1)
                                    {

                                        // Two points are inserted 100 either side of the crossing
                                        // along the span. The first has zero width, so the span
                                        // between them becomes a bare gap 200 long; the second
                                        // keeps np's width and height.
                                        IPoint ip = np.Copy();
                                        ip.W = 0; ip.Point = pA[0] - id.N * 100;
                                        Arc2d dArc = ARC2D;
                                        dArc.SetEndPoint(ip.Point);
                                        // Each new point gets a bulge recomputed with GetTuDu from
                                        // the arc cut at the new point.
                                        ip.C = eMB.GetTuDu(dArc);
                                        ip.A = 0;
                                        eMB.InsertAt(i + 1, ip);

                                        ip = np.Copy();
                                        ip.Point = pA[0] + id.N * 100;
                                        dArc = ARC2D;
                                        dArc.SetStartPoint(ip.Point);
                                        ip.C = eMB.GetTuDu(dArc);
                                        ip.A = 0;
                                        eMB.InsertAt(i + 2, ip);
                                    }
                                }
                            }
                            else
                            {
                                Linear2d arc = new SegmentLine2d(np.Point, lp.Point);
                                Point2d[] pA = arc.IntersectPoint(rG);
                                if (pA != null && pA.Length == 1)
                                {
                                    IPoint ip = np.Copy();
                                    ip.W = 0; ip.Point = pA[0] - id.N * 100;
                                    ip.A = 0;
                                    eMB.InsertAt(i + 1, ip);

                                    ip = np.Copy();
                                    ip.Point = pA[0] + id.N * 100;
                                    ip.A = 0;
                                    eMB.InsertAt(i + 2, ip);
                                }
                            }
                            break;
                        }
                    }
                }
                // The copy is added to the document only when isRemove says it is still a real
                // beam.
                if (mb != null)
                {
                    if (!mb.isRemove()) e.AddEntity(mb);
                }
                // A degenerate original is removed; otherwise its cache is rebuilt.
                if (eMB.isRemove())
                {
                    e.Remove(eMB);
                }
                else eMB.CreatedEvent();
                e.EndRecord();
                e.Created(null);
                e.Draw();
                e.Commit();
            }
        }
        /// <summary>
        /// 连接梁
        /// </summary>
        /// <param name="obj"></param>
        public static void ConLiang(object obj)
        {
            // Picks two different beams and merges the second into the first as one undo record.
            Editor e = (Editor)obj;
            e.ClearSeleEntityS();
            var qulseStr = e.SelectEntity("请选择第一条梁", F => F is BeamShape);
            if (qulseStr.Status != PromptStatus.OK) return;
            BeamShape eb = null;
            BeamShape eMB = (BeamShape)qulseStr.Value;
            PromptEntityResult quls;
            // Picking the first beam again just repeats the prompt; cancelling ends the command
            // without changes.
            while (true)
            {
                quls = e.SelectEntity("请选择第二条梁", F => F is BeamShape);
                if (quls.Status != PromptStatus.OK) return;
                if (qulseStr.Value.Equals(quls.Value)) continue;
                eb = (BeamShape)quls.Value;
                break;
            }
            e.StartRecord();
            // 删除梁
            e.Remove(eb);

            // Both beams are recorded before ConnectBeam changes them, so undo can restore the
            // merged beam and bring back the removed one.
            var t = new RevokeModify(eMB);
            e.AddRecord(t);
            var dt = new RevokeModify(eb);
            e.AddRecord(dt);
            eMB.ConnectBeam(eb);
            e.EndRecord();
            e.ClearSeleEntityS();
            e.Created(null);
            e.Draw();
            e.Commit();
        }
        /// <summary>
        /// 连接梁
        /// </summary>
        /// <param name="eBeam"></param>
        public void ConnectBeam(BeamShape eBeam)
        {
            // Trims trailing zero-width points down to one: W = [300, 0, 0, 0] becomes [300, 0],
            // and the loop stops at the first zero-width point whose predecessor is wide.
            int i = PointCount;
            while (i > 0)
            {
                i--;
                if (i == 0) break;
                if (this[i].W == 0 && this[i - 1].W > 0) break;
                if (this[i].W == 0 && this[i - 1].W == 0) RemoveAt(i);
            }
            i = 0;
            // Drops leading zero-width points of the other beam until its first point is wide.
            while (true)
            {
                if (eBeam[0].W == 0) eBeam.RemoveAt(0);
                if (eBeam[0].W > 0) break;
            }
            // Both beams are rebuilt so that their DATS match the trimmed points before the end
            // pieces are read below.
            eBeam.CreatedEvent();
            CreatedEvent();
            // cw starts this beam's last span and nw starts the other beam's first span.
            IPoint cw = this[PointCount - 2];
            IPoint nw = eBeam[0];
            // 是否在同一直线上
            if (cw.C == 0 && nw.C == 0 && (cw.W > nw.W - 2 && cw.W < nw.W + 2))
            {
                // The join is reshaped only when both spans are straight and their widths differ
                // by less than 2.
                MLine lc = new MLine(this[PointCount - 2].Point, this[PointCount - 1].Point);
                MLine ln = new MLine(eBeam[0].Point, eBeam[1].Point);
                int k1 = lc.Paral(ln);

                var pt1 = new List<Linear2d>();
                var pt2 = new List<Linear2d>();
                ((PDT)DATS[DATS.Length - 1]).Ls.Last().GetLines(pt1);
                ((PDT)eBeam.DATS[0]).Ls[0].GetLines(pt2);
                // The two long edges of this beam's last piece and of the other beam's first
                // piece.
                var l1 = (SegmentLine2d)pt1[0];
                var l2 = (SegmentLine2d)pt1[1];
                var l3 = (SegmentLine2d)pt2[0];
                var l4 = (SegmentLine2d)pt2[1];
                MLine l11 = new MLine(l1.StartPoint, l1.EndPoint);
                MLine l22 = new MLine(l2.StartPoint, l2.EndPoint);
                MLine l33 = new MLine(l3.StartPoint, l3.EndPoint);
                MLine l44 = new MLine(l4.StartPoint, l4.EndPoint);
                // With k1 == 0 and overlapping centre lines or edges, this beam's last point and
                // the other beam's first point are dropped, so the two collinear spans become one.
                if (k1 == 0 && (lc.Repeat(ln) || l11.Repeat(l33) || l22.Repeat(l44)))
                {
                    // 重合
                    RemoveAt(PointCount - 1);
                    eBeam.RemoveAt(0);
                }
                else if (k1 == -1)
                {
                    // With k1 == -1, the other beam's start must lie within 5 of this beam's end
                    // cap, otherwise nothing is changed.
                    var l = new SegmentLine2d(l11.EP, l22.EP);
                    // 必须碰到才可以
                    if (ECommon.IsInSL(l, ln.SP, 5))
                    {
                        var p1 = new Line2d(l11.SP, l11.EP);
                        var p2 = new Line2d(l22.SP, l22.EP);
                        var p3 = new Line2d(l33.EP, l33.SP);
                        var p4 = new Line2d(l44.EP, l44.SP);
                        var p5 = new Line2d(lc.SP, lc.EP);
                        var p6 = new Line2d(ln.EP, ln.SP);
                        // Crossing the matching edges gives the corner pair pp1 and pp2, and
                        // crossing the centre lines gives the new joint pp3.
                        var pp1 = p1.IntersectPoint(p3);
                        var pp2 = p2.IntersectPoint(p4);
                        var pp3 = p5.IntersectPoint(p6);
                        // 夹角
                        var v1 = (pp1 - pp2).Normal();
                        var v2 = lc.VN.Rotate90();
                        // The joint angle A is measured between the corner chord and the normal of
                        // this span and signed by the % product; NaN from Acos is read as 0.
                        var angle = Math.Acos(v1 * v2);
                        if (double.IsNaN(angle)) angle = 0;
                        if (angle != 0 && v2 % v1 < 0) angle = -angle;
                        // This beam's last point moves to the joint, takes cw's size, and stands
                        // in for the other beam's first point, which is dropped.
                        IPoint ip = this[PointCount - 1];
                        ip.Point = pp3;
                        ip.A = (float)angle;
                        ip.W = cw.W;
                        ip.H = cw.H;
                        eBeam.RemoveAt(0);
                    }
                }
            }
            // The other beam's points are appended as references, not copies, so the two beams
            // share these IPoint objects.
            foreach (IPoint p in eBeam.m_points)
                AddPoint(p);
            CreatedEvent();
            // 编号
            if (string.IsNullOrEmpty(BianHao) && !string.IsNullOrEmpty(eBeam.BianHao))
            {
                // BianHao is copied only when this beam has none and the other beam has one.
                BianHao = eBeam.BianHao;
                if (!string.IsNullOrEmpty(BianHao))
                {
                    color = Color.DarkRed;
                }
            }
        }
        /// <summary>
        /// 删除被柱覆盖的梁段
        /// </summary>
        /// <param name="Zhu"></param>
        public void DelCover(MBZhu Zhu)
        {
            // Deletes points whose pieces the column covers almost completely. The whole beam is
            // skipped when DATS is not built or when the bounds do not meet.
            Bound2d b = Zhu.Bound;
            if (DATS == null || !Bound.Intersect(b)) return;
            List<int> DelDATS = new List<int>();
            for (int i = 0; i < DATS.Length; i++)
            {
                if (!(DATS[i] is PDT)) continue;
                PDT lm = (PDT)DATS[i];
                if (!b.Intersect(lm.PLs.Bound)) continue;
                // Each queued entry is the ID of the piece's first LINE, which is the start point
                // index of its run.
                var lp = new PolygonList(); lp.AddRange(lm.PLs.ToList());
                var po = new PolygonList() { Zhu.Area };
                lp -= po;
                if (i >= PointCount)
                {
                    DelDATS.Add(lm.Ls[0].ID);
                }
                else if (lp == null)
                {
                    DelDATS.Add(lm.Ls[0].ID);
                }
                else if (lp.Area() < 51 + this[i].W)
                {
                    // A piece also counts as covered when the area left is below 51 plus its W;
                    // with W 300, 320 left is below 351, so it is removed.
                    DelDATS.Add(lm.Ls[0].ID);
                }
            }
            // CreatedEvent runs only when something was removed.
            bool changed = DelDATS.Count > 0;
            while (DelDATS.Count > 0)
            {
                // Removes the queued points from the highest index down.
                RemoveAt(DelDATS[DelDATS.Count - 1]);
                DelDATS.RemoveAt(DelDATS.Count - 1);
            }
            if (changed)
            {
                CreatedEvent();
            }
        }

        /// <summary>
        /// A beam is degenerate with fewer than two points, or with exactly two points that both
        /// have zero width.
        /// </summary>
        bool isRemove()
        {
            if (PointCount < 2) return true;
            if (PointCount == 2)
            {
                if (this[0].W == 0 && this[1].W == 0) return true;
            }
            return false;
        }

        #region IPoint组
        /// <summary>
        /// 宽度点数
        /// </summary>
        public int PointCount
        {
            get
            {
                // Zero for a beam whose array is null.
                if (m_points == null) return 0;
                return m_points.Length;
            }
        }
        /// <summary>
        /// 索引
        /// </summary>
        /// <param name="i"></param>
        /// <returns></returns>
        public IPoint this[int i]
        {
            get
            {
                // There is no range check here; an out-of-range index or a null array throws.
                return m_points[i];
            }
            set
            {
                m_points[i] = value;
            }
        }
        /// <summary>
        /// 加点
        /// </summary>
        /// <param name="pt"></param>
        public void AddPoint(IPoint pt)
        {
            // The array grows by one element on each call.
            if (m_points == null)
            {
                m_points = new IPoint[] { pt };
            }
            else
            {
                int i = m_points.Length;
                Array.Resize(ref m_points, i + 1);
                m_points[i] = pt;
            }
        }
        /// <summary>
        /// 删除位置点
        /// </summary>
        /// <param name="index"></param>
        public void RemoveAt(int index)
        {
            // Out-of-range indices are ignored, and removing the last point sets the array back to
            // null.
            if (m_points == null || index < 0 || index >= m_points.Length) return;
            if (m_points.Length == 1)
            {
                m_points = null;
            }
            else
            {
                // Later points shift down one place before the array shrinks.
                int length = m_points.Length - 1;
                for (int i = index; i < length; i++)
                {
                    m_points[i] = m_points[i + 1];
                }
                Array.Resize(ref m_points, length);
            }
        }

        /// <summary>
        /// 插入点
        /// </summary>
        /// <param name="pt"></param>
        public void InsertAt(int index, IPoint pt)
        {
            // Ignored for a beam with no points. index == Length appends through AddPoint.
            if (m_points == null || index < 0 || index > m_points.Length) return;
            // 加入点到末尾
            if (index == m_points.Length)
            {
                AddPoint(pt);
                return;
            }
            // Copying to a list and back inserts the point and shifts the later points up.
            var points = m_points.ToList();
            points.Insert(index, pt);
            m_points = points.ToArray();
        }

        /// <summary>
        /// 梁的多边形
        /// </summary>
        /// <returns></returns>
        public PolygonList GetPolygonList()
        {
            // Collects the polygons of every PDT; null for fewer than two points, and DATS must
            // already be built.
            if (m_points == null || m_points.Length < 2) return null;
            var pls = new PolygonList();
            for (int i = 0; i < DATS.Length; i++)
            {
                if (!(DATS[i] is PDT)) continue;
                var lm = (PDT)DATS[i];
                // Pieces whose polygon list is null are skipped.
                if (lm.PLs != null) pls.AddRange(lm.PLs);
            }
            return pls;
        }
        /// <summary>
        /// 梁的边线
        /// </summary>
        /// <returns></returns>
        public List<Linear2d> GetLines()
        {
            // Returns the long edges of every piece plus the two end caps of each PDT, giving each
            // run's closed outline.
            if (m_points == null || m_points.Length < 2) return null;
            var ls = new List<Linear2d>();
            for (int i = 0; i < DATS.Length; i++)
            {
                if (!(DATS[i] is PDT)) continue;
                var lm = (PDT)DATS[i];
                for (int j = 0; j < lm.Ls.Length; j++)
                {
                    lm.Ls[j].GetLines(ls);
                }
                ls.Add(new SegmentLine2d(lm.Ls[0].TSP, lm.Ls[0].BSP));
                ls.Add(new SegmentLine2d(lm.Ls.Last().TEP, lm.Ls.Last().BEP));
            }
            return ls;
        }
        /// <summary>
        /// 生成梁段
        /// </summary>
        LINE[] Get_LINE(IList<IPoint> ps, short W, int fa)
        {
            // w is half the width: for W = 300, each edge lies 150 from the centre line.
            double w = W / 2d;
            var ls = new List<LINE>();
            LINE last = null;
            // Builds one LINE per span; IDs run from fa, so a piece's ID is its start point's
            // index in m_points.
            for (int i = 0; i < ps.Count - 1; i++)
            {
                // The width is written onto the shared IPoint, so the stored points change too.
                if (ps[i].W != W) ps[i].W = W;
                LINE l = null;
                // A non-zero bulge asks ARC.Create for an arc, which can still return a SEGMENT
                // when no arc can be formed.
                if (ps[i].C != 0)
                    l = ARC.Create(ps[i], ps[i + 1], fa + i);
                else
                    l = new SEGMENT(ps[i], ps[i + 1], w, fa + i);
                // Connect trims each joint. Two straight pieces at a right angle with W 200 meet
                // at the crossing of their offset lines, 100 from the centre.
                if (last != null) last.Connect(l);
                ls.Add(l);
                last = l;
            }
            // Only the run's first point angle and last point angle are applied; inner joints are
            // shaped by Connect alone.
            ls[0].Seal(ps[0].A, true);
            ls[ls.Count - 1].Seal(ps[ps.Count - 1].A, false);
            return ls.ToArray();
        }

        /// <summary>
        /// Vertex record. LINE pieces keep references to these objects, so an angle written by a
        /// grip lands in m_points.
        /// </summary>
        public class IPoint
        {
            public PolyPoint PT;
            /// <summary>
            /// Offset added to the beam's BiaoGao to get this span's top.
            /// </summary>
            public double BiaoGao = 0;
            /// <summary>
            /// W and H are the section size of the span that starts here; W == 0 marks a bare span.
            /// </summary>
            public short W, H;
            /// <summary>
            /// End cut angle in radians; MoveGPont limits it to ±1 and snaps values under 0.0175 to
            /// 0.
            /// </summary>
            public float A;
            public IPoint(double x, double y)
            {
                PT = new PolyPoint(x, y);
                W = H = 0; A = 0;
            }
            public IPoint(IPoint pt) { PT = pt.PT; W = pt.W; H = pt.H; A = pt.A; }
            public IPoint(double x, double y, double c, short w)
            {
                PT = new PolyPoint(x, y, c);
                W = w; H = 0; A = 0;
            }
            /// <summary>
            /// The bulge of the span starting at this point, stored inside PT.
            /// </summary>
            public double C { get { return PT.C; } set { PT.C = value; } }
            /// <summary>
            /// Setting Point changes X and Y only, keeping the bulge.
            /// </summary>
            public Point2d Point
            {
                get { return PT.Point(); }
                set { PT.X = value.X; PT.Y = value.Y; }
            }
            /// <summary>
            /// Field order PT, W, H, A, BiaoGao must match the private reading constructor.
            /// </summary>
            public void WriteFiele(SnowFile f)
            {
                f.WritePolyPoint(PT);
                f.WriteInt16(W);
                f.WriteInt16(H);
                f.WriteFloat(A);
                f.WriteDouble(BiaoGao);
            }
            /// <summary>
            /// Reads the fields in the order WriteFiele writes them.
            /// </summary>
            IPoint(SnowFile f)
            {
                PT = f.ReadPolyPoint();
                W = f.ReadInt16();
                H = f.ReadInt16();
                A = f.ReadFloat();
                BiaoGao = f.ReadDouble();
            }
            /// <summary>
            /// A null or empty list is written as a count of 0.
            /// </summary>
            public static void WriteFieleS(IList<IPoint> ps, SnowFile f)
            {
                if (ps == null || ps.Count == 0)
                {
                    f.WriteInt32(0);
                    return;
                }
                f.WriteInt32(ps.Count);
                for (int i = 0; i < ps.Count; i++) ps[i].WriteFiele(f);
            }
            public static IPoint[] ReadFieleS(SnowFile f)
            {
                int i = f.ReadInt32();
                // A count below 1 returns null rather than an empty array.
                if (i < 1) return null;
                IPoint[] pt = new IPoint[i];
                for (int j = 0; j < i; j++)
                {
                    pt[j] = new IPoint(f);
                }
                return pt;
            }
            public IPoint Copy()
            {
                // PT is a struct, so the copy's position is independent of the source.
                return new IPoint(PT.X, PT.Y) { PT = this.PT, W = this.W, H = this.H, A = this.A,BiaoGao = this.BiaoGao };
            }
        }
        #endregion
        #region 梁类
        /// <summary>
        /// One span of a run's outline. SP and EP are the shared end IPoints; TSP, TEP, BSP and BEP
        /// are the end corners on the T and B offset edges, which Connect and Seal move after
        /// construction.
        /// </summary>
        abstract class LINE
        {
            public IPoint SP;
            public Point2d TSP, TEP, BSP, BEP;
            public IPoint EP;
            /// <summary>
            /// The start point's index in m_points, used as grip data.
            /// </summary>
            public int ID;
            public virtual void Connect(LINE k) { }
            public virtual void Seal(float a, bool isF) { }
            public virtual void GetPS(Polygon ps, bool isZ) { }
            public virtual void MoveGPont(Vector2d v, int id) { }
            public virtual void GetPosition(ref Point2d pt, ref Vector2d v) { }
            public virtual void GetLines(List<Linear2d> ls) { }
        }
        /// <summary>
        /// Straight span whose T and B edges are offset from the centre line by w on either side.
        /// </summary>
        class SEGMENT : LINE
        {
            public Line2d Line;
            /// <summary>
            /// 直线
            /// </summary>
            /// <param name="sp"></param>
            /// <param name="ep"></param>
            /// <param name="w"></param>
            public SEGMENT(IPoint sp, IPoint ep, double w, int id)
            {
                Line = new Line2d(sp.Point, ep.Point);
                SP = sp; EP = ep;
                // The offset is Line's direction turned 90° and scaled by w; the corners start
                // square to the centre line until Connect or Seal moves them.
                Vector2d v = Line.Vector.Rotate90() * w;
                TSP = sp.Point + v;
                TEP = ep.Point + v;
                BSP = sp.Point - v;
                BEP = ep.Point - v;
                ID = id;
            }
            /// <summary>
            /// A line with Line's direction through TSP; BLine does the same through BSP.
            /// </summary>
            public Line2d TLine
            {
                get { Line2d L = Line; L.Point = TSP; return L; }
            }
            public Line2d BLine
            {
                get { Line2d L = Line; L.Point = BSP; return L; }
            }
            public override void Connect(LINE li)
            {
                if (li is SEGMENT)
                {
                    SEGMENT ss = (SEGMENT)li;
                    // When the centre lines are parallel, the joint keeps the square corners.
                    if (Line.isIntersect(ss.Line))
                    {
                        // Corners shared by two straight pieces are placed where their T lines
                        // cross and where their B lines cross.
                        Point2d pt = TLine.IntersectPoint(ss.TLine); TEP = ss.TSP = pt;
                        pt = BLine.IntersectPoint(ss.BLine); BEP = ss.BSP = pt;
                    }
                }
                else if (li is ARC)
                {
                    ARC ss = (ARC)li;
                    int zz = 0;
                    // zz picks the second root when it is this span's end point, and the same
                    // index is then used on the offset circles.
                    var pts = ss.Circle.IntersectPoint(Line);
                    if (pts != null)
                    {
                        if (pts.Length == 2 && pts[1] == EP.Point) zz = 1;
                        pts = ss.TCircle.IntersectPoint(TLine);
                        if (pts != null)
                        {
                            Point2d pt = pts.Length == 2 ? pts[zz] : pts[0];
                            TEP = ss.TSP = pt;
                        }
                        pts = ss.BCircle.IntersectPoint(BLine);
                        if (pts != null)
                        {
                            Point2d pt = pts.Length == 2 ? pts[zz] : pts[0];
                            BEP = ss.BSP = pt;
                        }
                    }
                }
            }

            /// <summary>
            /// Turns the start or end cut by angle a from square; a == 0 leaves the square ends.
            /// </summary>
            public override void Seal(float a, bool isF)
            {
                if (a == 0) return;
                Line2d L = Line;
                // The cut line's direction is the centre direction turned 90° and then by a.
                L.Vector = L.Vector.Rotate90().Rotate(a);
                // For the end cut, the cut line passes through EP; otherwise it keeps Line's own
                // base point.
                if (!isF)
                    L.Point = EP.Point;
                if (!TLine.isIntersect(L)) return;
                var TPs = TLine.IntersectPoint(L);
                var BPs = BLine.IntersectPoint(L);

                // Projections along Line.Vector reject a cut whose new corners would pass the
                // opposite end, which would turn the piece inside out on a short span with a steep
                // angle.
                if (isF)
                {
                    if (Line.Vector * (TPs - Line.Point) > Line.Vector * (TEP - Line.Point)) return;
                    if (Line.Vector * (BPs - Line.Point) > Line.Vector * (BEP - Line.Point)) return;
                    TSP = TPs; BSP = BPs;
                }
                else
                {
                    if (Line.Vector * (TPs - Line.Point) < Line.Vector * (TSP - Line.Point)) return;
                    if (Line.Vector * (BPs - Line.Point) < Line.Vector * (BSP - Line.Point)) return;
                    TEP = TPs; BEP = BPs;
                }

            }
            /// <summary>
            /// The T side gives its corners from start to end and the B side from end to start,
            /// matching the ring order used in CreatedEvent.
            /// </summary>
            public override void GetPS(Polygon ps, bool isZ)
            {
                if (isZ)
                {
                    ps.Add(TSP); ps.Add(TEP);
                }
                else
                {
                    ps.Add(BEP); ps.Add(BSP);
                }
            }

            /// <summary>
            /// Turns a corner drag into an end angle. For a start grip, the angle runs from the
            /// span normal to the vector from the centre point to the dragged corner.
            /// </summary>
            public override void MoveGPont(Vector2d off, int id)
            {
                Vector2d v, oV;
                double angle;
                if (id == 1 || id == -1)
                {
                    v = Line.Vector.Rotate90();
                    oV = (id == 1 ? TSP : BSP) + off - SP.Point;
                    // A drag is used only while the dragged corner stays on its own side of the
                    // centre line.
                    if (v * oV * id > 0)
                    {
                        angle = v.Angle(oV);
                        // B corners lie near π from the normal, so π is subtracted to measure from
                        // the opposite normal.
                        if (id < 0) angle -= Math.PI;
                        if (v.Rotate90() * oV < 0) angle = -angle;
                        // Angles under 0.0175 rad (about 1°) snap to 0, and the result is clamped
                        // to ±1 rad.
                        if (Math.Abs(angle) < 0.0175) angle = 0;
                        if (Math.Abs(angle) > 1) angle = angle < 0 ? -1 : 1;
                        SP.A = (float)angle;
                    }

                }
                else if (id == 2 || id == -2)
                {
                    v = Line.Vector.Rotate90();
                    // For end grips, id /= 2 brings 2 and -2 down to the ±1 side sign used in the
                    // test.
                    oV = (id == 2 ? TEP : BEP) + off - EP.Point; id /= 2;
                    if (v * oV * id > 0)
                    {
                        angle = v.Angle(oV);
                        if (id < 0) angle -= Math.PI;
                        if (v.Rotate90() * oV < 0) angle = -angle;
                        if (Math.Abs(angle) < 0.0175) angle = 0;
                        if (Math.Abs(angle) > 1) angle = angle < 0 ? -1 : 1;
                        EP.A = (float)angle;
                    }
                }
            }
            /// <summary>
            /// Label point: the midpoint between the T edge midpoint and the B edge midpoint,
            /// pointing along the span.
            /// </summary>
            public override void GetPosition(ref Point2d pt, ref Vector2d v)
            {
                Point2d a = new SegmentLine2d(TSP, TEP).MidPoint();
                Point2d b = new SegmentLine2d(BSP, BEP).MidPoint();
                pt = new SegmentLine2d(a, b).MidPoint();
                v = Line.Vector;
            }

            /// <summary>
            /// Degenerate edges whose two corners coincide are left out.
            /// </summary>
            public override void GetLines(List<Linear2d> ls)
            {
                if (TSP != TEP) ls.Add(new SegmentLine2d(TSP, TEP));
                if (BSP != BEP) ls.Add(new SegmentLine2d(BSP, BEP));
            }
        }
        /// <summary>
        /// Arc span whose T and B edges are concentric arcs at radii TR and BR.
        /// </summary>
        class ARC : LINE
        {
            public Arc2d Arc;
            /// <summary>
            /// TR = R + w and BR = R - w; Create flips w for positive bulges, so T is the inner
            /// edge there and the outer edge for negative bulges.
            /// </summary>
            public double TR, BR;
            /// <summary>
            /// True when Arc2d's start point is not SP, meaning the arc runs from EP to SP.
            /// </summary>
            public bool isFan;
            public Point2d O
            {
                get { return Arc.Circle; }
            }
            public double R
            {
                get { return Arc.Radius; }
            }
            /// <summary>
            /// isFan swaps the angles in TArc and BArc, so the loops are swapped too, keeping T
            /// points from the SP end to the EP end and B points the other way, as in
            /// SEGMENT.GetPS.
            /// </summary>
            public override void GetPS(Polygon ps, bool isZ)
            {
                if (isZ)
                {
                    var pss = TArc.Subdivision(100);
                    // When subdivision gives nothing, the bare corners are used.
                    if (pss == null)
                    {
                        ps.Add(TSP); ps.Add(TEP);
                    }
                    else
                    {
                        if (isFan)
                        {
                            for (int j = pss.Length - 1; j >= 0; j--)
                            {
                                ps.Add(pss[j]);
                            }
                        }
                        else
                        {
                            for (int j = 0; j < pss.Length; j++)
                            {
                                ps.Add(pss[j]);
                            }
                        }
                    }
                }
                else
                {
                    var pss = BArc.Subdivision(100);
                    if (pss == null)
                    {
                        ps.Add(BEP); ps.Add(BSP);
                    }
                    else
                    {
                        if (isFan)
                        {
                            for (int j = 0; j < pss.Length; j++)
                            {
                                ps.Add(pss[j]);
                            }
                        }
                        else
                        {
                            for (int j = pss.Length - 1; j >= 0; j--)
                            {
                                ps.Add(pss[j]);
                            }
                        }
                    }
                }
            }
            private ARC(IPoint sp, IPoint ep, Arc2d arc, double w, bool isfan, int id)
            {
                Arc = arc; SP = sp; EP = ep;
                TR = R + w; BR = R - w;
                // Corners sit on the radii through SP and EP, at distance w either side of the
                // centre line.
                Vector2d v = (sp.Point - O).Normal() * w;
                TSP = sp.Point + v;
                BSP = sp.Point - v;
                v = (ep.Point - O).Normal() * w;
                TEP = ep.Point + v;
                BEP = ep.Point - v;
                isFan = isfan;
                ID = id;
            }
            public Circle2d Circle
            {
                get { return new Circle2d(O, R); }
            }
            public Circle2d TCircle
            {
                get { return new Circle2d(O, TR); }
            }
            public Circle2d BCircle
            {
                get { return new Circle2d(O, BR); }
            }
            /// <summary>
            /// Arc on radius TR from TSP's angle to TEP's, with the angles swapped when isFan.
            /// </summary>
            public Arc2d TArc
            {
                get
                {
                    double f = (TSP - O).Angle();
                    double f2 = (TEP - O).Angle();
                    return new Arc2d(O, isFan ? f2 : f, isFan ? f : f2, TR);
                }
            }
            public Arc2d BArc
            {
                get
                {
                    double f = (BSP - O).Angle();
                    double f2 = (BEP - O).Angle();
                    return new Arc2d(O, isFan ? f2 : f, isFan ? f : f2, BR);
                }
            }
            /// <summary>
            /// Builds the span from the start point's bulge; if CreatorArc fails, it returns a
            /// straight SEGMENT of the same width.
            /// </summary>
            public static LINE Create(IPoint sp, IPoint ep, int id)
            {
                var w = sp.W * 0.5;
                var obj = Arc2d.CreatorArc(sp.Point, ep.Point, sp.C);
                if (obj != null)
                {
                    var a = (Arc2d)obj;
                    // Arc2d may put its start at EP; recording this as isFan keeps SP and EP in
                    // polyline order.
                    var t = a.StartPoint() != sp.Point;
                    if (sp.C > 0) w *= -1;
                    ARC s = new ARC(sp, ep, a, w, t, id);
                    return s;
                }
                else
                {
                    SEGMENT s = new SEGMENT(sp, ep, w, id);
                    return s;
                }
            }
            /// <summary>
            /// Sets the corners shared with the next piece: circle–line crossings for a straight
            /// next piece, arc–arc crossings for an arc.
            /// </summary>
            public override void Connect(LINE li)
            {
                if (li is SEGMENT)
                {
                    SEGMENT ss = (SEGMENT)li;
                    int zz = 0;
                    var pts = Circle.IntersectPoint(ss.Line);
                    if (pts != null)
                    {
                        // The second root is picked when it is the next segment's start point, and
                        // the same index is used for the offset circles.
                        if (pts.Length == 2 && pts[1] == ss.SP.Point) zz = 1;
                        pts = TCircle.IntersectPoint(ss.TLine);
                        if (pts != null)
                        {
                            Point2d pt = pts.Length == 2 ? pts[zz] : pts[0];
                            TEP = ss.TSP = pt;
                        }
                        pts = BCircle.IntersectPoint(ss.BLine);
                        if (pts != null)
                        {
                            Point2d pt = pts.Length == 2 ? pts[zz] : pts[0];
                            BEP = ss.BSP = pt;
                        }
                    }
                }
                else if (li is ARC)
                {
                    ARC ss = (ARC)li;
                    // Arc–arc joints take the first intersection; no intersection leaves the
                    // corner where it was.
                    var pts = TArc.IntersectPoint(ss.TArc);
                    if (pts != null)
                    {
                        TEP = ss.TSP = pts[0];
                    }
                    pts = BArc.IntersectPoint(ss.BArc);
                    if (pts != null)
                    {
                        BEP = ss.BSP = pts[0];
                    }
                }
            }
            /// <summary>
            /// Tilts the end cut by a from the radius through SP or EP, and uses the last crossing
            /// with each offset circle.
            /// </summary>
            public override void Seal(float a, bool isF)
            {
                if (a == 0) return;
                if (isF)
                {
                    Line2d L = new Line2d(O, SP.Point);
                    L.Point = SP.Point;
                    L.Vector = L.Vector.Rotate(a);
                    var TPs = TCircle.IntersectPoint(L);
                    var BPs = BCircle.IntersectPoint(L);
                    // When either circle is missed, the corners stay unchanged.
                    if (TPs == null || BPs == null) return;
                    TSP = TPs.Last();
                    BSP = BPs.Last();
                }
                else
                {
                    Line2d L = new Line2d(O, EP.Point);
                    L.Point = EP.Point;
                    L.Vector = L.Vector.Rotate(a);
                    var TPs = TCircle.IntersectPoint(L);
                    var BPs = BCircle.IntersectPoint(L);
                    if (TPs == null || BPs == null) return;
                    TEP = TPs.Last();
                    BEP = BPs.Last();
                }
            }

            /// <summary>
            /// Same angle rules as SEGMENT.MoveGPont, measured from the radius through the end
            /// point.
            /// </summary>
            public override void MoveGPont(Vector2d off, int id)
            {
                if (id == 1 || id == -1)
                {
                    Line2d L = new Line2d(O, SP.Point);
                    L.Point = SP.Point;
                    var v = (id == 1 ? TSP : BSP) + off - SP.Point;
                    // B-side drags reverse the vector so that both sides are measured the same
                    // way.
                    if (id < 0) v = v.R();
                    var ang = L.Vector.Angle(v);
                    // Positive bulges put T on the inner side, so π is subtracted to keep the
                    // angle sign the same for both bulge signs.
                    if (SP.C > 0) ang -= Math.PI;
                    if (L.Vector.Rotate90() * v < 0) ang = -ang;
                    if (Math.Abs(ang) < 0.0175) ang = 0;
                    if (Math.Abs(ang) > 1) ang = ang < 0 ? -1 : 1;
                    SP.A = (float)ang;
                }
                else
                {
                    Line2d L = new Line2d(O, EP.Point);
                    L.Point = EP.Point;
                    var v = (id == 2 ? TEP : BEP) + off - EP.Point;
                    if (id < 0) v = v.R();
                    var ang = L.Vector.Angle(v);
                    // The bulge belongs to the span's start point, so SP.C is tested for the end
                    // grip too.
                    if (SP.C > 0) ang -= Math.PI;
                    if (L.Vector.Rotate90() * v < 0) ang = -ang;
                    if (Math.Abs(ang) < 0.0175) ang = 0;
                    if (Math.Abs(ang) > 1) ang = ang < 0 ? -1 : 1;
                    EP.A = (float)ang;
                }
            }
            /// <summary>
            /// Label point: the midpoint between the T arc midpoint and the B arc midpoint; the
            /// direction is the tangent there.
            /// </summary>
            public override void GetPosition(ref Point2d pt, ref Vector2d v)
            {
                Point2d a = TArc.MidPoint();
                Point2d b = BArc.MidPoint();
                pt = new SegmentLine2d(a, b).MidPoint();
                v = new Line2d(O, pt).Vector.Rotate90();
            }

            /// <summary>
            /// Adds the T and B arcs when their corners differ.
            /// </summary>
            public override void GetLines(List<Linear2d> ls)
            {
                if (TSP != TEP) ls.Add(TArc);
                if (BSP != BEP) ls.Add(BArc);
            }
        }
        #endregion
        /// <summary>
        /// A run's outline pieces paired with the polygons that Correction made from them.
        /// </summary>
        class PDT
        {
            public LINE[] Ls;
            public PolygonList PLs;
            public PDT(LINE[] ls, PolygonList pls) { Ls = ls; PLs = pls; }
            /// <summary>
            /// Flattens every polygon into segments and drops the later copy of any pair that
            /// IsSame matches, so shared edges appear once.
            /// </summary>
            public List<SegmentLine2d> ToSL()
            {
                var SLlist = new List<SegmentLine2d>();
                for (int i = 0; i < PLs.Count; i++)
                {
                    SLlist.AddRange(ECommon.PtsToSL(PLs[i]));
                }
                for (int i = 0; i < SLlist.Count; i++)
                {
                    for (int j = i + 1; j < SLlist.Count; j++)
                    {
                        if (ECommon.IsSame(SLlist[i], SLlist[j], 0))
                        {
                            SLlist.RemoveAt(j); j--;
                        }
                    }
                }
                return SLlist;
            }
        }

        #region 修改
        static bool iSBeam(Entity F)
        {
            return F is BeamShape;
        }
        #endregion
    }
}
