// Stand-in of AutoCAD's Autodesk.AutoCAD.Geometry value types: plain 2D/3D vector math.
using System;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.Geometry
{
    public class Tolerance
    {
        public double EqualPoint = 1e-10, EqualVector = 1e-12;
        public Tolerance() { }
        public Tolerance(double equalVector, double equalPoint) { EqualVector = equalVector; EqualPoint = equalPoint; }
        public static Tolerance Global => new Tolerance();
    }

    public struct Point2d
    {
        public double X, Y;
        public Point2d(double x, double y) { X = x; Y = y; }
        public Point2d(double[] xy) { X = xy[0]; Y = xy[1]; }
        public static Point2d Origin => new Point2d(0, 0);
        public double GetDistanceTo(Point2d p) => Math.Sqrt((X - p.X) * (X - p.X) + (Y - p.Y) * (Y - p.Y));
        public Vector2d GetVectorTo(Point2d p) => new Vector2d(p.X - X, p.Y - Y);
        public bool IsEqualTo(Point2d p) => GetDistanceTo(p) <= 1e-10;
        public bool IsEqualTo(Point2d p, Tolerance t) => GetDistanceTo(p) <= t.EqualPoint;
        public Point2d Add(Vector2d v) => this + v;
        public double[] ToArray() => new[] { X, Y };
        public double this[int i] => i == 0 ? X : Y;
        public static Point2d operator +(Point2d p, Vector2d v) => new Point2d(p.X + v.X, p.Y + v.Y);
        public static Point2d operator -(Point2d p, Vector2d v) => new Point2d(p.X - v.X, p.Y - v.Y);
        public static Vector2d operator -(Point2d a, Point2d b) => new Vector2d(a.X - b.X, a.Y - b.Y);
        public static bool operator ==(Point2d a, Point2d b) => a.X == b.X && a.Y == b.Y;
        public static bool operator !=(Point2d a, Point2d b) => !(a == b);
        public override bool Equals(object o) => o is Point2d p && p == this;
        public override int GetHashCode() => X.GetHashCode() ^ Y.GetHashCode();
        public override string ToString() => $"({Fmt(X)},{Fmt(Y)})";
        internal static string Fmt(double v) => Math.Round(v, 4).ToString(System.Globalization.CultureInfo.InvariantCulture);
    }

    public struct Vector2d
    {
        public double X, Y;
        public Vector2d(double x, double y) { X = x; Y = y; }
        public static Vector2d XAxis => new Vector2d(1, 0);
        public static Vector2d YAxis => new Vector2d(0, 1);
        public double Length => Math.Sqrt(X * X + Y * Y);
        public double LengthSqrd => X * X + Y * Y;
        /// <summary>Angle from the X axis, 0..2π.</summary>
        public double Angle { get { double a = Math.Atan2(Y, X); return a < 0 ? a + 2 * Math.PI : a; } }
        public double DotProduct(Vector2d v) => X * v.X + Y * v.Y;
        public Vector2d Negate() => new Vector2d(-X, -Y);
        public Vector2d GetNormal() { double l = Length; return l == 0 ? this : new Vector2d(X / l, Y / l); }
        public double GetAngleTo(Vector2d v) { double c = DotProduct(v) / (Length * v.Length); return Math.Acos(Math.Max(-1, Math.Min(1, c))); }
        public bool IsParallelTo(Vector2d v) => Math.Abs(X * v.Y - Y * v.X) <= 1e-10 * Math.Max(1, Length * v.Length);
        public bool IsPerpendicularTo(Vector2d v) => Math.Abs(DotProduct(v)) <= 1e-10 * Math.Max(1, Length * v.Length);
        public static Vector2d operator +(Vector2d a, Vector2d b) => new Vector2d(a.X + b.X, a.Y + b.Y);
        public static Vector2d operator -(Vector2d a, Vector2d b) => new Vector2d(a.X - b.X, a.Y - b.Y);
        public static Vector2d operator -(Vector2d a) => new Vector2d(-a.X, -a.Y);
        public static Vector2d operator *(Vector2d a, double k) => new Vector2d(a.X * k, a.Y * k);
        public static Vector2d operator *(double k, Vector2d a) => new Vector2d(a.X * k, a.Y * k);
        public static Vector2d operator /(Vector2d a, double k) => new Vector2d(a.X / k, a.Y / k);
        public static bool operator ==(Vector2d a, Vector2d b) => a.X == b.X && a.Y == b.Y;
        public static bool operator !=(Vector2d a, Vector2d b) => !(a == b);
        public override bool Equals(object o) => o is Vector2d p && p == this;
        public override int GetHashCode() => X.GetHashCode() ^ Y.GetHashCode();
        public override string ToString() => $"({Point2d.Fmt(X)},{Point2d.Fmt(Y)})";
    }

    public struct Point3d
    {
        public double X, Y, Z;
        public Point3d(double x, double y, double z) { X = x; Y = y; Z = z; }
        public Point3d(double[] xyz) { X = xyz[0]; Y = xyz[1]; Z = xyz.Length > 2 ? xyz[2] : 0; }
        public static Point3d Origin => new Point3d(0, 0, 0);
        public double DistanceTo(Point3d p) => (p - this).Length;
        public Vector3d GetVectorTo(Point3d p) => p - this;
        public Point3d TransformBy(Matrix3d m) => m.Apply(this);
        public bool IsEqualTo(Point3d p) => DistanceTo(p) <= 1e-10;
        public bool IsEqualTo(Point3d p, Tolerance t) => DistanceTo(p) <= t.EqualPoint;
        public Point2d Convert2d(Plane plane) { var v = this - plane.PointOnPlane; return new Point2d(v.DotProduct(plane.XAxis), v.DotProduct(plane.YAxis)); }
        public Point3d Add(Vector3d v) => this + v;
        public double[] ToArray() => new[] { X, Y, Z };
        public double this[int i] => i == 0 ? X : i == 1 ? Y : Z;
        public static Point3d operator +(Point3d p, Vector3d v) => new Point3d(p.X + v.X, p.Y + v.Y, p.Z + v.Z);
        public static Point3d operator -(Point3d p, Vector3d v) => new Point3d(p.X - v.X, p.Y - v.Y, p.Z - v.Z);
        public static Vector3d operator -(Point3d a, Point3d b) => new Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
        public static Point3d operator *(Point3d p, double k) => new Point3d(p.X * k, p.Y * k, p.Z * k);
        public static Point3d operator *(Matrix3d m, Point3d p) => m.Apply(p);
        public static bool operator ==(Point3d a, Point3d b) => a.X == b.X && a.Y == b.Y && a.Z == b.Z;
        public static bool operator !=(Point3d a, Point3d b) => !(a == b);
        public override bool Equals(object o) => o is Point3d p && p == this;
        public override int GetHashCode() => X.GetHashCode() ^ Y.GetHashCode() ^ Z.GetHashCode();
        public override string ToString() => $"({Point2d.Fmt(X)},{Point2d.Fmt(Y)},{Point2d.Fmt(Z)})";
    }

    public struct Vector3d
    {
        public double X, Y, Z;
        public Vector3d(double x, double y, double z) { X = x; Y = y; Z = z; }
        public static Vector3d XAxis => new Vector3d(1, 0, 0);
        public static Vector3d YAxis => new Vector3d(0, 1, 0);
        public static Vector3d ZAxis => new Vector3d(0, 0, 1);
        public double Length => Math.Sqrt(X * X + Y * Y + Z * Z);
        public double LengthSqrd => X * X + Y * Y + Z * Z;
        public double DotProduct(Vector3d v) => X * v.X + Y * v.Y + Z * v.Z;
        public Vector3d CrossProduct(Vector3d v) => new Vector3d(Y * v.Z - Z * v.Y, Z * v.X - X * v.Z, X * v.Y - Y * v.X);
        public Vector3d GetNormal() { double l = Length; return l == 0 ? this : this / l; }
        public Vector3d Negate() => -this;
        public Vector3d TransformBy(Matrix3d m) => m.Apply(this);
        public double GetAngleTo(Vector3d v) { double c = DotProduct(v) / (Length * v.Length); return Math.Acos(Math.Max(-1, Math.Min(1, c))); }
        public bool IsParallelTo(Vector3d v) => CrossProduct(v).Length <= 1e-10 * Math.Max(1, Length * v.Length);
        public bool IsPerpendicularTo(Vector3d v) => Math.Abs(DotProduct(v)) <= 1e-10 * Math.Max(1, Length * v.Length);
        public Vector2d Convert2d(Plane plane) => new Vector2d(DotProduct(plane.XAxis), DotProduct(plane.YAxis));
        public bool IsEqualTo(Vector3d v) => (this - v).Length <= 1e-12;
        public static Vector3d operator +(Vector3d a, Vector3d b) => new Vector3d(a.X + b.X, a.Y + b.Y, a.Z + b.Z);
        public static Vector3d operator -(Vector3d a, Vector3d b) => new Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
        public static Vector3d operator -(Vector3d a) => new Vector3d(-a.X, -a.Y, -a.Z);
        public static Vector3d operator *(Vector3d a, double k) => new Vector3d(a.X * k, a.Y * k, a.Z * k);
        public static Vector3d operator *(double k, Vector3d a) => new Vector3d(a.X * k, a.Y * k, a.Z * k);
        public static Vector3d operator /(Vector3d a, double k) => new Vector3d(a.X / k, a.Y / k, a.Z / k);
        public static bool operator ==(Vector3d a, Vector3d b) => a.X == b.X && a.Y == b.Y && a.Z == b.Z;
        public static bool operator !=(Vector3d a, Vector3d b) => !(a == b);
        public override bool Equals(object o) => o is Vector3d p && p == this;
        public override int GetHashCode() => X.GetHashCode() ^ Y.GetHashCode() ^ Z.GetHashCode();
        public override string ToString() => $"({Point2d.Fmt(X)},{Point2d.Fmt(Y)},{Point2d.Fmt(Z)})";
    }

    /// <summary>4x4 affine transform (row-major, points as columns).</summary>
    public struct Matrix3d
    {
        private double[] m;
        private double[] M => m ?? (m = new double[] { 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1 });
        public Matrix3d(double[] values) { m = (double[])values.Clone(); }
        public double this[int r, int c] => M[r * 4 + c];
        public static Matrix3d Identity => new Matrix3d(new double[] { 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1 });
        public static Matrix3d Displacement(Vector3d v) => new Matrix3d(new double[] { 1, 0, 0, v.X, 0, 1, 0, v.Y, 0, 0, 1, v.Z, 0, 0, 0, 1 });
        public static Matrix3d Scaling(double k, Point3d c) => new Matrix3d(new double[] { k, 0, 0, c.X * (1 - k), 0, k, 0, c.Y * (1 - k), 0, 0, k, c.Z * (1 - k), 0, 0, 0, 1 });
        public static Matrix3d Rotation(double a, Vector3d axis, Point3d c)
        {
            var u = axis.GetNormal(); double s = Math.Sin(a), k = Math.Cos(a), t = 1 - k;
            var r = new double[] {
                t*u.X*u.X+k, t*u.X*u.Y-s*u.Z, t*u.X*u.Z+s*u.Y, 0,
                t*u.X*u.Y+s*u.Z, t*u.Y*u.Y+k, t*u.Y*u.Z-s*u.X, 0,
                t*u.X*u.Z-s*u.Y, t*u.Y*u.Z+s*u.X, t*u.Z*u.Z+k, 0, 0, 0, 0, 1 };
            var rm = new Matrix3d(r);
            var moved = rm.Apply(c);
            r[3] = c.X - moved.X; r[7] = c.Y - moved.Y; r[11] = c.Z - moved.Z;
            return new Matrix3d(r);
        }
        internal Point3d Apply(Point3d p) { var a = M; return new Point3d(a[0] * p.X + a[1] * p.Y + a[2] * p.Z + a[3], a[4] * p.X + a[5] * p.Y + a[6] * p.Z + a[7], a[8] * p.X + a[9] * p.Y + a[10] * p.Z + a[11]); }
        internal Vector3d Apply(Vector3d p) { var a = M; return new Vector3d(a[0] * p.X + a[1] * p.Y + a[2] * p.Z, a[4] * p.X + a[5] * p.Y + a[6] * p.Z, a[8] * p.X + a[9] * p.Y + a[10] * p.Z); }
        internal double Scale => Apply(Vector3d.XAxis).Length;
        public static Matrix3d operator *(Matrix3d x, Matrix3d y)
        {
            var a = x.M; var b = y.M; var r = new double[16];
            for (int i = 0; i < 4; i++) for (int j = 0; j < 4; j++) for (int k = 0; k < 4; k++) r[i * 4 + j] += a[i * 4 + k] * b[k * 4 + j];
            return new Matrix3d(r);
        }
        /// <summary>
        /// Only the upper 3x3 block and the translation column are read, and the result's bottom
        /// row is set to 0 0 0 1. Any other bottom row in the input is ignored, unlike AutoCAD's
        /// inverse of the full 4x4 matrix.
        /// </summary>
        public Matrix3d Inverse()
        {
            // affine inverse: invert the 3x3 part, then the translation
            var a = M;
            double det = a[0] * (a[5] * a[10] - a[6] * a[9]) - a[1] * (a[4] * a[10] - a[6] * a[8]) + a[2] * (a[4] * a[9] - a[5] * a[8]);
            var i = new double[16];
            i[0] = (a[5] * a[10] - a[6] * a[9]) / det; i[1] = (a[2] * a[9] - a[1] * a[10]) / det; i[2] = (a[1] * a[6] - a[2] * a[5]) / det;
            i[4] = (a[6] * a[8] - a[4] * a[10]) / det; i[5] = (a[0] * a[10] - a[2] * a[8]) / det; i[6] = (a[2] * a[4] - a[0] * a[6]) / det;
            i[8] = (a[4] * a[9] - a[5] * a[8]) / det; i[9] = (a[1] * a[8] - a[0] * a[9]) / det; i[10] = (a[0] * a[5] - a[1] * a[4]) / det;
            i[3] = -(i[0] * a[3] + i[1] * a[7] + i[2] * a[11]); i[7] = -(i[4] * a[3] + i[5] * a[7] + i[6] * a[11]); i[11] = -(i[8] * a[3] + i[9] * a[7] + i[10] * a[11]);
            i[15] = 1;
            return new Matrix3d(i);
        }
        public override string ToString() => string.Join(",", M);
    }

    public class Plane
    {
        public Point3d PointOnPlane { get; }
        public Vector3d Normal { get; }
        internal Vector3d XAxis, YAxis;
        public Plane() : this(Point3d.Origin, Vector3d.ZAxis) { }
        public Plane(Point3d origin, Vector3d normal)
        {
            PointOnPlane = origin; Normal = normal.GetNormal();
            if (Normal.IsParallelTo(Vector3d.ZAxis)) { XAxis = Vector3d.XAxis; YAxis = Normal.Z >= 0 ? Vector3d.YAxis : -Vector3d.YAxis; }
            else { XAxis = Vector3d.ZAxis.CrossProduct(Normal).GetNormal(); YAxis = Normal.CrossProduct(XAxis); }
        }
    }

    public class Point3dCollection : List<Point3d>
    {
        public Point3dCollection() { }
        public Point3dCollection(Point3d[] points) : base(points) { }
    }

    /// <summary>
    /// Empty bases in this stub; AutoCAD's Curve2d and Curve3d carry the general curve members that
    /// the line classes inherit.
    /// </summary>
    public class Curve2d { }
    public class Curve3d { }

    /// <summary>Infinite (or bounded, in the subclass) 2D straight line.</summary>
    public class LinearEntity2d : Curve2d
    {
        internal Point2d P1, P2;
        internal virtual bool Bounded => false;
        public Point2d StartPoint => P1;
        public Point2d EndPoint => P2;
        public Point2d PointOnLine => P1;
        public Vector2d Direction => (P2 - P1).GetNormal();
        public bool IsParallelTo(LinearEntity2d l) => Direction.IsParallelTo(l.Direction);
        /// <summary>
        /// The tolerance argument is ignored here, and the fixed bound used by IsParallelTo(l)
        /// applies instead; AutoCAD compares with the tolerance it is given.
        /// </summary>
        public bool IsParallelTo(LinearEntity2d l, Tolerance t) => IsParallelTo(l);
        public bool IsPerpendicularTo(LinearEntity2d l) => Direction.IsPerpendicularTo(l.Direction);
        /// <summary>
        /// The tolerance argument is ignored here, and the fixed bound of IsPerpendicularTo(l)
        /// applies; AutoCAD compares with the given tolerance.
        /// </summary>
        public bool IsPerpendicularTo(LinearEntity2d l, Tolerance t) => IsPerpendicularTo(l);
        internal double Param(Point2d p) { var d = P2 - P1; return (p - P1).DotProduct(d) / d.LengthSqrd; }
        internal bool OnIt(double t) => !Bounded || (t >= -1e-9 && t <= 1 + 1e-9);
        public Point2d[] IntersectWith(LinearEntity2d o)
        {
            var d1 = P2 - P1; var d2 = o.P2 - o.P1;
            double den = d1.X * d2.Y - d1.Y * d2.X;
            if (Math.Abs(den) < 1e-12) return null;
            var w = o.P1 - P1;
            double t = (w.X * d2.Y - w.Y * d2.X) / den, u = (w.X * d1.Y - w.Y * d1.X) / den;
            if (!OnIt(t) || !o.OnIt(u)) return null;
            return new[] { P1 + d1 * t };
        }
        /// <summary>
        /// The tolerance is ignored here, so this is the same as IntersectWith(o); AutoCAD
        /// intersects within the tolerance passed.
        /// </summary>
        public Point2d[] IntersectWith(LinearEntity2d o, Tolerance tol) => IntersectWith(o);
        public PointOnCurve2d GetClosestPointTo(Point2d p)
        {
            double t = Param(p); if (Bounded) t = Math.Max(0, Math.Min(1, t));
            return new PointOnCurve2d(P1 + (P2 - P1) * t);
        }
        public double GetDistanceTo(Point2d p) => GetClosestPointTo(p).Point.GetDistanceTo(p);
        /// <summary>
        /// A fixed bound of 1e-9 applies here, while AutoCAD's IsOn without a tolerance uses the
        /// global tolerance.
        /// </summary>
        public bool IsOn(Point2d p) => GetDistanceTo(p) < 1e-9;
        public bool IsOn(Point2d p, Tolerance t) => GetDistanceTo(p) <= t.EqualPoint;
    }

    public class PointOnCurve2d
    {
        public Point2d Point { get; }
        public PointOnCurve2d(Point2d p) { Point = p; }
    }

    public class Line2d : LinearEntity2d
    {
        public Line2d() { P2 = new Point2d(1, 0); }
        public Line2d(Point2d a, Point2d b) { P1 = a; P2 = b; }
        public Line2d(Point2d a, Vector2d d) { P1 = a; P2 = a + d; }
    }

    public class LineSegment2d : LinearEntity2d
    {
        internal override bool Bounded => true;
        public LineSegment2d() { }
        public LineSegment2d(Point2d a, Point2d b) { P1 = a; P2 = b; }
        public double Length => P1.GetDistanceTo(P2);
        public Point2d MidPoint => new Point2d((P1.X + P2.X) / 2, (P1.Y + P2.Y) / 2);
    }

    public class LinearEntity3d : Curve3d
    {
        internal Point3d P1, P2;
        public Point3d PointOnLine => P1;
        public Vector3d Direction => (P2 - P1).GetNormal();
        public bool IsParallelTo(LinearEntity3d l) => Direction.IsParallelTo(l.Direction);
        /// <summary>
        /// Drops Z and intersects both as unbounded lines in the XY plane, giving a point with Z 0,
        /// even for segments. AutoCAD intersects in 3D, so skew lines give no point there, and
        /// segments count only within their ends.
        /// </summary>
        public Point3d[] IntersectWith(LinearEntity3d o)
        {
            var a = new Line2d(new Point2d(P1.X, P1.Y), new Point2d(P2.X, P2.Y));
            var b = new Line2d(new Point2d(o.P1.X, o.P1.Y), new Point2d(o.P2.X, o.P2.Y));
            var r = a.IntersectWith(b);
            return r == null ? null : new[] { new Point3d(r[0].X, r[0].Y, 0) };
        }
        /// <summary>
        /// Measures to the unbounded line even for a LineSegment3d, whereas AutoCAD measures a
        /// segment's distance to its nearest end for points beyond the ends.
        /// </summary>
        public double GetDistanceTo(Point3d p) { var d = P2 - P1; double t = (p - P1).DotProduct(d) / d.LengthSqrd; return (P1 + d * t).DistanceTo(p); }
    }

    public class Line3d : LinearEntity3d
    {
        public Line3d() { P2 = new Point3d(1, 0, 0); }
        public Line3d(Point3d a, Point3d b) { P1 = a; P2 = b; }
        public Line3d(Point3d a, Vector3d d) { P1 = a; P2 = a + d; }
    }

    public class LineSegment3d : LinearEntity3d
    {
        public LineSegment3d(Point3d a, Point3d b) { P1 = a; P2 = b; }
        public Point3d StartPoint => P1;
        public Point3d EndPoint => P2;
        public double Length => P1.DistanceTo(P2);
    }
}
