using System.IO;
using System.Windows.Forms;
using DataTables;
using Xunit;
using static DataTables.Tests.Dialogs;

namespace DataTables.Tests
{
    // Job: the simple-compute dialog (SimpleCompute) beside a detail table: the stirrup count of
    // a span; what the first tab holds is saved on closing and read back on the next opening.
    public class SimpleComputeTests
    {
        [Fact]
        public void StirrupCountOfASpanAndEntriesKeptForTheNextOpening()
        {
            string dir = Path.Combine(Path.GetTempPath(), "dt_sc_" + Path.GetRandomFileName()) + "/";
            Directory.CreateDirectory(dir);
            Publics.EssInfo.szPath = dir;
            var detail = ProjectTableTests.NewDetail();
            var form = new SimpleCompute(detail) { mxb = detail };
            form.Show();
            Field<TabControl>(form, "tabControl1").SelectedIndex = 2;
            Field<TextBox>(form, "textBox11").Text = "100/200";   // dense / normal spacing
            Field<TextBox>(form, "textBox8").Text = "550";        // the two dense zones
            Field<TextBox>(form, "textBox9").Text = "550";
            Field<TextBox>(form, "textBox13").Text = "5100";      // the span
            Field<Button>(form, "button3").PerformClick();
            // 5 in each dense zone, (5100 - 1100 - 100) / 200 = 20 between them, plus one
            Assert.Equal("31", Field<TextBox>(form, "textBox7").Text);

            Field<TextBox>(form, "textBox1").Text = "600";
            Field<TextBox>(form, "textBox2").Text = "KL1=KL1a";
            form.Close();
            var again = new SimpleCompute(detail) { mxb = detail };
            again.Show();
            Assert.Equal("600", Field<TextBox>(again, "textBox1").Text);
            Assert.Equal("KL1=KL1a", Field<TextBox>(again, "textBox2").Text);
            again.Close();
        }
    }
}
