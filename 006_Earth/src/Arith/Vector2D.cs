using System;

namespace Earth.Arith
{
	public struct Vector2D
	{
		public double X;
		public double Y;

		public Vector2D(double x, double y)
		{
			X = x;
			Y = y;
		}

		/// <summary>
		/// The vector turned a quarter turn counterclockwise.
		/// </summary>
		public Vector2D R90 { get { return new Vector2D(-Y, X); } }

		public double GetLength() { return Math.Sqrt(X * X + Y * Y); }

		public Vector2D GetNormalize()
		{
			double l = GetLength();
			return l == 0 ? this : this / l;
		}

		/// <summary>
		/// Angle from the X axis, in radians from 0 up to 2π.
		/// </summary>
		public double GetAngle() { return MathUtil.NormalizeAngleTwoPi(Math.Atan2(Y, X)); }

		/// <summary>
		/// True when text laid along the vector would read upside down: it points left, or
		/// straight down.
		/// </summary>
		public bool isReading() { return X < -1e-10 || (Math.Abs(X) <= 1e-10 && Y < 0); }

		/// <summary>
		/// The vector turned, where needed, to the direction text reads along.
		/// </summary>
		public Vector2D Reading() { return isReading() ? -this : this; }

		/// <summary>
		/// Side of v relative to this direction: 1 left, -1 right, 0 on the axis.
		/// </summary>
		public int Fang(Vector2D v) { return MathUtil.ThreeState(R90 * v, 1e-08); }

		public static Vector2D operator -(Vector2D v) { return new Vector2D(-v.X, -v.Y); }
		public static Vector2D operator +(Vector2D a, Vector2D b) { return new Vector2D(a.X + b.X, a.Y + b.Y); }
		public static Vector2D operator *(Vector2D v, double d) { return new Vector2D(v.X * d, v.Y * d); }
		public static Vector2D operator /(Vector2D v, double d) { return new Vector2D(v.X / d, v.Y / d); }
		public static double operator *(Vector2D a, Vector2D b) { return a.X * b.X + a.Y * b.Y; }
	}
}
