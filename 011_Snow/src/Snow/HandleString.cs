using System;
using System.Data;
using System.Globalization;

namespace Snow
{
    /// <summary>
    /// 表达式求值: + - * / and brackets, by DataTable.Compute.
    /// </summary>
    public class HandleString
    {
        string expr = "";

        public void SetExpr(string txt)
        {
            expr = txt ?? "";
        }

        public double Eval()
        {
            object r = new DataTable().Compute(expr.Replace('（', '(').Replace('）', ')').Replace('×', '*').Replace('÷', '/'), null);
            return Convert.ToDouble(r, CultureInfo.InvariantCulture);
        }
    }
}

namespace Snow.Data
{
    /// <summary>
    /// 钢筋标注的正则片段: each names its group after the argument.
    /// </summary>
    public static class Text
    {
        /// <summary>数量</summary>
        public static string RepSL(string g)
        {
            return $@"(?<{g}>\d+)";
        }

        /// <summary>比例 (absolute), written in brackets after the count; group d holds its number</summary>
        public static string RepSJD(string g)
        {
            return $@"(?<{g}>(?:[(（](?<d>\d+(?:\.\d+)?)[)）])?)";
        }

        /// <summary>级别: a grade letter or its drawing glyph</summary>
        public static string RepJBP(string g)
        {
            return $@"(?<{g}>[A-Da-d\u0082-\u0085])";
        }

        /// <summary>直径</summary>
        public static string RepZJP(string g)
        {
            return $@"(?<{g}>\d+(?:\.\d+)?)";
        }
    }
}
