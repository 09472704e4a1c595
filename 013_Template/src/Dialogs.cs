/*
 * Builds small modal forms on one base class that lays out label and text-box pairs in a
 * two-column table above a strip holding OK and Cancel buttons, both of which set DialogResult.
 * Each subclass adds its rows in its constructor. Most expose the box text through read-only
 * properties for the caller to read after ShowDialog. Others parse the boxes in OnFormClosed and
 * write the results to static settings or public fields. Parsing always goes through TryParse, so
 * unreadable input keeps an old value or gives zero instead of throwing.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Snow;

namespace Template
{
    /// <summary>
    /// The panel's small dialogs, whose designer files are lost, in their plainest working form:
    /// labelled text boxes in rows, with OK and Cancel.
    /// </summary>
    public class TxtDialog : Form
    {
        /// <summary>
        /// Two columns, so each AddRow call fills one row, with the label in column 0 and the box
        /// in column 1; a control added directly, such as a bare label, takes a single cell.
        /// </summary>
        protected TableLayoutPanel rows = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, AutoSize = true };

        public TxtDialog(string title)
        {
            Text = title;
            StartPosition = FormStartPosition.CenterParent;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = MaximizeBox = false;
            // This is only a starting size; with AutoSize and GrowAndShrink the form then fits
            // itself to the table and the button strip.
            ClientSize = new Size(320, 60);
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            Button ok = new Button { Text = "确定", DialogResult = DialogResult.OK };
            Button cancel = new Button { Text = "取消", DialogResult = DialogResult.Cancel };
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, AutoSize = true, FlowDirection = FlowDirection.RightToLeft };
            // With right-to-left flow the first control added sits at the right edge, so Cancel
            // ends up rightmost and OK to its left.
            buttons.Controls.AddRange(new Control[] { cancel, ok });
            Controls.Add(rows);
            Controls.Add(buttons);
            // Enter and Esc close the form with the OK or Cancel result; in a multiline box with
            // AcceptsReturn, Enter inserts a newline instead.
            AcceptButton = ok;
            CancelButton = cancel;
        }

        protected TextBox AddRow(string label, string text, bool multiline = false)
        {
            // A null text is shown as an empty box.
            TextBox box = new TextBox { Text = text ?? "", Width = 220, Multiline = multiline };
            if (multiline)
            {
                box.ScrollBars = ScrollBars.Both;
                box.WordWrap = false;
                box.Height = 240;
                box.AcceptsReturn = true;
            }
            rows.Controls.Add(new Label { Text = label, AutoSize = true, Anchor = AnchorStyles.Left });
            rows.Controls.Add(box);
            return box;
        }
    }

    /// <summary>Edits the quantity strings of one formwork entity (double-click).</summary>
    public class ShowTxt : TxtDialog
    {
        TextBox mianJi, diMianJi, tiJi, biaoGao, gaoDu, beiZhu;

        public ShowTxt(Entity e) : base("属性")
        {
            // Reads the property by name through reflection, so any Entity type works; a missing
            // property gives null, which AddRow turns into an empty box.
            Func<string, string> get = name =>
            {
                var p = e.GetType().GetProperty(name);
                return p == null ? null : Convert.ToString(p.GetValue(e, null));
            };
            mianJi = AddRow("面积", get("MianJi"));
            diMianJi = AddRow("底面积", get("DiMian"));
            tiJi = AddRow("体积", get("TiJi"));
            biaoGao = AddRow("标高", get("BiaoGao"));
            gaoDu = AddRow("高度", get("GaoDu"));
            beiZhu = AddRow("备注", get("BeiZhu"));
        }

        /// <summary>
        /// Returns the raw edited text unparsed; these are meant to be read after ShowDialog
        /// returns, since the boxes still exist then.
        /// </summary>
        public string MianJi { get { return mianJi.Text; } }
        public string DiMianJi { get { return diMianJi.Text; } }
        public string TiJi { get { return tiJi.Text; } }
        public string BiaoGao { get { return biaoGao.Text; } }
        public string GaoDu { get { return gaoDu.Text; } }
        public string BeiZhu { get { return beiZhu.Text; } }
    }

    /// <summary>Views and edits the link-beam table text.</summary>
    public class LLiangShow : TxtDialog
    {
        TextBox data;

        public LLiangShow(string text) : base("连梁表")
        {
            // Uses the multiline form: 240 pixels high, scrolling both ways and without wrapping,
            // so each table line stays on one line.
            data = AddRow("连梁", text, true);
        }

        public string Data { get { return data.Text; } }
    }

    /// <summary>Asks for the elevation that "change elevation" applies.</summary>
    public class BiaoGao_From : TxtDialog
    {
        TextBox biaoGao;

        public BiaoGao_From() : base("修改标高")
        {
            biaoGao = AddRow("标高", "0");
        }

        public double BiaoGao
        {
            get
            {
                double v;
                // A failed parse sets v to 0, so text such as "abc" gives elevation 0 rather than
                // an error.
                double.TryParse(biaoGao.Text, out v);
                return v;
            }
        }
    }

    /// <summary>
    /// The periodic save prompt: stops the panel's timer while it is shown (Funtion1), saves
    /// through ECommon.SaveFile on OK when SaveFile is set, and restarts the timer (Funtion).
    /// </summary>
    public class SaveTip : TxtDialog
    {
        public Action Funtion;
        public Action Funtion1;
        public bool SaveFile;

        public SaveTip() : base("保存提示")
        {
            // This label is the table's only control, so it fills column 0 of the first row.
            rows.Controls.Add(new Label { Text = "是否保存当前图纸?", AutoSize = true });
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // OnLoad fires before the form is first shown, so Funtion1 runs before the prompt
            // appears.
            if (Funtion1 != null) Funtion1();
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            base.OnFormClosed(e);
            // Saves only when OK was pressed and SaveFile is true; a Cancel, or OK with SaveFile
            // false, resets BanBox.jishu to 0 instead.
            if (DialogResult == DialogResult.OK && SaveFile) ECommon.SaveFile(false);
            else BanBox.jishu = 0;
            // Runs after either branch, so the callback fires however the dialog was closed.
            if (Funtion != null) Funtion();
        }
    }

    /// <summary>The formwork settings (EStep) that the panel's own boxes do not show.</summary>
    public class Mb_Step : TxtDialog
    {
        EStep step = EStep.GetModel();
        TextBox weiShu, wuCha, data6;

        public Mb_Step() : base("模板设置")
        {
            weiShu = AddRow("面积小数位数", step.MiWeiShu + "");
            wuCha = AddRow("识别误差", step.WuCha + "");
            data6 = AddRow("保存提示(分钟)", step.Data6 + "");
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            base.OnFormClosed(e);
            // On Cancel nothing is parsed and the configuration is not saved.
            if (DialogResult != DialogResult.OK) return;
            int v;
            // Each box is parsed on its own: bad text in one keeps that field's old value, while
            // the others still apply and SaveConfig still runs.
            if (int.TryParse(weiShu.Text, out v)) step.MiWeiShu = v;
            if (int.TryParse(wuCha.Text, out v)) step.WuCha = v;
            if (int.TryParse(data6.Text, out v)) step.Data6 = v;
            step.SaveConfig();
            // Copies the new values into these statics so that running code sees them without
            // reading the configuration again.
            YunSuan.MiJiWeiShu = step.MiWeiShu;
            ETemlate.Data6 = step.Data6;
        }
    }

    /// <summary>Plain about box. Its Tag is left unset (_3DModel.ss reads it).</summary>
    public class about : TxtDialog
    {
        public about() : base("关于")
        {
            rows.Controls.Add(new Label { Text = "模板计算" + EStep.vData, AutoSize = true });
        }
    }

    /// <summary>Asks for the name a new profile is saved under, beside its preview.</summary>
    public class proName : TxtDialog
    {
        TextBox txt;

        public proName(Image preview) : base("剖面名称")
        {
            rows.Controls.Add(new PictureBox { Image = preview, SizeMode = PictureBoxSizeMode.AutoSize });
            // The picture box is the table's first control; spanning both columns puts it alone on
            // the first row, so the name row starts below it.
            rows.SetColumnSpan(rows.Controls[0], 2);
            txt = AddRow("名称", "");
        }

        public string Txt { get { return txt.Text; } }
    }

    /// <summary>Stairs for the profile editor: equal steps of one tread and one riser.</summary>
    public class Stairs : TxtDialog
    {
        TextBox count, width, rise, banHou, gaoDu;
        public List<double> XArr;
        public List<double> YArr;
        public int BanHou;
        public double GaoDu;

        public Stairs() : base("楼梯")
        {
            count = AddRow("踏步数", "10");
            width = AddRow("踏步宽", "260");
            rise = AddRow("踏步高", "150");
            banHou = AddRow("板厚", "100");
            gaoDu = AddRow("高度", "0");
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            base.OnFormClosed(e);
            int n;
            double w, h;
            // The checks short-circuit in order, and XArr stays null whenever any of them fails.
            // For example, a step count of "0" returns at once. BanHou and GaoDu are out
            // arguments, so they can already be overwritten when a later parse fails.
            if (DialogResult != DialogResult.OK || !int.TryParse(count.Text, out n) || n < 1
                || !double.TryParse(width.Text, out w) || !double.TryParse(rise.Text, out h)
                || !int.TryParse(banHou.Text, out BanHou) || !double.TryParse(gaoDu.Text, out GaoDu))
                return;
            XArr = new List<double>();
            YArr = new List<double>();
            // For example, n=10, w=260 and h=150 give ten entries of 260 in XArr and ten of 150 in
            // YArr, one tread and one riser per step.
            for (int i = 0; i < n; i++) { XArr.Add(w); YArr.Add(h); }
        }
    }
}
