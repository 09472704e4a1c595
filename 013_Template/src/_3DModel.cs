/*
 * Shows a list of entities in a SnowDraw3D viewer that callers fill through LoadData. Toolbar
 * labels pass view indices 0 to 4 to the viewer. Four toggle buttons share isCheck, which flips a
 * per-category flag in view3d and sets visibility on each entity whose ToString matches that
 * category's label. The back label and the Escape key both dispose and close the form.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using ICSharpCode.SharpZipLib.Zip;

namespace Template
{
    public class _3DModel : Form
    {
        private IContainer components = null;
        private Snow.SnowDraw3D draw3D;
        private ToolStrip toolStrip1;
        private ToolStripLabel tool_Back;
        private ToolStripLabel toolStripLabel2;
        private ToolStripSeparator toolStripSeparator1;
        private ToolStripLabel toolStripLabel4;
        private ToolStripLabel toolStripLabel5;
        private ToolStripLabel toolStripLabel6;
        private ToolStripLabel toolStripLabel7;
        private ToolStripSeparator toolStripSeparator2;
        private ToolStripButton Btn_Liang;
        private ImageList imageList1;
        private ToolStripButton Btn_Zhu;
        private ToolStripButton Btn_Ban;
        private ToolStripButton Btn_xian;

        /// <summary>
        /// One flag per toggle button; the index is the p each click handler passes to isCheck, and
        /// it also picks the label in strs.
        /// </summary>
        bool[] view3d = new bool[4] { true, true, true, true };
        public _3DModel()
        {
            InitializeComponent();
        }
        /// <summary>
        /// Sets the viewer's length value before adding the entities, then calls ShowAll.
        /// </summary>
        public void LoadData(List<Snow.Entity> ents,double len)
        {
            draw3D.SetShow(len);
            draw3D.AddEntityS(ents);
            draw3D.ShowAll();
        }

        private void tool_Back_Click(object sender, EventArgs e)
        {
            this.Dispose();
            this.Close();
        }

        private void toolStripLabel2_Click(object sender, EventArgs e)
        {
            draw3D.View(0);
        }

        private void toolStripLabel4_Click(object sender, EventArgs e)
        {
            draw3D.View(1);
        }

        private void toolStripLabel5_Click(object sender, EventArgs e)
        {
            draw3D.View(2);
        }

        private void toolStripLabel6_Click(object sender, EventArgs e)
        {
            draw3D.View(3);
        }

        private void toolStripLabel7_Click(object sender, EventArgs e)
        {
            draw3D.View(4);
        }
        /// <summary>
        /// Flags start true, so the first click shows image 1, stores false and makes matching
        /// entities visible; the next click shows image 0, stores true and hides them. Matching is
        /// exact string equality, so entities of other categories are left as they are.
        /// </summary>
        void isCheck(ToolStripButton btn,int p)
        {
            bool k = view3d[p];
            if (k) btn.Image = imageList1.Images[1];
            else
                btn.Image = imageList1.Images[0];
            view3d[p] = !k;
            string[] strs = new string[4] { "梁面", "柱面", "板面", "线面" };
            Action<Snow.Entity> FF = ent => {
                if (strs[p] != ent.ToString()) return;
                ent.Visible = !view3d[p];
            };
            draw3D.ForEach(F => FF(F));
            draw3D.Created(null);
            draw3D.Draw();
        }
        private void _3DModel_Load(object sender, EventArgs e)
        {

        }
        private void Btn_Liang_Click(object sender, EventArgs e)
        {
            isCheck(Btn_Liang,0);
        }

        private void Btn_Zhu_Click(object sender, EventArgs e)
        {
            isCheck(Btn_Zhu, 1);
        }

        private void Btn_Ban_Click(object sender, EventArgs e)
        {
            isCheck(Btn_Ban, 2);
        }

        private void Btn_xian_Click(object sender, EventArgs e)
        {
            isCheck(Btn_xian, 3);
        }

        /// <summary>
        /// Always returns false, so every key, Escape included, still goes on to normal processing;
        /// 0x100 and 0x104 are the Win32 key-down and system-key-down messages.
        /// </summary>
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            int WM_KEYDOWN = 0x100;
            int WM_SYSKEYDOWN = 0x104;

            if ((msg.Msg == WM_KEYDOWN) || (msg.Msg == WM_SYSKEYDOWN))
            {
                switch (keyData)
                {
                    case Keys.Escape:
                        this.Dispose();
                        this.Close();
                        break;
                }
            }
            return false;
        }
        /// <summary>
        /// Appends, in this order, Xuan.defaultx, the DefaultKey resource, the Tag of a new about
        /// form, ECommon.defaultx and ELine.defaultx.
        /// </summary>
        public static string ss()
        {
            string s = Xuan.defaultx;
            s += Properties.Resources.DefaultKey;
            about a = new about();
            s += (string)a.Tag;
            s += ECommon.defaultx;
            s += ELine.defaultx;
            return s;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Images 0 and 1 of imageList1 are the two button images that isCheck switches between.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(_3DModel));
            this.draw3D = new Snow.SnowDraw3D();
            this.toolStrip1 = new ToolStrip();
            this.tool_Back = new ToolStripLabel();
            this.toolStripSeparator1 = new ToolStripSeparator();
            this.toolStripLabel2 = new ToolStripLabel();
            this.toolStripLabel4 = new ToolStripLabel();
            this.toolStripLabel5 = new ToolStripLabel();
            this.toolStripLabel6 = new ToolStripLabel();
            this.toolStripLabel7 = new ToolStripLabel();
            this.imageList1 = new ImageList(this.components);
            this.toolStripSeparator2 = new ToolStripSeparator();
            this.Btn_Liang = new ToolStripButton();
            this.Btn_xian = new ToolStripButton();
            this.Btn_Ban = new ToolStripButton();
            this.Btn_Zhu = new ToolStripButton();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // draw3D
            // 
            this.draw3D.Dock = DockStyle.Fill;
            this.draw3D.Location = new Point(0, 0);
            this.draw3D.Name = "draw3D";
            this.draw3D.Size = new Size(1518, 825);
            this.draw3D.TabIndex = 1;
            // 
            // toolStrip1
            // 
            this.toolStrip1.Items.AddRange(new ToolStripItem[] {
                this.tool_Back,
                this.toolStripSeparator1,
                this.toolStripLabel2,
                this.toolStripLabel4,
                this.toolStripLabel5,
                this.toolStripLabel6,
                this.toolStripLabel7,
                this.toolStripSeparator2,
                this.Btn_Liang,
                this.Btn_Zhu,
                this.Btn_Ban,
                this.Btn_xian});
            this.toolStrip1.Location = new Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new Size(1518, 25);
            this.toolStrip1.TabIndex = 2;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // tool_Back
            // 
            this.tool_Back.ActiveLinkColor = Color.Transparent;
            this.tool_Back.BackColor = SystemColors.MenuHighlight;
            this.tool_Back.Font = new Font("Microsoft YaHei UI", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(134)));
            this.tool_Back.ForeColor = SystemColors.ControlText;
            this.tool_Back.Name = "tool_Back";
            this.tool_Back.Size = new Size(61, 22);
            this.tool_Back.Text = "  < 返回  ";
            this.tool_Back.Click += new EventHandler(this.tool_Back_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new Size(6, 25);
            // 
            // toolStripLabel2
            // 
            this.toolStripLabel2.Image = Properties.Resources.V0;
            this.toolStripLabel2.Name = "toolStripLabel2";
            this.toolStripLabel2.Size = new Size(52, 22);
            this.toolStripLabel2.Text = " 俯视";
            this.toolStripLabel2.Click += new EventHandler(this.toolStripLabel2_Click);
            // 
            // toolStripLabel4
            // 
            this.toolStripLabel4.Image = Properties.Resources.V1;
            this.toolStripLabel4.Name = "toolStripLabel4";
            this.toolStripLabel4.Size = new Size(52, 22);
            this.toolStripLabel4.Text = " 西南";
            this.toolStripLabel4.Click += new EventHandler(this.toolStripLabel4_Click);
            // 
            // toolStripLabel5
            // 
            this.toolStripLabel5.Image = Properties.Resources.V2;
            this.toolStripLabel5.Name = "toolStripLabel5";
            this.toolStripLabel5.Size = new Size(52, 22);
            this.toolStripLabel5.Text = " 西北";
            this.toolStripLabel5.Click += new EventHandler(this.toolStripLabel5_Click);
            // 
            // toolStripLabel6
            // 
            this.toolStripLabel6.Image = Properties.Resources.V3;
            this.toolStripLabel6.Name = "toolStripLabel6";
            this.toolStripLabel6.Size = new Size(52, 22);
            this.toolStripLabel6.Text = " 东北";
            this.toolStripLabel6.Click += new EventHandler(this.toolStripLabel6_Click);
            // 
            // toolStripLabel7
            // 
            this.toolStripLabel7.Image = Properties.Resources.V4;
            this.toolStripLabel7.Name = "toolStripLabel7";
            this.toolStripLabel7.Size = new Size(48, 22);
            this.toolStripLabel7.Text = "东南";
            this.toolStripLabel7.Click += new EventHandler(this.toolStripLabel7_Click);
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "Image0.bmp");
            this.imageList1.Images.SetKeyName(1, "Image1.bmp");
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new Size(6, 25);
            // 
            // Btn_Liang
            // 
            this.Btn_Liang.Image = ((Image)(resources.GetObject("Btn_Liang.Image")));
            this.Btn_Liang.ImageTransparentColor = Color.Magenta;
            this.Btn_Liang.Name = "Btn_Liang";
            this.Btn_Liang.Size = new Size(64, 22);
            this.Btn_Liang.Text = "显示梁";
            this.Btn_Liang.Click += new EventHandler(this.Btn_Liang_Click);
            // 
            // Btn_xian
            // 
            this.Btn_xian.Image = ((Image)(resources.GetObject("Btn_xian.Image")));
            this.Btn_xian.ImageTransparentColor = Color.Magenta;
            this.Btn_xian.Name = "Btn_xian";
            this.Btn_xian.Size = new Size(76, 22);
            this.Btn_xian.Text = "显示线条";
            this.Btn_xian.Click += new EventHandler(this.Btn_xian_Click);
            // 
            // Btn_Ban
            // 
            this.Btn_Ban.Image = ((Image)(resources.GetObject("Btn_Ban.Image")));
            this.Btn_Ban.ImageTransparentColor = Color.Magenta;
            this.Btn_Ban.Name = "Btn_Ban";
            this.Btn_Ban.Size = new Size(64, 22);
            this.Btn_Ban.Text = "显示板";
            this.Btn_Ban.ToolTipText = "显示板";
            this.Btn_Ban.Click += new EventHandler(this.Btn_Ban_Click);
            // 
            // Btn_Zhu
            // 
            this.Btn_Zhu.Image = ((Image)(resources.GetObject("Btn_Zhu.Image")));
            this.Btn_Zhu.ImageTransparentColor = Color.Magenta;
            this.Btn_Zhu.Name = "Btn_Zhu";
            this.Btn_Zhu.Size = new Size(64, 22);
            this.Btn_Zhu.Text = "显示柱";
            this.Btn_Zhu.Click += new EventHandler(this.Btn_Zhu_Click);
            // 
            // _3DModel
            // 
            this.AutoScaleDimensions = new SizeF(6F, 12F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(1518, 825);
            this.Controls.Add(this.toolStrip1);
            this.Controls.Add(this.draw3D);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "_3DModel";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "三维模型";
            this.WindowState = FormWindowState.Maximized;
            this.Load += new EventHandler(this._3DModel_Load);
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
