/*
 * A stair reinforcement dialog: it reads stair sizes in millimetres, converts them to metres, and
 * builds text quantity formulas that go to moban.DataToDataGridView. Load fills default values,
 * the calculate button parses the boxes and builds the strings, and levelBox is checked against a
 * pattern when it loses focus. moban is public and is not set in this class, so it must be
 * assigned before the button is clicked, or the handler throws a NullReferenceException.
 */
using DataTables;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace E筋模板
{
    public class StairsForm : Form
    {
        public MoBan moban;
        private IContainer components = null;
        internal PictureBox picturePreview;
        internal TextBox projectBox;
        internal TextBox countBox;
        internal TextBox widthBox;
        internal TextBox heightBox;
        internal TextBox runBox;
        internal TextBox riseBox;
        internal Button calculateButton;
        internal Label stepLabel;
        internal Label resultLabel;
        internal Label noteLabel;
        internal TextBox levelBox;

        public StairsForm()
        {
            InitializeComponent();
        }

        private void StairsForm_Load(object d, EventArgs e)
        {
            // Load replaces the designer's heightBox and levelBox text of "1500" with these
            // defaults.
            projectBox.Text = "1800";
            countBox.Text = "1000";
            widthBox.Text = "2900";
            heightBox.Text = "150";
            runBox.Text = "300";
            riseBox.Text = "20";
            levelBox.Text = "|30";
        }

        //点击计算按钮之后
        private void calculateButton_Click(object d, EventArgs e)
        {
            double 踏步高, 踏步宽, 宽, 高, 斜长;
            int 踏步数量, 数量;
            string 板detail;
            string 踏步detail;
            string 合计detail;
            string 上踏步配筋;
            string 下踏步配筋;
            object[] strings;

            // Empty or non-numeric text in any box shows a message and stops before the formulas
            // are built. The step count is whatever TextSplit returns for index 1 of the
            // "|"-separated level text, so that part must be a bare integer.
            if (!double.TryParse(riseBox.Text, out 踏步高) || !double.TryParse(runBox.Text, out 踏步宽)
                || !double.TryParse(widthBox.Text, out 宽) || !double.TryParse(heightBox.Text, out 高)
                || !int.TryParse(moban.TextSplit(levelBox.Text, "|", 1), out 踏步数量) || !int.TryParse(countBox.Text, out 数量))
            {
                MessageBox.Show("请输入数字", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }
            // Slope length of one step in metres, rounded to 3 decimals. With the defaults, rise
            // 20 and run 300 give sqrt(90400) = 300.67 mm, which becomes 0.301.
            斜长 = Math.Round(Math.Sqrt(踏步高 * 踏步高 + 踏步宽 * 踏步宽) / 1000, 3);

            strings = new object[6];
            strings[0] = "";
            strings[1] = 宽 / 1000;
            strings[2] = "*";
            strings[3] = 高 / 1000;
            strings[4] = "C";
            // Total slope length. For example, 30 steps give 0.301 * 30 = 9.03.
            strings[5] = 斜长 * 踏步数量;
            板detail = string.Concat(strings);

            strings = new object[8];
            strings[0] = "";
            strings[1] = 踏步高 / 1000;
            strings[2] = "*";
            strings[3] = 宽 / 1000;
            strings[4] = "*";
            // Triangular cross-section of one step in square metres: 0.02 * 0.3 / 2 = 0.003 with
            // the defaults.
            strings[5] = Math.Round(踏步高 / 1000 * 踏步宽 / 1000 / 2, 3);
            strings[6] = "C";
            strings[7] = 踏步数量;
            踏步detail = string.Concat(strings);

            strings = new object[4];
            // Scales the step's slope length by the height per metre of run, then multiplies by
            // the width.
            strings[0] = Math.Round(斜长 / (踏步宽 / 1000) * (高 / 1000), 3);
            strings[1] = "*";
            strings[2] = 宽 / 1000;
            strings[3] = "";
            合计detail = string.Concat(strings);

            strings = new object[5];
            strings[0] = 宽 / 1000;
            strings[1] = "*";
            strings[2] = 斜长 * 踏步数量;
            strings[3] = "*";
            strings[4] = 高 / 1000;
            上踏步配筋 = string.Concat(strings);

            // Volume of one triangular step, 0.003 * 2.9 = 0.0087 with the defaults, followed by
            // the step count.
            下踏步配筋 = Math.Round(踏步高 / 1000 * 踏步宽 / 1000 / 2 * 宽 / 1000, 3) + "*" + 踏步数量;

            // The three detail formulas are joined with no separator, and the upper and lower
            // formulas are split across two lines.
            moban.DataToDataGridView(false, projectBox.Text, 数量,
                板detail + "" + 踏步detail + "" + 合计detail,
                上踏步配筋 + "\r\n下:" + 下踏步配筋, "");
        }

        private void levelBox_Validating(object d, CancelEventArgs e)
        {
            // The pattern needs exactly one "|", with optional digits before it and then an
            // optional 上, 中 or 下 followed by digits. "|30" matches, but "1500" does not.
            string Pattern = @"^\d*\|[上中下]?\d*$";
            bool isMatch = Regex.IsMatch(levelBox.Text, Pattern);
            if (isMatch)
            {
                return;
            }
            // e.Cancel is never set, so the message appears but focus still leaves the box.
            MessageBox.Show("输入要匹配的规则", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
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
            ComponentResourceManager resources = new ComponentResourceManager(typeof(StairsForm));
            picturePreview = new PictureBox();
            projectBox = new TextBox();
            countBox = new TextBox();
            widthBox = new TextBox();
            heightBox = new TextBox();
            runBox = new TextBox();
            riseBox = new TextBox();
            calculateButton = new Button();
            stepLabel = new Label();
            resultLabel = new Label();
            noteLabel = new Label();
            levelBox = new TextBox();
            ((ISupportInitialize)picturePreview).BeginInit();
            SuspendLayout();
            // 
            // picturePreview
            // 
            picturePreview.Image = (Image)resources.GetObject("picturePreview.Image");
            picturePreview.Location = new Point(18, 18);
            picturePreview.Margin = new Padding(4, 4, 4, 4);
            picturePreview.Name = "picturePreview";
            picturePreview.Size = new Size(537, 413);
            picturePreview.SizeMode = PictureBoxSizeMode.StretchImage;
            picturePreview.TabIndex = 1;
            picturePreview.TabStop = false;
            // 
            // projectBox
            // 
            projectBox.Font = new Font("宋体", 10.5F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(134)));
            projectBox.ForeColor = Color.Red;
            projectBox.Location = new Point(64, 455);
            projectBox.Margin = new Padding(4, 4, 4, 4);
            projectBox.Name = "projectBox";
            projectBox.Size = new Size(72, 27);
            projectBox.TabIndex = 35;
            projectBox.TextAlign = HorizontalAlignment.Center;
            // 
            // countBox
            // 
            countBox.Font = new Font("宋体", 10.5F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(134)));
            countBox.ForeColor = Color.Red;
            countBox.Location = new Point(188, 455);
            countBox.Margin = new Padding(4, 4, 4, 4);
            countBox.Name = "countBox";
            countBox.Size = new Size(72, 27);
            countBox.TabIndex = 36;
            countBox.TextAlign = HorizontalAlignment.Center;
            // 
            // widthBox
            // 
            widthBox.Font = new Font("宋体", 10.5F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(134)));
            widthBox.ForeColor = Color.Red;
            widthBox.Location = new Point(312, 455);
            widthBox.Margin = new Padding(4, 4, 4, 4);
            widthBox.Name = "widthBox";
            widthBox.Size = new Size(72, 27);
            widthBox.TabIndex = 37;
            widthBox.TextAlign = HorizontalAlignment.Center;
            // 
            // heightBox
            // 
            heightBox.BackColor = Color.White;
            heightBox.BorderStyle = BorderStyle.None;
            heightBox.Font = new Font("宋体", 10.5F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(134)));
            heightBox.ForeColor = Color.Red;
            heightBox.Location = new Point(271, 272);
            heightBox.Margin = new Padding(4, 4, 4, 4);
            heightBox.Name = "heightBox";
            heightBox.Size = new Size(53, 20);
            heightBox.TabIndex = 38;
            heightBox.Text = "1500";
            heightBox.TextAlign = HorizontalAlignment.Center;
            // 
            // runBox
            // 
            runBox.BackColor = Color.White;
            runBox.BorderStyle = BorderStyle.None;
            runBox.Font = new Font("宋体", 10.5F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(134)));
            runBox.ForeColor = Color.Red;
            runBox.Location = new Point(277, 121);
            runBox.Margin = new Padding(4, 4, 4, 4);
            runBox.Name = "runBox";
            runBox.Size = new Size(53, 20);
            runBox.TabIndex = 39;
            runBox.Text = "";
            runBox.TextAlign = HorizontalAlignment.Center;
            // 
            // riseBox
            // 
            riseBox.BackColor = Color.White;
            riseBox.BorderStyle = BorderStyle.None;
            riseBox.Font = new Font("宋体", 10.5F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(134)));
            riseBox.ForeColor = Color.Red;
            riseBox.Location = new Point(197, 171);
            riseBox.Margin = new Padding(4, 4, 4, 4);
            riseBox.Name = "riseBox";
            riseBox.Size = new Size(53, 20);
            riseBox.TabIndex = 40;
            riseBox.Text = "";
            riseBox.TextAlign = HorizontalAlignment.Center;
            // 
            // calculateButton
            // 
            calculateButton.Font = new Font("宋体", 10.5F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(134)));
            calculateButton.ForeColor = Color.Blue;
            calculateButton.Location = new Point(408, 453);
            calculateButton.Margin = new Padding(4, 4, 4, 4);
            calculateButton.Name = "calculateButton";
            calculateButton.Size = new Size(125, 35);
            calculateButton.TabIndex = 41;
            calculateButton.Text = "计算";
            calculateButton.UseVisualStyleBackColor = true;
            calculateButton.Click += new EventHandler(calculateButton_Click);
            // 
            // stepLabel
            // 
            stepLabel.AutoSize = true;
            stepLabel.ForeColor = Color.Blue;
            stepLabel.Location = new Point(269, 461);
            stepLabel.Margin = new Padding(4, 0, 4, 0);
            stepLabel.Name = "stepLabel";
            stepLabel.Size = new Size(36, 17);
            stepLabel.TabIndex = 44;
            stepLabel.Text = "c mm";
            // 
            // resultLabel
            // 
            resultLabel.AutoSize = true;
            resultLabel.ForeColor = Color.Blue;
            resultLabel.Location = new Point(145, 461);
            resultLabel.Margin = new Padding(4, 0, 4, 0);
            resultLabel.Name = "resultLabel";
            resultLabel.Size = new Size(36, 17);
            resultLabel.TabIndex = 43;
            resultLabel.Text = "长mm";
            // 
            // noteLabel
            // 
            noteLabel.AutoSize = true;
            noteLabel.ForeColor = Color.Blue;
            noteLabel.Location = new Point(21, 461);
            noteLabel.Margin = new Padding(4, 0, 4, 0);
            noteLabel.Name = "noteLabel";
            noteLabel.Size = new Size(36, 17);
            noteLabel.TabIndex = 42;
            noteLabel.Text = "宽mm";
            // 
            // levelBox
            // 
            levelBox.BorderStyle = BorderStyle.None;
            levelBox.Font = new Font("新宋体", 12F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(134)));
            levelBox.ForeColor = Color.Red;
            levelBox.Location = new Point(241, 403);
            levelBox.Margin = new Padding(4, 4, 4, 4);
            levelBox.Name = "levelBox";
            levelBox.Size = new Size(80, 23);
            levelBox.TabIndex = 48;
            levelBox.Text = "1500";
            levelBox.TextAlign = HorizontalAlignment.Center;
            levelBox.Validating += new CancelEventHandler(levelBox_Validating);
            // 
            // Stairs
            // 
            AutoScaleDimensions = new SizeF(8F, 16F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(580, 507);
            Controls.Add(levelBox);
            Controls.Add(projectBox);
            Controls.Add(countBox);
            Controls.Add(widthBox);
            Controls.Add(heightBox);
            Controls.Add(runBox);
            Controls.Add(riseBox);
            Controls.Add(calculateButton);
            Controls.Add(stepLabel);
            Controls.Add(resultLabel);
            Controls.Add(noteLabel);
            Controls.Add(picturePreview);
            Icon = (Icon)resources.GetObject("$this.Icon");
            Margin = new Padding(4, 4, 4, 4);
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "Stairs";
            StartPosition = FormStartPosition.CenterScreen;
            Text = "配筋";
            TopMost = true;
            Load += new EventHandler(StairsForm_Load);
            ((ISupportInitialize)picturePreview).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
