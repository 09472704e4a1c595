/*
 * Prints a DataGridView as A4 pages through one shared PrintDocument, either straight to the
 * printer or through a dialog followed by a zoomable preview. PrintPriview records the chosen page
 * range, and PrintDataGridView then sets paper, orientation and margins. It calls the abstract
 * HeadTextSplit and ComputeTotalPage hooks, narrows the rows for a page or selection range, and
 * attaches the abstract dgvPrinter_PrintPage handler. The row helpers XuanDingFanWei, ymfw and
 * liaopaibiaoti can swap dgvPrint for a new grid holding only the rows to print, so they must run
 * before pages are rendered. DaYinFengMian draws a cover page from dgv3 and arrStr, and toBitmap
 * turns a ZXing ByteMatrix into a two-colour bitmap.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.Windows.Forms;
using Ediagram;
using System.Text.RegularExpressions;
using System.IO;
using System.Web;
using com.google.zxing.common;

namespace DataTables
{
    /// <summary>
    /// Subclasses supply header splitting, page counting, page-range row selection and per-page
    /// drawing, while this class holds the shared layout state those steps read and write.
    /// </summary>
    public abstract class Print_Base
    {
        public PrintDialog dlgPrint = new PrintDialog();
        private PageSetupDialog pageSetupDialog1 = new PageSetupDialog();
        /// <summary>
        /// One document instance serves the dialog, the preview and direct printing, so its
        /// settings and PrintPage subscription persist between calls on the same object.
        /// </summary>
        private PrintDocument printDocument = new PrintDocument();
        private PrintPreviewDialog previewDlg = new PrintPreviewDialog();
        public string HeadText = "";
        public DataGridView dgvPrint;
        /// <summary>
        /// Margins and bounds are copied from PageSettings and are in hundredths of an inch;
        /// DaYinFengMian, liaopaibiaoti and dayinjiyingbianju overwrite PTop and the other margins
        /// later.
        /// </summary>
        public int PLeft;
        public int PTop;
        public int PRight;
        public int PBottom;
        public int PWidth;
        public int PHeigh;
        /// <summary>
        /// Hard margins converted from hundredths of an inch to millimetres, since 1/100 inch =
        /// 0.254 mm.
        /// </summary>
        public float moveLeft;
        public float moveTop;
        public int geshu = 1;
        public SolidBrush DrawBrush = new SolidBrush(Color.Black);
        public StringFormat StrFormat = new StringFormat();
        public int totalPage = 0;
        /// <summary>
        /// Page cursor state; dayinjiyingbianju resets it to row 0, page 1, and ymfw moves
        /// currentPage to the first requested page.
        /// </summary>
        public int currentRow;
        public int currentPage = 1;
        /// <summary>
        /// Requested page range from the print dialog, clamped by ymfw against totalPage.
        /// </summary>
        public int staPage = 0;
        public int endPage = 0;
        /// <summary>
        /// Captured once when the instance is created, not refreshed on each print.
        /// </summary>
        public string time = DateTime.Now.ToString("yyyy年MM月dd日 HH:mm:ss");
        /// <summary>
        /// Preview zoom level that XiaoXuan moves in 0.1 steps.
        /// </summary>
        private float zoomfactor = 1f;
        public MB_Setup m_setup;
        public DataGridView dgv3;
        public string[] arrStr;
        public string xtcs;
        /// <summary>
        /// Set to 0 by PrintPriview and incremented on each dayinjiyingbianju call, so it counts
        /// layout passes since the last preview.
        /// </summary>
        public int dayin = 0;
        public System.Windows.Forms.TextBox text;
        public System.Windows.Forms.CheckBox checkBox_lock;
        public System.Windows.Forms.TextBox textBox_ydy;
        public string goujian = "";
        public string[] names;
        public string[] H_text;
        public MingXiBiao met = new MingXiBiao();
        public string bh = "";
        public string xm_lc_gj = "";
        public string xm = "";
        public string xm_lc = "";
        public string lc_gj = "";
        public string gjmc = "";
        public Pen p = new Pen(Brushes.Blue, 0.5f);
        public List_diagram lis;

        /// <summary>
        /// PrintDataGridView calls these in order: HeadTextSplit, then ComputeTotalPage on the full
        /// grid, then YeMaFanWei only for a page-range print.
        /// </summary>
        public abstract void HeadTextSplit();
        public abstract void ComputeTotalPage();
        public abstract void YeMaFanWei();
        public abstract void dgvPrinter_PrintPage(object sende, PrintPageEventArgs e);


        //用于直接打印，省去选择打印页面
        public void Print(DataGridView dgv, string Title)
        {
            try
            {
                // The range filter in PrintDataGridView reads dlgPrint's PrinterSettings, which
                // keep whatever range was chosen in an earlier dialog, if any.
                PrintDataGridView(dgv, Title).Print();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message + System.Environment.NewLine + System.Environment.NewLine + "请确保打印机正确连接！");
            }
        }


        /// <summary>
        /// dgv3, txt and xtcs are only needed by cover-page drawing and are stored for the
        /// PrintPage handler to use later.
        /// </summary>
        public void PrintPriview(DataGridView dgv, string Title, DataGridView dgv3 = null, string[] txt = null, string xtcs = "")
        {
            try
            {
                dayin = 0;
                this.dgv3 = dgv3;
                arrStr = txt;
                this.xtcs = xtcs;
                dlgPrint.Document = printDocument;
                // Enabling page and selection ranges is what lets PrintDataGridView route to
                // YeMaFanWei or XuanDingFanWei.
                dlgPrint.AllowSomePages = true;
                dlgPrint.AllowSelection = true;
                DialogResult Dr = dlgPrint.ShowDialog();
                // A cancelled dialog ends here without building the document or showing the
                // preview.
                if (!(Dr == DialogResult.OK)) return;
                staPage = dlgPrint.PrinterSettings.FromPage;
                endPage = dlgPrint.PrinterSettings.ToPage;
                previewDlg.MouseWheel += new MouseEventHandler(XiaoXuan); //配置鼠标滑动事件
                //打印预览
                previewDlg.Document = PrintDataGridView(dgv, Title);
                previewDlg.WindowState = FormWindowState.Maximized;
                previewDlg.PrintPreviewControl.Zoom = 1;
                // The icon is optional; if the file is missing the preview keeps its default icon.
                string Path = (string)Publics.EssInfo.confPath + "EasPrint.ico";
                if (File.Exists(Path))
                {
                    previewDlg.Icon = new Icon(Path);
                }
                previewDlg.ShowDialog();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "打印出错", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }
        /// <summary>
        /// Scrolling down zooms out while the factor is above 0.3, and scrolling up zooms in while
        /// it is below 2. The check runs before each 0.1 step, so the factor can end one step past
        /// either bound.
        /// </summary>
        private void XiaoXuan(object sender, MouseEventArgs e)
        {
            int delta = e.Delta;
            if (delta < 0)
            {
                if (!(zoomfactor > 0.3))
                    return;
                zoomfactor -= 0.1f;
            }
            else
            {
                // A zero delta lands in this branch and returns here, leaving the zoom unchanged.
                if (delta <= 0 || !(zoomfactor < 2))
                    return;
                zoomfactor += 0.1f;
            }
            previewDlg.PrintPreviewControl.Zoom = zoomfactor;
        }
        //计算A4纸的高宽像素值、上下左右边距
        private PrintDocument PrintDataGridView(DataGridView dgv, string Title)
        {
            dgvPrint = dgv;
            HeadText = Title;
            // The page-setup dialog's settings become the defaults, then the paper is forced to
            // A4, which is 8.27 × 11.69 inches in hundredths of an inch.
            pageSetupDialog1.Document = printDocument;
            printDocument.DefaultPageSettings = pageSetupDialog1.PageSettings;
            printDocument.DefaultPageSettings.PaperSize = new PaperSize("A4", 827, 1169);
            // A template setup, when present, decides orientation; otherwise the global TableSetup
            // flag does.
            if (m_setup != null)
            {
                printDocument.DefaultPageSettings.Landscape = m_setup.Hxdy;
            }
            else
            {
                printDocument.DefaultPageSettings.Landscape = TableSetup.Sfhx;
            }
            // These are read after orientation is set, so in landscape PWidth is the long side.
            PLeft = printDocument.DefaultPageSettings.Margins.Left;
            PTop = printDocument.DefaultPageSettings.Margins.Top;
            PRight = printDocument.DefaultPageSettings.Margins.Right;
            PBottom = printDocument.DefaultPageSettings.Margins.Bottom;
            PWidth = printDocument.DefaultPageSettings.Bounds.Width;
            PHeigh = printDocument.DefaultPageSettings.Bounds.Height;
            moveLeft = printDocument.DefaultPageSettings.HardMarginX * 0.254f;
            moveTop = printDocument.DefaultPageSettings.HardMarginY * 0.254f;
            // The hooks run before any range filtering, so totalPage reflects the whole grid,
            // which ymfw relies on for clamping.
            HeadTextSplit();
            ComputeTotalPage();
            if (dlgPrint.PrinterSettings.PrintRange == PrintRange.SomePages)
            {
                YeMaFanWei();
            }
            else if (dlgPrint.PrinterSettings.PrintRange == PrintRange.Selection)
            {
                XuanDingFanWei(); //确定打印页面范围
            }
            // Removing before adding keeps exactly one subscription, even though this method runs
            // on every print or preview with the same document.
            printDocument.PrintPage -= new PrintPageEventHandler(dgvPrinter_PrintPage);
            printDocument.PrintPage += new PrintPageEventHandler(dgvPrinter_PrintPage);
            printDocument.DocumentName = HeadText;
            return printDocument;
        }

        //行
        public void XuanDingFanWei()
        {
            //选中要打印的行
            if (dgvPrint.SelectedRows.Count <= 0)
            {
                // With no selected rows, dgvPrint stays the full grid, so everything is printed.
                return;
            }
            DataGridView dgv = null;
            // For "line" a MoBan table is built from names and H_text with the current setup; any
            // other value gets a plain MingXiBiao table.
            if (this.goujian == "line")
            {
                MoBan mb = new MoBan();
                mb.m_setup = m_setup;
                mb.NewTable(names, H_text);
                dgv = mb;
            }
            else
            {
                MingXiBiao p_mb = new MingXiBiao();
                p_mb.NewTable();
                dgv = p_mb;
            }

            // Indexes are sorted so the copied rows keep the grid's order whatever order
            // SelectedRows enumerates them in.
            List<int> l = new List<int>();
            foreach (DataGridViewRow row in dgvPrint.SelectedRows)
            {
                l.Add(row.Index);
            }
            l.Sort();
            int i = 0;
            foreach (int j in l)
            {
                dgv.Rows.Add();
                dgv.Rows[i].Height = dgvPrint.Rows[j].Height;
                // Cells are copied by column index, so the new table needs at least as many
                // columns as dgvPrint.
                for (int n = 0; n < dgvPrint.ColumnCount; n++)
                {
                    dgv.Rows[i].Cells[n].Value = dgvPrint.Rows[j].Cells[n].Value;
                }
                i++;
            }
            // Only the reference is swapped; the caller's grid is left unchanged.
            dgvPrint = dgv;
        }
        /// <summary>
        /// Draws the cover: logo and unit-name images, the title arrStr[0], up to three underlined
        /// lines, xtcs, a ruled table of dgv3, remarks from arrStr[3], an optional image and
        /// arrStr[5]. It needs dgv3 set and arrStr holding at least six entries.
        /// </summary>
        public void DaYinFengMian(PrintPageEventArgs e)
        {
            //打印常规标题
            Pen pen = new Pen(Brushes.Blue, 0.5f);
            // Slot 0 holds the left offset that centres the table, and slots 1..n hold the column
            // widths.
            int[] width = new int[dgv3.Columns.Count + 1];
            int total = 0;
            for (int i = 0; i < this.dgv3.Columns.Count; i++)
            {
                width[i + 1] = this.dgv3.Columns[i].Width;
                total += width[i + 1];
            }
            // Oversized tables are scaled to fit 720: widths 400 and 400 (800) scale by 0.9 to 360
            // and 360. Truncation can leave the total slightly under 720.
            if (total > 720)
            {
                float geshu = (720.0f / total);
                total = 0;
                for (int i = 0; i < this.dgv3.Columns.Count; i++)
                {
                    width[i + 1] = (int)(width[i + 1] * geshu);
                    total += width[i + 1];
                }
            }
            // Centring example: portrait PWidth 827 with total 720 gives a left edge of 53.
            width[0] = (this.PWidth - total) / 2;
            System.Drawing.Font titleFont = new System.Drawing.Font("仿宋_GB2312", 14, FontStyle.Regular);
            if (TableSetup.Sfhx == false)
            {
                PTop = 100;
            }
            else
            {
                PTop = 50;
            }
            int center = PWidth / 2;
            // Any failure loading or decoding either image is swallowed, and the rest of the cover
            // is still drawn.
            try
            {
                Bitmap logo = null;
                // A setting longer than 200 characters is treated as Base64 image data; otherwise
                // an optional image file in the config folder is used.
                if (TableSetup.Fmlogo.Length > 200)
                {
                    logo = (Bitmap)E_dgv.Base64ToBitmap(TableSetup.Fmlogo);
                }
                else if (File.Exists(Publics.EssInfo.confPath + "Logo.gif"))
                {
                    logo = new Bitmap(Publics.EssInfo.confPath + "Logo.gif");
                }
                if (logo != null)
                {
                    e.Graphics.DrawImage(logo, PWidth - 130, PTop, 70, 70);
                }
                Bitmap unitName = null;
                if (TableSetup.Fmdwmc.Length > 200)
                {
                    unitName = (Bitmap)E_dgv.Base64ToBitmap(TableSetup.Fmdwmc);
                }
                else if (File.Exists(Publics.EssInfo.confPath + "Logo1.gif"))
                {
                    unitName = new Bitmap(Publics.EssInfo.confPath + "Logo1.gif");
                }
                if (unitName != null)
                {
                    e.Graphics.DrawImage(unitName, center - 260, PTop * 2, 520, 100);
                }
            }
            catch
            {
            }
            e.Graphics.DrawString("" + arrStr[0], titleFont, DrawBrush, 60, PTop);

            string[] lines = new string[3];
            lines[0] = "" + TableSetup.Lb_xmmc;
            lines[1] = "" + arrStr[1];
            lines[2] = "" + arrStr[2];
            int offset = 0;
            // Landscape pages have less height, so the underlined lines are lifted by 80.
            if (TableSetup.Sfhx == true)
            {
                offset = 80;
            }
            int lineTop = 0;
            for (int i = 0; i < 3; i++)
            {
                // When the project name is empty its line is skipped without advancing lineTop, so
                // the remaining lines move up into its place.
                if (i == 0 && TableSetup.Lb_xmmc == "")
                {
                    continue;
                }
                e.Graphics.DrawString(lines[i], titleFont, DrawBrush, center - 150, PTop + 240 + lineTop - offset);
                e.Graphics.DrawLine(pen, center - 75, PTop + 265 + lineTop - offset, center + 150, PTop + 265 + lineTop - offset);
                lineTop += 45;
            }
            // From here on, landscape uses 120 as the upward shift for the xtcs text and the
            // table.
            if (offset > 0)
            {
                offset = 120;
            }
            if (TableSetup.Lb_xmmc != "")
            {
                PTop += 45;
            }
            e.Graphics.DrawString(xtcs, new System.Drawing.Font("仿宋_GB2312", 12, FontStyle.Regular), DrawBrush, width[0] + 13, PTop + 375 - offset);
            // Example: portrait with a project name gives PTop 100 + 45 + 400 = 545 as the table's
            // top edge.
            PTop += 400 - offset;

            int left = 0;
            int top = PTop;
            int bottomHigth = 0;
            // Draws one line for the header plus one per data row, but at least six lines, 40
            // apart; bottomHigth ends on the last line. For three rows that is six lines from top
            // to top + 200.
            for (int i = 0; i < Math.Max(this.dgv3.RowCount + 1, 6); i++)
            {
                bottomHigth = top;
                e.Graphics.DrawLine(pen, width[0], top, width[0] + total, top);
                top += 40;
            }
            // Running sums of the widths give the vertical rules, from the left edge width[0] to
            // the right edge.
            for (int i = 0; i < width.Length; i++)
            {
                left += width[i];
                e.Graphics.DrawLine(pen, left, PTop, left, bottomHigth);
            }
            System.Drawing.Font newFont = new System.Drawing.Font("仿宋_GB2312", dgv3.Columns.Count > 12 ? 10.5f : 12, FontStyle.Regular);
            left = 0;
            for (int j = 0; j < this.dgv3.Columns.Count; j++)
            {
                // Adding width[j] moves left to column j's left edge, because slot 0 is the
                // offset.
                left += width[j];
                RectangleF rt = new RectangleF(left, PTop + 2, width[j + 1], 40);
                e.Graphics.DrawString(this.dgv3.Columns[j].HeaderText, this.dgv3.ColumnHeadersDefaultCellStyle.Font, DrawBrush, rt, StrFormat);
                top = PTop + 44;
                for (int i = 0; i < this.dgv3.RowCount; i++)
                {
                    if (this.dgv3[j, i].Value != null)
                    {
                        string value = this.dgv3[j, i].Value.ToString();
                        // The text box uses the row's own height, but rows always advance by 40 to
                        // match the ruled lines.
                        rt = new RectangleF(left, top, width[j + 1], this.dgv3.Rows[i].Height);
                        e.Graphics.DrawString(value, newFont, DrawBrush, rt, StrFormat);
                    }
                    top += 40;
                }
            }

            System.Drawing.Font textFont = new System.Drawing.Font("仿宋_GB2312", 12, FontStyle.Regular);
            e.Graphics.DrawString("", textFont, DrawBrush, width[0] + 15, bottomHigth + 15);
            // Each remark line is wrapped into 35-character chunks. Every extra chunk pushes
            // bottomHigth down 25; for example, 80 characters draw chunks at 0, 35 and 70 and add
            // 50. An empty line draws nothing and moves on.
            string[] beizhu = Regex.Split(arrStr[3], Environment.NewLine);
            for (int i = 0; i < beizhu.Length; i++)
            {
                int start = 0;
                while (true)
                {
                    string value = beizhu[i].Substring(start, Math.Min(35, beizhu[i].Length - start));
                    e.Graphics.DrawString(value, textFont, DrawBrush, width[0] + 40, bottomHigth + 40 + 25 * i);
                    start += 35;
                    if (start >= beizhu[i].Length)
                    {
                        break;
                    }
                    bottomHigth += 25;
                }
            }
            // imageTop depends on bottomHigth, so it already includes the extra height taken by
            // wrapped remark chunks.
            int imageTop = bottomHigth + 40 + 25 * beizhu.Length;
            Bitmap bmp = null;
            // Unlike the logos, this image comes only from Base64 settings text and has no file
            // fallback.
            if (TableSetup.Fmyjtp.Length > 200)
            {
                bmp = (Bitmap)E_dgv.Base64ToBitmap(TableSetup.Fmyjtp);
                e.Graphics.DrawImage(bmp, width[0] + 15, imageTop, bmp.Width, bmp.Height);
            }
            if (bmp != null)
            {
                // The closing text sits at least 180 below the table bottom, and lower if the
                // image needs the space.
                imageTop = Math.Max(bottomHigth + 180, imageTop + bmp.Height + 10);
            }
            else
            {
                imageTop = Math.Max(bottomHigth + 180, imageTop);
            }
            e.Graphics.DrawString(arrStr[5], textFont, DrawBrush, PWidth - 280, imageTop);
        }
        /// <summary>
        /// Keeps only the rows of the requested pages, assuming geshu rows per page, and then
        /// renumbers from the first requested page.
        /// </summary>
        public void ymfw(int geshu)
        {
            // Clamping order matters: end is capped at totalPage, start is capped at end, and a
            // start of 0 becomes 1.
            if (endPage > totalPage)
            {
                endPage = totalPage;
            }
            //如果开始页大于最后一页，则从最后一页开始打印
            if (staPage > endPage)
            {
                staPage = endPage;
            }
            if (staPage == 0)
            {
                staPage = 1;
            }
            // Example with geshu 20, pages 2–3 and RowCount 101: rows 20 through min(59, 99) = 59
            // are copied. The grid's last row is never included.
            int starLeakPage = (staPage - 1) * geshu;
            int endLeakPage = Math.Min(this.endPage * geshu - 1, dgvPrint.RowCount - 2);

            MingXiBiao mb = new MingXiBiao();
            mb.NewTable();
            DataGridView dgv = mb;
            int j = 0;
            for (int i = starLeakPage; i < endLeakPage + 1; i++)
            {
                dgv.Rows.Add();
                dgv.Rows[j].Height = dgvPrint.Rows[i].Height;
                for (int celln = 0; celln < dgvPrint.ColumnCount; celln++)
                {
                    dgv.Rows[j].Cells[celln].Value = dgvPrint.Rows[i].Cells[celln].Value;
                }
                j++;
            }
            dgvPrint = dgv;
            currentPage = staPage;
        }

        //字体居中
        public void liaopaibiaoti()
        {
            // Margins come from TableSetup values scaled by 3.98 and rounded through met.ceiling.
            PLeft = met.ceiling(TableSetup.Lb_ymzbj * 3.98, 1);
            PTop = met.ceiling(TableSetup.Lb_ymsbj * 3.98, 1);
            PBottom = met.ceiling(TableSetup.Lb_ymxbj * 3.98, 1);
            StrFormat.Alignment = StringAlignment.Center;
            StrFormat.LineAlignment = StringAlignment.Center;
            StrFormat.Trimming = StringTrimming.EllipsisCharacter; //文本超出边框省略
            string tmp = "";
            bool flag;
            // When enabled with a non-empty bh, rows with empty GG and a 2–19 character MC name
            // act as group titles. Each later non-title row gets the latest title in its MC Tag.
            if (TableSetup.Lpxsfgzf == true && bh != "")
            {
                tmp = "";
                for (int i = 0; i < dgvPrint.RowCount - 1; i++)
                {
                    string title = string.Concat(dgvPrint["MC", i].Value);
                    if (string.Concat(dgvPrint["GG", i].Value) == "" && title.Length > 1 && title.Length < 20)
                    {
                        tmp = title;
                    }
                    else if (tmp != "")
                    {
                        dgvPrint["MC", i].Tag = tmp;
                    }
                }
            }
            flag = false;
            // flag records whether any row is hidden or has an empty SL, meaning filtering would
            // change anything.
            for (int i = 0; i < dgvPrint.RowCount - 1; i++)
            {
                if (dgvPrint.Rows[i].Visible == false || string.Concat(dgvPrint["SL", i].Value) == "")
                {
                    flag = true;
                    break;
                }
            }
            // For modes other than "0", the grid is left as is when nothing would be filtered or
            // when printing a selection; mode "0" always rebuilds.
            if (TableSetup.Lb_lpys != "0")
            {
                if (flag == false)
                {
                    return;
                }
                if (dlgPrint.PrinterSettings.PrintRange == PrintRange.Selection)
                {
                    return;
                }
            }
            MingXiBiao mb = new MingXiBiao();
            mb.NewTable();
            DataGridView dgv = mb;
            int row = 0;
            for (int i = 0; i < dgvPrint.RowCount - 1; i++)
            {
                bool print = false;
                //number行数
                int number = 1;
                // Mode "1" keeps rows with both GG and SL filled, even hidden ones, and repeats
                // each row by the number after the first '*' in SL. The other modes keep visible
                // rows whose SL is filled, one copy each.
                if (TableSetup.Lb_lpys != "1")
                {
                    if (dgvPrint.Rows[i].Visible == true && string.Concat(dgvPrint["SL", i].Value) != "")
                    {
                        print = true;
                    }
                }
                else if (string.Concat(dgvPrint["GG", i].Value) != "" && string.Concat(dgvPrint["SL", i].Value) != "")
                {
                    string[] arr = dgvPrint["SL", i].Value.ToString().Split(new char[] { '*' });
                    if (arr.Length > 1)
                    {
                        number = mb.TextToInt(arr[1]);
                    }
                    print = true;
                }
                if (print == false)
                {
                    continue;
                }
                // If TextToInt yields 0 or less, the row gets no copies.
                for (int k = 0; k < number; k++)
                {
                    dgv.Rows.Add();
                    dgv.Rows[row].Height = dgvPrint.Rows[i].Height;
                    for (int celln = 0; celln < dgvPrint.ColumnCount; celln++)
                    {
                        dgv.Rows[row].Cells[celln].Value = dgvPrint.Rows[i].Cells[celln].Value;
                    }
                    // Tags are not carried over with cell values, so the group title is copied
                    // across explicitly.
                    if (TableSetup.Lpxsfgzf == true)
                    {
                        dgv["MC", row].Tag = dgvPrint["MC", i].Tag;
                    }
                    row++;
                }
            }
            dgvPrint = dgv;
        }

        //使用PrintPage方式打印
        public void dayinjiyingbianju(int PL)
        {
            currentRow = 0;
            currentPage = 1;
            dayin++;
            if (PL != 0)
            {
                PLeft = PL;
            }
            else
            {
                PLeft = met.ceiling(TableSetup.Lb_ymzbj * 3.98, 1);
            }
            PTop = met.ceiling(TableSetup.Lb_ymsbj * 3.98, 1);
            PBottom = met.ceiling(TableSetup.Lb_ymxbj * 3.98, 1);
            // Without a positive top hard margin, no hard-margin adjustment is applied, not even a
            // left one.
            if (!(moveTop > 0))
            {
                return;
            }
            int left = met.ceiling(moveLeft * 3.98, 1);
            int top = met.ceiling(moveTop * 3.98, 1);
            // Subtracting from PTop and adding the same to PBottom moves the content up while
            // keeping PHeigh − PTop − PBottom unchanged.
            PTop -= top;
            PBottom += top;
            PLeft -= left;
        }

        /// <summary>
        /// Builds a 32-bit ARGB bitmap with one pixel per matrix cell, setting pixels one by one.
        /// </summary>
        public static Bitmap toBitmap(ByteMatrix matrix)
        {
            int width = matrix.Width;
            int height = matrix.Height;
            Bitmap bmap = new Bitmap(width, height, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
            for (int x = 0; x < width; x++)
            {
                for (int y = 0; y < height; y++)
                {
                    // A cell value of -1 becomes white, and every other value becomes black.
                    bmap.SetPixel(x, y, matrix.get_Renamed(x, y) != -1 ? ColorTranslator.FromHtml("black") : ColorTranslator.FromHtml("white"));
                }
            }
            return bmap;
        }
    }
}
