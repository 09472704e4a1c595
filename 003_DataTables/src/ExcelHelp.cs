/*
 * Builds .xls workbooks with NPOI from DataTables, DataGridViews and diagram data, writes each one
 * to disk and then starts its folder with Process.Start. Each export creates or reuses the
 * hssfworkbook field and runs setFileBase and setCellStyle, so the style fields point at styles of
 * that workbook before any cell uses them. Each sheet gets a title row 0, an info row 1, a header
 * row 2 that repeats on every printed page, and data rows from row 3 on. setValue picks a text,
 * date, bool or number write from a type key, and LoadImage adds bitmaps as workbook pictures that
 * client anchors place over cells. Batch methods pass an empty file name to DataTableToExcel,
 * MoBanBiao or DataGridViewToExcel so that those calls only add a sheet, and the batch method
 * writes the file once at the end.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Text.RegularExpressions;
using System.Data;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;
using System.Diagnostics;
using NPOI.HPSF;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using NPOI.SS.Util;
using Publics;
using Ediagram;
using BorderStyle = NPOI.SS.UserModel.BorderStyle;
using HorizontalAlignment = NPOI.SS.UserModel.HorizontalAlignment;

namespace DataTables
{
    /// <summary>
    /// All methods share the workbook, style and borderMode fields, so two exports running
    /// interleaved on one instance would mix their sheets and styles.
    /// </summary>
    public class ExcelHelp
    {
        MingXiBiao MB;

        #region Excel文件工作对象

        /// <summary>
        /// Every style field below is created from whatever workbook was last passed to
        /// setCellStyle, so a style must only be used on that workbook.
        /// </summary>
        private HSSFWorkbook hssfworkbook;
        private ICellStyle FFA_style; //标题样式
        private ICellStyle style; //表头
        private ICellStyle gridStyle; //网格内容样式
        private ICellStyle style2; //表体内容
        private ICellStyle numStyle;  //数字样式
        private ICellStyle dateStyle; //日期样式
        private ICellStyle sjStyle; //信息栏样式
        private ICellStyle cdStyle; //图片单元格样式
        private ICellStyle smallStyle; //小字号样式
        private ICellStyle bigStyle; //大字号说明样式
        private ICellStyle rightStyle; //右对齐样式
        private ICellStyle textStyle; //文本格式样式
        /// <summary>
        /// SetBorder reads this when setCellStyle runs. A value of 1 gives hair borders and any
        /// other value gives thin borders.
        /// </summary>
        private int borderMode; //边框模式

        #endregion

        /// <summary>
        /// Starts in hair-border mode. gangjinmingxibiao and kaibojiagongshuju switch the instance
        /// to 2, and nothing in this class switches it back.
        /// </summary>
        public ExcelHelp()
        {
            MB = new MingXiBiao();
            borderMode = 1;
        }

        #region 表格数组到excel（把一个表格内容存储在excel表里）

        /// <summary>
        /// 交付工程excel导出（自由定义导出方式）
        /// </summary>
        /// <param name="list_table">表数据</param>
        /// <param name="list_fileName">表标题内容</param>
        /// <param name="list_colName">列名称</param>
        /// <param name="list_colHead">列显示名称</param>
        /// <param name="list_colWidth">表格内容宽度</param>
        public void gangjinmingxibiao(List<DataTable> list_table, List<string> list_fileName, List<string> list_colName, List<string> list_colHead, List<int> list_colWidth, ArrayList arrL = null)
        {
            // The widths are rewritten in the caller's own list. Calling the method twice with the
            // same list divides the widths twice.
            if (Publics.EssInfo.xtxsbl > 1)
            {
                for (int i = 0; i < list_colWidth.Count; i++)
                {
                    list_colWidth[i] = MB.ceiling(list_colWidth[i] / Publics.EssInfo.xtxsbl, 1);
                }
            }
            // Must be set before setCellStyle so that the bordered styles get thin lines and not
            // hair lines.
            borderMode = 2;
            hssfworkbook = new HSSFWorkbook();
            // Order matters here: the workbook must exist before its properties and styles are
            // set, and the styles must exist before any cell is written.
            setFileBase(hssfworkbook);
            setCellStyle(hssfworkbook);

            List_diagram diagram;

            string projectName = "";
            string unitName = "";
            string BM = "";
            string[] parts;
            ISheet sheet;
            //复杂表头的多表连续导出
            for (int i = 0; i < list_table.Count; i++)
            {
                string fileTitle = list_fileName[i];
                // The title must split on backslashes into at least three parts. For example,
                // "P\\U\\A\\B" gives project P, unit U and sheet name "AB", because a fourth part
                // is appended to the third.
                parts = fileTitle.Split('\\');
                projectName = parts[0];
                unitName = parts[1];
                BM = parts[2] + ((parts.Length > 3) ? parts[3] : "");
                // Each table becomes one sheet named after BM. Only the projectName, unitName and
                // BM of the last table are kept for the file name.
                sheet = hssfworkbook.CreateSheet(BM);
                sheet = SetPrintSetup(sheet, false);

                IRow row = sheet.CreateRow(0);
                // Row heights are in twips, which are twentieths of a point, so 600 makes a
                // 30-point row.
                row.Height = 600 * 1;
                ICell cell = row.CreateCell(0);
                cell.SetCellValue(TableSetup.Lb_bt);//文档标题名称
                // The document title spans every exported column, from 0 to list_colName.Count -
                // 1.
                sheet.AddMergedRegion(new CellRangeAddress(0, 0, 0, list_colName.Count - 1));
                cell.CellStyle = FFA_style;

                IRow row2 = sheet.CreateRow(1);
                row2.Height = 600 * 1;
                ICell cell1 = row2.CreateCell(0);
                cell1.SetCellValue("      工程名称:" + projectName);//工程名称

                // The project name covers columns 0–3 and the unit text covers columns 4 to the
                // last. The two ranges assume at least five columns.
                sheet.AddMergedRegion(new CellRangeAddress(1, 1, 0, 3));
                cell1.CellStyle = sjStyle;

                cell1 = row2.CreateCell(4);
                cell1.SetCellValue("单元工程名称:" + unitName + "        单元工程编号:" + BM);//单元工程种类名称
                sheet.AddMergedRegion(new CellRangeAddress(1, 1, 4, list_colName.Count - 1));
                cell1.CellStyle = sjStyle;

                IRow rowhead = sheet.CreateRow(2);
                rowhead.Height = 660 * 1;
                for (int j = 0; j < list_colHead.Count; j++)
                {
                    ICell cell2 = rowhead.CreateCell(j);
                    cell2.SetCellValue(list_colHead[j]);
                    cell2.CellStyle = style;
                    // WrapText is set on the shared style object and not on this cell alone, so
                    // every cell that uses that style wraps.
                    cell2.CellStyle.WrapText = true;
                }
                //设置每页打印表头
                hssfworkbook.GetSheetAt(i).RepeatingRows = new NPOI.SS.Util.CellRangeAddress(2, 2, -1, -1);
                // Counts diagram failures for this sheet only. A second failure in the same sheet
                // ends the whole export before the file is written.
                int errorCount = 0;
                int rowIndex = 3;
                DataTable dt = list_table[i];
                // One drawing patriarch per sheet holds all of the diagram pictures for that
                // sheet.
                IDrawing drawing = sheet.CreateDrawingPatriarch();
                foreach (DataRow drow in dt.Rows)
                {
                    IRow dataRow = sheet.CreateRow(rowIndex); //创建一个数据行
                    Object cellData = drow["zhi"];//单元格内部数据

                    RowProp RP = null;
                    // Row properties are read only when this column holds a byte array; any other
                    // value leaves RP null, and the row is then exported cell by cell.
                    if ((drow["jtqk2329ggkuyK"]) is byte[])
                        RP = (RowProp)RowProp.Read_RowProp((((byte[])drow["jtqk2329ggkuyK"])));
                    // A merged row is used only when the zhi value is not a byte array and the
                    // properties ask for a merge. It becomes one cell spanning all columns.
                    if ((!(cellData is byte[])) && RP != null && RP.Merge)
                    {
                        ICell cell2 = dataRow.CreateCell(0);
                        string mergeText = string.Concat(drow["Uobj_yz"]);
                        // Texts longer than 30 characters are passed through
                        // E_dgv.GZipDecompressString before the length checks below.
                        if (mergeText.Length > 30)
                            mergeText = E_dgv.GZipDecompressString(mergeText);

                        // The length decides the case. Over 200 characters is read as a Base64
                        // bitmap, 2–200 characters is written as text, and 0–1 characters leaves
                        // an empty merged row at the default height.
                        if (mergeText.Length > 200)
                        {
                            try
                            {
                                Bitmap bmp = E_dgv.Base64ToBitmap(mergeText);
                                // Converts bitmap pixels to twips at 15.5 per pixel. For example,
                                // a 40-pixel-high image gives a row of 620 twips, which is 31
                                // points.
                                dataRow.Height = (short)(bmp.Height * 15.5);
                                drawing = sheet.CreateDrawingPatriarch();
                                int pictureIdx = LoadImage(bmp, hssfworkbook);
                                // The picture starts 50 units in and 2 units down from the
                                // top-left of column 0 and ends at column list_colHead.Count of
                                // the next row, so it covers the whole merged row.
                                HSSFClientAnchor anchor = new HSSFClientAnchor(50, 2, 0, 0, 0, rowIndex, list_colHead.Count, rowIndex + 1);
                                HSSFPicture pic = (HSSFPicture)drawing.CreatePicture(anchor, pictureIdx);
                            }
                            catch (Exception ex)
                            {
                                // A bad image is reported with its data-row number, counted from
                                // 1, and the export carries on with the row left blank.
                                MessageBox.Show("有一个文件已损坏，名称是:" + (rowIndex - 2) + ". 出错原因: " + ex.Message, "提示");
                            }
                        }
                        else if (mergeText.Length > 1)
                        {
                            dataRow.Height = 660 * 1;
                            cell2.SetCellValue(mergeText);
                        }
                        // Gives the last cell of the merged range the bordered header style as
                        // well, so the right edge of the merged row also has the border.
                        ICell cel_an = dataRow.CreateCell(list_colName.Count - 1);
                        cel_an.CellStyle = style;

                        sheet.AddMergedRegion(new CellRangeAddress(rowIndex, rowIndex, 0, list_colName.Count - 1));
                        cell2.CellStyle = style;
                        // Skips the per-column loop because the whole row is already written.
                        rowIndex += 1;
                        continue;
                    }

                    for (int j = 0; j < list_colHead.Count; j++)
                    {
                        ICell cell2 = dataRow.CreateCell(j);//创建新的单元格
                        // The column named jtft4Dqcgef holds a rendered diagram picture, not text.
                        // The diagram data comes from the row's zhi value.
                        if (list_colName[j] == "jtft4Dqcgef")
                        {
                            // 45 pixels is the minimum picture height. It is used as it stands
                            // when there is no diagram data.
                            int imgHeight = 45;
                            cell2.CellStyle = cdStyle;

                            if (cellData is byte[])
                            {
                                try
                                {
                                    diagram = List_diagram.ExRead(cellData);
                                    string[] lines = string.Concat(drow["jtqk2329gesjLc"]).Split('\n');
                                    // The height is the largest of the diagram height, 20 pixels
                                    // per text line and 45. For example, diaHeight 60 with 4 lines
                                    // gives max(60, 80, 45) = 80.
                                    imgHeight = Math.Max(diagram.diaHeight > (lines.Length * 20) ? diagram.diaHeight : (lines.Length * 20), 45);
                                    // The canvas is always 182 pixels wide and is filled with
                                    // white before the diagram is painted.
                                    Bitmap bmpBack = new Bitmap(182, imgHeight);
                                    Graphics g = Graphics.FromImage(bmpBack);
                                    g.Clear(Color.White);
                                    // Centres the diagram vertically. With imgHeight 80 and
                                    // diaHeight 60, the offset is (80 - 60) / 2 = 10.
                                    int offsetY = (imgHeight - diagram.diaHeight) / 2;
                                    diagram.DiagramPaint(g, 0, offsetY, true);
                                    Bitmap im = new Bitmap(bmpBack);
                                    // White pixels become transparent in the PNG, so only the
                                    // diagram strokes cover the cell.
                                    im.MakeTransparent(Color.White);
                                    int pictureIdx = LoadImage(im, hssfworkbook);
                                    // Anchors the picture from the top-left of cell (rowIndex, j)
                                    // to the top-left of (rowIndex + 1, j + 1), so it fills
                                    // exactly this one cell.
                                    HSSFClientAnchor anchor = new HSSFClientAnchor(0, 0, 0, 0, j, rowIndex, j + 1, rowIndex + 1);
                                    drawing.CreatePicture(anchor, pictureIdx);
                                }
                                catch (Exception ex)
                                {
                                    // The message shows the data-row number and stack text from
                                    // CeShi.ExtractAllStackTrace. After it, the row keeps the
                                    // height computed before the failure.
                                    MessageBox.Show("有一个文件已损坏，名称是:" + (rowIndex - 2) + ". 出错原因: " + CeShi.ExtractAllStackTrace(ex, null, 1), "提示");
                                    errorCount++;
                                    if (errorCount > 1)
                                        return;
                                }
                            }
                            // Converts pixels to twips by dividing by 1.33 pixels per point and
                            // multiplying by 20. For example, 80 pixels gives 80 / 1.33 * 20 ≈
                            // 1203 twips, and the short cast drops the fraction.
                            dataRow.Height = (short)(imgHeight / 1.33 * 20);
                        }
                        else
                        {
                            //在内存中把数据转化为text
                            string drValue = "";
                            try  //有些单元格值为空，native 不能直接转化为string
                            {
                                // A column name that the DataTable lacks throws inside the
                                // indexer, is caught, and leaves the cell as an empty string.
                                drValue = string.Concat(drow[list_colName[j]]);
                            }
                            catch
                            {
                            }
                            //把内存数据转存到excel表中，每行输出一条数据给新单元格
                            cell2.SetCellValue(drValue);
                            // The style is chosen from the column name. The first matching rule
                            // wins, and a name with no rule gets style2.
                            if (list_colName[j] == "Qku_Fd25")
                            {
                                cell2.CellStyle = numStyle;
                            }
                            else if (list_colName[j] == "jtqk2329sjueUp4" || (TableSetup.linshi == "jtqk2329esgj" && list_colName[j] == "jtqk2329dheC3f"))
                            {
                                cell2.CellStyle = smallStyle;
                            }
                            else if (list_colName[j] == "jtqk2329gbcek18" || list_colName[j] == "jtqk2329slecAf" || list_colName[j] == "jtqk2329ykeosJ")
                            {
                                // These columns are written again by setValue, which sets both the
                                // value and the style from its type key and replaces the text
                                // written just above.
                                setValue("L0QdjOF--", drValue, style2, dateStyle, cell2);
                            }
                            else
                            {
                                cell2.CellStyle = style2;
                            }
                            // As in the header loop, this turns on wrapping for the shared style
                            // that the cell now uses.
                            cell2.CellStyle.WrapText = true;
                        }
                    }
                    // Advances once per source row, whether or not a picture was placed.
                    rowIndex++;
                }

                for (int j = 0; j < list_colWidth.Count; j++)
                {
                    // Widths are in 1/256ths of a character, so a configured width of 100 becomes
                    // 3400 units, about 13 characters.
                    sheet.SetColumnWidth(j, list_colWidth[j] * 34);
                }
            }
            // The default folder is stored back into TableSetup.ExcelPath, so later exports in the
            // same run reuse it.
            if (TableSetup.ExcelPath == "")
                TableSetup.ExcelPath = Publics.EssInfo.userPath + "\\msysyWouYrvrtl\\";

            // Builds the file name from the last table's project and unit. With no tables, both
            // are empty and the base name is just "》".
            string filePath = TableSetup.ExcelPath + projectName + "》" + unitName;
            if (arrL != null)
            {
                // More than 8 entries means drawing-information data. WriteDrawingInfo reads
                // entries 0 through 9, so it expects at least ten.
                if (arrL.Count > 8)
                {
                    sheet = hssfworkbook.CreateSheet("绘图信息");
                    sheet = SetDrawingPrintSetup(sheet);
                    WriteDrawingInfo(hssfworkbook, sheet, arrL);
                    filePath = filePath + "-" + BM;
                }
                else
                {
                    // With 8 or fewer entries, entry 0 is a grid, entry 1 its title and entry 2
                    // the ziti value. DataGridViewToExcel adds the grid as a sheet to this same
                    // workbook, because it is called with an empty file name.
                    DataGridView DGV = (DataGridView)arrL[0];
                    string biaoti = (string)arrL[1];
                    string ziti = (string)arrL[2];
                    // DataGridViewToExcel runs setFileBase and setCellStyle again, which replaces
                    // the style fields with new styles created on the same workbook.
                    DataGridViewToExcel("", DGV, biaoti, "打印时间 " + DateTime.Now.ToString("yyyy-MM-dd HH:mm"), "", "msysyWouYrvrtl", ziti, true);
                }
            }
            // A 14-digit timestamp in yyyyMMddHHmmss form is appended, so repeated exports in
            // different seconds get different files.
            filePath = filePath + "-" + DateTime.Now.ToString("yyyyMMddHHmmss") + ".xls";
            FileStream file = File.OpenWrite(filePath);
            try
            {
                // The whole workbook is serialized in one call, and the stream is disposed in
                // finally even if writing fails.
                hssfworkbook.Write(file);
            }
            finally
            {
                if (file != null) file.Dispose();
            }
            // Starts the export folder, not the file, so the user sees the new workbook in its
            // directory.
            Process.Start(TableSetup.ExcelPath);
        }

        /// <summary>
        /// 写入绘图信息表（表格、图片与说明）
        /// </summary>
        private ISheet WriteDrawingInfo(HSSFWorkbook doc, ISheet sheet, ArrayList arrL)
        {
            // Expects entry 0 to be the main bitmap, entry 1 the corner bitmap, entry 2 the grid,
            // and entries 3–9 texts. The layout is fixed: the info text in row 1, pictures in rows
            // 1–3, captions in rows 5–6, a label in row 8, grid headers in row 9 and grid rows
            // from row 10.
            DataGridView DGV = (DataGridView)arrL[2];

            //表格标题行
            IRow row = sheet.CreateRow(9);
            row.Height = 500;
            for (int j = 0; j < DGV.ColumnCount; j++)
            {
                ICell titleCell = row.CreateCell(j);  //创建一个标题栏单元格
                titleCell.SetCellValue(DGV.Columns[j].HeaderText);
                titleCell.CellStyle = numStyle;
                // Converts grid pixel widths to column units at 33 per pixel. The last column's
                // width is overwritten further down.
                sheet.SetColumnWidth(j, DGV.Columns[j].Width * 33);
            }

            //写内容
            for (int k = 0; k < DGV.RowCount; k++)
            {
                // Grid row k goes to sheet row k + 10, directly under the header row 9.
                IRow dateRow = sheet.CreateRow(k + 10);
                dateRow.Height = 500 * 1;

                for (int j = 0; j < DGV.ColumnCount; j++)
                {
                    ICell newCell = dateRow.CreateCell(j);//创建新的单元格
                    // A null grid value becomes an empty string through string.Concat.
                    string drValue = string.Concat(DGV[j, k].Value);
                    if (Regex.IsMatch(drValue, ""))
                    {
                        setValue("", drValue, style2, dateStyle, newCell);
                    }
                    else
                    {
                        newCell.SetCellValue(drValue);
                        newCell.CellStyle = style2;
                    }
                }
            }

            //说明行
            IRow infoRow = sheet.CreateRow(1);
            // 1200 twips gives a 60-point info row, tall enough for several lines of the 12-point
            // info font.
            infoRow.Height = 1200;
            ICell infoCell = infoRow.CreateCell(0);
            infoCell.SetCellValue(string.Concat(arrL[3]));
            sheet.AddMergedRegion(new CellRangeAddress(1, 1, 0, 3));
            infoCell.CellStyle = sjStyle;
            // The last column is forced to 2886 units so that the corner picture anchored in it
            // has a fixed width.
            sheet.SetColumnWidth(DGV.ColumnCount - 1, 2886);

            //右上角图片
            IDrawing drawing = sheet.CreateDrawingPatriarch();
            int pictureIdx = LoadImage((Bitmap)arrL[1], doc);
            // The corner picture fills the last grid column across rows 1 to 2.
            HSSFClientAnchor anchor = new HSSFClientAnchor(0, 0, 0, 0, DGV.ColumnCount - 1, 1, DGV.ColumnCount, 2);
            drawing.CreatePicture(anchor, pictureIdx);

            //主图片
            IRow picRow = sheet.CreateRow(3);
            picRow.Height = 1400;
            IDrawing mainDrawing = sheet.CreateDrawingPatriarch();
            int mainPictureIdx = LoadImage((Bitmap)arrL[0], doc);
            // The main picture spans from column 2 to the second-to-last column in row 3. Its row
            // height of 1400 twips sets the picture's height.
            HSSFClientAnchor mainAnchor = new HSSFClientAnchor(0, 0, 0, 0, 2, 3, DGV.ColumnCount - 1, 4);
            mainDrawing.CreatePicture(mainAnchor, mainPictureIdx);

            // Writes two caption rows, 5 and 6, from entries 4 and 5.
            for (int i = 0; i < 2; i++)
            {
                IRow textRow = sheet.CreateRow(i + 5);
                textRow.Height = 560;
                // Captions start in column 2 when the grid has fewer than 5 columns and in column
                // 3 otherwise. They merge up to the second-to-last column.
                ICell textCell = textRow.CreateCell(DGV.ColumnCount < 5 ? 2 : 3);
                textCell.SetCellValue(string.Concat(arrL[i + 4]));
                sheet.AddMergedRegion(new CellRangeAddress(i + 5, i + 5, DGV.ColumnCount < 5 ? 2 : 3, DGV.ColumnCount - 2));
                textCell.CellStyle = bigStyle;
            }

            // The label from entry 6 sits in row 8, just above the grid header in row 9.
            IRow row8 = sheet.CreateRow(8);
            row8.Height = 500;
            ICell cell8 = row8.CreateCell(0);
            cell8.SetCellValue(string.Concat(arrL[6]));
            sheet.AddMergedRegion(new CellRangeAddress(8, 8, 0, 3));
            cell8.CellStyle = sjStyle;

            //表格下方说明
            int rowIndex = 10 + DGV.RowCount + 1;
            // The note is placed one blank row below the grid. With 4 grid rows the grid ends at
            // row 13, so the note goes in row 15.
            IRow noteRow = sheet.CreateRow(rowIndex);
            noteRow.Height = 360;
            ICell noteCell = noteRow.CreateCell(0);
            noteCell.SetCellValue(string.Concat(arrL[7]));
            sheet.AddMergedRegion(new CellRangeAddress(rowIndex, rowIndex, 0, DGV.ColumnCount - 1));
            noteCell.CellStyle = sjStyle;

            int lineCount = 0;
            // Entry 8 is split on newlines, and each line gets its own merged row under the note.
            if (string.Concat(arrL[8]) != "")
            {
                string[] lines = arrL[8].ToString().Split('\n');
                lineCount = lines.Length;
                for (int i = 0; i < lineCount; i++)
                {
                    rowIndex++;
                    IRow lineRow = sheet.CreateRow(rowIndex);
                    lineRow.Height = 360;
                    ICell lineCell = lineRow.CreateCell(0);
                    lineCell.SetCellValue(lines[i]);
                    sheet.AddMergedRegion(new CellRangeAddress(rowIndex, rowIndex, 0, DGV.ColumnCount - 1));
                    lineCell.CellStyle = sjStyle;
                }
            }
            // Keeps the closing row six rows below the note when there are fewer than six lines.
            // With note row 15 and 2 lines, rowIndex goes 17 → 21; with 0 lines, 15 → 21; with 7
            // or more lines, it is the last line row + 1.
            rowIndex += lineCount < 6 ? 6 - lineCount : 1;

            IRow endRow = sheet.CreateRow(rowIndex);
            endRow.Height = 600;
            // The closing text from entry 9 is right-aligned over the last three columns, so the
            // grid needs at least three columns.
            ICell endCell = endRow.CreateCell(DGV.ColumnCount - 3);
            endCell.SetCellValue(string.Concat(arrL[9]));
            sheet.AddMergedRegion(new CellRangeAddress(rowIndex, rowIndex, DGV.ColumnCount - 3, DGV.ColumnCount - 1));
            endCell.CellStyle = rightStyle;

            return sheet;
        }

        /// <summary>
        /// 设置表格打印格式与页脚
        /// </summary>
        private ISheet SetPrintSetup(ISheet sheet, bool landscape = false)
        {
            // Hides gridlines so that only the styled cell borders print.
            sheet.DisplayGridlines = false;
            sheet.PrintSetup.PaperSize = (short)9;
            sheet.PrintSetup.Landscape = landscape;
            sheet.PrintSetup.NoColor = true;
            // Fits the sheet into at most 100 pages wide and high.
            sheet.PrintSetup.FitWidth = (short)100;
            sheet.PrintSetup.FitHeight = (short)100;

            // Margins are given in inches.
            sheet.SetMargin(MarginType.TopMargin, 0.5);
            sheet.SetMargin(MarginType.BottomMargin, 0.5);
            sheet.SetMargin(MarginType.LeftMargin, 0.3);
            sheet.SetMargin(MarginType.RightMargin, 0.3);

            sheet.Footer.Left = "";
            // Only the part after the first underscore becomes the centre footer; for example,
            // "a_b" gives "b". Without an underscore, the centre footer is left unset.
            string[] footcol = TableSetup.Lb_yj.Split('_');
            if (footcol.Length > 1)
                sheet.Footer.Center = footcol[1];
            // When TableSetup.Dysj is true, two spaces are appended after the label.
            sheet.Footer.Right = "制表人：" + (TableSetup.Dysj ? "  " : "");
            return sheet;
        }

        /// <summary>
        /// 设置绘图信息表的打印格式
        /// </summary>
        private ISheet SetDrawingPrintSetup(ISheet sheet)
        {
            sheet.DisplayGridlines = false;
            sheet.PrintSetup.PaperSize = (short)9;
            sheet.PrintSetup.Landscape = false;
            sheet.PrintSetup.NoColor = true;
            // Prints the drawing sheet at 90 percent scale, with a larger top margin than table
            // sheets.
            sheet.PrintSetup.Scale = (short)90;
            sheet.PrintSetup.FitWidth = (short)100;
            sheet.PrintSetup.FitHeight = (short)100;

            sheet.SetMargin(MarginType.TopMargin, 1.2);
            sheet.SetMargin(MarginType.BottomMargin, 0.5);
            sheet.SetMargin(MarginType.LeftMargin, 0.5);
            sheet.SetMargin(MarginType.RightMargin, 0.5);
            return sheet;
        }

        /// <summary>
        /// 将图片服字节流 导入到EXCEL文档中
        /// </summary>
        /// <param name="image">传入的image 图片</param>
        /// <param name="wb">使用IWorkbook创建出来的EXCEL文档</param>
        /// <returns>返回图片的 图片名称 标志数值</returns>
        public static int LoadImage(Image image, IWorkbook wb)
        {
            // Encodes any Image as PNG and returns the index that AddPicture gives. Callers pass
            // that index to CreatePicture together with an anchor.
            byte[] bytes;
            int pictureIdx;
            using (MemoryStream memoryStream = new MemoryStream())
            {
                // Save leaves the stream position at the end, which is why the Seek below is
                // needed before reading.
                image.Save(memoryStream, ImageFormat.Png);
                bytes = new byte[memoryStream.Length];
                // Without rewinding, Read would return no bytes and an empty picture would be
                // added.
                memoryStream.Seek(0, SeekOrigin.Begin);
                memoryStream.Read(bytes, 0, bytes.Length);
                pictureIdx = wb.AddPicture(bytes, PictureType.PNG);
            }
            return pictureIdx;
        }
        #endregion

        #region 悬浮式图表合并导出

        /// <summary>
        /// Exports each table to its own sheet. It uses colName both as header text and as
        /// DataTable column names, and saves under the user folder's 汇总 subfolder.
        /// </summary>
        public void kaibojiagongshuju(List<DataTable> list_table, List<string> list_fileName, string[] colName, int[] colWidth)
        {
            if (Publics.EssInfo.xtxsbl > 1)
            {
                for (int i = 0; i < colWidth.Length; i++)
                {
                    colWidth[i] = MB.ceiling(colWidth[i] / Publics.EssInfo.xtxsbl, 1);
                }
            }
            borderMode = 2;

            hssfworkbook = new HSSFWorkbook();
            setFileBase(hssfworkbook);
            setCellStyle(hssfworkbook);

            List_diagram diagram;

            string projectName = "";
            string unitName = "";
            string BM = "";
            string[] parts;

            for (int i = 0; i < list_table.Count; i++)
            {
                string fileTitle = list_fileName[i];
                // This method splits titles on '》' instead of backslashes. It still needs at least
                // three parts, and a fourth part is appended to the sheet name.
                parts = fileTitle.Split('》');
                projectName = parts[0];
                unitName = parts[1];
                BM = parts[2] + ((parts.Length > 3) ? parts[3] : "");
                ISheet sheet = hssfworkbook.CreateSheet(BM);

                sheet = SetPrintSetup(sheet, false);

                IRow row = sheet.CreateRow(0);
                row.Height = 600 * 1;
                ICell cell = row.CreateCell(0);
                cell.SetCellValue("悬浮式-图表合并导出");
                sheet.AddMergedRegion(new CellRangeAddress(0, 0, 0, colName.Length - 1));
                cell.CellStyle = FFA_style;

                IRow row2 = sheet.CreateRow(1);
                row2.Height = 600 * 1;
                ICell cell1 = row2.CreateCell(0);
                cell1.SetCellValue("      工程名称:" + projectName);//工程名称

                sheet.AddMergedRegion(new CellRangeAddress(1, 1, 0, 3));
                cell1.CellStyle = sjStyle;

                cell1 = row2.CreateCell(4);
                cell1.SetCellValue("单元工程名称:" + unitName + "        单元工程编号:" + BM);//单元工程种类名称
                sheet.AddMergedRegion(new CellRangeAddress(1, 1, 4, colName.Length - 1));
                cell1.CellStyle = sjStyle;

                IRow rowhead = sheet.CreateRow(2);
                // 1300 twips gives a 65-point header row, because the headers here are the raw
                // column names and may wrap onto several lines.
                rowhead.Height = 1300 * 1;
                for (int j = 0; j < colName.Length; j++)
                {
                    ICell cell2 = rowhead.CreateCell(j);
                    cell2.SetCellValue(colName[j]);
                    cell2.CellStyle = style;
                    cell2.CellStyle.WrapText = true;
                }
                //设置每页打印表头
                hssfworkbook.GetSheetAt(i).RepeatingRows = new NPOI.SS.Util.CellRangeAddress(2, 2, -1, -1);
                int rowIndex = 3;
                DataTable dt = list_table[i];
                IDrawing drawing = sheet.CreateDrawingPatriarch();
                foreach (DataRow drow in dt.Rows)
                {
                    // Reset for each row. It holds the PNG of this row's diagram as Base64 text,
                    // for the column named jtNso_W.
                    string diagramBase64 = "";
                    IRow dataRow = sheet.CreateRow(rowIndex); //创建一个数据行
                    // The zhi value is read as text here, so diagram data must be a string and not
                    // a byte array.
                    string cellData = string.Concat(drow["zhi"]);//单元格内部数据

                    for (int j = 0; j < colName.Length; j++)
                    {
                        ICell cell2 = dataRow.CreateCell(j);//创建新的单元格
                        if (colName[j] == "jtft4Dqcgef")
                        {
                            int imgHeight = 45;
                            cell2.CellStyle = cdStyle;

                            // Only strings longer than 50 characters are rendered. There is no
                            // try/catch here, so a read or paint failure ends the export.
                            if (cellData.Length > 50)
                            {
                                // The sizing, centring and anchoring match gangjinmingxibiao: the
                                // picture is 182 pixels wide, at least 45 high, and fills one
                                // cell.
                                diagram = List_diagram.ExRead((object)cellData);
                                string[] lines = string.Concat(drow["jtqk2329gesjLc"]).Split('\n');
                                imgHeight = Math.Max(diagram.diaHeight > (lines.Length * 20) ? diagram.diaHeight : (lines.Length * 20), 45);
                                Bitmap bmpBack = new Bitmap(182, imgHeight);
                                Graphics g = Graphics.FromImage(bmpBack);
                                g.Clear(Color.White);
                                int offsetY = (imgHeight - diagram.diaHeight) / 2;
                                diagram.DiagramPaint(g, 0, offsetY, true);
                                Bitmap im = new Bitmap(bmpBack);
                                // The Base64 copy is taken before MakeTransparent, so it keeps the
                                // white background.
                                diagramBase64 = E_dgv.BitmapToBase64(im);
                                im.MakeTransparent(Color.White);
                                int pictureIdx = LoadImage(im, hssfworkbook);
                                HSSFClientAnchor anchor = new HSSFClientAnchor(0, 0, 0, 0, j, rowIndex, j + 1, rowIndex + 1);
                                drawing.CreatePicture(anchor, pictureIdx);
                            }
                            dataRow.Height = (short)(imgHeight / 1.33 * 20);
                        }
                        else
                        {
                            //在内存中把数据转化为text
                            string drValue = "";
                            try  //有些单元格值为空，native 不能直接转化为string
                            {
                                // This column receives the diagram text only if the diagram column
                                // appears earlier in colName. Otherwise it is still empty when
                                // this cell is written.
                                if (colName[j] == "jtNso_W")
                                {
                                    drValue = diagramBase64;
                                }
                                else
                                    drValue = string.Concat(drow[colName[j]]);
                            }
                            catch
                            {
                            }
                            //把内存数据转存到excel表中，每行输出一条数据给新单元格
                            cell2.SetCellValue(drValue);
                            if (colName[j] == "jtqk2329gbcek18")
                            {
                                cell2.CellStyle = numStyle;
                            }
                            else if (colName[j] == "jtqk2329sjueUp4")
                            {
                                setValue("L0QdjOF--", drValue, style2, dateStyle, cell2);
                            }
                            else
                            {
                                cell2.CellStyle = style2;
                            }
                            cell2.CellStyle.WrapText = true;
                        }
                    }
                    rowIndex++;
                }

                for (int j = 0; j < colWidth.Length; j++)
                {
                    sheet.SetColumnWidth(j, colWidth[j] * 34);
                }
            }

            // Only the last table's project and unit go into the name. The 汇总 folder must already
            // exist for OpenWrite to succeed.
            string xml = Publics.EssInfo.userPath + "\\汇总\\" + projectName + "-" + unitName;
            xml = xml + "-" + DateTime.Now.ToString("yyyyMMddHHmmss") + ".xls";
            FileStream file = File.OpenWrite(xml);
            try
            {
                hssfworkbook.Write(file);
            }
            finally
            {
                if (file != null) file.Dispose();
            }

            // Starts the folder part of the path, which is everything before the last backslash.
            Process.Start(xml.Substring(0, xml.LastIndexOf('\\')));
        }

        /// <summary>
        /// 按模板批量导出多张表到同一个excel文件
        /// </summary>
        /// <param name="fileName">保存路径</param>
        /// <param name="arrL">每张表的参数</param>
        public void MoBanToExcel(string fileName, ArrayList arrL)
        {
            // Each entry of arrL is an ArrayList whose entry 0 names the layout. "continue" and
            // "lstBreak" are handled, and any other value is skipped without adding a sheet.
            hssfworkbook = new HSSFWorkbook();
            setFileBase(hssfworkbook);
            setCellStyle(hssfworkbook);
            for (int index = 0; index < arrL.Count; index++)
            {
                ArrayList arrL1 = (ArrayList)arrL[index];
                // The entries are passed in order as table, headers, widths, row height and four
                // strings; for "lstBreak", entry 9 is the landscape flag. A wrong type at any
                // position fails the cast.
                if ((string)arrL1[0] == "continue")
                {
                    DataTableToExcel("", hssfworkbook, (DataTable)arrL1[1], (string[])arrL1[2], (int[])arrL1[3], (int)arrL1[4], (string)arrL1[5], (string)arrL1[6], (string)arrL1[7], (string)arrL1[8], false);
                }
                else if ((string)arrL1[0] == "lstBreak")
                {
                    // The sheet name is prefixed with the entry's index; for example, index 2 and
                    // "表A" gives "2表A". This keeps names distinct when several entries share a
                    // base name.
                    MoBanBiao("", hssfworkbook, (DataTable)arrL1[1], (string[])arrL1[2], (int[])arrL1[3], (int)arrL1[4], (string)arrL1[5], (string)arrL1[6], (string)arrL1[7], string.Concat(index, "", arrL1[8]), (bool)arrL1[9]);
                }
            }
            // The sub-calls got an empty file name, so they only added sheets. The file is written
            // once here for all of them.
            FileStream file = File.OpenWrite(fileName);
            try
            {
                hssfworkbook.Write(file);
            }
            finally
            {
                bool isDisposable = file == null;
                if (!isDisposable) ((System.IDisposable)file).Dispose();
            }
            // The file name must contain a backslash, because the folder is taken as everything
            // before the last one.
            Process.Start(fileName.Substring(0, fileName.LastIndexOf('\\')));
        }

        /// <summary>
        /// 绘制模板表数据
        /// </summary>
        public void MoBanBiao(string fileName, HSSFWorkbook book, DataTable dt, string[] H_text, int[] widths, int rowHeight, string biaoti, string xmmc, string gjmc, string biaoming, bool landscape)
        {
            // With a null book, a new workbook is styled here. Otherwise the caller's book must
            // already have been passed to setCellStyle, because the style fields are used
            // unchanged.
            if (book == null)
            {
                book = new HSSFWorkbook();
                setFileBase(book);
                setCellStyle(book);
            }

            ISheet sheet = book.CreateSheet(biaoming);
            sheet = SetPrintSetup(sheet, landscape);

            IRow header = sheet.CreateRow(0);
            header.Height = 540;
            ICell titleCell = header.CreateCell(0);  //创建一个标题栏单元格
            titleCell.SetCellValue(biaoti);
            // Only the first H_text.Length - 2 headers are exported. With 8 headers, the title and
            // data span columns 0–5.
            sheet.AddMergedRegion(new CellRangeAddress(0, 0, 0, H_text.Length - 3));
            titleCell.CellStyle = FFA_style;

            IRow infer = sheet.CreateRow(1);
            infer.Height = 540;
            ICell inferCell = infer.CreateCell(0);
            inferCell.SetCellValue(xmmc);
            sheet.AddMergedRegion(new CellRangeAddress(1, 1, 0, 3));
            inferCell.CellStyle = sjStyle;

            inferCell = infer.CreateCell(4);
            inferCell.SetCellValue(gjmc);
            sheet.AddMergedRegion(new CellRangeAddress(1, 1, 4, H_text.Length - 3));
            inferCell.CellStyle = sjStyle;

            //表头样式
            IRow rowhead = sheet.CreateRow(2);
            rowhead.Height = 540;
            // The header loop stops two short of H_text, and the same count drives the data loop
            // and the width loop.
            for (int i = 0; i < H_text.Length - 2; i++)
            {
                ICell cell2 = rowhead.CreateCell(i);
                cell2.SetCellValue(H_text[i]);
                cell2.CellStyle = style;
                cell2.CellStyle.WrapText = true;
            }

            string[] footcol = biaoming.Split('-');
            //设置每页打印表头
            book.GetSheetAt(book.GetSheetIndex(sheet)).RepeatingRows = new NPOI.SS.Util.CellRangeAddress(2, 2, -1, -1);

            int rowIndex = 3;
            IDrawing drawing = sheet.CreateDrawingPatriarch();
            foreach (DataRow drow in dt.Rows)
            {
                IRow dataRow = sheet.CreateRow(rowIndex); //创建一个数据行
                // Row properties come from XML text here, not from bytes. Texts of 10 characters
                // or fewer are ignored and leave RP null.
                string propText = string.Concat(drow["jtqk2329ggkuyK"]);

                RowProp RP = null;
                if (propText.Length > 10)
                {
                    E_dgv j_dgv = new E_dgv();
                    RP = (RowProp)RowProp.XmlDeserializeRowProp(propText);
                    if (RP.Merge)
                    {
                        ICell cell2 = dataRow.CreateCell(0);
                        string mergeText = string.Concat(drow["Uobj_yz"]);
                        // Over 200 characters is read as a Base64 bitmap, and 2–200 characters is
                        // written as text. The picture starts at column 2, not column 0, and is
                        // placed 10 units down.
                        if (mergeText.Length > 200)
                        {
                            try
                            {
                                Bitmap bmp = (Bitmap)E_dgv.Base64ToBitmap(mergeText);
                                dataRow.Height = (short)(bmp.Height * 15.5);
                                drawing = sheet.CreateDrawingPatriarch();
                                int pictureIdx = LoadImage(bmp, book);
                                HSSFClientAnchor anchor = new HSSFClientAnchor(0, 10, 0, 0, 2, rowIndex, H_text.Length - 3, rowIndex + 1);
                                HSSFPicture pic = (HSSFPicture)drawing.CreatePicture(anchor, pictureIdx);
                            }
                            catch (Exception ex)
                            {
                                MessageBox.Show("有一个文件已损坏，名称是:" + (rowIndex - 2) + ". 出错原因: " + ex.Message, "提示");
                            }
                        }
                        else if (mergeText.Length > 1)
                        {
                            // Merged text rows use the larger of rowHeight and RP.RowH at 18 twips
                            // per unit, while normal rows use 20.
                            dataRow.Height = (short)(Math.Max(rowHeight, RP.RowH) * 18);
                            cell2.SetCellValue(string.Concat(drow["Uobj_yz"]));
                        }
                        ICell cel_an = dataRow.CreateCell(H_text.Length - 3);
                        cel_an.CellStyle = style;

                        sheet.AddMergedRegion(new CellRangeAddress(rowIndex, rowIndex, 0, H_text.Length - 3));
                        cell2.CellStyle = style;
                        rowIndex++;
                        continue;
                    }
                }

                // Rows without properties, or whose properties don't merge, fall through to the
                // cell-by-cell path.
                int propHeight = RP != null ? RP.RowH : 0;

                for (int j = 0; j < H_text.Length - 2; j++)
                {
                    // The height is max(rowHeight, RP.RowH) × 20 twips. For example, rowHeight 20
                    // and RowH 30 give 600 twips. It is reassigned for each cell with the same
                    // value.
                    dataRow.Height = (short)(Math.Max(rowHeight, propHeight) * 20);
                    // Values are taken by column position, not by name, so the DataTable's column
                    // order must match H_text.
                    ICell cell2 = dataRow.CreateCell(j);//创建新的单元格
                    //在内存中把数据转化为text
                    string drValue = string.Concat(drow[j]);
                    //把内存数据转存到excel表中，每行输出一条数据给新单元格
                    if (H_text[j] == "群决策192越界" || H_text[j] == "评分（未开放）")
                    {
                        // Columns are chosen here by header text, not by column name, to be
                        // written through setValue.
                        setValue("L0QdjOF--", drValue, style2, dateStyle, cell2);
                    }
                    else
                    {
                        cell2.SetCellValue(drValue);
                        cell2.CellStyle = style2;
                    }
                    //对文字进行换行
                    cell2.CellStyle.WrapText = true;
                }

                rowIndex++;
            }

            for (int i = 0; i < H_text.Length - 2; i++)
            {
                // Column widths use 35 units per configured width unit, so 80 becomes 2800.
                sheet.SetColumnWidth(i, widths[i] * 35);
            }

            // An empty file name means the caller owns the workbook and will write it.
            if (fileName == "")
                return;

            FileStream file = File.OpenWrite(fileName);
            try
            {
                book.Write(file);
            }
            finally
            {
                bool isDisposable = file == null;
                if (!isDisposable) ((System.IDisposable)file).Dispose();
            }
            Process.Start(fileName.Substring(0, fileName.LastIndexOf('\\')));
        }

        #endregion

        #region DataTableToExcel

        /// <summary>
        /// DataTable导出到Excel
        /// </summary>
        public void DataTableToExcel(string fileName, HSSFWorkbook book, DataTable dt, string[] H_text, int[] widths, int rowHeight, string biaoti, string riqi, string beizhu, string biaoming, bool landscape = false)
        {
            // colCount sets the merged title width, but the header and data loops run over
            // dt.Columns.Count. H_text and widths therefore need at least as many entries as the
            // table has columns.
            int colCount = H_text.Length;

            if (book == null)
            {
                book = new HSSFWorkbook();
                setFileBase(book);
                setCellStyle(book);
            }

            //显示文档标题
            ISheet sheet = book.CreateSheet(biaoming);
            sheet = SetPrintSetup(sheet, landscape);

            IRow header = sheet.CreateRow(0);
            header.Height = 630;
            ICell titleCell = header.CreateCell(0);  //创建一个标题栏单元格
            titleCell.SetCellValue(biaoti);
            sheet.AddMergedRegion(new CellRangeAddress(0, 0, 0, colCount - 1));
            titleCell.CellStyle = FFA_style;

            IRow infer = sheet.CreateRow(1);
            infer.Height = 360;
            // The date text goes right-aligned over the last three columns. Math.Max keeps the
            // start at 0 when there are fewer than three; for example, 2 columns gives the range
            // 0–1.
            ICell inferCell = infer.CreateCell(Math.Max(colCount - 3, 0));
            inferCell.SetCellValue(riqi);
            sheet.AddMergedRegion(new CellRangeAddress(1, 1, Math.Max(colCount - 3, 0), colCount - 1));
            inferCell.CellStyle = rightStyle;

            IRow rowhead = sheet.CreateRow(2);
            // Header and data rows are rowHeight × 18 twips, so a rowHeight of 20 gives 360 twips,
            // which is 18 points.
            rowhead.Height = (short)(rowHeight * 18);
            for (int i = 0; i < dt.Columns.Count; i++)
            {
                ICell cell2 = rowhead.CreateCell(i);
                cell2.SetCellValue(H_text[i]);
                cell2.CellStyle = gridStyle;
                cell2.CellStyle.WrapText = true;
                // Widths are set in the header loop, at 35 units per configured width unit.
                sheet.SetColumnWidth(i, widths[i] * 35);
            }

            //设置每页打印表头
            book.GetSheetAt(0).RepeatingRows = new NPOI.SS.Util.CellRangeAddress(2, 2, -1, -1);

            int rowIndex = 0;
            for (int k = 0; k < dt.Rows.Count; k++)
            {
                // Data row k goes to sheet row k + 3, below the three fixed rows.
                IRow dataRow = sheet.CreateRow(rowIndex + 3); //创建一个数据行
                dataRow.Height = (short)(rowHeight * 18);

                for (int j = 0; j < dt.Columns.Count; j++)
                {
                    ICell cell = dataRow.CreateCell(j);//创建新的单元格
                    string drValue = string.Concat(dt.Rows[k][j]);
                    if (Regex.IsMatch(drValue, ""))
                    {
                        setValue("L0QdjOF--", drValue, gridStyle, dateStyle, cell);
                    }
                    else
                    {
                        cell.SetCellValue(drValue);
                        cell.CellStyle = gridStyle;
                    }
                    //对文字进行换行
                    cell.CellStyle.WrapText = true;
                }
                rowIndex++;
            }

            // The remark row goes right under the data. With 5 data rows, those fill rows 3–7 and
            // the remark is in row 8, merged across all columns.
            if (beizhu != "")
            {
                IRow rowfoot = sheet.CreateRow(rowIndex + 3);
                rowfoot.Height = (short)(rowHeight * 18);
                ICell footCell = rowfoot.CreateCell(0);
                footCell.SetCellValue(beizhu);
                sheet.AddMergedRegion(new CellRangeAddress(rowIndex + 3, rowIndex + 3, 0, colCount - 1));
                footCell.CellStyle = sjStyle;
            }

            // Returning here leaves the sheet in the book for a batch caller to write.
            if (fileName == "")
                return;

            FileStream file = File.OpenWrite(fileName);
            try
            {
                book.Write(file);
            }
            finally
            {
                bool isDisposable = file == null;
                if (!isDisposable) ((System.IDisposable)file).Dispose();
            }
            Process.Start(fileName.Substring(0, fileName.LastIndexOf('\\')));
        }
        #endregion

        /// <summary>
        /// 多个DataGridView导出到同一个Excel文件
        /// </summary>
        /// <param name="arrL0">每个表格的参数</param>
        public void sDataGridViewToExcel(ArrayList arrL0)
        {
            // Every entry adds one sheet to a fresh workbook. Entry 0 of each item is the target
            // path, and the path of the last item is the one used, so an empty list leaves the
            // path empty.
            hssfworkbook = new HSSFWorkbook();
            string lujing = "";
            for (int i = 0; i < arrL0.Count; i++)
            {
                ArrayList arrL = (ArrayList)arrL0[i];
                // Each item is laid out as path, grid, title, date text, remark, sheet name, ziti
                // and the landscape flag.
                lujing = string.Concat(arrL[0]);
                DataGridView DGV = (DataGridView)arrL[1];

                // The empty file name makes DataGridViewToExcel reuse this workbook and add its
                // sheet without writing.
                DataGridViewToExcel("", DGV, string.Concat(arrL[2]), string.Concat(arrL[3]), string.Concat(arrL[4]), string.Concat(arrL[5]), string.Concat(arrL[6]), (bool)arrL[7]);
            }
            // Written once after all sheets are added, then the containing folder is started.
            FileStream file = File.OpenWrite(lujing);
            try
            {
                hssfworkbook.Write(file);
            }
            finally
            {
                bool isDisposable = file == null;
                if (!isDisposable) ((System.IDisposable)file).Dispose();
            }
            Process.Start(lujing.Substring(0, lujing.LastIndexOf('\\')));
        }

        /// <summary>
        /// DataGridView导出到Excel（只导出可见的行与列）
        /// </summary>
        public void DataGridViewToExcel(string fileName, DataGridView dgv, string biaoti, string riqi, string beizhu, string biaoming, string ziti = "", bool landscape = false)
        {
            //可见列数
            int colCount = 0;
            // Only visible columns are counted. That count sizes the title, date and remark
            // merges.
            for (int i = 0; i < dgv.ColumnCount; i++)
            {
                if (dgv.Columns[i].Visible)
                    colCount++;
            }

            // Without a file name, a workbook left in the field is reused, and this sheet is added
            // to it. That is how sDataGridViewToExcel and gangjinmingxibiao collect several sheets
            // in one file.
            if (hssfworkbook == null || fileName != "")
                hssfworkbook = new HSSFWorkbook();
            // The workbook's properties and styles are reset on every call, so after a batch the
            // style fields refer to the styles made by the last call.
            setFileBase(hssfworkbook);
            setCellStyle(hssfworkbook);

            ISheet sheet = hssfworkbook.CreateSheet(biaoming);
            sheet = SetPrintSetup(sheet, landscape);

            IRow header = sheet.CreateRow(0);
            header.Height = 630;
            ICell titleCell = header.CreateCell(0);  //创建一个标题栏单元格
            titleCell.SetCellValue(biaoti);
            sheet.AddMergedRegion(new CellRangeAddress(0, 0, 0, colCount - 1));
            titleCell.CellStyle = FFA_style;

            IRow infer = sheet.CreateRow(1);
            infer.Height = 360;
            ICell inferCell = infer.CreateCell(Math.Max(colCount - 3, 0));
            inferCell.SetCellValue(riqi);
            sheet.AddMergedRegion(new CellRangeAddress(1, 1, Math.Max(colCount - 3, 0), colCount - 1));
            inferCell.CellStyle = rightStyle;

            IRow rowhead = sheet.CreateRow(2);
            // Grid pixel heights are scaled by 18 to get twips. For example, a header 30 pixels
            // high gives 540 twips.
            rowhead.Height = (short)(dgv.ColumnHeadersHeight * 18);
            int headIndex = 0;
            for (int i = 0; i < dgv.ColumnCount; i++)
            {
                if (!dgv.Columns[i].Visible)
                    continue;
                ICell titleCell2 = rowhead.CreateCell(headIndex);
                titleCell2.SetCellValue(dgv.Columns[i].HeaderText);
                // A non-empty ziti selects the 10-point grid style for headers. Otherwise the
                // 12-point numStyle is used.
                if (ziti != "")
                    titleCell2.CellStyle = gridStyle;
                else
                    titleCell2.CellStyle = numStyle;
                titleCell2.CellStyle.WrapText = true;
                sheet.SetColumnWidth(i, dgv.Columns[i].Width * 35);
                headIndex++;
            }

            //设置每页打印表头
            hssfworkbook.GetSheetAt(0).RepeatingRows = new NPOI.SS.Util.CellRangeAddress(2, 2, -1, -1);

            //写内容
            int rowIndex = 0;
            for (int k = 0; k < dgv.RowCount; k++)
            {
                if (!dgv.Rows[k].Visible)
                    continue;
                // Hidden grid rows are skipped, and rowIndex counts only the written rows, so
                // sheet rows stay contiguous from row 3.
                IRow dateRow = sheet.CreateRow(rowIndex + 3);
                // A grid row of 22 pixels gives 396 twips, which is 19.8 points.
                dateRow.Height = (short)(dgv.Rows[k].Height * 18);

                int cellIndex = 0;
                // cellIndex advances only for visible columns, so the exported cells close up with
                // no gaps where hidden columns were.
                for (int j = 0; j < dgv.ColumnCount; j++)
                {
                    if (!dgv.Columns[j].Visible)
                        continue;
                    ICell newCell = dateRow.CreateCell(cellIndex);//创建新的单元格
                    string drValue = string.Concat(dgv[j, k].Value);
                    if (Regex.IsMatch(drValue, ""))
                    {
                        setValue("L0QdjOF--", drValue, gridStyle, dateStyle, newCell);
                    }
                    else
                    {
                        newCell.SetCellValue(drValue);
                        newCell.CellStyle = gridStyle;
                    }
                    newCell.CellStyle.WrapText = true;//对文字进行换行
                    cellIndex++;
                }
                rowIndex++;
            }

            if (beizhu != "")
            {
                IRow rowfoot = sheet.CreateRow(rowIndex + 3);
                // The remark row takes the column-header height and not a data row height.
                rowfoot.Height = (short)(dgv.ColumnHeadersHeight * 18);
                ICell footCell = rowfoot.CreateCell(0);
                footCell.SetCellValue(beizhu);
                sheet.AddMergedRegion(new CellRangeAddress(rowIndex + 3, rowIndex + 3, 0, colCount - 1));
                footCell.CellStyle = sjStyle;
            }

            // Returning here leaves the sheet in hssfworkbook so that a batch caller can add more
            // sheets and write the file once.
            if (fileName == "")
                return;

            FileStream file = File.OpenWrite(fileName);
            try
            {
                hssfworkbook.Write(file);
            }
            finally
            {
                bool isDisposable = file == null;
                if (!isDisposable) ((System.IDisposable)file).Dispose();
            }
            Process.Start(fileName.Substring(0, fileName.LastIndexOf('\\')));
        }

        #region 多种样式

        /// <summary>
        /// 设置单元格局格式
        /// </summary>
        /// <param name="book"></param>
        protected void setCellStyle(HSSFWorkbook book)
        {
            #region 标题样式
            // Every call makes new style and font objects in the given book and points all style
            // fields at them. Any style made earlier for another workbook is no longer reachable
            // through these fields.
            FFA_style = (ICellStyle)book.CreateCellStyle(); //创建格式  抬头样式
            FFA_style.Alignment = HorizontalAlignment.Center; //创建居中格式
            FFA_style.VerticalAlignment = VerticalAlignment.Center;
            IFont titleFont = book.CreateFont();
            titleFont.Boldweight = 32767;
            titleFont.FontHeightInPoints = 20;
            titleFont.FontName = TableSetup.zsytj;
            FFA_style.SetFont(titleFont);
            #endregion

            #region 表头样式
            style = (ICellStyle)book.CreateCellStyle(); //创建格式  表头
            // SetBorder adds centring and borders whose weight depends on borderMode at this
            // moment.
            style = SetBorder(style);
            IFont headFont = book.CreateFont();
            headFont.Boldweight = 32767;
            headFont.FontHeightInPoints = 12;
            headFont.FontName = TableSetup.zsytj;
            style.SetFont(headFont);
            #endregion

            #region 网格内容样式
            gridStyle = (ICellStyle)book.CreateCellStyle();
            gridStyle = SetBorder(gridStyle);
            IFont gridFont = book.CreateFont();
            gridFont.FontHeightInPoints = 10;
            gridFont.FontName = "仿宋_GB2312";
            gridStyle.SetFont(gridFont);
            #endregion

            #region 表体内容样式
            style2 = (ICellStyle)book.CreateCellStyle();
            style2 = SetBorder(style2);
            IFont bodyFont = book.CreateFont();
            bodyFont.FontHeightInPoints = 12;
            bodyFont.FontName = "仿宋_GB2312";
            style2.SetFont(bodyFont);
            #endregion

            #region 数字样式
            numStyle = (ICellStyle)book.CreateCellStyle();
            numStyle = SetBorder(numStyle);
            IFont numFont = book.CreateFont();
            numFont.FontHeightInPoints = 12;
            numFont.FontName = "仿宋_GB2312";
            numStyle.SetFont(numFont);
            #endregion

            #region 日期样式
            dateStyle = (ICellStyle)book.CreateCellStyle();
            IDataFormat DDF = book.CreateDataFormat();
            // The yyyy-mm-dd number format applies when a cell holds a DateTime written by
            // setValue.
            dateStyle.DataFormat = DDF.GetFormat("yyyy-mm-dd");
            dateStyle = SetBorder(dateStyle);
            IFont dateFont = book.CreateFont();
            dateFont.FontHeightInPoints = 12;
            dateFont.FontName = "Times New Roman";//只对数字起作用
            dateStyle.SetFont(dateFont);
            #endregion

            #region 信息栏样式
            sjStyle = (ICellStyle)book.CreateCellStyle();
            sjStyle.Alignment = HorizontalAlignment.Left;
            sjStyle.VerticalAlignment = VerticalAlignment.Center;
            IFont infoFont = book.CreateFont();
            infoFont.FontHeightInPoints = 12;
            infoFont.FontName = "仿宋_GB2312";
            sjStyle.SetFont(infoFont);
            #endregion

            #region 图片单元格样式
            // The picture cells always get thin borders, whatever the borderMode, and they have no
            // font or alignment.
            cdStyle = (ICellStyle)book.CreateCellStyle(); //创建格式  图片样式
            cdStyle.BorderBottom = BorderStyle.Thin;
            cdStyle.BorderLeft = BorderStyle.Thin;
            cdStyle.BorderRight = BorderStyle.Thin;
            cdStyle.BorderTop = BorderStyle.Thin;
            #endregion

            #region 小字号样式
            smallStyle = (ICellStyle)book.CreateCellStyle();
            smallStyle = SetBorder(smallStyle);
            IFont smallFont = book.CreateFont();
            smallFont.FontHeightInPoints = 10;
            smallFont.FontName = "仿宋_GB2312";
            smallStyle.SetFont(smallFont);
            #endregion

            #region 大字号说明样式
            bigStyle = (ICellStyle)book.CreateCellStyle();
            bigStyle.Alignment = HorizontalAlignment.Left;
            bigStyle.VerticalAlignment = VerticalAlignment.Center;
            IFont bigFont = book.CreateFont();
            bigFont.FontHeightInPoints = 16;
            bigFont.FontName = "仿宋_GB2312";
            bigStyle.SetFont(bigFont);
            #endregion

            #region 右对齐样式
            rightStyle = (ICellStyle)book.CreateCellStyle();
            rightStyle.Alignment = HorizontalAlignment.Right;
            rightStyle.VerticalAlignment = VerticalAlignment.Center;
            IFont rightFont = book.CreateFont();
            rightFont.FontHeightInPoints = 12;
            rightFont.FontName = "仿宋_GB2312";
            rightStyle.SetFont(rightFont);
            #endregion

            #region 文本格式样式
            textStyle = (ICellStyle)book.CreateCellStyle();
            IDataFormat SDF = book.CreateDataFormat();
            // "@" is the text number format, so a value in this style is shown as it was typed.
            textStyle.DataFormat = SDF.GetFormat("@");//格式化数字格式
            textStyle = SetBorder(textStyle);
            IFont textFont = book.CreateFont();
            textFont.FontHeightInPoints = 10;
            textFont.FontName = "仿宋_GB2312";
            textStyle.SetFont(textFont);
            #endregion
        }

        /// <summary>
        /// 设置居中与边框（边框模式为1时使用细线，否则使用实线）
        /// </summary>
        private ICellStyle SetBorder(ICellStyle cellStyle)
        {
            // Centres the text both ways and sets all four borders to the same line style, then
            // returns the same style object it was given.
            cellStyle.Alignment = HorizontalAlignment.Center;
            cellStyle.VerticalAlignment = VerticalAlignment.Center;
            if (borderMode != 1)
            {
                cellStyle.BorderBottom = BorderStyle.Thin;
                cellStyle.BorderLeft = BorderStyle.Thin;
                cellStyle.BorderRight = BorderStyle.Thin;
                cellStyle.BorderTop = BorderStyle.Thin;
            }
            else
            {
                cellStyle.BorderBottom = BorderStyle.Hair;
                cellStyle.BorderLeft = BorderStyle.Hair;
                cellStyle.BorderRight = BorderStyle.Hair;
                cellStyle.BorderTop = BorderStyle.Hair;
            }
            return cellStyle;
        }

        /// <summary>
        /// 根据传进来的参数类型及参数对sheet进行赋值
        ///</summary>
        /// <param name="Type">值类型</param>
        /// <param name="drValue">参数值</param>
        /// <param name="style">style</param>
        /// <param name="dateStyle">格式化日期型</param>
        /// <param name="newCell">要赋参数值的Cell</param>
        protected void setValue(string Type, string drValue, ICellStyle style, ICellStyle dateStyle, ICell newCell)
        {
            // Chooses how to write drValue from a type key and writes the value and the style
            // together. A null or unknown key writes an empty string.
            int status = 0;
            bool boolV = false;     //bool类型
            int intV = 0;           //int类型
            double doubleV = 0;      //double类型
            DateTime dateV;          //DateTime类型

            // A null type writes an empty cell in the given style.
            if (Type == null)
            {
                newCell.SetCellValue("");
                newCell.CellStyle = style;
                return;
            }
            // The key-to-case table is built on the first call, while h.bl is still null, and
            // later calls reuse it.
            if (h.bl == null)
            {
                Dictionary<string, int> dic = new Dictionary<string, int>(10);
                dic.Add("Bool", 0);
                dic.Add("Bo_Ol", 1);
                dic.Add("Int16", 2);
                dic.Add("Int32", 3);
                dic.Add("Int64", 4);
                dic.Add("UInt16", 5);
                dic.Add("UInt32", 6);
                dic.Add("UInt64", 7);
                dic.Add("Decimal", 8);
                dic.Add("Double", 9);
                h.bl = dic;
            }
            // A key that is not in the table writes an empty string in the given style.
            if (!h.bl.TryGetValue(Type, out status))
            {
                newCell.SetCellValue("");
                newCell.CellStyle = style;
                return;
            }

            #region 给Cell赋值
            // The case number comes from the table, not from the key text: case 0 writes the text
            // as it stands, 1 writes a date, 2 a bool, 3–6 an int, 7–8 a double, and 9 an empty
            // string.
            switch (status)
            {
                case 0:
                    newCell.SetCellValue(drValue);
                    newCell.CellStyle = style;
                    break;
                case 1:
                    // A text that cannot be parsed leaves dateV at DateTime.MinValue, which is
                    // still written in the date style.
                    DateTime.TryParse(drValue, out dateV);
                    newCell.SetCellValue(dateV);
                    newCell.CellStyle = dateStyle;
                    break;
                case 2:
                    bool.TryParse(drValue, out boolV);
                    newCell.SetCellValue(boolV);
                    newCell.CellStyle = style;
                    break;
                case 3:
                case 4:
                case 5:
                case 6:
                    // Parses as an int. A text that can't be parsed, or one that parses to 0,
                    // writes no value, so the cell stays empty but still gets the style.
                    int.TryParse(drValue, out intV);
                    if (intV != 0)
                        newCell.SetCellValue(intV);
                    newCell.CellStyle = style;
                    break;
                case 7:
                case 8:
                    // As with ints, a result of 0, whether parsed or the default after a failed
                    // parse, leaves the cell without a value. For example, "0.0" gives an empty
                    // styled cell.
                    double.TryParse(drValue, out doubleV);
                    if (doubleV != 0)
                        newCell.SetCellValue(doubleV);
                    newCell.CellStyle = style;
                    break;
                // This case writes an empty string whatever drValue holds.
                case 9:
                    newCell.SetCellValue("");
                    newCell.CellStyle = style;
                    break;
                default:
                    newCell.SetCellValue("");
                    newCell.CellStyle = style;
                    break;
            }
            #endregion
        }
        #endregion

        #region 表头文件属性
        /// <summary>
        /// 设置文档属性
        /// </summary>
        /// <param name="book"></param>
        protected void setFileBase(HSSFWorkbook book)
        {
            // Sets the document and summary properties, including the creation time, before any
            // sheet is written. Each export method calls it on its new workbook.
            DocumentSummaryInformation dsi = PropertySetFactory.CreateDocumentSummaryInformation();
            dsi.Company = "pelrolia";
            book.DocumentSummaryInformation = dsi;

            SummaryInformation si = PropertySetFactory.CreateSummaryInformation();
            si.Author = "pelrolia";
            si.ApplicationName = "ISIE2015";
            si.LastAuthor = "ISIE2015";
            si.Comments = "";
            si.Title = "";
            si.Subject = "";
            si.CreateDateTime = DateTime.Now;
            book.SummaryInformation = si;
        }
        #endregion
    }
}
