using System;
using System.Collections.Generic;

namespace Earth.Arith
{
	public struct Point2D
	{
		public double X;
		public double Y;

		public Point2D(double x, double y)
		{
			X = x;
			Y = y;
		}

		public static Vector2D operator -(Point2D a, Point2D b) { return new Vector2D(a.X - b.X, a.Y - b.Y); }
		public static Point2D operator +(Point2D p, Vector2D v) { return new Point2D(p.X + v.X, p.Y + v.Y); }
		public static Point2D operator -(Point2D p, Vector2D v) { return new Point2D(p.X - v.X, p.Y - v.Y); }

		/// <summary>
		/// True when the two points lie no farther apart than tol.
		/// </summary>
		public bool Equals(Point2D p, double tol)
		{
			return (this - p).GetLength() <= tol;
		}

		/// <summary>
		/// Sorts the items by the position of their point along dir, measured from origin.
		/// </summary>
		public static void Sort<T>(List<T> list, Func<T, Point2D> pt, Point2D origin, Vector2D dir)
		{
			Utility.Sort(list, (a, b) => dir * (pt(a) - origin) > dir * (pt(b) - origin));
		}

		/// <summary>
		/// The items' points, each dropped when it lies within tol of an earlier kept one.
		/// </summary>
		public static Point2D[] Distinct<T>(List<T> list, Func<T, Point2D> pt, double tol)
		{
			return Utility.Distinct(list.ConvertAll(u => pt(u)), (a, b) => a.Equals(b, tol));
		}
	}
}
