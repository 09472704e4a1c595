/*
 * Works on two grids of cutting-list rows: leri reads two two-character fields from a long code
 * string after stripping a piece rebuilt from EssInfo.sh. 缩尺_多行_超原材分解 runs three per-row passes
 * over dgv6, prunes rows, then passes both grids to DWXZ_GY. 计算重量 sums length, unit-mass and count
 * products into two totals.
 */
using System;
using System.Linq;

using System.Windows.Forms;
using Publics;
using Ediagram;

namespace DataTables
{
    /// <summary>
    /// 明细表
    /// </summary>
    public partial class MingXiBiao : E_dgv
    {
        /// <summary>
        /// 获取客户长代码
        /// </summary>
        /// <param name="s"></param>
        public void  leri(string s)
        {
            // Strings of 55 characters or fewer leave both fields unchanged.
            if (s.Length <= 55)
                return;
            // The digit at index 6 sets both field offsets below; values under 2 end the method.
            int l = TextToInt(s.Substring(6, 1));
            if (l < 2)
                return;
            string xlh = Publics.EssInfo.sh;
            // Segments are reordered: for "AAABBBBBCCCDD…" the join gives "DD…CCCAAABBBBB".
            string[] cdqz = new string[4];
            cdqz[2] = xlh.Substring(0, 3);
            cdqz[3] = xlh.Substring(3, 5);
            cdqz[1] = xlh.Substring(8, 3);
            cdqz[0] = xlh.Substring(11);
            xlh = string.Join("", cdqz).Trim();
            // Sixteen characters from index 1 of the rebuilt string are removed before the offsets
            // apply.
            s = s.Replace(xlh.Substring(1, 16), "");
            // With l = 3, the fields are read at indices 10–11 and 15–16.
            V7MlUxVQJF = zqsf(s.Substring(l + 7, 2));
            ri = zqsf(s.Substring(l * 2 + 9, 2));
        }

        /// <summary>
        /// 缩尺，各行超级原材组成。
        /// </summary>
        ///<param name="dgv6">存储数据表</param>
        ///<param name="dgv7">输出数据表</param>
        /// <param name="jxh_cdqz"></param>
        public void 缩尺_多行_超原材分解(DataGridView dgv6, DataGridView dgv7, string jxh_cdqz)
        {

            // Each pass finishes over every row but the final one before the next pass starts.
            for (int i = 0; i < dgv6.Rows.Count - 1; i++)
            {
                suochifenjie2(dgv6, i);
            }
            for (int i = 0; i < dgv6.Rows.Count - 1; i++)
            {
                duohangfenjie(dgv6, i);
            }
            for (int i = 0; i < dgv6.Rows.Count - 1; i++)
            {
                // A false result skips shanchuhang and DWXZ_GY entirely.
                if (!chaoyuancaifenjie(dgv6, i, Publics.GlobalSetup.has_yccd))
                    return;
            }
            shanchuhang(dgv6);
            DWXZ_GY(dgv6, dgv7, jxh_cdqz);

        }

        /// <summary>
        /// 删除无效行
        /// </summary>
        /// <param name="dgv6"></param>
        private void shanchuhang(DataGridView dgv6)
        {
            int i = 0;
            // i only advances on a kept row, because RemoveAt shifts the next row into index i.
            while (i < dgv6.Rows.Count - 1)
            {
                string sl = dgv6["", i].Value.ToString();
                bool jc = dgv6["", i].Value.ToString() != "$分解数据$" || sl != "";
                // A row stays when jc holds and sl either gives TextToInt above 50 or is longer
                // than five characters.
                if (jc && (TextToInt(sl) - 50 > 0 || sl.Length > 5))
                    i++;
                else
                    dgv6.Rows.RemoveAt(i);
            }
        }
        /// <summary>
        /// 计算重量
        /// </summary>
        /// <param name="dgv6"></param>
        /// <returns></returns>
        public string [] 计算重量(DataGridView dgv6)
        {
            string[] s;
            float zzzl = 0;
			float zzzl2 = 0f;
			for (int i = 0; i < dgv6.Rows.Count - 1; i++)
            {
                string gg = dgv6["", i].Value.ToString();
                // The lookup key is gg without its first character.
                float le = TextToNum(TableSetup.Has_gjzl[gg.Substring(1)].ToString());
                int cd = TextToInt(dgv6["", i].Value.ToString());
                int k = TextToInt(dgv6["", i].Value.ToString());
                int k2 = TextToInt(dgv6["", i].Value.ToString());
                // Each row adds le × cd / 1000 × count; le 2.0, cd 6000, k 3 adds 36.
                zzzl += le * cd / 1000f * k;
                zzzl2 += le * cd / 1000f * k2;
			}
            s = new string[2];
            // Totals are divided by 1000 again and rounded to three decimals.
            s[0] = "原材料价格：" + Math.Round(zzzl / 1000f, 3) + "吨";
             s[1] = "原材料价格：" + Math.Round(zzzl2 / 1000f, 3) + "吨";
            return s;
        }
    }
}
