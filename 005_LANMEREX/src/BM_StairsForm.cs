/*
 * A Windows Forms dialog shows a stair diagram with input boxes and writes derived stair
 * quantities into a DataGridView that the caller supplies. The Load handler empties every box.
 * Pressing the button parses six inputs and computes one step's slant length from tread and riser.
 * It then builds several text figures for the slab and the steps and hands them, with the raw
 * FirstInputBox text, to a CadQuantityExporter that fills the grid.
 */
using System;
using WControl;
using System.Windows.Forms;
using System.Drawing;
using System.Text.RegularExpressions;

namespace LANMEREX
{
    public class BM_StairsForm : Form
    {
        private System.ComponentModel.IContainer components = null;
        internal System.Windows.Forms.PictureBox DiagramPictureBox;
        internal System.Windows.Forms.TextBox FirstInputBox;
        internal System.Windows.Forms.TextBox SecondInputBox;
        internal System.Windows.Forms.TextBox ThirdInputBox;
        internal System.Windows.Forms.TextBox ResultBox;
        internal System.Windows.Forms.TextBox TopInputBox;
        internal System.Windows.Forms.TextBox MiddleInputBox;
        internal System.Windows.Forms.Button CalculateButton;
        internal System.Windows.Forms.Label FirstLabel;
        internal System.Windows.Forms.Label SecondLabel;
        internal System.Windows.Forms.Label ThirdLabel;
        internal System.Windows.Forms.TextBox TitleBox;
        private Publics.Methods methods = new Publics.Methods();
        /// <summary>
        /// Held by reference from the constructor and only read in the click handler; Dispose does
        /// not release it, since only components is disposed.
        /// </summary>
        private System.Windows.Forms.DataGridView dgvJishu;

