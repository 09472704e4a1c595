/*
 * Pulls numbers and text pieces out of strings with regular expressions, and computes a count from
 * a length and two spacings. Each method is independent and keeps no shared state, so calls may
 * come in any order. Text goes through the class's IsNumeric, TextToNum and ParseInt2 helpers to
 * become numbers. Some methods return the first match's text or a number parsed from it. Others
 * add up values over every match or write results into the caller's ref parameters.
 */
using System;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;
using ToCAD;
using System.Management;
using Microsoft.VisualBasic;

namespace Publics
{
    public partial class Methods
    {
        /// <summary>
        /// Returns the input unchanged unless it contains the character 换; only then is the result
        /// rebuilt from match groups with a "*" between the last two pieces.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]        
        public String ExtractValue(String pj)
        {
            string gs = pj;
            string jj_hs = "换";
            Match m;
            if (Regex.IsMatch(pj, jj_hs))
            {
                m = Regex.Match(pj, jj_hs);
                gs = m.Groups["jb"].ToString() + m.Groups["gg1"].ToString() + "*" + m.Groups["gg2"].ToString();
            }
            return gs;
        }
        
        /// <summary>
        /// The ref parameters are written only when the pattern matches, so on no match the
        /// caller's values stay as they were.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]        
        public void ParseRecordFields(String pj, ref int gs, ref string jb, ref float zj, ref int jj)
        {
            String jj_gg = @"([^\(\)]+)";
            Match m;
           
            if (Regex.IsMatch(pj, jj_gg))
            {
                m = Regex.Match(pj, jj_gg);
                gs = IsNumeric(m.Groups["gs"].ToString());
                jb = m.Groups["jb"].ToString();
                zj = TextToNum(m.Groups["zj"].ToString());
                jj = IsNumeric(m.Groups["jj"].ToString());
            }
        }
        
        /// <summary>
        /// As with ParseRecordFields, the four ref results are left unchanged when the pattern does
        /// not match.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]        
        public void ParseRangeFields(String pj, ref int gs, ref string gg1, ref string gg2,ref int jj)
        {
            String jj_gg = @"([^\(\)]+)";Match m;            

            if (Regex.IsMatch(pj, jj_gg))
            {
                m = Regex.Match(pj, jj_gg);
                gs = IsNumeric(m.Groups["gs"].ToString());
                gg1 = m.Groups["gg1"].ToString();
                gg2 = m.Groups["gg2"].ToString();
                jj = IsNumeric(m.Groups["jj"].ToString());
            }
        }
        
        /// <summary>
        /// The lookbehind needs a run from the character class, then digits, a hyphen, digits and
        /// at least one non-digit; the rest of the line after that is returned. A failed match
        /// gives an empty string.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]        
        public String FindFirstGroup(String pj)
        {
            String jj_bda = "(?<=[A-B01-Z]+\\d+-\\d+\\D+).*";  
            return Regex.Match(pj, jj_bda).ToString();           
        }   

        /// <summary>
        /// Matches two non-space runs and a digit run joined by hyphens, where the last part may
        /// repeat; the first match's text is returned, or an empty string.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]        
        public String MatchPattern(String pj)
        {
            Regex reg = new Regex(@"(\S+)-(\S+)-(\d+[-]?\d)+");
            return reg.Match(pj).ToString();                
        }   

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]        
        public float ParseFloatValue(String pj)
        {
            string jj_czj = "(?<=[A-B01-Z]+\\d+-\\d+\\D+).*";
            Match m;
            float dj;
            // Uses the same lookbehind as FindFirstGroup. With no match the text is empty, and
            // float.Parse then throws instead of returning a value.
            m = Regex.Match(pj, jj_czj); dj = float.Parse(m.Groups[0].ToString());
            return dj;          
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]        
        public int SumMatches(String pj)
        {
            Match m;int rs;
            rs = 0;
            Regex reg = new Regex(@"\d+-\d+-\d+-\d+换\d+[A-Z]+");
            m = reg.Match(pj);
            // NextMatch walks each non-overlapping match from left to right, and each one adds to
            // the running total.
            while (m.Success)
            {
                rs += ParseInt2(m.Groups["sl"].ToString());
                m=m.NextMatch();
            }
            return rs;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]        
        public void ParseAllFields(String pj,ref int gs,ref String jb, ref float zj,ref float jj1,ref float jj2,ref int zs)
        {
            string jj_gs = @"(0?1+|((\bLC\w+)(?=.*[-])))";
            Match m;

            // Leaves every ref parameter untouched when the pattern is absent.
            if (!Regex.IsMatch(pj, jj_gs))
            {
                return;
            }
            m = Regex.Match(pj, jj_gs);
            gs = IsNumeric(m.Groups["gs"].ToString());
            jb = m.Groups["jb"].ToString();
            zj = TextToNum(m.Groups["zj"].ToString());
            jj1 = IsNumeric(m.Groups["jj1"].ToString());
            jj2 = IsNumeric(m.Groups["jj2"].ToString());
            zs = IsNumeric(m.Groups["zs"].ToString());     
        }
        
