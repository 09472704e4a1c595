/*
 * Holds a cross-section as a 16-bit width plus two heights packed into one 32-bit field, the first
 * height in the low half and the second in the high half. Values come from the constructor, from
 * Extract matching the Text_1 pattern against a string, or from Read. The Height and Height2
 * accessors mask and shift, so each half can change without touching the other. Write and Read
 * move the two raw fields through late-bound calls in a fixed order, so a stream written by one is
 * read back by the other.
 */
using System;


using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

using Snow;

using Earth.Steel;
namespace Earth.Beam
{
	public struct JieMian
	{
		private ushort m_width;
		/// <summary>
		/// The low 16 bits are Height and the high 16 bits are Height2; zero in the whole field is
		/// one of the cases isErr reports.
		/// </summary>
		private UInt32 m_heigth;
		internal static string Text_1;
		/// <summary>
		/// With w 300, h 500 and h2 200, the packed field is 500 | (200 &lt;&lt; 16) = 13107700; an
		/// h2 of zero or less leaves the high half empty.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public JieMian(int w, int h, int h2 = 0)
		{
			m_width = (ushort)w;
			m_heigth = (uint)h;
			if(h2 > 0)
			{
				m_heigth |= (uint)(h2 << (16));
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public static JieMian? Extract(ref string v, bool del = false)
		{
			var t = Text.GetGroups(ref v, Text_1, del);
			if((t) == (null))return null;
			return new JieMian((int)Text.Val(t["w"].Value), (int)Text.Val(t["h"].Value), (int)Text.Val(t["h2"].Value));
		}
		public int Width
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]get
			{
				return m_width;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]set
			{
				m_width = (ushort)value;
			}
		}
		public int Height
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]get
			{
				return (int)((m_heigth & 0xffff));
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]set
			{
				var t = (UInt32)value;
				t &= 0xffff;
				// A zero Height clears the whole field, Height2 included, so isErr then reports
				// true.
				if(t == 0)
				{
					m_heigth = 0;
					return;
				}
				m_heigth &= ~(UInt32)(0xffff);
				m_heigth |= t;
			}
		}
		public int Height2
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]get
			{
				return (int)(m_heigth >> (16));
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]set
			{
				var t = (UInt32)value;
				t &= 0xffff;
				// The low half is kept first, so a zero value simply leaves Height2 cleared.
				m_heigth &= 0xffff;
				if(t == 0)return;
				m_heigth |= t << (16);
			}
		}
		public bool isErr
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]get
			{
				return (m_width == 0) || (m_heigth == 0);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public override string ToString()
		{
			if(isErr)return "";
			string t = $"{m_width}*{Height}";
			if(Height2 > 0)t += $"({Height2}";
			return t;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public void Write(Object f)
		{
			// The fields go out as UInt16 and then UInt32, the order Read expects.
			Interaction.CallByName(f, "WriteUInt16", CallType.Method, m_width);
			Interaction.CallByName(f, "WriteUInt32", CallType.Method, m_heigth);
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]public static JieMian Read(Object f)
		{
			var t = new JieMian(); 
			t.m_width = Conversions.ToUShort(Interaction.CallByName(f, "ReadUInt16", CallType.Get));
			t.m_heigth = Conversions.ToUInteger(Interaction.CallByName(f, "ReadUInt32", CallType.Get));
			return t;
		}
	}
}
