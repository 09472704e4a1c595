/*
 * Tests that 3D transform matrices land points and vectors where hand calculation says, that
 * composition applies the right operand first, and that a hand-built inverse undoes a transform. A
 * second class writes bytes to SnowMemoryStream, reads them back across its end, and checks its
 * two string encodings.
 */
using System;
using Snow;
using Xunit;

namespace Snow.Tests
{
    public class Matrax3dTests
    {
        /// <summary>
        /// Nine decimal places cover the rounding from cos/sin of pi/2.
        /// </summary>
        static void Near(Point3d e, Point3d a)
        {
            Assert.Equal(e.X, a.X, 9);
            Assert.Equal(e.Y, a.Y, 9);
            Assert.Equal(e.Z, a.Z, 9);
        }

        [Fact]
        public void MoveRotateScaleLandWhereTheyMust()
        {
            var p = new Point3d(1, 2, 3);
            Near(new Point3d(11, 2, 3), Matrax3d.CreateTranslated(new Vector3d(10, 0, 0)) * p);
            // A 90° turn about Z maps (x,y) to (-y,x), so (1,2,3) becomes (-2,1,3).
            Near(new Point3d(-2, 1, 3), Matrax3d.CreateRotateZ(Math.PI / 2) * p);
            Near(new Point3d(-2, 1, 3), Matrax3d.CreateRotate(Vector3d.ZAxis, Math.PI / 2) * p);
            // Scaling by 2 about (1,1,1): (1,1,1) + 2 * (0,1,2) = (1,3,5).
            Near(new Point3d(1, 3, 5), Matrax3d.CreateScaled(2, 2, 2, new Point3d(1, 1, 1)) * p);
            // a*b applies b first: rotate, then move.
            var m = Matrax3d.CreateTranslated(new Vector3d(10, 0, 0)) * Matrax3d.CreateRotateZ(Math.PI / 2);
            // Rotating gives (-2,1,3), and moving +10 in x then gives (8,1,3).
            Near(new Point3d(8, 1, 3), m * p);
            // vectors ignore the translation
            var v = m * new Vector3d(1, 0, 0);
            Assert.Equal(0, v.X, 9);
            Assert.Equal(1, v.Y, 9);
        }

        [Fact]
        public void InverseUndoesTheTransform()
        {
            var p = new Point3d(4, -7, 2);
            var m = Matrax3d.CreateTranslated(new Vector3d(3, 5, 0)) * Matrax3d.CreateRotateZ(0.7);
            // The inverse reverses the order and negates each step.
            var inv = Matrax3d.CreateRotateZ(-0.7) * Matrax3d.CreateTranslated(new Vector3d(-3, -5, 0));
            Near(p, inv * (m * p));
            // Transforming a Point2d by a Matrax3d and back returns the original x and y.
            var q = (m * new Point2d(4, -7)).Transform(inv);
            Assert.Equal(4, q.X, 9);
            Assert.Equal(-7, q.Y, 9);
            // TAngle adds the matrix's 0.7 rotation to the given angle.
            Assert.Equal(0.7 + 0.2, m.TAngle(0.2), 9);
        }

        [Fact]
        public void ParallelVectorsMeetAtZeroOrPi()
        {
            var v = new Vector3d(1, 1, 1);
            // Exact 0 and pi with no tolerance, for parallel and opposite vectors.
            Assert.Equal(0, v.Angle(new Vector3d(2, 2, 2)));
            Assert.Equal(Math.PI, v.Angle(new Vector3d(-2, -2, -2)));
        }
    }

    public class SnowMemoryStreamTests
    {
        [Fact]
        public void BytesAndEncodingsRoundTrip()
        {
            var s = new SnowMemoryStream();
            var data = new byte[300];
            for (int i = 0; i < data.Length; i++) data[i] = (byte)(i * 7);
            // Block writes are split around a single WriteByte, giving 5 + 1 + 295 = 301 bytes.
            s.Write(data, 0, 5);
            s.WriteByte(42);
            s.Write(data, 5, 295);
            Assert.Equal(301, s.Length);

            var r = new SnowMemoryStream(s.ToArray());
            var back = new byte[5];
            Assert.Equal(5, r.Read(back, 0, 5));
            Assert.Equal(42, r.ReadByte());
            var rest = new byte[400];
            // Asking for 400 returns only the 295 left; after that ReadByte gives -1 at the end.
            Assert.Equal(295, r.Read(rest, 0, 400));
            Assert.Equal(-1, r.ReadByte());
            Assert.Equal(data[299], rest[294]);

            // DataString is the Base64 of ToArray().
            Assert.Equal(s.ToArray(), Convert.FromBase64String(s.DataString()));
            var two = s.DataString2();
            // DataString2 gives one char per byte, each offset by 21000: the byte 42 at index 5
            // becomes 21042.
            Assert.Equal(301, two.Length);
            Assert.Equal(42 + 21000, two[5]);
            Assert.Equal("", new SnowMemoryStream().DataString());
        }
    }
}
