/*
 * Holds a planar polygon as 3D points labelled "线面". Transform moves the stored points in place.
 * Draw works on a copy: it shifts the copy so the first point sits at the origin and rotates it by
 * the angle between the polygon normal and +Z. It then pushes the inverse translation and rotation
 * onto the Geometry matrix stack, so the flattened fill is drawn at the polygon's real place.
 */
using System.Collections.Generic;
using System.Linq;
using Snow;

namespace Template
{
    public class Mian3D1 : MianArea
    {
        /// <summary>
        /// 点集
        /// </summary>
        List<Point3d> pts = null;

        /// <summary>
        /// 给点的构造
        /// </summary>
        /// <param name="list"></param>
        public Mian3D1(List<Point3d> list)
        {
            pts = list;
            LiangType = "线面";
        }

        /// <summary>
        /// 格式化操作
        /// </summary>
        /// <param name="m"></param>
        public override void Transform(Matrax3d m)
        {
            for (int i = 0; i < pts.Count; i++)
                pts[i] = pts[i].Transform(m);
        }

        /// <summary>
        /// 绘制操作
        /// </summary>
        /// <param name="e"></param>
        public override void Draw(Geometry e)
        {
            e.SetColor(color);
            // A copy, so the shifts and rotation below never change the entity's stored points.
            List<Point3d> pts =this.pts.ToList();
            //计算法向量
            Vector3d v1 = pts[1] - pts[0];
            Vector3d v2 = pts.Last() - pts[0];

            // The normal comes from the first edge and the closing edge. It needs at least two
            // points, and collinear points give a zero normal.
            Vector3d vn = v1 % v2;   //叉乘
            //计算角度差
            double han = vn.Angle(new Vector3d(0, 0, 1));

            Vector3d vm = vn % new Vector3d(0, 0, 1); //求出旋转平面的法向量  叉乘
            //背景的法向量
            Point3d p1 = pts[0];
            //转换所有点到一个新的坐标系中
            for (int i = 0; i < pts.Count; i++)
            {
                Point3d p = pts[i];
                p -= new Vector3d(p1.X, p1.Y, p1.Z);  
                pts[i] = p;
            }
            //计算旋转矩阵    绕轴旋转
            Matrax3d m = Matrax3d.CreateRotate(vm.Normal(), han);
            //对所有点进行转换
            for (int i = 0; i < pts.Count; i++)
            {
                pts[i] = m * pts[i];
            }

            e.PushMatrix();
            e.Translated(p1);
            e.Rotated(vm.Normal(), -han);
            e.FillPolyline(pts.Select(F => F.To2d()).ToList());
            e.DrawPolyline(pts, true);

            e.PopMatrix();
        }
    }
}
