/*
 * Gives the grid snapshot-based undo/redo and cell-level copy, cut, clear and paste. SaveTemp
 * appends a two-item ArrayList (a DataTable of the grid plus the first displayed row index) to
 * recordList, keeps at most ten, and empties recordStack. Undos moves the newest snapshot onto
 * recordStack and redraws the one before it. Rework pops it back and re-appends it.
 * dgvCopySelectedCell produces (row, column, value) tables, and dgvPasteCell reads a table of that
 * shape from copyCell, so the two share a column layout.
 */
using System;
using System.Collections;
using System.Linq;
using System.Windows.Forms;
using System.Data;
using System.Data.OleDb;
using Publics;

namespace DataTables
{
 /// <summary>
    /// 增强的DataGridView（Enhanced DataGridView）
    /// </summary>
    public partial class E_dgv : DataGridView
    {
        /// <summary>
        /// 撤销（undo）
        /// </summary>
        public void Undos()
        {
            ArrayList list;
            ArrayList lst;
            int j;
            // The last entry in recordList is the current state, so at least two are needed to
            // have an earlier one to restore.
            if (recordList.Count <= 1)
            {
                return;
            }
            E_dgv.bool_up = false;
            if (this.Rows.Count > 1)
            {
                this.Rows.Clear();
            }
            // The undone snapshot goes onto the redo stack before removal so Rework can bring it
            // back.
            lst = (ArrayList)recordList[recordList.Count - 1];
            recordStack.Push(lst);
            recordList.RemoveAt(recordList.Count - 1);
            list = (ArrayList)recordList[recordList.Count - 1];
            DataTableToDataGridView((DataTable)list[0], this);
            if (goujian != "")
            {
                SetupRowHeight();
            }
            // The scroll position comes from the snapshot being undone, not from the one being
            // restored.
            j = (int)lst[1];
            // Rows.Count - 1 leaves out the last row, so scrolling only targets rows before it.
            if (j >= 0 && j < this.Rows.Count - 1)
            {
                this.FirstDisplayedScrollingRowIndex = j;
            }
        }

