/*
 * Packs a small record into two bit fields and one ZJ value, parses it from text, formats it back
 * and copies its raw fields to and from a late-bound object. m_jb holds JB in its low four bits
 * and ZI less 2 in its high four, and m_jj holds JJ1 in its low 16 bits and JJ2 in its high 16.
 * The constructors and setters mask and clamp into these fields, while Read restores the stored
 * bits as they are.
 */
namespace Earth.Beam
{
	using Earth.Steel;
	using Microsoft.VisualBasic;
	using System.Text.RegularExpressions;
	using System.Runtime.CompilerServices;
	using Microsoft.VisualBasic.CompilerServices;

	public struct GuJin
	{
		/// <summary>
		/// Low nibble JB, high nibble ZI minus 2, so ZI reads back only in the range 2 to 17.
		/// </summary>
		private byte m_jb;

		private ZJ m_zj;

		private uint m_jj;

		internal static string Text_1;

		[MethodImpl(MethodImplOptions.NoInlining)]
		public GuJin(int jb, float zj, int jj1, int jj2, int zi)
		{
			eubSsbdK97gmqXthiQ.eUc9bjVI2hakELayvm.mxikRfZzCsitX();
			// This constructor stores zi minus 2, clamped as the ZI setter does, so passing 5 here
			// reads back as 5.
			this.m_jb = (byte)(jb & 15 | System.Math.Min(System.Math.Max(zi - 2, 0), 15) << 4);
			this.m_zj = (ZJ)zj;
			// Each part keeps only its low 16 bits, so a jj1 of 70000 is stored as 4464; unlike
			// the setters, equal JJ1 and JJ2 are both kept.
			this.m_jj = unchecked((uint)(jj1 & 65535 | (jj2 & 65535) << 16));
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public GuJin(JB jb, ZJ zj, int jj1, int jj2, int zi)
		{
			eubSsbdK97gmqXthiQ.eUc9bjVI2hakELayvm.mxikRfZzCsitX();
			int num = (int)jb;
			this.m_jb = (byte)(num & 15 | System.Math.Min(System.Math.Max(zi - 2, 0), 15) << 4);
			this.m_zj = zj;
			this.m_jj = unchecked((uint)(jj1 & 65535 | (jj2 & 65535) << 16));
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public static GuJin? Extract(ref string v, bool del = false)
		{
			GroupCollection groups = Text.GetGroups(ref v, GuJin.Text_1, del);
			GuJin? result;
			if (groups == null)
			{
				result = default(GuJin?);
			}
			else
			{
				// Goes through the JB-typed constructor, so the parsed ZI is stored less 2 and
				// clamped; when GetGroups returns null the result is null.
				GuJin value = new GuJin((JB)groups[eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(5206)].Value, (ZJ)(float)Text.Val(groups[eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(5212)].Value), (int)Text.Val(groups[eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(5218)].Value), (int)Text.Val(groups[eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(5224)].Value), (int)Text.Val(groups[eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(5230)].Value));
				result = new GuJin?(value);
			}
			return result;
		}

		public JB JB
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return (JB)(this.m_jb & 15);
			}
			[MethodImpl(MethodImplOptions.NoInlining)]
			set
			{
				// Clears only the low nibble, so ZI in the high nibble survives; bits of the new
				// value above 15 are dropped.
				this.m_jb = (byte)(this.m_jb & 240);
				int num = (int)value;
				this.m_jb = (byte)(this.m_jb | (byte)(num & 15));
			}
		}

		public ZJ ZJ
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return this.m_zj;
			}
			[MethodImpl(MethodImplOptions.NoInlining)]
			set
			{
				this.m_zj = value;
			}
		}

		public int JJ1
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return (int)(this.m_jj & 65535u);
			}
			[MethodImpl(MethodImplOptions.NoInlining)]
			set
			{
				this.m_jj &= 4294901760u;
				uint num = (uint)(value & 65535);
				// Writing 0, or a value equal to JJ2, replaces the whole word and so clears JJ2:
				// with JJ2 at 5, setting JJ1 to 5 leaves JJ1 at 5 and JJ2 at 0.
				if (num != 0u && num != this.m_jj >> 16)
				{
					this.m_jj |= num;
				}
				else
				{
					this.m_jj = num;
				}
			}
		}

		public int JJ2
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return (int)(this.m_jj >> 16);
			}
			[MethodImpl(MethodImplOptions.NoInlining)]
			set
			{
				this.m_jj &= 65535u;
				uint num = (uint)(value & 65535);
				// JJ2 is stored only when non-zero and different from JJ1; otherwise it stays 0
				// after the clear above.
				if (num != 0u && num != this.m_jj)
				{
					this.m_jj |= num << 16;
				}
			}
		}

		public int ZI
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				int num = this.m_jb >> 4;
				return num + 2;
			}
			[MethodImpl(MethodImplOptions.NoInlining)]
			set
			{
				value -= 2;
				if (value > 15)
				{
					value = 15;
				}
				if (value < 0)
				{
					value = 0;
				}
				this.m_jb = (byte)(this.m_jb & 15);
				this.m_jb = (byte)(this.m_jb | (byte)(value << 4));
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private string tostring(ref string t)
		{
			// Appends to t in place and also returns it, so callers pass in the JB prefix and get
			// the full text back; JJ2 is written only when above 0.
			t = t + this.ZJ.ToString() + eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(5236) + this.JJ1.ToString();
			if (this.JJ2 > 0)
			{
				t = t + eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(5242) + this.JJ2.ToString();
			}
			t = t + eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(5248) + this.ZI.ToString() + eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(5254);
			return t;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override string ToString()
		{
			string result;
			// A zero ZJ or JJ1 formats as an empty string in both ToString and RepString.
			if (this.ZJ == 0 || this.JJ1 == 0)
			{
				result = "";
			}
			else
			{
				string text = this.JB.ToString();
				this.tostring(ref text);
				result = text;
			}
			return result;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public string RepString()
		{
			string result;
			if (this.ZJ == 0 || this.JJ1 == 0)
			{
				result = "";
			}
			else
			{
				// Same layout as ToString; only the JB prefix comes from its RepString.
				string text = this.JB.RepString;
				this.tostring(ref text);
				result = text;
			}
			return result;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public void Write(object f)
		{
			// Writes the raw packed byte, then ZJ through its own Write, then the packed uint;
			// Read must take them in this same order.
			string methodName = eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(5260);
			object[] array = new object[]
			{
				this.m_jb
			};
			NewLateBinding.LateCall(f, null, methodName, array, null, null, null, true);
			this.m_zj.Write(f);
			string methodName2 = eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(5282);
			object[] array2 = new object[]
			{
				this.m_jj
			};
			NewLateBinding.LateCall(f, null, methodName2, array2, null, null, null, true);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public static GuJin Read(object f)
		{
			// Object initialisers run left to right, matching the order Write used; the bits are
			// restored unmasked and without the constructors' clamping.
			return new GuJin
			{
				m_jb = Conversions.ToByte(NewLateBinding.LateGet(f, null, eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(5308), null, null, null, null)),
				m_zj = ZJ.Read(f),
				m_jj = Conversions.ToUInteger(NewLateBinding.LateGet(f, null, eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(5328), null, null, null, null))
			};
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		static GuJin()
		{
			eubSsbdK97gmqXthiQ.eUc9bjVI2hakELayvm.mxikRfZzCsitX();
			// Pattern that Extract hands to GetGroups.
			GuJin.Text_1 = eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(5352);
		}
	}
}
