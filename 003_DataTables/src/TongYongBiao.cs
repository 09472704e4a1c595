/*
 * Extends the E_dgv grid with a setup routine that builds unsortable text columns and, optionally,
 * one trailing checkbox column. Header height, row-header width, row height and column widths are
 * all scaled by EssInfo.xtxsbl. Two private handlers paste the clipboard into the grid on Ctrl+V
 * and reset bad values in the last column when a data error is raised. A small wrapper exposes any
 * cell's value as readable and writable text.
 */
using System;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using Publics;


namespace DataTables
{
    public class TongYongBiao : E_dgv
    {
        /// <summary>
        /// 多参生成还不排序的DataGridView
        /// </summary>
        /// <param name="names">列名</param>
        /// <param name="H_text">表头文本</param>
        /// <param name="widths">列宽</param>
        /// <param name="height">行高</param>
        /// <param name="sel">选择的结尾-倒数</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void NewTable_noSort(string[] names, string[] H_text, int[] widths, int height, int sel = 0)
        {
            DataGridViewTextBoxColumn TextColumn;
            int i;
            DataGridViewCheckBoxColumn CheckColumn;
            // Only sel equal to 1 adds the checkbox column; any other positive sel just drops that
            // many trailing entries with no replacement.
            bool SelColumn = sel == 1;

            // With four names and sel 1, text columns 0 to 2 are built here and the fourth entry
            // becomes the checkbox column.
            for (i = 0; i < names.Length - sel; i++)
            {
                TextColumn = new DataGridViewTextBoxColumn();

                TextColumn.Name = names[i];
                TextColumn.HeaderText = H_text[i];                
                this.Columns.Add(TextColumn);

                // Columns[i] assumes the grid started with no columns, so that index i is the
                // column just added.
                Columns[i].SortMode = DataGridViewColumnSortMode.NotSortable;
                // Widths are scaled and rounded up, so a width of 100 at a scale of 1.333 gives
                // 134.
                Columns[i].Width = (int)Math.Ceiling(widths[i] * EssInfo.xtxsbl);
            }

            this.ColumnHeadersHeight = (int)Math.Ceiling(35f * EssInfo.xtxsbl);
            this.RowHeadersWidth = (int)Math.Ceiling(40f * EssInfo.xtxsbl);
            this.RowTemplate.Height = (int)Math.Ceiling(height * EssInfo.xtxsbl);

            if (SelColumn == false)
            {
                return;
            }

            this.bool_select = true;

            CheckColumn = new DataGridViewCheckBoxColumn();
            CheckColumn.HeaderText = H_text[H_text.Length - 1];
            CheckColumn.Width = (int)Math.Ceiling(widths[widths.Length - 1] * EssInfo.xtxsbl);
            // The checkbox column lands at the end only when H_text and names have the same
            // length.
            this.Columns.Insert(H_text.Length - 1, CheckColumn);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void DataGridView_KeyDown(object sender, KeyEventArgs e)
        {
            // Only Ctrl+V reaches the paste; every other key returns early.
            if (e.Control == false)
            {
                return;
            }

            if (e.KeyCode != Keys.V)
            {
                return;
            }

            this.ClipboardToDGV();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void DataGridView1_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // Only errors in the last column, where the checkbox sits, are handled here.
            if (e.ColumnIndex != this.ColumnCount - 1)
            { return; }

            int rowidx = e.RowIndex;

            int i;
            i = this.ColumnCount - 1;

            bool N_Error = rowidx <= -1 || rowidx >= this.RowCount;

            if (N_Error == true)
            {
                return;
            }

            // A missing value or any text other than the expected one is replaced with the default
            // text.
            bool SelBoxError = this[i, rowidx].Value == null || this[i, rowidx].Value.ToString() != "<expected>";

            if (SelBoxError == true)
            {
                this[i, rowidx].Value = "<default>";
            }
        }

        /// <summary>The text of a cell, to be read and set like a text box's.</summary>
        public class CellText
        {
            readonly DataGridViewCell cell;
            public CellText(DataGridViewCell cell) { this.cell = cell; }
            /// <summary>
            /// Reading a null value gives an empty string through Convert.ToString.
            /// </summary>
            public string Text { get => Convert.ToString(cell.Value); set => cell.Value = value; }
        }

        /// <summary>The cell at column and row, as text.</summary>
        public CellText getKJ(int column, int row) => new CellText(this[column, row]);
    }
}
