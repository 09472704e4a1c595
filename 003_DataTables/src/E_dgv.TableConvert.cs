/*
 * Reshapes table data and encodes strings. TableToYHZH copies four named columns row by row.
 * TableToTJSJ scales wage and amount values by a multiplier parsed from text. dgvToDataTable
 * gathers the filled grid rows into a contract table. mdw hashes a string with MD5, and
 * GZipCompressString compresses a string to Base64 through Compress. The two table builders read
 * TableSetup.Tjstsl and may replace a remark with the text of an Ediagram.List_diagram built from
 * the 车架号 value.
 */
using System;
using System.Data;
using System.Drawing.Drawing2D;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using System.Web.Security;
using System.Windows.Forms;

namespace DataTables
{
    public partial class E_dgv : DataGridView
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public System.Data.DataTable TableToYHZH(System.Data.DataTable Table)
        {
            System.Data.DataTable dataTable = new System.Data.DataTable();
            dataTable.Columns.Add("合同号/设备号", typeof(string));
            dataTable.Columns.Add("签约人/供货负责人", typeof(string));
            dataTable.Columns.Add("合同金额", typeof(string));
            dataTable.Columns.Add("付款金额", typeof(string));
            // Every source row must have all four named columns, or the DataRow indexer throws; an
            // empty source gives an empty table with the columns.
            for (int i = 0; i < Table.Rows.Count; i++)
            {
                DataRow dataRow = dataTable.NewRow();
                dataRow["合同号/设备号"] = Table.Rows[i]["合同号/设备号"];
                dataRow["签约人/供货负责人"] = Table.Rows[i]["签约人/供货负责人"];
                dataRow["合同金额"] = Table.Rows[i]["合同金额"];
                dataRow["付款金额"] = Table.Rows[i]["付款金额"];
                dataTable.Rows.Add(dataRow);
            }
            return dataTable;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public System.Data.DataTable TableToTJSJ(System.Data.DataTable Table, string Contractotal, string szyesno)
        {
            System.Data.DataTable dataTable = new System.Data.DataTable();
            try
            {
                // TextToInt gives 0 for empty text, and zero is raised to 1 so that scaling never
                // blanks the values. With szyesno "3", a wage of "2000元" becomes 6000.
                int multiplier = TextToInt(szyesno);
                if (multiplier == 0)
                {
                    multiplier = 1;
                }
                dataTable.Columns.Add("员工姓名", typeof(string));
                dataTable.Columns.Add("应发工资", typeof(int));
                dataTable.Columns.Add("车验金额/台数", typeof(double));
                dataTable.Columns.Add("备注", typeof(string));
                int num = 0;
                while (num < Table.Rows.Count)
                {
                    DataRow dataRow = dataTable.NewRow();
                    dataRow["员工姓名"] = Table.Rows[num]["员工姓名"];
                    dataRow["应发工资"] = TextToInt(Convert.ToString(Table.Rows[num]["应发工资"])) * multiplier;
                    dataRow["车验金额/台数"] = TextToNum(Convert.ToString(Table.Rows[num]["车验金额/台数"])) * multiplier;
                    // With Tjstsl set, the 备注 column, at index 3, takes the List_diagram text in
                    // place of the source remark.
                    if (!TableSetup.Tjstsl)
                    {
                        dataRow["备注"] = Table.Rows[num]["备注"];
                    }
                    else
                    {
                        Ediagram.List_diagram list_diagram = new Ediagram.List_diagram(Table.Rows[num]["车架号"]);
                        dataRow[3] = list_diagram.ToString();
                    }
                    dataTable.Rows.Add(dataRow);
                    num++;
                }
                // An empty Contractotal appends one extra row with only the multiplier in the
                // amount column; its other fields stay DBNull.
                if (Contractotal.Equals(""))
                {
                    dataTable.Rows.Add(new object[0]);
                    dataTable.Rows[dataTable.Rows.Count - 1]["车验金额/台数"] = multiplier;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "错误", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
            return dataTable;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public System.Data.DataTable dgvToDataTable(DataGridView dgv, int ydot)
        {
            System.Data.DataTable dataTable = new System.Data.DataTable();
            dataTable.Columns.Add("合同编号", typeof(string));
            dataTable.Columns.Add("销售价", typeof(double));
            dataTable.Columns.Add("台数", typeof(double));
            dataTable.Columns.Add("备注", typeof(string));
            if (ydot == 2)
            {
                dataTable.Columns.Add("车辆类型", typeof(string));
            }
            // The grid's last row is never read. Convert.ToString turns a null cell into "", so
            // rows with an empty contract number or count are skipped.
            for (int j = 0; j < dgv.Rows.Count - 1; j++)
            {
                if (Convert.ToString(dgv["合同编号", j].Value) == "" || Convert.ToString(dgv["台数", j].Value) == "")
                {
                    continue;
                }
                DataRow dataRow = dataTable.NewRow();
                dataRow["合同编号"] = dgv["合同编号", j].Value;
                dataRow["台数"] = dgv["台数", j].Value;
                // An empty sale price is stored as 0 rather than left blank.
                dataRow["销售价"] = (Convert.ToString(dgv["销售价", j].Value) != "") ? dgv["销售价", j].Value : 0;
                dataRow["备注"] = dgv["备注", j].Value;
                // With ydot 2 the List_diagram text fills the extra 车辆类型 column and the remark is
                // kept. Otherwise Tjstsl decides whether it overwrites the remark.
                if (ydot == 2)
                {
                    Ediagram.List_diagram list_diagram = new Ediagram.List_diagram(dgv["车架号", j].Value);
                    dataRow["车辆类型"] = list_diagram.ToString();
                }
                else if (TableSetup.Tjstsl)
                {
                    Ediagram.List_diagram list_diagram = new Ediagram.List_diagram(dgv["车架号", j].Value);
                    dataRow["备注"] = list_diagram.ToString();
                }
                dataTable.Rows.Add(dataRow);
            }
            return dataTable;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string mdw(string str, int code)
        {
            string result;
            if (code == 16)
            {
                // Takes 16 of the 32 lower-case hex digits, starting at index 8, so digits 8 to 23
                // are kept.
                result = Md5Hex(str).ToLower().Substring(8, 16);
            }
            else if (code == 32)
            {
                result = Md5Hex(str).ToLower();
            }
            else
            {
                // Any code other than 16 or 32 gives an empty string.
                result = "";
            }
            return result;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string GZipCompressString(string rawString)
        {
            string result;
            if (string.IsNullOrEmpty(rawString) || rawString.Length == 0)
            {
                result = "";
            }
            else
            {
                // Encoding.Unicode is UTF-16 little-endian with two bytes per character, so the
                // decompressing side must decode with the same encoding.
                byte[] array = Encoding.Unicode.GetBytes(rawString.ToString());
                array = Compress(array);
                result = Convert.ToBase64String(array);
            }
            return result;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static byte[] Compress(object data)
        {
            System.IO.MemoryStream memoryStream = new System.IO.MemoryStream();
            // leaveOpen true keeps memoryStream open after the GZip stream closes, so ToArray can
            // still read it.
            System.IO.Compression.GZipStream gzipStream = new System.IO.Compression.GZipStream(memoryStream, System.IO.Compression.CompressionMode.Compress, true);
            gzipStream.Write((byte[])data, 0, ((Array)data).Length);
            // Closing writes the last compressed block and the GZip footer. Calling ToArray before
            // it would give an incomplete stream.
            gzipStream.Close();
            return memoryStream.ToArray();
        }
    }
}
