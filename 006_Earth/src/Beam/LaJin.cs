/*
 * Holds a JB, a ZJ and a 16-bit number. Extract builds it from a string with the Text_1 pattern,
 * Read builds it from a stream, and ToString or RepString turn it back into text.
 */
using System;


using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

using Snow;

using Earth.Steel;
namespace Earth.Beam
{
	public struct LaJin
	{
		public JB JB;
		public ZJ ZJ;
		private ushort m_jj;
		internal static string Text_1;
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public static LaJin? Extract(ref string v, bool del = false)
		{
			var t = Text.GetGroups(ref v, Text_1, del);
			if((t) == (null))return null;
			return new LaJin
			{
			JB = (JB)t[nameof(JB)].Value,
			ZJ = (ZJ)t[nameof(ZJ)].Value,
			m_jj = (ushort)Text.Val(t["jj"].Value),
			};
		}
		/// <summary>
		/// JJ exposes only the low 14 bits of m_jj; the top two bits are still stored and written.
		/// </summary>
		public int JJ
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]get
			{
				return m_jj & (0x3fff);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public override string ToString()
		{
			// A zero ZJ makes the text empty; otherwise it reads *, then JB, ZJ, ^ and JJ.
			if(ZJ.isZero)return "";
			return $"*{((string)JB)}{((string)ZJ)}^{JJ}";
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public string RepString()
		{
			if(ZJ.isZero)return "";
			return $"*{(JB.RepString)}{((string)ZJ)}^{JJ}";
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public void Write(Object f)
		{
			// JB, ZJ and the raw m_jj are written in this order, which Read follows.
			JB.Write(f);
			ZJ.Write(f);
			Interaction.CallByName(f, "WriteUInt16", CallType.Method, m_jj);
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public static LaJin Read(Object f)
		{
			var t = new LaJin(); 
			t.JB = JB.Read(f);
			t.ZJ = ZJ.Read(f);
			t.m_jj = Conversions.ToUShort(Interaction.CallByName(f, "ReadUInt16", CallType.Get));
			return t;
		}
	}
}
