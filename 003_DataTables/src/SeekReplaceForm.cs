/*
 * Runs a find-and-replace dialog over the DataGridView passed to the constructor. Load fills both
 * combo boxes from semicolon-separated history strings kept in TableSetup, and the Validating
 * handlers add new texts back to them. Find Next resumes from the rowIndex/colIndex cursor, either
 * down the current column or across the whole grid column by column. Replace edits only the
 * current cell, and Replace All edits the current column. In the column named "RemoveColumn", only
 * byte-array values are handled: they go through List_diagram.GetAllCdu/SetAllCdu and are matched
 * by whole entry with suffix appended, not by substring.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Ediagram; 

namespace DataTables
{
    public class SeekReplaceForm:Form
    {
         /// <summary>
         /// The grid that is searched and edited; the form only reads and writes its cells and
         /// moves its current cell.
         /// </summary>
         DataGridView dgv;
        //当前搜索到的行
        int rowIndex = 0;
        //当前搜索到的列
        int colIndex = 0;
        /// <summary>
        /// Appended to both the find and replace texts when matching RemoveColumn entries; stays
        /// empty unless Load finds TableSetup.Lb_cddw equal to "cddw_mode".
        /// </summary>
        string suffix = "";
        IContainer components = null;

        Label label1;
        ComboBox comboBox2;
        Button button1;
        ComboBox comboBox1;
        Label label2;
        Button button2;
        Label label3;
        Button button3;
        CheckBox checkBox1;

        public SeekReplaceForm(DataGridView dgv)
        {
            this.dgv = dgv;
            InitializeComponent();
        }

        void SeekReplaceForm_Load(object sender, EventArgs e)
        {
            string[] allcdu;
            // Empty segments are skipped, so the leading ';' that the Validating handlers put on
            // each new entry never adds a blank item.
            if (TableSetup.chazhao.Length > 0)
            {
                allcdu = TableSetup.chazhao.Split(new char[] { ';' });
                for (int i = 0; i < allcdu.Length; i++)
                {
                    if (allcdu[i].Length > 0)
                        this.comboBox2.Items.Add(allcdu[i]);
                }
            }
            // Needs the grid to have a current cell. A RemoveColumn value is not copied, because a
            // byte array's ToString gives only its type name.
            if (dgv.CurrentCell.Value != null && dgv.Columns[dgv.CurrentCell.ColumnIndex].Name != "RemoveColumn")
            {
                this.comboBox2.Text = dgv.CurrentCell.Value.ToString();
            }
            if (TableSetup.tihuan.Length > 0)
            {
                allcdu = TableSetup.tihuan.Split(new char[] { ';' });
                for (int i = 0; i < allcdu.Length; i++)
                {
                    if (allcdu[i].Length > 0)
                        this.comboBox1.Items.Add(allcdu[i]);
                }
            }
            if (TableSetup.Lb_cddw == "cddw_mode")
            {
                suffix = "cddw_suffix";
            }
        }

        /***查找***/
        void button1_Click(object sender, EventArgs e)
        {
            string key = this.comboBox2.Text;
            this.label3.Text = "";
            // In column mode the column is read from the current cell on every click, so colIndex
            // follows the user's selection while rowIndex keeps the resume point.
            if (this.checkBox1.Checked)
            {
                colIndex = dgv.CurrentCell.ColumnIndex;
                if (dgv.Columns[colIndex].Name != "RemoveColumn")
                    SeekInColumn(colIndex, key);
                else
                    SeekInCdu(colIndex, key + suffix);
                return;
            }
            // Scans column by column starting at the saved cursor; rowIndex only offsets the first
            // column scanned and is reset to 0 before the next one. With 5 rows, a match at column
            // 0, row 1 moves the cursor to column 0, row 2, where the next click resumes.
            for (int col = colIndex; col < this.dgv.ColumnCount; col++)
            {
                for (int row = rowIndex; row < this.dgv.RowCount; row++)
                {
                    if (this.dgv[col, row].Value != null && this.dgv[col, row].Value.ToString().Contains(key) && dgv[col, row].Visible)
                    {
                        dgv.CurrentCell = this.dgv[col, row];
                        if (row < this.dgv.RowCount - 1)
                        {
                            rowIndex = row + 1;
                            colIndex = col;
                        }
                        return;
                    }
                    // Reaching the last row of the last column without a match wraps the cursor to
                    // (0,0) and shows the end message; the loops then finish on their own.
                    if (row >= this.dgv.RowCount - 1 && col >= this.dgv.ColumnCount - 1)
                    {
                        rowIndex = 0;
                        colIndex = 0;
                        this.label3.Text = "Search reached the end";
                    }
                }
                rowIndex = 0;
            }
        }

        //在当前列查找
        void SeekInColumn(int col, string key)
        {
            // Hidden rows are skipped. string.Concat turns a null Value into "", so the Contains
            // check that follows never sees null.
            for (int row = rowIndex; row < this.dgv.RowCount; row++)
            {
                if (dgv.Rows[row].Visible
                    && string.Concat(this.dgv[col, row].Value) != ""
                    && this.dgv[col, row].Value.ToString().Contains(key)
                    && dgv[col, row].Visible)
                {
                    dgv.CurrentCell = this.dgv[col, row];
                    if (row < this.dgv.RowCount - 1)
                    {
                        rowIndex = row + 1;
                    }
                    return;
                }
                if (row >= this.dgv.RowCount - 1)
                {
                    rowIndex = 0;
                    this.label3.Text = "Search reached the end";
                }
            }
        }

        //在当前列的编码中查找
        void SeekInCdu(int col, string key)
        {
            for (int row = rowIndex; row < this.dgv.RowCount; row++)
            {
                // The key must equal a whole entry from GetAllCdu (LINQ Contains on the array),
                // not part of one.
                if (dgv.Rows[row].Visible && this.dgv[col, row].Value is byte[])
                {
                    string[] tempstr = Ediagram.List_diagram.GetAllCdu(this.dgv[col, row].Value);
                    if (tempstr.Contains(key))
                    {
                        dgv.CurrentCell = this.dgv[col, row];
                        if (row < this.dgv.RowCount - 1)
                        {
                            rowIndex = row + 1;
                        }
                        return;
                    }
                }
                else if (row >= this.dgv.RowCount - 1)
                {
                    rowIndex = 0;
                    this.label3.Text = "Search reached the end";
                }
            }
        }

        bool CheckInput()
        {
            // Both boxes must be non-empty, so a replacement with empty text is refused.
            if (this.comboBox2.Text.Length == 0)
            {
                MessageBox.Show(I18N_STRING.Chazhao, "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                return false;
            }
            if (this.comboBox1.Text.Length == 0)
            {
                MessageBox.Show(I18N_STRING.Tihuan, "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                return false;
            }
            return true;
        }

        //替换
        void button2_Click(object sender, EventArgs e)
        {
            if (!CheckInput())
            {
                return;
            }
            // Nothing happens when the current cell's row is hidden.
            if (!dgv.Rows[dgv.CurrentCell.RowIndex].Visible)
            {
                return;
            }
            string key = this.comboBox2.Text;
            bool bol = false;
            // Every occurrence of the key in the cell text is replaced, and the cell receives a
            // string: "a-b-a" with key "a" and replacement "x" becomes "x-b-x".
            if (dgv.Columns[dgv.CurrentCell.ColumnIndex].Name != "RemoveColumn")
            {
                if (dgv.CurrentCell.Value != null && dgv.CurrentCell.Value.ToString().Contains(key))
                {
                    dgv.CurrentCell.Value = dgv.CurrentCell.Value.ToString().Replace(key, this.comboBox1.Text);
                    bol = true;
                }
            }
            else if (dgv.CurrentCell.Value is byte[])
            {
                // Entries are compared whole with suffix attached. With suffix "cddw_suffix",
                // finding "A" matches only the entry "Acddw_suffix", which becomes the replacement
                // text plus the same suffix.
                string[] tempstr = Ediagram.List_diagram.GetAllCdu(dgv.CurrentCell.Value);
                for (int i = 0; i < tempstr.Length; i++)
                {
                    if (tempstr[i] == key + suffix)
                    {
                        tempstr[i] = this.comboBox1.Text + suffix;
                        bol = true;
                    }
                }
                if (bol)
                {
                    // The byte array is rebuilt through SetAllCdu only when at least one entry
                    // changed.
                    dgv.CurrentCell.Value = Ediagram.List_diagram.SetAllCdu(dgv.CurrentCell.Value, tempstr);
                }
            }
            if (bol)
            {
                return;
            }
            // Reached when the current cell held no match, including a RemoveColumn cell that is
            // not a byte array.
            MessageBox.Show("No matching content was found", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }

        /***替换所有***/
        void button3_Click(object sender, EventArgs e)
        {
            if (!CheckInput())
            {
                return;
            }
            string key = this.comboBox2.Text;
            // Only the column of the current cell is processed, over every visible row the loop
            // reaches.
            int col = dgv.CurrentCell.ColumnIndex;
            int lastRow = 0;
            int count = 0;
            // The loop bound RowCount - 1 means the grid's final row is never visited.
            for (int row = 0; row < this.dgv.RowCount - 1; row++)
            {
                if (!dgv.Rows[row].Visible)
                {
                    continue;
                }
                bool bol = false;
                if (dgv.Columns[col].Name != "RemoveColumn")
                {
                    // Concat maps a null Value to "", which the length check then skips.
                    string str = string.Concat(this.dgv[col, row].Value);
                    if (str.Length > 0 && str.Contains(key))
                    {
                        this.dgv[col, row].Value = str.Replace(key, this.comboBox1.Text);
                        bol = true;
                    }
                }
                else if (this.dgv[col, row].Value is byte[])
                {
                    string[] tempstr = Ediagram.List_diagram.GetAllCdu(this.dgv[col, row].Value);
                    for (int i = 0; i < tempstr.Length; i++)
                    {
                        if (tempstr[i] == key + suffix)
                        {
                            tempstr[i] = this.comboBox1.Text + suffix;
                            bol = true;
                        }
                    }
                    if (bol)
                    {
                        this.dgv[col, row].Value = Ediagram.List_diagram.SetAllCdu(this.dgv[col, row].Value, tempstr);
                    }
                }
                // count is the number of rows changed, not the number of occurrences, so a cell
                // containing the key twice counts once.
                if (bol)
                {
                    count++;
                    lastRow = row;
                }
            }
            if (count <= 0)
            {
                MessageBox.Show("No matching content was found", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                return;
            }
            // Selects the last changed row so the user sees where the replacing ended.
            dgv.CurrentCell = this.dgv[col, lastRow];
            this.label3.Text = "Replaced " + count + " item(s)";
        }

        void comboBox2_Validating(object sender, CancelEventArgs e)
        {
            if (this.comboBox2.Text.Length <= 0)
            {
                return;
            }
            // This is a substring test on the whole history string, so a text already inside a
            // longer entry is not added: "ab" is skipped when "abc" is stored.
            if (!TableSetup.chazhao.Contains(this.comboBox2.Text))
            {
                TableSetup.chazhao = TableSetup.chazhao + ";" + this.comboBox2.Text;
            }
        }

        void comboBox1_Validating(object sender, CancelEventArgs e)
        {
            if (this.comboBox1.Text.Length <= 0)
            {
                return;
            }
            // Same substring rule as the find history, applied to the replace history.
            if (!TableSetup.tihuan.Contains(this.comboBox1.Text))
            {
                TableSetup.tihuan = TableSetup.tihuan + ";" + this.comboBox1.Text;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                // Releases the designer's component container, if one was created, before the base
                // form is disposed.
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// checkBox1 starts checked, so Find Next searches only the current column unless the user
        /// clears it; the form stays on top of other windows.
        /// </summary>
        void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(SeekReplaceForm));
            this.label1 = new Label();
            this.comboBox2 = new ComboBox();
            this.button1 = new Button();
            this.comboBox1 = new ComboBox();
            this.label2 = new Label();
            this.button2 = new Button();
            this.label3 = new Label();
            this.button3 = new Button();
            this.checkBox1 = new CheckBox();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new Point(48, 56);
            this.label1.Margin = new Padding(4, 0, 4, 0);
            this.label1.Name = "label1";
            this.label1.Size = new Size(64, 17);
            this.label1.TabIndex = 0;
            this.label1.Text = "Find:";
            // 
            // comboBox2
            // 
            this.comboBox2.FormattingEnabled = true;
            this.comboBox2.Location = new Point(127, 52);
            this.comboBox2.Margin = new Padding(4, 4, 4, 4);
            this.comboBox2.Name = "comboBox2";
            this.comboBox2.Size = new Size(211, 24);
            this.comboBox2.TabIndex = 1;
            this.comboBox2.Validating += new CancelEventHandler(this.comboBox2_Validating);
            // 
            // button1
            // 
            this.button1.Location = new Point(89, 165);
            this.button1.Margin = new Padding(4, 4, 4, 4);
            this.button1.Name = "button1";
            this.button1.Size = new Size(93, 35);
            this.button1.TabIndex = 2;
            this.button1.Text = "Find Next";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Click += new EventHandler(this.button1_Click);
            // 
            // comboBox1
            // 
            this.comboBox1.FormattingEnabled = true;
            this.comboBox1.Location = new Point(127, 100);
            this.comboBox1.Margin = new Padding(4, 4, 4, 4);
            this.comboBox1.Name = "comboBox1";
            this.comboBox1.Size = new Size(211, 24);
            this.comboBox1.TabIndex = 4;
            this.comboBox1.Validating += new CancelEventHandler(this.comboBox1_Validating);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new Point(48, 104);
            this.label2.Margin = new Padding(4, 0, 4, 0);
            this.label2.Name = "label2";
            this.label2.Size = new Size(58, 17);
            this.label2.TabIndex = 3;
            this.label2.Text = "Replace:";
            // 
            // button2
            // 
            this.button2.Location = new Point(191, 165);
            this.button2.Margin = new Padding(4, 4, 4, 4);
            this.button2.Name = "button2";
            this.button2.Size = new Size(93, 35);
            this.button2.TabIndex = 5;
            this.button2.Text = "Replace";
            this.button2.UseVisualStyleBackColor = true;
            this.button2.Click += new EventHandler(this.button2_Click);
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.ForeColor = Color.Red;
            this.label3.Location = new Point(128, 132);
            this.label3.Margin = new Padding(4, 0, 4, 0);
            this.label3.Name = "label3";
            this.label3.Size = new Size(16, 17);
            this.label3.TabIndex = 6;
            this.label3.Text = "";
            // 
            // button3
            // 
            this.button3.Location = new Point(292, 165);
            this.button3.Margin = new Padding(4, 4, 4, 4);
            this.button3.Name = "button3";
            this.button3.Size = new Size(93, 35);
            this.button3.TabIndex = 7;
            this.button3.Text = "Replace All";
            this.button3.UseVisualStyleBackColor = true;
            this.button3.Click += new EventHandler(this.button3_Click);
            // 
            // checkBox1
            // 
            this.checkBox1.AutoSize = true;
            this.checkBox1.Checked = true;
            this.checkBox1.CheckState = CheckState.Checked;
            this.checkBox1.Location = new Point(20, 172);
            this.checkBox1.Margin = new Padding(4, 4, 4, 4);
            this.checkBox1.Name = "checkBox1";
            this.checkBox1.Size = new Size(58, 21);
            this.checkBox1.TabIndex = 8;
            this.checkBox1.Text = "Column";
            this.checkBox1.UseVisualStyleBackColor = true;
            // 
            // SeekReplaceForm
            // 
            this.AutoScaleDimensions = new SizeF(8F, 16F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(415, 245);
            this.Controls.Add(this.checkBox1);
            this.Controls.Add(this.button3);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.button2);
            this.Controls.Add(this.comboBox1);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.button1);
            this.Controls.Add(this.comboBox2);
            this.Controls.Add(this.label1);
            this.Icon = (Icon)resources.GetObject("$this.Icon");
            this.Margin = new Padding(4, 4, 4, 4);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SeekReplaceForm";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Find and Replace";
            this.TopMost = true;
            this.Load += new EventHandler(this.SeekReplaceForm_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
