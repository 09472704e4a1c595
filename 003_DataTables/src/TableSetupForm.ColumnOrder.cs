/*
 * Code-behind for the table setup form: it copies field text-box values into the rows of the
 * tongYongBiao1 grid, lets the user set, show, reset and apply a display order for dgv1's columns,
 * imports every .xls file found under a type's folder, and fills defaults into a few combo text
 * boxes. The column order is kept in GlobalSetup.Lb_lmpl. ApplyColumnOrder rebuilds that list from
 * the numbers in columnOrderBoxes and then moves dgv1's columns to match, and ShowColumnOrder
 * calls it after copying dgv1's current positions into the boxes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Text.RegularExpressions;
using iTextSharp.text.pdf;
using iTextSharp.text;
using NPOI.XSSF.UserModel;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using Publics;
using Ediagram;

namespace DataTables
{
    /// <summary>
    /// 表格设置窗体
    /// </summary>
    public partial class TableSetupForm : Form
    {
        /// <summary>
        /// 将文本框内容填入导航表对应列的每一行
        /// </summary>
        private void FieldTextBox_Validating(Object sender, CancelEventArgs e)
        {
            TextBox textBox = (TextBox)sender;
            if (String.IsNullOrEmpty(textBox.Text))
            {
                return;
            }
            // Column 2 is the fallback for any text box whose name matches none of the checks
            // below; the other names select columns 3 to 7.
            int column = 2;
            if (textBox.Name == @"txt起始行")
            {
                column = 3;
            }
            else if (textBox.Name == @"txt结束行")
            {
                column = 4;
            }
            else if (textBox.Name == @"txt字段序号")
            {
                column = 5;
            }
            else if (textBox.Name == @"txt百分比")
            {
                // A value passes only if it contains at least one digit and its number is not
                // above 0.29; an invalid value resets the box to 0 and changes no grid row.
                bool valid = Regex.IsMatch(textBox.Text, @"\d+") && !(MS.TextToNum(textBox.Text) > 0.29);
                if (!valid)
                {
                    MessageBox.Show(@"输入的百分比无效", @"提示：", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    textBox.Text = @"0";
                    return;
                }
                column = 6;
            }
            else if (textBox.Name == @"txt分组类型")
            {
                column = 7;
            }
            // The loop stops at RowCount - 1, so the last grid row is not written.
            for (int row = 0; row < tongYongBiao1.RowCount - 1; row++)
            {
                tongYongBiao1.getKJ(column, row).Text = textBox.Text;
            }
            isChanged = true;
        }

        /// <summary>
        /// 恢复字段的默认顺序
        /// </summary>
        private void ResetColumnOrder(Object sender, EventArgs e)
        {
            GlobalSetup.Lb_lmpl.Clear();
            // Boxes beyond dgv1's column count are left unchanged, but every dgv1 column is moved
            // back to its own index and added to Lb_lmpl.
            for (int i = 0; i < dgv1.ColumnCount; i++)
            {
                if (i < columnOrderBoxes.Length)
                {
                    columnOrderBoxes[i].Text = (i + 1).ToString();
                }
                dgv1.Columns[i].DisplayIndex = i;
                GlobalSetup.Lb_lmpl.Add(dgv1.Columns[i].Name);
            }
        }

        /// <summary>
        /// 显示字段的当前序号
        /// </summary>
        private void ShowColumnOrder(Object sender, EventArgs e)
        {
            for (int i = 0; i < columnOrderBoxes.Length; i++)
            {
                // Box i is assumed to belong to dgv1 column i; positions are shown counting from
                // 1.
                columnOrderBoxes[i].Text = (dgv1.Columns[i].DisplayIndex + 1).ToString();
            }
            ApplyColumnOrder(null, null);
        }

        /// <summary>
        /// 按序号重新排列字段
        /// </summary>
        private void ApplyColumnOrder(Object sender, EventArgs e)
        {
            try
            {
                // The 序号 column is typed int, so a box text that cannot be converted throws, and
                // the catch below shows the message.
                DataTable order = new DataTable();
                order.Columns.Add(@"序号", typeof(int));
                order.Columns.Add(@"列名", typeof(string));
                DataRow row;
                for (int i = 0; i < columnOrderBoxes.Length; i++)
                {
                    row = order.NewRow();
                    row[@"序号"] = columnOrderBoxes[i].Text;
                    // The column name is the box's Name with its first three characters removed.
                    row[@"列名"] = columnOrderBoxes[i].Name.Substring(3);
                    order.Rows.Add(row);
                }
                String[] extra = new String[2];
                extra[0] = @"附加列1";
                extra[1] = @"附加列2";
                for (int i = 0; i < extra.Length; i++)
                {
                    row = order.NewRow();
                    // Each extra name is numbered after all existing rows. With three boxes set
                    // A=2, B=1, C=3, the extras get 4 and 5, and Lb_lmpl becomes B, A, C, 附加列1,
                    // 附加列2.
                    row[@"序号"] = order.Rows.Count + 1;
                    row[@"列名"] = extra[i];
                    order.Rows.Add(row);
                }
                order.DefaultView.Sort = @"序号";
                DataTable sorted = order.DefaultView.ToTable();
                GlobalSetup.Lb_lmpl.Clear();
                for (int i = 0; i < sorted.Rows.Count; i++)
                {
                    GlobalSetup.Lb_lmpl.Add(sorted.Rows[i][@"列名"].ToString());
                }
                for (int i = 0; i < dgv1.ColumnCount; i++)
                {
                    // Only the first ColumnCount names are used, and each is looked up by name in
                    // dgv1.
                    dgv1.Columns[GlobalSetup.Lb_lmpl[i]].DisplayIndex = i;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// 导入类别目录下的全部表格
        /// </summary>
        private void ImportTables(Object sender, EventArgs e)
        {
            if (txtCddw.Text.Trim() == "")
            {
                MessageBox.Show(@"请先选择类型", @"提示：", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                return;
            }
            if (MessageBox.Show(@"确定要导入吗？", @"提示：", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk) != DialogResult.Yes)
            {
                return;
            }
            // Settings are saved before the import begins.
            SaveSettings();
            List<string> files = new List<string>();
            // The search folder is gjbPath joined with the part of lbmc before its first '》'.
            MS.FindFiles(EssInfo.gjbPath + lbmc.Split(new char[] { '》' })[0], @"*.xls", files);
            progressBar1.Maximum = files.Count;
            progressBar1.Value = 0;
            progressBar1.Visible = true;
            for (int i = 0; i < files.Count; i++)
            {
                // DaoRu receives each path with ".xls" removed, and the progress bar advances by
                // one per file.
                mingxibiao.DaoRu(files[i].Replace(@".xls", ""));
                progressBar1.Value = progressBar1.Value + 1;
            }
            progressBar1.Visible = false;
        }

        /// <summary>
        /// 显示方式为空时填入默认值
        /// </summary>
        private void DisplayComboBox_Changed(Object sender, EventArgs e)
        {
            // A value of 无 in txtCddw forces 显示, even when txtJtcdqz already holds another value.
            if (txtJtcdqz.Text == "" || txtJtcdqz.Text == @"无" || txtCddw.Text == @"无")
            {
                txtJtcdqz.Text = @"显示";
            }
        }

        /// <summary>
        /// 文字字段为空时填入默认值
        /// </summary>
        private void TextFieldComboBox_Changed(Object sender, EventArgs e)
        {
            if (txtXlcdqz.Text == "")
            {
                txtXlcdqz.Text = @"无";
            }
        }

        /// <summary>
        /// 显示并选中设置页
        /// </summary>
        private void ShowTabPage(Object sender, EventArgs e)
        {
            // Setting Parent puts tabPage4 into tabControl1 before it is selected.
            tabPage4.Parent = tabControl1;
            tabControl1.SelectedTab = tabPage4;
        }
    }
}
