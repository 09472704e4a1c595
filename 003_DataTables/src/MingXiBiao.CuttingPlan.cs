/*
 * Splits the filled rows of one grid into cut rows and combination rows, works out per-spec
 * results for the cut rows and a weight total for the combination rows, and shows both in a second
 * grid. Cut rows are grouped by 规格 and passed through Comp.LastFunction with that spec's has_yccd
 * setting. The result then goes to CalculateRemnantWheelMaterials, which receives scopy and dt by
 * ref. Each combination spec then appends one weight-only row to dt, after the rows added for cut
 * specs.
 */
using System;
using System.Data;
using System.Windows.Forms;

using Publics;
namespace DataTables
{
	public partial class MingXiBiao : E_dgv
    {
        /// <summary>
        /// 断料优化组合
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void 断料优化组合(DataGridView dgv6, DataGridView dgv7)
        {
            DataTable 断料table = new DataTable();
            断料table.Columns.Add("规格", typeof(string));
            断料table.Columns.Add("总卷长", typeof(int));
            断料table.Columns.Add("数量", typeof(int));
            // Clone copies only the schema, so 组合table has the same three columns and starts
            // empty.
            DataTable 组合table = 断料table.Clone();

            // The loop stops one short of Rows.Count, so the grid's last row is never read. Rows
            // whose 完成卷长 is empty are skipped.
            for (int i = 0; i < dgv6.Rows.Count - 1; i++)
            {
                if (dgv6["完成卷长", i].Value.ToString() == "")
                {
                    continue;
                }
                DataRow dataRow;
                // Any value other than "是" in 是否断料组合 puts the row in 断料table.
                if (dgv6["是否断料组合", i].Value.ToString() != "是")
                {
                    dataRow = 断料table.NewRow();
                    dataRow["规格"] = dgv6["规格", i].Value;
                    dataRow["总卷长"] = dgv6["总卷长", i].Value;
                    dataRow["数量"] = dgv6["数量", i].Value;
                    断料table.Rows.Add(dataRow);
                }
                else
                {
                    dataRow = 组合table.NewRow();
                    dataRow["规格"] = dgv6["规格", i].Value;
                    dataRow["总卷长"] = dgv6["总卷长", i].Value;
                    dataRow["数量"] = dgv6["数量", i].Value;
                    组合table.Rows.Add(dataRow);
                }
            }//for end

            // ToTable(true, ...) returns the distinct 规格 values, one row per spec.
            DataTable vtable = 组合table.DefaultView.ToTable(true, new string[]
            {
                "规格"
            });
            DataTable table3 = 断料table.DefaultView.ToTable(true, new string[]
            {
                "规格"
            });

            DataTable scopy = new DataTable();
            scopy.Columns.Add("规格", typeof(string));
            scopy.Columns.Add("卷长", typeof(string));
            scopy.Columns.Add("组合", typeof(string));
            scopy.Columns.Add("根数", typeof(string));
            scopy.Columns.Add("余材", typeof(string));
            scopy.Columns.Add("总量", typeof(string));
            scopy.Columns.Add("重量", typeof(string));
            // dt gets the same seven string columns as scopy.
            DataTable dt = scopy.Clone();

            for (int i = 0; i < table3.Rows.Count; i++)
            {
                string text = table3.Rows[i][0].ToString();
                DataRow[] dataRows = 断料table.Select(string.Concat(new string[]
                {
                    "规格='",
                    text,
                    "'"
                }));
                if (dataRows.Length <= 0)
                {
                    continue;
                }
                DataTable 重量 = 断料table.Clone();
                for (int k = 0; k < dataRows.Length; k++)
                {
                    重量.ImportRow(dataRows[k]);
                }

                string has = Publics.GlobalSetup.has_yccd[text].ToString();
                // A setting shorter than 4 characters is replaced by "0/0". For example, "6/12"
                // gives qidian 6 and mubiaojing 12.
                if (has.Length < 4)
                {
                    has = "0/0";
                }
                string[] mubiaojingarray = has.Split(new char[]
                {
                    '/'
                });
                int qidian = TextToInt(mubiaojingarray[0]);
                int mubiaojing = (mubiaojingarray.Length > 1) ? TextToInt(mubiaojingarray[1]) : 0;
                Comp comp = new Comp();
                DataTable ycTable = comp.LastFunction(重量, has, "总卷长");

                CalculateRemnantWheelMaterials(ycTable, text, qidian, ref scopy, ref dt);
                // The second pass runs whenever the setting contains a '/'. This includes the
                // "0/0" fallback, where it runs with 0.
                if (mubiaojingarray.Length > 1)
                {
                    CalculateRemnantWheelMaterials(ycTable, text, mubiaojing, ref scopy, ref dt);
                }
            }//for true rows.count end 计算断料并匹配其他指标结束

            for (int i = 0; i < vtable.Rows.Count; i++)
            {
                string vtext = vtable.Rows[i][0].ToString();
                int nnn = 0;
                for (int x = 0; x < 组合table.Rows.Count; x++)
                {
                    if (组合table.Rows[x][0].ToString() == vtext)
                    {
                        // Sums 总卷长 × 数量 over this spec's combination rows. For example, 1200×5 +
                        // 800×3 = 8400.
                        nnn += TextToInt(组合table.Rows[x][1].ToString()) * TextToInt(组合table.Rows[x][2].ToString());
                    }
                }
                DataRow dr = dt.NewRow();
                dr[0] = vtext;
                // The lookup key is the spec with its first character removed.
                float smoney = TextToNum(TableSetup.Has_gjzl[vtext.Substring(1)].ToString());
                // Weight is total × factor / 1,000,000, rounded to 3 decimals. With factor 2.5, a
                // total of 8400 gives 0.021. Only columns 0 and 6 of this row are set.
                dr[6] = Math.Round(nnn * smoney / 1000000f, 3);
                dt.Rows.Add(dr);
            }

            // dgv7 is cleared before the new results are shown.
            清空表格(dgv7);
            显示断料结果(scopy, dt, dgv7);
        }
    }

}//namespace
