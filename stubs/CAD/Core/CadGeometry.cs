// Stand-in of the CAD host (AutoCAD): plain geometry of the in-memory drawing (points, extents,
// transforms, arc helpers). Not AutoCAD code; written for the project's callers.
using System;
using System.Globalization;

namespace CadCore
{
    /// <summary>A point of the drawing (world coordinates).</summary>
    public struct CadPoint
    {
        public double X, Y, Z;

        public CadPoint(double x, double y, double z = 0) { X = x; Y = y; Z = z; }

        /// <summary>From an array of 2 or 3 values (ToCAD's and COM's point form).</summary>
        public static CadPoint From(double[] a) => new CadPoint(a[0], a[1], a.Length > 2 ? a[2] : 0);

        public double[] ToArray() => new[] { X, Y, Z };

        public double DistanceTo(CadPoint p) => Math.Sqrt((p.X - X) * (p.X - X) + (p.Y - Y) * (p.Y - Y) + (p.Z - Z) * (p.Z - Z));

        /// <summary>"x,y" or "x,y,z", invariant culture.</summary>
        public static CadPoint Parse(string s)
        {
            string[] p = s.Split(',');
            if (p.Length < 2 || p.Length > 3) throw new FormatException("not a point: " + s);
            return new CadPoint(Num(p[0]), Num(p[1]), p.Length > 2 ? Num(p[2]) : 0);
        }

        public override string ToString() => Text(X) + "," + Text(Y) + "," + Text(Z);

        internal static double Num(string s) => double.Parse(s.Trim(), CultureInfo.InvariantCulture);
        internal static string Text(double d) => d.ToString("R", CultureInfo.InvariantCulture);
    }

    /// <summary>Axis-aligned box; Empty until a point is added.</summary>
    public struct CadExtents
    {
        public CadPoint Min, Max;
        public bool IsEmpty;

        public static CadExtents Empty => new CadExtents { IsEmpty = true };

        public void Add(CadPoint p)
        {
            if (IsEmpty) { Min = Max = p; IsEmpty = false; return; }
            Min = new CadPoint(Math.Min(Min.X, p.X), Math.Min(Min.Y, p.Y), Math.Min(Min.Z, p.Z));
            Max = new CadPoint(Math.Max(Max.X, p.X), Math.Max(Max.Y, p.Y), Math.Max(Max.Z, p.Z));
        }

        public void Add(CadExtents e) { if (!e.IsEmpty) { Add(e.Min); Add(e.Max); } }

        /// <summary>Distance in XY from p to the box (0 inside).</summary>
        public double DistanceTo(CadPoint p)
        {
            if (IsEmpty) return double.MaxValue;
            double dx = Math.Max(Math.Max(Min.X - p.X, 0), p.X - Max.X);
            double dy = Math.Max(Math.Max(Min.Y - p.Y, 0), p.Y - Max.Y);
            return Math.Sqrt(dx * dx + dy * dy);
        }
    }

    /// <summary>
    /// Affine transform: x' = M[0]x + M[1]y + M[2]z + M[3], y' = M[4..7], z' = M[8..11].
    /// Entities take rotation, uniform scale and mirroring from it (the forms callers use).
    /// </summary>
    public sealed class CadXform
    {
        public readonly double[] M;

        public CadXform(double[] m) { M = m; }

        public static CadXform Rotation(CadPoint c, double angle)
        {
            double cos = Math.Cos(angle), sin = Math.Sin(angle);
            return new CadXform(new[] { cos, -sin, 0, c.X - cos * c.X + sin * c.Y,
                                        sin, cos, 0, c.Y - sin * c.X - cos * c.Y,
                                        0, 0, 1, 0 });
        }

        public static CadXform Translation(double dx, double dy, double dz) =>
            new CadXform(new double[] { 1, 0, 0, dx, 0, 1, 0, dy, 0, 0, 1, dz });

        public CadPoint Apply(CadPoint p) => new CadPoint(
            M[0] * p.X + M[1] * p.Y + M[2] * p.Z + M[3],
            M[4] * p.X + M[5] * p.Y + M[6] * p.Z + M[7],
            M[8] * p.X + M[9] * p.Y + M[10] * p.Z + M[11]);

        /// <summary>Angle the X axis turns by.</summary>
        public double Angle => Math.Atan2(M[4], M[0]);
        public double Scale => Math.Sqrt(M[0] * M[0] + M[4] * M[4]);
        public bool Mirrored => M[0] * M[5] - M[1] * M[4] < 0;
    }

    /// <summary>Angle and arc helpers (radians, counter-clockwise).</summary>
    public static class Geo
    {
        public const double TwoPi = 2 * Math.PI;

        public static double Normalize(double a)
        {
            a %= TwoPi;
            return a < 0 ? a + TwoPi : a;
        }

        /// <summary>Angle of the direction from a to b, from the X axis, in [0, 2π).</summary>
        public static double Angle(CadPoint a, CadPoint b) => Normalize(Math.Atan2(b.Y - a.Y, b.X - a.X));

        public static CadPoint Polar(CadPoint c, double angle, double r) =>
            new CadPoint(c.X + r * Math.Cos(angle), c.Y + r * Math.Sin(angle), c.Z);

        /// <summary>Sweep from a0 counter-clockwise to a1, in (0, 2π].</summary>
        public static double Sweep(double a0, double a1)
        {
            double s = Normalize(a1 - a0);
            return s == 0 ? TwoPi : s;
        }

        public static bool OnArc(double a, double a0, double a1) => Normalize(a - a0) <= Sweep(a0, a1);

        /// <summary>Arc of a polyline segment p→q with the given bulge (tan of a quarter of its angle).</summary>
        public static void BulgeArc(CadPoint p, CadPoint q, double bulge, out CadPoint center, out double radius, out double start, out double end)
        {
            double theta = 4 * Math.Atan(bulge), chord = p.DistanceTo(q);
            radius = Math.Abs(chord / (2 * Math.Sin(theta / 2)));
            double toCenter = Angle(p, q) + (Math.PI / 2 - Math.Abs(theta) / 2) * Math.Sign(bulge);
            center = Polar(p, toCenter, radius);
            start = Angle(center, bulge > 0 ? p : q);
            end = Angle(center, bulge > 0 ? q : p);
        }

        public static void AddArc(ref CadExtents e, CadPoint c, double r, double a0, double a1)
        {
            e.Add(Polar(c, a0, r));
            e.Add(Polar(c, a1, r));
            for (int k = 0; k < 4; k++)
                if (OnArc(k * Math.PI / 2, a0, a1)) e.Add(Polar(c, k * Math.PI / 2, r));
        }

        public static double DistanceToSegment(CadPoint p, CadPoint a, CadPoint b)
        {
            double dx = b.X - a.X, dy = b.Y - a.Y, len = dx * dx + dy * dy;
            double t = len == 0 ? 0 : Math.Max(0, Math.Min(1, ((p.X - a.X) * dx + (p.Y - a.Y) * dy) / len));
            return p.DistanceTo(new CadPoint(a.X + t * dx, a.Y + t * dy, p.Z));
        }

        public static double DistanceToArc(CadPoint p, CadPoint c, double r, double a0, double a1)
        {
            CadPoint flat = new CadPoint(p.X, p.Y, c.Z);
            if (OnArc(Angle(c, flat), a0, a1)) return Math.Abs(flat.DistanceTo(c) - r);
            return Math.Min(flat.DistanceTo(Polar(c, a0, r)), flat.DistanceTo(Polar(c, a1, r)));
        }
    }
}
