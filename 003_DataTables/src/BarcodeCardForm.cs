/*
 * A small always-on-top dialog that prints numbered label cards, each with a logo, two title
 * texts, a large serial number and a Code39 barcode. Settings live in static TableSetup fields:
 * they are loaded into the text boxes on Load and written back and serialized to XML on
 * FormClosing. The print button captures the inputs, parses the "begin-end" number range and
 * closes the dialog, which saves the settings. It then shows the print dialog and a maximized
 * print preview. The PrintPage handler draws ten labels per page, carrying its position between
 * calls in curNo and pageNo, and the mouse wheel zooms the preview.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
using Publics;
using Ediagram;
using System.IO;
using System.Xml.Serialization;
using System.Drawing.Drawing2D;
using NPOI.HSSF.UserModel;
using NPOI.HPSF;
using NPOI.POIFS.FileSystem;
using System.Drawing.Imaging;
using System.Data.OleDb;
using System.IO.Ports;
using Earth;

namespace DataTables
{
    /// <summary>
    /// 条码标签打印，降低人工输入条码错误。
    /// </summary>
    public class BarcodeCardForm : Form
    {
        /// <summary>
        /// Shared helper used both to pick the logo file (Open) and to draw each label's Code39
        /// barcode (DrawCode39).
        /// </summary>
        MingXiBiao bar = new MingXiBiao();
        private System.ComponentModel.IContainer components = null;

        private Button saveBt;
        private PictureBox picLogo;
        private Label logoPathLb;
        private TextBox projNameTb;
        private TextBox headTitleTb;
        private Label l3;
        private TextBox footTitleTb;
        private Label l2;
        private TextBox barcodeTb;
        private Label l1;

        private System.Drawing.Printing.PrintDocument printDocument1 = new System.Drawing.Printing.PrintDocument();
        private PageSetupDialog pageSetupDialog1 = new PageSetupDialog();
        private PrintDialog printDialog1 = new PrintDialog();
        private PrintPreviewDialog printPreview2 = new PrintPreviewDialog();
        private Pen pecil_f = new Pen(Brushes.Blue, 0.5f);
        private SolidBrush brush_f = new SolidBrush(Color.Black);
        private SolidBrush brush_bg = new SolidBrush(Color.FromArgb(150, 150, 150));
        private StringFormat drawFormat = new StringFormat();
        /// <summary>
        /// curNo and pageNo persist across PrintPage calls, so each page continues numbering where
        /// the previous one stopped.
        /// </summary>
        int curNo, pageNo = 1, pageCount = 0, left, top, spec_top, pageWidth, pageHeight; //当前编号、当前页码、总页数、左边距、上边距、页码距底边距离、页宽、页高
        float zoomValue=1;

        System.Drawing.Bitmap imgLogo;
        string Title_h;
        string Title_f;
        string barCode;
        int beginNumber = 0, endNumber = 0; //开始编号、结束编号


        public BarcodeCardForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// A missing logo file falls back to logo.png in the configuration folder. An empty project
        /// name is taken as "never configured" and fills all four settings with defaults.
        /// </summary>
        private void BarcodeCardForm_Load(object sender, EventArgs e)
        {
            //检查logo文件是否存在，不存在则使用默认logo
            if (File.Exists(TableSetup.Yctm_logoPath)==false)
            {
                TableSetup.Yctm_logoPath = Publics.EssInfo.confPath + @"\logo.png";
            }
            picLogo.Image = System.Drawing.Image.FromFile(TableSetup.Yctm_logoPath);
            //未设置时使用默认值
            if (TableSetup.Yctm_xmmc == "")
            {
                TableSetup.Yctm_xmmc = "示范工程项目名称";
                TableSetup.Yctm_btmc = "项目统一码";
                TableSetup.Yctm_bhqz = "";
                TableSetup.Yctm_qzbh = "1-10";
            }

            projNameTb.Text = TableSetup.Yctm_xmmc;
            headTitleTb.Text = TableSetup.Yctm_btmc;
            footTitleTb.Text =TableSetup.Yctm_bhqz;
            barcodeTb.Text = TableSetup.Yctm_qzbh;
        }

        //点击Logo选择图片
        private void logoPath_Click(object sender, EventArgs e)
        {
            // An empty result is treated as a cancel, and the stored logo path stays as it was.
            string path = bar.Open(Publics.EssInfo.confPath, "图片|*.jpg;*.png;*.gif", "logo");
            if (path == "")
                return;
            picLogo.Image = System.Drawing.Image.FromFile(path);
            TableSetup.Yctm_logoPath = path;
        }

        private void printBt_Click(object sender, EventArgs e)
        {
            try
            {
                imgLogo = new Bitmap(TableSetup.Yctm_logoPath);
                Title_h = headTitleTb.Text;
                Title_f = projNameTb.Text;
                // This text is used as the barcode prefix, joined to each serial number in the
                // PrintPage handler.
                barCode = footTitleTb.Text;
                // Expects "begin-end", such as "1-10". Without a dash, ts[1] throws. Non-numeric
                // parts make Int32.Parse throw. Both are caught below and reported in a message
                // box.
                string[] ts = barcodeTb.Text.Split('-');
                beginNumber = Int32.Parse(ts[0]);
                endNumber = Int32.Parse(ts[1]);
                // Closing here raises FormClosing, which stores and serializes the settings.
                // Printing then continues from the values captured above.
                Close();
                drawFormat.Alignment = StringAlignment.Center;
                drawFormat.LineAlignment = StringAlignment.Center;
                drawFormat.Trimming = StringTrimming.EllipsisCharacter;
                printDialog1.Document = printDocument1;
                DialogResult r = printDialog1.ShowDialog();
                pageSetupDialog1.Document = printDocument1;
                // The page setup dialog is not shown; its PageSettings are copied into the
                // document, and the page size below is read from them.
                printDocument1.DefaultPageSettings = pageSetupDialog1.PageSettings;
                left = 40;
                top = 40;
                spec_top = 60;
                pageWidth = printDocument1.DefaultPageSettings.Bounds.Width;
                pageHeight = printDocument1.DefaultPageSettings.Bounds.Height;
                curNo = beginNumber;
                // Rounds the label count up to whole pages of ten. For 1-25: 25/10 + 0.499 =
                // 2.999, which rounds to 3. For 1-20: 2.0 + 0.499 = 2.499, which rounds to 2.
                pageCount = (int)Math.Round((endNumber - beginNumber + 1) / 10d + 0.499, 0);
                printDocument1.PrintPage += new PrintPageEventHandler(this.m_PrintDocument_PrintPage);
                this.printDocument1.DocumentName = headTitleTb.Text;
                printPreview2.MouseWheel += new MouseEventHandler(this.PrintMouseEventHandler); //增加鼠标滚轮事件处理函数
                // The result is checked only after the document and handlers are set up, so a
                // cancel just skips the preview.
                if (r != DialogResult.OK)
                    return;
                printPreview2.Document = printDocument1;
                printPreview2.WindowState = FormWindowState.Maximized;
                printPreview2.PrintPreviewControl.Zoom = 1d;
                printPreview2.ShowDialog();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message + "\r\n打印失败，请检查输入。");
            }

        }


        //每页打印两列五行共十个标签，页底打印页码。
        private void m_PrintDocument_PrintPage(object sender, System.Drawing.Printing.PrintPageEventArgs e)
        {
            Font font = new Font("宋体", 12, FontStyle.Regular);
            Font headFont = new Font("宋体", 12, FontStyle.Regular);
            Font numFont = new Font("Verdana", 36, FontStyle.Bold);
            Font titleFont = new Font("宋体", 10.5f, FontStyle.Regular);

            // Stops after ten labels or once endNumber has been drawn, whichever comes first, so
            // the last page may be partly filled.
            for (int j = 0; j < 10 && curNo < endNumber + 1; j++)
            {
                // Lays out 2 columns by 5 rows. For example, j = 3 gives row 1 and col 1, so the
                // label starts at x = 40 + 400 = 440 and y = 40 + 220 = 260.
                int row = j / 2;
                int col = j % 2;
                int distance = left + 400 * col; //标签左起点
                int y = top + 220 * row; //标签上起点
                string number = string.Format("{0}", curNo);
                e.Graphics.DrawRectangle(pecil_f, distance, y, 330, 170);
                e.Graphics.DrawImage(this.imgLogo, distance, y, 80, 45);
                // The project name is measured so that its underline and the heading text drawn
                // after it start exactly where the name ends.
                var size = e.Graphics.MeasureString(Title_f, font);
                var width = (int)size.Width;
                e.Graphics.DrawString(Title_f, font, brush_f, distance + 90, y + 9);
                e.Graphics.DrawLine(pecil_f, distance + 90, y + 27, distance + 90 + width, y + 27);
                e.Graphics.DrawString(Title_h, headFont, brush_f, distance + 90 + width, y + 10);
                e.Graphics.DrawString(number, numFont, brush_f, distance + 25, y + 40); //编号
                e.Graphics.DrawString("附件编码：", titleFont, brush_f, distance + 170, y + 35);
                e.Graphics.DrawString("项目名称：", titleFont, brush_f, distance + 170, y + 55);
                e.Graphics.DrawString("申请类型：", titleFont, brush_f, distance + 170, y + 75);
                e.Graphics.DrawString("此表一式两份,一份交集团财务部一份内审部。", titleFont, brush_f, distance + 170, y + 95);
                // For example, prefix "A" and number 7 produce the barcode text "A7".
                bar.DrawCode39(e.Graphics, (barCode + number), distance + 45, y + 115, 30); //条码
                curNo++;
            }

            // pageNo is incremented before the footer is drawn, so the footer prints pageNo - 1,
            // the page just drawn.
            pageNo++;
            e.Graphics.DrawString("第 " + (pageNo - 1) + " 页 / 共 " + pageCount + " 页", font, brush_f, e.PageBounds.Width / 2 + 180, pageHeight - spec_top + 5);
            // Resetting curNo and pageNo when the run ends lets a second pass, such as printing
            // from the preview after it has been rendered, start again at beginNumber and page 1.
            if (curNo >= endNumber + 1)
            {
                curNo = beginNumber;
                pageNo = 1;
                e.HasMorePages = false;
            }
            else
            {
                e.HasMorePages = true;
            }
        }


        private void BarcodeCardForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            //记录设置
            TableSetup.Yctm_xmmc = projNameTb.Text;
            TableSetup.Yctm_btmc = headTitleTb.Text;
            TableSetup.Yctm_bhqz = footTitleTb.Text;
            TableSetup.Yctm_qzbh = barcodeTb.Text;
            // Writes the static TableSetup settings to Yctm_xmmc.xml under the dqszPath folder.
            TableSetup.XmlSerialize(Publics.EssInfo.dqszPath + @"\Yctm_xmmc.xml");
        }

        #region//按鼠标滚轮放大缩小控件----------------------------------
        //按鼠标滚轮时放大缩小预览页面
        private void PrintMouseEventHandler(Object sender, MouseEventArgs e)
        {
            // A positive delta (wheel up) adds 0.1 until the zoom reaches 2. A negative delta
            // subtracts 0.1 only while the zoom is above 0.3. Anything else returns without
            // touching the preview.
            int num = e.Delta;
            if (num > 0)
            {
                if (zoomValue >= 2f)
                    return;
                zoomValue = zoomValue + 0.1f;
            }
            else if (num < 0 && zoomValue > 0.3)
            {
                zoomValue = zoomValue - 0.1f;
            }
            else
            {
                return;
            }
            // zoomValue starts at 1, the same zoom the preview is opened with, so the first wheel
            // step moves from the actual starting size.
            printPreview2.PrintPreviewControl.Zoom = zoomValue;//控制显示界面大小
        }
        #endregion

        /// <summary>
        /// Disposes the designer component container, if any, before the base form cleanup.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BarcodeCardForm));
            this.saveBt = new System.Windows.Forms.Button();
            this.picLogo = new System.Windows.Forms.PictureBox();
            this.headTitleTb = new System.Windows.Forms.TextBox();
            this.l3 = new System.Windows.Forms.Label();
            this.projNameTb = new System.Windows.Forms.TextBox();
            this.logoPathLb = new System.Windows.Forms.Label();
            this.footTitleTb = new System.Windows.Forms.TextBox();
            this.barcodeTb = new System.Windows.Forms.TextBox();
            this.l2 = new System.Windows.Forms.Label();
            this.l1 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.picLogo)).BeginInit();
            this.SuspendLayout();
            // 
            // saveBt
            // 
            this.saveBt.Location = new System.Drawing.Point(126, 25);
            this.saveBt.Name = "saveBt";
            this.saveBt.Size = new System.Drawing.Size(90, 26);
            this.saveBt.TabIndex = 0;
            this.saveBt.Text = "保存并打印";
            this.saveBt.UseVisualStyleBackColor = true;
            this.saveBt.Click += new System.EventHandler(this.printBt_Click);
            // 
            // picLogo
            // 
            this.picLogo.BackColor = System.Drawing.Color.Transparent;
            this.picLogo.Location = new System.Drawing.Point(29, 14);
            this.picLogo.Name = "picLogo";
            this.picLogo.Size = new System.Drawing.Size(80, 45);
            this.picLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picLogo.TabIndex = 1;
            this.picLogo.TabStop = false;
            this.picLogo.Click += new System.EventHandler(this.logoPath_Click);
            // 
            // headTitleTb
            // 
            this.headTitleTb.Location = new System.Drawing.Point(93, 69);
            this.headTitleTb.Name = "headTitleTb";
            this.headTitleTb.Size = new System.Drawing.Size(116, 21);
            this.headTitleTb.TabIndex = 3;
            this.headTitleTb.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // l3
            // 
            this.l3.AutoSize = true;
            this.l3.Location = new System.Drawing.Point(34, 153);
            this.l3.Name = "l3";
            this.l3.Size = new System.Drawing.Size(53, 12);
            this.l3.TabIndex = 8;
            this.l3.Text = "共 匹，从";
            // 
            // projNameTb
            // 
            this.projNameTb.Location = new System.Drawing.Point(93, 96);
            this.projNameTb.Name = "projNameTb";
            this.projNameTb.Size = new System.Drawing.Size(116, 21);
            this.projNameTb.TabIndex = 5;
            this.projNameTb.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // logoPathLb
            // 
            this.logoPathLb.AutoSize = true;
            this.logoPathLb.Location = new System.Drawing.Point(34, 99);
            this.logoPathLb.Name = "logoPathLb";
            this.logoPathLb.Size = new System.Drawing.Size(53, 12);
            this.logoPathLb.TabIndex = 4;
            this.logoPathLb.Text = "项目名称";
            // 
            // footTitleTb
            // 
            this.footTitleTb.Location = new System.Drawing.Point(93, 123);
            this.footTitleTb.Name = "footTitleTb";
            this.footTitleTb.Size = new System.Drawing.Size(116, 21);
            this.footTitleTb.TabIndex = 7;
            this.footTitleTb.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // barcodeTb
            // 
            this.barcodeTb.Location = new System.Drawing.Point(93, 150);
            this.barcodeTb.Name = "barcodeTb";
            this.barcodeTb.Size = new System.Drawing.Size(116, 21);
            this.barcodeTb.TabIndex = 9;
            this.barcodeTb.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // l2
            // 
            this.l2.AutoSize = true;
            this.l2.Location = new System.Drawing.Point(34, 126);
            this.l2.Name = "l2";
            this.l2.Size = new System.Drawing.Size(53, 12);
            this.l2.TabIndex = 6;
            this.l2.Text = "申请类型";
            // 
            // l1
            // 
            this.l1.AutoSize = true;
            this.l1.Location = new System.Drawing.Point(34, 72);
            this.l1.Name = "l1";
            this.l1.Size = new System.Drawing.Size(53, 12);
            this.l1.TabIndex = 2;
            this.l1.Text = "单位名称";
            // 
            // BarcodeCardForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(248, 193);
            this.Controls.Add(this.barcodeTb);
            this.Controls.Add(this.l3);
            this.Controls.Add(this.footTitleTb);
            this.Controls.Add(this.l2);
            this.Controls.Add(this.projNameTb);
            this.Controls.Add(this.logoPathLb);
            this.Controls.Add(this.headTitleTb);
            this.Controls.Add(this.l1);
            this.Controls.Add(this.picLogo);
            this.Controls.Add(this.saveBt);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "BarcodeCardForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "编码凭条打印机";
            this.TopMost = true;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.BarcodeCardForm_FormClosing);
            this.Load += new System.EventHandler(this.BarcodeCardForm_Load);
            ((System.ComponentModel.ISupportInitialize)(this.picLogo)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
