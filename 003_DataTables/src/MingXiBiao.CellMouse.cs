using System;
using System.Drawing;
using System.Windows.Forms;
using Ediagram;
using System.Data;
using System.Web.Script.Serialization;

namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {
        public void dataGridView_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            string str;
            int idx = 0, j;
            List_diagram tableDiagram;
            bool bb;
            // While the lock box is ticked, clicks change nothing: the overlay editor stays as it
            // was and no row state is updated.
            if (checkBox_lock != null && checkBox_lock.Checked)
            {
                return;
            }
            // Re-arms the flag that dgvData_CellEndEdit checks first; that handler clears it while
            // it works and sets it back when it finishes.
            E_dgv.bool_up = true;
            txt_input.Visible = false;
            tip1.Hide(this);
            curRow = e.RowIndex;
            curCol = e.ColumnIndex;
            // Header clicks report -1 for the row or column, and they stop here once the overlay
            // and tooltip are hidden.
            if (curRow <= -1 || curCol <= -1)
            {
                return;
            }
            paintedRow = curRow;
            rowProp = null;
            // Row properties are kept as a byte array in a cell of this row; any other value type
            // leaves rowProp null, so the row is treated as ordinary.
            if (this[TableSetup.Lb_SPBH, curRow].Value is byte[])
            {
                rowProp = RowProp.Read_RowProp((byte[])this[TableSetup.Lb_SPBH, curRow].Value);
            }
            // A merged row is edited through the floating txt_input box laid across the row, not
            // through the grid's own cell editor.
            if (rowProp != null && rowProp.Merge)
            {
                this.Rows[curRow].Selected = true;
                str = this["unreadable-1", curRow].Value.ToString();
                // Texts of 200 characters or more get no inline editor; the row stays selected
                // only.
                if (str.Length >= 200)
                {
                    return;
                }
                idx = 0;
                // Finds the column shown leftmost, whatever its position in Columns, so the editor
                // starts at the visible left edge; if none has DisplayIndex 0, column 0 is used.
                for (j = 0; j < this.ColumnCount; j++)
                {
                    if (this.Columns[j].DisplayIndex == 0)
                    {
                        idx = j;
                        break;
                    }
                }
                editCellLeft = this.GetCellDisplayRectangle(idx, curRow, true).Left;
                editCellTop = this.GetCellDisplayRectangle(curCol, curRow, true).Top;
                txt_input.Text = str;
                txt_input.BackColor = Color.White;
                txt_input.Font = new Font(TableSetup.Lb_kai, (float)rowProp.FontSize);
                bb = rowProp.FontAlign == TableSetup.Lb_MBTJ;
                if (bb)
                {
                    txt_input.TextAlign = HorizontalAlignment.Left;
                }
                else
                {
                    txt_input.TextAlign = HorizontalAlignment.Center;
                }
                // The left indent grows with the font size, so larger text is pushed further
                // right.
                txt_input.Left = editCellLeft + 30 + ceiling(rowProp.FontSize / 5f + 0.1, 1);
                // Centres a font-height box in the row and lifts it 3 pixels; for a row 40 high
                // and font size 12 this gives (40-12)/2-3 = 11 below the cell top.
                txt_input.Top = editCellTop + (this.Rows[curRow].Height - rowProp.FontSize) / 2 - 3;
                txt_input.Width = sum_length - 80;
                txt_input.Visible = true;
                txt_input.Focus();
                txt_input.Select(0, 0);
                // editRow records which row the overlay belongs to, so later handlers know where
                // to write the edited text.
                editRow = curRow;
                return;
            }
            // Rows whose cell holds a serialized diagram are edited by clicking inside the drawing
            // in this column.
            if (this.Columns[curCol].Name == "unreadable-2" && this[TableSetup.Lb_SPBH, curRow].Value is byte[])
            {
                editCellLeft = this.GetCellDisplayRectangle(curCol, curRow, true).Left;
                editCellTop = this.GetCellDisplayRectangle(curCol, curRow, true).Top;
                tableDiagram = (List_diagram)List_diagram.Deserialize(this[TableSetup.Lb_SPBH, curRow].Value);
                // Vertical offset centres the diagram, capped at Lb_hg, inside the row height
                // after scaling it by xtxsbl.
                diagramOffsetY = (ceiling(this.Rows[curRow].Height / Publics.EssInfo.xtxsbl, 1) - Math.Min(tableDiagram.diaHeight, TableSetup.Lb_hg)) / 2;
                diagramOffsetX = ceiling((this.Columns["unreadable-3"].Width - 180) / 2, 1);
                // Mouse coordinates are moved into diagram space by subtracting both offsets, and
                // the screen origin gets them added, so the click point and the drawing line up.
                tableDiagram.Add_edit_row(txt_input, new Point(e.X - diagramOffsetX, e.Y - diagramOffsetY), editCellLeft + diagramOffsetX, editCellTop + diagramOffsetY, false);
                editRow = curRow;
            }
        }

        void dgvData_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            bool bb;
            curRow = e.RowIndex;
            curCol = e.ColumnIndex;
            // While bool_up is false, a nested call caused by the value writes below returns at
            // once.
            bb = E_dgv.bool_up;
            if (!bb)
            {
                return;
            }
            try
            {
                E_dgv.bool_up = false;
                if (curCol >= 0 && curRow >= 0)
                {
                    // A null cell value throws on ToString; the catch below shows that error in a
                    // message box.
                    string sourceString = this[curCol, curRow].Value.ToString();
                    // Only text longer than two characters starting with "=" is evaluated; "=1+2"
                    // passes "1+2" to Eval, while "=5" stays literal text.
                    if (sourceString.Length > 2)
                    {
                        if (sourceString.Substring(0, 1) == "=")
                        {
                            this[curCol, curRow].Value = Eval(sourceString.Substring(1), -1);
                        }
                    }
                    string titleName = this.Columns[curCol].Name;
                    if (titleName == TableSetup.Lb_sl || titleName == TableSetup.Lb_SL)
                    {
                        if (titleName == "unreadable-4")
                        {
                            try
                            {
                                this[TableSetup.Lb_zl, curRow].Value = gjjbzh(this[TableSetup.Lb_sc, curRow].Value.ToString());
                            }
                            catch
                            {
                                System.Windows.Forms.MessageBox.Show("尺寸信息错误", "系统提示", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
                                this[TableSetup.Lb_zl, curRow].Value = "";
                                // This return skips the reset at the end, so bool_up stays false
                                // until the next mouse down sets it again.
                                return;
                            }
                        }
                        Length_WeightCompute(this, curRow, 0);
                    }
                    else if (titleName == TableSetup.Lb_long)
                    {
                        WeightCompute(this, curRow);
                    }
                    if (titleName == TableSetup.Lb_pjzl || titleName == TableSetup.Lb_jx)
                    {
                        string tempa;
                        tempa = this[TableSetup.Lb_jx, curRow].Value.ToString();
                        // The result is written only when both the Lb_pjzl and Lb_sl cells are
                        // non-empty and the Lb_jx text contains the marker.
                        if (tempa.Contains("unreadable-5") && this[TableSetup.Lb_pjzl, curRow].Value.ToString() != "" && this[TableSetup.Lb_sl, curRow].Value.ToString() != "")
                        {
                            string str = this[TableSetup.Lb_pjzl, curRow].Value.ToString();
                            this[TableSetup.Lb_zzl, curRow].Value = suochidizengliang(tempa, str, this[TableSetup.Lb_sl, curRow].Value.ToString());
                        }
                        if (TableSetup.Xlcdcycts == true)
                        {
                            string tempb = this[TableSetup.Lb_SC, curRow].Value.ToString();
                            if (titleName == TableSetup.Lb_SC && tempb.Length > 1)
                            {
                                // The lookup key is the cell text minus its first character; the
                                // limit is the smaller of the two returned numbers plus 80, so
                                // {6000, 1200} gives 1280.
                                int[] inttemp = eryuancai(TableSetup.Has_yccd[tempb.Substring(1)].ToString());
                                if (MaxLength(this[TableSetup.Lb_SC, curRow].Value.ToString()) > Math.Min(inttemp[0], inttemp[1]) + 80)
                                {
                                    // Red marks an over-limit row; a row that comes back within
                                    // the limit is reset to white only if it was red, so other
                                    // colours are left as they are.
                                    this.Rows[curRow].DefaultCellStyle.BackColor = Color.Red;
                                }
                                else if (this.Rows[curRow].DefaultCellStyle.BackColor == Color.Red)
                                {
                                    this.Rows[curRow].DefaultCellStyle.BackColor = Color.White;
                                }
                            }
                        }
                    }
                    // Any edit that gets this far saves a temporary copy and sets the save and
                    // copy flags.
                    SaveTemp();
                    TableSetup.bool_save = true;
                    TableSetup.bool_copy = true;
                }
            }
            catch (Exception sd)
            {
                System.Windows.Forms.MessageBox.Show(sd.Message, "系统信息", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
            }
            E_dgv.bool_up = true;
        }

        void Form2_Scroll(object sender, ScrollEventArgs e)
        {
            // The overlay's position was taken from the cell rectangle at mouse down, so once the
            // grid scrolls it would be misplaced; it is hidden and given zero width.
            this.txt_input.Visible = false;
            txt_input.Width = 0;
        }
    }
}
