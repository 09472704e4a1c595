/*
 * These methods prompt the user to pick drawing objects and turn their text or attached data into
 * string results. The two data-gathering methods follow the same order: play a prompt file, take a
 * selection, read labels from it, then sum the values of later selections into fixed result slots.
 * PickFloorReinforcingBars resolves one bar label from picked text, a regex, a lookup table or
 * user input. PickReinforcingBarsData gathers six extended-data strings plus coordinates for each
 * picked object and recolours it. The fields currentEntity and CurrentPolyline are overwritten
 * during picking.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using ToCAD;

namespace Publics
{
	public partial class Acad : Methods
	{
        /// <summary>
        /// Fills five result slots: slots 0 to 4 come from the first selection, in pick order, and
        /// slots 3 and 4 are then overwritten by the two totals below. A first selection of six or
        /// more objects has its extra picks ignored.
        /// </summary>
        public string[] shiquchengtaishuju()
        {
            string[] strArray = new string[] { "", "", "", "", "" };
            PlayFile(StringTable.StringLookup.pIFxCpRCA9(16248));
            SelectionSet Select = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(16266), "");
            int Length = GetSelectionCount(Select);
            // MinValue caps how many picks are read; if fewer are picked, the remaining slots keep
            // their empty strings until any later overwrite.
            for (int i = 0; i < MinValue(Length, 5); i++)
            {
                string str = "";
                // Objects whose type name differs from the looked-up name have their whole text
                // trimmed. Matching objects have their text split on semicolons and keep only the
                // last piece, so "a;b;c" gives "c", and text with no semicolon is kept whole. Only
                // the first branch updates the shared currentEntity field.
                if (!AreStringsEqual2(GetObjectName(GetSelectionItem(Select, i)), StringTable.StringLookup.pIFxCpRCA9(16290)))
                {
                    currentEntity = (Entity)GetSelectionItem(Select, i);
                    str = (string)TrimText(GetTextString(currentEntity));
                }
                else
                {
                    Entity Unit = (Entity)GetSelectionItem(Select, i);
                    char[] separator = new char[] { ';' };
                    string[] strArray3 = (string[])SplitText(GetTextString(Unit), separator);
                    str = strArray3[strArray3.Length - 1];
                }
                // Slot 0 keeps its text as read. Every later label first has the level references
                // substituted, and then ExtractValue reduces it to a value.
                if (i > 0)
                {
                    str = ReplacePlaceholders(str, GlobalSetup.FirstLevelRef, GlobalSetup.SecondLevelRef, GlobalSetup.ThirdLevelRef, GlobalSetup.FourthLevelRef);
                    str = ExtractValue(str);
                }
                strArray[i] = str;
            }

            PlayFile(StringTable.StringLookup.pIFxCpRCA9(16312));
            Select = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(16328), "");
            // Each picked object's parsed value is rounded and cast to int before it is added. An
            // empty selection leaves the total at 0, which is still written to the slot.
            int total = 0;
            for (int i = 0; i < GetSelectionCount(Select); i++)
            {
                total += (int)RoundValue(ParseEntityValue((Entity)GetSelectionItem(Select, i)));
            }
            // The total is stored as a string and replaces whatever the first selection put in
            // slot 3.
            strArray[3] = (string)ConcatObject(total);

            PlayFile(StringTable.StringLookup.pIFxCpRCA9(16372));
            Select = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(16388), "");
            total = 0;
            for (int i = 0; i < GetSelectionCount(Select); i++)
            {
                total += (int)RoundValue(ParseEntityValue((Entity)GetSelectionItem(Select, i)));
            }
            strArray[4] = (string)ConcatObject(total);
            return strArray;
        }

        /// <summary>
        /// Fills nine slots: up to six labels from the first selection go into slots 0 to 5, and
        /// three later selections each sum into slots 6, 7 and 8. Because the totals sit after the
        /// label slots, none of the labels is overwritten. The label rules are the same as in
        /// shiquchengtaishuju.
        /// </summary>
        public string[] shiquerzhuangchengtaishuju()
        {
            string[] strArray = new string[] { "", "", "", "", "", "", "", "", "" };
            PlayFile(StringTable.StringLookup.pIFxCpRCA9(16432));
            SelectionSet Select = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(16450), "");
            int Length = GetSelectionCount(Select);
            for (int i = 0; i < MinValue(Length, 6); i++)
            {
                string str = "";
                if (!AreStringsEqual2(GetObjectName(GetSelectionItem(Select, i)), StringTable.StringLookup.pIFxCpRCA9(16474)))
                {
                    currentEntity = (Entity)GetSelectionItem(Select, i);
                    str = (string)TrimText(GetTextString(currentEntity));
                }
                else
                {
                    Entity Item = (Entity)GetSelectionItem(Select, i);
                    char[] separator = new char[] { ';' };
                    string[] strArray3 = (string[])SplitText(GetTextString(Item), separator);
                    str = strArray3[strArray3.Length - 1];
                }
                if (i > 0)
                {
                    str = ReplacePlaceholders(str, GlobalSetup.FirstLevelRef, GlobalSetup.SecondLevelRef, GlobalSetup.ThirdLevelRef, GlobalSetup.FourthLevelRef);
                    str = ExtractValue(str);
                }
                strArray[i] = str;
            }

            PlayFile(StringTable.StringLookup.pIFxCpRCA9(16496));
            Select = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(16508), "");
            int total = 0;
            for (int i = 0; i < GetSelectionCount(Select); i++)
            {
                total += (int)RoundValue(ParseEntityValue((Entity)GetSelectionItem(Select, i)));
            }
            strArray[6] = (string)ConcatObject(total);

            PlayFile(StringTable.StringLookup.pIFxCpRCA9(16552));
            Select = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(16564), "");
            total = 0;
            for (int i = 0; i < GetSelectionCount(Select); i++)
            {
                total += (int)RoundValue(ParseEntityValue((Entity)GetSelectionItem(Select, i)));
            }
            strArray[7] = (string)ConcatObject(total);

            PlayFile(StringTable.StringLookup.pIFxCpRCA9(16608));
            Select = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(16620), "");
            total = 0;
            for (int i = 0; i < GetSelectionCount(Select); i++)
            {
                total += (int)RoundValue(ParseEntityValue((Entity)GetSelectionItem(Select, i)));
            }
            strArray[8] = (string)ConcatObject(total);
            return strArray;
        }

        /// <summary>
        /// Resolves a bar label in up to three stages. First, picked text has its level references
        /// substituted and is matched against a pattern; the result joins two named groups, a fixed
        /// string and a third group. If no text is picked, the user is prompted instead, with wzmpj
        /// as the default. Finally, if the result is still empty and the text is 1 to 5 characters
        /// long, it is looked up in has_zdybh.
        /// </summary>
        public string PickFloorReinforcingBars(string info, string wzmpj, Hashtable has_zdybh)
        {
            string str = "";
            string text = PickText(info, GlobalSetup.sqhwzys);
            if (!IsStringEmpty(text))
            {
                text = ReplacePlaceholders(text, GlobalSetup.FirstLevelRef, GlobalSetup.SecondLevelRef, GlobalSetup.ThirdLevelRef, GlobalSetup.FourthLevelRef);
                string pattern = StringTable.StringLookup.pIFxCpRCA9(16706);
                // When the pattern does not match, str stays empty, so short text can still reach
                // the table lookup below.
                if (RegexIsMatch(text, pattern))
                {
                    Match match = (Match)RegexMatch(text, pattern);
                    str = (string)ConcatFourStrings(
                        GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.pIFxCpRCA9(16870))),
                        GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.pIFxCpRCA9(16876))),
                        StringTable.StringLookup.pIFxCpRCA9(16882),
                        GetCaptureValue(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.pIFxCpRCA9(16888))));
                }
            }
            else
            {
                str = PromptInputString((string)ConcatThreeStrings(StringTable.StringLookup.pIFxCpRCA9(16664), wzmpj, StringTable.StringLookup.pIFxCpRCA9(16690)), wzmpj);
            }
            // text here is the substituted form. An empty pick skips the lookup because its length
            // is 0, so an empty prompt answer is returned as it is.
            if (AreStringsEqual2(str, "") && GetStringLength(text) > 0 && GetStringLength(text) < 6)
            {
                try
                {
                    // Any exception from the lookup or from calling ToString on its result falls
                    // through to a second prompt, again with wzmpj as the default.
                    str = GetHashtableValue(has_zdybh, text).ToString();
                }
                catch
                {
                    str = PromptInputString((string)ConcatTwoStrings(StringTable.StringLookup.pIFxCpRCA9(16894), wzmpj), wzmpj);
                }
            }
            return str;
        }

        /// <summary>
        /// Returns one ArrayList per picked object, each holding a six-string array followed by the
        /// object's coordinate array. An empty selection returns an empty list.
        /// </summary>
        public ArrayList PickReinforcingBarsData(int color)
        {
            ArrayList list2 = new ArrayList();
            PlayFile(StringTable.StringLookup.pIFxCpRCA9(16942));
            SelectionSet set = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(16956), "");
            for (int Index = 0; Index < GetSelectionCount(set); Index++)
            {
                CurrentPolyline = (Entity)GetSelectionItem(set, Index);
                // The extended data must hold at least six entries, and each of the first six must
                // be a string, or the indexing and casts below fail.
                List<object> list4 = (List<object>)GetExtendedData(CurrentPolyline, StringTable.StringLookup.pIFxCpRCA9(16980));
                string[] strArray = new string[6];
                strArray[0] = (string)list4[0];
                strArray[1] = (string)list4[1];
                strArray[2] = (string)list4[2];
                strArray[3] = (string)list4[3];
                strArray[4] = (string)list4[4];
                strArray[5] = (string)list4[5];
                double[] coordinates = (double[])GetCoordinates(CurrentPolyline);
                // The colour is applied only after the data and coordinates have been read, which
                // marks each object as picked.
                SetEntityColor(CurrentPolyline, color);
                ArrayList list3 = new ArrayList();
                AddToArrayList(list3, strArray);
                AddToArrayList(list3, coordinates);
                AddToArrayList(list2, list3);
            }
            return list2;
        }
    }
}
