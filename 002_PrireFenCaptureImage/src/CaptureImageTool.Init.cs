using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace PrireFen.CaptureImage {
    /// <summary>
    /// The dialog's constructor, controls and fields.
    /// </summary>
    public partial class CaptureImageTool : Form {
        private IContainer components = null;
        private DrawToolsControl toolImageView;
        private ColorSelector toolColorSelector;
        private TextBox toolInputBox;
        private ContextMenuStrip contextMenuStrip1;
        private ToolStripMenuItem menuFinish;
        private ToolStripMenuItem menuCancel;
        private ToolStripMenuItem menuCopy;
        private ToolStripMenuItem menuUndo;
        private ToolStripMenuItem menuSave;
        private ToolTip toolTip;

        /// <summary>The frozen screenshot.</summary>
        private Image screenImage;
        /// <summary>The selection as dragged, with a size that may be negative.</summary>
        private Rectangle dragRect;
        /// <summary>The selection as shown.</summary>
        private Rectangle selectImageRect;
        /// <summary>The mask laid over the screenshot outside the selection.</summary>
        private Brush shadeBrush = new SolidBrush(Color.FromArgb(100, Color.Black));
        /// <summary>Font of the size label.</summary>
        private Font sizeFont = SystemFonts.DefaultFont;
        /// <summary>Tool tip text while nothing is selected (its text is not in the sources).</summary>
        private string tipText;
        /// <summary>The left button is held.</summary>
        private bool leftButtonDown;
        /// <summary>A selection has been made and the tools are shown.</summary>
        private bool selectionDone;
        private Point start;
        private Point end;
        private bool shiftPress;
        private RectPanCornerDirect selectRectanglePoint;
        private Dictionary<RectPanCornerDirect, Rectangle> sizablePoints = new Dictionary<RectPanCornerDirect, Rectangle>();
        private List<Point> linePoints = new List<Point>();
        private OperateManager operateManager = new OperateManager();
        private Cursor customSelectCursor;
        private Cursor customDrawCursor;
        private Image captureImage;

        public CaptureImageTool() {
            InitializeComponent();
            InitializeForm();
        }

        private void InitializeComponent() {
            this.components = new Container();
            this.toolImageView = new DrawToolsControl();
            this.toolColorSelector = new ColorSelector();
            this.toolInputBox = new TextBox();
            this.contextMenuStrip1 = new ContextMenuStrip(this.components);
            this.menuFinish = new ToolStripMenuItem("完成");
            this.menuCancel = new ToolStripMenuItem("取消");
            this.menuCopy = new ToolStripMenuItem("复制");
            this.menuUndo = new ToolStripMenuItem("撤销");
            this.menuSave = new ToolStripMenuItem("保存");
            this.toolTip = new ToolTip(this.components);
            this.contextMenuStrip1.Items.AddRange(new ToolStripItem[] {
                this.menuFinish, this.menuCancel, this.menuCopy, this.menuUndo, this.menuSave });
            this.toolInputBox.Multiline = true;
            this.Controls.Add(this.toolInputBox);
            this.Controls.Add(this.toolColorSelector);
            this.Controls.Add(this.toolImageView);
            this.StartPosition = FormStartPosition.Manual;
            this.TopMost = true;
            this.KeyPreview = true;
            this.KeyDown += new KeyEventHandler(this.CaptureImageTool_KeyDown);
        }
    }
}
