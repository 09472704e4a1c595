/*
 * Feeds small DataTables into MingXiBiao's table builders and checks the grids they fill: the
 * statistics grid with per-code counts and weights, the weight total shown in a label, the merge
 * of matching rows done by the private Gene6 method, and the cover grid. The cover grid is then
 * handed to Print_Cover, whose page handler is called on a bitmap-backed Graphics to check that it
 * fits one page. TableSetup.Has_gjsh holds loss rates keyed by size and is set before each builder
 * that uses it.
 */
using System.Collections;
using System.Data;
using System.Drawing;
using System.Drawing.Printing;
using System.Linq;
using System.Windows.Forms;
using DataTables;
using Xunit;

namespace DataTables.Tests
{
    // Jobs: the statistics table and the cover table of a detail table (MingXiBiao), and the
    // printed cover (Print_Cover).
    public class SummaryTests
    {
        /// <summary>
        /// Joins each cell's value with an empty string, so a null cell reads as "" and the rows
        /// compare as plain text arrays.
        /// </summary>
        static string[] Row(DataGridView g, int r) => Enumerable.Range(0, g.ColumnCount).Select(c => g[c, r].Value + "").ToArray();

        [Fact]
        public void StatisticsAddTheLossRateToWeightsAndCountPieces()
        {
            var dt = new DataTable();
            foreach (var c in new[] { "Key", "Code", "Qty", "N1", "N2", "N3", "N4", "N5", "N6", "Unit" }) dt.Columns.Add(c);
            dt.Rows.Add("一层", "C12", "1000", "4", "", "", "", "", "", "kg");
            dt.Rows.Add("一层", "C20", "2000", "2", "", "", "", "", "", "kg");
            dt.Rows.Add("二层", "C12", "500", "1", "", "", "", "", "", "kg");
            TableSetup.Has_gjsh = new Hashtable { { "12", "0.05" }, { "20", "0" } };   // loss rates
            var grid = new DataGridView();
            new MingXiBiao().ToStatisticalTable(dt, grid, "");
            Assert.Equal(new[] { "No", "Name", "Type", "Unit", "C12", "C20", "合计列" }, grid.Columns.Cast<DataGridViewColumn>().Select(c => c.HeaderText));
            // The first floor's count row: 4 C12 pieces and 2 C20 pieces, 6 in the total column.
            Assert.Equal(new[] { "1", "一层", "Count 1", "kg", "4", "2", "6" }, Row(grid, 0));
            // The total column holds the row's weights divided by 1000: 1051 + 2001 = 3052 gives
            // 3.052.
            Assert.Equal(new[] { "3", "一层", "Weight", "kg", "1051", "2001", "3.052" }, Row(grid, 2));
            // The second floor has no C20 row, so that cell stays empty and the total is 526 /
            // 1000 = 0.526.
            Assert.Equal(new[] { "4", "二层", "Weight", "kg", "526", "", "0.526" }, Row(grid, 3));
        }

        [Fact]
        public void WeightTotalSkipsARowWithoutWeight()
        {
            var g = new DataGridView();
            for (int c = 0; c < 6; c++) g.Columns.Add("c" + c, "c" + c);
            g.Rows.Add("1", "", "33848", "", "", "1.5");   // 33848 stands for the first grade's hidden name
            g.Rows.Add("2", "", "33848", "", "", "");
            var label = new Label();
            // Only the label's prefix is checked; the point is that the row with an empty weight
            // cell does not stop the total from being written.
            new MingXiBiao().SumData(g, label);
            Assert.StartsWith("总重量:", label.Text);
        }

