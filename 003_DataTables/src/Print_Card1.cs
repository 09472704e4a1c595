/*
 * Prints cards from the rows of dgvPrint, either one card per page or up to ten per page in a
 * two-column grid. Each card shows a diagram read from a byte array in its row, a title, several
 * row fields, and, depending on TableSetup.Lb_lpys, a QR code, a Code 39 barcode or a remark.
 * HeadTextSplit sets the title fields bh, xm_lc_gj, xm_lc and gjmc that DrawCard reads later, so
 * it has to run before printing. dgvPrinter_PrintPage runs once per page and moves currentRow, the
 * shared cursor into the grid. DrawCard measures the title and footnote text on its first call and
 * stores the sizes in fields.
 */
using System;


using System.Drawing;


using System.Windows.Forms;

using System.Runtime.InteropServices;

using Publics;

using Ediagram;

using System.Drawing.Printing;

using System.Drawing.Drawing2D;


using com.google.zxing;

using com.google.zxing.common;





 

namespace DataTables

{
    /// <summary>
    /// Overrides Print_Base hooks and uses inherited state such as dgvPrint, currentRow,
    /// currentPage, totalPage, PLeft, PTop, p and TableSetup.
    /// </summary>
    public class Print_Card1:Print_Base

    {

        public override void HeadTextSplit()

        {

            liaopaibiaoti();

            // HeadText must hold at least three ';'-separated parts, or indexing ls[1] or ls[2]
            // throws IndexOutOfRangeException.
            string[] ls=HeadText.Split(';');

            bh = ls[0];

            xm_lc_gj = ls[1] + "个人" + ls[2];

            // Titles of at most 18 characters, and longer ones whose ls[2] has no '_', stay on one
            // line, and xm_lc and gjmc keep their previous values. Otherwise the first '_' in ls[2]
            // splits the title into two lines.
            bool   jjoj = xm_lc_gj.Length <= 18;

            if (jjoj || ls[2].IndexOf('_') < 0)

                return;

            // For example, if ls[2] is "AB_CD", el is 2, so the first line ends with "AB" and gjmc
            // becomes "CD".
            int el = ls[2].IndexOf('_');

            xm_lc = ls[1] + GetText(61374) + ls[2].Substring(0, el);

            gjmc = ls[2].Substring(el + 1);

        }

 

        public override void ComputeTotalPage()

        {



            if (TableSetup.Lb_lpbj == "双层卡证")

            {

                geshu =10;

                // The grid's last row is not counted. Adding 0.499 before rounding makes a partial
                // sheet count as a full page: 23 rows give 22/10 + 0.499 = 2.699, which rounds to
                // 3 pages, while 21 rows give 2.499, which rounds to 2.
                totalPage = (int)Math.Round((this.dgvPrint.RowCount-1) / 10.0 + 0.499,0);

            }

            else

            {

                geshu = 1;

                // In the one-per-page layout each row except the last is one page.
                totalPage = this.dgvPrint.RowCount-1;

            }



        }



        public override void YeMaFanWei()

        {

            ymfw(10);

        }
        public override void dgvPrinter_PrintPage(object sende, PrintPageEventArgs e)
        {
             string[] hh;

            if (TableSetup.Lb_lpbj == GetText(61394))

            {

                // Slot n maps to column n % 2, 400 units apart, and row n / 2, 220 units apart.
                // For n = 5 that is column 1, row 2, so the card is drawn at PLeft + 400, PTop +
                // 440.
                int row_pg = 0;

                int m = 0;

                for (int n = 0; n < 10 && currentRow < this.dgvPrint.RowCount; n++)

                {

                    row_pg = n / 2;

                    m = n % 2;

                    // A row whose image cell is not a byte array, or whose other checked cell is
                    // empty, is skipped but still uses up its slot and advances currentRow.
                    if (dgvPrint[GetText(61408), currentRow].Value is byte[] &&

                        string.Concat(dgvPrint[GetText(61438), currentRow].Value) != "")

                        DrawCard(e, PLeft + 400 * m, PTop + 220 * row_pg, (byte[])dgvPrint[GetText(61466), currentRow].Value);

                    currentRow++;

                }

                currentPage++;

                textFont = new Font(GetText(61496), 10f, FontStyle.Regular);

                // The footer is split only when an '_' appears after the first character. A
                // leading '_' or no '_' prints the whole string. Only the first two split parts
                // are drawn.
                if (TableSetup.Lb_yj.IndexOf('_') <= 0)

                {

                    e.Graphics.DrawString(TableSetup.Lb_yj, textFont, this.DrawBrush, PLeft + 25, this.PHeigh - this.PBottom + 10);

                }

                else

                {

                    hh = TableSetup.Lb_yj.Split('_');

                    e.Graphics.DrawString(hh[0], textFont, this.DrawBrush, PLeft + 25, this.PHeigh - this.PBottom + 10);

                    e.Graphics.DrawString(hh[1], textFont, this.DrawBrush, PLeft + 230, this.PHeigh - this.PBottom + 10);

                }

                // currentPage has already been incremented here, so the footer shows currentPage
                // minus one out of totalPage, followed by time.
                e.Graphics.DrawString(GetText(61530) + (currentPage - 1) + GetText(61538) + totalPage + GetText(61550) + time, textFont, this.DrawBrush, e.PageBounds.Width / 2 + 90, this.PHeigh - this.PBottom + 10);

            }

            else

            {

                // One card is drawn at the page origin. If the row fails the check, the page is
                // still emitted, but blank.
                if (dgvPrint[GetText(61560), currentRow].Value is byte[] &&

                    string.Concat(dgvPrint[GetText(61590), currentRow].Value) != "")

                {

                    DrawCard(e, PLeft, PTop, (byte[])dgvPrint[GetText(61618), currentRow].Value);

                }

                currentRow++;

            }

            // Stops once currentRow reaches RowCount - 1, which matches ComputeTotalPage leaving
            // out the grid's last row.
            if (currentRow >= this.dgvPrint.RowCount - 1)
            {

                dayinjiyingbianju(0);

                e.HasMorePages = false;

            }

            else

                e.HasMorePages = true;

        }


