/*
 * Keeps a list of common texts loaded from a serialized DataTable file and lets the user apply
 * them with a double-click. In text mode, a double-click writes the text into the current cell of
 * the caller's grid and moves down one row. Otherwise, it queues the text in Mv, and
 * btnInsert_Click places the queued texts in CAD as stacked dimension texts. Edits to the list are
 * saved back to the file on close.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Publics;
using System.Media;

namespace DataTables
{
    public partial class CommonText : System.Windows.Forms.Form
    {
        /// <summary>
        /// gjb is the grid that receives texts in text mode.
        /// </summary>
        public CommonText(DataGridView gjb)
        {
            InitializeComponent();
            gv = gjb;
            ConFile = EssInfo.szPath + "\\共同文字.txt";
            Mv = new List<string>();
            DB = new DataTable();
            Changed = false;
        }

        Methods vb = new Methods();
        DataGridView gv5;
        DataGridView gv;
        SoundPlayer sp = new SoundPlayer(EssInfo.confPath + "\\zhuangshi\\Gole.wav");
        bool Changed = false;
        string ConFile;
        /// <summary>
        /// Texts queued while text mode is off; btnInsert_Click consumes and then clears them.
        /// </summary>
        List<string> Mv;
        DataTable DB;

        private void CommonText_Load(object sender, EventArgs e)
        {
            this.Location = new Point(10, 50);
            gv5 = dgvTexts;
            // The file's first column is hidden and the next two are shown, so the table must hold
            // at least three columns.
            DB = vb.BinaryDeserialize(ConFile) as DataTable;
            gv5.DataSource = DB.DefaultView;
            gv5.Columns[0].Visible = false;
            gv5.Columns[1].Width = vb.ceiling(150 * EssInfo.xtxsbl, 1);
            gv5.Columns[2].Width = vb.ceiling(150 * EssInfo.xtxsbl, 1);
            gv5.Columns[1].SortMode = DataGridViewColumnSortMode.NotSortable;
            gv5.Columns[2].SortMode = DataGridViewColumnSortMode.NotSortable;
            gv5.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
            chkMoveLabel.Checked = true;
            chkMoveRow.Checked = true;
            txtOffset.Text = "";
            // Row deletions do not raise CellValueChanged, so they mark the list dirty separately.
            gv5.UserDeletedRow += (s, ev) => Changed = true;
        }

        private void CommonText_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Changed is set by cell edits and row deletions, so an untouched list is not rewritten.
            if (!Changed) return;
            DB = vb.DataGridViewToDataTable(dgvTexts) as DataTable;
            vb.BinarySerialize(ConFile, DB);
        }

        private void dgvTexts_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            Changed = true;
        }

        private void dgvTexts_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            // When both boxes are checked, text mode wins and nothing is queued.
            if (!chkMoveText.Checked && !chkMoveLabel.Checked) return;
            int rwindex = e.RowIndex;
            int clindex = e.ColumnIndex;
            if (rwindex < 0 || clindex < 0) return;
            string cmv = Convert.ToString(gv5[clindex, rwindex].Value);
            if (cmv == "") return;
            if (chkMoveText.Checked)
            {
                int rx = gv.CurrentCell == null ? -1 : gv.CurrentCell.RowIndex;
                int cmindex = gv.CurrentCell == null ? -1 : gv.CurrentCell.ColumnIndex;
                if (rx > -1)
                {
                    // The text replaces the cell when appending is off or the cell is empty;
                    // otherwise it is joined with "@", so "A" then "B" gives "A@B".
                    if (!chkMoveRow.Checked || gv[cmindex, rx].Value == null || gv[cmindex, rx].Value.ToString() == "")
                    {
                        gv[cmindex, rx].Value = cmv;
                    }
                    else
                    {
                        gv[cmindex, rx].Value = gv[cmindex, rx].Value.ToString() + "@" + cmv;
                    }
                    // Stepping down lets repeated double-clicks fill a column; on the last row the
                    // cell stays put.
                    if (rx + 1 < gv.RowCount) gv.CurrentCell = gv[cmindex, rx + 1];
                }
            }
            else
            {
                Mv.Add(cmv);
            }
            sp.Play();
        }

        private void btnInsert_Click(object sender, EventArgs e)
        {
            if (Mv.Count <= 0) return;
            try
            {
                // Blank or non-numeric text throws here before the dialog closes; the catch
                // reports it, and the queue is still cleared below.
                int offst = int.Parse(txtOffset.Text);
                // Closing raises FormClosing, so list edits are saved before the CAD work starts.
                this.Close();
                Acad Cad = new Publics.Acad();
                if (!Cad.ConnectCAD(null)) return;
                double[] picpt = (double[])Cad.ClickSelectPoint("pickpoint!@!");
                for (int i = 0; i < Mv.Count; i++)
                {
                    // With offst 50 and a picked y of 1000, texts land at y=850, 700, and so on.
                    picpt[1] -= offst + 100;
                    Cad.DimensionText("", Mv[i], picpt, offst, 0d);
                }
            }
            catch (Exception ex) { MessageBox.Show(ex.Message); }
            // This runs after success or failure, so queued texts never carry over.
            Mv.Clear();
        }
    }
}
