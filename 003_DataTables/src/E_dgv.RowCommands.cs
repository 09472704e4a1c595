/*
 * Row-level commands for the grid: inserting the rows held in TableSetup.copyRow at the current
 * row, pasting clipboard text either as rows appended to another grid or into this grid from the
 * current cell, hiding or deleting selected rows, and writing a boolean into column curCol for
 * selected cells. Most commands first call Protection.Check with a number of their own, and
 * several show exception messages through Mymethod.MessageboxELTAVIA. dgvInsertCopy sets the
 * shared bool_up flag to false while it edits rows. It sets the flag back to true when the copy
 * succeeds, when it fails inside its try block, or when a column mismatch rejects it.
 */
using System;
using System.Collections;
using System.Windows.Forms;

namespace DataTables
{
	/// <summary>
	/// 表格组件
	/// </summary>
	public partial class E_dgv:DataGridView 
	{
        #region 方法
  
        /// <summary>
        /// 插入复制数据
        /// </summary>
        /// <param name="lb_hg">行数</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void dgvInsertCopy(int lb_hg = 18)
        {
            if (!Protection.Check(176)) return;
            int row; int i; ArrayList rowarray; int j; bool boo;
            // With nothing copied, return before bool_up or the rows are touched.
            if (TableSetup.copyRow.Count == 0) return;
            bool_up = false;
            row = this.CurrentRow.Index;
            // Inserts one blank row per copied row at the current index and pushes the current row
            // down; for example, index 4 with 3 copied rows gives new rows 4 to 6.
            this.Rows.Insert(row, TableSetup.copyRow.Count);
            try
            {
                ArrayList clparry = (ArrayList)TableSetup.copyRow[0];
                // Only the first copied row's width is compared with the column count; later rows
                // are not checked.
                boo = clparry.Count != this.ColumnCount;
                #region 复制位置与该表单项目类型不符合，退出
                if (boo)
                {
                    // Removes the blank rows just inserted; each RemoveAt(row) takes the next one
                    // because the rows below shift up.
                    for (i = 0; i < TableSetup.copyRow.Count; i++)
                    {
                        this.Rows.RemoveAt(row);
                    }
                    bool_up = true;
                    return;
                }
                #endregion
                for (i = 0; i < TableSetup.copyRow.Count; i++)
                {
                    rowarray = (ArrayList)TableSetup.copyRow[i];
                    for (j = 0; j < this.ColumnCount; j++)
                    {
                        // Copied row i goes to grid row row + i, one column at a time.
                        this[j, i + row].Value = rowarray[j];
                    }
                }
                if (goujian == Protection.GetString(9766) || goujian == Protection.GetString(9776) || goujian == Protection.GetString(9786))
                {
                    // Recomputes heights only for the inserted range, row to row + count - 1, and
                    // only when goujian equals one of three strings.
                    SetupRowHeight(row, row + TableSetup.copyRow.Count - 1);
                }
            }
            catch (Exception err)
            {
                Mymethod.MessageboxELTAVIA(err.Message);
            }
            bool_up = true;
        }

        /// <summary>
        /// dgv单元格搬复制
        /// </summary>
        /// <param name="p_Data"></param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void DataGirdViewCellPaste(System.Windows.Forms.DataGridView p_Data)
        {
            // Appends clipboard text to p_Data as new rows, one per non-blank line, with the
            // fields split on tab; any exception is swallowed without a message.
            if (Protection.Check(180))
            {
                try
                {
                    string originalText = Clipboard.GetText();

                    bool isComplete = !string.IsNullOrEmpty(originalText);
                    if (isComplete)
                    {
                        string[] orignalLines = originalText.Split('\n');
                        string[] splitLine;
                        for (int j = 0; j < orignalLines.Length; j++)
                        {
                            // Trim is used only to test whether the line is blank; the line itself
                            // is split untrimmed.
                            isComplete = !string.IsNullOrEmpty(orignalLines[j].Trim());
                            if (isComplete)
                            {
                                splitLine = orignalLines[j].Split('\t');
                                // Rows.Add fills the new row's cells left to right from the split
                                // fields.
                                p_Data.Rows.Add(splitLine);
                            }
                        }
                    }
                }
                catch { }
            }
        }

