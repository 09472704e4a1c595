/*
 * Fills the cells of one grid row in the MingXiBiao table, and maps a setting name to its entry in
 * GlobalSetup.jiantu0. sheetData splits a slash-separated spec and may rewrite it using
 * TableSetup.GjfhzhS. It then writes the row's cells and calls Length_WeightCompute, followed by
 * suochidizengliang and chaifengeyibuyi when their conditions hold. insertPic stores an image,
 * shrunk if too tall, as Base64 in the "图片" column.
 */
using Publics;
using System;
using System.Linq;
using System.Windows.Forms;
using Ediagram;
using System.Data;
using System.Drawing;
using F=System.Windows.Forms;
using NPOI.SS.UserModel;
using NPOI.HSSF.UserModel;

namespace DataTables
{
    public partial class MingXiBiao:E_dgv
    {
        void sheetData(DataGridView dgv, int r,string text,string zhongkucun,string length_weight, string zhongliang)
        {
            // Only the first two '/' parts are used: "A/B/C" gives guige "A" and guige2 "B", and
            // "C" is dropped.
            string[] split_grs = zhongkucun.Split('/');
            string guige = split_grs[0];
            string guige2 = split_grs.Length > 1 ? split_grs[1] : "";
            string zhongliang_ = length_weight;
            string length = "";
            if (guige2 != "")
            {
                // When gjjb yields nothing for the second part, gjjb of the first part is prefixed
                // to it.
                if (gjjb(guige2) == "")
                {
                    guige2 = gjjb(guige) + guige2;
                }
                // Element 0 of the split replaces the value written to "功率基础比", and element 1
                // becomes the length handed to chaifengeyibuyi.
                string[] spChiCun = SplitNumber(length_weight);
                zhongliang_ = spChiCun[0];
                length = spChiCun[1];
            }

            // The rewrite applies when Gjfhzh is on and either GjfhzhS[0] is empty or guige's
            // number exceeds it; GjfhzhS[1] is then replaced by GjfhzhS[2].
            if (TableSetup.Gjfhzh && (TableSetup.GjfhzhS[0] == "" || TextToNum(guige) > TextToInt(TableSetup.GjfhzhS[0])))
            {
                guige = guige.Replace(TableSetup.GjfhzhS[1], TableSetup.GjfhzhS[2]);
                if (guige2 != "")
                {
                    guige2 = guige2.Replace(TableSetup.GjfhzhS[1], TableSetup.GjfhzhS[2]);
                }
            }

            dgv["计算传入的每米重量", r].Value = text;
            dgv["单位每米重量", r].Value = guige;
            dgv["功率基础比", r].Value = zhongliang_;
            // A null zhongliang leaves the existing "重量" cell unchanged.
            if (zhongliang != null)
            {
                dgv["重量", r].Value = zhongliang;
            }
            Length_WeightCompute(dgv, r, 0);

            // Convert.ToString turns a null cell into an empty string, so an empty cell just fails
            // the "缩尺" check.
            string suochi = Convert.ToString(dgv["缩弛", r].Value);
            if (suochi.Contains("缩尺"))
            {
                string jieduan = Convert.ToString(dgv["截断", r].Value);
                dgv["长乘单位劲度", r].Value = suochidizengliang(suochi, jieduan, Convert.ToString(dgv["截断数量", r].Value));
            }
            if (guige2 != "")
            {
                chaifengeyibuyi(dgv, r, guige2, length);
            }
        }
       
        void insertPic(DataGridView dgv, int r, Bitmap img)
        {
            // Images taller than 930 pixels go through ZoomPicture with 720 and 930, and the row
            // height follows the resulting height plus 3.
            if (img.Height > 930)
            {
                img = ZoomPicture(img, 720, 930);
            }
            dgv.Rows[r].Height = img.Height + 3;

            dgv["图片", r].Value = img.ToBase64();
            shezhihanggeshi(dgv, r, "图片", null, "");
        }
        /// <summary>
        /// Returns {图传名, 可用尤值 + active, "√"} on a match. Otherwise it returns two empty strings,
        /// with "×" in the third slot only when V7MlUxVQJF equals "".
        /// </summary>
        object[] ReturnSetting(string text2, string active)
        {
            //根据主页原设置得到现原设置
            object[] v = new object[]
            {
                "","",""
            };
            if (text2 == "截断数量")
            {
                text2 = "截断";
            }
            else if (text2 == "规格偏差量")
            {
                // "规格偏差量" is renamed only when active is longer than two characters.
                if (active.Length > 2)
                {
                    text2 = "规格偏差";
                }
            }
            else if (text2 == "缩弛量")
            {
                text2 = "缩弛";
            }

            // Single quotes are doubled so the name stays a valid literal inside the
            // DataTable.Select filter.
            DataRow[] yuanSz = GlobalSetup.jiantu0.Select("图库='" + text2.Replace("'", "''") + "'");
            if (yuanSz.Length > 0)
            {
                object[] found = new object[2];
                found[0] = yuanSz[0]["图传名"];
                found[1] = yuanSz[0]["可用尤值"] + active;
                v[0] = found[0];
                v[1] = found[1];
                v[2] = "√";
            }
            else if (V7MlUxVQJF.Equals(""))
            {
                v[2] = "×";
            }

            return v;
        }
    }
}
