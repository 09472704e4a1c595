/*
 * Holds a JB, a ZJ and a 16-bit field whose bit 15 is the isN flag, bit 14 is the isJJ flag and
 * the low 14 bits are a number. Extract fills them from the named groups of the Text_1 pattern.
 * ToString and RepString read the flags to decide whether the number is printed as a count or as a
 * bracketed spacing.
 */
using System;

using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

using Snow;

using Earth.Steel;

namespace Earth.Beam
{
	public struct YaoJin
	{
		public JB JB;
		public ZJ ZJ;
		private ushort m_jj;
		internal static string Text_1;
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public static YaoJin? Extract(ref string v, bool del = false)
		{
			var t = Text.GetGroups(ref v, Text_1, del);
			
			if((t) == (null))return null;
			
			// Group n counts as set only when it is the letter n in either case; the shift leaves
			// room for the isJJ bit below it.
			var n = (ushort)(t["n"].Value.ToLower() == "n"?1:0);
			n <<= 1;
			var b = (ushort)Text.Val(t["jj"].Value);
			
			// Bit 14 is set when the jj group parsed to a non-zero spacing, which ToString prints in
			// parentheses; otherwise the number is taken from the J group and printed as a count.
			n |= (ushort)(b != 0?1:0);
			if(b == 0) b = (ushort)Text.Val(t["J"].Value);
			// Masking before the final shift keeps the number from spilling into the two flag
			// bits, e.g. n set, jj 200 gives 0xC000 | 200.
			b &= (0x3fff);
			n <<= 14;
			n |= b;
			
			return new YaoJin
			{
				JB = (JB)t[nameof(JB)].Value,
				ZJ = (ZJ)t[nameof(ZJ)].Value,
				m_jj = n,
			};
		}
		public bool isN
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]get
			{
				return (m_jj >> (15)) > 0;
			}
		}
		public bool isJJ
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]get
			{
				return ((m_jj >> (14)) & 0x1) > 0;
			}
		}
		public int SL
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]get
			{
				// SL is 0 whenever isJJ is set, while JJ returns the low 14 bits in either case.
				if(isJJ)return 0;
				return m_jj & (0x3fff);
			}
		}
		public int JJ
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]get
			{
				return (m_jj & (0x3fff));
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public override string ToString()
		{
			if(ZJ.isZero)return "";
			// The prefix letter is chosen from isN; RepString below differs only in using
			// JB.RepString.
			var t = !isN ? "N" : "Ø";
			if(!isJJ)t += $"{SL}";
			t += $"{JB}{ZJ}";
			if(isJJ)t += $"({JJ}";
			return t;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public string RepString()
		{
			if(ZJ.isZero)return "";
			var t = !isN ? "N" : "Ø";
			if(!isJJ)t += $"{SL}";
			t += $"{JB.RepString}{ZJ}";
			if(isJJ)t += $"({JJ}";
			return t;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public void Write(Object f)
		{
			JB.Write(f);
			ZJ.Write(f);
			// m_jj is written whole, both flags included, after JB and ZJ; Read restores it in the
			// same order.
			Interaction.CallByName(f, "WriteUInt16", CallType.Method, m_jj);
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public static YaoJin Read(Object f)
		{
			var t = new YaoJin(); 
			t.JB = JB.Read(f);
			t.ZJ = ZJ.Read(f);
			t.m_jj = Conversions.ToUShort(Interaction.CallByName(f, "ReadUInt16", CallType.Get));
			return t;
		}
	}
}
