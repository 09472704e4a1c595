/*
 * Sorts every row of a source table into one of thirteen category tables, or a failure table, and
 * returns them recombined into a table with the source's schema. For each row it derives values
 * from a code column and a count column and writes them back into that same row. It parses a
 * diagram from another column and compares the code's remainder with TableSetup.Xczdzj. Together
 * these decide which category the row joins and which label it gets. The category tables are then
 * passed to MergeTable one by one in a fixed sequence, with failures last.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using Publics;
using System.Collections.Generic;
using Ediagram;
using Earth;

namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        private DataTable RtnDataTable3(DataTable dSource)
        {
            // Clone copies only the schema, so every group starts empty and can accept imported
            // rows of the same shape.
            DataTable rtnTable = dSource.Clone();
            DataTable group1 = dSource.Clone();
            DataTable group2 = dSource.Clone();
            DataTable group3 = dSource.Clone();
            DataTable group4 = dSource.Clone();
            DataTable group5 = dSource.Clone();
            DataTable group6 = dSource.Clone();
            DataTable group7 = dSource.Clone();
            DataTable group8 = dSource.Clone();
            DataTable group9 = dSource.Clone();
            DataTable group10 = dSource.Clone();
            DataTable group11 = dSource.Clone();
            DataTable group12 = dSource.Clone();
            DataTable group13 = dSource.Clone();
            DataTable failedRows = dSource.Clone();
            for (int i = 0; i < dSource.Rows.Count; i++)
            {
                DataRow row = dSource.Rows[i];
                try
                {
                    // The code is split into its first character and the remainder. An empty code
                    // makes Substring throw, which sends the row to failedRows.
                    string code = row["Column27622"].ToString();
                    row["Column27650"] = code.Substring(0, 1);
                    row["Column27674"] = 200 + IsNumeric(code.Substring(1));
                    // A count of zero or less takes the first branch; otherwise the count is
                    // offset, so a count of 5 writes 100005. Non-integer text in Column27794 makes
                    // int.Parse throw, and the row becomes a failure.
                    int count = IsNumeric(row["Column27698"].ToString());
                    if (count <= 0)
                    {
                        // The assignments above and below change the row in dSource itself, so the
                        // caller's table also holds these derived values.
                        row["Column27762"] = 200000 + int.Parse(row["Column27794"].ToString());
                    }
                    else
                    {
                        row["Column27730"] = 100000 + count;
                    }
                    List_diagram pp = List_diagram.ExRead(row["Column27826"]);
                    bool inRange = false;
                    // A remainder equal to Xczdzj still counts as in range.
                    if (TextToNum(code.Substring(1)) <= TableSetup.Xczdzj)
                    {
                        inRange = true;
                    }
                    // The three shuoming checks run in this order and the first match wins. A row
                    // containing more than one of these texts is therefore placed only by the
                    // earliest check.
                    if (pp.shuoming.Contains("Text27856"))
                    {
                        if (inRange)
                        {
                            row["Column27862"] = "Value27876";
                            group1.ImportRow(row);
                        }
                        else
                        {
                            row["Column27888"] = "Value27902";
                            group6.ImportRow(row);
                        }
                        continue;
                    }
                    if (pp.shuoming.Contains("Text27914"))
                    {
                        if (inRange)
                        {
                            row["Column27920"] = "Value27934";
                            group2.ImportRow(row);
                        }
                        else
                        {
                            row["Column27946"] = "Value27960";
                            group7.ImportRow(row);
                        }
                        continue;
                    }
                    // This pair fills group5 and group13, not the next numbers in sequence, so its
                    // rows come out in those positions after merging.
                    if (pp.shuoming.Contains("Text27972"))
                    {
                        if (inRange)
                        {
                            row["Column27978"] = "Value27992";
                            group5.ImportRow(row);
                        }
                        else
                        {
                            row["Column28006"] = "Value28020";
                            group13.ImportRow(row);
                        }
                        continue;
                    }
                    List<string> heads = List_diagram.GetAllJtou(pp);
                    string[] sizes = List_diagram.GetAllCdu(pp);
                    // In-range rows reaching this point go to group3 only when HasSpec is false
                    // and GetAllCdu returns at most one entry; otherwise they go to group4.
                    if (inRange)
                    {
                        if (!HasSpec(pp) && sizes.Length <= 1)
                        {
                            row["Column28060"] = "Value28074";
                            group3.ImportRow(row);
                        }
                        else
                        {
                            row["Column28034"] = "Value28048";
                            group4.ImportRow(row);
                        }
                        continue;
                    }
                    bool found = false;
                    // Out-of-range rows are split by whether any head from GetAllJtou exactly
                    // equals this text.
                    for (int k = 0; k < heads.Count; k++)
                    {
                        if (heads[k] == "Text28086")
                        {
                            found = true;
                            break;
                        }
                    }
                    if (!found)
                    {
                        if (sizes.Length <= 1)
                        {
                            row["Column28154"] = "Value28168";
                            group8.ImportRow(row);
                        }
                        else
                        {
                            row["Column28128"] = "Value28142";
                            group9.ImportRow(row);
                        }
                        continue;
                    }
                    // A matching head with more than one size entry goes to group11 before any
                    // length check is made.
                    if (sizes.Length > 1)
                    {
                        row["Column28180"] = "Value28194";
                        group11.ImportRow(row);
                        continue;
                    }
                    int length = MaxLength(row["Column28206"].ToString());
                    // limits must hold at least two entries; a shorter array throws and the row
                    // ends up in failedRows.
                    int[] limits = eryuancai(TableSetup.Has_yccd[code.Substring(1)].ToString());
                    // A length counts as far when it lies at least 81 away from a limit. With
                    // limits[0] = 1000, a length of 919 or 1081 is far, while 920 through 1080 is
                    // near.
                    bool farFromFirst = length <= limits[0] - 81 || length >= limits[0] + 81;
                    bool farFromSecond = length <= limits[1] - 81 || length >= limits[1] + 81;
                    // Only rows far from both limits go to group10; being near either one selects
                    // group12.
                    if (farFromFirst && farFromSecond)
                    {
                        row["Column28260"] = "Value28274";
                        group10.ImportRow(row);
                    }
                    else
                    {
                        row["Column28238"] = "Value28252";
                        group12.ImportRow(row);
                    }
                }
                catch (Exception ex)
                {
                    // Values written before the exception stay in the row, so the failure copy may
                    // carry partially derived columns.
                    Global.WriteLine(ex.ToString());
                    row["Column28286"] = "Value28300";
                    failedRows.ImportRow(row);
                }
            }
            // This call sequence sets the order in which MergeTable receives the groups, ending
            // with failedRows.
            MergeTable(ref rtnTable, group1, "Name28312");
            MergeTable(ref rtnTable, group2, "Name28324");
            MergeTable(ref rtnTable, group3, "Name28336");
            MergeTable(ref rtnTable, group4, "Name28348");
            MergeTable(ref rtnTable, group5, "Name28360");
            MergeTable(ref rtnTable, group6, "Name28374");
            MergeTable(ref rtnTable, group7, "Name28386");
            MergeTable(ref rtnTable, group8, "Name28398");
            MergeTable(ref rtnTable, group9, "Name28410");
            MergeTable(ref rtnTable, group10, "Name28422");
            MergeTable(ref rtnTable, group11, "Name28434");
            MergeTable(ref rtnTable, group12, "Name28446");
            MergeTable(ref rtnTable, group13, "Name28458");
            MergeTable(ref rtnTable, failedRows, "Name28472");
            return rtnTable;
        }
    }
}
