/*
 * Tallies formwork area, concrete volume and projected area per building component in an editable
 * grid, and saves each project as a serialized table. On load it restores settings from a
 * serialized setup file, builds the eleven grid columns and reopens the last project if its file
 * still exists. The Save button's Enabled flag serves as the unsaved-changes marker: edits set it,
 * a successful save or load clears it, and closing, the autosave timer and Save all read it. CAD
 * pick actions go through the shared exporter, which adds rows to the grid, and then save at once.
 * Export rounds the result columns, sums two of them and writes an Excel calculation sheet.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using Publics;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using WControl;

namespace LANMEREX
{
    public partial class LANMEREXForm : Form
    {
        private System.ComponentModel.IContainer components = null;
        private WControl.TooLBoxs toolBox;
        private WControl.TooLBoxButton buttonRedo;
        private WControl.TooLBoxButton buttonUndo;
        private WControl.TooLBoxButton buttonOpen;
        private WControl.TooLBoxButton buttonSaveAs;
        private WControl.TooLBoxButton button它们;
        private WControl.TooLBoxButton buttonNew;
        private WControl.TooLBoxButton buttonQuantity;
        private WControl.TooLBoxButton buttonHole;
        private WControl.TooLBoxButton buttonStairs;
        private WControl.TooLBoxButton buttonFloor;
        private WControl.TooLBoxButton buttonBeam;
        private WControl.TooLBoxButton buttonWallPillar;
        private WControl.TooLBoxButton buttonRectanglePillar;
        private WControl.TooLBoxButton buttonDataAdjust;
        private WControl.TooLBoxButton buttonMeasuringLength;
        private System.Windows.Forms.Label labelColumnSpacing;
        private System.Windows.Forms.Label labelRowSpacing;
        private System.Windows.Forms.Label labelMinColumnWidth;
        private System.Windows.Forms.TextBox textBoxColumnSpacing;
        private System.Windows.Forms.TextBox textBoxRowSpacing;
        private System.Windows.Forms.TextBox textBoxMinColumnWidth;
        private WControl.TooLBoxButton buttonExport;
        private WControl.TooLBoxButton buttonWallPillarOriginal;
        private System.Windows.Forms.Timer timer1;
        private WControl.TooLBoxButton buttonHelp;
        private DataTables.TongYongBiao dataGridView表格;
        /// <summary>
        /// Settings shared by reference with mu_ban and BeamForm. Load assigns it, so it is null
        /// until then.
        /// </summary>
        LANMEREXSetup c_setup;
        /// <summary>
        /// Receives c_setup in Load, before any cell edit can call DataCompute.
        /// </summary>
        CadQuantityExporter mu_ban = new CadQuantityExporter();
        private System.Windows.Forms.ToolTip toolTip1 = new System.Windows.Forms.ToolTip();

        /// <summary>
        /// On displays whose scale factor xtxsbl exceeds 1, each of the four tool-box frames is
        /// widened. Its base width times the factor goes through the grid's ceiling helper and gets
        /// 20 added, so at factor 1.5 the first frame's 225 becomes 337.5 before that helper.
        /// </summary>
        public LANMEREXForm()
        {
            InitializeComponent();
            if (Publics.EssInfo.xtxsbl > 1f)
            {
                toolBox.框子[0].Width = this.dataGridView表格.ceiling(225f * Publics.EssInfo.xtxsbl, 1) + 20;
                toolBox.框子[1].Width = this.dataGridView表格.ceiling(150f * Publics.EssInfo.xtxsbl, 1) + 20;
                toolBox.框子[2].Width = this.dataGridView表格.ceiling(170f * Publics.EssInfo.xtxsbl, 1) + 20;
                toolBox.框子[3].Width = this.dataGridView表格.ceiling(410f * Publics.EssInfo.xtxsbl, 1) + 20;
            }
            // CellEndEdit recomputes edited rows, and CellValueChanged only marks the data as
            // unsaved.
            dataGridView表格.CellEndEdit += dataGridView表格_CellEndEdit;
            dataGridView表格.CellValueChanged += dataGridView表格_CellValueChanged;
        }

        /// <summary>
        /// The timer starts enabled with 3,600,000 ms (one hour), and Load then replaces that
        /// interval or disables the timer. button它们 is the Save button and is wired to
        /// buttonSave_Click.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LANMEREXForm));
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle4 = new System.Windows.Forms.DataGridViewCellStyle();
            this.toolBox = new WControl.TooLBoxs();
            this.buttonHelp = new WControl.TooLBoxButton();
            this.buttonWallPillarOriginal = new WControl.TooLBoxButton();
            this.buttonExport = new WControl.TooLBoxButton();
            this.textBoxColumnSpacing = new System.Windows.Forms.TextBox();
            this.textBoxRowSpacing = new System.Windows.Forms.TextBox();
            this.textBoxMinColumnWidth = new System.Windows.Forms.TextBox();
            this.labelColumnSpacing = new System.Windows.Forms.Label();
            this.labelRowSpacing = new System.Windows.Forms.Label();
            this.labelMinColumnWidth = new System.Windows.Forms.Label();
            this.buttonDataAdjust = new WControl.TooLBoxButton();
            this.buttonMeasuringLength = new WControl.TooLBoxButton();
            this.buttonHole = new WControl.TooLBoxButton();
            this.buttonStairs = new WControl.TooLBoxButton();
            this.buttonFloor = new WControl.TooLBoxButton();
            this.buttonBeam = new WControl.TooLBoxButton();
            this.buttonWallPillar = new WControl.TooLBoxButton();
            this.buttonRectanglePillar = new WControl.TooLBoxButton();
            this.buttonQuantity = new WControl.TooLBoxButton();
            this.buttonRedo = new WControl.TooLBoxButton();
            this.buttonUndo = new WControl.TooLBoxButton();
            this.buttonOpen = new WControl.TooLBoxButton();
            this.buttonSaveAs = new WControl.TooLBoxButton();
            this.button它们 = new WControl.TooLBoxButton();
            this.buttonNew = new WControl.TooLBoxButton();
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            this.dataGridView表格 = new DataTables.TongYongBiao();
            this.toolBox.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView表格)).BeginInit();
            this.SuspendLayout();
            // 
            // toolBox
            // 
            this.toolBox.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.toolBox.BackColor = System.Drawing.Color.Snow;
            this.toolBox.Controls.Add(this.buttonHelp);
            this.toolBox.Controls.Add(this.buttonWallPillarOriginal);
            this.toolBox.Controls.Add(this.buttonExport);
            this.toolBox.Controls.Add(this.textBoxColumnSpacing);
            this.toolBox.Controls.Add(this.textBoxRowSpacing);
            this.toolBox.Controls.Add(this.textBoxMinColumnWidth);
            this.toolBox.Controls.Add(this.labelColumnSpacing);
            this.toolBox.Controls.Add(this.labelRowSpacing);
            this.toolBox.Controls.Add(this.labelMinColumnWidth);
            this.toolBox.Controls.Add(this.buttonDataAdjust);
            this.toolBox.Controls.Add(this.buttonMeasuringLength);
            this.toolBox.Controls.Add(this.buttonHole);
            this.toolBox.Controls.Add(this.buttonStairs);
            this.toolBox.Controls.Add(this.buttonFloor);
            this.toolBox.Controls.Add(this.buttonBeam);
            this.toolBox.Controls.Add(this.buttonWallPillar);
            this.toolBox.Controls.Add(this.buttonRectanglePillar);
            this.toolBox.Controls.Add(this.buttonQuantity);
            this.toolBox.Controls.Add(this.buttonRedo);
            this.toolBox.Controls.Add(this.buttonUndo);
            this.toolBox.Controls.Add(this.buttonOpen);
            this.toolBox.Controls.Add(this.buttonSaveAs);
            this.toolBox.Controls.Add(this.button它们);
            this.toolBox.Controls.Add(this.buttonNew);
            this.toolBox.Location = new System.Drawing.Point(0, 0);
            this.toolBox.Margin = new System.Windows.Forms.Padding(4);
            this.toolBox.Name = "toolBox";
            this.toolBox.Size = new System.Drawing.Size(1315, 107);
            this.toolBox.TabIndex = 0;
            this.toolBox.框子.Add((WControl.newTooLList)resources.GetObject("toolBox.框子"));
            this.toolBox.框子.Add((WControl.newTooLList)resources.GetObject("toolBox.框子1"));
            this.toolBox.框子.Add((WControl.newTooLList)resources.GetObject("toolBox.框子2"));
            this.toolBox.框子.Add((WControl.newTooLList)resources.GetObject("toolBox.框子3"));
            // 
            // buttonHelp
            // 
            this.buttonHelp.Image = (System.Drawing.Image)resources.GetObject("buttonHelp.Image");
            this.buttonHelp.Location = new System.Drawing.Point(457, 13);
            this.buttonHelp.Margin = new System.Windows.Forms.Padding(4);
            this.buttonHelp.Name = "buttonHelp";
            this.buttonHelp.Size = new System.Drawing.Size(53, 61);
            this.buttonHelp.TabIndex = 32;
            this.buttonHelp.Text = "帮助";
            this.buttonHelp.UseVisualStyleBackColor = true;
            this.buttonHelp.布局 = WControl.布局.上图下文;
            this.buttonHelp.Click += new System.EventHandler(this.buttonHelp_Click);
            // 
            // buttonWallPillarOriginal
            // 
            this.buttonWallPillarOriginal.Location = new System.Drawing.Point(847, 29);
            this.buttonWallPillarOriginal.Margin = new System.Windows.Forms.Padding(4);
            this.buttonWallPillarOriginal.Name = "buttonWallPillarOriginal";
            this.buttonWallPillarOriginal.Size = new System.Drawing.Size(80, 27);
            this.buttonWallPillarOriginal.TabIndex = 31;
            this.buttonWallPillarOriginal.Text = "墙柱(1:1)";
            this.buttonWallPillarOriginal.UseVisualStyleBackColor = true;
            this.buttonWallPillarOriginal.布局 = WControl.布局.上图下文;
            this.buttonWallPillarOriginal.Click += new System.EventHandler(this.buttonWallPillarOriginal_Click);
            // 
            // buttonExport
            // 
            this.buttonExport.Image = (System.Drawing.Image)resources.GetObject("buttonExport.Image");
            this.buttonExport.Location = new System.Drawing.Point(1197, 15);
            this.buttonExport.Margin = new System.Windows.Forms.Padding(4);
            this.buttonExport.Name = "buttonExport";
            this.buttonExport.Size = new System.Drawing.Size(93, 59);
            this.buttonExport.TabIndex = 30;
            this.buttonExport.Text = "导出Excel";
            this.buttonExport.UseVisualStyleBackColor = true;
            this.buttonExport.布局 = WControl.布局.上图下文;
            this.buttonExport.Click += new System.EventHandler(this.buttonExport_Click);
            // 
            // textBoxColumnSpacing
            // 
            this.textBoxColumnSpacing.BackColor = System.Drawing.Color.LightCyan;
            this.textBoxColumnSpacing.Location = new System.Drawing.Point(681, 13);
            this.textBoxColumnSpacing.Margin = new System.Windows.Forms.Padding(4);
            this.textBoxColumnSpacing.Name = "textBoxColumnSpacing";
            this.textBoxColumnSpacing.Size = new System.Drawing.Size(52, 22);
            this.textBoxColumnSpacing.TabIndex = 29;
            this.textBoxColumnSpacing.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.textBoxColumnSpacing.Validating += new System.ComponentModel.CancelEventHandler(this.textBoxColumnSpacing_Validating);
            // 
            // textBoxRowSpacing
            // 
            this.textBoxRowSpacing.BackColor = System.Drawing.Color.LightCyan;
            this.textBoxRowSpacing.Location = new System.Drawing.Point(571, 44);
            this.textBoxRowSpacing.Margin = new System.Windows.Forms.Padding(4);
            this.textBoxRowSpacing.Name = "textBoxRowSpacing";
            this.textBoxRowSpacing.Size = new System.Drawing.Size(52, 22);
            this.textBoxRowSpacing.TabIndex = 28;
            this.textBoxRowSpacing.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.textBoxRowSpacing.Validating += new System.ComponentModel.CancelEventHandler(this.textBoxRowSpacing_Validating);
            // 
            // textBoxMinColumnWidth
            // 
            this.textBoxMinColumnWidth.BackColor = System.Drawing.Color.LightCyan;
            this.textBoxMinColumnWidth.Location = new System.Drawing.Point(571, 13);
            this.textBoxMinColumnWidth.Margin = new System.Windows.Forms.Padding(4);
            this.textBoxMinColumnWidth.Name = "textBoxMinColumnWidth";
            this.textBoxMinColumnWidth.Size = new System.Drawing.Size(52, 22);
            this.textBoxMinColumnWidth.TabIndex = 27;
            this.textBoxMinColumnWidth.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.textBoxMinColumnWidth.Validating += new System.ComponentModel.CancelEventHandler(this.textBoxMinColumnWidth_Validating);
            // 
            // labelColumnSpacing
            // 
            this.labelColumnSpacing.AutoSize = true;
            this.labelColumnSpacing.BackColor = System.Drawing.Color.Transparent;
            this.labelColumnSpacing.ForeColor = System.Drawing.Color.Blue;
            this.labelColumnSpacing.Location = new System.Drawing.Point(636, 17);
            this.labelColumnSpacing.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.labelColumnSpacing.Name = "labelColumnSpacing";
            this.labelColumnSpacing.Size = new System.Drawing.Size(36, 17);
            this.labelColumnSpacing.TabIndex = 26;
            this.labelColumnSpacing.Text = "列距";
            this.labelColumnSpacing.Click += new System.EventHandler(this.labelColumnSpacing_Click);
            // 
            // labelRowSpacing
            // 
            this.labelRowSpacing.AutoSize = true;
            this.labelRowSpacing.BackColor = System.Drawing.Color.Transparent;
            this.labelRowSpacing.Location = new System.Drawing.Point(528, 52);
            this.labelRowSpacing.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.labelRowSpacing.Name = "labelRowSpacing";
            this.labelRowSpacing.Size = new System.Drawing.Size(36, 17);
            this.labelRowSpacing.TabIndex = 25;
            this.labelRowSpacing.Text = "行距";
            // 
            // labelMinColumnWidth
            // 
            this.labelMinColumnWidth.AutoSize = true;
            this.labelMinColumnWidth.BackColor = System.Drawing.Color.Transparent;
            this.labelMinColumnWidth.Location = new System.Drawing.Point(528, 17);
            this.labelMinColumnWidth.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.labelMinColumnWidth.Name = "labelMinColumnWidth";
            this.labelMinColumnWidth.Size = new System.Drawing.Size(36, 17);
            this.labelMinColumnWidth.TabIndex = 24;
            this.labelMinColumnWidth.Text = "列宽";
            // 
            // buttonDataAdjust
            // 
            this.buttonDataAdjust.Location = new System.Drawing.Point(1096, 47);
            this.buttonDataAdjust.Margin = new System.Windows.Forms.Padding(4);
            this.buttonDataAdjust.Name = "buttonDataAdjust";
            this.buttonDataAdjust.Size = new System.Drawing.Size(93, 27);
            this.buttonDataAdjust.TabIndex = 22;
            this.buttonDataAdjust.Text = "数据调整";
            this.buttonDataAdjust.UseVisualStyleBackColor = true;
            this.buttonDataAdjust.布局 = WControl.布局.上图下文;
            this.buttonDataAdjust.Click += new System.EventHandler(this.buttonDataAdjust_Click);
            // 
            // buttonMeasuringLength
            // 
            this.buttonMeasuringLength.Location = new System.Drawing.Point(1096, 15);
            this.buttonMeasuringLength.Margin = new System.Windows.Forms.Padding(4);
            this.buttonMeasuringLength.Name = "buttonMeasuringLength";
            this.buttonMeasuringLength.Size = new System.Drawing.Size(93, 27);
            this.buttonMeasuringLength.TabIndex = 21;
            this.buttonMeasuringLength.Text = "量取长度";
            this.buttonMeasuringLength.UseVisualStyleBackColor = true;
            this.buttonMeasuringLength.布局 = WControl.布局.上图下文;
            this.buttonMeasuringLength.Click += new System.EventHandler(this.buttonMeasuringLength_Click);
            // 
            // buttonHole
            // 
            this.buttonHole.Location = new System.Drawing.Point(1011, 47);
            this.buttonHole.Margin = new System.Windows.Forms.Padding(4);
            this.buttonHole.Name = "buttonHole";
            this.buttonHole.Size = new System.Drawing.Size(80, 27);
            this.buttonHole.TabIndex = 20;
            this.buttonHole.Text = "洞口计算";
            this.buttonHole.UseVisualStyleBackColor = true;
            this.buttonHole.布局 = WControl.布局.上图下文;
            this.buttonHole.Click += new System.EventHandler(this.buttonHole_Click);
            // 
            // buttonStairs
            // 
            this.buttonStairs.Location = new System.Drawing.Point(1011, 15);
            this.buttonStairs.Margin = new System.Windows.Forms.Padding(4);
            this.buttonStairs.Name = "buttonStairs";
            this.buttonStairs.Size = new System.Drawing.Size(80, 27);
            this.buttonStairs.TabIndex = 19;
            this.buttonStairs.Text = "楼梯";
            this.buttonStairs.UseVisualStyleBackColor = true;
            this.buttonStairs.布局 = WControl.布局.上图下文;
            this.buttonStairs.Click += new System.EventHandler(this.buttonStairs_Click);
            // 
            // buttonFloor
            // 
            this.buttonFloor.Location = new System.Drawing.Point(927, 47);
            this.buttonFloor.Margin = new System.Windows.Forms.Padding(4);
            this.buttonFloor.Name = "buttonFloor";
            this.buttonFloor.Size = new System.Drawing.Size(80, 27);
            this.buttonFloor.TabIndex = 18;
            this.buttonFloor.Text = "楼板计算";
            this.buttonFloor.UseVisualStyleBackColor = true;
            this.buttonFloor.布局 = WControl.布局.上图下文;
            this.buttonFloor.Click += new System.EventHandler(this.buttonFloor_Click);
            // 
            // buttonBeam
            // 
            this.buttonBeam.Location = new System.Drawing.Point(927, 15);
            this.buttonBeam.Margin = new System.Windows.Forms.Padding(4);
            this.buttonBeam.Name = "buttonBeam";
            this.buttonBeam.Size = new System.Drawing.Size(80, 27);
            this.buttonBeam.TabIndex = 17;
            this.buttonBeam.Text = "梁";
            this.buttonBeam.UseVisualStyleBackColor = true;
            this.buttonBeam.布局 = WControl.布局.上图下文;
            this.buttonBeam.Click += new System.EventHandler(this.buttonBeam_Click);
            // 
            // buttonWallPillar
            // 
            this.buttonWallPillar.Location = new System.Drawing.Point(760, 47);
            this.buttonWallPillar.Margin = new System.Windows.Forms.Padding(4);
            this.buttonWallPillar.Name = "buttonWallPillar";
            this.buttonWallPillar.Size = new System.Drawing.Size(80, 27);
            this.buttonWallPillar.TabIndex = 16;
            this.buttonWallPillar.Text = "墙柱";
            this.buttonWallPillar.UseVisualStyleBackColor = true;
            this.buttonWallPillar.布局 = WControl.布局.上图下文;
            this.buttonWallPillar.Click += new System.EventHandler(this.buttonWallPillar_Click);
            // 
            // buttonRectanglePillar
            // 
            this.buttonRectanglePillar.Location = new System.Drawing.Point(760, 15);
            this.buttonRectanglePillar.Margin = new System.Windows.Forms.Padding(4);
            this.buttonRectanglePillar.Name = "buttonRectanglePillar";
            this.buttonRectanglePillar.Size = new System.Drawing.Size(80, 27);
            this.buttonRectanglePillar.TabIndex = 15;
            this.buttonRectanglePillar.Text = "矩形柱";
            this.buttonRectanglePillar.UseVisualStyleBackColor = true;
            this.buttonRectanglePillar.布局 = WControl.布局.上图下文;
            this.buttonRectanglePillar.Click += new System.EventHandler(this.buttonRectanglePillar_Click);
            // 
            // buttonQuantity
            // 
            this.buttonQuantity.Location = new System.Drawing.Point(651, 47);
            this.buttonQuantity.Margin = new System.Windows.Forms.Padding(4);
            this.buttonQuantity.Name = "buttonQuantity";
            this.buttonQuantity.Size = new System.Drawing.Size(80, 27);
            this.buttonQuantity.TabIndex = 14;
            this.buttonQuantity.Text = "工程量统计";
            this.buttonQuantity.UseVisualStyleBackColor = true;
            this.buttonQuantity.布局 = WControl.布局.上图下文;
            this.buttonQuantity.Click += new System.EventHandler(this.buttonQuantity_Click);
            // 
            // buttonRedo
            // 
            this.buttonRedo.Image = (System.Drawing.Image)resources.GetObject("buttonRedo.Image");
            this.buttonRedo.Location = new System.Drawing.Point(385, 12);
            this.buttonRedo.Margin = new System.Windows.Forms.Padding(4);
            this.buttonRedo.Name = "buttonRedo";
            this.buttonRedo.Size = new System.Drawing.Size(67, 61);
            this.buttonRedo.TabIndex = 12;
            this.buttonRedo.Text = "重做";
            this.buttonRedo.UseVisualStyleBackColor = true;
            this.buttonRedo.布局 = WControl.布局.上图下文;
            this.buttonRedo.Click += new System.EventHandler(this.buttonRedo_Click);
            // 
            // buttonUndo
            // 
            this.buttonUndo.Image = (System.Drawing.Image)resources.GetObject("buttonUndo.Image");
            this.buttonUndo.Location = new System.Drawing.Point(319, 12);
            this.buttonUndo.Margin = new System.Windows.Forms.Padding(4);
            this.buttonUndo.Name = "buttonUndo";
            this.buttonUndo.Size = new System.Drawing.Size(67, 61);
            this.buttonUndo.TabIndex = 11;
            this.buttonUndo.Text = "撤销";
            this.buttonUndo.UseVisualStyleBackColor = true;
            this.buttonUndo.布局 = WControl.布局.上图下文;
            this.buttonUndo.Click += new System.EventHandler(this.buttonUndo_Click);
            // 
            // buttonOpen
            // 
            this.buttonOpen.Image = (System.Drawing.Image)resources.GetObject("buttonOpen.Image");
            this.buttonOpen.Location = new System.Drawing.Point(88, 12);
            this.buttonOpen.Margin = new System.Windows.Forms.Padding(4);
            this.buttonOpen.Name = "buttonOpen";
            this.buttonOpen.Size = new System.Drawing.Size(67, 61);
            this.buttonOpen.TabIndex = 10;
            this.buttonOpen.Text = "打开";
            this.buttonOpen.UseVisualStyleBackColor = true;
            this.buttonOpen.布局 = WControl.布局.上图下文;
            this.buttonOpen.Click += new System.EventHandler(this.buttonOpen_Click);
            // 
            // buttonSaveAs
            // 
            this.buttonSaveAs.Image = (System.Drawing.Image)resources.GetObject("buttonSaveAs.Image");
            this.buttonSaveAs.Location = new System.Drawing.Point(237, 12);
            this.buttonSaveAs.Margin = new System.Windows.Forms.Padding(4);
            this.buttonSaveAs.Name = "buttonSaveAs";
            this.buttonSaveAs.Size = new System.Drawing.Size(67, 61);
            this.buttonSaveAs.TabIndex = 9;
            this.buttonSaveAs.Text = "另存为";
            this.buttonSaveAs.UseVisualStyleBackColor = true;
            this.buttonSaveAs.布局 = WControl.布局.上图下文;
            this.buttonSaveAs.Click += new System.EventHandler(this.buttonSaveAs_Click);
            // 
            // button它们
            // 
            this.button它们.Image = (System.Drawing.Image)resources.GetObject("button它们.Image");
            this.button它们.Location = new System.Drawing.Point(163, 12);
            this.button它们.Margin = new System.Windows.Forms.Padding(4);
            this.button它们.Name = "button它们";
            this.button它们.Size = new System.Drawing.Size(67, 61);
            this.button它们.TabIndex = 8;
            this.button它们.Text = "保存";
            this.button它们.UseVisualStyleBackColor = true;
            this.button它们.布局 = WControl.布局.上图下文;
            this.button它们.Click += new System.EventHandler(this.buttonSave_Click);
            // 
            // buttonNew
            // 
            this.buttonNew.Image = (System.Drawing.Image)resources.GetObject("buttonNew.Image");
            this.buttonNew.Location = new System.Drawing.Point(13, 12);
            this.buttonNew.Margin = new System.Windows.Forms.Padding(4);
            this.buttonNew.Name = "buttonNew";
            this.buttonNew.Size = new System.Drawing.Size(67, 61);
            this.buttonNew.TabIndex = 7;
            this.buttonNew.Text = "新建";
            this.buttonNew.UseVisualStyleBackColor = true;
            this.buttonNew.布局 = WControl.布局.上图下文;
            this.buttonNew.Click += new System.EventHandler(this.buttonNew_Click);
            // 
            // timer1
            // 
            this.timer1.Enabled = true;
            this.timer1.Interval = 3600000;
            this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
            // 
            // dataGridView表格
            // 
            dataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(237, 255, 240);
            this.dataGridView表格.AlternatingRowsDefaultCellStyle = dataGridViewCellStyle1;
            this.dataGridView表格.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.dataGridView表格.BackgroundColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("宋体", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dataGridView表格.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle2;
            this.dataGridView表格.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle3.Font = new System.Drawing.Font("宋体", 10.5F);
            dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dataGridView表格.DefaultCellStyle = dataGridViewCellStyle3;
            this.dataGridView表格.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.dataGridView表格.Location = new System.Drawing.Point(12, 114);
            this.dataGridView表格.Name = "dataGridView表格";
            dataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle4.Font = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            dataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dataGridView表格.RowHeadersDefaultCellStyle = dataGridViewCellStyle4;
            this.dataGridView表格.RowTemplate.DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black;
            this.dataGridView表格.RowTemplate.Height = 24;
            this.dataGridView表格.Size = new System.Drawing.Size(1291, 487);
            this.dataGridView表格.TabIndex = 1;
            // 
            // LANMEREXForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1315, 613);
            this.Controls.Add(this.dataGridView表格);
            this.Controls.Add(this.toolBox);
            this.Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
            this.Margin = new System.Windows.Forms.Padding(4);
            this.Name = "LANMEREXForm";
            this.Text = "工程量统计";
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.LANMEREXForm_FormClosing);
            this.Load += new System.EventHandler(this.LANMEREXForm_Load);
            this.toolBox.ResumeLayout(false);
            this.toolBox.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView表格)).EndInit();
            this.ResumeLayout(false);
        }

        private void LANMEREXForm_Load(object o, EventArgs v)
        {
            // The autosave period comes from GlobalSetup.dszdbc in minutes. A value of 0 or less
            // turns autosave off, and "5" gives 300,000 ms.
            if (dataGridView表格.TextToInt(GlobalSetup.dszdbc) <= 0)
            {
                timer1.Enabled = false;
            }
            else
            {
                timer1.Interval = dataGridView表格.TextToInt(GlobalSetup.dszdbc) * 60000;
            }
            // A null result leaves a fresh LANMEREXSetup with its defaults.
            object buffer = dataGridView表格.BinaryDeserialize(Publics.EssInfo.dqszPath + "LANMEREX.ess");
            if (buffer == null)
            {
                c_setup = new LANMEREXSetup();
            }
            else
            {
                c_setup = (LANMEREXSetup)buffer;
            }
            mu_ban.c_setup = c_setup;
            textBoxMinColumnWidth.Text = string.Concat(c_setup.MinColumnWidth);
            textBoxRowSpacing.Text = string.Concat(c_setup.RowSpacing);
            textBoxColumnSpacing.Text = string.Concat(c_setup.ColumnSpacing);
            // The columns are built only after c_setup is loaded, because the saved widths come
            // from it.
            CreateGridColumns();
            string name = c_setup.Caption ?? "";
            // Caption holds the project path relative to userPath. If it is empty or the file is
            // gone, the window falls back to the untitled name and disables Save, which marks the
            // data as having no unsaved changes.
            if (name != "" && File.Exists(Publics.EssInfo.userPath + c_setup.Caption))
            {
                LoadProject(Publics.EssInfo.userPath + c_setup.Caption);
            }
            else
            {
                c_setup.Caption = "未命名";
                Text = c_setup.Caption;
                button它们.Enabled = false;
            }
            // Subscribed last, so the widths set while building the columns neither overwrite
            // colWidth nor mark the data as unsaved.
            dataGridView表格.ColumnWidthChanged += new DataGridViewColumnEventHandler(dataGridView表格_ColumnWidthChanged);
        }

        // The grid's columns, with the widths last saved.
        private void CreateGridColumns()
        {
            string[] names = { "jh", "gjmc", "sl", "mbljss", "mbl", "tljss", "tl", "tyjss", "tyl", "kcmj", "bz" };
            string[] texts = { "件号", "构件名称", "数量", "模板计算式", "模板面积", "砼计算式", "砼体积", "投影计算式", "投影面积", "扣除面积", "备注" };
            int[] widths = { 40, 100, 50, 300, 70, 240, 70, 150, 70, 70, 100 };
            dataGridView表格.NewTable_noSort(names, texts, widths, 24);
            // Saved widths are applied only when exactly eleven were stored; otherwise the
            // defaults above stay.
            if (c_setup.colWidth != null && c_setup.colWidth.Count == names.Length)
            {
                for (int i = 0; i < names.Length; i++)
                    dataGridView表格.Columns[i].Width = c_setup.colWidth[i];
            }
        }

        /// <summary>
        /// A disabled Save button means nothing is unsaved, so the form closes with no prompt.
        /// Cancel keeps the form open and No closes without saving. Yes saves and then cancels the
        /// close if Save is still enabled, as happens when the Save As dialog was dismissed.
        /// </summary>
        private void LANMEREXForm_FormClosing(object o, FormClosingEventArgs e)
        {
            if (!button它们.Enabled) return;
            DialogResult result = MessageBox.Show("数据已修改，是否保存？", "提示", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Asterisk);
            if (result == DialogResult.Cancel)
            {
                e.Cancel = true;
                return;
            }
            if (result == DialogResult.Yes)
            {
                buttonSave_Click(null, null);
                e.Cancel = button它们.Enabled;
            }
        }

        /// <summary>
        /// The position comes from CurrentCell rather than the event arguments. Only the quantity
        /// and the three expression columns trigger DataCompute, and only when the row has a
        /// component name. Every edit still takes a snapshot through SaveTemp and marks the data
        /// unsaved.
        /// </summary>
        private void dataGridView表格_CellEndEdit(object o, DataGridViewCellEventArgs v)
        {
            int col = dataGridView表格.CurrentCell.ColumnIndex;
            int row = dataGridView表格.CurrentCell.RowIndex;
            string name = dataGridView表格.Columns[col].Name;
            if (name == "mbljss" || name == "tljss" || name == "tyjss" || name == "sl")
            {
                if (dataGridView表格["gjmc", row].Value != null)
                {
                    mu_ban.DataCompute(dataGridView表格, row);
                }
            }
            dataGridView表格.SaveTemp();
            button它们.Enabled = true;
        }

        private void dataGridView表格_CellValueChanged(object o, DataGridViewCellEventArgs v)
        {
            button它们.Enabled = true;
        }

        /// <summary>
        /// The width list is rebuilt from every column on each change and is written to disk on the
        /// next Save.
        /// </summary>
        private void dataGridView表格_ColumnWidthChanged(object o, DataGridViewColumnEventArgs v)
        {
            c_setup.colWidth = new List<int>();
            for (int i = 0; i < dataGridView表格.ColumnCount; i++)
            {
                c_setup.colWidth.Add(dataGridView表格.Columns[i].Width);
            }
            button它们.Enabled = true;
        }

        /// <summary>
        /// Unparseable text leaves the previous setting unchanged while the bad text stays in the
        /// box; the validation is never cancelled, so focus can still move on. The row and column
        /// spacing handlers below follow the same rule.
        /// </summary>
        private void textBoxMinColumnWidth_Validating(object o, CancelEventArgs v)
        {
            float value;
            if (float.TryParse(textBoxMinColumnWidth.Text, out value))
            {
                c_setup.MinColumnWidth = value;
            }
        }

        private void textBoxRowSpacing_Validating(object o, CancelEventArgs v)
        {
            float value;
            if (float.TryParse(textBoxRowSpacing.Text, out value))
            {
                c_setup.RowSpacing = value;
            }
        }

        private void textBoxColumnSpacing_Validating(object o, CancelEventArgs v)
        {
            float value;
            if (float.TryParse(textBoxColumnSpacing.Text, out value))
            {
                c_setup.ColumnSpacing = value;
            }
        }

        /// <summary>
        /// Autosave runs only when there are unsaved changes. For an untitled project, Save opens
        /// the Save As dialog, so a tick can pop up that dialog.
        /// </summary>
        private void timer1_Tick(object o, EventArgs v)
        {
            if (button它们.Enabled)
            {
                buttonSave_Click(null, null);
            }
        }

        /// <summary>
        /// The loops in this class treat the last grid row as the blank entry row, so rows are
        /// cleared only when real data exists. The project is renamed to untitled and Save As asks
        /// for a new file at once.
        /// </summary>
        private void buttonNew_Click(object o, EventArgs v)
        {
            DialogResult result = MessageBox.Show("是否新建工程？当前表格数据将被清空。", "提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
            if (result == DialogResult.Cancel) return;
            if (dataGridView表格.RowCount > 1)
                dataGridView表格.Rows.Clear();
            c_setup.Caption = "未命名";
            Text = c_setup.Caption;
            buttonSaveAs_Click(null, null);
        }

        private void buttonOpen_Click(object o, EventArgs v)
        {
            string path = Publics.EssInfo.userPath + c_setup.Caption;
            // The dialog starts in the folder of the current project, so a Caption of "A\b.esp"
            // starts in userPath + "A\". An empty return means the dialog was cancelled.
            string file = dataGridView表格.Open(path.Substring(0, path.LastIndexOf(@"\") + 1), "工程文件(*.esp)|*.esp", "esp");
            if (file != "")
            {
                LoadProject(file);
            }
        }

        /// <summary>
        /// Replaces the grid with the deserialized table. A file under userPath keeps its relative
        /// path as Caption. Any other file becomes "Temp" plus its file name, so "D:\x\p.esp"
        /// becomes "Tempp.esp", and later saves write under userPath rather than back to D:\x. The
        /// grid ends with no unsaved changes.
        /// </summary>
        void LoadProject(string fileName)
        {
            if (dataGridView表格.RowCount > 1)
                dataGridView表格.Rows.Clear();
            dataGridView表格.DataTableToDataGridView((DataTable)dataGridView表格.BinaryDeserialize(fileName), dataGridView表格);
            if (!fileName.Contains(Publics.EssInfo.userPath))
            {
                c_setup.Caption = "Temp" + fileName.Substring(fileName.LastIndexOf(@"\") + 1);
            }
            else
            {
                c_setup.Caption = fileName.Replace(Publics.EssInfo.userPath, "");
            }
            Text = c_setup.Caption;
            button它们.Enabled = false;
        }

        /// <summary>
        /// Untitled projects are routed to Save As, which sets Caption and calls back here. The
        /// grid table goes to userPath + Caption and the settings go to LANMEREX.ess, which lets
        /// the next Load reopen this project with the same widths and spacings.
        /// </summary>
        private void buttonSave_Click(object o, EventArgs v)
        {
            if (c_setup.Caption.Contains("未命名"))
            {
                buttonSaveAs_Click(null, null);
                return;
            }
            dataGridView表格.BinarySerialize(Publics.EssInfo.userPath + c_setup.Caption, dataGridView表格.DataGridViewToDataTable(dataGridView表格));
            dataGridView表格.BinarySerialize(Publics.EssInfo.dqszPath + "LANMEREX.ess", c_setup);
            dataGridView表格.DeleteTemp();
            button它们.Enabled = false;
        }

        private void buttonSaveAs_Click(object o, EventArgs v)
        {
            // An empty return means the user cancelled, so the data stays marked as unsaved.
            string text = this.dataGridView表格.Saveas(Publics.EssInfo.userPath + c_setup.Caption, Application.ProductName, null, null);
            if (text == "") return;
            if (!text.Contains(Publics.EssInfo.userPath))
            {
                c_setup.Caption = "Temp" + text.Substring(text.LastIndexOf(@"\") + 1);
            }
            else
            {
                c_setup.Caption = text.Replace(Publics.EssInfo.userPath, "");
            }
            Text = c_setup.Caption;
            buttonSave_Click(null, null);
        }

        private void buttonUndo_Click(object o, EventArgs v)
        {
            dataGridView表格.Undos();
        }

        private void buttonRedo_Click(object o, EventArgs v)
        {
            dataGridView表格.Rework();
        }

        private void buttonHelp_Click(object o, EventArgs v)
        {
            Methods h = new Methods();
            h.help();
        }

        /// <summary>
        /// Clicking the column-spacing label reads a scale from a connected CAD session into
        /// ColumnSpacing. Without a connection it returns and changes nothing.
        /// </summary>
        private void labelColumnSpacing_Click(object o, EventArgs v)
        {
            Acad a = new Acad();
            if (!a.ConnectCAD(null))
            {
                return;
            }
            c_setup.ColumnSpacing = a.GetScale();
            textBoxColumnSpacing.Text = string.Concat(c_setup.ColumnSpacing);
            a.SetWindow(1);
        }

        private void buttonQuantity_Click(object o, EventArgs v)
        {
            Publics.Acad a = new Acad();
            DataTable table_qty;
            if (!a.ConnectCAD(null))
            {
                return;
            }
            else
            {
                table_qty = a.QuantityStatistics();
            }
            // Imported rows start at the index of the blank entry row. With three data rows
            // (RowCount 4) the first one lands at index 3. Column 0 of each result row gives the
            // name and column 5 gives the count. No explicit dirty flag is set here because
            // CellValueChanged sets it.
            int tb = dataGridView表格.RowCount - 1;
            for (int y = 0; y < table_qty.Rows.Count; y++)
            {
                dataGridView表格.Rows.Add();
                dataGridView表格["gjmc", y + tb].Value = table_qty.Rows[y][0].ToString();
                dataGridView表格["sl", y + tb].Value = table_qty.Rows[y][5].ToString();
            }
            a.SetWindow(1);
        }

        private void buttonRectanglePillar_Click(object o, EventArgs v)
        {
            // Each pick action below saves right after the exporter fills the grid, and untitled
            // projects open Save As.
            mu_ban.PickRectanglePillar(dataGridView表格);
            buttonSave_Click(null, null);
        }

        private void buttonWallPillar_Click(object o, EventArgs v)
        {
            // This variant passes the configured column spacing as the scale, while the 1:1 button
            // below passes 1.
            mu_ban.PickWallPillar(dataGridView表格, c_setup.ColumnSpacing);
            buttonSave_Click(null, null);
        }

        private void buttonWallPillarOriginal_Click(object o, EventArgs v)
        {
            mu_ban.PickWallPillar(dataGridView表格, 1f);
            buttonSave_Click(null, null);
        }

        private void buttonBeam_Click(object o, EventArgs v)
        {
            // The beam window is modeless and shares this grid and the same settings object, so
            // changes it makes to c_setup reach the next save. Nothing is saved here.
            BeamForm BF = new BeamForm(dataGridView表格);
            BF.c_setup = this.c_setup;
            BF.Show();
        }

        private void buttonFloor_Click(object o, EventArgs v)
        {
            mu_ban.FloorCompute(dataGridView表格);
            buttonSave_Click(null, null);
        }

        private void buttonStairs_Click(object o, EventArgs v)
        {
            BM_StairsForm M = new BM_StairsForm(dataGridView表格);
            M.Show();
        }

        private void buttonHole_Click(object o, EventArgs v)
        {
            mu_ban.HoleCompute(dataGridView表格);
            buttonSave_Click(null, null);
        }

        private void buttonMeasuringLength_Click(object o, EventArgs v)
        {
            mu_ban.MeasuringLength(dataGridView表格);
            buttonSave_Click(null, null);
        }

        private void buttonDataAdjust_Click(object o, EventArgs v)
        {
            mu_ban.DataAdjust(dataGridView表格);
            buttonSave_Click(null, null);
        }

        private void buttonExport_Click(object o, EventArgs v)
        {
            float a = 0.0f;
            float b = 0.0f;
            // The last, blank row is skipped. Column 0 is renumbered from 1, and mbl, tl and tyl
            // are rounded to three decimals before mbl and tl are summed, so the totals add up
            // rounded values; tyl is not totalled. A parse failure reports the 1-based row and
            // moves on to the next one.
            for (int y = 0; y < dataGridView表格.RowCount - 1; y++)
            {
                try
                {
                    dataGridView表格[0, y].Value = (y + 1);
                    if (dataGridView表格["mbl", y].Value != null && dataGridView表格["mbl", y].Value.ToString() != "")
                    {
                        dataGridView表格["mbl", y].Value = Math.Round(double.Parse(dataGridView表格["mbl", y].Value.ToString()), 3);
                        a = a + dataGridView表格.TextToNum(dataGridView表格["mbl", y].Value.ToString());
                    }
                    if (dataGridView表格["tl", y].Value != null && dataGridView表格["tl", y].Value.ToString() != "")
                    {
                        dataGridView表格["tl", y].Value = Math.Round(double.Parse(dataGridView表格["tl", y].Value.ToString()), 3);
                        b = b + dataGridView表格.TextToNum(dataGridView表格["tl", y].Value.ToString());
                    }
                    if (dataGridView表格["tyl", y].Value != null && dataGridView表格["tyl", y].Value.ToString() != "")
                    {
                        dataGridView表格["tyl", y].Value = Math.Round(double.Parse(dataGridView表格["tyl", y].Value.ToString()), 3);
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show("第" + (y + 1) + "行数据有误：" + ex.Message);
                }
            }
            // The title is the file name with its last four characters dropped, so "A\proj.esp"
            // gives "proj" followed by the calc-sheet suffix. Exports made on the same day share
            // one file name in userPath's calc-sheet folder, and that folder is created on first
            // use.
            int len = c_setup.Caption.LastIndexOf(@"\");
            string names_1 = c_setup.Caption.Substring(len + 1);
            string title_1 = (names_1.Length >= 4 ? names_1.Substring(0, names_1.Length - 4) : names_1) + "工况计算书";
            string date_1 = "日期：" + DateTime.Now.ToString("yyyy-MM-dd");
            DataTables.ExcelHelp excel = new DataTables.ExcelHelp();
            string save_path_1 = Publics.EssInfo.userPath + @"工况计算书\";
            if (!Directory.Exists(save_path_1)) { Directory.CreateDirectory(save_path_1); }
            string path_name_1 = save_path_1 + title_1 + "_" + DateTime.Now.ToString("yyyyMMdd") + ".xls";
            excel.DataGridViewToExcel(path_name_1, dataGridView表格, title_1, date_1, "面积合计：" + a + "  体积合计：" + b, names_1, "", true);
        }

        #region dispose
        /// <summary>
        /// The container holds the timer, so disposing it also stops autosave.
        /// </summary>
        protected override void Dispose(bool disposing)
        {

            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);

        }
        #endregion

    }
}
