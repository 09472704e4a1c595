/*
 * Prints a DataGridView by showing a print dialog and then a print preview, with the grid laid out
 * as a ruled table. PrintPriview stores the grid and the texts. getPrintDocument scales the column
 * widths to the page, picks the orientation, centres the table, counts the pages and attaches the
 * PrintPage handler. printDocument1_PrintPage draws one page per call, using the row and curPage
 * fields to continue between calls. After the last page both are reset, so the next print starts
 * again at the first row.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Timers;
using System.Windows.Forms;
using Publics;

namespace DataTables
{
    public class Print_dgv
    {

        private Methods Mf = new Methods();
        private PrintDialog printDialog1 = new PrintDialog();
        private PageSetupDialog pageSetupDialog1 = new PageSetupDialog();
        private PrintDocument printDocument1 = new PrintDocument();
        private PrintPreviewDialog previewDlg = new PrintPreviewDialog();

        private DataGridView dgv;
        private string title = "";
        private string remark = "";
        private string Jiaoyuan = "";
        private SolidBrush sb = new SolidBrush(Color.Black);
        private StringFormat format = new StringFormat();
        private Font Fonts = new Font("微软雅黑", 10, FontStyle.Regular);
        private Font ftrow = new Font("新宋体", 22, FontStyle.Bold);
        private Pen mypen = new Pen(Brushes.Blue, 0.5f);
        private RectangleF rectf;
        /// <summary>
        /// Taken from the grid's column header height and used as the header band height on every
        /// page.
        /// </summary>
        private int RowHeight = 0;
        /// <summary>
        /// Scaled printed width of each column, in the same order as dgv.Columns.
        /// </summary>
        private int[] width = null;
        /// <summary>
        /// Index of the next grid row to draw; it is kept across PrintPage calls so each page
        /// continues where the previous one stopped.
        /// </summary>
        private int row = 0;
        private int curPage = 1;
        private int pageCount = 0;
        private int startx;
        private int StartY;
        private int BottomMargin;
        private int MarginLeft = 0;
        private int W = 0;
        private int H = 0;
        /// <summary>
        /// Current preview zoom, changed in steps of 0.1 by the mouse wheel.
        /// </summary>
        private float scaleValue = 1;

        public void PrintPriview(DataGridView dgv, string biaoti, string beizhu, string yejiao)
        {
            try
            {

                this.dgv = dgv;
                title = biaoti;
                remark = beizhu;
                Jiaoyuan = yejiao;
                printDialog1.Document = printDocument1;
                printDialog1.AllowSomePages = true;
                printDialog1.AllowSelection = true;
                DialogResult result = printDialog1.ShowDialog();
                if (result == DialogResult.OK)
                {
                    previewDlg.MouseWheel += new MouseEventHandler(previewDlg_MouseWheel);
                    previewDlg.Document = getPrintDocument();
                    previewDlg.WindowState = FormWindowState.Maximized;
                    previewDlg.PrintPreviewControl.Zoom = 1;
                    string conf = Publics.EssInfo.confPath + "printer.ico";
                    // Without the icon file the preview keeps its default icon.
                    if (File.Exists(conf))
                    {
                        previewDlg.Icon = new Icon(conf);
                    }
                    previewDlg.ShowDialog();
                }
            }
            catch (System.Exception ex)
            {
                MessageBox.Show(ex.Message + "error.Print_dgv1");
            }

        }

        private PrintDocument getPrintDocument()
        {
            format.Alignment = StringAlignment.Center;
            format.LineAlignment = StringAlignment.Center;
            format.Trimming = StringTrimming.EllipsisCharacter;
            pageSetupDialog1.Document = printDocument1;
            printDocument1.DefaultPageSettings = this.pageSetupDialog1.PageSettings;
            // Margins and the target widths below are in the page units used by
            // PageSettings.Bounds, which are hundredths of an inch.
            MarginLeft = 50;
            StartY = 50;
            startx = 50;
            BottomMargin = 70;

            width = new int[dgv.Columns.Count];
            float wid = 0;
            for (int i = 0; i < dgv.Columns.Count; i++)
            {
                width[i] = dgv.Columns[i].Width;
                wid += width[i];
            }
            float scale = 1.0F;
            // Narrow tables are stretched and wide ones are shrunk: columns totalling 600 get a
            // scale of 700/600 ≈ 1.17 and portrait, while columns totalling 1500 get 1050/1500 =
            // 0.7 and landscape.
            if (wid < 720f)
            {
                scale = 700 / wid;
                printDocument1.DefaultPageSettings.Landscape = false;
            }
            else
            {
                scale = 1050 / wid;
                printDocument1.DefaultPageSettings.Landscape = true;
            }

            wid = 0f;
            for (int i = 0; i < dgv.Columns.Count; i++)
            {
                // Each width is rescaled by the same factor through Mf.ceiling, and the new total
                // is summed again for centring.
                width[i] = (int)Mf.ceiling(width[i] * scale, 1);
                wid += width[i];
            }
            // Read after Landscape is set, so the width and height follow the chosen orientation.
            W = printDocument1.DefaultPageSettings.Bounds.Width;
            H = printDocument1.DefaultPageSettings.Bounds.Height;
            // The leftover width is split in half to centre the table; for example, a page width
            // of 1100 and a table of 1050 give 25.
            MarginLeft = (int)Mf.ceiling((W - wid) / 2f, 1);
            RowHeight = dgv.ColumnHeadersHeight;
            getPageCount();

            // Removing the handler before adding it keeps a single PrintPage handler when
            // getPrintDocument runs again for a later preview.
            printDocument1.PrintPage -= new PrintPageEventHandler(printDocument1_PrintPage);
            printDocument1.PrintPage += new PrintPageEventHandler(printDocument1_PrintPage);
            printDocument1.DocumentName = title;
            return printDocument1;
        }

        private void getPageCount()
        {
            pageCount = 0;
            int h = 0;
            int i = 0;
            // Stops at RowCount - 1, the same bound the print loop uses, so the last grid row is
            // never counted.
            while (i < dgv.RowCount - 1)
            {
                if (pageCount == 0)
                {
                    // The first page reserves extra height for the title font, as the print
                    // handler does.
                    h = StartY + ftrow.Height + RowHeight;
                }
                else
                {
                    h = StartY + RowHeight;
                }
                // A page takes rows while the running height is below H - BottomMargin. The row
                // that crosses the limit still counts on that page, matching the drawing loop.
                while (h < H - BottomMargin && i < dgv.RowCount - 1)
                {
                    h += dgv.Rows[i].Height;
                    i++;
                }
                pageCount++;
            }
        }

        private void previewDlg_MouseWheel(object sender, MouseEventArgs e)
        {
            int j = e.Delta;
            // Positive wheel deltas zoom in until the zoom reaches about 2. Negative deltas zoom
            // out until it falls to about 0.3.
            if (j > 0)
            {
                if (scaleValue < 2)
                {
                    scaleValue += 0.1f;
                    previewDlg.PrintPreviewControl.Zoom = this.scaleValue;
                }
            }
            else if (j < 0)
            {
                if (scaleValue > 0.3)
                {
                    scaleValue -= 0.1f;
                    previewDlg.PrintPreviewControl.Zoom = this.scaleValue;
                }
            }
        }

        private void printDocument1_PrintPage(object sender, PrintPageEventArgs e)
        {
            int x = MarginLeft;
            int yy = StartY;
            int y = StartY;
            int top = StartY;
            // Only the first page gets the centred title and the current timestamp near the right
            // edge. Both push the table down by the title font height.
            if (curPage == 1)
            {
                e.Graphics.DrawString(title, ftrow, this.sb, new Point(e.PageBounds.Width / 2, y + 10), this.format);
                DateTime dt = DateTime.Now;
                e.Graphics.DrawString("打印时间:" + dt.ToString("yyyy-MM-dd  HH:mm:ss"), Fonts, this.sb, new Point(W - 145, y + 20), this.format);
                top += ftrow.Height;
                y += ftrow.Height;
            }
            for (int i = 0; i <= dgv.Columns.Count - 1; ++i)
            {
                rectf = new RectangleF(x, y + 3, width[i], RowHeight);
                e.Graphics.DrawString(dgv.Columns[i].HeaderText, dgv.ColumnHeadersDefaultCellStyle.Font, sb, rectf, format);
                x += width[i];
            }
            // Draws the rule above the header row; the next rule closes the header band.
            e.Graphics.DrawLine(mypen, MarginLeft, top, x, top);
            y += RowHeight;
            yy = top + RowHeight;
            e.Graphics.DrawLine(mypen, MarginLeft, yy, x, yy);
            // Draws rows until the bottom limit is passed or the rows run out, with a horizontal
            // rule under each row.
            while (yy < H - BottomMargin && row < dgv.RowCount - 1)
            {
                x = MarginLeft;
                for (int i = 0; i <= dgv.Columns.Count - 1; ++i)
                {
                    // Appending "" turns a null value into an empty string, so empty cells are
                    // skipped. Text is centred in a fixed box 35 units tall and trimmed with an
                    // ellipsis, whatever the grid row's height.
                    string cell = dgv[i, row].Value + "";
                    if (cell != "")
                    {
                        rectf = new RectangleF(x, y, width[i], 35f);
                        e.Graphics.DrawString(cell, Fonts, sb, rectf, format);
                    }
                    x += width[i];
                }
                y += dgv.Rows[row].Height;
                yy += dgv.Rows[row].Height;
                e.Graphics.DrawLine(mypen, MarginLeft, yy, x, yy);
                row++;
            }
            // Vertical rules run from the top rule to the last row rule: one at the left edge and
            // one after each column.
            e.Graphics.DrawLine(mypen, MarginLeft, top, MarginLeft, yy);
            x = MarginLeft;
            for (int i = 0; i < dgv.Columns.Count; i++)
            {
                x += width[i];
                e.Graphics.DrawLine(mypen, x, top, x, yy);
            }
            curPage++;
            // On the last page the remark is drawn under the table, and row and curPage are reset
            // so a repeat print or preview starts over.
            if (curPage > pageCount || row >= dgv.RowCount - 1)
            {
                e.Graphics.DrawString(remark, new Font("微软雅黑", 12, FontStyle.Regular), sb, MarginLeft + 75, yy + 10);
                row = 0;
                curPage = 1;
                e.HasMorePages = false;
            }
            else
            {
                e.HasMorePages = true;
            }
        }
    }
}
