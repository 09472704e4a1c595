/*
 * Reshapes a grid's data table for display and hooks a few menu actions to the form's template
 * field. NormalizeTable fills four added columns from each row's text and sorts the rows. It then
 * walks the sorted rows from the end, merging neighbours that share key fields, and merges again
 * when the setup.Hbxtbh flag is set. Finally it inserts a header row at the start of each group.
 * The other handlers pass the template to another window, to undo and redo calls, or to a save
 * routine, and every column name, pattern and separator comes from CryptoHelper.DecodeString with
 * a numeric key.
 */
using System;
using System.Windows.Forms;
using CaptureImageToolDemo;
using CryptoUtilities;

namespace E筋模板
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// The input table is changed in place by the first pass; the returned table is the one
        /// built from the sorted default view, and all merging and header insertion after the sort
        /// happen on that one.
        /// </summary>
        private System.Data.DataTable NormalizeTable(System.Data.DataTable table)
        {
            // The four columns are added before any row is read, so the SetRowValue calls below
            // have somewhere to write; calling this twice on the same table would try to add them
            // again.
            AddColumn(GetTableColumns(table), CryptoHelper.DecodeString(1618), GetTypeFromHandleValue(ResolveTypeHandle(16777219)));
            AddColumn(GetTableColumns(table), CryptoHelper.DecodeString(1626), GetTypeFromHandleValue(ResolveTypeHandle(16777228)));
            AddColumn(GetTableColumns(table), CryptoHelper.DecodeString(1636), GetTypeFromHandleValue(ResolveTypeHandle(16777228)));
            AddColumn(GetTableColumns(table), CryptoHelper.DecodeString(1646), GetTypeFromHandleValue(ResolveTypeHandle(16777219)));

            string pattern = CryptoHelper.DecodeString(1654);
            int n;
            // Rows whose first checked field is empty are left untouched. Other rows get maxRows -
            // 10, and only if a second field is also non-empty is the regex applied and its three
            // named groups copied out, two of them parsed to integers through the template.
            for (n = 0; n < GetDataCount(GetTableRows(table)); n++)
            {
                object row = GetRowAt(GetTableRows(table), n);
                if (!IsDifferentText(JoinValues(GetRowValue(row, CryptoHelper.DecodeString(1724))), ""))
                    continue;
                SetRowValue(row, CryptoHelper.DecodeString(1742), maxRows - 10);
                if (!IsDifferentText(JoinValues(GetRowValue(row, CryptoHelper.DecodeString(1750))), ""))
                    continue;
                System.Text.RegularExpressions.Match match = (System.Text.RegularExpressions.Match)MatchPattern(JoinValues(GetRowValue(row, CryptoHelper.DecodeString(1764))), pattern);
                SetRowValue(row, CryptoHelper.DecodeString(1778), ParseTextToInt(template, GetCaptureValue(GetGroupByName(GetMatchGroups(match), CryptoHelper.DecodeString(1788)))));
                SetRowValue(row, CryptoHelper.DecodeString(1794), GetCaptureValue(GetGroupByName(GetMatchGroups(match), CryptoHelper.DecodeString(1802))));
                SetRowValue(row, CryptoHelper.DecodeString(1808), ParseTextToInt(template, GetCaptureValue(GetGroupByName(GetMatchGroups(match), CryptoHelper.DecodeString(1818)))));
            }

            // Sorting before the merge passes is what makes rows with equal keys adjacent, since
            // each pass below only compares a row with the one directly above it.
            SetViewSort(GetDefaultView(table), CryptoHelper.DecodeString(1824));
            System.Data.DataTable result = (System.Data.DataTable)ConvertViewToTable(GetDefaultView(table));
            object rows = GetTableRows(result);

            // Walking from the end means removing row n never shifts a row not yet visited. A run
            // of equal rows collapses into its first row: with A, B and C equal, C folds into B at
            // n = 2, then B, now holding C's data, folds into A at n = 1.
            for (n = GetDataCount(rows) - 1; n > 0; n--)
            {
                object previous = GetRowAt(rows, n - 1);
                object current = GetRowAt(rows, n);
                if (IsSameText(GetRowValue(previous, CryptoHelper.DecodeString(1936)).ToString(), GetRowValue(current, CryptoHelper.DecodeString(1950)).ToString())
                    && IsSameText(GetRowValue(previous, CryptoHelper.DecodeString(1964)).ToString(), GetRowValue(current, CryptoHelper.DecodeString(1982)).ToString())
                    && IsSameText(GetRowValue(previous, CryptoHelper.DecodeString(2000)).ToString(), GetRowValue(current, CryptoHelper.DecodeString(2014)).ToString()))
                {
                    // The previous row's field becomes the evaluated expression built from both
                    // rows' text joined by a decoded operator, and the next line joins another
                    // field from both rows.
                    SetRowValue(previous, CryptoHelper.DecodeString(2028), EvaluateExpression(template, JoinThreeStrings(GetRowValue(previous, CryptoHelper.DecodeString(2036)).ToString(), CryptoHelper.DecodeString(2044), GetRowValue(current, CryptoHelper.DecodeString(2050)).ToString()), -1));
                    SetRowValue(previous, CryptoHelper.DecodeString(2058), JoinTwoValues(GetRowValue(previous, CryptoHelper.DecodeString(2076)), GetRowValue(current, CryptoHelper.DecodeString(2094))));
                    RemoveDataRow(rows, current);
                }
            }

            // This second merge runs only when the setup flag is set and, like the first,
            // collapses a run into its first row.
            if (setup.Hbxtbh)
            {
                for (n = GetDataCount(rows) - 1; n > 0; n--)
                {
                    object previous = GetRowAt(rows, n - 1);
                    object current = GetRowAt(rows, n);
                    if (!IsDifferentText(JoinValues(GetRowValue(current, CryptoHelper.DecodeString(2112))), "")
                        || !IsSameText(GetRowValue(previous, CryptoHelper.DecodeString(2126)).ToString(), GetRowValue(current, CryptoHelper.DecodeString(2140)).ToString()))
                        continue;
                    // A pair is merged only if the current row has both checked fields filled,
                    // agrees with the row above on the compared field, and has a length-checked
                    // field shorter than 1000 characters.
                    if (!IsDifferentText(JoinValues(GetRowValue(current, CryptoHelper.DecodeString(2154))), "")
                        || GetTextLength(GetRowValue(current, CryptoHelper.DecodeString(2172)).ToString()) >= 1000)
                        continue;

                    // u = 0 and u = 1 cover the current row and the previous one. A row whose
                    // field equals a decoded marker is left as is; the others get two fields
                    // prefixed with text, which is first wrapped in decoded delimiters when it
                    // matches a decoded pattern.
                    for (int u = 0; u < 2; u++)
                    {
                        object row = GetRowAt(rows, n - u);
                        if (!IsDifferentText(GetRowValue(row, CryptoHelper.DecodeString(2190)).ToString(), CryptoHelper.DecodeString(2198)))
                            continue;
                        string first = GetRowValue(row, CryptoHelper.DecodeString(2204)).ToString();
                        if (IsPatternMatch(first, CryptoHelper.DecodeString(2222)))
                            first = (string)JoinThreeStrings(CryptoHelper.DecodeString(2238), first, CryptoHelper.DecodeString(2244));
                        string second = GetRowValue(row, CryptoHelper.DecodeString(2250)).ToString();
                        if (IsPatternMatch(second, CryptoHelper.DecodeString(2264)))
                            second = (string)JoinThreeStrings(CryptoHelper.DecodeString(2288), second, CryptoHelper.DecodeString(2294));
                        SetRowValue(row, CryptoHelper.DecodeString(2300), JoinThreeStrings(first, CryptoHelper.DecodeString(2318), GetRowValue(row, CryptoHelper.DecodeString(2324)).ToString()));
                        SetRowValue(row, CryptoHelper.DecodeString(2332), JoinThreeStrings(second, CryptoHelper.DecodeString(2346), GetRowValue(row, CryptoHelper.DecodeString(2352)).ToString()));
                    }

                    // Once both rows are rewritten, the previous row gets a decoded constant, two
                    // separator-joined fields and one plain join, and the current row is dropped.
                    SetRowValue(previous, CryptoHelper.DecodeString(2360), CryptoHelper.DecodeString(2368));
                    SetRowValue(previous, CryptoHelper.DecodeString(2374), JoinThreeValues(GetRowValue(previous, CryptoHelper.DecodeString(2392)), CryptoHelper.DecodeString(2410), GetRowValue(current, CryptoHelper.DecodeString(2416))));
                    SetRowValue(previous, CryptoHelper.DecodeString(2434), JoinThreeValues(GetRowValue(previous, CryptoHelper.DecodeString(2448)), CryptoHelper.DecodeString(2462), GetRowValue(current, CryptoHelper.DecodeString(2468))));
                    SetRowValue(previous, CryptoHelper.DecodeString(2482), JoinTwoValues(GetRowValue(previous, CryptoHelper.DecodeString(2500)), GetRowValue(current, CryptoHelper.DecodeString(2518))));
                    RemoveDataRow(rows, current);
                }
            }

            // Inserts a header before each group change except at the first row. With groups X, X,
            // Y: at n = 2, Y differs from X, giving X, X, H(Y), Y; at n = 1 the X rows match. A
            // row with an empty group value never gets a header here.
            for (n = GetDataCount(rows) - 1; n > 0; n--)
            {
                string group = GetRowValue(GetRowAt(rows, n), CryptoHelper.DecodeString(2536)).ToString();
                if (!IsDifferentText(group, "")
                    || !IsDifferentText(group, GetRowValue(GetRowAt(rows, n - 1), CryptoHelper.DecodeString(2550)).ToString()))
                    continue;
                InsertRowAt(rows, CreateNewRow(result), n);
                SetRowValue(GetRowAt(rows, n), CryptoHelper.DecodeString(2564), group);
                // The header lands at n, above the rows already visited, so the loop's own step
                // goes on to compare row n-1 with the one before it.
            }

            // The first group's header is added separately, copying the group value from what is
            // now row 1, the original first row, so the example ends as H(X), X, X, H(Y), Y; an
            // empty table gets no header.
            if (GetDataCount(rows) > 0)
            {
                InsertRowAt(rows, CreateNewRow(result), 0);
                SetRowValue(GetRowAt(rows, 0), CryptoHelper.DecodeString(2578), GetRowValue(GetRowAt(rows, 1), CryptoHelper.DecodeString(2592)));
            }
            return result;
        }

        private void OpenStairsForm(object d, EventArgs e)
        {
            // The form's template is assigned to the new window's moban field before the window is
            // shown.
            StairsForm stairsForm = new StairsForm();
            stairsForm.moban = template;
            DisplayWindow(stairsForm);
        }

        private void ApplyTemplate(object d, EventArgs e)
        {
            // Passes the template to UndoChanges and does nothing else.
            UndoChanges(template);
        }

        private void RefreshTemplate(object d, EventArgs e)
        {
            // Passes the template to RedoChanges and does nothing else.
            RedoChanges(template);
        }

        private void OpenFile(object d, EventArgs e)
        {
            // Passes the template twice, along with setup.Open_path and an empty string, to
            // SaveGridTable, then disables SaveButton.
            SaveGridTable(template, template, setup.Open_path, "");
            SetItemEnabled(SaveButton, false);
        }
    }
}
