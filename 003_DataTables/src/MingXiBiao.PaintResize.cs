/*
 * Paints a merged row of the grid and tracks row and column resizes. PaintMergedRow draws one band
 * across sum_length, the summed width of the visible columns, with either a base64 image or a line
 * of text. The column-width handler recomputes sum_length, so later merged-row paints use the new
 * width. The mouse-down handler stores the pointer position, and both resize handlers place their
 * tooltip relative to it.
 */
using System;
using System.IO;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void PaintMergedRow(DataGridViewCellPaintingEventArgs e, int rowIndex, int columnIndex, string text)
        {
            // Only the column displayed first paints, using the full width sum_length, so the
            // whole row is drawn once across the other cells.
            if (Columns[columnIndex].DisplayIndex != 0)
            {
                return;
            }

            Rectangle rig = new Rectangle(e.CellBounds.X, e.CellBounds.Y, sum_length, e.CellBounds.Height);
            // This rectangle is one pixel up and to the left of rig, so the border lands on the
            // grid lines next to the row.
            Rectangle rg = new Rectangle(e.CellBounds.X - 1, e.CellBounds.Y - 1, sum_length, e.CellBounds.Height);
            BufferedGraphicsContext currentContext = BufferedGraphicsManager.Current;
            // Everything is drawn into an off-screen buffer the size of rig, then shown in a
            // single Render call.
            BufferedGraphics myBuffer = currentContext.Allocate(e.Graphics, rig);
            SolidBrush sy = new SolidBrush(e.CellStyle.BackColor);
            SolidBrush brush4 = new SolidBrush(GridColor);
            Pen tstPen = new Pen(brush4, 1f);

            if ((e.State & DataGridViewElementStates.Selected) == DataGridViewElementStates.Selected)
            {
                myBuffer.Graphics.FillRectangle(SystemBrushes.Highlight, rig);
            }
            else
            {
                myBuffer.Graphics.FillRectangle(sy, rig);
            }

            // Text longer than 200 characters is read as a base64 image. Shorter non-empty text is
            // drawn as text. Empty text gets only the background and the border.
            if (text.Length > 200)
            {
                try
                {
                    Bitmap im = (Bitmap)Image.FromStream(new MemoryStream(Convert.FromBase64String(text)));
                    int Y = 0;
                    if (rowProp.ImageAlign == "")
                    {
                        // An empty alignment takes the default from TableSetup.Hsx_tpdq, and that
                        // value is written back onto rowProp.
                        rowProp.ImageAlign = TableSetup.Hsx_tpdq;
                    }
                    string zy = rowProp.ImageAlign.Length > 1 ? rowProp.ImageAlign.Substring(1) : "";
                    if (rowProp.ImageAlign.StartsWith("居中"))
                    {
                        Y = (sum_length - im.Width) / 2 + TextToInt(zy);
                    }
                    else if (rowProp.ImageAlign.StartsWith("左对齐"))
                    {
                        Y = zy != "" ? TextToInt(zy) : 20;
                    }
                    else if (rowProp.ImageAlign.StartsWith("右对齐"))
                    {
                        // For example, with sum_length 600, an image 200 wide and an empty zy, Y =
                        // 600 - 200 - 20 = 380.
                        Y = sum_length - im.Width + (zy != "" ? TextToInt(zy) : -20);
                    }
                    myBuffer.Graphics.DrawImage(im, e.CellBounds.X + Y, e.CellBounds.Y + 1, im.Width, im.Height);
                    // The first successful image paint sets Merge and writes rowProp's string form
                    // into the "合并" cell. Later paints skip this.
                    if (!rowProp.Merge)
                    {
                        rowProp.Merge = true;
                        this["合并", rowIndex].Value = rowProp + "";
                    }
                }
                catch
                {
                    // Any failure in decoding, loading or placing the image writes a message into
                    // the "更新" cell instead.
                    this["更新", rowIndex].Value = "图片缺版丢失，请重作";
                }
            }
            else if (text.Length > 0)
            {
                Font ff = new Font("微软雅黑", rowProp.FontSize, FontStyle.Regular);
                // For example, with a cell at Y 100, height 40 and font size 12, CeShiY = 100 +
                // (40 - 12) / 2 - 3 = 111.
                int CeShiY = e.CellBounds.Y + (e.CellBounds.Height - rowProp.FontSize) / 2 - 3;
                int X = e.CellBounds.X + 30;
                if (rowProp.FontAlign == "居中")
                {
                    X = sum_length / 2 + 40;
                    StringFormat stf = new StringFormat();
                    stf.Alignment = StringAlignment.Center;
                    myBuffer.Graphics.DrawString(text, ff, Brushes.Black, X, CeShiY, stf);
                }
                else
                {
                    myBuffer.Graphics.DrawString(text, ff, Brushes.Black, X, CeShiY, StringFormat.GenericDefault);
                }
            }

            myBuffer.Graphics.DrawRectangle(tstPen, rg);
            myBuffer.Render(e.Graphics);
            myBuffer.Dispose();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void dgv1_RowHeightChanged(object sender, DataGridViewRowEventArgs e)
        {
            // The handler does nothing unless the shared flag E_dgv.bool_up is set.
            if (!E_dgv.bool_up)
            {
                return;
            }
            shezhihanggeshi(this, e.Row.Index, "增高行的高", null, "");
            TableSetup.bool_save = true;
            tip1.Show("小的每该的行：" + Rows[e.Row.Index].Height, this, mouseDownX + 10, mouseDownY - 25);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void dgv1_ColumnWidthChanged(object sender, DataGridViewColumnEventArgs e)
        {
            if (!E_dgv.bool_up)
            {
                return;
            }
            // Lb_lk records the width of every column, hidden ones included. sum_length counts
            // only the visible columns.
            sum_length = 0;
            for (int X = 0; X < ColumnCount; X++)
            {
                Publics.GlobalSetup.Lb_lk[X] = Columns[X].Width;
                if (Columns[X].Visible)
                {
                    sum_length += Columns[X].Width;
                }
            }
            if (Publics.EssInfo.xtxsbl > 1f)
            {
                // When xtxsbl is above 1, each stored width is divided by it and passed to ceiling
                // with 1. For example, a width of 150 at a scale of 1.5 becomes ceiling(100, 1).
                for (int X = 0; X < Publics.GlobalSetup.Lb_lk.Length; X++)
                {
                    Publics.GlobalSetup.Lb_lk[X] = ceiling(Publics.GlobalSetup.Lb_lk[X] / Publics.EssInfo.xtxsbl, 1);
                }
            }
            tip1.Show("小的每该的列：" + Columns[e.Column.Index].Width, this, mouseDownX - 25, mouseDownY - 25);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void MingXiBiao_MouseDown(object sender, MouseEventArgs e)
        {
            // Control-relative coordinates, used to position the tooltips in the resize handlers.
            mouseDownX = e.X;
            mouseDownY = e.Y;
        }
    }
}
