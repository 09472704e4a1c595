/*
 * Tests two order grids built on E_dgv. One test fires their context-menu handlers through
 * reflection, and another renders a grid to a bitmap. Menu reproduces a right-click command: it
 * sets the clicked-cell fields, then raises the strip's item-click event for a new item that
 * carries the command text.
 */
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DataTables;
using Ediagram;
using Xunit;
using static DataTables.Tests.Dialogs;

namespace DataTables.Tests
{
    // Job: the processing-order grids: JiaGongDan's menu marks finished rows and clears them,
    // JiaGongDanX draws a row's bar shape in its drawing column.
    public class OrderGridTests
    {
        /// <summary>
        /// Builds an L shape with two lengths and serializes it with List_diagram.ExWrite,
        /// producing the byte form the grids keep in a cell.
        /// </summary>
        static byte[] Shape()
        {
            var shape = new List_diagram { shuoming = "L形" };
            shape.Cdu.AddRange(new[] { "3000", "250" });
            return List_diagram.ExWrite(shape);
        }

        // The grid's menu command as clicked on cell (row, col); col -1 is the row header.
        static void Menu(JiaGongDan g, string command, int row, int col)
        {
            // curRow and curCol are private to E_dgv, so they are set through that base type. The
            // menu handlers read them as the clicked cell.
            typeof(E_dgv).GetField("curRow", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).SetValue(g, row);
            typeof(E_dgv).GetField("curCol", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).SetValue(g, col);
            var strip = Field<ContextMenuStrip>(g, "contextMenuStrip1");
            var item = new ToolStripMenuItem(command);
            // The item is added so that the clicked item belongs to the strip, as a real menu item
            // would.
            strip.Items.Add(item);
            typeof(ToolStrip).GetMethod("OnItemClicked", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                .Invoke(strip, new object[] { new ToolStripItemClickedEventArgs(item) });
        }

        [Fact]
        public void MenuMarksTheSelectedRowsFinishedAndClearsThem()
        {
            var g = new JiaGongDan();
            g.NewTable(new[] { "a", "进度条" }, new[] { "编号", "进度" }, new[] { 60, 200 });
            g.Rows.Add("1", Shape());
            g.Rows.Add("2", null);
            new Form().Controls.Add(g);
            // The finished-row colour is read by name from TableSetup.Lb_bjys, so the marked row
            // should turn MistyRose.
            TableSetup.Lb_bjys = "MistyRose";
            g.Rows[1].Selected = true;
            Menu(g, "添加完成行", 1, -1);
            Assert.Equal(Color.MistyRose, g.Rows[1].DefaultCellStyle.BackColor);
            // The selection is set again before the second command, so that command acts on row 1.
            g.Rows[1].Selected = true;
            Menu(g, "清空完成行", 1, -1);
            Assert.Equal(Color.White, g.Rows[1].DefaultCellStyle.BackColor);
        }

        [Fact]
        public void CancellingTheChartInputKeepsTheCells()
        {
            var g = new JiaGongDan();
            // the weight step after each cell reads columns whose names were hollowed to ""
            g.NewTable(new[] { "a", "进度条", "" }, new[] { "编号", "进度", "" }, new[] { 60, 200, 60 });
            g.Rows.Add("1", "A*B");
            new Form().Controls.Add(g);
            g.ClearSelection();
            g[1, 0].Selected = true;
            // Answer closes the modal input box, which counts as cancelling, so the cell text must
            // stay unchanged.
            Answer(() => Menu(g, "画产能图", 0, 1));     // the input box is cancelled
            Assert.Equal("A*B", g[1, 0].Value);
        }

        [Fact]
        public void DrawingColumnShowsTheRowsShape()
        {
            // PubConstant's names stand for the hidden column names
            string[] columns = { "a", "b", "c", PubConstant.pic, PubConstant.draw };
            // Counts dark pixels (brightness under 0.5) inside column c's cell, staying 2 pixels
            // in from each edge so grid lines are not counted. The shape bytes are always in the
            // draw column; only the pic column differs between the two calls.
            int DarkInCell(bool withShape)
            {
                var g = new JiaGongDanX();
                g.NewTable(columns, columns, new[] { 60, 60, 200, 60, 60 });
                g.Rows.Add("1", "", "", withShape ? "图" : "", Shape());
                g.Rows[0].Height = 60;
                var form = new Form { Width = 600, Height = 200 };
                g.Dock = DockStyle.Fill;
                form.Controls.Add(g);
                // The form is shown so that the grid lays itself out and GetCellDisplayRectangle
                // returns a real area.
                form.Show();
                using (var bmp = new Bitmap(600, 200))
                {
                    g.DrawToBitmap(bmp, new Rectangle(0, 0, 600, 200));
                    Rectangle cell = g.GetCellDisplayRectangle(2, 0, false);
                    form.Close();
                    int dark = 0;
                    for (int x = cell.Left + 2; x < cell.Right - 2; x++)
                        for (int y = cell.Top + 2; y < cell.Bottom - 2; y++)
                            if (bmp.GetPixel(x, y).GetBrightness() < 0.5f) dark++;
                    return dark;
                }
            }
            Assert.Equal(0, DarkInCell(false));
            // Together the two checks show that the shape appears in column c only when the pic
            // column holds 图.
            Assert.True(DarkInCell(true) > 20);
        }
    }
}
