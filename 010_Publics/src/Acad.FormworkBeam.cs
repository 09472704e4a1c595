/*
 * Lets the user select drawing entities, reads the trimmed text of each selected item and pulls
 * beam and section values out of it with regular expressions whose patterns come from StringTable
 * lookups. Each method builds its own selection set from a looked-up name, walks it by index and
 * stores the item being handled in the shared currentEntity, CurrentLine or CurrentPolyline
 * fields, which are overwritten on every pass. Values go back either through ref parameters or as
 * a return value. Entities whose text matched are recoloured with the caller's color. The last
 * method also writes length text on selected lines and polylines.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using ToCAD;

namespace Publics
{
	public partial class Acad : Methods
	{
        /// <summary>
        /// 选取平面结构梁配筋数据
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void MB_PickBeamData(ref string gjmc, ref int sl, ref int ks, ref string tiao, ref float Bcc, ref float Hcc, int color)
        {
            // A looked-up file is played before the selection prompt, so it runs before the user
            // picks anything.
            PlayFile(StringTable.StringLookup.pIFxCpRCA9(22274));
            SelectionSet selectionSet = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(22292), "");
            // The count is read once here, so the loop bound does not change while the items are
            // processed.
            int num2 = GetSelectionCount(selectionSet);
            int num = 0;
            while (num < num2)
            {
                try
                {
                    this.currentEntity = (Entity)GetSelectionItem(selectionSet, num);
                    string text = (string)TrimText(GetTextString(this.currentEntity));
                    // Records whether any of the pattern checks below matched, so that only
                    // entities that supplied data get recoloured.
                    bool flag = false;
                    Match match;
                    string pattern = StringTable.StringLookup.pIFxCpRCA9(22304);
                    if (RegexIsMatch(text, pattern))
                    {
                        match = (Match)RegexMatch(text, pattern);
                        // The capture from the first pattern is appended to gjmc, and the capture
                        // from the second is prepended. For example, starting from "", a text
                        // giving "X" and then a text giving "Y" leaves "YX". Because gjmc is a ref
                        // value, whatever the caller passed in is kept and built on.
                        gjmc = (string)ConcatTwoStrings(gjmc, GetCaptureValue(match));
                        flag = true;
                    }
                    string pattern2 = StringTable.StringLookup.pIFxCpRCA9(22366);
                    if (RegexIsMatch(text, pattern2))
                    {
                        match = (Match)RegexMatch(text, pattern2);
                        gjmc = (string)ConcatTwoStrings(GetCaptureValue(match), gjmc);
                        flag = true;
                    }
                    string pattern3 = StringTable.StringLookup.pIFxCpRCA9(22382);
                    // Texts that contain the looked-up substring are skipped even when they match.
                    // Bcc and Hcc come from two named groups and are parsed as integers, and a
                    // later matching entity overwrites the values of an earlier one.
                    if (!StringContains(text, StringTable.StringLookup.pIFxCpRCA9(22448)) && RegexIsMatch(text, pattern3))
                    {
                        match = (Match)RegexMatch(text, pattern3);
                        Bcc = ParseInt2(GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.pIFxCpRCA9(22454))));
                        Hcc = ParseInt2(GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.pIFxCpRCA9(22460))));
                        flag = true;
                    }
                    string pattern4 = StringTable.StringLookup.pIFxCpRCA9(22466);
                    if (RegexIsMatch(text, pattern4))
                    {
                        match = (Match)RegexMatch(text, pattern4);
                        // sl is taken from the first numbered group. If several selected texts
                        // match, the last one in selection order wins.
                        sl = ParseInt2(GetCaptureValue(GetGroupByIndex(GetMatchGroups(match), 1)));
                        flag = true;
                    }
                    // Both the substring test and the pattern test must pass. ks and tiao are then
                    // read from named groups of the pattern passed to RegexMatch.
                    if (StringContains(text, StringTable.StringLookup.pIFxCpRCA9(22500)) && RegexIsMatch(text, StringTable.StringLookup.pIFxCpRCA9(22506)))
                    {
                        match = (Match)RegexMatch(text, StringTable.StringLookup.pIFxCpRCA9(22550));
                        ks = ParseInt2(GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.pIFxCpRCA9(22638))));
                        tiao = (string)GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.pIFxCpRCA9(22644)));
                        flag = true;
                    }
                    if (flag)
                    {
                        SetEntityColor(this.currentEntity, color);
                    }
                }
                catch
                {
                }
                // The index is advanced after the empty catch, so an entity that throws, for
                // example one with no readable text, is skipped instead of stopping the loop.
                num++;
            }
        }

        /// <summary>
        /// Returns one string[4] for each matching text entity: two named-group values, then the X
        /// and Y of its insertion point formatted with looked-up format strings. The list is empty
        /// if nothing matched.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public List<string[]> MB_NormalPositionSection(int color)
        {
            List<string[]> list = new List<string[]>();
            BoFang(StringTable.StringLookup.pIFxCpRCA9(22650));
            SelectionSet selectionSet = BuildSelectionSet(StringTable.StringLookup.pIFxCpRCA9(22662), "");
            int num = 0;
            // This method uses the selection set's Count and indexer directly, and Count is
            // re-read on each pass.
            while (num < selectionSet.Count)
            {
                try
                {
                    this.currentEntity = selectionSet[num];
                    string text = this.currentEntity.TextString.Trim();
                    string text2 = StringTable.StringLookup.pIFxCpRCA9(22674);
                    // As in the other methods, a text containing the excluded substring is ignored
                    // even when the pattern matches.
                    if (!text.Contains(StringTable.StringLookup.pIFxCpRCA9(22740)) && Regex.IsMatch(text, text2))
                    {
                        string[] array = new string[4];
                        Match match = Regex.Match(text, text2);
                        array[0] = match.Groups[StringTable.StringLookup.pIFxCpRCA9(22746)].Value;
                        array[1] = match.Groups[StringTable.StringLookup.pIFxCpRCA9(22752)].Value;
                        // Indices 0 and 1 of InsertionPoint are taken as the X and Y coordinates.
                        array[2] = this.currentEntity.InsertionPoint[0].ToString(StringTable.StringLookup.pIFxCpRCA9(22758));
                        array[3] = this.currentEntity.InsertionPoint[1].ToString(StringTable.StringLookup.pIFxCpRCA9(22764));
                        list.Add(array);
                        this.currentEntity.Color = color;
                    }
                }
                catch
                {
                }
                num++;
            }
            return list;
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
        public double[] MB_NormalPositionSection_tiao(int color)
        {
            // Both values stay 0 if no selected text matches. Otherwise the last matching entity
            // in selection order supplies them.
            double[] array = new double[2];
            PlayFile(StringTable.StringLookup.pIFxCpRCA9(22770));
            SelectionSet selectionSet = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(22782), "");
            int num = 0;
            while (num < GetSelectionCount(selectionSet))
            {
                try
                {
                    this.currentEntity = (Entity)GetSelectionItem(selectionSet, num);
                    string text = (string)TrimText(GetTextString(this.currentEntity));
                    string pattern = StringTable.StringLookup.pIFxCpRCA9(22794);
                    if (!StringContains(text, StringTable.StringLookup.pIFxCpRCA9(22860)) && RegexIsMatch(text, pattern))
                    {
                        Match match = (Match)RegexMatch(text, pattern);
                        array[0] = ParseDouble(GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.pIFxCpRCA9(22866))));
                        array[1] = ParseDouble(GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.pIFxCpRCA9(22872))));
                        SetEntityColor(this.currentEntity, color);
                    }
                }
                catch
                {
                }
                num++;
            }
            return array;
        }

        /// <summary>
        /// Labels each selected line with its processed length, placed at its midpoint with text
        /// height bzzg. Polylines are passed to BuildCurveLayout with the same height.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void DimensionLineSize(float bzzg)
        {
            PlayFile(StringTable.StringLookup.pIFxCpRCA9(22878));
            SelectionSet selectionSet = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(22892), "");
            int num = 0;
            while (num < GetSelectionCount(selectionSet))
            {
                try
                {
                    if (AreStringsEqual2(GetObjectName(GetSelectionItem(selectionSet, num)), StringTable.StringLookup.pIFxCpRCA9(22926)))
                    {
                        this.CurrentLine = (Entity)GetSelectionItem(selectionSet, num);
                        double[] point = new double[3];
                        // The midpoint averages the start and end coordinates; for example, (0,0)
                        // and (100,40) give (50,20). point[2] is never set, so Z stays at the
                        // array default of 0.
                        point[0] = (((double[])GetStartPoint(this.CurrentLine))[0] + ((double[])GetEndPoint(this.CurrentLine))[0]) / 2.0;
                        point[1] = (((double[])GetStartPoint(this.CurrentLine))[1] + ((double[])GetEndPoint(this.CurrentLine))[1]) / 2.0;
                        this.currentEntity = (Entity)CreateText(ConcatObject(ceiling(GetLength2(this.CurrentLine), 5)), point, bzzg);
                    }
                    else if (AreStringsEqual2(GetObjectName(GetSelectionItem(selectionSet, num)), StringTable.StringLookup.pIFxCpRCA9(22946)))
                    {
                        this.CurrentPolyline = (Entity)GetSelectionItem(selectionSet, num);
                        // BuildCurveLayout is given the text height, and any text it creates is
                        // handled there.
                        BuildCurveLayout(this.CurrentPolyline, bzzg);
                    }
                }
                catch (Exception ex)
                {
                    // Unlike the other methods, a failure here is shown in an exclamation message
                    // box instead of being silently ignored, and the loop then moves on to the
                    // next item.
                    ShowMessage2(GetExceptionMessage(ex), StringTable.StringLookup.pIFxCpRCA9(22974), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                }
                num++;
            }
        }
    }
}
