/*
 * Lays a detail DataTable out sideways in a DataGridView. Each source row becomes one column,
 * headed by its column-1 name, placed between a serial column, a category column and a final total
 * column. Grid row 0 holds each item's unit price: the column-2 price scaled by a per-item factor
 * from TableSetup, with the total of those prices in the last column. One more row is added for
 * each of source columns 3 to 10 whose summed count is above zero, showing the per-item counts and
 * their sum.
 */
using System;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Publics;

namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {

        /// <summary>
        /// 修改 到报表
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void ToCover(System.Data.DataTable dt, System.Windows.Forms.DataGridView dgv)
        {
            DataGridViewTextBoxColumn clmName;
            int fPoint, fw, i;
            double total;
            // Running totals of source columns 3 to 10, in that order; each one decides whether
            // its row is shown and fills that row's total cell.
            int zsg, zsh, zps, zz, zsl, zdzg, zpsfy, zkhfy;
            float factor;
            string szDigital;
            int rowIndex;

            // An empty table leaves the grid untouched, since the column count below is derived
            // from the row count.
            if (dt.Rows.Count <= 0)
                return;

            dgv.Columns.Clear();
            dgv.RowTemplate.Height = ceiling(28f * EssInfo.xtxsbl, 1);

            // There is one column per source row plus the serial, category and total columns, so
            // 10 source rows give 13 columns.
            fPoint = dt.Rows.Count + 3;
            // 650 / fPoint is integer division, so with 8 columns ceiling receives 81, not 81.25;
            // the Math.Max below keeps every column at least 44 wide.
            fw = ceiling(650 / fPoint, 1);

            for (i = 0; i < fPoint; i++)
            {
                clmName = new DataGridViewTextBoxColumn();
                clmName.Name = "ClothName" + i;
                clmName.HeaderText = "衣物名称" + i;
                dgv.Columns.Add(clmName);
                dgv.Columns[i].SortMode = DataGridViewColumnSortMode.NotSortable;
                dgv.Columns[i].Width = Math.Max(44, fw);
            }

            dgv.Columns[0].HeaderText = "序号";
            dgv.Columns[1].HeaderText = "洗衣类别";
            // This first grid row is the price row, which is why index 0 is used for it here and
            // in the price loop.
            dgv.Rows.Add();
            dgv[0, 0].Value = "标记";
            dgv[1, 0].Value = "单价";
            // The total column sits after the last item column, at index Rows.Count + 2.
            dgv.Columns[dt.Rows.Count + 2].HeaderText = "合计";

            total = 0d;
            zsg = 0;
            zsh = 0;
            zps = 0;
            zz = 0;
            zsl = 0;
            zdzg = 0;
            zpsfy = 0;
            zkhfy = 0;

            for (i = 0; i < dt.Rows.Count; i++)
            {
                dgv.Columns[i + 2].HeaderText = dt.Rows[i][1].ToString();
                factor = 1f;
                // The factor is looked up by the item name with its first character dropped;
                // Convert.ToString turns a null result into an empty string, which the check below
                // catches.
                szDigital = Convert.ToString(TableSetup.Has_gjsh[dt.Rows[i][1].ToString().Substring(1)]);
                if (szDigital == "")
                {
                    MessageBox.Show(dt.Rows[i][1].ToString() + "未设置单价因子");
                    // Returning here leaves the grid with all its columns but only the prices
                    // filled so far, and no count rows.
                    return;
                }
                // The stored setting is an increment on 1, so a stored 0.5 turns a price of 20
                // into 30.
                factor += Convert.ToSingle(szDigital);

                // Tjbl2xs selects two-decimal rounding; otherwise the scaled price is passed
                // through ceiling with argument 1.
                if (TableSetup.Tjbl2xs == true)
                    dgv[i + 2, 0].Value = Math.Round(TextToNum(dt.Rows[i][2].ToString()) * factor, 2);
                else
                    dgv[i + 2, 0].Value = ceiling(TextToNum(dt.Rows[i][2].ToString()) * factor, 1);

                // Reading the value back from the cell means the sum adds the rounded price as
                // shown, not the unrounded product.
                total += TextToNum(Convert.ToString(dgv[i + 2, 0].Value));
                zsg = zsg + IsNumeric(dt.Rows[i][3].ToString());
                zsh = zsh + IsNumeric(dt.Rows[i][4].ToString());
                zps = zps + IsNumeric(dt.Rows[i][5].ToString());
                zz = zz + IsNumeric(dt.Rows[i][6].ToString());
                zsl = zsl + IsNumeric(dt.Rows[i][7].ToString());
                zdzg = zdzg + IsNumeric(dt.Rows[i][8].ToString());
                zpsfy = zpsfy + IsNumeric(dt.Rows[i][9].ToString());
                zkhfy = zkhfy + IsNumeric(dt.Rows[i][10].ToString());
            }

            // The grand total is shown divided by 1000 with one decimal: a total of 1234 becomes
            // 1.2341, rounds to 1.234 and prints as 1.2.
            dgv[dt.Rows.Count + 2, 0].Value = Math.Round(total / 1000d + 0.0001, 3).ToString("F1");

            // rowIndex is read before Rows.Add. When the grid keeps its trailing new-row
            // placeholder, Count - 1 is that placeholder's index, and the inserted row then takes
            // that index. Each later block repeats this, and the serial number follows the row's
            // grid position, so skipped rows leave no gap.
            rowIndex = dgv.Rows.Count - 1;
            if (zsg > 0)
            {
                dgv.Rows.Add();
                dgv[0, rowIndex].Value = rowIndex + 1;
                // Tjstsl switches the labels of the first two count rows.
                dgv[1, rowIndex].Value = TableSetup.Tjstsl ? "是" : "否";
                for (i = 0; i < dt.Rows.Count; i++)
                {
                    // Only positive counts are copied, as their original text, so zero or
                    // non-numeric cells stay blank.
                    if (TextToInt(Convert.ToString(dt.Rows[i][3])) > 0)
                        dgv[i + 2, rowIndex].Value = dt.Rows[i][3].ToString();
                }
                dgv[dt.Rows.Count + 2, rowIndex].Value = zsg;
            }

            rowIndex = dgv.Rows.Count - 1;
            if (zsh > 0)
            {
                dgv.Rows.Add();
                dgv[0, rowIndex].Value = rowIndex + 1;
                dgv[1, rowIndex].Value = TableSetup.Tjstsl ? "送" : "洗";
                for (i = 0; i < dt.Rows.Count; i++)
                {
                    if (TextToInt(Convert.ToString(dt.Rows[i][4])) > 0)
                        dgv[i + 2, rowIndex].Value = dt.Rows[i][4].ToString();
                }
                dgv[dt.Rows.Count + 2, rowIndex].Value = zsh;
            }

            rowIndex = dgv.Rows.Count - 1;
            if (zps > 0)
            {
                dgv.Rows.Add();
                dgv[0, rowIndex].Value = rowIndex + 1;
                dgv[1, rowIndex].Value = "项目5";
                for (i = 0; i < dt.Rows.Count; i++)
                {
                    if (TextToInt(Convert.ToString(dt.Rows[i][5])) > 0)
                        dgv[i + 2, rowIndex].Value = dt.Rows[i][5].ToString();
                }
                dgv[dt.Rows.Count + 2, rowIndex].Value = zps;
            }

            rowIndex = dgv.Rows.Count - 1;
            if (zz > 0)
            {
                dgv.Rows.Add();
                dgv[0, rowIndex].Value = rowIndex + 1;
                dgv[1, rowIndex].Value = "项目6";
                for (i = 0; i < dt.Rows.Count; i++)
                {
                    if (TextToInt(Convert.ToString(dt.Rows[i][6])) > 0)
                        dgv[i + 2, rowIndex].Value = dt.Rows[i][6].ToString();
                }
                dgv[dt.Rows.Count + 2, rowIndex].Value = zz;
            }

            rowIndex = dgv.Rows.Count - 1;
            if (zsl > 0)
            {
                dgv.Rows.Add();
                dgv[0, rowIndex].Value = rowIndex + 1;
                dgv[1, rowIndex].Value = "项目7";
                for (i = 0; i < dt.Rows.Count; i++)
                {
                    if (TextToInt(Convert.ToString(dt.Rows[i][7])) > 0)
                        dgv[i + 2, rowIndex].Value = dt.Rows[i][7].ToString();
                }
                dgv[dt.Rows.Count + 2, rowIndex].Value = zsl;
            }

            rowIndex = dgv.Rows.Count - 1;
            if (zdzg > 0)
            {
                dgv.Rows.Add();
                dgv[0, rowIndex].Value = rowIndex + 1;
                dgv[1, rowIndex].Value = "项目8";
                for (i = 0; i < dt.Rows.Count; i++)
                {
                    if (TextToInt(Convert.ToString(dt.Rows[i][8])) > 0)
                        dgv[i + 2, rowIndex].Value = dt.Rows[i][8].ToString();
                }
                dgv[dt.Rows.Count + 2, rowIndex].Value = zdzg;
            }

            rowIndex = dgv.Rows.Count - 1;
            if (zpsfy > 0)
            {
                dgv.Rows.Add();
                dgv[0, rowIndex].Value = rowIndex + 1;
                dgv[1, rowIndex].Value = "项目9";
                for (i = 0; i < dt.Rows.Count; i++)
                {
                    if (TextToInt(Convert.ToString(dt.Rows[i][9])) > 0)
                        dgv[i + 2, rowIndex].Value = dt.Rows[i][9].ToString();
                }
                dgv[dt.Rows.Count + 2, rowIndex].Value = zpsfy;
            }

            rowIndex = dgv.Rows.Count - 1;
            if (zkhfy > 0)
            {
                dgv.Rows.Add();
                dgv[0, rowIndex].Value = rowIndex + 1;
                dgv[1, rowIndex].Value = "项目10";
                for (i = 0; i < dt.Rows.Count; i++)
                {
                    if (TextToInt(Convert.ToString(dt.Rows[i][10])) > 0)
                        dgv[i + 2, rowIndex].Value = dt.Rows[i][10].ToString();
                }
                dgv[dt.Rows.Count + 2, rowIndex].Value = zkhfy;
            }

            // Fixed widths replace the computed ones for the serial and category columns. The
            // total column gets ten more than the shared width, with a minimum of 60.
            dgv.Columns[0].Width = 50;
            dgv.Columns[1].Width = 60;
            dgv.Columns[dgv.ColumnCount - 1].Width = Math.Max(60, fw + 10);
        }

    }
}
