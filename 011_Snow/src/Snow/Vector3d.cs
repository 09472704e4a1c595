/*
 * A 3D direction with dot product (*), cross product (%), scaling, component-wise division, exact
 * equality, length, normalization, angle, and matrix transforms that ignore translation. Normal
 * and Angle both handle a zero vector explicitly instead of dividing by zero.
 * Matrax3d.CreateRotate relies on Normal, so it accepts axes of any length.
 */
using System;

namespace Snow
{
    public struct Vector3d
    {
        public double X;
        public double Y;
        public double Z;

        public static Vector3d ZERO;
        public static Vector3d XAxis;
        public static Vector3d YAxis;
        public static Vector3d ZAxis;

        static Vector3d()
        {
            ZERO = new Vector3d(0.0, 0.0, 0.0);
            XAxis = new Vector3d(1.0, 0.0, 0.0);
            YAxis = new Vector3d(0.0, 1.0, 0.0);
            ZAxis = new Vector3d(0.0, 0.0, 1.0);
        }

        public Vector3d(double a, double b, double c)
        {
            X = a;
            Y = b;
            Z = c;
        }

        /// <summary>
        /// 矢量点乘
        /// </summary>
        /// <param name="n">矢量一</param>
        /// <param name="v">矢量二</param>
        public static double operator *(Vector3d n, Vector3d v)
        {
            // Dot product: positive when the angle is acute and zero when the vectors are
            // perpendicular.
            return (n.X * v.X + (n.Y * v.Y) + n.Z * v.Z);
        }

        /// <summary>
        /// 矢量缩放
        /// </summary>
        /// <param name="n">矢量</param>
        /// <param name="v">缩放比例</param>
        /// <returns></returns>
        public static Vector3d operator *(Vector3d n, double v)
        {
            return new Vector3d(n.X * v, n.Y * v, n.Z * v);
        }

        /// <summary>
        /// 矢量点除
        /// </summary>
        /// <param name="n">矢量一</param>
        /// <param name="v">矢量二</param>
        /// <returns></returns>
        public static double operator /(Vector3d n, Vector3d v)
        {
            // Returns a scalar by summing the per-axis quotients, and any axis whose divisor is at
            // most 1e-16 contributes 0; for example, (2, 6, 0) / (1, 3, 0) gives 2 + 2 + 0 = 4.
            var lX = Math.Abs(v.X) <= 1e-16 ? 0 : (n.X / v.X);
            var lY = Math.Abs(v.Y) <= 1e-16 ? 0 : (n.Y / v.Y);
            var lZ = Math.Abs(v.Z) <= 1e-16 ? 0 : (n.Z / v.Z);
            return (lX + lY + lZ);
        }

        /// <summary>
        /// 矢量缩小
        /// </summary>
        /// <param name="n"></param>
        /// <param name="v"></param>
        /// <returns></returns>
        public static Vector3d operator /(Vector3d n, double v)
        {
            // A divisor with magnitude at most 1e-16 gives the zero vector. As in Point3d, the
            // locals are named crosswise, but each quotient returns to its own axis.
            var lX = Math.Abs(v) <= 1e-16 ? 0 : (n.Z / v);

            var lY = Math.Abs(v) <= 1e-16 ? 0 : (n.Y / v);

            var lZ = Math.Abs(v) <= 1e-16 ? 0 : (n.X / v);
            return new Vector3d(lZ, lY, lX);
        }

        /// <summary>
        /// 向量叉乘
        /// </summary>
        /// <param name="n"></param>
        /// <param name="v"></param>
        public static Vector3d operator %(Vector3d n, Vector3d v)
        {
            // Right-handed cross product: XAxis % YAxis gives ZAxis. The result is perpendicular
            // to both inputs and zero for parallel ones.
            return new Vector3d(n.Y * v.Z - n.Z * v.Y, n.Z * v.X - n.X * v.Z, n.X * v.Y - n.Y * v.X);
        }

