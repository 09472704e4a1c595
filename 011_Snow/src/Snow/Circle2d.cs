/*
 * A full circle for the Linear2d code, given by a centre and a radius; Within returns true for any
 * point, because every angle lies on a full circle.
 */
using System;

namespace Snow
{
    /// <summary>
    /// 二维圆: Circle is the centre.
    /// </summary>
    public class Circle2d : Linear2d
    {
        public Point2d Circle;
        public double Radius;

        public Circle2d(Point2d c, double r)
        {
            Circle = c;
            Radius = r;
        }

        internal override bool isRound { get { return true; } }
        internal override Point2d Centre { get { return Circle; } }
        internal override double R { get { return Radius; } }

        internal override bool Within(Point2d p)
        {
            return true;
        }
    }
}
