/*
 * Builds a dosage detail report in two steps. FillALLMX keeps the source rows for one day count
 * and turns each into a detail row in dt1, then appends a totals row and an empty spacer row to
 * dt1 and a ratio row to dt2. ShowMXInDgv then fills a DataGridView with the ratio table, a grand
 * total, a two-row header band and the detail table. Because dt1 and dt2 are only appended to,
 * repeated calls to FillALLMX accumulate rows before display.
 */
using System;
using System.Windows.Forms;
using System.Data;
using Publics;
using Cards;
using DataTables;
using NPOI.HSSF;
using NPOI.HSSF.Util;
using NPOI.SS.UserModel;
using System.IO.Ports;
using System.Drawing;
using System.Security.Cryptography;
using Earth;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Drawing.Drawing2D;
using System.Net.Sockets;
using System.Web;


namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {
        //查询明细表信息；
        
        private void FillALLMX(DataTable dt, string YongGJ,int totalDayCount, ref DataTable dt1, ref DataTable dt2)
        {

            // Running sums over matching rows: xjl comes from column 3, and hw_xjl and phw_xjl
            // come from the gradient parts above and at-or-below the threshold.
            float phw_xjl = 0f;
            float  hw_xjl =0f ;
            float xjl = 0f;
            int totalCount = 0 ;

           
            DataRow dr;
            DataRow dr1;
            DataRow dr2;
            float gjzl;
            string str;
            string[] arrs;
            string tmp_dr0;
            for (int i = 0; i < dt.Rows.Count; i++)
            {
                // The match is textual, so a column 1 value of "03" does not match a day count of
                // 3.
                if (dt.Rows[i][1].ToString() != totalDayCount.ToString())
                    continue;

                dr = dt1.NewRow();
                dr[0] = YongGJ;
                dr[1] = totalDayCount;
                dr[2] = dt.Rows[i][2];
                // Convert.ToInt32 throws if column 2 is empty or not an integer.
                totalCount += Convert.ToInt32(dr[2].ToString());

                str = dt.Rows[i][3].ToString();
                if (str != "")
                {
                    // Only the evaluated value feeds the sum; the stored text differs from the
                    // source only by the token replacement.
                    xjl += Convert.ToInt32(Eval(str, -1));
                    dr[3] = str.Replace("STR_36510", "STR_36516");
                }

                tmp_dr0 = dt.Rows[i][0].ToString();
                if (tmp_dr0 != "")
                {
                    //用药梯度分解；
                    arrs = tmp_dr0.Split('+');
                    // Each '+' part is routed by the integer before its first '*'. With a
                    // threshold of 5, "3*200+8*100" sends "3*200" to column 5 and "8*100" to
                    // column 4, and each column joins repeats with its own separator.
                    for (int m = 0; m < arrs.Length; m++)
                    {
                        string str_yt;
                        str_yt = (arrs[m].Split('*'))[0];
                        // The threshold is looked up by YongGJ; a prefix that is not an integer
                        // throws here.
                        if (Convert.ToInt32(str_yt) <= TextToInt(Publics.GlobalSetup.has_flcd[YongGJ].ToString()))
                        {
                            phw_xjl += Convert.ToInt32(Eval(arrs[m], -1));
                            if (dr[5].ToString() != "")
                                dr[5] = dr[5] + "STR_36528" + arrs[m];
                            else
                                dr[5] = arrs[m];
                        }
                        else
                        {
                            hw_xjl += Convert.ToInt32(Eval(arrs[m], -1));
                            if (dr[4].ToString() != "")
                                dr[4] = dr[4] + "STR_36522" + arrs[m];
                            else
                                dr[4] = arrs[m];
                        }
                    }
                }

                dt1.Rows.Add(dr);
            }

            // With no matching rows or a zero count, nothing is added to the totals or to dt2, and
            // the ratio division below never sees a zero count.
            if (totalCount <= 0)
                return;

            //合计行；
            dr1 = dt1.NewRow();
            dr1[0] = "STR_36534";
            dr1[1] = totalDayCount;
            dr1[2] = totalCount;
            // All three sums are scaled down by 1000 in the totals row.
            dr1[3] = xjl / 1000f;
            dr1[4] = hw_xjl / 1000f;
            dr1[5] = phw_xjl / 1000f;
            dt1.Rows.Add(dr1);
            // The empty row separates this block from the next call's rows.
            dt1.Rows.Add(new object[0]);

            //比例行；
            dr2 = dt2.NewRow();
            dr2[0] = YongGJ;
            dr2[1] = totalDayCount;
            dr2[2] = totalCount;
            // Each sum is divided by count times days, as a percentage: a sum of 15 with count 5
            // and 2 days gives 15/10*100 = 150.
            dr2[3] = Math.Round(xjl / (totalCount * totalDayCount) * 100f, 2) + "STR_36542";
            dr2[4] = Math.Round(hw_xjl / (totalCount * totalDayCount) * 100f, 2) + "STR_36548";
            dr2[5] = Math.Round(phw_xjl / (totalCount * totalDayCount) * 100f, 2) + "STR_36554";
            // The key drops the first character of YongGJ, so an empty YongGJ throws.
            gjzl = TextToNum(TableSetup.Has_gjzl[YongGJ.Substring(1)].ToString());
            // With 3 days, count 10 and gjzl 2000, this gives 3*10*2000/1000000 = 0.06.
            dr2[6] = Math.Round(totalDayCount * totalCount * gjzl / 1000000f, 3);
            dt2.Rows.Add(dr2);
        }

        //明细表显示到表格；
        private void ShowMXInDgv(DataTable dt, DataTable dtHJ, DataGridView dgv)
        {
            float hj = 0f;
            int i, j, rowIndex;
            string[] lines;

            // Rows are written from index 0, so the grid must start empty and have at least seven
            // columns.
            for (i = 0; i < dtHJ.Rows.Count; i++)
            {
                dgv.Rows.Add();
                for (j = 0; j < dtHJ.Columns.Count; j++)
                {
                    dgv[j, i].Value = dtHJ.Rows[i][j].ToString();
                }
                hj += TextToNum(dgv[6, i].Value.ToString());
            }

            // The -1 offsets address the row just added only while the grid keeps its trailing
            // new-row placeholder, which Rows.Add inserts before.
            dgv.Rows.Add();
            rowIndex = dgv.RowCount - 1;
            dgv[0, rowIndex - 1].Value = "STR_36718";
            dgv[6, rowIndex - 1].Value = hj;

            dgv.Rows.Add();
            dgv.Rows.Add();
            rowIndex = dgv.RowCount - 1;
            dgv[2, rowIndex - 2].Value = "STR_36726";
            dgv[3, rowIndex - 2].Value = "STR_36740";
            dgv[4, rowIndex - 2].Value = "STR_36754";
            // The two added rows form a shaded caption row and a column-title row for the detail
            // block.
            dgv.Rows[rowIndex - 2].DefaultCellStyle.BackColor = Color.LightGray;

            dgv[0, rowIndex - 1].Value = "STR_36772";
            dgv[1, rowIndex - 1].Value = "STR_36780";
            dgv[2, rowIndex - 1].Value = "STR_36788";
            dgv[3, rowIndex - 1].Value = "STR_36796";
            dgv[4, rowIndex - 1].Value = "STR_36808";
            dgv[5, rowIndex - 1].Value = "STR_36820";
            dgv[6, rowIndex - 1].Value = "STR_36832";

            for (i = 0; i < dt.Rows.Count; i++)
            {
                dgv.Rows.Add();
                for (j = 0; j < dt.Columns.Count; j++)
                {
                    dgv[j, i + rowIndex].Value = dt.Rows[i][j].ToString();
                }
                // Multi-line text in column 3 gets 15 pixels of row height per line.
                lines = dgv[3, i + rowIndex].Value.ToString().Split(new char[] { '\n' });
                if (lines.Length > 1)
                {
                    dgv.Rows[i + rowIndex].Height = 15 * lines.Length;
                }
            }
        }

         }
}
