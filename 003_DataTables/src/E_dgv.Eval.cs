/*
 * Evaluates arithmetic held as text by rewriting it with regular expressions until no pattern
 * matches, and unpacks base64 gzip text. Eval cleans its input, then runs EvaluateFunctions,
 * EvaluateGroups and EvaluateBothSides, and finally two ComputeOperator passes. Each stage
 * rewrites the same string through a ref parameter. EvaluateFunctions and EvaluateGroups both
 * reduce their inner text with two ComputeOperator passes. Eval_mb strips two patterns from its
 * input and then defers to Eval.
 */
using System;
using System.Data;
using System.Linq;
using System.Text;
using System.Windows.Forms;

using System.IO;
using System.Dynamic;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;

namespace DataTables
{
    public partial class E_dgv : DataGridView
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string GZipDecompressString(string zippedString)
        {
            // A null or empty input returns "". Any exception, such as bad base64 or bad gzip
            // data, falls to the catch, which returns the input unchanged.
            string result = zippedString;
            if (string.IsNullOrEmpty(zippedString))
            {
                result = "";
                return result;
            }
            try
            {
                var _ = Convert.FromBase64String(zippedString.ToString());
                result = Encoding.UTF8.GetString(Decompress(_));
            }
            catch
            {
                result = zippedString;
            }
            return result;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static byte[] Decompress(object e)
        {
            // The argument must be a byte array. Any other type throws InvalidCastException here,
            // and GZipDecompressString catches it.
            var memoryStream = new MemoryStream((byte[])e);
            var gzipStream = new System.IO.Compression.GZipStream(memoryStream,
                System.IO.Compression.CompressionMode.Decompress);
            var memoryStream2 = new MemoryStream();
            var buffer = new byte[1024];
            int num;
            var flag2 = true;
            // Reads the stream in 1024-byte chunks until Read returns 0. The output therefore
            // holds the whole decompressed payload, whatever its length.
            while (flag2)
            {
                num = gzipStream.Read(buffer, 0, buffer.Length);
                if (num <= 0)
                    flag2 = false;
                else
                    memoryStream2.Write(buffer, 0, num);
            }
            gzipStream.Close();
            return memoryStream2.ToArray();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void ComputeOperator(ref string e, string f)
        {
            string pattern;
            // One value of f gets a different wrapper around the pattern. Every other value gets
            // the first wrapper.
            if (f != nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13468))
                pattern = string.Concat(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13402), f, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13438));
            else
                pattern = string.Concat(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13476), f, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13506));
            // Each pass reduces one match. Group 1 is the left operand, group 2 the operator and
            // group 3 the right operand. The loop repeats while any match remains.
            while (Regex.IsMatch(e, pattern))
            {
                Match match = Regex.Match(e, pattern);
                string left = match.Groups[1].Value;
                // The operands are floats, so the arithmetic runs at float precision before it is
                // widened to double.
                float num1 = TextToNum(left);
                string op = match.Groups[2].Value;
                string right = match.Groups[3].Value;
                float num2 = TextToNum(right);
                // If the operator equals none of the four compared values, the result stays 0.
                double result = 0d;
                if (op == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13536))
                    result = num1 + num2;
                if (op == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13542))
                    result = num1 - num2;
                if (op == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13548))
                    result = num1 * num2;
                if (op == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13554))
                    result = num1 / num2;
                // Rounds to four places, so 0.33333334 becomes 0.3333.
                result = Math.Round(result, 4);
                var exp = string.Concat(left, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13560), op, right);
                var regex = new Regex(exp);
                // Replaces only the first occurrence of the rebuilt operation text with the
                // formatted result.
                e = regex.Replace(e, Convert.ToString(result), 1);
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void EvaluateBothSides(ref string e)
        {
            if (!e.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13566)))
                return;
            // The whole expression is copied twice. One copy keeps only the first side of each
            // match and the other only the second.
            string left = e;
            string right = e;
            string part = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13572);
            string pattern = string.Concat(part, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13604), part);
            while (Regex.IsMatch(left, pattern))
            {
                Match match = Regex.Match(left, pattern);
                string value = match.Value;
                string side = match.Groups[1].Value;
                // String.Replace swaps every occurrence of the matched text, not just this match.
                left = left.Replace(value, side);
            }
            while (Regex.IsMatch(right, pattern))
            {
                Match match = Regex.Match(right, pattern);
                string value = match.Value;
                string side = match.Groups[2].Value;
                right = right.Replace(value, side);
            }
            // These two calls run in order, so the first operator set is reduced before the
            // second. The same holds wherever the pair appears.
            ComputeOperator(ref left, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13610));
            ComputeOperator(ref left, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13618));
            ComputeOperator(ref right, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13626));
            ComputeOperator(ref right, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13634));
            // The two reduced sides are joined back together around a separator.
            e = string.Concat(left, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13642), right);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void EvaluateFunctions(ref string e)
        {
            string pattern = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13648);
            while (Regex.IsMatch(e, pattern))
            {
                Match match = Regex.Match(e, pattern);
                string value = match.Value;
                // Drops the first four characters and the last one of the match. A 10-character
                // match leaves characters 4 through 8.
                string inner = value.Substring(4, value.Length - 5);
                EvaluateGroups(ref inner);
                ComputeOperator(ref inner, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13692));
                ComputeOperator(ref inner, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13700));
                // Takes the square root of the reduced inner text and formats it with the given
                // format string.
                double number = Math.Sqrt(TextToNum(inner));
                string text = number.ToString(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13708));
                // Every occurrence of the matched call text takes the formatted root.
                e = e.Replace(value, text);
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void EvaluateGroups(ref string e)
        {
            string pattern = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13726);
            while (Regex.IsMatch(e, pattern))
            {
                Match match = Regex.Match(e, pattern);
                string value = match.Value;
                // The group's inner text is reduced fully, including both sides, before it
                // replaces the whole match.
                string inner = match.Groups[1].Value;
                EvaluateBothSides(ref inner);
                ComputeOperator(ref inner, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13758));
                ComputeOperator(ref inner, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13766));
                e = e.Replace(value, inner);
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public string Eval(string txt, int L = -1)
        {
            string text = "";
            // Single quotes are removed and "==" becomes "=" before the stages run, so later
            // patterns see only the single form.
            text = txt.Replace("'", "");
            text = text.Replace("==", "=");
            text = text.Replace(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13794), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13802));
            text = text.Replace(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13808), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13816));
            text = text.Replace(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13822), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13830));
            // The order matters. Function calls are reduced before groups, groups before sides,
            // and sides before the remaining operators.
            EvaluateFunctions(ref text);
            EvaluateGroups(ref text);
            EvaluateBothSides(ref text);
            ComputeOperator(ref text, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13836));
            ComputeOperator(ref text, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13844));
            if (L > -1)
            {
                text = Convert.ToString(Math.Round(Convert.ToDouble(text), L));
            }
            return text;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public string Eval_mb(string txt, int L = 0)
        {
            string text = "";
            // Removes every match of each of two patterns before evaluation.
            text = Regex.Replace(txt, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13852), "");
            text = Regex.Replace(text, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(13870), "");
            // L defaults to 0 here, so results are rounded to whole numbers unless told otherwise.
            // Assigning txt changes only the local parameter.
            return text = txt = Eval(text, L);
        }
    }
}
