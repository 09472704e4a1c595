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
        public DialogResult Reply = DialogResult.OK;

        public Window(params int[] columns)
        {
            timer = new Timer { Interval = 50 };
            timer.Tick += delegate
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToArray())
                {
                    Shown.Add(f.GetType().Name + ":" + Text(f));
                    f.DialogResult = f.GetType().Name == "MessageBoxForm" ? Reply : DialogResult.Cancel;
                }
            };
            timer.Start();
            Form = new MainForm();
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

        public string Cell(int column, int row)
        {
            return string.Concat(Grid[column.ToString(), row].Value);
        }

        public void Dispose()
        {
            timer.Dispose();
            Form.Dispose();
        }
    }
}
