/*
 * A 4x4 transform matrix stored column by column in sixteen doubles. It has builders for rotation,
 * translation and scaling, composes transforms by multiplication, and applies them to points and
 * vectors. The constructor takes entries row by row and scatters them into column order, so every
 * factory reads like a row-major matrix on the page. Points pick up the translation held in
 * Element12 to Element14, while vectors use only the upper-left 3x3 block. Products keep an affine
 * bottom row, and RotatedMyX and RotatedMyY rebuild all sixteen fields in place from such a
 * product.
 */
using System;
using System.Runtime.InteropServices;

namespace Snow
{
    /// <summary>
    /// 3位矩阵 由
    /// m00 m01 m02 m03
    /// m10 m11 m12 m13
    /// m20 m21 m22 m23
    /// m30 m31 m32 m33
    /// 简化为：
    /// m00 m04 m08 m12
    /// m01 m05 m09 m13
    /// m02 m06 m10 m14
    /// 041 m03 m07 m11 m15
    /// 列表的形式对齐
    /// </summary>
    public struct Matrax3d
    {
        /// <summary>
        /// The entry at row r, column c lives in Element(4c + r), so Element0 to Element3 form the
        /// first column and Element12 to Element14 carry the X, Y and Z translation.
        /// </summary>
        public double Element0;
        public double Element1;
        public double Element2;
        public double Element3;

        public double Element4;
        public double Element5;
        public double Element6;
        public double Element7;

        public double Element8;
        public double Element9;
        public double Element10;
        public double Element11;

        public double Element12;
        public double Element13;
        public double Element14;
        public double Element15;

        /// <summary>
        /// Identity matrix, filled once by the static constructor; the type is a struct, so each
        /// read hands out a copy.
        /// </summary>
        public static Matrax3d Matrax;

        static Matrax3d()
        {
            Matrax = new Matrax3d(1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1);
        }

        /// <summary>
        /// Arguments come in row order, with m0, m4, m8 and m12 as the top row, and are written to
        /// the column-major fields; for example, the fourth argument lands in Element12, the X
        /// translation.
        /// </summary>
        public Matrax3d(double m0, double m4, double m8, double m12,
            double m1, double m5, double m9, double m13,
            double m2, double m6, double m10, double m14,
            double m3, double m7, double m11, double m15)
        {
            Element0 = m0; Element4 = m4; Element8 = m8; Element12 = m12;
            Element1 = m1; Element5 = m5; Element9 = m9; Element13 = m13;
            Element2 = m2; Element6 = m6; Element10 = m10; Element14 = m14;
            Element3 = m3; Element7 = m7; Element11 = m11; Element15 = m15;
        }

        /// <summary>
        /// 转换为double 数组指针类型
        /// </summary>
        public unsafe double* getValue()
        {
            // Copies the fields in storage order into 16 doubles of unmanaged memory from
            // Marshal.AllocHGlobal. The garbage collector does not track this block, so the caller
            // owns it and releases it with Marshal.FreeHGlobal.
            double* p = (double*)Marshal.AllocHGlobal(16 * sizeof(double)).ToPointer();
            p[0] = Element0;
            p[1] = Element1;
            p[2] = Element2;
            p[3] = Element3;
            p[4] = Element4;
            p[5] = Element5;
            p[6] = Element6;
            p[7] = Element7;
            p[8] = Element8;
            p[9] = Element9;
            p[10] = Element10;
            p[11] = Element11;
            p[12] = Element12;
            p[13] = Element13;
            p[14] = Element14;
            p[15] = Element15;
            return (p);
        }

        public double TAngle(double a)
        {
            // Sends the unit direction at angle a (radians, as Math.Cos and Math.Sin take) through
            // the 2D linear part and returns the angle that Vector2d.Angle reports for the image,
            // so translation has no effect. For example, with X scale 1 and Y scale 2, the
            // direction at 45 degrees, (0.707, 0.707), maps to (0.707, 1.414).
            return (this * new Vector2d(Math.Cos(a), Math.Sin(a))).Angle();
        }

        public double Zoom()
        {
            // This is the determinant of the upper-left 2x2 block, which is the area factor of the
            // XY linear part. Its square root is returned as a single scale factor; for example,
            // scales 2 and 8 give 16 and then 4.
            double a = Element0 * Element5 - Element4 * Element1;
            // A singular block (zero area) reports 1 rather than 0.
            if (a == 0.0)
                return 1.0;
            // Mirroring makes the determinant negative, so its magnitude is taken and Math.Sqrt
            // never sees a negative value.
            if (a < 0.0)
                a = -a;
            return Math.Sqrt(a);
        }

