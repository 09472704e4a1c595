/*
 * The methods map text parameters to lookup strings and rounded integer lengths, and they share no
 * state. huoqumaogucanshu picks one of two 36-entry tables and returns a field from the first
 * entry with a matching prefix. mgcd parses pj with a regex, picks a value from mgcs by letter,
 * scales it and applies a floor. djcd builds on mgcd and rounds through ceiling. jtxs scans bz for
 * the first threshold above zj, and CeilModulus snaps a rounded value onto steps within each
 * hundred.
 */
using System;

namespace Publics
{
	public partial class Methods
	{
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public string huoqumaogucanshu(string tjbb, string kzdj, string tqd)
		{
			string text = "";
			// Only an exact match of tjbb with the looked-up string selects the first table; every
			// other value, including null, gets the second table.
			string[] array = ((tjbb == StringTable.StringLookup.GetString(6994)) ? new string[36]
			{
				StringTable.StringLookup.GetString(7010), StringTable.StringLookup.GetString(7044), StringTable.StringLookup.GetString(7078), StringTable.StringLookup.GetString(7112), StringTable.StringLookup.GetString(7146), StringTable.StringLookup.GetString(7180), StringTable.StringLookup.GetString(7214), StringTable.StringLookup.GetString(7248), StringTable.StringLookup.GetString(7282), StringTable.StringLookup.GetString(7316),
				StringTable.StringLookup.GetString(7350), StringTable.StringLookup.GetString(7384), StringTable.StringLookup.GetString(7418), StringTable.StringLookup.GetString(7452), StringTable.StringLookup.GetString(7486), StringTable.StringLookup.GetString(7520), StringTable.StringLookup.GetString(7554), StringTable.StringLookup.GetString(7588), StringTable.StringLookup.GetString(7622), StringTable.StringLookup.GetString(7656),
				StringTable.StringLookup.GetString(7690), StringTable.StringLookup.GetString(7718), StringTable.StringLookup.GetString(7746), StringTable.StringLookup.GetString(7774), StringTable.StringLookup.GetString(7802), StringTable.StringLookup.GetString(7830), StringTable.StringLookup.GetString(7858), StringTable.StringLookup.GetString(7886), StringTable.StringLookup.GetString(7914), StringTable.StringLookup.GetString(7942),
				StringTable.StringLookup.GetString(7970), StringTable.StringLookup.GetString(7998), StringTable.StringLookup.GetString(8026), StringTable.StringLookup.GetString(8054), StringTable.StringLookup.GetString(8082), StringTable.StringLookup.GetString(8110)
			} : new string[36]
			{
				StringTable.StringLookup.GetString(8138), StringTable.StringLookup.GetString(8170), StringTable.StringLookup.GetString(8202), StringTable.StringLookup.GetString(8234), StringTable.StringLookup.GetString(8266), StringTable.StringLookup.GetString(8302), StringTable.StringLookup.GetString(8338), StringTable.StringLookup.GetString(8374), StringTable.StringLookup.GetString(8410), StringTable.StringLookup.GetString(8446),
				StringTable.StringLookup.GetString(8482), StringTable.StringLookup.GetString(8518), StringTable.StringLookup.GetString(8554), StringTable.StringLookup.GetString(8590), StringTable.StringLookup.GetString(8626), StringTable.StringLookup.GetString(8662), StringTable.StringLookup.GetString(8698), StringTable.StringLookup.GetString(8734), StringTable.StringLookup.GetString(8770), StringTable.StringLookup.GetString(8806),
				StringTable.StringLookup.GetString(8842), StringTable.StringLookup.GetString(8878), StringTable.StringLookup.GetString(8914), StringTable.StringLookup.GetString(8950), StringTable.StringLookup.GetString(8986), StringTable.StringLookup.GetString(9022), StringTable.StringLookup.GetString(9058), StringTable.StringLookup.GetString(9094), StringTable.StringLookup.GetString(9130), StringTable.StringLookup.GetString(9166),
				StringTable.StringLookup.GetString(9202), StringTable.StringLookup.GetString(9238), StringTable.StringLookup.GetString(9274), StringTable.StringLookup.GetString(9310), StringTable.StringLookup.GetString(9346), StringTable.StringLookup.GetString(9382)
			});
			for (int i = 0; i < array.Length; i++)
			{
				// Entries are tested in table order and the first prefix match wins, so an empty
				// kzdj + tqd matches the first entry.
				if (array[i].StartsWith(kzdj + tqd))
				{
					// A matching entry must contain a ';' and yields the text between its first
					// and second ';'.
					text = array[i].Split(';')[1];
					break;
				}
			}
			// The result stays "" when no entry matches.
			return text;
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public int mgcd(string pj, string mgcs, int zxcd)
		{
			string pattern = StringTable.StringLookup.GetString(9418);
			System.Text.RegularExpressions.Match match = System.Text.RegularExpressions.Regex.Match(pj, pattern);
			// Group 1 must be exactly one character, because Convert.ToChar(string) needs a string
			// of length one.
			string text = match.Groups[1].ToString();
			string[] array = mgcs.Split(',');
			float num = Convert.ToSingle(match.Groups[2].Value);
			float num2 = 1f;
			// Values above 25 get a 1.1 multiplier and all others keep 1.
			if (!(num <= 25f))
			{
				num2 = 1.1f;
			}
			// A zxcd of 0 means a floor of 250.
			if (zxcd == 0)
			{
				zxcd = 250;
			}
			// The letter indexes mgcs with 'A'→0, 'B'→1, 'C'→2, and 'D' or later capped at 3. For
			// example, "B" with mgcs "100,200,300,400" and num 30 gives 200×30×1.1 = 6600, which
			// is above the 250 floor.
			return (int)Math.Max(Convert.ToInt32(array[Math.Min(Convert.ToChar(text) - 65, 3)]) * num * num2, (float)zxcd);
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public int djcd(string pj, string bz, float djxs)
		{
			// The value has a floor of 250 and then goes up to the next multiple of 10. For
			// example, mgcd 300 × 0.5 = 150 becomes 250, and ceiling(250, 10) then gives 260.
			return ceiling(Math.Max((float)mgcd(pj, bz, 200) * djxs, 250f), 10);
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public string jtxs(float zj, string bz)
		{
			// This default is returned when no match exceeds zj.
			string text = StringTable.StringLookup.GetString(9464);
			System.Text.RegularExpressions.Regex regex = new System.Text.RegularExpressions.Regex(StringTable.StringLookup.GetString(9472));
			System.Text.RegularExpressions.Match match = regex.Match(bz);
			int num = 0;
			while (match.Success)
			{
				// Matches are checked in their order in bz, and the first whose TextToInt value is
				// greater than zj decides the result.
				num = TextToInt(match.Value);
				if (zj < (float)num)
				{
					// Only the matched segment is searched again, and its group 2 becomes the
					// result.
					match = System.Text.RegularExpressions.Regex.Match(match.Value, StringTable.StringLookup.GetString(9514));
					text = match.Groups[2].Value;
					break;
				}
				match = match.NextMatch();
			}
			return text;
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public int ceiling(double num, int intr)
		{
			// The +0.05 pushes exact multiples up one step, so 250/10 + 0.05 = 25.05 gives 26 × 10
			// = 260.
			return (int)Math.Ceiling(num / (double)intr + 0.05) * intr;
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public int CeilModulus(double num, System.Collections.Generic.List<int> mod)
		{
			int num2 = ceiling(num, 1);
			// Values of 10 or less, or lists with fewer than two steps, are returned as rounded.
			if (num2 > 10 && mod.Count > 1)
			{
				if (num2 % 100 == 0 && mod[mod.Count - 1] == 100)
				{
					return num2;
				}
				// The value is lowered by a third of the gap between the first two steps, using
				// integer division.
				num2 -= (mod[1] - mod[0]) / 3;
				int num3 = num2 % 100;
				// Steps are read in order, and the remainder goes up to the first step not below
				// it. For example, 149.5 rounds to 150, and with steps [0,50,100] it becomes 150 −
				// 16 = 134. The remainder 34 then lifts to 50, giving 150.
				for (int j = 0; j < mod.Count; j++)
				{
					if (!(num3 > mod[j]))
					{
						num2 += mod[j] - num3;
						break;
					}
				}
			}
			return num2;
		}
	}
}
