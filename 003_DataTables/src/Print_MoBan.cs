/*
 * Prints the rows of the grid dgvPrint on a template layout: a title header, a band of column
 * names, ruled data rows and a footer with page text. The other methods rely on HeadTextSplit
 * having run first. It splits the header text, scales the margins, and builds per-column widths
 * and fonts for the visible columns. It can also swap dgvPrint for a copy that holds only the
 * visible rows. ComputeTotalPage and YeMaFanWei walk the rows with the same fit rule as the page
 * handler, to count pages and to cut dgvPrint down to a page range. dgvPrinter_PrintPage then runs
 * once per page, moving currentRow and currentPage forward, and after the last page
 * ShiftPageOrigin resets the state for another run.
 */
using Ediagram;
using Earth;
using Publics;
using System;
using NPOI.HPSF;
using System.Drawing;
using System.Collections;
using System.Drawing.Printing;
using System.Windows.Forms;
using System.Collections.Generic;
using System.IO;
using System.Runtime.CompilerServices;

namespace DataTables
{
    /// <summary>
    /// 标准打印模板相关打印方法
    /// </summary>
    public class Print_MoBan : Print_Base
    {
        SolidBrush blackBrush = new SolidBrush(Color.Black);
        List<string> printColumns = new List<string>(); //用于选择列打印的判断
        /// <summary>
        /// Slot 0 holds the left edge and slots 1 to n hold the column widths, so adding slots 0 to
        /// i gives the left edge of column i; with PLeft 100 and widths 80 and 120, the columns
        /// start at 100 and 180.
        /// </summary>
        int[] widArray; //对应printColumns中列的实际宽度 
        int lastWid; //对应printColumns中所有列的实际宽度的和
        int totalWid; //表格右边界
        Font[] fontArray; //对应printColumns中列的字体
        /// <summary>
        /// Top margin as it was before DrawPageHeader added 85, used to restore PTop on every page
        /// so the offset never accumulates.
        /// </summary>
        int kept_PTop; //记录页面上边距
        bool headIsWra = false;
        /// <summary>
        /// Parsed per row in dgvPrinter_PrintPage; it is null when the property cell holds 10
        /// characters or fewer.
        /// </summary>
        RowProp rp = null; //当前行属性
        /// <summary>
        /// 拆分表头
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void HeadTextSplit()
        {
            // HeadText must hold at least three ';'-separated parts, or indexing t[2] throws.
            string[] t = this.HeadText.Split(';');
            bh = t[0];
            xm = t[1];
            lc_gj = t[2];
            // Margin settings are scaled by the same 3.98 factor that ShiftPageOrigin uses, so
            // both places give equal margins.
            PTop = met.ceiling(m_setup.Lb_ymsbj * 3.98, 1);
            PBottom = met.ceiling(m_setup.Lb_ymxbj * 3.98, 1);
            PLeft = met.ceiling(m_setup.Lb_ymzbj * 3.98, 1);
            kept_PTop = PTop;
            StrFormat.Alignment = StringAlignment.Center;
            StrFormat.LineAlignment = StringAlignment.Center;
            // Cell text that does not fit its rectangle is cut with an ellipsis.
            StrFormat.Trimming = StringTrimming.EllipsisCharacter;
            if (!m_setup.Dysj)
                time = "";
            // Only visible columns are printed, in column index order; the list is rebuilt on
            // every call.
            printColumns = new List<string>();
            for (int i = 0; i < dgvPrint.ColumnCount; i++)
            {
                if (dgvPrint.Columns[i].Visible)
                    printColumns.Add(dgvPrint.Columns[i].Name);
            }
            // One extra slot, because slot 0 holds the left edge.
            widArray = new int[printColumns.Count + 1];
            fontArray = new Font[printColumns.Count];
            for (int i = 0; i < printColumns.Count; i++)
            {
                widArray[i + 1] = met.ceiling(dgvPrint.Columns[printColumns[i]].Width / MB_Setup.xtxsbl, 1);
                // Uses the column's inherited font and falls back to the grid's default cell font.
                fontArray[i] = (Font)dgvPrint.Columns[printColumns[i]].InheritedStyle.Font ?? dgvPrint.DefaultCellStyle.Font;
                lastWid += widArray[i + 1];
            }
            // Centering example: PWidth 800 and lastWid 600 give PLeft 100, so the table spans 100
            // to 700.
            if (m_setup.Spjz)
                PLeft = (PWidth - lastWid) / 2;
            totalWid = lastWid + PLeft;
            widArray[0] = PLeft;
            bool hasHiddenRow = false;
            // Like every row loop in this class, this stops before the grid's last row, which is
            // therefore never printed.
            for (int i = 0; i < dgvPrint.RowCount - 1; i++)
            {
                if (!dgvPrint.Rows[i].Visible)
                {
                    hasHiddenRow = true;
                    break;
                }
            }
            // The grid is kept unchanged when every row is visible or when the user chose to print
            // a selection.
            if (!hasHiddenRow || dlgPrint.PrinterSettings.PrintRange == PrintRange.Selection)
                return;
            //只打印可见行
            MoBan mb = new MoBan();
            mb.m_setup = m_setup;
            mb.NewTable(names, H_text);
            int target = 0;
            for (int i = 0; i < dgvPrint.RowCount - 1; i++)
            {
                if (!dgvPrint.Rows[i].Visible)
                    continue;
                mb.Rows.Add();
                mb.Rows[target].Height = dgvPrint.Rows[i].Height;
                for (int j = 0; j < dgvPrint.ColumnCount; j++)
                    mb.Rows[target].Cells[j].Value = dgvPrint.Rows[i].Cells[j].Value;
                target++;
            }
            // From here on every method sees only the rows that were visible.
            dgvPrint = mb;
        }
        /// <summary>
        /// 计算总页数
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void ComputeTotalPage()
        {
            int pages = 0;
            int drawTop = 0;
            int i = 0;
            while (i < this.dgvPrint.RowCount - 1)
            {
                // The first page reserves 129 below PTop (the 85 of the title header plus the 44
                // of the column band); later pages reserve only 44 unless Myybt repeats the header
                // on each page.
                drawTop = (pages != 0 && !m_setup.Myybt) ? PTop + 44 : PTop + 129;
                // The height limit writes back into the grid, so the printed row gets the same
                // capped height.
                if (dgvPrint.Rows[i].Height > 910)
                    dgvPrint.Rows[i].Height = 910; //限制单行最大高度
                int pageStart = i;
                // A row's printed height is its grid height divided by xtxsbl, times 1.15. The
                // pageStart test puts at least one row on each page, so a row taller than the page
                // still uses its own page instead of looping forever.
                while ((drawTop + met.ceiling(dgvPrint.Rows[i].Height / MB_Setup.xtxsbl * 1.15, 1) <= PHeigh - PBottom || i == pageStart) && i < this.dgvPrint.RowCount - 1)
                {
                    drawTop += met.ceiling(dgvPrint.Rows[i].Height / MB_Setup.xtxsbl * 1.15, 1);
                    i++;
                }
                pages++;
            }
            totalPage = pages;
        }
        /// <summary>
        /// 页面范围处理
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void YeMaFanWei()
        {
            Hashtable pagesCount = new Hashtable(); //页码对应该页最后一行的下标
            int drawTop = 0;
            int pages = 0;
            int row = 0;
            while (row < this.dgvPrint.RowCount - 1)
            {
                // Here the 129 header space is reserved only for the page that starts at row 0.
                drawTop = (row != 0 && !m_setup.Myybt) ? PTop + 44 : PTop + 129;
                int pageStart = row;
                while ((drawTop + met.ceiling(dgvPrint.Rows[row].Height / MB_Setup.xtxsbl * 1.15, 1) <= PHeigh - PBottom || row == pageStart) && row < this.dgvPrint.RowCount - 1)
                {
                    drawTop += met.ceiling(dgvPrint.Rows[row].Height / MB_Setup.xtxsbl * 1.15, 1);
                    row++;
                }
                // The inner loop stops at the first row that does not fit, so row - 1 is the last
                // row that fits. For example, if rows 0 to 4 fit, row is 5 and row 4 is stored.
                // The following row++ makes the next page start at row 5.
                row -= 1;
                pages++;
                // Key is the 1-based page number; value is the index of that page's last row.
                pagesCount.Add(pages, row);
                row++;
            }
            // The clamping runs in this order: a start of 0 becomes 1, the end is limited to the
            // page count, and then a start beyond the end is pulled down to the end.
            if (staPage == 0)
                staPage = 1;
            if (endPage > pagesCount.Count)
                endPage = pagesCount.Count;
            if (staPage > endPage)
                staPage = endPage;
            int firstRow = 0;
            // The range starts right after the previous page's last row; if page 2 ends at row 9
            // and staPage is 3, printing starts at row 10.
            if (staPage > 1)
                firstRow = (int)pagesCount[staPage - 1] + 1;
            int lastRow = (int)pagesCount[endPage];
            // The copy keeps heights, values and a MistyRose background, but no other row colour.
            MoBan mb = new MoBan();
            mb.m_setup = this.m_setup;
            mb.NewTable(names, H_text);
            int target = 0;
            for (int i = firstRow; i < lastRow + 1; i++)
            {
                mb.Rows.Add();
                mb.Rows[target].Height = dgvPrint.Rows[i].Height;
                if (dgvPrint.Rows[i].DefaultCellStyle.BackColor == Color.MistyRose)
                    mb.Rows[target].DefaultCellStyle.BackColor = Color.MistyRose;
                for (int j = 0; j < dgvPrint.ColumnCount; j++)
                    mb.Rows[target].Cells[j].Value = dgvPrint.Rows[i].Cells[j].Value;
                target++;
            }
            dgvPrint = mb;
            // Footer numbering continues from the chosen start page rather than from 1.
            currentPage = staPage;
        }
        /// <summary>
        /// 打印页眉
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void DrawPageHeader(PrintPageEventArgs e)
        {
            // Restoring PTop first keeps repeated header calls from pushing the page down again
            // and again.
            PTop = kept_PTop;
            Font font = new Font(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81748), 22, FontStyle.Bold);
            string imgPath = EssInfo.confPath + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81756);
            SizeF size_title = e.Graphics.MeasureString(m_setup.Lb_bt, font);
            // Half the title width; the optional 45×45 image is placed 60 units left of the
            // title's start, so it sits beside the centred title.
            int pianyiX = (int)size_title.Width / 2;
            if (File.Exists(imgPath))
                e.Graphics.DrawImage(new Bitmap(imgPath), e.PageBounds.Width / 2 - pianyiX - 60, PTop, 45, 45);
            // StrFormat centres both ways, so the point is the centre of the title.
            e.Graphics.DrawString(m_setup.Lb_bt, font, DrawBrush, new Point(e.PageBounds.Width / 2, PTop + 30), StrFormat);
            // The bh value is printed only when it has more than one character.
            if (bh.Length > 1)
                e.Graphics.DrawString(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81776) + bh, new Font("宋体", 12, FontStyle.Regular), DrawBrush, PLeft + 7, PTop + 10);
            e.Graphics.DrawString(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81794) + xm, new Font(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81808), 14, FontStyle.Regular), DrawBrush, PLeft + 7, PTop + 60);
            // Its horizontal position depends on Hxdy: PLeft + 550 when set, PLeft + 410
            // otherwise.
            e.Graphics.DrawString(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81816) + lc_gj, new Font(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81826), 14, FontStyle.Regular), DrawBrush, m_setup.Hxdy ? PLeft + 550 : PLeft + 410, PTop + 60);
            // Moves the content start below the header; with the 44 column band this gives the 129
            // used in page counting.
            PTop += 85;
        }
        /// <summary>
        /// 绑定DataGridView打印数据
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void dgvPrinter_PrintPage(object sende, PrintPageEventArgs e)
        {
            Font h_font;
            RectangleF rect;
            int m = 0; //记录高度
            int n = 0; //行高
            int w = 0; //记录宽度
            string txt; //单元格内容
            string rowText; //合并行内容
            Font t_font; //合并行字体
            StringFormat sf;
            // The title header is drawn on page 1, and on every page when Myybt is set; other
            // pages start at the saved top margin.
            if (currentPage != 1 && !m_setup.Myybt)
                PTop = kept_PTop;
            else
                DrawPageHeader(e);
            m = PTop;
            n = 44;
            w = 0;
            for (int i = 0; i < printColumns.Count; i++) //表头列名
            {
                // On the first pass this adds widArray[0], which is PLeft, so w becomes the left
                // edge of column 0.
                w += widArray[i];
                rect = new RectangleF(w, m + 2, widArray[i + 1], n);
                e.Graphics.DrawString(dgvPrint.Columns[printColumns[i]].HeaderText, fontArray[i], DrawBrush, rect, StrFormat);
                e.Graphics.DrawLine(p, w, m, w, m + n);
            }
            // Closes the column band with its right border and its top and bottom lines.
            e.Graphics.DrawLine(p, totalWid, m, totalWid, m + n);
            e.Graphics.DrawLine(p, PLeft, m, totalWid, m);
            m += n;
            e.Graphics.DrawLine(p, PLeft, m, totalWid, m);
            // Rows are added until the next row's scaled height would pass the bottom margin or
            // the rows run out; the first row of a page is always added.
            int pageStart = currentRow;
            while ((m + met.ceiling(dgvPrint.Rows[currentRow].Height / MB_Setup.xtxsbl * 1.15, 1) <= PHeigh - PBottom || currentRow == pageStart) && currentRow < this.dgvPrint.RowCount - 1)
            {
                // The property cell is read by name from the current row; 10 characters or fewer
                // mean the row has no properties.
                string propText = dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81834), currentRow].Value + "";
                if (propText.Length <= 10)
                    rp = null;
                else
                    rp = RowProp.XmlDeserializeRowProp(propText);
                n = met.ceiling(dgvPrint.Rows[currentRow].Height / MB_Setup.xtxsbl * 1.15, 1);
                // The background spans the full table width, and its colour is parsed from an HTML
                // colour string.
                if (rp != null && rp.Color.Length > 1) //行背景色
                {
                    rect = new RectangleF(PLeft, m, totalWid - PLeft, n);
                    e.Graphics.FillRectangle(new SolidBrush(ColorTranslator.FromHtml(rp.Color)), rect);
                }
                rowText = dgvPrint[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81860), currentRow].Value + "";
                if (rp == null || !rp.Merge)
                {
                    // Each cell draws its top and left lines even when its text is empty, so empty
                    // cells still form a grid.
                    w = 0;
                    for (int i = 0; i < printColumns.Count; i++)
                    {
                        w += widArray[i];
                        txt = dgvPrint[printColumns[i], currentRow].Value + "";
                        if (txt.Length > 0)
                        {
                            rect = new RectangleF(w, m + 2, widArray[i + 1], n);
                            e.Graphics.DrawString(txt, fontArray[i], DrawBrush, rect, StrFormat);
                        }
                        e.Graphics.DrawLine(p, w, m, w + widArray[i + 1], m);
                        e.Graphics.DrawLine(p, w, m, w, m + n);
                    }
                }
                else
                {
                    // In a merged row, content of up to 200 characters is drawn as text; longer
                    // content is decoded as a Base64 image.
                    if (rowText.Length <= 200)
                    {
                        if (rowText.Length > 0)
                        {
                            t_font = new Font(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81902), rp.FontSize, FontStyle.Regular);
                            // Centres the text roughly in the row: with n 40 and FontSize 12,
                            // textTop is m + 14 - 3 = m + 11.
                            int textTop = m + (n - rp.FontSize) / 2 - 3;
                            int textLeft = PLeft + 30;
                            if (rp.FontAlign == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81910))
                            {
                                // For this alignment value the text is centred on the page's
                                // middle, not on the table.
                                textLeft = PWidth / 2;
                                sf = new StringFormat();
                                sf.Alignment = StringAlignment.Center;
                                e.Graphics.DrawString(rowText, t_font, Brushes.Black, textLeft, textTop, sf);
                            }
                            else
                            {
                                e.Graphics.DrawString(rowText, t_font, Brushes.Black, textLeft, textTop, StringFormat.GenericDefault);
                            }
                        }
                    }
                    else
                    {
                        // Any failure while decoding or drawing leaves the image area blank, and
                        // the row's border lines are still drawn after it.
                        try //合并行内容为图片
                        {
                            Bitmap img = (Bitmap)E_dgv.Base64ToBitmap(rowText);
                            // Images taller than 930 are passed to met.ZoomPicture with the bounds
                            // 720 and 930.
                            if (img.Height > 930)
                                img = (Bitmap)met.ZoomPicture(img, 720, 930);
                            int imgLeft = 0;
                            // An empty alignment takes the default from the settings and writes it
                            // back into rp.
                            if (rp.ImageAlign == "")
                                rp.ImageAlign = m_setup.Hsx_tpdq;
                            // The first character chooses the alignment and the rest is an offset.
                            // Centred example: table width 600, image 400 and offset 10 give
                            // imgLeft 110. The other cases use the offset, or 20 from the left or
                            // -20 from the right when it is empty.
                            string offset = rp.ImageAlign.Length > 1 ? rp.ImageAlign.Substring(1) : "";
                            if (rp.ImageAlign.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81884)))
                                imgLeft = (totalWid - PLeft - img.Width) / 2 + met.TextToInt(offset);
                            else if (rp.ImageAlign.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81890)))
                                imgLeft = offset != "" ? met.TextToInt(offset) : 20;
                            else if (rp.ImageAlign.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81896)))
                                imgLeft = totalWid - PLeft - img.Width + (offset != "" ? met.TextToInt(offset) : -20);
                            e.Graphics.DrawImage(img, PLeft + imgLeft, m + 1, img.Width, img.Height);
                        }
                        catch
                        {
                        }
                    }
                    // A merged row is one box with left, top and bottom lines and no inner column
                    // lines.
                    e.Graphics.DrawLine(p, PLeft, m, PLeft, m + n);
                    e.Graphics.DrawLine(p, PLeft, m, totalWid, m);
                    e.Graphics.DrawLine(p, PLeft, m + n, totalWid, m + n);
                }
                // The right border is drawn for both merged and normal rows.
                e.Graphics.DrawLine(p, totalWid, m, totalWid, m + n);
                m += n;
                currentRow++;
            }
            // Closes the table under the last row drawn on this page.
            e.Graphics.DrawLine(p, PLeft, m, totalWid, m);
            h_font = new Font(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81916), 12, FontStyle.Regular);
            // An underscore after the first character splits the footer into a left part and a
            // middle part; a leading underscore falls to the plain branch.
            if (m_setup.Lb_yj.IndexOf('_') > 0)
            {
                string[] red_black = m_setup.Lb_yj.Split('_');
                e.Graphics.DrawString(red_black[0], h_font, DrawBrush, PLeft + 25, PHeigh - PBottom + 5);
                e.Graphics.DrawString(red_black[1], h_font, DrawBrush, e.PageBounds.Width / 2 - 150, PHeigh - PBottom + 5);
            }
            else
            {
                e.Graphics.DrawString(m_setup.Lb_yj, h_font, DrawBrush, PLeft + 25, PHeigh - PBottom + 5);
            }
            // The page text moves right when there is no time to show, and sits further right when
            // Hxdy is set.
            if (!m_setup.Hxdy)
            {
                e.Graphics.DrawString(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81980) + currentPage + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81988) + totalPage + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(82000) + time, h_font, DrawBrush, e.PageBounds.Width / 2 + (time == "" ? 200 : 100), PHeigh - PBottom + 5);
            }
            else
            {
                e.Graphics.DrawString(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81950) + currentPage + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81958) + totalPage + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81970) + time, h_font, DrawBrush, e.PageBounds.Width / 2 + (time == "" ? 250 : 150), PHeigh - PBottom + 5);
            }
            // When the rows run out, the print run ends and state is reset so the same object can
            // print again.
            if (currentPage > totalPage || currentRow >= this.dgvPrint.RowCount - 1)
            {
                // The centred left margin is passed when Spjz is set; any non-zero value keeps the
                // current PLeft.
                ShiftPageOrigin(m_setup.Spjz ? (PWidth - lastWid) / 2 : 0);
                kept_PTop = PTop;
                // A moveTop shift changed PLeft, so the right edge and the first column's left
                // edge are recomputed from it.
                if (moveTop > 0)
                {
                    totalWid = lastWid + PLeft;
                    widArray[0] = PLeft;
                }
                headIsWra = false;
                e.HasMorePages = false;
                // Runs only from the second finished run on, because ShiftPageOrigin has already
                // raised dayin; it raises the counter box by one and checks the lock box.
                if (textBox_ydy != null && dayin > 1)
                {
                    checkBox_lock.Checked = true;
                    textBox_ydy.Text = (met.TextToInt(textBox_ydy.Text) + 1).ToString();
                }
            }
            else
            {
                // Signals another page, so the next call goes on from currentRow.
                currentPage++;
                e.HasMorePages = true;
            }
        }
        /// <summary>
        /// 打印结束后复位页码和页边距，并按移动量偏移页面
        /// </summary>
        /// <param name="offset">为0时按设置复位左边距</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void ShiftPageOrigin(int offset)
        {
            int pianyiY_bottom;
            int pianyi;
            // Resetting row and page lets a later run start again from the top of the grid.
            currentRow = 0;
            currentPage = 1;
            dayin++;
            // The offset only decides whether PLeft is restored from the settings (when 0) or kept
            // at its current value.
            if (offset == 0)
                PLeft = met.ceiling(m_setup.Lb_ymzbj * 3.98, 1);
            PTop = met.ceiling(m_setup.Lb_ymsbj * 3.98, 1);
            PBottom = met.ceiling(m_setup.Lb_ymxbj * 3.98, 1);
            // With a positive moveTop, content moves up: PTop shrinks and PBottom grows by the
            // same amount, and moveLeft moves the left margin left. moveLeft is applied only in
            // this case.
            if (moveTop > 0)
            {
                pianyi = met.ceiling(moveLeft * 3.98, 1);
                pianyiY_bottom = met.ceiling(moveTop * 3.98, 1);
                PTop -= pianyiY_bottom;
                PBottom += pianyiY_bottom;
                PLeft -= pianyi;
            }
        }
    }
}
