/*
 * Models a straight band in plan: a centerline from Sp to Ep along the direction N, with edges
 * offset W to either side along N rotated 90 degrees. Bands can be grouped when they are nearly
 * parallel and aligned, merged when they overlap on one line, trimmed where two of them cross, and
 * turned into edge segments or a four-corner outline. IdenJM marks near a band are screened by
 * direction and position and given a signed edge offset in PxJL. Each mark is then stored on the
 * band, removed from the caller's list, or both. Most methods change the lists or the other band
 * passed to them in place.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using Snow;
namespace Template
{
    /// <summary>
    /// Dot products of directions are compared with 0.997 or 0.98, which act as cosines only when N
    /// is a unit vector; for unit vectors, 0.997 means about 4.4 degrees apart.
    /// </summary>
    public class KBox
    {
        /// <summary>
        /// ToSL and ToList place the two edges at plus and minus W sideways from the Sp–Ep
        /// centerline, so the outline is 2W wide.
        /// </summary>
        public Point2d Sp,Ep;
        public double W;
        /// <summary>
        /// N is used as the direction from Sp toward Ep: projecting onto N gives distances along
        /// the band, and N.Rotate90() gives the sideways axis.
        /// </summary>
        public Vector2d N;
        public Point2d MidPt{get{return Sp+(Ep-Sp)*0.5;}}
        public Line2d Line { get { return new Line2d(Sp, N); } }
        public int JB=0;
        public IdenJM LiangJM,XBJM;
        /// <summary>
        /// 构造
        /// </summary>
        /// <param name="n">法向量</param>
        /// <param name="sp">起始点</param>
        /// <param name="ep">终点</param>
        /// <param name="w">宽度</param>
        public KBox(Vector2d n,Point2d sp, Point2d ep, double w)
        {
            Sp = sp;
            Ep = ep;
            // This constructor keeps n exactly as passed and makes W non-negative; the other
            // stores w unchanged and derives N from the points.
            W = Math.Abs(w);
            N = n;
        }
       
        public KBox(Point2d sp, Point2d ep, double w)
        {
            W = w;
            Sp = sp;
            Ep = ep;
            N = (ep - sp).Normal();
        }
        /// <summary>
        /// 获取靠近法向量方向的点
        /// </summary>
        public Point2d GetSp(Vector2d v){
            // A zero dot product, where v is perpendicular to N, falls through to Ep.
            if (N * v > 0) return Sp; else return Ep;
        }
        /// <summary>
        ///  是否共线
        /// </summary>
        public bool GongXian(KBox k)
        {
            if (Math.Abs(N * k.N) < 0.997) return false;
            Vector2d n2 = N.Rotate90();
            // o flips k's sideways offsets when k runs opposite to this box, so each edge is
            // compared with the matching edge of k.
            int o = N * k.N < 0 ? -1 : 1;
            Point2d p1 = Sp + n2 * W;
            Point2d p2 = k.Sp + n2 * k.W * o;
            // The boxes are aligned when these edge lines are under 3.1 apart sideways; the next
            // tests repeat this for the other edge, then compare the centerlines with a tolerance
            // of 6.
            if (Math.Abs(n2*(p1-p2))<3.1)
                return true;
             p1 = Sp - n2 * W;
             p2 = k.Sp - n2 * k.W * o;
            if (Math.Abs(n2 * (p1 - p2)) < 3.1)
                return true;
            if (Math.Abs(n2 * (k.Sp - Sp)) < 6)
                return true;
            
            // Fallback test: a short segment crosses this box at Ep, and k counts as aligned if
            // its centerline or either edge line meets that segment.
            SegmentLine2d L = new SegmentLine2d(Ep + n2 * (W + 3), Ep - n2 * (W - 3));
            Line2d line = new Line2d(L);
            Func<Point2d, Point2d,bool> uz = delegate(Point2d P3, Point2d P4)
            {
                Line2d l = new Line2d(P3, P4);
                // If the first test fails, the direction is reversed and tested again.
                if (!l.isIntersect(line))
                    l.Vector = l.Vector.R();
                if (!l.isIntersect(line))
                    return false;
                Point2d pf = line.IntersectPoint(l);
                return ECommon.IsInSL(L, pf,0 );
            };
            if (uz(k.Sp, k.Ep)) return true;
            if (uz(k.Sp+n2*k.W, k.Ep+n2*k.W)) return true;
            if (uz(k.Sp - n2 * k.W, k.Ep - n2 * k.W)) return true;
            return false;
        }
        /// <summary>
        /// 是否交界
        /// </summary>
        private bool isJiao(KBox k,double mw)
        {
            // Only crossing bands count; d is the distance along N from Sp to where k's segment
            // meets this centerline.
            if (Math.Abs(N * k.N) > 0.997) return false;
            SegmentLine2d l = new SegmentLine2d(k.Sp,k.Ep);
            Point2d[] p = l.IntersectPoint(Line);
            if (p == null) return false;
            double d = N * (p[0] - Sp);
            // The crossing is accepted only when d lies between mw before Sp and len+mw after it,
            // and d is then written into k.jl.
            if (d >0 && d>len+mw) return false;
            if(d<0 && d<-mw) return false;
            k.jl = d;
            return true;
        }
        public List<KBox> GetGongXian(List<KBox> LKbs)
        {
            // Precondition: LKbs[0] must be this box, because it seeds the result and is then
            // removed from the caller's list by index.
            List<KBox> gxks = new List<KBox> { this };
            LKbs.RemoveAt(0);
            // bb moves each remaining box aligned with k from LKbs into the group, then orders the
            // group by where each box's GetSp(n) lies along the first box's direction.
            Action<KBox> bb = delegate(KBox k)
            {
                for (int i = 0; i < LKbs.Count; i++)
                {
                    if (k.GongXian(LKbs[i]))
                    {
                        gxks.Add(LKbs[i]);
                        LKbs.RemoveAt(i--);
                    }
                }
                Point2d sp = gxks[0].Sp;
                Vector2d n = gxks[0].N;
                gxks.Sort((KBox a, KBox b) => n * (b.GetSp(n) - sp) < n * (a.GetSp(n) - sp));
            };
            bb(this);
            // The boxes at both ends of the ordered group seed another pass, so boxes aligned with
            // an end but not with this box are also gathered.
            if (gxks.Count > 1)
            {
                bb(gxks[0]);
                bb(gxks.Last());
            }
            return gxks;
        }
        /// <summary>
        /// 识别不同的节面
        /// </summary>
        public IdenJM ShiBieTag(List<IdenJM> JMS,Point2d Pt)
        {
            // Unlike JieMianTag, this leaves the matching mark in JMS.
            for (int j = 0; j < JMS.Count; j++)
            {
                if(JMS[j].JieMianTag_1(this,Pt,N))
                {
                    return JMS[j];
                }
            }
            return null;
        }
        /// <summary>
        /// 获取节面
        /// </summary>
        private IdenJM getJM(List<IdenJM> JMS,List<IdenTxt> Text)
        {
            // Marks accepted by getJm are split by the sign of PxJL: positive values go into LJM1,
            // zero or negative values into LJM2.
            List<IdenJM> LJM1 = new List<IdenJM>();
            List<IdenJM> LJM2 = new List<IdenJM>();
            foreach (var jm in JMS)
            {
                if (getJm(jm))
                {
                    if (jm.PxJL > 0)
                        LJM1.Add(jm);
                    else
                        LJM2.Add(jm);
                }
            }
            if (LJM1.Count == 0 && LJM2.Count == 0)
                return null;
            LJM1.Sort((IdenJM a, IdenJM b) => a.PxJL > b.PxJL);
            if (LJM2.Count == 0 && LJM1.Count > 0){
                
                LJM1.Sort((IdenJM a, IdenJM b) => a.PxJL > b.PxJL);
                return LJM1[0];
            }
            LJM2.Sort((IdenJM a, IdenJM b) => a.PxJL < b.PxJL);
            // When both lists have marks, the first non-positive mark wins if it is within 2.1
            // text heights: with TH 3, PxJL -5 is above -6.3 and is chosen, while -7 falls back to
            // LJM1[0].
            if (LJM2.Count > 0 && LJM1.Count>0)
            {
                IdenJM j2 = LJM2[0];
                if (j2.PxJL > -j2.TH * 2.1) return j2; else return LJM1[0];
            }
            else if (LJM2.Count < 1) return null; else return LJM2[0];
            
           
        }
        private bool getJm(IdenJM ejm)
        {
              // Marks that already carry an LName are skipped.
              if (!string.IsNullOrEmpty(ejm.LName))
                    return false;
            Vector2d jv = ejm.V;
            if(N*jv<0) return false; //方向向量是否相同.
            if (Math.Abs(N * jv) < 0.997) return false;//排除非平行节面
            // jj is the mark's distance along N from Sp; comparing its square with the squared
            // length keeps marks between Sp and Ep without a square root.
            double jj = (ejm.InPt - Sp) * N;
            if (jj < 0) return false;//防止靠近起始端的点被识别到终端的节面
            jj *= jj;
            if (jj> (Sp - Ep).LengthSqrd()) return false;
           
            // The mark's point is moved half of TW along V, and j1 is that point's sideways offset
            // from the centerline.
            Point2d jpt = ejm.InPt + jv * (ejm.TW*0.5);
            double j1 = N.Rotate90() * (jpt - Sp);
            if (j1 > 0)
            {
                // With W 100 and TH 10, j1 110 gives PxJL 10, while j1 130 exceeds 115 and is
                // rejected.
                if (j1 > ejm.TH*1.5 + W) return false;
                ejm.PxJL = j1 - W;
                return true;
            }
            else
            {
                // With W 100 and TH 10, j1 -120 gives PxJL -20, while j1 -95 gives 5, which is
                // above 2, and is rejected.
                if (-ejm.TH * 5 > j1 + W || j1 + W > 2) return false;
                ejm.PxJL = j1 + W;
                return true;
            }
        }
        private List<IdenTxt> getTxt(IdenJM JM, List<IdenTxt> Text)
        {
            // Subtracting PxJL sideways moves p onto an edge line: when PxJL is j1+W, the sideways
            // offset becomes j1-(j1+W), which is -W.
            Point2d p = JM.InPt + JM.V * JM.TW * 0.5-N.Rotate90()*JM.PxJL;
            List<IdenTxt> nt = new List<IdenTxt> { JM };
            foreach (var txt in Text)
            {
                if (JM.IsHave(N, txt, p))
                {
                    nt.Add(txt);
                }
            }
            // Only entries with negative PxJL remain, so a mark with PxJL exactly 0 leaves the
            // list too.
            nt.RemoveAll(F => F.PxJL >= 0);
            nt.Sort((IdenTxt a, IdenTxt b) => a.PxJL < b.PxJL);
            return nt;
        }
        /// <summary>
        /// 标注节面
        /// </summary>
        /// <param name="JMS">可能的节面</param>
        /// <param name="Text">文字信息</param>
        public void JieMianBiaoZhu(List<IdenJM> JMS,List<IdenTxt> Text)
        {
            IdenJM jm = getJM(JMS,Text);
            if (jm == null) return;
            // A mark that lies from 0.5 to 2 text heights inside, or on the positive side, is
            // removed from JMS; any other mark is checked against the text.
            if (-jm.TH * 2 <= jm.PxJL && jm.PxJL <= -jm.TH * 0.5){
                JMS.Remove(jm);
            }
            else if (jm.PxJL > 0){
                JMS.Remove(jm);
            }
            else
            {
                // This branch runs only when PxJL is at most 0 and outside the 0.5 to 2
                // text-height band, so getTxt's point lies on the minus-W edge.
                List<IdenTxt> jtxt = getTxt(jm, Text);
                // XBJM stays unchanged when no other text is nearby or when the first text lies
                // outside [-2 TH, 0].
                if (jtxt.Count == 1) return;
                IdenTxt txt = jtxt[0];
                if (-txt.TH * 2 > txt.PxJL || txt.PxJL > 0) return;
                double aa = txt.TH * 1.5;
                List<IdenTxt> nt = new List<IdenTxt>();
               
                // The walk collects each entry while consecutive PxJL values drop by at most 1.5
                // TH: with TH 3 and values -1, -4, -10, the steps are 3 and then 6, so only the
                // first entry is collected.
                for (int j = 1; j < jtxt.Count; j++)
                {
                    IdenTxt t1 = jtxt[j];
                    if (txt.PxJL - t1.PxJL > aa)
                    {
                        break;
                    }
                    nt.Add(txt);
                    txt = t1;
                }
                if (nt.IndexOf(jm) > 0)
                {
                    JMS.Remove(jm);
                }
            }
            // Every path that reaches this line stores a copy, including those that removed the
            // mark from JMS.
            XBJM = jm.Copy(); 
        }
        /// <summary>
        /// 节面标记
        /// </summary>
        public void JieMianTag(List<IdenJM> JMS){
            Point2d sps = Sp;
            Vector2d dir = N;
            IdenJM jm = null;
            // The first accepted mark is taken out of JMS so later bands cannot claim it; LiangJM
            // becomes null when no mark matches.
            for (int j = 0; j < JMS.Count; j++)
            {
                if(JMS[j].JieMianTag_1(this,sps,dir))
                {
                    jm = JMS[j];
                    JMS.RemoveAt(j);
                    break;
                }
            }
            LiangJM = jm;
        }
        public void Draw(SnowDraw edit,Color col)
        {
            List<Entity> Les = new List<Entity>();
            // Only the centerline is drawn, on a layer named by the color's ToString text.
            Entity e = new DbPolyline(new Point2d[] { Sp, Ep }, 30);
            e.color = col;
            e.Layer = col.ToString();
            Les.Add(e);
            edit.AddEntityS(Les);
        }
        /// <summary>
        /// 合并梁
        /// </summary>
        public bool HeBingLiang(KBox k)
        {
            double bk = N * k.N;
            if (Math.Abs(bk) < 0.997) return false; ;
            // When the ends coincide within 3, in either order, the boxes count as merged and this
            // box is left unchanged.
            if ((ECommon.PtSame(k.Sp, Sp, 3) && ECommon.PtSame(k.Ep, Ep, 3)) || (ECommon.PtSame(k.Sp, Ep, 3) && ECommon.PtSame(k.Ep, Sp, 3)))
                return true;
            Point2d p1 = k.Sp,p2=k.Ep;
            // k's ends are swapped when it runs opposite to N, so p1 comes first along N.
            if (bk < 0) { p1 = k.Ep; p2 = k.Sp; }

            Vector2d v = p1 - Sp;//k的起始点
            Vector2d vn = N.Rotate90();
            // Only k's first end is checked sideways, and it must lie within 2 of this centerline.
            if (Math.Abs(vn * v) > 2) return false;//判断是否相离
            Vector2d v2 = p2 - Sp;
            double l0 = N * (Ep - Sp);
            double d1 = N * v;
            double d2 = N * v2;
            // This box spans 0 to l0 along N and k spans d1 to d2, and they must overlap by at
            // least 5: with l0 100, d1 80 and d2 150 the overlap is 20 and the box grows to span 0
            // to 150; with d1 98 the overlap is 2 and nothing merges.
            double mn = Math.Max(0, d1);
            double mx = Math.Min(l0, d2);
            if (mn > mx - 5) return false;
            mx = Math.Max(l0, d2);
            mn = Math.Min(0, d1);
            // The new ends are laid along N from the old Sp, so W and k keep their values.
            Point2d o = Sp;
            Sp = o + N * mn;
            Ep = o + N * mx;
            return true;
        }
        /// <summary>
        /// 判断梁是否被删除
        /// </summary>
        public bool IsDel(KBox k)
        {
            Point2d[] pts = ToList();
            if (pts == null) return false;
            Polygon p = new Polygon(pts);
            int a = p.PointInPolygon(k.Sp);
            int b = p.PointInPolygon(k.Ep);
            // The result is true only when PointInPolygon returns nonzero for both of k's
            // endpoints.
            return !(a == 0 || b == 0);
        }
        /// <summary>
        /// 悬挑梁轮廓
        /// </summary>
        public void XiaoJiao(KBox k)
        {
            double c = N * k.N;
            // The method does nothing when the bands are within about 11.5 degrees of parallel.
            if (Math.Abs(c) > 0.98) return;

          
            int f = 1;
            SegmentLine2d l1 = new SegmentLine2d(Sp, Ep), l2 = new SegmentLine2d(k.Sp, k.Ep);
            Line2d ln1= new Line2d(Sp,Ep), ln2 = new Line2d(Ep,Sp);
            // bj is a squared reach: with k.W 20, a crossing within 31 of an end of this band
            // counts.
            double bj =Math.Pow( k.W + 11,2);
            Point2d[] pt = l2.IntersectPoint(ln1);
            if (pt != null)
            {
                double a = (pt[0] - l1.StartPoint).LengthSqrd();
                if (a < bj)
                {
                    // Only one end is moved per call, to the crossing point offset by k.W along
                    // this band's axis, and the method then returns.
                    Sp =pt[0] - l1.Vector().Normal().R() * k.W *f;
                    return;
                }
                a = (pt[0] - l1.EndPoint).LengthSqrd();
                if (a < bj)
                {
                    Ep = pt[0] - l1.Vector().Normal() *  k.W * f;
                    return;
                }
            }
            pt = l2.IntersectPoint(ln2);
            if (pt != null)
            {
                double a = (pt[0] - l1.StartPoint).LengthSqrd();
                if (a < bj)
                {
                    Sp = pt[0] -l1.Vector().Normal() * k.W * f;
                    return;
                }
                a = (pt[0] - l1.EndPoint).LengthSqrd();
                if (a < bj)
                {
                    Ep = pt[0] - l1.Vector().R().Normal() * k.W * f;
                    return;
                }
            }



            // When no end of this band was near the crossing, the roles swap: one of k's ends is
            // moved by W if it lies within W+11 of the crossing.
            bj = Math.Pow(W + 11, 2);
            ln1 = new Line2d(k.Sp, k.Ep);
            ln2 = new Line2d(k.Ep, k.Sp);
            pt = l1.IntersectPoint(ln1);
            if (pt != null)
            {
                double a = (pt[0] - l2.StartPoint).LengthSqrd();
                if (a < bj)
                {
                    k.Sp =pt[0] - l2.Vector().Normal().R() * W * f;
                    return;
                }
                a = (pt[0] - l2.EndPoint).LengthSqrd();
                if (a < bj)
                {
                    k.Ep = pt[0] - l2.Vector().Normal() *  W * f;
                    return;
                }
            }
            pt = l1.IntersectPoint(ln2);
            if (pt != null)
            {
                double a = (pt[0] - l2.StartPoint).LengthSqrd();
                if (a < bj)
                {
                    k.Sp = pt[0] - l2.Vector().Normal() * W * f; return;
                }
                a = (pt[0] - l2.EndPoint).LengthSqrd();
                if (a < bj)
                {
                    k.Ep = pt[0] - l2.Vector().Normal().R() * W * f; return;
                }
            }
        }
        /// <summary>
        /// 转为线段
        /// </summary>
        public SegmentLine2d[] ToSL(double YanShen=0)
        {
            Vector2d vn = N.Rotate90();
            // With YanShen 10, all three segments are 20 longer; they are returned as the plus-W
            // edge, the minus-W edge, then the centerline.
            Point2d l1=Sp-N*YanShen,l2=Ep+N*YanShen;
            return new SegmentLine2d[]{
                new SegmentLine2d(l1+vn*W,l2+vn*W),
                new SegmentLine2d(l1-vn*W,l2-vn*W),
                new SegmentLine2d(l1,l2)
            };
        }
        Point2d[] pts;
        double len=0;
        double jl = 0;//节面间距
        public Point2d[] ToList()
        {
            if (pts != null) return pts;
            // A band with W under 50, including a negative W, or shorter than 50 along N, gives
            // null; otherwise the corners trace the outline around the band.
            if (W < 50) return null;
            if (Math.Abs(N * (Ep - Sp))  < 50) return null;
            Vector2d vn = N.Rotate90();
            return new Point2d[]{
                 Sp + vn * W,
                 Ep + vn * W,
                 Ep - vn * W,
                 Sp - vn * W};
        }
        public override string ToString()
        {
            return "起点:" + Sp.PtToString() +
                   "终点:" + Ep.PtToString() +
                   "宽度:" + W + "\r\n";
        }
    }
}
