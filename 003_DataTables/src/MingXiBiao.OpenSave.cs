/*
 * Loads and saves a rebar detail table kept as an XML file (named by Data.MingXiBiaoXml) inside a
 * folder. OpenTable deserializes that file, copies its settings into the static TableSetup fields
 * and the form's controls, fills the grid row by row, and then refreshes the backup copy 1.xml.
 * SaveTableData goes the other way: it copies TableSetup values and control states into an E_Table
 * and, only when bc_bf is "" or "dk", writes it to temp.xml before moving it over the main file.
 * The two share TableSetup.Uid: opening clears it and then takes the loaded table's key, and
 * saving generates one only when it is still empty.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.Serialization;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using System.IO;
using Publics;

namespace DataTables
{
    ///
    /// 显示钢筋的单元格表格
    /// 
    public partial class MingXiBiao : E_dgv
    {
        /// 
        /// 打开表格
        /// 
        /// 表格显示控件
        /// 路径
        ///  "锚杆":读数据分析;"汇总":读明细表;
        /// 
        public E_Table OpenTable(DataGridView dgv, string path,string leixing)
        {
            E_Table table = null;
            // Uid is cleared before the existence check, so a folder with no detail file leaves it
            // empty, and the next save creates a fresh key.
            TableSetup.Uid = "";
            if (!File.Exists(path + "//" + Data.MingXiBiaoXml))
                return table;

            try
            {
                try
                {
                    table = (E_Table)XmlDeserializeTable(path + "//" + Data.MingXiBiaoXml, leixing);
                }
                catch (Exception ex)
                {
                    if (ex is InvalidDataException || ex is System.Xml.XmlException)
                        MessageBox.Show("打开失败,文件类型和路径错误!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    else
                        MessageBox.Show(Common_ExceptionMessage.GetMessage(ex), "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            catch (Exception ex)
            {
                if (ex is SerializationException && File.Exists(path + "//1.xml"))
                {
                    // The backup is restored only if the user answers Yes and it deserializes to a
                    // non-null table; the main file is then replaced by a copy of 1.xml.
                    if (MessageBox.Show("文件已损坏,是否使用备份文件恢复?", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information) == DialogResult.Yes)
                    {
                        table = (E_Table)XmlDeserializeTable(path + "//1.xml", "锚杆");
                        if (table != null)
                        {
                            File.Delete(path + "//" + Data.MingXiBiaoXml);
                            File.Copy(path + "//1.xml", path + "//" + Data.MingXiBiaoXml);
                        }
                    }
                }
                else
                {
                    MessageBox.Show(Common_ExceptionMessage.GetMessage(ex), "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }

            if (table == null)
            {
                if (TableSetup.wtlb.Length != 10)
                {
                    FileInfo fi = new FileInfo(path + "//" + Data.BinAnFenXi);
                    // The warning appears only when the analysis file exists and is larger than
                    // 2000 bytes. A wtlb of exactly 10 characters suppresses it.
                    if (fi.Exists && fi.Length > 2000)
                        MessageBox.Show("没有明细表!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
                // wtlb is reset on every path that ends with no table, whether or not the warning
                // was shown.
                TableSetup.wtlb = "";
                return table;
            }

            try
            {
                //清空原有行
                if (dgv.Rows.Count > 1)
                {
                    dgv.Rows.Clear();
                }
                //加载的时候不要执行CellValueChanged
                E_dgv.bool_up = false;//加载的时候不要执行CellValueChanged

                if (leixing == "锚杆")
                {
                    // The folder path is passed with the EssInfo.gjbPath prefix removed.
                    gengxinshezhi(path.Replace(EssInfo.gjbPath, ""));
                    //主键
                    TableSetup.Uid = table.Uid;
                    //编号
                    textBox_ldbh.Text = table.Bianhao;
                    //相同
                    textBox_xtcs.Text = table.Xiangtong ?? "";
                    //打印
                    textBox_ydy.Text = table.Yidayin ?? "";
                    checkBox_lock.Checked = table.Locks;
                    //隧洞文件的提醒
                    TableSetup.tx = table.TX;
                    if (button_remind != null)
                    {
                        // A reminder text of two or more characters turns the button red; anything
                        // shorter, including "", turns it gray.
                        if (TableSetup.tx.Length >= 2)
                            Readin_Button.Visibility(button_remind, Color.Red);
                        else
                            Readin_Button.Visibility(button_remind, Color.Gray);
                    }
                }
                else if (leixing == "汇总")
                {
                    //主键
                    if (leixing == "汇总")
                        TableSetup.Uid_hz = table.Uid;
                }

                // The unit and constraint settings are taken from the file only when Szsdklbgb is
                // set. Otherwise the current TableSetup values drive the setup below and the unit
                // comparison near the end.
                if (TableSetup.Szsdklbgb)
                {
                    TableSetup.Lb_cddw = table.Lb_cddw;
                    TableSetup.Lb_jtcdqz = table.Lb_jtcdqz;
                    TableSetup.Lb_xlcdqz = table.Lb_xlcdqz;
                    if (table.Llzl != "")
                    {
                        TableSetup.Llzl = table.Llzl;
                        JavaScriptSerializer serializer = new JavaScriptSerializer();
                        // The limit is raised so that a long Llzl JSON string, a list of string
                        // arrays, is not rejected by the serializer's default size limit.
                        serializer.MaxJsonLength = int.MaxValue;
                        List<string[]> Lll = serializer.Deserialize<List<string[]>>(TableSetup.Llzl);
                        TableSetup.gangjinzhongliang(Lll);
                    }
                }
                
                //初始化长度重量表格的设置
                Length_WeightTable_Setup(TableSetup.Lb_cddw == "英制" ? 10 : 1, TableSetup.Lb_jtcdqz, TableSetup.Lb_cddw == "公制" ? true : false);
                ListDevelopment_PerInterval(dgv.TX_TableSetup("间隔"), dgv.JG_TableSetup(TableSetup.Lb_cddw, "长度重量表格间隔"));

                //读取MingXiBiao对象中的数据
                if (table.Table != null && table.Table.Rows.Count > 0)
                {
                    // These counters are reset before the rows are repopulated.
                    paintedRow = -1;
                    paintErrorsShown = 0;
                    int columnsCount = table.Table.Columns.Count;

                    for (int i = 0; i < table.Table.Rows.Count; i++)
                    {//读取列数据部分
                        dgv.Rows.Add();
                        // A failing row shows its zero-based index and loading continues with the
                        // next row, so that row may be left partly filled.
                        try
                        {
                            // Column 4 decides whether blank or zero cells in this row are written
                            // at all.
                            string value1 = table.Table.Rows[i][4].ToString();
                            for (int j = 0; j < columnsCount; j++)
                            {
                                // Columns 1 and 11 keep the stored object as it is instead of its
                                // string form, and they skip the blank/zero filter.
                                if (j == 1 || j == 11)
                                {
                                    dgv[j, i].Value = table.Table.Rows[i][j];
                                    continue;
                                }
                                string value = table.Table.Rows[i][j].ToString();
                                // Column 12 text longer than 30 characters is trimmed; shorter
                                // text goes through the normal filter unchanged.
                                if (j == 12 && value.Length > 30)
                                {
                                    dgv[j, i].Value = value.Trim();
                                    continue;
                                }
                                // Example: if column 4 is "" and column 7 is "0", column 7 stays
                                // empty in the grid. If column 4 is "5", the "0" is written.
                                if (value1 == "" && (value == "" || value == "0"))
                                    continue;
                                dgv[j, i].Value = value;
                            }
                        }
                        catch (Exception e9)
                        {
                            MessageBox.Show("打开钢筋表格第" + i.ToString() + "行发生异常!" + "\r\n" + Common_ExceptionMessage.GetMessage(e9), "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        }
                    }

                    //设置row height
                    SetupRowHeight();

                    //备份明细表
                    if (File.Exists(path + "//1.xml"))
                    {
                        File.Delete(path + "//1.xml");
                    }
                    // The backup is refreshed only after a load that had at least one row, so
                    // 1.xml mirrors the last file that opened with data.
                    File.Copy(path + "//" + Data.MingXiBiaoXml, path + "//1.xml");
                }
                // When the file's unit differs from the active one, every grid row except the last
                // is recomputed, from index 0 to Rows.Count - 2.
                if (table.Lb_cddw != TableSetup.Lb_cddw)
                    Length_WeightCompute(dgv, 0, dgv.Rows.Count - 2);
                //确保list和table同步
                List_KeepSyn(dgv, LJ_ShouHang(table.Shouhang, dgv.Rows.Count - 1));
            }
            catch (Exception e2)
            {
                MessageBox.Show(Common_ExceptionMessage.GetMessage(e2), "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }

            return table;
        }

        /// 
        /// 保存钢筋表格
        /// 
        /// 保存对象
        /// 表格对象
        /// *
        /// 报错 bcbf
        /// 异常 yichang
        /// 打开 dk
        /// *
        /// 
        /// 
        public E_Table SaveTableData(E_Table table, DataGridView dgv,string biaoming, 
            string bianhao, 
            string filePath, 
            string bc_bf)
        {
            // A null table is replaced by a new one, so the caller always gets an object back.
            if (table == null)
                table = new E_Table();

            //版本
            table.V = Application.ProductVersion;

            DateTime m;
            if (TableSetup.Uid == "")
            {
                m = DateTime.Now;
                // The key is the current time in "G" format. It is generated once and reused by
                // later saves until OpenTable clears it.
                TableSetup.Uid = m.ToString("G");
            }

            table.Uid = TableSetup.Uid;

            if (dgv != null)
            {
                //杆件表名
                table.Biaoming = biaoming;
                //连接编号
                table.Bianhao = bianhao;
                //PID
                if (TableSetup.PID_TID != "")
                    table.PID_TID = TableSetup.PID_TID;
                // In "dk" mode the repeat, print and lock values already in the table are kept
                // rather than read from the controls.
                if (bc_bf != "dk")
                {
                    //相同
                    table.Xiangtong = textBox_xtcs.Text;
                    //打印
                    table.Yidayin = textBox_ydy.Text;
                    table.Locks = checkBox_lock.Checked;
                }
                table.Yishangchuan = TableSetup.yishangchuan;
                //序号
                table.Shouhang = dgv.Sl_ShouhangJi();
                //钢筋等级
                table.Dengji = TableSetup.Kzdj;
                table.Qiangdu = TableSetup.Tqd;
                table.Maogu = TableSetup.Mgcs;
                //分米表格 因为每次修改【保存】涉及到删除
                table.Fmbz = TableSetup.Lb_fmbz;
                //日期
                table.Rq = DateTime.Now.ToString("yyyy-MM-dd");
                string bh = met.ToString();
                // BH is set only when met's string form is exactly 16 characters; otherwise the
                // previous BH stays.
                if (bh.Length == 16)
                    table.BH = bh.Trim();
                table.TX = TableSetup.tx;
                // The row data field is cleared here; the grid is passed separately to
                // Save_E_Table.
                table.Table = null;
            }

            //长度计算表的单位
            table.Lb_cddw = TableSetup.Lb_cddw;

            //长度重量表的约束
            table.Lb_jtcdqz = TableSetup.Lb_jtcdqz;
            table.Lb_xlcdqz = TableSetup.Lb_xlcdqz;
            table.Gujin = TableSetup.Gujin;
            //抗剪
            table.Yanshenlv = TableSetup.Yanshenlv;
            //联结资料
            table.Llzl = TableSetup.Llzl;

            // Any other bc_bf value returns the filled object without writing a file.
            if (bc_bf != "" && bc_bf != "dk")
                return table;

            //先写入临时文件,成功后替换原文件
            if (!E_Table.Save_E_Table(filePath + "//temp.xml", dgv, table, ""))
                return table;
            if (File.Exists(filePath + "//" + Data.MingXiBiaoXml))
                File.Delete(filePath + "//" + Data.MingXiBiaoXml);
            // The old file is deleted before the move because File.Move does not overwrite an
            // existing target.
            File.Move(filePath + "//temp.xml", filePath + "//" + Data.MingXiBiaoXml);

            return table;
        }
    }    
}
