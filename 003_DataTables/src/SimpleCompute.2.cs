using System;
using System.Windows.Forms;
using qAu11ncqB4T8O9KPkm = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm;

namespace DataTables
{
	public partial class SimpleCompute : Form
	{
		#region 初始化

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public SimpleCompute( System.Windows.Forms.DataGridView dgv )
		{
			WWIwYc1zhHUONAc7poy();
			Rm7blKcD1 = null;
			VVaaFTHTUm = new Publics.Methods();
			sG9aOdV96M = false;
			Nc2arWd9Qg = null;
			dfY3dykfl();
			Nw8aHb7YI7 = dgv;
		}

		#endregion

		#region 各种方法

		/// <summary>
		/// 关闭时保存设置
		/// </summary>
		private void SimpleCompute_FormClosing( object e, FormClosingEventArgs f )
		{
			string[] szvals = new string[5];

			// The slot positions, not the order of these assignments, set the stored layout: slot
			// 2 is filled last but is saved between slots 1 and 3.
			szvals[0] = (string)RGFCiGIJZR4YElaLqR8( NSLO8CbAy );
			szvals[1] = (string)RGFCiGIJZR4YElaLqR8( zZqeOBenH );
			szvals[3] = (string)RGFCiGIJZR4YElaLqR8( w7aR2vXyY );
			szvals[4] = (string)RGFCiGIJZR4YElaLqR8( gwraKvB4EI );
			szvals[2] = (string)RGFCiGIJZR4YElaLqR8( WJSKEiPdX );


			sNThiTIsTvMcoUaoQul( mxb, ImU3UOIX49U4GWB0lo8( Publics.EssInfo.szPath, qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3400 ) ), szvals );
		}

