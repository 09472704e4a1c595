/*
 * Holds a value clamped to 1..4 that converts to and from the letters A to D, ints, and a single
 * substitute character from 0x82 to 0x85. Static helpers translate whole strings between those
 * letters and the substitute characters. ToABC also maps several escaped or alternative codes back
 * to A to D. Write and Read move the byte through any object that exposes WriteByte and ReadByte,
 * using late binding.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Text;

namespace Earth.Steel
{
    public struct JB
    {
        private byte V;

        private JB(byte v)
        {
            // Out-of-range bytes are clamped, so 0 becomes 1 and 9 becomes 4; only default(JB) can
            // hold 0.
            if (v < 1) v = 1;
            else if (v > 4) v = 4;
            V = v;
        }

        private static JB NewJB(string v)
        {
            byte vv = 1;
            if (string.IsNullOrWhiteSpace(v)) return new JB(vv);
            // Only the first non-blank character matters, so "b2" gives 2; unknown letters and
            // blank input give 1.
            v = v.TrimStart();
            switch (v[0])
            {
                case 'A':
                case 'a': vv = 1; break;
                case 'B':
                case 'b': vv = 2; break;
                case 'C':
                case 'c': vv = 3; break;
                case 'D':
                case 'd': vv = 4; break;
                default: vv = 1; break;
            }
            return new JB(vv);
        }

        public static implicit operator JB(string v)
        {
            return NewJB(v);
        }

        public static implicit operator string(JB v)
        {
            return v.ToString();
        }

        public static implicit operator JB(int v)
        {
            // The cast keeps only the low byte before clamping, e.g. 258 gives 2 (B) and -1 gives
            // 255, which clamps to 4 (D).
            return new JB((byte)v);
        }

        public static implicit operator int(JB v)
        {
            return v.V;
        }

        public override string ToString()
        {
            // '@' + 1 is 'A', so 1..4 print as A..D; default(JB) prints '@'.
            return new string((char)('@' + V), 1);
        }

        public string RepString
        {
            get
            {
                // Gives 0x82..0x85 for 1..4, the same characters Replace produces from A..D.
                return new string((char)(0x81 + V), 1);
            }
        }

        public static bool operator ==(JB j1, JB j2)
        {
            return j1.V == j2.V;
        }

        public static bool operator !=(JB j1, JB j2)
        {
            return j1.V != j2.V;
        }

        public override bool Equals(object obj)
        {
            if (!(obj is JB)) return false;
            JB on = (JB)obj;
            return on == this;
        }

        public override int GetHashCode()
        {
            return V.GetHashCode();
        }

        public static string Replace(string s, bool isABC = true)
        {
            if (string.IsNullOrEmpty(s)) return s;
            char[] ss = new char[s.Length];
            for (int i = 0; i < s.Length; ++i)
            {
                // With isABC, A-D and a-d become 0x82-0x85. Without it, 0x82-0x85 become uppercase
                // A-D. Every other character is copied unchanged.
                if (isABC && s[i] > '@' && s[i] < 'E')
                {
                    ss[i] = (char)(0x82 + (s[i] - 'A'));
                }
                else if (isABC && s[i] > '`' && s[i] < 'e')
                {
                    ss[i] = (char)(0x82 + (s[i] - 'a'));
                }
                else if (!isABC && s[i] > 0x81 && s[i] < 0x86)
                {
                    ss[i] = (char)('A' + (s[i] - 0x82));
                }
                else
                {
                    ss[i] = s[i];
                }
            }
            return new string(ss);
        }

        public bool isZero
        {
            // True only for default(JB), since every constructor path clamps the value to at least
            // 1.
            get { return V == 0; }
        }

        public void Write(object f)
        {
            NewLateBinding.LateCall(f, null, "WriteByte", new object[] { V }, null, null, null, true);
        }

        public static JB Read(object f)
        {
            // Goes through the same clamping constructor, so a stored 0 or 7 reads back as 1 or 4.
            byte v = Conversions.ToByte(NewLateBinding.LateGet(f, null, "ReadByte", new object[0], null, null, null));
            return new JB(v);
        }

        private static bool isNum(char c)
        {
            return c >= '0' && c <= '9';
        }

        private static char ToChar(char c1, char c2, char c3)
        {
            // Builds a char from three decimal digits, e.g. '1','3','2' gives char 132 (0x84).
            int t = c1 - '0';
            t = t * 10 + (c2 - '0');
            t = t * 10 + (c3 - '0');
            return (char)t;
        }

        public static string ToABC(string s)
        {
            if (string.IsNullOrEmpty(s)) return s;
            StringBuilder sb = new StringBuilder(s.Length);
            char c = '\0';
            for (int i = 0; i < s.Length; ++i)
            {
                c = s[i];
                // The bound guarantees that s[i+4] exists. "%%132" is read as char 132, which the
                // switch turns into 'C'.
                if (c == '%' && i < s.Length - 4)
                {
                    if (s[i + 1] == '%' && isNum(s[i + 2]) && isNum(s[i + 3]) && isNum(s[i + 4]))
                    {
                        c = ToChar(s[i + 2], s[i + 3], s[i + 4]);
                        i = i + 4;
                    }
                }
                else if (c == '\\' && i < s.Length - 6)
                {
                    if (s[i + 1] == 'U' && s[i + 2] == '+' && s[i + 3] == '0' && s[i + 4] == '1' && s[i + 5] == '0' && isNum(s[i + 6]))
                    {
                        // The last digit is lowered by 4, so "\U+0106" yields 132, i.e. 'C'. The
                        // escape is consumed only when the full pattern matches; otherwise the
                        // backslash is kept.
                        c = ToChar('1', '3', (char)(s[i + 6] - 4));
                        i = i + 6;
                    }
                }
                // Each of 0x82..0x85, 0x104..0x107 and 0xE000..0xE003 maps to A..D in order,
                // 0xE532 also maps to C, and everything else is appended unchanged.
                switch (c)
                {
                    case (char)0x82:
                    case (char)0x104:
                    case (char)0xe000:
                        sb.Append('A');
                        break;
                    case (char)0x83:
                    case (char)0x105:
                    case (char)0xe001:
                        sb.Append('B');
                        break;
                    case (char)0x84:
                    case (char)0x106:
                    case (char)0xe002:
                    case (char)0xe532:
                        sb.Append('C');
                        break;
                    case (char)0x85:
                    case (char)0x107:
                    case (char)0xe003:
                        sb.Append('D');
                        break;
                    default:
                        sb.Append(c);
                        break;
                }
            }
            return sb.ToString();
        }
    }
}
