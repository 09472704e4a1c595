/*
 * Copies the values in the setup form's text boxes and check boxes into the static TableSetup
 * settings and then writes those settings to a file through XmlSerializeSetup. SaveSettings reads
 * the controls in a fixed order and parses numeric fields with ToInt, so text that is not a number
 * keeps the old value. Only after the Load handler has finished does it also push the unit and
 * weight settings into the dgv1 grid through ApplyToTable. The Load handler fills the form, stores
 * a list of strings in GlobalSetup.Lb_lmpl, loads the saved settings and runs two change handlers
 * before it sets stateFlag and formReady. The OK button saves and closes the form only when
 * txtCddw holds non-blank text.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Publics;
using Earth;
using System.Text.RegularExpressions;

namespace DataTables
{
    public partial class TableSetupForm : Form
    {
        private void SaveSettings()
        {
            // When StringTable.Check(740) returns false, nothing at all is saved, not even part of
            // the settings.
            if (!StringTable.Check(740))
            {
                return;
            }
            // Moving focus to txtBt and then calling CoefficientsTextBox_Leave directly makes that
            // leave handler run before any control is read, so the reads below see whatever it
            // leaves in the controls.
            txtBt.Focus();
            CoefficientsTextBox_Leave(null, null);
            TableSetup.Kzdj = txtKzdj.Text;
            TableSetup.Tqd = txtTqd.Text;
            TableSetup.Mgcs = txtMgcs.Text;
            float djxs;
            // If txtDjxs does not parse as a float, Djxs keeps its old value.
            if (float.TryParse(txtDjxs.Text, out djxs))
            {
                TableSetup.Djxs = djxs;
            }
            // A null xiangmu also takes this branch. The four text boxes are joined with three
            // StringTable separators and split again by settingsRegex, and strs[0] to strs[3] are
            // then read as the unit text, two integers and the last text.
            if (xiangmu == null || xiangmu != StringTable.Get(47024))
            {
                string[] strs = settingsRegex.Split(string.Concat(new string[]
                {
                    txtCddw.Text,
                    StringTable.Get(47042),
                    txtJtcdqz.Text,
                    StringTable.Get(47048),
                    txtXlcdqz.Text,
                    StringTable.Get(47054),
                    txtYj.Text
                }));
                TableSetup.Lb_cddw = strs[0];
                // The factor is 10 only when the unit text equals this StringTable string, and 1
                // otherwise. The other branch compares against a different entry.
                if (TableSetup.Lb_cddw == StringTable.Get(47060))
                {
                    TableSetup.Lb_cddwxs = 10;
                }
                else
                {
                    TableSetup.Lb_cddwxs = 1;
                }
                // The current value is the fallback, so a piece such as "abc" leaves Lb_jtcdqz
                // unchanged.
                TableSetup.Lb_jtcdqz = ToInt(strs[1], TableSetup.Lb_jtcdqz);
                TableSetup.Lb_xlcdqz = ToInt(strs[2], TableSetup.Lb_xlcdqz);
                TableSetup.Lb_yj = strs[3];
            }
            else
            {
                // In this branch the text boxes are stored directly, with no joining or splitting.
                TableSetup.Lb_cddw = txtCddw.Text;
                if (TableSetup.Lb_cddw == StringTable.Get(47034))
                {
                    TableSetup.Lb_cddwxs = 10;
                }
                else
                {
                    TableSetup.Lb_cddwxs = 1;
                }
                TableSetup.Lb_jtcdqz = ToInt(txtJtcdqz.Text, TableSetup.Lb_jtcdqz);
                TableSetup.Lb_xlcdqz = ToInt(txtXlcdqz.Text, TableSetup.Lb_xlcdqz);
                TableSetup.Lb_yj = txtYj.Text;
            }
            TableSetup.Gujin = txtGujin.Text;
            TableSetup.Yanshenlv = txtYanshenlv.Text;
            TableSetup.Kqyybb = chkKqyybb.Checked;
            TableSetup.Xszgs = chkXszgs.Checked;
            TableSetup.Xsxh = chkXsxh.Checked;
            TableSetup.Xszl = chkXszl.Checked;
            TableSetup.Xsjtbh = chkXsjtbh.Checked;
            TableSetup.Myybt = chkMyybt.Checked;
            TableSetup.Dyfm = chkDyfm.Checked;
            TableSetup.Dyhzfm = chkDyhzfm.Checked;
            TableSetup.Dygmz = chkDygmz.Checked;
            TableSetup.Dycd = chkDycd.Checked;
            TableSetup.Dyzl = chkDyzl.Checked;
            TableSetup.Dysj = chkDysj.Checked;
            TableSetup.Sfhx = chkSfhx.Checked;
            TableSetup.Spjz = chkSpjz.Checked;
            TableSetup.Lb_bt = txtBt.Text;
            TableSetup.Lb_ymsbj = ToInt(txtYmsbj.Text, TableSetup.Lb_ymsbj);
            TableSetup.Lb_ymxbj = ToInt(txtYmxbj.Text, TableSetup.Lb_ymxbj);
            TableSetup.Lb_ymzbj = ToInt(txtYmzbj.Text, TableSetup.Lb_ymzbj);
            TableSetup.Lb_ymybj = ToInt(txtYmybj.Text, TableSetup.Lb_ymybj);
            TableSetup.Fzblgg = chkFzblgg.Checked;
            TableSetup.Fzblgs = chkFzblgs.Checked;
            TableSetup.Blfmbz = chkBlfmbz.Checked;
            TableSetup.Hbxtfd = chkHbxtfd.Checked;
            TableSetup.Xhmcybz = chkXhmcybz.Checked;
            TableSetup.Dysjcsj = chkDysjcsj.Checked;
            TableSetup.Dgjzxzj = ToInt(txtDgjzxzj.Text, TableSetup.Dgjzxzj);
            TableSetup.Dgjzdcd = ToInt(txtDgjzdcd.Text, TableSetup.Dgjzdcd);
            TableSetup.Dgjzxcd = ToInt(txtDgjzxcd.Text, TableSetup.Dgjzxcd);
            TableSetup.Dgjzdgs = ToInt(txtDgjzdgs.Text, TableSetup.Dgjzdgs);
            TableSetup.Xgjzdgs = ToInt(txtXgjzdgs.Text, TableSetup.Xgjzdgs);
            TableSetup.Jtxs = txtJtxs.Text;
            TableSetup.Gjfhzh = chkGjfhzh.Checked;
            TableSetup.GjfhzhStr = txtGjfhzh.Text;
            // The flag stays on only when the text is longer than two characters. For example,
            // "ab" turns it off. Longer text that does not match the pattern keeps the flag on,
            // and GjfhzhS keeps its earlier three entries.
            if (TableSetup.Gjfhzh)
            {
                if (TableSetup.GjfhzhStr.Length <= 2)
                {
                    TableSetup.Gjfhzh = false;
                }
                else
                {
                    string str = StringTable.Get(47068);
                    if (Regex.IsMatch(TableSetup.GjfhzhStr, str))
                    {
                        // Three named groups of the same match fill GjfhzhS[0], [1] and [2] in
                        // that order.
                        Match match = Regex.Match(TableSetup.GjfhzhStr, str);
                        TableSetup.GjfhzhS[0] = match.Groups[StringTable.Get(47174)].Value;
                        TableSetup.GjfhzhS[1] = match.Groups[StringTable.Get(47180)].Value;
                        TableSetup.GjfhzhS[2] = match.Groups[StringTable.Get(47186)].Value;
                    }
                }
            }
            TableSetup.Dyhfgx = txtDyhfgx.Text;
            TableSetup.Crjgbjl = chkCrjgbjl.Checked;
            TableSetup.Arqjwjj = chkArqjwjj.Checked;
            TableSetup.Ykhfghz = chkYkhfghz.Checked;
            TableSetup.Lb_lpyj = txtLpyj.Text;
            TableSetup.Lb_lpys = txtLpys.Text;
            TableSetup.Lb_lpbj = txtLpbj.Text;
            TableSetup.Lpxsfgzf = chkLpxsfgzf.Checked;
            TableSetup.Lpxszl = chkLpxszl.Checked;
            TableSetup.Hzllbblbz = chkHzllbblbz.Checked;
            TableSetup.Tjbl2xs = chkTjbl2xs.Checked;
            TableSetup.Tjstsl = chkTjstsl.Checked;
            TableSetup.Tjtthst = chkTjtthst.Checked;
            TableSetup.Szsdklbgb = chkSzsdklbgb.Checked;
            TableSetup.Xlcdcycts = chkXlcdcycts.Checked;
            TableSetup.Xczdzj = ToInt(txtXczdzj.Text, TableSetup.Xczdzj);
            TableSetup.Ewmnr = txtEwmnr.Text;
            // stateFlag turns true only at the end of the Load handler. A save before that
            // never touches the grid.
            if (stateFlag)
            {
                // txtLlzl is read as JSON for a list of string arrays. Empty text leaves Llzl
                // unchanged and skips gangjinzhongliang.
                if (txtLlzl.TextLength > 0)
                {
                    TableSetup.Llzl = txtLlzl.Text;
                    TableSetup.gangjinzhongliang(JsonO.Deserialize<List<string[]>>(TableSetup.Llzl));
                }
                ApplyToTable();
            }
            // Lb_xlcdqztz is 3 only when Lb_xlcdqz is exactly 50. For example, 50 gives 3 and 49
            // gives 0.
            if (TableSetup.Lb_xlcdqz == 50)
            {
                TableSetup.Lb_xlcdqztz = 3;
            }
            else
            {
                TableSetup.Lb_xlcdqztz = 0;
            }
            // The file is written last, after every assignment above. Its path is dqszPath with a
            // StringTable string appended by plain concatenation.
            XmlSerializeSetup(Publics.EssInfo.dqszPath + StringTable.Get(47192));
        }

        /// <summary>
        /// Text that is not a whole number keeps the previous value, so the rest of the save
        /// carries on.
        /// </summary>
        private static int ToInt(string text, int previous)
        {
            int value;
            return int.TryParse(text, out value) ? value : previous;
        }

        /// <summary>
        /// Puts Lb_cddw between two strings to form the header of one grid column. It then passes
        /// the factor, Lb_jtcdqz, and whether the unit equals a third string to SetUnit, and
        /// recomputes length and weight for rows 0 through Count - 2, which leaves out the last
        /// row. With five rows, rows 0 to 3 are recomputed.
        /// </summary>
        private void ApplyToTable()
        {
            dgv1.Columns[StringTable.Get(47222)].HeaderText = StringTable.Get(47254) + TableSetup.Lb_cddw + StringTable.Get(47266);
            SetUnit(TableSetup.Lb_cddwxs, TableSetup.Lb_jtcdqz, TableSetup.Lb_cddw == StringTable.Get(47272));
            mingxibiao.Length_WeightCompute(dgv1, 0, dgv1.Rows.Count - 2);
            // bool_save is set only here, so a save before the form is loaded does not set it.
            TableSetup.bool_save = true;
        }

        /// <summary>
        /// If the check passes, the form stays uninitialized and stateFlag stays false, so
        /// SaveSettings skips the grid.
        /// </summary>
        private void TableSetupForm_Load(object sender, System.EventArgs e)
        {
            if (StringTable.Check(744))
            {
                return;
            }
            // SetTableValue runs before LoadSettings, so the loaded settings are applied on top of
            // whatever it sets.
            SetTableValue();
            List<string> strs = new List<string>();
            strs.Add(StringTable.Get(47282));
            strs.Add(StringTable.Get(47318));
            strs.Add(StringTable.Get(47332));
            strs.Add(StringTable.Get(47350));
            strs.Add(StringTable.Get(47378));
            strs.Add(StringTable.Get(47408));
            strs.Add(StringTable.Get(47440));
            strs.Add(StringTable.Get(47470));
            strs.Add(StringTable.Get(47494));
            strs.Add(StringTable.Get(47518));
            strs.Add(StringTable.Get(47534));
            strs.Add(StringTable.Get(47566));
            strs.Add(StringTable.Get(47592));
            // The list of thirteen strings replaces GlobalSetup.Lb_lmpl each time the form loads.
            Publics.GlobalSetup.Lb_lmpl = strs;
            LoadSettings();
            // Both handlers are called with null arguments after LoadSettings, so they act on the
            // loaded values. They run while stateFlag is still false.
            CategoryComboBox_SelectedIndexChanged(null, null);
            FirstOptionCheckBox_CheckedChanged(null, null);
            stateFlag = true;
            formReady = true;
        }

        private void buttonOK_Click(object sender, System.EventArgs e)
        {
            // Trim makes whitespace-only text count as empty. In that case the message box is
            // shown and the form stays open without saving.
            if (txtCddw.Text.Trim() != "")
            {
                SaveSettings();
                Close();
            }
            else
            {
                MessageBox.Show(StringTable.Get(47616), StringTable.Get(47646), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk);
            }
        }
    }
}