        /// <summary>
        /// 矢量矩阵相乘
        /// </summary>      
        public static Vector2d operator *(Matrax3d a, Vector2d b)
        {
            // Vectors carry no translation, so only the XY block (Element0, Element1, Element4,
            // Element5) is applied.
            return new Vector2d(b.X * a.Element0 + b.Y * a.Element4, b.X * a.Element1 + b.Y * a.Element5);
        }

        /// <summary>
        /// 点矩阵相乘
        /// </summary>   
        public static Point2d operator *(Matrax3d a, Point2d b)
        {
            // The point is taken with Z = 0, so the Element8 to Element10 column plays no part;
            // the translation terms are added once, whatever X and Y are.
            return new Point2d(b.X * a.Element0 + b.Y * a.Element4 + a.Element12 + a.Element3, b.X * a.Element1 + b.Y * a.Element5 + a.Element13 + a.Element7);
        }

        /// <summary>
        /// 点矩阵相乘
        /// </summary>   
        public static Point3d operator *(Matrax3d a, Point3d b)
        {
            // Each output coordinate is one row of the 3x3 block dotted with (X, Y, Z), plus that
            // row's translation. The bottom row is not read, so no perspective divide takes place.
            return new Point3d(b.X * a.Element0 + b.Y * a.Element4 + b.Z * a.Element8 + a.Element12,
                b.X * a.Element1 + b.Y * a.Element5 + b.Z * a.Element9 + a.Element13,
                b.X * a.Element2 + b.Y * a.Element6 + b.Z * a.Element10 + a.Element14);
        }

        /// <summary>
        /// 矢量矩阵相乘
        /// </summary>         
        public static Vector3d operator *(Matrax3d a, Vector3d b)
        {
            // Works like the point product without the translation column, so directions are
            // rotated and scaled but never moved.
            return new Vector3d(b.X * a.Element0 + b.Y * a.Element4 + b.Z * a.Element8,
                b.X * a.Element1 + b.Y * a.Element5 + b.Z * a.Element9,
                b.X * a.Element2 + b.Y * a.Element6 + b.Z * a.Element10);
        }

        public static Matrax3d operator *(Matrax3d a, Matrax3d b)
        {
            // Composes a after b: applying the result to a point equals applying b, then a. Only
            // the top three rows of each operand are read and the bottom row is set to (0, 0, 0,
            // 1), so Element3, Element7, Element11 and Element15 of either input are ignored. The
            // new translation is a's 3x3 block times b's translation, plus a's translation.
            return new Matrax3d(a.Element0 * b.Element0 + a.Element4 * b.Element1 + a.Element8 * b.Element2,
                a.Element0 * b.Element4 + a.Element4 * b.Element5 + a.Element8 * b.Element6,
                a.Element0 * b.Element8 + a.Element4 * b.Element9 + a.Element8 * b.Element10,
                a.Element0 * b.Element12 + a.Element4 * b.Element13 + a.Element8 * b.Element14 + a.Element12,
                a.Element1 * b.Element0 + a.Element5 * b.Element1 + a.Element9 * b.Element2,
                a.Element1 * b.Element4 + a.Element5 * b.Element5 + a.Element9 * b.Element6,
                a.Element1 * b.Element8 + a.Element5 * b.Element9 + a.Element9 * b.Element10,
                a.Element1 * b.Element12 + a.Element5 * b.Element13 + a.Element9 * b.Element14 + a.Element13,
                a.Element2 * b.Element0 + a.Element6 * b.Element1 + a.Element10 * b.Element2,
                a.Element2 * b.Element4 + a.Element6 * b.Element5 + a.Element10 * b.Element6,
                a.Element2 * b.Element8 + a.Element6 * b.Element9 + a.Element10 * b.Element10,
                a.Element2 * b.Element12 + a.Element6 * b.Element13 + a.Element10 * b.Element14 + a.Element14, 0, 0, 0, 1);
        }

        /// <summary>
        /// 位移矩阵
        /// </summary>
        public void Move(double x, double y, double z)
        {
            // Adds to the translation column directly, so the shift comes after the linear part,
            // in the outer frame. Because this is a struct, calling it on a copy leaves the
            // original unchanged.
            Element12 += x;
            Element13 += y;
            Element14 += z;
        }

