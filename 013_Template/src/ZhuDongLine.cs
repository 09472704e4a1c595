/*
 * Models a 2D segment with direction N and tests whether another segment runs roughly parallel to
 * it and overlaps it. A successful test stores, in Tag, the other segment's endpoints projected
 * onto this one. Draw reads Tag, so IsHave must have returned true first.
 */
using System;
using Snow;

namespace Template
{
    public class ZhuDongLine
    {
        //计算结构柱和梁的位置关系使用的直线数据结构体
        public Point2d Sp;
        public Point2d Ep;
        public Vector2d N;
        public override string ToString()
        {
            // Dot of N with the Sp-to-Ep vector, which is the segment length when N is normalized.
            return (N * (Ep - Sp)).ToString();
        }
        public void Draw(Snow.Editor doc)
        {
            DbPolyline Poly = new DbPolyline(new Point2d[] { Sp, Ep }, 10, false);
            doc.AddEntity(Poly);
            Poly.Created();

            var ss1 = new DbCircle(Tag.Item2.To3d(), 30);
            ss1.color = System.Drawing.Color.Blue;
            var ss2 = new DbCircle(Tag.Item3.To3d(), 30);
            doc.AddEntity(ss1);
            doc.AddEntity(ss2);

            doc.Draw();
        }
        /// <summary>
        /// Set only by a successful IsHave: the perpendicular offset, then Line.Sp and Line.Ep
        /// projected onto this line.
        /// </summary>
        public Tuple<double, Point2d, Point2d> Tag = null;
        public ZhuDongLine()
        {
        }
        public ZhuDongLine(Point2d sp, Point2d ep)
        {
            Sp = sp;
            Ep = ep;
            N = (Ep - Sp).Normal();
        }
        public bool IsHave(ZhuDongLine Line)
        {
            double dCosA = N * Line.N;
            // Rejects lines whose directions differ by more than about 49.5 degrees (cosine 0.65),
            // in either sense.
            if (Math.Abs(dCosA) < 0.65) return false;
            var sp = Sp;
            var ep = Ep;
            // Swaps the endpoints locally so that sp to ep points the same way as Line.
            if (dCosA < 0)
            {
                sp = Ep;
                ep = Sp;
            }
            //检查是否有交集
            Vector2d v2S = sp - Line.Sp;
            Vector2d v2E = ep - Line.Sp;
            //右侧直线N方向与向量Sp->Line.Sp点乘为含义为：Line.Sp点到当前线段Sp->Ep的垂线长度
            double pSS = Line.N * v2S;
            double pSE = Line.N * v2E;
            double pLL = Line.N * (Line.Ep - Line.Sp);
            // Overlap interval along Line, clipped to Line's own span 0..pLL. For example, with
            // this line (0,0)-(10,0) and Line (2,3)-(8,3): pSS is -2, pSE is 8 and pLL is 6, so
            // the interval is 0..6.
            double pJD0 = Math.Max(0, pSS);
            double pJD1 = Math.Min(pSE, pLL);
            //交集 小于或等于0 说明无交集
            if (pJD0 > pJD1) return false;
            //求交点
            //当前右侧直线的坐标系
            Vector2d v = (ep - sp).Normal();         //X方向
            Vector2d s = v.Rotate90();              //Y方向
            //第一个相交点到Line.Sp的Y轴距离
            double y0 = s * (sp - Line.Sp);
            //以Line.Sp为起点，沿Y方向移动SP的垂直线长度的那个点，即为左侧直线偏移的端点
            Point2d pP = Line.Sp + s * y0;
            //检查是否与左侧直线的当前法线方向居中
            SegmentLine2d stt = new SegmentLine2d(Sp, Ep);
            if (!ECommon.IsInSL(stt, pP, 5)) return false;

            //左侧直线偏移的另一个端点
            Point2d pN = Line.Ep + s * (s * (sp - Line.Ep));
            //检查是否与左侧直线的当前法线方向居中
            if (!ECommon.IsInSL(stt, pN, 5)) return false;
            Tag = new Tuple<double, Point2d, Point2d>(y0, pP, pN);
            return true;
        }

    }
}
