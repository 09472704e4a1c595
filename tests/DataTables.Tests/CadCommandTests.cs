/*
 * These tests fill an eleven-column line table through NewTable_noSort and check the single string
 * TableToCAD makes from its rows. The expected text shows each row's parts joined by asterisks and
 * rows joined with no separator. It also shows the joints written into the JiTouZuo cell appearing
 * in parentheses with the JuLi value.
 */
using System.Linq;
using System.Windows.Forms;
using DataTables;
using Ediagram;
using Xunit;

namespace DataTables.Tests
{
    // Job: export to CAD (TableToCAD): rows of the line table become one command string.
    public class CadCommandTests
    {
        [Fact]
        public void RowsBecomeCommandsWithLayerAndLabel()
        {
            var g = new TongYongBiao();
            string[] cols = { "JieDianGuiGe", "Duan_Zhu", "TF201", "TF", "TF3", "TF001", "JiTouZuo", "TF2", "JuLi", "TF4", "TF5" };
            g.NewTable_noSort(cols, cols, Enumerable.Repeat(50, cols.Length).ToArray(), 25);
            var joints = new List_diagram();
            joints.Jtou.AddRange(new[] { "A", "B" });
            g.Rows.Add("G1", "Z1", "x", "LINE", "12", "电力", List_diagram.ExWrite(joints), "100*200", "50", "", "");
            g.Rows.Add("G2", "Z2", "x", "S", "7", "通信", null, "30", "", "", "");
            g.Rows.Add("", "Z3", "x", "LINE", "1", "电力", null, "5", "", "", "");   // ends the run

            string text = new MingXiBiao().TableToCAD(g, 0);

            // The second row gives ST307: the first two letters of TF, then TF2 "30", then TF3
            // "7". The first row takes only the leading "100" of "100*200".
            Assert.Equal("LI10012*LI*电力*7(50/A/B)" + "ST307*ST*通信", text);
        }

        [Fact]
        public void ARowWithoutSizeStillBecomesACommand()
        {
            var g = new TongYongBiao();
            string[] cols = { "JieDianGuiGe", "Duan_Zhu", "TF201", "TF", "TF3", "TF001", "JiTouZuo", "TF2", "JuLi", "TF4", "TF5" };
            g.NewTable_noSort(cols, cols, Enumerable.Repeat(50, cols.Length).ToArray(), 25);
            g.Rows.Add("G1", "Z1", "x", "S", "7", "通信", null, null, "", "", "");
            // With TF2 null the size part is dropped and TF3 follows the prefix directly.
            Assert.Equal("ST7*ST*通信", new MingXiBiao().TableToCAD(g, 0));
        }
    }
}
