/*
 * Handles clicks on the grid's context menu: it closes the menu, records the clicked label and
 * runs the action whose label matches. Column, cell, fill, filter and sum actions need curCol
 * above -1, while row actions run only when curCol is exactly -1. Deleting, pasting and filling
 * set TableSetup.bool_save and call SaveTemp; copying, filtering, showing selected rows and
 * summing do neither.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using Publics;
using System.Drawing;

namespace DataTables
{
    public partial class E_dgv : DataGridView
    {
        void E_dgv_MouseClick(object sender, ToolStripItemClickedEventArgs e)
        {
            contextMenuStrip1.Close();
            // ItemText is set before any branch is checked, so it holds the label even when a
            // branch returns early or no label matches.
            ItemText = e.ClickedItem.Text;

            if (e.ClickedItem.Text == "删除所选列")
            {
                // A curCol of -1 or below means no column is current, so there is nothing to
                // delete.
                if (curCol <= -1) { return; }

                DialogResult r;
                r = MessageBox.Show("确定要删除所选的数据？",
                    "提示",
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.Exclamation);

                // Only a Yes answer deletes and marks the table for saving; No leaves the grid
                // unchanged.
                if (r == DialogResult.Yes)
                {
                    dgvDeleteSelectedColumn();
                    SaveTemp();
                    TableSetup.bool_save = true;
                }
                return;
            }

            if (e.ClickedItem.Text == "复制所选行")
            {
                if (curCol != -1) { return; }
                // The shared copy buffer is emptied before it is replaced with the rows copied
                // from this grid.
                if (TableSetup.copyRow.Count > 0)
                { TableSetup.copyRow.Clear(); }
                TableSetup.copyRow = dgvCopySelectedRows(this);
                return;
            }

            if (e.ClickedItem.Text == "粘贴所选行")
            {
                if (curCol != -1) { return; }
                // With an empty copy buffer, pasting does nothing and nothing is marked for
                // saving.
                if (TableSetup.copyRow.Count <= 0)
                { return; }
                dgvPaste();
                TableSetup.bool_save = true;
                SaveTemp();
                return;
            }

            if (e.ClickedItem.Text == "删除所选行")
            {
                if (curCol != -1) { return; }

                foreach (DataGridViewRow row in SelectedRows)
                {
                    // The last grid row is never removed, even when it is selected.
                    if (row.Index != RowCount - 1)
                    {
                        Rows.Remove(row);
                    }
                }
                TableSetup.bool_save = true;
                SaveTemp();
                return;
            }

            if (e.ClickedItem.Text == "删除所选单元格")
            {
                if (curCol <= -1) { return; }
                dgvDeleteSelectedCell();
                SaveTemp();
                TableSetup.bool_save = true;
                return;
            }

            if (e.ClickedItem.Text == "填充")
            {
                if (curCol <= -1) { return; }
                dgvIncreaseFilling();
                TableSetup.bool_save = true;
                SaveTemp();
                return;
            }

            if (e.ClickedItem.Text == "自动筛选")
            {
                // Filtering needs both a current row and a current column.
                if (curRow <= -1 || curCol <= -1) { return; }
                False_True(true);
                return;
            }

            if (e.ClickedItem.Text == "全部显示")
            {
                if (curRow <= -1 || curCol <= -1) { return; }
                False_True(false);
                return;
            }

            if (e.ClickedItem.Text == "显示选中行")
            {
                if (curCol != -1) { return; }
                dgvHideSelectedRows();
                // The checkbox is placed near the grid's top-left corner, checked and shown after
                // the rows are hidden.
                checkBox1.Location = new Point(15, 15);
                checkBox1.Checked = true;
                checkBox1.Show();
                return;
            }

            if (e.ClickedItem.Text == "求和")
            {
                if (curCol <= -1) { return; }
                SumColumn();//计算选中的列
                return;
            }
        }
    }

}
