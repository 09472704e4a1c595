using Ediagram;

using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Xml;

namespace DataTables
{
    public partial class E_dgv : DataGridView
    {
        /// <summary>
        /// 获钢筋牌号
        /// </summary>
        public string gjjb(string pj)
        {
            Regex reg = new Regex("");
            return reg.Match(pj).Value;
        }

        public float gjzj(string pj)
        {
            string strReplace;
            strReplace = @"([+-]?(\d*\.?\d+|\d+\.?\d*)([Ee][+-]?\d+)?)";
            Match m = Regex.Match(pj, strReplace);
            // Throws a FormatException when the text holds no number.
            float result = Convert.ToSingle(m.Groups[2].Value);
            return result;
        }

        public int gjgs(string pj)
        {
            int count = 0;
            Regex reg = new Regex(@"([+-]?(\d*\.?\d+|\d+\.?\d*)([Ee][+-]?\d+)?)~([+-]?(\d*\.?\d+|\d+\.?\d*)([Ee][+-]?\d+)?)");
            // Adds the full second number of each "a~b" pair, so "1~5,6~8" gives 13.
            for (Match m = reg.Match(pj); m.Success; m = m.NextMatch())
                count = count + Convert.ToInt32(m.Groups["4"].Value);
            return count;
        }

        public void gs_jb_zj(string pj, ref int gs, ref string jb, ref float zj)
        {
            string strReplace = @"(\d*~)?(([A-Z]?)[a-z-]*){1}(\s*(\d*\.?\d+-?\d*\.?\d*[+-~]\d+)(\d*\.?\d*))?";
            Match m = Regex.Match(pj, strReplace);
            jb = m.Groups[2].Value;
            gs = IsNumeric(m.Groups[1].Value);
            zj = TextToNum(m.Groups[5].Value);
        }

