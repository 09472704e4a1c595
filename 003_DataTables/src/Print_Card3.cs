/*
 * Prints card-style labels, one card per grid row of dgvPrint, laid out from a binary template
 * file. HeadTextSplit loads the template, which holds a box size plus line, rectangle, string and
 * image members, and splits HeadText into the label parts. ComputeTotalPage reads a columns/rows
 * pattern from Lb_lpbj to get cards per page and the page count. dgvPrint_PrintPage then places
 * cards in a grid, advancing the shared currentRow, and DrawCard draws every template member at
 * that card's offset. The fields aPaiList, taotaozhuceBox, lieNum and hangNum are set by the
 * earlier calls and read by the later ones, so HeadTextSplit and ComputeTotalPage must run before
 * any page prints.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Data.OleDb;
using System.IO;
using Ediagram;
using System.Drawing.Printing;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;
using Publics;
using System.Text.RegularExpressions;
using com.google.zxing;
using com.google.zxing.common;
using System.Media;//导入声音类

namespace DataTables
{
    /// <summary>
    /// 套打
    /// </summary>
    public class Print_Card3 : Print_Base
    {
        /// <summary>
        /// Template members in file order, filled by LoadTemplate; DrawCard draws them in this
        /// order, so later members paint over earlier ones.
        /// </summary>
        List<LaPaiMember> aPaiList;
        /// <summary>
        /// 套打模板注册信息
        /// </summary>
        CRegBox taotaozhuceBox;
        /// <summary>
        /// 报表列数
        /// </summary>
        int lieNum = 0;
        /// <summary>
        /// 报表行数
        /// </summary>
        int hangNum = 0;

        /// <summary>
        /// 获得套打模板信息
        /// </summary>
        public override void HeadTextSplit()
        {
            // The template file under confPath is one of two fixed names, chosen by whether
            // Lb_lpys equals a fixed value; each call replaces aPaiList and taotaozhuceBox.
            LoadTemplate(Publics.EssInfo.confPath + (TableSetup.Lb_lpys == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56240) ? nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56262) : nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56252)) + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56274));
            // HeadText needs at least three ';'-separated parts, or biao[1] or biao[2] throws
            // IndexOutOfRangeException; biao[0] becomes bh, the prefix of every card's barcode.
            string[] biao = HeadText.Split(';');
            bh = biao[0];
            xm_lc_gj = biao[1] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56286) + biao[2];
            xm = biao[1];
            lc_gj = biao[2];
            liaopaibiaoti();
            // Wide templates (W of 80 or more) allow 18 characters before the label is split into
            // two lines, and narrow ones allow 12. A label whose biao[2] has no '_' stays on one
            // line.
            if (taotaozhuceBox.W >= 80 && xm_lc_gj.Length > 18 && biao[2].IndexOf('_') >= 0)
            {
                // The part after the first '_' becomes the second line.
                int index = biao[2].IndexOf('_');
                // Example: biao[2] "X_Y" splits at index 1 into "X" for the first line and "Y" for
                // gjmc; DrawCard prints two lines only when gjmc is non-empty.
                xm_lc = biao[1] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56292) + biao[2].Substring(0, index);
                gjmc = biao[2].Substring(index + 1);
            }
            else if (taotaozhuceBox.W < 80 && xm_lc_gj.Length > 12 && biao[2].IndexOf('_') >= 0)
            {
                // Same split for narrow templates, with the shorter 12-character threshold.
                int index = biao[2].IndexOf('_');
                xm_lc = biao[1] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56298) + biao[2].Substring(0, index);
                gjmc = biao[2].Substring(index + 1);
            }
            // An empty Ewmnr gets a fixed default, so the Contains checks in DrawCard that build
            // the QR text have something to match.
            if (TableSetup.Ewmnr == "")
            {
                TableSetup.Ewmnr = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56304);
            }
        }

        /// <summary>
        /// 计算纸张是含有的数量
        /// </summary>
        public override void ComputeTotalPage()
        {
            // Any Lb_lpbj other than a fixed value is parsed as a grid pattern; that fixed value
            // means one card per page.
            if (TableSetup.Lb_lpbj != nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56326))
            {
                string reg = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56334);
                // When the pattern does not match, lieNum, hangNum, geshu and totalPage keep their
                // earlier values.
                if (Regex.IsMatch(TableSetup.Lb_lpbj, reg))
                {
                    Match m = Regex.Match(TableSetup.Lb_lpbj, reg);
                    // Named regex groups give the column and row counts, converted to int by
                    // met.IsNumeric.
                    lieNum = met.IsNumeric(m.Groups[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56406)].Value);
                    hangNum = met.IsNumeric(m.Groups[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56412)].Value);
                    geshu = lieNum * hangNum;
                    // Rounds up: RowCount - 1 cards are counted, and adding 0.499 lifts any
                    // fraction above 0.001 to the next page. Example: 25 grid rows give 24 cards;
                    // with 3 columns by 4 rows, 24/12 + 0.499 = 2.499 rounds to 2, while 26 rows
                    // give 25/12 + 0.499 ≈ 2.58, rounded to 3.
                    totalPage = (int)Math.Round((dgvPrint.RowCount - 1) / (double)geshu + 0.499, 0);
                }
            }
            else
            {
                // One card per page, so the page count equals the card count.
                totalPage = dgvPrint.RowCount-1;
                geshu = 1;
            }
        }

        /// <summary>
        /// 计算页码
        /// </summary>
        public override void YeMaFanWei()
        {
            // geshu must already be set by ComputeTotalPage.
            ymfw(geshu);
        }

        /// <summary>
        /// 取模板信息
        /// </summary>
        /// <param name="sbname"></param>
        private void LoadTemplate(string sbname)
        {
            aPaiList = new List<LaPaiMember>();
            // FileMode.Open throws if the template file does not exist.
            FileStream fs = new FileStream(sbname, FileMode.Open);
            // The leading int is read and discarded; every read must follow the file's order,
            // since each constructor consumes its own bytes from fs.
            inFile.ReadInt32(fs);
            taotaozhuceBox = new CRegBox(fs);
            // Member count, followed by that many members, each prefixed with an int type code.
            int count = inFile.ReadInt32(fs);
            int current = 0;
            while (current < count)
            {
                int type = inFile.ReadInt32(fs);
                switch (type)
                {
                    case 1:
                        aPaiList.Add(new LaPai_Line(fs));
                        break;
                    case 2:
                        aPaiList.Add(new LaPai_Rectangle(fs));
                        break;
                    case 3:
                        aPaiList.Add(new LaPai_String(fs));
                        break;
                    case 4:
                        aPaiList.Add(new LaPai_Image(fs));
                        break;
                    // An unknown type code reads nothing further, so the next int in the file is
                    // taken as the following member's type code; it still counts toward count.
                    default:
                        break;
                }
                current++;
            }
            // A trailing string ends the file and is read and discarded before closing.
            inFile.ReadString(fs);
            fs.Close();
        }
        /// <summary>
        /// 开始打印
        /// </summary>
        /// <param name="sende"></param>
        /// <param name="e"></param>
        public override void dgvPrinter_PrintPage(object sende, PrintPageEventArgs e)
        {
            int currColIndex, currRowIndex;
            Font font1;
            string[] szInfo;
            // Single-card mode: one row per page at PLeft, PTop, with no footer and no change to
            // currentPage.
            if (TableSetup.Lb_lpbj == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56418))
            {
                // A row is drawn only when one column holds a byte[] and another is non-empty;
                // skipped rows still advance currentRow, so a page can come out blank.
                if ((dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56578), currentRow].Value is byte[]) && (dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56608), currentRow].Value + "") != "")
                {
                    DrawCard(e, PLeft, PTop, (byte[])dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56636), currentRow].Value);
                }
                currentRow++;
            }
            else
            {
                // Cards fill the page row by row. Example with lieNum 3: i = 4 gives row 1, column
                // 1, shifted by one box width and one box height. The loop also stops when the
                // grid runs out of rows.
                for (int i = 0; i < geshu && currentRow < dgvPrint.RowCount; i++)
                {
                    currRowIndex = i / lieNum;
                    currColIndex = i % lieNum;
                    if ((dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56426), currentRow].Value is byte[]) && (dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56456), currentRow].Value + "") != "")
                    {
                        DrawCard(e, PLeft + (int)taotaozhuceBox.width * currColIndex, PTop + (int)taotaozhuceBox.height * currRowIndex, (byte[])dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56484), currentRow].Value);
                    }
                    currentRow++;
                }
                // currentPage is advanced before the footer, so the footer shows currentPage - 1
                // as this page's number.
                currentPage++;
                font1 = new Font(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56514), 10f, FontStyle.Regular);
                // With no '_' in Lb_yj, or '_' only at index 0, the whole text goes at the left;
                // otherwise the first two parts go at offsets 25 and 230, and any parts after a
                // second '_' are not printed.
                if (TableSetup.Lb_yj.IndexOf('_') <= 0)
                {
                    e.Graphics.DrawString(TableSetup.Lb_yj, font1, DrawBrush, PLeft + 25, PHeigh - PBottom + 10);
                }
                else
                {
                    szInfo = TableSetup.Lb_yj.Split('_');
                    e.Graphics.DrawString(szInfo[0], font1, DrawBrush, PLeft + 25, PHeigh - PBottom + 10);
                    e.Graphics.DrawString(szInfo[1], font1, DrawBrush, PLeft + 230, PHeigh - PBottom + 10);
                }
                // Page text built from fixed pieces, this page's number, totalPage and time,
                // placed 90 units right of the page centre.
                e.Graphics.DrawString(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56548) + (currentPage - 1) + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56556) + totalPage + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56568) + time, font1, DrawBrush, e.PageBounds.Width / 2 + 90, PHeigh - PBottom + 10);
            }
            // The end test uses RowCount - 1, the same count ComputeTotalPage divides.
            if (currentRow >= dgvPrint.RowCount - 1)
            {
                // Called once, on the last page, before printing stops.
                dayinjiyingbianju(0);
                e.HasMorePages = false;
            }
            else
            {
                e.HasMorePages = true;
            }
        }

        /// <summary>
        /// 按模板绘制一张卡片
        /// </summary>
        private void DrawCard(PrintPageEventArgs e, int x, int y, byte[] n)
        {
            // Centres text horizontally; LineAlignment is set to Center only for wrapped text and
            // reset to Near afterwards, because the same strFmt serves every member.
            StringFormat strFmt = new StringFormat();
            strFmt.Alignment = StringAlignment.Center;

            #region 变量区
            // Cell values are read by column name, and + "" turns null into an empty string.
            string num = dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56666), currentRow].Value + "";
            // Barcode text is bh plus num padded to four digits: bh "AB" with num "7" gives
            // "AB0007"; numbers of four or more digits are not padded.
            string tiaoma = bh + num.PadLeft(4, '0');
            string file = dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56680), currentRow].Value + "";
            string xh = dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56712), currentRow].Value + "";
            string cjmc = dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56740), currentRow].Value + "";
            string whmc = dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56770), currentRow].Value + "";
            string bianhao = dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56794), currentRow].Value + "";
            #endregion 变量区

            // Each member's template position is offset by the card origin (x, y).
            foreach (LaPaiMember element in aPaiList)
            {
                #region 字符串信息输出
                if (element is LaPai_String)
                {
                    LaPai_String SeStr = (LaPai_String)element;
                    // This assignment changes the shared template member itself, so every later
                    // card and page sees the replaced text.
                    if (SeStr.Text == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56818))
                    {
                        SeStr.Text = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56832);
                    }
                    if (SeStr.Text == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56846))
                    {
                        // The row's byte[] is read back into a List_diagram via ExRead and scaled
                        // by 1.2. pianyi centres it vertically: row height 100, diaHeight 60 and
                        // Lb_hg 40 give (100 - 60) / 2 = 20, and a diagram taller than the row
                        // gives a negative shift.
                        lis = (Ediagram.List_diagram)Ediagram.List_diagram.ExRead(n);
                        lis.ChangeBili(1.2);
                        int pianyi = (dgvPrint.Rows[currentRow].Height - Math.Max(lis.diaHeight, TableSetup.Lb_hg)) / 2;
                        lis.DiagramPaint(e.Graphics, x + (int)SeStr.Spoint.X, y + (int)SeStr.Spoint.Y + pianyi, true);
                    }
                    else if (SeStr.Text == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56856))
                    {
                        // QR text is built in steps, each step gated by Ewmnr containing a fixed
                        // token; nr stays empty if no step applies.
                        string nr = "";
                        if (TableSetup.Ewmnr.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56868)))
                        {
                            Ediagram.List_diagram diagram = (Ediagram.List_diagram)Ediagram.List_diagram.ExRead(n);
                            // xh is split into its first character and the rest; an empty xh makes
                            // Substring(0, 1) throw.
                            nr = (string)met.bianjiaoshuju(diagram, dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56880), currentRow].Value + "", xh.Substring(0, 1), xh.Substring(1), n);
                        }
                        // Only text longer than 5 characters is rewritten into the full record
                        // with header, size and names.
                        if (nr.Length > 5)
                        {
                            nr = (string)met.ToGLDData(dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56898), currentRow].Value + "", nr, xh.Substring(1), (string)met.TextSplit(dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56912), currentRow].Value + "", nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56942), 0));
                            string beizhu = cjmc;
                            if (nr.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56948)))
                            {
                                // cjmc is read as "count*note": "3*abc" gives gs 2 for
                                // jisuansuochi1 and note "abc"; with no '*', the note becomes a
                                // fixed text.
                                string[] parts = cjmc.Split('*');
                                int gs = met.TextToInt(parts[0]) - 1;
                                nr = (string)met.jisuansuochi1(nr, gs);
                                if (parts.Length <= 1)
                                {
                                    beizhu = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56954);
                                }
                                else
                                {
                                    beizhu = parts[1];
                                }
                            }
                            // zimu is the letter's alphabet position ('A' is 65, giving 1; 'B'
                            // gives 2); the rest of xh must parse as a float, or float.Parse
                            // throws FormatException.
                            int zimu = xh.ToCharArray()[0] - 64;
                            float beishu = float.Parse(xh.Substring(1));
                            double chicun;
                            // Size factor: "A8" gives 8 * 2.5 = 20, and "B8" gives 8 * 4 = 32; the
                            // value is rounded when written into nr.
                            if (zimu == 1)
                            {
                                chicun = beishu * 2.5;
                            }
                            else
                            {
                                chicun = beishu * 4f;
                            }
                            // Header from C_ID, bh and num joined with fixed separators; it starts
                            // the record that replaces nr.
                            string tou = TableSetup.C_ID + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56960) + bh + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56966) + num + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56972);
                            nr = tou + zimu + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56978) + beishu + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56984) + beizhu + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56990) + nr + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(56996) + Math.Round(chicun) + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57014) + file + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57020) + whmc;
                        }
                        // The optional sections below are appended in this fixed order, each
                        // wrapped in fixed delimiters.
                        if (TableSetup.Ewmnr.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57030)) && TableSetup.PID_TID != "")
                        {
                            nr = nr + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57042) + TableSetup.PID_TID + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57052) + num + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57058) + whmc + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57064);
                        }
                        if (TableSetup.Ewmnr.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57074)))
                        {
                            nr = nr + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57082) + dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57088), currentRow].Value + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57104);
                        }
                        if (TableSetup.Ewmnr.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57110)))
                        {
                            nr = nr + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57118) + bianhao + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57124);
                        }
                        if (TableSetup.Ewmnr.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57132)))
                        {
                            // linshi chooses which of two columns supplies this section's value.
                            if (TableSetup.linshi == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57140))
                            {
                                nr = nr + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57150) + dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57156), currentRow].Value + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57180);
                            }
                            else
                            {
                                nr = nr + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57186) + dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57192), currentRow].Value + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57224);
                            }
                        }
                        // Text of 2 characters or fewer gives no QR code; otherwise ZXing encodes
                        // a 60x60 QR matrix, and DrawImage stretches it to the member's rectangle.
                        if (nr.Length > 2)
                        {
                            ByteMatrix matrix = (ByteMatrix)new MultiFormatWriter().encode(nr, BarcodeFormat.QR_CODE, 60, 60);
                            RectangleF rect = new RectangleF(x + SeStr.Spoint.X, y + SeStr.Spoint.Y, SeStr.Width, SeStr.Heigth);
                            e.Graphics.DrawImage(Print_Base.toBitmap(matrix), rect);
                        }
                    }
                    else if (SeStr.Text == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57230))
                    {
                        // Code 39 barcode of tiaoma at the member's position, drawn with height
                        // argument 30.
                        met.DrawCode39(e.Graphics, tiaoma, x + (int)SeStr.Spoint.X, y + (int)SeStr.Spoint.Y, 30);
                    }
                    else
                    {
                        // left is the member's horizontal centre, because strFmt centres text on
                        // that point. The font is half the member height, with anything above 14
                        // printed at 12: height 20 gives 10, and height 40 gives 20, printed at
                        // 12.
                        float left = x + SeStr.Spoint.X + SeStr.Width / 2f;
                        float top = y + SeStr.Spoint.Y;
                        string neirong = "";
                        int fontSize = (int)Math.Round(SeStr.Heigth / 2f);
                        Font font1 = new Font(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57240), (float)(fontSize > 14 ? 12 : fontSize), FontStyle.Bold);
                        // Title member: one line when gjmc is empty, otherwise xm_lc on top and
                        // gjmc in a rectangle 22 units lower.
                        if (SeStr.Text.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57274)))
                        {
                            if (gjmc == "")
                            {
                                neirong = xm_lc_gj;
                            }
                            else
                            {
                                e.Graphics.DrawString(xm_lc, font1, DrawBrush, left, top, strFmt);
                                RectangleF rect = new RectangleF(x + SeStr.Spoint.X, y + SeStr.Spoint.Y + 22f, SeStr.Width, SeStr.Heigth);
                                e.Graphics.DrawString(gjmc, font1, DrawBrush, rect, strFmt);
                            }
                        }
                        else if (SeStr.Text == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57284))
                        {
                            neirong = xm;
                        }
                        else if (SeStr.Text == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57294))
                        {
                            neirong = lc_gj;
                        }
                        else if (SeStr.Text.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57310)))
                        {
                            neirong = TableSetup.Lb_lpyj;
                        }
                        else if (SeStr.Text == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57324))
                        {
                            neirong = file;
                        }
                        else if (SeStr.Text.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57338)))
                        {
                            neirong = SeStr.Text.Replace(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57352), bh);
                        }
                        else if (SeStr.Text.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57366)))
                        {
                            neirong = SeStr.Text.Replace(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57376), num);
                        }
                        else if (SeStr.Text.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57386)))
                        {
                            neirong = SeStr.Text.Replace(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57396), whmc);
                        }
                        else if (SeStr.Text.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57406)))
                        {
                            neirong = SeStr.Text.Replace(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57416), bianhao);
                        }
                        else if (SeStr.Text.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57426)))
                        {
                            // This text comes from the cell's Tag, not its Value, and is left
                            // empty when bh equals a fixed value or the Tag is empty.
                            if (bh != nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57440) && (dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57450), currentRow].Tag + "") != "")
                            {
                                neirong = dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57464), currentRow].Tag + "";
                            }
                        }
                        else if (SeStr.Text == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57478))
                        {
                            // This member uses the uncapped fontSize in a regular weight.
                            font1 = new Font(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57488), (float)fontSize, FontStyle.Regular);
                            neirong = xh;
                        }
                        else if (!SeStr.Text.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57500)) && !SeStr.Text.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57514)))
                        {
                            neirong = SeStr.Text;
                        }
                        else
                        {
                            // Members holding either token print a column value instead, chosen by
                            // which token appears.
                            if (SeStr.Text.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57524)))
                            {
                                neirong = dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57538), currentRow].Value + "";
                            }
                            else
                            {
                                neirong = dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57574), currentRow].Value + "";
                            }
                            SizeF size = e.Graphics.MeasureString(neirong, font1);
                            // Text goes into a wrapping rectangle at least 30 high when Lb_lpys
                            // equals a fixed value or the text is wider than the member.
                            if (TableSetup.Lb_lpys == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57590) || size.Width > SeStr.Width)
                            {
                                RectangleF rect = new RectangleF(x + SeStr.Spoint.X, y + SeStr.Spoint.Y, SeStr.Width, Math.Max(SeStr.Heigth, 30f));
                                strFmt.LineAlignment = StringAlignment.Center;
                                // Font choice for wrapped text: up to 26 characters keep font1,
                                // and longer text uses 9 pt. In the other style, up to 20
                                // characters use fontSize / 2 and longer text fontSize / 3, both
                                // integer division, so fontSize 12 gives 6 and 4.
                                if (TableSetup.Lb_lpys != nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57602) || neirong.Length >= 31)
                                {
                                    if (neirong.Length <= 26)
                                    {
                                        e.Graphics.DrawString(neirong, font1, DrawBrush, rect, strFmt);
                                    }
                                    else
                                    {
                                        e.Graphics.DrawString(neirong, new Font(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57630), 9f, FontStyle.Regular), DrawBrush, rect, strFmt);
                                    }
                                }
                                else if (neirong.Length <= 20)
                                {
                                    e.Graphics.DrawString(neirong, new Font(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57622), (float)(fontSize / 2), FontStyle.Bold), DrawBrush, rect, strFmt);
                                }
                                else
                                {
                                    e.Graphics.DrawString(neirong, new Font(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57614), (float)(fontSize / 3), FontStyle.Bold), DrawBrush, rect, strFmt);
                                }
                                strFmt.LineAlignment = StringAlignment.Near;
                                // Skips the single-line draw below, since this text has already
                                // been drawn.
                                continue;
                            }
                        }
                        // An empty result draws nothing, which covers the two-line title already
                        // drawn above.
                        if (neirong != "")
                        {
                            e.Graphics.DrawString(neirong, font1, DrawBrush, left, top, strFmt);
                        }
                    }
                    continue;
                }
                #endregion 字符串信息输出

                #region 图片信息输出
                if (element is LaPai_Image)
                {
                    LaPai_Image SeImp = (LaPai_Image)element;
                    // With no embedded image, a fallback file under confPath is loaded into a new
                    // Bitmap for every card.
                    if (SeImp.image != null)
                    {
                        e.Graphics.DrawImage(SeImp.image, x + SeImp.Spoint.X, y + SeImp.Spoint.Y, SeImp.Width, SeImp.Heigth);
                    }
                    else
                    {
                        e.Graphics.DrawImage(new Bitmap(Publics.EssInfo.confPath + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(57664)), x + SeImp.Spoint.X, y + SeImp.Spoint.Y, SeImp.Width, SeImp.Heigth);
                    }
                    continue;
                }
                #endregion 图片信息输出

                #region 直线信息输出
                if (element is LaPai_Line)
                {
                    LaPai_Line SeLine = (LaPai_Line)element;
                    // Lines and rectangles are drawn with p at the card's offset.
                    e.Graphics.DrawLine(p, x + SeLine.Spoint.X, y + SeLine.Spoint.Y, x + SeLine.Epoint.X, y + SeLine.Epoint.Y);
                    continue;
                }
                #endregion 直线信息输出

                #region 矩形信标输出
                if (element is LaPai_Rectangle)
                {
                    LaPai_Rectangle SeRect = (LaPai_Rectangle)element;
                    e.Graphics.DrawRectangle(p, x + SeRect.Spoint.X, y + SeRect.Spoint.Y, SeRect.Width, SeRect.Heigth);
                    continue;
                }
                #endregion 矩形信标输出
            }
        }
    }
}
