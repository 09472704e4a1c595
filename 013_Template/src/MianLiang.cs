using System.Collections.Generic;
using Snow;

namespace Template
{
    public class MianLiang : MianArea
    {

        /// <summary>
        /// 标高
        /// </summary>
        public double BiaoGao = 0;
        /// <summary>
        /// 高
        /// </summary>
        public double Z = 0;

        public MianLiang()
        {

        }
        /// <summary>
        /// 数据文件初始化函数
        /// </summary>
        /// <param name="pts"></param>
        /// <param name="type"></param>
        /// <param name="biaogao"></param>
        /// <param name="z"></param>
        public MianLiang(List<Point2d> pts, string type, double biaogao, double z)
        {
            Pts = pts;
            LiangType = type;
            BiaoGao = biaogao;
            Z = z;
            // The layer name is the beam type, so beams are grouped by type.
            Layer = type;
        }

        /// <summary>
        /// 格式化数据对象
        /// 如果对象有变换则对配置参数进行变换
        /// </summary>
        /// <param name="m"></param>
        public override void Transform(Matrax3d m)
        {
            base.Transform(m);
            BiaoGao = new Point3d(0, 0, BiaoGao).Transform(m).Z;
        }
       

        /// <summary>
        /// 绘制操作
        /// 本身的绘制方法和楼梯的绘制方式是有区别的  
        /// </summary>
        /// <param name="e"></param>
        public override void Draw(Geometry e)
        {
            e.PushMatrix();
            e.Translated(new Point3d(0, 0, BiaoGao));

            e.FillPolyline(Pts);

            // Side walls go down by Z from the top face, and the bottom face follows at -Z.
            e.FillPolyline(Pts, -Z, true);
            e.Translated(new Point3d(0, 0, -Z));
            e.FillPolyline(Pts);

            e.PopMatrix();
        }
    }
}
