/*
 * Static helpers, mostly extension methods, for 2D geometry on Snow types. They cover segment
 * intersection and position, segment extension, tolerance comparisons of points, segments and
 * boxes, closing point lists into segments, and testing one polygon against another. Other helpers
 * round numbers, pull numbers out of strings, add marker circles, arcs and lines to a drawing, and
 * dispatch calls to the shared MainForm f. SaveFile runs the save command and adds elapsed hours
 * to a counter in EStep.
 */
namespace Template
{
    using E筋模板;
    using Snow;
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Linq;
    using System.Text.RegularExpressions;
    using System.Windows.Forms;

    public static class ECommon
    {
        /// <summary>
        /// 两条线段的交点，近似平行或不相交时返回null
        /// </summary>
        /// <param name="L"></param>
        /// <param name="L1"></param>
        /// <param name="HuDu"></param>
        /// <returns></returns>
        public static Point2d? IntersectPt(this SegmentLine2d L, SegmentLine2d L1, double HuDu = 0.999)
        {
            // Lines whose unit directions have a dot product above HuDu in magnitude count as
            // parallel. The default 0.999 is about 2.6 degrees.
            Vector2d v1 = L.Vector().Normal();
            Vector2d v2 = L1.Vector().Normal();

            if (Math.Abs(v1 * v2) > HuDu)
                return null;

            // s1 and s2 are cross products whose signs tell which side of L each end of L1 lies
            // on. A product of zero or more means both ends are on one side or one touches L, so
            // touching segments return null.
            double s1 = (L.StartPoint.X - L1.StartPoint.X) * (L.EndPoint.Y - L1.StartPoint.Y) - (L.StartPoint.Y - L1.StartPoint.Y) * (L.EndPoint.X - L1.StartPoint.X);
            double s2 = (L.StartPoint.X - L1.EndPoint.X) * (L.EndPoint.Y - L1.EndPoint.Y) - (L.StartPoint.Y - L1.EndPoint.Y) * (L.EndPoint.X - L1.EndPoint.X);

            if (s1 * s2 >= 0d)
                return null;

            // s3 does the same for the start of L against L1. s4 is the matching value for the end
            // of L, derived from the other three.
            double s3 = (L1.StartPoint.X - L.StartPoint.X) * (L1.EndPoint.Y - L.StartPoint.Y) - (L1.StartPoint.Y - L.StartPoint.Y) * (L1.EndPoint.X - L.StartPoint.X);
            double s4 = s3 + s1 - s2;

            if (s3 * s4 >= 0d)
                return null;

            // Example: L from (0,0) to (2,0) and L1 from (1,-1) to (1,1) give s1 = -2, s2 = 2, s3
            // = 2 and s4 = -2. So t = 2 / 4 = 0.5 and the result is (1,0).
            double t = s3 / (s2 - s1);
            double dx = t * (L.EndPoint.X - L.StartPoint.X);
            double dy = t * (L.EndPoint.Y - L.StartPoint.Y);

            return new Point2d(L.StartPoint.X + dx, L.StartPoint.Y + dy);
        }

        /// <summary>
        /// 点在线段的前半部分返回-1，后半部分返回1
        /// </summary>
        /// <param name="L"></param>
        /// <param name="P"></param>
        /// <returns></returns>
        public static int PtPositoin(this SegmentLine2d L, Point2d P)
        {
            // A negative projection onto the segment direction means P lies behind the start,
            // which returns -1.
            Vector2d v = P - L.StartPoint;
            double d = v * L.Vector();

            if (d < 0d)
                return -1;

            // Otherwise the straight distance from the start, not the projection, is compared with
            // the length. For length 10, a point 6 away gives 0.6 and returns 1; points past the
            // end also return 1.
            d = Math.Sqrt(v.LengthSqrd() / L.Vector().LengthSqrd());

            return d < 0.5 ? -1 : 1;
        }

        public static SegmentLine2d YanPt(this SegmentLine2d l, double Len)
        {
            // Both ends move outward by Len, so the length grows by 2 × Len. A negative Len
            // shortens it.
            Vector2d v2d = l.Vector().Normal();

            return new SegmentLine2d(l.StartPoint - v2d * Len, l.EndPoint + v2d * Len);
        }

        /// <summary>
        /// 直线包围盒判断点坐标是否在内，直线两端外延 wc，默认为0
        /// </summary>
        /// <param name="l"></param>
        /// <param name="PT"></param>
        /// <param name="wc"></param>
        /// <returns></returns>
        public static bool IsInSL(this SegmentLine2d l, Point2d PT , double wc = 0d)
        {
            // The bounding box grows by wc on every side, so for a horizontal segment wc is the
            // only vertical tolerance.
            double v = Math.Max(l.StartPoint.X, l.EndPoint.X) + wc;
            double v1 = Math.Min(l.StartPoint.X, l.EndPoint.X) - wc;
            if (PT.X > v || PT.X < v1) return false;
            v = Math.Max(l.StartPoint.Y, l.EndPoint.Y) + wc;
            v1 = Math.Min(l.StartPoint.Y, l.EndPoint.Y) - wc;
            // The Y bounds are inclusive like the X bounds, so a point exactly on either Y edge
            // counts as inside.
            return PT.Y <= v && PT.Y >= v1;
        }

