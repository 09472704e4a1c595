/*
 * Fills rows of a DataGridView detail table from drawing data. ToDetailTable copies each row of an
 * element table into a grid row, looks up a prefix in GlobalSetup.jiantu0 by element type, and may
 * swap a separator in the spec text before calling Length_WeightCompute. DiagramToDetailTable_wbh
 * packs a diagram ArrayList into the row layout that ArrayListToDetailTable takes, while
 * DiagramToDetailTable writes one row itself. Both diagram methods read arrL at fixed positions
 * (0, 2, 4, 7, 8, 9, 10, 12), and every public path clears E_dgv.bool_up first.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Collections;
using System.Windows.Forms;
using Publics;
using Ediagram;


using Cards;
using Earth;
namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {
        /// <summary>
        /// 绘图界面的图转明细表
        /// </summary>
        /// <param name="dgv_gjb"></param>
        /// <param name="dt1">图元求取表</param>
        /// <param name="tu">图元对象</param>
        /// <param name="curRow">当前行</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void ToDetailTable(DataGridView dgv_gjb, DataTable dt1, object tu, int curRow = -1)
        {
            // e is the grid row for the current source row; f keeps the first row written so the
            // grid can scroll to it at the end.
            int e = 0, f = 0;
            DataRow[] arrdr;
            string guige, bianma, guigeL;
            E_dgv.bool_up = false;

            for (int m = 0; m < dt1.Rows.Count; m++)
            {
                // With curRow given, existing rows are overwritten from curRow on, e.g. curRow 5
                // and m 2 give row 7; otherwise a row is appended and RowCount - 2 treats the last
                // row as the grid's blank entry row.
                if (curRow != -1) e = curRow + m;
                else
                {
                    dgv_gjb.Rows.Add();
                    e = dgv_gjb.RowCount - 2;
                }
                if (m == 0)
                {
                    f = e;
                    // The image object is stored only on the first row of the group.
                    if (tu != null) dgv_gjb.Rows[e].Cells["imageID"].Value = tu;
                }
                // Single quotes are doubled so the element type fits inside the quoted literal of
                // the DataTable.Select filter.
                arrdr = GlobalSetup.jiantu0.Select("图元类型='" + dt1.Rows[m][3].ToString().Replace("'", "''") + "'");
                dgv_gjb.Rows[e].Cells["bujianName"].Value = dt1.Rows[m][3].ToString();//部件名
                try
                {
                    // If no prefix row matched, arrdr[0] throws; the catch shows a message and the
                    // loop moves on, leaving this row partly filled.
                    dgv_gjb.Rows[e].Cells["projectCH"].Value = arrdr[0]["前缀"] + dt1.Rows[m][1].ToString();//专业配置使用
                    dgv_gjb.Rows[e].Cells["projectEN"].Value = dt1.Rows[m][0].ToString();//专业配置使用
                    guige = dt1.Rows[m][2].ToString();
                    // The replacement runs when the option is on and either no threshold is set or
                    // the spec's numeric value exceeds it; GjfhzhS[1] is replaced by GjfhzhS[2].
                    if (TableSetup.Gjfhzh && (TableSetup.GjfhzhS[0] == "" || TextToNum(guige) > TextToInt(TableSetup.GjfhzhS[0])))//换行符或|符
                    {
                        guige = guige.Replace(TableSetup.GjfhzhS[1], TableSetup.GjfhzhS[2]);
                    }
                    dgv_gjb.Rows[e].Cells["guigeNH"].Value = guige;//规格与型号不需乘注解系数
                    dgv_gjb.Rows[e].Cells["caizhi"].Value = dt1.Rows[m][4].ToString();//材质
                    dgv_gjb.Rows[e].Cells["bianma"].Value = dt1.Rows[m][5].ToString();//编码
                    // Column 7 is optional and is used only when present and not empty.
                    if (dt1.Columns.Count > 7 && dt1.Rows[m][7].ToString() != "")
                    {
                        dgv_gjb.Rows[e].Cells["standard"].Value = dt1.Rows[m][7].ToString();//标准
                    }
                    // Runs for row e once its name, spec, material and code cells are set.
                    Length_WeightCompute(dgv_gjb, e, 0);
                    bianma = dgv_gjb.Rows[e].Cells["bianma"].Value.ToString();
                    // Only codes containing "L" get a quxian value, computed from code, spec and
                    // material.
                    if (bianma.Contains("L"))
                    {
                        guigeL = dgv_gjb.Rows[e].Cells["guigeNH"].Value.ToString();
                        dgv_gjb.Rows[e].Cells["quxian"].Value = suochidizengliang(bianma, guigeL, dgv_gjb.Rows[e].Cells["caizhi"].Value.ToString());
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message, "绘图界面数据错误", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
            }
            // If dt1 has no rows, f stays 0 and the grid scrolls to the top.
            dgv_gjb.FirstDisplayedScrollingRowIndex = f;
        }

        /// <summary>
        /// 未保存的小图 来自记忆中的diagrams
        /// </summary>
        /// <param name="dgv"></param>
        /// <param name="arrL"></param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void DiagramToDetailTable_wbh(DataGridView dgv, System.Collections.ArrayList arrL)
        {
            E_dgv.bool_up = false;
            // Seven detail fields: index 0 name, 1 fixed "1", 3 spec, 4 material with "*count"
            // appended when count exceeds 1 (count 3 gives "...*3"), 5 joint text.
            string[] arr = new String[7] { "", "", "", "", "", "", "" };//明细数组
            arr[1] = "";
            arr[2] = "";
            arr[3] = "";
            arr[4] = "";
            arr[5] = "";
            arr[0] = "";
            arr[6] = "";
            int num = (int)arrL[12];//件数
            arr[0] = arrL[7].ToString();
            arr[1] = "1";
            arr[3] = gjgg(arrL[8].ToString());
            arr[4] = gjgs(arrL[8].ToString()) + (num > 1 ? "*" + num : "");
            arr[5] = arrL[9] + LinkAngleText((List<int[]>)arrL[4]);
            List<double[]> lines = (List<double[]>)arrL[0];
            // With no line data nothing is added to the grid.
            if (lines.Count == 0) return;
            int[] angles = new int[lines[0].Length];
            for (int n = 0; n < lines[0].Length; n++)
            {
                // Values come from the first line only, rounded with ceiling; odd positions are
                // negated, so entries a, b, c become a', -b', c'.
                angles[n] = ceiling(lines[0][n], 1);
                if (n % 2 == 1) angles[n] = -angles[n];
            }
            List<string> ss = (List<string>)arrL[2];
            string[] bujianL = new string[ss.Count];
            ss.CopyTo(bujianL);
            string[] big = new String[2] { "", "" };
            // The row is arr, angles, the part list and two empty strings, passed as a single row
            // with null image and -1 for appending.
            ArrayList row = new ArrayList();
            row.Add(arr);
            row.Add(angles);
            row.Add(bujianL);
            row.Add(big);
            ArrayList rows = new ArrayList();
            rows.Add(row);
            ArrayListToDetailTable(dgv, rows, null, -1);
        }

        /// <summary>
        /// Returns "铁塔连接" followed by the first array's values joined by "-" only when some value
        /// differs from 90, e.g. {90, 45} gives "铁塔连接90-45"; all 90 or a null array gives an empty
        /// string.
        /// </summary>
        private string LinkAngleText(List<int[]> lineR_list)
        {
            string ABCCALE = "";
            E_dgv.bool_up = false;
            int[] arr = lineR_list[0];
            bool b = false;
            if (arr != null)
                for (int i = 0; i < arr.Length; i++)
                {
                    if (arr[i] != 90)
                    {
                        b = true;
                        break;
                    }
                }
            if (b) ABCCALE = "铁塔连接" + string.Join("-", arr);
            return ABCCALE;
        }

        /// <summary>
        /// 绘图界面转明细表记忆
        /// </summary>
        /// <param name="dgv"></param>
        /// <param name="arrL"></param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void DiagramToDetailTable(DataGridView dgv, System.Collections.ArrayList arrL)
        {
            string guige;
            string caizhi = arrL[8].ToString();//材质
            string bigkonglong = arrL[9] + LinkAngleText((List<int[]>)arrL[4]);
            int f = (int)arrL[12];//数量
            string beizhu1 = string.Join(",", (List<string>)arrL[2]);
            // The row is added before the lookup, so an early return leaves it with only projectEN
            // set.
            dgv.Rows.Add();
            int n = dgv.RowCount - 2;
            dgv.Rows[n].Cells["projectEN"].Value = arrL[10].ToString();
            // arrL[10] is used as a column name, matching rows where that column equals '1'.
            DataRow[] dtr = GlobalSetup.jiantu0.Select(arrL[10] + "='1'");//材料表找对应部件
            if (dtr.Length <= 0) return;
            dgv.Rows[n].Cells["projectCH"].Value = dtr[0]["前缀"] + beizhu1;//线路名称
            dgv.Rows[n].Cells["bujianName"].Value = arrL[7].ToString();
            guige = gjgg(caizhi);
            if (TableSetup.Gjfhzh && (TableSetup.GjfhzhS[0] == "" || TextToNum(guige) > TextToInt(TableSetup.GjfhzhS[0])))//换行符或|符
            {
                guige = guige.Replace(TableSetup.GjfhzhS[1], TableSetup.GjfhzhS[2]);
            }
            dgv.Rows[n].Cells["guigeNH"].Value = guige;
            // When the count exceeds 1, "*count" is appended to the material.
            if (f <= 1) dgv.Rows[n].Cells["caizhi"].Value = gjgs(caizhi);
            else dgv.Rows[n].Cells["caizhi"].Value = gjgs(caizhi) + "*" + f;
            dgv.Rows[n].Cells["quxian"].Value = bigkonglong;
            Length_WeightCompute(dgv, n, 0);
            // Moves the current cell to the new row.
            dgv.CurrentCell = dgv.Rows[n].Cells[0];
        }
    }
}
