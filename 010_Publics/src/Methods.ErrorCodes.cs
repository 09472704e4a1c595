/*
 * Methods helpers pull a number out of a string with regex patterns, map the bw and jb strings
 * plus the d1 and d5 counts to five-digit integer codes, turn the sz string into a pair of ints
 * that may be scaled by pj, and convert strings to and from GZip-compressed Base64. Patterns and
 * the strings being compared against are fetched from StringTable.StringLookup.pIFxCpRCA9 by
 * integer key. The methods keep no shared state, so they can be called in any order.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Text;
using System.Text.RegularExpressions;

namespace Publics
{
    public partial class Methods
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public int ParseMatchedNumber(string pj)
        {
            // Returned unchanged when neither pattern matches pj.
            int value = 2;
            string strPattern = StringTable.StringLookup.pIFxCpRCA9(10410);
            System.Text.RegularExpressions.Match match;//匹配数据

            // The first pattern takes priority; when it matches, the text of its named group is
            // parsed with ParseInt2 and returned at once.
            if (Regex.IsMatch(pj, strPattern))
            {
                match = Regex.Match(pj, strPattern);//进行匹配
                value = ParseInt2(GetGroupByName(GetMatchGroups(match), StringTable.StringLookup.pIFxCpRCA9(10482)).ToString());
                return value;
            }

            // The second pattern is tried only after the first fails, and SumMatches receives the
            // whole matched text rather than a group.
            strPattern = StringTable.StringLookup.pIFxCpRCA9(10488);
            if (Regex.IsMatch(pj, strPattern))
            {
                match = Regex.Match(pj, strPattern);//进行匹配
                value = SumMatches(match.ToString());
            }
            return value;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public int GetRangeErrorCode(string bw, string jb, int d1, int d5)
        {
            // bw picks between two code sets, and d1 and d5 act as flags (at least 1). The
            // combined case is tested first so that neither single-flag branch can hide it. For
            // example, with bw matching, d1=2 and d5=0, the result is 20100.
            bool isKey = IsEqualString2(bw, StringTable.StringLookup.pIFxCpRCA9(10604));

            if (d1 >= 1 && d5 >= 1)
            {
                return isKey ? 30101 : 30202;
            }
            if (d1 >= 1)
            {
                return isKey ? 20100 : 20200;
            }
            if (d5 >= 1)
            {
                return isKey ? 20001 : 20002;
            }
            return 10000;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public int GetBoundaryErrorCode(string jb, int d1, int d5)
        {
            // When jb differs from the looked-up string, the codes are the same as in
            // GetRangeErrorCode's non-matching branch. When it matches, a separate set is used;
            // for example, d1=0 and d5=3 gives 22224.
            if (!IsEqualString2(jb, StringTable.StringLookup.pIFxCpRCA9(10612)))
            {
                if (d1 >= 1 && d5 >= 1)
                {
                    return 30202;
                }
                if (d1 >= 1)
                {
                    return 20200;
                }
                if (d5 >= 1)
                {
                    return 20002;
                }
                return 10000;
            }

            if (d1 >= 1 && d5 >= 1)
            {
                return 32424;
            }
            if (d1 >= 1)
            {
                return 11412;
            }
            if (d5 >= 1)
            {
                return 22224;
            }
            return 12222;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public string ApplyPatternReplace(string pj)
        {
            // A new Regex is built on every call, and MatchRegex's result is returned as a string.
            Regex strRegex = new Regex(StringTable.StringLookup.pIFxCpRCA9(10618));
            return MatchRegex(strRegex, pj).ToString();
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public int GetExtendedErrorCode(string bw, string jb, int d1, int d5)
        {
            // bw chooses the code family, and jb only refines some outcomes, each against its own
            // looked-up string.
            if (!IsEqualString2(bw, StringTable.StringLookup.pIFxCpRCA9(10738)))
            {
                if (d1 >= 1 && d5 >= 1)
                {
                    return 30202;
                }
                if (d1 >= 1)
                {
                    return 20200;
                }
                if (d5 >= 1)
                {
                    return 20002;
                }
                // With both counts below 1, jb alone decides between 12222 and 10000.
                return IsEqualString2(jb, StringTable.StringLookup.pIFxCpRCA9(10770)) ? 12222 : 10000;
            }

            if (d1 >= 1 && d5 >= 1)
            {
                return 30101;
            }
            if (d1 >= 1)
            {
                // For example, d1=1 and d5=0 with jb equal to the looked-up string gives 20121;
                // otherwise the result is 20100.
                return IsEqualString2(jb, StringTable.StringLookup.pIFxCpRCA9(10752)) ? 20121 : 20100;
            }
            if (d5 >= 1)
            {
                return IsEqualString2(jb, StringTable.StringLookup.pIFxCpRCA9(10758)) ? 22101 : 20001;
            }
            return IsEqualString2(jb, StringTable.StringLookup.pIFxCpRCA9(10746)) ? 12121 : 10000;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public int[] BothEndsDeduction_Hook(string sz, string pj)
        {
            int[] result = new int[2];

            // If sz contains the marker, it is split on commas and only the first two parts are
            // used, so at least two parts are needed.
            if (StringContains(sz, StringTable.StringLookup.pIFxCpRCA9(10776)))
            {
                string[] parts = (string[])SplitText(sz, new char[] { ',' });
                for (int i = 0; i < 2; i++)
                {
                    if (StringContains(parts[i], StringTable.StringLookup.pIFxCpRCA9(10782)))
                    {
                        // A part containing the marker has its last character dropped before
                        // parsing, and the number is multiplied by pj's float and truncated by the
                        // int cast. For example, 3 times 1.5 gives 4.
                        result[i] = (int)(ParseFloatValue(pj) * ParseInt2(GetSubstring(parts[i], 0, GetStringLength(parts[i]) - 1)));
                    }
                    else
                    {
                        result[i] = ParseInt2(parts[i]);
                    }
                }
                return result;
            }

            if (StringContains(sz, StringTable.StringLookup.pIFxCpRCA9(10788)))
            {
                result[0] = (int)(ParseFloatValue(pj) * ParseInt2(GetSubstring(sz, 0, GetStringLength(sz) - 1)));
            }
            else
            {
                result[0] = ParseInt2(sz);
            }
            // A single value fills both slots, so callers always receive a two-element array.
            result[1] = result[0];
            return result;
        }

        #region  字符串压缩算法 [ GzipHelper ]
        /// <summary>
        /// 字符串压缩
        /// </summary>
        /// <param name="rawString">压缩的字符串</param>
        /// <returns>压缩成功的字符串</returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public string GZipCompressString(string rawString)
        {
            // Null or empty input yields an empty string instead of reaching the encoder.
            if (string.IsNullOrEmpty(rawString) || GetStringLength(rawString) == 0)
            {
                return "";
            }
            // UTF-8 bytes are gzipped and then Base64-encoded so the result can be carried as
            // text.
            byte[] rawData = (byte[])GetEncodedBytes(GetUtf8Encoding(), rawString.ToString());
            byte[] zippedData = CompressBytes(rawData);
            return Convert.ToBase64String(zippedData);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private byte[] CompressBytes(byte[] e)
        {
            MemoryStream stream = new MemoryStream();
            // leaveOpen is true, so Close writes the gzip footer without disposing the
            // MemoryStream. ToArray comes after Close so that the output is complete.
            GZipStream zipStream = new GZipStream(stream, CompressionMode.Compress, true);
            zipStream.Write(e, 0, e.Length);
            zipStream.Close();
            return stream.ToArray();
        }
        #endregion

        #region 字符串解压缩
        /// <summary>  
        /// 将压缩字符串解压  
        /// </summary>  
        /// <param name="zippedString">待解压字符串</param>  
        /// <returns>解压后的字符串</returns>  
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public string GZipDecompressString(string zippedString)
        {
            if (string.IsNullOrEmpty(zippedString) || GetStringLength(zippedString) == 0)
            {
                return "";
            }
            // Reverses GZipCompressString by decoding Base64, decompressing, then decoding the
            // bytes as UTF-8. Input that is not valid Base64 makes Convert.FromBase64String throw
            // FormatException.
            byte[] zippedData = Convert.FromBase64String(zippedString.ToString());
            return Encoding.UTF8.GetString(DecompressGzip(zippedData));
        }
        #endregion
    }
}
