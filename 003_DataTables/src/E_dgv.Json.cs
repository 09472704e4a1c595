/*
 * Loads a table record from an XML file, or converts grid contents to and from JSON.
 * XmlDeserializeTable copies each known child element of the root onto a new E_Table and passes
 * the "DgObj" text to JsonToTable. If XmlToNode returns null, it uses E_Table.Read_E_Table
 * instead. The two JSON methods use a JavaScriptSerializer with its length limit raised to
 * Int32.MaxValue. Both store a grid as a JSON array of string arrays, one array per row.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using System.Web.Script.Serialization;

namespace DataTables
{
    public partial class E_dgv : DataGridView
    {
        /// <summary>
        /// 从Xml文件读取表格数据
        /// </summary>
        /// <param name="path">文件路径</param>
        /// <param name="leixing">类型</param>
        /// <returns></returns>
        public E_Table XmlDeserializeTable(string path, string leixing)
        {
            // Resets the shared static E_Table.V1 before the new table is built.
            E_Table.V1 = 0;
            E_Table dy = new E_Table();
            try
            {
                // A null result is not an error here; it sends the read to the fallback further
                // down.
                System.Xml.XmlElement Root = Root = XmlToNode(path);

                if (Root != null)
                {
                    // Each child element is matched by exact name, and names it does not match are
                    // skipped. "PID_TID" is the one name written to the static TableSetup rather
                    // than to dy.
                    foreach (XmlNode xn1 in Root)
                    {
                        // Elements with empty text are skipped, so the matching field keeps the
                        // value from new E_Table().
                        if (xn1.InnerText == "") continue;
                        // Integer fields are read as doubles and then cast, so any fraction is
                        // dropped.
                        if (xn1.Name == "Line_Code") dy.Lb_xlcdqz = (int)xn1.InnerText.ToDouble();
                        else if (xn1.Name == "DgObj") dy.Table = JsonToTable(xn1.InnerText, leixing);
                        else if (xn1.Name == "Line_Type") dy.Dengji = xn1.InnerText;
                        else if (xn1.Name == "Line_Depth") dy.Qiangdu = xn1.InnerText;
                        else if (xn1.Name == "CstmDesc") dy.Llzl = xn1.InnerText;
                        else if (xn1.Name == "Upload") dy.Yishangchuan = xn1.InnerText.ToBoolean();
                        else if (xn1.Name == "Mark_Type") dy.Fmbz = xn1.InnerText;
                        else if (xn1.Name == "Uid") dy.Uid = xn1.InnerText;
                        else if (xn1.Name == "Print") dy.Yidayin = xn1.InnerText;
                        else if (xn1.Name == "Locks") dy.Locks = xn1.InnerText.ToBoolean();
                        else if (xn1.Name == "Synchronisation") dy.Xiangtong = xn1.InnerText;
                        else if (xn1.Name == "BH") dy.Bianhao = xn1.InnerText;
                        else if (xn1.Name == "Text_Coordinate") dy.TX = xn1.InnerText;
                        else if (xn1.Name == "ConductYear") dy.Gujin = xn1.InnerText;
                        else if (xn1.Name == "Extension") dy.Yanshenlv = xn1.InnerText;
                        else if (xn1.Name == "Shouhang") dy.Shouhang = (int)xn1.InnerText.ToDouble();
                        else if (xn1.Name == "Biaoming") dy.Biaoming = xn1.InnerText;
                        else if (xn1.Name == "PID_TID") TableSetup.PID_TID = xn1.InnerText;
                        else if (xn1.Name == "Lb_cddw") dy.Lb_cddw = xn1.InnerText;
                        else if (xn1.Name == "Lb_jtcdqz") dy.Lb_jtcdqz = (int)xn1.InnerText.ToDouble();
                        else if (xn1.Name == "Maogu") dy.Maogu = xn1.InnerText;
                    }
                }
                else
                {
                    // Falls back to E_Table's own reader when the file gives no root element.
                    dy = E_Table.Read_E_Table(path, "");
                }
            }
            catch (Exception ex)
            {
                // Errors are only shown to the user. The caller still gets dy with whatever fields
                // were set before the failure.
                MessageBox.Show(ex.ToString(), "数据读取错误！", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            return dy;
        }

        /// <summary>
        /// 将DataGridView导出到Json中
        /// </summary>
        /// <param name="dgv"></param>
        /// <returns></returns>
        public static String DataGridViewToJson(DataGridView dgv)
        {
            JavaScriptSerializer javaScriptSerializer = new JavaScriptSerializer();
            javaScriptSerializer.MaxJsonLength = Int32.MaxValue;

            List<String[]> list = new List<String[]>();

            int columnCount = dgv.Columns.Count;

            // Stops one short of Rows.Count, so the final row is not exported; with 4 rows, rows 0
            // to 2 are written.
            for (int i = 0; i < dgv.Rows.Count - 1; i++)
            {
                String[] valueArray = new String[columnCount];
                for (int j = 0; j < columnCount; j++)
                {
                    // Convert.ToString turns a null cell into an empty string, so each array keeps
                    // one entry per column.
                    valueArray[j] = Convert.ToString(dgv[j, i].Value);
                }
                list.Add(valueArray);
            }

            // Output looks like [["a","b"],["c","d"]], which is the format JsonToDataGridView
            // reads back.
            return javaScriptSerializer.Serialize(list);
        }

        //导入DataGridView
        public void JsonToDataGridView(DataGridView dgv, String json)
        {
            JavaScriptSerializer javaScriptSerializer = new JavaScriptSerializer();
            javaScriptSerializer.MaxJsonLength = Int32.MaxValue;

            List<String[]> list = javaScriptSerializer.Deserialize<List<String[]>>(json);
            // An empty list fills nothing.
            if (list.Count < 1) return;

            // The first record sets the width, capped by this grid's columns; 5 values and 3
            // columns copy 3.
            int cols = Math.Min(list[0].Length, this.ColumnCount);
            for (int i = 0; i < list.Count; i++)
            {
                // Rows are appended to this control, and cells are addressed by i, so values line
                // up only if the grid starts with no rows.
                this.Rows.Add();
                for (int j = 0; j < cols; j++)
                {
                    this[j, i].Value = list[i][j];
                }
            }
        }

    }
}
