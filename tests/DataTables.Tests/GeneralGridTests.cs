using System.Data;
using System.IO;
using DataTables;
using Xunit;

namespace DataTables.Tests
{
    // Job: the general grid (TongYongBiao) as 005 uses it: numbers from text, undo/redo, the
    // grid saved to and opened from a binary file.
    public class GeneralGridTests
    {
        static TongYongBiao NewGrid()
        {
            var g = new TongYongBiao();
            g.NewTable_noSort(new[] { "name", "qty" }, new[] { "构件", "数量" }, new[] { 80, 60 }, 30);
            return g;
        }

        [Fact]
        public void TextReadsAsNumbersAndEvalRounds()
        {
            var g = NewGrid();
            Assert.Equal(12.5f, g.TextToNum("长12.5m"));
            Assert.Equal(3, g.TextToInt("KL-3"));
            Assert.Equal(0, g.TextToInt(""));
            Assert.Equal("3.14", g.Eval("3.14159", 2));
        }

        [Fact]
        public void UndoGoesBackOneSnapshotAndRedoForward()
        {
            var g = NewGrid();
            // The grid's constructor starts a worker that saves once; a late one would add a snapshot of its own.
            System.Threading.Thread.Sleep(300);
            g.Rows.Add("梁", "1");
            g.SaveTemp();
            g.Rows.Add("板", "2");
            g.SaveTemp();

            g.Undos();
            Assert.Equal(1, g.RowCount - 1);
            Assert.Equal("梁", g[0, 0].Value);
            g.Undos();                       // nothing older: stays
            Assert.Equal(1, g.RowCount - 1);

            g.Rework();
            Assert.Equal(2, g.RowCount - 1);
            Assert.Equal("板", g[0, 1].Value);
        }

        [Fact]
        public void GridSavedAsBinaryOpensWithTheSameCells()
        {
            var g = NewGrid();
            g.Rows.Add("梁", "1");
            g.Rows.Add("柱", null);
            string file = Path.GetTempFileName();
            g.BinarySerialize(file, g.DataGridViewToDataTable(g));

            var back = NewGrid();
            back.DataTableToDataGridView((DataTable)back.BinaryDeserialize(file), back);
            Assert.Equal(2, back.RowCount - 1);
            Assert.Equal("柱", back[0, 1].Value);
            Assert.Equal("1", back[1, 0].Value);
            Assert.Equal(System.DBNull.Value, back[1, 1].Value);
        }

        [Fact]
        public void BinaryFileHoldingAnotherTypeIsRefused()
        {
            var g = NewGrid();
            string file = Path.GetTempFileName();
            g.BinarySerialize(file, new System.Drawing.Point(3, 4));   // no grid file holds a point
            object back = "";
            var messages = Dialogs.Answer(() => back = g.BinaryDeserialize(file));
            Assert.Null(back);
            Assert.Single(messages);
        }
    }
}
