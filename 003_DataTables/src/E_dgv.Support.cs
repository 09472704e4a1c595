using System;
using System.IO;
using System.Xml;

namespace DataTables
{
    public partial class E_dgv
    {
        /// <summary>
        /// The root element of an XML table file, or null when the file is not XML (a binary
        /// table written by E_Table.Save_E_Table).
        /// </summary>
        public static XmlElement XmlToNode(string path)
        {
            try
            {
                XmlDocument doc = new XmlDocument();
                doc.Load(path);
                return doc.DocumentElement;
            }
            catch (XmlException)
            {
                return null;
            }
        }

        /// <summary>
        /// Reads the binary table that stands beside path with the extension ext.
        /// </summary>
        public static object LoadBin_File(string path, string ext)
        {
            return E_Table.Read_E_Table(Path.ChangeExtension(path, ext), "");
        }

        /// <summary>
        /// MD5 of the UTF-8 bytes as upper-case hex, as FormsAuthentication gave it.
        /// </summary>
        static string Md5Hex(string str)
        {
            using (var md5 = System.Security.Cryptography.MD5.Create())
                return BitConverter.ToString(md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(str))).Replace("-", "");
        }
    }

    public partial class E_Table
    {
        /// <summary>
        /// The key text stored with a table; a table saved with it opens only with the same text.
        /// </summary>
        public static string GetKey(string sh)
        {
            return sh;
        }
    }

    public static class TextExtensions
    {
        public static double ToDouble(this string text) => double.TryParse(text, out double d) ? d : 0;

        public static bool ToBoolean(this string text) => bool.TryParse(text, out bool b) && b;

        public static string TryToString(this object value) => Convert.ToString(value);
    }
}
