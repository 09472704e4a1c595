using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DataTables;
using E筋模板;

namespace E.Tests
{
    /// <summary>
    /// The quantity-table window as 013 builds it, not shown: its Load holds the licence gate, and
    /// tests begin behind it. The hidden strings read as their ids, so the grid gets the columns a
    /// job names by id; message boxes and dialogs are answered from a timer of their own loop.
    /// </summary>
    class Window : IDisposable
    {
        public MainForm Form;
        public MoBan Grid;
        public readonly List<string> Shown = new List<string>();
        Timer timer;
        public DialogResult Reply = DialogResult.OK, DialogReply = DialogResult.Cancel;

        public Window(params int[] columns)
        {
            timer = new Timer { Interval = 50 };
            timer.Tick += delegate
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToArray())
                {
                    Shown.Add(f.GetType().Name + ":" + Text(f));
                    f.DialogResult = f.GetType().Name == "MessageBoxForm" ? Reply : DialogReply;
                }
            };
            timer.Start();
            Form = new MainForm();
            // The constructor's connection check calls wininet, which Mono lacks: its error box.
            Shown.Clear();
            Grid = Get<MoBan>("template");
            Grid.NewTable(columns.Select(c => c.ToString()).ToArray(), columns.Select(c => c.ToString()).ToArray());
        }

        // Mono's message box keeps its text in a field of its own.
        static string Text(Form f)
        {
            FieldInfo text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
            return text == null ? f.Text : (string)text.GetValue(f);
        }

        public T Get<T>(string field)
        {
            return (T)typeof(MainForm).GetField(field, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(Form);
        }

        public void Set(string field, object value)
        {
            typeof(MainForm).GetField(field, BindingFlags.NonPublic | BindingFlags.Instance).SetValue(Form, value);
        }

        public object Call(string method, params object[] args)
        {
            try
            {
                return typeof(MainForm).GetMethod(method, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance).Invoke(Form, args);
            }
            catch (TargetInvocationException e)
            {
                throw e.InnerException;
            }
        }

        /// <summary>A toolbar button's or menu item's click, as the designer wired it.</summary>
        public void Click(string item)
        {
            object o = Get<object>(item);
            if (o is ToolStripSplitButton split) split.PerformButtonClick();
            else if (o is ToolStripItem tool) tool.PerformClick();
        }

        public T Open<T>() where T : Form
        {
            return Application.OpenForms.OfType<T>().Single();
        }

        public static object Field(object o, string name)
        {
            return o.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance).GetValue(o);
        }

        public void Rows(params string[] cells)
        {
            foreach (string row in cells)
            {
                int r = Grid.Rows.Add();
                foreach (string c in row.Split(' ')) Grid[c.Split('=')[0], r].Value = c.Split('=')[1];
            }
        }

        public string Cell(int column, int row)
        {
            return string.Concat(Grid[column.ToString(), row].Value);
        }

        /// <summary>
        /// The program folder's path joined to ids: what the window wrote beside the folder.
        /// </summary>
        public static void Clean()
        {
            string start = Application.StartupPath;
            foreach (string p in System.IO.Directory.GetFileSystemEntries(System.IO.Path.GetDirectoryName(start), System.IO.Path.GetFileName(start) + "*"))
            {
                if (p == start || !char.IsDigit(p[start.Length])) continue;
                if (System.IO.Directory.Exists(p)) System.IO.Directory.Delete(p, true); else System.IO.File.Delete(p);
            }
        }

        public void Dispose()
        {
            timer.Dispose();
            foreach (Form f in Application.OpenForms.Cast<Form>().ToArray()) f.Dispose();
            Form.Dispose();
            Clean();
        }
    }
}
