/*
 * Prints a grid table across pages, with an optional cover page, a heading, column titles, body
 * rows and a footer. HeadTextSplit runs first. It parses the title, labels and margins, picks the
 * printable columns with their widths and fonts, and may replace dgvPrint with a copy that holds
 * only visible rows. ComputeTotalPage and YeMaFanWei repeat the page-filling rule that
 * dgvPrinter_PrintPage uses, so page counts and page-range trimming match what is drawn: rows are
 * added until the scaled height passes PHeigh - PBottom, and NeedNewPage can break a page early.
 * dgvPrinter_PrintPage draws one page per call and carries PTop, currentRow and currentPage from
 * one call to the next.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Windows.Forms;
using Publics;
using Ediagram;

namespace DataTables
{

    /// <summary>
    /// Margins, page size, the grid, the pen and brush, the page counters and the setup objects
    /// used below all come from Print_Base; this class fills or updates them for a table layout.
    /// </summary>
    public class Print_Table : Print_Base
    {
        SolidBrush textBrush = new SolidBrush(Color.FromArgb(0, 0, 0));//输出字体颜色

        /// <summary>
        /// 需要打印的列集合
        /// </summary>
        private List<string> listColCode = new List<string>();

        /// <summary>
        /// 列宽数组,第一个为左边距
        /// </summary>
        private int[] maxWidth;

        /// <summary>
        /// 明细栏各列宽度之和
        /// </summary>
        private int SumWidth;

        /// <summary>
        /// 加了页边距后的宽度
        /// </summary>
        private int PageWidth;

        /// <summary>
        /// 初始上边距
        /// </summary>
        private int OriginTop;

        /// <summary>
        /// 列标题字体集合
        /// </summary>
        private Font[] columFontCollection;

        /// <summary>
        /// Set after the cover has taken a whole page, so the next page event goes on to the table;
        /// it is cleared when the job ends so a new job prints the cover again.
        /// </summary>
        private bool coverPrinted;//封面是否已打印
        /// <summary>
        /// Reloaded for each body row from a byte[] cell value, and null when that cell holds
        /// anything else.
        /// </summary>
        private RowProp cRowProp;//行显示标记

        /// <summary>
        /// 需要打印横分隔线的关键字
        /// </summary>
        private string[] lineKeys;
        /// <summary>
        /// 标题
        /// </summary>
        private string titleText;
        /// <summary>
        /// 左上栏标签
        /// </summary>
        private string leftLabel;
        /// <summary>
        /// 右上栏标签
        /// </summary>
        private string rightLabel;

        /// <summary>
        /// 获取打印所需的列宽,设置打印表头
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public override void HeadTextSplit()
        {
            //标题和左右栏标签
            string[] btz = TableSetup.Lb_bt.Split('_');
            // Split always returns at least one element, so the title is always set even when
            // Lb_bt has no '_'.
            titleText = btz[0];//标题内容
            // The labels are replaced only when Lb_bt has at least three '_' parts; otherwise they
            // keep their earlier values, which are null at first and print as nothing when
            // concatenated.
            if (btz.Length > 2)
            {
                leftLabel = btz[1];
                rightLabel = btz[2];
            }

            // HeadText must hold at least three ';'-separated parts, otherwise the indexing below
            // throws.
            string[] dsbt = HeadText.Split(';');
            bh = dsbt[0];
            xm = dsbt[1];
            lc_gj = dsbt[2];

            //页边距
            PTop = met.ceiling(TableSetup.Lb_ymsbj * 3.98, 1);
            // The bottom and left margins use the same conversion and rounding as the top margin.
            PBottom = met.ceiling(TableSetup.Lb_ymxbj * 3.98, 1);
            PLeft = met.ceiling(TableSetup.Lb_ymzbj * 3.98, 1);
            // PrintHead and the page handler both move PTop down, so the starting top is kept here
            // and restored on every page.
            OriginTop = PTop;

            // These settings center header and cell text in its rectangle both ways and end
            // overflowing text with an ellipsis.
            StrFormat.Alignment = StringAlignment.Center;
            StrFormat.LineAlignment = StringAlignment.Center;
            StrFormat.Trimming = StringTrimming.EllipsisCharacter;

            //不打印时间
            if (!TableSetup.Dysj)
            {
                // An empty time also moves the page number in the footer further right (180
                // instead of 90).
                time = "";
            }

            // Each part is a key that is searched for in a row's text to decide whether that row
            // gets a horizontal separator.
            lineKeys = TableSetup.Dyhfgx.Split(',');
            // Reset so calling this method again does not append the columns a second time.
            listColCode = new List<string>();

            #region 得到打印字段
            // With no list, or a list of ten or fewer names, the visible grid columns are taken in
            // grid order; otherwise the order comes from Lb_lmpl, and each of its names must exist
            // as a grid column.
            if (GlobalSetup.Lb_lmpl == null || GlobalSetup.Lb_lmpl.Count <= 10)
            {
                for (int i = 0; i < dgvPrint.ColumnCount; i++)
                {
                    string code = dgvPrint.Columns[i].Name;
                    if (dgvPrint.Columns[i].Visible && code != "" && code != "")
                    {
                        listColCode.Add(code);
                    }
                }
            }
            else
            {
                for (int i = 0; i < GlobalSetup.Lb_lmpl.Count; i++)
                {
                    if (dgvPrint.Columns[GlobalSetup.Lb_lmpl[i]].Visible && GlobalSetup.Lb_lmpl[i] != "" && GlobalSetup.Lb_lmpl[i] != "")
                    {
                        listColCode.Add(GlobalSetup.Lb_lmpl[i]);
                    }
                }
            }
            #endregion

            //打印字段数加上左边距一列+1
            maxWidth = new int[listColCode.Count + 1];
            columFontCollection = new Font[listColCode.Count];//定义列标题字体集合
            SumWidth = 0;

            // Slot 0 of maxWidth is the left margin, so column i's width goes into slot i+1; with
            // three columns, maxWidth has four slots.
            for (int i = 0; i < listColCode.Count; i++)
            {
                //明细栏列的宽度
                maxWidth[i + 1] = met.ceiling(dgvPrint.Columns[listColCode[i]].Width / EssInfo.xtxsbl, 1);

                //明细栏列的字体
                columFontCollection[i] = (Font)dgvPrint.Columns[listColCode[i]].InheritedStyle.Font;

                // Each width is the grid width divided by EssInfo.xtxsbl and rounded by
                // met.ceiling; for example, if that gives 100, 80 and 120, SumWidth is 300.
                SumWidth += maxWidth[i + 1];
            }

            #region 左右居中
            if (TableSetup.Spjz)
            {
                // Centering splits the free space evenly: PWidth 827 and SumWidth 700 give PLeft
                // 63 after integer division, and a table wider than the page gives a negative
                // margin.
                PLeft = (PWidth - SumWidth) / 2;//调整左右边距
            }
            #endregion

            // PageWidth is the x position of the table's right border, not a width measured from
            // zero.
            PageWidth = SumWidth + PLeft;
            // Column left edges are built as running sums that start with maxWidth[0], so the
            // first column begins at PLeft.
            maxWidth[0] = PLeft;

            #region 去掉隐藏行
            bool hasHidden = false;
            // Here and in every row loop below, the grid's last row is left out.
            for (int i = 0; i < dgvPrint.RowCount - 1; i++)
            {
                if (!dgvPrint.Rows[i].Visible)
                {
                    hasHidden = true;
                    break;
                }
            }

            // No copy is made when every row is visible, or when only the selection is being
            // printed.
            if (!hasHidden || dlgPrint.PrinterSettings.PrintRange == PrintRange.Selection)
                return;

            // Values are copied by column index, so the copy must have the same column positions
            // as dgvPrint; only row heights and values carry over, not styles.
            MingXiBiao mxb = new MingXiBiao();
            mxb.NewTable();

            int index = 0;
            for (int i = 0; i < dgvPrint.RowCount - 1; i++)
            {
                if (!dgvPrint.Rows[i].Visible)
                    continue;

                mxb.Rows.Add();
                mxb.Rows[index].Height = dgvPrint.Rows[i].Height;

                for (int j = 0; j < dgvPrint.ColumnCount; j++)
                {
                    mxb.Rows[index].Cells[j].Value = dgvPrint.Rows[i].Cells[j].Value;
                }

                index++;
            }

            // From here on, pagination and drawing see only the visible rows.
            dgvPrint = mxb;
            #endregion
        }

        /// <summary>
        /// 获取所有页数
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public override void ComputeTotalPage()
        {
            int total = 0;//总页数
            int row = 0;//当前行
            int height = 0;//当前页已用高度

            // Each pass of the outer loop lays out one page until every row except the last has
            // been placed.
            while (row < dgvPrint.RowCount - 1)
            {
                //首页或每页都有表头时，留出表头高度
                if (total != 0 && !TableSetup.Myybt)
                    height = PTop + 44;
                else
                    height = PTop + 129;

                //限制行高
                if (dgvPrint.Rows[row].Height > 910)
                {
                    // Only the row that begins a page is capped, and the cap is written back to
                    // the grid, so later layout passes and drawing see the capped height.
                    dgvPrint.Rows[row].Height = 910;
                }

                //安排表体至当前页
                int pageStart = row;
                // The row == pageStart clause always puts at least one row on a page, even one
                // taller than the free space; without it the outer loop would never advance.
                while ((height + met.ceiling(dgvPrint.Rows[row].Height / EssInfo.xtxsbl, 1) <= PHeigh - PBottom || row == pageStart) && row < dgvPrint.RowCount - 1)
                {
                    height += met.ceiling(dgvPrint.Rows[row].Height / EssInfo.xtxsbl, 1);
                    row++;

                    // Called with the index of the next row, so a group that starts there and does
                    // not fit below the current height ends this page.
                    if (NeedNewPage(row, height))
                        break;
                }

                total++;
            }

            totalPage = total;
        }

        /// <summary>
        /// 判断从指定行开始的整组行是否需要另起一页
        /// </summary>
        /// <param name="Row"></param>
        /// <param name="PrintHeight"></param>
        /// <returns></returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private bool NeedNewPage(int Row, int PrintHeight)
        {
            //未启用整组不分页
            if (!TableSetup.lzagjfydy)
                return false;

            // A row whose title_table text is longer than 200 characters starts a group; every row
            // up to the next such row belongs to that group.
            string str = string.Concat(dgvPrint["title_table", Row].Value);

            //不是组的首行
            if (str.Length <= 200)
                return false;

            // The group height adds up Rows[].Height as stored, without the EssInfo.xtxsbl scaling
            // applied to PrintHeight.
            int groupHeight = dgvPrint.Rows[Row].Height;

            for (int i = Row + 1; i < dgvPrint.RowCount - 1; i++)
            {
                string next = string.Concat(dgvPrint["title_table", i].Value);

                if (next.Length > 200)
                    break;

                groupHeight += dgvPrint.Rows[i].Height;
            }

            // For example, with PHeigh - PBottom at 1000, PrintHeight 900 and a group of 150, the
            // result is true and the group moves to a new page.
            return PrintHeight + groupHeight > PHeigh - PBottom;
        }

        /// <summary>
        /// 设置预览打印页码范围
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public override void YeMaFanWei()
        {
            //页码与该页最后一行的对应关系
            Hashtable ht = new Hashtable();
            // ht maps each 1-based page number to the index of the last row on that page.
            int height = 0;
            int page = 0;

            // Uses the same fit rule and header reserve as ComputeTotalPage, so its page numbers
            // match totalPage.
            for (int row = 0; row < dgvPrint.RowCount - 1; row++)
            {
                if (page != 0 && !TableSetup.Myybt)
                    height = PTop + 44;
                else
                    height = PTop + 129;

                int pageStart = row;
                while ((height + met.ceiling(dgvPrint.Rows[row].Height / EssInfo.xtxsbl, 1) <= PHeigh - PBottom || row == pageStart) && row < dgvPrint.RowCount - 1)
                {
                    height += met.ceiling(dgvPrint.Rows[row].Height / EssInfo.xtxsbl, 1);
                    row++;

                    if (NeedNewPage(row, height))
                        break;
                }

                // The inner loop leaves row one past the last row that fit, so stepping back one
                // stores it. For example, if rows 0–4 fit, row ends at 5 and 4 is stored; the for
                // increment then starts the next page at row 5.
                row -= 1;
                page++;
                // After the step back, row is the last row that fit, and the for increment starts
                // the next page one row later.
                ht.Add(page, row);
            }

            //校正起止页
            if (staPage == 0)
                staPage = 1;

            // The requested range is clamped: a start page of 0 becomes 1, the end page cannot
            // pass the page count, and the start page cannot come after the end page.
            if (endPage > ht.Count)
                endPage = ht.Count;

            if (staPage > endPage)
                staPage = endPage;

            int startRow = 0;
            int endRow = 0;

            // The first kept row is one past the last row of the page before; with ht {1:4, 2:9,
            // 3:14}, pages 2 to 3 keep rows 5 through 14.
            if (staPage > 1)
                startRow = (int)ht[staPage - 1] + 1;

            endRow = (int)ht[endPage];

            //只保留所选页的行
            MingXiBiao mxb = new MingXiBiao();
            mxb.NewTable();

            int index = 0;
            for (int row = startRow; row < endRow + 1; row++)
            {
                mxb.Rows.Add();
                mxb.Rows[index].Height = dgvPrint.Rows[row].Height;

                // Unlike the hidden-row copy, this copy keeps a MistyRose row background.
                if (dgvPrint.Rows[row].DefaultCellStyle.BackColor == Color.MistyRose)
                {
                    mxb.Rows[index].DefaultCellStyle.BackColor = Color.MistyRose;
                }

                for (int col = 0; col < dgvPrint.ColumnCount; col++)
                {
                    mxb.Rows[index].Cells[col].Value = dgvPrint.Rows[row].Cells[col].Value;
                }

                index++;
            }

            dgvPrint = mxb;
            // Page numbering in the footer continues from the first selected page, not from 1.
            currentPage = staPage;
        }

        /// <summary>
        /// 打印表头：标志、标题、编号及左右栏
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private void PrintHead(System.Drawing.Printing.PrintPageEventArgs e)
        {
            // Restoring PTop first keeps the heading at the same place on every page that prints
            // it.
            PTop = OriginTop;

            Font font = new Font("宋体", 22f, FontStyle.Bold);
            // The logo is drawn only when this file exists; each call loads a new Bitmap from it.
            string logoPath = EssInfo.confPath + "bitmap\\xmdsj.png";
            int center = PWidth / 2;

            //标志图片
            if (File.Exists(logoPath))
            {
                e.Graphics.DrawImage(new Bitmap(logoPath), center - 140, PTop + 5, 40, 40);
            }

            //标题
            e.Graphics.DrawString(titleText, font, DrawBrush, new PointF(center + 30, PTop + 30), StrFormat);

            font = new Font("宋体", 12f, FontStyle.Regular);

            //编号
            if (bh.Length > 1)
            {
                e.Graphics.DrawString("" + bh, font, DrawBrush, new PointF(PWidth - 153, PTop + 25), StrFormat);
            }

            // Drawn only when Dygmz is set and arrStr is not null; the three TableSetup values are
            // joined with empty strings between them.
            if (TableSetup.Dygmz && arrStr != null)
            {
                string[] Str2 = new string[5];
                Str2[0] = TableSetup.Kzdj;
                Str2[1] = "";
                Str2[2] = TableSetup.Tqd;
                Str2[3] = "";
                Str2[4] = TableSetup.Mgcs;

                string str = string.Concat(Str2);
                e.Graphics.DrawString(str, font, DrawBrush, new PointF(PWidth - 158, PTop + 45), StrFormat);
            }

            font = new Font("宋体", 14f, FontStyle.Regular);

            //左上栏及右上栏
            e.Graphics.DrawString(leftLabel + xm, font, DrawBrush, maxWidth[0] + 30, PTop + 60);
            e.Graphics.DrawString(rightLabel + lc_gj, font, DrawBrush, center - 30, PTop + 60);

            // The 85 added here plus the 44-high column-title row equals the 129 reserved by the
            // pagination loops for a page with a heading.
            PTop += 85;
        }

        /// <summary>
        /// 报表表格打印
        /// </summary>
        /// <param name="sende"></param>
        /// <param name="e"></param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public override void dgvPrinter_PrintPage(object sende, System.Drawing.Printing.PrintPageEventArgs e)
        {
            //打印封面
            if (TableSetup.Dyfm && dgv3 != null && dgv3.RowCount > 1 && !coverPrinted)
            {
                // The cover takes a whole page: the method returns with HasMorePages set and
                // currentPage unchanged, so the table begins on the next page as page 1.
                DaYinFengMian(e);
                coverPrinted = true;
                e.HasMorePages = true;
                return;
            }

            //首页或每页都打印表头
            if (currentPage != 1 && !TableSetup.Myybt)
                PTop = OriginTop;
            else
                PrintHead(e);

            // top is the running y position for this page; height starts as the column-title row
            // height and is reused for each body row.
            int top = PTop;//当前打印位置
            int height = 44;//列标题行高
            int left = 0;//当前列左边界

            #region 列标题
            for (int i = 0; i < listColCode.Count; i++)
            {
                // Left edges are running sums: with PLeft 50 and widths 100 and 80, columns start
                // at 50 and 150, and PageWidth is 230.
                left += maxWidth[i];
                RectangleF rect = new RectangleF(left, top + 2, maxWidth[i + 1], height);
                e.Graphics.DrawString(dgvPrint.Columns[listColCode[i]].HeaderText, columFontCollection[i], DrawBrush, rect, StrFormat);
                // Each title cell draws only its left edge; the right border, top line and bottom
                // line follow after the loop.
                e.Graphics.DrawLine(p, left, top, left, top + height);
            }

            e.Graphics.DrawLine(p, PageWidth, top, PageWidth, top + height);
            e.Graphics.DrawLine(p, maxWidth[0], top, PageWidth, top);
            top += height;
            e.Graphics.DrawLine(p, maxWidth[0], top, PageWidth, top);
            #endregion

            #region 表体
            // Same fit rule as ComputeTotalPage and YeMaFanWei, so each page ends at the row the
            // page count assumed.
            int pageStart = currentRow;
            while ((top + met.ceiling(dgvPrint.Rows[currentRow].Height / EssInfo.xtxsbl, 1) <= PHeigh - PBottom || currentRow == pageStart) && currentRow < dgvPrint.RowCount - 1)
            {
                //行显示标记
                if (dgvPrint["", currentRow].Value is byte[])
                    cRowProp = RowProp.Read_RowProp((byte[])dgvPrint["", currentRow].Value);
                else
                    cRowProp = null;

                height = met.ceiling(dgvPrint.Rows[currentRow].Height / EssInfo.xtxsbl, 1);

                //行背景色
                if (cRowProp != null && cRowProp.Color.Length > 1)
                {
                    RectangleF rect = new RectangleF(maxWidth[0], top, PageWidth - maxWidth[0], height);
                    e.Graphics.FillRectangle(new SolidBrush(ColorTranslator.FromHtml(cRowProp.Color)), rect);
                }

                string rowText = string.Concat(dgvPrint["", currentRow].Value);

                // Merged rows are drawn once across the table width instead of cell by cell.
                if (cRowProp != null && cRowProp.Merge && string.Concat(dgvPrint["", currentRow].Value) == "")
                {
                    #region 合并行
                    // Text longer than 200 characters is read as a Base64 image; any failure is
                    // swallowed, so the row stays blank but its lines are still drawn.
                    if (rowText.Length > 200)
                    {
                        //图片
                        try
                        {
                            Bitmap bmp = (Bitmap)E_dgv.Base64ToBitmap(rowText);

                            // Images taller than 930 are shrunk with met.ZoomPicture before they
                            // are placed.
                            if (bmp.Height > 930)
                            {
                                bmp = (Bitmap)met.ZoomPicture(bmp, 720, 930);
                            }

                            int offset = 0;

                            if (cRowProp.ImageAlign == "")
                            {
                                cRowProp.ImageAlign = TableSetup.Hsx_tpdq;
                            }

                            // Everything after the first character of ImageAlign is an extra
                            // offset, read with met.TextToInt.
                            string move = cRowProp.ImageAlign.Length > 1 ? cRowProp.ImageAlign.Substring(1) : "";

                            if (cRowProp.ImageAlign.Contains(""))
                            {
                                // Centers the image in the table width and adds the offset; for a
                                // table width of 700, an image of 300 and an offset of 10, this
                                // gives 210.
                                offset = (PageWidth - maxWidth[0] - bmp.Width) / 2 + met.TextToInt(move);
                            }
                            else if (cRowProp.ImageAlign.Contains(""))
                            {
                                // Places the image from the table's left edge, 20 in when no
                                // offset is given.
                                offset = move != "" ? met.TextToInt(move) : 20;
                            }
                            else if (cRowProp.ImageAlign.Contains(""))
                            {
                                // Right-aligns the image to the table's right edge, 20 in when no
                                // offset is given.
                                offset = PageWidth - maxWidth[0] - bmp.Width + (move != "" ? met.TextToInt(move) : -20);
                            }

                            e.Graphics.DrawImage(bmp, maxWidth[0] + offset, top + 1, bmp.Width, bmp.Height);
                        }
                        catch
                        {
                        }
                    }
                    else if (rowText.Length > 0)
                    {
                        //文字
                        Font font = new Font("宋体", (float)cRowProp.FontSize, FontStyle.Regular);
                        // Centers the text by treating FontSize as its height; a row of 40 with
                        // size 12 gives top + 14 - 3 = top + 11.
                        int y = top + (height - cRowProp.FontSize) / 2 - 3;
                        int x = maxWidth[0] + 30;

                        if (cRowProp.FontAlign == "")
                        {
                            // This branch centers on the page's midpoint, PWidth / 2, not on the
                            // table's midpoint.
                            x = PWidth / 2;
                            StringFormat format = new StringFormat();
                            format.Alignment = StringAlignment.Center;
                            e.Graphics.DrawString(rowText, font, Brushes.Black, x, y, format);
                        }
                        else
                        {
                            e.Graphics.DrawString(rowText, font, Brushes.Black, x, y, StringFormat.GenericDefault);
                        }
                    }

                    // A merged row draws only its left edge, top line and bottom line here; the
                    // right edge is drawn after the branch for every row.
                    e.Graphics.DrawLine(p, maxWidth[0], top, maxWidth[0], top + height);
                    e.Graphics.DrawLine(p, maxWidth[0], top, PageWidth, top);
                    e.Graphics.DrawLine(p, maxWidth[0], top + height, PageWidth, top + height);
                    #endregion
                }
                else
                {
                    #region 各单元格
                    left = 0;

                    for (int i = 0; i < listColCode.Count; i++)
                    {
                        left += maxWidth[i];

                        if (listColCode[i] == "")
                        {
                            //图表列
                            if (dgvPrint["", currentRow].Value is byte[])
                            {
                                try
                                {
                                    // The byte[] value is read as a List_diagram; it is centered
                                    // vertically on the larger of its own height and Lb_hg and
                                    // horizontally by half of (column width - 180); any error
                                    // shows a message box and the page goes on.
                                    lis = (List_diagram)List_diagram.ExRead(dgvPrint["", currentRow].Value);
                                    int offsetY = (height - Math.Max(lis.diaHeight, TableSetup.Lb_hg)) / 2;
                                    int offsetX = met.ceiling((dgvPrint.Columns[""].Width - 180) / 2, 1);
                                    lis.DiagramPaint(e.Graphics, left + offsetX, top + offsetY, true);
                                }
                                catch (Exception ex)
                                {
                                    MessageBox.Show(ex.Message);
                                }
                            }
                        }
                        else
                        {
                            // string.Concat turns a null cell into an empty string, so empty cells
                            // draw no text but still get their lines.
                            string value = string.Concat(dgvPrint[listColCode[i], currentRow].Value);

                            if (value.Length > 0)
                            {
                                RectangleF rect = new RectangleF(left, top + 2, maxWidth[i + 1], height);

                                // In the branches below, long text in one column drops to a 9pt
                                // font, two other columns print only when TableSetup.Dycd or Dyzl
                                // is set, and every other column prints in its own column font.
                                if (listColCode[i] == "" && value.Length > 26)
                                {
                                    //文字较长时用小字体
                                    e.Graphics.DrawString(value, new Font("宋体", 9f, FontStyle.Regular), DrawBrush, rect, StrFormat);
                                }
                                else if (listColCode[i] == "")
                                {
                                    if (TableSetup.Dycd)
                                    {
                                        e.Graphics.DrawString(value, columFontCollection[i], DrawBrush, rect, StrFormat);
                                    }
                                }
                                else if (listColCode[i] == "")
                                {
                                    if (TableSetup.Dyzl)
                                    {
                                        e.Graphics.DrawString(value, columFontCollection[i], DrawBrush, rect, StrFormat);
                                    }
                                }
                                else
                                {
                                    e.Graphics.DrawString(value, columFontCollection[i], DrawBrush, rect, StrFormat);
                                }
                            }
                        }

                        //横分隔线
                        if (listColCode[i] == "" && !lc_gj.Contains("") && TableSetup.Dyhfgx.Length >= 2)
                        {
                            if (string.Concat(dgvPrint["", currentRow].Value) != "")
                            {
                                string mark = string.Concat(dgvPrint["", currentRow].Value);

                                for (int j = 0; j < lineKeys.Length; j++)
                                {
                                    // Each matching key draws the same line again, so several
                                    // matches give one visible line.
                                    if (mark.Contains(lineKeys[j]))
                                    {
                                        e.Graphics.DrawLine(p, left, top, left + maxWidth[i + 1], top);
                                    }
                                }
                            }
                        }
                        else
                        {
                            e.Graphics.DrawLine(p, left, top, left + maxWidth[i + 1], top);
                        }

                        e.Graphics.DrawLine(p, left, top, left, top + height);
                    }
                    #endregion
                }

                // The right border is drawn for every row, merged or not.
                e.Graphics.DrawLine(p, PageWidth, top, PageWidth, top + height);
                top += height;
                currentRow++;

                // The group check runs after each row, with top as the height used so far, so the
                // next group that would not fit moves to the following page.
                if (NeedNewPage(currentRow, top))
                    break;
            }
            #endregion

            // Closes the table under the last row printed on this page.
            e.Graphics.DrawLine(p, maxWidth[0], top, PageWidth, top);

            #region 页脚
            Font footFont = new Font("宋体", 12f, FontStyle.Regular);

            // Without a '_', or with '_' as the first character (IndexOf returns 0), Lb_yj prints
            // as one string; otherwise its first two parts print at x offsets 25 and 210.
            if (TableSetup.Lb_yj.IndexOf('_') <= 0)
            {
                e.Graphics.DrawString(TableSetup.Lb_yj, footFont, DrawBrush, maxWidth[0] + 25, PHeigh - PBottom + 5);
            }
            else
            {
                string[] yj = TableSetup.Lb_yj.Split('_');
                e.Graphics.DrawString(yj[0], footFont, DrawBrush, maxWidth[0] + 25, PHeigh - PBottom + 5);
                e.Graphics.DrawString(yj[1], footFont, DrawBrush, maxWidth[0] + 210, PHeigh - PBottom + 5);
            }

            string pageText = string.Concat(new object[] { "", currentPage, "", totalPage, "", time });
            // The page text moves 180 right of the page center when no time is printed and 90 when
            // a time is printed.
            e.Graphics.DrawString(pageText, footFont, DrawBrush, e.PageBounds.Width / 2 + (time == "" ? 180 : 90), PHeigh - PBottom + 5);
            #endregion

            //还有下一页
            if (currentPage <= totalPage && currentRow < dgvPrint.RowCount - 1)
            {
                currentPage++;
                e.HasMorePages = true;
                return;
            }

            #region 打印结束，恢复设置
            // Called with the centered left margin when Spjz is set, otherwise with 0.
            dayinjiyingbianju(TableSetup.Spjz ? (PWidth - SumWidth) / 2 : 0);
            // The saved top is taken from PTop after that call, for the next job.
            OriginTop = PTop;

            if (moveTop > 0f)
            {
                // Recomputes the right border and left margin from PLeft the same way
                // HeadTextSplit does.
                PageWidth = SumWidth + PLeft;
                maxWidth[0] = PLeft;
            }

            // Cleared so the next job prints its cover again.
            coverPrinted = false;
            e.HasMorePages = false;

            //打印次数加一
            if (textBox_ydy != null && dayin > 1)
            {
                // When textBox_ydy exists and dayin is above 1, the lock box is checked and the
                // count in textBox_ydy goes up by one, after being read with met.TextToInt.
                checkBox_lock.Checked = true;
                textBox_ydy.Text = (met.TextToInt(textBox_ydy.Text) + 1).ToString();
            }
            #endregion
        }
    }
}
