/*
 * Writes a PDF with iTextSharp from two WinForms grids: an optional cover page built from a
 * summary grid and a text array, then a paginated detail table built from a detail grid. Pdf_Page
 * and Pdf_Only_Cover are the entry points. Each stores its arguments in instance fields, builds a
 * default file name, asks for a path through SelectSaveFile, opens an A4 document, calls
 * InsertCover and/or Pdf_Table, closes the document and opens the saved file. The helpers read the
 * shared fields rather than parameters, so an entry point must set those fields before the helpers
 * run. Pdf_Table splits rows into pages by its own height estimate, repeats the header row on each
 * page and ends every page with a footer giving page number and total.
 */
using Ediagram;
using Earth;
using iTextSharp.text;
using iTextSharp.text.pdf;
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;

namespace DataTables
{
    //导出PDF表格类
    public class Export_PDF
    {
        /// <summary>The picture as PNG bytes, the form the PDF library takes an image in.</summary>
        static byte[] PngBytes(System.Drawing.Image image)
        {
            // The stream is disposed when the block ends, but ToArray copies its contents first,
            // so the returned array stays usable.
            using (var ms = new System.IO.MemoryStream())
            {
                // PNG keeps the rendered diagram lossless; the bytes are handed to
                // iTextSharp.text.Image.GetInstance in Pdf_Table.
                image.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
                return ms.ToArray();
            }
        }

        private MingXiBiao mingXiBiao = new MingXiBiao();//明细表实例
        /// <summary>
        /// Detail grid set by Pdf_Page and read by Pdf_Table for the column list, header texts, row
        /// heights and cell values.
        /// </summary>
        private DataGridView dgvDetail;//明细表控件
        /// <summary>
        /// Summary grid set by both entry points; InsertCover copies its columns and every row into
        /// the cover table.
        /// </summary>
        private DataGridView dgvSummary;//简表控件
        /// <summary>
        /// Semicolon-separated text set by Pdf_Page; Pdf_Table splits it on ';' and reads parts 0
        /// and 1, so it must contain at least one ';'.
        /// </summary>
        private string numberAndName;//编号及名称
        /// <summary>
        /// Semicolon-separated header text; Pdf_Page uses its first two parts for the default file
        /// name and Pdf_Table prints both in the heading line.
        /// </summary>
        private string pageHeader;//页眉
        /// <summary>
        /// Cover values read by index: 0 in the title, 1 and 2 in the underlined fields, 3 as
        /// remark lines and 5 in the closing line; Pdf_Only_Cover also reads 1 and 2 for the file
        /// name.
        /// </summary>
        private string[] dataArray;//数据数组
        /// <summary>
        /// Name suggested in the save dialog; each entry point must set it before calling
        /// SelectSaveFile.
        /// </summary>
        private string defaultFileName = "";//默认文件名
        /// <summary>
        /// Set only when the save dialog returns OK, and used afterwards to open the written file.
        /// </summary>
        private string savedFileName = "";//保存的文件名
        /// <summary>
        /// Holds the diagram of the row being drawn; replaced for each row whose diagram cell has
        /// content.
        /// </summary>
        private Ediagram.List_diagram diagram;//电子图

