/*
 * Drives the settings dialog as a user would. Each dialog test points Publics.EssInfo.dqszPath at
 * a fresh temporary folder holding an empty settings file, types into text boxes found by name,
 * clicks the OK button read by reflection, and then checks the static TableSetup values and the
 * file's XML. The second test shows that a number box holding a word leaves its setting at its
 * earlier value while the other settings are still stored and saved. The third writes a title with
 * XML special characters and reads it back through XmlDocument.
 */
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DataTables;
using Xunit;

namespace DataTables.Tests
{
    // Job: the settings dialog (TableSetupForm). Its Load stops at a hidden flag, so the boxes
    // start empty; OK stores what is typed into TableSetup and writes the settings file.
    public class SettingsDialogTests
    {
        [Fact]
        public void OkStoresTheTypedSettingsAndWritesTheFile()
        {
            // A random folder per test keeps runs from sharing one settings file; the trailing
            // slash lets file names be appended directly.
            string dir = Path.Combine(Path.GetTempPath(), "dt_set_" + Path.GetRandomFileName()) + "/";
            Directory.CreateDirectory(dir);
            File.WriteAllText(dir + "47192", "");            // the settings file (hidden name 47192)
            Publics.EssInfo.dqszPath = dir;
            var detail = ProjectTableTests.NewDetail();
            var form = new TableSetupForm(detail, ProjectTableTests.NewDetail());
            form.Show();
            // Controls.Find searches child controls recursively, and Single fails the test if a
            // name is missing or found twice.
            void Type(string box, string text) => form.Controls.Find(box, true).Single().Text = text;
            foreach (string box in new[] { "txtDjxs", "txtJtcdqz", "txtXlcdqz", "txtYmsbj", "txtYmxbj", "txtYmzbj", "txtYmybj",
                                           "txtDgjzxzj", "txtDgjzdcd", "txtDgjzxcd", "txtDgjzdgs", "txtXgjzdgs", "txtXczdzj" })
                Type(box, "10");
            Type("txtCddw", "mm");
            // Typed after the loop, so this box ends with 50 rather than the 10 the loop gave it.
            Type("txtXlcdqz", "50");
            Type("txtKzdj", "HRB400");
            Type("txtBt", "钢筋明细表");
            ((CheckBox)form.Controls.Find("chkXszl", true).Single()).Checked = true;

            var ok = (Button)typeof(TableSetupForm).GetField("button1", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).GetValue(form);
            ok.PerformClick();

            Assert.Equal("HRB400", TableSetup.Kzdj);
            Assert.Equal("mm", TableSetup.Lb_cddw);
            Assert.Equal(1, TableSetup.Lb_cddwxs);
            Assert.Equal(50, TableSetup.Lb_xlcdqz);
            Assert.Equal(3, TableSetup.Lb_xlcdqztz);                  // derived from 50
            Assert.True(TableSetup.Xszl);
            string saved = File.ReadAllText(dir + "47192");
            Assert.Contains("<Lb_bt>钢筋明细表</Lb_bt>", saved);
        }

        [Fact]
        public void OkWithAWordInANumberBoxKeepsThatSettingAndSavesTheRest()
        {
            string dir = Path.Combine(Path.GetTempPath(), "dt_set_" + Path.GetRandomFileName()) + "/";
            Directory.CreateDirectory(dir);
            File.WriteAllText(dir + "47192", "");
            Publics.EssInfo.dqszPath = dir;
            // A known earlier value, so the assertion below can tell that the word typed into
            // txtJtcdqz did not overwrite it.
            TableSetup.Lb_jtcdqz = 7;
            var form = new TableSetupForm(ProjectTableTests.NewDetail(), ProjectTableTests.NewDetail());
            form.Show();
            void Type(string box, string text) => form.Controls.Find(box, true).Single().Text = text;
            foreach (string box in new[] { "txtDjxs", "txtXlcdqz", "txtYmsbj", "txtYmxbj", "txtYmzbj", "txtYmybj",
                                           "txtDgjzxzj", "txtDgjzdcd", "txtDgjzxcd", "txtDgjzdgs", "txtXgjzdgs", "txtXczdzj" })
                Type(box, "10");
            Type("txtJtcdqz", "无");                        // the dialog itself turns this into "显示"
            Type("txtCddw", "mm");
            Type("txtBt", "钢筋明细表");

            var ok = (Button)typeof(TableSetupForm).GetField("button1", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).GetValue(form);
            ok.PerformClick();

            Assert.Equal(7, TableSetup.Lb_jtcdqz);
            // Another number box still reaches TableSetup, so the bad entry did not stop the rest
            // from being stored.
            Assert.Equal(10, TableSetup.Lb_ymsbj);
            Assert.Contains("<Lb_bt>钢筋明细表</Lb_bt>", File.ReadAllText(dir + "47192"));
        }

        [Fact]
        public void ATitleWithAnAmpersandIsSavedAndReadBack()
        {
            string file = Path.GetTempFileName();
            TableSetup.Lb_bt = "钢筋 & 模板<一层>";
            TableSetup.XmlSerialize(file);
            // XmlDeserialize stops at a hidden flag here; it reads each setting's InnerText
            var saved = new System.Xml.XmlDocument();
            saved.Load(file);
            // InnerText returns the unescaped text, so the ampersand and angle brackets written by
            // XmlSerialize come back unchanged.
            Assert.Equal("钢筋 & 模板<一层>", saved.DocumentElement["Lb_bt"].InnerText);
        }
    }
}
