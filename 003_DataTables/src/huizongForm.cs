/*
 * Builds a summary into the second grid from the rows of the first, filtered by the mode picked in
 * the check boxes. The click handlers keep the modes exclusive: grade, class type and student type
 * each clear the others, while the multi-class and class-number boxes can be checked together.
 * generateButton_Click gets alternating title and DataTable entries from huizongbiao, clears the
 * target grid, and adds a bold title row for each non-empty title. It then drops incomplete rows,
 * applies the filter text or the chosen mode, and hands each non-empty table to MergeSameData.
 * TableSetup.huizongmoshi is set to "班级" on load and to "学生" only on the student-type path.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace DataTables
{
    public partial class huizongForm : Form
    {
        /// <summary>
        /// Must be assigned by whoever creates the form before the button is clicked, because
        /// generateButton_Click calls its methods directly.
        /// </summary>
        public MingXiBiao huizongbiao;
        /// <summary>
        /// datagridview1 is the source read and scrolled during generation; datagridview2 receives
        /// the summary.
        /// </summary>
        DataGridView datagridview1, datagridview2;
        //构造窗口函数
        public huizongForm(DataGridView dgv1, DataGridView dgv2)
        {
            InitializeComponent();
            datagridview1 = dgv1;
            datagridview2 = dgv2;
        }
        //窗口加载时执行
        private void huizongForm_Load(object sender, EventArgs e)
        {
            int w = SystemInformation.PrimaryMonitorSize.Width;
            int h = SystemInformation.PrimaryMonitorSize.Height;
            // Places the form against the right edge of the primary monitor and centres it
            // vertically; on a 1920×1080 screen x = 1920 − Width and y = 540 − Height/2.
            this.Location = new Point(w - this.Width, h / 2 - this.Height / 2);
            // Setting Checked in code does not raise Click, so gradeCheckBox_Click does not run
            // here.
            gradeCheckBox.Checked = true;
            TableSetup.huizongmoshi = "班级";
        }
        //年级统计
        private void gradeCheckBox_Click(object sender, EventArgs e)
        {
            // Click fires after the state toggles, so unchecking leaves the other boxes alone;
            // checking makes this the only mode and clears the filter text.
            if (!gradeCheckBox.Checked) return;
            classTypeCheckBox.Checked = false;
            multiClassCheckBox.Checked = false;
            classNumberCheckBox.Checked = false;
            studentTypeCheckBox.Checked = false;
            filterTextBox.Text = "";
        }
        //按班级类别
        private void classTypeCheckBox_Click(object sender, EventArgs e)
        {
            if (!classTypeCheckBox.Checked) return;
            gradeCheckBox.Checked = false;
            multiClassCheckBox.Checked = false;
            classNumberCheckBox.Checked = false;
            studentTypeCheckBox.Checked = false;
            filterTextBox.Text = "";
        }
        //多级班级、按班级编号
        private void classCheckBox_Click(object sender, EventArgs e)
        {
            // Shared by both class boxes, so either one being checked clears the other modes but
            // not its partner.
            if (!multiClassCheckBox.Checked && !classNumberCheckBox.Checked) return;
            gradeCheckBox.Checked = false;
            classTypeCheckBox.Checked = false;
            studentTypeCheckBox.Checked = false;
            filterTextBox.Text = "";
        }
        //按学生类别
        private void studentTypeCheckBox_Click(object sender, EventArgs e)
        {
            if (!studentTypeCheckBox.Checked) return;
            gradeCheckBox.Checked = false;
            classTypeCheckBox.Checked = false;
            multiClassCheckBox.Checked = false;
            classNumberCheckBox.Checked = false;
            filterTextBox.Text = "";
        }
        //生成表格
        private void generateButton_Click(object sender, EventArgs e)
        {
            bool b = false;
            ArrayList ar;
            // Both branches yield entry k as a title and entry k+1 as a table; the else branch
            // wraps the whole grid as one untitled pair.
            if (TableSetup.Ykhfghz)
            {
                ar = huizongbiao.hzlb_DataGridViewToArrayList(datagridview1);
            }
            else
            {
                ar = new ArrayList();
                ar.Add("");
                ar.Add(huizongbiao.hzlb_DataGridViewToDataTable(datagridview1));
            }
            // RowCount − 2 is used below for the row just added, so a count of 1 is treated as
            // already empty.
            if (ar.Count > 0 && datagridview2.RowCount > 1)
            {
                datagridview2.Rows.Clear();
            }
            int k;
            int i;
            int x;
            DataTable dt;
            for (k = 0; k < ar.Count; k += 2)
            {
                //标题行
                if ((string)ar[k] != "")
                {
                    datagridview2.Rows.Add();
                    huizongbiao.shezhihanggeshi(datagridview2,
                                          datagridview2.RowCount - 2, "[b]", TableSetup.Hsx_ztdx, "");
                    datagridview2["班级", datagridview2.RowCount - 2].Value = ar[k] + "";
                }
                dt = (DataTable)ar[k + 1];
                //去掉空行
                for (i = dt.Rows.Count - 1; i >= 0; i--)
                {
                    // Walking backwards keeps RemoveAt from shifting rows not yet visited;
                    // appending "" turns DBNull into an empty string.
                    if (string.IsNullOrEmpty(dt.Rows[i]["学号"] + "") || string.IsNullOrEmpty(dt.Rows[i]["班级"] + ""))
                    {
                        dt.Rows.RemoveAt(i);
                    }
                }
                // Typed text overrides every check box mode; a single character is ignored, and
                // "G1 G2" keeps only rows whose 级部 equals G1 or G2.
                if (filterTextBox.TextLength > 1)
                {
                    List<string> al = new List<string>();
                    Regex regex = new Regex(@"\w+");
                    Match match = regex.Match(filterTextBox.Text);
                    while (match.Success)
                    {
                        al.Add(match.Value);
                        match = match.NextMatch();
                    }
                    if (al.Count <= 0)
                    {
                        MessageBox.Show("请输入正确的级部，多个级部之间用空格隔开", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        // break ends the loop over all pairs, not just this one, so later tables
                        // are never merged.
                        break;
                    }
                    for (i = dt.Rows.Count - 1; i >= 0; i--)
                    {
                        bool found = false;
                        for (x = 0; x < al.Count; x++)
                        {
                            if (al[x].Equals(dt.Rows[i]["级部"] + ""))
                            {
                                found = true;
                                break;
                            }
                        }
                        if (!found)
                        {
                            dt.Rows.RemoveAt(i);
                        }
                    }
                }
                else if (classTypeCheckBox.Checked)
                {
                    for (i = dt.Rows.Count - 1; i >= 0; i--)
                    {
                        // Empty types are kept; any other value that is a substring of "特长", such
                        // as "特" or "特长", removes the row.
                        if (dt.Rows[i]["班级类型"] + "" == "") continue;
                        if ("特长".Contains(dt.Rows[i]["班级类型"] + ""))
                        {
                            dt.Rows.RemoveAt(i);
                        }
                    }
                }
                else if (multiClassCheckBox.Checked || classNumberCheckBox.Checked)
                {
                    // "A" is always allowed; with only multi-class checked the string is "AB", so
                    // a "C" row is removed.
                    string types = "A" + (multiClassCheckBox.Checked ? "B" : "") + (classNumberCheckBox.Checked ? "C" : "");
                    for (i = dt.Rows.Count - 1; i >= 0; i--)
                    {
                        if (dt.Rows[i]["班级类型"] + "" == "" || !types.Contains(dt.Rows[i]["班级类型"] + ""))
                        {
                            dt.Rows.RemoveAt(i);
                        }
                    }
                }
                else if (studentTypeCheckBox.Checked)
                {
                    //记录汇总模式
                    TableSetup.huizongmoshi = "学生";
                    // The loop stops one row early so i + 1 stays in range, and it warns only when
                    // both adjacent 学生类别 values are longer than one character.
                    for (i = 0; i < dt.Rows.Count - 1; i++)
                    {
                        if (dt.Rows[i]["学生类别"].ToString().Length <= 1) continue;
                        if (dt.Rows[i + 1]["学生类别"].ToString().Length <= 1) continue;
                        datagridview1.FirstDisplayedScrollingRowIndex = i;
                        DialogResult result = MessageBox.Show("学生" + dt.Rows[i]["学号"] + "与下一行学生类别相邻，是否继续生成汇总表？", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk);
                        // Returning here leaves datagridview2 cleared or partly filled, and the
                        // form stays open.
                        if (result == DialogResult.No) return;
                    }
                }
                // Only tables that reach MergeSameData set b, so the form closes only when at
                // least one table produced output.
                if (dt.Rows.Count <= 0) continue;
                huizongbiao.MergeSameData(dt, datagridview2, "");
                b = true;
            }
            if (b)
            {
                Close();
            }
        }
    }
}
