/*
 * Shows a caller-supplied string in a centered, always-on-top window whose multiline text box
 * scrolls both ways and stretches with the form. The constructor only stores the text, and the
 * Load handler copies it into the box.
 */
#region 引用
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
#endregion

namespace Publics
{
    public partial class wenbenkuang : Form
    {
        private IContainer components;
        private TextBox textBox;
        private string content;

        #region 窗体设计器生成的代码
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(wenbenkuang));
            this.textBox = new TextBox();
            this.SuspendLayout();
            this.textBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.textBox.Font = new Font(StringTable.StringLookup.pIFxCpRCA9(24140), 10.5F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(134)));
            this.textBox.Location = new Point(16, 15);
            this.textBox.Margin = new Padding(4, 4, 4, 4);
            this.textBox.Multiline = true;
            this.textBox.Name = StringTable.StringLookup.pIFxCpRCA9(24148);
            this.textBox.ScrollBars = ScrollBars.Both;
            this.textBox.Size = new Size(788, 305);
            this.textBox.TabIndex = 0;
            this.AutoScaleDimensions = new SizeF(8F, 15F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(821, 336);
            this.Controls.Add(this.textBox);
            this.Icon = (Icon)resources.GetObject(StringTable.StringLookup.pIFxCpRCA9(24168));
            this.Margin = new Padding(4, 4, 4, 4);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.StringLookup.pIFxCpRCA9(24192);
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = StringTable.StringLookup.pIFxCpRCA9(24218);
            this.TopMost = true;
            this.Load += new EventHandler(this.wenbenkuang_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion

        public wenbenkuang(string txt)
        {
            this.components = null;
            uu3l2TK438HLBtgcR4a(this);
            InitializeComponent();
            // Held in a field until Load, because the text box is filled only there.
            this.content = txt;
        }

        private void wenbenkuang_Load(object sender, EventArgs e)
        {
            this.textBox.Text = this.content;
            // Puts the caret at the start with nothing selected, so the text is not shown
            // highlighted.
            this.textBox.Select(0, 0);
        }
    }
}
