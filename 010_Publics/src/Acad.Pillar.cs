/*
 * Reads text from the entities a user selects in the CAD drawing and sorts the pieces into the
 * caller's ref strings. PickPillarData plays a prompt, gets a selection set and takes each
 * selected entity's text. It runs that text through a chain of regex tests and writes each capture
 * into an output. Any entity that gives a value gets the given color. The outputs also act as
 * inputs: whether gujin1, gujin2, jiaojin and Bce are empty decides which slot the next value
 * fills. After the loop, jiemian may still be filled by a separate lookup.
 */
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;

namespace Publics
{
    public partial class Acad : Methods
    {
        /// <summary>
        /// Nothing is cleared on entry. A value the caller passes in stays unless a match
        /// overwrites it, and a non-empty value moves later fallback text on to the next slot.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void PickPillarData(string goujian, ref string zhuhao, ref string jiemian, ref string jiaojin, ref string Bce, ref string Hce, ref string gjlx, ref string gujin1, ref string gujin2, ref string gujin3, int color)
        {
            PlayFile(StringTable.StringLookup.GetString(19126));
            // The selection method is called by a looked-up name. Its result is cast to a
            // selection set, and only that set's count drives the loop.
            ToCAD.SelectionSet SS = (ToCAD.SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.GetString(19144), "");
            int count = GetSelectionCount(SS);
            for (int n = 0; n < count; n++)
            {
                // The empty catch means a bad cast, a missing group or any other failure on one
                // entity only skips that entity. Outputs it already wrote keep their values.
                try
                {
                    bool found = false;
                    string r = "";
                    // Entities of the one type named by the looked-up string have ';'-separated
                    // text, and only the last segment is kept, so "a;b;c" gives "c". Text from any
                    // other entity is trimmed and used whole.
                    if (!AreStringsEqual2(GetObjectName(GetSelectionItem(SS, n)), StringTable.StringLookup.GetString(19168)))
                    {
                        currentEntity = (ToCAD.Entity)GetSelectionItem(SS, n);
                        r = (string)TrimText(GetTextString(currentEntity));
                    }
                    else
                    {
                        currentEntity = (ToCAD.Entity)GetSelectionItem(SS, n);
                        string[] tmp = (string[])SplitText(GetTextString(currentEntity), new char[] { ';' });
                        r = tmp[tmp.Length - 1];
                    }

                    Match match;
                    // When the zhuhao pattern matches and r holds the looked-up marker, r is
                    // rewritten with the four GlobalSetup level references. The jiaojin test and
                    // every test after it then see the rewritten text.
                    if (RegexIsMatch(r, StringTable.StringLookup.GetString(19190)))
                    {
                        match = (Match)RegexMatch(r, StringTable.StringLookup.GetString(19224));
                        zhuhao = (string)GetCaptureValue(match);
                        found = true;
                        if (StringContains(r, StringTable.StringLookup.GetString(19258)))
                        {
                            r = ReplacePlaceholders(r, GlobalSetup.FirstLevelRef, GlobalSetup.SecondLevelRef, GlobalSetup.ThirdLevelRef, GlobalSetup.FourthLevelRef);
                        }
                        if (RegexIsMatch(r, StringTable.StringLookup.GetString(19266)))
                        {
                            match = (Match)RegexMatch(r, StringTable.StringLookup.GetString(19382));
                            jiaojin = (string)GetCaptureValue(match);
                        }
                    }

                    // This test does not depend on the zhuhao test, so one text can set several
                    // outputs. Each assignment is unconditional, so a later entity that matches
                    // replaces an earlier value.
                    if (RegexIsMatch(r, StringTable.StringLookup.GetString(19498)))
                    {
                        match = (Match)RegexMatch(r, StringTable.StringLookup.GetString(19564));
                        // jiemian is built from two named groups with a looked-up separator
                        // between them.
                        jiemian = (string)ConcatThreeStrings(
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(19630))),
                            StringTable.StringLookup.GetString(19636),
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(19642))));
                        found = true;
                    }