        public static bool IsSame(this SegmentLine2d L, SegmentLine2d L1, double wc = 0d)
        {
            // Endpoints are matched in either direction, so a reversed segment counts as the same.
            if (PtSame(L.StartPoint, L1.StartPoint, wc) && PtSame(L.EndPoint, L1.EndPoint, wc))
                return true;
            if (PtSame(L.StartPoint, L1.EndPoint, wc) && PtSame(L.EndPoint, L1.StartPoint, wc))
                return true;

            return false;
        }

        public static Polygon PolCopy(this Polygon pol)
        {
            return new Polygon(pol.ToArray());
        }
        public static string defaultx = "D";

        /// <summary>
        /// Shared MainForm used by FF and NewForm. PartLine.Rd1 creates a new one when it is null
        /// or disposed.
        /// </summary>
        public static MainForm f = null;

        public static bool PtSame(this Point2d p1, Point2d p2, double wc = 0d)
        {
            // Each axis is checked separately against an inclusive window of wc, so the tolerance
            // is a square. With wc 2, (0,0) and (2,2) are the same.
            if (p1.X < p2.X - wc || p1.X > p2.X + wc)
                return false;

            if (p1.Y < p2.Y - wc || p1.Y > p2.Y + wc)
                return false;

            return true;
        }


        /// <summary>
        /// 保留到10
        /// </summary>
        /// <param name="Num"></param>
        /// <returns></returns>
        public static long To10u(this double Num)
        {
            // Example: 1245 becomes 124.5 + 0.01 = 124.51, rounds to 125 and returns 1250; 1244
            // returns 1240.
            return DelGeWei(Num);
        }

        /// <summary>
        /// 保留到1
        /// </summary>
        /// <param name="Num"></param>
        /// <returns></returns>
        public static int To1u(this double Num)
        {
            // With xishu 1 the value rounds to a whole number, biased up by 0.01. So 2.5 gives 3,
            // while -2.5 becomes -2.49 and gives -2.
            return (int)DelGeWei(Num ,1);
        }

        public static int _1(this double Num)
        {
            return To1u(Num);
        }

        /// <summary>
        /// 删除点阵中相同的点
        /// </summary>
        /// <param name="Pts"></param>
        public static void DelSamePt(this List<Point2d> Pts)
        {
            // The first point of each group is kept. Every later point within 2 on both axes is
            // removed, and j-- keeps the inner index on the point that slid down.
            if (Pts == null || Pts.Count < 2)
                return;

            for (int i = 0; i < Pts.Count; i++)
            {
                for (int j = i + 1; j < Pts.Count; j++)
                {
                    if (PtSame(Pts[i], Pts[j], 2))
                        Pts.RemoveAt(j--);
                }
            }
        }

        public static double ToJiaoDu(this double radians)
        {
            return 180 * radians / Math.PI;
        }

        public static double ToHuDu(this double value)
        {
            return value * Math.PI / 180;
        }

        public static bool IntersectBound(this Bound2d b1, Bound2d b2)
        {
            // Uses NPoint.TOL as the allowed gap.
            return IntersectBound(b1, b2, NPoint.TOL);
        }

        public static bool IntersectBound(this Bound2d b1,Bound2d b2, double wc)
        {
            // On each axis the larger lower edge is compared with the smaller upper edge, so
            // touching boxes count and a gap up to wc still counts. Example: X ranges 0..10 and
            // 12..20 with wc 3 test 12 > 13, which is false, so they overlap on X.
            double MX = Math.Max(b1.X1, b2.X1);
            double NX = Math.Min(b1.X2, b2.X2);
            if (MX > NX + wc) return false;
            MX = Math.Max(b1.Y1, b2.Y1);
            NX = Math.Min(b1.Y2, b2.Y2);
            if (MX > NX + wc) return false;

            return true;
        }

        public static List<SegmentLine2d> PtsToSL(this IList<Point2d> PS)
        {
            List<SegmentLine2d> list = new List<SegmentLine2d>();
            // Each point joins the next, and the last joins back to the first. Two points give one
            // segment rather than a pair running both ways. One point gives a zero-length segment,
            // and an empty list gives none.
            for (int i = 0; i < PS.Count; i++)
            {
                if(PS.Count == 2 && i == 1)
                {
                    break;
                }

                Point2d P = (i == PS.Count - 1) ? PS[0] : PS[i + 1];

                list.Add(new SegmentLine2d(PS[i], P));
            }
            return list;
        }

