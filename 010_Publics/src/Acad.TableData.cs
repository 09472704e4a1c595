/*
 * Reads the current selection from the drawing and turns its text objects into data: one method
 * places texts into a grid formed by the selected lines, the other joins texts into one string.
 * Both take a selection through InvokeSelectionMethod, return an empty result when nothing is
 * selected, call PlayFile, and filter items by object name. Both use the height of the first kept
 * text as the tolerance for merging nearby coordinates. Each writes the object it is handling into
 * the currentEntity or CurrentLine field, so after a call those fields hold the last object
 * processed.
 */
using System;
using System.Collections.Generic;
using System.Data;
using ToCAD;

namespace Publics
{
    public partial class Acad : Methods
    {
        /// <summary>
        /// Builds a DataTable whose cells are the texts of the selection, placed by where each
        /// insertion point falls between the selected lines; all columns are untyped and named by a
        /// looked-up prefix plus an index.
        /// </summary>
        public DataTable PickTableData()
        {
            DataTable result = new DataTable();
            SelectionSet selectionSet = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(15752), "");
            int count = GetSelectionCount(selectionSet);
            if (count <= 0)
            {
                return result;
            }
            PlayFile(StringTable.StringLookup.pIFxCpRCA9(15774));
            // Tolerance for merging line coordinates; it stays 0 when no text is kept, and then
            // lines are merged only when two coordinates are equal.
            double num = 0.0;
            List<string[]> list = new List<string[]>();
            for (int i = 0; i < count; i++)
            {
                if (!AreStringsEqual2(GetObjectName(GetSelectionItem(selectionSet, i)), StringTable.StringLookup.pIFxCpRCA9(15786)))
                {
                    continue;
                }
                this.currentEntity = (Entity)GetSelectionItem(selectionSet, i);
                string text = ReplacePlaceholders((string)GetTextString(this.currentEntity), GlobalSetup.FirstLevelRef, GlobalSetup.SecondLevelRef, GlobalSetup.ThirdLevelRef, GlobalSetup.FourthLevelRef);
                text = (string)ReplaceText2(text, StringTable.StringLookup.pIFxCpRCA9(15806), StringTable.StringLookup.pIFxCpRCA9(15816));
                text = (string)ReplaceText2(text, StringTable.StringLookup.pIFxCpRCA9(15822), StringTable.StringLookup.pIFxCpRCA9(15832));
                // X and Y are stored as formatted strings and parsed back with ParseDouble in the
                // placement loop.
                double[] pt = (double[])GetInsertionPoint(this.currentEntity);
                string[] array = new string[3];
                array[0] = text;
                array[1] = pt[0].ToString(StringTable.StringLookup.pIFxCpRCA9(15838));
                array[2] = pt[1].ToString(StringTable.StringLookup.pIFxCpRCA9(15844));
                list.Add(array);
                if (num == 0.0)
                {
                    num = GetEntityHeight(this.currentEntity);
                }
            }
            List<int> list3 = new List<int>();
            List<int> list2 = new List<int>();
            for (int i = 0; i < count; i++)
            {
                if (!AreStringsEqual2(GetObjectName(GetSelectionItem(selectionSet, i)), StringTable.StringLookup.pIFxCpRCA9(15850)))
                {
                    continue;
                }
                this.CurrentLine = (Entity)GetSelectionItem(selectionSet, i);
                double[] start = (double[])GetStartPoint(this.CurrentLine);
                double[] end = (double[])GetEndPoint(this.CurrentLine);
                // A line whose X span is smaller than its Y span counts as a column boundary at
                // its start X; any other line, including a diagonal one with equal spans, counts
                // as a row boundary at its start Y; the coordinates are truncated to int.
                if (Math.Abs(start[0] - end[0]) < Math.Abs(start[1] - end[1]))
                {
                    list3.Add((int)start[0]);
                }
                else
                {
                    list2.Add((int)start[1]);
                }
            }
            list3.Sort();
            // Walks backwards so that RemoveAt does not shift unvisited items; of two boundaries
            // closer than num the lower one is dropped, e.g. [0, 3, 100] with num 5 becomes [3,
            // 100].
            for (int i = list3.Count - 2; i >= 0; i--)
            {
                if (list3[i + 1] - list3[i] < num)
                {
                    list3.RemoveAt(i);
                }
            }
            list2.Sort();
            for (int i = list2.Count - 2; i >= 0; i--)
            {
                if (list2[i + 1] - list2[i] < num)
                {
                    list2.RemoveAt(i);
                }
            }
            // Row boundaries now run from top to bottom, so row r lies between list2[r] above and
            // list2[r + 1] below.
            list2.Reverse();
            // With n boundaries there are n - 1 cells between them; with one boundary or none the
            // table gets no columns or no rows.
            for (int i = 0; i < list3.Count - 1; i++)
            {
                result.Columns.Add(StringTable.StringLookup.pIFxCpRCA9(15870) + i);
            }
            for (int i = 0; i < list2.Count - 1; i++)
            {
                DataRow dataRow = result.NewRow();
                result.Rows.Add(dataRow);
            }
            for (int i = 0; i < list.Count; i++)
            {
                string value = list[i][0];
                double x = ParseDouble(list[i][1]);
                double y = ParseDouble(list[i][2]);
                // Scans rows from the bottom up and takes the first whose upper boundary is above
                // y, e.g. boundaries [30, 20, 10]: y = 15 goes to row 1 and y = 25 to row 0; text
                // above the top line gets no row, and text below the bottom line still lands in
                // the last row.
                for (int row = list2.Count - 2; row >= 0; row--)
                {
                    if (y < list2[row])
                    {
                        // Column col - 1 is the first cell whose right boundary is beyond x, so
                        // text left of the first line falls into column 0 and text right of the
                        // last line is dropped.
                        for (int col = 1; col < list3.Count; col++)
                        {
                            if (x < list3[col])
                            {
                                DataRow dataRow = result.Rows[row];
                                // An empty cell (DBNull gives an empty string) or one holding a
                                // single character is overwritten; longer contents get the new
                                // text appended after a looked-up separator.
                                if (dataRow[col - 1].ToString().Length <= 1)
                                {
                                    dataRow[col - 1] = value;
                                }
                                else
                                {
                                    dataRow[col - 1] = dataRow[col - 1] + StringTable.StringLookup.pIFxCpRCA9(15888) + value;
                                }
                                break;
                            }
                        }
                        // Stops after the first matching row even when no column matched, so each
                        // text is placed at most once.
                        break;
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Collects the selected texts that match a looked-up pattern, merges coordinates that lie
        /// within one text height of each other, sorts them, and joins the texts into one string
        /// with one of two separators.
        /// </summary>
        public string shiqulianliangshuju()
        {
            string result = "";
            SelectionSet selectionSet = (SelectionSet)InvokeSelectionMethod(StringTable.StringLookup.pIFxCpRCA9(15894), "");
            int count = GetSelectionCount(selectionSet);
            if (count <= 0)
            {
                return result;
            }
            PlayFile(StringTable.StringLookup.pIFxCpRCA9(15906));
            double num = 0.0;
            DataTable dataTable = new DataTable();
            dataTable.Columns.Add(StringTable.StringLookup.pIFxCpRCA9(15918), typeof(string));
            dataTable.Columns.Add(StringTable.StringLookup.pIFxCpRCA9(15928), typeof(double));
            // The two numeric columns hold the rounded X and Y of each kept text.
            dataTable.Columns.Add(StringTable.StringLookup.pIFxCpRCA9(15942), typeof(double));
            for (int i = 0; i < count; i++)
            {
                if (!AreStringsEqual2(GetObjectName(GetSelectionItem(selectionSet, i)), StringTable.StringLookup.pIFxCpRCA9(15956)))
                {
                    continue;
                }
                this.currentEntity = (Entity)GetSelectionItem(selectionSet, i);
                string text = ReplacePlaceholders((string)GetTextString(this.currentEntity), GlobalSetup.FirstLevelRef, GlobalSetup.SecondLevelRef, GlobalSetup.ThirdLevelRef, GlobalSetup.FourthLevelRef);
                if (!RegexIsMatch(text, StringTable.StringLookup.pIFxCpRCA9(15976)))
                {
                    continue;
                }
                if (num == 0.0)
                {
                    num = GetEntityHeight(this.currentEntity);
                }
                DataRow dataRow = dataTable.NewRow();
                dataRow[StringTable.StringLookup.pIFxCpRCA9(16028)] = text;
                double[] pt = (double[])GetInsertionPoint(this.currentEntity);
                dataRow[StringTable.StringLookup.pIFxCpRCA9(16038)] = RoundValue(pt[0]);
                dataRow[StringTable.StringLookup.pIFxCpRCA9(16052)] = RoundValue(pt[1]);
                dataTable.Rows.Add(dataRow);
            }
            dataTable.DefaultView.Sort = StringTable.StringLookup.pIFxCpRCA9(16066);
            DataTable sorted = dataTable.DefaultView.ToTable();
            // Backward pass over adjacent rows: when the later value minus the earlier is below
            // num, the later value is copied into row i, e.g. 100.0 and 102.5 with num 3.5 give
            // 102.5 in that column, so nearby texts share one key before the second sort.
            for (int i = sorted.Rows.Count - 2; i >= 0; i--)
            {
                double current = (double)sorted.Rows[i][StringTable.StringLookup.pIFxCpRCA9(16088)];
                double next = (double)sorted.Rows[i + 1][StringTable.StringLookup.pIFxCpRCA9(16102)];
                if (next - current < num)
                {
                    sorted.Rows[i][StringTable.StringLookup.pIFxCpRCA9(16116)] = next;
                }
            }
            sorted.DefaultView.Sort = StringTable.StringLookup.pIFxCpRCA9(16130);
            DataTable ordered = sorted.DefaultView.ToTable();
            // Happens when no text passed the name and pattern checks.
            if (ordered.Rows.Count == 0)
            {
                return result;
            }
            // Starts from the last row and walks toward the first, so the output lists rows in
            // reverse of the second sort order.
            result = ordered.Rows[ordered.Rows.Count - 1][StringTable.StringLookup.pIFxCpRCA9(16174)].ToString();
            for (int i = ordered.Rows.Count - 2; i >= 0; i--)
            {
                double current = (double)ordered.Rows[i][StringTable.StringLookup.pIFxCpRCA9(16184)];
                double next = (double)ordered.Rows[i + 1][StringTable.StringLookup.pIFxCpRCA9(16198)];
                // A gap larger than the tolerance adds the first separator; a gap equal to or
                // below it adds the second, so equal values count as the same group.
                if (next - current > num)
                {
                    result = result + StringTable.StringLookup.pIFxCpRCA9(16212) + ordered.Rows[i][StringTable.StringLookup.pIFxCpRCA9(16220)].ToString();
                }
                else
                {
                    result = result + StringTable.StringLookup.pIFxCpRCA9(16230) + ordered.Rows[i][StringTable.StringLookup.pIFxCpRCA9(16238)].ToString();
                }
            }
            return result;
        }
    }
}
