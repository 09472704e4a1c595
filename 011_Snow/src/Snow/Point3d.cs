/*
 * A 3D point held as three doubles, with offset by vectors, point difference as a vector,
 * component-wise scaling and division, tolerance-based equality, and matrix transform including
 * translation.
 */
using System;

namespace Snow
{
    public struct Point3d
    {
        public double X;
        public double Y;
        public double Z;

        /// <summary>
        /// Per-axis absolute tolerance used by == and Equals; two points compare equal when every
        /// axis differs by less than it.
        /// </summary>
        public static double Tolerance;
        public static Point3d ZERO;
        public static Point3d XAxis;
        public static Point3d YAxis;
        public static Point3d ZAxis;

        static Point3d()
        {
            Tolerance = 1e-10;
            ZERO = new Point3d(0.0, 0.0, 0.0);
            XAxis = new Point3d(1.0, 0.0, 0.0);
            YAxis = new Point3d(0.0, 1.0, 0.0);
            ZAxis = new Point3d(0.0, 0.0, 1.0);
        }

        public Point3d(double a, double b, double c)
        {
            X = a;
            Y = b;
            Z = c;
        }

        public static Point3d operator +(Point3d p, Vector3d v)
        {
            return new Point3d(p.X + v.X, p.Y + v.Y, p.Z + v.Z);
        }

        public static Vector3d operator -(Point3d p1, Point3d p2)
        {
            return new Vector3d(p1.X - p2.X, p1.Y - p2.Y, p1.Z - p2.Z);
        }

        public static Point3d operator -(Point3d p, Vector3d v)
        {
            return new Point3d(p.X - v.X, p.Y - v.Y, p.Z - v.Z);
        }

        public static Point3d operator *(Point3d p, Vector3d v)
        {
            // Component-wise product; for example, (1, 2, 3) times (2, 0, 1) gives (2, 0, 3).
            return new Point3d(p.X * v.X, p.Y * v.Y, p.Z * v.Z);
        }

        public static Point3d operator *(Point3d p, double z)
        {
            return new Point3d(p.X * z, p.Y * z, p.Z * z);
        }

        public static Point3d operator /(Point3d p, Vector3d v)
        {
            // A divisor with magnitude at most 1e-16 yields 0 on that axis instead of infinity.
            // The locals are named crosswise, but the constructor puts each quotient back on its
            // own axis; for example, (4, 6, 8) / (2, 0, 4) gives (2, 0, 2).
            var lX = Math.Abs(v.Z) <= 1e-16 ? 0 : (p.Z / v.Z);

            var lY = Math.Abs(v.Y) <= 1e-16 ? 0 : (p.Y / v.Y);

            var lZ = Math.Abs(v.X) <= 1e-16 ? 0 : (p.X / v.X);
            return new Point3d(lZ, lY, lX);
        }

        public static Point3d operator /(Point3d p, double z)
        {
            // Dividing by a value whose magnitude is at most 1e-16 returns the origin.
            var lX = Math.Abs(z) <= 1e-16 ? 0 : (p.Z / z);

            var lY = Math.Abs(z) <= 1e-16 ? 0 : (p.Y / z);

            var lZ = Math.Abs(z) <= 1e-16 ? 0 : (p.X / z);
            return new Point3d(lZ, lY, lX);
        }

        public static bool operator ==(Point3d p, Point3d v)
        {
            // This test is not transitive: a and b, and b and c, can each be within tolerance
            // while a and c are not.
            if (Math.Abs(p.X - v.X) < Tolerance && Math.Abs(p.Y - v.Y) < Tolerance && Math.Abs(p.Z - v.Z) < Tolerance)
                return true;
            return false;
        }

        public static bool operator !=(Point3d p, Point3d v)
        {
            if (p == v)
                return false;
            return true;
        }

        public bool Equals(Point3d pt)
        {
            bool t = this == pt;
            return t;
        }

        /// <summary>
        /// 求两点的距离
        /// </summary>
        /// <param name="pt"></param>
        public double Distance(Point3d pt)
        {
            return (pt - this).Length();
        }

        /// <summary>
        /// 变换
        /// </summary>
        public Point3d Transform(Matrax3d m)
        {
            // Uses the point product, so the matrix translation applies, unlike
            // Vector3d.Transform.
            return m * this;
        }

        public Point2d To2d()
        {
            return new Point2d(X, Y);
        }

        public Vector3d ToVector()
        {
            return new Vector3d(X, Y, Z);
        }
    }
}
