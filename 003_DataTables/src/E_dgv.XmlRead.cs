/*
 * Reads grid data stored either as a JSON array of string rows or, when XmlToNode gives no root
 * element, as a binary model loaded through LoadBin_File with ".model". JsonToTable turns such a
 * row list into a DataTable, taking the first row as the column names. XmlToArr and XmlToBianHao
 * read a file's Bianhao, and XmlToArr also builds an item count and a column-8 total. Both public
 * readers catch every exception, hand it to ShowXmlFormatError for a message box, and return
 * whatever they had filled in so far.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Runtime.CompilerServices;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using System.Xml;

namespace DataTables
{
    public partial class E_dgv : DataGridView
    {
        #region 把多行文本转换成表格
        /// <summary>
        /// 将Json格式的string转换表格
        /// </summary>
        /// <param name="json">string 数据</param>
        /// <param name="tableType">表格类型</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private DataTable JsonToTable(string json, string tableType)
        {
            DataTable table = new DataTable();
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            serializer.MaxJsonLength = int.MaxValue;
            List<string[]> rows = serializer.Deserialize<List<string[]>>(json);
            // Row 0 is the header, so fewer than two rows gives back a table with no columns and
            // no rows.
            if (rows.Count <= 1)
            {
                return table;
            }
            string[] header = rows[0];
            for (int p = 0; p < header.Length; p++)
            {
                // Column 1 is typed as byte[]; every other column defaults to string.
                if (p == 1)
                {
                    table.Columns.Add(header[p], typeof(byte[]));
                }
                else
                {
                    table.Columns.Add(header[p]);
                }
            }
            // Any table type other than exactly "FlowChart" fills every cell a row has; FlowChart
            // fills only a fixed set of columns.
            if (tableType != "FlowChart")
            {
                for (int r = 1; r < rows.Count; r++)
                {
                    string[] cells = rows[r];
                    DataRow row = table.NewRow();
                    // The loop follows the row's own length, so a shorter row leaves its later
                    // columns DBNull, while a row longer than the header throws because row[p] has
                    // no such column.
                    for (int p = 0; p < cells.Length; p++)
                    {
                        // Empty cells are skipped before decompression, so they stay DBNull
                        // instead of going to GZipDecompressString.
                        if (cells[p] == "")
                        {
                            continue;
                        }
                        // Cells 1, 11 and 12 are decompressed in place; 1 and 11 are then
                        // transformed further, and 12 is stored as the decompressed text.
                        if (p == 1 || p == 11 || p == 12)
                        {
                            cells[p] = GZipDecompressString(cells[p]);
                        }
                        if (p == 1)
                        {
                            // The decompressed text is parsed by ExRead and re-encoded by ExWrite
                            // before it is stored in the byte[]-typed column 1.
                            Ediagram.List_diagram diagram = Ediagram.List_diagram.ExRead(cells[p]);
                            row[p] = Ediagram.List_diagram.ExWrite(diagram);
                        }
                        else if (p == 11)
                        {
                            // Concatenating with "" turns Name_H's result into a string, and a
                            // null result becomes an empty string.
                            row[p] = string.Concat(Cards.Variable_H.Name_H(cells[p]), "");
                        }
                        else
                        {
                            row[p] = cells[p];
                        }
                    }
                    table.Rows.Add(row);
                }
            }
            else
            {
                for (int r = 1; r < rows.Count; r++)
                {
                    string[] cells = rows[r];
                    DataRow row = table.NewRow();
                    // Only columns 4 to 8 and 10 are copied, so every other column stays DBNull;
                    // each row and the header need at least 11 entries, or the indexing throws.
                    row[4] = cells[4];
                    row[5] = cells[5];
                    row[6] = cells[6];
                    row[7] = cells[7];
                    row[8] = cells[8];
                    row[10] = cells[10];
                    table.Rows.Add(row);
                }
            }
            return table;
        }
        #endregion
        #region 将XML文本转换为数组返回
        /// <summary>
        /// 将XML文本转换为数组返回
        /// </summary>
        /// <param name="path">文本路径</param>
        /// <returns></returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string[] XmlToArr(string path) 
        {
            // Slot 0 holds the Bianhao plus item count and slot 1 the column-8 total; both start
            // empty, so a failure or an empty table still returns two non-null strings.
            string[] e = new string[2];
            e[0] = "";
            e[1] = "";
            try
            {
                XmlElement documentElement = XmlToNode(path);
                // ProNumber stays 1, meaning no multiplier suffix, unless the element is present
                // and non-empty; non-numeric text throws into the catch below.
                int ProNumber = 1;
                if (documentElement != null)
                {
                    string text = "";
                    // Only direct children of the root are read, and if a name repeats, the last
                    // one wins.
                    foreach (XmlNode xmlnode in documentElement)
                    {
                        if (xmlnode.Name == "Table_String")
                        {
                            text = xmlnode.InnerText;
                        }
                        else if (xmlnode.Name == "Bianhao")
                        {
                            e[0] = xmlnode.InnerText;
                        }
                        else if (xmlnode.Name == "ProNumber" && xmlnode.InnerText != "")
                        {
                            ProNumber = Convert.ToInt32(xmlnode.InnerText);
                        }
                    }
                    if (text != "")
                    {
                        JavaScriptSerializer serializer = new JavaScriptSerializer();
                        serializer.MaxJsonLength = int.MaxValue;
                        List<string[]> rows = serializer.Deserialize<List<string[]>>(text);
                        if (rows.Count > 1)
                        {
                            float total = 0f;
                            for (int s = 1; s < rows.Count; s++)
                            {
                                string[] cells = rows[s];
                                // Rows with an empty column 4 or column 8 are left out of the
                                // total but still count toward the item number below.
                                if (cells[4] != "" && cells[8] != "")
                                {
                                    total += TextToNum(cells[8]);
                                }
                            }
                            // For example, Bianhao "A1", three data rows whose column-8 values
                            // TextToNum reads as 2, 3.5 and nothing, and ProNumber 2 give "A1，3项"
                            // and "5.5×2"; an empty Bianhao drops the separator, giving "3项".
                            e[0] = string.Concat(e[0], e[0] != "" ? "，" : "", rows.Count - 1, "项");
                            e[1] = string.Concat(Convert.ToDecimal(total), ProNumber != 1 ? string.Concat("×", ProNumber) : "");
                        }
                    }
                }
                else
                {
                    // Both readers take this route whenever XmlToNode returns null.
                    E_Table model = (E_Table)LoadBin_File(path, ".model");
                    e[0] = model.Bianhao;
                    if (model.Table != null)
                    {
                        int count = model.Table.Rows.Count;
                        if (count > 0)
                        {
                            float total = 0f;
                            // The model's table has no header row, so the loop starts at 0 and
                            // count itself is the item number.
                            for (int s = 0; s < count; s++)
                            {
                                DataRow row = model.Table.Rows[s];
                                if (row[4].ToString() != "" && row[8].ToString() != "")
                                {
                                    total += TextToNum(row[8].ToString());
                                }
                            }
                            e[0] = string.Concat(e[0], e[0] != "" ? "，" : "", count, "项");
                            e[1] = string.Concat(Convert.ToDecimal(total), model.Xiangtong != "0" ? string.Concat("×", ProNumber) : "");
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Whatever e already holds, such as a Bianhao read before the failure, is still
                // returned.
                ShowXmlFormatError(ex, path);
            }
            return e;
        }
        #endregion
        #region 获得XML文件编号
        /// <summary>
        /// 获得XML文件编号
        /// </summary>
        /// <param name="path">文本路径</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public string XmlToBianHao(string path) 
        {
            string bianhao = "";
            try
            {
                XmlElement root = XmlToNode(path);
                if (root != null)
                {
                    foreach (XmlNode node in root)
                    {
                        if (node.Name == "Bianhao")
                        {
                            bianhao = node.InnerText;
                            // This reader stops at the first Bianhao child, while XmlToArr keeps
                            // overwriting and ends with the last one.
                            break;
                        }
                    }
                }
                else
                {
                    E_Table model = (E_Table)LoadBin_File(path, ".model");
                    bianhao = model.Bianhao;
                }
            }
            catch (Exception ex)
            {
                ShowXmlFormatError(ex, path);
            }
            return bianhao;
        }
        #endregion

        #region 提醒用户Xml_Excel模板格式不正确
        /// <summary>
        /// 提醒用户Xml_Excel模板格式不正确
        /// </summary>
        /// <param name="ex">出错原因</param>
        /// <param name="path">文本路径</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void ShowXmlFormatError(Exception ex, string path)
        {
            if (ex is InvalidDataException || ex is XmlException)
            {
                // The name is taken after the last backslash, and its last four characters are
                // dropped before ".xml" is added back, so "C:\t\plan.xml" is shown as "plan.xml";
                // a name shorter than four characters makes Substring throw.
                string fileName = path.Substring(path.LastIndexOf('\\') + 1);
                fileName = fileName.Substring(0, fileName.Length - 4);
                Publics.stMessage.Messageboxmethod(string.Concat("Excel_Xml文本格式不正确，请检查", fileName, ".xml文件。也可能是导出Excel文件格式选择错误"), "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
            else
            {
                // Any other exception shows the full path and ex.ToString(), which includes the
                // exception type and stack trace.
                Publics.stMessage.Messageboxmethod(string.Concat(path, "：Excel_Xml文本格式不正确，请检查", ex.ToString()), "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }
        #endregion
    }
}
