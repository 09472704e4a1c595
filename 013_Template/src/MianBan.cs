using System.Collections.Generic;
using Snow;

namespace Template
{
    /// <summary>
    /// 板面  板对象设置之后
    /// </summary>
    public class MianBan : MianArea
    {
        /// <summary>
        /// 板面标高
        /// </summary>
        private double biaogao = 0;  //标高
        /// <summary>
        /// 板面高度
        /// </summary>
        private double gaodu = 0;

        /// <summary>
        /// 默认构造函数
        /// </summary>
        public MianBan()
        {

        }

        /// <summary>
        /// 各参数的构造函数
        /// </summary>
        /// <param name="pts"></param>
        /// <param name="bg"></param>
        /// <param name="gd"></param>
        public MianBan(List<Point2d> pts, double bg, double gd)
        {
            Pts = pts;
            LiangType = "板面";
            biaogao = bg;
            gaodu = gd;
        }

        /// <summary>
        /// 格式化对象操作
        /// </summary>
        /// <param name="m"></param>
        public override void Transform(Matrax3d m)
        {
            base.Transform(m);
            // Only the Z of the elevation is transformed, by treating it as a point on the Z axis.
            biaogao = new Point3d(0, 0, biaogao).Transform(m).Z;
        }

        /// <summary>
        /// 绘制操作
        /// </summary>
        /// <param name="g"></param>
        public override void Draw(Geometry g)
        {
            g.PushMatrix();
            // Drawing order: top face at the elevation, side walls extruded down by gaodu, then
            // the bottom face gaodu lower.
            g.Translated(new Point3d(0, 0, biaogao));
            //绘制多边形
            g.FillPolyline(Pts);

            g.FillPolyline(Pts, -gaodu, true);
            g.Translated(new Point3d(0, 0, -gaodu));
            g.FillPolyline(Pts);
            g.PopMatrix();
        }
    }
}
