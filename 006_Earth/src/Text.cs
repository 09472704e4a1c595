/*
 * Text helpers for reading numbers out of strings and for formatting them. They provide a Visual
 * Basic Val wrapper, a cursor-based integer reader, regex extractors that gather every match by
 * repeatedly matching and removing the first one, a single-character replace, and a formatter that
 * inserts a decimal point into a digit string.
 */
using System;
using System.Text;
using System.Text.RegularExpressions;
using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace Earth
{
    public static class Text
    {
        #region 匹配文本值

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static double Val(this string v)
        {
            // Val reads the leading number, skipping spaces, and ignores the rest, returning 0
            // when there is none; for example, "12abc" gives 12.
            return Microsoft.VisualBasic.Conversion.Val(v);
        }

        #region Int匹配
        /// <summary>
        /// 从文本的前面读出整数(多个整数时，多次调用该方法)
        /// </summary>
        /// <param name="txt">文本</param>
        /// <param name="i">指针位置，ref模式，匹配后指针将变化</param>
        /// <returns>整数</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int? ReadInt(string txt, ref int i)
        {
            bool isf = false;
            // w stays -1 until a digit is read, which tells "no digits" apart from 0.
            var w = -1;
            while (i < txt.Length)
            {
                if (txt[i] != ' ') break;
                i++;
            };
            if (i == txt.Length) return null;
            if (txt[i] == '-' || txt[i] == '+')
            {
                isf = txt[i] == '-';
                i++;
            }
            for (; i < txt.Length; i++)
            {
                var c = txt[i];
                if (c >= '0' && c <= '9')
                {
                    var v = c - '0';
                    w = w >= 0 ? w * 10 + v : v;
                }
                else
                    break;
            }
            // Example "  -34x" from i=0: spaces are skipped, the sign is read, w becomes 34 and i
            // stops at 'x' (index 5), so the result is -34. A sign with no digits still returns
            // null, but i has already moved past the sign.
            return w < 0 ? (int?)null : (!isf ? w : -w);
        }
        #endregion Int匹配

        #region 正则匹配

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static GroupCollection GetGroups(ref string v, string num, bool del = false)
        {
            if (v == null || v.Length == 0) return null;
            // With del set, the first match is removed from the caller's string, so repeated calls
            // walk through the matches.
            if (Regex.IsMatch(v, num))
            {
                var r = Regex.Match(v, num);
                if (del)
                    v = new Regex(num).Replace(v, "", 1);
                return r.Groups;
            }
            return null;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int[] GetAllUint(string v)
        {
            if (v == null || v.Length == 0) return null;
            List<int> l = new List<int>(5);
            // The removal pattern allows a second dotted part, so "1.2.3" yields only 1 and is
            // removed whole; "L=12.5,3" gives 12 then 3, with the fraction cut off by the int
            // cast.
            for (; Regex.IsMatch(v, @"\d+\.?\d*"); v = new Regex(@"\d+\.?\d*\.?\d*").Replace(v, "", 1))
            {
                Match n = Regex.Match(v, @"\d+\.?\d*");
                l.Add((int)n.Value.Val());
            }
            if (l.Count == 0) return null;
            return l.ToArray();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int[] GetAllInt(string v)
        {
            if (v == null || v.Length == 0) return null;
            List<int> l = new List<int>(5);
            // Only numbers right after a minus sign are collected: "a-5 b7 -12" gives -5 and -12,
            // and 7 is skipped.
            for (; Regex.IsMatch(v, @"-\d+"); v = new Regex(@"-\d+").Replace(v, "", 1))
            {
                Match n = Regex.Match(v, @"-\d+");
                l.Add((int)n.Value.Val());
            }
            if (l.Count == 0) return null;
            return l.ToArray();
        }

        #endregion 正则匹配

        #endregion 匹配文本值

        #region 返回文本值
        /// <summary>
        /// 替换字符串的一个字符为单个字符值，当字符串为null或""或索引不正确，返回原字符串
        /// </summary>
        /// <param name="txt">原字符串</param>
        /// <param name="i">字符索引</param>
        /// <param name="v">字符值</param>
        /// <returns>目前字符串</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string Replace(string txt, int i, char v)
        {
            if (txt == null || txt.Length == 0 || i >= txt.Length || i < 0) return txt;
            StringBuilder t = new StringBuilder(txt);
            t[i] = v;
            return t.ToString();
        }
        #endregion 返回文本值

        #region 文本转换
        /// <summary>
        /// 将一段数字转换为机械工程图纸中的单位数字文本
        /// </summary>
        /// <param name="v">数字文本字符串</param>
        /// <param name="un">要保留在最小位数后面的数量(小数点不算位数)</param>
        /// <returns>单位数字文本字符串</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string ToUnitString(this string v, int un)
        {
            if (un == 0 || v == "" || v == "0") return v;
            // r needs room for every digit plus the point, and for a leading "0." with padding
            // zeros when v is shorter than un.
            int k = un + 2;
            if (k <= v.Length) k = v.Length + 1;
            char[] r = new char[k];
            int o = 0;
            for (; o < v.Length - un; o++)
                r[o] = v[o];
            // When there are no digits before the point, a leading 0 is added.
            if (o == 0) { r[0] = '0'; o = 1; }
            // un now marks the end of the integer part, so when every fraction digit is zero the
            // point is cut off too.
            un = o;
            r[o++] = '.';
            // Zeros fill the gap when v has fewer digits than un.
            for (int i = o; i < k - v.Length; i++)
                r[o++] = '0';
            for (int i = v.Length - (k - o); i < v.Length; i++)
            {
                r[o++] = v[i];
                if (v[i] != '0')
                    un = o;
            }
            // Examples with un=2: "12345" gives "123.45", "1250" gives "12.5" and "1200" gives
            // "12"; "5" with un=3 gives "0.005".
            return new string(r, 0, un);
        }

        #endregion 文本转换
    }
}
