using System;

namespace Snow
{
    /// <summary>
    /// 二维圆弧: runs counter-clockwise from StartAngle to EndAngle around Circle (the centre);
    /// equal angles make a full circle.
    /// </summary>
    public class Arc2d : Linear2d
    {
        public Point2d Circle;
        public double StartAngle;
        public double EndAngle;
        public double Radius;

        public Arc2d(Point2d c, double startAngle, double endAngle, double r)
        {
            Circle = c;
            StartAngle = startAngle;
            EndAngle = endAngle;
            Radius = r;
        }

        /// <summary>
        /// 由起点, 终点和凸度 (tan of a quarter of the included angle, positive counter-clockwise)
        /// 创建圆弧. A clockwise bulge gives the arc from ep to sp. Returns null when the bulge is 0
        /// or the ends coincide.
        /// </summary>
        public static object CreatorArc(Point2d sp, Point2d ep, double bulge)
        {
            Vector2d v = ep - sp;
            double l = v.Length();
            if (bulge == 0.0 || double.IsNaN(bulge) || l < Tolerance)
                return null;
            if (bulge < 0)
            {
                Point2d t = sp;
                sp = ep;
                ep = t;
                v = v.R();
                bulge = -bulge;
            }
            // centre offset from the chord's middle, to the left of sp->ep: (1 - b^2) / (4b) * l
            Point2d c = new Point2d((sp.X + ep.X) * 0.5, (sp.Y + ep.Y) * 0.5) + v.Rotate90() * ((1 - bulge * bulge) / (4 * bulge));
            double r = (sp - c).Length();
            return new Arc2d(c, (sp - c).Angle(), (ep - c).Angle(), r);
        }

        internal override bool isRound { get { return true; } }
        internal override Point2d Centre { get { return Circle; } }
        internal override double R { get { return Radius; } }

        /// <summary>圆心角 (0, 2PI]</summary>
        public double Sweep()
        {
            double a = EndAngle - StartAngle;
            while (a <= 0)
                a += 2 * Math.PI;
            while (a > 2 * Math.PI)
                a -= 2 * Math.PI;
            return a;
        }

        internal override bool Within(Point2d p)
        {
            double e = Radius > 0 ? Tolerance / Radius : 0;
            double a = (p - Circle).Angle() - StartAngle;
            a -= Math.Floor(a / (2 * Math.PI)) * 2 * Math.PI;
            return a <= Sweep() + e || a >= 2 * Math.PI - e;
        }

        Point2d At(double a)
        {
            return new Point2d(Circle.X + Radius * Math.Cos(a), Circle.Y + Radius * Math.Sin(a));
        }

        public Point2d StartPoint()
        {
            return At(StartAngle);
        }

        public Point2d EndPoint()
        {
            return At(StartAngle + Sweep());
        }

        public Point2d MidPoint()
        {
            return At(StartAngle + Sweep() * 0.5);
        }

        public void SetStartPoint(Point2d p)
        {
            StartAngle = (p - Circle).Angle();
        }

        public void SetEndPoint(Point2d p)
        {
            EndAngle = (p - Circle).Angle();
        }

        /// <summary>把圆弧等分为 n 段, n + 1 points from start to end; null when n &lt; 1</summary>
        public Point2d[] Subdivision(int n)
        {
            if (n < 1 || Radius <= 0)
                return null;
            Point2d[] ps = new Point2d[n + 1];
            double s = Sweep() / n;
            for (int i = 0; i <= n; i++)
                ps[i] = At(StartAngle + s * i);
            return ps;
        }
    }
}
