/*
 * Parses and holds a JB prefix with one or two ZJ values, written as "A10" or "A10x20", where the
 * part after the first x becomes the second value. It mirrors JBZJ: implicit string conversion
 * through NewJBZJ, Extract for optional parsing, field-wise equality, and binary write and read of
 * its three fields in a fixed order. A zero second value means there is no second value. The
 * two-argument constructor sets it to zero, and the string forms then leave out the x part.
 */
using System.Text.RegularExpressions;

namespace Earth.Steel
{
    public struct JBZJ2
    {
        JB jb;
        ZJ zj1; ZJ zj2;

        private static JBZJ2 NewJBZJ(string v)
        {

            JBZJ2 jbzj = new JBZJ2();
            jbzj.JB = (JB)1;
            if (string.IsNullOrWhiteSpace(v)) return jbzj;


            // The pattern is anchored at both ends, and zj1 is lazy but needs at least one
            // character. So "A10x20x3" gives zj1 "10" and zj2 "20x3", and the all-letter "AB"
            // gives jb "A" and zj1 "B".
            string ptn = @"^(?<jb>[^\d]*)(?<zj1>.+?)(x(?<zj2>.*))?$";
            if (Regex.IsMatch(v, ptn))
            {
                Match m = Regex.Match(v, ptn);
                jbzj.jb = (JB)m.Groups["jb"].Value;
                jbzj.zj1 = (ZJ)m.Groups["zj1"].Value;
                // When there is no x part, zj2 keeps its default value.
                if (m.Groups["zj2"].Value != "") jbzj.zj2 = (ZJ)m.Groups["zj2"].Value;
            }
            return jbzj;
        }

        public JBZJ2(JB j, ZJ z1)
        {
            jb = j; zj1 = z1; zj2 = (ZJ)0;
        }
        public JBZJ2(JB j, ZJ z1, ZJ z2)
        {
            jb = j; zj1 = z1; zj2 = z2;
        }

        public static JBZJ2? Extract(ref string v, bool del = false)
        {
            if (string.IsNullOrEmpty(v)) return null;
            string ptn = @"^(?<jb>[^\d]*)(?<zj1>.+?)(x(?<zj2>.*))?$";
            if (Regex.IsMatch(v, ptn))
            {
                Match m = Regex.Match(v, ptn);
                JB jb = (JB)m.Groups["jb"].Value;
                ZJ zj1 = (ZJ)m.Groups["zj1"].Value;
                if (m.Groups["zj2"].Value != "")
                {
                    ZJ zj2 = (ZJ)m.Groups["zj2"].Value;
                    return new JBZJ2(jb, zj1, zj2);
                }
                else return new JBZJ2(jb, zj1);
            }
            return null;
        }

        public static implicit operator JBZJ2(string v) { return NewJBZJ(v); } 
        public JB JB { get { return jb; } set { jb = value; } }
        public ZJ ZJ1 { get { return zj1; } set { zj1 = value; } }
        public ZJ ZJ2 { get { return zj2; } set { zj2 = value; } }
        public string RepString
        {
            get
            {
                // Both values zero gives an empty string even when JB is set, and with only zj2
                // zero the x part is dropped, e.g. "A10".
                if (zj1 == 0 && zj2 == 0) return "";
                if (zj2 == 0) return jb.RepString + zj1.ToString();
                return jb.RepString + zj1.ToString() +"x"+ zj2.ToString();
            }
        }

        public override string ToString()
        {
            if (zj1 == 0 && zj2 == 0) return "";
            if (zj2 == 0) return jb.ToString() + zj1.ToString();
            return jb.ToString() + zj1.ToString() + "x" + zj2.ToString();
        }

        public static bool operator ==(JBZJ2 j1, JBZJ2 j2)
        {
            return j1.jb == j2.jb && j1.zj1 == j2.zj1 && j1.zj2 == j2.zj2;
        }
        public static bool operator !=(JBZJ2 j1, JBZJ2 j2)
        {
            return j1.jb != j2.jb || j1.zj1 != j2.zj1 || j1.zj2 !=j2.zj2;
        }

        public override bool Equals(object obj)
        {
            if (!(obj is JBZJ2))
                return false;
            JBZJ2 objj = (JBZJ2)obj; ;
            return objj == this;
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        /// <summary>
        /// Only zj1 is checked, so a zero zj1 counts as empty even when zj2 is non-zero.
        /// </summary>
        public bool IsEmpty { get { return zj1 == 0; } }

        public void Write(object f)
        {
            jb.Write(f);
            zj1.Write(f);
            zj2.Write(f);
        }
        /// <summary>
        /// Field order matches Write, and zj2 is always read, even when it was written as zero.
        /// </summary>
        public static JBZJ2 Read(object f)
        {
            JB jb = Earth.Steel.JB.Read(f);
            ZJ zj1 = ZJ.Read(f);
            ZJ zj2 = ZJ.Read(f);
            return new JBZJ2(jb, zj1, zj2);
        }
    }

}
