/*
 * Builds a grid whose second column is the row-property column named by TableSetup.ColRp. It opens
 * the row format dialog on that grid with row 0 current, picks a size and two alignments in the
 * dialog's combo boxes, and clicks OK. It then reads the RowProp back from the byte array stored
 * in that cell, and also checks that the chosen size was copied into the shared
 * TableSetup.Hsx_ztdx default.
 */
using System.Windows.Forms;
using DataTables;
using Xunit;

namespace DataTables.Tests
{
    // Job: row format (RowSetupForm) writes the row's RowProp and the shared defaults.
    public class RowFormatTests
    {
        /// <summary>
        /// Reads a non-public instance field by reflection. GetField returns null for an unknown
        /// name, so a renamed control makes this throw rather than return a default.
        /// </summary>
        static T Field<T>(object o, string name) =>
            (T)o.GetType().GetField(name, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).GetValue(o);

        [Fact]
        public void OkStoresFontSizeAndAlignmentInTheRow()
        {
            var g = new TongYongBiao();
            g.NewTable_noSort(new[] { "name", TableSetup.ColRp }, new[] { "构件", "" }, new[] { 80, 40 }, 25);
            g.Rows.Add("梁", "");
            new Form().Controls.Add(g);
            g.CurrentCell = g[0, 0];

            var form = new RowSetupForm(g);
            form.Show();
            Field<ComboBox>(form, "ComboBoxT").Text = "12";
            Field<ComboBox>(form, "ComboBoxH").Text = "中央";
            Field<ComboBox>(form, "ComboBoxV").Text = "下詰";
            Field<Button>(form, "OK_btn").PerformClick();

            RowProp rp = RowProp.Read_RowProp((byte[])g[TableSetup.ColRp, 0].Value);
            Assert.Equal(12, rp.FontSize);
            Assert.Equal("2", rp.ImageAlign);
            Assert.Equal("1", rp.FontAlign);
            Assert.Equal(12, TableSetup.Hsx_ztdx);
        }
    }
}
