/*
 * Parses numbers out of free text, converts between int and bool, pulls sizes and codes out of
 * strings with regular expressions, offsets a 2D point along an angle, and decodes a digit-pair
 * string. Several of the parsers return 0 or an empty string for null, empty or non-matching
 * input. Other inputs make them throw instead. Width_Height calls IsNumeric to turn the digits it
 * extracts into ints. No method keeps state, so they can be called in any order.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Security.Cryptography;
using System.Xml.Serialization;

namespace Publics
{
    public partial class Methods
    {
        /// <summary>
        /// 将数值字符串转换为int,非数值返回0
        /// </summary>
        /// <param name="str">待转换的字符串</param>
        /// <returns>int result</returns>
        /// <remarks>
        /// int IsNumeric(string str)
        /// </remarks>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int IsNumeric(string str)
        {
            int result;
            // Null or empty input gives 0 without touching the regex.
            if (str == null || str == "")
            {
                result = 0;
            }
            else if (!Regex.IsMatch(str, "^[-]*[0-9.]*$"))
            {
                // Any character other than '-', a digit or '.' gives 0; for example "12a" fails
                // here.
                result = 0;
            }
            else
            {
                // The second pattern needs a leading '-' or digit and allows at most one dot.
                // Strings such as "--5" or "1.2.3" pass the first check but fail this one, so the
                // match text is "" and TextToInt-style parsing below yields 0.
                str = Regex.Match(str, (@"^([-]|[0-9])[0-9]*(\.\w*)?$")).ToString();
                if (str.Contains("."))
                {
                    // Decimals are rounded up, not truncated: "12.3" gives 13 and "-2.5" gives -2;
                    // an unparsable float becomes 0 before rounding.
                    result = (int)Math.Ceiling(float.TryParse(str, out float f) ? f : 0);
                }
                else
                {
                    // A failed TryParse, for example on "" or an overflowing "99999999999", leaves
                    // result at 0.
                    int.TryParse(str, out result);
                }
            }
            return result;
        }

        /// <summary>
        /// 将int类型转换为bool类型
        /// </summary>
        /// <param name="num">待转的int类型</param>
        /// <remarks>
        /// bool IntToBool(int num) 
        /// </remarks>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool IntToBool(int num)
        {
            bool result;
            // Only exactly 1 maps to true; 2 or -1 give false.
            if (num == 1)
            {
                result = true;
            }
            else
            {
                result = false;

            }
            return result;
        }

        /// <summary>
        /// 将bool类型转换为int类型
        /// </summary>
        /// <param name="boo">待转的bool类型</param>
        /// <remarks>
        /// int BoolToInt(bool boo) 
        /// </remarks>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int BoolToInt(bool boo)
        {
            int result;
            if (boo == true)
            {
                result = 1;
            }
            else
            {
                result = 0;
            }
            return result;
        }


        /// <summary>
        /// 获取字符串括号中的数字,只有小括号
        /// </summary>
        /// <param name="str">字符串</param>
        /// <returns>int result</returns>
        /// <remarks>
        /// int getBetweenParenthesesNum(string str)
        /// </remarks>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int GetBetweenParenthesesNum(string str)
        {
            // The lookarounds exclude the brackets, and the greedy .* spans from the first '(' to
            // the last ')'. "a(3)b(4)" captures "3)b(4".
            Regex reg = new Regex(@"(?<=\().*(?=\))");

            // int.Parse throws FormatException when the capture is not an integer, including the
            // empty capture when no bracket pair exists.
            return (int.Parse((reg.Match(str)).ToString()));

        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public string GetText(string str)
        {
            string result = "";

            // The lookahead makes each run give up the character directly before a ')'. "ab(12)"
            // therefore yields "ab1".
            Regex regex = new Regex("[A-Za-z0-9_\\+-]*(?!\\))");
            for (Match m1 = regex.Match(str); m1.Success; m1 = m1.NextMatch())
            {
                result = result + m1.ToString();
            }
            return result;
        }

        /// <summary>
        /// 将Text转为float
        /// </summary>
        /// <param name="str">要转换的字符串</param>
        /// <returns>float result</returns>
        /// <remarks>
        /// float TextToNum(string str)
        /// </remarks>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public float TextToNum(string str)
        {
            float result;
            // The first run of digits, signs, dots and 'E' is taken, so "abc12.5kg" gives 12.5.
            // float.Parse uses the current culture and throws on runs like "E" or "-".
            if (str != null && str != "" && Regex.IsMatch(str, @"[-+0-9\.0-9E\-+]+"))
            {
                Match m = Regex.Match(str, @"[-+0-9\.0-9E\-+]+");
                result = float.Parse(m.Value);
            }
            else
            {
                result = 0.0f;
            }
            return result;
        }

        /// <summary>
        /// 将Text转为int
        /// </summary>
        /// <param name="str">要转换的字符串</param>
        /// <returns>int result</returns>
        /// <remarks>
        /// int TextToint(string str)
        /// </remarks>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int TextToInt(string str)
        {
            int result;
            if (str == null)
            {

                result = 0;
            }
            else
            {
                // A match starts at a printable ASCII character that is neither a letter nor '='
                // and runs to the last digit. "w=42 mm" gives 42. A lone "7" gives 0, because a
                // digit is needed after that first character. "3 to 5" matches whole and int.Parse
                // throws.
                if (str != "" && Regex.IsMatch(str, @"((?=[\x21-\x7e]+)[^A-Za-z=])+.*[0-9]"))
                {
                    Match m = Regex.Match(str, @"((?=[\x21-\x7e]+)[^A-Za-z=])+.*[0-9]");
                    result = int.Parse(m.Value);
                }
                else
                {
                    result = 0;
                }
            }
            return result;

        }

        /// <summary>
        /// 分开文本内容.
        /// </summary>
        /// <param name="str">文本</param>
        /// <param name="sign">标志</param>
        /// <param name="sequence">要返回的序列</param>
        /// <returns></returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string TextSplit(string str, string sign, int sequence)
        {
            string result;
            if (!string.IsNullOrEmpty(str))
            {
                // Each character of sign is a separate separator, so sign ",;" splits "a,b;c" into
                // a, b and c. Only sequence 0 or 1 can return text; any other value gives "".
                string[] strs = str.Split(sign.ToCharArray());
                if (sequence == 0)
                {
                    result = strs[0];
                }
                else if (sequence == 1 && strs.Length > 1)
                {
                    result = strs[1];
                }
                else
                {
                    result = "";
                }
            }
            else
            {
                result = "";
            }
            return result;
        }

        /// <summary>
        /// 获取区域窗体宽度高度
        /// </summary>
        /// <param name="str">字符串</param>
        /// <returns>int[] result int[0]=width,int[1]=height</returns>
        /// <remarks>
        /// int[] Width_Height(string str)
        /// </remarks>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int[] Width_Height(string str)
        {
            int[] result = new int[2];
            string matchConditionStr;

            // The longer "type size" marker is checked first so that the plain "size" lookbehind
            // is used only when it is absent.
            if (str.IndexOf(@"type size") != -1)
            {
                matchConditionStr = @"(?<=type size)[^x]*";
            }
            else
            {
                matchConditionStr = @"(?<=size)[^x]*";
            }

            // Each match runs from just after a marker up to the next 'x'.
            Match matchType = Regex.Match(str, matchConditionStr);

            result[0] = IsNumeric(Regex.Match(matchType.ToString(), "[0-9.]+").ToString());
            // NextMatch needs a second occurrence of the marker. "size 120x40 size 60x30" gives
            // [120, 60], while a single marker leaves the height 0. IsNumeric rounds "12.5" up to
            // 13.
            result[1] = IsNumeric(Regex.Match(matchType.NextMatch().ToString(), "[0-9.]+").ToString());

            return result;
        }


        /// <summary>
        /// 点平移
        /// </summary>
        /// <param name="point1">原始点(0,0)</param>
        /// <param name="r">平移方向(电子数据正方向为x正方向，逆时针方向偏30度)</param>
        /// <param name="up_l">上平移量mm</param>
        /// <param name="left_l">左平移量mm</param>
        /// <returns>double[] result  result[0]x result[1]y result[2]z</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public double[] CalTranslatedPoint(double[] point1, double r, double up_l, double left_l)
        {
            double[] result = new double[3];

            // The special angles are found by exact double equality, so a value only near PI/2
            // falls through to the general formulas. result[2] is never assigned and stays 0.
            if (r == Math.PI / 2)
            {
                result[0] = point1[0] + up_l;
                result[1] = point1[1] + left_l;
            }
            else if (3 * Math.PI / 2 == r) 
            {
                result[0] = point1[0] - up_l;
                result[1] = point1[1] - left_l;
            }
            else
            {
                // Angles in [PI, 2PI) are folded back by PI, so r and r + PI give the same point.
                // For r = 0 the result is (x - up_l, y - left_l).
                if (r >= Math.PI)
                {
                    r = r - Math.PI;
                }

                if (r < Math.PI / 2)
                {
                    result[0] = point1[0] - up_l * Math.Cos(r) - left_l * Math.Sin(r);
                    result[1] = point1[1] + up_l * Math.Sin(r) - left_l * Math.Cos(r);
                }
                else
                {
                    // Mirroring to PI - r keeps the sine and cosine on an angle below PI/2; r =
                    // 2PI/3 becomes PI/3, and the signs above change to match.
                    r = Math.PI - r;
                    result[0] = point1[0] + up_l * Math.Cos(r) - left_l * Math.Sin(r);
                    result[1] = point1[1] + up_l * Math.Sin(r) + left_l * Math.Cos(r);
                }
            }

            return result;
        }

        //头32转16函数
        /// <summary>
        /// 将32位数字编码串还原为16位字符串
        /// </summary>
        /// <param name="s32">32位数字编码串</param>
        /// <returns>result</returns>
        /// <remarks>
        ///  string tran32to16(string s32)
        /// </remarks>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string tran32to16(string s32)
        {
            string s6 = "";
            char s1;
            // The input needs at least 32 characters, read as 16 two-digit decimal pairs. Each
            // pair plus 31 becomes one character, so "34" becomes 'A'. The second half is decoded
            // first, then the first half.
            for (int i = 16; i < 32; i += 2)
            {
                s1 = (char)(int.Parse(s32.Substring(i, 2)) + 31);
                s6 = s6 + s1;
            }
            for (int i = 0; i < 16; i += 2)
            {
                s1 = (char)(int.Parse(s32.Substring(i, 2)) + 31);
                s6 = s6 + s1;
            }
            return s6;
        }

        /// <summary>
        /// string专家算法1
        /// </summary>
        /// <param name="pj">txt信息</param>
        /// <returns>result</returns>
        /// <remarks>
        ///  string ExtractFirstMatch(string pj)
        /// </remarks>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string ExtractFirstMatch(string pj)
        {

            string result;
            // The lookahead leaves [^\(]* facing a '(' it cannot consume, so any '(' not directly
            // after ')' yields an empty match. "abc(1)" returns "", while text with no such '(' is
            // returned unchanged.
            string pattern = @"(?=\()[^\(]*(?<!\))";

            if (Regex.IsMatch(pj, pattern))
            {
                Match match1 = Regex.Match(pj, pattern);
                result = match1.ToString();
            }
            else
            {
                result = pj;
            }
            return result;
        }

        /// <summary>
        /// string专家算法2
        /// </summary>
        /// <param name="pj">txt信息</param>
        /// <returns>result</returns>
        /// <remarks>
        ///  string ExtractSecondMatch(string pj)
        /// </remarks>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string ExtractSecondMatch(string pj)
        {
            string result;
            // The lookahead and ^ together require the text to start with a lowercase letter, two
            // or three digits and '_'. The leading run of letters, digits, '_', '+' and '-' is
            // returned, so "a12_B-3 rest" gives "a12_B-3"; anything else gives "".
            string pattern = @"(?=[a-z][0-9]{2,3}_[A-Za-z0-9_\+-]*)^[A-Za-z0-9_\+-]*";

            if (Regex.IsMatch(pj, pattern))
            {
                Match match1 = Regex.Match(pj, pattern);
                result = match1.Groups[0].ToString();
            }
            else
            {
                result = "";
            }
            return result;
        }
    }
}
