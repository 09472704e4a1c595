/*
 * Keeps an axis-aligned box as its lowest corner (X1, Y1) and highest corner (X2, Y2). Add and
 * Merge only widen it, taking the minimum of the lows and the maximum of the highs, so the order
 * of points does not matter. The point and list constructors start from the inverted empty box, so
 * the first point becomes both corners.
 */
using System;
using System.Collections.Generic;

namespace Snow
{
    /// <summary>
    /// 二维包围盒. new Bound2d() is empty (X1 &gt; X2) until a point is added.
    /// </summary>
    public struct Bound2d
    {
        public double X1;
        public double Y1;
        public double X2;
        public double Y2;

        /// <summary>
        /// default(Bound2d) skips this constructor and is all zero, a box holding only the origin.
        /// </summary>
        public Bound2d()
        {
            X1 = Y1 = double.MaxValue;
            X2 = Y2 = double.MinValue;
        }

        public Bound2d(Point2d p) : this(p, p)
        {
        }

        public Bound2d(Point2d p1, Point2d p2) : this()
        {
            Add(p1);
            Add(p2);
        }

        public Bound2d(IList<Point2d> ps) : this()
        {
            foreach (Point2d p in ps)
                Add(p);
        }

        public void Add(Point2d p)
        {
            X1 = Math.Min(X1, p.X);
            Y1 = Math.Min(Y1, p.Y);
            X2 = Math.Max(X2, p.X);
            Y2 = Math.Max(Y2, p.Y);
        }

        public void Merge(Bound2d b)
        {
            X1 = Math.Min(X1, b.X1);
            Y1 = Math.Min(Y1, b.Y1);
            X2 = Math.Max(X2, b.X2);
            Y2 = Math.Max(Y2, b.Y2);
        }

        /// <summary>两包围盒是否重叠 (touching counts)</summary>
        public bool Intersect(Bound2d b)
        {
            return X1 <= b.X2 && b.X1 <= X2 && Y1 <= b.Y2 && b.Y1 <= Y2;
        }
    }
}
