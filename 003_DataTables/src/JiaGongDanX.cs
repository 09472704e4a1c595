/*
 * Extends the E_dgv grid with two handlers that the constructor wires up. One custom-paints column
 * 2 of rows whose PubConstant.pic value is non-empty. The other reacts to edits in the xiaohao,
 * xiaohao1 and weight columns. Painting draws into an off-screen buffer the size of the cell,
 * fills it, adds a border and a diagram read from the row's PubConstant.draw value, and then
 * renders the buffer to the screen. The edit handler clears the shared static E_dgv.bool_up flag
 * while it writes other cells, so the events those writes raise return early, and restores the
 * flag when it finishes.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Data.SqlClient;
using NPOI.HSSF.UserModel;
using NPOI.HPSF;
using NPOI.XSSF.UserModel;
using NPOI.SS.UserModel;
using NPOI.POIFS.FileSystem;
namespace DataTables
{
    public class JiaGongDanX : E_dgv 
    {
        MingXiBiao mxb = new MingXiBiao();
        /// <summary>
        /// Counts the error boxes shown by painting. After three, paint errors are swallowed,
        /// because painting repeats and would otherwise raise a box on every paint.
        /// </summary>
        int bell = 0;
        string phtxt;

        /// <summary>
        /// Attaches the order grid's painting and edit handlers, which nothing else registers.
        /// </summary>
        public JiaGongDanX()
        {
            CellPainting += dataGridView_CellPainting;
            CellValueChanged += Cell_ValueChanged;
        }
        #region 【单元格样式】
        public void dataGridView_CellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            int row = e.RowIndex;
            // Limits painting to column index 2 and data rows, since header cells have a row index
            // of -1.
            if (e.ColumnIndex == 2 && row >= 0)
            {
                // Cells whose left edge lies less than 50 pixels into the grid fall through to
                // default painting.
                if (e.CellBounds.Left >= 50)
                {
                    #region
                    // Concatenating with "" turns a null cell value into an empty string, so one
                    // comparison covers both cases.
                    string context = "" + this[PubConstant.pic, row].Value;
                    bool enable = context != "";  //加工单才有图纸
                    if (enable)
                    {
                        try
                        {
                            SolidBrush branch = new SolidBrush(e.CellStyle.BackColor);
                            SolidBrush backbush = new SolidBrush(this.GridColor);
                            Pen forepen = new Pen(backbush, 1);
                            BufferedGraphicsContext currentcontext;
                            BufferedGraphics mybuffer;
                            currentcontext = BufferedGraphicsManager.Current;
                            // Drawing into a buffer that covers only this cell and rendering it
                            // once keeps partial drawing off the screen.
                            mybuffer = currentcontext.Allocate(e.Graphics, e.CellBounds);
                            Rectangle cellbounds = e.CellBounds;
                            // Shifted up and left by one pixel so the border overlaps the
                            // neighbouring gridline.
                            Rectangle myrectangle = new Rectangle(cellbounds.X - 1, cellbounds.Y - 1, cellbounds.Width, cellbounds.Height);

                            if ((e.State & DataGridViewElementStates.Selected) == DataGridViewElementStates.Selected)
                            {
                                mybuffer.Graphics.FillRectangle(Brushes.PaleGreen, e.CellBounds);
                            }
                            else
                            {
                                mybuffer.Graphics.FillRectangle(branch, e.CellBounds);
                            }
                            mybuffer.Graphics.DrawRectangle(new Pen(Color.FromArgb(100, Color.Black), 0.5f), myrectangle);

                            Ediagram.List_diagram dia = Ediagram.List_diagram.ExRead(this[PubConstant.draw, row].Value);
                            int height = 0;
                            // Centers the diagram vertically, treating it as at least 45 pixels
                            // high. For example, a row height of 85 and a diaHeight of 30 give (85
                            // - 45) / 2 = 20.
                            height = (this.Rows[row].Height - Math.Max(dia.diaHeight, 45)) / 2;
                            dia.DiagramPaint(mybuffer.Graphics, e.CellBounds.X, e.CellBounds.Y + height, false);

                            mybuffer.Render(e.Graphics);
                            mybuffer.Dispose();
                            // Stops the grid from drawing its default content over the buffer. If
                            // anything above throws, this flag stays unset and the default
                            // painting is used.
                            e.Handled = true;
                        }
                        catch (Exception ex)
                        {
                            if (bell < 3)
                            {
                                MessageBox.Show(ex.Message,"报错",MessageBoxButtons.OK,MessageBoxIcon.Warning);
                                bell++;
                            }
                        }
                    }
                    #endregion
                }
            }
        }
        #endregion
        #region  当单元格内容更改时触发事件
        private void Cell_ValueChanged(object e, DataGridViewCellEventArgs f)
        {
            // Set before the guard check, so the position updates even for events raised by this
            // handler's own writes.
            curRow = f.RowIndex;
            curCol = f.ColumnIndex;
            if (!E_dgv.bool_up)
            {
                return;
            }
            try
            {
                // With the flag cleared, the writes below raise nested CellValueChanged events
                // that exit at the guard.
                E_dgv.bool_up = false;
                string head;
                if ((curCol >= 0) && (curRow >= 0))
                {
                    head = (string)Columns[curCol].Name;
                    if ((head).Equals(PubConstant.xiaohao) || (head).Equals(PubConstant.xiaohao1))
                    {
                        if ((head).Equals(PubConstant.xiaohao))
                        {
                            try
                            {
                                // If gjjbzh throws, the catch clears meterYYN, restores the guard
                                // and returns, which skips the computations and the save flag.
                                this[PubConstant.meterYYN, curRow].Value = gjjbzh("" + this[PubConstant.xiaohao, curRow].Value);
                            }
                            catch
                            {
                                MessageBox.Show(PubConstant.gingshurushuzi, PubConstant.tishi, MessageBoxButtons.OK, MessageBoxIcon.Information);
                                this[PubConstant.meterYYN, curRow].Value = "";
                                E_dgv.bool_up = true;
                                return;
                            }
                        }
                        // Runs for both xiaohao columns; for xiaohao it runs after meterYYN has
                        // been refreshed.
                        mxb.Length_WeightCompute(this, curRow, 0);
                    }
                    else
                    {
                        if ((head).Equals(PubConstant.weight))
                        {
                            WeightCompute(this, curRow);
                        }
                    }
                    if ((head).Equals(PubConstant.xiaohao) || (head).Equals(PubConstant.xiaohao1))
                    {
                        string value = "" + this[PubConstant.yiliao1, curRow].Value;
                        string value1 = "" + this[PubConstant.meterYYN, curRow].Value;
                        string value2 = "" + this[PubConstant.weight, curRow].Value;
                        // yongliang is recomputed only when yiliao1 contains the yiliao text and
                        // both meterYYN and weight are non-empty.
                        if (value.Contains(PubConstant.yiliao) && value1 != "" && value2 != "")
                        {
                            string dl2 = "" + this[PubConstant.DL, curRow].Value;
                            this[PubConstant.yongliang, curRow].Value = mxb.suochidizengliang(value, dl2, "" + this[PubConstant.xiaohao, curRow].Value);
                        }
                        if(TableSetup.Xlcdcycts)
                        {
                            //薄板才有四联框，特殊的高材料利用率提示
                            string dl1 = "" + this[PubConstant.DL, curRow].Value;
                            if ((head).Equals(PubConstant.xiaohao) && dl1.Length > 1)
                            {
                                // The lookup key is DL without its first character, so "X12"
                                // becomes "12". The length check above guarantees the key is not
                                // empty.
                                int[] sanduan = mxb.eryuancai("" + TableSetup.Has_yccd[dl1.Substring(1)]);
                                // The threshold is the larger of the two values plus 80. With 1200
                                // and 2400, the row turns pink once the maximum length exceeds
                                // 2480.
                                if (MaxLength("" + this[PubConstant.pic, curRow].Value) > Math.Max(sanduan[0], sanduan[1]) + 80)
                                {
                                    this.Rows[curRow].DefaultCellStyle.BackColor = Color.LightPink;//四联预警
                                }
                                else if (this.Rows[curRow].DefaultCellStyle.BackColor == Color.LightPink)
                                {
                                    this.Rows[curRow].DefaultCellStyle.BackColor = Color.White;
                                }
                            }
                        }
                    }
                    TableSetup.bool_save = true;
                }
            }
            catch (Exception ex)
            {
                
                // Because this catch does not return, the guard is still restored on the next line
                // after the message.
                MessageBox.Show(ex.Message, PubConstant.tishi, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            E_dgv.bool_up = true;
        }
        #endregion
        public void leri()
        {
            string bh = "DS4213";
            // Substring(1, 2) of "DS4213" gives "S4", which is stored in both phtxt and ri.
            phtxt = bh.Substring(1, 2);
            ri = phtxt;
        }
    }
}
