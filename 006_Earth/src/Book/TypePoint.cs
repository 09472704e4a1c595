/*
 * Holds a type string with optional integers and returns them as one string array, type first.
 */
namespace Earth.Book
{
	using System.Runtime.CompilerServices;

	internal class TypePoint
	{
		private string m_type;

		private int[] m_lens;

		[MethodImpl(MethodImplOptions.NoInlining)]
		public TypePoint(string t, params int[] ls)
		{
			eubSsbdK97gmqXthiQ.eUc9bjVI2hakELayvm.mxikRfZzCsitX();
			this.m_type = t;
			if (ls != null && ls.Length > 0)
			{
				// The array is kept as passed, not copied; a null or empty one leaves m_lens null.
				this.m_lens = ls;
			}
		}

		public string[] Data
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				if (this.m_lens == null || this.m_lens.Length == 0)
				{
					// For example ("A", 3, 5) yields ["A", "3", "5"], and ("A") alone yields
					// ["A"].
					return new string[] { this.m_type };
				}
				string[] result = new string[this.m_lens.Length + 1];
				result[0] = this.m_type;
				for (int i = 0; i < this.m_lens.Length; i++)
				{
					result[i + 1] = this.m_lens[i].ToString();
				}
				return result;
			}
		}
	}
}
