using System.Linq;
using System.Windows.Forms;
using DataTables;
using Xunit;

namespace DataTables.Tests
{
    // Job: grid editing through E_dgv's right-click menu, and the grid as JSON.
    public class GridMenuTests
    {
        // A grid in a window, clicked the way the user clicks it.
        class Grid : E_dgv
        {
            public Grid()
            {
                NewTable(new[] { "a", "b" }, new[] { "A", "B" }, new[] { 60, 60 });
                new Form().Controls.Add(this);
                CreateControl();
            }
            // What a click on a row header records (Mono's grid refuses a synthetic header click).
            public void RowHeaderClicked(int row) { curRow = row; curCol = -1; }
            // A left click inside a cell (row -1: its column header), as the mouse gives it.
            public void ClickAt(int col, int row)
            {
                System.Drawing.Rectangle r = GetCellDisplayRectangle(col, row, false);
                var m = new MouseEventArgs(MouseButtons.Left, 1, r.X + 5, r.Y + 5, 0);
                OnMouseDown(m); OnMouseUp(m); OnMouseClick(m);
            }
            public ComboBox Filter => comboBox1;
            // The menu texts are hidden ids; the handler reads the plain command texts.
            public void Menu(string command)
            {
                var item = new ToolStripMenuItem(command);
                contextMenuStrip1.Items.Add(item);
                // what the strip does when one of its items is clicked
                typeof(ToolStrip).GetMethod("OnItemClicked", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                    .Invoke(contextMenuStrip1, new object[] { new ToolStripItemClickedEventArgs(item) });
            }
        }

        static Grid Filled()
        {
            var g = new Grid();
            g.Rows.Add("1", "梁");
            g.Rows.Add("2", "板");
            g.Rows.Add("3", "柱");
            return g;
        }

        [Fact]
        public void CopiedRowsPasteOverTheSelectedRows()
        {
            var g = Filled();
            g.RowHeaderClicked(0);
            g.ClearSelection();
            g.Rows[0].Selected = true;
            g.Menu("复制所选行");
            Assert.Single(TableSetup.copyRow);

            g.ClearSelection();
            g.Rows[2].Selected = true;
            g.Menu("粘贴所选行");
            Assert.Equal("1", g[0, 2].Value);
            Assert.Equal("梁", g[1, 2].Value);
        }

        [Fact]
        public void DeleteRowsAndHideSelectedRows()
        {
            var g = Filled();
            g.RowHeaderClicked(1);
            g.ClearSelection();
            g.Rows[1].Selected = true;
            g.Menu("删除所选行");
            Assert.Equal(2, g.RowCount - 1);
            Assert.Equal("柱", g[1, 1].Value);

            g.ClearSelection();
            g.Rows[0].Selected = true;
            g.Menu("显示选中行");               // as written, it hides the selected rows
            Assert.False(g.Rows[0].Visible);
            Assert.True(g.Rows[1].Visible);
        }

        [Fact]
        public void ADataCellClickSelectsTheCell_AHeaderClickOpensTheFilter()
        {
            var g = Filled();
            g.FindForm().Show();
            g.ClickAt(1, 1);
            Assert.Same(g[1, 1], g.CurrentCell);
            Assert.False(g.Filter.Visible);
            g.ClickAt(1, -1);
            Assert.True(g.Filter.Visible);
            Assert.True(g.Filter.Items.Contains("板"));
            g.FindForm().Dispose();
        }

        // The first cells of the rows left visible, sorted and joined by commas.
        static string Shown(DataGridView g) =>
            string.Join(",", g.Rows.Cast<DataGridViewRow>().Where(r => !r.IsNewRow && r.Visible).Select(r => r.Cells[0].Value).OrderBy(v => v));

        [Fact]
        public void BlankAndNonBlankFiltersKeepTheirRows()
        {
            var g = Filled();
            g[1, 1].Value = "";
            g.FindForm().Show();
            g.CurrentCell = null;
            g.ClickAt(1, -1);                           // the click also sorts the column
            // the two options' labels as the stand-in reads them
            g.Filter.Items.Add("8736");
            g.Filter.SelectedItem = "8736";            // blank cells only
            Assert.Equal("2", Shown(g));
            foreach (DataGridViewRow r in g.Rows) r.Visible = true;
            g.Filter.Items.Add("8748");
            g.Filter.SelectedItem = "8748";            // non-blank cells only
            Assert.Equal("1,3", Shown(g));
            g.FindForm().Dispose();
        }

        [Fact]
        public void AColumnWithADeletedCellStillFilters()
        {
            var g = Filled();
            g.FindForm().Show();
            g.ClickAt(1, 1);
            g.Menu("删除所选单元格");                    // the cell's value becomes null
            g.ClickAt(1, -1);
            Assert.True(g.Filter.Visible);
            g.Filter.SelectedItem = "梁";
            Assert.Equal("1", Shown(g));
            g.FindForm().Dispose();
        }

        [Fact]
        public void GridRoundTripsThroughJson()
        {
            var g = Filled();
            string json = E_dgv.DataGridViewToJson(g);
            var back = new Grid();
            back.JsonToDataGridView(back, json);
            Assert.Equal(3, back.RowCount - 1);
            Assert.Equal("板", back[1, 1].Value);
        }

        [Fact]
        public void AOneRowGridRoundTripsThroughJson()
        {
            var g = new Grid();
            g.Rows.Add("1", "梁");
            var back = new Grid();
            back.JsonToDataGridView(back, E_dgv.DataGridViewToJson(g));
            Assert.Equal(1, back.RowCount - 1);
            Assert.Equal("梁", back[1, 0].Value);
        }
    }
}
