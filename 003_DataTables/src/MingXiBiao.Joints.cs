/*
 * Extends the partial MingXiBiao grid class with helpers that work on DataGridView rows and
 * DataTables. AddRows appends a labelled separator row to a target table and then copies in the
 * rows of a second table. jcsfdhsj checks grid rows before a save, may stop the save through a
 * message box, and numbers qualifying rows. jisuangjietou fills one cell per qualifying row with a
 * value looked up in that row's List_diagram.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Drawing.Imaging;
using System.Linq;
using System.Web.UI;
using System.Windows.Forms;
using Cards;
using Ediagram;
using Publics;

namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {
        /// <summary>
        /// Does nothing when dt2 has no rows. Otherwise it removes one column from dt2 itself, so
        /// the caller's table changes, then adds one empty row to dt and writes str获取数据库序号列的名字 into
        /// it as a heading before the copied rows.
        /// </summary>
        private void AddRows(ref DataTable dt, System.Data.DataTable dt2, string str获取数据库序号列的名字)
        {
            if (dt2.Rows.Count <= 0)
            {
                return;
            }
            dt2.Columns.Remove(ff.fffe0ce4653e4d3fb590b6d7cc317239.fff4e0635b004a79a9007c0b4fb71f7a);
            dt.Rows.Add(new object[0]);
            dt.Rows[dt.Rows.Count - 1][ff.fffe0ce4653e4d3fb590b6d7cc317239.fff38a4ba248944678b352b63950fef968] = str获取数据库序号列的名字;
            foreach (DataRow dr in dt2.Rows)
            {
                // ImportRow copies each row's values into dt, matching columns by name.
                dt.ImportRow(dr);
            }
        }

        #region Methods

        /// <summary>
        ///     总账表保存检测</summary>
        /// <returns></returns>
        public bool jcsfdhsj(DataGridView dgv, int sxxh, string xx)
        {
            // Returns true to stop the save and false once every row passes. The loop skips the
            // grid's last row.
            int xuhao = 1;
            // Stays true until the user answers Yes once, so later matching rows are neither
            // checked nor prompted.
            bool zero = true;
            for (int i = 0; i < dgv.RowCount - 1; i++)
            {
                var str = dgv.Rows[i].Cells[ff.fffe0ce4653e4d3fb590b6d7cc317239.fff731acf42c4af90154336ac90e96e8f].Value.TryToString();
                if (zero &&
                    str.Contains(ff.fffe0ce4653e4d3fb590b6d7cc317239.fff4ae1a13c130b864052fbaa75dfdf4b9) &&
                    !str.Contains(ff.fffe0ce4653e4d3fb590b6d7cc317239.fff3895aa82fd6aaec5f11044fe0f53ef9))
                {
                    var listinv =
                        (List_diagram)dgv.Rows[i].Cells[ff.fffe0ce4653e4d3fb590b6d7cc317239.fff37f51951ed6d5c69973ce8050a53ad9].Value; //存的值
                    if (listinv.shuoming == ff.fffe0ce4653e4d3fb590b6d7cc317239.fff8158e19484492ea0dfb9167b95ae458)
                    {
                        // Scrolls to the matching row so the user can see it before the message
                        // appears.
                        dgv.FirstDisplayedScrollingRowIndex = i;
                        if (!string.Equals(xx, ff.fffe0ce4653e4d3fb590b6d7cc317239.fffaf8b484c2e4941e2caab444f890bbaa))
                        {
                            MessageBox.Show(ff.fffe0ce4653e4d3fb590b6d7cc317239.fff016698b0871c8095d9b2e21276da2b3,
                                ff.fffe0ce4653e4d3fb590b6d7cc317239.fffae427f32f73ad9529e6341ff0843ba3, MessageBoxButtons.OK,
                                MessageBoxIcon.Asterisk);
                            return true;
                        }
                        DialogResult r = MessageBox.Show(ff.fffe0ce4653e4d3fb590b6d7cc317239.fff2778a7b0835c406cbcc108e9b7f672,
                            ff.fffe0ce4653e4d3fb590b6d7cc317239.fff41e61959d9934f8e8233f40a1a89688f, MessageBoxButtons.YesNo,
                            MessageBoxIcon.Asterisk);
                        if (r == DialogResult.No)
                        {
                            return true;
                        }
                        // A Yes answer lets the save go on and turns off this check for the rest
                        // of the loop.
                        zero = false;
                    }
                }

                // Rows are numbered only when sxxh is positive.
                if (sxxh <= 0)
                {
                    continue;
                }
                var pizhengbianhao =
                    dgv.Rows[i].Cells[ff.fffe0ce4653e4d3fb590b6d7cc317239.fffc59a6d2f67d9137898aac067b2a5ee8].Value
                        .TryToString();
                if (pizhengbianhao.Length <= 1)
                {
                    continue;
                }
                // A row is numbered only when its code has at least two characters and both
                // checked cells are empty.
                if (str != "" ||
                    dgv.Rows[i].Cells[ff.fffe0ce4653e4d3fb590b6d7cc317239.fff23045934f848e783de895d33770c2a].Value.TryToString() != "")
                {
                    continue;
                }
                // Numbers start at 1 and only increase for rows that reach this line, so skipped
                // rows leave no gaps, for example 1, 2, 3.
                dgv.Rows[i].Cells[ff.fffe0ce4653e4d3fb590b6d7cc317239.fffa644c2a47049d4147871489f244344a].Value = xuhao;
                xuhao++;
            }
            return false;
        }
        #region
        public void jisuangjietou(DataGridView dgv2)
        {
            // Looks at every row except the last, and only at rows whose first checked cell is
            // empty.
            for (int i = 0; i < dgv2.RowCount - 1; i++)
            {
                if (dgv2.Rows[i].Cells[ff.fffe0ce4653e4d3fb590b6d7cc317239.fffb6e99c4a6ae8d3e627b24892a596ce7].Value.TryToString() != "")
                    continue;
                var strpizhengbianhao = dgv2.Rows[i].Cells[ff.fffe0ce4653e4d3fb590b6d7cc317239.fffef6db04f746a04c229e9835c74c720].Value.TryToString(); //存的值
                // Skips the row unless this cell holds a byte array.
                if (!(dgv2.Rows[i].Cells[ff.fffe0ce4653e4d3fb590b6d7cc317239.fff668b98301542312d81e718da65ea875].Value is byte[]))
                {
                    continue;
                }
                if (strpizhengbianhao.Length <= 1)
                    continue;
                // The List_diagram is indexed with the code minus its first character, so "A12"
                // looks up "12". Element 1 of the resulting object array is written to the target
                // cell.
                var listinv = (List_diagram)dgv2.Rows[i].Cells[ff.fffe0ce4653e4d3fb590b6d7cc317239.fff1c08186ff4fcf59c82bf75e784ba096].Value; //取得值
                dgv2.Rows[i]
                    .Cells[ff.fffe0ce4653e4d3fb590b6d7cc317239.fffcdee0acd09b76ccc48ebca8c8b0a76b]
                    .Value = ((object[])listinv[strpizhengbianhao.Substring(1)])[1];
            }
        }

        #endregion



        #endregion
    }
}
