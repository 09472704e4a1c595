/*
 * A partial class supplies a Code 39 barcode painter and two string rewriters; they share no state
 * and can be called in any order. DrawCode39 uppercases the text, looks up a ten-entry wide/narrow
 * pattern for each character, wraps the result in the '*' start and stop pattern, and paints it as
 * alternating black and white rectangles left to right. Both rewriters find fields holding
 * "start~end", keep only the start, and write the span divided by gs plus gs itself into later
 * fields.
 */
using System;
using System.Web;
using System.Drawing;
using System.Windows.Forms;
using System.Data.SqlClient;
using Ediagram;
using Publics;
using System.Drawing.Printing;
using System.Runtime.CompilerServices;
namespace DataTables
{
    //相关逻辑处理函数都写在这儿
    public partial class MingXiBiao : E_dgv
    {
        #region 代码39条码
        /// <summary>
        /// 将指定的条码字符串绘制为条码样式并输出至指定位置
        /// </summary>
        public void DrawCode39(Graphics g, String strSource, int x, int y, int BarCodeHeight = 30)
        {
            // startX keeps the left edge, because x is advanced as the bars are painted.
            int startX = x;
            //宽条宽度
            int _BarCodeWidth = 2; int barCodeWidth;
            //窄条宽度
            int narrowWidth = 1;
            // The length is read before ToUpper, and the loop below indexes the uppercased string
            // with it.
            int sourceLength = strSource.Length;

            //保存需要绘制的条码形状信息的字符串
            string strBarCode = null;

            //可编码的字符
            // Each entry holds a character's nine bars and spaces ('1' wide, '0' narrow) and then
            // the narrow gap before the next character. The entries after 'Z' are never reached,
            // since the text is uppercased below.
            string _SourceCode = "0123456789*ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefg";
            string[] _TargetCode = { "0001101000",
                                        "1001000010",
                                        "0011000010",
                                        "1011000000",
                                        "0001100010",
                                        "1001100000",
                                        "0011100000",
                                        "0001001010",
                                        "1001001000",
                                        "0011001000",
                                        "0100101000",
                                        "1000010010",
                                        "0010010010",
                                        "1010010000",
                                        "0000110010",
                                        "1000110000",
                                        "0010110000",
                                        "0000011010",
                                        "1000011000",
                                        "0010011000",
                                        "0000111000",
                                        "1000000110",
                                        "0010000110",
                                        "1010000100",
                                        "0000100110",
                                        "1000100100",
                                        "0010100100",
                                        "0000001110",
                                        "1000001100",
                                        "0010001100",
                                        "0000101100",
                                        "1100000010",
                                        "0110000010",
                                        "1110000000",
                                        "0100100010",
                                        "1100100000",
                                        "0110100000",
                                        "311131",
                                        "332221",
                                        "312211",
                                        "321121",
                                        "131221",
                                        "131122",
                                        "131221"
                                        };

            strSource = strSource.ToUpper();

            for (int i = 0; i < sourceLength; i++)
            {
                // '*' is rejected because it is reserved for the start and stop pattern added
                // afterwards.
                if (_SourceCode.IndexOf(strSource[i]) == -1 || strSource[i] == '*')
                {
                    //含有不能编码的字符
                    g.DrawString("Invalid barcode character", SystemFonts.DefaultFont, Brushes.Red, x, y);
                    // Only the error text is drawn, and no bars are painted.
                    return;
                }
                //将索引到的代表当前字符的条形信息字符串追加到串尾
                strBarCode = string.Format("{0}{1}", strBarCode, _TargetCode[_SourceCode.IndexOf(strSource[i])]);
            }
            // The '*' start and stop characters enclose the code; an empty source draws them
            // alone.
            strBarCode = string.Format("{0}{1}{0}", _TargetCode[_SourceCode.IndexOf('*')], strBarCode);

            //以下for循环将条绘制在输出对象上，黑白交替
            for (int i = 0; i < strBarCode.Length; i++)
            {
                //获取当前条所占用宽度
                barCodeWidth = strBarCode[i] == '1' ? _BarCodeWidth : narrowWidth;

                // Even positions are black and odd positions are white. Every pattern has ten
                // entries, so each character starts on a black bar. For example, "0001101000"
                // paints 1+1+1+2+2+1+2+1+1+1 = 13 pixels.
                g.FillRectangle(i % 2 == 0 ? Brushes.Black : Brushes.White, x, y, barCodeWidth, BarCodeHeight);

                x += barCodeWidth;
            }
            // The text offset is fixed at 28 pixels below y, whatever BarCodeHeight is.
            g.DrawString(strSource, new Font("宋体", 17), Brushes.Black, new PointF((float)startX + 5, (float)(y + 28)));
        }
        #endregion
        //计算列数量的逻辑
        public string jisuansuochi(string bjjg,int gs)
        {
            // If gs is zero or negative, the input is returned unchanged, which avoids the
            // division below.
            if (gs <= 0)
            {
                return bjjg;
            }
            string copy = bjjg;
            //计算前列数量
            string[] str = copy.Split(',');
            for (int i = 0; i < str.Length; i++)
            {
                if (str[i].Contains("规格"))
                {
                    // A matching entry needs at least six space-separated fields, and its first
                    // field must contain '~'. Otherwise the indexing throws.
                    string[] lytxt = str[i].Split(' ');

                    string[] lsb = lytxt[0].Split('~');
                    lytxt[0] = lsb[0];
                    // For example, ends of 1 and 101 with gs 4 give (101 - 1) / 4 = 25, which is
                    // stored as "25". When the quotient has a fraction of exactly .5, the added
                    // 0.01 rounds it up: 2.5 becomes 3, where Convert.ToInt32 alone would give 2.
                    lytxt[4] = Convert.ToInt32((TextToNum(lsb[1]) - TextToInt(lsb[0])) / gs + 0.01).ToString();
                    lytxt[5] = gs.ToString();
                    //至此 拼接生产数量
                    str[i] = string.Join(" ", lytxt);
                }
            }
            // Only the entries containing "规格" change; the others are joined back unchanged.
            bjjg = string.Join(",", str);

            return bjjg;
        }
        //计算每条列的数量
        public string jisuansuochi1(string bjjg, int gs)
        {
            if (gs <= 0)
            {
                return bjjg;
            }
            // The text is read as one flat list of records, five fields each. The first field of a
            // record is tested for "附加媒体".
            string[] lu = bjjg.Split(' ');
            // Only every fifth field is tested. A marked field must have four more fields after
            // it, or the writes below throw.
            for (int i = 0; i < lu.Length; i += 5)
            {
                if (lu[i].Contains("附加媒体"))
                {
                    string[] lvc = lu[i].Split('~');
                    lu[i] = lvc[0];
                    //列数量逻辑
                    lu[i + 3] = Convert.ToInt32((TextToNum(lvc[1]) - TextToInt(lvc[0])) / gs + 0.01).ToString();
                    //一张纸对应的数量
                    lu[i + 4] = gs.ToString();
                }
            }
            // Fields are joined back with single spaces. Empty fields from repeated spaces are
            // kept, so they shift the five-field grouping.
            bjjg = string.Join(" ", lu);

            return bjjg;
        }
    }
}
