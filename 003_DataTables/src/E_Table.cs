/*
 * Holds one record's header fields and row data, and moves them to and from a binary file through
 * EStream. Save_E_Table writes a format byte of 3, then the header fields in a fixed order, then a
 * row count and every cell column by column. It takes the cells from a DataGridView when one is
 * given and otherwise from the Table field. Read_E_Table reads the same order back, using older
 * text readers when the format byte is 2 or less, and hands the cells to Read_Table_3, which fills
 * a table built by CreateDataTable. The str argument can stop a read early or skip columns.
 */
using System;
using System.Linq;
using System.Data;
using System.Windows.Forms;
using Publics;
using Ediagram;
using Cards;
using Earth.IO;
using NPOI.HSSF.Util;
using NPOI.HSSF.UserModel;
using System.Web;
using System.Resources;
using System.Windows.Forms.Layout;
using nqpOtXOo470rCyblmb;
using Earth;
using DataTables;
using System.Text.RegularExpressions;

namespace DataTables
{
    public partial class E_Table
    {
        /// <summary>
        /// Format byte of the most recently read file, shared by all instances. Read_E_Table sets
        /// it and Read_Table_3 branches on it, so the header must be read before the rows.
        /// </summary>
        public static int V1 = 0;

        public string V;
        //唯一id
        public string Uid;
        //表名
        public string Biaoming;
        //工程编号
        public string Bianhao;
        //绑定父节点ID
        public string PID_TID;
        //相同的表？
        public string Xiangtong;
        //该表是否已打印过
        public string Yidayin;
        //是否已上传
        public bool Yishangchuan;
        public bool Locks;
        public int Shouhang;
        public string Lb_cddw;
        public int Lb_jtcdqz;
        public int Lb_xlcdqz;
        public string Dengji;
        public string Qiangdu;
        public string Maogu;
        public string Gujin;
        public string Yanshenlv;
        public string Fmbz;
        //日期
        public string Rq;
        public string Llzl;
        public string BH;
        //土性
        public string TX;

        /// <summary>
        /// Row data loaded by Read_Table_3. Save_E_Table writes it only when no grid is passed.
        /// </summary>
        public System.Data.DataTable Table;

