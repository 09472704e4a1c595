/*
 * Drives the quantity-table window through Window, which builds the form, names the grid's columns
 * by the ids passed in and answers each modal form from a timer while recording it in Shown. Each
 * test puts rows into the grid with Window.Rows, fires a toolbar or menu item with Click or a
 * private handler with Call, then reads cells back as strings and checks which modal forms came
 * up. Child forms are found with Open and their private controls reached through Window.Field.
 * Some tests change static state (TableSetup.bool_save, EssInfo.userPath) and files beside the
 * program folder, and the assembly runs its tests one at a time.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DataTables;
using E筋模板;
using Publics;
using Xunit;

namespace E.Tests
{
    public class MoreJobTests
    {
        /// <summary>
        /// Column ids for the recalculation and stairs tests; 74394 takes the formula text that the
        /// paste pass carries into 74560.
        /// </summary>
        static readonly int[] Computed = { 74334, 74350, 74370, 74378, 74394, 74560, 74576, 74666 };

        [Fact]
        public void Recalculate_AllRowsAndTheEditedRow()
        {
            using (Window w = new Window(Computed.Concat(new[] { 1292, 1330 }).ToArray()))
            {
                // Row 0 has 74378 set and a formula in 74394; row 1 leaves 74378 blank and has Z1
                // in 1330, the row the cell click below edits.
                w.Rows("74378=x 74394=0.4*3", "74378= 1330=Z1");
                // pasteButton recalculates every row, and row 0's formula text reaches 74560
                // unchanged.
                w.Click("pasteButton");
                Assert.Equal("0.4*3", w.Cell(74560, 0));
                Assert.True(w.Get<ToolStripButton>("SaveButton").Enabled);
                // The static flag is set together with the button, so later tests in this process
                // can see it still set.
                Assert.True(TableSetup.bool_save);
                // Disabled again so that the next check shows the cell click alone turns it back
                // on.
                w.Get<ToolStripButton>("SaveButton").Enabled = false;
                // An edit in a column the handler names, on a row with its key cell.
                w.Grid.CurrentCell = w.Grid["1292", 1];
                // The handler is private, so Call invokes it by reflection, with the column index
                // of 1292 and row 1 matching CurrentCell.
                w.Call("OnGridCellClick", w.Grid, new DataGridViewCellEventArgs(w.Grid.Columns["1292"].Index, 1));
                Assert.True(w.Get<ToolStripButton>("SaveButton").Enabled);
                Assert.Empty(w.Shown);
            }
        }

        [Fact]
        public void Totals_GrandTotalRowAndGroupSubtotals()
        {
            // Grand total: extraButton writes a total row at index 3, after the three data rows.
            using (Window w = new Window(2718, 2726, 2736, 2746, 2754, 2762, 2786, 2796))
            {
                w.Rows("2718=Z1 2726=x 2736=1.5 2746=y 2754=2", "2718=Z2 2726=x 2736=2.25", "2726=x 2736=9");
                w.Click("extraButton");
                // 3.75 is 1.5 + 2.25 from the two rows named in 2718; the third row's 9 has no
                // name there and stays out (all three would give 12.75), and 2796 gets the only
                // 2754 value, 2.
                Assert.Equal(new[] { "2774", "3.75", "2" }, new[] { 2762, 2786, 2796 }.Select(c => w.Cell(c, 3)));
            }
            using (Window w = new Window(3292, 3300, 3308, 3320, 3346, 3354, 3364, 3374, 3382, 3390, 3414, 3452, 3462))
            {
                // A header row, two data rows and an end row; the subtotal goes on the header row,
                // row 0.
                w.Rows("3308=h 3320=A3332", "3346=a 3354=x 3364=1 3374=y 3382=2", "3346=b 3354=x 3364=2", "3308=end");
                w.Click("moreButton");
                // 3452 gets 1 + 2 = 3 from 3364 of the two rows between the header and the end
                // row.
                Assert.Equal(new[] { "3430" + "2" + "3440", "3", "2" }, new[] { 3414, 3452, 3462 }.Select(c => w.Cell(c, 0)));
            }
        }

        [Fact]
        public void Save_CloseAsksFirst_UndoRedo()
        {
            // userPath is static, so it is saved here and put back in finally, keeping other tests
            // on the old folder.
            string user = EssInfo.userPath;
            string dir = Path.Combine(Path.GetTempPath(), "e-save");
            // Both folders end in b, the folder part of the Open_path set below; the save writes
            // into 73894b.
            Directory.CreateDirectory(dir + "/73908b");
            Directory.CreateDirectory(dir + "/73894b");
            EssInfo.userPath = dir + "/";
            try
            {
                using (Window w = new Window(1414, 1440))
                {
                    // In C# "b\\t" is b, a backslash, then t: folder b, name t.
                    w.Get<MB_Setup>("setup").Open_path = "b\\t";
                    w.Rows("1414=a");
                    // Each SaveTemp stores a snapshot of the grid: one with a, then one with b.
                    w.Grid.SaveTemp();
                    w.Grid["1414", 0].Value = "b";
                    w.Grid.SaveTemp();
                    // undoButton goes back a snapshot, and deleteButton then goes forward again,
                    // back to b.
                    w.Click("undoButton");
                    Assert.Equal("a", w.Cell(1414, 0));
                    w.Click("deleteButton");
                    Assert.Equal("b", w.Cell(1414, 0));

                    // The save writes t74054 into the folder and turns the button off, which marks
                    // the grid as saved.
                    w.Click("SaveButton");
                    Assert.True(File.Exists(dir + "/73894b/t74054"));
                    Assert.False(w.Get<ToolStripButton>("SaveButton").Enabled);
                    // Unsaved again: closing asks, and Cancel keeps the window.
                    w.Get<ToolStripButton>("SaveButton").Enabled = true;
                    // Reply answers message boxes; DialogReply, still Cancel, answers other
                    // dialogs.
                    w.Reply = DialogResult.Cancel;
                    w.Shown.Clear();
                    FormClosingEventArgs e = new FormClosingEventArgs(CloseReason.UserClosing, false);
                    // ConfirmClose is called as the FormClosing handler would be; it asks once,
                    // and the Cancel reply sets e.Cancel so the window stays.
                    w.Call("ConfirmClose", w.Form, e);
                    Assert.True(e.Cancel);
                    Assert.Single(w.Shown);
                }
            }
            finally
            {
                EssInfo.userPath = user;
                Directory.Delete(dir, true);
            }
        }

        [Fact]
        public void Export_Print_AndTheSettingsDialog()
        {
            using (Window w = new Window(1414, 1440, 1456, 1490, 1518, 1544, 1552, 1560, 1568, 1582))
            {
                // The row-property column MoBanBiao reads by its own hidden name.
                w.Grid.Columns.Add("jtqk2329ggkuyK", "");
                w.Rows("1414=a 1440=1", "1414=b 1440=2");
                // Only the tail 612name of this path reaches the workbook's name, while the next
                // test's plain path goes in whole.
                w.Get<MB_Setup>("setup").Open_path = "p2606q2612name";
                // The workbook is written; opening its folder then looks for a Windows '\\'.
                Assert.Throws<ArgumentOutOfRangeException>(() => w.Click("exportButton"));
                // The workbook sits beside the program folder, at StartupPath with ids and the
                // name joined without a separator; Window.Clean deletes such entries on Dispose.
                Assert.True(File.Exists(Application.StartupPath + "2618" + "612name" + "2640" + "2646" + "2676"));

                w.Get<Label>("codeLabel").Text = "楼》梁";
                // OK accepts the print dialog, so printing goes on to the preview.
                w.DialogReply = DialogResult.OK;
                w.Click("fileMenuItem");
                // The print dialog, then the preview (here: Mono finds no printer and says so).
                Assert.Equal("DialogForm:Print", w.Shown[0]);

                w.Click("settingsMenuItem");
                SetupForm setup = w.Open<SetupForm>();
                ((TextBox)Window.Field(setup, "titleTextBox")).Text = "工程";
                // An emptied margin box keeps the margin it had; the rest is still saved.
                ((TextBox)Window.Field(setup, "marginTopTextBox")).Text = "";
                // Closing the dialog saves the settings as XML at StartupPath joined to 618, which
                // is read back below.
                setup.Close();
                MB_Setup saved = new MB_Setup().XmlDeserialize(Application.StartupPath + "618");
                Assert.Equal("工程", saved.Lb_bt);
                // 10 is the top margin the setup already had; the emptied box left it unchanged.
                Assert.Equal(10, saved.Lb_ymsbj);
            }
        }

        [Fact]
        public void Export_WithoutTheMarkersInThePath_WritesTheWorkbook()
        {
            using (Window w = new Window(1414, 1440, 1456, 1490, 1518, 1544, 1552, 1560, 1568, 1582))
            {
                w.Grid.Columns.Add("jtqk2329ggkuyK", "");
                w.Rows("1414=a 1440=1");
                // A path without the markers goes into the file name whole.
                w.Get<MB_Setup>("setup").Open_path = "plain";
                // Opening the folder afterwards looks for a Windows '\\'.
                Assert.Throws<ArgumentOutOfRangeException>(() => w.Click("exportButton"));
                Assert.True(File.Exists(Application.StartupPath + "2618" + "plain" + "2640" + "2646" + "2676"));
            }
        }

        [Fact]
        public void SettingsShow_TakesTheValues_ThenPreviewsTheGrid()
        {
            using (Window w = new Window(1414, 1440))
            {
                w.DialogReply = DialogResult.OK;
                w.Click("settingsMenuItem");
                // showButton copies the dialog's values into the window's setup, then previews the
                // grid.
                SetupForm setup = w.Open<SetupForm>();
                Button show = (Button)Window.Field(setup, "showButton");
                // Only the grid's new-row line: nothing is printed.
                show.PerformClick();
                // With only the new-row line, the preview prints nothing, so no dialog comes up.
                Assert.Empty(w.Shown);
                w.Rows("1414=a 1440=1");
                ((TextBox)Window.Field(setup, "titleTextBox")).Text = "工程";
                ((TextBox)Window.Field(setup, "marginTopTextBox")).Text = "20";
                show.PerformClick();
                Assert.Equal("工程", w.Get<MB_Setup>("setup").Lb_bt);
                Assert.Equal(20, w.Get<MB_Setup>("setup").Lb_ymsbj);
                // The print dialog, then the preview (here: Mono finds no printer and says so).
                Assert.Equal("DialogForm:Print", w.Shown[0]);
            }
        }

        [Fact]
        public void Stairs_AddsARowOfFormulas()
        {
            // Columns the stairs form fills, joined to the computed ones.
            int[] added = { 74824, 74784, 74792, 74800, 74808, 74816, 74832, 74844, 74852, 74868, 74882 };
            using (Window w = new Window(added.Concat(Computed).ToArray()))
            {
                w.Click("editMenuItem");
                StairsForm stairs = w.Open<StairsForm>();
                // The form's defaults: 30 steps of 20 x 300, 2900 wide, 150 thick.
                ((Button)Window.Field(stairs, "calculateButton")).PerformClick();
                // The calculation writes into row 0, the grid's first row.
                Assert.Equal("1800", w.Cell(74832, 0));
                Assert.Equal("1000", w.Cell(74844, 0));
                // The default sizes appear in metres: the 2900 width as 2.9 and the 150 thickness
                // as 0.15.
                Assert.Equal("2.9*0.15C9.03" + "0.02*2.9*0.003C30" + "0.15*2.9", w.Cell(74852, 0));
            }
        }

        [Fact]
        public void Stairs_HalvesTheStepVolumeAndAsksForNumbers()
        {
            int[] added = { 74824, 74784, 74792, 74800, 74808, 74816, 74832, 74844, 74852, 74868, 74882 };
            using (Window w = new Window(added.Concat(Computed).ToArray()))
            {
                w.Click("editMenuItem");
                StairsForm stairs = w.Open<StairsForm>();
                ((Button)Window.Field(stairs, "calculateButton")).PerformClick();
                // Each step is a triangle: 0.02 * 0.3 / 2 * 2.9 = 0.0087 m³.
                Assert.Equal("2.9*9.03*0.15\r\n下:0.009*30", w.Cell(74868, 0));
                ((TextBox)Window.Field(stairs, "countBox")).Text = "";
                ((Button)Window.Field(stairs, "calculateButton")).PerformClick();
                // An emptied count box stops the calculation with one message and leaves the grid
                // as it was.
                Assert.Equal("MessageBoxForm:请输入数字", Assert.Single(w.Shown));
            }
        }

        [Fact]
        public void Capture_About_AndTheTreeFromTheStatusLabel()
        {
            using (Window w = new Window(1414))
            {
                w.Click("viewMenuItem");
                // viewMenuItem opens the capture form, handing it the window's own grid.
                CaptureImageToolDemo.FormCSharpWinDemo demo = w.Open<CaptureImageToolDemo.FormCSharpWinDemo>();
                Assert.Same(w.Grid, demo.dgv);
                Assert.Equal("2858", demo.xm);
                ((Button)Window.Field(demo, "captureButton")).PerformClick();
                Assert.StartsWith("CaptureImageTool", Assert.Single(w.Shown));

                // helpButton shows a single message box, the second modal form of this test.
                w.Click("helpButton");
                Assert.Equal("MessageBoxForm:2804", w.Shown[1]);

                Label status = w.Get<Label>("statusLabel");
                status.Text = "1806栋1624";
                // A status text with 栋 in it makes the click handler rebuild the file tree, here
                // with one root node.
                w.Call("OnStatusLabelClick", status, EventArgs.Empty);
                Assert.Single(w.Get<TreeView>("fileTree").Nodes);
            }
        }
    }
}
