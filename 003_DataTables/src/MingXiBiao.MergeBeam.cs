/*
 * Prepares a beam detail table for a grid. Each row is tagged with the index and label of the
 * heading row above it, and rows sharing a built design key are merged with their counts summed.
 * The survivors are then copied into the grid. The steps must run in order, because merging relies
 * on the NumOrder sort and on the key built in the second pass.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Data;
using System.Drawing.Printing;

namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {
        /// <summary>
        /// Changes dt in place: it adds columns and overwrites DesignRes, ProjName, myall, Num and
        /// ADGRC. It then appends rows to dgv2 without clearing it.
        /// </summary>
        public void MergeSameData_Beam(DataTable dt, DataGridView dgv2)
        {
            #region 
            int j = 0;
            string stc1 = "";
            int intall;
            string[] ccvs;
            int irow = 0;
            int nHeadColumn = 0;
            DataTable dt2;
            string vtfe = "";
            int iHengji = 0;
            DataTable dt3;
            int iColumnCount, irowCount;
            #endregion

            // These are helper columns, and all four are removed before the grid is filled.
            dt.Columns.Add("NumOrder", Type.GetType("System.Int32"));
            dt.Columns.Add("rticy", Type.GetType("System.String"));
            dt.Columns.Add("QDPRes2", Type.GetType("System.String"));
            dt.Columns.Add("rticy6", Type.GetType("System.String"));

            for (j = 0; j < dt.Rows.Count; j++)
            {
                // Rows with a Mark and a CalType of "GJ" get an order equal to the row count, so
                // sorting places them after every group.
                if (Convert.ToString(dt.Rows[j]["Mark"]) == "" || !string.Equals("GJ", Convert.ToString(dt.Rows[j]["CalType"])))
                {
                    // A ProjName of at most one character joins the latest heading row. If no
                    // heading row has appeared yet, it gets 0 and the empty label.
                    if (dt.Rows[j]["ProjName"].ToString().Length <= 1)
                    {
                        dt.Rows[j]["NumOrder"] = nHeadColumn;
                        dt.Rows[j]["rticy"] = vtfe;
                    }
                    else
                    {
                        nHeadColumn = j;
                        ccvs = dt.Rows[j]["myall"].ToString().Split('*');
                        // The label is CalTypeName plus the text after the first '*' in myall. For
                        // example, "L" with "2*3" gives "L*3".
                        vtfe = string.Concat(dt.Rows[j]["CalTypeName"], ccvs.Length > 1 ? "*" + ccvs[1] : "");
                        dt.Rows[j]["NumOrder"] = nHeadColumn;
                        dt.Rows[j]["rticy"] = vtfe;
                    }
                }
                else
                {
                    dt.Rows[j]["NumOrder"] = dt.Rows.Count;
                    dt.Rows[j]["rticy"] = "合计";
                }
            }

            for (j = 0; j < dt.Rows.Count; j++)
            {
                // The merge key is built before HFYQ is appended below, so HFYQ never takes part
                // in it.
                dt.Rows[j]["DesignRes"] = string.Concat(new object[] { dt.Rows[j]["CalType"], dt.Rows[j]["ProjName"], dt.Rows[j]["IHcbl"], Encoding.Default.GetString((byte[])dt.Rows[j]["DesigCompre"]) });
                if (string.Equals(dt.Rows[j]["CalType"].ToString(), "GJ"))
                {
                    dt.Rows[j]["ProjName"] = string.Concat(dt.Rows[j]["ProjName"], dt.Rows[j]["HFYQ"]);
                }
                // The evaluated myall value becomes Num and the divisor used to average VMea.
                intall = returnint(Eval(Convert.ToString(dt.Rows[j]["myall"])), -1);
                dt.Rows[j]["QDPRes2"] = dt.Rows[j]["QDPRes"].ToString().Substring(1);
                dt.Rows[j]["rticy6"] = Math.Round(TextToNum(Convert.ToString(dt.Rows[j]["VMea"])) / intall, 1);
                dt.Rows[j]["myall"] = intall;
                dt.Rows[j]["Num"] = intall;
                dt.Rows[j]["ADGRC"] = "";
            }

            dt.DefaultView.Sort = "NumOrder";
            dt2 = dt.DefaultView.ToTable();
            irowCount = dt2.Rows.Count;
            stc1 = Convert.ToString(dt2.Rows[irowCount - 1]["DesignRes"]);
            iHengji = TextToInt(Convert.ToString(dt2.Rows[irowCount - 1]["Num"]));
            // Walks upward from the last row. A row whose key matches the run below adds its Num
            // to the total and removes the lower row. Keys A,A,B with Num 2,3,4 leave A with 5 and
            // B with 4. Only rows that are adjacent after the NumOrder sort merge.
            for (j = irowCount - 2; j >= 0; j--)
            {
                if (stc1 == Convert.ToString(dt2.Rows[j]["DesignRes"]))
                {
                    iHengji += TextToInt(Convert.ToString(dt2.Rows[j]["Num"]));
                    dt2.Rows.RemoveAt(j + 1);
                }
                else
                {
                    stc1 = Convert.ToString(dt2.Rows[j]["DesignRes"]);
                    iHengji = TextToInt(Convert.ToString(dt2.Rows[j]["Num"]));
                }
                dt2.Rows[j]["myall"] = iHengji;
                dt2.Rows[j]["Num"] = iHengji;
            }

            // Sorting by key within each group keeps each group together, so the next loop can put
            // the label on the group's first row.
            dt2.DefaultView.Sort = "NumOrder,DesignRes";
            dt3 = dt2.DefaultView.ToTable();
            for (j = 0; j < dt3.Rows.Count; j++)
            {
                if (j == 0 || Convert.ToString(dt3.Rows[j]["NumOrder"]) != Convert.ToString(dt3.Rows[j - 1]["NumOrder"]))
                {
                    dt3.Rows[j]["CalTypeName"] = dt3.Rows[j]["rticy"];
                }

                // Unless Hzllbblbz is set, ProjName containing "GJ" gives an empty ADGRC.
                // Otherwise ADGRC is QDPRes without its first character.
                if (!TableSetup.Hzllbblbz)
                {
                    if (Convert.ToString(dt3.Rows[j]["ProjName"]).Contains("GJ"))
                    {
                        dt3.Rows[j]["ADGRC"] = "";
                    }
                    else
                    {
                        dt3.Rows[j]["ADGRC"] = dt3.Rows[j]["QDPRes2"];
                    }
                }
            }

            dt3.Columns.Remove("NumOrder");
            dt3.Columns.Remove("rticy");
            dt3.Columns.Remove("QDPRes2");
            dt3.Columns.Remove("rticy6");

            for (j = 0; j < dt3.Rows.Count; j++)
            {
                dgv2.Rows.Add();
                // Count - 2 addresses the row just added while the grid keeps its trailing new-row
                // entry.
                irow = dgv2.Rows.Count - 2;
                if (dt3.Rows[j]["SolidProp"] is byte[])
                {
                    rowProp = RowProp.Read_RowProp((byte[])dt3.Rows[j]["SolidProp"]);
                    // Uses the larger of the stored row height and Lb_hg, scaled by xtxsbl and
                    // passed through ceiling.
                    dgv2.Rows[irow].Height = ceiling(Math.Max(rowProp.RowH, TableSetup.Lb_hg) * Publics.EssInfo.xtxsbl, 1);
                }

                // Cells are copied by position, so dt3's column order must match the grid's. The
                // last three columns are skipped.
                for (iColumnCount = 0; iColumnCount < dt3.Columns.Count - 3; iColumnCount++)
                {
                    dgv2[iColumnCount, irow].Value = dt3.Rows[j][iColumnCount];
                }
            }
        }

    }
}
