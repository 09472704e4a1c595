/*
 * Holds a 2D offset or direction in doubles and supplies the arithmetic used by the geometry code.
 * Operator * is the dot product with another vector and scaling with a number, % is the scalar
 * cross product, and / returns the zero vector rather than dividing by a near-zero number.
 * Rotations, angles and normalisation build on these.
 */
using System;

namespace Snow
{
    /// <summary>
    /// 二维向量
    /// </summary>
    public struct Vector2d
    {
        public double X;
        public double Y;

        public static Vector2d XAxis = new Vector2d(1.0, 0.0);
        public static Vector2d YAxis = new Vector2d(0.0, 1.0);

        public Vector2d(double x, double y)
        {
            X = x;
            Y = y;
        }

        /// <summary>
        /// 矢量点乘
        /// </summary>
        public static double operator *(Vector2d n, Vector2d v)
        {
            return n.X * v.X + n.Y * v.Y;
        }

        public static Vector2d operator *(Vector2d n, double v)
        {
            return new Vector2d(n.X * v, n.Y * v);
        }

        public static Vector2d operator /(Vector2d n, double v)
        {
            // Divisors with magnitude up to 1e-16 give (0,0) instead of infinite or NaN
            // components.
            return Math.Abs(v) <= 1e-16 ? new Vector2d(0.0, 0.0) : new Vector2d(n.X / v, n.Y / v);
        }

        /// <summary>
        /// 叉乘 (z component)
        /// </summary>
        public static double operator %(Vector2d n, Vector2d v)
        {
            // Positive when v turns counter-clockwise from n. Example: (1,0) % (0,1) = 1, and
            // swapping them gives -1.
            return n.X * v.Y - n.Y * v.X;
        }

        public static Vector2d operator +(Vector2d n, Vector2d v)
        {
            return new Vector2d(n.X + v.X, n.Y + v.Y);
        }

        public static Vector2d operator -(Vector2d n, Vector2d v)
        {
            return new Vector2d(n.X - v.X, n.Y - v.Y);
        }

        public static Vector2d operator -(Vector2d n)
        {
            return new Vector2d(-n.X, -n.Y);
        }

        public double Length()
        {
            return Math.Sqrt(X * X + Y * Y);
        }

        public double LengthSqrd()
        {
            return X * X + Y * Y;
        }

        /// <summary>
        /// 单位向量; the zero vector stays zero
        /// </summary>
        public Vector2d Normal()
        {
            double l = Length();
            // Only an exact zero length is caught, which keeps (0,0) from becoming NaN.
            return l == 0.0 ? new Vector2d(0.0, 0.0) : new Vector2d(X / l, Y / l);
        }

        /// <summary>
        /// 逆时针旋转90度
        /// </summary>
        public Vector2d Rotate90()
        {
            return new Vector2d(-Y, X);
        }

        /// <summary>
        /// 反向
        /// </summary>
        public Vector2d R()
        {
            return new Vector2d(-X, -Y);
        }

        /// <summary>
        /// 逆时针旋转 a 弧度
        /// </summary>
        public Vector2d Rotate(double a)
        {
            double c = Math.Cos(a), s = Math.Sin(a);
            // Rotating (1,0) by π/2 gives about (0,1).
            return new Vector2d(X * c - Y * s, X * s + Y * c);
        }

        /// <summary>
        /// 与X轴的夹角 [0, 2PI)
        /// </summary>
        public double Angle()
        {
            double a = Math.Atan2(Y, X);
            // Atan2 returns (-π, π], so negatives are shifted up. Example: (0,-1) gives -π/2,
            // returned as 3π/2.
            return a < 0 ? a + 2 * Math.PI : a;
        }

        /// <summary>
        /// 两向量夹角 [0, PI]; a zero vector gives 0
        /// </summary>
        public double Angle(Vector2d v)
        {
            double a = Length() * v.Length();
            if (a == 0.0)
                return 0.0;
            // The cosine is clamped to [-1,1] because rounding can push it slightly outside, where
            // Acos returns NaN.
            return Math.Acos(Math.Max(-1.0, Math.Min(1.0, (this * v) / a)));
        }

        public Vector2d Transform(Matrax3d m)
        {
            return m * this;
        }

        public Vector3d To3d()
        {
            return new Vector3d(X, Y, 0.0);
        }
    }
}
