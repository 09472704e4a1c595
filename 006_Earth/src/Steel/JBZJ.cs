/*
 * Splits text such as "A20" into a leading non-digit part, converted to JB, and the rest,
 * converted to ZJ. It holds that pair with field-wise equality and string output, and writes and
 * reads it in a fixed order. Strings convert implicitly through NewJBZJ, while Extract parses on
 * request and can cut the parsed text out of its input.
 */
using System;
using System.Text.RegularExpressions;

namespace Earth.Steel
{
    public struct JBZJ
    {
        JB jb;
        ZJ zj;

        private static JBZJ NewJBZJ(string v)
        {

            // For null or whitespace input the result keeps JB set to (JB)1 and a default ZJ.
            JBZJ jbzj = new JBZJ();
            jbzj.JB = (JB)1;
            if (string.IsNullOrWhiteSpace(v)) return jbzj;


            // The jb group takes the longest run of non-digits from the start, and zj takes the
            // rest of that line, so "AB12" gives "AB" and "12".
            string ptn = @"(?<jb>[^\d]*)(?<zj>.*)";
            if (Regex.IsMatch(v, ptn))
            {
                Match m = Regex.Match(v, ptn);
                jbzj.jb = (JB)m.Groups["jb"].Value;
                jbzj.zj = (ZJ)m.Groups["zj"].Value;
            }
            return jbzj;
        }

        public JBZJ(JB j, ZJ z)
        {
            jb = j; zj = z;
        }

        public static JBZJ? Extract(ref string v, bool del = false)
        {
            // Unlike NewJBZJ, only null or empty input gives null, so whitespace-only text is
            // still parsed.
            if (string.IsNullOrEmpty(v)) return null;
            string ptn = @"(?<jb>[^\d]*)(?<zj>.*)";
            if (Regex.IsMatch(v, ptn))
            {
                Match m = Regex.Match(v, ptn);
                JBZJ r = new JBZJ();
                r.jb = (JB)m.Groups["jb"].Value;
                r.zj = (ZJ)m.Groups["zj"].Value;
                // With del set, the first match is removed from v, running from the start through
                // the end of that line.
                if (del) v = new Regex(ptn).Replace(v, "", 1);
                return r;
            }
            return null;
        }

        public static implicit operator JBZJ(string v) { return NewJBZJ(v); } 
        public JB JB { get { return jb; } set { jb = value; } }
        public ZJ ZJ { get { return zj; } set { zj = value; } }

        public string RepString { get { return jb.RepString + ZJ.ToString(); } }

        public override string ToString()
        {
            return jb.ToString() + ZJ.ToString();
        }

        public static bool operator ==(JBZJ j1, JBZJ j2)
        {
            return j1.jb == j2.jb && j1.zj == j2.zj;
        }
        public static bool operator !=(JBZJ j1, JBZJ j2)
        {
            return j1.jb != j2.jb || j1.zj != j2.zj;
        }

        public override bool Equals(object obj)
        {
            if (! (obj is JBZJ ))
                return false;
            JBZJ objj = (JBZJ)obj; ;
            return objj == this;
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        /// <summary>
        /// Only ZJ is tested, so JB has no effect on emptiness.
        /// </summary>
        public bool IsEmpty { get { return ZJ == 0f; } }

        public void Write(object f)
        {
            jb.Write(f);
            zj.Write(f);
        }
        /// <summary>
        /// Reads in the same order Write writes, JB first and then ZJ.
        /// </summary>
        public static JBZJ Read(object f)
        {
            JB jb = Earth.Steel.JB.Read(f);
            ZJ zj = Earth.Steel.ZJ.Read(f);
            return new JBZJ(jb, zj);
        }
    }


}
