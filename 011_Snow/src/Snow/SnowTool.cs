using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Text.RegularExpressions;


namespace Snow
{
    public static class SnowTool
    {
        /// <summary>
        /// Each output point is offset by wide along Rotate90 of its segment direction. Returns
        /// null for fewer than two points, or when no usable segment remains.
        /// </summary>
        public static Point2d[] OffsetPolyline(IList<Point2d> ps, double wide, double wc)
        {
            if (ps == null || ps.Count < 2)
            {
                return null;
            }
            List<Point2d> pp = new List<Point2d>();
            Point2d p0 = ps[0];

            Point2d pp2 = default(Point2d);
            Vector2d vc = default(Vector2d);

            Point2d pp1 = ps[0];
            pp.Add(pp1);

            #region 判断终点位置

            // Trailing points within 1 unit of their predecessor on both X and Y are trimmed. i
            // ends at the last point that closes a real segment; i == 0 means every point nearly
            // coincides with ps[0].
            int i;
            for (i = ps.Count - 1; i > 0; i--)
            {
                if (Module1.fabs(ps[i].X - ps[i - 1].X) < 1.0 &&
                    Module1.fabs(ps[i].Y - ps[i - 1].Y) < 1.0)
                {

                }
                else
                {
                    break;
                }
            }
            if (i == 0)
            {
                return null;
            }

            for (int k = 1; k <= i; k++)
            {
                pp2 = ps[k];
                // Near-duplicate vertices are skipped without updating p0, so the next segment is
                // measured from the last kept vertex.
                if (Module1.fabs(ps[k].X - ps[k - 1].X) < 1.0 &&
                    Module1.fabs(ps[k].Y - ps[k - 1].Y) < 1.0)
                {
                    continue;
                }

                Vector2d v = pp2 - p0;
                Vector2d nv = v.Normal();//第k段直线的向量
                if (pp.Count > 1)
                {//不是第1个点了
                    //判断是否平行，平行的话则可忽略
                    if (Module1.fabs(vc * nv) > 0.999998)
                    {
                        // When |vc * nv| exceeds 0.999998 the segment is treated as continuing the
                        // previous one. The previous offset end is dropped and replaced by this
                        // segment's offset end below.
                        pp.RemoveAt(pp.Count - 1);
                    }
                    else
                    {
                        // The corner is the intersection of two offset lines: the previous
                        // segment's, through p0 shifted along vc's perpendicular, and the current
                        // segment's, through p0 shifted along nv's. This corner replaces the
                        // previous segment's offset end.
                        Vector2d vv = vc.Rotate90() * wide;
                        Point2d sp = p0 + vv;
                        Vector2d v2 = nv.Rotate90() * wide;
                        Point2d sp2 = p0 + v2;//当前段线的左偏起始点

                        Line2d dc2 = new Line2d(nv, sp2);
                        Line2d dc1 = new Line2d(vc, sp);
                        Point2d p2 = dc1.IntersectPoint(dc2);
                        pp[pp.Count - 1] = p2;
                    }
                }
                else
                {//第1个点了
                    Vector2d v1 = nv.Rotate90() * wide;
                    Point2d pf = pp[0] + v1;
                    pp[0] = pf;
                }
                // Each kept segment appends its shifted end point; vc and p0 then carry this
                // segment into the next iteration.
                Vector2d v3 = nv.Rotate90() * wide;
                Point2d fp = pp2 + v3;
                pp.Add(fp);
                vc = nv;
                p0 = ps[k];
            }

            #endregion



            if (pp.Count < 2)
            {
                return null;
            }
            return pp.ToArray();
        }
        /// <summary>
        /// Parses a leading signed decimal and stops at the first character that is not a digit,
        /// whitespace or the first '.'. Returns 0 for null input or an infinite result. Whitespace
        /// inside the number is skipped, so "1 2" gives 12.
        /// </summary>
        public static double Val(string InputStr)
        {
            if (InputStr == null)
            {
                return 0.0;
            }
            int DecCount = 0;
            bool v0isDec = false;
            bool isMinu = false;
            double result = 0.0;
            double ad = 0, v0 = 0;
            int i, InputStrLen;
            char c;
            InputStrLen = InputStr.Length;
            result = 0;
            // Skips leading whitespace, including the full-width space. The bound InputStrLen - 1
            // leaves the last character for the main loop, which skips whitespace too.
            for (i = 0; i < InputStrLen - 1; i++)
            {
                c = InputStr[i];
                switch (c)
                {
                    case ' ':
                    case '　':
                    case '\t':
                    case '\n':
                    case '\r':
                        continue;
                }
                break;
            }
            if (i >= InputStrLen)
            {
                return 0.0;
            }
            c = InputStr[i];
            switch (c)
            {
                case '+':
                    i++;
                    break;
                case '-':
                    isMinu = true;
                    i++;
                    break;
            }
            while (i < InputStrLen)
            {
                c = InputStr[i];
                switch (c)
                {
                    case ' ':
                    case '　':
                    case '\t':
                    case '\n':
                    case '\r':
                        i++;
                        continue;
                }
                // A zero counts as a digit only after a nonzero digit or after the decimal point,
                // so leading zeros do not inflate DecCount.
                if (c == '0')
                {
                    if (DecCount != 0 || v0isDec)
                    {
                        result = result * 10 + c - '0';
                        DecCount++;
                    }
                    i++;
                }
                else if (c >= '1' && c <= '9')
                {
                    result = result * 10 + c - '0';
                    i++;
                    DecCount++;
                }
                else if (c == '.' && !v0isDec)
                {
                    i++;
                    v0isDec = true;
                    v0 = DecCount;
                }
                else
                {
                    break;
                }
            }
            if (v0isDec)
            {
                // The number of digits after the point is DecCount - v0, and result is scaled down
                // by that power of ten. "12.5" gives result 125, DecCount 3 and v0 2, so 125 *
                // 10^-1 = 12.5. "0.05" gives 5, DecCount 2 and v0 0, so the result is 0.05.
                ad = DecCount - v0;
                result = result * Math.Pow(10, -ad);
            }
            if (double.IsInfinity(result))
            {
                return 0.0;
            }
            if (isMinu)
            {
                result = -result;
            }
            return result;
        }
        /// <summary>
        /// Extension that extracts signed decimals without exponents, in order. Each match is
        /// parsed with the invariant culture and then replaced by a space, so the next search finds
        /// the following number. "a1,-2.5" gives {1, -2.5}; text with no match gives null.
        /// </summary>
        public static double[] ToDoubleArray(this string txt)
        {
            if (string.IsNullOrEmpty(txt))
            {
                return null;
            }
            double[] r = null;
            string pattern, content;
            pattern = "([+-])?\\d+(\\.\\d+)?";

            Match m;
            Regex rgx = null;
            m = null;
            content = txt;
            int n = 0;

            rgx = new Regex(pattern);
            while (Regex.IsMatch(content, pattern))
            {
                m = Regex.Match(content, pattern);
                if (r == null)
                {
                    r = new double[1];
                }
                if (r.Length < n + 1)
                {
                    Array.Resize<double>(ref r, n + 1);
                }
                r[n] = double.Parse(m.Value, System.Globalization.CultureInfo.InvariantCulture);
                n++;
                content = rgx.Replace(content, " ", 1);
            }
            if (n == 0)
            {
                return null;
            }
            return r;
        }
        /// <summary>
        /// In-place insertion sort. An element moves left past each earlier element for which
        /// F(earlier, element) is true, so F = (a, b) =&gt; a &gt; b sorts ascending. The sort is
        /// stable when F is false for equal elements.
        /// </summary>
        public static void Sort<T>(this IList<T> Ls, Func<T, T, bool> F)
        {
            //插入排序 
            for (int i = 0; i < Ls.Count; i++)
            {
                T key = Ls[i];
                int j = i - 1;
                while (j >= 0)
                {
                    if (F(Ls[j], key))
                    {
                        Ls[j + 1] = Ls[j];
                        j--;
                    }
                    else
                    {
                        break;
                    }
                }
                Ls[j + 1] = key;
            }
        }
        /// <summary>
        /// Keeps the first element of each group and returns the kept elements in input order. Each
        /// candidate is tested with F(candidate, kept) against every element kept so far. Null or
        /// empty input returns null.
        /// </summary>
        public static T[] Distinct<T>(IList<T> Ls, Func<T, T, bool> F)
        {
            if (Ls == null || Ls.Count == 0)
            {
                return null;
            }
            T[] dc = new T[Ls.Count];
            dc[0] = Ls[0];
            int di = 1;
            for (int i = 1; i < Ls.Count; i++)
            {
                bool i2 = true;
                for (int j = 0; j < di; j++)
                {
                    if (F(Ls[i], dc[j]))
                    {
                        i2 = false;
                        break;
                    }
                }
                if (i2)
                {
                    dc[di] = Ls[i];
                    di++;
                }
            }
            if (di < dc.Length)
            {
                Array.Resize<T>(ref dc, di);
            }
            return dc;
        }
        /// <summary>
        /// Fa decides whether the accumulated item can absorb another, and Fb combines them. Each
        /// pass starts from the first remaining item, folds in every later item Fa accepts, in
        /// order, and hands the rest to the next pass. The result has one entry per pass. Null
        /// input gives null; empty input gives an empty list.
        /// </summary>
        public static List<T> Merge<T>(IList<T> list, Func<T, T, bool> Fa, Func<T, T, T> Fb)
        {
            if (list == null)
            {
                return null;
            }
            List<T> r = new List<T>();
            if (list.Count == 0)
            {
                return r;
            }
            T[] temps = new T[list.Count - 1];
            int dc = 0;

            T maxp = list[0];
            for (int i = 1; i < list.Count; i++)
            {
                if (Fa(maxp, list[i]))
                {
                    maxp = Fb(maxp, list[i]);
                }
                else
                {
                    temps[dc] = list[i];
                    dc++;
                }
            }
            r.Add(maxp);
            while (dc > 0)
            {
                T[] tms = new T[dc - 1];
                int dc2 = 0;
                maxp = temps[0];
                for (int i = 1; i < dc; i++)
                {
                    if (Fa(maxp, temps[i]))
                    {
                        maxp = Fb(maxp, temps[i]);
                    }
                    else
                    {
                        T k = temps[i];
                        tms[dc2] = k;
                        dc2++;
                    }
                }
                r.Add(maxp);
                temps = tms;
                dc = dc2;
            }
            return r;
        }
    }
}
