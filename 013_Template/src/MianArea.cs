using System.Collections.Generic;
using Snow;

namespace Template
{
    /// <summary>
    /// 面域
    /// 这种面域类的数据结构存在问题
    /// </summary>
    public class MianArea : Entity
    {
        /// <summary>
        /// 梁类型
        /// </summary>
        public string LiangType = "";

        /// <summary>
        /// 各个角点
        /// </summary>
        public IList<Point2d> Pts = null;   //这就是格式的存储

        public MianArea()
        {

        }

        /// <summary>
        /// 对象进行几何变换   函数重写
        /// </summary>
        /// <param name="m"></param>
        public override void Transform(Matrax3d m)
        {
            // Pts must be set before Transform; each corner is moved in place.
            for (int i = 0; i < Pts.Count; i++)
                Pts[i] = Pts[i].Transform(m);
        }

        /// <summary>
        /// 格式化自己 需要重写
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return LiangType;
        }

    }
}
