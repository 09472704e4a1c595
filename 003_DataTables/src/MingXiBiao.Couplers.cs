/*
 * Builds a text note from grid rows: rows whose value starts with a set prefix become
 * direction-labelled keys with an amount, equal keys are summed, and each total is appended to the
 * note held in TableSetup.Lb_fmbz. The cleaned note is written back to TableSetup, but the
 * appended result is only returned.
 */
using System;
using System.Linq;
using System.Data;
using System.Windows.Forms;
using System.Text.RegularExpressions;

namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {
        #region 统计边境台同电量
        /// <summary>
        /// 统计边境台同电量
        /// </summary>
        public string tongjibianjingtaotong(DataGridView dgv)
        {
            string fmbz = TableSetup.Lb_fmbz;
            if (fmbz == null)
            {
                fmbz = "";
            }
            // The pattern is anchored to the whole string, so only a note made entirely of hyphens
            // is matched and cleared to empty.
            Regex pt = new Regex(@"^\-+$");
            Match m = pt.Match(fmbz);
            while (m.Success)
            {
                fmbz = fmbz.Replace(m.Value, "");
                m = m.NextMatch();
            }
            TableSetup.Lb_fmbz = fmbz;
            DataTable dt = new DataTable();
            dt.Columns.Add(TableSetup.biejing, typeof(string));
            dt.Columns.Add(TableSetup.zhe_dl, typeof(int));
            // The last grid row is never read.
            for (int x = 0; x < dgv.Rows.Count - 1; x++)
            {
                try
                {
                    string dsz = dgv[TableSetup.dgv_tongdianliang, x].Value.ToString();
                    // Cells without the prefix, or of one character or less, are skipped and add
                    // nothing.
                    if (dsz.Length <= 1 || !dsz.StartsWith("PREFIX_A"))
                    {
                        continue;
                    }
                    int gl = TextToInt(dgv[TableSetup.gl, x].Value.ToString());
                    string mz = Regex.Match(dgv[TableSetup.gonglv_biaoshi, x].Value.ToString(), "PATTERN_A").Value;
                    string f2 = Convert.ToString(dgv[TableSetup.F2, x].Value);
                    if (f2 != "")
                    {
                        DataRow dr = dt.NewRow();
                        // With the prefix, the first character is dropped and the arrow points
                        // right; otherwise the whole value is kept with a left arrow.
                        if (f2.StartsWith("PREFIX_B"))
                        {
                            dr[TableSetup.biejing] = mz + "→" + f2.Substring(1);
                        }
                        else
                        {
                            dr[TableSetup.biejing] = mz + "←" + f2;
                        }
                        // The amount is the number matched in the value cell times the parsed gl
                        // value, e.g. 3 and 2 give 6.
                        dr[TableSetup.zhe_dl] = TextToInt(Regex.Match(dsz, "PATTERN_B").Value) * gl;
                        dt.Rows.Add(dr);
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message);
                }
            }
            if (dt.Rows.Count <= 0)
            {
                return fmbz;
            }
            dt.DefaultView.Sort = TableSetup.biejing;
            DataTable ndt = dt.DefaultView.ToTable();
            // Sorting places equal keys next to each other, and walking backward folds each into
            // the row above. For example, three equal keys with 2, 3 and 4 become one row holding
            // 9.
            for (int x = ndt.Rows.Count - 1; x > 0; x--)
            {
                if (ndt.Rows[x][0].ToString() == ndt.Rows[x - 1][0].ToString())
                {
                    ndt.Rows[x - 1][TableSetup.zhe_dl] = (int)ndt.Rows[x][TableSetup.zhe_dl] + (int)ndt.Rows[x - 1][TableSetup.zhe_dl];
                    ndt.Rows.RemoveAt(x);
                }
            }
            // Each merged key and its total are appended to the note in sorted key order.
            for (int x = 0; x < ndt.Rows.Count; x++)
            {
                object[] path = new object[6];
                path[0] = fmbz;
                path[1] = TableSetup.bian_jing;
                path[2] = ndt.Rows[x][TableSetup.biejing];
                path[3] = TableSetup.zheng_xiang;
                path[4] = ndt.Rows[x][TableSetup.zhe_dl];
                path[5] = TableSetup.zheng_fx;
                fmbz = string.Concat(path);
            }
            return fmbz;
        }
        #endregion
    }
}
