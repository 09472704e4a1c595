/*
 * Adds drop-down filtering to the grid's column headers. A header click stores the column and its
 * header rectangle in shared fields, then fills comboBox1 with fixed entries plus the distinct
 * values from that column's visible rows. Picking an entry only ever hides rows that fail its
 * test, so filters on several columns narrow the rows in turn. checkBox1 is then placed on the
 * filtered header, and clicking it is the one step that shows every row again.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Drawing;

namespace DataTables
{
    public partial class E_dgv : DataGridView
    {
        //单击列序，确定下拉框位置和下拉项目
        private void E_dgv_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Only certain columns can be filtered: with bool_select set, the last column is also
            // left out. For example, with 5 columns and bool_select true, only clicks on columns 0
            // to 3 open the box.
            int hL = ColumnCount - 1;
            if (bool_select)
            {
                hL--;
            }
            if (!filter || e.ColumnIndex > hL)
            {
                return;
            }

            SelectedCol = e.ColumnIndex;
            // The row index of a header click is -1, so this gets the header cell's rectangle.
            // dLeft, dTop and dHeight keep it for placing the check box after a selection.
            range = GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, false);
            dLeft = range.Left;
            dTop = range.Top;
            dHeight = range.Height;
            // The top edge is set to the header's height rather than its top, so the box opens
            // just below a header that starts at the grid's top.
            comboBox1.SetBounds(range.Left, range.Height, range.Width, range.Height);
            comboBox1.Items.Clear();
            comboBox1.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBox1.Items.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8398));
            comboBox1.Items.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8410));
            comboBox1.Items.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8424));

            // Cell.Visible is false when the row is hidden, so values from rows removed by earlier
            // filters are not listed. The HashSet drops duplicates and empty cells are skipped.
            HashSet<string> hs = new HashSet<string>();
            for (int i = 0; i < RowCount - 1; i++)
            {
                if (this[SelectedCol, i].Visible && Convert.ToString(this[SelectedCol, i].Value) != "")
                {
                    hs.Add(Convert.ToString(this[SelectedCol, i].Value));
                }
            }
            string[] c = new string[hs.Count];
            hs.CopyTo(c);

            string header = Columns[SelectedCol].HeaderText;
            // For one fixed goujian value and four fixed headers, values that match a fixed
            // pattern are parsed as floats, sorted by number and listed first. The remaining
            // values follow in set order. For example, "10", "9" and "2.5" are listed as 2.5, 9,
            // 10.
            bool bb = goujian == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8438)
                && (header == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8448)
                    || header == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8480)
                    || header == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8510)
                    || header == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8534));

            if (bb)
            {
                List<string> li1 = new List<string>();
                List<string> li2 = new List<string>();
                for (int i = 0; i < c.Length; i++)
                {
                    if (Regex.IsMatch(c[i], nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8558)))
                    {
                        li1.Add(c[i]);
                    }
                    else
                    {
                        li2.Add(c[i]);
                    }
                }
                li1.Sort((x, y) => float.Parse(x).CompareTo(float.Parse(y)));
                foreach (string li in li1)
                {
                    comboBox1.Items.Add(li);
                }
                foreach (string shi in li2)
                {
                    comboBox1.Items.Add(shi);
                }
            }
            else
            {
                // For this goujian and header pair, the items are already added but the box is
                // never shown.
                if (goujian == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8588)
                    && header == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8598))
                {
                    return;
                }
                // This is a string sort, so "10" comes before "9".
                Array.Sort(c);
                for (int i = 0; i < c.Length; i++)
                {
                    comboBox1.Items.Add(c[i]);
                }
            }
            comboBox1.Text = "";
            comboBox1.Show();
        }

        private void comboBox1_SelectedIndexChanged(object sender, EventArgs e)
        {
            string text = comboBox1.SelectedItem.ToString();
            // This fixed entry asks for typed text. An empty answer returns, which leaves the
            // combo box open and shows no check box.
            if (text == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8628))
            {
                text = Microsoft.VisualBasic.Interaction.InputBox(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8642), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8656), "");
                if (text == "")
                {
                    return;
                }
                text = ReplaceSign(text, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8698), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8720));
                // With this prefix, the first three characters are dropped and the rest is split
                // on commas. A row is hidden when its cell equals any non-empty entry. For
                // example, "a,,b" hides the rows equal to "a" or "b".
                if (text.StartsWith(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8726)))
                {
                    text = text.Substring(3);
                    string[] Address1 = text.Split(',');
                    for (int n = 0; n < Address1.Length; n++)
                    {
                        if (Address1[n] == "")
                        {
                            continue;
                        }
                        for (int i = 0; i < RowCount - 1; i++)
                        {
                            string s = Convert.ToString(this[SelectedCol, i].Value);
                            if (s == Address1[n])
                            {
                                try
                                {
                                    Rows[i].Visible = false;
                                }
                                catch { }
                            }
                        }
                    }
                }
                else
                {
                    // A row stays visible if its text starts with any entry. An empty entry keeps
                    // every row, so "ab," hides nothing, while "ab,c" keeps "abc" and "cat" but
                    // hides "xyz".
                    string[] Address1 = text.Split(',');
                    for (int i = 0; i < RowCount - 1; i++)
                    {
                        string s = Convert.ToString(this[SelectedCol, i].Value);
                        bool found = false;
                        for (int n = 0; n < Address1.Length; n++)
                        {
                            if (s.StartsWith(Address1[n]) || Address1[n] == "")
                            {
                                found = true;
                            }
                        }
                        try
                        {
                            if (!found)
                            {
                                Rows[i].Visible = false;
                            }
                        }
                        catch { }
                    }
                }
            }
            else
            {
                for (int i = 0; i < RowCount - 1; i++)
                {
                    string s = Convert.ToString(this[SelectedCol, i].Value);
                    bool show;
                    // Two fixed entries keep only empty cells or only non-empty cells, and two
                    // more keep every row. Any listed value keeps only the cells that match it
                    // exactly.
                    if (text == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8736))
                    {
                        show = s == "";
                    }
                    else if (text == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8748))
                    {
                        show = s != "";
                    }
                    else if (text == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8762) || text == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8774))
                    {
                        show = true;
                    }
                    else
                    {
                        show = s == text;
                    }
                    if (!show)
                    {
                        try
                        {
                            Rows[i].Visible = false;
                        }
                        catch { }
                    }
                }
            }
            // The check box goes 15 px in from the header's right edge and 14 px up from its
            // bottom.
            checkBox1.Location = new Point(dLeft + range.Width - 15, dTop + dHeight - 14);
            checkBox1.Checked = true;
            checkBox1.Show();
            comboBox1.Hide();
        }

        private void checkBox1_Click(object sender, EventArgs e)
        {
            int i;
            i = 0;
            // Every row is made visible, so one click clears the filters on all columns, not just
            // the one this box sits on.
            while (i <= RowCount - 1)
            {
                {
                    Rows[i].Visible = true;
                }
                i++;
            }
            {
                checkBox1.Hide();
            }
        }
    }

}
