using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using CadCore;
using DataTables;
using NPOI.HSSF.UserModel;
using Publics;
using Xunit;

namespace LANMEREX.Tests
{
    // The quantity window as a user drives it: buttons, its dialogs answered in turn, CAD through
    // the stand-in's drawing and script.
    public class WindowTests : IDisposable
    {
        // Two levels deep: the save dialog opens on the folder above (003 cuts "\\" paths only).
        readonly string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "p") + "/";
        LANMEREXForm form;

        public WindowTests()
        {
            Directory.CreateDirectory(dir);
            EssInfo.userPath = EssInfo.dqszPath = dir;
            GlobalSetup.dszdbc = null;
            Drawing.Current = Drawing.Read(new StringReader(""));
            CadScript.Current = CadScript.Parse("");
        }

        public void Dispose()
        {
            if (form == null || form.IsDisposed)
                return;
            Find<Button>("button它们").Enabled = false;    // nothing to save: no prompt
            form.Close();
        }

        // Opens the window; the first start has no settings file, which 003's reader reports.
        LANMEREXForm Open()
        {
            form = new LANMEREXForm();
            Answering(form.Show, File.Exists(dir + "LANMEREX.ess") ? new Action<Form>[0] : new[] { Click("OK") });
            return form;
        }

        TongYongBiao Grid => form.Controls.OfType<TongYongBiao>().Single();
        T Find<T>(string name) where T : Control => Named<T>(form, name);
        static T Named<T>(Control parent, string name) where T : Control => (T)parent.Controls.Find(name, true).Single();
        void Press(string button) => Find<Button>(button).PerformClick();

