/*
 * Edits and sizes grid rows whose cells hold List_diagram objects serialized to byte arrays. When
 * the edit box is validated, its text goes straight into the cell on merged rows; otherwise it is
 * written into the deserialized diagram, which is stored back and the row's weight recomputed. Row
 * heights are scaled from a diagram's text and drawing heights. Column 2 text is wrapped into
 * lines and the row height follows the line count.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Cards;
using Ediagram;

namespace DataTables
{
    /// <summary>
    /// 明细表
    /// </summary>
    public partial class MingXiBiao : E_dgv
    {
        #region 根据高重校验

        /// <summary>
        /// 根据高重校验
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public void tex_Validating(object sender, CancelEventArgs e)
        {
            // vv stays empty unless the expression branch below fills it, and TxtLt receives it
            // either way.
            string vv = "";
            List_diagram lt;
            float qx = 0;

            #region 合并行
            // The edited cell falls into this branch if it holds no serialized diagram, or if the
            // row is merged.
            if (!(this[curCol, editRow].Value is System.Byte[]) || (rowProp != null && rowProp.Merge))
            {
                if (rowProp == null || !rowProp.Merge)
                {
                    return;
                }
                this[curCol, editRow].Value = txt_input.Text;
                try
                {
                    // Moving to the next row can throw on the last row; the exception is swallowed
                    // so the stored text still counts.
                    CurrentCell = this[curCol, editRow + 1];
                }
                catch
                {
                }
                paintedRow = editRow + 1;
                return;
            }
            #endregion

            // The number in the cell to the right is substituted into the TableSetup.Jtxs
            // expression, and the evaluated result becomes the extra text for the diagram.
            qx = TextToNum(this[curCol + 1, editRow].Value.ToString());
            if (TableSetup.Jtxs != "" && qx > 0)
            {
                vv = (string)JiSuanBiaoDaShi(jtxs(qx, TableSetup.Jtxs), 0, 1);
            }

            #region 更新文字

            lt = (List_diagram)List_diagram.ExRead((byte[])this[curCol, editRow].Value);
            bool up = TxtLt(lt, txt_input, vv, editCellLeft, editCellTop); //更新到List_diagram中去
            // If TxtLt reports no change, the cell keeps its old bytes and no weight is
            // recomputed.
            if (!up)
            {
                return;
            }
            // The diagram is serialized again so the cell keeps holding bytes for later ExRead
            // calls.
            this[curCol, editRow].Value = List_diagram.ExWrite(lt);
            Length_WeightCompute(this, editRow, 0);             //计算分量 

            #endregion
        }

        #endregion

        #region 更新修改的文字
        /// <summary>
        /// 更新修改的文字
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public void textBox1_TextChanged(object sender, EventArgs e)
        {
            if (!(this[curCol, curRow].Value is System.Byte[]))
            {
                return;
            }
            // The diagram is read here and passed to UpdateText, but this handler never writes it
            // back to the cell.
            var lt = (List_diagram)List_diagram.ExRead(this[curCol, curRow].Value);
            UpdateText(lt, txt_input);
        }
        #endregion
        #region 调整行高

        public void TiaoZhengHangGao(int row1, int row2, int rowH)
        {
            // SaveTemp runs both before and after the loop, around the height changes.
            SaveTemp();
            int i = row1;
            while (i <= row2)
            {
                if (this[curCol + 1, i].Value is System.Byte[])
                {
                    var lt = (List_diagram)List_diagram.ExRead(this[curCol + 1, i].Value);
                    // Height is rowH times the diagram's combined heights times EssInfo.xtxsbl,
                    // passed to ceiling with 1; for example 20 × 1.5 × 1 gives 30 before ceiling.
                    Rows[i].Height = ceiling((rowH * (lt.diaHeight + lt.textHeight)) * Publics.EssInfo.xtxsbl, 1);
                }
                i++;
            }
            SaveTemp();
            TableSetup.bool_save = true;
        }

        #endregion

        #region 安备注高重平均分配

        /// <summary>
        /// 安备注高重平均分配
        /// </summary>
        /// <param name="dgv"></param>
        public void AnBeiZhuTiaoZhengHangGao(DataGridView dgv)
        {
            SaveTemp();
            // Integer division gives the line width in characters: a width of 150 gives 150 / 7 −
            // 2 = 19.
            var w = dgv.Columns[2].Width / 7 - 2;
            // The loop stops before the grid's final row.
            for (int i = 0; i < dgv.Rows.Count - 1; i++)
            {
                if (dgv.Rows[i].Cells[2].Value.ToString() == "") continue;
                // Existing line breaks are removed first so each call wraps the text from scratch.
                string vv = dgv.Rows[i].Cells[2].Value.ToString().Replace("\r\n", "");
                if (vv.Length <= w)
                {
                    dgv.Rows[i].Cells[2].Value = vv;
                    continue;
                }
                List<string> lv = GeShiHuaZiFu(vv, (int)w);

                if (lv.Count <= 0) continue;

                dgv.Rows[i].Cells[2].Value = string.Join("\r\n", lv);

                var lgt = (List_diagram)List_diagram.ExRead(dgv.Rows[i].Cells[6].Value);

                // Each wrapped line adds 15 units scaled by the diagram in column 6, so three
                // lines with heights summing to 1 give 45 × xtxsbl.
                dgv.Rows[i].Height = ceiling((lv.Count * 15 * (lgt.textHeight + lgt.diaHeight)) * Publics.EssInfo.xtxsbl, 1);
            }
            TableSetup.bool_save = true;
        }

        #endregion

        #region 格式化字符（备注）

        /// <summary>
        /// 格式化字符（备注）
        /// </summary>
        /// <param name="vv"></param>
        /// <param name="k"></param>
        /// <returns></returns>
        List<string> GeShiHuaZiFu(string vv, int k)
        {
            var aub = new List<string>();
            // At most 30 lines are produced; if the limit is reached, any leftover text is not
            // added.
            for (int i = 0; i < 30; i++)
            {
                if (vv.Length > k)
                {
                    int qzyd = 0;
                    float fl = 0;
                    int y0 = 0;
                    // The first k characters are weighed: those taking more than one byte in
                    // Encoding.Default count 0.4, the rest count 1.
                    do
                    {
                        var uj = Encoding.Default.GetBytes(vv.Substring(y0, 1));
                        if (uj.Length > 1)
                            fl += 0.4f;
                        else fl += 1;
                        y0++;
                    } while (y0 < k);
                    int st = (int)fl;
                    // The five positions from st down to st − 4 are searched for a break
                    // character.
                    for (int y = st; y > st - 5 && y >= 0; y--)
                    {
                        string bh = vv.Substring(y, 1);
                        // A '[' stays at the end of the current line.
                        if ("[".Contains(bh))
                        {
                            qzyd = y;
                            break;
                        }
                        // These characters start the next line instead, so the cut lands one
                        // position earlier.
                        if ("－,_-].".Contains(bh))
                        {
                            qzyd = y - 1;
                            break;
                        }
                    }
                    // With no break character, the cut lands at st, so all-ASCII text with k = 10
                    // gives an 11-character line.
                    if (qzyd == 0) qzyd = st;
                    // A cut position of 0 or −1 removes nothing, and the same text is weighed
                    // again on the next pass.
                    if (qzyd > 0)
                    {
                        aub.Add(vv.Substring(0, qzyd + 1));
                        vv = vv.Substring(qzyd + 1);
                    }
                }
                else
                {
                    aub.Add(vv);
                    break;
                }
            }

            return aub;
        }

        #endregion

        #region 表头输入

        /// <summary>
        /// 表头输入
        /// </summary>
        void BiaoTouShuRu(int row1, int row2)
        {
            // The bool_cut flag skips exactly one call and is reset by it.
            if (bool_cut)
            {
                bool_cut = false;
                return;
            }
            if (TableSetup.Fzblgg && TableSetup.Fzblgs) return;
            #region 清空
            int i = row1; while (i <= row2)
            {
                if (!TableSetup.Fzblgg)
                {
                    this[0, i].Value = "";
                }
                if (!TableSetup.Fzblgs)
                {
                    this[1, i].Value = "";
                    this[2, i].Value = "";
                }
                // Column 3 is set to "-" in every row, whichever columns were kept.
                this[3, i].Value = "-";
                i++;
            }
            #endregion
        }
        #endregion
    }
}
