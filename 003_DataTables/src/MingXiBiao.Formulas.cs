/*
 * Fills a text template with values for one item and then does the arithmetic written in it.
 * bianjiaoshuju picks the template, swaps lookup-table values into its %...% markers, then fills
 * the other markers from a deserialized string array, matched by position. Change is called twice,
 * first for * and / and then for + and -, so multiplication and division run before addition and
 * subtraction.
 */
using System;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using Publics;
using Earth;
using Ediagram;
using System.Drawing.Imaging;

namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {
        //在字符串中替换公式

        public string bianjiaoshuju(List_diagram lis, string bh, string jb, string zj, byte[] gjjt)
        {
            string sss = (string)lis.BGName;
            // A template shorter than five characters is replaced by the "mc" value of the row in
            // jiantu0 whose "bh" equals bh; if several rows match, the last one wins.
            if (sss.Length < 5)
            {
                for (int TableNum = 0; TableNum < Publics.GlobalSetup.jiantu0.Rows.Count; TableNum++)
                {
                    if (Publics.GlobalSetup.jiantu0.Rows[TableNum]["bh"].ToString() == bh)
                        sss = Convert.ToString(Publics.GlobalSetup.jiantu0.Rows[TableNum]["mc"]);
                }
            }
            string[] BGName = (string[])BytesToObject(gjjt);
            if (sss == "")
                return sss;

            // The factor stays 1 unless jb is "1" to "4".
            float yslx = 1f;
            if (jb == "1")
                yslx = TableSetup.Yslxs1;
            else if (jb == "2")
                yslx = TableSetup.Yslxs2;
            else if (jb == "3")
                yslx = TableSetup.Yslxs3;
            else if (jb == "4")
                yslx = TableSetup.Yslxs4;

            if (sss.Contains("%JSLength%"))
            {
                // Example: with Has_jsdkj[zj] = 800 and yslx = 1.2, jscd = 800 / 2 * 1.2 = 480, so
                // the marker becomes "[zj]480".
                float jscd = TextToNum(Convert.ToString(TableSetup.Has_jsdkj[zj])) / 2f * yslx;
                sss = sss.Replace("%JSLength%", string.Concat("[", zj, "]", jscd));
            }
            if (sss.Contains("%PlanJD%"))
                sss = sss.Replace("%PlanJD%", Convert.ToString(3.141592653589793));
            // Only one of %CSLength% or %LGLength% is filled; %LGLength% is skipped when
            // %CSLength% is present.
            if (sss.Contains("%CSLength%"))
                sss = sss.Replace("%CSLength%", zj + ":" + TableSetup.Has_gkcd[zj]);
            else if (sss.Contains("%LGLength%"))
                sss = sss.Replace("%LGLength%", zj + ":" + TableSetup.Has_lgwg[zj]);
            if (sss.Contains("%ZXZBGPX%"))
                sss = sss.Replace("%ZXZBGPX%", zj + ":" + TableSetup.Has_bjwg[zj]);

            string[] newName = new string[13];
            newName[0] = "%PageName%";
            newName[1] = "%Year%";
            newName[2] = "%Month%";
            newName[3] = "%Day%";
            newName[4] = "%BGTime%";
            newName[5] = "%GHrs%";
            newName[6] = "%ZXZBGPX%";
            newName[7] = "%JSLength%";
            newName[8] = "%PlanJD%";
            newName[9] = "%CSLength%";
            newName[10] = "%JSPoint%";
            newName[11] = "%JSYine%";
            newName[12] = "%Change%";

            // BGName[i] replaces newName[i], so the array order must follow this marker list.
            for (int i = 0; i < BGName.Length; i++)
            {
                sss = sss.Replace(newName[i], BGName[i]);
            }

            //计算字符串中的算式
            if (!Regex.IsMatch(sss, @"\d[+\-*/]\d"))
                return sss;
            // With "2+3*4", this pass gives "2+12", and the next gives "14".
            sss = Change(sss, @"\*|/");
            sss = Change(sss, @"\+|-");

            return sss;

        }


        //按运算符计算字符串中的算式并替换为结果
        private string Change(string htmllabel, string r)
        {
            string shuzi = @"(\d+(?:\.\d+)?)";
            string zhengze = shuzi + "(" + r + ")" + shuzi;
            // Each pass works on the leftmost match, so "8/2/2" becomes "4/2" and then "2".
            while (Regex.IsMatch(htmllabel, zhengze))
            {
                Match 匹配 = Regex.Match(htmllabel, zhengze);
                string qd = 匹配.Groups[1].ToString();
                float 起点 = TextToNum(qd);
                string fh = 匹配.Groups[2].ToString();
                string zd = 匹配.Groups[3].ToString();
                float 终点 = TextToNum(zd);
                double jg = 0d;
                if (fh == "+")
                    jg = 起点 + 终点;
                if (fh == "-")
                    jg = 起点 - 终点;
                if (fh == "*")
                    jg = 起点 * 终点;
                if (fh == "/")
                    jg = 起点 / 终点;
                // Results are always made positive, so "2-5" gives "3".
                jg = Math.Abs(jg);
                Regex regex = new Regex(qd + "\\" + fh + zd);
                // Only the first occurrence of the matched text is replaced.
                htmllabel = regex.Replace(htmllabel, Convert.ToString(jg), 1);
            }
            return htmllabel;
        }
    }
}