        // Runs the action while a timer answers the modal dialogs it opens, one step each, in order.
        // A dialog is answered on the tick after it shows (Mono's file dialogs fill their view
        // from a thread first).
        static void Answering(Action run, params Action<Form>[] steps)
        {
            var queue = new Queue<Action<Form>>(steps);
            var seen = new HashSet<Form>();
            var done = new HashSet<Form>();
            var timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                Form top = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal && f.Visible);
                if (top == null || queue.Count == 0 || seen.Add(top) || !done.Add(top))
                    return;
                Action<Form> step = queue.Dequeue();
                top.BeginInvoke((Action)(() => step(top)));
            };
            timer.Start();
            try { run(); }
            finally { timer.Dispose(); }
            Assert.Empty(queue);
        }

        static IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));

        static Action<Form> Click(string text) => f => All(f).OfType<Button>().First(b => b.Text == text).PerformClick();

        // Types a path into a file dialog's name box and confirms.
        static Action<Form> Choose(string path) => f =>
        {
            Label label = All(f).OfType<Label>().First(l => l.Text == "File name:");
            All(f).Where(c => c.GetType() == typeof(ComboBox)).OrderBy(c => Math.Abs(c.Top - label.Top)).First().Text = path;
            All(f).OfType<Button>().First(b => b.Text == "Save" || b.Text == "Open").PerformClick();
        };

        [Fact]
        public void ProjectFilesSaveOpenUndoAndPromptOnClose()
        {
            GlobalSetup.dszdbc = "2";      // auto-save minutes
            Open();
            Assert.Equal("未命名", form.Text);
            Assert.False(Find<Button>("button它们").Enabled);
            Grid.Rows.Add(1, "KZ1", 2);

            // Saving an unnamed project asks for a name first.
            Answering(() => Press("button它们"), Choose(dir + "a.esp"));
            Assert.Equal("a.esp", form.Text);
            Assert.True(File.Exists(dir + "a.esp") && File.Exists(dir + "LANMEREX.ess"));
            Assert.False(Find<Button>("button它们").Enabled);

            // New clears the grid and saves the empty project under a new name.
            Answering(() => Press("buttonNew"), Click("OK"), Choose(dir + "b.esp"));
            Assert.Equal("b.esp", form.Text);
            Assert.Equal(1, Grid.RowCount);

            Answering(() => Press("buttonOpen"), Choose(dir + "a.esp"));
            Assert.Equal("a.esp", form.Text);
            Assert.Equal("KZ1", Grid["gjmc", 0].Value);

            // Each edit is a step of the undo history.
            Edit("sl", 0, "3");
            Edit("sl", 0, "4");
            Press("buttonUndo");
            Assert.Equal("3", Grid["sl", 0].Value);
            Press("buttonRedo");
            Assert.Equal("4", Grid["sl", 0].Value);

            // Auto-save: with dszdbc minutes set, the timer saves a modified project.
            Edit("sl", 0, "5");
            Timer autoSave = (Timer)typeof(LANMEREXForm).GetField("timer1", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
            Assert.True(autoSave.Enabled);
            Assert.Equal(120000, autoSave.Interval);
            typeof(Timer).GetMethod("OnTick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(autoSave, new object[] { EventArgs.Empty });
            Assert.False(Find<Button>("button它们").Enabled);

            // The close prompt: cancel keeps the window, yes saves and closes.
            Edit("sl", 0, "6");
            Answering(form.Close, Click("Cancel"));
            Assert.True(form.Visible);
            Answering(form.Close, Click("Yes"));
            Assert.True(form.IsDisposed);

            // The next start reopens the last project.
            Open();
            Assert.Equal("a.esp", form.Text);
            Assert.Equal("6", Grid["sl", 0].Value);
        }

        [Fact]
        public void OneMinuteAutoSaveAndCancelledSaveAsOnCloseKeepTheWindow()
        {
            GlobalSetup.dszdbc = "1";
            Open();
            Assert.Equal(60000, ((Timer)typeof(LANMEREXForm).GetField("timer1", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form)).Interval);
            Grid.Rows.Add(1, "KZ1", 2);
            // Yes to saving the unnamed project, then Cancel in the name dialog: nothing was saved.
            Answering(form.Close, Click("Yes"), Click("Cancel"));
            Assert.False(form.IsDisposed);
        }

        // Opens the window on a named project, so that the take-offs save without asking.
        void OpenNamed()
        {
            Open();
            Answering(() => Press("buttonSaveAs"), Choose(dir + "t.esp"));
        }

        static void Cad(string script, string drawing = "")
        {
            Drawing.Current = Drawing.Read(new StringReader(drawing));
            CadScript.Current = CadScript.Parse(script);
        }

        object[] Row(int row) => Grid.Columns.Cast<DataGridViewColumn>().Select(c => Grid[c.Index, row].Value).ToArray();

        [Fact]
        public void TakeOffWritesFormulaRows()
        {
            OpenNamed();
            // A slab hole typed as w*h, at the slab thickness 0.1. 003's Eval reads its operators
            // from hidden strings, so evaluating the row fails and the take-off reports it.
            Cad("int 2\nstring 1.2*2.1\nstring 0\nint 0\n");
            Answering(() => Press("buttonHole"), Click("OK"));
            Assert.Equal(new object[] { 1, "板洞口", 1, "(1.2+2.1)*2*0.1-(1.2*2.1)", null, "-(1.2*2.1*0.1)", null, "", null, null, "" }, Row(0));

            // A beam measured point to point (5 m) with its section.
            Cad("string 0.3*0.6\npoint 0,0\npoint 3000,4000\ncancel\n");
            Press("buttonMeasuringLength");
            Assert.Equal(new object[] { "梁", "5*(0.3+0.6*2)", "5*0.3*0.6", "5*0.3" }, Row(1).Where((v, i) => new[] { 1, 3, 5, 7 }.Contains(i)));
            Assert.Contains(Drawing.Current.ModelSpace, e => e is CadText t && t.Text == "5");

            // Two wall columns named by a text, outlined by a 600x400 polyline (0.24 m²).
            string wall = "TEXT\tid=1\tat=0,0\theight=300\ttext=GBZ1\nLWPOLYLINE\tid=2\tclosed=1\tvertices=0,0;600,0;600,400;0,400\n";
            Cad("int 2\npick #1\nselect 2\n", wall);
            Answering(() => Press("buttonWallPillar"), Click("OK"));
            Assert.Equal(new object[] { "GBZ1", 2, "0.24*(3-0.1)", "0.24" }, Row(2).Where((v, i) => new[] { 1, 2, 5, 7 }.Contains(i)));

            // A slab outline: area plus edge times thickness, less the holes' kcmj above it.
            Cad("select 2\n", wall);
            Assert.Throws<FormatException>(() => Press("buttonFloor"));
            Assert.Equal(new object[] { 4, "板", 1, "0.24*0.1", "0.24", "楼板" }, Row(3).Where((v, i) => new[] { 0, 1, 2, 5, 7, 10 }.Contains(i)));
        }

        [Fact]
        public void QuantityStatisticsAndScaleFromCad()
        {
            new TongYongBiao().BinarySerialize(dir + "LANMEREX.ess", new LANMEREXSetup { ColumnSpacing = 100 });
            OpenNamed();
            Assert.Equal("100", Find<TextBox>("textBoxColumnSpacing").Text);
            Cad("select 1 2 3\nstring\n", "TEXT\tid=1\tat=0,0\theight=10\ttext=KZ1\nTEXT\tid=2\tat=50,0\theight=10\ttext=KZ1\nTEXT\tid=3\tat=99,0\theight=10\ttext=KZ2\n");
            Press("buttonQuantity");
            Assert.Equal(new[] { "KZ1", "2", "KZ2", "1" }, new[] { Grid["gjmc", 0].Value, Grid["sl", 0].Value, Grid["gjmc", 1].Value, Grid["sl", 1].Value });

            // The scale from a picked dimension: 010 names the object types by hidden strings, so
            // no object qualifies and the scale reads 1.
            Cad("select 1\n", "DIMENSION\tid=1\txline1=0,0\txline2=1000,0\tdimline=0,500\tscale=100\n");
            typeof(Control).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Find<Label>("labelColumnSpacing"), new object[] { EventArgs.Empty });
            Assert.Equal("1", Find<TextBox>("textBoxColumnSpacing").Text);
        }

        [Fact]
        public void StairCalculatorAddsARow()
        {
            OpenNamed();
            Press("buttonStairs");
            Form stairs = Application.OpenForms.OfType<BM_StairsForm>().Single();
            Named<Button>(stairs, "btnGZ_JS").PerformClick();    // empty boxes: nothing to calculate
            // Tread, riser, width, thickness, "…,steps", name, quantity.
            string[] boxes = { "txtW", "txt_q", "txt_lpc", "txt_M", "txt_Wright", "txt_LO6", "txt_h1" };
            string[] values = { "300", "150", "1200", "120", "n,10", "LT1", "2" };
            for (int i = 0; i < boxes.Length; i++)
                Named<TextBox>(stairs, boxes[i]).Text = values[i];
            // The separators between the numbers were stripped from the file, so the formulas
            // are runs of digits that do not evaluate.
            Assert.Throws<FormatException>(() => Named<Button>(stairs, "btnGZ_JS").PerformClick());
            stairs.Close();
            Assert.Equal(new object[] { 1, "LT1", 2 }, Row(0).Take(3));
            Assert.StartsWith("1.20.123.35", (string)Grid["mbljss", 0].Value);
            // The steps' concrete: 0.3 * 0.15 / 2 * 1.2 = 0.027 m³ each, 10 steps.
            Assert.EndsWith("0.02710", (string)Grid["tljss", 0].Value);
        }

        [Fact]
        public void BeamDialogPicksThroughCad()
        {
            OpenNamed();
            Press("buttonBeam");
            BeamForm beam = Application.OpenForms.OfType<BeamForm>().Single();
            Assert.NotNull(beam.c_setup);
            // The beam's label patterns are hidden strings in 010, so no beam type is read and the
            // pick ends before the bars.
            Cad("int 2\nselect 1\n", "TEXT\tid=1\tat=0,0\theight=300\ttext=KL1(2) 300x600\n");
            Named<Button>(beam, "3854").PerformClick();    // control names are hidden strings too
            Assert.NotNull(Drawing.Current.Layer("3170"));
            Assert.Equal("", Named<TextBox>(beam, "3982").Text);
            beam.Close();
        }

        [Fact]
        public void ExportWritesRoundedSumsToExcel()
        {
            OpenNamed();
            Grid.Rows.Add(null, "KZ1", 1, "", "1.23456", "", "0.5", "", "2.0004");
            Grid.Rows.Add(null, "KZ2", 1, "", "2", "", "0.25");
            // The export ends by opening the file's folder; that shell step has no program here.
            Exception ex = Record.Exception(() => Press("buttonExport"));
            Assert.True(ex == null || ex is System.ComponentModel.Win32Exception, ex?.ToString());
            Assert.Equal(new object[] { 1, 1.235, 0.5, 2.0 }, Row(0).Where((v, i) => new[] { 0, 4, 6, 8 }.Contains(i)));
            string file = EssInfo.userPath + @"工况计算书\" + "t工况计算书_" + DateTime.Now.ToString("yyyyMMdd") + ".xls";
            using (FileStream stream = File.OpenRead(file))
            {
                var sheet = new HSSFWorkbook(stream).GetSheetAt(0);
                Assert.Equal("t工况计算书", sheet.GetRow(0).GetCell(0).StringCellValue);
                Assert.Equal("面积合计：3.235  体积合计：0.75", sheet.GetRow(6).GetCell(0).StringCellValue);
            }
        }

        void Edit(string column, int row, string text)
        {
            Grid.CurrentCell = Grid[column, row];
            Grid.BeginEdit(true);
            Grid.EditingControl.Text = text;
            Grid.EndEdit();
        }
    }
}
