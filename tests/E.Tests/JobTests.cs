using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Xunit;

namespace E.Tests
{
    public class JobTests
    {
        // The template grid's columns by the ids its readers name: those 008 fills, and those
        // MoBan.DataCompute reads.
        static readonly int[] Filled = { 1414, 1440, 1456, 1490, 1518, 1544, 1552, 1560 };
        static readonly int[] Computed = { 74334, 74350, 74370, 74378, 74576, 74666 };

        static DataTable Table(int[] ids, params object[][] rows)
        {
            DataTable t = new DataTable();
            foreach (int id in ids) t.Columns.Add(id.ToString());
            foreach (object[] r in rows) t.Rows.Add(r);
            return t;
        }

        static void Row(DataTable t, params string[] cells)
        {
            DataRow r = t.NewRow();
            foreach (string c in cells) r[c.Split('=')[0]] = c.Split('=')[1];
            t.Rows.Add(r);
        }

        [Fact]
        public void SetData_NormalisesMergesAndShowsTheQuantities()
        {
            using (Window w = new Window(Filled.Concat(Computed).ToArray()))
            {
                w.Get<Label>("codeLabel").Text = "楼》1366》梁";
                // 013's columns, then the ids NormalizeTable and SetData read.
                DataTable t = Table(new[] { 1724, 1742, 1750, 1824, 1936, 1950, 1964, 1982, 2000, 2014, 2028, 2036, 2050, 2058, 2076, 2094, 2112, 2536, 2550, 2564, 2578, 2592, 1426, 1448, 1472, 1504, 1526 });
                foreach (string c in new[] { "EType", "EName", "EMianJi", "ETiJi", "EBeiZhu" }) t.Columns.Add(c);
                // Sorted by 1824; a row merges into the one before it when 1936/1964/2000 of that
                // one equal 1950/1982/2014 of its own; 2536 starts a group.
                Row(t, "1724=x", "1824=1", "1936=k", "1964=k", "2000=k", "2036=1.2", "2536=柱", "1426=Z1", "1448=1.2");
                Row(t, "1724=x", "1824=2", "1950=k", "1982=k", "2014=k", "2050=0.8", "2536=柱", "1426=Z1", "1448=0.8");
                Row(t, "1824=3", "1950=m", "2536=梁", "1426=L1", "1448=3");
                Row(t, "1824=4", "1950=n", "2536=板", "1426=B1", "1448=2");
                w.Form.SetData(t);
                // Z1's two rows merged into one (area 1.2 and 0.8 joined by the hidden separator),
                // a group header before each group: 柱 header, Z1, 梁 header, L1, 板 header, B1.
                Assert.Equal(new[] { "", "Z1", "", "L1", "", "B1" }, Enumerable.Range(0, 6).Select(r => w.Cell(1414, r)));
                Assert.Equal(7, w.Grid.RowCount);
                Assert.Empty(w.Shown);
                Assert.False(w.Get<ToolStripButton>("SaveButton").Enabled);
            }
        }
    
        [Fact]
        public void Import_ReadsTheExchangeFile_ThenFillsTheGrid()
        {
            using (Window w = new Window(4546, 4554, 4578, 4594, 4626, 74334, 74350, 74370, 74378, 74576, 74666))
            {
                w.Get<Label>("codeLabel").Text = "楼》3470》梁";
                // 009's exchange file: [length][UTF-16 bytes as 255 - b] per record.
                using (FileStream f = File.Create("3518"))
                {
                    byte[] text = Encoding.Unicode.GetBytes("KL12:2:A:B");
                    f.Write(BitConverter.GetBytes((short)text.Length), 0, 2);
                    f.Write(text.Select(b => (byte)(255 - b)).ToArray(), 0, text.Length);
                }
                try
                {
                    w.Click("openButton");
                    // The record is read; its fields go to columns named by other hidden ids than
                    // the table's, so the import stops there and keeps the file.
                    Assert.Contains("3680", Assert.Single(w.Shown));
                    Assert.True(File.Exists("3518"));
                }
                finally
                {
                    File.Delete("3518");
                }
                w.Shown.Clear();
                DataTable t = Table(new[] { 3954, 4016, 4028, 4130, 4480, 4566, 4586, 4610, 4640 });
                Row(t, "3954=1", "4016=a", "4480=1", "4566=KL1", "4586=2");
                Row(t, "3954=2", "4028=b", "4480=2", "4566=KL2", "4586=3");
                w.Call("FillTemplate", t);
                Assert.Equal(new[] { "1", "KL1", "2" }, new[] { 4546, 4554, 4578 }.Select(c => w.Cell(c, 0)));
                Assert.Equal(new[] { "2", "KL2", "3" }, new[] { 4546, 4554, 4578 }.Select(c => w.Cell(c, 1)));
                Assert.Empty(w.Shown);
            }
        }
    }
}