        /// <summary>
        /// Integer minus integer divided by a float gives float division. For example, jk=1000,
        /// jj=200, fjmjj=100 and gssrsz=0 take the first branch, so ceiling receives 900/200+1 =
        /// 5.5.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]        
        public int LinagGuJin(int jk, int zjmcd, int yjmcd, float jj, float fjmjj, float gssrsz)
        {
            int scx, zjms, yjms, zs;

            zs = 0;
            if (jj >= fjmjj)
            {
                zs = ceiling((jk - 100) / jj + 1f + gssrsz, 1);
                return zs;
            }
            scx = 0;
            yjms = 0;
            zjms = 0;
            // Each end zone with a positive length gets its own count. Its length is then replaced
            // by (count-1)*jj, so the middle zone uses what is left.
            if (zjmcd > 0)
            {
                scx = ceiling((zjmcd - 50) / jj + 1f + gssrsz, 1);
                zjmcd = ceiling((scx - 1) * jj, 1);
            }
            if (yjmcd > 0)
            {
                yjms = ceiling((yjmcd - 50) / jj + 1f + gssrsz, 1);
                yjmcd = ceiling((yjms - 1) * jj, 1);
            }
            // An end zone whose length is zero or less adds nothing to the count and takes nothing
            // from the length here.
            zjms = ceiling((jk - 100 - zjmcd - yjmcd) / fjmjj - (1f - gssrsz), 1);
            zs = scx + zjms + yjms;
            return zs;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]        
        public int ParseIntValue(String pj)
        {
            // The class excludes characters such as '(', 'T', '=', '|', ',' and '.', and the run
            // must sit right before "T=". For "A,12T=5" the run "A" fails, and "12" is returned.
            string jj_zsdd = "[^(T=|,).*]+(?=T=)";
            Match m;
            int n;            

            m = Regex.Match(pj, jj_zsdd); n= ParseInt2(m.Groups[0].ToString());
            return n;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]        
        public int CountSegments(string str)
        {
            int szlj=0;
            // The first alternative is tried first, so a segment followed by 换 is taken as one
            // whole match.
            Regex regrze = new Regex(@"\d+-\d+-\d+-\d+换\d+[A-Z]+|\d+-\d+-\d+-\d+");
            Match m = regrze.Match(str);
            while(m.Success)
            {
                if (IsStringDifferent(m.ToString(), ""))
                {
                    szlj = szlj + ParseInt2(m.ToString());
                }
                m = m.NextMatch();
            }
            return szlj;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]        
        public void liangjiemian(String jiemian, ref int kuan, ref int gao)
        {
            // Needs a comma or whitespace before the pair and a non-digit after it, so in "KL1
            // 300-600 x" kuan is 300 and gao is 600. A pair at the very end of the string is not
            // found.
            String jj_lmc = @"(?<=,|\s)(?<kuan>\d+)-(?<gao>\d+)(?=\D)";
            Match m;
            
            m =Regex.Match(jiemian, jj_lmc); 
            kuan = ParseInt2(m.Groups["kuan"].ToString());
            gao = ParseInt2(m.Groups["gao"].ToString());
        }

    }
}
