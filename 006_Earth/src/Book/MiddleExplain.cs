/*
 * Gathers points that each carry a value B, along with lengths and joints, and GetData normalises
 * the points before writing everything into a Hashtable. ZPoint shifts the points to the origin,
 * rotates them by the direction of the edge whose line spans them widest, shifts them again and
 * mirrors Y.
 */
namespace Earth.Book
{
	using Earth;
	using Earth.Arith;
	using Earth.Steel;
	using System;
	using System.Drawing;
	using System.Security.Permissions;
	using System.Collections.Generic;
	using System.Linq;
	using System.Runtime.CompilerServices;

	internal class MiddleExplain
	{
		private List<MiddleExplain.Point> Points;

		private List<LENGTH> Lengths;

		private List<string> Jtous;

		private List<int> Jlens;

		[MethodImpl(MethodImplOptions.NoInlining)]
		public void AddLength(LENGTH len)
		{
			this.Lengths.Add(len);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public void AddJentou(string typ, int len)
		{
			// Jtous and Jlens are filled together, so the same index gives a joint's type and its
			// length.
			this.Jtous.Add(typ);
			this.Jlens.Add(len);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public void AddPoint(double x, double y, double t)
		{
			this.Points.Add(new MiddleExplain.Point(x, y, t));
		}

		/// <summary>
		/// Adds the normalised points (X, Y, B in turn), the lengths and the joints under their
		/// member names; empty lists are left out.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public void GetData(System.Collections.Hashtable n)
		{
			// ZPoint rewrites Points in place, so a second call normalises points that are already
			// normalised; Hashtable.Add also throws if the table already holds these keys.
			this.ZPoint();
			if (this.Points.Count > 0)
				n.Add("Points", this.Points.SelectMany(p => new[] { p.PT.X, p.PT.Y, p.B }).ToArray());
			if (this.Lengths.Count > 0)
				n.Add("Lengths", this.Lengths.Select(l => l.ToString()).ToArray());
			if (this.Jtous.Count > 0)
			{
				n.Add("Jtous", this.Jtous.ToArray());
				n.Add("Jlens", this.Jlens.ToArray());
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void ZPoint()
		{
			// With fewer than two points nothing changes, not even the Y flip.
			if (this.Points.Count < 2)
			{
				return;
			}
			Bound2D bound2D = new Bound2D(this.Points[0].PT);
			for (int i = 1; i < this.Points.Count; i++)
			{
				bound2D.Add(this.Points[i].PT);
			}
			// Shift by the bound's X1, Y1 corner.
			Vector2D offset = new Vector2D(bound2D.X1, bound2D.Y1);
			for (int i = 0; i < this.Points.Count; i++)
			{
				this.Points[i] = this.Points[i] - offset;
			}
			double maxSpan = 0.0;
			double minProjection = 0.0;
			double maxProjection = 0.0;
			Vector2D axis = default(Vector2D);
			// Each edge from point k to k+1 is tried as an axis; the spread of all points'
			// projections along it, taken relative to point 0, is its span, and the widest span
			// wins, with ties kept at the earliest edge.
			for (int k = 0; k < this.Points.Count - 1; k++)
			{
				// Both limits start at 0 because point 0 projects to 0 and the inner loop skips
				// it; projections from -1 to 4 give a span of 5.
				double zero = 0.0;
				maxProjection = zero;
				minProjection = zero;
				Vector2D edge = this.Points[k + 1].PT - this.Points[k].PT;
				Vector2D direction = edge.GetNormalize();
				for (int l = 1; l < this.Points.Count; l++)
				{
					double projection = direction * (this.Points[l].PT - this.Points[0].PT);
					minProjection = Math.Min(minProjection, projection);
					maxProjection = Math.Max(maxProjection, projection);
				}
				double span = maxProjection - minProjection;
				if (k == 0 || maxSpan < span)
				{
					maxSpan = span;
					axis = direction;
				}
			}
			axis = axis.Reading();
			double angle = axis.GetAngle();
			// An angle of exactly 0 skips the rotation and the second shift.
			if (angle != 0.0)
			{
				Matrix3D matrix3D = Matrix3D.Rotation(-angle);
				for (int r = 0; r < this.Points.Count; r++)
				{
					Point2D point2D = matrix3D.Transform(this.Points[r].PT);
					if (r == 0)
					{
						// The bound is rebuilt from the rotated points so the second shift uses
						// their new extent.
						bound2D = new Bound2D(point2D);
					}
					else
					{
						bound2D.Add(point2D);
					}
					this.Points[r] = new MiddleExplain.Point(point2D, this.Points[r].B);
				}
				offset = new Vector2D(bound2D.X1, bound2D.Y1);
				for (int t = 0; t < this.Points.Count; t++)
				{
					this.Points[t] = this.Points[t] - offset;
				}
			}
			for (int u = 0; u < this.Points.Count; u++)
			{
				// Negates Y for every point as the last step.
				this.Points[u] = this.Points[u].Fan();
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public MiddleExplain()
		{
			eubSsbdK97gmqXthiQ.eUc9bjVI2hakELayvm.mxikRfZzCsitX();
			this.Points = new List<MiddleExplain.Point>(8);
			this.Lengths = new List<LENGTH>(8);
			this.Jtous = new List<string>(8);
			this.Jlens = new List<int>(8);
		}

		private struct Point
		{
			public Point2D PT;

			public double B;

			[MethodImpl(MethodImplOptions.NoInlining)]
			public Point(double x, double y, double b)
			{
				eubSsbdK97gmqXthiQ.eUc9bjVI2hakELayvm.mxikRfZzCsitX();
				this.PT = new Point2D(x, y);
				this.B = b;
			}

			[MethodImpl(MethodImplOptions.NoInlining)]
			public Point(Point2D pt, double b)
			{
				eubSsbdK97gmqXthiQ.eUc9bjVI2hakELayvm.mxikRfZzCsitX();
				this.PT = pt;
				this.B = b;
			}

			[MethodImpl(MethodImplOptions.NoInlining)]
			public static MiddleExplain.Point operator -(MiddleExplain.Point p, Vector2D v)
			{
				return new MiddleExplain.Point(p.PT - v, p.B);
			}

			[MethodImpl(MethodImplOptions.NoInlining)]
			public MiddleExplain.Point Fan()
			{
				// Mirrors across the X axis and keeps B.
				return new MiddleExplain.Point(this.PT.X, -this.PT.Y, this.B);
			}
		}
	}
}
