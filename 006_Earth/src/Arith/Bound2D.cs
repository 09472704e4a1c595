/*
 * Keeps an axis-aligned rectangle as a minimum corner (X1, Y1) and a maximum corner (X2, Y2), and
 * treats it as empty whenever a minimum exceeds its maximum. A box is built from points, or
 * started from Infinity and grown point by point with Add. It answers containment, overlap, size,
 * centre and corner queries, and the operators shift or scale a copy.
 */
namespace Earth.Arith
{
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing.Drawing2D;
using System.Runtime.CompilerServices;


public struct Bound2D
{
	/// <summary>
	/// Nothing keeps X1 &lt;= X2 or Y1 &lt;= Y2; IsEmpty reports when they are out of order.
	/// </summary>
	public double X1;
	public double Y1;
	public double X2;
	public double Y2;

	[MethodImpl( MethodImplOptions.NoInlining )]
	public static Bound2D Infinity()
	{
		Bound2D b = new Bound2D();

		// Inverted extremes make the box empty, and the first Add then sets all four coordinates
		// to that point.
		b.X1 = b.Y1 = Double.MaxValue;
		b.X2 = b.Y2 = Double.MinValue;
		return b;
	}

	[MethodImpl( MethodImplOptions.NoInlining )]
	private Bound2D( double x1, double y1, double x2, double y2 )
	{
		// Stores the values as given without ordering them; only the operators use this
		// constructor.
		X1 = x1;
		Y1 = y1;
		X2 = x2;
		Y2 = y2;
	}

	[MethodImpl( MethodImplOptions.NoInlining )]
	public Bound2D( Point2D pt )
	{
		X1 = X2 = pt.X;
		Y1 = Y2 = pt.Y;
	}

	[MethodImpl( MethodImplOptions.NoInlining )]
	public Bound2D( Point2D spt, Point2D ept )
	{
		// Min and max let the two points be any pair of opposite corners.
		X1 = Math.Min( spt.X, ept.X );
		Y1 = Math.Min( spt.Y, ept.Y );
		X2 = Math.Max( spt.X, ept.X );
		Y2 = Math.Max( spt.Y, ept.Y );
	}

	[MethodImpl( MethodImplOptions.NoInlining )]
	public Bound2D( IList<Point2D> pts )
	{
		// The list needs at least one point: the first seeds a zero-size box that Add then widens.
		X1 = X2 = pts[0].X;
		Y1 = Y2 = pts[0].Y;
		for ( int i = 1; i < pts.Count; i++ )
			Add( pts[i] );
	}

	/// <summary>
	/// 是否空区域
	/// </summary>
	public bool IsEmpty
	{
		[MethodImpl( MethodImplOptions.NoInlining )]
		get
		{
			// A default box of all zeros is not empty; it is a single point at the origin.
			return X1 > X2 || Y1 > Y2;
		}
	}

	/// <summary>
	/// 扩展box
	/// </summary>
	[MethodImpl( MethodImplOptions.NoInlining )]
	public Bound2D Expand( double xlen, double ylen )
	{
		Bound2D b = new Bound2D();
		// An empty source is not expanded and yields the default all-zero box.
		if ( !IsEmpty ) {
			b.X1 = X1 - xlen;
			b.Y1 = Y1 - ylen;
			b.X2 = X2 + xlen;
			b.Y2 = Y2 + ylen;
		}
		return b;
	}

	[MethodImpl( MethodImplOptions.NoInlining )]
	public bool Contains( Point2D pt )
	{
		if ( IsEmpty )
			return false;

		// Points on an edge count as inside.
		if ( pt.X >= X1 && pt.X <= X2 &&
			 pt.Y >= Y1 && pt.Y <= Y2 )
			return true;

		return false;
	}

