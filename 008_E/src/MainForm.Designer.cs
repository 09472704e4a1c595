using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DataTables;

namespace E筋模板
{
    public partial class MainForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// The designer code, whose file is lost: the 34 declared controls, laid out plainly (tree
        /// on the left, template grid on the right under its text boxes, tool strip on top) and
        /// joined to their handlers. The tool strip's icons are lost.
        /// </summary>
        private void InitializeComponent()
        {
            components = new Container();
            toolStrip = new ToolStrip();
            openButton = new ToolStripButton();
            newButton = new ToolStripButton();
            SaveButton = new ToolStripButton();
            extraButton = new ToolStripButton();
            deleteButton = new ToolStripButton();
            exportButton = new ToolStripButton();
            helpButton = new ToolStripButton();
            copyButton = new ToolStripButton();
            pasteButton = new ToolStripButton();
            undoButton = new ToolStripButton();
            moreButton = new ToolStripSplitButton();
            fileMenuItem = new ToolStripMenuItem();
            editMenuItem = new ToolStripMenuItem();
            viewMenuItem = new ToolStripMenuItem();
            helpMenuItem = new ToolStripMenuItem();
            settingsMenuItem = new ToolStripMenuItem();
            pageLabel = new ToolStripLabel();
            splitContainer = new SplitContainer();
            fileTree = new FilesList.TreeViews();
            iconList = new ImageList(components);
            template = new MoBan();
            codeLabel = new Label();
            nameTextBox = new TextBox();
            paramTextBox = new TextBox();
            inputBox = new TextBox();
            statusLabel = new Label();
            titleLabel = new Label();
            pathLabel = new Label();
            sizeLabel = new Label();
            typeLabel = new Label();
            authorLabel = new Label();
            dateLabel = new Label();
            refreshTimer = new Timer(components);
            ((ISupportInitialize)splitContainer).BeginInit();
            splitContainer.Panel1.SuspendLayout();
            splitContainer.Panel2.SuspendLayout();
            splitContainer.SuspendLayout();
            ((ISupportInitialize)template).BeginInit();
            toolStrip.SuspendLayout();
            SuspendLayout();

            openButton.Text = "导入";
            openButton.Click += new EventHandler(OnImportClick);
            newButton.Text = "生成";
            newButton.Click += new EventHandler(BuildRebarSchedule);
            copyButton.Text = "拾取";
            copyButton.Click += new EventHandler(PickRebarPoints);
            pasteButton.Text = "计算";
            pasteButton.Click += new EventHandler(ResetAndMarkSaved);
            SaveButton.Text = "保存";
            SaveButton.Click += new EventHandler(OpenFile);
            undoButton.Text = "撤销";
            undoButton.Click += new EventHandler(ApplyTemplate);
            deleteButton.Text = "重做";
            deleteButton.Click += new EventHandler(RefreshTemplate);
            extraButton.Text = "合计";
            extraButton.Click += new EventHandler(ProcessRows);
            moreButton.Text = "小计";
            moreButton.ButtonClick += new EventHandler(CountMatchingRows);
            fileMenuItem.Text = "打印";
            fileMenuItem.Click += new EventHandler(PrintTemplate);
            editMenuItem.Text = "楼梯";
            editMenuItem.Click += new EventHandler(OpenStairsForm);
            viewMenuItem.Text = "截图";
            viewMenuItem.Click += new EventHandler(OpenCaptureDemo);
            settingsMenuItem.Text = "设置";
            settingsMenuItem.Click += new EventHandler(OpenSetup);
            helpMenuItem.Text = "帮助";
            helpMenuItem.Click += new EventHandler(OnNoOpClick);
            moreButton.DropDownItems.AddRange(new ToolStripItem[] { fileMenuItem, editMenuItem, viewMenuItem, settingsMenuItem, helpMenuItem });
            exportButton.Text = "导出";
            exportButton.Click += new EventHandler(ExportExcel);
            helpButton.Text = "关于";
            helpButton.Click += new EventHandler(ShowHelp);
            toolStrip.Items.AddRange(new ToolStripItem[] { openButton, newButton, copyButton, pasteButton, SaveButton, undoButton, deleteButton, extraButton, moreButton, exportButton, helpButton, pageLabel });
            toolStrip.Name = "toolStrip";

            SetImageListTransparentColor(iconList, Color.Transparent);
            fileTree.Dock = DockStyle.Fill;
            fileTree.Name = "fileTree";
            splitContainer.Panel1.Controls.Add(fileTree);

            codeLabel.AutoSize = true;
            codeLabel.Location = new Point(3, 6);
            nameTextBox.Location = new Point(3, 28);
            nameTextBox.Size = new Size(150, 21);
            paramTextBox.Location = new Point(159, 28);
            paramTextBox.Size = new Size(150, 21);
            inputBox.Location = new Point(315, 28);
            inputBox.Size = new Size(60, 21);
            statusLabel.AutoSize = true;
            statusLabel.Location = new Point(381, 31);
            statusLabel.Click += new EventHandler(OnStatusLabelClick);
            Label[] captions = { titleLabel, pathLabel, sizeLabel, typeLabel, authorLabel, dateLabel };
            for (int i = 0; i < captions.Length; i++)
            {
                captions[i].AutoSize = true;
                captions[i].Location = new Point(460 + i * 60, 31);
            }
            template.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            template.Location = new Point(0, 55);
            template.Size = new Size(790, 560);
            template.Name = "template";
            splitContainer.Panel2.Controls.Add(template);
            splitContainer.Panel2.Controls.Add(codeLabel);
            splitContainer.Panel2.Controls.Add(nameTextBox);
            splitContainer.Panel2.Controls.Add(paramTextBox);
            splitContainer.Panel2.Controls.Add(inputBox);
            splitContainer.Panel2.Controls.Add(statusLabel);
            splitContainer.Panel2.Controls.AddRange(captions);
            splitContainer.Dock = DockStyle.Fill;
            splitContainer.Name = "splitContainer";
            splitContainer.SplitterDistance = 200;

            SetTimerInterval(refreshTimer, 1000);
            AddTimerTick(refreshTimer, new EventHandler(HandleIdleEvent));
            SetTimerEnabled(refreshTimer, true);

            SetAutoScaleDimensions(this, new SizeF(6f, 12f));
            SetAutoScaleMode(this, AutoScaleMode.Font);
            SetClientSize(this, new Size(1000, 640));
            ((Control.ControlCollection)GetControls2(this)).Add(splitContainer);
            ((Control.ControlCollection)GetControls2(this)).Add(toolStrip);
            SetFormBorderStyle(this, FormBorderStyle.Sizable);
            SetFormMargin(this, new Padding(2));
            SetControlName(this, "MainForm");
            SetWindowState(this, FormWindowState.Maximized);
            AddFormClosing(this, new FormClosingEventHandler(ConfirmClose));
            AddFormLoad(this, new EventHandler(OnTemplateLoad));
            splitContainer.Panel1.ResumeLayout(false);
            splitContainer.Panel2.ResumeLayout(false);
            splitContainer.Panel2.PerformLayout();
            FinishInitialization(splitContainer);
            ResumeControlLayout(splitContainer, false);
            FinishInitialization(template);
            toolStrip.ResumeLayout(false);
            ApplyPerformLayout(toolStrip);
            ResumeFormLayout(this, false);
            ApplyFormLayout(this);
        }
    }
}
