/*
 * Collapses the rows of a data table into a consolidated listing and shows it in a grid. An empty
 * table only raises a message box. Otherwise, runs of adjacent rows are totalled, rows with an
 * empty field are dropped, and code-derived fields and a numeric sort key are written. The rows
 * are then sorted into a second table, some values are scaled, and neighbouring rows that pass a
 * long chain of matching tests are merged into one. The result is bound to the grid, and with a
 * non-empty option it also goes through MergeSameData.
 */
using System.CodeDom;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {
        /// <summary>
        /// Gene6 works in four passes: running totals on the input table, cleanup and key fields,
        /// scaling on the sorted table, then pairwise merging. Each pass depends on the fields the
        /// one before it wrote.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void Gene6(System.Data.DataTable table, DataGridView grid, string option = "")
        {
            string valueColumn;
            string sumText;
            string joined;
            string code;
            string text;
            string firstTag, secondTag, thirdTag, fourthTag;
            int i;
            int amount;
            int factor;
            int last;
            int k;
            System.Data.DataTable sorted;
            bool markedPair, flaggedPair;
            bool hasItem;
            bool differs;
            string[] parts, prevParts;
            System.Collections.Generic.List<string> items, prevItems;

            // With no rows there is nothing to total, and row 0 is read just below. The method
            // shows the message and leaves the grid untouched.
            if (GetDataCollectionCount(GetTableRows(table)) == 0)
            {
                ShowMessageBox(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25212), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25232), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                return;
            }

            // Any non-empty option switches which field is joined into the text accumulator. The
            // same test later decides whether MergeSameData runs.
            valueColumn = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25244);
            if (StringsDiffer(option, ""))
                valueColumn = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25258);

            // Both accumulators start from row 0, since the loop below only ever adds row i+1 to
            // them.
            sumText = (string)ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(table), 0), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25294)));
            joined = (string)ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(table), 0), valueColumn));
            for (i = 0; i < GetDataCollectionCount(GetTableRows(table)); i++)
            {
                // The final row always receives the current totals, which flushes whatever run is
                // still open.
                if (i == GetDataCollectionCount(GetTableRows(table)) - 1)
                {
                    SetRowField(GetDataRowAt(GetTableRows(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25318), sumText);
                    SetRowField(GetDataRowAt(GetTableRows(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25348), joined);
                }
                else if (StringsMatch(ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(table), i + 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25384))), ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25416)))))
                {
                    // Extends the current run: row i+1's value is added to the running total and
                    // its field text is appended after a separator. For example, if rows 0 and 1
                    // compare equal with values 2 and 3, and row 2 differs with value 4, then row
                    // 1 gets 5, and row 2, as the last row, gets 4.
                    sumText = (string)ConcatSingle(IsNumeric(sumText) + IsNumeric((string)ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(table), i + 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25448)))));
                    joined = (string)ConcatThreeObjects(joined, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25472), GetRowField(GetDataRowAt(GetTableRows(table), i + 1), valueColumn));
                }
                else
                {
                    // The run ends at row i, so row i receives the totals and the accumulators
                    // restart from row i+1. In each run only its last row carries the totals.
                    SetRowField(GetDataRowAt(GetTableRows(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25478), sumText);
                    SetRowField(GetDataRowAt(GetTableRows(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25508), joined);
                    sumText = (string)ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(table), i + 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25544)));
                    joined = (string)ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(table), i + 1), valueColumn));
                }
            }

            // Walking from the end means removing row i cannot shift any row still to be visited.
            for (i = GetDataCollectionCount(GetTableRows(table)) - 1; i >= 0; i--)
            {
                if (StringsMatch(ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25568))), ""))
                {
                    DeleteDataRow(GetDataRowAt(GetTableRows(table), i));
                    continue;
                }
                code = (string)ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25598)));
                // Splits the code into its first character and the rest.
                SetRowField(GetDataRowAt(GetTableRows(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25626), SubstringRange(code, 0, 1));
                // The rest becomes a number offset by 200. If IsNumeric yields 12 for the rest of
                // the code, the field gets 212.
                SetRowField(GetDataRowAt(GetTableRows(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25650), 200 + IsNumeric((string)SubstringFrom(code, 1)));
                amount = IsNumeric((string)ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25674))));
                // Builds a ranking value. A positive amount such as 35 gives 100035, while a zero
                // or negative amount gives 200000 plus a text length, for example 200007 for
                // length 7. For amounts below 100000 the two groups therefore never overlap.
                if (amount <= 0)
                    SetRowField(GetDataRowAt(GetTableRows(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25738), 200000 + GetTextLength(GetRowField(GetDataRowAt(GetTableRows(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25770)).ToString()));
                else
                    SetRowField(GetDataRowAt(GetTableRows(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25706), 100000 + amount);
            }

            // Everything after this point reads and edits sorted, which comes from the view's sort
            // order.
            SetViewSort(GetDefaultView(table), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25802));
            sorted = (System.Data.DataTable)ViewToTable(GetDefaultView(table));
            // A single scale factor, taken from two TableSetup settings, is used for every scaling
            // below.
            factor = TableSetup.Lb_jtcdqz * TableSetup.Lb_cddwxs;
            // Row 0 has no predecessor, so it is scaled only when it matches row 1 on the compared
            // field. At least two rows are needed.
            if (GetDataCollectionCount(GetTableRows(sorted)) > 1
                && StringsMatch(GetRowField(GetDataRowAt(GetTableRows(sorted), 0), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25940)).ToString(), GetRowField(GetDataRowAt(GetTableRows(sorted), 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25972)).ToString()))
            {
                SetRowField(GetDataRowAt(GetTableRows(sorted), 0), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26004), ScaleNumber(GetRowField(GetDataRowAt(GetTableRows(sorted), 0), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26034)), factor));
            }

            // For i from 1, a row is scaled when it matches the row before it on two fields. Its
            // text must also be longer than four characters and start with a digit value below 7.
            for (i = 1; i < GetDataCollectionCount(GetTableRows(sorted)); i++)
            {
                text = (string)ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26064)));
                if (StringsMatch(GetRowField(GetDataRowAt(GetTableRows(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26082)).ToString(), GetRowField(GetDataRowAt(GetTableRows(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26114)).ToString())
                    && StringsMatch(text, GetRowField(GetDataRowAt(GetTableRows(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26146)).ToString())
                    && GetTextLength(text) > 4
                    && TextToInt((string)SubstringRange(text, 0, 1)) < 7)
                {
                    SetRowField(GetDataRowAt(GetTableRows(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26164), ScaleNumber(GetRowField(GetDataRowAt(GetTableRows(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26194)), factor));
                }
            }

            // These four tag values feed the containment tests in the merge pass below.
            firstTag = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26224);
            secondTag = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26298);
            thirdTag = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26348);
            fourthTag = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26374);

            // Goes backward, stopping at row 1 because each row is compared with row i-1. Removing
            // row i leaves lower indices intact, and the merged row i-1 can then absorb row i-2 in
            // the next step, so a chain of matching rows collapses into its first row.
            for (i = GetDataCollectionCount(GetTableRows(sorted)) - 1; i > 0; i--)
            {
                // Only rows whose compared field is four or five characters long take part in
                // merging.
                if (GetTextLength(GetRowField(GetDataRowAt(GetTableRows(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26400)).ToString()) >= 6
                    || GetTextLength(GetRowField(GetDataRowAt(GetTableRows(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26432)).ToString()) <= 3)
                    continue;
                // Both rows must agree on the concatenation of two fields.
                if (!StringsMatch(
                        ConcatTwoObjects(GetRowField(GetDataRowAt(GetTableRows(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26450)), GetRowField(GetDataRowAt(GetTableRows(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26478))),
                        ConcatTwoObjects(GetRowField(GetDataRowAt(GetTableRows(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26510)), GetRowField(GetDataRowAt(GetTableRows(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26538)))))
                    continue;

                // The two flags are mutually exclusive. The pair is marked when both rows pass the
                // third-tag or fourth-tag test, and flagged only when it is not marked and both
                // rows pass the second-tag test.
                markedPair = false;
                flaggedPair = false;
                if ((TextContains(thirdTag, ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26570))))
                        && TextContains(thirdTag, ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26588)))))
                    || (TextContains(fourthTag, ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26606))))
                        && TextContains(fourthTag, ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26624))))))
                {
                    markedPair = true;
                }
                else if (TextContains(secondTag, ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26642))))
                    && TextContains(secondTag, ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26660)))))
                {
                    flaggedPair = true;
                }

                // Rows that differ on this field can still merge, but only if both pass the
                // first-tag test or one of the two flags is set.
                if (!StringsMatch(ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26678))), ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26696))))
                    && !(TextContains(firstTag, ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26714))))
                        && TextContains(firstTag, ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26732)))))
                    && !flaggedPair
                    && !markedPair)
                    continue;

                parts = (string[])SplitParts(GetRowField(GetDataRowAt(GetTableRows(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26750)));
                prevParts = (string[])SplitParts(GetRowField(GetDataRowAt(GetTableRows(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26780)));
                // Split lists must have equal length greater than one. The exceptions are a row
                // whose field equals the looked-up value, and a marked pair.
                if (!(parts.Length == prevParts.Length && parts.Length > 1)
                    && !StringsMatch(ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26810))), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26828))
                    && !markedPair)
                    continue;

                // When the previous row has fewer parts than this one, indexing prevParts at last
                // would run past its end, so the pair is skipped.
                last = parts.Length - 1;
                if (prevParts.Length - 1 < last)
                    continue;
                // The end parts must match in the same order or swapped. For example, a, b, c
                // against c, x, a passes, because three-part lists have no inner check.
                if (!((StringsMatch(parts[0], prevParts[0]) && StringsMatch(parts[last], prevParts[last]))
                    || (StringsMatch(parts[0], prevParts[last]) && StringsMatch(parts[last], prevParts[0]))))
                    continue;
                // Lists of four or five parts also compare parts 1 and last-1. Longer lists never
                // merge, and in a five-part list the middle part is not compared.
                if (parts.Length > 3)
                {
                    if (parts.Length > 5)
                        continue;
                    // The inner parts must match as the end parts do, in the same order or reversed.
                    if ((StringsDiffer(parts[1], prevParts[1]) || StringsDiffer(parts[last - 1], prevParts[last - 1]))
                        && (StringsDiffer(parts[1], prevParts[last - 1]) || StringsDiffer(parts[last - 1], prevParts[1])))
                        continue;
                }

                // These lists are compared item by item further down, unless the pair is exempted.
                items = Ediagram.List_diagram.GetAllJtou(GetRowField(GetDataRowAt(GetTableRows(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26842)));
                prevItems = Ediagram.List_diagram.GetAllJtou(GetRowField(GetDataRowAt(GetTableRows(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26872)));
                hasItem = false;
                // Only when the field equals the looked-up value does the scan run. It looks for
                // an item in either row's list that passes the containment test.
                if (StringsMatch(ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26902))), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26920)))
                {
                    for (k = 0; k < GetStringListCount(items); k++)
                    {
                        if (TextContains(items[k], nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26934)))
                        {
                            hasItem = true;
                            break;
                        }
                    }
                    if (!hasItem)
                    {
                        for (k = 0; k < GetStringListCount(prevItems); k++)
                        {
                            if (TextContains(prevItems[k], nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26976)))
                            {
                                hasItem = true;
                                break;
                            }
                        }
                    }
                }

                // Unflagged pairs must have identical lists, same length and same order. The
                // exception is when the field equals the looked-up value and no item was found;
                // such pairs merge without the list check.
                if (!markedPair && !flaggedPair
                    && (StringsDiffer(ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27018))), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27036)) || hasItem))
                {
                    if (GetStringListCount(items) != GetStringListCount(prevItems))
                        continue;
                    differs = false;
                    for (k = 0; k < GetStringListCount(items); k++)
                    {
                        if (StringsDiffer(items[k], prevItems[k]))
                        {
                            differs = true;
                            break;
                        }
                    }
                    if (differs)
                        continue;
                }

                // Row i-1 takes the sum of both rows' numeric field.
                SetRowField(GetDataRowAt(GetTableRows(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27050),
                    TextToInt((string)ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27080))))
                    + TextToInt((string)ConcatSingle(GetRowField(GetDataRowAt(GetTableRows(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27110)))));
                // Row i-1 also takes both rows' text, joined with a separator, before row i is
                // removed.
                SetRowField(GetDataRowAt(GetTableRows(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27140),
                    ConcatThreeObjects(GetRowField(GetDataRowAt(GetTableRows(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27176)), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27212), GetRowField(GetDataRowAt(GetTableRows(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27218))));
                RemoveDataRowAt(GetTableRows(sorted), i);
            }

            // Shows the consolidated rows in the grid. The original table keeps the totals and
            // derived fields written earlier.
            DataTableToDataGridView(sorted, grid);
            if (StringsDiffer(option, ""))
                MergeSameData(grid);
        }
    }
}