	[MethodImpl( MethodImplOptions.NoInlining )]
	public void Add( Point2D pt )
	{
		// Each axis widens on its own, and a point already inside changes nothing.
		if ( pt.X < X1 ) X1 = pt.X;
		if ( pt.X > X2 ) X2 = pt.X;
		if ( pt.Y < Y1 ) Y1 = pt.Y;
		if ( pt.Y > Y2 ) Y2 = pt.Y;
	}

	public double Width {
		[MethodImpl( MethodImplOptions.NoInlining )]
		get {
			if ( IsEmpty ) return 0;
			return X2 - X1;
		}
	}
	public double Height {
		[MethodImpl( MethodImplOptions.NoInlining )]
		get {
			if ( IsEmpty ) return 0;
			return Y2 - Y1;
		}
	}

	public Point2D Point1 {
		[MethodImpl( MethodImplOptions.NoInlining )]
		get { return new Point2D( X1, Y1 ); }
	}

	public Point2D Point2 {
		[MethodImpl( MethodImplOptions.NoInlining )]
		get { return new Point2D( X2, Y2 ); }
	}

	public Point2D MPoint {
		[MethodImpl( MethodImplOptions.NoInlining )]
		get {
			// An empty box has no centre, so a default-constructed point is returned.
			if ( IsEmpty )
				return new Point2D();

			return new Point2D( 
				X1 + ( X2 - X1 ) / 2, 
				Y1 + ( Y2 - Y1 ) / 2 );
		}
	}
	
	/// <summary>
	/// 0 1
	/// 
	/// 3 2
	/// </summary>
	public Point2D this[int i]
	{
		[MethodImpl( MethodImplOptions.NoInlining )]
		get {
			while ( i > 3 ) i -= 4;
			while ( i < 0 ) i += 4;

			// Corners run clockwise from (X1, Y1): 1 is (X2, Y1), 2 is (X2, Y2), 3 is (X1, Y2);
			// index 5 wraps to 1 and -1 to 3.
			double x = ( i == 0 || i == 3 ) ? X1 : X2;
			double y = ( i < 2 ) ? Y1 : Y2;

			return new Point2D( x, y );
		}
	}

	/// <summary>
	/// 0 : not intersects
	/// 1 : contained
	/// 2 : intersects
	/// </summary>
	[MethodImpl( MethodImplOptions.NoInlining )]
	public int IntersectsWith( Bound2D box )
	{
		if ( IsEmpty )
			return 0;

		// The overlap on each axis runs from the larger minimum to the smaller maximum; equal ends
		// mean touching edges, which still count.
		if ( Math.Max( X1, box.X1 ) > Math.Min( X2, box.X2 ) )
			return 0;

		if ( Math.Max( Y1, box.Y1 ) > Math.Min( Y2, box.Y2 ) )
			return 0;

		// Only a box lying wholly inside this one gives 1, so if this box lies inside the argument
		// the result is 2.
		if ( box.X1 >= X1 && box.X2 <= X2 &&
			 box.Y1 >= Y1 && box.Y2 <= Y2 ) {
			return 1;
		}

		return 2;
	}

	[MethodImpl( MethodImplOptions.NoInlining )]
	public static Bound2D operator +( Bound2D b, Vector2D v )
	{
		return new Bound2D( 
			b.X1 + v.X, b.Y1 + v.Y,
			b.X2 + v.X, b.Y2 + v.Y );
	}

	[MethodImpl( MethodImplOptions.NoInlining )]
	public static Bound2D operator -( Bound2D b, Vector2D v )
	{
		return new Bound2D( 
			b.X1 - v.X, b.Y1 - v.Y,
			b.X2 - v.X, b.Y2 - v.Y );
	}

	[MethodImpl( MethodImplOptions.NoInlining )]
	public static Bound2D operator *( Bound2D b, double z )
	{
		// The corners are not reordered, so a negative factor leaves X1 above X2 and the result
		// reports IsEmpty.
		return new Bound2D(
			b.X1 * z, b.Y1 * z,
			b.X2 * z, b.Y2 * z );
	}
}

}
