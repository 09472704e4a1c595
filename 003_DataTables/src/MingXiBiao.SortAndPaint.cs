/*
 * Orders small arrays of numeric strings according to a sort-type key, and custom-paints cells of
 * this grid. SortByInt uses that key, and which array is longer, to order, trim or shift values
 * into the target array. The cell-painting handler caches row text and row properties in
 * paintedRow, paintedRowText and rowProp, so only the first painted cell of a row reads them.
 * Merged rows go to PaintMergedRow, and column 1 is drawn through an off-screen buffer with an
 * optional diagram.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Ediagram;

namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {
        /// <summary>
        /// Fills and returns the SortInt array it was given. Values are compared by their
        /// Publics.Safe.ToInt result, but the original strings are what get copied.
        /// </summary>
        private string[] SortByInt(string SortType, ref string[] SortInt, string[] Int) 
        {
            string max = "", min = "";
            int i, k;

            // With equal lengths, only the first two slots change, and only for two keys; any
            // other key returns SortInt untouched.
            if (SortInt.Length == Int.Length)
            {
                if (SortType == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(17092))
                {
                    if (Publics.Safe.ToInt(Int[0]) != Publics.Safe.ToInt(Int[1]))
                    {
                        // Descending: Int {"3","7"} makes SortInt {"7","3"}. If the two values are
                        // equal, SortInt is left as it was.
                        SortInt[0] = Publics.Safe.ToInt(Int[0]) > Publics.Safe.ToInt(Int[1]) ? Int[0] : Int[1];
                        SortInt[1] = Publics.Safe.ToInt(Int[0]) > Publics.Safe.ToInt(Int[1]) ? Int[1] : Int[0];
                    }
                    return SortInt;
                }
                if (SortType == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(17142)
                    && Publics.Safe.ToInt(Int[0]) != Publics.Safe.ToInt(Int[1]))
                {
                    // Ascending counterpart: Int {"7","3"} makes SortInt {"3","7"}.
                    SortInt[0] = Publics.Safe.ToInt(Int[0]) > Publics.Safe.ToInt(Int[1]) ? Int[1] : Int[0];
                    SortInt[1] = Publics.Safe.ToInt(Int[0]) > Publics.Safe.ToInt(Int[1]) ? Int[0] : Int[1];
                }
                return SortInt;
            }

            if (SortInt.Length < Int.Length)
            {
                // When the target is shorter than the source, this key keeps only the larger of
                // the first two values.
                if (SortType == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(17028))
                {
                    SortInt[0] = Publics.Safe.ToInt(Int[0]) > Publics.Safe.ToInt(Int[1]) ? Int[0] : Int[1];
                    return SortInt;
                }
                // Otherwise SortInt takes a window of Int starting at offset k. For Int of length
                // 2 and SortInt of length 1, k = 1 keeps Int[1].
                k = SortType == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(17042) ? 0 : 1;
                for (i = 0; i < SortInt.Length; i++)
                    SortInt[i] = Int[i + k];
                return SortInt;
            }

            // When the target is longer, this key writes min, max, min and needs three slots. With
            // one input value, max is Int[0] and min stays empty.
            if (SortType == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(16952))
            {
                max = Int[0];
                min = "";
                if (Int.Length > 1)
                {
                    max = Publics.Safe.ToInt(Int[0]) > Publics.Safe.ToInt(Int[1]) ? Int[0] : Int[1];
                    min = Publics.Safe.ToInt(Int[0]) > Publics.Safe.ToInt(Int[1]) ? Int[1] : Int[0];
                }
                SortInt[0] = min;
                SortInt[1] = max;
                SortInt[2] = min;
                return SortInt;
            }

            // Copies all of Int starting at slot k, so with k = 1, an Int of 2 fills slots 1 and 2
            // of a three-slot SortInt and leaves slot 0 unchanged.
            k = SortType == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(16978) ? 0 : 1;
            for (i = 0; i < Int.Length; i++)
                SortInt[i + k] = Int[i];
            return SortInt;
        }

        /// <summary>
        /// Header cells have a negative index and keep default painting. Handled is set only for
        /// merged rows and for column 1 after it paints successfully.
        /// </summary>
        void dataGridView2_CellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            int nLpt = e.RowIndex;
            int nCol = e.ColumnIndex;
            if (nCol < 0 || nLpt < 0)
                return;

            // Row-level values are read once when the row index changes and are then reused by
            // that row's other cells.
            if (paintedRow != nLpt)
            {
                if (this[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(17192), nLpt].Value == null)
                {
                    paintedRowText = "";
                }
                else
                    paintedRowText = this[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(17192), nLpt].Value.ToString();

                rowProp = null;
                // rowProp stays null unless that cell holds a byte array.
                if (this[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(17216), nLpt].Value is byte[])
                    rowProp = RowProp.Read_RowProp((byte[])this[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(17242), nLpt].Value);
                paintedRow = nLpt;
            }

            // Rows where both checked cells and the row text are empty get default painting.
            if (string.Concat(this[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(17268), nLpt].Value,
                    this[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(17286), nLpt].Value) == ""
                && paintedRowText == "")
                return;

            // Merged rows are drawn by PaintMergedRow in every column, and default painting is suppressed.
            if (rowProp != null && rowProp.Merge == true
                && string.Concat(this[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(17314), nLpt].Value,
                    this[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(17332), nLpt].Value) == "")
            {
                PaintMergedRow(e, nLpt, nCol, paintedRowText);
                e.Handled = true;
                return;
            }

            // Apart from merged rows, only column 1 is custom-drawn.
            if (nCol != 1)
                return;

            try
            {
                SolidBrush Hh = new SolidBrush(e.CellStyle.BackColor);
                BufferedGraphicsContext currentContext;
                BufferedGraphics myBuffer;

                // 拿到当前上下文
                currentContext = BufferedGraphicsManager.Current;
                // 创建新图层
                myBuffer = currentContext.Allocate(e.Graphics, e.ClipBounds);
                Rectangle wwr;
                // Border rectangle is the clip area moved one pixel up and left, with the same
                // size.
                wwr = new Rectangle(e.ClipBounds.X - 1, e.ClipBounds.Y - 1, e.ClipBounds.Width, e.ClipBounds.Height);

                // Selected cells use the system highlight colour; other cells use the style's back
                // colour.
                if ((e.State & DataGridViewElementStates.Selected) != DataGridViewElementStates.Selected)
                    myBuffer.Graphics.FillRectangle(Hh, e.ClipBounds);
                else
                    myBuffer.Graphics.FillRectangle(SystemBrushes.Highlight, e.ClipBounds);

                myBuffer.Graphics.DrawRectangle(new Pen(Color.FromArgb(100, Color.Black), 0.5f),
                    wwr);

                if (this[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(17360), nLpt].Value is byte[])
                {
                    List_diagram w;
                    w = (List_diagram)List_diagram.ExRead(this[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(17390), nLpt].Value);
                    // Centres the diagram vertically: the row height, scaled by
                    // Publics.EssInfo.xtxsbl and passed through ceiling, minus the larger of
                    // diaHeight and TableSetup.Lb_hg, halved.
                    diagramOffsetY = (ceiling(Rows[nLpt].Height / Publics.EssInfo.xtxsbl, 1)
                        - Math.Max(w.diaHeight, TableSetup.Lb_hg)) / 2;
                    diagramOffsetX = ceiling((Columns[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(17420)].Width - 180) / 2, 1);
                    w.Scale = 1d;
                    w.LinktoT_diagram(myBuffer.Graphics, diagramOffsetX, diagramOffsetY, false);

                    // The red stroke needs row text whose integer value is above 10 and whose
                    // characters after the first match one of four fixed strings; each Length
                    // guard keeps Substring in range.
                    if (paintedRowText != "" && Publics.Safe.ToInt(paintedRowText) > 10
                        && ((paintedRowText.Length > 6 && paintedRowText.Substring(1, 6) == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(17450))
                            || (paintedRowText.Length > 4 && paintedRowText.Substring(1, 4) == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(17466))
                            || (paintedRowText.Length > 3 && paintedRowText.Substring(1, 3) == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(17478))
                            || (paintedRowText.Length > 2 && paintedRowText.Substring(1, 2) == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(17488))))
                    {
                        myBuffer.Graphics.DrawLines(new Pen(Color.Red, 6.0f),
                            new Point[] { new Point(6, -3), new Point(-3, 6) });
                    }
                }

                // The buffer is drawn to the screen in one step, and Handled then stops the grid
                // from painting over it.
                myBuffer.Render(e.Graphics);
                myBuffer.Dispose();
                e.Handled = true;
            }
            catch (Exception pp)
            {
                // Only the first three failures show a message. Because Handled stays false, the
                // grid paints those cells itself.
                if (paintErrorsShown < 3)
                {
                    MessageBox.Show(pp.Message, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(17496),
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    paintErrorsShown++;
                }
            }
        }


    }
}
