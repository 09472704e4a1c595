/*
 * A two-dimensional point value: subtracting two points gives a Vector2d, adding or subtracting a
 * vector moves the point, and equality compares each axis within Point3d.Tolerance rather than
 * exactly.
 */
using System;

namespace Snow
{
    /// <summary>
    /// 二维点。Equality uses Point3d.Tolerance per axis, as Point3d does.
    /// </summary>
    public struct Point2d
    {
        public double X;
        public double Y;

        public Point2d(double x, double y)
        {
            X = x;
            Y = y;
        }

        public static Vector2d operator -(Point2d p1, Point2d p2)
        {
            return new Vector2d(p1.X - p2.X, p1.Y - p2.Y);
        }

        public static Point2d operator +(Point2d p, Vector2d v)
        {
            return new Point2d(p.X + v.X, p.Y + v.Y);
        }

        public static Point2d operator -(Point2d p, Vector2d v)
        {
            return new Point2d(p.X - v.X, p.Y - v.Y);
        }

        /// <summary>
        /// Only X and Y of the 3D vector are used; its Z is dropped.
        /// </summary>
        public static Point2d operator +(Point2d p, Vector3d v)
        {
            return new Point2d(p.X + v.X, p.Y + v.Y);
        }

        /// <summary>
        /// Points are equal when both axes differ by less than the tolerance, so a and b, and b and
        /// c, can each be equal while a and c are not.
        /// </summary>
        public static bool operator ==(Point2d p, Point2d v)
        {
            return Math.Abs(p.X - v.X) < Point3d.Tolerance && Math.Abs(p.Y - v.Y) < Point3d.Tolerance;
        }

        public static bool operator !=(Point2d p, Point2d v)
        {
            return !(p == v);
        }

        public override bool Equals(object obj)
        {
            return obj is Point2d && this == (Point2d)obj;
        }

        /// <summary>
        /// A constant hash keeps hashing consistent with the tolerance equality, because points
        /// that compare equal must share a hash.
        /// </summary>
        public override int GetHashCode()
        {
            return 0;
        }

        public double Distance(Point2d pt)
        {
            return (pt - this).Length();
        }

        public Point2d Transform(Matrax3d m)
        {
            return m * this;
        }

        public Point3d To3d()
        {
            return new Point3d(X, Y, 0.0);
        }

        public override string ToString()
        {
            return X + "," + Y;
        }
    }
}
