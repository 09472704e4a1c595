/*
 * A grid subclass that custom-draws the 进度条 values as diagrams and handles context menu actions on
 * rows and cells. When painting a data cell at column index 5, it reads that row's 进度条 value and
 * converts it into a List_diagram. It draws the fill, border and diagram into an off-screen
 * buffer, copies that to the screen and marks the cell handled. The menu handler works on whole
 * rows when a row header is current: it colors selected rows as finished or resets them to white.
 * Otherwise it rewrites the selected 进度条 cells from a user input and recomputes each affected row
 * through WeightCompute.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Publics;
using Cards;
using Ediagram;
using Earth;

namespace DataTables
{
    public class JiaGongDan : E_dgv
    {
        /// <summary>
        /// Counts painting errors already shown; once it reaches 3, later exceptions are swallowed
        /// silently.
        /// </summary>
        int errTimes = 0;

        /// <summary>
        /// Holds the diagram read for the cell painted last; each custom-painted cell replaces it.
        /// </summary>
        List_diagram diagram;

        /// <summary>
        /// Attaches the order grid's painting and menu handlers, which nothing else registers.
        /// </summary>
        public JiaGongDan()
        {
            CellPainting += dgv_本体_CellPainting;
            contextMenuStrip1.ItemClicked += btnContextMenuStrip;
        }

        #region 窗口重绘 =============================================================
        //DrawString绘制过程中要注意，它的背景色由Graphics的FillRectangle方法生成！当然，
        //FillRectangle方法必须放在DrawString方法的前面，否则，有色的方形区域会覆盖文字！**
        private void dgv_本体_CellPainting(object e, DataGridViewCellPaintingEventArgs f)
        {
            int i = f.RowIndex;

            // Only cells at column index 5 in data rows are drawn here; the header row has
            // RowIndex -1.
            if (f.ColumnIndex != 5 || i < 0)
            {
                return;
            }

            // Cells whose left edge lies under 50 pixels keep the grid's default painting.
            if (f.CellBounds.Left < 50) { return; }
            {
                string val = (this["进度条", i].Value + "");
                // A null value concatenated with "" also yields "", so rows without a diagram keep
                // default painting.
                if (val == "") { return; }
            }
            try
            {
                SolidBrush B = new SolidBrush(f.CellStyle.BackColor);
                using (SolidBrush brush = new SolidBrush(this.GridColor))
                {
                    using (Pen pan = new Pen(brush, 1f))
                    {
                        //创建上下文
                        BufferedGraphicsContext contenxt;
                        contenxt = BufferedGraphicsManager.Current;
                        //创建缓冲区图片
                        BufferedGraphics buffer;
                        //将画图对象放入图片对象
                        buffer = contenxt.Allocate(f.Graphics, f.CellBounds);
                        // The border rectangle is shifted one pixel up and left so it sits over
                        // the grid lines.
                        Rectangle rect = new Rectangle(f.CellBounds.X - 1, f.CellBounds.Y - 1, f.CellBounds.Width, f.CellBounds.Height);

                        if ((f.State & DataGridViewElementStates.Selected) == DataGridViewElementStates.Selected)
                        {
                            buffer.Graphics.FillRectangle(Brushes.PaleGreen, f.CellBounds);
                        }
                        else
                        {
                            buffer.Graphics.FillRectangle(B, f.CellBounds);
                        }
                        buffer.Graphics.DrawRectangle(new Pen(Color.FromArgb(100, Color.Black), 0.5f), rect);

                        diagram = (List_diagram)List_diagram.ExRead(this["进度条", i].Value);
                        // Centers the diagram vertically: with row height 40 and the larger of
                        // diaHeight and Lb_hg being 20, cY = (40 - 20) / 2 = 10; a diagram taller
                        // than the row gives a negative offset.
                        int cY = (this.Rows[i].Height - Math.Max(diagram.diaHeight, TableSetup.Lb_hg)) / 2;
                        diagram.DiagramPaint(buffer.Graphics, f.CellBounds.X, f.CellBounds.Y + cY, false);
                        // 将指缓冲区图片显示到相应的控件上
                        buffer.Render(f.Graphics);
                        //释放资源
                        buffer.Dispose();

                        // Without this the grid would paint its default content over the rendered
                        // diagram.
                        f.Handled = true;
                    }

                }
            }
            catch (Exception err)
            {
                // After three dialogs, further failures during repeated repaints stay silent.
                if (errTimes >= 3) return;
                MessageBox.Show(err.Message, "显示错误重绘文字/G", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                errTimes++;
            }
        }
        #endregion

        #region 按键操作 =================================================================
        private void btnContextMenuStrip(object e, ToolStripItemClickedEventArgs f)
        {
            string val;
            // A curCol of -1 means the menu was opened on a row header, so only the row actions
            // below apply.
            if (curRow > -1 && curCol == -1)
            {
                if (ItemText == "添加完成行")
                {
                    foreach (DataGridViewRow item in this.SelectedRows)
                    {
                        // The finished color comes from TableSetup.Lb_bjys as an HTML color
                        // string; the save flag then records an unsaved change.
                        this.Rows[item.Index].DefaultCellStyle.BackColor = ColorTranslator.FromHtml(TableSetup.Lb_bjys);
                        this.Rows[item.Index].Selected = false;
                    }
                    TableSetup.bool_save = true;
                    return;
                }

                if (ItemText != "清空完成行") return;

                //清除DataGridView控件选中行的颜色。
                foreach (DataGridViewRow item in this.SelectedRows)
                {
                    // Resetting to white, unlike marking, leaves the save flag unchanged.
                    if (this.Rows[item.Index].DefaultCellStyle.BackColor != Color.White)
                    {
                        this.Rows[item.Index].DefaultCellStyle.BackColor = Color.White;
                    }
                    this.Rows[item.Index].Selected = false;
                }
                return;
            }

            if (ItemText != "画产能图" || this.Columns[curCol].Name != "进度条") return;

            val = (string)(InputBox.ShowInputBox("请输入查询的值", "查询", ""));
            // Cancel and Escape give an empty string, which leaves the cells as they are.
            if (val == "") return;

            for (int ii = 0; ii < this.SelectedCells.Count; ii++)
            {
                DataGridViewCell cell = this.SelectedCells[ii];
                // Cells selected in other columns, and empty cells, are skipped.
                if (cell.Value == null || cell.ColumnIndex != curCol) continue;

                // The text before the first '*' is kept and the rest replaced: "A*3" with input 5
                // becomes "A*5", while the input "@%#ccpp" leaves just "A".
                string[] parts = cell.Value.ToString().Split('*');
                if (val != "@%#ccpp")
                {
                    cell.Value = parts[0] + "*" + val;
                }
                else
                {
                    cell.Value = parts[0];
                }
                // Runs once per changed cell with that cell's row, so a row with several changed
                // cells is recomputed several times.
                WeightCompute(this, cell.RowIndex);
            }
        }
        #endregion
    }
}
