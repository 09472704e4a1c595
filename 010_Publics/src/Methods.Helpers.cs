using System;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Reflection;
using System.Runtime.Serialization.Formatters.Binary;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Publics.FW1;

namespace Publics
{
    public partial class Methods
    {
        internal static bool IsStringDifferent(object first, object second)
        {
            // Both arguments must be strings or null, or the cast throws. Two nulls compare as
            // equal.
            return (string)first != (string)second;
        }
        internal static bool IsEqualString2(object first, object second)
        {
            // Instance Equals throws a NullReferenceException when the first argument is null.
            // StaticStringEquals below accepts null on either side.
            return ((string)first).Equals((string)second);
        }
        internal static bool StringContains(object text, object value)
        {
            return ((string)text).Contains((string)value);
        }
        internal static object SplitText(object text, object separators)
        {
            // Split with a char array keeps empty entries, so "a,,b" split on ',' yields three
            // parts, one of them empty.
            return ((string)text).Split((char[])separators);
        }
        internal static object GetMatchGroups(object match)
        {
            return ((Match)match).Groups;
        }
        internal static object GetGroupByName(object groups, object name)
        {
            // An unknown group name does not throw. It returns a group whose Success is false and
            // whose Value is empty.
            return ((GroupCollection)groups)[(string)name];
        }
        internal static int ParseInt2(object text)
        {
            // Throws a FormatException for text that is not a plain integer, such as "1.5", and an
            // OverflowException beyond the range of Int32.
            return int.Parse((string)text);
        }
        internal static int GetStringLength(object text)
        {
            return ((string)text).Length;
        }
        internal static object GetSubstring(object text, int start, int length)
        {
            return ((string)text).Substring(start, length);
        }
        internal static object MatchRegex(object regex, object text)
        {
            return ((Regex)regex).Match((string)text);
        }
        internal static object GetUtf8Encoding()
        {
            return Encoding.UTF8;
        }
        internal static object GetEncodedBytes(object encoding, object text)
        {
            return ((Encoding)encoding).GetBytes((string)text);
        }
        private static byte[] DecompressGzip(byte[] e)
        {
            using (GZipStream zipStream = new GZipStream(new MemoryStream(e), CompressionMode.Decompress))
            using (MemoryStream stream = new MemoryStream())
            {
                zipStream.CopyTo(stream);
                return stream.ToArray();
            }
        }

        public void BinarySerialize(string fileName, object obj)
        {
            using (FileStream fs = new FileStream(fileName, FileMode.Create))
                new BinaryFormatter().Serialize(fs, obj);
        }
        public object BinaryDeserialize(string fileName)
        {
            using (FileStream fs = new FileStream(fileName, FileMode.Open))
                return new BinaryFormatter().Deserialize(fs);
        }
        /// <summary>
        /// The grid's columns by name, its rows without the new-row line; empty cells stay DBNull.
        /// </summary>
        public DataTable DataGridViewToDataTable(DataGridView dgv)
        {
            DataTable dt = new DataTable();
            foreach (DataGridViewColumn column in dgv.Columns)
                dt.Columns.Add(column.Name);
            foreach (DataGridViewRow row in dgv.Rows)
            {
                if (row.IsNewRow)
                    continue;
                DataRow dr = dt.NewRow();
                for (int j = 0; j < dt.Columns.Count; j++)
                    dr[j] = row.Cells[j].Value ?? DBNull.Value;
                dt.Rows.Add(dr);
            }
            return dt;
        }
        /// <returns>the chosen path, or "" when the dialog is cancelled</returns>
        public string GetSaveFileName(string initialDirectory, string title, string filter, string fileName)
        {
            using (SaveFileDialog dialog = new SaveFileDialog())
            {
                dialog.InitialDirectory = initialDirectory;
                dialog.Title = title;
                dialog.Filter = filter;
                dialog.FileName = fileName;
                return dialog.ShowDialog() == DialogResult.OK ? dialog.FileName : "";
            }
        }
        /// <summary>
        /// Opens the first manual (.pdf) in the program's 备忘记录 folder.
        /// </summary>
        public void help()
        {
            string dir = Application.StartupPath + "\\备忘记录\\";
            if (!Directory.Exists(dir))
                return;
            foreach (string file in Directory.GetFiles(dir, "*.pdf"))
            {
                Process.Start(file);
                return;
            }
        }
        /// <summary>
        /// The settings linked to a category (the table shezhiguanlian loads), or null.
        /// </summary>
        public object lbszxr(string lbmc)
        {
            return GlobalSetup.has_szgl == null ? null : GlobalSetup.has_szgl[lbmc];
        }
        public string GetProductVersion()
        {
            return Application.ProductVersion;
        }
        public void logerror(Exception ex)
        {
            EssMethod.Bm(ex.ToString());
        }

        #region licence module and registration
        // The licence module travels as a resource of this assembly (stubs/Licence stands in for it).
        internal static object GetResourceObject()
        {
            using (Stream stream = typeof(Methods).Assembly.GetManifestResourceStream("Licence.dll"))
            using (MemoryStream bytes = new MemoryStream())
            {
                stream.CopyTo(bytes);
                return bytes.ToArray();
            }
        }
        internal static object LoadAssembly(object rawAssembly)
        {
            return Assembly.Load((byte[])rawAssembly);
        }
        internal static void InvokeEssCal(int state)
        {
            EssInfo.SetState(state);
        }
        // The machine code is the registration code that getInof takes from the licence module.
        public object GetMachineCode()
        {
            return EssInfo.sh;
        }
        public string neirong
        {
            get { return EssInfo.sh; }
        }
        public int GetRegState()
        {
            return EssInfo.state;
        }
        public void SaveRegCode(string code)
        {
            EssInfo.dm = code;
        }
        public string Encrypt(string text)
        {
            byte[] hash = MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(text));
            return BitConverter.ToString(hash).Replace("-", "");
        }
        #endregion

        #region web service
        internal static void SetHeaderValue(EJService service, EHeader header)
        {
            service.EHeaderValue = header;
        }
        internal static DateTime GetServiceTime(EJService service)
        {
            return service.sjksj();
        }
        internal static int InvokeServiceMethod(EJService service, string key, string mac, string ip, string address, string version)
        {
            return service.fwjl(key, mac, ip, address, version);
        }
        #endregion
    }
}
