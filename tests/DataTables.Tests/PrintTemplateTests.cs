/*
 * Drives Print_MoBan without a printer. Each test fills a template grid and sets an A4 page in
 * hundredths of an inch (827 by 1169), then calls HeadTextSplit. It then checks the page count or
 * calls the PrintPage handler directly on a bitmap's Graphics. The expected page counts follow
 * from the row heights measured against the page height.
 */
using System.Drawing;
using System.Drawing.Printing;
using DataTables;
using Xunit;

namespace DataTables.Tests
{
    // Job: print preview of a template table (Print_MoBan), drawn page by page onto a bitmap.
    public class PrintTemplateTests
    {
        [Fact]
        public void TemplatePagesAreCountedAndDrawnUntilTheLastRow()
        {
            // 81834 and 81860 are the hidden names of the row-property and merged-text columns.
            var mb = TemplateTableTests.NewTemplate("c0", "c1", "81834", "81860");
            for (int i = 0; i < 60; i++) mb.Rows.Add((i + 1).ToString(), "构件" + i, "", "");
            foreach (System.Windows.Forms.DataGridViewRow r in mb.Rows) r.Height = 30;
            var setup = new MB_Setup { Lb_bt = "模板表", Lb_yj = "制表_审核" };
            var print = new Print_MoBan { m_setup = setup, dgvPrint = mb, HeadText = "B1;项目;构件", PWidth = 827, PHeigh = 1169 };
            // Every test here calls this before ComputeTotalPage or before printing.
            print.HeadTextSplit();
            print.ComputeTotalPage();
            // Sixty rows at height 30 fill three pages.
            Assert.Equal(3, print.totalPage);

            int pages = 0;
            using (var bmp = new Bitmap(827, 1169))
            using (var g = Graphics.FromImage(bmp))
            {
                PrintPageEventArgs e;
                // Calls the handler the way PrintDocument would, once per page while HasMorePages
                // is set. The cap of 10 turns a job that never ends into a failed page count
                // instead of a hang.
                do
                {
                    g.Clear(Color.White);
                    e = new PrintPageEventArgs(g, new Rectangle(0, 0, 827, 1169), new Rectangle(0, 0, 827, 1169), new PageSettings());
                    print.dgvPrinter_PrintPage(null, e);
                    pages++;
                } while (e.HasMorePages && pages < 10);
                // After the last page, something has been drawn at the left margin, 300 pixels
                // down.
                Assert.NotEqual(Color.White.ToArgb(), bmp.GetPixel(print.PLeft, 300).ToArgb());
            }
            Assert.Equal(3, pages);
            Assert.Equal(0, print.currentRow);   // reset for the next print job
        }

        [Fact]
        public void PagesAreCountedWithThePrintedRowHeight()
        {
            var mb = TemplateTableTests.NewTemplate("c0", "c1", "81834", "81860");
            // Fifty-one rows at 25 rows a page split as 25, 25 and 1, which makes three pages.
            for (int i = 0; i < 51; i++) mb.Rows.Add((i + 1).ToString(), "", "", "");
            foreach (System.Windows.Forms.DataGridViewRow r in mb.Rows) r.Height = 32;   // 37 printed: 25 rows a page
            var print = new Print_MoBan { m_setup = new MB_Setup(), dgvPrint = mb, HeadText = "B1;项目;构件", PWidth = 827, PHeigh = 1169 };
            print.HeadTextSplit();
            print.ComputeTotalPage();
            Assert.Equal(3, print.totalPage);
        }

        [Fact]
        public void APageRangePastTheLastPagePrintsTheLastPage()
        {
            string[] names = { "c0", "c1", "81834", "81860" };
            var mb = TemplateTableTests.NewTemplate(names);
            for (int i = 0; i < 60; i++) mb.Rows.Add((i + 1).ToString(), "构件" + i, "", "");
            foreach (System.Windows.Forms.DataGridViewRow r in mb.Rows) r.Height = 30;
            var print = new Print_MoBan { m_setup = new MB_Setup(), dgvPrint = mb, HeadText = "B1;项目;构件", PWidth = 827, PHeigh = 1169, names = names, H_text = names };
            print.HeadTextSplit();
            // Pages 5 to 6 lie past the three-page end, so YeMaFanWei falls back to page 3, the
            // last one.
            print.staPage = 5;
            print.endPage = 6;
            print.YeMaFanWei();
            Assert.Equal(3, print.currentPage);
            // The last data row is at RowCount - 2, because the final row is the new-row line, and
            // it still reads 60.
            Assert.Equal("60", print.dgvPrint[0, print.dgvPrint.RowCount - 2].Value);
        }

        [Fact]
        public void ATemplateRowTallerThanAPageTakesAPageOfItsOwn()
        {
            var mb = TemplateTableTests.NewTemplate("c0", "c1", "81834", "81860");
            for (int i = 0; i < 2; i++) mb.Rows.Add((i + 1).ToString(), "构件" + i, "", "");
            // Two rows of height 900 on a page 1169 high cannot share a page, so the count is two.
            for (int i = 0; i < 2; i++) mb.Rows[i].Height = 900;     // two picture rows
            var print = new Print_MoBan { m_setup = new MB_Setup { Lb_bt = "模板表", Lb_yj = "制表" }, dgvPrint = mb, HeadText = "B1;项目;构件", PWidth = 827, PHeigh = 1169 };
            print.HeadTextSplit();
            // Runs on a task with a ten-second wait, so a count that never finishes fails the test
            // instead of hanging the run.
            Assert.True(System.Threading.Tasks.Task.Run(() => print.ComputeTotalPage()).Wait(10000));
            Assert.Equal(2, print.totalPage);
        }

        // Mono leaves a column's inherited font empty: the page takes the grid's cell font.
        [Fact]
        public void ThreeRowsPrintTheTitleAndTheirText()
        {
            // Compares a page with a title and text against one where both are empty. More dark
            // pixels in each band means that part was drawn.
            int[] page = Ink("模板表", "构件"), bare = Ink("", "");
            Assert.True(page[0] > bare[0]);   // the title block, above the header row
            Assert.True(page[1] > bare[1]);   // the rows' text, from the header row down
        }

        static int[] Ink(string title, string text)
        {
            var mb = TemplateTableTests.NewTemplate("c0", "c1", "81834", "81860");
            for (int i = 0; i < 3; i++) mb.Rows.Add(text, text, "", "");
            var print = new Print_MoBan { m_setup = new MB_Setup { Lb_bt = title, Lb_yj = "制表" }, dgvPrint = mb, HeadText = "B1;项目;构件", PWidth = 827, PHeigh = 1169 };
            print.HeadTextSplit();
            print.ComputeTotalPage();
            var ink = new int[2];
            using (var bmp = new Bitmap(827, 1169))
            using (var g = Graphics.FromImage(bmp))
            {
                g.Clear(Color.White);
                print.dgvPrinter_PrintPage(null, new PrintPageEventArgs(g, new Rectangle(0, 0, 827, 1169), new Rectangle(0, 0, 827, 1169), new PageSettings()));
                // Samples every second pixel in each direction. Pixels above PTop + 85 count
                // toward the title block, and the rest count toward the rows.
                for (int y = 0; y < 1169; y += 2)
                    for (int x = 0; x < 827; x += 2)
                        if (bmp.GetPixel(x, y).GetBrightness() < 0.5f) ink[y < print.PTop + 85 ? 0 : 1]++;
            }
            return ink;
        }
    }
}
