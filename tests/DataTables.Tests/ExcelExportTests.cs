/*
 * Tests the Excel exporter by writing real .xls files into fresh temporary folders and reading
 * them back with NPOI's HSSF reader. Each test builds an input (a TongYongBiao grid, a list of
 * template entries, or a detail DataTable), calls one ExcelHelp export, then checks sheet names,
 * sheet counts and string values at fixed row and cell positions. These exports finish by trying
 * to open the output folder, and that raises a Win32Exception, so the tests accept it as the
 * normal end of a successful export.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.IO;
using DataTables;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using Xunit;

namespace DataTables.Tests
{
    // Job: Excel export (NPOI). Data cells pass through a type test whose pattern and type
    // name are hidden (hollowed to ""), so they are written empty; titles and headers are real.
    public class ExcelExportTests
    {
        // The export ends by opening the file's folder (text before the last '\'); that shell
        // step has no program here.
        static string Export(System.Action<string> write)
        {
            // Each export gets its own random folder, so the file read back can only be the one
            // just written.
            string dir = Path.Combine(Path.GetTempPath(), "dt_xls_" + Path.GetRandomFileName());
            Directory.CreateDirectory(dir);
            // The path is joined with a literal backslash, the separator the exporter splits on.
            // The same string is returned, so Read opens exactly the path that was handed to
            // write.
            string file = dir + "\\out.xls";
            var ex = Record.Exception(() => write(file));
            // No exception, or only the folder-opening Win32Exception, passes. Any other exception
            // fails the test and shows itself as the assertion message.
            Assert.True(ex == null || ex is System.ComponentModel.Win32Exception, ex?.ToString());
            return file;
        }

        static ISheet Read(string file, int sheet)
        {
            // The stream is disposed before the sheet is used. This is safe here because the
            // workbook reads its content from the stream while it is constructed.
            using (var fs = File.OpenRead(file))
                return new HSSFWorkbook(fs).GetSheetAt(sheet);
        }

        /// <summary>
        /// A grid export has this layout: row 0 is the title, row 2 the headers, then one row per
        /// grid row, then the remark. Two added rows plus the new-row line give rows 3, 4 and 5, so
        /// the remark lands on row 6.
        /// </summary>
        [Fact]
        public void GridExportWritesTitleDateHeadersAndOneRowPerGridRow()
        {
            var grid = new TongYongBiao();
            grid.NewTable_noSort(new[] { "a", "b" }, new[] { "构件", "数量" }, new[] { 80, 60 }, 30);
            grid.Rows.Add("梁", "3");
            grid.Rows.Add("板", "4");
            // The arguments after the grid are the title, the date text, the remark and the sheet
            // name, in the same order the checks below use them.
            string file = Export(f => new ExcelHelp().DataGridViewToExcel(f, grid, "工况计算书", "2026-12-15", "备注", "表1"));
            ISheet s = Read(file, 0);
            Assert.Equal("表1", s.SheetName);
            Assert.Equal("工况计算书", s.GetRow(0).GetCell(0).StringCellValue);
            Assert.Equal("构件", s.GetRow(2).GetCell(0).StringCellValue);
            Assert.Equal("数量", s.GetRow(2).GetCell(1).StringCellValue);
            Assert.NotNull(s.GetRow(5));                                      // three grid rows (with the new-row line)
            Assert.Equal("备注", s.GetRow(6).GetCell(0).StringCellValue);
        }

        /// <summary>
        /// One ExcelHelp instance is used for two exports. The second workbook must hold exactly
        /// one sheet, which shows that nothing from the first call carries over into the next.
        /// </summary>
        [Fact]
        public void ASecondGridExportWritesOnlyItsOwnSheet()
        {
            var grid = new TongYongBiao();
            grid.NewTable_noSort(new[] { "a", "b" }, new[] { "构件", "数量" }, new[] { 80, 60 }, 30);
            var excel = new ExcelHelp();
            Export(f => excel.DataGridViewToExcel(f, grid, "计算书", "2026-12-15", "", "表1"));
            string file = Export(f => excel.DataGridViewToExcel(f, grid, "计算书", "2026-12-16", "", "表1"));
            using (var fs = File.OpenRead(file))
                Assert.Equal(1, new HSSFWorkbook(fs).NumberOfSheets);
        }

        /// <summary>
        /// Each ArrayList entry describes one sheet: a mode string, the table, headers, widths, the
        /// number 30, three texts and the sheet name, with a trailing bool on the last entry. The
        /// one-element entry produces no sheet, so three entries give two sheets.
        /// </summary>
        [Fact]
        public void TemplateExportWritesASheetPerEntryWithItsCells()
        {
            // A template table: seven shown columns, then the two the exporter reads by name.
            var dt = new DataTable();
            foreach (var c in new[] { "c0", "c1", "c2", "c3", "c4", "c5", "c6", "Uobj_yz", "jtqk2329ggkuyK" }) dt.Columns.Add(c);
            dt.Rows.Add("1", "梁", "KL1", "2", "3.5", "7", "m3", "", "");
            string[] heads = { "序号", "构件", "编号", "数量", "单量", "合计", "单位", "", "" };
            int[] widths = { 40, 80, 60, 40, 60, 60, 40, 0, 0 };
            var entries = new ArrayList
            {
                new ArrayList { "continue", dt, heads, widths, 30, "汇总", "日期", "", "S1" },
                new ArrayList { "skip" },
                new ArrayList { "lstBreak", dt, heads, widths, 30, "模板", "项目", "构件", "S2", false },
            };
            string file = Export(f => new ExcelHelp().MoBanToExcel(f, entries));
            using (var fs = File.OpenRead(file))
            {
                var book = new HSSFWorkbook(fs);
                Assert.Equal(2, book.NumberOfSheets);
                Assert.Equal("S1", book.GetSheetName(0));
                // The second sheet's name comes back as 2S2, not the S2 that was given.
                Assert.Equal("2S2", book.GetSheetName(1));
                Assert.Equal("汇总", book.GetSheetAt(0).GetRow(0).GetCell(0).StringCellValue);
                ISheet s2 = book.GetSheetAt(1);
                // The layout checked here is: row 0 the title, row 1 with the third text at cell
                // 4, row 2 the headers, and row 3 the first data row, with KL1 and 3.5 under 编号
                // and 单量.
                Assert.Equal("模板", s2.GetRow(0).GetCell(0).StringCellValue);
                Assert.Equal("构件", s2.GetRow(1).GetCell(4).StringCellValue);
                Assert.Equal("编号", s2.GetRow(2).GetCell(2).StringCellValue);
                Assert.Equal("KL1", s2.GetRow(3).GetCell(2).StringCellValue);
                Assert.Equal("3.5", s2.GetRow(3).GetCell(4).StringCellValue);
            }
        }

        [Fact]
        public void DetailTableExportDrawsEachShapeAsAPictureAndMergesTextRows()
        {
            // The detail exporter writes into TableSetup.ExcelPath, a static value. Each test
            // therefore points it at a fresh folder that ends in a separator.
            string dir = Path.Combine(Path.GetTempPath(), "dt_xd_" + Path.GetRandomFileName()) + "/";
            Directory.CreateDirectory(dir);
            TableSetup.ExcelPath = dir;
            // the exporter reads the shape, row-property, merged-text and shape-text columns by these names
            var dt = new DataTable();
            foreach (var c in new[] { "zhi", "jtqk2329ggkuyK", "Uobj_yz", "jtqk2329gesjLc", "bh", "gg" }) dt.Columns.Add(c, typeof(object));
            var shape = new Ediagram.List_diagram { shuoming = "L形" };
            shape.Cdu.AddRange(new[] { "3000", "250" });
            // The first row holds the serialized L shape, number 1 and grade C12. The second row
            // is a merged-text row, and its text is in Uobj_yz.
            dt.Rows.Add(Ediagram.List_diagram.ExWrite(shape), null, "", "", "1", "C12");
            dt.Rows.Add("", RowProp.Write_RowProp(new RowProp { Merge = true }, ""), "一层梁", "", "", "");
            var cols = new List<string> { "bh", "jtft4Dqcgef", "gg", "a", "b", "c" };
            // the export ends by opening the output folder
            Assert.IsType<System.ComponentModel.Win32Exception>(Record.Exception(() => new ExcelHelp().gangjinmingxibiao(
                new List<DataTable> { dt }, new List<string> { "工程\\单元\\B1" }, cols, new List<string> { "编号", "图形", "规格", "A", "B", "C" }, new List<int> { 50, 182, 60, 40, 40, 40 })));
            // The table name 工程\单元\B1 is split apart. Its last part, B1, becomes the sheet name,
            // and the leading parts become a file name that starts with 工程》单元-.
            string file = Directory.GetFiles(dir).Single();
            Assert.StartsWith(dir + "工程》单元-", file);
            using (var fs = File.OpenRead(file))
            {
                var book = new HSSFWorkbook(fs);
                ISheet s = book.GetSheet("B1");
                // Rows 0 to 2 are header rows, so the shape row is row 3 and the merged-text row
                // is row 4, with its text in the first cell.
                Assert.Equal("1", s.GetRow(3).GetCell(0).StringCellValue);
                Assert.Equal("C12", s.GetRow(3).GetCell(2).StringCellValue);
                Assert.Equal("一层梁", s.GetRow(4).GetCell(0).StringCellValue);
                // The one shape becomes the workbook's one picture.
                Assert.Equal(1, book.GetAllPictures().Count);
            }
        }

        // A detail table of one merged text row, exported with the extra entries arrL.
        static HSSFWorkbook DetailExport(string mergedText, ArrayList arrL)
        {
            string dir = Path.Combine(Path.GetTempPath(), "dt_xd_" + Path.GetRandomFileName()) + "/";
            Directory.CreateDirectory(dir);
            TableSetup.ExcelPath = dir;
            var dt = new DataTable();
            foreach (var c in new[] { "zhi", "jtqk2329ggkuyK", "Uobj_yz", "bh" }) dt.Columns.Add(c, typeof(object));
            // The only row is a merged-text row, so its text is what appears at row 3, cell 0.
            dt.Rows.Add("", RowProp.Write_RowProp(new RowProp { Merge = true }, ""), mergedText, "");
            var ex = Record.Exception(() => new ExcelHelp().gangjinmingxibiao(new List<DataTable> { dt }, new List<string> { "工程\\单元\\B1" },
                new List<string> { "bh", "a", "b", "c", "d", "e" }, new List<string> { "编号", "A", "B", "C", "D", "E" }, new List<int> { 50, 40, 40, 40, 40, 40 }, arrL));
            Assert.True(ex is System.ComponentModel.Win32Exception, ex?.ToString());   // the folder is opened at the end
            // Single fails unless the fresh folder holds exactly one file.
            using (var fs = File.OpenRead(Directory.GetFiles(dir).Single()))
                return new HSSFWorkbook(fs);
        }

        [Fact]
        public void ALongMergedTextIsWrittenUnzipped()
        {
            string text = "一层梁 KL1 300×600 上部通长筋 2C25 箍筋 C10@100/200";
            // The cell holds the GZip-compressed form of the text, yet the exported cell must
            // equal the original, so the exporter expands it.
            ISheet s = DetailExport(new Publics.Methods().GZipCompressString(text), null).GetSheet("B1");
            Assert.Equal(text, s.GetRow(3).GetCell(0).StringCellValue);
        }

        [Fact]
        public void AGridPassedWithTitleAndFontBecomesASecondSheet()
        {
            var grid = new TongYongBiao();
            grid.NewTable_noSort(new[] { "a", "b" }, new[] { "构件", "数量" }, new[] { 80, 60 }, 30);
            // The extra list holds the grid, its sheet title and a font name. It comes out as
            // sheet 1, with the title in its first cell.
            HSSFWorkbook book = DetailExport("一层梁", new ArrayList { grid, "汇总表", "宋体" });
            Assert.Equal(2, book.NumberOfSheets);
            Assert.Equal("汇总表", book.GetSheetAt(1).GetRow(0).GetCell(0).StringCellValue);
        }
    }
}
