namespace DataTables
{
    partial class CommonText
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DataTables.CommonText));
            this.chkMoveRow = new System.Windows.Forms.CheckBox();
            this.chkMoveLabel = new System.Windows.Forms.CheckBox();
            this.chkMoveText = new System.Windows.Forms.CheckBox();
            this.btnInsert = new System.Windows.Forms.Button();
            this.dgvTexts = new System.Windows.Forms.DataGridView();
            this.lblOffset = new System.Windows.Forms.Label();
            this.txtOffset = new System.Windows.Forms.TextBox();
            ((System.ComponentModel.ISupportInitialize)(this.dgvTexts)).BeginInit();
            this.SuspendLayout();
            // 
            // chkMoveRow
            // 
            this.chkMoveRow.AutoSize = true;
            this.chkMoveRow.Location = new System.Drawing.Point(63, 35);
            this.chkMoveRow.Margin = new System.Windows.Forms.Padding(4);
            this.chkMoveRow.Name = "chkMoveRow";
            this.chkMoveRow.Size = new System.Drawing.Size(104, 19);
            this.chkMoveRow.TabIndex = 11;
            this.chkMoveRow.Text = "移动当前行";
            this.chkMoveRow.UseVisualStyleBackColor = true;
            // 
            // chkMoveLabel
            // 
            this.chkMoveLabel.AutoSize = true;
            this.chkMoveLabel.Location = new System.Drawing.Point(63, 8);
            this.chkMoveLabel.Margin = new System.Windows.Forms.Padding(4);
            this.chkMoveLabel.Name = "chkMoveLabel";
            this.chkMoveLabel.Size = new System.Drawing.Size(119, 19);
            this.chkMoveLabel.TabIndex = 10;
            this.chkMoveLabel.Text = "移动列标注 ";
            this.chkMoveLabel.UseVisualStyleBackColor = true;
            // 
            // chkMoveText
            // 
            this.chkMoveText.AutoSize = true;
            this.chkMoveText.Location = new System.Drawing.Point(205, 8);
            this.chkMoveText.Margin = new System.Windows.Forms.Padding(4);
            this.chkMoveText.Name = "chkMoveText";
            this.chkMoveText.Size = new System.Drawing.Size(98, 19);
            this.chkMoveText.TabIndex = 9;
            this.chkMoveText.Text = "移动列文字";
            this.chkMoveText.UseVisualStyleBackColor = true;
            // 
            // btnInsert
            // 
            this.btnInsert.ForeColor = System.Drawing.Color.Blue;
            this.btnInsert.Location = new System.Drawing.Point(339, 14);
            this.btnInsert.Margin = new System.Windows.Forms.Padding(4);
            this.btnInsert.Name = "btnInsert";
            this.btnInsert.Size = new System.Drawing.Size(107, 31);
            this.btnInsert.TabIndex = 8;
            this.btnInsert.Text = "插入";
            this.btnInsert.UseVisualStyleBackColor = true;
            this.btnInsert.Click += new System.EventHandler(this.btnInsert_Click);
            // 
            // dgvTexts
            // 
            this.dgvTexts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvTexts.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvTexts.Location = new System.Drawing.Point(16, 63);
            this.dgvTexts.Margin = new System.Windows.Forms.Padding(4);
            this.dgvTexts.Name = "dgvTexts";
            this.dgvTexts.RowTemplate.Height = 23;
            this.dgvTexts.Size = new System.Drawing.Size(480, 485);
            this.dgvTexts.TabIndex = 7;
            this.dgvTexts.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvTexts_CellDoubleClick);
            this.dgvTexts.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvTexts_CellValueChanged);
            // 
            // lblOffset
            // 
            this.lblOffset.AutoSize = true;
            this.lblOffset.Location = new System.Drawing.Point(203, 37);
            this.lblOffset.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblOffset.Name = "lblOffset";
            this.lblOffset.Size = new System.Drawing.Size(37, 15);
            this.lblOffset.TabIndex = 12;
            this.lblOffset.Text = "文字:";
            // 
            // txtOffset
            // 
            this.txtOffset.Location = new System.Drawing.Point(243, 32);
            this.txtOffset.Margin = new System.Windows.Forms.Padding(4);
            this.txtOffset.Name = "txtOffset";
            this.txtOffset.Size = new System.Drawing.Size(52, 25);
            this.txtOffset.TabIndex = 13;
            this.txtOffset.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // CommonText
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 15F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(512, 562);
            this.Controls.Add(this.txtOffset);
            this.Controls.Add(this.lblOffset);
            this.Controls.Add(this.chkMoveRow);
            this.Controls.Add(this.chkMoveLabel);
            this.Controls.Add(this.chkMoveText);
            this.Controls.Add(this.btnInsert);
            this.Controls.Add(this.dgvTexts);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(4);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "CommonText";
            this.Text = "";
            this.TopMost = true;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.CommonText_FormClosing);
            this.Load += new System.EventHandler(this.CommonText_Load);
            ((System.ComponentModel.ISupportInitialize)(this.dgvTexts)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        internal System.Windows.Forms.DataGridView dgvTexts;
        internal System.Windows.Forms.Button btnInsert;
        internal System.Windows.Forms.CheckBox chkMoveText;
        internal System.Windows.Forms.CheckBox chkMoveLabel;
        internal System.Windows.Forms.CheckBox chkMoveRow;
        private System.Windows.Forms.Label lblOffset;
        private System.Windows.Forms.TextBox txtOffset;
    }
}
