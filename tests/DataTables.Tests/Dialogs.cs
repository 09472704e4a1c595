using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace DataTables.Tests
{
    // Answers the modal windows a job opens, the way a user would: a message box is read and
    // closed, a save dialog gets the file name typed and Save pressed, any other dialog (a print
    // dialog) is cancelled. Returns the texts of the message boxes shown.
    static class Dialogs
    {
        static IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));

        public static List<string> Answer(Action job, string saveAs = null)
        {
            var messages = new List<string>();
            var timer = new Timer { Interval = 200 };
            timer.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
                {
                    // Mono's message box keeps its text in this field
                    var text = f.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic);
                    if (text != null) messages.Add((string)text.GetValue(f));
                    var save = All(f).OfType<Button>().FirstOrDefault(b => b.Text == "Save");
                    if (save != null && saveAs != null)
                    {
                        All(f).OfType<ComboBox>().First(c => c.GetType() == typeof(ComboBox) && c.DropDownStyle == ComboBoxStyle.DropDown).Text = saveAs;
                        save.PerformClick();
                    }
                    else f.Close();
                }
            };
            timer.Start();
            try { job(); }
            finally { timer.Dispose(); }
            return messages;
        }

        public static T Field<T>(object o, string name) =>
            (T)o.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(o);
    }
}