        public void Rework()
        {
            bool_up = false;
            try
            {
                // With an empty redo stack nothing happens. Any exception in the redo is swallowed
                // without a message.
                if (recordStack.Count > 0)
                {
                    if (this.Rows.Count > 1)
                    {
                        this.Rows.Clear();
                    }

                    ArrayList lst = (ArrayList)recordStack.Pop();

                    DataTableToDataGridView((DataTable)lst[0], this);

                    if (goujian != "")
                    {
                        SetupRowHeight();
                    }

                    int j = (int)lst[1];

                    if (j >= 0 && j < this.Rows.Count - 1)
                    {
                        this.FirstDisplayedScrollingRowIndex = j;
                    }

                    // Re-appending the redone snapshot makes it the current state again, so a
                    // following Undos can step back over it.
                    recordList.Add(lst);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// 删除缓存
        /// </summary>
        public void DeleteTemp()
        {
            recordList.Clear();
            recordStack.Clear();
        }

        /// <summary>
        /// 保存缓存
        /// </summary>
        public void SaveTemp()
        {
            ArrayList list;
            // Grids with fewer than two rows, or with tempSave off, record nothing.
            if (this.Rows.Count >= 2 && tempSave)
            {
                list = new ArrayList();
                list.Add(DataGridViewToDataTable(this, ""));
                list.Add(this.FirstDisplayedScrollingRowIndex);
                recordList.Add(list);
                // A new snapshot invalidates every redo step, so the stack is emptied.
                recordStack.Clear();
                // Example: an eleventh save drops index 0, so only the ten newest states stay
                // undoable.
                if (recordList.Count > 10)
                {
                    recordList.RemoveAt(0);
                }
            }
        }

        /// <summary>
        /// 复制选定单元格的值
        /// </summary>
        /// <param name="del">0:不删除 1:删除</param>
        /// <returns></returns>
        public DataTable dgvCopySelectedCell(int del = 0)
        {
            DataTable dt;
            int count;
            int i;
            DataRow dr;
            dt = new DataTable();

            try
            {
                // The three columns are an int row index, an int column index and an object value.
                // dgvPasteCell reads them by position (0, 1, 2).
                if (SelectedCells.Count > 0)
                {
                    dt.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(9338), typeof(int));
                    dt.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(9348), typeof(int));
                    dt.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(9364), typeof(object));
                    count = SelectedCells.Count;
                    i = 0;
                    while (i < count)
                    {
                        // Cells in the last row (index Rows.Count - 1) are neither copied nor
                        // cleared.
                        if (SelectedCells[i].RowIndex <= this.Rows.Count - 2)
                        {
                            dr = dt.NewRow();
                            dr[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(9378)] = this.SelectedCells[i].RowIndex;
                            dr[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(9388)] = this.SelectedCells[i].ColumnIndex;
                            dr[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(9404)] = this.SelectedCells[i].Value;
                            dt.Rows.Add(dr);
                            // With del == 1 this is a cut: each copied cell is blanked to an empty
                            // string right after its value is recorded.
                            if (del == 1)
                            {
                                this.SelectedCells[i].Value = "";
                            }
                        }

                        i++;
                    }
                }
            }
            catch (Exception e)
            {
                // On an exception the rows gathered so far are still returned.
                MessageBox.Show(e.ToString());
            }
            return dt;
        }
        /// <summary>
        /// 删除选定单元格的值
        /// </summary>
        public void dgvDeleteSelectedCell()
        {
            try
            {
                for (int i = 0; i < SelectedCells.Count; i++)
                {
                    // Unlike a cut, this sets cells to null rather than an empty string.
                    SelectedCells[i].Value = null;
                }
            }
            catch (Exception e)
            {
                MessageBox.Show(e.ToString());
            }
        }
        /// <summary>
        /// 删除选定单元格的列值
        /// </summary>
        public void dgvDeleteSelectedColumn()
        {
            try
            {
                // The column comes from CurrentCell, not the selection. If there is no current
                // cell, the exception is reported in a message box.
                int n = this.CurrentCell.ColumnIndex;
                // Every row is blanked, the last row included.
                for (int i = 0; i < this.Rows.Count; i++)
                {
                    this[n, i].Value = "";
                }
            }

            catch (Exception e)
            {
                MessageBox.Show(e.ToString());
            }
        }
        /// <summary>
        /// 粘贴剪切板的值到选定的单元格位置
        /// </summary>
        public void dgvPasteCell(int lwy = 1)
        {
            DataTable tempdt;
            int a, b, rowOffset;
            try
            {
                if (copyCell.Rows.Count == 0)
                {
                    return;
                }

                // The sorted view copy makes the first row of tempdt the anchor for the offsets
                // below.
                copyCell.DefaultView.Sort = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(9418);
                tempdt = (DataTable)copyCell.DefaultView.ToTable();

                // A single copied value is not placed by offset. It fills every visible selected
                // cell outside the last row.
                if (copyCell.Rows.Count <= 1)
                {
                    if (copyCell.Rows.Count == 1)
                    {
                        if (lwy > 0)
                            lwy = this.CurrentCell.ColumnIndex - Convert.ToInt32(tempdt.Rows[0][1].ToString());

                        for (int i = 0; i < this.SelectedCells.Count; i++)
                        {
                            if (SelectedCells[i].RowIndex != this.Rows.Count - 1 && SelectedCells[i].Visible)
                            {
                                this.SelectedCells[i].Value = tempdt.Rows[0][2];
                            }
                        }
                    }
                }
                else
                {
                    a = 0;
                    b = 0;
                    // rowOffset maps the anchor's row onto the current cell's row.
                    rowOffset = this.CurrentCell.RowIndex - Convert.ToInt32(tempdt.Rows[0][0].ToString());

                    // When lwy > 0 it becomes the column offset from the anchor to the current
                    // cell. Otherwise the passed value itself is used as the column shift, so 0
                    // keeps the copied columns.
                    if (lwy > 0)
                        lwy = this.CurrentCell.ColumnIndex - Convert.ToInt32(tempdt.Rows[0][1].ToString());

                    for (int i = 0; i < tempdt.Rows.Count; i++)
                    {
                        // Example: the anchor was copied at (row 2, col 1) and the current cell is
                        // (5, 3), so rowOffset = 3 and lwy = 2. A copied cell at (3, 2) then lands
                        // at (6, 4).
                        a = Convert.ToInt32(tempdt.Rows[i][0].ToString()) + rowOffset;
                        b = Convert.ToInt32(tempdt.Rows[i][1].ToString()) + lwy;

                        // Targets in the last row, or outside the row or column range, are dropped
                        // silently instead of extending the grid.
                        if (a >= 0 && a < this.Rows.Count - 1)
                        {
                            if (b >= 0 && b <= this.ColumnCount - 1)
                            {
                                if (this[b, a].Visible)
                                {
                                    this[b, a].Value = tempdt.Rows[i][2];
                                    // Selecting each pasted cell leaves the pasted block
                                    // highlighted.
                                    this[b, a].Selected = true;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                MessageBox.Show(e.ToString());
            }

        }
    }
}