        public BM_StairsForm(DataGridView dgv)
        {
            InitializeComponent();
            dgvJishu = dgv;
        }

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BM_StairsForm));
            this.DiagramPictureBox = new System.Windows.Forms.PictureBox();
            this.FirstInputBox = new System.Windows.Forms.TextBox();
            this.SecondInputBox = new System.Windows.Forms.TextBox();
            this.ThirdInputBox = new System.Windows.Forms.TextBox();
            this.ResultBox = new System.Windows.Forms.TextBox();
            this.TopInputBox = new System.Windows.Forms.TextBox();
            this.MiddleInputBox = new System.Windows.Forms.TextBox();
            this.CalculateButton = new System.Windows.Forms.Button();
            this.FirstLabel = new System.Windows.Forms.Label();
            this.SecondLabel = new System.Windows.Forms.Label();
            this.ThirdLabel = new System.Windows.Forms.Label();
            this.TitleBox = new System.Windows.Forms.TextBox();
            ((System.ComponentModel.ISupportInitialize)(this.DiagramPictureBox)).BeginInit();
            this.SuspendLayout();
            // 
            // DiagramPictureBox
            // 
            this.DiagramPictureBox.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox1.Image")));
            this.DiagramPictureBox.Location = new System.Drawing.Point(18, 18);
            this.DiagramPictureBox.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.DiagramPictureBox.Name = "pictureBox1";
            this.DiagramPictureBox.Size = new System.Drawing.Size(537, 413);
            this.DiagramPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.DiagramPictureBox.TabIndex = 1;
            this.DiagramPictureBox.TabStop = false;
            // 
            // FirstInputBox
            // 
            this.FirstInputBox.Font = new System.Drawing.Font("宋体", 10.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.FirstInputBox.ForeColor = System.Drawing.Color.Red;
            this.FirstInputBox.Location = new System.Drawing.Point(64, 455);
            this.FirstInputBox.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.FirstInputBox.Name = "txt_LO6";
            this.FirstInputBox.Size = new System.Drawing.Size(72, 27);
            this.FirstInputBox.TabIndex = 35;
            this.FirstInputBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // SecondInputBox
            // 
            this.SecondInputBox.Font = new System.Drawing.Font("宋体", 10.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.SecondInputBox.ForeColor = System.Drawing.Color.Red;
            this.SecondInputBox.Location = new System.Drawing.Point(188, 455);
            this.SecondInputBox.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.SecondInputBox.Name = "txt_h1";
            this.SecondInputBox.Size = new System.Drawing.Size(72, 27);
            this.SecondInputBox.TabIndex = 36;
            this.SecondInputBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // ThirdInputBox
            // 
            this.ThirdInputBox.Font = new System.Drawing.Font("宋体", 10.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.ThirdInputBox.ForeColor = System.Drawing.Color.Red;
            this.ThirdInputBox.Location = new System.Drawing.Point(312, 455);
            this.ThirdInputBox.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.ThirdInputBox.Name = "txt_lpc";
            this.ThirdInputBox.Size = new System.Drawing.Size(72, 27);
            this.ThirdInputBox.TabIndex = 37;
            this.ThirdInputBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // ResultBox
            // 
            this.ResultBox.BackColor = System.Drawing.Color.White;
            this.ResultBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.ResultBox.Font = new System.Drawing.Font("宋体", 10.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.ResultBox.ForeColor = System.Drawing.Color.Red;
            this.ResultBox.Location = new System.Drawing.Point(271, 272);
            this.ResultBox.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.ResultBox.Name = "txt_M";
            this.ResultBox.Size = new System.Drawing.Size(53, 20);
            this.ResultBox.TabIndex = 38;
            this.ResultBox.Text = "";
            this.ResultBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // TopInputBox
            // 
            this.TopInputBox.BackColor = System.Drawing.Color.White;
            this.TopInputBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.TopInputBox.Font = new System.Drawing.Font("宋体", 10.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.TopInputBox.ForeColor = System.Drawing.Color.Red;
            this.TopInputBox.Location = new System.Drawing.Point(277, 121);
            this.TopInputBox.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.TopInputBox.Name = "txt_q";
            this.TopInputBox.Size = new System.Drawing.Size(53, 20);
            this.TopInputBox.TabIndex = 39;
            this.TopInputBox.Text = "";
            this.TopInputBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // MiddleInputBox
            // 
            this.MiddleInputBox.BackColor = System.Drawing.Color.White;
            this.MiddleInputBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.MiddleInputBox.Font = new System.Drawing.Font("宋体", 10.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.MiddleInputBox.ForeColor = System.Drawing.Color.Red;
            this.MiddleInputBox.Location = new System.Drawing.Point(197, 171);
            this.MiddleInputBox.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.MiddleInputBox.Name = "txtW";
            this.MiddleInputBox.Size = new System.Drawing.Size(53, 20);
            this.MiddleInputBox.TabIndex = 40;
            this.MiddleInputBox.Text = "";
            this.MiddleInputBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // CalculateButton
            // 
            this.CalculateButton.Font = new System.Drawing.Font("宋体", 10.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.CalculateButton.ForeColor = System.Drawing.Color.Blue;
            this.CalculateButton.Location = new System.Drawing.Point(408, 453);
            this.CalculateButton.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.CalculateButton.Name = "btnGZ_JS";
            this.CalculateButton.Size = new System.Drawing.Size(125, 35);
            this.CalculateButton.TabIndex = 41;
            this.CalculateButton.Text = "更正计算";
            this.CalculateButton.UseVisualStyleBackColor = true;
            this.CalculateButton.Click += new System.EventHandler(this.btnGZ_JS_Click);
            // 
            // FirstLabel
            // 
            this.FirstLabel.AutoSize = true;
            this.FirstLabel.ForeColor = System.Drawing.Color.Blue;
            this.FirstLabel.Location = new System.Drawing.Point(269, 461);
            this.FirstLabel.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.FirstLabel.Name = "lbl_lpc";
            this.FirstLabel.Size = new System.Drawing.Size(36, 17);
            this.FirstLabel.TabIndex = 44;
            this.FirstLabel.Text = "l斜梯：";
            // 
            // SecondLabel
            // 
            this.SecondLabel.AutoSize = true;
            this.SecondLabel.ForeColor = System.Drawing.Color.Blue;
            this.SecondLabel.Location = new System.Drawing.Point(145, 461);
            this.SecondLabel.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.SecondLabel.Name = "lblMDescribe";
            this.SecondLabel.Size = new System.Drawing.Size(36, 17);
            this.SecondLabel.TabIndex = 43;
            this.SecondLabel.Text = "h1：";
            // 
            // ThirdLabel
            // 
            this.ThirdLabel.AutoSize = true;
            this.ThirdLabel.ForeColor = System.Drawing.Color.Blue;
            this.ThirdLabel.Location = new System.Drawing.Point(21, 461);
            this.ThirdLabel.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.ThirdLabel.Name = "lblLanguage";
            this.ThirdLabel.Size = new System.Drawing.Size(36, 17);
            this.ThirdLabel.TabIndex = 42;
            this.ThirdLabel.Text = "L0：";
            // 
            // TitleBox
            // 
            this.TitleBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.TitleBox.Font = new System.Drawing.Font("宋体", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.TitleBox.ForeColor = System.Drawing.Color.Red;
            this.TitleBox.Location = new System.Drawing.Point(241, 403);
            this.TitleBox.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.TitleBox.Name = "txt_Wright";
            this.TitleBox.Size = new System.Drawing.Size(80, 23);
            this.TitleBox.TabIndex = 48;
            this.TitleBox.Text = "";
            this.TitleBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.TitleBox.Validating += new System.ComponentModel.CancelEventHandler(this.TitleBox_Validating);
            // 
            // BM_StairsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(580, 507);
            this.Controls.Add(this.TitleBox);
            this.Controls.Add(this.FirstInputBox);
            this.Controls.Add(this.SecondInputBox);
            this.Controls.Add(this.ThirdInputBox);
            this.Controls.Add(this.ResultBox);
            this.Controls.Add(this.TopInputBox);
            this.Controls.Add(this.MiddleInputBox);
            this.Controls.Add(this.CalculateButton);
            this.Controls.Add(this.FirstLabel);
            this.Controls.Add(this.SecondLabel);
            this.Controls.Add(this.ThirdLabel);
            this.Controls.Add(this.DiagramPictureBox);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "BM_StairsForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "设计结论";
            this.TopMost = true;
            this.Load += new System.EventHandler(this.Jshu_Load_1);
            ((System.ComponentModel.ISupportInitialize)(this.DiagramPictureBox)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        /// <summary>
        /// All seven boxes start empty, so the click handler's parse checks fail until the user
        /// types into each box.
        /// </summary>
        private void Jshu_Load_1(object o, EventArgs v)
        {
            FirstInputBox.Text = "";
            SecondInputBox.Text = "";
            ThirdInputBox.Text = "";
            ResultBox.Text = "";
            TopInputBox.Text = "";
            MiddleInputBox.Text = "";
            TitleBox.Text = "";
        }

        private void btnGZ_JS_Click(object sender, EventArgs e)
        {
            // Inputs are entered in millimetres and divided by 1000 below, so the figures in the
            // grid are in metres. The load handler clears every box, so nothing is calculated
            // until every box holds a number.
            double treadDepth, riserHeight, stairWidth, slabThickness;
            // secondValue is parsed only so it can be passed on to the exporter as an integer.
            int stepCount, secondValue;
            // The step count comes from the TitleBox text through TextSplit and must parse as an
            // integer.
            if (!double.TryParse(MiddleInputBox.Text, out treadDepth) || !double.TryParse(TopInputBox.Text, out riserHeight)
                || !double.TryParse(ThirdInputBox.Text, out stairWidth) || !double.TryParse(ResultBox.Text, out slabThickness)
                || !int.TryParse(methods.TextSplit(TitleBox.Text, ",", 1), out stepCount)
                || !int.TryParse(SecondInputBox.Text, out secondValue))
            {
                // Bad input is dropped silently: no message is shown and the grid is left
                // unchanged.
                return;
            }
            // The hypotenuse of tread and riser in metres; for tread 300 and riser 150 it is
            // sqrt(112500) ≈ 335.41, giving 0.335.
            double stepSlantLength = Math.Round(Math.Sqrt(treadDepth * treadDepth + riserHeight * riserHeight) / 1000, 3);

            // The total slant length stepSlantLength * stepCount is not rounded, so it can carry
            // extra floating-point digits.
            string slabText = string.Concat(new object[] { "", stairWidth / 1000, "", slabThickness / 1000, "", stepSlantLength * stepCount });
            // Half of tread times riser is the triangular cross-section area of one step.
            string stepText = string.Concat(new object[] { "", treadDepth / 1000, "", stairWidth / 1000, "", Math.Round(treadDepth / 1000 * riserHeight / 1000 / 2, 3), "", stepCount });
            // Each step's slant length is divided by its riser and multiplied by the slab
            // thickness; 0.335 / 0.15 × 0.1 gives 0.223. A riser of 0 gives an infinite value here
            // rather than an exception.
            string ratioText = string.Concat(new object[] { Math.Round(stepSlantLength / (riserHeight / 1000) * (slabThickness / 1000), 3), "", stairWidth / 1000, "" });
            string volumeText = string.Concat(new object[] { stairWidth / 1000, "", stepSlantLength * stepCount, "", slabThickness / 1000 });
            // This is the volume of one step's triangular prism: its cross-section area times the
            // stair width.
            string stepVolumeText = string.Concat(Math.Round(treadDepth / 1000 * riserHeight / 1000 / 2 * stairWidth / 1000, 3), "", stepCount);

            CadQuantityExporter exporter = new CadQuantityExporter();
            // The slab, step and ratio texts form one argument, and the two volume texts form
            // another.
            exporter.DataToDataGridView(this.dgvJishu, false, FirstInputBox.Text, secondValue, string.Concat(new string[] { slabText, "", stepText, "", ratioText }), string.Concat(volumeText, "", stepVolumeText), "", "");
        }

        /// <summary>
        /// When the text fails the pattern, a message box appears, but e.Cancel is never set, so
        /// focus can still leave the box.
        /// </summary>
        private void TitleBox_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            string pattern = "";
            bool isValid = Regex.IsMatch(TitleBox.Text, pattern);
            if (isValid)
            {
                return;
            }
            MessageBox.Show("", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }
    }
}
