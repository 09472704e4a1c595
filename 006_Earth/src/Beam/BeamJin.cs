/*
 * Tests a string against one composite regular expression and, on a match, copies the match's
 * groups into a BeamJinFormat. The static constructor builds that expression once, so Extract
 * relies on it having run.
 */
namespace Earth.Beam
{
	using System;
	using System.Text.RegularExpressions;
	using System.Runtime.CompilerServices;

	public class BeamJin
	{
		/// <summary>
		/// Text_1 to Text_4 are only building blocks: Text_1 nests into Text_2, Text_2 into Text_3
		/// and Text_4, and those into Text_5, the one pattern Extract uses.
		/// </summary>
		private static string Text_1;
		private static string Text_2;
		private static string Text_3;
		private static string Text_4;
		private static string Text_5;

		[MethodImpl(MethodImplOptions.NoInlining)]
		public static BeamJinFormat? Extract(ref string in_str, bool del)
		{
			BeamJinFormat result = default(BeamJinFormat);
			// Without a match the result is null and the input is left unchanged, even when del is
			// true.
			if (Regex.IsMatch(in_str, BeamJin.Text_5))
			{
				Match match = Regex.Match(in_str, BeamJin.Text_5);
				if (del)
				{
					// Only the first match is replaced (count 1), and the groups read below still
					// come from the match taken on the unchanged text.
					in_str = new Regex(BeamJin.Text_5).Replace(in_str, eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(4774), 1);
				}
				// BT is set only when this group is non-empty and otherwise keeps its default;
				// Data and Sep are always copied, as empty strings if their groups took no part.
				if (match.Groups[eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(4784)].Value != "")
				{
					result.BT = char.ToUpper(match.Groups[eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(4790)].Value[0]);
				}
				result.Data = match.Groups[eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(4796)].Value;
				result.Sep = match.Groups[eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(4802)].Value;
			}
			else
			{
				return default(BeamJinFormat?);
			}
			return new BeamJinFormat?(result);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public BeamJin()
		{
			eubSsbdK97gmqXthiQ.eUc9bjVI2hakELayvm.mxikRfZzCsitX();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		static BeamJin()
		{
			eubSsbdK97gmqXthiQ.eUc9bjVI2hakELayvm.mxikRfZzCsitX();
			BeamJin.Text_1 = eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(4808);
			BeamJin.Text_2 = BeamJin.Text_1 + eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(4898) + BeamJin.Text_1 + eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(4910);
			BeamJin.Text_3 = eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(4918) + BeamJin.Text_2 + eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(4972) + BeamJin.Text_2 + eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(5006);
			BeamJin.Text_4 = eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(5038) + BeamJin.Text_2 + eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(5092);
			BeamJin.Text_5 = eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(5184) + BeamJin.Text_4 + eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(5190) + BeamJin.Text_3 + eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(5200);
		}
	}
}
