/*
 * Condenses a DataTable and loads the result into the template grid. It sorts the rows and merges
 * neighbouring rows that match on three columns. When the setup flag is on, it merges further
 * neighbours by joining their text. It then sorts again, writes each remaining row into the
 * template grid and computes that grid row. Both merge passes walk from the last row toward the
 * first, so removing the current row never shifts the rows still to be visited.
 */
namespace E筋模板
{
    using global::DataTables;
    using CryptoUtilities;
    using System;
    using System.ComponentModel;
    using System.Data;
    using System.Windows.Forms;

    public partial class MainForm : Form
    {
        private void FillTemplate(DataTable d)
        {
            // The work that follows uses the table made from this sorted view, so the merges only
            // ever compare rows that sit next to each other in sort order.
            SetViewSort(GetDefaultView(d), CryptoHelper.DecodeString(3954));
            DataTable sorted = (DataTable)ConvertViewToTable(GetDefaultView(d));

            // Starting at the last index and stopping at 1 keeps index - 1 valid. A table with
            // zero or one row skips the loop. With three rows, rows 1 and 2 are compared first,
            // then rows 0 and 1.
            int index = GetDataCount(GetTableRows(sorted)) - 1;
            while (index > 0)
            {
                object previous = GetRowAt(GetTableRows(sorted), index - 1);
                object current = GetRowAt(GetTableRows(sorted), index);
                if (IsSameText(GetRowValue(previous, CryptoHelper.DecodeString(4016)).ToString(), GetRowValue(current, CryptoHelper.DecodeString(4028)).ToString())
                    && IsSameText(GetRowValue(previous, CryptoHelper.DecodeString(4040)).ToString(), GetRowValue(current, CryptoHelper.DecodeString(4056)).ToString())
                    && IsSameText(GetRowValue(previous, CryptoHelper.DecodeString(4072)).ToString(), GetRowValue(current, CryptoHelper.DecodeString(4086)).ToString()))
                {
                    // The earlier row takes the template's evaluation of both rows' values joined
                    // by a separator, and the later row is dropped. The next step compares one row
                    // further back against this updated row, so a run of matching rows collapses
                    // into its first row.
                    SetRowValue(previous, CryptoHelper.DecodeString(4100), EvaluateExpression(this.template, JoinThreeStrings(GetRowValue(previous, CryptoHelper.DecodeString(4108)).ToString(), CryptoHelper.DecodeString(4116), GetRowValue(current, CryptoHelper.DecodeString(4122)).ToString()), -1));
                    RemoveDataRow(GetTableRows(sorted), current);
                }
                index--;
            }

            // The second merge pass runs only when this setup flag is set.
            if (this.setup.Hbxtbh)
            {
                index = GetDataCount(GetTableRows(sorted)) - 1;
                while (index > 0)
                {
                    object previous = GetRowAt(GetTableRows(sorted), index - 1);
                    object current = GetRowAt(GetTableRows(sorted), index);
                    // A merge needs all four checks to pass: two columns of the current row joined
                    // must each be non-empty, one column must match the previous row, and one text
                    // of the current row must be shorter than 1000 characters.
                    if (IsDifferentText(JoinValues(GetRowValue(current, CryptoHelper.DecodeString(4130))), "")
                        && IsSameText(GetRowValue(previous, CryptoHelper.DecodeString(4142)).ToString(), GetRowValue(current, CryptoHelper.DecodeString(4154)).ToString())
                        && IsDifferentText(JoinValues(GetRowValue(current, CryptoHelper.DecodeString(4166))), "")
                        && GetTextLength(GetRowValue(current, CryptoHelper.DecodeString(4182)).ToString()) < 1000)
                    {
                        // Offset 0 is the current row and offset 1 the previous one. Each of them
                        // is rewritten unless one column holds a given value.
                        for (int offset = 0; offset < 2; offset++)
                        {
                            object row = GetRowAt(GetTableRows(sorted), index - offset);
                            if (IsDifferentText(GetRowValue(row, CryptoHelper.DecodeString(4198)).ToString(), CryptoHelper.DecodeString(4206)))
                            {
                                string firstText = GetRowValue(row, CryptoHelper.DecodeString(4212)).ToString();
                                // Text matching the pattern is wrapped between two fixed strings
                                // before it is put in front of the row's existing text.
                                if (IsPatternMatch(firstText, CryptoHelper.DecodeString(4228)))
                                {
                                    firstText = (string)JoinThreeStrings(CryptoHelper.DecodeString(4244), firstText, CryptoHelper.DecodeString(4250));
                                }
                                string secondText = GetRowValue(row, CryptoHelper.DecodeString(4256)).ToString();
                                if (IsPatternMatch(secondText, CryptoHelper.DecodeString(4270)))
                                {
                                    secondText = (string)JoinThreeStrings(CryptoHelper.DecodeString(4294), secondText, CryptoHelper.DecodeString(4300));
                                }
                                SetRowValue(row, CryptoHelper.DecodeString(4306), JoinThreeStrings(firstText, CryptoHelper.DecodeString(4322), GetRowValue(row, CryptoHelper.DecodeString(4328)).ToString()));
                                SetRowValue(row, CryptoHelper.DecodeString(4336), JoinThreeStrings(secondText, CryptoHelper.DecodeString(4350), GetRowValue(row, CryptoHelper.DecodeString(4356)).ToString()));
                            }
                        }
                        SetRowValue(previous, CryptoHelper.DecodeString(4364), CryptoHelper.DecodeString(4372));
                        DataRow previousRow = (DataRow)previous;
                        // The previous row's two columns take its own value, a separator and the
                        // current row's value, before the current row is removed.
                        SetRowValue(previousRow, CryptoHelper.DecodeString(4378), JoinThreeValues(GetRowValue(previousRow, CryptoHelper.DecodeString(4394)), CryptoHelper.DecodeString(4410), GetRowValue(current, CryptoHelper.DecodeString(4416))));
                        SetRowValue(previousRow, CryptoHelper.DecodeString(4432), JoinThreeValues(GetRowValue(previousRow, CryptoHelper.DecodeString(4446)), CryptoHelper.DecodeString(4460), GetRowValue(current, CryptoHelper.DecodeString(4466))));
                        RemoveDataRow(GetTableRows(sorted), current);
                    }
                    index--;
                }
            }

            // The merged rows are sorted again by a different expression to set the order they
            // take in the grid.
            SetViewSort(GetDefaultView(sorted), CryptoHelper.DecodeString(4480));
            DataTable ordered = (DataTable)ConvertViewToTable(GetDefaultView(sorted));
            for (index = 0; index < GetDataCount(GetTableRows(ordered)); index++)
            {
                AddGridRow(GetGridRows(this.template));
                // After the add, this targets the second-to-last grid row, and its first named
                // cell gets the 1-based position gridRow + 1.
                int gridRow = GetRowCount(this.template) - 2;
                object row = GetRowAt(GetTableRows(ordered), index);
                SetCellValue(GetCellByName(this.template, CryptoHelper.DecodeString(4546), gridRow), gridRow + 1);
                SetCellValue(GetCellByName(this.template, CryptoHelper.DecodeString(4554), gridRow), GetRowValue(row, CryptoHelper.DecodeString(4566)).ToString());
                SetCellValue(GetCellByName(this.template, CryptoHelper.DecodeString(4578), gridRow), GetRowValue(row, CryptoHelper.DecodeString(4586)).ToString());
                SetCellValue(GetCellByName(this.template, CryptoHelper.DecodeString(4594), gridRow), GetRowValue(row, CryptoHelper.DecodeString(4610)).ToString());
                SetCellValue(GetCellByName(this.template, CryptoHelper.DecodeString(4626), gridRow), GetRowValue(row, CryptoHelper.DecodeString(4640)).ToString());
                // A failing computation is shown with the row's 1-based number and the error text,
                // and the loop carries on with the next row.
                try
                {
                    ComputeGridData(this.template, this.template, gridRow, 30);
                }
                catch (Exception exception)
                {
                    object[] objArray2 = new object[] { CryptoHelper.DecodeString(4654), gridRow + 1, CryptoHelper.DecodeString(4662), GetErrorMessage(exception) };
                    ShowMessage(JoinObjectArray(objArray2));
                }
            }
        }

        /// <summary>
        /// The designer's component container is disposed only on an explicit dispose and only when
        /// it exists, and the base form then releases its own resources.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
