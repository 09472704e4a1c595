using System.Reflection;
using System.Windows.Forms;
using DataTables;
using Ediagram;
using Xunit;

namespace DataTables.Tests
{
    // Job: the detail grid's key commands find their columns (CBale, TableSetup.Lb_SPBH) among
    // those NewTable gives it.
    public class DetailKeyTests
    {
        static void Raise(MingXiBiao d, string name, object e) =>
            typeof(DataGridView).GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic, null, new[] { e.GetType() }, null).Invoke(d, new[] { e });

        [Fact]
        public void ClickOnTheShapeReadsTheRowPropAndAltPlusResizesTheRow()
        {
            var d = ProjectTableTests.NewDetail();
            d.Rows.Add(); d.Rows.Add(); d.Rows.Add();
            var shape = new List_diagram { shuoming = "L形" };
            shape.Cdu.AddRange(new[] { "3000", "250" });
            d[1, 1].Value = List_diagram.ExWrite(shape);
            d[11, 1].Value = RowProp.Write_RowProp(new RowProp { RowH = 30, FontSize = 9 }, "");
            var form = new Form();
            form.Controls.Add(d);        // the row height's tip needs the grid's form; not shown, as
                                         // Mono closes a painted detail grid (README)
            // the cell editor reads the row's RowProp, then Alt+ enlarges the shape's text and
            // sets the row to the shape's height (40, and 1.5 for the larger text, rounded up by ceiling)
            Raise(d, "OnCellMouseDown", new DataGridViewCellMouseEventArgs(1, 1, 5, 5, new MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)));
            Raise(d, "OnKeyDown", new KeyEventArgs(Keys.Alt | Keys.Add));
            Assert.Equal(43, d.Rows[1].Height);
            Assert.Equal(new[] { "3000", "250" }, List_diagram.GetAllCdu(d[1, 1].Value));
            form.Dispose();              // with its tip, which would cancel a later save dialog
        }

        [Fact]
        public void AltPlusTwiceAltMinusOnceResizeTheLengthsTextAndItIsKept()
        {
            foreach (string[] lengths in new[] { new[] { "250", "3000", "250" }, new[] { "6000" } })
            {
                var d = ProjectTableTests.NewDetail();
                d.Rows.Add();
                var shape = new List_diagram();
                shape.Cdu.AddRange(lengths);
                d[1, 0].Value = List_diagram.ExWrite(shape);
                d[11, 0].Value = RowProp.Write_RowProp(new RowProp { RowH = 30, FontSize = 9 }, "");
                var form = new Form();
                form.Controls.Add(d);
                Raise(d, "OnCellMouseDown", new DataGridViewCellMouseEventArgs(1, 0, 5, 5, new MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)));
                var text = new System.Collections.Generic.List<int>();
                var rows = new System.Collections.Generic.List<int>();
                foreach (Keys k in new[] { Keys.Add, Keys.Add, Keys.Subtract })
                {
                    Raise(d, "OnKeyDown", new KeyEventArgs(Keys.Alt | k));
                    List_diagram back = List_diagram.ExRead(d[1, 0].Value);   // as saved and reopened
                    text.Add(back.textHeight);
                    Assert.Equal(d.ceiling(System.Math.Max(back.diaHeight, back.textHeight), 1), d.Rows[0].Height);
                    rows.Add(d.Rows[0].Height);
                }
                Assert.Equal(new[] { 15, 17, 15 }, text);   // 9 pt: 14
                Assert.True(rows[0] < rows[1] && rows[2] == rows[0]);
                form.Dispose();
            }
        }
    }
}
