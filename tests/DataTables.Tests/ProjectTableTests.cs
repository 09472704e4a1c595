using System.IO;
using System.Linq;
using System.Windows.Forms;
using DataTables;
using Ediagram;
using Xunit;

namespace DataTables.Tests
{
    // Job: a project detail table saved to its folder (E_Table through EStream) and opened again.
    public class ProjectTableTests
    {
        internal static MingXiBiao NewDetail()
        {
            var d = new MingXiBiao
            {
                textBox_ldbh = new TextBox(), textBox_xtcs = new TextBox(),
                textBox_ydy = new TextBox(), checkBox_lock = new CheckBox()
            };
            d.NewTable();
            return d;
        }

        [Fact]
        public void SavedDetailTableOpensWithItsRowsAndShapes()
        {
            string folder = Path.Combine(Path.GetTempPath(), "dt_prj_" + Path.GetRandomFileName());
            Directory.CreateDirectory(folder);
            var shape = new List_diagram { shuoming = "L形" };
            shape.Cdu.AddRange(new[] { "3000", "250" });
            var d = NewDetail();
            d.Rows.Add();
            d[0, 0].Value = "1";
            d[1, 0].Value = List_diagram.ExWrite(shape);
            d[4, 0].Value = "Φ12";    // the number columns (2, 3, 7, 8) pass through hidden patterns
            d[11, 0].Value = RowProp.Write_RowProp(new RowProp { RowH = 40, FontSize = 9 }, "");
            d.checkBox_lock.Checked = true;

            // a table title is its place: project\floor\member
            E_Table saved = d.SaveTableData(null, d, "项目\\一层\\梁", "L-1", folder, "");
            Assert.True(File.Exists(Path.Combine(folder, Data.MingXiBiaoXml)));

            var back = NewDetail();
            E_Table t = back.OpenTable(back, folder, "");
            Assert.Equal("L-1", t.Bianhao);
            Assert.Equal("项目\\一层\\梁", t.Biaoming);
            Assert.True(t.Locks);
            Assert.Equal(1, back.RowCount - 1);
            Assert.Equal("Φ12", back[4, 0].Value);
            Assert.Equal(new[] { "3000", "250" }, List_diagram.GetAllCdu(back[1, 0].Value));
            Assert.Equal(40, RowProp.Read_RowProp((byte[])back[11, 0].Value).RowH);

            // a title that is no place is refused, in a folder with no analysis file beside it
            d.SaveTableData(null, d, "梁", "L-2", folder, "");
            E_Table refused = saved;
            var messages = Dialogs.Answer(() => refused = back.OpenTable(back, folder, ""));
            Assert.Null(refused);
            Assert.Single(messages);
        }

        [Fact]
        public void TableFileInXmlFormReadsItsRowsWithTheNameInCell11()
        {
            // the XML form keeps the rows as JSON: a header, then rows whose cell 11 is zipped
            // (UTF-8) text
            var rows = new[] { new string[13], new string[13] };
            for (int i = 0; i < 13; i++) { rows[0][i] = "c" + i; rows[1][i] = ""; }
            rows[1][4] = "C12";
            rows[1][11] = new Publics.Methods().GZipCompressString("KL1");
            string file = Path.GetTempFileName();
            string json = "[" + string.Join(",", rows.Select(r => "[\"" + string.Join("\",\"", r) + "\"]")) + "]";
            File.WriteAllText(file, "<Application><DgObj>" + json + "</DgObj></Application>");

            E_Table t = null;
            var messages = Dialogs.Answer(() => t = NewDetail().XmlDeserializeTable(file, ""));
            Assert.Empty(messages);
            Assert.Equal("C12", (string)t.Table.Rows[0][4]);
            Assert.Equal("KL1", (string)t.Table.Rows[0][11]);
        }
    }
}
