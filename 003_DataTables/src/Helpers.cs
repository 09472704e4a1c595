using System;
using System.Windows.Forms;

namespace DataTables
{
    /// <summary>
    /// Text tests used by the row-format code of E_dgv.
    /// </summary>
    public static class MyString
    {
        public static int Text_Length(string text) => text == null ? 0 : text.Length;

        /// <summary>True when text holds mark.</summary>
        public static bool YES(string text, string mark) => text != null && text.Contains(mark);
    }

    /// <summary>
    /// Shared state of the grids: while on_up is set, the sum commands do nothing.
    /// </summary>
    public static class Party
    {
        public static bool on_up;
    }

    public static class Mymethod
    {
        public static void MessageboxELTAVIA(string text)
        {
            MessageBox.Show(text, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }
    }
}

namespace DataTables
{
    /// <summary>
    /// The type table ExcelHelp builds once and keeps for every later cell.
    /// </summary>
    internal static class h
    {
        internal static System.Collections.Generic.Dictionary<string, int> bl;
    }
}

namespace DataTables
{
    /// <summary>
    /// Messages of the find-and-replace dialog.
    /// </summary>
    internal static class I18N_STRING
    {
        internal const string Chazhao = "请输入查找内容！";
        internal const string Tihuan = "请输入替换内容！";
    }
}
