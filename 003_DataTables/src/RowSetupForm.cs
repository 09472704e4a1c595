/*
 * A dialog that edits one row's display settings (font size, horizontal and vertical alignment)
 * for the current row of the grid it is given, plus a shared background color. Load reads the
 * current row's serialized value from column TableSetup.ColRp, or starts a new RowProp when there
 * is none, and turns its numeric codes into combo box labels. OK turns the labels back into codes,
 * writes the RowProp into that cell, and copies the values into TableSetup statics, which Load
 * uses as defaults when a stored alignment is empty. Two checkboxes hide or show grid rows by the
 * text length in column 3.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace DataTables
{
	public class RowSetupForm : Form
	{
		private System.ComponentModel.IContainer components =null;
		private Label label1;
		private ComboBox ComboBoxT;
		private ComboBox ComboBoxH;
		private Label label3;
		private Button OK_btn;
		private Label label4;
		private TextBox AOK;
		private CheckBox checkBox1;
		private CheckBox checkBox2;
		private ComboBox ComboBoxV;
		private Label label2;
		
		public MB_Setup m_setup;
		private DataGridView m_dgv;
		private E_dgv  dgv_E = new E_dgv();
		
		private RowProp Rp;
		
		//dispose Form============================================================
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null)) 
			{ components.Dispose(); } 
			base.Dispose(disposing);
		}
		
		#region Windows フォーム デザイナで生成されたコード
		//form===============================================================
		/// <summary>
		/// デザイナ サポートに必要なメソッドです。このメソッドの内容を
		/// コード エディタで変更しないでください。
		/// </summary>
		private void InitializeComponent() {
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RowSetupForm));
			this.label1 = new System.Windows.Forms.Label();
			this.ComboBoxT = new System.Windows.Forms.ComboBox();
			this.ComboBoxH = new System.Windows.Forms.ComboBox();
			this.label3 = new System.Windows.Forms.Label();
			this.OK_btn = new System.Windows.Forms.Button();
			this.label4 = new System.Windows.Forms.Label();
			this.AOK = new System.Windows.Forms.TextBox();
			this.checkBox1 = new System.Windows.Forms.CheckBox();
			this.checkBox2 = new System.Windows.Forms.CheckBox();
			this.ComboBoxV = new System.Windows.Forms.ComboBox();
			this.label2 = new System.Windows.Forms.Label();
			this.SuspendLayout();
			
			//label1
			this.label1.Location = new System.Drawing.Point(52, 31);
			this.label1.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(64, 17);
			this.label1.TabIndex = 0;
			this.label1.Text = "縦位置";
			this.label1.AutoSize = true;
			//ComboBoxT
			this.ComboBoxT.FormattingEnabled = true;
			this.ComboBoxT.Location = new System.Drawing.Point(131, 27);
			this.ComboBoxT.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.ComboBoxT.Name = "ComboBoxT";
			this.ComboBoxT.Size = new System.Drawing.Size(79, 24);
			this.ComboBoxT.TabIndex = 1;
			//ComboBoxH
			this.ComboBoxH.FormattingEnabled = true;
			this.ComboBoxH.Items.AddRange(new object[] {
			"左詰",
			"右詰",
			"中央"});
			this.ComboBoxH.Location = new System.Drawing.Point(131, 96);
			this.ComboBoxH.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.ComboBoxH.Name = "ComboBoxH";
			this.ComboBoxH.Size = new System.Drawing.Size(79, 24);
			this.ComboBoxH.TabIndex = 3;
			//label3
			this.label3.Location = new System.Drawing.Point(52, 65);
			this.label3.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(64, 17);
			this.label3.TabIndex = 2;
			this.label3.Text = "背景色";
			this.label3.AutoSize = true;
			//OK_btn
			this.OK_btn.ForeColor = System.Drawing.Color.Blue;
			this.OK_btn.Location = new System.Drawing.Point(85, 207);
			this.OK_btn.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.OK_btn.Name = "OK_btn";
			this.OK_btn.Size = new System.Drawing.Size(107, 37);
			this.OK_btn.TabIndex = 4;
			this.OK_btn.Text = "OK";
			this.OK_btn.UseVisualStyleBackColor = true;
			this.OK_btn.Click += new System.EventHandler(this.OK_btnClick);
			//label4
			this.label4.ForeColor = System.Drawing.Color.Blue;
			this.label4.Location = new System.Drawing.Point(52, 135);
			this.label4.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(64, 17);
			this.label4.TabIndex = 101;
			this.label4.Text = "縦文字位置";
			this.label4.AutoSize = true;
			this.label4.Click += new System.EventHandler(this.label4_Click);
			//AOK
			this.AOK.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.AOK.Location = new System.Drawing.Point(131, 132);
			this.AOK.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.AOK.Name = "AOK";
			this.AOK.ReadOnly = true;
			this.AOK.Size = new System.Drawing.Size(79, 22);
			this.AOK.TabIndex = 102;
			this.AOK.Click += new System.EventHandler(this.AOK_Click);
			this.AOK.MouseDown += new System.Windows.Forms.MouseEventHandler(this.AOK_MouseDown);
			//checkBox1
			this.checkBox1.AutoSize = true;
			this.checkBox1.Location = new System.Drawing.Point(41, 173);
			this.checkBox1.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.checkBox1.Name = "checkBox1";
			this.checkBox1.Size = new System.Drawing.Size(86, 21);
			this.checkBox1.TabIndex = 103;
			this.checkBox1.UseVisualStyleBackColor = true;
			this.checkBox1.CheckedChanged += new System.EventHandler(this.checkBox1_CheckedChanged);
			//checkBox2
			this.checkBox2.AutoSize = true;
			this.checkBox2.Location = new System.Drawing.Point(145, 173);
			this.checkBox2.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.checkBox2.Name = "checkBox2";
			this.checkBox2.Size = new System.Drawing.Size(86, 21);
			this.checkBox2.TabIndex = 104;
			this.checkBox2.UseVisualStyleBackColor = true;
			this.checkBox2.CheckedChanged += new System.EventHandler(this.checkBox2_CheckedChanged);
			//ComboBoxV
			this.ComboBoxV.FormattingEnabled = true;
			this.ComboBoxV.Items.AddRange(new object[] {
			"上詰",
			"下詰"});
			this.ComboBoxV.Location = new System.Drawing.Point(131, 61);
			this.ComboBoxV.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.ComboBoxV.Name = "ComboBoxV";
			this.ComboBoxV.Size = new System.Drawing.Size(79, 24);
			this.ComboBoxV.TabIndex = 106;
			//label2
			this.label2.Location = new System.Drawing.Point(52, 100);
			this.label2.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(64, 17);
			this.label2.TabIndex = 105;
			this.label2.Text = "横位置";
			this.label2.AutoSize = true;
			//RowSetupForm
			this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(273, 267);
			this.Controls.Add(this.ComboBoxV);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.checkBox2);
			this.Controls.Add(this.checkBox1);
			this.Controls.Add(this.AOK);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.OK_btn);
			this.Controls.Add(this.ComboBoxH);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.ComboBoxT);
			this.Controls.Add(this.label1);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "RowSetupForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Row Setup";
			this.Load += new System.EventHandler(this.RowSetupForm_Load);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion
		
		//constracter-------------------------------------------------------------
		public RowSetupForm(DataGridView dgv)
		{
			m_dgv = dgv;
			InitializeComponent();
			Rp =null;
		}
		
		//Load イベント
		void RowSetupForm_Load(object e, EventArgs f) {
			String text = null, text1 = null;
			Boolean c = true;
			if (m_dgv.CurrentCell != null && m_dgv.CurrentCell.RowIndex >= 0){
				// c stays true when there is no current cell or the cell converts to an empty
				// string, so a fresh RowProp is used.
				c = Convert.ToString(m_dgv[TableSetup.ColRp, m_dgv.CurrentCell.RowIndex].Value) == "";
			}
			if (c == true) {
				Rp = new RowProp();
			}  else  {
				Object value = m_dgv[TableSetup.ColRp, m_dgv.CurrentCell.RowIndex].Value;
				// A string value is read as XML and a byte array through Read_RowProp.
				if (value is String) {
					Rp = RowProp.XmlDeserializeRowProp((String)value);
				} else if (value is Byte[]) {
					Rp = RowProp.Read_RowProp((Byte[])value);
				}
			}
			ComboBoxT.Text = Rp.FontSize.ToString();
			if (Rp.ImageAlign != "") {text = Rp.ImageAlign;} else {text = TableSetup.Hsx_tpdq;}
			// Codes map by index to the combo items, e.g. "2" becomes the third item.
			text = text.Replace("0", "左詰");
			text = text.Replace("1", "右詰");
			text = text.Replace("2", "中央");
			ComboBoxH.Text = text;
			if (Rp.FontAlign != "") {text1 = Rp.FontAlign;} else {text1 = TableSetup.Hsx_wzdq;}
			text1 = text1.Replace("0", "上詰");
			text1 = text1.Replace("1", "下詰");
			ComboBoxV.Text = text1;
			AOK.BackColor = ColorTranslator.FromHtml(TableSetup.Lb_bjys);
			AOK.TabStop = false;
		}
		
		
		//OK click
		void OK_btnClick(object e, EventArgs f) {
			// Without a current row, nothing is written to the grid, but the statics below still
			// update.
			if (m_dgv.CurrentCell != null && m_dgv.CurrentCell.RowIndex >= 0) {
				Rp.FontSize = dgv_E.TextToInt(ComboBoxT.Text);
				String text = ComboBoxH.Text;
				// Reverses the Load mapping, e.g. the third item becomes "2".
				text = text.Replace("左詰", "0");
				text = text.Replace("右詰", "1");
				text = text.Replace("中央", "2");
				Rp.ImageAlign = text;
				String text1 = ComboBoxV.Text;
				text1 = text1.Replace("上詰", "0");
				text1 = text1.Replace("下詰", "1");
				Rp.FontAlign  = text1;
				m_dgv[TableSetup.ColRp, m_dgv.CurrentCell.RowIndex].Value = RowProp.Write_RowProp(Rp, "");
			}
			TableSetup.Hsx_ztdx= Rp.FontSize;
			TableSetup.Hsx_tpdq= Rp.ImageAlign;
			TableSetup.Hsx_wzdq= Rp.FontAlign;
			Close();
		}
		
		//color
		void AOK_Click(object e, EventArgs f) {
			ColorDialog colorDialog = new ColorDialog();
			if (colorDialog.ShowDialog() != System.Windows.Forms.DialogResult.OK){
				return;
			} else  {
				AOK.BackColor = colorDialog.Color;
				// Stored in HTML form so Load can rebuild it with FromHtml.
				TableSetup.Lb_bjys = ColorTranslator.ToHtml(colorDialog.Color);
			}
		}
		//mousedowm
		void AOK_MouseDown(object e, MouseEventArgs f) {
			// Moves focus off the read-only color box onto the OK button.
			OK_btn.Focus();
		}
		
		//背景色を戻す
		void label4_Click(object e, EventArgs f) {
			// Resets the color to MistyRose and stores it the same way as a picked color.
			this.AOK.BackColor = Color.MistyRose;
			TableSetup.Lb_bjys = ColorTranslator.ToHtml(AOK.BackColor);
		}
		
		//行の表示切替--------
		void checkBox1_CheckedChanged(object e, EventArgs f) {
			String text = null, text1 = null;
			Boolean c = true;
			// Checked hides the matching rows and unchecked shows them again.
			if (checkBox1.Checked == true){ c = false; }
			// Stops before the grid's last row.
			for (Int32 i = 0;i<m_dgv.RowCount - 1;i++) {
				text = Convert.ToString(m_dgv[3, i].Value);
				text1 = Convert.ToString(m_dgv[3, i].Value);
				// Only rows whose column 3 text is 21 to 199 characters long are toggled.
				if (text.Length <= 20 || text1.Length >= 200){continue;}
				m_dgv.Rows[i].Visible = c;
			}
		}
		
		//行の表示切替-------
		void checkBox2_CheckedChanged(object e, EventArgs f) {
			String text = null, text1 = null;
			Boolean c = true;
			if (checkBox2.Checked == true){ c = false; }
			for (Int32 i = 0; i < m_dgv.RowCount - 1;i++) {
				text = Convert.ToString(m_dgv[3, i].Value);
				text1 = Convert.ToString(m_dgv[3, i].Value);
				// Only rows whose column 3 text is under 20 or over 200 characters long are
				// toggled.
				if (text.Length >= 20 && text1.Length <= 200){continue;}
				m_dgv.Rows[i].Visible = c;
			}
		}
	}
}
