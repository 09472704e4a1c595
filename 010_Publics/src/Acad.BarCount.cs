/*
 * Checks drawing selections and pairs text labels. The first method runs up to 100 rounds: each
 * round builds a selection and counts area-qualified MText entities. It also concatenates
 * placeholder-expanded single-line text, sums matches in that text, and reports when the two
 * counts differ. PickNumber gathers texts containing "/" and texts containing "号", then appends to
 * each "/" text the first "号" text found in a box around it. It returns the "/" rows sorted by
 * their parsed value. Both methods overwrite the shared currentEntity field, and IsPointInBox
 * supplies the inclusive box test.
 */
using System;
using System.Linq;
using ToCAD;
using System.Data;

namespace Publics
{
    public partial class Acad : Methods
    {
        public void heduizhujingenshu()
        {
            Entity entity; string name;

            for (int m = 0; m < 100; m++)
            {
                // An empty selection ends the whole method, so the user leaves the 100-round loop
                // by selecting nothing.
                SelectionSet SelectionSet = BuildSelectionSet("", null);
                if (GetSelectionCount(SelectionSet) == 0)
                {
                    return;
                }
                string text = "";
                int n = 0;
                for (int j = 0; j < GetSelectionCount(SelectionSet); j++)
                {
                    name = (string)GetObjectName(GetSelectionItem(SelectionSet, j));
                    if (name == "AcDbText")
                    {
                        currentEntity = (Entity)GetSelectionItem(SelectionSet, j);
                        string textcot = (string)TrimText(GetTextString(currentEntity));
                        // All text entities in one selection are joined with no separator, so
                        // SumMatches sees a single combined string.
                        text = text + ReplacePlaceholders(textcot, GlobalSetup.FirstLevelRef, GlobalSetup.SecondLevelRef, GlobalSetup.ThirdLevelRef, GlobalSetup.FourthLevelRef);
                    }
                    else if (name == "AcDbMText")
                    {
                        entity = (Entity)GetSelectionItem(SelectionSet, j);
                        // Only MText whose area lies strictly between 500 and 3000 counts toward
                        // n; entities at exactly 500 or 3000 are excluded.
                        if (GetArea(entity) < 3000 && GetArea(entity) > 500)
                        {
                            n++;
                        }
                    }
                }
                // Any exception from SumMatches or the mismatch report is swallowed, and the next
                // selection round still runs.
                try
                {
                    int t = SumMatches(text);
                    if (n != t)
                    {
                        // The message states the summed count t, then the counted n, and is passed
                        // to ParseInteger.
                        ParseInteger("标注根数：" + t + "，实际根数：" + n + "，不一致");
                    }
                }
                catch { }
            }
        }

        public DataTable PickNumber()
        {
            DataTable dataTable = new DataTable();
            dataTable.Columns.Add("文字", typeof(string));
            dataTable.Columns.Add("X", typeof(double));
            dataTable.Columns.Add("Y", typeof(double));
            dataTable.Columns.Add("字高", typeof(int));
            dataTable.Columns.Add("序号", typeof(int));

            DataTable dataTable1 = new DataTable();
            dataTable1.Columns.Add("文字", typeof(string));
            dataTable1.Columns.Add("X", typeof(double));
            dataTable1.Columns.Add("Y", typeof(double));
            dataTable1.Columns.Add("字高", typeof(int));

            PlayFile("请选择文字");
            SelectionSet selectionSet = BuildSelectionSet("", null);
            int count = GetSelectionCount(selectionSet);

            for (int i = 0; i < count; i++)
            {
                currentEntity = (Entity)GetSelectionItem(selectionSet, i);
                string textContent = (string)TrimText(GetTextString(currentEntity));
                // A text containing both "/" and "号" goes only to the first table, because the "/"
                // test runs first.
                if (textContent.Contains("/"))
                {
                    double[] array = (double[])GetInsertionPoint(currentEntity);
                    DataRow dataRow = dataTable.NewRow();
                    dataRow["文字"] = textContent;
                    dataRow["X"] = array[0];
                    dataRow["Y"] = array[1];
                    dataRow["字高"] = GetEntityHeight(currentEntity);
                    // 序号 holds the value ParseVal derives from the text, and the result is sorted
                    // by it.
                    dataRow["序号"] = ParseVal(textContent);
                    dataTable.Rows.Add(dataRow);
                }
                else if (textContent.Contains("号"))
                {
                    double[] array = (double[])GetInsertionPoint(currentEntity);
                    DataRow dataRow = dataTable1.NewRow();
                    dataRow["文字"] = textContent;
                    dataRow["X"] = array[0];
                    dataRow["Y"] = array[1];
                    dataRow["字高"] = GetEntityHeight(currentEntity);
                    dataTable1.Rows.Add(dataRow);
                }
            }

            for (int i = 0; i < dataTable.Rows.Count; i++)
            {
                double num2 = (double)dataTable.Rows[i]["X"];
                double num = (double)dataTable.Rows[i]["Y"];
                int num3 = (int)dataTable.Rows[i]["字高"];
                int num5 = -1;
                int num6 = num3;

                // The first pass searches a box below the "/" text, sized from each candidate's
                // height h: x from X-h to X+2h and y from Y-3h to Y. For example, X=100, Y=200,
                // h=10 gives x 90..120 and y 170..200.
                for (int j = 0; j < dataTable1.Rows.Count; j++)
                {
                    double x = (double)dataTable1.Rows[j]["X"];
                    double y = (double)dataTable1.Rows[j]["Y"];
                    num6 = (int)dataTable1.Rows[j]["字高"];
                    if (IsPointInBox(num2 - num6, num - num6 * 3, num6 * 3, num6 * 3, x, y))
                    {
                        num5 = j;
                        break;
                    }
                }

                if (num5 == -1)
                {
                    // The fallback reuses num6 from the last row read in the first pass. It tries
                    // boxes above, to the right and to the left. With X=100, Y=200 and both
                    // heights 10, these are x 90..120 y 200..220, x 120..150 y 190..210, and x
                    // 70..100 y 190..210.
                    for (int j = 0; j < dataTable1.Rows.Count; j++)
                    {
                        double x = (double)dataTable1.Rows[j]["X"];
                        double y = (double)dataTable1.Rows[j]["Y"];
                        if (IsPointInBox(num2 - num6, num, num6 * 3, num3 * 2, x, y)
                            || IsPointInBox(num2 + num6 * 2, num - num6, num6 * 3, num6 * 2, x, y)
                            || IsPointInBox(num2 - num3 * 3, num - num6, num3 * 3, num6 * 2, x, y))
                        {
                            num5 = j;
                            break;
                        }
                    }
                }

                if (num5 > -1)
                {
                    DataRow dataRow = dataTable.Rows[i];
                    dataRow["文字"] = string.Concat(dataRow["文字"], dataTable1.Rows[num5]["文字"]);
                    // Removing the matched "号" row stops it from pairing with a later "/" text;
                    // each search restarts at index 0, so the index shift is harmless.
                    dataTable1.Rows.RemoveAt(num5);
                }
            }

            dataTable.DefaultView.Sort = "序号";
            // ToTable returns a new table in the view's sorted order.
            return dataTable.DefaultView.ToTable();
        }

        private bool IsPointInBox(double x, double y, int width, int height, double x1, double y1)
        {
            // Edges are inclusive on all four sides, so a point lying exactly on the box border
            // counts as inside.
            return x1 >= x && x1 <= x + width && y1 >= y && y1 <= y + height;
        }
    }
}
