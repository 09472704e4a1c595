/*
 * Two row-by-row checks over a detail grid, each stopping with false as soon as the user answers
 * No to a prompt and returning true otherwise. Number_Weight asks the user to confirm rows that
 * already carry a weight. When enabled in TableSetup, it also flags rows whose longest piece
 * exceeds the stock length. It then numbers and weighs the remaining rows and, for the grid named
 * 明细, saves a temporary copy. JianChaLiaoBiaoChangDuYuGenShu checks end-piece count and length
 * against TableSetup limits, choosing the limits by the diameter parsed from the path column.
 */
using Publics;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {
        #region 第3个
        public bool Number_Weight(DataGridView dgv)
        {
            bool_up = false;
            string str1 = " ";
            // Running sequence number written to each weighed row; it also advances past rows with
            // an existing original weight, but not past rows with an existing customer weight.
            int xuHao = 1;
            // RowCount - 1 leaves the last grid row out of the scan.
            for (int i = 0; i < dgv.RowCount - 1; i++)
            {
                string R_cd = dgv[ColName.SHuJuCunFangLuJing, i].Value.ToString();
                // Path values of one character or less mark rows without data; for the rest, the
                // text after the first character is used as a lookup key below.
                if (R_cd.Length <= 1)
                    continue;

                #region 判断检查
                string str = dgv[ColName.ZhongLiangKeHuDe, i].Value.ToString();
                if (str != "")
                {
                    SelectRows(dgv, i);
                    DialogResult dr = MessageBox.Show("第" + (i + 1) + "行客户单的重量已有值是否继续！", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk);
                    if (dr == DialogResult.No)
                        return false;
                    // A confirmed row is left as it is: it gets no number and no weight
                    // computation.
                    continue;
                }
                if (dgv[ColName.YuanJianCaiChengZhong, i].Value.ToString() != "")
                {
                    SelectRows(dgv, i);
                    DialogResult dr = MessageBox.Show("第" + (i + 1) + "行原件的重量已有值是否继续！", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk);
                    if (dr == DialogResult.No)
                        return false;
                    xuHao++;
                    continue;
                }
                #endregion

                #region 长度是否超过定尺长度
                if (TableSetup.Xlcdcycts)
                {
                    int length_max = MaxLength(dgv[ColName.YuanJianCaiCheng, i].Value.ToString());
                    // The limit is the larger of the two stock lengths plus 80, e.g. 9000 and
                    // 12000 give 12080, so a longest piece of 12100 is flagged.
                    int[] length = eryuancai(TableSetup.Has_yccd[R_cd.Substring(1)].ToString());
                    if (length_max > Math.Max(length[0], length[1]) + 80)// 容差值80
                    {
                        // str1 starts as a single space and collects flagged rows as " 3 5 ", so
                        // the later Length > 1 test means at least one row was flagged.
                        str1 = str1 + (i + 1) + " ";
                        dgv.Rows[i].DefaultCellStyle.BackColor = Color.Red;
                    }
                }
                #endregion

                // Flagged rows are still numbered and weighed; the over-length prompt comes after
                // the loop, so answering No there returns false after weights are already written.
                dgv[ColName.WangDianBianHao, i].Value = xuHao;
                WeightCompute(dgv, i);
                xuHao++;
            }

            if (str1.Length > 1)
            {
                DialogResult dr = MessageBox.Show("第" + str1 + "行园艟材长度超过定尺长度是否继续！", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk);
                if (dr == DialogResult.No)
                    return false;
            }

            // Only the grid named 明细 is saved to the temp copy and marks TableSetup.bool_save.
            if (dgv.Name == "明细")
            {
                SaveTemp();
                TableSetup.bool_save = true;
            }
            return true;
        }


        #endregion


        #region 第4个
        public bool JianChaLiaoBiaoChangDuYuGenShu(DataGridView dgv)
        {
            for (int i = 0; i < dgv.RowCount - 1; i++)
            {
                try
                {
                    if (!dgv.Rows[i].Visible)
                        continue;

                    string R_cd = dgv[ColName.SHuJuCunFangLuJing, i].Value.ToString();
                    if (R_cd.Length <= 1)
                        continue;

                    string str = dgv[ColName.DuanCaiChangDu, i].Value.ToString();
                    if (str.Length <= 0)
                        continue;

                    if (dgv[ColName.DuanCaiGen, i].Value == null)
                        continue;

                    string ClickStatic = dgv[ColName.DuanCaiGen, i].Value.ToString();
                    if (ClickStatic.Length <= 0)
                        continue;

                    // The diameter is the path text after its first character; non-numeric text
                    // throws and ends in the catch below.
                    double zhiJing = Convert.ToDouble(R_cd.Substring(1));
                    int A = Convert.ToInt32(ClickStatic);
                    DialogResult dr;

                    #region 端材根数是否在范围内
                    // Large diameters that exceed the count limit are prompted and skip the length
                    // check; those within it go on to the length check.
                    if (zhiJing >= TableSetup.Dgjzxzj)
                    {
                        if (A > TableSetup.Dgjzdgs)
                        {
                            SelectRows(dgv, i);
                            dr = MessageBox.Show("第" + (i + 1) + "行端材根数不在范围内是否继续！", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk);
                            if (dr == DialogResult.No)
                                return false;
                            continue;
                        }
                    }
                    else
                    {
                        // Small diameters within their count limit skip the rest of the row, the
                        // length check included; any above it are prompted.
                        if (A <= TableSetup.Xgjzdgs)
                            continue;

                        SelectRows(dgv, i);
                        dr = MessageBox.Show("第" + (i + 1) + "行端材根数不在范围内是否继续！", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk);
                        if (dr == DialogResult.No)
                            return false;
                        continue;
                    }
                    #endregion

                    #region 长度所属单位
                    // Lengths are normalised to millimetres, e.g. "1.5" with unit m becomes 1500;
                    // any other unit is taken as millimetres already.
                    float str_decimal = TextToNum(str);

                    if (TableSetup.Lb_cddw == "cm")
                    {
                        str_decimal *= 10;// 把厘米转为毫米
                    }
                    else if (TableSetup.Lb_cddw == "m")
                    {
                        str_decimal *= 1000;// 把米转为毫米
                    }
                    #endregion

                    #region 端材长度是否在范围内
                    // Zero or negative lengths are not range-checked.
                    if (str_decimal > 0 && (str_decimal > TableSetup.Dgjzdcd || str_decimal < TableSetup.Dgjzxcd))
                    {
                        SelectRows(dgv, i);
                        dr = MessageBox.Show("第" + (i + 1) + "行端材长度不在范围内是否继续！", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk);
                        if (dr == DialogResult.No)
                            return false;
                    }
                    #endregion
                }
                catch (Exception ex)
                {
                    // Any exception in a row selects it, shows the row number and message, and
                    // returns false without asking.
                    SelectRows(dgv, i);
                    MessageBox.Show(string.Concat(new object[] { "第", i + 1, "行出错：", ex.Message }), "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    return false;
                }
            }
            return true;
        }


        #endregion



    }


}
