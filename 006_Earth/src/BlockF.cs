/*
 * Collects one block's fields, a list of lengths and optional left and right hooks, and flattens
 * them into a seven-string row through GetBefore. Callers fill it with AddLength, SetLwg and
 * SetRwg before calling GetBefore; once any joint is added with AddJentou, GetBefore returns null.
 */
namespace Earth
{
	using Earth.Steel;
	using System.Text;
	using System.Collections.Generic;
	using System.Linq;
	using System.Runtime.CompilerServices;
	using Microsoft.VisualBasic.CompilerServices;

	internal class BlockF
	{
		internal string GJM;

		internal string BZ;

		internal JBZJ2 JBZJ;

		internal int SL;

		internal int JSL;

		private List<LENGTH> Lengths;

		private List<BlockF.JTOU> Jtous;

		private BlockF.HOOT LWG;

		private BlockF.HOOT RWG;

		/// <summary>
		/// Each length is formatted by its own ToString and joined with one separator.
		/// </summary>
		private string LenTexe
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				List<LENGTH> lengths = this.Lengths;
				string[] array = System.Linq.Enumerable.ToArray<string>(System.Linq.Enumerable.Select<LENGTH, string>(lengths, (LENGTH tt) => tt.ToString()));
				return string.Join(eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(4692), array);
			}
		}

		private string SLTexe
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				string result;
				// A JSL below 2 prints just SL; otherwise SL and JSL are joined by a separator.
				if (this.JSL < 2)
				{
					result = this.SL.ToString();
				}
				else
				{
					result = this.SL.ToString() + eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(4698) + this.JSL.ToString();
				}
				return result;
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal void AddLength(LENGTH len)
		{
			this.Lengths.Add(len);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal void AddLength(int len1, int len2)
		{
			this.Lengths.Add(new LENGTH(len1, len2));
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal void AddJentou(string typ, int len)
		{
			this.Jtous.Add(new BlockF.JTOU(typ, len));
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal object GetBefore()
		{
			object result;
			// No row is produced without lengths, nor once a joint has been added.
			if (this.Lengths.Count == 0)
			{
				result = null;
			}
			else
			{
				if (this.Jtous.Count != 0)
				{
					result = null;
				}
				else
				{
					// Second column: a prefix followed by the left and right hook numbers; a hook
					// never set is a default HOOT with ID 0.
					string text = eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(4704) + this.LWG.N + this.RWG.N;
					StringBuilder stringBuilder = new StringBuilder();
					stringBuilder.Append(this.LWG.LEN);
					// A semicolon follows the text only when something is already there, so a null
					// or empty left LEN adds no leading separator, while an empty right LEN leaves
					// a trailing one: left "100" and right "" give "100;L;" where L is the lengths
					// text.
					if (stringBuilder.Length > 0)
					{
						stringBuilder.Append(';');
					}
					stringBuilder.Append(this.LenTexe);
					if (stringBuilder.Length > 0)
					{
						stringBuilder.Append(';');
					}
					stringBuilder.Append(this.RWG.LEN);
					// Columns in order: GJM, hook numbers, lengths, JBZJ, count, BZ and a last
					// field that is always empty.
					result = new string[]
					{
						this.GJM,
						text,
						stringBuilder.ToString(),
						this.JBZJ.ToString(),
						this.SLTexe,
						this.BZ,
						""
					};
				}
			}
			return result;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal void SetLwg(ushort id, string len)
		{
			this.LWG = new BlockF.HOOT(id, len);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal void SetRwg(ushort id, string len)
		{
			this.RWG = new BlockF.HOOT(id, len);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public BlockF()
		{
			eubSsbdK97gmqXthiQ.eUc9bjVI2hakELayvm.mxikRfZzCsitX();
			this.GJM = "";
			this.BZ = "";
			this.Lengths = new List<LENGTH>(8);
			this.Jtous = new List<BlockF.JTOU>(8);
		}

		private struct JTOU
		{
			public string TYPE;

			public int LEN;

			[MethodImpl(MethodImplOptions.NoInlining)]
			public JTOU(string t, int len)
			{
				eubSsbdK97gmqXthiQ.eUc9bjVI2hakELayvm.mxikRfZzCsitX();
				this.TYPE = t;
				this.LEN = len;
			}
		}

		private struct HOOT
		{
			public ushort ID;

			public string LEN;

			[MethodImpl(MethodImplOptions.NoInlining)]
			public HOOT(ushort id, string len)
			{
				eubSsbdK97gmqXthiQ.eUc9bjVI2hakELayvm.mxikRfZzCsitX();
				this.ID = id;
				this.LEN = len;
			}

			public string N
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					string text = this.ID.ToString();
					// One-digit IDs get a prefix, so ID 7 becomes the prefix plus "7", while 12
					// stays "12".
					if (text.Length == 1)
					{
						return eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(4710) + text;
					}
					return text;
				}
			}
		}
	}
}
