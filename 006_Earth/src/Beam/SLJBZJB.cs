/*
 * Packs a count, a JB with a one-bit flag, and a ZJ, and converts between this form, strings and a
 * binary stream. Extract builds a regular expression from Snow.Data.Text helpers and fills the
 * fields from its named groups. The implicit string conversion wraps Extract and falls back to the
 * default value. The JB and isB accessors share one byte, and the explicit conversion to SLJBZJ
 * passes on JB without the flag.
 */
using System;


using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

using Snow;

using Earth.Steel;

namespace Earth.Beam
{
	public struct SLJBZJB
	{
		private UInt16 m_sl;
		/// <summary>
		/// Bit 7 is the isB flag and bits 0 to 6 hold the JB value.
		/// </summary>
		private Byte m_jb;
		private ZJ m_zj;
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public SLJBZJB(UInt16 sl, JB jb, ZJ zj, bool b)
		{
			m_sl = sl;
			// For jb 3 with b true, this stores 3 | 128 = 131.
			var i = b ? 1 : 0;
			i <<= 7;
			m_jb = (Byte)((int)jb | i);
			m_zj = zj;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public static SLJBZJB? Extract(ref string v, bool del = false)
		{
			ushort sl = 0;
			JB jb = (JB)0;
			ZJ zj = (ZJ)0;
			
			if(string.IsNullOrEmpty(v))return null;
			// 数量 比例（绝对）质量单位
			var rp = $@"^{Snow.Data.Text.RepSL("sl")}{Snow.Data.Text.RepSJD("jd")}{Snow.Data.Text.RepJBP("j")}?{Snow.Data.Text.RepZJP("z")}";
			var t = Text.GetGroups(ref v, rp, del);
			if((t) == (null))return null;
			// Convert.ToUInt16 throws on text that is not a number from 0 to 65535 rather than
			// returning null.
			sl = Convert.ToUInt16(t["sl"].Value);
			jb = (JB)t["j"].Value;
			zj = (ZJ)t["z"].Value;
			
			// The flag is set only when both the d and jd groups captured text.
			return new SLJBZJB(sl, jb, zj, (t["d"].Value != "") && (t["jd"].Value != ""));
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public static implicit operator SLJBZJB(string v)
		{
			var t = Extract(ref v);
			// No match gives the default value, whose zero count makes IsEmpty true.
			return t ?? new SLJBZJB();
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public static explicit operator SLJBZJ(SLJBZJB v)
		{
			return new SLJBZJ(v.m_sl, v.JB, v.m_zj);
		}
		public int SL
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]get
			{
				return m_sl;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]set
			{
				m_sl = (ushort)value;
			}
		}
		public JB JB
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]get
			{
				return (JB)(m_jb & 0b_01111111);
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]set
			{
				// Bit 7 is kept, so setting JB does not clear isB.
				m_jb =  (Byte)(m_jb & (0b_10000000));
				m_jb |= (Byte)value;
			}
		}
		public ZJ ZJ
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]get
			{
				return m_zj;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]set
			{
				m_zj = value;
			}
		}
		public bool isB
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]get
			{
				return (m_jb >> (7)) > 0;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]set
			{
				m_jb =  (Byte)(m_jb & (0x7f));
				if(value)m_jb |=128;
			}
		}
		public string RepString
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]get
			{
				if(m_sl == 0)return "";
				// The text is empty when either the count or ZJ is zero, the same test IsEmpty
				// uses.
				if(m_zj == 0) return "";
				return $"{m_sl}{JB.RepString}{m_zj}";
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public override string ToString()
		{
			if(m_sl == 0)return "";
			if(m_zj == 0)return "";

			return $"{m_sl}{JB}{m_zj}";
		}
		public bool IsEmpty
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]get
			{
				if(m_sl == 0)return true;
				if(m_zj == 0)return true;
				return false;
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public void Write(Object f)
		{
			Interaction.CallByName(f, "WriteUInt16", CallType.Method, m_sl);
			// The whole byte is written, flag included, between the count and ZJ; Read takes them
			// back in this order.
			Interaction.CallByName(f, "WriteByte", CallType.Method, m_jb);
			m_zj.Write(f);
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public static SLJBZJB Read(Object f)
		{
			var t = new SLJBZJB(); 
			t.m_sl = Conversions.ToUShort(Interaction.CallByName(f, "ReadUInt16", CallType.Get));
			t.m_jb = Conversions.ToByte(Interaction.CallByName(f, "ReadByte", CallType.Get));
			t.m_zj = ZJ.Read(f);
			return t;
		}
	}
}
