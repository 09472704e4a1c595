using System.Diagnostics;
using System.Windows.Forms;

namespace Publics
{
    // Small helpers that 003_DataTables calls under these names.
    public static class Safe
    {
        /// <summary>
        /// The text as an int, 0 when it is not one.
        /// </summary>
        public static int ToInt(string text)
        {
            int value;
            return int.TryParse(text, out value) ? value : 0;
        }
    }

    public static class stMessage
    {
        public static DialogResult Messageboxmethod(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            return MessageBox.Show(text, caption, buttons, icon);
        }
    }

    public static class EssMethod
    {
        /// <summary>
        /// Logs an error text.
        /// </summary>
        public static void Bm(string text)
        {
            Trace.WriteLine(text);
        }
    }
}