        /// <summary>
        /// Gives every text field a non-null starting value so a freshly built table can be saved
        /// as is. Lb_jtcdqz and Lb_xlcdqz start at 10.
        /// </summary>
        public E_Table()
        {
            V = "";
            Uid = "";
            Biaoming = "";
            Bianhao = "";
            PID_TID = "";
            Xiangtong = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81672);
            Yidayin = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81678);
            Yishangchuan = false;
            Locks = false;
            Shouhang = 0;
            Lb_cddw = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81684);
            Lb_jtcdqz = 10;
            Lb_xlcdqz = 10;
            Dengji = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81692);
            Qiangdu = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81698);
            Maogu = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81708);
            Gujin = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81734);
            Yanshenlv = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81742);
            Fmbz = "";
            Rq = "";
            Llzl = "";
            BH = "";
            TX = "";
            X8hJMVjlruswFuLFAcb(this);
        }

        //保存表格
        public static bool Save_E_Table(string path, DataGridView dgv, E_Table table, string str)
        {
            bool success;
            try
            {
                EStream stream = new EStream();

                // Format marker. Read_E_Table treats values of 2 or less as the older layout, so
                // files written here take its ReadText and ReadText2 paths.
                stream.WriteByte(3);
                // Each field must be written with the method the reader uses for it (WriteText
                // with ReadText, WriteText2 with ReadText2) and in the same order, or every later
                // field is misread.
                stream.WriteText(table.V);
                stream.WriteText(table.Uid);
                // Optional extra entry between Uid and Biaoming. When str is empty nothing is
                // written here, so the positions of all later fields depend on whether it was
                // present.
                if (str != "")
                {
                    stream.WriteText(str);
                }
                stream.WriteText(table.Biaoming);
                stream.WriteText(table.Bianhao);
                stream.WriteText(table.PID_TID);
                stream.WriteText2(table.Xiangtong);
                stream.WriteText2(table.Yidayin);
                stream.WriteBool(table.Yishangchuan);
                stream.WriteBool(table.Locks);
                stream.WriteInt32(table.Shouhang);
                stream.WriteText2(table.Lb_cddw);
                stream.WriteInt32(table.Lb_jtcdqz);
                stream.WriteInt32(table.Lb_xlcdqz);
                stream.WriteText2(table.Dengji);
                stream.WriteText2(table.Qiangdu);
                stream.WriteText2(table.Maogu);
                stream.WriteText2(table.Gujin);
                stream.WriteText2(table.Yanshenlv);
                stream.WriteText2(table.Fmbz);
                stream.WriteText2(table.Rq);
                stream.WriteText2(table.Llzl);
                stream.WriteText(table.BH);
                stream.WriteText2(table.TX);

                // The grid takes precedence over Table. When both are null no row count is written
                // and the file ends after TX.
                if (dgv != null)
                {
                    Save_Table(dgv, ref stream);
                }
                else if (table.Table != null)
                {
                    Save_newTable(table.Table, ref stream);
                }

                stream.SaveFile(path);

                // success is set only after the file has been written. Any exception from writing
                // propagates to the caller instead of producing false.
                success = true;
            }
            catch
            {
                throw;
            }

            return success;
        }
        //写Dgv
        private static void Save_Table(DataGridView dgv, ref EStream stream)
        {
            // The last grid row is not counted: a grid with RowCount 4 stores 3 rows. A grid with
            // one row or none stores a count of 0 and no cells.
            int hangshu = dgv.RowCount - 1;
            stream.WriteInt32(hangshu);
            if (hangshu <= 0)
            {
                return;
            }

            // Cells go out column by column: all rows of column 0, then all rows of column 1, and
            // so on. For example, 3 rows in 13 columns give 39 entries after the count. The column
            // index alone picks the encoding, and it must match Read_Table_3.
            for (int j = 0; j < dgv.ColumnCount; j++)
            {
                if (j == 2 || j == 3 || j == 7)
                {
                    for (int i = 0; i < hangshu; i++)
                    {
                        // Text with no match for GetInt's pattern is stored as 0.
                        stream.WriteInt32(GetInt(string.Concat(dgv[j, i].Value)));
                    }
                }
                else if (j == 8)
                {
                    for (int i = 0; i < hangshu; i++)
                    {
                        stream.WriteFloat(GetFloat(string.Concat(dgv[j, i].Value)));
                    }
                }
                else if (j == 1 || j == 11)
                {
                    for (int i = 0; i < hangshu; i++)
                    {
                        // Anything that is not a byte array, including an empty cell, is written
                        // as a null array.
                        if (dgv[j, i].Value is byte[])
                        {
                            stream.WriteByteArray((byte[])dgv[j, i].Value);
                        }
                        else
                        {
                            stream.WriteByteArray(null);
                        }
                    }
                }
                else if (j == 12)
                {
                    for (int i = 0; i < hangshu; i++)
                    {
                        string s = string.Concat(dgv[j, i].Value);
                        // Text of up to 30 characters is written unchanged. Longer text is
                        // replaced by the result of E_dgv.GZipCompressString, so a 31-character
                        // value is stored compressed.
                        if (s.Length <= 30)
                        {
                            stream.WriteText2(s);
                        }
                        else
                        {
                            stream.WriteText2(E_dgv.GZipCompressString(s));
                        }
                    }
                }
                else
                {
                    for (int i = 0; i < hangshu; i++)
                    {
                        stream.WriteText2(string.Concat(dgv[j, i].Value));
                    }
                }
            }
        }

        //写新表
        private static void Save_newTable(System.Data.DataTable table_t, ref EStream stream)
        {
            // Unlike the grid path, every DataTable row is counted. Column 12 has no branch of its
            // own here, so it is written as plain text without compression.
            int hangshu = table_t.Rows.Count;
            stream.WriteInt32(hangshu);
            if (hangshu <= 0)
            {
                return;
            }

            for (int j = 0; j < table_t.Columns.Count; j++)
            {
                if (j == 2 || j == 3 || j == 7)
                {
                    for (int i = 0; i < hangshu; i++)
                    {
                        stream.WriteInt32(GetInt(string.Concat(table_t.Rows[i][j])));
                    }
                }
                else if (j == 8)
                {
                    for (int i = 0; i < hangshu; i++)
                    {
                        stream.WriteFloat(GetFloat(string.Concat(table_t.Rows[i][j])));
                    }
                }
                else if (j == 1 || j == 11)
                {
                    for (int i = 0; i < hangshu; i++)
                    {
                        object obj = table_t.Rows[i][j];
                        if (obj is byte[])
                        {
                            stream.WriteByteArray((byte[])obj);
                        }
                        else
                        {
                            stream.WriteByteArray(null);
                        }
                    }
                }
                else
                {
                    for (int i = 0; i < hangshu; i++)
                    {
                        stream.WriteText2(string.Concat(table_t.Rows[i][j]));
                    }
                }
            }
        }
        //读
        public static E_Table Read_E_Table(string path, string str)
        {
            // Starts from the constructor defaults, so any field the read stops before keeps its
            // default value.
            E_Table table2 = new E_Table();
            try
            {
                EStream stream = (EStream)EStream.OpenFile(path);

                // Stored in the shared V1 so Read_Table_3 can pick the matching layout later in
                // this same call.
                V1 = stream.ReadByte();

                // Files with a format byte of 2 or less use ReadTextJ for V, Uid, Biaoming,
                // Bianhao, PID_TID and BH. Newer files use ReadText for these fields.
                if (V1 <= 2)
                {
                    table2.V = (string)stream.ReadTextJ();
                }
                else
                {
                    table2.V = (string)stream.ReadText();
                }

                if (V1 <= 2)
                {
                    table2.Uid = (string)stream.ReadTextJ();
                }
                else
                {
                    table2.Uid = (string)stream.ReadText();
                }

                if (V1 <= 2)
                {
                    table2.Biaoming = (string)stream.ReadTextJ();
                }
                else
                {
                    table2.Biaoming = (string)stream.ReadText();
                }

                string[] t;
                // The separator used to split Biaoming depends on str. It is a backslash unless
                // str equals the comparison string, in which case it is the '》' character.
                if (str != nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81130))
                {
                    t = table2.Biaoming.Split(new char[] { '\\' });
                }
                else
                {
                    t = table2.Biaoming.Split(new char[] { '》' });
                }

                // A name with fewer than three parts rejects the file. Up to 10 characters
                // starting at index 5 go to TableSetup.wtlb and into a message, and null is
                // returned. For a 12-character name that is Substring(5, 7); a name of 5
                // characters or fewer is used whole.
                if (t.Length < 3)
                {
                    TableSetup.wtlb = table2.Biaoming.Length > 5 ? table2.Biaoming.Substring(5, Math.Min(10, table2.Biaoming.Length - 5)) : table2.Biaoming;
                    MessageBox.Show(string.Concat(TableSetup.wtlb, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81140)));
                    return null;
                }

                if (V1 <= 2)
                {
                    table2.Bianhao = (string)stream.ReadTextJ();
                }
                else
                {
                    table2.Bianhao = (string)stream.ReadText();
                }

                if (V1 <= 2)
                {
                    table2.PID_TID = (string)stream.ReadTextJ();
                }
                else
                {
                    table2.PID_TID = (string)stream.ReadText();
                }

                // With this str the read stops after the identifying fields. The returned table
                // keeps its default values for the remaining fields, and its Table is null.
                if (str == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81182))
                {
                    return table2;
                }

                // These fields are read with no version branch, in exactly the order Save_E_Table
                // writes them.
                table2.Xiangtong = (string)stream.ReadText2();
                table2.Yidayin = (string)stream.ReadText2();
                table2.Yishangchuan = stream.ReadBool();
                table2.Locks = stream.ReadBool();
                table2.Shouhang = stream.ReadInt32();
                table2.Lb_cddw = (string)stream.ReadText2();
                table2.Lb_jtcdqz = stream.ReadInt32();
                table2.Lb_xlcdqz = stream.ReadInt32();
                table2.Dengji = (string)stream.ReadText2();
                table2.Qiangdu = (string)stream.ReadText2();
                table2.Maogu = (string)stream.ReadText2();
                table2.Gujin = (string)stream.ReadText2();
                table2.Yanshenlv = (string)stream.ReadText2();
                table2.Fmbz = (string)stream.ReadText2();
                table2.Rq = (string)stream.ReadText2();
                table2.Llzl = (string)stream.ReadText2();

                if (V1 <= 2)
                {
                    table2.BH = (string)stream.ReadTextJ();
                }
                else
                {
                    table2.BH = (string)stream.ReadText();
                }

                table2.TX = (string)stream.ReadText2();

                // For this str the header is returned without any row data.
                if (str != nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81194))
                {
                    Read_Table_3(ref table2, stream, str);
                }
            }
            catch (System.Exception)
            {
                throw;
            }
            // Returned with Table filled, or with Table still null when the file held no rows or
            // the rows were skipped.
            return table2;
        }
        //读表格
        private static void Read_Table_3(ref E_Table e, EStream stream, string str)
        {
            // A count of 0 or less leaves Table null, matching a save that wrote no rows.
            int hangshu = stream.ReadInt32();
            if (hangshu <= 0)
            {
                return;
            }

            // All rows are created first with every cell empty, because data arrives column by
            // column and each column loop fills every row by index.
            e.Table = CreateDataTable();
            for (int i = 0; i < hangshu; i++)
            {
                e.Table.Rows.Add(new object[0]);
            }

            for (int j = 0; j < e.Table.Columns.Count; j++)
            {
                // read is false only when str equals the comparison string and the column is 1 or
                // past 10. Column 1 is then skipped, and reading stops before columns 11 and 12,
                // which stay empty.
                bool read = str != nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81206) || (j != 1 && j <= 10);
                if (!read)
                {
                    if (j > 10)
                    {
                        return;
                    }
                    for (int i = 0; i < hangshu; i++)
                    {
                        // The skip treats each entry as an Int32 length followed by that many
                        // bytes. A length of 0 or less moves the position by nothing.
                        int length = stream.ReadInt32();
                        if (length > 0)
                        {
                            stream.Position = stream.Position + length;
                        }
                    }
                }
                else if (j == 2 || j == 3 || j == 7)
                {
                    for (int i = 0; i < hangshu; i++)
                    {
                        e.Table.Rows[i][j] = stream.ReadInt32();
                    }
                }
                else if (j == 8)
                {
                    for (int i = 0; i < hangshu; i++)
                    {
                        e.Table.Rows[i][j] = stream.ReadFloat();
                    }
                }
                else if (j == 1 || j == 11)
                {
                    // Format bytes of 1 or less stored these columns as text. Column 1 is parsed
                    // by List_diagram.ExRead and stored as what ExWrite returns. Column 11 goes
                    // through RowProp.XmlDeserializeRowProp and then Write_RowProp. Later formats
                    // read the arrays directly.
                    if (V1 <= 1)
                    {
                        if (j == 1)
                        {
                            for (int i = 0; i < hangshu; i++)
                            {
                                string text = (string)stream.ReadText2();
                                List_diagram diagram = (List_diagram)List_diagram.ExRead(text);
                                e.Table.Rows[i][j] = List_diagram.ExWrite(diagram);
                            }
                        }
                        else
                        {
                            for (int i = 0; i < hangshu; i++)
                            {
                                object obj = stream.ReadText2();
                                // A value that is not a string is stored unchanged.
                                if (obj is string)
                                {
                                    e.Table.Rows[i][j] = RowProp.Write_RowProp(RowProp.XmlDeserializeRowProp((string)obj), "");
                                }
                                else
                                {
                                    e.Table.Rows[i][j] = obj;
                                }
                            }
                        }
                    }
                    else
                    {
                        for (int i = 0; i < hangshu; i++)
                        {
                            e.Table.Rows[i][j] = stream.ReadByteArray();
                        }
                    }
                }
                else
                {
                    for (int i = 0; i < hangshu; i++)
                    {
                        e.Table.Rows[i][j] = stream.ReadText2();
                    }
                }
            }
        }
        //创建新表
        public static System.Data.DataTable CreateDataTable()
        {
            // Column layout shared by both writers and the reader: 13 columns addressed by index.
            // Columns 1 and 11 hold byte arrays, and the rest use the DataColumn default type of
            // string.
            System.Data.DataTable table = new System.Data.DataTable();
            string[] columnNames = new string[13];
            columnNames[0] = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81214);
            columnNames[1] = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81250);
            columnNames[2] = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81280);
            columnNames[3] = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81298);
            columnNames[4] = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81312);
            columnNames[5] = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81340);
            columnNames[6] = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81372);
            columnNames[7] = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81402);
            columnNames[8] = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81426);
            columnNames[9] = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81450);
            columnNames[10] = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81466);
            columnNames[11] = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81498);
            columnNames[12] = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81524);

            // Columns are added in array order, so the index each writer and the reader branch on
            // is the position in this array.
            for (int i = 0; i < columnNames.Length; i++)
            {
                if (i == 1 || i == 11)
                {
                    table.Columns.Add(columnNames[i], typeof(byte[]));
                }
                else
                {
                    table.Columns.Add(columnNames[i]);
                }
            }
            return table;
        }
        //字符串中获取int值
        private static int GetInt(string obj)
        {
            int num = 0;
            // Returns 0 for null, empty or non-matching text. Otherwise the first regex match is
            // parsed; int.Parse throws if that text is outside the Int32 range, and the exception
            // fails the whole save.
            if (obj != null && obj != "" && Regex.IsMatch(obj, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81548)))
            {
                Match match = Regex.Match(obj, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81568));
                num = int.Parse(match.Value);
            }
            return num;
        }
        //字符串中获取float值
        private static float GetFloat(string obj)
        {
            float num2 = 0f;
            // Returns 0 for null, empty or non-matching text. Otherwise the first match of the
            // second pattern is parsed.
            if (obj != null && obj != "" && Regex.IsMatch(obj, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81588)))
            {
                Match match = Regex.Match(obj, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(81630));
                // float.Parse uses the current culture, so the decimal separator it accepts
                // follows the machine's settings.
                num2 = float.Parse(match.Value);
            }
            return num2;
        }
    }

}
