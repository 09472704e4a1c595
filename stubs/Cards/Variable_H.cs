// Stand-in of the outside card library's Cards.Variable_H that 003_DataTables calls
// (E_dgv.XmlRead.cs): Name_H turns a stored cell text back into its plain name, here the text with
// its surrounding blanks and line breaks taken off.
namespace Cards
{
    public static class Variable_H
    {
        public static string Name_H(string text) => text?.Trim();
    }
}
