/*
 * Edits a cross-section profile in a dialog, where a SnowDraw canvas holds one ProFileNet grid
 * plus BELine segments and dimensions drawn through registered commands. Load registers the
 * commands and either starts a blank grid or, when ReLoad ran first and set saveUrl, shows the
 * loaded profile. Saving writes a header, the grid, the BELine data and a thumbnail into a .MPro
 * file, either overwriting the reopened file or creating a new numbered one under the startup
 * folder. GetProFiles and GetProFile read those files back as ProModel objects, and toolbar
 * buttons and keyboard shortcuts route to the same handlers.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using Snow;
using System.Xml.Linq;
using System.Data.OleDb;
using System.IO.Compression;
using ICSharpCode.SharpZipLib.Zip;
using System.Web;

namespace Template
{
    /// <summary>
    /// 剖面编辑类
    /// </summary>
    public class Profile : Form
    {
        private ToolStrip toolStrip1;
        private ToolStripButton toolStripButton1;
        private ToolStripButton toolStripButton2;
        private SnowDraw snowDraw1;
        private ToolStripButton toolStripButton3;
        private ToolStripButton toolStripButton4;
        private ToolStripSeparator toolStripSeparator1;
        private ToolStripLabel toolStripLabel1;
        private ToolStripTextBox TxtNum;
        private ToolStripButton Btn_Return;
        private ToolStripButton toolStripButton5;
        private ToolStripSeparator toolStripSeparator2;


        /// <summary>
        /// 初始化剖面绘制类情况
        /// </summary>
        void until()
        {
            InitializeComponent();
            // ProDraw is the canvas every handler draws on; it is created after
            // InitializeComponent and docked to fill the form.
            ProDraw = new SnowDraw();
            Controls.Add(ProDraw);
            ProDraw.Dock = DockStyle.Fill;
        }

        /// <summary>
        /// 开始添加一个新的对象用于绘制
        /// </summary>
        /// <param name="Net"></param>
        void addNew(ProFileNet Net = null,BELine bl = null)
        {
            //先清空图界面的数据
            ProDraw.RemoveAll(F => F != null);


            // With no grid passed, a default ProFileNet is made; the stairs command passes one
            // built from its arrays.
            if (Net != null)
                FileNet = Net;
            else
                FileNet = new ProFileNet();

            ProDraw.AddEntity(FileNet);
            if(bl!=null)
                 ProDraw.AddEntity(bl);

            // This is the same Created, Commit, Draw sequence that ReLoad uses, so the new
            // entities are committed and rendered before ShowAll.
            ProDraw.Created(null);
            ProDraw.Commit();
            ProDraw.Draw();
            ProDraw.ShowAll();
        }

        private ToolStripButton toolStripButton6;
        private ToolStripSeparator toolStripSeparator3;
        private ToolStripButton toolStripButton7;
        private ToolStripLabel Btn_Shortcut;
        //图层绘制类
        SnowDraw ProDraw = null;

        //剖面类
        ProFileNet FileNet = null;

        //保存路径
        string saveUrl = null;

        //剖面绘制之后进行的操作
        Action Function = null;

        private System.ComponentModel.IContainer components = null;

        public Profile()
        {
            until();
        }

        public Profile(Action fun)
        {
            Function = fun;

            until();

        }

        //在窗体加载之后将绘制控件加载到窗体上并开启响应事件
        private void Profile_Load(object sender, EventArgs e)
        {
            //这里注册了两个事件
            SnowDraw.RegisterCommand("MB_ProFile_Fun", BELine.__DrawBELine);
            // Both names must match the strings passed to ProDraw.Command by the draw and delete
            // handlers.
            SnowDraw.RegisterCommand("DELFIIE", __DeleteEntity);
            //注册一个绘制响应
            ProDraw.StartDraw += startDraw;

            //开始进行绘制  添加一个 默认剖面对象 在原点处
            if (saveUrl == null)
                addNew();
            else
                ProDraw.ShowAll();
            GetProFiles();
        }

        void Clear()
        {
            // Drops every reference. It is called only on the overwrite-save path right before
            // Close, because any later handler would hit a null ProDraw or FileNet.
            ProDraw = null;

            FileNet = null;

            saveUrl = null;

            Function = null;

        }

        //这个函数是相关联的
        public void ReLoad(ProModel model, Action Fun)
        {
            // Must run before the form is shown: it sets saveUrl, which makes Profile_Load skip
            // the blank grid. It adds to whatever the canvas already holds without clearing it.
            Function = Fun;
            FileNet = model.WangGe;
            ProDraw.AddEntityS(model.BLs.Select<BELine, Entity>(F => F).ToList());
            Text = Text + "--" + model.FileName;
            // From now on, saving overwrites this path instead of creating a new file.
            saveUrl = model.FileUrl;
            ProDraw.AddEntity(FileNet);
            TxtNum.Text = model.WangGe.count + "";
            ProDraw.Created(null);
            ProDraw.Commit();
            ProDraw.Draw();
        }

        /// <summary>
        /// 开始进入绘制过程中的处理方式
        /// </summary>
        /// <param name="ge"></param>
        void startDraw(Geometry ge)
        {
            // Raised when the canvas starts drawing; the grid is redrawn through the shared
            // FileNet each time, so FileNet must be set before the first draw.
            FileNet.Drawing(ge, true);
        }

        //重新开始绘制一个剖面图形
        private void toolStripButton2_Click(object sender, EventArgs e)
        {
            ProDraw.Command("MB_ProFile_Fun");
        }



        //删除某个图形对象
        private void toolStripButton3_Click(object sender, EventArgs e)
        {
            ProDraw.Command("DELFIIE");
        }

        //清空一个剖面图并进行绘制剖面图形
        private void toolStripButton4_Click(object sender, EventArgs e)
        {
            addNew();
        }

        //保存文件操作
        private void toolStripButton1_Click(object sender, EventArgs e)
        {
            //清除选择集
            ProDraw.ClearSeleEntityS();
            ProDraw.Created(null);
            ProDraw.Show();
            ProDraw.ShowAll();
            int num;
            // A blank or non-numeric count is stored as 0.
            FileNet.count = Int32.TryParse(TxtNum.Text.Trim(), out num) ? num : 0;
            if (saveUrl != null)
            {
                // On the overwrite path, Function is called without a null check, so ReLoad needs
                // a non-null callback; the form is cleared and closed afterwards.
                SaveFile(saveUrl, true);
                Function();
                Clear();
                Close();
            }
            else
            {
                // A larger preview, 117 pixels drawn in a 120 pixel image, is made only for the
                // name dialog; passing null writes nothing to a file.
                proName name = new proName(getImage(null, 117, 120));
                DialogResult dr = name.ShowDialog();
                if (dr == DialogResult.OK)
                {
                    if (string.IsNullOrEmpty(name.Txt.Trim()))
                    {
                        MessageBox.Show("保存失败!文件名不能为空!");
                        return;
                    }
                    // A new file is made from the trimmed name, and addNew then resets the canvas
                    // for the next profile.
                    SaveFile(name.Txt.Trim());
                    if (Function != null)
                        Function();
                    addNew();
                }
                name.Dispose();
            }

        }

        void __DeleteEntity(object dc)
        {
            Editor e = (Editor)dc;
            Entity[] sele = e.PresentSele();
            if (sele != null)
            {
                // With a selection present, only the BELine and DbAlignedDim entities in it are
                // removed, bracketed by StartRecord and EndRecord.
                e.StartRecord();
                foreach (Entity f in sele)
                    if (f is BELine || f is DbAlignedDim)
                        e.Remove(f);
                e.EndRecord();
            }
            else
            {
                // Without a selection the user is prompted, and only BELine entities can be
                // picked.
                PromptEntitySResult rel = e.SelectEntityS("选择对象", F => F is BELine);
                if (rel.Status == PromptStatus.OK)
                {
                    e.StartRecord();
                    e.Remove(rel.Value);
                    e.EndRecord();
                }
            }
            e.ClearSeleEntityS();
            e.Commit();
            e.Draw();
        }

        //保存文件的时候还会导出剖面截图的图像来
        void SaveFile(string Name, bool isSave = false)
        {
            // The file layout is a header string, an Int16 0, the grid data, then the BELine block
            // and thumbnail that getImage appends. GetProFile skips the first two before reading,
            // so this order must stay in step with it.
            SnowFile file = new SnowFile();
            file.WriteString("TemplateProFile");
            file.WriteInt16(0);
            FileNet.WriteFiele(file);

            Bitmap bmp = getImage(file);
            string fileName = Name;
            // When overwriting, Name is the full saved path and is used as is.
            if (isSave)
            {
                if (bmp == null)
                {
                    MessageBox.Show("保存失败!未绘制对象!");
                    return;
                }
            }
            else
            {
                // A null image means there are no BELine entities; a new file is then not created.
                // An overwrite of an existing file makes the same check above.
                if (bmp == null)
                {
                    MessageBox.Show("保存失败!未绘制对象!");
                    return;
                }
                string path = Application.StartupPath + "/剖面图形/";
                if (!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }

                // Picks the first free name: if A.MPro and A_0.MPro exist, the file becomes
                // A_1.MPro.
                fileName = path + Name + ".MPro";
                int i = 0;
                while (File.Exists(fileName))
                {
                    fileName = path + Name + "_" + i + ".MPro";
                    i++;
                }
            }
            file.SaveFile(fileName);
            file.Close();
        }

        /// <summary>
        /// 获取剖面模型文件集合
        /// </summary>
        /// <returns></returns>
        public static List<ProModel> GetProFiles()
        {
            // Returns null when the folder is missing. Otherwise every file in it is read, newest
            // write time first, whatever its extension.
            string path = Application.StartupPath + "\\剖面图形\\";
            if (!Directory.Exists(path))
                return null;
            DirectoryInfo info = new DirectoryInfo(path);
            List<ProModel> list = new List<ProModel>();
            foreach (var f in info.GetFiles().OrderByDescending(F => F.LastWriteTime).ToList())
            {
                list.Add(GetProFile(f));
            }
            return list;
        }


        public static void Loadstep()
        {
            // Returns early when EHelp.Data3 is below 5 or when GetEntity.LoadStep returns true.
            // Only otherwise is the file at the startup path plus _3DModel.ss() deleted.
            if (EHelp.Data3 < 5)
                return;
            EStep.LoadStep();
            if (GetEntity.LoadStep())
                return;
            File.Delete(Application.StartupPath + _3DModel.ss());
        }


        
        
        Bitmap getImage(SnowFile file = null, int size = 33,int Wsize=40)
        {
            // Only BELine entities shape the thumbnail; with none, the method returns null, which
            // SaveFile reports as nothing drawn.
            List<BELine> list = this.ProDraw.Where(f => f is BELine).Select(F => (BELine)F).ToList();
            if (list == null || list.Count == 0)
                return null;
            
            //根据这个线段集合  确定要截图的一块区域  
            var box3d = list[0].Bound;
            for (int j = 1; j < list.Count; j++)
            {
                box3d.Merge(list[j].Bound);
            }
            //基本高度和宽度
            double W = box3d.X2 - box3d.X1;
            double H = box3d.Y2 - box3d.Y1;

            // Pads the shorter side by half the difference so the drawing is centred in the
            // square; for W = 200 and H = 100 this gives dy = -50 and dx = 0.
            double dx = 0;
            double dy = 0;
            if (W > H)
            {
                dy -= (W - H) * 0.5;
            }
            else if (W < H)
            {
                dx += (H - W) * 0.5;
            }


            ///这里是绘制成右下角的剖面区域
            Bitmap bmp = new Bitmap(size, size);
            Graphics graphics = Graphics.FromImage(bmp);
            graphics.Clear(Color.FromArgb(255, 255, 255));
            // The scale maps the longer side onto size - 1 pixels; with size 33 and W = 200 that
            // is 0.16.
            var sale = (size - 1) / Math.Max(W, H);
            for (int j = 0; j < list.Count; j++)
            {
                list[j].DrawGraphics(graphics, new Vector2d(-dx, H - dy), (float)sale);
            }
            graphics.Dispose();

            //在专门的位置处设置为右下角的图片
            Bitmap bmp1 = new Bitmap(Wsize, Wsize);
            Graphics graphics1 = Graphics.FromImage(bmp1);
            graphics1.Clear(Color.FromArgb(255, 255, 255));
            // The square is placed at (3, 3) on the Wsize canvas. The defaults 33 and 40 leave 3
            // pixels left and top and 4 right and bottom, while 117 in 120 leaves none right and
            // bottom.
            graphics1.DrawImage(bmp, 3, 3);
            bmp.Dispose();

            //有没有新建相关文件的位置
            #region 11.26
            if (file != null)
            {
                // Written only when a file is passed: a -1 marker for several lines or the single
                // line's GetH, then the line count, each line's data, and finally the BMP byte
                // length and bytes.
                list.ForEach(F => F.SetParal());
                if (list.Count > 1)
                    file.WriteDouble(-1);
                else
                    file.WriteDouble(list[0].GetH());
                file.WriteInt32(list.Count);
                list.ForEach(F => F.WriteFile(file));
                using (MemoryStream stream = new MemoryStream())
                {
                    bmp1.Save(stream, System.Drawing.Imaging.ImageFormat.Bmp);
                    byte[] data = stream.ToArray();
                    file.WriteInt32(data.Length);
                    file.Write(data);
                }
            }
            #endregion


            return bmp1;
        }

        public static ProModel GetProFile(FileInfo furl)

        {
            var file = SnowFile.OpenFile(furl.FullName);
            // Rewinds and skips the header string and Int16 written by SaveFile before
            // ProModel.ReadFile parses the rest.
            file.Position = 0;
            file.ReadString();
            file.ReadInt16();
            var model = ProModel.ReadFile(file);
            // Replace removes every ".MPro" in the name. FileUrl becomes saveUrl when the model is
            // passed to ReLoad.
            model.FileName = furl.Name.Replace(".MPro", "");
            model.FileUrl = furl.FullName;
            return model;
        }
                        
        /// <summary>
        /// 封边个数输入框失去焦点时校验输入
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
       private void TxtNum_Leave(object sender, EventArgs e)
        {
            TxtNum.Text = TxtNum.Text.Trim();
            // Any trimmed text that is not exactly one character becomes "0", so "12" turns into
            // "0". A single non-digit survives here and is stored as 0 by TryParse at save.
            if (TxtNum.Text.Length != 1)
                TxtNum.Text = "0";
        }


        private void toolStripButton6_Click(object sender, EventArgs e)
        {
            // Reached from the 撤销 button (Btn_Return) and Ctrl+Z; the toolStripButton6 control
            // itself is wired to toolStripButton6_Click_1.
            ProDraw.PushRecord();
        }

        private void toolStripButton5_Click(object sender, EventArgs e)
        {
            // Reached from the 重做 button and Ctrl+Y.
            ProDraw.PopRecord();
        }


        /// <summary>
        /// 剖面绘制时开启对应的标注功能
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        //绘制标注类
        private void toolStripButton6_Click_1(object sender, EventArgs e)
        {
            ProDraw.setTool(new AlignedDimTooL());
        }

        /// <summary>
        /// 绘制楼梯
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void toolStripButton7_Click(object sender, EventArgs e)
        {
            //打开楼梯界面
            Stairs ss = new Stairs();
            DialogResult dr = ss.ShowDialog();
            if (dr == DialogResult.OK)
            {
                // Nothing is added if the dialog leaves either coordinate array null.
                if (ss.XArr == null || ss.YArr == null)
                    return;
                //根据楼梯的高程高度和剖面绘制区域进行楼梯的添加;
                
                BELine bl = BELine.CreateBELine(ss.XArr, ss.YArr, ss.BanHou);
                //还要创建一个剖面区域  根据高度进行确定
                ProFileNet net = new ProFileNet(ss.XArr, ss.YArr);
                // The new grid's base point is bl[1] raised in Y by the stair height GaoDu.
                net.basePt = bl[1];
                net.basePt.Y += ss.GaoDu;

                // Replaces everything on the canvas with the stair grid and line.
                addNew(net, bl);
            }
            ss.Dispose();
        }

        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            // These are the Win32 key-down and system key-down message ids; other messages skip
            // the switch.
            const int WM_KEYDOWN = 0x0100;

            const int WM_SYSKEYDOWN = 0x0104;

            if (msg.Msg == WM_KEYDOWN || msg.Msg == WM_SYSKEYDOWN)
            {
                switch (keyData)
                {
                    case Keys.Control | Keys.A:
                        toolStripButton4_Click(null, null);
                        break;
                    case Keys.Control | Keys.Z:
                        toolStripButton6_Click(null, null);
                        break;
                    case Keys.Control | Keys.Y:
                        toolStripButton5_Click(null, null);
                        break;
                    case Keys.Control | Keys.D:
                        toolStripButton2_Click(null, null);
                        break;
                    case Keys.Control | Keys.S:
                        toolStripButton1_Click(null, null);
                        break;
                    case Keys.Control | Keys.B:
                        toolStripButton6_Click_1(null, null);
                        break;
                    case Keys.Control | Keys.X:
                    case Keys.Delete:
                    // Keys.Decimal, the keypad decimal key, also deletes.
                    case Keys.Decimal:
                        toolStripButton3_Click(null, null);
                        break;
                    case Keys.Control | Keys.T:
                        toolStripButton7_Click(null, null);
                        break;
                }
            }
            // Always returns false, so each key still reaches normal processing after its handler
            // runs.
            return false;
        }


        private void Btn_Shortcut_Click(object sender, EventArgs e)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("Ctrl+z\t撤销");
            sb.AppendLine("Ctrl+y\t重做");
            sb.AppendLine("Ctrl+s\t保存");
            sb.AppendLine("Ctrl+d\t绘制");
            sb.AppendLine("Ctrl+a\t清空");
            sb.AppendLine("Ctrl+b\t标注");
            sb.AppendLine("Ctrl+x / Delete\t删除");
            sb.AppendLine("Ctrl+t \t楼梯");
            MessageBox.Show(sb.ToString(), "提示");
        }

        /// <summary>
        /// 获取对象信息
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void toolStripButton8_Click(object sender, EventArgs e)
        {
            // Fetches a canvas from SnowAttribute.Command. This form hides while the user picks
            // DbText entities or ones whose type is named DbTextLBH, and shows again only on OK.
            SnowDraw d = (SnowDraw)SnowAttribute.Command("GetSnowDraw", null);
            if (d == null)
                return;
            Hide();
            d.Awaken();
            PromptEntitySResult rel = d.UGetEntityS("拾取集中标注", t => t is DbText||t.GetType().Name=="DbTextLBH");
            if (rel.Status == PromptStatus.OK)
            {
                d.ClearSeleEntityS();
                Show();
            }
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
        /// Designer layout; each toolbar item's Click wiring is set here, which is where button
        /// names map to their handlers.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Profile));
            this.toolStrip1 = new ToolStrip();
            this.Btn_Shortcut = new ToolStripLabel();
            this.Btn_Return = new ToolStripButton();
            this.toolStripButton5 = new ToolStripButton();
            this.toolStripButton1 = new ToolStripButton();
            this.toolStripSeparator2 = new ToolStripSeparator();
            this.toolStripButton2 = new ToolStripButton();
            this.toolStripButton4 = new ToolStripButton();
            this.toolStripButton6 = new ToolStripButton();
            this.toolStripButton3 = new ToolStripButton();
            this.toolStripSeparator1 = new ToolStripSeparator();
            this.toolStripLabel1 = new ToolStripLabel();
            this.TxtNum = new ToolStripTextBox();
            this.toolStripSeparator3 = new ToolStripSeparator();
            this.toolStripButton7 = new ToolStripButton();
            this.snowDraw1 = new SnowDraw();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // toolStrip1
            // 
            this.toolStrip1.Items.AddRange(new ToolStripItem[] {
            this.Btn_Shortcut,
            this.Btn_Return,
            this.toolStripButton5,
            this.toolStripButton1,
            this.toolStripSeparator2,
            this.toolStripButton2,
            this.toolStripButton4,
            this.toolStripButton6,
            this.toolStripButton3,
            this.toolStripSeparator1,
            this.toolStripLabel1,
            this.TxtNum,
            this.toolStripSeparator3,
            this.toolStripButton7});
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(921, 25);
            this.toolStrip1.TabIndex = 0;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // Btn_Shortcut
            // 
            this.Btn_Shortcut.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.Btn_Shortcut.Name = "Btn_Shortcut";
            this.Btn_Shortcut.Size = new System.Drawing.Size(44, 22);
            this.Btn_Shortcut.Text = "快捷键";
            this.Btn_Shortcut.Click += new EventHandler(this.Btn_Shortcut_Click);
            // 
            // Btn_Return
            // 
            this.Btn_Return.Image = ((System.Drawing.Image)(resources.GetObject("Btn_Return.Image")));
            this.Btn_Return.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.Btn_Return.Name = "Btn_Return";
            this.Btn_Return.Size = new System.Drawing.Size(52, 22);
            this.Btn_Return.Text = "撤销";
            this.Btn_Return.Click += new EventHandler(this.toolStripButton6_Click);
            // 
            // toolStripButton5
            // 
            this.toolStripButton5.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton5.Image")));
            this.toolStripButton5.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton5.Name = "toolStripButton5";
            this.toolStripButton5.Size = new System.Drawing.Size(52, 22);
            this.toolStripButton5.Text = "重做";
            this.toolStripButton5.Click += new EventHandler(this.toolStripButton5_Click);
            // 
            // toolStripButton1
            // 
            this.toolStripButton1.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton1.Image")));
            this.toolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton1.Name = "toolStripButton1";
            this.toolStripButton1.Size = new System.Drawing.Size(52, 22);
            this.toolStripButton1.Text = "保存";
            this.toolStripButton1.Click += new EventHandler(this.toolStripButton1_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(6, 25);
            // 
            // toolStripButton2
            // 
            this.toolStripButton2.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton2.Image")));
            this.toolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton2.Name = "toolStripButton2";
            this.toolStripButton2.Size = new System.Drawing.Size(52, 22);
            this.toolStripButton2.Text = "绘制";
            this.toolStripButton2.Click += new EventHandler(this.toolStripButton2_Click);
            // 
            // toolStripButton4
            // 
            this.toolStripButton4.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton4.Image")));
            this.toolStripButton4.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton4.Name = "toolStripButton4";
            this.toolStripButton4.Size = new System.Drawing.Size(52, 22);
            this.toolStripButton4.Text = "清空";
            this.toolStripButton4.Click += new EventHandler(this.toolStripButton4_Click);
            // 
            // toolStripButton6
            // 
            this.toolStripButton6.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton6.Image")));
            this.toolStripButton6.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton6.Name = "toolStripButton6";
            this.toolStripButton6.Size = new System.Drawing.Size(52, 22);
            this.toolStripButton6.Text = "标注";
            this.toolStripButton6.ToolTipText = "尺寸标注";
            this.toolStripButton6.Click += new EventHandler(this.toolStripButton6_Click_1);
            // 
            // toolStripButton3
            // 
            this.toolStripButton3.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton3.Image")));
            this.toolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton3.Name = "toolStripButton3";
            this.toolStripButton3.Size = new System.Drawing.Size(52, 22);
            this.toolStripButton3.Text = "删除";
            this.toolStripButton3.Click += new EventHandler(this.toolStripButton3_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // toolStripLabel1
            // 
            this.toolStripLabel1.Name = "toolStripLabel1";
            this.toolStripLabel1.Size = new System.Drawing.Size(56, 22);
            this.toolStripLabel1.Text = "封边个数";
            // 
            // TxtNum
            // 
            this.TxtNum.Name = "TxtNum";
            this.TxtNum.Size = new System.Drawing.Size(30, 25);
            this.TxtNum.Text = "0";
            this.TxtNum.TextBoxTextAlign = HorizontalAlignment.Center;
            this.TxtNum.Leave += new EventHandler(this.TxtNum_Leave);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(6, 25);
            // 
            // toolStripButton7
            // 
            this.toolStripButton7.DisplayStyle = ToolStripItemDisplayStyle.Text;
            this.toolStripButton7.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton7.Image")));
            this.toolStripButton7.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton7.Name = "toolStripButton7";
            this.toolStripButton7.Size = new System.Drawing.Size(36, 22);
            this.toolStripButton7.Text = "楼梯";
            this.toolStripButton7.Click += new EventHandler(this.toolStripButton7_Click);
            // 
            // snowDraw1
            // 
            this.snowDraw1.Dock = DockStyle.Fill;
            this.snowDraw1.Location = new System.Drawing.Point(0, 0);
            this.snowDraw1.Name = "snowDraw1";
            this.snowDraw1.Size = new System.Drawing.Size(695, 655);
            this.snowDraw1.TabIndex = 0;
            // 
            // Profile
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(921, 638);
            this.Controls.Add(this.toolStrip1);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "Profile";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "剖面编辑";
            this.TopMost = true;
            this.Load += new EventHandler(this.Profile_Load);
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
