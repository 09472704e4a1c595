/*
 * Covers the file-backed settings and the small Windows Forms helpers: EssInfo's and GlobalSetup's
 * XML files, Methods' file comparison, search, copy and layer-list loading, the input box and the
 * text window. Each file test writes into its own new folder from TempDir. EssInfo and GlobalSetup
 * keep their values in static fields that every test in the assembly shares. The layer-loading
 * test therefore puts userPath back and deletes the Configure.dat it wrote beside the executable.
 * The input box test drives a modal dialog from a Forms timer on the test thread.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace Publics.Tests
{
    public class SettingsFilesUiTests
    {
        /// <summary>
        /// A random name under the temp path gives each call its own empty folder; the folders are
        /// not removed afterwards.
        /// </summary>
        static string TempDir()
        {
            string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(dir);
            return dir;
        }

        [Fact]
        public void EssInfoRoundTripsThroughItsFile()
        {
            string path = Path.Combine(TempDir(), "ess.dat");
            // Each field is given a value that differs from the cleared one below, so any field
            // the XML round trip drops fails its assert.
            EssInfo.dqszPath = "设置\\A";
            EssInfo.time = 1.5f;
            EssInfo.recordDate = 45000.25;
            EssInfo.inform = "note";
            EssInfo.Level = 3;
            EssInfo.XmlSerialize(path);
            // All fields are cleared before reading back, so the asserts can only pass on values
            // that came from the file.
            EssInfo.dqszPath = EssInfo.inform = "";
            EssInfo.time = 0;
            EssInfo.recordDate = EssInfo.Level = 0;

            EssInfo.XmlDeserialize(path);
            Assert.Equal("设置\\A", EssInfo.dqszPath);
            Assert.Equal(1.5f, EssInfo.time);
            Assert.Equal(45000.25, EssInfo.recordDate);
            Assert.Equal("note", EssInfo.inform);
            Assert.Equal(3, EssInfo.Level);
        }

        [Fact]
        public void GlobalSetupWritesItsSettingsFile()
        {
            string path = Path.Combine(TempDir(), "setup.xml");
            // Lb_lk is set to a known pair so that its bracketed form [100,50] can be looked for
            // among the written lines; the overlap element's 300 is the value GlobalSetup already
            // holds.
            GlobalSetup.Lb_lk = new[] { 100, 50 };
            GlobalSetup.XmlSerialize(path);
            string[] lines = File.ReadAllLines(path);
            // The root tags are hidden strings (ids 526 and 2272): the file holds them as written.
            Assert.Equal("526", lines.First());
            Assert.Contains("<补强层补强重叠>300</补强层补强重叠>", lines);
            Assert.Contains("2234[100,50]2252", lines);
        }

        [Fact]
        public void ComparesAndFindsFiles()
        {
            string dir = TempDir();
            Directory.CreateDirectory(Path.Combine(dir, "sub"));
            File.WriteAllText(Path.Combine(dir, "a.xls"), "abc");
            File.WriteAllText(Path.Combine(dir, "b.xls"), "abd");
            File.WriteAllText(Path.Combine(dir, "sub", "c.xls"), "abc");
            File.WriteAllText(Path.Combine(dir, "sub", "d.txt"), "");
            var met = new Methods();
            // Equal contents in different folders compare equal; "abc" and "abd" have the same
            // length but differ.
            Assert.True(met.FileCompare(Path.Combine(dir, "a.xls"), Path.Combine(dir, "sub", "c.xls")));
            Assert.False(met.FileCompare(Path.Combine(dir, "a.xls"), Path.Combine(dir, "b.xls")));

            // FindFiles searches the sub folder too, so c.xls is found; the names are sorted so
            // the check does not depend on directory listing order.
            Assert.Equal(new[] { "a.xls", "b.xls", "c.xls" }, met.FindFiles(dir, ".xls", new List<string>()).Select(Path.GetFileName).OrderBy(f => f));
            // FindFile also reaches into sub to find d.txt.
            Assert.Equal(new[] { "d.txt" }, met.FindFile(dir, ".txt").Select(Path.GetFileName));
        }

        [Fact]
        public void CopiesIntoATimeMarkedFolderWhenTheTargetExists()
        {
            string dir = TempDir();
            Directory.CreateDirectory(Path.Combine(dir, "src"));
            Directory.CreateDirectory(Path.Combine(dir, "des"));
            File.WriteAllText(Path.Combine(dir, "src", "a.txt"), "new");
            // The source is passed with a trailing backslash and the target without one; the
            // target des already exists, and "_1" is the mark appended to its name.
            Assert.True(new Methods().CopyDirectory(dir + "\\src\\", dir + "\\des", "_1"));
            // The existing folder is left as it was; the copy goes to the time-marked one.
            Assert.Equal("new", File.ReadAllText(Path.Combine(dir, "des_1", "a.txt")));
            Assert.False(File.Exists(Path.Combine(dir, "des", "a.txt")));
        }

        [Fact]
        public void LoadsTheNumberedLayersTheUserFolderLists()
        {
            // Configure.dat is written next to the running executable and userPath is a shared
            // static, so both are saved here for the finally block.
            string dir = TempDir(), user = EssInfo.userPath, configure = Application.StartupPath + "\\Configure.dat";
            // Both .dat files hold binary-serialized DataTables with a single jiantu column:
            // Configure.dat with no rows, the layer file with one empty row.
            var table = new System.Data.DataTable("jiantu");
            table.Columns.Add("jiantu");
            var layer = table.Clone();
            layer.Rows.Add("");
            var formatter = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
            using (var fs = File.Create(configure))
                formatter.Serialize(fs, table);
            using (var fs = File.Create(dir + "\\90001A_A.dat"))
                formatter.Serialize(fs, layer);
            File.WriteAllText(dir + "\\Path.txt", "");
            // imgList.txt lists two layer files, but only 90001A_A.dat is ever written.
            File.WriteAllLines(dir + "\\imgList.txt", new[] { dir + "\\90001A_A.dat", dir + "\\80001A_A.dat" });
            try
            {
                EssInfo.userPath = dir;
                new Methods().LoadMapData();
                // Only the layer numbered from 90000 is loaded, named after its file.
                Assert.Equal(new object[] { "90001A_A" }, GlobalSetup.jiantu0.Rows.Cast<System.Data.DataRow>().Select(r => r["jiantu"]).ToArray());
            }
            finally
            {
                EssInfo.userPath = user;
                File.Delete(configure);
            }
        }

        [Fact]
        public void InputBoxReturnsTheTypedTextOrEmptyOnCancel()
        {
            // The buttons are told apart by tab index: index 3 returns the text in the box, here
            // the default C25, and index 4 returns an empty string.
            Assert.Equal("C25", Answer(box => box.Controls.OfType<Button>().Single(b => b.TabIndex == 3).PerformClick(), "C25"));
            // Closing by the title bar is no answer either.
            Assert.Equal("", Answer(box => box.Close(), "C25"));
            Assert.Equal("", Answer(box => box.Controls.OfType<Button>().Single(b => b.TabIndex == 4).PerformClick(), "C25"));
        }

        /// <summary>
        /// ShowInputBox is modal and blocks this thread. A Forms timer, whose Tick runs inside the
        /// dialog's message loop, finds the open box and acts on it. Until the box exists each tick
        /// does nothing; once it is found, the timer stops before acting so the action runs only
        /// once.
        /// </summary>
        static string Answer(System.Action<Form> act, string defaultResponse)
        {
            var timer = new Timer { Interval = 50 };
            timer.Tick += (s, e) =>
            {
                Form box = Application.OpenForms.OfType<InputBox1>().FirstOrDefault();
                if (box == null)
                    return;
                timer.Stop();
                act(box);
            };
            timer.Start();
            string answer = InputBox1.ShowInputBox("grade", "type the grade", defaultResponse);
            timer.Dispose();
            return answer;
        }

        [Fact]
        public void TextWindowShowsItsText()
        {
            using (var window = new wenbenkuang("line 1\r\nline 2"))
            {
                // Once the window is shown, its single TextBox holds the constructor's text with
                // the line break kept.
                window.Show();
                Assert.Equal("line 1\r\nline 2", window.Controls.OfType<TextBox>().Single().Text);
            }
        }
    }
}
