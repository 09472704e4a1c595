/*
 * Holds small numeric helpers: radian and degree conversion by fixed factors, a Visual Basic style
 * leading-number parse, a value swap, angle wrapping into the range 0 to 2π, and a sign test with
 * a tolerance band.
 */
namespace Earth.Arith
{
using System;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic;

public static class MathUtil
{
	public static readonly double PI2 = 2.0 * Math.PI;

	[MethodImpl( MethodImplOptions.NoInlining )]
	public static double TODU( double angle )
	{
		return angle * ( 180.0 / Math.PI );
	}

	[MethodImpl( MethodImplOptions.NoInlining )]
	public static double TOHU( double angle )
	{
		return angle * ( Math.PI / 180.0 );
	}

	[MethodImpl( MethodImplOptions.NoInlining )]
	public static double Val( string v )
	{
		// Reads the leading number of the string and returns 0 when there is none.
		return Conversion.Val( v );
	}

	[MethodImpl( MethodImplOptions.NoInlining )]
	public static void Swap<T>( ref T a, ref T b )
	{
		T c = a;
		a = b;
		b = c;
	}

	[MethodImpl( MethodImplOptions.NoInlining )]
	public static double NormalizeAngleTwoPi( double angle )
	{
		double ret = angle;

		// Subtracting whole turns wraps the angle: -π/2 gives 3π/2 and 5π gives π, while exactly
		// 2π stays 2π.
		if ( ret < 0.0 )
			ret -= PI2 * Math.Floor( ret / PI2 );
		else if ( ret > PI2 )
			ret -= PI2 * Math.Floor( ret / PI2 );

		return ret;
	}


	[MethodImpl( MethodImplOptions.NoInlining )]
	public static int ThreeState( double a, double w )
	{
		// Values strictly inside (-w, w) count as zero; a equal to w gives 1, and with w <= 0 the
		// result is never 0.
		if ( a < w && a > -w )
			return 0;

		else if ( a > 0.0 )
			return 1;
		else
			return -1;
	}
}

}
