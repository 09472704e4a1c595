/*
 * Computes per-group weight totals in the detail-table grid and copies lengths into another grid
 * by part number. CalGouJianWeight and FenGeHeJi both split rows into groups by empty cells and
 * write each group's summed 重量 into a marker row. The first does this scanning forward and
 * collecting group starts and target rows in two lists. The second scans backward with a running
 * sum. TongBuMingXiBiao matches each token of a 料编号 against 件号 in the other grid and, when 规格 and
 * 材质 agree, overwrites the length and recomputes the weight.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Diagnostics.CodeAnalysis;
using System.Data.Sql;
using System.Data.SqlClient;
using System.Runtime.CompilerServices;
using Publics;
using System.Web.UI.WebControls;
using System.Security.Permissions;
/// <summary>
/// DataTables命名空间包含的是所有DataTable功能的类
/// </summary>
namespace DataTables
{
    /// <summary>
    /// 明细表类
    /// </summary>
    public partial class MingXiBiao : E_dgv
    {
       
        
        /// <summary>
        /// 件号重量合计 把每组构件的重量合计写入该组的行
        /// </summary>
        /// <param name="dgv"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public  void CalGouJianWeight(DataGridView dgv)
        {
            // rHang holds group start rows (a non-empty 构件数量). hang holds the next row after each
            // start with an empty 件号, which receives that group's total. The bool j alternates
            // between seeking a start and seeking that row.
            List<int> rHang = new List<int>();
            List<int> hang = new List<int>();
            bool j = true;
            for (int i = 0; i < RowCount - 1; i++)
            {
                if (j)
                {
                    if (this[ENameE.构件数量.Ordinal(), i].Value.ToString() != "")
                    {
                        rHang.Add(i);
                        j = false;
                    }
                }
                else
                {
                    if (this[ENameE.件号.Ordinal(), i].Value.ToString() == "")
                    {
                        hang.Add(i);
                        j = true;
                    }
                }
            }
            // Closing boundary so the last group has an end, which gives rWeight rHang.Count-1
            // entries, never fewer than hang.Count.
            rHang.Add(RowCount - 1);
            List<float> rWeight = new List<float>();
            float weigt = 0;
            for (int k = 0; k < rHang.Count - 1; k++)
            {
                weigt = 0;
                // Each sum runs from one start up to the row before the next start, so the target
                // row lies inside the range. Example: with starts 0 and 4 and target 3, rows 0 to
                // 3 are summed.
                for (int i = rHang[k]; i < rHang[k + 1]; i++)
                {
                    if (this[ENameE.重量.Ordinal(), i].Value != null)
                    {
                        weigt += TextToNum(this[ENameE.重量.Ordinal(), i].Value.ToString());
                    }
                }
                rWeight.Add(weigt);
            }
            for (int k = 0; k < hang.Count; k++)
            {
                // Totals are paired with target rows by position, so a final start with no later
                // empty-件号 row gets a sum but nothing is written.
                this[ENameE.重量.Ordinal(), hang[k]].Value = ceiling(rWeight[k], 1) + ENameU.吨.ToString();
            }
        }

        /// <summary>
        /// 按件号把明细表中的长度同步到零件表，并重新计算重量
        /// </summary>
        /// <param name="dgv1">数据表1，一般是料单表</param>
        /// <param name="dgv2">数据表2，一般是明细表</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void TongBuMingXiBiao(DataGridView dgv1, DataGridView dgv2)
        {
            // Counts the dgv1 rows whose length was changed.
            int jkj = 0;
            for (int i = 0; i < dgv2.RowCount - 1; i++)
            {
                if (dgv2[ENameE.料编号.Ordinal(), i].Value.ToString() == "")
                {
                    continue;
                }
                // One 料编号 can list several part numbers joined by "_", and empty pieces are
                // dropped.
                string[] js = dgv2[ENameE.料编号.Ordinal(), i].Value.ToString().Split(new string[] { "_" }, StringSplitOptions.RemoveEmptyEntries);
                for (int k = 0; k < js.Length; k++)
                {
                    for (int n = 0; n < dgv1.RowCount - 1; n++)
                    {
                        if (dgv1[ENameE.件号.Ordinal(), n].Value.ToString() != js[k])
                        {
                            continue;
                        }
                        if (dgv1[ENameE.长度.Ordinal(), n].Value.ToString() != ""
                            && dgv2[ENameE.长度.Ordinal(), i].Value.ToString() != dgv1[ENameE.长度.Ordinal(), n].Value.ToString()
                            && dgv2[ENameE.规格.Ordinal(), i].Value.ToString() == dgv1[ENameE.规格.Ordinal(), n].Value.ToString()
                            && dgv2[ENameE.材质.Ordinal(), i].Value.ToString() == dgv1[ENameE.材质.Ordinal(), n].Value.ToString())
                        {
                            dgv1[ENameE.长度.Ordinal(), n].Value = dgv2[ENameE.长度.Ordinal(), i].Value;
                            // Weight is recomputed from the new length before the row is
                            // highlighted.
                            Length_WeightCompute(dgv1, n, 0);
                            dgv1.Rows[n].DefaultCellStyle.BackColor = Color.Yellow;
                            jkj++;
                        }
                        // Only the first dgv1 row with a matching 件号 is considered, whether or not
                        // it was updated.
                        break;
                    }
                }
            }
            // With no updates, the first message is shown and the method returns. Otherwise, the
            // second message reports the count jkj.
            if (jkj <= 0)
            {
                MessageBox.Show("零件表是空白的！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }
            MessageBox.Show("件号：" + jkj + "在明细表中没有对应的数据，请仔细核对零件数据信息与明细数据信息，并修改！", "数据错误", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }



        /// <summary>
        /// 按空行分割，计算分割后每段的重量合计 xuanxing ="件号"时标记合计行
        /// </summary>
        /// <param name="dgv2"></param>
        /// <param name="xuanxing"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public  void FenGeHeJi(DataGridView dgv2, string xuanxing = "")
        {
            if (dgv2.RowCount < 2)
                return;

            // Totals are written to the row above each group, so a blank row is inserted when row
            // 0 holds data, giving the top group a place for its total.
            if (dgv2[ENameE.件号.Ordinal(), 0].Value.ToString() != "")
            {
                dgv2.Rows.Insert(0, 1);
            }

            float weight = 0;
            for (int hindex = dgv2.RowCount - 2; hindex >= 0; hindex--)
            {
                // A row counts as a separator when any of 件号, 长度 or 构件数量 is empty.
                if (Convert.ToString(dgv2[ENameE.件号.Ordinal(), hindex].Value) == ""
                    || dgv2[ENameE.长度.Ordinal(), hindex].Value.ToString() == ""
                    || dgv2[ENameE.构件数量.Ordinal(), hindex].Value.ToString() == "")
                {
                    // Adjacent separators leave weight at 0, so nothing is written. Example: data
                    // rows of 1.5 and 2.25 under a separator give "3.75扁" on it.
                    if (weight != 0)
                    {
                        dgv2[ENameE.重量.Ordinal(), hindex].Value = (Math.Round(weight, 2)).ToString() + "扁";
                        if (xuanxing == "件号")
                        {
                            dgv2.Rows[hindex].DefaultCellStyle.BackColor = ColorTranslator.FromHtml(TableSetup.Lb_bjys);
                            shezhihanggeshi(dgv2, hindex, "合计", null, "");
                        }
                    }
                    weight = 0;
                }
                else
                {
                    // With the default empty xuanxing, each row's weight is recomputed first.
                    // Otherwise, the existing 重量 text is summed as is.
                    if (xuanxing == "")
                    {
                        WeightCompute(dgv2, hindex);
                    }
                    weight += TextToNum(dgv2[ENameE.重量.Ordinal(), hindex].Value.ToString());
                }
            }
        }

    }
}