        [Fact]
        public void ConsolidationMergesRowsWhoseInnerPartsMatch()
        {
            // the hidden column names Gene6 reads and writes
            string[] columns = ("25244 25294 25318 25348 25384 25416 25448 25478 25508 25544 25568 25598 25626 25650 25674"
                + " 25706 25738 25770 25802 25940 25972 26004 26034 26064 26082 26114 26146 26164 26194 26400"
                + " 26432 26450 26478 26510 26538 26570 26588 26606 26624 26642 26660 26678 26696 26714 26732"
                + " 26750 26780 26810 26842 26872 26902 27018 27050 27080 27110 27140 27176 27218").Split(' ');
            // The source table and the target grid both get every listed column, and each row
            // starts with all its cells empty.
            var dt = new DataTable();
            foreach (var c in columns) dt.Columns.Add(c);
            // Two identical rows give Gene6 a matching pair to merge.
            for (int r = 0; r < 2; r++)
            {
                var row = dt.Rows.Add(columns.Select(c => (object)"").ToArray());
                row["25568"] = "x"; row["25598"] = "K12";           // kept, code K12
                row["26400"] = row["26432"] = "abcd";               // a text of four characters
                row["26750"] = row["26780"] = "A-B-C-D";            // four parts, the inner two in the same order
                row["27080"] = "2"; row["27110"] = "3";             // the amounts added on a merge
            }
            var grid = new DataGridView();
            foreach (var c in columns) grid.Columns.Add(c, c);
            // Gene6 is not public, so it is reached by reflection and called with the table, the
            // grid and an empty string.
            typeof(MingXiBiao).GetMethod("Gene6", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                .Invoke(new MingXiBiao(), new object[] { dt, grid, "" });
            // RowCount includes the grid's new-row placeholder, so this means one data row is left
            // after the merge.
            Assert.Equal(1, grid.RowCount - 1);
            // 5 is 2 + 3, the two amounts each source row carried, written to a column the input
            // left empty.
            Assert.Equal("5", grid["27050", 0].Value + "");
        }

        [Fact]
        public void CoverTablePricesEachItemAndPrintsOnOnePage()
        {
            var dt = new DataTable();
            for (int c = 0; c < 11; c++) dt.Columns.Add("c" + c);
            dt.Rows.Add("", "C12", "100", "4");
            dt.Rows.Add("", "C20", "50", "2", "1");
            TableSetup.Has_gjsh = new Hashtable { { "12", "0.05" }, { "20", "0" } };
            var cover = new DataGridView();
            new MingXiBiao().ToCover(dt, cover);
            Assert.Equal(new[] { "序号", "洗衣类别", "C12", "C20", "合计" }, cover.Columns.Cast<DataGridViewColumn>().Select(c => c.HeaderText));
            Assert.Equal(new[] { "标记", "单价", "106", "51", "0.2" }, Row(cover, 0));
            // Row 0 of the cover carries labels and unit prices, row 1 the counts: 4 + 2 = 6 in
            // the total.
            Assert.Equal(new[] { "2", "否", "4", "2", "6" }, Row(cover, 1));

            // arrStr supplies the title block's texts; PWidth and PHeigh match the 827 by 1169
            // bitmap below, so the page is laid out for that size.
            var print = new Print_Cover { dgv3 = cover, arrStr = new[] { "工程", "一层", "梁", "备注", "", "审核" }, PWidth = 827, PHeigh = 1169 };
            TableSetup.Sfhx = false;      // portrait, no project line
            TableSetup.Lb_xmmc = "";
            print.HeadTextSplit();
            using (var bmp = new Bitmap(827, 1169))
            using (var g = Graphics.FromImage(bmp))
            {
                g.Clear(Color.White);
                var e = new PrintPageEventArgs(g, new Rectangle(0, 0, 827, 1169), new Rectangle(0, 0, 827, 1169), new PageSettings());
                // The PrintPage handler is called directly with a null sender and hand-made event
                // arguments, so no printer or PrintDocument is needed.
                print.dgvPrinter_PrintPage(null, e);
                Assert.False(e.HasMorePages);
                // the table's top rule, 400 below the title block
                Assert.NotEqual(Color.White.ToArgb(), bmp.GetPixel(827 / 2, 100 + 400).ToArgb());
            }
        }
    }
}