		private void WidthStyle_Changed( object e, EventArgs f )
		{
			if ( qAu11ncqB4T8O9KPkm.Ha53oSVSqV( 24 ) )
			{
				return;
			}
			if ( !NQMr2uId8NJHqNjPAJe( RGFCiGIJZR4YElaLqR8( WaQahnithv ), "" ) )
			{
				return;
			}

			if ( nG07ssIC11GJPqlip5L( RGFCiGIJZR4YElaLqR8( ln5aaA7ihD ), qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3436 ) ) )
			{
				// The first field gets the entry scaled by 1.5 before uP3xgGI82pJ1FkVTleQ is
				// applied, so 20 becomes 30. The second field then copies it.
				JEo4Jd1CZg9qsmaq6fS( gZAaIwEVNS, ( uP3xgGI82pJ1FkVTleQ( tOH9GfIrdYc49CCdjw5( RGFCiGIJZR4YElaLqR8( WaQahnithv ) )*1.5 ) ).ToString() );
				JEo4Jd1CZg9qsmaq6fS( NUWa3RksmQ, RGFCiGIJZR4YElaLqR8( gZAaIwEVNS ) );
			}
			else if ( nG07ssIC11GJPqlip5L( RGFCiGIJZR4YElaLqR8( ln5aaA7ihD ), qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3450 ) ) )
			{
				JEo4Jd1CZg9qsmaq6fS( gZAaIwEVNS, ( tOH9GfIrdYc49CCdjw5( RGFCiGIJZR4YElaLqR8( WaQahnithv ) ) * 2 ).ToString() );
				JEo4Jd1CZg9qsmaq6fS( NUWa3RksmQ, RGFCiGIJZR4YElaLqR8( gZAaIwEVNS ) );
			}
			else if ( nG07ssIC11GJPqlip5L( RGFCiGIJZR4YElaLqR8( ln5aaA7ihD ), qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3460 ) ) )
			{
				// This choice clears the entry and both derived fields instead of computing them.
				JEo4Jd1CZg9qsmaq6fS( WaQahnithv, "" );
				JEo4Jd1CZg9qsmaq6fS( gZAaIwEVNS, "" );
				JEo4Jd1CZg9qsmaq6fS( NUWa3RksmQ, "" );
			}

		}

		/// <summary>
		/// 设置--一列宽度值改变判断
		/// </summary>
		private void ColWidth_Changed( object e, EventArgs f )
		{
			if ( !qAu11ncqB4T8O9KPkm.Ha53oSVSqV( 28 ) )
			{
				return;
			}
			if ( tmMHxmID3KJW4IdVOuE( WaQahnithv ) <= 1 )
			{
				return;
			}

			if ( nG07ssIC11GJPqlip5L( RGFCiGIJZR4YElaLqR8( ln5aaA7ihD ), qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3470 ) ) )
			{
				// The scaling rule is the same as in WidthStyle_Changed: 1.5 times for this choice
				// and 2 times for the next.
				JEo4Jd1CZg9qsmaq6fS( gZAaIwEVNS, ( uP3xgGI82pJ1FkVTleQ( tOH9GfIrdYc49CCdjw5( RGFCiGIJZR4YElaLqR8( WaQahnithv ) )*1.5 ) ).ToString() );
				JEo4Jd1CZg9qsmaq6fS( NUWa3RksmQ, RGFCiGIJZR4YElaLqR8( gZAaIwEVNS ) );
			}
			else if ( nG07ssIC11GJPqlip5L( RGFCiGIJZR4YElaLqR8( ln5aaA7ihD ), qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3484 ) ) )
			{
				JEo4Jd1CZg9qsmaq6fS( gZAaIwEVNS, ( tOH9GfIrdYc49CCdjw5( RGFCiGIJZR4YElaLqR8( WaQahnithv ) ) * 2 ).ToString() );
				JEo4Jd1CZg9qsmaq6fS( NUWa3RksmQ, RGFCiGIJZR4YElaLqR8( gZAaIwEVNS ) );
			}
		}

		/// <summary>
		/// 单击---更新下方计算值
		/// </summary>
		private void Update_Click( object e, EventArgs f )
		{
			int g;
			int m;
			int n;
			int o;
			int p;
			string[] r;
			bool s;

			if ( !qAu11ncqB4T8O9KPkm.Ha53oSVSqV( 32 ) )
			{
				return;
			}

			g = 0;
			m = 0;

			// Both entries must be filled before anything is parsed. Otherwise a message is shown
			// and nothing changes.
			s = !nG07ssIC11GJPqlip5L( RGFCiGIJZR4YElaLqR8( i6Bajyoj60 ), "" ) && !nG07ssIC11GJPqlip5L( RGFCiGIJZR4YElaLqR8( cZJaT9fZnh ), "" );
			if ( !s )
			{
				kCFPyNI97ysyso4jDcA( qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3494 ), qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3522 ), MessageBoxButtons.OK, MessageBoxIcon.Asterisk );
				return;
			}

			// A single value sets g and leaves m at 0. "a/b" sets g and m, and any parts after the
			// second are ignored.
			r = (string[])HtI7kDIEqAysYmMkDmn( RGFCiGIJZR4YElaLqR8( i6Bajyoj60 ), new char[] { '/' } );
			s = r.Length <= 1;
			if ( s )
			{
				g = tOH9GfIrdYc49CCdjw5( RGFCiGIJZR4YElaLqR8( i6Bajyoj60 ) );
			}
			else
			{
				s = !nG07ssIC11GJPqlip5L( RGFCiGIJZR4YElaLqR8( gZAaIwEVNS ), "" ) && !nG07ssIC11GJPqlip5L( RGFCiGIJZR4YElaLqR8( NUWa3RksmQ ), "" );
				if ( !s )
				{
					kCFPyNI97ysyso4jDcA( qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3534 ), qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3562 ), MessageBoxButtons.OK, MessageBoxIcon.Asterisk );
					return;
				}

				g = tOH9GfIrdYc49CCdjw5( r[0] );
				m = tOH9GfIrdYc49CCdjw5( r[1] );
			}

			// With a single value m stays 0, so only g ≥ 50 is checked.
			s = g >= 50 && m <= 500;
			if ( !s )
			{
				kCFPyNI97ysyso4jDcA( qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3574 ), qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3596 ), MessageBoxButtons.OK, MessageBoxIcon.Asterisk );
				return;
			}

			p = RUBmOYIKpPckBm2LQQl( mxb, RGFCiGIJZR4YElaLqR8( IB5aJdVF1q ) );
			s = r.Length <= 1;
			if ( s )
			{
				// With total 1100 and g 50, (1100 − 100) / 50 + 1 = 21, before gssrsz and p are
				// added.
				JEo4Jd1CZg9qsmaq6fS( EnlalE7ADi, sVvuG9I09ZpUXrnB4vK( (object)( uP3xgGI82pJ1FkVTleQ( ( tOH9GfIrdYc49CCdjw5( RGFCiGIJZR4YElaLqR8( cZJaT9fZnh ) ) - 100 ) / g + 1 + Publics.GlobalSetup.gssrsz ) + p ) ) );
			}
			else
			{
				// n and o are how many g-wide columns fit in each side field after 50 is taken
				// off.
				n = (int)uP3xgGI82pJ1FkVTleQ( (laXEHwIuuXHmgwDxanh( RGFCiGIJZR4YElaLqR8( gZAaIwEVNS ) )-50d )/ g );
				o = (int)uP3xgGI82pJ1FkVTleQ( (laXEHwIuuXHmgwDxanh( RGFCiGIJZR4YElaLqR8( NUWa3RksmQ ) )-50d )/ g );
				// The width left after both sides and 100 is divided into m-wide columns. With g
				// 50, m 100, sides 300 and 300, and total 1100: n = o = 5, (1100 − 500 − 100) /
				// 100 = 5, and the count is 16 + p.
				JEo4Jd1CZg9qsmaq6fS( EnlalE7ADi, sVvuG9I09ZpUXrnB4vK( (object)( n + o + uP3xgGI82pJ1FkVTleQ( ( laXEHwIuuXHmgwDxanh( RGFCiGIJZR4YElaLqR8( cZJaT9fZnh ) ) - n * g - o * g - 100d ) / m ) + 1d + p ) ) );
			}
		}

		private void ComputeTotal_Changed( object e, EventArgs f )
		{
			float g;
			float m;
			float n;
			float o;
			float p;
			float r;
			float s;

			if ( qAu11ncqB4T8O9KPkm.Ha53oSVSqV( 36 ) )
			{
				return;
			}
			g = ITaHltIpuS5TnwQcNwq( RGFCiGIJZR4YElaLqR8( nqFathOEAe ) );
			m = ITaHltIpuS5TnwQcNwq( RGFCiGIJZR4YElaLqR8( eLOanIfHyp ) );
			n = zRoPA4IeQolhK9B1ZxQ( mxb, RGFCiGIJZR4YElaLqR8( nEQa2bMatG ) );
			p = OOD7keIQSm2gBbQyjyB( mxb, RGFCiGIJZR4YElaLqR8( nEQa2bMatG ) );
			o = zRoPA4IeQolhK9B1ZxQ( mxb, RGFCiGIJZR4YElaLqR8( QxsaY1QXyN ) );
			r = ITaHltIpuS5TnwQcNwq( RGFCiGIJZR4YElaLqR8( AhBa4mNN72 ) );
			// With g 10, m 210, o 5, n 20, p 5 and r 3: (210 − 20 − 10 − 20) / 4 × 2 + 20 + 10 =
			// 110.
			s = ( m - g * 2 - o * 2 - n ) / ( p - 1 ) * ( r - 1 ) + n + o * 2;
			JEo4Jd1CZg9qsmaq6fS( EfTaVU8PGE,
				sVvuG9I09ZpUXrnB4vK(
					(object)aP6Ur7I2G2KrZTag87Y( mxb, s, 5 )
				)
			);
		}

		private void ComputeColumnCount()
		{
			// Runs only once sG9aOdV96M is true, which the constructor sets false, and only when
			// both inputs are filled.
			bool m = sG9aOdV96M
				&& !nG07ssIC11GJPqlip5L( RGFCiGIJZR4YElaLqR8( aIDZmPjTX ), "" )
				&& !nG07ssIC11GJPqlip5L( RGFCiGIJZR4YElaLqR8( nyfXdsCOF ), "" );
			if ( m )
			{
				JEo4Jd1CZg9qsmaq6fS(
					HSh9cuNPv,
					u5LmFJI4lYQXH9fg8j6(
						VVaaFTHTUm,
						Publics.GlobalSetup.tjbb,
						RGFCiGIJZR4YElaLqR8( aIDZmPjTX ),
						RGFCiGIJZR4YElaLqR8( nyfXdsCOF )
					)
				);
			}
		}

		/// <summary>
		/// 计算
		/// </summary>
		private void ComputeWidths()
		{
			bool g;

			if ( !qAu11ncqB4T8O9KPkm.Ha53oSVSqV( 40 ) )
			{
				return;
			}
			if ( !NQMr2uId8NJHqNjPAJe( IgIHIfIB5sSGBm7cpB1( mxb, RGFCiGIJZR4YElaLqR8( iD5sxcvFE ) ), "" ) )
			{
				return;
			}
			// Widths are computed only when HSh9cuNPv measures more than 6.
			g = tmMHxmID3KJW4IdVOuE( HSh9cuNPv ) <= 6;
			if ( g )
			{
				return;
			}

			JEo4Jd1CZg9qsmaq6fS( j39fO1aIj, sVvuG9I09ZpUXrnB4vK( (object)sxj8LrInOmQ5SUkcYMR( VVaaFTHTUm, RGFCiGIJZR4YElaLqR8( iD5sxcvFE ), RGFCiGIJZR4YElaLqR8( HSh9cuNPv ), 200 ) ) );

			g = !NQMr2uId8NJHqNjPAJe( RGFCiGIJZR4YElaLqR8( mO4GC0UFE ), "" );
			if ( g )
			{
				return;
			}
			// The second result is the first result times the mO4GC0UFE entry.
			JEo4Jd1CZg9qsmaq6fS( VWUQ9gUub, ( uP3xgGI82pJ1FkVTleQ( laXEHwIuuXHmgwDxanh( RGFCiGIJZR4YElaLqR8( j39fO1aIj ) ) * laXEHwIuuXHmgwDxanh( RGFCiGIJZR4YElaLqR8( mO4GC0UFE ) ) ) ).ToString() );

		}


		#endregion

		#region Handles

		private void Selection_Changed( object e, EventArgs f )
		{
			// This must run first, because ComputeWidths reads HSh9cuNPv, which this call writes.
			ComputeColumnCount();
			ComputeWidths();
		}

		private void Partition_Changed( object e, EventArgs f )
		{
			// Any exception here is swallowed, so a failed recompute leaves the fields as they
			// were.
			try
			{
				bool g;

				g = tmMHxmID3KJW4IdVOuE( iD5sxcvFE ) <= 1;
				if ( g )
				{
					return;
				}
				g = !nG07ssIC11GJPqlip5L( IgIHIfIB5sSGBm7cpB1( mxb, RGFCiGIJZR4YElaLqR8( iD5sxcvFE ) ), "" );
				if ( g )
				{
					ComputeWidths();
					return;
				}
				kCFPyNI97ysyso4jDcA( qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3608 ), qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3640 ), MessageBoxButtons.OK, MessageBoxIcon.Asterisk );
			}
			catch ( Exception )
			{

			}
		}

		#endregion
	}
}
