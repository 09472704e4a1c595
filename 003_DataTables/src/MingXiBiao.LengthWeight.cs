/*
 * Recomputes per-row values from a formula string and the row's List_diagram, either in a live
 * grid or in a table saved on disk. The grid overload walks rows startRow to endRow and reads a
 * parameter array from GetListBoxObjectss. It writes the density and unit weight, may enlarge the
 * row, and then hands the row to WeightCompute(dgv, i) unless a gate skips it. The file overload
 * deserializes a saved table and recomputes the same columns only when its settings differ from
 * TableSetup, then saves it back to the same path. Errors are reported with MessageBox rather than
 * rethrown.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using Ediagram;
using Publics;


namespace DataTables
{
    public partial class MingXiBiao:E_dgv
    {
        public void Length_WeightCompute(DataGridView dgv, int startRow, int endRow = 0) //改修重量计算
        {
            int i; string strDgye; List_diagram Dgy;
            // An endRow of 0 means a single row, so (dgv, 5) processes only row 5; a nonzero
            // endRow below startRow processes nothing.
            if (endRow == 0) endRow = startRow;
            for (i = startRow; i <= endRow; i++)
            {
                strDgye = (string)dgv[Constants.长度公式, i].Value;
                // The first character is dropped by Substring(1) below, so shorter formulas carry
                // no usable content.
                if (strDgye.Length < 2) continue;
                if (dgv[Constants.断面型材编码, i].Value is byte[] == false) continue;
                Dgy = (List_diagram)dgv[Constants.长度图形, i].Value;
                // Index 0 feeds the unit weight, index 1 becomes the density, and index 2 is an
                // optional number that drives row height.
                var CanShu = (string[])Dgy.GetListBoxObjectss(strDgye.Substring(1));
                dgv[Constants.型材密度, i].Value = CanShu[1];
                if (CanShu[2] != "" && goujian != Constants.构件)
                {
                    var rowHeight = ceiling(Convert.ToDouble(CanShu[2]) * EssInfo.xtxsbl, 1); //线芯数
                    if (rowHeight != dgv.Rows[i].Height)
                    {
                        // Math.Max lets the row only grow, although the inequality check above
                        // also fires when the computed height is smaller.
                        dgv.Rows[i].Height = (int)Math.Max(rowHeight, dgv.Rows[i].Height);
                        shezhihanggeshi(dgv, i, "Dgy", null, "");//设置行特效
                    }
                }
                // Density is read back from the cell written a few lines earlier, so that write
                // must come first.
                dgv[Constants.单位重量, i].Value = Length_CalculationNew.WeightCompute(CanShu[0], strDgye, (string)dgv[Constants.型材密度, i].Value);
                // These gates keep only the unit weight for manual rows, rows with an empty
                // quantity, or when ri equals Constants.跳过重量计算.
                if ((string)dgv[Constants.计算方式, i].Value == Constants.手动计算) continue;
                if ((string)dgv[Constants.数量, i].Value == "") continue;
                if (ri == Constants.跳过重量计算) continue;
                WeightCompute(dgv, i);
            }
        }

        /// <summary>
        /// 重载从文件打開表格数据使用型材线密度重新计算重量
        /// </summary>
        /// <param name="path"></param>
        public void Length_WeightCompute(string path) //改修重量计算
        {
            try
            {
                E_Table tabletemp = null;
                // If the file is missing, tabletemp stays null and nothing is recomputed or saved.
                if (File.Exists(path + Constants.计算数据文件名))
                {
                    try
                    {
                        tabletemp = XmlDeserializeTable(path + Constants.计算数据文件名, Constants.计算数据文件名);
                    }
                    catch (Exception ex)
                    {
                        // Parse errors get a fixed message and other errors show their own text;
                        // either way tabletemp stays null.
                        if (ex is InvalidDataException || ex is XmlException)
                        {
                            MessageBox.Show("文件错误，读取文件失败！", "读取错误", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        }
                        else
                        {
                            MessageBox.Show(ex.Message, "读取错误", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        }
                    }
                }
                if (tabletemp != null && tabletemp.Table.Rows.Count > 0)
                {
                    // A table whose four settings all match TableSetup is left untouched on disk.
                    if (tabletemp.Lb_cddw != TableSetup.Lb_cddw || tabletemp.Lb_xlcdqz != TableSetup.Lb_xlcdqz || tabletemp.Gujin != TableSetup.Gujin || tabletemp.Yanshenlv != TableSetup.Yanshenlv)
                    {
                        for (int i = 0; i < tabletemp.Table.Rows.Count; i++)
                        {
                            var str = (string)tabletemp.Table.Rows[i][Constants.长度公式];
                            if (tabletemp.Table.Rows[i][Constants.断面型材编码] is byte[] && str.Length > 1)
                            {
                                List_diagram Dgy = (List_diagram)tabletemp.Table.Rows[i][Constants.长度图形];
                                var CanShu = (string[])Dgy.GetListBoxObjectss(str.Substring(1));
                                // An empty density keeps the stored value, yet the unit weight
                                // below still uses CanShu[1] as returned.
                                if (CanShu[1] != "") tabletemp.Table.Rows[i][Constants.型材密度] = CanShu[1];
                                tabletemp.Table.Rows[i][Constants.单位重量] = Length_CalculationNew.WeightCompute(CanShu[0], str, CanShu[1]);
                                if ((string)tabletemp.Table.Rows[i][Constants.线芯直径] != "")//如果有线芯直径那么优先计算导体外径
                                {
                                    try
                                    {
                                        var xxzj = TextToInt((string)tabletemp.Table.Rows[i][Constants.线芯直径]);
                                        tabletemp.Table.Rows[i][Constants.导体外径] = Length_CalculationNew.WeightCompute(str, (string)tabletemp.Table.Rows[i][Constants.导体计算公式], xxzj);
                                    }
                                    catch (Exception ex)
                                    {
                                        // A failure is reported for this row only, with the
                                        // EssInfo.gjbPath prefix stripped, and the loop continues
                                        // with 导体外径 unchanged.
                                        var gjbPath = path.Replace(EssInfo.gjbPath, "");
                                        MessageBox.Show(gjbPath + "文件 第" + (i + 1) + "行 " + ex.Message + ",导致线芯直径重新计算出错！", @"可忽略（忽略将导致打開文件时没有纠正线芯直径数据）", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                                    }
                                }
                            }
                        }
                        // Saving happens only inside the changed-settings branch.
                        SaveTableData(tabletemp, null, "", "", path, "");
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "读取错误", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }
    }

}