        /// <summary>
        /// 向量相加
        /// </summary>
        public static Vector3d operator +(Vector3d n, Vector3d v)
        {
            return new Vector3d(n.X + v.X, n.Y + v.Y, n.Z + v.Z);
        }

        /// <summary>
        /// 向量相减
        /// </summary>
        public static Vector3d operator -(Vector3d n, Vector3d v)
        {
            return new Vector3d(n.X - v.X, n.Y - v.Y, n.Z - v.Z);
        }

        /// <summary>
        /// 向量相等
        /// </summary>
        public static bool operator ==(Vector3d n, Vector3d v)
        {
            // Exact comparison with no tolerance, unlike Point3d, so values that differ only by
            // rounding are unequal.
            if (n.X == v.X && n.Y == v.Y && n.Z == v.Z)
                return true;
            return false;
        }

        /// <summary>
        /// 向量不等
        /// </summary>
        public static bool operator !=(Vector3d n, Vector3d v)
        {
            if (n == v)
                return false;
            return true;
        }

        /// <summary>
        /// 长度
        /// </summary>
        public double Length()
        {
            return Math.Sqrt(X * X + Y * Y + Z * Z);
        }

        /// <summary>
        /// Squared length, which skips the square root when only comparing magnitudes.
        /// </summary>
        public double LengthSqrd()
        {
            return X * X + Y * Y + Z * Z;
        }

        /// <summary>
        /// 向量是否是零
        /// </summary>
        /// <returns></returns>
        public bool isZero()
        {
            // Exact zero test; a tiny but nonzero vector does not count as zero here.
            if (X == 0 && Y == 0 && Z == 0)
                return true;
            return false;
        }

        /// <summary>
        /// 单位向量
        /// </summary>
        public Vector3d Normal()
        {
            double lld = 0.0;
            // Finds the largest absolute component and divides by it first, so the squaring below
            // cannot overflow or underflow. For example, (3e200, 4e200, 0) becomes (0.75, 1, 0),
            // giving d = 1.25 and the result (0.6, 0.8, 0).
            if (Math.Abs(X) > lld)
                lld = Math.Abs(X);

            if (Math.Abs(Y) > lld)
                lld = Math.Abs(Y);

            if (Math.Abs(Z) > lld)
                lld = Math.Abs(Z);

            // A zero vector normalizes to zero rather than to NaN.
            if (lld == 0.0)
                return new Vector3d(0.0, 0.0, 0.0);

            double x = X / lld;
            double y = Y / lld;
            double z = Z / lld;
            double d = Math.Sqrt(x * x + y * y + z * z);
            if (d == 0.0)
                return new Vector3d(0.0, 0.0, 0.0);
            double e = 1.0 / d;
            return new Vector3d(x * e, y * e, z * e);
        }

        /// <summary>
        /// 求向量夹角 ,取值范围[0, PI] 
        /// </summary>
        /// <param name="v">目标向量</param>
        public double Angle(Vector3d v)
        {
            // A zero vector on either side gives 0, so the ratio below never divides by zero.
            if (isZero() || v.isZero())
                return 0.0;

            double a = Length() * v.Length();
            // Clamps the cosine to [-1, 1], since rounding can push it slightly past 1, where
            // Math.Acos returns NaN.
            return Math.Acos(Math.Max(-1.0, Math.Min(1.0, (X * v.X + Y * v.Y + Z * v.Z) / a)));
        }

        /// <summary>
        /// 向量变换
        /// </summary>
        /// <param name="m">变换矩阵</param>
        public Vector3d Transform(Matrax3d m)
        {
            // Only the 3x3 block applies, so translation is ignored.
            return m * this;
        }

        /// <summary>
        /// 转换位Vector2d
        /// </summary>
        public Vector2d To2d()
        {
            return new Vector2d(X, Y);
        }

        public Vector3d Negate()
        {
            return new Vector3d(-X, -Y, -Z);
        }

        //向量旋转
        public Vector3d Rotate(Vector3d v, double a)
        {
            // Rotates this by a radians about v through the origin; v is normalized inside
            // CreateRotate.
            return Matrax3d.CreateRotate(v, a) * this;
        }
    }
}
