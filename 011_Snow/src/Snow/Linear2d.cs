using System;
using System.Collections.Generic;

namespace Snow
{
    /// <summary>
    /// 二维曲线基类: a straight piece lies on a carrier line, a round piece on a carrier circle.
    /// Intersections are found between the carriers and kept where they lie on both pieces.
    /// </summary>
    public abstract class Linear2d
    {
        /// <summary>距离容差</summary>
        public static double Tolerance = 1e-6;

        internal abstract bool isRound { get; }
        /// <summary>The carrier line of a straight piece.</summary>
        internal virtual Line2d Carrier { get { return default(Line2d); } }
        internal virtual Point2d Centre { get { return default(Point2d); } }
        internal virtual double R { get { return 0.0; } }
        /// <summary>Whether a point of the carrier lies on this piece.</summary>
        internal abstract bool Within(Point2d p);

        public Point2d[] IntersectPoint(Linear2d l)
        {
            List<Point2d> ps;
            if (!isRound && !l.isRound)
            {
                ps = new List<Point2d>();
                if (Carrier.isIntersect(l.Carrier))
                    ps.Add(Carrier.IntersectPoint(l.Carrier));
            }
            else if (!isRound)
                ps = Cut(l.Centre, l.R, Carrier);
            else if (!l.isRound)
                ps = Cut(Centre, R, l.Carrier);
            else
                ps = Cut(Centre, R, l.Centre, l.R);
            ps.RemoveAll(p => !Within(p) || !l.Within(p));
            return ps.Count == 0 ? null : ps.ToArray();
        }

        /// <summary>与无限长直线的交点, null when none</summary>
        public Point2d[] IntersectPoint(Line2d l)
        {
            List<Point2d> ps;
            if (isRound)
                ps = Cut(Centre, R, l);
            else
            {
                ps = new List<Point2d>();
                if (Carrier.isIntersect(l))
                    ps.Add(Carrier.IntersectPoint(l));
            }
            ps.RemoveAll(p => !Within(p));
            return ps.Count == 0 ? null : ps.ToArray();
        }

        /// <summary>两直线段是否平行; round pieces are never parallel</summary>
        public bool isParallel(Linear2d l, double tol = 1e-6)
        {
            if (isRound || l.isRound)
                return false;
            return Math.Abs(Carrier.Vector % l.Carrier.Vector) < tol;
        }

        /// <summary>Circle and line crossings, ordered along the line's direction.</summary>
        internal static List<Point2d> Cut(Point2d c, double r, Line2d l)
        {
            List<Point2d> ps = new List<Point2d>();
            Point2d f = l.LatelyPoint(c);
            double d2 = r * r - (f - c).LengthSqrd();
            if (d2 < -Tolerance * r * 2)
                return ps;
            if (d2 <= Tolerance * Tolerance)
            {
                ps.Add(f);
                return ps;
            }
            Vector2d h = l.Vector.Normal() * Math.Sqrt(d2);
            ps.Add(f - h);
            ps.Add(f + h);
            return ps;
        }

        /// <summary>Two circles' crossings.</summary>
        internal static List<Point2d> Cut(Point2d c1, double r1, Point2d c2, double r2)
        {
            List<Point2d> ps = new List<Point2d>();
            Vector2d v = c2 - c1;
            double d = v.Length();
            if (d < Tolerance || d > r1 + r2 + Tolerance || d < Math.Abs(r1 - r2) - Tolerance)
                return ps;
            double a = (r1 * r1 - r2 * r2 + d * d) / (2 * d);
            double h2 = r1 * r1 - a * a;
            Vector2d n = v / d;
            Point2d m = c1 + n * a;
            if (h2 <= Tolerance * Tolerance)
            {
                ps.Add(m);
                return ps;
            }
            Vector2d h = n.Rotate90() * Math.Sqrt(h2);
            ps.Add(m + h);
            ps.Add(m - h);
            return ps;
        }
    }
}
