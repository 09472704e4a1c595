/*
 * Builds a summary table with one row per distinct value of In_plan.OK_DATE_1 in dt0. A filtered
 * copy of dt0 drops rows with an empty key column. For each non-empty category, the rows of that
 * category are scanned with two regular expressions, and each match adds the row's quantity times
 * the matched number into one of eight totals chosen by the matched code. Each output row also
 * holds a Compute total over the unfiltered dt0 and the category split into its first character
 * and the rest. The rows are then sorted through DefaultView and returned as a new table.
 */
using System;
using System.Data;
using System.Windows.Forms;
using NPOI.SS.UserModel;
using System.Text.RegularExpressions;
using System.Data.SqlClient;

namespace DataTables
{
    public partial class MingXiBiao: E_dgv
    {
        //重量统计：包含此关键字的为统计
        public DataTable WeightStatistics(string name, DataTable dt0,string bw)
        {
            DataTable dt2 = new DataTable(); //构造统计表

            // ToTable(true, ...) keeps one row per distinct value, so each category is totalled
            // once; an empty value also yields a row, which is skipped inside the loop.
            DataTable dt1 = new DataView(dt0).ToTable(true, new string[] { In_plan.OK_DATE_1 }); //按分类列去重

            // Rows below store values under these exact names, so renaming a column means changing
            // its dr[...] assignment too.
            dt2.Columns.Add("工段", Type.GetType("System.String"));  //建表列
            dt2.Columns.Add("总数", Type.GetType("System.String"));
            // The typed columns (总重 and 曲焊缝 Double, 直文焊缝 Int32) convert values on assignment, so
            // whatever is stored in them must parse as that type.
            dt2.Columns.Add("总重", Type.GetType("System.Double"));
            dt2.Columns.Add("未完成", Type.GetType("System.String"));
            dt2.Columns.Add("已完成", Type.GetType("System.String"));
            dt2.Columns.Add("计划开始", Type.GetType("System.String"));
            dt2.Columns.Add("计划完成", Type.GetType("System.String"));
            dt2.Columns.Add("计划用时", Type.GetType("System.String"));

            dt2.Columns.Add("平台", Type.GetType("System.String"));
            dt2.Columns.Add("已钻孔", Type.GetType("System.String"));
            dt2.Columns.Add("未钻孔", Type.GetType("System.String"));
            dt2.Columns.Add("直焊缝", Type.GetType("System.String"));
            dt2.Columns.Add("曲焊缝", Type.GetType("System.Double"));
            dt2.Columns.Add("直文焊缝", Type.GetType("System.Int32"));

            // Works on a copy of the default view so removing rows leaves dt0 untouched; dt0 is
            // still read later for Compute and its last row.
            DataTable dt00 = dt0.DefaultView.ToTable();
            string znum;  //节点数据

            // Walks backwards because RemoveAt shifts later rows down, and a forward loop would
            // skip the row after each removal.
            for (int i = dt00.Rows.Count - 1; i >= 0; i--)   //去掉节点为空的行
            {
                znum = Convert.ToString(dt00.Rows[i][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32222)]);
                // In this mode the second column is appended, so a row survives if either cell is
                // non-empty; for example "" plus "A" gives "A", which is kept. DBNull converts to
                // "".
                if (bw == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32254) && TableSetup.Tjtthst)
                {
                    znum = znum + dt00.Rows[i][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32262)];
                }
                if (znum == "")
                {
                    dt00.Rows.RemoveAt(i);
                }
            }

            // Stays 1 unless bw selects the mode below, and is written into 直文焊缝 of every output
            // row.
            int num1 = 1;   //基数
            if (bw == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32296))
            {
                // Reads the last row of the unfiltered dt0, even if that row was removed from
                // dt00.
                num1 = TextToInt(Convert.ToString(dt0.Rows[dt0.Rows.Count - 1][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32304)]));
            }

            for (int i = 0; i < dt1.Rows.Count; i++)   //按分类逐个统计
            {
                string start_date = Convert.ToString(dt1.Rows[i][In_plan.OK_DATE_1]);
                if (start_date == "")
                    continue;

                // Totals reset for each category: total1–total6 come from reg1 matches, and
                // total7–total8 from reg2.
                int total1 = 0, total2 = 0, total3 = 0, total4 = 0, total5 = 0, total6 = 0, total7 = 0, total8 = 0;
                Regex reg1 = new Regex(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32356));
                Regex reg2 = new Regex(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32432));

                for (int j = 0; j < dt00.Rows.Count; j++)
                {
                    // ToString makes DBNull compare as "", so only rows whose value equals this
                    // category are counted.
                    if (start_date != dt00.Rows[j][In_plan.OK_DATE_1].ToString())
                        continue;

                    int count = TextToInt(dt00.Rows[j][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32522)].ToString());   //数量
                    string str = dt00.Rows[j][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32546)].ToString();
                    // Every match in the cell is counted. With count 3 and two matches carrying 10
                    // and 4, weights 30 and 12 go to the buckets their codes select;
                    // Convert.ToInt32 throws if the group text is not an integer.
                    for (Match ma1 = reg1.Match(str); ma1.Success; ma1 = ma1.NextMatch())
                    {
                        int weight = count * Convert.ToInt32(ma1.Groups[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32578)].Value);
                        string gongdan = ma1.Groups[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32584)].Value;
                        // The first branch whose strings match wins, and a code listed in no
                        // branch adds nothing.
                        if (gongdan == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32590) || gongdan == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32596) || gongdan == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32602))
                            total1 += weight;
                        else if (gongdan == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32610) || gongdan == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32616))
                            total2 += weight;
                        else if (gongdan == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32624))
                            total3 += weight;
                        else if (gongdan == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32630) || gongdan == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32636))
                            total4 += weight;
                        else if (gongdan == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32642) || gongdan == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32648))
                            total5 += weight;
                        else if (gongdan == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32654))
                            total6 += weight;
                    }

                    // This second pass runs only when bw equals this string and TableSetup.Tjtthst
                    // is true.
                    if (bw == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32660) && TableSetup.Tjtthst)
                    {
                        str = dt00.Rows[j][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32668)].ToString();
                        for (Match ma2 = reg2.Match(str); ma2.Success; ma2 = ma2.NextMatch())
                        {
                            int weight = count * Convert.ToInt32(ma2.Groups[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32702)].Value);
                            string gongdan = ma2.Groups[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32708)].Value;
                            if (gongdan == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32714) || gongdan == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32720))
                                total7 += weight;
                            else if (gongdan == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32728) || gongdan == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32734))
                                total8 += weight;
                        }
                    }
                }

                // A row is added for every non-empty category, even one with no matches, which
                // leaves all eight totals at 0.
                DataRow dr = dt2.NewRow(); //新行，添加到统计表
                dr["工段"] = name;
                dr["总数"] = start_date;
                // Compute runs over the unfiltered dt0 with a filter that embeds the category
                // value, so it can include rows dropped from dt00; TextToNum turns the result into
                // a number.
                dr["总重"] = TextToNum(Convert.ToString(dt0.Compute(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32768), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32802) + start_date + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32834))));
                dr["未完成"] = total1;
                dr["已完成"] = total2;
                dr["计划开始"] = total3;
                dr["计划完成"] = total4;
                dr["计划用时"] = total5;
                dr["平台"] = total6;
                dr["已钻孔"] = total7;
                dr["未钻孔"] = total8;
                // start_date is non-empty here, so Substring(0, 1) cannot fail; "A12" splits into
                // "A" and "12", and the rest must convert to Double for 曲焊缝.
                dr["直焊缝"] = start_date.Substring(0, 1);
                dr["曲焊缝"] = start_date.Substring(1);
                dr["直文焊缝"] = num1;
                dt2.Rows.Add(dr);
            }

            // ToTable on the sorted view returns a new table in sorted order, while dt2 itself
            // keeps its insertion order.
            dt2.DefaultView.Sort = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32938);
            return dt2.DefaultView.ToTable();

        }
    }
}
