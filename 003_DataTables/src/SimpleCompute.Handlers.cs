/*
 * A Windows Forms dialog built around a DataGridView that restores five input fields from a binary
 * settings file on load, saves them on close, and recomputes derived numbers in its text boxes as
 * inputs change. Load fills the fields and only then sets initialized, which ComputeColumnCount
 * checks before writing anything. Selection changes run ComputeColumnCount and then ComputeWidths,
 * and a partition entry also reaches ComputeWidths after its own check. Update_Click and
 * ComputeTotal_Changed each read several fields and write a single result box.
 */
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
			// RunModuleInitializer runs before the fields are set and before InitializeComponent
			// creates the controls.
			RunModuleInitializer();
			components = null;
			methods = new Publics.Methods();
			// Stays false until SimpleCompute_Load has restored the saved fields.
			initialized = false;
			table = null;
			InitializeComponent();
			// The grid is stored only after InitializeComponent has run.
			dataGridView = dgv;
		}

		#endregion

		#region 各种方法

		/// <summary>
		/// 关闭时保存设置
		/// </summary>
		private void SimpleCompute_FormClosing( object e, FormClosingEventArgs f )
		{
			// Each index stands for one control, and SimpleCompute_Load reads the same index back
			// into the same control, so the order of assignment below does not matter but the
			// indexes do.
			string[] szvals = new string[5];

			szvals[0] = (string)GetControlText( comboBox3 );
			szvals[1] = (string)GetControlText( textBox1 );
			szvals[3] = (string)GetControlText( comboBox1 );
			szvals[4] = (string)GetControlText( textBox2 );
			szvals[2] = (string)GetControlText( comboBox2 );


			// The file path is built from the same two parts that SimpleCompute_Load uses.
			DgvBinarySerialize( mxb, ConcatTwoStrings( Publics.EssInfo.szPath, qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3400 ) ), szvals );
		}

		/// <summary>
		/// 加载时读回关闭时保存的设置，然后才允许计算
		/// </summary>
		private void SimpleCompute_Load( object e, EventArgs f )
		{
			string path = (string)ConcatTwoStrings( Publics.EssInfo.szPath, qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3400 ) );
			// If the file is missing, does not hold a string array, or does not hold exactly five
			// entries, the fields keep their designer values, and initialized is set true all the
			// same.
			if ( System.IO.File.Exists( path ) && DgvBinaryDeserialize( mxb, path ) is string[] szvals && szvals.Length == 5 )
			{
				comboBox3.Text = szvals[0];
				textBox1.Text = szvals[1];
				comboBox2.Text = szvals[2];
				comboBox1.Text = szvals[3];
				textBox2.Text = szvals[4];
			}
			initialized = true;
		}

		private void WidthStyle_Changed( object e, EventArgs f )
		{
			// The handler does nothing when this check returns true.
			if ( qAu11ncqB4T8O9KPkm.Ha53oSVSqV( 24 ) )
			{
				return;
			}
			// An empty textBox12 leaves all three fields unchanged.
			if ( !StringNotEquals( GetControlText( textBox12 ), "" ) )
			{
				return;
			}

			if ( StringEquals( GetControlText( comboBox7 ), qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3436 ) ) )
			{
				// The first field gets the entry scaled by 1.5 before RoundDouble is
				// applied, so 20 becomes 30. The second field then copies it.
				E_dgv.SetControlText( textBox8, ( RoundDouble( ParseInt( GetControlText( textBox12 ) )*1.5 ) ).ToString() );
				E_dgv.SetControlText( textBox9, GetControlText( textBox8 ) );
			}
			else if ( StringEquals( GetControlText( comboBox7 ), qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3450 ) ) )
			{
				// The second option doubles the entry, so 20 gives 40 in both fields.
				E_dgv.SetControlText( textBox8, ( ParseInt( GetControlText( textBox12 ) ) * 2 ).ToString() );
				E_dgv.SetControlText( textBox9, GetControlText( textBox8 ) );
			}
			else if ( StringEquals( GetControlText( comboBox7 ), qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3460 ) ) )
			{
				// The third option clears the entry and both results.
				E_dgv.SetControlText( textBox12, "" );
				E_dgv.SetControlText( textBox8, "" );
				E_dgv.SetControlText( textBox9, "" );
			}

		}

		/// <summary>
		/// 设置--一列宽度值改变判断
		/// </summary>
		private void ColWidth_Changed( object e, EventArgs f )
		{
			// Unlike WidthStyle_Changed, this handler returns when the check is false.
			if ( !qAu11ncqB4T8O9KPkm.Ha53oSVSqV( 28 ) )
			{
				return;
			}
			// The entry needs at least two characters before anything is computed.
			if ( GetTextBoxTextLength( textBox12 ) <= 1 )
			{
				return;
			}

			// These are the same 1.5 and 2 scalings as in WidthStyle_Changed, but there is no
			// branch that clears the fields.
			if ( StringEquals( GetControlText( comboBox7 ), qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3470 ) ) )
			{
				E_dgv.SetControlText( textBox8, ( RoundDouble( ParseInt( GetControlText( textBox12 ) )*1.5 ) ).ToString() );
				E_dgv.SetControlText( textBox9, GetControlText( textBox8 ) );
			}
			else if ( StringEquals( GetControlText( comboBox7 ), qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3484 ) ) )
			{
				E_dgv.SetControlText( textBox8, ( ParseInt( GetControlText( textBox12 ) ) * 2 ).ToString() );
				E_dgv.SetControlText( textBox9, GetControlText( textBox8 ) );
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

			// Both textBox11 and textBox13 must be filled, or a message is shown.
			s = !StringEquals( GetControlText( textBox11 ), "" ) && !StringEquals( GetControlText( textBox13 ), "" );
			if ( !s )
			{
				ShowMessageBox( qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3494 ), qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3522 ), MessageBoxButtons.OK, MessageBoxIcon.Asterisk );
				return;
			}

			// A value with no '/' sets only g and leaves m at 0, while the "a/b" form sets g and m
			// and also needs textBox8 and textBox9.
			r = (string[])SplitString( GetControlText( textBox11 ), new char[] { '/' } );
			s = r.Length <= 1;
			if ( s )
			{
				g = ParseInt( GetControlText( textBox11 ) );
			}
			else
			{
				s = !StringEquals( GetControlText( textBox8 ), "" ) && !StringEquals( GetControlText( textBox9 ), "" );
				if ( !s )
				{
					ShowMessageBox( qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3534 ), qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3562 ), MessageBoxButtons.OK, MessageBoxIcon.Asterisk );
					return;
				}

				g = ParseInt( r[0] );
				m = ParseInt( r[1] );
			}

			// For a single value m is 0, so only g >= 50 decides the outcome.
			s = g >= 50 && m <= 500;
			if ( !s )
			{
				ShowMessageBox( qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3574 ), qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3596 ), MessageBoxButtons.OK, MessageBoxIcon.Asterisk );
				return;
			}

			// p is added to the result in both branches.
			p = DgvIsNumeric( mxb, GetControlText( textBox10 ) );
			s = r.Length <= 1;
			if ( s )
			{
				// The result is round((textBox13 - 100) / g + 1 + gssrsz) + p, so 1100 with g =
				// 100 gives 11 when gssrsz and p are 0.
				E_dgv.SetControlText( textBox7, ConcatSingleObject( (object)( RoundDouble( ( ParseInt( GetControlText( textBox13 ) ) - 100 ) / g + 1 + Publics.GlobalSetup.gssrsz ) + p ) ) );
			}
			else
			{
				// n and o count how many steps of g fit in each field after 50 is removed, so 250
				// with g = 100 gives 2.
				n = (int)RoundDouble( (ParseDouble( GetControlText( textBox8 ) )-50d )/ g );
				o = (int)RoundDouble( (ParseDouble( GetControlText( textBox9 ) )-50d )/ g );
				// The length not covered by n and o and 100 is divided by m, so with textBox13 =
				// 1100, g = 100, m = 200 and n = o = 2, the result is 2 + 2 + 3 + 1 + p = 8 + p.
				E_dgv.SetControlText( textBox7, ConcatSingleObject( (object)( n + o + RoundDouble( ( ParseDouble( GetControlText( textBox13 ) ) - n * g - o * g - 100d ) / m ) + 1d + p ) ) );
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

			// The handler returns when this check is true.
			if ( qAu11ncqB4T8O9KPkm.Ha53oSVSqV( 36 ) )
			{
				return;
			}
			g = ParseFloat( GetControlText( comboBox12 ) );
			m = ParseFloat( GetControlText( comboBox11 ) );
			n = DgvGjzj( mxb, GetControlText( comboBox10 ) );
			p = DgvGjgs( mxb, GetControlText( comboBox10 ) );
			o = DgvGjzj( mxb, GetControlText( comboBox9 ) );
			r = ParseFloat( GetControlText( comboBox8 ) );
			// With m = 1000, g = 50, o = 20, n = 10, p = 5 and r = 3, the sum is 850 / 4 * 2 + 10
			// + 40 = 475.
			s = ( m - g * 2 - o * 2 - n ) / ( p - 1 ) * ( r - 1 ) + n + o * 2;
			E_dgv.SetControlText( textBox14,
				ConcatSingleObject(
					(object)DgvCeiling( mxb, s, 5 )
				)
			);
		}

		private void ComputeColumnCount()
		{
			// Runs only once initialized is true, which the constructor sets false, and only when
			// both inputs are filled.
			bool m = initialized
				&& !StringEquals( GetControlText( comboBox4 ), "" )
				&& !StringEquals( GetControlText( comboBox6 ), "" );
			if ( m )
			{
				E_dgv.SetControlText(
					textBox5,
					MethodsGetAnchorageParameters(
						methods,
						Publics.GlobalSetup.tjbb,
						GetControlText( comboBox4 ),
						GetControlText( comboBox6 )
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

			// Nothing is computed unless this check returns true.
			if ( !qAu11ncqB4T8O9KPkm.Ha53oSVSqV( 40 ) )
			{
				return;
			}
			// The lookup on textBox6 must return a non-empty string.
			if ( !StringNotEquals( DgvGjjb( mxb, GetControlText( textBox6 ) ), "" ) )
			{
				return;
			}
			// Widths are computed only when textBox5 measures more than 6.
			g = GetTextBoxTextLength( textBox5 ) <= 6;
			if ( g )
			{
				return;
			}

			// textBox4 is written before comboBox5 is checked, so an empty comboBox5 still updates
			// textBox4.
			E_dgv.SetControlText( textBox4, ConcatSingleObject( (object)MethodsGetAnchorageLength( methods, GetControlText( textBox6 ), GetControlText( textBox5 ), 200 ) ) );

			// An empty comboBox5 leaves textBox3 unchanged.
			g = !StringNotEquals( GetControlText( comboBox5 ), "" );
			if ( g )
			{
				return;
			}
			// The second result is the first result times the comboBox5 entry.
			E_dgv.SetControlText( textBox3, ( RoundDouble( ParseDouble( GetControlText( textBox4 ) ) * ParseDouble( GetControlText( comboBox5 ) ) ) ).ToString() );

		}


		#endregion

		#region Handles

		private void Selection_Changed( object e, EventArgs f )
		{
			// This must run first, because ComputeWidths reads textBox5, which this call writes.
			ComputeColumnCount();
			ComputeWidths();
		}

		private void Partition_Changed( object e, EventArgs f )
		{
			// Any exception, including one from ComputeWidths, ends the handler without a message.
			try
			{
				bool g;

				// Entries of one character or less are ignored.
				g = GetTextBoxTextLength( textBox6 ) <= 1;
				if ( g )
				{
					return;
				}
				// A failed lookup shows a message, and a successful one hands over to
				// ComputeWidths, which repeats the lookup.
				g = !StringEquals( DgvGjjb( mxb, GetControlText( textBox6 ) ), "" );
				if ( g )
				{
					ComputeWidths();
					return;
				}
				ShowMessageBox( qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3608 ), qAu11ncqB4T8O9KPkm.Y1F3i8yoos( 3640 ), MessageBoxButtons.OK, MessageBoxIcon.Asterisk );
			}
			catch ( Exception )
			{

			}
		}

		#endregion
	}
}
