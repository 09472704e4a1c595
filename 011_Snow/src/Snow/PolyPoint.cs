using System;

namespace Snow
{
    /// <summary>
    /// 多段线顶点: C is the bulge of the segment that leaves this vertex (see Arc2d.CreatorArc).
    /// </summary>
    public struct PolyPoint
    {
        public double X;
        public double Y;
        public double C;

        public PolyPoint(double x, double y, double c = 0.0)
        {
            X = x;
            Y = y;
            C = c;
        }

        public PolyPoint(Point2d p, double c = 0.0) : this(p.X, p.Y, c)
        {
        }

        public double Bulge
        {
            get { return C; }
            set { C = value; }
        }

        public Point2d Point()
        {
            return new Point2d(X, Y);
        }

        public Point2d To2d()
        {
            return Point();
        }

        public Point3d To3d()
        {
            return new Point3d(X, Y, 0.0);
        }
    }
}
