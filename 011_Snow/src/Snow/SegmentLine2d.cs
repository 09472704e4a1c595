/*
 * A finite straight piece between two points for the Linear2d intersection code: its carrier is
 * the infinite line through both ends, and Within keeps carrier points that project between them.
 */
using System;

namespace Snow
{
    /// <summary>
    /// 二维线段
    /// </summary>
    public class SegmentLine2d : Linear2d
    {
        public Point2d StartPoint;
        public Point2d EndPoint;

        public SegmentLine2d(Point2d sp, Point2d ep)
        {
            StartPoint = sp;
            EndPoint = ep;
        }

        internal override bool isRound { get { return false; } }
        internal override Line2d Carrier { get { return new Line2d(StartPoint, EndPoint); } }

        /// <summary>
        /// t is how far p's projection lies from StartPoint along the segment. On (0,0)-(10,0),
        /// (4,0) gives 4 and is kept, while (11,0) gives 11 and is not. A zero-length segment gives
        /// t of 0, so any point passes.
        /// </summary>
        internal override bool Within(Point2d p)
        {
            double l = Length();
            double t = (p - StartPoint) * Vector() / (l == 0.0 ? 1.0 : l);
            return t >= -Tolerance && t <= l + Tolerance;
        }

        public Vector2d Vector()
        {
            return EndPoint - StartPoint;
        }

        public Vector2d Normal()
        {
            return Vector().Normal();
        }

        public double Length()
        {
            return Vector().Length();
        }

        public Point2d MidPoint()
        {
            return new Point2d((StartPoint.X + EndPoint.X) * 0.5, (StartPoint.Y + EndPoint.Y) * 0.5);
        }

        /// <summary>
        /// 0 when the segments share no point, 1 when they lie on one line and share a piece or an
        /// end, 2 when they cross at one point.
        /// </summary>
        public int isIntersect(SegmentLine2d l)
        {
            if (isParallel(l))
            {
                // The lines are parallel but lie apart by more than the tolerance, so they share
                // no point.
                if (Math.Abs((l.StartPoint - StartPoint) % Normal()) > Tolerance)
                    return 0;
                // a and b place l's ends along this segment. For example, this (0,0)-(10,0) and l
                // (12,0)-(15,0) give 12 and 15, both past length 10, so the result is 0.
                double a = (l.StartPoint - StartPoint) * Normal(), b = (l.EndPoint - StartPoint) * Normal();
                return Math.Max(a, b) >= -Tolerance && Math.Min(a, b) <= Length() + Tolerance ? 1 : 0;
            }
            return IntersectPoint(l) == null ? 0 : 2;
        }

        public Bound2d Bound()
        {
            return new Bound2d(StartPoint, EndPoint);
        }
    }
}
