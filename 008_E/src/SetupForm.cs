/*
 * Edits a shared MB_Setup print-settings object through a dialog. Load copies its title, footer,
 * four margins and five flags into the controls. FormClosing copies them back and writes the
 * object to an XML file under the application's startup directory. The preview button reuses the
 * closing handler, so previewing also saves, then hands the settings and the MoBan grid to
 * Print_MoBan. Callers must assign m_setup, and moban for preview, before showing the form.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using CryptoUtilities;
using DataTables;

namespace E筋模板
{
	public partial class SetupForm : System.Windows.Forms.Form
	{
		private System.ComponentModel.IContainer components = null;

		private System.Windows.Forms.CheckBox spjzCheckBox;

		private System.Windows.Forms.CheckBox myybtCheckBox;

		private System.Windows.Forms.CheckBox dysjCheckBox;

		private System.Windows.Forms.Label titleLabel;

		private System.Windows.Forms.Label marginLabel;

		private System.Windows.Forms.TextBox footerTextBox;

		private System.Windows.Forms.TextBox titleTextBox;

		private System.Windows.Forms.TextBox marginTopTextBox;

		private System.Windows.Forms.Label footerLabel;

		private System.Windows.Forms.TextBox marginBottomTextBox;

		private System.Windows.Forms.TextBox marginLeftTextBox;

		private System.Windows.Forms.TextBox marginRightTextBox;

		private System.Windows.Forms.Label marginBottomLabel;

		private System.Windows.Forms.Label marginLeftLabel;

		private System.Windows.Forms.Label marginRightLabel;

		private System.Windows.Forms.CheckBox hxdyCheckBox;

		private System.Windows.Forms.Button showButton;

		private System.Windows.Forms.CheckBox hbxtbhCheckBox;

		public DataGridView ResultGrid;

		public MoBan moban;

		public MB_Setup m_setup;

		public SetupForm()
		{
			InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// The margin boxes get designer default text here, which Load then replaces with the
		/// stored values.
		/// </summary>
		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(SetupForm));
			this.spjzCheckBox = new CheckBox();
			this.myybtCheckBox = new CheckBox();
			this.dysjCheckBox = new CheckBox();
			this.titleLabel = new Label();
			this.marginLabel = new Label();
			this.footerTextBox = new TextBox();
			this.titleTextBox = new TextBox();
			this.marginTopTextBox = new TextBox();
			this.footerLabel = new Label();
			this.marginBottomTextBox = new TextBox();
			this.marginLeftTextBox = new TextBox();
			this.marginRightTextBox = new TextBox();
			this.marginBottomLabel = new Label();
			this.marginLeftLabel = new Label();
			this.marginRightLabel = new Label();
			this.hxdyCheckBox = new CheckBox();
			this.showButton = new Button();
			this.hbxtbhCheckBox = new CheckBox();
			this.SuspendLayout();

			this.spjzCheckBox.AutoSize = true;
			this.spjzCheckBox.Location = new Point(114, 169);
			this.spjzCheckBox.Margin = new Padding(4);
			this.spjzCheckBox.Name = CryptoHelper.DecodeString(0);
			this.spjzCheckBox.Size = new Size(89, 19);
			this.spjzCheckBox.TabIndex = 6;
			this.spjzCheckBox.Text = CryptoHelper.DecodeString(30);
			this.spjzCheckBox.UseVisualStyleBackColor = true;

			this.myybtCheckBox.AutoSize = true;
			this.myybtCheckBox.Location = new Point(114, 207);
			this.myybtCheckBox.Margin = new Padding(4);
			this.myybtCheckBox.Name = CryptoHelper.DecodeString(42);
			this.myybtCheckBox.Size = new Size(89, 19);
			this.myybtCheckBox.TabIndex = 7;
			this.myybtCheckBox.Text = CryptoHelper.DecodeString(74);
			this.myybtCheckBox.UseVisualStyleBackColor = true;

			this.dysjCheckBox.AutoSize = true;
			this.dysjCheckBox.Location = new Point(211, 207);
			this.dysjCheckBox.Margin = new Padding(4);
			this.dysjCheckBox.Name = CryptoHelper.DecodeString(86);
			this.dysjCheckBox.Size = new Size(89, 19);
			this.dysjCheckBox.TabIndex = 8;
			this.dysjCheckBox.Text = CryptoHelper.DecodeString(116);
			this.dysjCheckBox.UseVisualStyleBackColor = true;

			this.titleLabel.AutoSize = true;
			this.titleLabel.Location = new Point(39, 39);
			this.titleLabel.Margin = new Padding(4, 0, 4, 0);
			this.titleLabel.Name = CryptoHelper.DecodeString(128);
			this.titleLabel.Size = new Size(67, 15);
			this.titleLabel.TabIndex = 73;
			this.titleLabel.Text = CryptoHelper.DecodeString(144);

			this.marginLabel.AutoSize = true;
			this.marginLabel.Location = new Point(39, 129);
			this.marginLabel.Margin = new Padding(4, 0, 4, 0);
			this.marginLabel.Name = CryptoHelper.DecodeString(156);
			this.marginLabel.Size = new Size(90, 15);
			this.marginLabel.TabIndex = 79;
			this.marginLabel.Text = CryptoHelper.DecodeString(174);

			this.footerTextBox.Location = new Point(114, 81);
			this.footerTextBox.Margin = new Padding(4);
			this.footerTextBox.Name = CryptoHelper.DecodeString(190);
			this.footerTextBox.Size = new Size(303, 25);
			this.footerTextBox.TabIndex = 1;
			this.footerTextBox.TextAlign = HorizontalAlignment.Center;

			this.titleTextBox.Location = new Point(114, 36);
			this.titleTextBox.Margin = new Padding(4);
			this.titleTextBox.Name = CryptoHelper.DecodeString(214);
			this.titleTextBox.Size = new Size(303, 25);
			this.titleTextBox.TabIndex = 0;
			this.titleTextBox.TextAlign = HorizontalAlignment.Center;

			this.marginTopTextBox.Location = new Point(135, 124);
			this.marginTopTextBox.Margin = new Padding(4);
			this.marginTopTextBox.Name = CryptoHelper.DecodeString(238);
			this.marginTopTextBox.Size = new Size(38, 25);
			this.marginTopTextBox.TabIndex = 2;
			this.marginTopTextBox.Text = CryptoHelper.DecodeString(258);
			this.marginTopTextBox.TextAlign = HorizontalAlignment.Center;

			this.footerLabel.AutoSize = true;
			this.footerLabel.Location = new Point(39, 84);
			this.footerLabel.Margin = new Padding(4, 0, 4, 0);
			this.footerLabel.Name = CryptoHelper.DecodeString(266);
			this.footerLabel.Size = new Size(67, 15);
			this.footerLabel.TabIndex = 74;
			this.footerLabel.Text = CryptoHelper.DecodeString(282);

			this.marginBottomTextBox.Location = new Point(216, 124);
			this.marginBottomTextBox.Margin = new Padding(4);
			this.marginBottomTextBox.Name = CryptoHelper.DecodeString(294);
			this.marginBottomTextBox.Size = new Size(38, 25);
			this.marginBottomTextBox.TabIndex = 3;
			this.marginBottomTextBox.Text = CryptoHelper.DecodeString(314);
			this.marginBottomTextBox.TextAlign = HorizontalAlignment.Center;

			this.marginLeftTextBox.Location = new Point(298, 124);
			this.marginLeftTextBox.Margin = new Padding(4);
			this.marginLeftTextBox.Name = CryptoHelper.DecodeString(322);
			this.marginLeftTextBox.Size = new Size(38, 25);
			this.marginLeftTextBox.TabIndex = 4;
			this.marginLeftTextBox.Text = CryptoHelper.DecodeString(342);
			this.marginLeftTextBox.TextAlign = HorizontalAlignment.Center;

			this.marginRightTextBox.Location = new Point(379, 124);
			this.marginRightTextBox.Margin = new Padding(4);
			this.marginRightTextBox.Name = CryptoHelper.DecodeString(350);
			this.marginRightTextBox.Size = new Size(38, 25);
			this.marginRightTextBox.TabIndex = 5;
			this.marginRightTextBox.Text = CryptoHelper.DecodeString(370);
			this.marginRightTextBox.TextAlign = HorizontalAlignment.Center;

			this.marginBottomLabel.AutoSize = true;
			this.marginBottomLabel.Location = new Point(188, 129);
			this.marginBottomLabel.Margin = new Padding(4, 0, 4, 0);
			this.marginBottomLabel.Name = CryptoHelper.DecodeString(378);
			this.marginBottomLabel.Size = new Size(22, 15);
			this.marginBottomLabel.TabIndex = 86;
			this.marginBottomLabel.Text = CryptoHelper.DecodeString(394);

			this.marginLeftLabel.AutoSize = true;
			this.marginLeftLabel.Location = new Point(270, 129);
			this.marginLeftLabel.Margin = new Padding(4, 0, 4, 0);
			this.marginLeftLabel.Name = CryptoHelper.DecodeString(400);
			this.marginLeftLabel.Size = new Size(22, 15);
			this.marginLeftLabel.TabIndex = 87;
			this.marginLeftLabel.Text = CryptoHelper.DecodeString(416);

			this.marginRightLabel.AutoSize = true;
			this.marginRightLabel.Location = new Point(352, 129);
			this.marginRightLabel.Margin = new Padding(4, 0, 4, 0);
			this.marginRightLabel.Name = CryptoHelper.DecodeString(422);
			this.marginRightLabel.Size = new Size(22, 15);
			this.marginRightLabel.TabIndex = 88;
			this.marginRightLabel.Text = CryptoHelper.DecodeString(438);

			this.hxdyCheckBox.AutoSize = true;
			this.hxdyCheckBox.Location = new Point(211, 169);
			this.hxdyCheckBox.Margin = new Padding(4);
			this.hxdyCheckBox.Name = CryptoHelper.DecodeString(444);
			this.hxdyCheckBox.Size = new Size(89, 19);
			this.hxdyCheckBox.TabIndex = 89;
			this.hxdyCheckBox.Text = CryptoHelper.DecodeString(474);
			this.hxdyCheckBox.UseVisualStyleBackColor = true;

			this.showButton.Location = new Point(306, 162);
			this.showButton.Name = CryptoHelper.DecodeString(486);
			this.showButton.Size = new Size(111, 30);
			this.showButton.TabIndex = 90;
			this.showButton.Text = CryptoHelper.DecodeString(498);
			this.showButton.UseVisualStyleBackColor = true;
			this.showButton.Click += new EventHandler(showButton_Click);

			this.hbxtbhCheckBox.AutoSize = true;
			this.hbxtbhCheckBox.Location = new Point(306, 207);
			this.hbxtbhCheckBox.Margin = new Padding(4);
			this.hbxtbhCheckBox.Name = CryptoHelper.DecodeString(510);
			this.hbxtbhCheckBox.Size = new Size(119, 19);
			this.hbxtbhCheckBox.TabIndex = 91;
			this.hbxtbhCheckBox.Text = CryptoHelper.DecodeString(544);
			this.hbxtbhCheckBox.UseVisualStyleBackColor = true;

			this.AutoScaleDimensions = new SizeF(8f, 15f);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.ClientSize = new Size(470, 256);
			this.Controls.Add(this.hbxtbhCheckBox);
			this.Controls.Add(this.showButton);
			this.Controls.Add(this.hxdyCheckBox);
			this.Controls.Add(this.marginRightLabel);
			this.Controls.Add(this.marginLeftLabel);
			this.Controls.Add(this.marginBottomLabel);
			this.Controls.Add(this.marginRightTextBox);
			this.Controls.Add(this.marginLeftTextBox);
			this.Controls.Add(this.marginBottomTextBox);
			this.Controls.Add(this.spjzCheckBox);
			this.Controls.Add(this.myybtCheckBox);
			this.Controls.Add(this.dysjCheckBox);
			this.Controls.Add(this.titleLabel);
			this.Controls.Add(this.marginLabel);
			this.Controls.Add(this.footerTextBox);
			this.Controls.Add(this.titleTextBox);
			this.Controls.Add(this.marginTopTextBox);
			this.Controls.Add(this.footerLabel);
			this.Icon = (Icon)resources.GetObject(CryptoHelper.DecodeString(560));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = CryptoHelper.DecodeString(584);
			this.StartPosition = FormStartPosition.CenterScreen;
			this.Text = CryptoHelper.DecodeString(606);
			this.FormClosing += new FormClosingEventHandler(SetupForm_FormClosing);
			this.Load += new EventHandler(SetupForm_Load);
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		/// <summary>
		/// Takes the on-screen values as closing does, then previews the template grid with them;
		/// nothing is printed for fewer than two rows. The dialog holds no header parts.
		/// </summary>
		private void showButton_Click(object sender, System.EventArgs e)
		{
			// Passing null is harmless because the closing handler never reads its event args;
			// this call also rewrites the XML file before any preview.
			SetupForm_FormClosing(sender, null);
			// A grid with 0 or 1 rows gets no preview, but the settings have already been saved by
			// the call above.
			if (moban.RowCount < 2)
				return;
			Print_MoBan printer = new Print_MoBan();
			// The printer reads this same MB_Setup instance, so it sees the values just copied
			// from the controls.
			printer.m_setup = m_setup;
			printer.PrintPriview(moban, ";;");
		}

		private void SetupForm_Load(object sender, System.EventArgs e)
		{
			titleTextBox.Text = m_setup.Lb_bt;
			footerTextBox.Text = m_setup.Lb_yj;
			// Margins are shown as plain integers so that FormClosing can parse them back with
			// int.TryParse.
			marginTopTextBox.Text = m_setup.Lb_ymsbj.ToString();
			marginBottomTextBox.Text = m_setup.Lb_ymxbj.ToString();
			marginLeftTextBox.Text = m_setup.Lb_ymzbj.ToString();
			marginRightTextBox.Text = m_setup.Lb_ymybj.ToString();
			spjzCheckBox.Checked = m_setup.Spjz;
			hxdyCheckBox.Checked = m_setup.Hxdy;
			myybtCheckBox.Checked = m_setup.Myybt;
			dysjCheckBox.Checked = m_setup.Dysj;
			hbxtbhCheckBox.Checked = m_setup.Hbxtbh;
			// Focus starts on this checkbox rather than on titleTextBox, which has the lowest
			// TabIndex.
			dysjCheckBox.Select();
		}

		/// <summary>
		/// Runs on every close, however the form is closed, so on-screen values overwrite
		/// the stored ones (a margin only when its box holds an integer).
		/// </summary>
		private void SetupForm_FormClosing(object sender, FormClosingEventArgs e)
		{
			m_setup.Lb_bt = titleTextBox.Text;
			m_setup.Lb_yj = footerTextBox.Text;
			// A margin box left empty or holding no integer keeps the margin it had.
			m_setup.Lb_ymsbj = int.TryParse(marginTopTextBox.Text, out int top) ? top : m_setup.Lb_ymsbj;
			m_setup.Lb_ymxbj = int.TryParse(marginBottomTextBox.Text, out int bottom) ? bottom : m_setup.Lb_ymxbj;
			m_setup.Lb_ymzbj = int.TryParse(marginLeftTextBox.Text, out int left) ? left : m_setup.Lb_ymzbj;
			m_setup.Lb_ymybj = int.TryParse(marginRightTextBox.Text, out int right) ? right : m_setup.Lb_ymybj;
			m_setup.Spjz = spjzCheckBox.Checked;
			m_setup.Hxdy = hxdyCheckBox.Checked;
			m_setup.Myybt = myybtCheckBox.Checked;
			m_setup.Dysj = dysjCheckBox.Checked;
			m_setup.Hbxtbh = hbxtbhCheckBox.Checked;
			// Saving runs on each close and on each preview click, overwriting the file with the
			// whole object.
			m_setup.XmlSerialize(Application.StartupPath + CryptoHelper.DecodeString(618), m_setup);
		}
	}
}