        /// <summary>
        /// 在包围盒两个角点绘制圆点
        /// </summary>
        /// <param name="p1"></param>
        /// <param name="Draw"></param>
        public static void DrawPoint(this Bound2d p1, SnowDraw Draw)
        {
            // Adds circles of radius 60 at (X1,Y1) and (X2,Y2).
            Action<Point3d> ACT = (P)=> {
                DbCircle db = new DbCircle(P, 60);

                Draw.AddEntity(db);
            };
            ACT(new Point3d(p1.X1, p1.Y1, 0d));
            ACT(new Point3d(p1.X2, p1.Y2, 0d));
        }
        /// <summary>
        /// 绘制圆点
        /// </summary>
        /// <param name="p"></param>
        /// <param name="Draw"></param>
        public static void DrawPoint(this Point2d p, SnowDraw Draw, Color col)
        {
            DbCircle db = new DbCircle(p.To3d(), 60d);

            db.color = col;
            // The layer is named from the colour's ToString text, so markers of one colour share a
            // layer.
            db.Layer = col.ToString();

            Draw.AddEntity(db);
        }
        public static void DrawPoint(this Point2d p, Editor Draw, Color col)
        {
            // Same as the SnowDraw overload, but adds the circle to an Editor.
            DbCircle db = new DbCircle(p.To3d(), 60d);

            db.color = col;
            db.Layer = col.ToString();

            Draw.AddEntity(db);
        }
        public static void Draw(this Arc2d arc, Editor Draw, Color col)
        {
            // Built from the arc's centre, radius and angles, on a layer named from the colour.
            DbArc db = new DbArc(arc.Circle.To3d(), arc.Radius, arc.StartAngle, arc.EndAngle);

            db.color = col;
            db.Layer = col.ToString();
            Draw.AddEntity(db);
        }

        /// <summary>
        /// 返回表达式的值
        /// </summary>
        /// <param name="txt"></param>
        /// <returns></returns>
        public static double Eval(string txt)
        {
            // Null, empty or whitespace text returns 0 without parsing.
            if (string.IsNullOrWhiteSpace(txt))
                return 0d;

            HandleString hs = new HandleString();

            hs.SetExpr(txt);

            double result = hs.Eval();

            return result;
        }

        /// <summary>
        /// num / xishu + canshu 进来入
        /// </summary>
        /// <param name="num">需要计算的数</param>
        /// <param name="xishu">人为设定进入小数</param>
        /// <param name="canshu">参数扩大范围控制进入</param>
        /// <returns></returns>
        public static long DelGeWei(double num, int xishu = 10 ,double canshu = 0.01)
        {
            // num is divided by xishu, raised by canshu, rounded half away from zero and
            // multiplied back, so the result is a multiple of xishu. The small bias pushes a value
            // such as 124.499 to 124.509, which rounds to 125.
            num = Math.Round(num / xishu + canshu, 0, MidpointRounding.AwayFromZero);

            return ((long)num) * xishu;
        }

        /// <summary>
        /// 转化字符串中所有整数
        /// </summary>
        /// <param name="text"></param>
        /// <returns></returns>
        public static List<int> ToInts(this string text)
        {
            // Returns null rather than an empty list when no digits occur. Signs are not matched,
            // so "-5" gives 5.
            MatchCollection collection = Regex.Matches(text, @"\d+");

            if (collection.Count == 0)
                return null;

            List<int> list = new List<int>();

            foreach (Match item in collection)
            {
                list.Add(int.Parse(item.Value));
            }

            return list;
        }
        /// <summary>
        /// 转化字符串中所有小数
        /// </summary>
        /// <param name="text"></param>
        /// <returns></returns>
        public static List<double> ToDoubles(this string text)
        {
            // A match like "12." also counts. Each value is rounded to one decimal, so "3.14x2"
            // gives 3.1 and 2.
            MatchCollection collection = Regex.Matches(text, @"\d+(\.\d*)?");
            if (collection.Count == 0)
                return null;

            List<double> list = new List<double>();

            foreach (Match item in collection)
            {
                list.Add(Math.Round( double.Parse(item.Value),1));
            }

            return list;
        }
        /// <summary>
        /// 判断一个多边形的完全是否涵盖在另一个的部分
        /// 注意，它将会计算出pol1的内部点，判断这个内部点是否在pol的内部，如果是那么返回true
        /// </summary>
        /// <param name="pol"></param>
        /// <param name="pol1"></param>
        /// <returns></returns>
        public static bool PolInPol(this Polygon pol, Polygon pol1)
        {
            // Boxes that do not meet within NPoint.TOL return false at once. Otherwise the point
            // BanBox.GetModPt gives for pol1 must lie strictly inside pol.
            if (!IntersectBound(pol.Bound, pol1.Bound))
                return false;

            BanBox b = new BanBox(pol1);

            Point2d p = b.GetModPt();

            return pol.PointInPolygon(p) == PointInPo.InPoint;
        }

