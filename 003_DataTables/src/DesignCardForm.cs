using System;
using System.Windows.Forms;

namespace DataTables
{
    /// <summary>
    /// The label-card designer window: the LaPaiPanel with buttons to open and save a card
    /// template (the file Print_Card3 reads).
    /// </summary>
    public class DesignCardForm : Form
    {
        public LaPaiPanel panel = new LaPaiPanel { Dock = DockStyle.Fill };

        public DesignCardForm()
        {
            Text = "标牌设计";
            Width = 800;
            Height = 600;
            var open = new Button { Text = "打开", Dock = DockStyle.Left };
            var save = new Button { Text = "保存", Dock = DockStyle.Left };
            var bar = new Panel { Dock = DockStyle.Top, Height = 30 };
            bar.Controls.AddRange(new Control[] { save, open });
            Controls.Add(panel);
            Controls.Add(bar);
            open.Click += (s, e) =>
            {
                using (var dlg = new OpenFileDialog { Filter = "标牌(*.lp)|*.lp" })
                    if (dlg.ShowDialog() == DialogResult.OK) panel.OpenFile(dlg.FileName);
            };
            save.Click += (s, e) =>
            {
                using (var dlg = new SaveFileDialog { Filter = "标牌(*.lp)|*.lp" })
                    if (dlg.ShowDialog() == DialogResult.OK) panel.Save(dlg.FileName, "");
            };
        }
    }
}
