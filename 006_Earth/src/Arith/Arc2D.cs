/*
 * Describes a circular arc by centre, radius and start and end angles in radians, swept in the
 * direction of increasing angle, and builds one from two end points and a bulge, the tangent of a
 * quarter of the swept angle. The helpers that measure the sweep or the midpoint unwrap the end
 * angle past the start angle by whole turns first.
 */
using System;

namespace Earth.Arith
{
	public struct Arc2D
	{
		public Point2D Center;
		public double Radius;
		public double SAngle;
		public double EAngle;

		public Arc2D( Point2D cpt, double r, double sa, double ea)
		{
			this.Center = cpt;
			this.Radius = r; 
			this.SAngle = sa;
			this.EAngle = ea;
		}

		public Arc2D( Point2D sp, Point2D ep, double bulge)
		{
			// A negative bulge is handled as the positive case walked from the other end point.
			if(bulge < 0)
			{
				// clockwise: swap the end points
				MathUtil.Swap<Point2D>(ref sp,ref ep);
				bulge = -bulge;
			}
			
			Vector2D ctsp = (ep - sp) * 0.5;
			Vector2D stsp = (-ctsp.R90) * bulge;
			
			Vector2D vta = (ctsp + stsp)*0.5;
			Vector2D vtb = vta.R90 / bulge;
			
			Vector2D vt = vta + vtb;
			
			this.Center = sp + vt;
			this.Radius = vt.GetLength();
			
			this.SAngle = (sp - this.Center).GetAngle();
			
			this.EAngle = (ep - this.Center).GetAngle();			
		}

		
		/// <summary>
		/// The end angle is unwrapped by whole turns past the start: start 5 and end 1 give 7.283,
		/// a sweep of about 2.283.
		/// </summary>
		public double TotalAngle
		{
			get
			{
				double dt_ea = this.EAngle;
				while(dt_ea < this.SAngle)
					dt_ea += MathUtil.PI2;
				return dt_ea - this.SAngle;
			}
		}
		
		public bool ContainsAngle(double angle)
		{
			return this.ContainsAngle(angle, 8.88178419700125e-16);
		}
		
		public bool ContainsAngle(double angle, double precision)
		{
			angle = MathUtil.NormalizeAngleTwoPi(angle);
			
			double sa = MathUtil.NormalizeAngleTwoPi(this.SAngle);
			double ea = MathUtil.NormalizeAngleTwoPi(this.EAngle);
			
			// When the normalized start exceeds the end, the arc crosses angle 0 and two ranges
			// are tested: start 5.5 and end 0.5 accept both 6.0 and 0.2.
			if(sa <= ea)
			{
				return angle >= sa - precision && angle <= ea + precision;
			}
			else
			{
				return (angle >= 0 && angle <= ea + precision) || 
					(angle >= sa - precision && angle <= MathUtil.PI2);
			}
		}
		
		
		public Point2D GetPointAtAngle(double angle)
		{
			return new Point2D(this.Center.X + this.Radius * Math.Cos(angle), 
			                   this.Center.Y + this.Radius * Math.Sin(angle));
		}
		
		public Point2D StartPoint
		{
			get
			{
				return this.GetPointAtAngle(this.SAngle);
			}
		}
		
		public Point2D EndPoint
		{
			get
			{
				return this.GetPointAtAngle(this.EAngle);
			}
		}
		
		public Point2D MidPoint
		{
			get
			{
				double dt_ea = this.EAngle;
				while(dt_ea < this.SAngle)
					dt_ea += MathUtil.PI2;
				double angle = this.SAngle + (dt_ea - this.SAngle)/2;
				return this.GetPointAtAngle(angle);
			}
		}
		
		public double GetBulge()
		{
			// A half circle sweeps π, which gives tan(π/4) = 1.
			return  Math.Tan(TotalAngle / 4);
		}
	}
}