        public static string BoxToString(this Bound2d b)
        {
            return "\r\nX2:" + b.X2 + "---Y2:" + b.Y2 + "\r\nX1:" + b.X1 + "---Y1:" + b.Y1 + "\r\n";
        }
        public static string PtToString(this Point2d p1)
        {
            return "" + p1.X + "//" + p1.Y + "\r\n";
        }
        /// <summary>
        /// 相同直径的文字比较，不包含括號比較
        /// </summary>
        /// <param name="S"></param>
        /// <param name="S1"></param>
        /// <returns></returns>
        public static bool LSame(this string S, string S1)
        {
            // The pattern is greedy and crosses line breaks, so everything from the first '(' to
            // the last ')' is removed. "A(1)B(2)" therefore compares as "A".
            string ma = @"\([\s\S]*\)";
            Regex regex = new Regex(ma);
            string str = regex.Replace(S, "");
            string str1 = regex.Replace(S1, "");

            return str.Trim() == str1.Trim();
        }
        public static string PtToString(this Vector2d p1)
        {
            return p1.X + " // " + p1.Y;
        }

        public static string SLToStr(this SegmentLine2d L)
        {
            return "SP:" + PtToString(L.StartPoint) + "EP:" + PtToString(L.EndPoint) + "\r\n";
        }

        /// <summary>
        /// function always runs first. Type 1 returns a one-element array holding 0 when f.Ck() is
        /// true, and null otherwise. Type 2 passes ds, the first two values of ds1 and t to
        /// f.Set_WH. Type 3 wraps f.Paral(ds[0]), and any other type returns null.
        /// </summary>
        public static double[] FF(Action function,int type,double[] ds = null,double[]ds1 = null,int t=0)
        {
            function.Invoke();
            
            switch(type)
            {
                case 1:
                    if(f.Ck())
                    {
                        return new double[1];
                    }
                    break;
                case 2:
                    return f.Set_WH(ds, ds1[0], ds1[1],t);
                case 3:
                    return new double[] { f.Paral(ds[0]) };
            }
            return null;
        }


        /// <summary>
        /// Same dispatch as FF, except type 2 passes data and 0 in place of the two ds1 values.
        /// </summary>
        public static double[] NewForm(Action function, int type,double data,double[] ds = null,int t=0)
        {
            function.Invoke();
            switch (type)
            {
                case 1:
                    if (f.Ck())
                    {
                        return new double[1];
                    }
                    break;
                case 2:
                    return f.Set_WH(ds, data,0d, t);
                case 3:
                    return new double[] { f.Paral(ds[0]) };
            }
            return null;
        }

        /// <summary>
        /// 绘制线段
        /// </summary>
        /// <param name="L"></param>
        /// <param name="edit"></param>
        public static void Draw(this SegmentLine2d L, Editor edit)
        {
            // Adds the segment as an open, yellow two-point polyline.
            DbPolyline p = new DbPolyline(new Point2d[] {L.StartPoint ,L.EndPoint } , 30d , false);
            p.color = Color.Yellow;
            edit.AddEntity(p);
        }
        public static void Draw(this SegmentLine2d L, SnowDraw edit)
        {
            DbPolyline p = new DbPolyline(new Point2d[] { L.StartPoint, L.EndPoint }, 30d, false);
            p.color = Color.Yellow;
            edit.AddEntity(p);
        }

        /// <summary>
        /// 保存文件
        /// </summary>
        /// <param name="obj"></param>
        public static void SaveFile(bool obj)
        {
            // Runs the "savefile" command and resets BanBox.jishu to 0 before the EStep counters
            // are updated.
            SnowAttribute.Command("savefile", null);
            BanBox.jishu = 0;

            EStep m = EStep.GetModel();

            TimeSpan T = new TimeSpan(DateTime.Now.Ticks);
            DateTime t1 = DateTime.Now;
            // If Data5 does not parse, TryParse leaves t1 at DateTime.MinValue and the difference
            // is taken from there.
            DateTime.TryParse(m.Data5, out t1);

            TimeSpan T1 = new TimeSpan(t1.Ticks);
            // Only the Hours component of the absolute difference is added, so minutes and whole
            // days are lost. For example, 26 hours 40 minutes adds 2.
            TimeSpan TT = T.Subtract(T1).Duration();
            m.Data2 += TT.Hours;
            // Resetting Data5 to now makes the next save measure from this one.
            m.Data5 = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss");
            m.SaveConfig();

        }
    }
}