        //---------------导出PDF明细表调用
        public void Pdf_Page(DataGridView dgv1, DataGridView dgv3, string xm_lc_gj, string bh_mgcs, string[] arrStr, ToolStripProgressBar toolStripProgressBar1, string label_fileName = "")
        {
            // The arguments go into fields first, since InsertCover and Pdf_Table read them from
            // there.
            dgvDetail = dgv1;//明细表
            dgvSummary = dgv3;//简表
            pageHeader = xm_lc_gj;//项目/联测/工纪页眉表头
            numberAndName = bh_mgcs;//编号/分段点位号/控制网类型/任务名称
            dataArray = arrStr;//数据数组

            if (dgv1 == null)
            {
                MessageBox.Show("表中内容为空!");
                return;
            }

            // With no ';' in xm_lc_gj, headers[1] is out of range and throws. For "A;B" the parts
            // are "A" and "B", and the default name joins them with fixed texts.
            string[] headers = xm_lc_gj.Split(';');
            if (headers[0] == "" || headers[1] == "")
            {
                // If either header part is empty, the name falls back to a fixed text, or to
                // label_fileName plus a fixed suffix when a label was passed.
                if (label_fileName == "")
                {
                    defaultFileName = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(76922);
                }
                else
                {
                    defaultFileName = label_fileName + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(76910);
                }
            }
            else
            {
                defaultFileName = headers[0] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(76892) + headers[1] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(76898);
            }

            string fileName = ""; //建立文件流

            // An empty result means the dialog was cancelled; no file is created in that case.
            fileName = SelectSaveFile();
            if (fileName == "") 
            {
                return;
            }

            // One step per detail row except the last grid row, matching the loop in Pdf_Table
            // that stops before Rows.Count - 1; for example 31 grid rows give a maximum of 30.
            toolStripProgressBar1.Maximum = dgv1.RowCount - 1;
            // The cover is exported only when the setting is on and the summary grid has more than
            // one row; the same test guards InsertCover below, so this extra step is always
            // consumed.
            if (TableSetup.Dyfm && dgv3.RowCount > 1)//如果要导出封面，进度多一步
            {
                toolStripProgressBar1.Maximum = toolStripProgressBar1.Maximum + 1;
            }
            toolStripProgressBar1.Value = 0;
            toolStripProgressBar1.Visible = true;

            Document document = new Document(iTextSharp.text.PageSize.A4, 10, 10, 20, 2);//左,右,上,下

            // The writer must be attached before Open. FileMode.Create replaces an existing file,
            // which the dialog has already confirmed through OverwritePrompt.
            PdfWriter writer = PdfWriter.GetInstance(document, new FileStream(fileName, FileMode.Create));
            document.Open();//打开文件

            if (TableSetup.Dyfm && dgv3.RowCount > 1)
            {
                InsertCover(document);//插入封面
                toolStripProgressBar1.Value = toolStripProgressBar1.Value + 1;
                // The cover ends its page, so the detail table starts on a fresh one.
                document.NewPage();
            }

            Pdf_Table(document, toolStripProgressBar1);//插入明细表
            // Close writes the remaining content to the file; the file is opened only after this.
            document.Close();

            toolStripProgressBar1.Visible = false;//设置控件不可见

            // Opens the saved PDF with the program associated with .pdf files.
            System.Diagnostics.Process.Start(savedFileName);
        }

