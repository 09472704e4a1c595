using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DataTables;
using Xunit;
using static DataTables.Tests.Dialogs;

namespace DataTables.Tests
{
    // Jobs: printing the index (Print_Index), Code39 labels (BarcodeCardForm) and cards from a
    // designed template (Print_Card3). With no printer here, each job is started as the user
    // starts it (its print dialog is cancelled) and its pages are then drawn onto a bitmap.
    public class PrintTests
    {
        // Draws the next page of the job's own document; returns whether more pages follow.
        static bool NextPage(PrintDocument doc, Bitmap page)
        {
            using (var g = Graphics.FromImage(page))
            {
                g.Clear(Color.White);
                var e = new PrintPageEventArgs(g, new Rectangle(Point.Empty, page.Size), new Rectangle(Point.Empty, page.Size), new PageSettings());
                typeof(PrintDocument).GetMethod("OnPrintPage", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(doc, new object[] { e });
                return e.HasMorePages;
            }
        }

        static string TempDir(string name)
        {
            string dir = Path.Combine(Path.GetTempPath(), name + Path.GetRandomFileName()) + "/";
            Directory.CreateDirectory(dir);
            return dir;
        }

        [Fact]
        public void IndexPrintsThreeColumnsOfEntriesAPage()
        {
            var index = new Print_Index();
            var names = Enumerable.Range(1, 100).Select(i => "KL" + i).ToList();
            Answer(() => index.PrintPriview("一层", names, names.Select(n => n + "页").ToList()));
            var doc = Field<PrintDocument>(index, "PrintDoc");
            using (var page = new Bitmap(850, 1100))
            {
                Assert.True(NextPage(doc, page));       // 84 entries on the first page
                Assert.False(NextPage(doc, page));
            }
        }

        [Fact]
        public void IndexPreviewedAgainStillPrintsEveryEntryOnce()
        {
            var index = new Print_Index();
            var names = Enumerable.Range(1, 100).Select(i => "KL" + i).ToList();
            Answer(() => index.PrintPriview("一层", names, names));
            Answer(() => index.PrintPriview("一层", names, names));
            var doc = Field<PrintDocument>(index, "PrintDoc");
            using (var page = new Bitmap(850, 1100))
            {
                Assert.True(NextPage(doc, page));
                Assert.False(NextPage(doc, page));
            }
        }

        [Fact]
        public void Code39LabelsTenToAPage()
        {
            string dir = TempDir("dt_bc_");
            Publics.EssInfo.dqszPath = dir;
            File.WriteAllText(dir + "Yctm_xmmc.xml", "");           // where the form keeps its entries
            new Bitmap(20, 20).Save(dir + "logo.png");
            TableSetup.Yctm_logoPath = dir + "logo.png";
            var form = new BarcodeCardForm();
            form.Show();
            Field<TextBox>(form, "barcodeTb").Text = "1-12";
            Field<TextBox>(form, "footTitleTb").Text = "A";
            Answer(() => Field<Button>(form, "saveBt").PerformClick());
            Assert.Equal("1-12", TableSetup.Yctm_qzbh);
            var doc = Field<PrintDocument>(form, "printDocument1");
            using (var page = new Bitmap(850, 1100))
            {
                Assert.True(NextPage(doc, page));
                // the first label's frame and the bars of its code "A1"
                Assert.NotEqual(Color.White.ToArgb(), page.GetPixel(40, 100).ToArgb());
                Assert.Equal(Color.Black.ToArgb(), page.GetPixel(85, 120 + 40 + 10).ToArgb());
                Assert.False(NextPage(doc, page));
            }
        }

        [Fact]
        public void Code39BarsScanBackAsTheirText()
        {
            const string text = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ";
            using (var bmp = new Bitmap(600, 80))
            using (var g = Graphics.FromImage(bmp))
            {
                g.Clear(Color.White);
                new MingXiBiao().DrawCode39(g, text, 20, 10, 30);
                var reader = new ZXing.BarcodeReader { Options = { PossibleFormats = new[] { ZXing.BarcodeFormat.CODE_39 } } };
                Assert.Equal(text, reader.Decode(bmp)?.Text);
            }
        }

        // Print_Table on a detail table of `rows` rows, margins 20 mm, each row `height` high.
        static Print_Table DetailPrint(int rows, int height)
        {
            var d = ProjectTableTests.NewDetail();
            for (int i = 0; i < rows; i++) d.Rows.Add();
            E_dgv.bool_up = false;                          // heights set by code, not by the user's drag (no tool tip)
            for (int i = 0; i < rows; i++) d.Rows[i].Height = height;
            Publics.GlobalSetup.Lb_lmpl = null;             // the grid's own column order
            TableSetup.Lb_ymsbj = TableSetup.Lb_ymxbj = TableSetup.Lb_ymzbj = 20;
            var print = new Print_Table { dgvPrint = d, HeadText = "B1;项目;梁", PWidth = 827, PHeigh = 1169 };
            print.HeadTextSplit();
            return print;
        }

        [Fact]
        public void TableRowTallerThanAPageStillTakesAPage()
        {
            var print = DetailPrint(2, 900);                // two picture rows, each too tall for a page
            Assert.True(System.Threading.Tasks.Task.Run(() => print.ComputeTotalPage()).Wait(10000));
            Assert.Equal(2, print.totalPage);
        }

        [Fact]
        public void TablePageRangePastTheLastPagePrintsTheLastPage()
        {
            var print = DetailPrint(5, 25);
            print.ComputeTotalPage();
            Assert.Equal(1, print.totalPage);
            print.staPage = 3;                              // pages 3 to 5 chosen in the print dialog
            print.endPage = 5;
            print.YeMaFanWei();
            Assert.Equal(5, print.dgvPrint.Rows.Cast<DataGridViewRow>().Count(r => !r.IsNewRow));
            Assert.Equal(1, print.currentPage);
        }

        [Fact]
        public void CardPrintReadsTheDesignedTemplate()
        {
            string dir = TempDir("dt_c3_");
            Publics.EssInfo.confPath = dir;
            var panel = new LaPaiPanel();
            panel.CRegBox.Width = 60;                       // a narrow card
            panel.MemberS.Add(new LaPai_Rectangle(new PointF(0, 0), new PointF(60, 40)));
            panel.Save(dir + "5625256274", "");             // the template file's name is hidden: ids 56252, 56274
            var print = new Print_Card3 { dgvPrint = ProjectTableTests.NewDetail(), HeadText = "B1;项目一层;梁_KL1" };
            print.HeadTextSplit();
            // a narrow card splits a label longer than 12 characters at the member's '_'
            Assert.Equal("KL1", print.gjmc);
            // a long label with no '_' stays on one line, here and on the plain card (Print_Card1)
            var plain = new Print_Card3 { dgvPrint = print.dgvPrint, HeadText = "B1;项目一层;梁KL1" };
            plain.HeadTextSplit();
            Assert.Equal("", plain.gjmc);
            var card1 = new Print_Card1 { dgvPrint = print.dgvPrint, HeadText = "B1;一号楼一层二层三层四层五层;梁KL1" };
            card1.HeadTextSplit();
            Assert.Equal("", card1.gjmc);
        }
    }
}
