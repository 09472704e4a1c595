/*
 * Gathers values from the current CAD selection and returns them as text. PickPillarData plays a
 * prompt and puts the global level references into each selected text. It then fills the three ref
 * strings in turn from the texts that match a pattern. ExtractEntityText loads the selection into
 * a three-column table of value, X and Y, then returns either the single value or all values
 * sorted and joined. Both walk the selection through the inherited helper methods, and both write
 * the shared currentEntity field while they iterate.
 */
using ToCAD;
using System.Data;
using System.Text.RegularExpressions;

namespace Publics
{
    public partial class Acad : Methods
    {
        /// <summary>
        /// 从CAD中收集凸砼柱数据
        /// </summary>
        public void PickPillarData(ref string jiaojin, ref string Bce, ref string Hce, int color)
        {
            // The prompt plays before the selection is taken. The selection order that follows
            // decides which ref string each match lands in.
            PlayFile(StringTable.StringLookup.pIFxCpRCA9(20544));
            var ss = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(20556), "");
            var count = GetSelectionCount(ss);
            for (var i = 0; i < count; i++)
            {
                // An exception while reading one entity drops only that entity, and the loop goes
                // on to the next one.
                try
                {
                    currentEntity = (Entity)GetSelectionItem(ss, i);
                    var w = (string)TrimText(GetTextString(currentEntity));

                    // The placeholders are replaced with GlobalSetup's first to fourth level
                    // references before matching, so the pattern sees the expanded text.
                    var pp = ReplacePlaceholders(w, GlobalSetup.FirstLevelRef, GlobalSetup.SecondLevelRef, GlobalSetup.ThirdLevelRef, GlobalSetup.FourthLevelRef);
                    var pattern = StringTable.StringLookup.pIFxCpRCA9(20580);
                    // A text that does not match leaves all three ref strings unchanged.
                    if (!RegexIsMatch(pp, pattern))
                    {
                        continue;
                    }

                    var l = (Match)RegexMatch(pp, pattern);
                    // The result joins three parts in this order: the first named group, then what
                    // MatchPattern returns for the whole expanded text, then the second named
                    // group.
                    var r = (string)ConcatThreeStrings(
                        GetCaptureValue(GetGroupByName(GetMatchGroups(l), StringTable.StringLookup.pIFxCpRCA9(20670))),
                        MatchPattern(pp),
                        GetCaptureValue(GetGroupByName(GetMatchGroups(l), StringTable.StringLookup.pIFxCpRCA9(20676))));
                    // Matches fill the slots in order: the first goes to jiaojin, the second to
                    // Bce, and each later one to Hce, overwriting the one before. If all three are
                    // empty on entry and the matches are A, B, C, D, the result is jiaojin=A,
                    // Bce=B, Hce=D. If jiaojin is non-empty on entry, the first match goes
                    // straight to Bce.
                    if (!AreStringsEqual2(jiaojin, ""))
                    {
                        if (!AreStringsEqual2(Bce, ""))
                        {
                            Hce = r;
                        }
                        else
                        {
                            Bce = r;
                        }
                    }
                    else
                    {
                        jiaojin = r;
                    }
                }
                catch
                {

                }
            }
        }

