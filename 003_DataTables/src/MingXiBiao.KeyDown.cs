/*
 * Handles keyboard editing for the MingXiBiao grid. The KeyDown handler maps Ctrl and Alt keys to
 * row actions: duplicating, splitting, deleting and inserting rows, pasting clipboard bitmaps as
 * picture rows, scrolling, and resizing diagram text in the RowPrice column. Each of these actions
 * reuses the shared curRow and curCol fields and the settings in TableSetup. The Enter handler for
 * txt_input either validates plain text or returns the text to an embedded diagram in RowPrice,
 * then reopens that cell for editing.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Ediagram;
using Publics;

namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {

        #region 鼠标键盘操作

        /// <summary>
        /// Runs on every key press in the grid. It ends by setting TableSetup.bool_save for any
        /// key, including keys with no action here.
        /// </summary>
        void MingXiBiao_KeyDown(object e, KeyEventArgs f)
        {
            // Set only by the branches that change rows; the trailing Ctrl+D block depends on it.
            bool handled;
            if (f.Control)
            {
                E_dgv.bool_up = true;
                handled = false;
                curRow = CurrentCell.RowIndex;
                // Ctrl+D on any row but the first selects the row above in place of the current
                // one, so that row is copied and inserted.
                if (curRow > 0 && f.KeyCode == Keys.D)
                {
                    Rows[curRow].Selected = false;
                    Rows[curRow - 1].Selected = true;
                    TableSetup.copyRow = dgvCopySelectedRows(this);
                    dgvInsertCopy(TableSetup.Lb_hg);
                    // When the Fzblgg or Fzblgs settings are off, the copy does not keep these
                    // values.
                    if (!TableSetup.Fzblgg)
                        this[CBale.Rowxuhao, curRow].Value = "";
                    if (!TableSetup.Fzblgs)
                    {
                        this[CBale.Rowzhongliang, curRow].Value = "";
                        this[CBale.Rowje, curRow].Value = "";
                    }
                    CurrentCell = this[0, curRow];
                    Clipboard.SetDataObject(TableSetup.copyRow);
                    handled = true;
                }
                else if (Convert.ToString(this[CBale.Rowchai, curRow].Value) == "" && f.KeyCode == Keys.D2)
                {
                    double total = Convert.ToDouble(this[CBale.Rowshuliang, curRow].Value.ToString());
                    // For a quantity of 7, ceiling receives 3.6 for the upper half and 3.4 for the
                    // lower half.
                    int upper = ceiling(total / 2.0 + 0.1, 1);
                    int lower = ceiling(total / 2.0 - 0.1, 1);
                    Rows[curRow].Selected = true;
                    TableSetup.copyRow = dgvCopySelectedRows(this);
                    dgvInsertCopy(TableSetup.Lb_hg);
                    // The current row gets the upper half and the row below it gets the lower
                    // half. Each row's weight is recomputed right after its quantity is written.
                    this[CBale.Rowshuliang, curRow].Value = upper;
                    WeightCompute(this, curRow);
                    this[CBale.Rowshuliang, curRow + 1].Value = lower;
                    WeightCompute(this, curRow + 1);
                    // Moves past both halves, but no further than index Rows.Count - 2.
                    curRow = Math.Min(Rows.Count - 2, curRow + 2);
                    CurrentCell = this[0, curRow];
                    Clipboard.SetDataObject(TableSetup.copyRow);
                    handled = true;
                }
                else if (f.KeyCode == Keys.Subtract || f.KeyCode == Keys.OemMinus)
                {
                    Rows[curRow].Selected = true;
                    dgvDeleteSelectedRows(this);
                    // After a delete, if curRow now points at the last index, it steps back one
                    // row when it can.
                    if (curRow == Rows.Count - 1 && curRow > 0)
                        curRow--;
                    handled = true;
                }
                else if (f.KeyCode == Keys.Add || f.KeyCode == Keys.Oemplus)
                {
                    Rows[curRow].Selected = true;
                    dgvInsertSelectedRows(TableSetup.Lb_hg);
                    CurrentCell = this[0, curRow];
                    handled = true;
                }
                else if (f.KeyCode == Keys.V || f.KeyCode == Keys.F)
                {
                    IDataObject data = Clipboard.GetDataObject();
                    // Only a bitmap on the clipboard is handled; other clipboard content does
                    // nothing.
                    if (data.GetDataPresent(DataFormats.Bitmap))
                    {
                        Bitmap picture = (Bitmap)data.GetData(DataFormats.Bitmap);
                        Rows.Insert(CurrentCell.RowIndex, 1);
                        // The insert shifts the current row down one, so the new row sits just
                        // above it.
                        int newRow = CurrentCell.RowIndex - 1;
                        Rows[newRow].Height = picture.Height + 3;
                        RowProp rp = new RowProp();
                        rp.RowH = picture.Height + 3;
                        rp.Merge = true;
                        // The row height is also stored in the Rowieee cell, along with the Merge
                        // flag.
                        this[CBale.Rowieee, newRow].Value = RowProp.Write_RowProp(rp, "");
                        // Ctrl+V stores the image as it is, while Ctrl+F first passes it through
                        // RePic at the same size.
                        if (f.KeyCode == Keys.V)
                            this[CBale.RowPrice, newRow].Value = ImageToBytes(picture);
                        else
                            this[CBale.RowPrice, newRow].Value = ImageToBytes(RePic(picture, picture.Width, picture.Height));
                    }
                }
                else if (f.KeyCode == Keys.Down)
                {
                    FirstDisplayedScrollingRowIndex = Rows.Count - 1;
                }
                else if (f.KeyCode == Keys.Up)
                {
                    FirstDisplayedScrollingRowIndex = 0;
                }

                // Runs again after the Ctrl+D branch, with curRow now at the inserted row.
                if (handled && f.KeyCode == Keys.D)
                {
                    if (!TableSetup.Fzblgg)
                        this[CBale.Rowxuhao, curRow].Value = "";
                    if (!TableSetup.Fzblgs)
                    {
                        this[CBale.Rowzhongliang, curRow].Value = "";
                        this[CBale.Rowje, curRow].Value = "";
                    }
                }
            }
            else if (f.Alt && curRow > -1 && curCol > -1 && Columns[curCol].Name == CBale.RowPrice)
            {
                int oldCol = curCol;
                bool zoom = false;
                bool enlarge = false;
                if (f.KeyCode == Keys.Subtract || f.KeyCode == Keys.OemMinus)
                {
                    zoom = true;
                }
                else if (f.KeyCode == Keys.Add || f.KeyCode == Keys.Oemplus)
                {
                    zoom = true;
                    enlarge = true;
                }
                if (zoom)
                {
                    // The diagram is read from the cell, changed, and written back, because the
                    // cell holds its serialized form.
                    Ediagram.List_diagram ldiag = (Ediagram.List_diagram)List_diagram.ExRead(this[CBale.RowPrice, curRow].Value);
                    ldiag.ChangeFontSize(enlarge, 8f);
                    this[CBale.RowPrice, curRow].Value = List_diagram.ExWrite(ldiag);
                    // The row is sized to the taller of the diagram and its text.
                    Rows[curRow].Height = ceiling(Math.Max(ldiag.diaHeight, ldiag.textHeight), 1);
                }
                curCol = oldCol;
            }
            TableSetup.bool_save = true;
        }

        #endregion

        public void leri()
        {
            // Takes the two characters starting at index 1 and stores them in both V7MlUxVQJF and
            // ri.
            string text = "<unreadable>";
            V7MlUxVQJF = text.Substring(1, 2);
            ri = V7MlUxVQJF;
        }

        public void tex_PreviewKeyDown(
object sender, PreviewKeyDownEventArgs e)
        {
            string f;

            if (e.KeyCode != Keys.Enter)
                return;
            txt_input.Visible = false;
            // Cells that hold no byte array fall back to tex_Validating.
            if (!(this[CBale.RowPrice, editRow].Value is byte[]))
            {
                tex_Validating(null, null);
                return;
            }
            f = duanbuwanzhe(Convert.ToString(this[CBale.Rowsh, editRow].Value), Convert.ToString(this[CBale.Rowtf, editRow].Value));

            Ediagram.List_diagram ldiag = (Ediagram.List_diagram)List_diagram.ExRead(this[CBale.RowPrice, editRow].Value);

            // With integer division, a column 300 wide passes 60 to ceiling.
            diagramOffsetX = ceiling((Columns[CBale.RowPrice].Width - 180) / 2, 1);

            // The cell is reopened only when EditX returns 1.
            bool focus = ldiag.EditX(txt_input, editCellLeft + diagramOffsetX, editCellTop + diagramOffsetY, false, f) == 1;
            if (!focus)
                return;

            CurrentCell = this[CBale.RowPrice, editRow];
            DataGridViewEditMode o = this.EditMode;

            // Switches the grid to EditProgrammatically for a moment so BeginEdit can start
            // editing, then restores the original mode.
            this.EditMode = DataGridViewEditMode.EditProgrammatically;
            BeginEdit(false);

            this.EditMode = o;
        }

    }
}
