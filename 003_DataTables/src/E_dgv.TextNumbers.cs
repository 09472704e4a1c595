/*
 * Helpers on the grid that turn free-form cell text into numbers, Chinese characters or codes.
 * Most parsers return a default for null or empty input and otherwise use only the first regex
 * match in the string. The rounding helper ceiling is used by SplitNumber, IsNumeric and
 * CeilModulus, and SplitNumber and jtxs get their numbers from TextToInt. None of the methods
 * reads or writes instance fields, so they can be called in any order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using NPOI.SS.Util;
using Cards;
using NPOI.XSSF.UserModel;
using NPOI.HSSF.UserModel;
using System.Runtime.CompilerServices;

namespace DataTables
{
    public partial class E_dgv : DataGridView
    {
        /// <summary>
        /// Splits a number into two near-halves rounded up by ceiling, keeping any text after the
        /// first "*" as a suffix on both. For "8*3": 8/2+0.1=4.1 gives 5 and 8/2-0.1=3.9 gives 4,
        /// so the result is {"5*3","4*3"}.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string[] SplitNumber(string str)
        {
            string[] res = new string[2];
            res[0] = "";
            res[1] = "";
            string[] strings;
            double num;
            bool isMiddle = str.Contains("*");
            if (!isMiddle)
            {
                num = TextToInt(str);
                res[0] = ceiling(num / 2.0 + 0.1, 1).ToString();
                res[1] = ceiling(num / 2.0 - 0.1, 1).ToString();
                return res;
            }
            strings = str.Split('*');
            num = TextToInt(strings[0]);
            res[0] = ceiling(num / 2.0 + 0.1, 1) + "*" + strings[1];
            res[1] = ceiling(num / 2.0 - 0.1, 1) + "*" + strings[1];
            return res;

        }
        /// <summary>
        /// 将字符串转换成整数
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int TextToInt(string str)
        {
            var result = 0;
            if (str == null || str == "")
                return 0;
            Match result1;
            // Only the first run of digits is kept, so "ab12cd34" gives 12 and a minus sign is
            // dropped. The string must contain a digit, because an empty match cannot be parsed.
            if (Regex.IsMatch(str, "."))
            {
                result1 = Regex.Match(str, @"\d+");//去除非数字字符
                result = int.Parse(result1.ToString());
            }
            return result;
        }
        /// <summary>
        /// 将字符串转换成带数字
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public float TextToNum(string str)
        {
            float result = 0;
            if (str == null || str == "")
                return result;
            Match result1;
            if (Regex.IsMatch(str, "."))
            {
                // Takes the first decimal-looking number in the text, for example 12.5 from
                // "L=12.5m".
                result1 = Regex.Match(str, @"([1-9]\d*\.?\d*)|(0\.\d*[1-9])|0?\.0+|0");// 去除非数字字符 判断 任意数字.任意数字
                result = float.Parse(result1.ToString());
            }
            return result;
        }
        /// <summary>
        ///将字符串转换成带数字 数子保留小数位数
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public float TextToNum(string str, int len)
        {
            float result = 0;
            if (str == null || str == "")
                return result;
            Match result1;
            if (Regex.IsMatch(str, "."))
            {
                result1 = Regex.Match(str, @"([1-9]\d*\.?\d*)|(0\.\d*[1-9])|0?\.0+|0");
                // The value is rounded as a double to len decimals and then narrowed to float, so
                // "3.14159" with len 2 gives 3.14.
                result = (float)Math.Round(double.Parse(result1.ToString()), len);
            }
            return result;
        }
        /// <summary>
        ///判断是否是数字[整数+浮点数]
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int IsNumeric(string str)
        {
            int result = 0;
            if (str == null || str == "")
                return result;
            if (Regex.IsMatch(str, "."))
            {
                // A decimal number is preferred over a bare integer. Decimal values are rounded up
                // through ceiling, so "2.3" gives 3 and "2.0" gives 3.
                Match result1 = Regex.Match(str, @"\d+\.\d+|\d+");
                str = result1.ToString();
                if (!str.Contains("."))//是否含有小数点
                {
                    result = int.Parse(str);
                }
                else
                {
                    result = ceiling(float.Parse(str), 1);
                }
            }
            return result;
        }
        /// <summary>
        ///跳填方法
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string zqsf(string str)
        {
            string result = "";
            // An empty pattern matches every string, so any non-null input returns two spaces.
            if (!Regex.IsMatch(str, ""))
            {
                result = str;
            }
            else
            {
                result = "  ";
            }
            return result;
        }
        /// <summary>
        ///截取文字里的文字
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string GetText(string str)
        {
            // The range covers the CJK ideograph block, so "ab中c文" gives "中文".
            Regex reg = new Regex("[\u4e00-\u9fbb]");//用于判断是否汉字   
            Match match;
            string tem = "";
            for (match = reg.Match(str); match.Success; match = match.NextMatch())
            {
                tem = tem + match.Value;//取得匹配文本值   
            }
            return tem;

        } 

        /// <summary> 进位倍数 </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int ceiling(double num, int intr)
        {
            // Adds 0.05 steps before rounding up. With num 23 and intr 10, 2.35 rounds to 3 and
            // gives 30, while a whole number such as 4 with intr 1 becomes 5.
            double f = Math.Ceiling((num / intr) + 0.05);
            return (int)(f * intr);
        }
        /// <summary> 根据进位倍数判断进位值 </summary>
        /// <param name="num">原数值</param>
        /// <param name="mod">倍数值(从小到大.|如从小到大为50,80|为全部进位)</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int CeilModulus(double num, List<int> mod)
        {
            int r = ceiling(num, 1);
            // Values of 10 or less, or fewer than two steps, come back only rounded up. The mod
            // steps are expected in ascending order.
            if (r > 10 && mod.Count > 1)
            {
                if (r % 100 == 0 && mod[mod.Count - 1] == 100)
                {
                    return r;
                }
                else
                {
                    // The value is pulled down by a third of the first gap, then its last two
                    // digits move up to the next step. With {50,80,100} and 123, r=124, then
                    // 124-10=114, and 14 moves to 50, giving 150.
                    r = r - (mod[1] - mod[0]) / 3;
                }
                int modd = r % 100;
                for (int i = 0; i < mod.Count; i++)
                {
                    if (modd <= mod[i])
                    {
                        r += mod[i] - modd;
                        break;
                    }
                }
            }
            return r;
        }
        /// <summary>32位二进制转化16位二进制 </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string tran32to16(string s32)
        {
            string ss1 = "";
            int i = 0;
            char ss;
            for (i = 16; i < 32; i += 2)
            {
                // Each two-digit decimal pair plus 31 becomes one character, with the second half
                // of the 32 characters emitted first. The input needs at least 32 characters, all
                // digits.
                int s = int.Parse(s32.Substring(i, 2)) + 31;
                ss = (char)s;
                ss1 = ss1 + ss;
            }
            for (i = 0; i < 16; i += 2)
            {
                int s = int.Parse(s32.Substring(i, 2)) + 31;
                ss = (char)s;
                ss1 = ss1 + ss;
            }
            return ss1;
        }
        /// <summary>16位二进制转化32位二进制</summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string tran16to32(string s16)
        {
            string ss1 = "";
            int s = 0;
            for (int i = 8; i < 16; i++)
            {
                // Reverses tran32to16 by subtracting 31 per character and swapping the halves
                // back. A value below 10 is written as one digit, so the round trip restores the
                // string only when every pair is 10 or more.
                s = s16[i] - 31;
                ss1 = ss1 + s;
            }
            for (int i = 0; i < 8; i++)
            {
                s = s16[i] - 31;
                ss1 = ss1 + s;
            }
            return ss1;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public string jtxs(float zj , string bz)
        {
            string outs = "";
            Regex reg = new Regex(@"<(bt)>.+?bl=(.*?)/>.+?</\1>");
            // Walks each <bt>…bl=…/>…</bt> element in order and compares zj with the first digit
            // run inside it. For "<bt>h30 bl=A/>x</bt><bt>h60 bl=B/>y</bt>" and zj 45, only 60 is
            // larger, so "B" is returned. If nothing matches, "" is returned.
            Match m = reg.Match(bz);
            while (m.Success)
            {
                //判断值和文字高度
                if (zj < TextToInt(m.ToString()))
                {
                    //处理文字
                    Match tz = Regex.Match(m.ToString(), @"<(bt)>.+?bl=(.*?)/>.+?</\1>");
                    // Group 2 is the text between "bl=" and the next "/>".
                    outs = tz.Groups[2].ToString();
                    break;
                }
                m = m.NextMatch();
            }
            return outs;
        }
        /// <summary>返回到几栏位</summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string gjjbzh(string jb_zj)
        {
            string result = "";
            char jbw;
            jb_zj = jb_zj.Trim();
            if (jb_zj.Length <= 1)
            {
                return result;
            }
            if (Regex.IsMatch(jb_zj, "--"))
            {
                // The leading digit becomes a capital letter by adding 64, so "3--5" becomes
                // "C--5". The first character must be a digit.
                jbw = (char)(int.Parse(jb_zj.Substring(0, 1)) + 64);
                result = jbw.ToString() + jb_zj.Substring(1);
            }
            else if (Regex.IsMatch(jb_zj, "--"))
            {
                result = jb_zj.ToUpper();
            }

            return result;
        }
        /// <summary>返回到几号高度 规则 数字+汉字</summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string gjgg(string pj)
        {
            // Returns the first run of digits followed by ASCII letters, such as "12AB" from
            // "高12AB", or an empty string if there is none.
            string rexs = @"\d+([a-zA-Z]+)";
            return Regex.Match(pj,rexs).ToString();
        }
    }
}
