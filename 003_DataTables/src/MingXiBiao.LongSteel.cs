/*
 * Works on a DataGridView of detail rows. SumData drops rows with a blank first cell and totals
 * the last column for each of seven names picked by TableSetup.Tjstsl. It writes those totals to a
 * label, then appends per-name sums of the columns from index 4 on as new rows. Both decomposition
 * methods scan rows and skip those with a blank key, a zero TextToInt value or text lacking a
 * marker. They hand the remaining rows to SplitRowsBySize and resume from the index it returns,
 * either asking per row or running through all rows with a progress bar.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Publics;
using Ediagram;
namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {
        #region
        //合计
        public void SumData(DataGridView dgv, Label label_tjzl)
        {
            // With fewer than three rows nothing is removed, totalled or appended.
            if (dgv.Rows.Count < 3)
                return;

            // Runs backwards so a removal never shifts a row still to be visited; row 0 and the
            // last row are never removed.
            for (int i = dgv.Rows.Count - 2; i > 0; i--)
            {
                if (Convert.ToString(dgv[0, i].Value) == "")
                    dgv.Rows.RemoveAt(i);
            }

            //钢种
            string[] ZBG;
            // Both lists hold seven names, so Total_zzl and every later per-name loop have seven
            // slots.
            if (!TableSetup.Tjstsl)
            {
                ZBG = new string[] {
                    nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(33848),
                    nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(33856),
                    nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(33864),
                    nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(33874),
                    nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(33882),
                    nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(33890),
                    nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(33900) };
            }
            else
            {
                ZBG = new string[] {
                    nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(33790),
                    nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(33798),
                    nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(33806),
                    nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(33814),
                    nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(33822),
                    nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(33830),
                    nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(33840) };
            }
            //总重
            float[] Total_zzl = new float[ZBG.Length];

            // Column 2 holds the name matched against ZBG, and the last column holds the value
            // summed; blank cells there are skipped, while non-numeric text makes Convert.ToSingle
            // throw.
            for (int i = 0; i < dgv.Rows.Count - 1; i++)
            {
                for (int j = 0; j < ZBG.Length; j++)
                {
                    if (string.Equals(ZBG[j], Convert.ToString(dgv[2, i].Value)) && Convert.ToString(dgv[dgv.Columns.Count - 1, i].Value) != "")
                    {
                        Total_zzl[j] += Convert.ToSingle(Convert.ToString(dgv[dgv.Columns.Count - 1, i].Value));
                    }
                }
            }

            string total_str = "";
            // Only the first name gets the weight prefix, rounded to three places after adding
            // 0.0001, e.g. 12.3455 becomes 12.3456 and then 12.346.
            if (Total_zzl[0] > 0f)
            {
                double total = Math.Round(Total_zzl[0] + 0.0001, 3);
                total_str = "总重量:" + total.ToString(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(33916)) + "吨";
            }
            // The other names are appended with their raw float totals and no rounding.
            for (int j = 1; j < ZBG.Length; j++)
            {
                if (Total_zzl[j] > 0f)
                {
                    total_str = total_str + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(33936) + ZBG[j] + Total_zzl[j];
                }
            }
            label_tjzl.Text = total_str;

            List<string> str = new List<string>();
            ArrayList Kd = new ArrayList();
            for (int r = 0; r < ZBG.Length; r++)
            {
                // One slot per column from index 4 to the end; slot j sums column j + 4 over rows
                // whose column 2 equals ZBG[r].
                float[] llt = new float[dgv.Columns.Count - 4];
                for (int j = 0; j < llt.Length; j++)
                {
                    float sum = 0f;
                    for (int i = 0; i < dgv.Rows.Count - 1; i++)
                    {
                        if (Convert.ToString(dgv[2, i].Value) == ZBG[r] && Convert.ToString(dgv[j + 4, i].Value) != "")
                        {
                            sum += Convert.ToSingle(Convert.ToString(dgv[j + 4, i].Value));
                        }
                    }
                    llt[j] = sum;
                }
                // Names whose column sums are all zero add nothing, and str and Kd stay
                // index-aligned for the output loop below.
                if (llt.Sum() > 0f)
                {
                    str.Add(ZBG[r] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(33942));
                    Kd.Add(llt);
                }
            }

            // A blank row first separates the data from the summary rows.
            dgv.Rows.Add();
            for (int k = 0; k < str.Count; k++)
            {
                dgv.Rows.Add();
                // Treats the row before the last as the one just added, in line with the loops
                // above that leave out the last row.
                int w = dgv.Rows.Count - 2;
                dgv[1, w].Value = str[k];
                float[] llt = (float[])Kd[k];
                for (int j = 0; j < llt.Length; j++)
                {
                    // Zero sums leave their cell empty rather than showing 0.
                    if (llt[j] == 0f)
                        continue;
                    dgv[j + 4, w].Value = llt[j];
                }
            }
        }
        #endregion
      
        #region
        //离线细分报表生成
        public void LongSteelDecomposition(DataGridView dgv)
        {
            string calendar;
            int count;
            DialogResult q;

            // Scanning begins at the selected row, so rows above it are never checked.
            for (int e = Math.Max(dgv.CurrentCell.RowIndex, 0); e < dgv.Rows.Count - 1; e++)
            {
                calendar = Convert.ToString(dgv[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(33950), e].Value);
                if (calendar == "")
                    continue;

                count = TextToInt(Convert.ToString(dgv[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(33982), e].Value));
                // A zero from TextToInt is reported with the 1-based row number and the row is
                // left unchanged.
                if (count == 0)
                {
                    MessageBox.Show("未知定尺号" + "(行:" + (e + 1) + ")", "Message", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    continue;
                }

                if (!calendar.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(34056)))
                    continue;

                // Scrolls the row into view before the prompt so the user sees which row is being
                // asked about.
                dgv.FirstDisplayedScrollingRowIndex = e;
                q = MessageBox.Show("定尺号:" + (e + 1) + " 不存在于定尺库,是否转换", "短尺转换", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Asterisk);
                // Yes splits the row, No leaves it and moves on, and Cancel ends the whole scan.
                if (q == DialogResult.Yes)
                {
                    // The loop goes on from the index SplitRowsBySize returns, plus one.
                    e = SplitRowsBySize(dgv, e, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(34118));
                }
                else if (q == DialogResult.Cancel)
                {
                    return;
                }
            }
        }
        #endregion

        #region
        //长材离线细分报表生成
        public void LongSteelDecomposition_qb(DataGridView dgv, ToolStripProgressBar toolStripProgressBar1)
        {
            // c counts split rows for the progress bar and goes back to zero once it passes the
            // current row count.
            int c = 0;
            toolStripProgressBar1.Maximum = dgv.Rows.Count;
            toolStripProgressBar1.Value = 0;
            toolStripProgressBar1.Visible = true;
            for (int r = 0; r < dgv.Rows.Count - 1; r++)
            {
                // Each row has its own try block, so one failure shows a message with its 1-based
                // row number and the scan continues.
                try
                {
                    string deno_sim = Convert.ToString(dgv["定尺号", r].Value);
                    if (deno_sim == "")
                        continue;
                    int val = TextToInt(Convert.ToString(dgv[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(34158), r].Value));
                    if (val == 0)
                        continue;
                    if (!deno_sim.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(34182)))
                        continue;
                    // r takes the index returned by SplitRowsBySize, and the loop's r++ then moves
                    // past it.
                    r = SplitRowsBySize(dgv, r, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(34188));
                    c++;
                    if (c > dgv.Rows.Count)
                        c = 0;
                    toolStripProgressBar1.Value = c;
                }
                catch (Exception ex)
                {
                    MessageBox.Show("第" + (r + 1) + "行:定尺号错误或定尺库未找到" + ex.Message);
                }
            }
            // The bar is hidden again once every row has been visited.
            toolStripProgressBar1.Visible = false;
        }
        #endregion
    }
}