        /// <summary>
        /// textFont is shared: it holds the footer font and is overwritten with a cell's font
        /// whenever a remark is drawn.
        /// </summary>
        private Font textFont;
        private int halfTextWidth;
        private string remarkText;
        private RectangleF remarkRect;
        private Font titleFont;
        private SizeF textSize;
        private int titleHalfWidth;
        private SizeF nameSize;
        private SizeF keywordSize;
        private Font footnoteFont;
        private SizeF footnoteSize;
        private int footnoteHalfWidth;
        /// <summary>
        /// Once this is set, DrawCard does not measure again, so cached sizes assume the title and
        /// footnote text stay the same for every card this instance draws.
        /// </summary>
        private bool sizesMeasured;

        /// <summary>
        /// (f, g) is the top-left corner of a 350 by 180 card, and m is the serialized diagram read
        /// by List_diagram.ExRead.
        /// </summary>
        private void DrawCard(PrintPageEventArgs e, int f, int g, byte[] m)
        {
            string n;
            string o;
            if (!sizesMeasured)
            {
                textSize = e.Graphics.MeasureString(xm_lc_gj, titleFont);
                titleHalfWidth = (int)textSize.Width / 2;
                // nameSize and keywordSize are measured only for titles longer than 18 characters,
                // which are the only ones HeadTextSplit can split.
                if (xm_lc_gj.Length > 18)
                {
                    nameSize = e.Graphics.MeasureString(xm_lc, titleFont);
                    keywordSize = e.Graphics.MeasureString(gjmc, titleFont);
                }
                footnoteSize = e.Graphics.MeasureString(TableSetup.Lb_lpyj, footnoteFont);
                footnoteHalfWidth = (int)footnoteSize.Width / 2;
                sizesMeasured = true;
            }

            n = "";
            o = "";
            // The card number o is built in one of two ways. If bh differs from a fixed text, the
            // row value is padded to four digits after bh, so "A" and "7" give "A0007". Otherwise
            // o is read from a cell and n comes from its last four characters. A value shorter
            // than four characters makes Substring throw.
            if (bh != GetText(61648))
            {
                n = string.Concat(dgvPrint[GetText(61674), currentRow].Value);
                o = bh + n.PadLeft(4, '0');
            }
            else
            {
                o = string.Concat(dgvPrint[GetText(61658), currentRow].Value);
                n = string.Concat(met.TextToInt(o.Substring(o.Length - 4)));
            }

            lis = (List_diagram)List_diagram.ExRead(m);
            lis.ChangeBili(1.2);
            // Centers the scaled diagram vertically using the row height minus the larger of
            // diaHeight and Lb_hg, halved. For example, a height of 100 with diaHeight 60 and
            // Lb_hg 40 gives r = 20.
            int r = (dgvPrint.Rows[currentRow].Height - Math.Max(lis.diaHeight, TableSetup.Lb_hg)) / 2;
            lis.DiagramPaint(e.Graphics, f + 65, g + 50 + r, true);
            e.Graphics.DrawRectangle(p, f, g, 350, 180);
            if (TableSetup.Lb_lpyj != "")
                e.Graphics.DrawString(TableSetup.Lb_lpyj, footnoteFont, this.DrawBrush, f + 175 - footnoteHalfWidth, g + 183);
            // This rule at g + 115 divides the upper area from the lower strip, starting near g +
            // 117, that holds the remark, QR code or barcode.
            e.Graphics.DrawLine(p, f + 10, g + 115, f + 340, g + 115);

            // An empty gjmc means the title stays on one line, centered on x = f + 175, which is
            // half the card width.
            if (gjmc == "")
            {
                e.Graphics.DrawString(xm_lc_gj, titleFont, this.DrawBrush, f + 175 - titleHalfWidth, g + 15);
 
            }
            else
            {
                e.Graphics.DrawString(xm_lc, titleFont, this.DrawBrush, f + 175 - nameSize.Width / 2f, g + 5);
                e.Graphics.DrawString(gjmc, titleFont, this.DrawBrush, f + 175 - keywordSize.Width / 2f, g + 27);
 
            }

            // Labels and values in the left column are centered on x = f + 35 by subtracting half
            // their measured width.
            textSize = e.Graphics.MeasureString(GetText(61688) + n + GetText(61694), titleFont);
            int s = (int)textSize.Width / 2;
            e.Graphics.DrawString(GetText(61700) + n + GetText(61706), titleFont, this.DrawBrush, f + 35 - s, g + 40);

            string v = string.Concat(dgvPrint[GetText(61712), currentRow].Value);
            e.Graphics.DrawString(GetText(61744), new Font(GetText(61756), 9f, FontStyle.Regular), this.DrawBrush, f + 280, g + 50);
            e.Graphics.DrawString(v, new Font(GetText(61790), 14f, FontStyle.Regular), this.DrawBrush, f + 285, g + 65);

            string w = string.Concat(dgvPrint[GetText(61824), currentRow].Value);
            textSize = e.Graphics.MeasureString(w, titleFont);
            halfTextWidth = (int)textSize.Width / 2;
            e.Graphics.DrawString(w, new Font(GetText(61852), 14f, FontStyle.Regular), this.DrawBrush, f + 35 - halfTextWidth, g + 65);

            string x = string.Concat(dgvPrint[GetText(61864), currentRow].Value, GetText(61888));
            textSize = e.Graphics.MeasureString(x, titleFont);
            halfTextWidth = (int)textSize.Width / 2;
            e.Graphics.DrawString(x, new Font(GetText(61896), 14f, FontStyle.Regular), this.DrawBrush, f + 35 - halfTextWidth, g + 90);

            if (string.Concat(dgvPrint[GetText(61930), currentRow].Value) != "")
            {
                remarkText = string.Concat(dgvPrint[GetText(61966), currentRow].Value);
                textFont = dgvPrint[GetText(62002), currentRow].InheritedStyle.Font;
                // The remark box is 80 wide for one Lb_lpys value and 100 otherwise. Remarks
                // longer than 26 characters switch to a 9-point font so they fit the 60-high box.
                remarkRect = new RectangleF(f + 10, g + 122, TableSetup.Lb_lpys == GetText(62038) ? 80 : 100, 60f);
                if (remarkText.Length <= 26)
                    e.Graphics.DrawString(remarkText, textFont, this.DrawBrush, remarkRect, StrFormat);
                else
                    e.Graphics.DrawString(remarkText, new Font(GetText(62046), 9f, FontStyle.Regular), this.DrawBrush, remarkRect, StrFormat);
            }

            string y = string.Concat(dgvPrint[GetText(62080), currentRow].Value, GetText(62104));

            if (TableSetup.Lb_lpys == GetText(62114))
            {
                // The QR payload joins the card number, title and the w, v, x and y fields with
                // separators, and is encoded as a 60 by 60 matrix drawn at f + 145, g + 117.
                ByteMatrix z = new MultiFormatWriter().encode(o + GetText(62124) + xm_lc_gj + GetText(62132) + w + GetText(62140) + v + GetText(62146) + x + GetText(62152) + y, BarcodeFormat.QR_CODE, 60, 60);
                Rectangle qrRect = new Rectangle(f + 145, g + 117, 60, 60);
                e.Graphics.DrawImage(toBitmap(z), qrRect);
            }
            else if (TableSetup.Lb_lpys == GetText(62160))
            {
                if (string.Concat(dgvPrint[GetText(62168), currentRow].Value) != "")
                {
                    remarkText = string.Concat(dgvPrint[GetText(62184), currentRow].Value);
                    textFont = dgvPrint[GetText(62200), currentRow].InheritedStyle.Font;
                    remarkRect = new RectangleF(f + 115, g + 122, 140f, 60f);
                    if (remarkText.Length <= 26)
                        e.Graphics.DrawString(remarkText, textFont, this.DrawBrush, remarkRect, StrFormat);
                    else
                        e.Graphics.DrawString(remarkText, new Font(GetText(62216), 9f, FontStyle.Regular), this.DrawBrush, remarkRect, StrFormat);
                }
            }
            else if (TableSetup.Lb_lpys == GetText(62250))
            {
                met.DrawCode39(e.Graphics, o, f + 90, g + 125, 30);
            }

            // For this style the card ends after the lower strip, without the y text or the cell
            // tag.
            if (TableSetup.Lb_lpys == GetText(62258))
                return;

            if (TableSetup.Lpxszl)
                e.Graphics.DrawString(y, new Font(GetText(62266), 12f, FontStyle.Regular), this.DrawBrush, f + 260, g + 135);

            // The tag is drawn in bold only when bh differs from the fixed text and the cell has a
            // non-empty Tag.
            if (bh != GetText(62300) && string.Concat(dgvPrint[GetText(62310), currentRow].Tag) != "")
                e.Graphics.DrawString(string.Concat(dgvPrint[GetText(62324), currentRow].Tag), new Font(GetText(62338), 12f, FontStyle.Bold), this.DrawBrush, f + 260, g + 160);

        }

        /// <summary>
        /// Every column name, font name and label in this class comes from this numeric lookup.
        /// </summary>
        private static string GetText(int id)
        {
            return nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(id);
        }
    }

}
