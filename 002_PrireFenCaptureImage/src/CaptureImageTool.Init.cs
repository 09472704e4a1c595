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
        private ToolStripMenuItem V9Rc52WHKi;
        private ToolStripMenuItem PI9cOyPA9O;
        private ToolStripMenuItem FHPcgAroLW;
        private ToolStripMenuItem t03cmpK5pm;
        private ToolStripMenuItem GntcCKrvPy;
        private ToolTip lRYcN2Vm9o;

        /// <summary>The frozen screenshot.</summary>
        private Image BkScGiSCkA;
        /// <summary>The selection as dragged, with a size that may be negative.</summary>
        private Rectangle emBcPZxeXS;
        /// <summary>The selection as shown.</summary>
        private Rectangle selectImageRect;
        /// <summary>The mask laid over the screenshot outside the selection.</summary>
        private Brush NJlcqFW57W = new SolidBrush(Color.FromArgb(100, Color.Black));
        /// <summary>Font of the size label.</summary>
        private Font P14clLuaGa = SystemFonts.DefaultFont;
        /// <summary>Tool tip text while nothing is selected (its text is not in the sources).</summary>
        private string hGIc1EeTrE;
        /// <summary>The left button is held.</summary>
        private bool T8tcIQyNxa;
        /// <summary>A selection has been made and the tools are shown.</summary>
        private bool selectionDone;
        private Point start;
        private Point end;
        private bool shiftPress;
        private RectPanCornerDirect selectRectanglePoint;
        private Dictionary<RectPanCornerDirect, Rectangle> pQ7c8fE3KQ = new Dictionary<RectPanCornerDirect, Rectangle>();
        private List<Point> euVcx4XHYx = new List<Point>();
        private OperateManager mHKc0gNV9O = new OperateManager();
        private Cursor xn7cR4ewpm;
        private Cursor aFxcWH4wLv;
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
            this.V9Rc52WHKi = new ToolStripMenuItem("完成");
            this.PI9cOyPA9O = new ToolStripMenuItem("取消");
            this.FHPcgAroLW = new ToolStripMenuItem("复制");
            this.t03cmpK5pm = new ToolStripMenuItem("撤销");
            this.GntcCKrvPy = new ToolStripMenuItem("保存");
            this.lRYcN2Vm9o = new ToolTip(this.components);
            this.contextMenuStrip1.Items.AddRange(new ToolStripItem[] {
                this.V9Rc52WHKi, this.PI9cOyPA9O, this.FHPcgAroLW, this.t03cmpK5pm, this.GntcCKrvPy });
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
