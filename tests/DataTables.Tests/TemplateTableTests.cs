using System.IO;
using DataTables;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]   // grids and GDI+ are used from one thread at a time

namespace DataTables.Tests
{
    // Job: template tables (MoBan) with their Table and MB_Setup XML files.
    public class TemplateTableTests
    {
        internal static MoBan NewTemplate(params string[] names)
        {
            var mb = new MoBan { m_setup = new MB_Setup() };
            mb.textBox_ldbh = new System.Windows.Forms.TextBox();
            mb.textBox_xtcs = new System.Windows.Forms.TextBox();
            mb.textBox_bqh = new System.Windows.Forms.TextBox();
            mb.NewTable(names, names);
            return mb;
        }

        [Fact]
        public void SavedTemplateLoadsBackWithTheSameCells()
        {
            // The plain save names its file by hidden ids that differ between write and rename;
            // the backup save ("bak") writes one file, under the hidden ids 74154/74172/74178/74198.
            string user = Path.Combine(Path.GetTempPath(), "dt_tpl_" + Path.GetRandomFileName()) + "/";
            Publics.EssInfo.userPath = user;
            var mb = NewTemplate("a", "b", "c", "rp");   // a template keeps row properties in its last column
            mb.Rows.Add("1", "梁", "2.5", RowProp.Write_RowProp(new RowProp(), Key.String_82010));   // no colour
            mb.Rows.Add("2", "板", "", "");
            mb.textBox_ldbh.Text = "T-01";
            mb.textBox_bqh.Text = "L-3";
            TableSetup.bool_save = true;

            mb.SaveTable(mb, "lib\\t1", "bak");

            string saved = user + "74154lib" + "74172t1" + "74178" + "74198";
            Assert.True(File.Exists(saved));
            Assert.False(TableSetup.bool_save);
            Table t = new Table().XmlDeserializeTable(saved);
            Assert.Equal("T-01", t.Bianhao);
            Assert.Equal("L-3", t.BQH);
            var back = NewTemplate("a", "b", "c", "rp");
            back.JsonToDataGridView_mb(back, t.Biao);
            Assert.Equal(2, back.RowCount - 1);
            Assert.Equal("梁", back[1, 0].Value);
            Assert.Equal("2.5", back[2, 0].Value);
            Assert.Null(back[2, 1].Value);

            // a plain save whose write fails (the folder checked, 73908, exists; the one written, 73894, not)
            Directory.CreateDirectory(user + "73908lib");
            TableSetup.bool_save = true;
            Dialogs.Answer(() => mb.SaveTable(mb, "lib\\t1", ""));
            Assert.True(TableSetup.bool_save);
        }

        [Fact]
        public void RowWithoutPropertiesPaintsUnmergedAfterAMergedRow()
        {
            // 73234 and 73258 are the hidden names of the text and row-property columns
            var mb = NewTemplate("73234", "73258");
            mb.Rows.Add("标题", RowProp.Write_RowProp(new RowProp { Merge = true }, Key.String_82010));
            mb.Rows.Add("正文", "");
            TableSetup.PWidth = 200;
            bool merged = false;
            mb.CellPainting += (s, e) => merged |= e.RowIndex == 1 && e.Handled;
            using (var form = new System.Windows.Forms.Form { Width = 400, Height = 200 })
            using (var bmp = new System.Drawing.Bitmap(400, 200))
            {
                form.Controls.Add(mb);
                form.Show();
                mb.DrawToBitmap(bmp, new System.Drawing.Rectangle(0, 0, 400, 200));
            }
            TableSetup.PWidth = 0;
            Assert.False(merged);
        }

        [Fact]
        public void SetupRoundTripsThroughXml()
        {
            string path = Path.GetTempFileName();
            var s = new MB_Setup { Open_path = "lib\\t1", Lb_hg = 42, Myybt = false, Lb_ymzbj = 7, Hxdy = false, Lb_bt = "标题", Lb_lk_str = "[120,80]" };
            s.XmlSerialize(path, s);
            MB_Setup r = new MB_Setup().XmlDeserialize(path);
            Assert.Equal("lib\\t1", r.Open_path);
            Assert.Equal(42, r.Lb_hg);
            Assert.False(r.Myybt);
            Assert.Equal(7, r.Lb_ymzbj);
            Assert.False(r.Hxdy);
            Assert.Equal("标题", r.Lb_bt);
            Assert.Equal("[120,80]", r.Lb_lk_str);         // the column widths
            Assert.Equal(new[] { 120, 80 }, MB_Setup.Lb_lk);
            MB_Setup.Lb_lk = null;
        }

        [Fact]
        public void TableRoundTripsThroughXml()
        {
            string path = Path.GetTempFileName();
            var t = new Table { Biao = "[[\"a\"],[\"1\"]]", Bianhao = "B7", Shouhang = 3, BQH = "" };
            Assert.True(t.XmlSerializeTable(path, t));
            Table r = new Table().XmlDeserializeTable(path);
            Assert.Equal(t.Biao, r.Biao);
            Assert.Equal("B7", r.Bianhao);
            Assert.Equal(3, r.Shouhang);
            Assert.Equal("一致", r.Xiangtong);
        }
    }
}
