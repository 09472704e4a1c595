/*
 * Holds one or two integer lengths, where a single length is stored as LEN1 with LEN2 zero. Text
 * such as "300x200" or "300×200" converts implicitly, and Extract also supports a unit-scaled
 * pattern with the second value in brackets. Arithmetic treats a single length as the same value
 * on both sides and collapses equal sides back to one, while ToString prints one number or "a×b".
 * Write and Read pass both ints, LEN1 then LEN2, through late-bound WriteInt32 and ReadInt32 calls
 * on whatever object is given.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Earth.Steel
{
    public struct LENGTH
    {
        public static LENGTH ZERO = new LENGTH();
        int LEN1;//长度指标1，（边1）
        int LEN2;//长度指标2，（边2）
        public LENGTH(int v1, int v2)
        {
            LEN1 = v1; LEN2 = v2;
        }
        private LENGTH(int v) { LEN1 = v; LEN2 = 0; }
        /// <summary>
        /// Fractions are truncated by the int cast, so 2.9 becomes 2.
        /// </summary>
        private LENGTH(double v) { LEN1 = (int)v; LEN2 = 0; }
        private LENGTH(string v)
        {
            LEN1 = 0; LEN2 = 0;
            // Splits at the first x or ×, and each side goes through Conversion.Val, which reads
            // the leading number. The int cast then truncates, so "300x12.7" gives (300, 12).
            string ptn = @"(?<n1>[^x×]*)([x×](?<n2>.*))?";
            if (Regex.IsMatch(v, ptn))
            {
                Match m = Regex.Match(v, ptn);
                LEN1 = (int)Conversion.Val(m.Groups["n1"].Value);
                LEN2 = (int)Conversion.Val(m.Groups["n2"].Value);
            }

        }

        public static LENGTH Extract(ref string v, int unit = 0,  bool del=false)
        {
            if (string.IsNullOrEmpty(v)) return new LENGTH(0);
            LENGTH l;
            // In this branch v is left unchanged whatever del is.
            if (unit == 0)
            {
                l = new LENGTH(v);
                if (l.isZero) return new LENGTH(0); else return l;
            }
            // n1 takes the leading run of digits, dots and the few listed characters, and n2 is
            // the text inside a following bracket pair or before a closing bracket.
            string ptn = @"(?<n1>[0-9.\\空白（）@]*)(((?<open1>[(])(?<n2>(?<inner1>([(][空白]*[)])|[^()])*)(?<close1>[)]))|(?<n2>(?<inner2>([(][空白]*[)])|[^()])*)(?<close2>[)（）]))?.*?";
            var m = Text.GetGroups(ref v, ptn,del);
            if (m == null) return new LENGTH(0);
            double d0=  Text.Val(m["n1"].Value);
            double d1 = Text.Val(m["n2"].Value);
            // Values are scaled by unit*10 and rounded with Math.Round's default half-to-even
            // rule. For example, 1.5 with unit 2 gives 30, and 0.25 with unit 1 gives round(2.5) =
            // 2.
            double m1 = unit * 10;
            int n1 = (int)Math.Round(d0 * m1);
            int n2 = (int)Math.Round(d1 * m1);
            LENGTH l2 = new LENGTH( n1,n2); 
            return l2;
        }

        /// <summary>
        /// 二个长度简单修访问器
        /// </summary>
        public int this[int i] { get { return i == 0 ? LEN1 : LEN2; } set { if (i == 0) LEN1 = value; else LEN2 = value; if (LEN1 == LEN2) LEN2 = 0; if (LEN2 > 0 && LEN1 == 0) { LEN1 = LEN2; LEN2 = 0; } } }
        public int Max { get { return Math.Max(LEN1, LEN2); } }
        /// <summary>
        /// When one side is zero the other is returned, so (300,0) gives 300 and (300,200) gives
        /// 200.
        /// </summary>
        public int Min { get { return LEN1 == 0 || LEN2 == 0 ? Max : Math.Min(LEN1, LEN2); } }
        public bool isZero { get { return LEN1 == 0 && LEN2 == 0; } }
        public bool isOne { get { return LEN1 == LEN2 || LEN1 == 0 || LEN2 == 0; } }

        public override string ToString()
        {
            // Negative sides print as zero, and equal sides print once, e.g. (300,300) gives "300"
            // and (300,200) gives "300×200".
            int n1 = LEN1 >= 0 ? LEN1 : 0;
            int n2 = LEN2 >= 0 ? LEN2 : 0;
            if (n1 == 0 && n2 == 0) return "";
            if (n1 == n2 || n2 == 0) return n1.ToString();
            if (n1 == 0) return n2.ToString(); ;
            return n1.ToString() + "×" + n2.ToString();
        }

        public string ToString(int unit)
        {
            int n1 = LEN1 >= 0 ? LEN1 : 0;
            int n2 = LEN2 >= 0 ? LEN2 : 0;
            if (n1 == 0 && n2 == 0) return "";
            if (n1 == n2 || n2 == 0) return n1.ToString().ToUnitString( unit);
            if (n1 == 0) return n2.ToString().ToUnitString( unit); ;
            return n1.ToString().ToUnitString( unit) + "×" + n2.ToString().ToUnitString( unit);
        }
        public static implicit operator LENGTH(string v) { return new LENGTH(v); }
        public static implicit operator string(LENGTH v) { return v.ToString(); } 

        public static explicit operator LENGTH(int v) { return new LENGTH(v); }
        /// <summary>
        /// Only LEN1 is returned, and the second side is dropped.
        /// </summary>
        public static explicit operator int(LENGTH v) { return v.LEN1; } 

        public static explicit operator LENGTH(double v) { return new LENGTH(v); }
        public static explicit operator double(LENGTH v) { return v.LEN1; }

        public static bool operator ==(LENGTH j1, LENGTH j2) { return j1.LEN1 == j2.LEN1 && j1.LEN2 == j2.LEN2; }
        public static bool operator !=(LENGTH j1, LENGTH j2) { return j1.LEN1 != j2.LEN1 || j1.LEN2 != j2.LEN2; }
        public override bool Equals(object obj)
        {
            if (!(obj is LENGTH))
                return false;
            LENGTH objj = (LENGTH)obj; ;
            return objj == this;
        }
        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        public static LENGTH operator +(Earth.Steel.LENGTH a, Earth.Steel.LENGTH b)
        {
            // A zero side first takes the other side's value, so (300,0)+(100,200) works as
            // (300,300)+(100,200) and gives (400,500). Likewise (300,0)+(100,0) gives 400 on both
            // sides, stored as (400,0).
            int a1 = a.LEN1 != 0 ? a.LEN1 : a.LEN2;
            int a2 = a.LEN2 != 0 ? a.LEN2 : a.LEN1;
            int b1 = b.LEN1 != 0 ? b.LEN1 : b.LEN2;
            int b2 = b.LEN2 != 0 ? b.LEN2 : b.LEN1;
            a1 += b1; a2 += b2;
            if (a1 == a2) a2 = 0;
            return new Earth.Steel.LENGTH(a1, a2);

        }
        public static LENGTH operator -(Earth.Steel.LENGTH a, Earth.Steel.LENGTH b)
        {
            int a1 = a.LEN1 != 0 ? a.LEN1 : a.LEN2;
            int a2 = a.LEN2 != 0 ? a.LEN2 : a.LEN1;
            int b1 = b.LEN1 != 0 ? b.LEN1 : b.LEN2;
            int b2 = b.LEN2 != 0 ? b.LEN2 : b.LEN1;
            // Sides may become negative here, and ToString treats negative sides as zero.
            a1 -= b1; a2 -= b2;
            if (a1 == a2) a2 = 0;
            return new Earth.Steel.LENGTH(a1, a2);

        }
        public static LENGTH operator +(Earth.Steel.LENGTH a, int b) { return a + (LENGTH)b; }
        public static LENGTH operator -(Earth.Steel.LENGTH a, int b) { return a - (LENGTH)b; }

        /// <summary>
        /// Each side is scaled separately and truncated toward zero, so (300,200)/4 gives (75,50)
        /// and (5,0)*0.5 gives (2,0). Unlike + and -, equal sides are not collapsed, so (4,5)/2
        /// stays (2,2).
        /// </summary>
        public static LENGTH operator *(Earth.Steel.LENGTH a, double b) { return new LENGTH((int)(a.LEN1 * b), (int)(a.LEN2 * b)); }
        public static LENGTH operator /(Earth.Steel.LENGTH a, double b) { return new LENGTH((int)(a.LEN1 / b), (int)(a.LEN2 / b)); }

        public void Write(object f)
        {
            NewLateBinding.LateCall(f, null, "WriteInt32", new object[] { LEN1 }, null, null, null, true);
            NewLateBinding.LateCall(f, null, "WriteInt32", new object[] { LEN2 }, null, null, null, true);
        }
        public static LENGTH Read(object f)
        {
            // Reads in the order Write writes, LEN1 then LEN2, and each late-bound result is
            // converted with Conversions.ToInteger.
            int l1 = Conversions.ToInteger(NewLateBinding.LateCall(f, null, "ReadInt32", null, null, null, null, false));
            int l2 = Conversions.ToInteger(NewLateBinding.LateCall(f, null, "ReadInt32", null, null, null, null, false));
            return new LENGTH(l1, l2);
        }
    }


}