        /// <summary>
        /// 重量计算
        /// </summary>
        public void WeightCompute(DataGridView dgv, int row)
        {
            string cj = Convert.ToString(dgv["", row].Value);
            string pj = Convert.ToString(dgv["", row].Value);
            string ygz = Convert.ToString(dgv["", row].Value);

            if (cj.Length < 2 || ygz == "" || pj == "" || ri == "刚筋号")
                return;

            if (!pj.Contains(""))
            {
                pj = pj.Replace("", "");
                if (!pj.Contains(""))
                {
                    MessageBox.Show((row + 1).ToString(), "计算重量", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    return;
                }
                dgv["", row].Value = Eval(pj, -1);
                dgv["", row].Value = pj;
            }
            else
            {
                dgv["", row].Value = pj;
            }

            try
            {
                // Any parse or lookup failure leaves the weight cell unchanged and shows the
                // 1-based row.
                dgv["", row].Value = WeightCompute(cj, ygz, TextToInt(Convert.ToString(dgv["", row].Value)));
            }
            catch
            {
                //格式不对，计算不了
                MessageBox.Show((row + 1).ToString(), "计算重量", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
        }

        /// <summary>
        /// 获取数据长度
        /// </summary>
        public int MaxLength(string length)
        {
            float nm = 0f;
            var ls = new List<float>();
            for (Match m = Regex.Match(length, @"([+-]?(\d*\.?\d+|\d+\.?\d*)([Ee][+-]?\d+)?)"); m.Success; m = m.NextMatch())
                ls.Add(Convert.ToSingle(m.Value));
            // The largest number is taken, so "3.2~4.5" in m gives 4500 after scaling; the cast
            // then truncates.
            ls.Sort();
            if (ls.Count > 0) nm = ls[ls.Count - 1];
            if (TableSetup.Lb_cddw != "")
                nm *= TableSetup.Lb_cddw == "cm" ? 10 : 1000;
            return (int)nm;
        }

        public string WeightCompute(string diameter, string length, int zgs)
        {
            double Zz = 0d;
            try
            {
                double nm = 0d;
                string[] cd;
                // A range such as "3000~3600" uses its midpoint, 3300; a single line is evaluated
                // as an expression; a multi-line list is summed line by line.
                if (!length.Contains("~") || length.Contains("\n"))
                {
                    if (!length.Contains("\n"))
                    {
                        nm = Convert.ToDouble(Eval(length, -1));
                    }
                    else
                    {
                        string[] dg = length.Split('\n');
                        for (int i = 0; i < dg.Length; i++)
                        {
                            if (dg[i].Contains("~"))
                            {
                                cd = dg[i].Split('~');
                                nm += (TextToNum(cd[0]) + TextToNum(cd[1])) / 2f;
                            }
                            else if (dg[i].Contains("+"))
                                nm += Convert.ToDouble(Eval(dg[i], -1));
                            else
                                nm += TextToNum(dg[i]);
                        }
                    }
                }
                else
                {
                    cd = length.Split('~');
                    nm = (TextToNum(cd[0]) + TextToNum(cd[1])) / 2f;
                }

                // Drops the leading grade character so the weight table is keyed by diameter
                // alone; the caller's length check keeps this from running on an empty string.
                diameter = diameter.Substring(1);
                if (TableSetup.Has_gjzl[diameter] == null)
                {
                    MessageBox.Show(diameter + "格式错误!", "计算肋长重量", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
                else
                {
                    float lan = TextToNum(Convert.ToString(TableSetup.Has_gjzl[diameter]));
                    // For cm or no unit the length is used as written, e.g. 0.617 × 2.5 × 10 =
                    // 15.425, which rounds to 15.43.
                    if (TableSetup.Lb_cddw == "cm" || TableSetup.Lb_cddw == "")
                        Zz = lan * nm * zgs;
                    else
                        Zz = lan * nm * TableSetup.Lb_cddwxs / 1000d * zgs;
                }
            }
            catch (Exception)
            {
                // The rethrow keeps the stack trace for the caller's catch.
                throw;
            }
            double ret = Math.Round(Zz, 2);
            string strRet = ret.ToString("");
            return strRet;
        }

        private XmlElement LoadXmlDocument(string FilePath)
        {
            try
            {
                using (FileStream fs = new FileStream(FilePath, FileMode.Open))
                {
                    byte[] dataLen = new byte[4];

                    // The final 4 bytes of a gzip file hold the uncompressed size, little-endian,
                    // so the whole XML can be read into one buffer sized from them.
                    int fileLen = (int)(fs.Length) - 4;

                    fs.Position = fileLen;

                    fs.Read(dataLen, 0, 4);

                    // Rewind, because the gzip stream must start decoding from the file header.
                    fs.Position = 0;

                    var fileLength = BitConverter.ToInt32(dataLen, 0);
                    byte[] data = new byte[fileLength];

                    // leaveOpen is true, so the outer using still owns and closes the FileStream.
                    using (GZipStream gZipStream = new GZipStream(fs, CompressionMode.Decompress, true))
                    {
                        // One Read may return fewer bytes than asked, so it is repeated until the
                        // buffer is full or the data ends.
                        int read = 0, n;
                        while (read < fileLength && (n = gZipStream.Read(data, read, fileLength - read)) > 0)
                            read += n;
                        XmlDocument doc = new XmlDocument();
                        // With no resolver, external DTDs and entities are never fetched while
                        // loading.
                        doc.XmlResolver = null;
                        doc.Load(new MemoryStream(data));
                        return ((XmlElement)doc.GetElementsByTagName("Application")[0]);
                    }
                }
            }
            catch (Exception ex)
            {
                // Only these two exceptions lead to the fallback; any other failure returns null.
                if (ex is System.OutOfMemoryException || ex is System.IO.InvalidDataException)
                {
                    try
                    {
                        XmlDocument doc = new XmlDocument();
                        doc.XmlResolver = null;
                        doc.Load(FilePath);
                        XmlElement xElement = (XmlElement)doc.GetElementsByTagName("Application")[0];
                        doc.Save(FilePath); return xElement;
                    }
                    catch { }
                }
            }
            return null;
        }
    }
}
