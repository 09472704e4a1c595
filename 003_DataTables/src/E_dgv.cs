/*
 * Extends DataGridView with a small combo box and a hidden check box over its top-left corner, a
 * centered default cell style, and row numbers painted in the row header. The constructor wires
 * mouse, header-click and context-menu events to handlers, and starts a background thread running
 * SaveTemp. NewTable then adds text columns from parallel arrays of names, header texts and
 * widths. Each width is scaled by xtxsbl, which is picked from one of two settings sources
 * depending on goujian.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Threading;
using System.Windows.Forms;
using System.Drawing;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using Ediagram;
using Earth;

namespace DataTables
{
    public partial class E_dgv : DataGridView
    {
        public Label label_lbmc;
        public string goujian;//自定义保存的标头
        public bool tempSave;//暂存否
        public bool isSave;//是否修改后保存 
        public bool filter;//是否进行过滤
        public bool number;//是否添加序列行
        public bool bool_select;//是否添加全选列
        public static bool bool_up;//是否向上滚动
        public ContextMenuStrip contextMenuStrip1;
        protected RowProp rowProp;
        protected string ItemText;
        protected ComboBox comboBox1;
        protected CheckBox checkBox1;
        /// <summary>
        /// Starts at -1 in the constructor, before any row has been stored.
        /// </summary>
        protected int curRow;//存储右键行号
        protected int curCol;//复制的列
        protected DataTable copyTable;//复制的表
        protected DataTable copyCell;//复制的单元格
        protected string[] copyArray;//复制文本
        protected int SelectedCol;//给定选择的列
        protected Rectangle range;//记录矩形区域
        protected int dLeft, dTop, dHeight;
        protected bool bool_cut;//剪切
        /// <summary>
        /// Starts at 1f, is replaced by a settings value in the constructor and again in NewTable,
        /// and multiplies every column width there.
        /// </summary>
        protected float xtxsbl;//系统显视比例
        protected string ri;//保存临时表的日期后缀
        protected Publics.Methods met;
        private ArrayList recordList;
        private Stack recordStack;
        public E_dgv()
        {
            goujian = "";

            tempSave=true;

            isSave = false;
            filter = true;
            number = true;
            bool_select = false;
            this.contextMenuStrip1 = new ContextMenuStrip();
            comboBox1 = new ComboBox();
            checkBox1 = new CheckBox();
            curRow = -1;
            copyTable = new DataTable();
            copyCell = new DataTable();
            copyArray = new string[2];
            SelectedCol = 0;
            range = new Rectangle();
            bool_cut = false;
            xtxsbl = 1f;
            ri = "";
            this.met = new Publics.Methods();
            recordList = new ArrayList();
            recordStack = new Stack();

            // The check box is placed at (42, 12) and brought to front so it draws over the header
            // area, but stays hidden until something sets Visible.
            this.Controls.Add(this.checkBox1);
            this.checkBox1.AutoSize = true;
            this.checkBox1.BackColor = Color.Transparent;
            this.checkBox1.Checked = true;
            checkBox1.CheckState = CheckState.Checked;
            this.checkBox1.Location = new System.Drawing.Point(42, 12);
            this.checkBox1.Name = "";
            this.checkBox1.Size = new Size(15, 14);
            this.checkBox1.BringToFront();
            this.checkBox1.Visible = false;
            // The handler is attached after Checked is set to true, so that initial state does not
            // raise checkBox1_Click.
            this.checkBox1.CheckedChanged += new EventHandler(this.checkBox1_Click);

            // Placed at (6, 9) and brought to front so it sits over the top-left header corner
            // above the grid's own painting.
            this.Controls.Add(this.comboBox1);
            this.comboBox1.FormattingEnabled = true;
            comboBox1.Location = new Point(6, 9);
            this.comboBox1.Name = "";
            comboBox1.Size = new Size(27, 20);
            this.comboBox1.BringToFront();
            this.comboBox1.SelectedIndexChanged += new System.EventHandler(this.comboBox1_SelectedIndexChanged);

            this.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            (this).ImeMode = System.Windows.Forms.ImeMode.NoControl;

            this.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
            this.RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
            this.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.True;

            DataGridViewCellStyle des = new System.Windows.Forms.DataGridViewCellStyle();
            des.Alignment = DataGridViewContentAlignment.MiddleCenter;
            des.BackColor = SystemColors.Window;
            des.Font = new Font("宋体", 9F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(134)));
            des.ForeColor = SystemColors.ControlText;
            des.SelectionBackColor = SystemColors.Highlight;
            des.SelectionForeColor = SystemColors.HighlightText;
            des.WrapMode = DataGridViewTriState.True;
            this.DefaultCellStyle = des;

            // Painting row numbers after each row paints keeps them drawn over the row header on
            // every repaint.
            this.RowPostPaint += new DataGridViewRowPostPaintEventHandler(this.RowPostPaintNumber);
            // CellMouseDown fires on the button press, so the handler runs before any click
            // completes.
            this.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridView1_CellMouseClick);
            this.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.E_dgv_ColumnHeaderMouseClick);
            this.contextMenuStrip1.ItemClicked += new ToolStripItemClickedEventHandler(this.E_dgv_MouseClick);

            // SaveTemp starts on its own thread during construction and runs alongside the rest of
            // the grid's setup; IsBackground lets the process exit without waiting for it.
            Thread th = new Thread(SaveTemp);
            th.IsBackground = true;
            th.Start();

            // The scale set here is a default. NewTable reads it again from goujian, so set goujian
            // before calling NewTable if the width scale matters.
            bool isSiXiang = !goujian.Equals("tbl_PipingMaterialAnalysis");
            if (isSiXiang)
            {
                // goujian was set to an empty string above, so this branch is the one taken during
                // construction.
                xtxsbl = Publics.EssInfo.xtxsbl;
            }
            else
            {
                xtxsbl = MB_Setup.xtxsbl;
            }
        }

        /// <summary>
        /// names, H_text and widths are read by the same index up to names.Length, so H_text and
        /// widths need at least that many entries. Columns[i] points at the column just added only
        /// when the grid starts with no columns. sort equal to 0 makes every new column not
        /// sortable; any other value keeps the default sort mode.
        /// </summary>
        public void NewTable(string[] names, string[] H_text, int[] widths,int sort=1)
        {
            DataGridViewTextBoxColumn dgvt;
            // Read again on every call, so the scale follows goujian as it is now; any other
            // value, including the empty default, uses Publics.EssInfo.xtxsbl.
            xtxsbl = "tbl_PipingMaterialAnalysis".Equals(goujian) ? MB_Setup.xtxsbl : Publics.EssInfo.xtxsbl;
            for (int i = 0; i < names.Length; i++)
            {
                dgvt = new DataGridViewTextBoxColumn();
                dgvt.Name = names[i];
                dgvt.HeaderText = H_text[i];
                this.Columns.Add(dgvt);
                if (sort == 0)
                {
                    this.Columns[i].SortMode = DataGridViewColumnSortMode.NotSortable;
                }
                // Widths are rounded up: a width of 75 with a scale of 1.25 gives 93.75, which
                // becomes 94.
                this.Columns[i].Width = (int)Math.Ceiling(widths[i] * xtxsbl );
            }
        }

        private void RowPostPaintNumber(object sender, DataGridViewRowPostPaintEventArgs e)
        {
            Rectangle rect;
            // When number is false, nothing is drawn and the row header stays blank.
            bool tmp = number;
            if (!tmp)
                return;
            // The text box starts at the row's left edge and is 4 pixels narrower than the row
            // header, so it is centered inside the header column only.
            rect = new Rectangle(e.RowBounds.Location.X, e.RowBounds.Location.Y, RowHeadersWidth - 4, e.RowBounds.Height);
            Color brush = this.RowHeadersDefaultCellStyle.ForeColor;
            // RowIndex is zero-based, so the first row shows 1. The number uses the row header's
            // fore color, so it follows any change to that style.
            TextRenderer.DrawText(e.Graphics, (e.RowIndex + 1).ToString(), new System.Drawing.Font("宋体", 9F), rect, brush, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
        }
    }

}
