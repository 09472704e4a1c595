/*
 * Each test builds its own temporary configuration folder holding a sound file and the phrase
 * table written by BinarySerialize. It points the static Publics.EssInfo paths at that folder and
 * opens CommonText over a detail grid. It then raises a double-click on the phrase list through
 * reflection. The first test also edits a phrase and reads the file back after the form closes, to
 * check that the edit was saved.
 */
using System.Data;
using System.IO;
using System.Windows.Forms;
using DataTables;
using Xunit;
using static DataTables.Tests.Dialogs;

namespace DataTables.Tests
{
    // Job: common-text snippets (CommonText): the phrase list is read from its file, a
    // double-clicked phrase goes into the current cell of the table, edits are saved on closing.
    public class CommonTextTests
    {
        [Fact]
        public void DoubleClickedPhraseFillsTheCurrentCellAndEditsAreSaved()
        {
            // A random folder per test, because the static paths would otherwise make the tests
            // share files.
            string dir = Path.Combine(Path.GetTempPath(), "dt_ct_" + Path.GetRandomFileName()) + "/";
            Directory.CreateDirectory(dir + "zhuangshi");
            Publics.EssInfo.szPath = Publics.EssInfo.confPath = dir;
            // the sound the list plays; without it Mono's player ends the process
            File.WriteAllBytes(dir + "zhuangshi/Gole.wav", System.Convert.FromBase64String("UklGRiQAAABXQVZFZm10IBAAAAABAAEAQB8AAEAfAAABAAgAZGF0YQAAAAA="));
            var phrases = new DataTable();
            foreach (var c in new[] { "id", "名称", "内容" }) phrases.Columns.Add(c);
            phrases.Rows.Add("1", "箍筋", "加密区");
            string file = dir + "\\共同文字.txt";
            // The form reads the phrase list from this file, so it must exist before CommonText is
            // constructed.
            new Publics.Methods().BinarySerialize(file, phrases);

            var detail = ProjectTableTests.NewDetail();
            detail.Rows.Add();
            // The form is never shown; it only gives the detail grid a parent.
            new Form().Controls.Add(detail);
            // Column 2 of row 0 is the cell the double-clicked phrase must fill.
            detail.CurrentCell = detail[2, 0];
            var form = new CommonText(detail);
            form.Show();
            var list = Field<DataGridView>(form, "dgvTexts");
            Field<CheckBox>(form, "chkMoveText").Checked = true;
            // OnCellDoubleClick is protected, so it is invoked through reflection on list cell
            // (column 2, row 0), the 内容 value "加密区".
            typeof(DataGridView).GetMethod("OnCellDoubleClick", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                .Invoke(list, new object[] { new DataGridViewCellEventArgs(2, 0) });
            Assert.Equal("加密区", detail[2, 0].Value);

            list[2, 0].Value = "非加密区";
            // Closing the form writes the edited list back to the same file, which is read below.
            form.Close();
            var saved = (DataTable)new Publics.Methods().BinaryDeserialize(file);
            Assert.Equal("非加密区", saved.Rows[0][2]);
        }

        [Fact]
        public void APhraseGoesIntoTheLastRowOfTheTable()
        {
            string dir = Path.Combine(Path.GetTempPath(), "dt_ct_" + Path.GetRandomFileName()) + "/";
            Directory.CreateDirectory(dir + "zhuangshi");
            Publics.EssInfo.szPath = Publics.EssInfo.confPath = dir;
            File.WriteAllBytes(dir + "zhuangshi/Gole.wav", System.Convert.FromBase64String("UklGRiQAAABXQVZFZm10IBAAAAABAAEAQB8AAEAfAAABAAgAZGF0YQAAAAA="));
            var phrases = new DataTable();
            foreach (var c in new[] { "id", "名称", "内容" }) phrases.Columns.Add(c);
            phrases.Rows.Add("1", "箍筋", "加密区");
            new Publics.Methods().BinarySerialize(dir + "\\共同文字.txt", phrases);

            var detail = ProjectTableTests.NewDetail();
            // Without the new-row placeholder, row 0 is the grid's last and only row.
            detail.AllowUserToAddRows = false;
            detail.Rows.Add();
            new Form().Controls.Add(detail);
            detail.CurrentCell = detail[2, 0];
            var form = new CommonText(detail);
            form.Show();
            Field<CheckBox>(form, "chkMoveText").Checked = true;
            typeof(DataGridView).GetMethod("OnCellDoubleClick", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                .Invoke(Field<DataGridView>(form, "dgvTexts"), new object[] { new DataGridViewCellEventArgs(2, 0) });
            Assert.Equal("加密区", detail[2, 0].Value);
            form.Close();
        }
    }
}