        /// <summary>
        /// SetRotateX
        /// 由一下公式得到
        /// m00 m01 m02 m03
        /// m10 m11 m12 m13
        /// m20 m21 m22 m23
        /// m30 m31 m32 m33
        /// 转换为：
        /// m00 m04 m08 m12
        /// m01 m05 m09 m13
        /// m02 m06 m10 m14
        /// 041 m03 m07 m11 m15
        /// </summary>
        /// <param name="a"></param>
        public static Matrax3d CreateRotateX(double a)
        {
            // Angle a is in radians. The rows keep X fixed and turn Y toward Z; for example, a =
            // pi/2 maps (0, 1, 0) to (0, 0, 1).
            var c = Math.Cos(a);
            var s = Math.Sin(a);
            return new Matrax3d(1.0, 0.0, 0.0, 0.0,
                               0.0, c, -s, 0.0,
                               0.0, s, c, 0.0,
                               0.0, 0.0, 0.0, 1.0);
        }

        /// <summary>
        /// CreateRotateY
        /// 由一下公式得到
        /// m00 m01 m02 m03
        /// m10 m11 m12 m13
        /// m20 m21 m22 m23
        /// m30 m31 m32 m33
        /// 转换为：
        /// m00 m04 m08 m12
        /// m01 m05 m09 m13
        /// m02 m06 m10 m14
        /// 041 m03 m07 m11 m15
        /// </summary>
        public static Matrax3d CreateRotateY(double a)
        {
            // Keeps Y fixed; with a = pi/2 the rows map (0, 0, 1) to (1, 0, 0), because X picks up
            // +s times Z.
            var c = Math.Cos(a);
            var s = Math.Sin(a);
            return new Matrax3d(c, 0.0, s, 0.0,
                                0.0, 1.0, 0.0, 0.0,
                                -s, 0.0, c, 0.0,
                                0.0, 0.0, 0.0, 1.0);
        }

        /// <summary>
        /// CreateRotateZ
        /// 由一下公式得到
        /// m00 m01 m02 m03
        /// m10 m11 m12 m13
        /// m20 m21 m22 m23
        /// m30 m31 m32 m33
        /// 转换为：
        /// m00 m04 m08 m12
        /// m01 m05 m09 m13
        /// m02 m06 m10 m14
        /// 041 m03 m07 m11 m15
        /// </summary>
        /// <param name="a"></param>
        public static Matrax3d CreateRotateZ(double a)
        {
            // Keeps Z fixed; with a = pi/2 the rows map (1, 0, 0) to (0, 1, 0).
            var c = Math.Cos(a);
            var s = Math.Sin(a);
            return new Matrax3d(c, -s, 0.0, 0.0,
                                s, c, 0.0, 0.0,
                                0.0, 0.0, 1.0, 0.0,
                                0.0, 0.0, 0.0, 1.0);
        }

        /// <summary>
        /// 旋转矩阵
        /// </summary>
        /// <param name="n"></param>
        /// <param name="a"></param>
        public static Matrax3d CreateRotate(Vector3d n, double a)
        {
            // Rotates by angle a (radians) about an axis through the origin, normalizing the axis
            // first so its length does not matter. A zero axis normalizes to zero, which leaves
            // cos(a) on the diagonal and zeros elsewhere in the 3x3 block.
            var nm = n.Normal();
            var c = Math.Cos(a);
            var s = Math.Sin(a);
            var t = 1 - c;
            // Each diagonal entry is n_i n_i (1 - cos a) + cos a, and each off-diagonal entry is
            // n_i n_j (1 - cos a) plus or minus n_k sin a. With n = (0, 0, 1) this reduces exactly
            // to CreateRotateZ.
            return new Matrax3d(nm.X * nm.X * t + c, nm.X * nm.Y * t - nm.Z * s, nm.X * nm.Z * t + nm.Y * s, 0.0,
                                nm.Y * nm.X * t + nm.Z * s, nm.Y * nm.Y * t + c, nm.Y * nm.Z * t - nm.X * s, 0.0,
                                nm.Z * nm.X * t - nm.Y * s, nm.Z * nm.Y * t + nm.X * s, nm.Z * nm.Z * t + c, 0.0,
                                0.0, 0.0, 0.0, 1.0);
        }

