using System.Collections;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DataTables;
using Publics;
using Xunit;

namespace DataTables.Tests
{
    // Jobs: the detail table (MingXiBiao) in a window with its summary grid, its calculations
    // (tapered, multi-row and over-length splits, member weights, subtotals) and rows handed
    // over from the drawing side.
    public class DetailTableTests
    {
        [Fact]
        public void InAWindowCtrlDCopiesTheRowAbove()
        {
            var detail = ProjectTableTests.NewDetail();
            var summary = ProjectTableTests.NewDetail();
            detail.Rows.Add("1"); detail.Rows.Add("2"); detail.Rows.Add("3");
            var form = new Form();
            form.Controls.Add(detail);
            form.Controls.Add(summary);
            form.Show();
            detail.CurrentCell = detail[0, 1];
            TableSetup.Fzblgg = TableSetup.Fzblgs = true;    // keep number and weight of the copy
            typeof(Control).GetMethod("OnKeyDown", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                .Invoke(detail, new object[] { new KeyEventArgs(Keys.Control | Keys.D) });
            Assert.Equal(new object[] { "1", "1", "2", "3" }, Enumerable.Range(0, 4).Select(r => detail[0, r].Value));
            form.Close();
        }

        static TongYongBiao Grid(params string[] columns)
        {
            var g = new TongYongBiao();
            g.NewTable_noSort(columns, columns, columns.Select(c => 50).ToArray(), 25);
            return g;
        }

        [Fact]
        public void TaperedMultiRowAndOverLengthSplitsThenAHollowedColumnStopsTheJob()
        {
            // the split columns are keyed by their own names (ColIndex); the marks and the stock
            // length are the host's settings
            var g = Grid("Mchj", "Fen", "Djsl", "Jdfb", "Bz", "Flfa", "Tzm", "Oth", "Xz", "Ycc", "Qz", "Teje", "Scfh", "Zlbh");
            GlobalSetup.img_XiaZhuang = "缩";
            GlobalSetup.has_yccd = new Hashtable { { "HRB", "9000" } };
            g.Rows.Add("缩", "3*2", "1", "100~300", "B");                          // 3 pieces of 2, 100 to 300
            g.Rows.Add("", "", "", "", "5", "", "KL1\nKL2*5");                     // one row per line
            g.Rows.Add("", "", "4", "", "", "", "", "", "", "HRB", "15000", "C12"); // over the 9000 bar
            // the pass that drops finished rows reads a column whose name was hollowed to ""
            Assert.ThrowsAny<System.ArgumentException>(() => new MingXiBiao().缩尺_多行_超原材分解(g, new TongYongBiao(), ""));
            string Cell(string c, int r) => g[c, r].Value + "";
            Assert.Equal(new[] { "100", "200", "300" }, new[] { 1, 2, 3 }.Select(r => Cell("Flfa", r)));
            Assert.Equal(new[] { "0", "2", "2", "2" }, new[] { 0, 1, 2, 3 }.Select(r => Cell("Djsl", r)));
            Assert.Equal(new[] { "KL1", "KL2" }, new[] { 5, 6 }.Select(r => Cell("Tzm", r)));
            Assert.Equal("5/5", Cell("Bz", 6));                  // Eval's operators are hidden
            Assert.Equal(new[] { "0", "4", "4" }, new[] { 7, 8, 9 }.Select(r => Cell("Djsl", r)));
            Assert.Equal(new[] { "9000", "6000" }, new[] { 8, 9 }.Select(r => Cell("Scfh", r)));
        }

        [Fact]
        public void MemberWeightsAndSubtotalsOfBlocks()
        {
            var d = ProjectTableTests.NewDetail();      // 件号 0, 构件数量 4, 重量 5
            d.Rows.Add("KL1", "", "", "", "2", "1.5");
            d.Rows.Add("a", "", "", "", "", "2.25");
            d.Rows.Add("", "", "", "", "", "");
            d.CalGouJianWeight(d);
            Assert.Equal("4吨", d[5, 2].Value);                  // 3.75 carried up

            var s = ProjectTableTests.NewDetail();       // 件号 0, 长度 3, 构件数量 4, 重量 5
            s.Rows.Add("1", "", "", "6000", "2", "1.5");
            s.Rows.Add("2", "", "", "3000", "1", "2.25");
            s.Rows.Add("", "", "", "", "", "");
            s.Rows.Add("3", "", "", "3000", "1", "4");
            TableSetup.Lb_bjys = "#FFFF00";
            d.FenGeHeJi(s, "件号");
            Assert.Equal("3.75扁", s[5, 0].Value);               // a blank row is put on top
            Assert.Equal("4扁", s[5, 3].Value);
            Assert.Equal(Color.Yellow.ToArgb(), s.Rows[3].DefaultCellStyle.BackColor.ToArgb());
        }

        [Fact]
        public void WeightOfAMultiLineLengthListAddsItsLines()
        {
            TableSetup.Has_gjzl = new Hashtable { { "12", "0.888" } };   // kg/m by diameter
            TableSetup.Lb_cddw = "";
            var d = new MingXiBiao();
            Assert.Equal("2664", d.WeightCompute("C12", "1000\n2000", 1));
            Assert.Equal("3996", d.WeightCompute("C12", "1000~2000\n3000", 1));   // 1500 + 3000
        }

        [Fact]
        public void RowsFromTheDrawingSideBecomeTextHeadingAndPictureRows()
        {
            var g = Grid("colPicture", "colText", "colName", "图片", "colFirst", "colSecond", "rowProp");
            var items = new ArrayList { "说明", new[] { "一层梁", "", "", "" }, new Bitmap(30, 20) };
            new MingXiBiao().ArrayListToDetailTable(g, items, "图");
            Assert.Equal(3, g.RowCount - 1);
            Assert.Equal("图", g["colPicture", 0].Value);
            Assert.Equal("说明", g["colText", 0].Value);
            Assert.Equal("一层梁", g["colName", 1].Value);
            Assert.Equal(23, g.Rows[2].Height);                // picture height + 3
            Assert.Equal(30, E_dgv.Base64ToBitmap((string)g["图片", 2].Value).Width);
        }
    }
}