                    // This test only counts when the text is under 10 characters. Any longer text
                    // goes to the fallback unless an earlier test matched.
                    if (RegexIsMatch(r, StringTable.StringLookup.GetString(19648)) && GetStringLength(r) < 10)
                    {
                        match = (Match)RegexMatch(r, StringTable.StringLookup.GetString(19730));
                        gjlx = (string)ConcatThreeStrings(
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(19812))),
                            StringTable.StringLookup.GetString(19818),
                            GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(19824))));
                        found = true;
                    }

                    if (found)
                    {
                        SetEntityColor(currentEntity, color);
                    }
                    else
                    {
                        // Only text that none of the three tests recognized gets here.
                        // Placeholders are replaced first, so the pattern sees the expanded text.
                        string text = ReplacePlaceholders(r, GlobalSetup.FirstLevelRef, GlobalSetup.SecondLevelRef, GlobalSetup.ThirdLevelRef, GlobalSetup.FourthLevelRef);
                        string pattern = StringTable.StringLookup.GetString(19830);
                        if (RegexIsMatch(text, pattern))
                        {
                            match = (Match)RegexMatch(text, pattern);
                            text = (string)ConcatFourStrings(
                                GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(20004))),
                                GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(20010))),
                                StringTable.StringLookup.GetString(20016),
                                GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(20022))));
                            // The optional part is added, behind its own separator, only when its
                            // group captured something non-empty.
                            if (IsStringDifferent(GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(20028))), ""))
                            {
                                text = (string)ConcatThreeStrings(text, StringTable.StringLookup.GetString(20034), GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.GetString(20040))));
                            }

                            // The text goes to the first empty slot. If gujin1 is set and gujin2
                            // is empty, gujin2 gets it. Once both are set, every later text
                            // overwrites gujin3, so the last one wins.
                            if (AreStringsEqual2(gujin1, ""))
                            {
                                gujin1 = text;
                            }
                            else if (AreStringsEqual2(gujin2, ""))
                            {
                                gujin2 = text;
                            }
                            else
                            {
                                gujin3 = text;
                            }
                            SetEntityColor(currentEntity, color);
                        }
                        else
                        {
                            // Each match of this pattern fills jiaojin, then Bce, then Hce,
                            // whichever is empty first. Three matches with all three empty fill
                            // them in order, and a fourth overwrites Hce.
                            Regex regex = new Regex(StringTable.StringLookup.GetString(20046));
                            for (Match part = (Match)MatchPattern(regex, text); IsGroupSuccess(part); part = (Match)GetNextMatch(part))
                            {
                                // Empty matches are skipped, so they never take a slot and never
                                // recolor the entity.
                                if (!IsStringDifferent(GetCaptureValue(part), ""))
                                {
                                    continue;
                                }
                                if (AreStringsEqual2(jiaojin, ""))
                                {
                                    jiaojin = (string)GetCaptureValue(part);
                                }
                                else if (AreStringsEqual2(Bce, ""))
                                {
                                    Bce = (string)GetCaptureValue(part);
                                }
                                else
                                {
                                    Hce = (string)GetCaptureValue(part);
                                }
                                SetEntityColor(currentEntity, color);
                            }
                        }
                    }
                }
                catch
                {
                }
            }

            // This runs after all entities are read. jiemian is filled from two extracted texts
            // only if no entity supplied it and goujian equals the looked-up value.
            if (AreStringsEqual2(jiemian, "") && AreStringsEqual2(goujian, StringTable.StringLookup.GetString(20162)))
            {
                jiemian = (string)ConcatThreeStrings(ExtractEntityText(StringTable.StringLookup.GetString(20172)), StringTable.StringLookup.GetString(20178), ExtractEntityText(StringTable.StringLookup.GetString(20184)));
            }
        }
    }
}