        /// <summary>
        /// 位移矩阵
        /// </summary>
        public static Matrax3d CreateTranslated(Vector3d n)
        {
            // The vector fills the fourth column (Element12 to Element14). The 3x3 block stays the
            // identity, so vectors pass through unchanged and points are shifted by n.
            return new Matrax3d(1.0, 0.0, 0.0, n.X,
                                0.0, 1.0, 0.0, n.Y,
                                0.0, 0.0, 1.0, n.Z,
                                0.0, 0.0, 0.0, 1.0);
        }

        public static Matrax3d CreateScaled(double x, double y, double z, Point3d pt)
        {
            // Scales about pt rather than about the origin. The translation pt - s*pt keeps pt
            // fixed: x = 2 with pt.X = 3 gives a shift of -3, and 2*3 - 3 = 3.
            return new Matrax3d(x, 0.0, 0.0, pt.X - x * pt.X, 0.0, y, 0.0, pt.Y - y * pt.Y, 0.0, 0.0, z, pt.Z - z * pt.Z, 0.0, 0.0, 0.0, 1.0);
        }

        public static Matrax3d CreateScaled(double x, double y, double z)
        {
            // Scales about the origin; a zero factor collapses that axis and makes the 3x3 block
            // singular.
            return new Matrax3d(x, 0.0, 0.0, 0.0, 0.0, y, 0.0, 0.0, 0.0, 0.0, z, 0.0, 0.0, 0.0, 0.0, 1.0);
        }

        /// <summary>
        /// 旋转矩阵
        /// </summary>
        /// <param name="a"></param>
        public void RotatedMyX(double a)
        {
            // The rotation axis is the first row, (Element0, Element4, Element8), taken as a
            // vector.
            var v = new Vector3d(Element0, Element4, Element8);
            var m = CreateRotate(v, a);
            // Right-multiplying applies the rotation before this matrix. The product's bottom row
            // is (0, 0, 0, 1), so Element3, Element7 and Element11 become 0 and Element15 becomes
            // 1.
            var r = this * m;
            // All sixteen fields are copied back one by one, since the method replaces this
            // struct's contents in place.
            Element0 = r.Element0;
            Element1 = r.Element1;
            Element2 = r.Element2;
            Element3 = r.Element3;
            Element4 = r.Element4;
            Element5 = r.Element5;
            Element6 = r.Element6;
            Element7 = r.Element7;
            Element8 = r.Element8;
            Element9 = r.Element9;
            Element10 = r.Element10;
            Element11 = r.Element11;
            Element12 = r.Element12;
            Element13 = r.Element13;
            Element14 = r.Element14;
            Element15 = r.Element15;
        }

        /// <summary>
        /// 旋转矩阵
        /// </summary>
        /// <param name="a"></param>
        public void RotatedMyY(double a)
        {
            // Same steps as RotatedMyX, but the axis is the second row, (Element1, Element5,
            // Element9).
            var v = new Vector3d(Element1, Element5, Element9);
            var m = CreateRotate(v, a);
            var r = this * m;
            Element0 = r.Element0;
            Element1 = r.Element1;
            Element2 = r.Element2;
            Element3 = r.Element3;
            Element4 = r.Element4;
            Element5 = r.Element5;
            Element6 = r.Element6;
            Element7 = r.Element7;
            Element8 = r.Element8;
            Element9 = r.Element9;
            Element10 = r.Element10;
            Element11 = r.Element11;
            Element12 = r.Element12;
            Element13 = r.Element13;
            Element14 = r.Element14;
            Element15 = r.Element15;
        }

        /// <summary>
        /// X轴矢量
        /// </summary>   
        public Vector3d Xaxis()
        {
            // First column, the image of (1, 0, 0) under the linear part; it is not normalized, so
            // any scale shows up in its length.
            return new Vector3d(Element0, Element1, Element2);
        }

        /// <summary>
        /// Y轴矢量
        /// </summary>   
        public Vector3d GetYAxis()
        {
            // Second column, the image of (0, 1, 0) under the linear part, unnormalized.
            return new Vector3d(Element4, Element5, Element6);
        }

        /// <summary>
        /// Z轴矢量
        /// </summary>   
        public Vector3d Zaxis()
        {
            // Third column, the image of (0, 0, 1) under the linear part, unnormalized.
            return new Vector3d(Element8, Element9, Element10);
        }
    }
}
