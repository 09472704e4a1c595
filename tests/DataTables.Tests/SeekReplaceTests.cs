/*
 * Fills a two-column grid with three rows, hides the third and makes column 0 current. It then
 * opens the search and replace dialog, types "KL" as the search text and "WKL" as the replacement,
 * and clicks the replace-all button. Only row 0 changes: row 1's "L2" has no match, and row 2
 * matches but is hidden, while the "KL" in column 1 lies outside the current column.
 */
using System.Windows.Forms;
using DataTables;
using Xunit;

namespace DataTables.Tests
{
    // Job: search and replace (SeekReplaceForm) over the current column of a grid.
    public class SeekReplaceTests
    {
        static T Field<T>(object o, string name) =>
            (T)o.GetType().GetField(name, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).GetValue(o);

        [Fact]
        public void ReplaceAllChangesEveryVisibleMatchInTheColumn()
        {
            var g = new TongYongBiao();
            g.NewTable_noSort(new[] { "name", "n" }, new[] { "构件", "数量" }, new[] { 80, 40 }, 25);
            g.Rows.Add("KL1", "KL");
            g.Rows.Add("L2", "2");
            g.Rows.Add("KL3", "3");
            g.Rows[2].Visible = false;
            new Form().Controls.Add(g);
            g.CurrentCell = g[0, 0];

            var form = new SeekReplaceForm(g);
            form.Show();
            Field<ComboBox>(form, "comboBox2").Text = "KL";
            Field<ComboBox>(form, "comboBox1").Text = "WKL";
            Field<Button>(form, "button3").PerformClick();

            Assert.Equal("WKL1", g[0, 0].Value);
            Assert.Equal("L2", g[0, 1].Value);
            Assert.Equal("KL3", g[0, 2].Value);      // hidden rows are left
            Assert.Equal("KL", g[1, 0].Value);       // other columns too
            // The count in the label matches the single changed cell, so a hidden or off-column
            // match is not counted either.
            Assert.Equal("Replaced 1 item(s)", Field<Label>(form, "label3").Text);
            form.Close();
        }
    }
}
