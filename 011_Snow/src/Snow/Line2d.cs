using System;

namespace Snow
{
    /// <summary>
    /// 无限长直线: a point on it and its unit direction. A value type, so a copy can be moved
    /// without moving the original.
    /// </summary>
    public struct Line2d
    {
        public Point2d Point;
        public Vector2d Vector;

        public Line2d(Point2d p, Vector2d v)
        {
            Point = p;
            Vector = v.Normal();
        }

        public Line2d(Vector2d v, Point2d p) : this(p, v)
        {
        }

        public Line2d(Point2d sp, Point2d ep) : this(sp, ep - sp)
        {
        }

        public Line2d(SegmentLine2d l) : this(l.StartPoint, l.EndPoint)
        {
        }

        /// <summary>不平行即相交</summary>
        public bool isIntersect(Line2d l)
        {
            return Math.Abs(Vector % l.Vector) > 1e-10;
        }

        /// <summary>两直线交点; parallel lines give a point of NaN</summary>
        public Point2d IntersectPoint(Line2d l)
        {
            double d = Vector % l.Vector;
            if (d == 0.0)
                return new Point2d(double.NaN, double.NaN);
            double t = ((l.Point - Point) % l.Vector) / d;
            return Point + Vector * t;
        }

        public Point2d[] IntersectPoint(Linear2d l)
        {
            return l.IntersectPoint(this);
        }

        /// <summary>点在直线上的垂足</summary>
        public Point2d LatelyPoint(Point2d pt)
        {
            return Point + Vector * ((pt - Point) * Vector);
        }
    }
}
