/*
 * A Windows Forms panel that measures beams by having the user pick point pairs in a CAD session
 * through objAcad, then writes lengths, section sizes and spacing into a four-column grid. The
 * generate handler connects to CAD, reads the beam data and loops over the picks. For each pick it
 * draws a dimension text and a polyline and fills one grid row. When gmName comes back non-empty
 * it also runs PickSecondBeam, which fills column 3. The export handler reads the grid through
 * Table_head, which merges duplicate rows, builds three text lists and hands them to
 * CadQuantityExporter to write into the DataGridView given to the constructor. The generate
 * handler must run first, because it sets gmName, txtWidth and the grid that export reads.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using PayloadStore;


namespace LANMEREX
{
    public class BeamForm : Form
    {
        /// <summary>
        /// The constructor does not set this. Its RowSpacing is written into column 2 of each
        /// picked row and into column 3 for the second beam, so the creator assigns it before
        /// generating.
        /// </summary>
        public LANMEREXSetup c_setup;
        Publics.Acad objAcad = new Publics.Acad();
        private DataGridView DGV;
        /// <summary>
        /// Holds the flat x,y coordinates of each pick's second point, so grid row i matches
        /// indices 2i and 2i+1. PickSecondBeam appends to it and compares against the first pair.
        /// </summary>
        List<double> k2 = new List<double>();
        /// <summary>
        /// Set by MB_PickBeamData. When it is non-empty, generating also picks a second beam and
        /// export also reads column 3.
        /// </summary>
        string gmName;
        private System.ComponentModel.IContainer components = null;
        internal CheckBox chkShowDimensions;
        internal CheckBox chkIncludeSection;
        internal Button btnGenerate;
        internal Button btnExport;
        internal CheckBox chkSymmetric;
        internal TextBox txtWidth;
        internal Label lblWidth;
        internal TextBox txtSectionName;
        internal Label lblSection;
        internal DataGridView resultGrid;
        internal DataGridViewTextBoxColumn colMark;
        internal DataGridViewTextBoxColumn colLength;
        internal DataGridViewTextBoxColumn colLoad;
        internal DataGridViewTextBoxColumn colNote;

        /// <summary>
        /// dgv is the grid that CadQuantityExporter fills on export.
        /// </summary>
        public BeamForm(DataGridView dgv)
        {
            InitializeComponent();
            DGV = dgv;
        }

        private void CretBeamRF_Load(object sender, EventArgs e)
        {
            // Seeds 10 blank rows because the pick loop writes cells by row index, and those rows
            // must already exist.
            location();
            resultGrid.Rows.Add(10);
        }

        private void location()
        {
            var SM = SystemInformation.PrimaryMonitorSize;
            // Pins the form to the top-right corner of the primary monitor. For example, a
            // 1920-wide screen and a 565-wide form give x = 1355.
            Location = new Point(SM.Width - Width, 0);
        }

        private void CretBeamRF_FormClosing(object sender, FormClosingEventArgs e)
        {
            objAcad.SetWindow(1);

        }
        //初始化表格
        private void cls()
        {
            // Resets the grid to the same 10 blank rows as on load, so Table_head still finds an
            // empty row after the data.
            resultGrid.Rows.Clear();
            resultGrid.Rows.Add(10);
        }

        private void btn_auto_Click(object sender, EventArgs e)
        {
            // Existing data in row 0, column 1 asks for confirmation first. Cancelling leaves the
            // grid untouched.
            if (resultGrid[1, 0].Value != null && resultGrid[1, 0].Value.ToString() != "")
            {
                if (MessageBox.Show(ResourceStrings.Get(3140), ResourceStrings.Get(3162), MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk) != DialogResult.OK)
                {
                    return;
                }
                cls();
            }
            // Drops TopMost while the user picks in CAD. Only the path that reaches the end of the
            // method sets it back to true.
            TopMost = false;
            if (!objAcad.ConnectCAD(null))
            {
                return;
            }
            objAcad.AddLayer(ResourceStrings.Get(3170), 1);
            int number = objAcad.PromptInputNumber(ResourceStrings.Get(3180), 1);
            if (number == 0)
            {
                objAcad.SetWindow(1);
                return;
            }
            string dbtype = "";
            int dbseries = 1;
            gmName = "";
            float sw = 0f;
            float sh = 0f;
            // Fills its arguments by ref. An empty dbtype means no beam data was picked, so the
            // handler stops.
            objAcad.MB_PickBeamData(ref dbtype, ref number, ref dbseries, ref gmName, ref sw, ref sh, Publics.GlobalSetup.sqhwzys);
            if (dbtype == "")
            {
                return;
            }
            objAcad.AddLayer(ResourceStrings.Get(3220), 1);
            txtSectionName.Text = dbtype;
            txtWidth.Text = number.ToString();
            // For example, sw = 300 and sh = 600 give "0.3", the separator string, then "0.6".
            string size = sw / 1000f + ResourceStrings.Get(3230) + sh / 1000f;
            // Above 10 picks, adds dbseries - 10 rows so each pick has a row; for example, 14 adds
            // 4. Otherwise, with chkShowDimensions checked, adds 20 rows and allows up to 30
            // picks.
            if (dbseries > 10)
            {
                resultGrid.Rows.Add(dbseries - 10);
            }
            else if (chkShowDimensions.Checked)
            {
                resultGrid.Rows.Add(20);
                dbseries = 30;
            }
            double dx = 0d;
            double dy = 0d;
            int picked = 0;
            k2.Clear();
            try
            {
                for (int x = 0; x < dbseries; x++)
                {
                    var input = objAcad.ClickSelectPoint((x + 1) + ResourceStrings.Get(3236));
                    var point = objAcad.ClickSelectPoint(input, (x + 1) + ResourceStrings.Get(3260));
                    // A null from either pick ends the loop early, so the user can stop before
                    // dbseries picks.
                    if (input == null || point == null) break;
                    picked++;
                    k2.Add(point[0]);
                    k2.Add(point[1]);
                    double[] s = new double[4];
                    s[0] = input[0];
                    s[1] = input[1];
                    dx = Math.Abs(point[0] - input[0]);
                    dy = Math.Abs(point[1] - input[1]);
                    // Symmetric uses the straight distance and draws to the real second point.
                    // Otherwise the longer axis wins and the line is snapped flat. For example,
                    // from (0,0) to (3000,400): symmetric gives 3.027; otherwise dx wins, giving
                    // 3.0 and an end at (3000,0).
                    if (chkSymmetric.Checked)
                    {
                        resultGrid[0, x].Value = Math.Round(Math.Sqrt(dx * dx + dy * dy) / 1000d, 3);
                        s[2] = point[0];
                        s[3] = point[1];
                    }
                    else
                    {
                        resultGrid[0, x].Value = Math.Round((dx > dy ? dx : dy) / 1000d, 3);
                        s[2] = dx > dy ? point[0] : s[0];
                        s[3] = dx > dy ? s[1] : point[1];
                    }
                    // The midpoint of the drawn segment places the dimension text; the third
                    // coordinate stays 0.
                    double[] st = new double[3];
                    st[0] = (s[0] + s[2]) / 2d;
                    st[1] = (s[1] + s[3]) / 2d;
                    objAcad.DimensionText(ResourceStrings.Get(3270), resultGrid[0, x].Value.ToString(), st, Publics.GlobalSetup.bzzg, objAcad.PointToRadian(input, point));
                    objAcad.DrawPolyLine(ResourceStrings.Get(3280), s, Publics.GlobalSetup.hxxk * 2f, -1, -1f);
                    resultGrid[1, x].Value = size;
                    resultGrid[2, x].Value = c_setup.RowSpacing;
                }
                // Each section reported by MB_NormalPositionSection replaces the size of the first
                // row whose second point has a larger x+y sum. For example, a section at (100,200)
                // has sum 300; against pairs (50,100) = 150 and (400,0) = 400 it lands in row 1.
                if (picked > 1)
                {
                    List<string[]> sec_info = objAcad.MB_NormalPositionSection(Publics.GlobalSetup.sqhwzys);
                    for (int cx = 0; cx < sec_info.Count; cx++)
                    {
                        string[] sec = sec_info[cx];
                        dx = double.Parse(sec[2]);
                        dy = double.Parse(sec[3]);
                        for (int i = 0; i < k2.Count; i += 2)
                        {
                            if (dx + dy < k2[i] + k2[i + 1])
                            {
                                resultGrid[1, i / 2].Value = double.Parse(sec[0]) / 1000d + ResourceStrings.Get(3290) + double.Parse(sec[1]) / 1000d;
                                break;
                            }
                        }
                    }
                }
                if (gmName != "")
                {
                    PickSecondBeam(gmName, size);
                }
            }
            catch
            {
            }
            TopMost = true;
        }

        private void PickSecondBeam(string gm, string size)
        {
            // Runs one pass when gm equals the resource string, and two passes otherwise.
            int count = 1;
            if (gm != ResourceStrings.Get(3296))
            {
                count = 2;
            }
            double dx = 0d;
            double dy = 0d;
            double length = 0d;
            for (int x = 0; x < count; x++)
            {
                var input = objAcad.ClickSelectPoint(ResourceStrings.Get(3302));
                var point = objAcad.ClickSelectPoint(input, ResourceStrings.Get(3322));
                k2.Add(point[0]);
                k2.Add(point[1]);
                double[] s = new double[4];
                s[0] = input[0];
                s[1] = input[1];
                dx = Math.Abs(point[0] - input[0]);
                dy = Math.Abs(point[1] - input[1]);
                if (chkSymmetric.Checked)
                {
                    length = Math.Round(Math.Sqrt(dx * dx + dy * dy) / 1000d, 3);
                    s[2] = point[0];
                    s[3] = point[1];
                }
                else
                {
                    length = Math.Round((dx > dy ? dx : dy) / 1000d, 3);
                    s[2] = dx > dy ? point[0] : s[0];
                    s[3] = dx > dy ? s[1] : point[1];
                }
                double[] st = new double[3];
                st[0] = (s[0] + s[2]) / 2d;
                st[1] = (s[1] + s[3]) / 2d;
                objAcad.DimensionText(ResourceStrings.Get(3342), length.ToString(), st, Publics.GlobalSetup.bzzg, objAcad.PointToRadian(input, point));
                objAcad.DrawPolyLine(ResourceStrings.Get(3352), s, Publics.GlobalSetup.hxxk * 2f, -1, -1f);
                // A pick whose start has a larger x+y sum than the first stored point goes to rows
                // 3–5, otherwise to rows 0–2. Export reads column 3 at exactly these two blocks.
                int row = 0;
                if (s[0] + s[1] > k2[0] + k2[1])
                {
                    row = 3;
                }
                double[] pos = objAcad.MB_NormalPositionSection_tiao(Publics.GlobalSetup.sqhwzys);
                resultGrid[3, row].Value = length;
                // Uses the reported position size only when both values are positive, and falls
                // back to the main beam's size otherwise.
                if (pos[0] > 0d && pos[1] > 0d)
                {
                    resultGrid[3, 1 + row].Value = pos[0] / 1000d + ResourceStrings.Get(3362) + pos[1] / 1000d;
                }
                else
                {
                    resultGrid[3, 1 + row].Value = size;
                }
                resultGrid[3, 2 + row].Value = c_setup.RowSpacing;
            }
        }

        private DataTable Table_head()
        {
            DataTable t = new DataTable();
            t.Columns.Add(ResourceStrings.Get(3368), typeof(string));
            t.Columns.Add(ResourceStrings.Get(3376), typeof(string));
            t.Columns.Add(ResourceStrings.Get(3384), typeof(string));
            t.Columns.Add(ResourceStrings.Get(3392), typeof(string));
            DataRow r;
            // Stops at the first row whose column 0 is empty, which is why the blank seed rows
            // matter.
            for (int i = 0; resultGrid[0, i].Value != null && resultGrid[0, i].Value.ToString() != ""; i++)
            {
                r = t.NewRow();
                r[ResourceStrings.Get(3404)] = resultGrid[0, i].Value;
                r[ResourceStrings.Get(3412)] = resultGrid[1, i].Value;
                r[ResourceStrings.Get(3420)] = resultGrid[2, i].Value;
                // The fourth column starts as the row's column 0 value; the merge below
                // concatenates into it.
                r[ResourceStrings.Get(3428)] = resultGrid[0, i].Value;
                t.Rows.Add(r);
            }
            DataView dav = t.DefaultView;
            dav.Sort = ResourceStrings.Get(3440);
            DataTable table1 = dav.ToTable();
            var last = table1.Rows.Count;
            string key1 = table1.Rows[last - 1][ResourceStrings.Get(3470)].ToString();
            string key2 = table1.Rows[last - 1][ResourceStrings.Get(3478)].ToString();
            // Walks upward and compares each row with the keys of the row below. On a match, the
            // lower row's value is appended and the lower row is removed, so a run collapses into
            // its top row. For example, three equal rows r0, r1 and r2 become one row holding r0,
            // r1 and r2's values joined.
            for (int i = last - 2; i >= 0; i--)
            {
                if (string.Equals(key1, table1.Rows[i][ResourceStrings.Get(3486)].ToString()) &&
                    string.Equals(key2, table1.Rows[i][ResourceStrings.Get(3494)].ToString()))
                {
                    DataRow row = table1.Rows[i];
                    row[ResourceStrings.Get(3502)] = row[ResourceStrings.Get(3514)] + ResourceStrings.Get(3526) + table1.Rows[i + 1][ResourceStrings.Get(3532)].ToString();
                    table1.Rows.RemoveAt(i + 1);
                }
                else
                {
                    key1 = table1.Rows[i][ResourceStrings.Get(3544)].ToString();
                    key2 = table1.Rows[i][ResourceStrings.Get(3552)].ToString();
                }
            }
            return table1;
        }

        private void btn_export_Click(object sender, EventArgs e)
        {
            if (resultGrid[1, 0].Value == null || resultGrid[0, 0].Value == null)
            {
                return;
            }
            objAcad.SetWindow(1);
            DataTable dtb = Table_head();
            string beams = "";
            string sizes = "";
            string notes = "";
            string label = "";
            string dbname = "";
            string spec = "";
            double dw = 0d;
            for (int i = 0; i < dtb.Rows.Count; i++)
            {
                // Expects column 1 in the form name*value, and subtracts column 2 from the value.
                // For example, "0.3*0.6" with 0.1 gives dbname "0.3" and dw 0.5.
                string[] parts = dtb.Rows[i][1].ToString().Split('*');
                dbname = parts[0];
                dw = Math.Round(float.Parse(parts[1]) - float.Parse(dtb.Rows[i][2].ToString()), 2);
                spec = dbname + ResourceStrings.Get(3560) + dw;
                string[] marks = dtb.Rows[i][ResourceStrings.Get(3566)].ToString().Split('+');
                // A single mark is used as the label as it is. A merged '+' list is wrapped in
                // resource strings, and its count doubled goes into the beams entry in one branch.
                if (marks.Length <= 1)
                {
                    label = dtb.Rows[i][ResourceStrings.Get(3602)].ToString();
                }
                else
                {
                    label = ResourceStrings.Get(3578) + dtb.Rows[i][ResourceStrings.Get(3584)].ToString() + ResourceStrings.Get(3596);
                }
                if (txtSectionName.Text.Contains(ResourceStrings.Get(3614)))
                {
                    beams = string.Concat(new object[] { beams, ResourceStrings.Get(3656), dbname, ResourceStrings.Get(3664), dw, ResourceStrings.Get(3670), label, ResourceStrings.Get(3682), spec, ResourceStrings.Get(3688), marks.Length * 2 });
                }
                else
                {
                    beams = string.Concat(new object[] { beams, ResourceStrings.Get(3622), dbname, ResourceStrings.Get(3630), dw, ResourceStrings.Get(3636), dtb.Rows[i][ResourceStrings.Get(3648)].ToString() });
                }
                sizes = string.Concat(new string[] { sizes, ResourceStrings.Get(3694), spec, ResourceStrings.Get(3700), label });
                notes = string.Concat(new string[] { notes, ResourceStrings.Get(3706), dbname, ResourceStrings.Get(3712), label });
            }
            if (gmName != "")
            {
                // Reads the second-beam blocks at rows 0 and 3 of column 3 and skips any block
                // that was never filled.
                for (int i = 0; i < 6; i += 3)
                {
                    if (resultGrid[3, i].Value == null)
                    {
                        continue;
                    }
                    string[] parts = resultGrid[3, i + 1].Value.ToString().Split('*');
                    dbname = parts[0];
                    dw = Math.Round(float.Parse(parts[1]) - float.Parse(resultGrid[3, i + 2].Value.ToString()), 2);
                    spec = dbname + ResourceStrings.Get(3718) + dw;
                    label = resultGrid[3, i].Value.ToString();
                    beams = string.Concat(new object[] { beams, ResourceStrings.Get(3724), dbname, ResourceStrings.Get(3732), dw, ResourceStrings.Get(3738), label });
                    sizes = string.Concat(new string[] { sizes, ResourceStrings.Get(3750), spec, ResourceStrings.Get(3756), label });
                    notes = string.Concat(new string[] { notes, ResourceStrings.Get(3762), dbname, ResourceStrings.Get(3768), label });
                }
            }
            CadQuantityExporter muban = new CadQuantityExporter();
            // Substring(1) drops the first character of each list, which comes from the prefix
            // added before the first entry. txtWidth must parse as an int, which it does after
            // generating. The grid is then reset.
            muban.DataToDataGridView(DGV, chkIncludeSection.Checked, txtSectionName.Text, int.Parse(txtWidth.Text), beams.Substring(1), sizes.Substring(1), notes.Substring(1), "");
            cls();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Connects btnGenerate to btn_auto_Click, btnExport to btn_export_Click, and wires Load
        /// and FormClosing. The column order colMark, colLength, colLoad, colNote gives the indices
        /// 0–3 that the handlers use.
        /// </summary>
        private void InitializeComponent()
        {
            DataGridViewCellStyle dataGridViewCellStyle1 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle2 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle3 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle4 = new DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BeamForm));
            chkShowDimensions = new CheckBox();
            chkIncludeSection = new CheckBox();
            btnGenerate = new Button();
            btnExport = new Button();
            chkSymmetric = new CheckBox();
            txtWidth = new TextBox();
            lblWidth = new Label();
            txtSectionName = new TextBox();
            lblSection = new Label();
            resultGrid = new DataGridView();
            colMark = new DataGridViewTextBoxColumn();
            colLength = new DataGridViewTextBoxColumn();
            colLoad = new DataGridViewTextBoxColumn();
            colNote = new DataGridViewTextBoxColumn();
            ((System.ComponentModel.ISupportInitialize)resultGrid).BeginInit();
            SuspendLayout();
            // 
            // chkShowDimensions
            // 
            chkShowDimensions.AutoSize = true;
            chkShowDimensions.Font = new Font(ResourceStrings.Get(3774), 9F, FontStyle.Regular, GraphicsUnit.Point, (byte)134);
            chkShowDimensions.Location = new Point(263, 60);
            chkShowDimensions.Margin = new Padding(1);
            chkShowDimensions.Name = ResourceStrings.Get(3782);
            chkShowDimensions.Size = new Size(89, 19);
            chkShowDimensions.TabIndex = 124;
            chkShowDimensions.Text = ResourceStrings.Get(3804);
            chkShowDimensions.UseVisualStyleBackColor = true;
            // 
            // chkIncludeSection
            // 
            chkIncludeSection.AutoSize = true;
            chkIncludeSection.Location = new Point(129, 60);
            chkIncludeSection.Margin = new Padding(4, 4, 4, 4);
            chkIncludeSection.Name = ResourceStrings.Get(3816);
            chkIncludeSection.Size = new Size(114, 21);
            chkIncludeSection.TabIndex = 123;
            chkIncludeSection.Text = ResourceStrings.Get(3838);
            chkIncludeSection.UseVisualStyleBackColor = true;
            // 
            // btnGenerate
            // 
            btnGenerate.ForeColor = Color.Blue;
            btnGenerate.Location = new Point(259, 19);
            btnGenerate.Margin = new Padding(4, 4, 4, 4);
            btnGenerate.Name = ResourceStrings.Get(3854);
            btnGenerate.Size = new Size(120, 35);
            btnGenerate.TabIndex = 115;
            btnGenerate.Text = ResourceStrings.Get(3866);
            btnGenerate.UseVisualStyleBackColor = true;
            btnGenerate.Click += new EventHandler(btn_auto_Click);
            // 
            // btnExport
            // 
            btnExport.ForeColor = Color.Blue;
            btnExport.Location = new Point(387, 19);
            btnExport.Margin = new Padding(4, 4, 4, 4);
            btnExport.Name = ResourceStrings.Get(3878);
            btnExport.Size = new Size(120, 35);
            btnExport.TabIndex = 122;
            btnExport.Text = ResourceStrings.Get(3892);
            btnExport.UseVisualStyleBackColor = true;
            btnExport.Click += new EventHandler(btn_export_Click);
            // 
            // chkSymmetric
            // 
            chkSymmetric.AutoSize = true;
            chkSymmetric.Location = new Point(43, 60);
            chkSymmetric.Margin = new Padding(4, 4, 4, 4);
            chkSymmetric.Name = ResourceStrings.Get(3906);
            chkSymmetric.Size = new Size(72, 21);
            chkSymmetric.TabIndex = 121;
            chkSymmetric.Text = ResourceStrings.Get(3928);
            chkSymmetric.UseVisualStyleBackColor = true;
            // 
            // txtWidth
            // 
            txtWidth.Location = new Point(187, 25);
            txtWidth.Margin = new Padding(4, 4, 4, 4);
            txtWidth.Name = ResourceStrings.Get(3938);
            txtWidth.Size = new Size(52, 22);
            txtWidth.TabIndex = 120;
            txtWidth.TextAlign = HorizontalAlignment.Center;
            // 
            // lblWidth
            // 
            lblWidth.AutoSize = true;
            lblWidth.Location = new Point(147, 29);
            lblWidth.Margin = new Padding(4, 0, 4, 0);
            lblWidth.Name = ResourceStrings.Get(3958);
            lblWidth.Size = new Size(36, 17);
            lblWidth.TabIndex = 119;
            lblWidth.Text = ResourceStrings.Get(3974);
            // 
            // txtSectionName
            // 
            txtSectionName.Location = new Point(67, 25);
            txtSectionName.Margin = new Padding(4, 4, 4, 4);
            txtSectionName.Name = ResourceStrings.Get(3982);
            txtSectionName.Size = new Size(71, 22);
            txtSectionName.TabIndex = 118;
            txtSectionName.TextAlign = HorizontalAlignment.Center;
            // 
            // lblSection
            // 
            lblSection.AutoSize = true;
            lblSection.Location = new Point(24, 29);
            lblSection.Margin = new Padding(4, 0, 4, 0);
            lblSection.Name = ResourceStrings.Get(4002);
            lblSection.Size = new Size(36, 17);
            lblSection.TabIndex = 117;
            lblSection.Text = ResourceStrings.Get(4018);
            // 
            // resultGrid
            // 
            resultGrid.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            resultGrid.Columns.AddRange(new DataGridViewColumn[] { colMark, colLength, colLoad, colNote });
            resultGrid.EditMode = DataGridViewEditMode.EditOnEnter;
            resultGrid.Location = new Point(27, 87);
            resultGrid.Margin = new Padding(4, 4, 4, 4);
            resultGrid.Name = ResourceStrings.Get(4026);
            resultGrid.RowTemplate.Height = 23;
            resultGrid.Size = new Size(495, 304);
            resultGrid.TabIndex = 116;
            // 
            // colMark
            // 
            dataGridViewCellStyle1.Alignment = DataGridViewContentAlignment.MiddleCenter;
            colMark.DefaultCellStyle = dataGridViewCellStyle1;
            colMark.HeaderText = ResourceStrings.Get(4056);
            colMark.Name = ResourceStrings.Get(4070);
            colMark.Width = 80;
            // 
            // colLength
            // 
            dataGridViewCellStyle2.Alignment = DataGridViewContentAlignment.MiddleCenter;
            colLength.DefaultCellStyle = dataGridViewCellStyle2;
            colLength.HeaderText = ResourceStrings.Get(4088);
            colLength.Name = ResourceStrings.Get(4102);
            colLength.Width = 80;
            // 
            // colLoad
            // 
            dataGridViewCellStyle3.Alignment = DataGridViewContentAlignment.MiddleCenter;
            colLoad.DefaultCellStyle = dataGridViewCellStyle3;
            colLoad.HeaderText = ResourceStrings.Get(4120);
            colLoad.Name = ResourceStrings.Get(4132);
            colLoad.Width = 70;
            // 
            // colNote
            // 
            dataGridViewCellStyle4.Alignment = DataGridViewContentAlignment.MiddleCenter;
            colNote.DefaultCellStyle = dataGridViewCellStyle4;
            colNote.HeaderText = ResourceStrings.Get(4150);
            colNote.Name = ResourceStrings.Get(4164);
            colNote.Width = 80;
            // 
            // BeamForm
            // 
            AutoScaleDimensions = new SizeF(8F, 16F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(549, 417);
            Controls.Add(chkShowDimensions);
            Controls.Add(chkIncludeSection);
            Controls.Add(btnGenerate);
            Controls.Add(btnExport);
            Controls.Add(chkSymmetric);
            Controls.Add(txtWidth);
            Controls.Add(lblWidth);
            Controls.Add(txtSectionName);
            Controls.Add(lblSection);
            Controls.Add(resultGrid);
            Icon = (Icon)resources.GetObject(ResourceStrings.Get(4182));
            Margin = new Padding(4, 4, 4, 4);
            MaximizeBox = false;
            MinimizeBox = false;
            Name = ResourceStrings.Get(4206);
            Text = ResourceStrings.Get(4226);
            FormClosing += new FormClosingEventHandler(CretBeamRF_FormClosing);
            Load += new EventHandler(CretBeamRF_Load);
            ((System.ComponentModel.ISupportInitialize)resultGrid).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
