/*
 * Draws a four-cornered outline as a closed prism. The corners sit at elevation BiaoGao, a copy of
 * them is offset down by Z, and the six faces are filled as twelve triangles. Transform maps the
 * outline through the base class and maps the elevation as the Z of the point (0, 0, BiaoGao), so
 * only the height part of the matrix affects it.
 */
using System.Collections.Generic;
using Snow;

namespace Template
{
    /// <summary>
    /// 柱面
    /// </summary>
    public class MianDong : MianArea
    {
        /// <summary>
        /// 标高
        /// </summary>
        double BiaoGao = 0;
        /// <summary>
        /// 厚
        /// </summary>
        double Z = 0;

        /// <summary>
        /// 默认构造
        /// </summary>
        public MianDong()
        {

        }

        /// <summary>
        /// 数据构造
        /// </summary>
        /// <param name="pts"></param>
        /// <param name="type"></param>
        /// <param name="biaogao"></param>
        /// <param name="z"></param>
        public MianDong(List<Point2d> pts,string type,double biaogao,double z)
        {
            Pts = pts;
            LiangType = type;
            BiaoGao = biaogao;
            // Only a quarter of the given thickness is kept; for z = 400 the prism is 100 deep.
            Z = z*0.25;
        }
        
    
        /// <summary>
        /// 格式化操作
        /// </summary>
        /// <param name="m"></param>
        public override void Transform(Matrax3d m)
        {
            base.Transform(m);
            BiaoGao = new Point3d(0, 0, BiaoGao).Transform(m).Z;
        }

        /// <summary>
        /// 绘制操作
        /// </summary>
        /// <param name="e">修改了接口</param>
        public override void Draw(Geometry e)
        {
            //将角点转换为三维数据
            e.PushMatrix();
            e.Translated(new Point3d(0, 0, BiaoGao));

            Vector3d vd = new Vector3d(0, 0, -Z);
            // Indices 0 to 3 are the top corners and 4 to 7 are the same corners lowered by Z.
            // Only Pts[0] to Pts[3] are read, so Pts needs at least four points.
            Point3d[] pts = new Point3d[8]
            {
                 Pts[0].To3d(),
                Pts[1].To3d(),
                Pts[2].To3d(),
                Pts[3].To3d(),
                Pts[0].To3d()+vd,
                Pts[1].To3d()+vd,
                Pts[2].To3d()+vd,
                Pts[3].To3d()+vd
            };
            //设置颜色
            e.SetColor(color);
            //绘制GIS
            e.FillFace(pts[0], pts[3], pts[2]);
            e.FillFace(pts[0], pts[2], pts[1]);

            e.FillFace(pts[5], pts[1], pts[2]);
            e.FillFace(pts[5], pts[2], pts[6]);

            e.FillFace(pts[4], pts[0], pts[1]);
            e.FillFace(pts[4], pts[1], pts[5]);

            e.FillFace(pts[7], pts[6], pts[2]);
            e.FillFace(pts[7], pts[2], pts[3]);

            e.FillFace(pts[7], pts[4], pts[5]);
            e.FillFace(pts[7], pts[5], pts[6]);

            e.FillFace(pts[0], pts[4], pts[7]);
            e.FillFace(pts[0], pts[7], pts[3]);

            e.PopMatrix();
        }

        /// <summary>
        /// 格式化对象
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // Always returns "柱面", whatever type string the constructor was given.
            return "柱面";
        }

    }
}
