/*
 * Each test opens a Window whose grid has the listed numeric column names and loads a drawing and
 * a script of picks and typed answers through Cad. It then clicks one of the window's buttons and
 * checks the cells it wrote.
 */
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CadCore;
using Xunit;

namespace E.Tests
{
    // The CAD jobs on the CAD stand-in: a drawing and a script of what the user picks and types.
    public class CadTests
    {
        // MoBan.DataToDataGridView's columns (number first) and those DataCompute reads.
        static readonly int[] Added = { 74824, 74784, 74792, 74800, 74808, 74816, 74832, 74844, 74852, 74868, 74882, 74334, 74350, 74370, 74378, 74576, 74666 };

        static void Cad(string drawing, params string[] script)
        {
            // Both are static Current values, so each call replaces the drawing and script left by
            // an earlier test.
            Drawing.Current = Drawing.Read(new StringReader(drawing));
            CadScript.Current = CadScript.Parse(string.Join("\n", script));
        }

        [Fact]
        public void BuildRebarSchedule_AddsARowFromTypedRowNumbers()
        {
            using (Window w = new Window(Added.Concat(new[] { 3226, 3238 }).ToArray()))
            {
                w.Grid.Rows.Add();
                w.Grid["74824", 0].Value = "1";
                w.Grid["74784", 0].Value = "1";
                w.Grid["3226", 0].Value = "2.5";
                w.Grid["3238", 0].Value = "4";
                w.Get<TextBox>("inputBox").Text = "0.2";
                // Group type 2 (rows by number), row 1, the closing id text, then 0 ends.
                Cad("", "int 2", "string 1", "string 3146", "int 0");
                w.Click("newButton");
                // Three rows: the typed row, the row the button added, and the new-row
                // placeholder.
                Assert.Equal(3, w.Grid.RowCount);
                Assert.Equal("3152", w.Cell(74832, 1));
                Assert.Equal("1", w.Cell(74844, 1));
                // The added row's cell text up to its first 3162 is compared, after a leading 3,
                // with row 0's 2.5 and 4 and the typed 0.2, joined by fixed numeric pieces.
                Assert.Equal("3218" + "2.5" + "3232" + "4" + "3244" + "0.2", "3" + w.Cell(74852, 1).Split(new[] { "3162" }, System.StringSplitOptions.None)[0]);
                Assert.StartsWith("3204", w.Cell(74868, 1));
                Assert.Empty(w.Shown);
            }
        }

        [Fact]
        public void PickRebarPoints_JoinsThePickedTextsIntoTheCell()
        {
            using (Window w = new Window(1414))
            {
                w.Grid.Rows.Add();
                w.Grid.CurrentCell = w.Grid["1414", 0];
                // Two texts, 1200 and 800, with ids 1 and 2, which the script's select line picks.
                Cad("TEXT\tid=1\tat=0,0\theight=100\ttext=1200\nTEXT\tid=2\tat=500,0\theight=100\ttext=800",
                    "int 1", "select 1 2");
                w.Click("copyButton");
                // The picked texts are joined in selection order with 3286 between them.
                Assert.Equal("1200" + "3286" + "800", w.Cell(1414, 0));
                // After the cell is written, the save button is enabled.
                Assert.True(w.Get<ToolStripButton>("SaveButton").Enabled);
            }
        }
    }
}
