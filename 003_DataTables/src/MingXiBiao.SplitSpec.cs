/*
 * Turns a two-part code and its semicolon-separated values into two parameter groups plus one
 * extra value between them. It also appends a grid row derived from an existing row. fenjieCanshu
 * uses canshuGeshu to size each group. When GlobalSetup.ygdbwg is set, xinxi is "聯" and both
 * groups take at most one value, chaxunJiantu looks the groups up in GlobalSetup.jiantu0.
 * Otherwise zuheJisuan receives the groups.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.Data;
using Publics;

namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {

        public void chaifengeyibuyi(DataGridView dgv_gjb, int row, string gg, string gsjs)
        {
            // The copies below write to row + 1, so they rely on the added row landing directly
            // after the source row.
            dgv_gjb.Rows.Add();
            dgv_gjb["打B" + Biaoming, row + 1].Value = dgv_gjb["B" + Biaoming, row].Value;
            dgv_gjb["打X" + Biaoming, row + 1].Value = dgv_gjb["H" + Biaoming, row].Value;
            dgv_gjb["jiangg", row + 1].Value = gg;
            dgv_gjb["jiangg" + Biaoming, row + 1].Value = gsjs;
            dgv_gjb["打L" + Biaoming, row + 1].Value = dgv_gjb["R" + Biaoming, row].Value;
            // The new row's length and weight are computed only after every copied field is set.
            Length_WeightCompute(dgv_gjb, row + 1, 0);
        }

        object[] fenjieCanshu(string value1, string riqi, string xinxi)
        {
            // The first two characters give the first group's code and the rest give the second's.
            // For "0105", if TextToInt reads these as 1 and 5, the groups take 1 and 2 values.
            int daima1 = TextToInt(value1.Substring(0, 2));
            int daima2 = TextToInt(value1.Substring(2));
            int geshu1 = canshuGeshu(daima1);
            int geshu2 = canshuGeshu(daima2);
            // Values are laid out as the first group, one extra value, then the second group.
            // "a;b;c;d" with codes 1 and 5 gives canshu1 {"1","a"}, extra "b" and canshu2
            // {"5","c","d"}. It needs at least geshu1 + geshu2 + 1 entries or indexing throws.
            string[] tiaoshus = riqi.Split(new char[] { ';' });
            string[] canshu1 = new string[geshu1 + 1];
            string[] canshu2 = new string[geshu2 + 1];
            string[] pa = new string[1];
            canshu1[0] = daima1.ToString();
            for (int i = 0; i < geshu1; i++)
            {
                canshu1[i + 1] = tiaoshus[i];
            }
            pa[0] = tiaoshus[geshu1];
            string[] fujia = new string[1];
            fujia[0] = pa[0];
            canshu2[0] = daima2.ToString();
            int wz = 0;
            for (int i = geshu1 + 1; i <= geshu1 + geshu2; i++)
            {
                wz++;
                canshu2[wz] = tiaoshus[i];
            }
            string[] kong = new string[1];
            kong[0] = "";
            if (GlobalSetup.ygdbwg && xinxi == "聯" && canshu1.Length < 3 && canshu2.Length < 3 && pa.Length == 1)
            {
                return chaxunJiantu(canshu1, canshu2, fujia[0]);
            }
            return (object[])zuheJisuan(canshu1, canshu2, fujia, kong, TableSetup.Hbxtfd, false);
        }

        private int canshuGeshu(int daima)
        {
            switch (daima)
            {
                case 1:
                case 2:
                case 3:
                case 4:
                    return 1;
                case 5:
                case 6:
                case 7:
                case 8:
                case 11:
                case 12:
                case 13:
                case 14:
                    return 2;
                case 9:
                case 15:
                case 16:
                case 51:
                case 61:
                    return 3;
                case 10:
                case 17:
                    return 4;
                default:
                    // Codes not listed take no values, so that group holds only its code.
                    return 0;
            }
        }

        private string tuhaoZhuanhuan(string tuhao)
        {
            switch (tuhao)
            {
                case "K1":
                    return "T1";
                case "K2":
                    return "T2";
                case "K3":
                    return "T3";
                case "K4":
                    return "T4";
                case "K5":
                    return "T5";
                case "K6":
                    return "T6";
                case "K7":
                    return "T7";
                case "K8":
                    return "T8";
                case "K9":
                    return "T9";
                default:
                    // Only K1 to K9 are remapped; any other key passes through unchanged.
                    return tuhao;
            }
        }

        private object[] chaxunJiantu(string[] canshu1, string[] canshu2, string fujia)
        {
            // The key counts 1 plus each group whose code is "1", and each such group's value is
            // joined onto fujia with "*". With canshu1 {"1","a"}, canshu2 {"2","c"} and fujia "b",
            // fujia becomes "a*b" and the key is "2-1-2".
            int geshu = 1;
            if (canshu1[0] == "1")
            {
                fujia = canshu1[1] + "*" + fujia;
                geshu++;
            }
            if (canshu2[0] == "1")
            {
                fujia = fujia + "*" + canshu2[1];
                geshu++;
            }
            string tuhao = tuhaoZhuanhuan(geshu + "-" + canshu1[0] + "-" + canshu2[0]);
            object[] jieguo = new object[4];
            jieguo[0] = "";
            jieguo[1] = "";
            jieguo[2] = "";
            jieguo[3] = "0";
            try
            {
                DataRow[] rows = GlobalSetup.jiantu0.Select("tuhao = '" + tuhao + "'");
                jieguo[0] = tuhao;
                // If no row matches, rows[0] throws after slot 0 already holds the key, while slot
                // 1 stays empty.
                jieguo[1] = rows[0]["tuxing"] + fujia;
            }
            catch (Exception ex)
            {
                MessageBox.Show("图号 " + tuhao + " 出错：" + ex.Message, "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
            return jieguo;
        }
    }
}
