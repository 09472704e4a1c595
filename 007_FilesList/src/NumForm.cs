using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace FilesList
{
    /// <summary>
    /// The statistics window of the template tree: dt holds one row per node (节点) with its
    /// totals (合计, 偏移); a row that names a colour (颜色) is painted in it.
    /// </summary>
    public class NumForm : Form
    {
        public DataTable dt;
        public DataGridView grid = new DataGridView();

        public NumForm()
        {
            Text = "统计";
            ClientSize = new Size(520, 420);
            grid.Dock = DockStyle.Fill;
            grid.ReadOnly = true;
            grid.AllowUserToAddRows = false;
            grid.RowHeadersVisible = false;
            grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            Controls.Add(grid);
            Load += (s, e) => grid.DataSource = dt;
            grid.DataBindingComplete += (s, e) =>
            {
                grid.Columns["颜色"].Visible = false;
                foreach (DataGridViewRow row in grid.Rows)
                {
                    string color = row.Cells["颜色"].Value as string;
                    if (!string.IsNullOrEmpty(color))
                        row.DefaultCellStyle.BackColor = ColorTranslator.FromHtml(color);
                }
            };
        }
    }
}
