/*
 * Saves the grid shown in the detail table. The caption in label_lbmc is split on '》' into
 * segments, which are rejoined into a relative path under Publics.EssInfo.gjbPath, and
 * SaveTableData is called with the textBox_ldbh text. When bc_bf is non-empty, an .xls copy is
 * also written by ExportExcel, either to a user-chosen path or to a timestamped file under
 * Publics.EssInfo.userPath. Any exception is passed to Publics.EssMethod.Bm and turns the result
 * into false.
 */
using System;
using System.Windows.Forms;
using System.IO;
using System.Data.SqlClient;
using System.Data.OleDb;
using NPOI.HSSF.UserModel;
using NPOI.POIFS.FileSystem;

namespace DataTables
{
    /// <summary>
    /// 必要量一覧明細表
    /// </summary>
    public partial class MingXiBiao : E_dgv
    {
        /// <summary>
        /// 数据表保存
        /// </summary>
        public bool SaveDataGridView(DataGridView dgv, string bc_bf)
        {
            //初始化数据保存的返回值
            bool flag = true;
            //初始化数据保存的文件保存路径
            string outPath = "";
            // Errors from any step below are caught and turned into a false result; for example,
            // if outPath has no backslash, LastIndexOf gives -1 and Substring throws.
            try
            {
                //判断数据表是否为空
                if (dgv == null || dgv.RowCount == 0)
                {
                    //结束方法
                    return false;
                }
                //设置初始化的表格名称数组
                string[] spl = label_lbmc.Text.Split(new char[] { '》' });
                //判断表格名称是否完整
                if (spl.Length <= 2)
                {
                    //设置提示框中的错误信息
                    string mistake = "没有数据可进行保存，请确定！";
                    //弹出提示框
                    MessageBox.Show(mistake, "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    //结束方法
                    return false;
                }
                //设置表格保存路径
                outPath = string.Join("STR_37946", spl);
                //设置表格模版路径
                string isAllPath = string.Format(Publics.EssInfo.gjbPath + outPath);
                //创建返回值对象
                string pa = "";
                //获取文件名称
                string fileName = spl[spl.Length - 1];
                //获取文件所在目录
                string dirPath = outPath.Substring(0, outPath.LastIndexOf('\\'));
                //判断加载文件目录是否存在
                if (bc_bf != "" || Directory.Exists(Publics.EssInfo.gjbPath + dirPath))
                {
                    // This call runs before any export, so a later early return still leaves the
                    // table saved; the returned table is reused by ExportExcel.
                    E_Table table = SaveTableData(null, dgv, outPath, textBox_ldbh.Text, isAllPath, bc_bf);
                    // With an empty bc_bf, only SaveTableData runs; a non-empty mode adds an Excel
                    // export.
                    if (bc_bf != "")
                    {
                        // This mode asks the user for the destination; any other non-empty mode
                        // writes an automatic backup.
                        if (bc_bf == "STR_38100")
                        {
                            //选择保存路径
                            pa = met.GetSaveFileName("", "STR_38110", "STR_38148", string.Join("STR_38158", spl));
                        }
                        else
                        {
                            //生成表格的备份目录
                            string backupDir = Publics.EssInfo.userPath + "必要量一览明细表\\" + dirPath;
                            if (!Directory.Exists(backupDir))
                            {
                                // CreateDirectory also creates missing parent folders, so nested
                                // dirPath segments work.
                                Directory.CreateDirectory(backupDir);
                            }
                            //生成表格的备份路径
                            pa = backupDir + "STR_38182" + fileName + DateTime.Now.ToString("STR_38188") + ".xls";
                        }
                        // An empty path from either branch stops before exporting.
                        if (pa == "")
                        {
                            return false;
                        }
                        ExportExcel(pa, dgv, table, "");
                        // Only this mode shows a success message; the other modes export silently.
                        if (bc_bf == "STR_38220")
                        {
                            //弹出提示框
                            MessageBox.Show(fileName + "文档数据保存成功！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        }
                    }
                }
                else
                {
                    // This is reached only when bc_bf is empty and the folder under gjbPath is
                    // missing.
                    MessageBox.Show("文件：" + Publics.EssInfo.gjbPath + dirPath + "已存在", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    flag = false;
                    return false;
                }
            }
            catch (Exception ex)
            {
                Publics.EssMethod.Bm(ex.ToString());
                flag = false;
            }
            // This is true only when no early return and no exception occurred.
            return flag;
        }
    }
}