        /// <summary>
        /// 剪贴板数据贴到表格
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void ClipboardToDGV()
        {
            // Writes clipboard text into this grid from the current cell, one line per row going
            // down and one field per column going right.
            if (Protection.Check(184)) {
             try
             {
                 IDataObject iData = Clipboard.GetDataObject();
                 bool boo;
                 // Presence is tested for the Text format, but the value is read as UnicodeText.
                 if (iData.GetDataPresent(DataFormats.Text))
                 {
                     string text = (string)iData.GetData(DataFormats.UnicodeText);
                     int i0 = this.CurrentCell.RowIndex;
                     int j0 = this.CurrentCell.ColumnIndex;

                     // Empty entries are dropped, so blank lines produce no row, and empty fields
                     // shift later fields left; for example, fields a, empty, c land in columns j0
                     // and j0 + 1.
                     string[] row = text.Split(new string[1] { Protection.GetString(9794) }, StringSplitOptions.RemoveEmptyEntries);
                     string[] rowstr;
                     DataGridViewTextBoxColumn newCol;

                     // Extra columns are added only for one goujian value and only when at least
                     // one line was pasted.
                     boo = goujian == Protection.GetString(9802) && row.Length > 0;
                     if (boo)
                     {
                         rowstr = row[0].Split(new string[1] { Protection.GetString(9816) }, StringSplitOptions.RemoveEmptyEntries);
                         // New columns are added only when the first pasted line has more fields
                         // than the grid has columns, counted from the current column. For example,
                         // pasting at column 0 with 3 columns and 5 fields adds columns 3 and 4.
                         for (int n = this.ColumnCount; n < j0 + rowstr.Length; n++)
                         {
                             newCol = new DataGridViewTextBoxColumn();
                             newCol.HeaderText = Protection.GetString(9822) + n;
                             newCol.Name = "";
                             this.Columns.Add(newCol);
                             this.Columns[n].SortMode = DataGridViewColumnSortMode.NotSortable;
                             // Each new column's width is the first column's width scaled by
                             // Publics.EssInfo.xtxsbl and passed through ceiling.
                             this.Columns[n].Width = ceiling(this.Columns[0].Width * Publics.EssInfo.xtxsbl, 1);
                         }
                     }

                     for (int i = 0; i < row.Length; i++)
                     {
                         // When the target row reaches the grid's last row, a row is appended
                         // first; for example, RowCount 5 and i0 4 adds a sixth row before
                         // writing.
                         if (i0 >= this.RowCount - 1)
                         {
                             this.Rows.Add();
                         }
                         rowstr = row[i].Split(new string[1] { Protection.GetString(9840) }, StringSplitOptions.RemoveEmptyEntries);
                         for (int j = 0; j < rowstr.Length && j0 + j < this.ColumnCount; j++)
                         {
                             // Fields past the last column are skipped.
                             this[j0 + j, i0].Value = rowstr[j];
                         }
                         // Each clipboard line moves one row down, however many fields it had.
                         i0++;
                     }
                 }
             }
             catch (Exception err)
             {
                 Mymethod.MessageboxELTAVIA(err.Message);
             }
            }
        }

        /// <summary>
        /// 隐藏选中行
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void dgvHideSelectedRows()
        {
            // Hides rather than removes, so the rows and their values stay in the grid.
            for (int i = 0; i < this.SelectedRows.Count; i++)
            {
                this.SelectedRows[i].Visible = false;
            }
        }

        /// <summary>
        /// 删除选中行
        /// </summary>
        /// <param name="dgv"></param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void dgvDeleteSelectedRows(DataGridView dgv)
        {
            // Removes the selected rows of dgv, except the grid's last row and any hidden row, so
            // rows hidden by dgvHideSelectedRows are kept.
            if (Protection.Check(188)) {
             try
             {
                 foreach (DataGridViewRow row in dgv.SelectedRows)
                 {
                     if (row.Index != dgv.Rows.Count - 1)
                     {
                         if (dgv.Rows[row.Index].Visible)
                         {
                             dgv.Rows.Remove(row);
                         }
                     }
                 }
             }
             catch (Exception err)
             {
                 Mymethod.MessageboxELTAVIA(err.Message);
             }
            }
        }

        /// <summary>
        /// 一排是否可用
        /// </summary>
        /// <param name="boo"></param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void False_True(bool boo)
        {
            if (Protection.Check(192)) return;
            // If no cells are selected, rowindex stays 0 and the current cell moves to row 0.
            int rowindex = 0;
            foreach (DataGridViewCell celll in this.SelectedCells)
            {
                rowindex = celll.RowIndex;
                // The grid's last row is never written.
                if (rowindex != this.RowCount - 1)
                {
                    this[curCol, rowindex].Value = boo;
                }
            }
            // Moves the current cell to the nearest visible column left of curCol, in the row of
            // the last cell enumerated.
            int i = curCol - 1;
            // Column 0 is taken without checking whether it is visible; for example, curCol 3 with
            // column 2 hidden and column 1 visible selects column 1.
            while (i > 0 && !this.Columns[i].Visible)
            {
                i--;
            }
            this.CurrentCell = this[i, rowindex];
        }

        /// <summary>
        /// 数字行数转换
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void bdjl(string number)
        {
            // Calls lbcl(neirong) at most once: neirong must be at least 15 characters long and
            // contain the tran32to16 result of a comma-separated entry of number that is exactly
            // 32 characters.
            if (Protection.Check(196)) return;
            try
            {
                if (number != "")
                {
                    string neirong = this.met.neirong;
                    if (neirong.Length >= 15)
                    {
                        string[] nums = number.Split(',');
                        for (int i = 0; i < nums.Length; i++)
                        {
                            if (nums[i].Length == 32 && neirong.Contains(tran32to16(nums[i])))
                            {
                                lbcl(neirong);
                                // Entries after the first match are not checked.
                                break;
                            }
                        }
                    }
                }
            }
            catch { }
        }
        #endregion
    }
}
