/*
 * Turns a flat detail table into a pivoted statistics grid, with one column per distinct code and,
 * for each distinct key, a weight row followed by up to six count rows. Codes are ordered by their
 * leading letter and then by the number after it. Weights are scaled by a per-code loss rate from
 * TableSetup.Has_gjsh, and each row ends with a total column. The built table is sorted by Type
 * and copied into the DataGridView, whose sizes follow Publics.EssInfo.xtxsbl; matched rows are
 * removed from the input table along the way.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.Data;
using Microsoft.CSharp;

using NPOI.HPSF;
using NPOI.HSSF.Model;
using NPOI.SS.UserModel;
using NPOI.HSSF.UserModel;
using NPOI.XSSF.UserModel;

namespace DataTables
{
     public partial class MingXiBiao : E_dgv
     {

         /// <summary>
         /// Expects dt to have the key in column 0, the code in column 1, the weight text in column
         /// 2 and six count fields in columns 3 to 8, plus columns named Key, Code and Unit; a
         /// non-empty xm_lc only renames the second column to Item and widens it.
         /// </summary>
         public   void ToStatisticalTable(DataTable dt, DataGridView dgv,string xm_lc)
         {

             DataView source_dv = dt.DefaultView;
             // Each distinct key becomes one block of output rows.
             DataTable key_dt = source_dv.ToTable(true, new string[] { "Key" });
             DataTable code_dt = source_dv.ToTable(true, new string[] { "Code" });
             DataTable sort_dt = new DataTable();
             DataTable source_dt = new DataTable();

             int n, z;
             DataRow dr;

             sort_dt.Columns.Add("Code", System.Type.GetType("System.String"));
             sort_dt.Columns.Add("Prefix", System.Type.GetType("System.String"));
             // Number is Int32, so assigning the substring converts it: every code must be one
             // letter followed by an integer, and numeric sorting puts A2 before A10, which plain
             // text order would not.
             sort_dt.Columns.Add("Number", System.Type.GetType("System.Int32"));
             for (n = 0; n < code_dt.Rows.Count; n++)
             {
                 string p = (string)code_dt.Rows[n][0];
                 dr = sort_dt.NewRow();
                 dr["Code"] = p;
                 dr["Prefix"] = p.Substring(0, 1);
                 dr["Number"] = p.Substring(1);
                 sort_dt.Rows.Add(dr);
             }
             sort_dt.DefaultView.Sort = "Prefix, Number";
             DataTable codes_dt = sort_dt.DefaultView.ToTable();

             // The column order is fixed, so the code below reaches No, Item or Name, Type and
             // Unit as indexes 0 to 3; code columns start at index 4 in sorted order, so dr[4 + z]
             // matches codes_dt row z.
             source_dt.Columns.Add("No", System.Type.GetType("System.String"));
             if (xm_lc != "")
             {
                 source_dt.Columns.Add("Item", System.Type.GetType("System.String"));
             }
             else
             {
                 source_dt.Columns.Add("Name", System.Type.GetType("System.String"));
             }
             source_dt.Columns.Add("Type", System.Type.GetType("System.String"));
             source_dt.Columns.Add("Unit", System.Type.GetType("System.String"));
             for (n = 0; n < codes_dt.Rows.Count; n++)
             {
                 source_dt.Columns.Add(codes_dt.Rows[n][0].ToString(), System.Type.GetType("System.String"));
             }
             // The total column is always last and is addressed as Columns.Count - 1.
             source_dt.Columns.Add("合计列", System.Type.GetType("System.String"));

             for (int v = 0; v < key_dt.Rows.Count; v++)
             {
                 // The unit comes from the last detail row with this key, or stays "--" when there
                 // is none.
                 string w = "--";
                 dr = source_dt.NewRow();
                 string x = (string)key_dt.Rows[v][0];
                 for (n = 0; n < dt.Rows.Count; n++)
                 {
                     if (x == dt.Rows[n][0].ToString())
                     {
                         w = dt.Rows[n]["Unit"].ToString();
                     }
                 }

                 dr[0] = source_dt.Rows.Count + 1;
                 dr[1] = x;
                 dr[2] = "Weight";
                 dr[3] = w;
                 float y = 0;
                 for (z = 0; z < codes_dt.Rows.Count; z++)
                 {
                     for (n = 0; n < dt.Rows.Count; n++)
                     {
                         // Only the first detail row for each key and code pair is used, because
                         // of the break.
                         if (x == dt.Rows[n][0].ToString() && codes_dt.Rows[z][0].ToString() == dt.Rows[n][1].ToString())
                         {
                             float by = 1;
                             // The rate is looked up by the code without its letter, so A5 and B5
                             // share one rate.
                             string bz = (string)TableSetup.Has_gjsh[dt.Rows[n][1].ToString().Substring(1)];
                             if (bz == "")
                             {
                                 // Returning here leaves the grid as it was, though rows for
                                 // earlier keys have already been removed from dt.
                                 MessageBox.Show(dt.Rows[n][1].ToString() + " has no loss rate set.");
                                 return;
                             }
                             by += Convert.ToSingle((string)TableSetup.Has_gjsh[dt.Rows[n][1].ToString().Substring(1)]);
                             // A weight of 100 with a rate of "0.05" gives by = 1.05 and 105 is
                             // passed to ceiling.
                             dr[4 + z] = ceiling(TextToNum(dt.Rows[n][2].ToString()) * by, 1);
                             y += TextToNum((string)dr[4 + z]);
                             break;
                         }
                     }
                 }
                 // The weight row is kept only when the sum is nonzero; its total is y divided by
                 // 1000 and rounded to three places, so 1050 becomes 1.05.
                 if (y != 0)
                 {
                     dr[source_dt.Columns.Count - 1] = Math.Round(y / 1000f, 3);
                     source_dt.Rows.Add(dr);
                     // If the weight row was skipped, the same dr is reused for the first count
                     // row.
                     dr = source_dt.NewRow();
                 }

                 // The Tjstsl setting renames only the first two labels.
                 string[] labels = new string[]
                 {
                     TableSetup.Tjstsl ? "Set 1" : "Count 1",
                     TableSetup.Tjstsl ? "Set 2" : "Count 2",
                     "Count 3",
                     "Count 4",
                     "Count 5",
                     "Count 6"
                 };
                 for (int k = 0; k < labels.Length; k++)
                 {
                     dr[0] = source_dt.Rows.Count + 1;
                     dr[1] = x;
                     dr[2] = labels[k];
                     dr[3] = w;
                     int count = 0;
                     for (z = 0; z < codes_dt.Rows.Count; z++)
                     {
                         for (n = 0; n < dt.Rows.Count; n++)
                         {
                             if (x == dt.Rows[n][0].ToString() && codes_dt.Rows[z][0].ToString() == dt.Rows[n][1].ToString())
                             {
                                 // Label k reads detail column 3 + k.
                                 dr[4 + z] = dt.Rows[n][3 + k].ToString();
                                 count += IsNumeric(dt.Rows[n][3 + k].ToString());
                                 if (k == labels.Length - 1)
                                 {
                                     // After the sixth label the matched detail row is removed, so
                                     // later keys scan fewer rows; the break right after keeps n
                                     // from being reused.
                                     dt.Rows.RemoveAt(n);
                                 }
                                 break;
                             }
                         }
                     }
                     // A count row is added only when count is positive, and its total is the sum
                     // of IsNumeric results, not of the values.
                     if (count > 0)
                     {
                         dr[source_dt.Columns.Count - 1] = count;
                         source_dt.Rows.Add(dr);
                         // No new row is made after the last label, since the next key creates its
                         // own.
                         if (k < labels.Length - 1)
                         {
                             dr = source_dt.NewRow();
                         }
                     }
                 }
             }

             dgv.RowTemplate.Height = ceiling(30 * Publics.EssInfo.xtxsbl, 1);
             dgv.Columns.Clear();
             int col_count = source_dt.Columns.Count;
             // Ten columns give 68 pixels each; twenty give 950 / 20 = 47, raised to the minimum
             // of 50 below.
             int col_width = 680 / col_count;
             if (col_count > 14)
             {
                 col_width = 950 / col_count;
             }
             if (Publics.EssInfo.xtxsbl > 0)
             {
                 col_width = ceiling(col_width * Publics.EssInfo.xtxsbl, 1);
             }
             for (z = 0; z < col_count; z++)
             {
                 DataGridViewTextBoxColumn dgvc = new DataGridViewTextBoxColumn();
                 dgvc.Name = source_dt.Columns[z].ColumnName;
                 dgvc.HeaderText = source_dt.Columns[z].ColumnName;
                 dgv.Columns.Add(dgvc);
                 // Only the first two columns remain sortable by the user.
                 if (z > 1)
                 {
                     dgv.Columns[z].SortMode = DataGridViewColumnSortMode.NotSortable;
                 }
                 dgv.Columns[z].Width = Math.Max(50, col_width);
             }
             // Fixed scaled widths override the shared width for No, the second column and Unit,
             // and the last column gets at least 70.
             dgv.Columns[0].Width = ceiling(45 * Publics.EssInfo.xtxsbl, 1);
             if (xm_lc != "")
             {
                 dgv.Columns[1].Width = ceiling(170 * Publics.EssInfo.xtxsbl, 1);
             }
             else
             {
                 dgv.Columns[1].Width = ceiling(90 * Publics.EssInfo.xtxsbl, 1);
             }
             dgv.Columns[3].Width = ceiling(45 * Publics.EssInfo.xtxsbl, 1);
             dgv.Columns[dgv.ColumnCount - 1].Width = Math.Max(70, col_width);

             // Sorting by the Type text groups rows of the same label across keys: Count rows
             // first, then Set, then Weight.
             source_dt.DefaultView.Sort = "Type";
             DataTable result_dt = source_dt.DefaultView.ToTable();
             for (n = 0; n < result_dt.Rows.Count; n++)
             {
                 dgv.Rows.Add();
                 // Numbering is redone after the sort, replacing the stored No values.
                 dgv[0, n].Value = n + 1;
                 for (z = 1; z < result_dt.Columns.Count; z++)
                 {
                     // Cells whose text is "0" are left blank.
                     if (result_dt.Rows[n][z].ToString() != "0")
                     {
                         dgv[z, n].Value = result_dt.Rows[n][z];
                     }
                 }
             }
         }


  }
}
