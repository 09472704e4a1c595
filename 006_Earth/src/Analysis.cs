/*
 * Parses a bracketed text format into value groups. Each "( ... )" group becomes a List<Object> of
 * numbers and strings, and that list goes to the PropertyValue through Add when its ")" is read.
 * The public Read walks the text through an LBuilder cursor, skipping spaces and line breaks and
 * tracking whether a group is open. Every other character starts a value, which the private Read
 * hands to ReadNumber, ReadString or ReadAlpha; each of these leaves the cursor just past what it
 * consumed. Groups cannot nest, and a value outside a group throws ArithmeticException.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Runtime.CompilerServices;

namespace Earth
{
    static class Analysis
    {
        #region 读取语句化的TXT文件
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Read(PropertyValue sett, string txt)
        {
            var t = new LBuilder(txt);
            List<Object> l = null;
            var isl = false;
            // GetChar yields '\0' past the end, which ends the loop, and only a group closed by
            // ')' ever reaches sett.
            while (t.GetChar() > '\0')
            {
                if (t.GetChar() == ' ' || t.GetChar() == '\r' || t.GetChar() == '\n')
                {
                    t.ReadChar();
                    continue;
                }
                else
                    if (t.GetChar() == '(')
                    {
                        // A second '(' before ')' is rejected, so groups never nest; the message
                        // carries the cursor position.
                        if (isl)
                            throw new ArithmeticException("错误的语法：\r\n检测到\"(\"，但未关闭“)”。" + t.Ptr);
                        isl = true;
                        t.ReadChar();
                        l = new List<Object>(3);
                        continue;
                    }
                    else
                        if (t.GetChar() == ')')
                        {
                            if (!isl)
                                throw new ArithmeticException("错误的语法：\r\n未检测到\"(\"，但关闭了“)”。" + t.Ptr);
                            isl = false;
                            t.ReadChar();
                            sett.Add(l);
                            l = null;
                            continue;
                        }
                // Anything else is a value; a word or number stops at a space, line break or
                // bracket, so the next pass sees the delimiter.
                Object v = Read(t);
                if (v != null)
                {
                    // l is null outside a group, so a value there throws.
                    if (l == null)
                        throw new ArithmeticException("错误的语法：" + t.Ptr);
                    l.Add(v);
                }
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static Object Read(LBuilder n)
        {
            var ch = n.GetChar();
            // A sign goes to ReadNumber, which falls back to ReadAlpha when no digit follows, so a
            // lone "-" or "+abc" is read as a word.
            if (Char.IsNumber(ch) || ch == '+' || ch == '-') return ReadNumber(n);
            if (ch == ' ') return null;
            if (ch == '"') return ReadString(n);
            return ReadAlpha(n);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static Object ReadNumber(LBuilder n)
        {
            // s is the integer part, s2 the fraction digits and w the number of fraction digits.
            // s2 is a double so that a long fraction, as in "0.666666666666667", does not wrap.
            int s = 0, w = 0;
            double s2 = 0;
            bool isdot = false, isf = false;
            if (n.GetChar() == '+' || n.GetChar() == '-')
            {
                if (n.GetChar() == '-') isf = true;
                // GetChar(1) peeks one past the sign without moving the cursor.
                if (Char.IsNumber(n.GetChar(1)))
                { n.ReadChar(); }
                else return ReadAlpha(n);
            }
            // Reading stops at the first character that is neither digit nor dot, so "12abc"
            // yields 12 and "abc" is read as the next value.
            for (; n.GetChar() > '\0' && (Char.IsNumber(n.GetChar()) || n.GetChar() == '.'); n.ReadChar())
            {
                if (n.GetChar() == '.')
                {
                    if (isdot) throw new ArithmeticException("错误的语法：\r\n在字符串" + n.Ptr);
                    isdot = true;
                    continue;
                }
                var v = n.GetChar() - '0';
                if (isdot) { s2 = s2 * 10 + v; w++; }
                else s = s * 10 + v;
            };
            // With no fraction digits the result is a boxed int, so "3" and "3." both give int 3;
            // otherwise the result is a double.
            if (w == 0)
                return !isf ? s : -s;
            else
            {
                // Example "-12.05": s=12, s2=5, w=2, so d = 12 + 5 × 10^-2 = 12.05, then negated
                // to -12.05.
                double d = s;
                double d2 = s2;
                d += d2 * Math.Pow(10, -w);
                if (isf) d = -d;
                return d;
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static Object ReadAlpha(LBuilder n)
        {
            // A word runs until a space, a line break, a bracket or the end of the text.
            var r = new StringBuilder(5);
            // The first character is taken whatever it is, so reading a word always advances the
            // cursor by at least one.
            r.Append(n.ReadChar());
            for (; n.GetChar() > '\0' && n.GetChar() != ' ' && n.GetChar() != '\r' && n.GetChar() != '\n' && n.GetChar() != '(' && n.GetChar() != ')'; )
                r.Append(n.ReadChar());
            var name = r.ToString();
            return name;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static Object ReadString(LBuilder n)
        {
            StringBuilder r = new StringBuilder(5);
            n.ReadChar();
            // The backslashes right before a quote have already been appended; they are halved.
            // An odd one left over escapes the quote and the string goes on, else the quote ends it.
            // Older files escaped a quote with one backslash only, which still reads the same.
            for (; n.GetChar() > '\0'; )
                if (n.GetChar() == '"')
                {
                    // m counts the trailing backslashes in r. Example: raw a\\\" gives m=3, two
                    // are removed leaving a\, m is odd, so the quote is kept and reading goes on;
                    // with a\\" m=2, one is removed and the string ends as a\.
                    var m = 0;
                    while (m < r.Length && r[r.Length - 1 - m] == '\\') m++;
                    r.Length -= (m + 1) / 2;
                    if (m % 2 == 0)
                        break;
                    r.Append(n.ReadChar());
                }
                else r.Append(n.ReadChar());
            // Reaching the end of the text without a closing quote throws; otherwise the closing
            // quote is consumed so the cursor sits after the string.
            if (n.GetChar() != '"') throw new ArithmeticException("错误的语法：\r\n字符串并没有结束。" + n.Ptr);
            n.ReadChar();
            return r.ToString();
        }
        #endregion
    }
}
