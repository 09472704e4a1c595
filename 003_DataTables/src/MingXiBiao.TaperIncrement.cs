/*
 * Turns text fields into numbers for table rows. suochidizengliang takes a length range, or
 * several ranges, plus a count, and turns them into a rounded per-step increment placed in front
 * of a remark. eryuancai pulls one or two integers out of a string with regular expressions.
 * CutLengthFromFormula fills a cut-length formula with values from lookup tables keyed by the
 * formula code, then hands the text and a computed extra amount to EvalCutLength. Unit and
 * coefficient settings come from TableSetup.
 */
namespace DataTables
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Text.RegularExpressions;
    using System.Windows.Forms;

    public partial class MingXiBiao : E_dgv
    {
        /// <summary>
        /// Returns bz unchanged unless the total length is nonzero and the count is at least two.
        /// Otherwise the total is divided by count minus one, scaled by the unit setting, rounded
        /// and wrapped in fixed text before the remark. Any exception is swallowed, and the
        /// original bz comes back because str was set before bz was edited.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string suochidizengliang(string length, string gsjs, string bz)
        {
            string str = bz;
            try
            {
                // flag picks the parsing mode: true reads the length line by line and sums ranges,
                // false reads it as one range. The first marker forces single-range mode even if
                // the second marker is also present.
                double num = 0.0;
                bool flag;
                if (length.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20178)))
                {
                    flag = false;
                }
                else if (length.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20186)))
                {
                    flag = true;
                }
                else
                {
                    flag = !length.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20192));
                }
                if (flag)
                {
                    // Without this marker, num stays zero in multi-line mode and bz is returned.
                    if (length.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20198)))
                    {
                        string[] strArray = length.Split(new char[] { '\n' });
                        for (int i = 0; i < strArray.Length; i++)
                        {
                            if (strArray[i].Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20204)))
                            {
                                // Each matching line adds end minus start, so lines split into 100
                                // and 300, then 50 and 150, give 200 + 100 = 300. A matching line
                                // with no '~' throws, which returns bz.
                                string[] strArray2 = strArray[i].Split(new char[] { '~' });
                                num += TextToNum(strArray2[1]) - TextToNum(strArray2[0]);
                            }
                        }
                    }
                }
                else
                {
                    // A single range with no '~' throws here, and bz is returned.
                    string[] strArray3 = length.Split(new char[] { '~' });
                    num = TextToNum(strArray3[1]) - TextToNum(strArray3[0]);
                }
                if (num != 0.0)
                {
                    // The text before the first '*' in gsjs is the count. Counts of 1 or less
                    // leave the remark as it was.
                    string[] strArray4 = gsjs.Split(new char[] { '*' });
                    int num3 = TextToInt(strArray4[0]) - 1;
                    if (num3 > 0)
                    {
                        // A total of 300 over a count of 4 gives 300 / 3 = 100 per step.
                        double num2 = num / (TextToNum(strArray4[0]) - 1f);
                        if (bz != "")
                        {
                            // Only the first text matching the stored pattern is removed from the
                            // remark before the new prefix is added.
                            string str2 = Regex.Match(bz, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20210)).Value;
                            if (str2 != "")
                            {
                                bz = bz.Replace(str2, "");
                            }
                        }
                        // Settings other than these two leave the increment unscaled; under the
                        // first one, 100 becomes 100000.
                        if (TableSetup.Lb_cddw == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20312))
                        {
                            num2 *= 1000.0;
                        }
                        else if (TableSetup.Lb_cddw == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20318))
                        {
                            num2 *= 10.0;
                        }
                        // Math.Round on a decimal rounds halves to even, so 2.5 gives 2 and 3.5
                        // gives 4.
                        object[] objArray = new object[] { nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20326), Math.Round(Convert.ToDecimal(num2)), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20332), bz };
                        str = string.Concat(objArray);
                    }
                }
            }
            catch
            {
            }
            return str;
        }

        /// <summary>
        /// Returns {0, 0} when the outer pattern does not match. Each later pattern only looks
        /// inside the first outer match. When the third pattern finds nothing, the second value
        /// copies the first, so a lone 12 yields {12, 12}.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int[] eryuancai(string str)
        {
            int[] numArray = new int[2];
            string pattern = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20342);
            if (!Regex.IsMatch(str, pattern))
            {
                return numArray;
            }
            string input = Regex.Match(str, pattern).Value;
            numArray[0] = TextToInt(Regex.Match(input, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20414)).Value);
            if (Regex.Match(input, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20420)).Value != "")
            {
                numArray[1] = TextToInt(Regex.Match(input, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20426)).Value);
            }
            else
            {
                numArray[1] = numArray[0];
            }
            return numArray;
        }

        /// <summary>
        /// The first character of gsjs picks a coefficient from the four TableSetup.Yslxs settings,
        /// defaulting to 1; the rest, str3, serves as both number and table key. Placeholders in
        /// cljs are then replaced with str3-keyed values, either from the instance maps (when
        /// bool_cljs and ia both hold) or from TableSetup tables, before the text and num go to
        /// EvalCutLength.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private string CutLengthFromFormula(string cljs, string gsjs, string bz)
        {
            string str = cljs;
            // An empty gsjs throws here, outside the try, so the exception reaches the caller.
            string str2 = gsjs.Substring(0, 1);
            string str3 = gsjs.Substring(1);
            float num = 0f;
            float num2 = 1f;
            if (str2 == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20432))
            {
                if (this.bool_cljs && this.ia)
                {
                    // num is nonzero only for the first prefix: str3 "12" with a table value of 3
                    // gives 36. A non-numeric str3 throws outside the try.
                    num = Convert.ToSingle(str3) * TextToNum(Convert.ToString(TCD2Map[str3]));
                }
                else
                {
                    num = Convert.ToSingle(str3) * TextToNum(Convert.ToString(TableSetup.Has_bjwg[str3]));
                }
                num2 = TableSetup.Yslxs1;
            }
            else if (str2 == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20438))
            {
                num2 = TableSetup.Yslxs2;
            }
            else if (str2 == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20444))
            {
                num2 = TableSetup.Yslxs3;
            }
            else if (str2 == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20450))
            {
                num2 = TableSetup.Yslxs4;
            }
            try
            {
                if (str.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20456)))
                {
                    // Puts the string form of Math.PI in place of a token so the formula can be
                    // evaluated as plain numbers.
                    str = str.Replace(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20464), Convert.ToString(Math.PI));
                }
                if (this.bool_cljs && this.ia)
                {
                    if (str.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20472)))
                    {
                        // Half the table value times the coefficient: 20 with a coefficient of 1.5
                        // gives 15.
                        float single1 = TextToNum(Convert.ToString(Ejsons[str3])) / 2f * num2;
                        str = str.Replace(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20478), string.Concat(new object[] { nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20484), str3, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20490), single1 }));
                    }
                    if (str.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20496)))
                    {
                        // Only one of this substitution and the next is applied, checked in this
                        // order. Each inserts str3, a separator and the looked-up value.
                        str = str.Replace(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20504), str3 + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20512) + Hitils[str3]);
                    }
                    else if (str.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20518)))
                    {
                        str = str.Replace(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20526), str3 + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20534) + TCDMap[str3]);
                    }
                    if (str.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20540)))
                    {
                        str = str.Replace(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20548), str3 + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20556) + TCD2Map[str3]);
                    }
                }
                else
                {
                    // Mirrors the branch above but reads the TableSetup tables instead of the
                    // instance maps.
                    if (str.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20562)))
                    {
                        float single2 = TextToNum(Convert.ToString(TableSetup.Has_jsdkj[str3])) / 2f * num2;
                        str = str.Replace(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20568), string.Concat(new object[] { nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20574), str3, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20580), single2 }));
                    }
                    if (str.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20586)))
                    {
                        str = str.Replace(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20594), str3 + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20602) + TableSetup.Has_gkcd[str3]);
                    }
                    else if (str.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20608)))
                    {
                        str = str.Replace(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20616), str3 + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20624) + TableSetup.Has_lgwg[str3]);
                    }
                    if (str.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20630)))
                    {
                        str = str.Replace(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20638), str3 + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20646) + TableSetup.Has_bjwg[str3]);
                    }
                }
                // Text still matching this pattern gets a fixed result instead of being evaluated.
                if (Regex.IsMatch(str, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20652)))
                {
                    return nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20670);
                }
            }
            catch
            {
                // Any failure during substitution shows the formula code to the user and returns a
                // fixed result.
                MessageBox.Show(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20684) + gsjs + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20714), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20732), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                return nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(20744);
            }
            // num carries the extra amount computed for the first prefix; for the other prefixes
            // it is zero.
            return EvalCutLength(str, bz, num);
        }
    }
}
