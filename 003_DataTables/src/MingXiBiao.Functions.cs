/*
 * Splits one row of a DataGridView into rows inserted directly beneath it, in three ways: a Jdfb
 * range spread over evenly stepped values, a multi-line Tzm cell split into one row per line, and
 * an over-long Qz value split into whole lengths plus a remainder against a limit looked up in a
 * hashtable. The splitters that insert rows zero a cell on the source row and fill only selected
 * columns of the new rows. Callers that walk rows by index after a call must skip past the
 * inserted rows. The last method switches the current project in EssInfo and reselects its
 * settings folder when it changes.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Publics;
using System.Collections;

namespace DataTables
{
    public partial class MingXiBiao
    {
        //锁尺的详细分解。
        public void suochifenjie2(DataGridView dgv, int row)
        {
            // Only rows whose Mchj text contains the GlobalSetup.img_XiaZhuang marker are split.
            if (dgv[ColIndex.Mchj, row].Value == null || !dgv[ColIndex.Mchj, row].Value.ToString().Contains(GlobalSetup.img_XiaZhuang))
                return;
            // Fen holds "count*quantity"; the quantity part is optional and defaults to 1.
            string[] Fenlei = dgv[ColIndex.Fen, row].Value.ToString().Split('*');
            int fennum = Convert.ToInt32(Fenlei[0]);
            int shuliang = 1;
            dgv[ColIndex.Djsl, row].Value = 0;
            if (Fenlei.Length > 1)
                shuliang = TextToInt(Fenlei[1]);
            string[] Ms = dgv[ColIndex.Jdfb, row].Value.ToString().Split('~');
            if (fennum >= 2)
            {
                // Example: Jdfb "100~400" with count 4 gives step |(100-400)/3| = 100 and values
                // 100, 200, 300, 400. Integer division truncates, so an uneven range stops short
                // of its upper end.
                int bujin = Math.Abs((TextToInt(Ms[0]) - TextToInt(Ms[1])) / (fennum - 1));
                int qishi = Math.Min(TextToInt(Ms[0]), TextToInt(Ms[1]));
                // Inserts count blank rows, which are then filled in order below the source row.
                dgv.Rows.Insert(row + 1, fennum);
                for (int c1_fb = 0; c1_fb < fennum; c1_fb++)
                {
                    dgv[ColIndex.Bz, row + 1 + c1_fb].Value = dgv[ColIndex.Bz, row].Value;
                    dgv[ColIndex.Flfa, row + 1 + c1_fb].Value = qishi + bujin * c1_fb;
                    dgv[ColIndex.Djsl, row + 1 + c1_fb].Value = shuliang;
                }
            }
            else
            {
                // With a count below 2, no rows are added: the larger end of the range goes to
                // Zlbh and the count to Djsl.
                dgv[ColIndex.Zlbh, row].Value = Math.Max(TextToInt(Ms[0]), TextToInt(Ms[1]));
                dgv[ColIndex.Djsl, row].Value = fennum;
            }
        }
        //多行分解。
        public void duohangfenjie(DataGridView dgv, int row)
        {
            // Only a Tzm cell with line breaks is split; a trailing newline still yields an empty
            // last row.
            if (dgv[ColIndex.Tzm, row].Value == null || !dgv[ColIndex.Tzm, row].Value.ToString().Contains("\n"))
                return;
            string bzz = Convert.ToString(dgv[ColIndex.Bz, row].Value);
            dgv[ColIndex.Oth, row].Value = 0;
            string[] rows = dgv[ColIndex.Tzm, row].Value.ToString().Split('\n');
            dgv.Rows.Insert(row + 1, rows.Length);
            for (int hangshu = 0; hangshu < rows.Length; hangshu++)
            {
                dgv[ColIndex.Xz, row + 1 + hangshu].Value = dgv[ColIndex.Xz, row].Value;
                if (rows[hangshu].Contains("*"))
                {
                    string[] Ab = rows[hangshu].Split('*');
                    dgv[ColIndex.Tzm, row + 1 + hangshu].Value = Ab[0];
                    // A line "a*2" gives Tzm "a" and a Bz of the source Bz divided by 2, worked
                    // out by Eval.
                    dgv[ColIndex.Bz, row + 1 + hangshu].Value = Eval(bzz + "/" + Ab[1], -1);
                }
                else
                {
                    dgv[ColIndex.Tzm, row + 1 + hangshu].Value = rows[hangshu];
                    dgv[ColIndex.Bz, row + 1 + hangshu].Value = bzz;
                }
            }
        }
        //拆原材分解。
        public bool chaoyuancaifenjie(DataGridView dgv, int row, Hashtable has_yccd)
        {
            if (Convert.ToString(dgv[ColIndex.Ycc, row].Value) == "")
                return true;
            int jdfb = TextToInt(Convert.ToString(dgv[ColIndex.Qz, row].Value));
            // Values below 9000 are never split.
            if (jdfb < 9000)
                return true;
            // The default limit text is used unless the hashtable holds an entry for this row's
            // Ycc.
            string ycc = GlobalSetup.img_ZhuanRen;
            try
            {
                if (has_yccd[Convert.ToString(dgv[ColIndex.Ycc, row].Value)] != null)
                    ycc = Convert.ToString(has_yccd[Convert.ToString(dgv[ColIndex.Ycc, row].Value)]);
            }
            catch
            {
                // If the lookup throws, the row is removed and the user is asked; No ends with
                // false, Yes goes on with the default limit.
                DataGridviewAdjust.RowsToDel(dgv, row);
                DialogResult AskToMe = MessageBox.Show("你还没有新原材单位"
                     + dgv[ColIndex.Ycc, row].Value + " 的原材单位换算关系。要去修改吗?",
                     "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information);
                if (AskToMe == DialogResult.No)
                    return false;
            }
            // A limit written "a/b" uses the larger of the two numbers.
            string[] Ab = ycc.Split('/');
            int bdfm = TextToInt(Ab[0]);
            if (Ab.Length > 1)
                bdfm = Math.Max(bdfm, TextToInt(Ab[1]));
            if (jdfb <= bdfm)
                return true;
            // A small overrun is clamped instead of split: limit 9000 and Qz 9050 gives Qz 9000.
            if (jdfb < bdfm + 100)
            {
                dgv[ColIndex.Qz, row].Value = bdfm;
                return true;
            }
            int zhengchi = bdfm;
            int np3 = 0;
            string sl = Convert.ToString(dgv[ColIndex.Djsl, row].Value);
            string sl2 = Convert.ToString(dgv[ColIndex.Djsl, row].Value);
            string cys = Convert.ToString(dgv[ColIndex.Ycc, row].Value);
            // Example: limit 9000 and Qz 20000 give dz ≈ 2.22, quantity times 2, and a remainder
            // of about 2000 passed through ceiling with 10.
            if (jdfb > bdfm * 2)
            {
                float dz = (float)jdfb / (float)bdfm;
                string[] xx = dz.ToString().Split('.');
                sl = Eval(sl + "*" + xx[0], -1);
                np3 = ceiling((dz - TextToInt(xx[0])) * bdfm, 10);
            }
            else
                np3 = jdfb - bdfm;
            dgv[ColIndex.Djsl, row].Value = 0;
            // The first new row holds the whole length with the multiplied quantity; the second
            // holds the remainder with the original quantity.
            dgv.Rows.Insert(row + 1, 2);
            dgv[ColIndex.Ycc, row + 1].Value = cys;
            dgv[ColIndex.Ycc, row + 2].Value = cys;
            dgv[ColIndex.Scfh, row + 1].Value = zhengchi;
            dgv[ColIndex.Scfh, row + 2].Value = np3;
            dgv[ColIndex.Djsl, row + 1].Value = sl;
            dgv[ColIndex.Djsl, row + 2].Value = sl2;
            return true;
        }
        //更新当前项目的设置。
        public void gengxinshezhi(string dqxm)
        {
            // Only the text before the first backslash names the project; a leading backslash
            // keeps the whole string.
            int k = dqxm.IndexOf('\\');
            if (k > 0)
                dqxm = dqxm.Substring(0, k);
            // Reselecting the same non-empty project does nothing; an empty name is always
            // processed.
            if (dqxm != "" && dqxm == EssInfo.dqxm)
                return;
            EssInfo.dqxm = dqxm;
            string dqszz = Convert.ToString(GlobalSetup.has_szgl[dqxm]);
            // The mapped settings name is kept only if its 通用造价指标 folder exists; otherwise it
            // falls back to empty.
            if (!(dqszz != "" && Directory.Exists(EssInfo.szPath + dqszz + "\\通用造价指标")))
                dqszz = "";
            // The paths are reset when the settings change or TableSetup.Has_gjzl is still null,
            // and the 图文超链接 folder under the new path is deleted.
            if (dqszz != EssInfo.dqsz || TableSetup.Has_gjzl == null)
            {
                EssInfo.dqsz = dqszz;
                EssInfo.dqszPath = EssInfo.szPath + dqszz + "\\通用造价指标";
                G_Function.DirPath_Delete(Path.Combine(EssInfo.dqszPath, "图文超链接"));
            }
            if (comboBox_szgl.Text != dqszz)
                comboBox_szgl.Text = dqszz;
        }
    }
}