        /// <summary>
        /// 取得物件資訊
        /// </summary>
        private string ExtractEntityText(string TM)
        {
            string status = "";
            DataTable dt;
            SelectionSet picset;
            int i, rows;
            DataRow dr;
            Entity com;
            string Bh;
            double[] pot;
            string FSold;
            string[] sArray;
            DataTable sortedTable;

            // Column 0 holds the value, and columns 1 and 2 hold the X and Y of the entity's text
            // position or insertion point.
            dt = new DataTable();
            AddColumn(GetTableColumns(dt), StringTable.StringLookup.pIFxCpRCA9(20190), GetTypeFromHandle(GetTypeHandleFromToken(16777226)));
            AddColumn(GetTableColumns(dt), StringTable.StringLookup.pIFxCpRCA9(20202), GetTypeFromHandle(GetTypeHandleFromToken(16777316)));
            AddColumn(GetTableColumns(dt), StringTable.StringLookup.pIFxCpRCA9(20216), GetTypeFromHandle(GetTypeHandleFromToken(16777316)));

            // TM picks which of two prompts is played. Any other TM plays no prompt but still goes
            // on to the selection.
            if (AreStringsEqual2(TM, StringTable.StringLookup.pIFxCpRCA9(20230)))
            {
                PlayFile(StringTable.StringLookup.pIFxCpRCA9(20236));
            }
            else if (AreStringsEqual2(TM, StringTable.StringLookup.pIFxCpRCA9(20252)))
            {
                PlayFile(StringTable.StringLookup.pIFxCpRCA9(20258));
            }

            picset = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(20274), "");
            rows = GetSelectionCount(picset);
            for (i = 0; i < rows; i++)
            {
                // A row is created and added for every selected entity, even one whose object name
                // matches no branch. Such a row keeps DBNull values, which read back as empty
                // strings.
                dr = (DataRow)CreateRow(dt);
                if (AreStringsEqual2(GetObjectName(GetSelectionItem(picset, i)), StringTable.StringLookup.pIFxCpRCA9(20318)))
                {
                    com = (Entity)GetSelectionItem(picset, i);
                    FSold = (string)GetTextOverride(com);
                    // A non-empty text override that matches the pattern is parsed with ParseInt2
                    // and used. Otherwise the rounded measurement is used, so an override changes
                    // the reported value.
                    if (IsStringDifferent(FSold, "") && RegexIsMatch(FSold, StringTable.StringLookup.pIFxCpRCA9(20362)))
                    {
                        SetRowValueByIndex(dr, 0, ParseInt2(FSold));
                    }
                    else
                    {
                        SetRowValueByIndex(dr, 0, RoundValue(GetMeasurement(com)));
                    }
                    pot = (double[])GetTextPosition(com);
                    SetRowValueByIndex(dr, 1, pot[0]);
                    SetRowValueByIndex(dr, 2, pot[1]);
                }
                else if (AreStringsEqual2(GetObjectName(GetSelectionItem(picset, i)), StringTable.StringLookup.pIFxCpRCA9(20382)))
                {
                    com = (Entity)GetSelectionItem(picset, i);
                    FSold = (string)GetTextOverride(com);
                    // Same rule as the branch above, for the second object name and its own
                    // pattern.
                    if (IsStringDifferent(FSold, "") && RegexIsMatch(FSold, StringTable.StringLookup.pIFxCpRCA9(20426)))
                    {
                        SetRowValueByIndex(dr, 0, ParseInt2(FSold));
                    }
                    else
                    {
                        SetRowValueByIndex(dr, 0, RoundValue(GetMeasurement(com)));
                    }
                    pot = (double[])GetTextPosition(com);
                    SetRowValueByIndex(dr, 1, pot[0]);
                    SetRowValueByIndex(dr, 2, pot[1]);
                }
                else if (AreStringsEqual2(GetObjectName(GetSelectionItem(picset, i)), StringTable.StringLookup.pIFxCpRCA9(20446)))
                {
                    // This branch writes the shared currentEntity field, while the other branches
                    // use the local com.
                    currentEntity = (Entity)GetSelectionItem(picset, i);
                    Bh = (string)TrimText(GetTextString(currentEntity));
                    SetRowValueByIndex(dr, 0, IsNumeric(Bh));
                    pot = (double[])GetInsertionPoint(currentEntity);
                    SetRowValueByIndex(dr, 1, pot[0]);
                    SetRowValueByIndex(dr, 2, pot[1]);
                }
                else if (AreStringsEqual2(GetObjectName(GetSelectionItem(picset, i)), StringTable.StringLookup.pIFxCpRCA9(20466)))
                {
                    com = (Entity)GetSelectionItem(picset, i);
                    sArray = (string[])SplitText(GetTextString(com), new char[] { ';' });
                    // Only the text after the last ';' is kept.
                    Bh = sArray[sArray.Length - 1];
                    SetRowValueByIndex(dr, 0, IsNumeric(Bh));
                    pot = (double[])GetInsertionPoint(com);
                    SetRowValueByIndex(dr, 1, pot[0]);
                    SetRowValueByIndex(dr, 2, pot[1]);
                }
                AddRow(GetTableRows(dt), dr);
            }

            // A single row returns its value without sorting or joining. Zero rows fall to the
            // else branch and join an empty array.
            if (GetCollectionCount(GetTableRows(dt)) == 1)
            {
                status = GetRowValueByIndex(GetRowByIndex(GetTableRows(dt), 0), 0).ToString();
            }
            else
            {
                // TM chooses between two sort expressions on the default view. The view is then
                // copied to a new table so the rows can be read in sorted order.
                if (AreStringsEqual2(TM, StringTable.StringLookup.pIFxCpRCA9(20488)))
                {
                    SetViewSort(GetDefaultView(dt), StringTable.StringLookup.pIFxCpRCA9(20494));
                }
                else
                {
                    SetViewSort(GetDefaultView(dt), StringTable.StringLookup.pIFxCpRCA9(20516));
                }
                sortedTable = (DataTable)ConvertViewToTable(GetDefaultView(dt));
                sArray = new string[GetCollectionCount(GetTableRows(sortedTable))];
                for (i = 0; i < GetCollectionCount(GetTableRows(sortedTable)); i++)
                {
                    sArray[i] = GetRowValueByIndex(GetRowByIndex(GetTableRows(sortedTable), i), 0).ToString();
                }
                // The values are joined in the view's sorted order with the separator string. For
                // example, three rows give value1, separator, value2, separator, value3.
                status = (string)JoinStrings2(StringTable.StringLookup.pIFxCpRCA9(20538), sArray);
            }
            return status;
        }
    }
}
