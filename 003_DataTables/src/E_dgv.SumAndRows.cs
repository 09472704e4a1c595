/*
 * Adds selection-driven actions to a DataGridView subclass: totalling read-only cells, copying
 * selected rows as value lists, pasting such lists back, filling a column with stepped numbers,
 * and inserting blank rows. Most methods return at once while Party.on_up is true, and dgvPaste
 * returns at once unless TableSetup.statistical is true. dgvPaste reads TableSetup.copyRow as a
 * list of per-row ArrayLists, the same shape that dgvCopySelectedRows returns. Most methods catch
 * their own exceptions and show the message instead of rethrowing.
 */
using Publics;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Data.OleDb;
using System.Linq;

namespace DataTables
{
    public partial class E_dgv:DataGridView
    {
        /// <summary>
        /// 总计 该函数依赖于 Party 类，复用时请检查
        /// </summary>
        public void SumCell()
        {
            if (Party.on_up)
                return;
            float sum = 0; int num = 0;
            // Only read-only cells count toward the total; a cell whose value fails to convert is
            // skipped silently.
            for (int j = 0; j < this.SelectedCells.Count; j++)
            {
                try
                {
                    if (this.SelectedCells[j].ReadOnly)
                    {
                        // The count goes up before the conversion, so a read-only cell that fails
                        // to convert is still counted but adds nothing to sum.
                        num = num + 1;
                        sum = sum + Convert.ToSingle(Convert.ToString(this.SelectedCells[j].Value));
                    }
                }
                catch { }
            }

            object[] str = new object[4];
            str[0] = "选中";
            str[1] = num;
            str[2] = "个单元格，合计：";
            str[3] = sum;
            MessageBox.Show(string.Concat(str), "合计", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }
        /// <summary>
        /// 列合计
        /// </summary>
        public void SumColumn()
        {
            if (Party.on_up)
                return;
            // Totals the column of the current cell over every row and selects each cell that was
            // added, so the user can see what was summed.
            int index = this.CurrentCell.ColumnIndex; float sum = 0;
            for (int j = 0; j < this.RowCount; j++)
            {
                try
                {
                    if (this[index, j].ReadOnly)
                    {
                        sum = sum + Convert.ToSingle(Convert.ToString(this[index, j].Value));
                        this[index, j].Selected = true;
                    }
                }
                catch
                {
                }
            }

            // Rounding applies only to the displayed total, for example 3.14159 is shown as 3.14.
            MessageBox.Show("合计：" + Math.Round(sum, 2), "确认", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }
        /// <summary>
        /// 返回复制的行
        /// </summary>
        /// <param name="dgv"></param>
        /// <returns></returns>
        public ArrayList dgvCopySelectedRows(DataGridView dgv)
        {
            // Each entry of the result is an ArrayList holding one row's values in column order;
            // on an exception the message is shown and the rows gathered so far are returned.
            ArrayList list = new ArrayList();
            try
            {
                if (dgv.SelectedRows.Count > 0 )
                {
                    List<int> list1 = new List<int>();
                    foreach (DataGridViewRow row in dgv.SelectedRows)
                    {
                        // The grid's last row is never copied.
                        if (row.Index != dgv.Rows.Count - 1)
                            list1.Add(row.Index);
                    }
                    ArrayList array2;
                    // Sorting makes the copied rows follow grid order rather than the order in
                    // which they were selected.
                    list1.Sort();
                    for (int i = 0; i < list1.Count; i++)
                    {
                        if (list1[i] >= dgv.Rows.Count - 1)
                            continue;
                        array2 = new ArrayList();
                        for (int j = 0; j < dgv.ColumnCount; j++)
                            array2.Add(dgv.Rows[list1[i]].Cells[j].Value);
                        list.Add(array2);
                    }
                }
                
            }
            catch (Exception ex) { MessageBox.Show(ex.Message); }
            return list;
        }

        /// <summary>
        ///  粘贴
        /// </summary>
        public void dgvPaste()
        {
            if (!TableSetup.statistical)
                return;
            // bool_up stays false during the paste and is set back afterwards, even after an
            // error, because the catch does not rethrow.
            bool_up = false;
            try
            {

                List<int> list = new List<int>();
                foreach (DataGridViewRow row in this.SelectedRows)
                    list.Add(row.Index);
                list.Sort();
                // Every row from the lowest to the highest selected index is overwritten,
                // including unselected rows in between; with no selected rows, list[0] throws and
                // the message is shown.
                for (int i = list[0]; i <= list[list.Count - 1]; i++)
                {
                    // Reaching the grid's last row adds a row so that the paste can continue.
                    if (i == this.RowCount - 1) this.Rows.Add();
                    // Copied row k goes to grid row list[0]+k; if fewer rows were copied than the
                    // range spans, the indexer throws and the paste stops there.
                    ArrayList TableRows = (ArrayList)TableSetup.copyRow[i - list[0]];
                    for (int j = 0; j < TableRows.Count; j++)
                    {
                      
                            this[j, i].Value = TableRows[j];
                        

                    }
                }
            }
            catch (Exception ex) { MessageBox.Show(ex.Message); }
            bool_up = true;
        }
        /// <summary>
        /// 自动填充
        /// </summary>
        public void dgvIncreaseFilling()
        {
            if (Party.on_up) return;
            try
            {
                if (this.SelectedCells.Count <= 0) return;//如果没有选中区域
                int column_index = this.CurrentCell.ColumnIndex;

                List<int> u = new List<int>();
                int index = -1;
                // Repeats of a row index are skipped, so u holds each row only once.
                for (int row_index = 0; row_index < this.SelectedCells.Count; row_index++)
                {
                    if (u.Contains(this.SelectedCells[row_index].RowIndex))
                        continue;
                    u.Add(this.SelectedCells[row_index].RowIndex);
                    index = this.SelectedCells[row_index].RowIndex;
                }
                if (u.Count < 2)
                    return;
                u.Sort();

                // The first selected row's cell is the seed; a value that is not a string throws
                // and is reported by the catch.
                string show_str = (string)this[column_index, u[0]].Value;
                if (show_str == null)
                    return;

                // For example, "A7kg" gives prefix "A", number 7 and unit "kg", so a step of 1
                // fills "A8kg", "A9kg"; text without digits leaves number empty and
                // Convert.ToInt32 throws.
                Match match = Regex.Match(show_str, @"^(?<prefix>\D*)(?<number>\d+)(?<unit>\D*)(?<suffix>.*)$");
                string val_str = match.Groups["prefix"].Value;
                // A value such as "0012" has no prefix and a leading zero, so the zero-padded
                // branch is used: 12 plus 1 becomes "0013".
                if (val_str == "" && show_str.Substring(0, 1) == "0")
                    val_str = "0";
                int val_int = Convert.ToInt32(match.Groups["number"].Value);
                string unit_str = match.Groups["unit"].Value;
                string suffix_str = match.Groups["suffix"].Value;
                string step_str = (string)ShowInputBox("请输入递增值", "自动填充", "1");

                // Rows from the second selected row to the last are all filled, including
                // unselected rows in between, while the grid's last row is skipped.
                for (int i = u[1]; i <= u[u.Count - 1]; i++)
                {
                    if (i == this.RowCount - 1)
                        continue;
                    val_int += Convert.ToInt32(step_str);
                    if (val_str != "0")
                        this[column_index, i].Value = string.Concat(new object[] { val_str, val_int, unit_str, suffix_str });
                    else
                        this[column_index, i].Value = string.Concat(val_int, unit_str, suffix_str).PadLeft(4, '0');
                }
            }
            catch (Exception ex) { MessageBox.Show(ex.Message); }
        }

        /// <summary>
        /// 列表插入行
        /// </summary>
        /// <param name="lb_hg"></param>
        public void dgvInsertSelectedRows(int lb_hg = 18)
        {
            if (Party.on_up) return;
            List<int> list = new List<int>();
            if (this.SelectedRows.Count > 0)
            {
                for (int i = 0; i < this.SelectedRows.Count; i++)
                    list.Add(this.SelectedRows[i].Index);
                list.Sort();
                // With whole rows selected, as many blank rows as are selected are inserted at the
                // lowest selected index.
                this.Rows.Insert(list[0], this.SelectedRows.Count);
                list.Clear();
                return;
            }
            int count = this.SelectedCells.Count;
            if (count > 0)
            {
                for (int i = 0; i < count; i++)
                    list.Add(this.SelectedCells[i].RowIndex);
                list.Sort();
                // Otherwise the span of the selected cells' rows is used; cells in rows 3 and 6
                // insert four rows at index 3.
                this.Rows.Insert(list[0], list[list.Count - 1] - list[0] + 1);
                list.Clear();
            }
        }

    }
}