        //导出PDF封面调用
        public void Pdf_Only_Cover(DataGridView dgv3, string[] arrStr, ToolStripProgressBar toolStripProgressBar1)
        {
            // Only the summary grid and the data array are set here; the detail-related fields
            // keep whatever an earlier call left in them.
            dgvSummary = dgv3;
            dataArray = arrStr;

            // A summary grid with fewer than two rows counts as empty.
            if (dgv3.RowCount < 2)//如果表3为空,则不导出
            {
                MessageBox.Show("表中内容为空!");
                return;
            }

            // arrStr needs at least three entries; entries 1 and 2 build the default name unless
            // either is empty.
            if (arrStr[1] == "" || arrStr[2] == "")
            {
                defaultFileName = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78482);
            }
            else
            {
                defaultFileName = arrStr[1] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78458) + arrStr[2] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78464);
            }

            string fileName = ""; //建立文件流
            fileName = SelectSaveFile();

            if (fileName == "") 
            {
                return;
            }

            // Two steps: one set before the cover is built and one after the document is closed.
            toolStripProgressBar1.Maximum = 2;
            toolStripProgressBar1.Value = 0;
            toolStripProgressBar1.Visible = true;
            toolStripProgressBar1.Value = 1;

            // Same page as in Pdf_Page except for a bottom margin of 5.
            Document document = new Document(iTextSharp.text.PageSize.A4, 10, 10, 20, 5);//左,右,上,下
            PdfWriter writer = PdfWriter.GetInstance(document, new FileStream(fileName, FileMode.Create));
            document.Open();//打开文件

            InsertCover(document);//插入封面
            document.Close();

            toolStripProgressBar1.Value = 2;
            toolStripProgressBar1.Visible = false;

            System.Diagnostics.Process.Start(savedFileName);
        }

        //插入封面
        private void InsertCover(Document document)
        {
            // Both fonts stay null if CreateFont throws; fontName records which font was being
            // loaded so the message can name it.
            BaseFont baseFont = null;
            BaseFont headerBaseFont = null;
            string fontName = "";
            try
            {
                fontName = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78498);
                baseFont = BaseFont.CreateFont(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78510), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78572), BaseFont.NOT_EMBEDDED);
                fontName = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78596);
                headerBaseFont = BaseFont.CreateFont(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78612), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78666), BaseFont.NOT_EMBEDDED);
            }
            catch (Exception)
            {
                // Only a warning; the cover is still built with whatever fonts were loaded.
                MessageBox.Show(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78690) + fontName + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78702), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78712), MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }

            // Body, title and underlined fields use the first font; fontHeader, from the second
            // font, is used only for the middle columns of the summary header.
            iTextSharp.text.Font fontText = new iTextSharp.text.Font(baseFont, 12f);
            iTextSharp.text.Font fontTitle = new iTextSharp.text.Font(baseFont, 14f);
            iTextSharp.text.Font fontUnderline = new iTextSharp.text.Font(baseFont, 14f, iTextSharp.text.Font.UNDERLINE);
            iTextSharp.text.Font fontHeader = new iTextSharp.text.Font(headerBaseFont, 12f);

            document.Add(new Paragraph(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78730), fontTitle));
            document.Add(new Paragraph(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78740), fontTitle));
            // dataArray[0] is appended to a fixed label to form the title line.
            string title = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78750) + dataArray[0];
            document.Add(new Paragraph(title, fontTitle));
            document.Add(new Paragraph(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78784), fontTitle));
            document.Add(new Paragraph(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78794), fontTitle));

            string imageName = "";
            // imageName is updated before each load so a failure message names the image being
            // loaded; if the first image fails, the second is not attempted.
            try
            {
                imageName = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78804);
                iTextSharp.text.Image gif = iTextSharp.text.Image.GetInstance(Publics.EssInfo.confPath + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78820));
                gif.Alignment = 2;
                // The absolute position is in points from the page's lower-left corner, so this
                // image does not push the surrounding paragraphs.
                gif.SetAbsolutePosition(480f, 720f);
                gif.ScalePercent(50f);
                document.Add(gif);

                imageName = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78844);
                string confiAddress = Publics.EssInfo.confPath + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78860);//单位图片地址
                // A path configured in TableSetup.Fmdwmc replaces the default image in the config
                // folder, but only if that file exists.
                if (File.Exists(TableSetup.Fmdwmc))
                {
                    confiAddress = TableSetup.Fmdwmc;
                }
                iTextSharp.text.Image gif2 = iTextSharp.text.Image.GetInstance(confiAddress);
                // Added in the flow with no absolute position, centred, at 75 percent scale.
                gif2.Alignment = 1;
                gif2.ScalePercent(75f);
                document.Add(gif2);
            }
            catch (Exception)
            {
                MessageBox.Show(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78884) + imageName + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78892), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78902), MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }

            document.Add(new Paragraph(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78920), fontTitle));
            document.Add(new Paragraph(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78930), fontTitle));
            document.Add(new Paragraph(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78940), fontTitle));

            //测量单位
            Paragraph p52 = new Paragraph();
            p52.Add(new Phrase(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78950), fontTitle));
            // The underlined value is padded with filler phrases up to ten characters. A
            // 4-character value gets 6 filler phrases; a value of 10 or more characters gets none,
            // because the loop does not run when lv is 0 or negative.
            p52.Add(new Phrase(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(79006) + dataArray[1] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(79014), fontUnderline));
            int lv = 10 - dataArray[1].Length;
            for (int i = 0; i < lv; i++)
            {
                p52.Add(new Phrase(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(79022), fontUnderline));
            }
            document.Add(p52);

            document.Add(new Paragraph(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(79030), fontTitle));

            //测量员
            Paragraph p53 = new Paragraph();
            p53.Add(new Phrase(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(79040), fontTitle));
            p53.Add(new Phrase(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(79096) + dataArray[2] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(79104), fontUnderline));
            // Same ten-character padding for the second underlined field.
            lv = 10 - dataArray[2].Length;
            for (int i = 0; i < lv; i++)
            {
                p53.Add(new Phrase(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(79112), fontUnderline));
            }
            document.Add(p53);

            document.Add(new Paragraph(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(79120), fontTitle));
            document.Add(new Paragraph(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(79130), fontTitle));

            // Grid pixel widths are passed to PdfPTable as relative widths, so the cover table
            // keeps the grid's column proportions across the page.
            float[] widths = new float[dgvSummary.ColumnCount];
            for (int i = 0; i < dgvSummary.ColumnCount; i++)
            {
                widths[i] = dgvSummary.Columns[i].Width;
            }

            PdfPTable table = new PdfPTable(widths);
            PdfPCell cell;

            //表头
            for (int i = 0; i < dgvSummary.ColumnCount; i++)
            {
                // The first two header cells and the last one use the body font; the others use
                // fontHeader. With 5 columns, indexes 0, 1 and 4 use fontText and 2 and 3 use
                // fontHeader.
                iTextSharp.text.Font headerFont = (i <= 1 || i >= dgvSummary.ColumnCount - 1) ? fontText : fontHeader;
                cell = new PdfPCell(new Paragraph(dgvSummary.Columns[i].HeaderText, headerFont));
                // In iTextSharp's Element constants, 1 is horizontal centre and 5 is vertical
                // middle; every cover table cell is 30 points high.
                cell.HorizontalAlignment = 1;
                cell.VerticalAlignment = 5;
                cell.FixedHeight = 30f;
                cell.BorderColor = new iTextSharp.text.BaseColor(0, 0, 255);
                table.AddCell(cell);
            }

            //数据行
            for (int j = 0; j < dgvSummary.RowCount; j++)
            {
                for (int i = 0; i < dgvSummary.ColumnCount; i++)
                {
                    string textCell;
                    // A null cell value becomes empty text; any other value goes through ToString.
                    // Every summary row is copied, including the last one.
                    if (dgvSummary[i, j].Value == null)
                    {
                        textCell = "";
                    }
                    else
                    {
                        textCell = dgvSummary[i, j].Value.ToString();
                    }
                    cell = new PdfPCell(new Paragraph(textCell, fontText));
                    cell.HorizontalAlignment = 1;
                    cell.VerticalAlignment = 5;
                    cell.BorderColor = new iTextSharp.text.BaseColor(0, 0, 255);
                    cell.FixedHeight = 30f;
                    table.AddCell(cell);
                }
            }
            // The whole cover table is added at once, with no repeated header.
            document.Add(table);

            // dataArray[3] holds several remarks joined by a separator; each piece becomes its own
            // line with a fixed prefix, and an empty string still yields one line.
            string[] remarks = dataArray[3].Split(new string[] { nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(79140) }, StringSplitOptions.None);
            for (int i = 0; i < remarks.Length; i++)
            {
                document.Add(new Paragraph(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(79148) + remarks[i], fontText));
            }

            document.Add(new Paragraph(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(79180), fontTitle));
            document.Add(new Paragraph(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(79190), fontTitle));
            document.Add(new Paragraph(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(79200), fontTitle));

            // dataArray[5] is followed by fixed text and right-aligned (2) as the last cover line;
            // dataArray[4] is not read.
            Paragraph p54 = new Paragraph(dataArray[5] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(79210), fontText);//日期
            p54.Alignment = 2;
            document.Add(p54);
        }

        //导出明细表主程序
        public void Pdf_Table(Document document, ToolStripProgressBar toolStripProgressBar1)
        {
            // Three fonts with separate roles. FONT1 names the font being loaded for the warning,
            // and any font not loaded before an exception stays null.
            BaseFont TitlefontStyle = null;
            BaseFont secondFontStyle = null;
            BaseFont thirdFontStyle = null;
            string FONT1 = "";
            try
            {
                FONT1 = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(76940);
                TitlefontStyle = BaseFont.CreateFont(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(76952), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77014), BaseFont.NOT_EMBEDDED);
                FONT1 = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77038);
                secondFontStyle = BaseFont.CreateFont(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77056), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77082), BaseFont.NOT_EMBEDDED);
                FONT1 = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77098);
                thirdFontStyle = BaseFont.CreateFont(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77114), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77168), BaseFont.NOT_EMBEDDED);
            }
            catch (Exception)
            {
                // Only a warning; the table is still built.
                MessageBox.Show("安装字体:" + FONT1 + ",如果没有安装会出现文字乱码!", nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77214), MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }

            // The 4-point font is used only for the near-empty spacer paragraphs.
            iTextSharp.text.Font fontSpacer = new iTextSharp.text.Font(TitlefontStyle, 4f);
            iTextSharp.text.Font fontSmall = new iTextSharp.text.Font(TitlefontStyle, 10f);
            iTextSharp.text.Font StyleTable = new iTextSharp.text.Font(TitlefontStyle, 12f);
            iTextSharp.text.Font fontSize1 = new iTextSharp.text.Font(TitlefontStyle, 14f);
            iTextSharp.text.Font fontTitle = new iTextSharp.text.Font(TitlefontStyle, 20f, iTextSharp.text.Font.BOLD);
            iTextSharp.text.Font fontThird = new iTextSharp.text.Font(thirdFontStyle, 12f);
            iTextSharp.text.Font fontSecond = new iTextSharp.text.Font(secondFontStyle, 12f);

            document.Add(new Paragraph(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77232), fontSpacer));

            // Title text comes from TableSetup.Lb_bt, bold, 20 points, centred.
            Paragraph p1 = new Paragraph(TableSetup.Lb_bt, fontTitle);
            p1.Alignment = 1;
            document.Add(p1);

            try
            {
                iTextSharp.text.Image gif = iTextSharp.text.Image.GetInstance(Publics.EssInfo.confPath + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77242));
                // Placed at a fixed absolute position on the first detail page only; the
                // page-break code does not add it again.
                gif.SetAbsolutePosition(195, 778);
                gif.ScalePercent(65);
                document.Add(gif);
            }
            catch (Exception)
            {
                // A failed image load only shows a message; the table still follows.
                MessageBox.Show(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77262), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77284), MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }

            //编号及名称
            string[] strA = numberAndName.Split(';');
            // nameLine starts with fixed text. strA[0] is added, wrapped in fixed text, only when
            // non-empty. strA[1] chooses one of two endings: a fixed text when it is empty,
            // otherwise its own value plus a fixed suffix.
            string nameLine = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77302);
            if (strA[0] != "")
            {
                nameLine = nameLine + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77308) + strA[0] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77322);
            }
            if (strA[1] == "")
            {
                nameLine = nameLine + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77430);
            }
            else
            {
                nameLine = nameLine + strA[1] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77412);
            }
            Paragraph p3 = new Paragraph(nameLine, StyleTable);
            p3.Alignment = 2;
            // SetLeading(fixed, multiplied) gives a line spacing of 5 + 0.6 × 12 = 12.2 points for
            // this 12-point paragraph.
            p3.SetLeading(5f, 0.6f);
            document.Add(p3);

            //项目/联测/工纪页眉表头
            string[] strA0 = pageHeader.Split(';');
            // Needs at least one ';' in pageHeader; both parts are printed left-aligned (0) at 14
            // points.
            string headerLine = "" + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77480) + strA0[0] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77506) + strA0[1];
            Paragraph p5 = new Paragraph(headerLine, fontSize1);
            p5.Alignment = 0;
            document.Add(p5);

            document.Add(new Paragraph(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77546), fontSpacer));

            //确定导出的列
            List<string> columns = new List<string>();
            // With no configured list, or a list of ten names or fewer, visible grid columns are
            // taken in grid order; a longer list sets the order instead. Each branch also skips
            // two named columns besides hidden ones.
            if (Publics.GlobalSetup.Lb_lmpl == null || Publics.GlobalSetup.Lb_lmpl.Count <= 10)
            {
                for (int i = 0; i < dgvDetail.ColumnCount; i++)
                {
                    string columnName = dgvDetail.Columns[i].Name;
                    if (dgvDetail.Columns[i].Visible
                        && columnName != nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77606)
                        && columnName != nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77638))
                    {
                        columns.Add(columnName);
                    }
                }
            }
            else
            {
                for (int i = 0; i < Publics.GlobalSetup.Lb_lmpl.Count; i++)
                {
                    string columnName = Publics.GlobalSetup.Lb_lmpl[i];
                    // Each name in the configured list is looked up by name in the detail grid's
                    // columns.
                    if (dgvDetail.Columns[columnName].Visible
                        && columnName != nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77556)
                        && columnName != nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77588))
                    {
                        columns.Add(columnName);
                    }
                }
            }

            //列宽
            float[] widths = new float[columns.Count];
            float totalWidth = 0f;
            for (int i = 0; i < columns.Count; i++)
            {
                widths[i] = dgvDetail.Columns[columns[i]].Width;
                totalWidth += widths[i];
            }

            PdfPTable table = new PdfPTable(widths);
            // Locking the total width to the pixel sum divided by 1.39 makes the column widths
            // absolute. Columns of 100, 200 and 300 pixels give 600 / 1.39 ≈ 431.7 points.
            table.TotalWidth = totalWidth / 1.39f;//固定列宽
            table.LockedWidth = true; //锁定整体宽度

            PdfPCell cell;
            Paragraph textPara;

            //第一页表头
            for (int i = 0; i < columns.Count; i++)
            {
                textPara = new Paragraph(dgvDetail.Columns[columns[i]].HeaderText, StyleTable);
                // First-page header cells use a leading of 6 + 0.6 × 12 = 13.2 points.
                textPara.SetLeading(6f, 0.6f);
                cell = new PdfPCell(textPara);
                cell.HorizontalAlignment = 1;
                // Three named columns are middle-aligned (5) and the rest top-aligned (4). The
                // headers rebuilt on later pages middle-align every column and keep the default
                // leading.
                if (columns[i] == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77656)
                    || columns[i] == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77692)
                    || columns[i] == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77722))
                {
                    cell.VerticalAlignment = 5;
                }
                else
                {
                    cell.VerticalAlignment = 4;
                }
                // 32 points is the header height that the page count below subtracts from each
                // page limit.
                cell.FixedHeight = 32f;
                cell.BorderColor = new iTextSharp.text.BaseColor(0, 0, 255);
                table.AddCell(cell);
            }

            //计算总页数
            int pageCount = 0;
            // A first pass estimates the total page count so every footer can show it before the
            // rows are written. The first page allows 700 points and later pages 770, each less 32
            // for the header row.
            float pageLimit = 700f;
            float usedHeight = 0f;
            // Rows.Count - 1 leaves out the final grid row, as the output loop does.
            for (int j = 0; j < dgvDetail.Rows.Count - 1; j++)
            {
                usedHeight += dgvDetail.Rows[j].Height / 1.39f;
                // The last counted row always closes a page, so any table with at least one data
                // row counts at least one page.
                if (j == dgvDetail.Rows.Count - 2)
                {
                    pageCount++;
                    usedHeight = 0f;
                }
                else if (usedHeight + dgvDetail.Rows[j + 1].Height / 1.39f > pageLimit - 32)
                {
                    pageLimit = 770f;
                    pageCount++;
                    usedHeight = 0f;
                }
            }

            //输出数据行
            pageLimit = 700f;
            int pageNumber = 0;
            for (int j = 0; j < dgvDetail.Rows.Count - 1; j++)
            {
                // One progress step per data row, matching the Maximum set by Pdf_Page.
                toolStripProgressBar1.Value = toolStripProgressBar1.Value + 1;
                // Row heights use the same 1.39 divisor as the widths, so each cell keeps its grid
                // height scaled to points.
                float rowHeight = dgvDetail.Rows[j].Height / 1.39f;

                for (int i = 0; i < columns.Count; i++)
                {
                    string columnName = columns[i];
                    // This named column becomes an empty bordered cell unless TableSetup.Dyzl is
                    // set.
                    if (columnName == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77738) && !TableSetup.Dyzl)
                    {
                        cell = new PdfPCell(new Paragraph(""));
                        cell.FixedHeight = rowHeight;
                        cell.BorderColor = new iTextSharp.text.BaseColor(0, 0, 255);
                    }
                    else if (columnName == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77762))
                    {
                        //插入电子图
                        if (string.Concat(dgvDetail[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77922), j].Value) == "")
                        {
                            // Taken when the checked cell is null or empty; string.Concat turns
                            // null into an empty string, so both cases reach here.
                            cell = new PdfPCell(new Phrase(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77982)));
                            cell.BorderColor = new iTextSharp.text.BaseColor(0, 0, 255);
                        }
                        else
                        {
                            // The diagram is drawn into a white bitmap 179 pixels wide and one
                            // pixel shorter than the row, then embedded as PNG.
                            System.Drawing.Image bitmap = new System.Drawing.Bitmap(179, dgvDetail.Rows[j].Height - 1);
                            System.Drawing.Graphics graphics = System.Drawing.Graphics.FromImage(bitmap);
                            graphics.Clear(System.Drawing.Color.White);
                            // ExRead turns the cell value into a diagram object, which is kept in
                            // the diagram field.
                            diagram = (Ediagram.List_diagram)Ediagram.List_diagram.ExRead(dgvDetail[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77952), j].Value);
                            // Centres the drawing vertically using the larger of the diagram
                            // height and TableSetup.Lb_hg. A 60-pixel row with diaHeight 40 and
                            // Lb_hg 50 gives top = (60 - 50) / 2 = 5; the result is negative when
                            // that height exceeds the row.
                            int top = (dgvDetail.Rows[j].Height - Math.Max(diagram.diaHeight, TableSetup.Lb_hg)) / 2;
                            diagram.DiagramPaint(graphics, 0, top, true);
                            iTextSharp.text.Image diagramImage = iTextSharp.text.Image.GetInstance(PngBytes(bitmap));
                            // The true argument makes the image scale to fit the cell, whose
                            // height is fixed to the row.
                            cell = new PdfPCell(diagramImage, true);
                            cell.Padding = 1f;
                            cell.VerticalAlignment = 1;
                            cell.HorizontalAlignment = 1;
                            cell.BorderColor = new iTextSharp.text.BaseColor(0, 0, 255);
                            cell.FixedHeight = rowHeight;
                        }
                    }
                    else
                    {
                        // textPara stays null when the cell value is null, so the cell gets no
                        // paragraph.
                        textPara = null;
                        object value = dgvDetail[columnName, j].Value;
                        if (value != null)
                        {
                            string textCell = value.ToString();
                            // Font by column: one column uses the third font; one drops from 12 to
                            // 10 points above 26 characters (a 30-character value gets 10 points);
                            // three use the second font; all others use 12 points of the first
                            // font.
                            if (columnName == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77792))
                            {
                                textPara = new Paragraph(textCell, fontThird);
                            }
                            else if (columnName == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77820))
                            {
                                textPara = new Paragraph(textCell, textCell.Length <= 26 ? StyleTable : fontSmall);
                            }
                            else if (columnName == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77836)
                                || columnName == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77868)
                                || columnName == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77898))
                            {
                                textPara = new Paragraph(textCell, fontSecond);
                            }
                            else
                            {
                                textPara = new Paragraph(textCell, StyleTable);
                            }
                        }
                        cell = new PdfPCell(textPara);
                        cell.HorizontalAlignment = 1;
                        cell.VerticalAlignment = 5;
                        cell.FixedHeight = rowHeight;
                        cell.BorderColor = new iTextSharp.text.BaseColor(0, 0, 255);
                    }
                    table.AddCell(cell);
                }

                // Last data row: the table and its footer are added, and no new page follows.
                if (j == dgvDetail.Rows.Count - 2)//最后一行
                {
                    pageNumber++;
                    document.Add(table);

                    string footer = "";
                    // IndexOf('_') <= 0 covers both no underscore and one at the very start, and
                    // then the whole of Lb_yj is used. Otherwise the first two parts are joined
                    // with fixed texts, with extra filler after a first part under 5 characters or
                    // a second part under 10; "ab_cdef" gets both fillers, and parts after the
                    // second are ignored.
                    if (TableSetup.Lb_yj.IndexOf('_') <= 0)
                    {
                        footer = footer + TableSetup.Lb_yj + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78064);
                    }
                    else
                    {
                        string[] parts = TableSetup.Lb_yj.Split('_');
                        footer = footer + parts[0] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(77988);
                        if (parts[0].Length < 5)
                        {
                            footer = footer + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78006);
                        }
                        footer = footer + parts[1] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78018);
                        if (parts[1].Length < 10)
                        {
                            footer = footer + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78044);
                        }
                    }

                    string date = "";
                    // The current date, in a fixed format, is appended only when TableSetup.Dysj
                    // is set; otherwise a fixed text goes into the footer instead.
                    if (!TableSetup.Dysj)
                    {
                        footer = footer + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78144);
                    }
                    else
                    {
                        date = DateTime.Now.ToString(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78138));
                    }

                    // The footer carries pageNumber and the pageCount from the counting pass,
                    // centred below the table on the same page.
                    Paragraph p9 = new Paragraph(footer + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78176) + pageNumber + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78182) + pageCount + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78192) + date, StyleTable);
                    p9.SetLeading(10f, 1f);
                    p9.Alignment = 1;
                    document.Add(p9);
                }
                else if (table.TotalHeight + dgvDetail.Rows[j + 1].Height / 1.39f > pageLimit)//本页已满
                {
                    // A page is full when the table so far, header row included, plus the next
                    // row's height exceeds the limit. The table is then added, the footer written
                    // and a new page started; after the first break the limit stays at 770.
                    pageNumber++;
                    pageLimit = 770f;
                    document.Add(table);

                    // Footer built the same way as for the last row.
                    string footer = "";
                    if (TableSetup.Lb_yj.IndexOf('_') <= 0)
                    {
                        footer = footer + TableSetup.Lb_yj + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78280);
                    }
                    else
                    {
                        string[] parts = TableSetup.Lb_yj.Split('_');
                        footer = footer + parts[0] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78204);
                        if (parts[0].Length < 5)
                        {
                            footer = footer + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78222);
                        }
                        footer = footer + parts[1] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78234);
                        if (parts[1].Length < 10)
                        {
                            footer = footer + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78260);
                        }
                    }

                    string date = "";
                    if (!TableSetup.Dysj)
                    {
                        footer = footer + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78360);
                    }
                    else
                    {
                        date = DateTime.Now.ToString(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78354));
                    }

                    Paragraph p9 = new Paragraph(footer + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78392) + pageNumber + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78398) + pageCount + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78410) + date, StyleTable);
                    p9.Alignment = 1;
                    p9.SetLeading(10f, 1f);
                    document.Add(p9);

                    // After NewPage, a spacer is added and a fresh table with the same widths and
                    // header row collects the following rows.
                    document.NewPage();
                    document.Add(new Paragraph(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(78422), fontSpacer));

                    //新页重新插入表头
                    table = new PdfPTable(widths);
                    // Width and lock are set again because they belong to the table object, and
                    // the old table has already been added.
                    table.TotalWidth = totalWidth / 1.39f;
                    table.LockedWidth = true;
                    for (int i = 0; i < columns.Count; i++)
                    {
                        textPara = new Paragraph(dgvDetail.Columns[columns[i]].HeaderText, StyleTable);
                        cell = new PdfPCell(textPara);
                        cell.HorizontalAlignment = 1;
                        cell.VerticalAlignment = 5;
                        cell.FixedHeight = 32f;
                        cell.BorderColor = new iTextSharp.text.BaseColor(0, 0, 255);
                        table.AddCell(cell);
                    }
                }
            }
        }

        //----------确认pdf存储地址
        private string SelectSaveFile()
        {
            // Stays empty on cancel, which both callers treat as a reason to stop.
            string fileName = "";
            SaveFileDialog saveFileDialog1 = new SaveFileDialog();
            // Starts in a folder under the user path; RestoreDirectory puts the working directory
            // back after the dialog closes.
            saveFileDialog1.InitialDirectory = Publics.EssInfo.userPath + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(79240);
            saveFileDialog1.Filter = "Pdf文件(*.pdf)|*.pdf";
            saveFileDialog1.Title = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(79328);
            saveFileDialog1.RestoreDirectory = true;
            // Asks before replacing an existing file, which matters because the writer opens the
            // file with FileMode.Create.
            saveFileDialog1.OverwritePrompt = true;
            // Offers the name the caller computed in defaultFileName.
            saveFileDialog1.FileName = defaultFileName;
            if (saveFileDialog1.ShowDialog() == DialogResult.OK)
            {
                fileName = saveFileDialog1.FileName;
                // Kept for the caller, which opens this file after the export.
                savedFileName = fileName;
            }

            return fileName;
        }
    }
}
