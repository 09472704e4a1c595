using System;
using System.Collections.Generic;
using System.Web.Script.Serialization;
using System.Windows.Forms;

namespace DataTables
{
    /// <summary>
    /// The processing-price dialog: TableSetup.Jgdj (a JSON list of ten-field records, see
    /// TableSetup.SetJiaGongDanJia) in a grid; edits are written back when the dialog closes.
    /// </summary>
    public class JiaGongDanJia : Form
    {
        public TongYongBiao grid = new TongYongBiao { Dock = DockStyle.Fill };
        readonly JavaScriptSerializer json = new JavaScriptSerializer { MaxJsonLength = int.MaxValue };

        public JiaGongDanJia()
        {
            Text = "加工单价";
            Width = 900;
            Height = 500;
            string[] heads = { "订单", "数量", "模具", "材料", "工序", "规格", "尺寸", "说明", "料号", "单价" };
            grid.NewTable_noSort(heads, heads, new[] { 60, 40, 80, 100, 70, 160, 140, 160, 100, 60 }, 25);
            Controls.Add(grid);
            if (TableSetup.Jgdj == "") TableSetup.Jgdj = TableSetup.SetJiaGongDanJia();
            foreach (string[] r in json.Deserialize<List<string[]>>(TableSetup.Jgdj)) grid.Rows.Add(r);
            FormClosing += (s, e) => Save();
        }

        /// <summary>Writes the grid's rows back to TableSetup.Jgdj.</summary>
        public void Save()
        {
            var rows = new List<string[]>();
            for (int i = 0; i < grid.RowCount - 1; i++)
            {
                var r = new string[grid.ColumnCount];
                for (int j = 0; j < r.Length; j++) r[j] = Convert.ToString(grid[j, i].Value);
                rows.Add(r);
            }
            TableSetup.Jgdj = json.Serialize(rows);
            TableSetup.bool_save = true;
        }
    }
}
