/*
 * Reads annotation text from a drawing selection and spreads it into the caller's ref strings and
 * count. PickTieBeamData walks each selected entity and tests its trimmed text against a fixed
 * order of regex patterns taken from the string table. It writes the matched groups into the
 * matching ref parameter. Every text that supplies a value is recoloured with the given color.
 * Values build up across all entities in one call, so both the selection order and the values the
 * caller passes in shape the result.
 */
using ToCAD;
using Publics;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;

namespace Publics
{
    public partial class Acad : Methods
    {
        /// <summary>
        /// The ref parameters are both input and output. lianghao is extended rather than replaced,
        /// and mianjin, dijin and spj are partly filled only while empty, so callers should pass
        /// empty strings to start fresh.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void PickTieBeamData(ref string lianghao, ref int sl, ref string jiemian, ref string gujin, ref string mianjin, ref string dijin, ref string spj, ref string lagou, int color)
        {
            // If the selection holds no entities, the loop body never runs and every ref keeps the
            // value it came in with.
            SelectionSet lhtjssf = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.GetString(18202), "");
            int lianghaotuijianshuliang = GetSelectionCount(lhtjssf);

            for (int n = 0; n < lianghaotuijianshuliang; n++)
            {
                // An exception while reading one entity drops only that entity. Writes already
                // made to the refs stay in place, and the loop moves to the next entity.
                try
                {
                    // currentEntity is a shared field, so after the loop it still holds the last
                    // entity read.
                    currentEntity = (Entity)GetSelectionItem(lhtjssf, n);
                    string shuju = (string)TrimText(GetTextString(currentEntity));
                    // The four pattern checks that follow are not exclusive. One text can set
                    // several of lianghao, jiemian and sl in a single pass.
                    bool lagoutrueorfalse = false;
                    Match match;

                    string l1 = StringTable.StringLookup.GetString(18214);
                    if (RegexIsMatch(shuju, l1))
                    {
                        match = (Match)RegexMatch(shuju, l1);
                        // This capture is appended after the existing lianghao. For example, "B"
                        // plus capture "C" gives "BC".
                        lianghao = (string)ConcatTwoStrings(lianghao, GetCaptureValue(match));
                        lagoutrueorfalse = true;
                    }

                    string ljs = StringTable.StringLookup.GetString(18270);
                    if (RegexIsMatch(shuju, ljs))
                    {
                        match = (Match)RegexMatch(shuju, ljs);
                        // This capture is put before lianghao. Continuing the example, capture "A"
                        // turns "BC" into "ABC".
                        lianghao = (string)ConcatTwoStrings(GetCaptureValue(match), lianghao);
                        lagoutrueorfalse = true;
                    }

                    string lahss = StringTable.StringLookup.GetString(18286);
                    // Text that contains the string-table substring is skipped here even when the
                    // pattern would match.
                    if (!StringContains(shuju, StringTable.StringLookup.GetString(18352)) && RegexIsMatch(shuju, lahss))
                    {
                        match = (Match)RegexMatch(shuju, lahss);
                        jiemian = (string)ConcatThreeStrings(
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(18358))),
                            StringTable.StringLookup.GetString(18364),
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(18370))));
                        lagoutrueorfalse = true;
                    }

                    lahss = StringTable.StringLookup.GetString(18376);
                    if (RegexIsMatch(shuju, lahss))
                    {
                        match = (Match)RegexMatch(shuju, lahss);
                        // Group 1 is parsed as an int, and a later matching entity overwrites sl.
                        sl = ParseInt2(GetCaptureValue(GetGroupByIndex(GetMatchGroups(match), 1)));
                        lagoutrueorfalse = true;
                    }

                    // Text that hit any of the four checks above is finished and never reaches the
                    // patterns below.
                    if (lagoutrueorfalse)
                    {
                        SetEntityColor(currentEntity, color);
                        continue;
                    }

                    // Placeholders are swapped for the four global level references only for the
                    // patterns below, so the checks above saw the raw text.
                    string lgs = ReplacePlaceholders(shuju, GlobalSetup.FirstLevelRef, GlobalSetup.SecondLevelRef, GlobalSetup.ThirdLevelRef, GlobalSetup.FourthLevelRef);

                    lahss = StringTable.StringLookup.GetString(18410);
                    if (RegexIsMatch(lgs, lahss))
                    {
                        match = (Match)RegexMatch(lgs, lahss);
                        gujin = (string)ConcatFourStrings(
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(18580))),
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(18586))),
                            StringTable.StringLookup.GetString(18592),
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(18598))));
                        // The optional middle part is added only when its group captured
                        // something. An absent group therefore leaves no separator behind.
                        if (IsStringDifferent(GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(18604))), ""))
                        {
                            gujin = (string)ConcatThreeStrings(gujin, StringTable.StringLookup.GetString(18610),
                                GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(18616))));
                        }
                        gujin = (string)ConcatTwoStrings(gujin,
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(18622))));
                        SetEntityColor(currentEntity, color);
                        continue;
                    }

                    lahss = StringTable.StringLookup.GetString(18628);
                    if (RegexIsMatch(lgs, lahss))
                    {
                        match = (Match)RegexMatch(lgs, lahss);
                        string lhgs = (string)ConcatFourStrings(
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(18790))),
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(18796))),
                            StringTable.StringLookup.GetString(18802),
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(18808))));
                        if (IsStringDifferent(GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(18814))), ""))
                        {
                            lhgs = (string)ConcatThreeStrings(lhgs, StringTable.StringLookup.GetString(18820),
                                GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(18826))));
                        }
                        // If the parsed value of lhgs is 12 and spj is still empty, lhgs becomes
                        // spj. A value of 8, or any value once spj is set, goes to lagou instead.
                        if (ParseFloatValue(lhgs) > 10f && AreStringsEqual2(spj, ""))
                        {
                            spj = lhgs;
                        }
                        else
                        {
                            lagou = lhgs;
                        }
                        SetEntityColor(currentEntity, color);
                        continue;
                    }

                    // This branch runs only when both patterns above failed. Unlike the other
                    // routes, it overwrites spj whatever spj held before.
                    lahss = StringTable.StringLookup.GetString(18832);
                    if (RegexIsMatch(lgs, lahss))
                    {
                        match = (Match)RegexMatch(lgs, lahss);
                        spj = (string)ConcatFourStrings(
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(18954))),
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(18960))),
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(18966))),
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(18972))));
                        SetEntityColor(currentEntity, color);
                        continue;
                    }

                    // As a last resort, each match of this pattern fills the first empty slot
                    // among mianjin, dijin and spj. Starting from all three empty, matches A, B, C
                    // give mianjin=A, dijin=B, spj=C, and a fourth match D is dropped.
                    Regex reg11 = new Regex(StringTable.StringLookup.GetString(18978));
                    Match m1 = (Match)MatchPattern(reg11, lgs);
                    while (IsGroupSuccess(m1))
                    {
                        if (AreStringsEqual2(mianjin, ""))
                        {
                            mianjin = (string)GetCaptureValue(m1);
                        }
                        else if (AreStringsEqual2(dijin, ""))
                        {
                            dijin = (string)GetCaptureValue(m1);
                        }
                        else if (AreStringsEqual2(spj, ""))
                        {
                            spj = (string)GetCaptureValue(m1);
                        }
                        // The colour is set on every match, so text with no match keeps its
                        // original colour.
                        SetEntityColor(currentEntity, color);
                        m1 = (Match)GetNextMatch(m1);
                    }
                }
                catch
                {
                }
            }
        }
    }
}
