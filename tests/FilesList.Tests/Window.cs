using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using DataTables;
using FilesList;

namespace FilesList.Tests
{
    /// <summary>
    /// A window holding the template tree beside its grid, joined as 008's MainForm joins them.
    /// The hidden strings read as their ids, so the tree's folder is the program folder's path
    /// with "502" appended, its order file the path with "516", and a node's path is its texts
    /// joined by "2090".
    /// </summary>
    class Window : IDisposable
    {
        public static readonly string Start = Application.StartupPath;
        public static readonly string Base = Start + "502";
        public Form Form = new Form();
        public TreeViews Tree = new TreeViews();
        public MoBan Grid = new MoBan();
        public MB_Setup Setup = new MB_Setup();
        public Label Label = new Label();
        public ToolStripButton Save = new ToolStripButton();
        public List<string> Told = new List<string>();
        System.Windows.Forms.Timer answer = new System.Windows.Forms.Timer { Interval = 50 };
        DialogResult reply = DialogResult.OK;

        public Window()
        {
            Clean();
            Grid.textBox_ldbh = new TextBox();
            Grid.textBox_xtcs = new TextBox();
            Grid.textBox_bqh = new TextBox();
            Grid.m_setup = Setup;
            // MoBan's paint handler reads a row's text and properties from the columns its hidden
            // ids name. The last column holds each row's properties; empty ones are skipped.
            Grid.Columns.Add("73234", "a");
            Grid.Columns.Add("b", "b");
            Grid.Columns.Add("73258", "c");
            Tree.m_setup = Setup;
            Tree.TemplateGrid = Grid;
            Tree.label_lbmc = Label;
            Tree.textBox_xtcs = Grid.textBox_xtcs;
            Tree.save = Save;
            Tree.Dock = DockStyle.Left;
            Grid.Dock = DockStyle.Fill;
            Form.Controls.Add(Grid);
            Form.Controls.Add(Tree);
            Form.Show();
            TableSetup.bool_save = false;
            TableSetup.bool_checked = false;
            // Every modal box is answered with the reply set by Answer, and its caption kept.
            answer.Tick += (s, e) =>
            {
                Form f = Application.OpenForms.Cast<Form>().FirstOrDefault(x => x.Modal);
                if (f == null) return;
                Told.Add(f.Text + ":" + f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance)?.GetValue(f));
                f.DialogResult = reply;
            };
            answer.Start();
        }

        public void Answer(DialogResult r) { reply = r; }

        /// <summary>Makes the folders Base + each path.</summary>
        public static void Dirs(params string[] paths)
        {
            foreach (string p in paths) Directory.CreateDirectory(Base + p);
        }

        /// <summary>
        /// Writes a template with the rows given (cells a,b split on ','). MoBan.OpenTable tests,
        /// reads and backs up the file under three hidden suffixes, here their ids.
        /// </summary>
        public static void Template(string path, params string[] rows)
        {
            string json = "[[\"a\",\"b\",\"c\"]" + string.Concat(rows.Select(r => ",[\"" + r.Replace(",", "\",\"") + "\",\"\"]")) + "]";
            Table t = new Table { Biao = json, Bianhao = "B1" };
            foreach (string id in new[] { "73698", "73710", "73858" }) t.XmlSerializeTable(path + id, t);
        }

        public TreeNode Node(params string[] texts)
        {
            TreeNodeCollection c = Tree.Nodes;
            TreeNode n = null;
            foreach (string t in texts) { n = c.Cast<TreeNode>().Single(x => x.Text == t); c = n.Nodes; }
            return n;
        }

        /// <summary>Runs the tree's handler of a menu item with this text, as a click on it does.</summary>
        public void Menu(string text)
        {
            ToolStripMenuItem item = new ToolStripMenuItem(text);
            Tree.contextMenuStrip2.Items.Add(item);
            Call(Tree.contextMenuStrip2, "OnItemClicked", new ToolStripItemClickedEventArgs(item));
        }

        public static object Call(object o, string name, params object[] args)
        {
            MethodInfo m = o.GetType().GetMethods(BindingFlags.NonPublic | BindingFlags.Instance)
                .First(x => x.Name == name && x.GetParameters().Length == args.Length);
            try { return m.Invoke(o, args); }
            catch (TargetInvocationException e) { throw e.InnerException; }
        }

        public static void Pump(Func<bool> until, int ms)
        {
            DateTime end = DateTime.Now.AddMilliseconds(ms);
            do
            {
                Application.DoEvents();
                if (until()) return;
                Thread.Sleep(5);
            } while (DateTime.Now < end);
        }

        /// <summary>Removes what the tree and grid wrote beside the program folder.</summary>
        static void Clean()
        {
            string dir = Path.GetDirectoryName(Start), name = Path.GetFileName(Start);
            foreach (string p in Directory.GetFileSystemEntries(dir, name + "*"))
            {
                string rest = Path.GetFileName(p).Substring(name.Length);
                if (!(rest.StartsWith("502") || rest.StartsWith("516") || rest.StartsWith("656") || rest.StartsWith("73"))) continue;
                if (Directory.Exists(p)) Directory.Delete(p, true); else File.Delete(p);
            }
            foreach (string f in Directory.GetFiles(Start, "*.xls")) File.Delete(f);
        }

        public void Dispose()
        {
            answer.Dispose();
            Form.Dispose();
            Clean();
        }
    }
}
