namespace DataTables
{
    partial class huizongForm
    {
        /// <summary>
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
        /// <param name="disposing">如果应释放托管资源，为 true；否则为 false。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows 窗体设计器生成的代码

        /// <summary>
        /// 设计器支持所需的方法 - 不要修改
        /// 使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(huizongForm));
            this.gradeCheckBox = new System.Windows.Forms.CheckBox();
            this.multiClassCheckBox = new System.Windows.Forms.CheckBox();
            this.classNumberCheckBox = new System.Windows.Forms.CheckBox();
            this.filterTextBox = new System.Windows.Forms.TextBox();
            this.generateButton = new System.Windows.Forms.Button();
            this.classTypeCheckBox = new System.Windows.Forms.CheckBox();
            this.studentTypeCheckBox = new System.Windows.Forms.CheckBox();
            this.filterLabel = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // gradeCheckBox
            // 
            this.gradeCheckBox.AutoSize = true;
            this.gradeCheckBox.Location = new System.Drawing.Point(91, 34);
            this.gradeCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.gradeCheckBox.Name = "gradeCheckBox";
            this.gradeCheckBox.Size = new System.Drawing.Size(89, 19);
            this.gradeCheckBox.TabIndex = 0;
            this.gradeCheckBox.Text = "年级统计";
            this.gradeCheckBox.UseVisualStyleBackColor = true;
            this.gradeCheckBox.Click += new System.EventHandler(this.gradeCheckBox_Click);
            // 
            // multiClassCheckBox
            // 
            this.multiClassCheckBox.AutoSize = true;
            this.multiClassCheckBox.Location = new System.Drawing.Point(91, 89);
            this.multiClassCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.multiClassCheckBox.Name = "multiClassCheckBox";
            this.multiClassCheckBox.Size = new System.Drawing.Size(89, 19);
            this.multiClassCheckBox.TabIndex = 1;
            this.multiClassCheckBox.Text = "多级班级";
            this.multiClassCheckBox.UseVisualStyleBackColor = true;
            this.multiClassCheckBox.Click += new System.EventHandler(this.classCheckBox_Click);
            // 
            // classNumberCheckBox
            // 
            this.classNumberCheckBox.AutoSize = true;
            this.classNumberCheckBox.Location = new System.Drawing.Point(91, 116);
            this.classNumberCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.classNumberCheckBox.Name = "classNumberCheckBox";
            this.classNumberCheckBox.Size = new System.Drawing.Size(89, 19);
            this.classNumberCheckBox.TabIndex = 2;
            this.classNumberCheckBox.Text = "按班级编号生成标题";
            this.classNumberCheckBox.UseVisualStyleBackColor = true;
            this.classNumberCheckBox.Click += new System.EventHandler(this.classCheckBox_Click);
            // 
            // filterTextBox
            // 
            this.filterTextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.filterTextBox.Font = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.filterTextBox.Location = new System.Drawing.Point(113, 172);
            this.filterTextBox.Margin = new System.Windows.Forms.Padding(4);
            this.filterTextBox.Name = "filterTextBox";
            this.filterTextBox.Size = new System.Drawing.Size(85, 25);
            this.filterTextBox.TabIndex = 4;
            this.filterTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // generateButton
            // 
            this.generateButton.ForeColor = System.Drawing.Color.Blue;
            this.generateButton.Location = new System.Drawing.Point(80, 215);
            this.generateButton.Margin = new System.Windows.Forms.Padding(4);
            this.generateButton.Name = "generateButton";
            this.generateButton.Size = new System.Drawing.Size(120, 33);
            this.generateButton.TabIndex = 9;
            this.generateButton.Text = "生成汇总表";
            this.generateButton.UseVisualStyleBackColor = true;
            this.generateButton.Click += new System.EventHandler(this.generateButton_Click);
            // 
            // classTypeCheckBox
            // 
            this.classTypeCheckBox.AutoSize = true;
            this.classTypeCheckBox.Location = new System.Drawing.Point(91, 61);
            this.classTypeCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.classTypeCheckBox.Name = "classTypeCheckBox";
            this.classTypeCheckBox.Size = new System.Drawing.Size(89, 19);
            this.classTypeCheckBox.TabIndex = 10;
            this.classTypeCheckBox.Text = "按班级类别生成标题";
            this.classTypeCheckBox.UseVisualStyleBackColor = true;
            this.classTypeCheckBox.Click += new System.EventHandler(this.classTypeCheckBox_Click);
            // 
            // studentTypeCheckBox
            // 
            this.studentTypeCheckBox.AutoSize = true;
            this.studentTypeCheckBox.Location = new System.Drawing.Point(91, 143);
            this.studentTypeCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.studentTypeCheckBox.Name = "studentTypeCheckBox";
            this.studentTypeCheckBox.Size = new System.Drawing.Size(104, 19);
            this.studentTypeCheckBox.TabIndex = 11;
            this.studentTypeCheckBox.Text = "按学生类别生成标题";
            this.studentTypeCheckBox.UseVisualStyleBackColor = true;
            this.studentTypeCheckBox.Click += new System.EventHandler(this.studentTypeCheckBox_Click);
            // 
            // filterLabel
            // 
            this.filterLabel.AutoSize = true;
            this.filterLabel.Location = new System.Drawing.Point(55, 169);
            this.filterLabel.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.filterLabel.Name = "filterLabel";
            this.filterLabel.Size = new System.Drawing.Size(53, 30);
            this.filterLabel.TabIndex = 12;
            this.filterLabel.Text = "级部";
            // 
            // huizongForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 15F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(269, 277);
            this.Controls.Add(this.filterLabel);
            this.Controls.Add(this.studentTypeCheckBox);
            this.Controls.Add(this.classTypeCheckBox);
            this.Controls.Add(this.generateButton);
            this.Controls.Add(this.filterTextBox);
            this.Controls.Add(this.classNumberCheckBox);
            this.Controls.Add(this.multiClassCheckBox);
            this.Controls.Add(this.gradeCheckBox);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(4);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "huizongForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "选择汇总方式";
            this.TopMost = true;
            this.Load += new System.EventHandler(this.huizongForm_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.CheckBox gradeCheckBox;
        private System.Windows.Forms.CheckBox multiClassCheckBox;
        private System.Windows.Forms.CheckBox classNumberCheckBox;
        private System.Windows.Forms.TextBox filterTextBox;
        internal System.Windows.Forms.Button generateButton;
        private System.Windows.Forms.CheckBox classTypeCheckBox;
        private System.Windows.Forms.CheckBox studentTypeCheckBox;
        private System.Windows.Forms.Label filterLabel;
    }
}
