using System;

namespace Earth.Arith
{
	/// <summary>
	/// Plane transform in homogeneous form: the 2x2 part and the offset.
	/// </summary>
	public struct Matrix3D
	{
		public double M11, M12, M21, M22, OffsetX, OffsetY;

		/// <summary>
		/// Counterclockwise turn about the origin, angle in radians.
		/// </summary>
		public static Matrix3D Rotation(double angle)
		{
			double c = Math.Cos(angle), s = Math.Sin(angle);
			return new Matrix3D { M11 = c, M12 = -s, M21 = s, M22 = c };
		}

		public Point2D Transform(Point2D p)
		{
			return new Point2D(M11 * p.X + M12 * p.Y + OffsetX, M21 * p.X + M22 * p.Y + OffsetY);
		}
	}
}
