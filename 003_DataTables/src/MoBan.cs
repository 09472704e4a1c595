/*
 * Grid used as an editable template table: rows whose stored row properties have Merge set are
 * painted as one wide cell showing text or a base64 image, and clicking such a text row opens the
 * floating text box fuweit over it, whose text Validating writes back to that row. Tables are
 * loaded and saved as a Table whose Biao is a JSON list of string arrays, column names first.
 * DataCompute wraps two text columns and sets row heights from the wrapping. The static flag
 * E_dgv.bool_up gates the width and height handlers, and TableSetup.bool_save marks unsaved
 * changes. CellMouseDown must run before Validating, because it sets rowProp, rowjsonchuanti and
 * fuweir.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
namespace DataTables
{
    public partial class MoBan : E_dgv
    {        
        /// <summary>
        /// OpenTable fills these boxes and SaveTable reads them back into the Table's Bianhao,
        /// Xiangtong and BQH. Both methods use them without a null check, so the owner must assign
        /// them first.
        /// </summary>
        public TextBox textBox_ldbh = null, textBox_xtcs = null;
        public TextBox textBox_bqh = null;
        /// <summary>
        /// Gives the defaults for image alignment (Hsx_tpdq), row colour (Lb_bjys) and inserted-row
        /// font size (Hsx_ztdx), and receives Lb_lk_str. Image painting, menu actions, width
        /// changes and saving all dereference it.
        /// </summary>
        public MB_Setup m_setup = null;
        /// <summary>
        /// Used only to turn the column width list into Lb_lk_str.
        /// </summary>
        System.Web.Script.Serialization.JavaScriptSerializer jsss = new System.Web.Script.Serialization.JavaScriptSerializer();

        /// <summary>
        /// Floating editor for merged text rows. It is hidden on every mouse down and on Return,
        /// and CellMouseDown uses it without a null check.
        /// </summary>
        private TextBox fuweit;
        /// <summary>
        /// Pixel position of the overlay: the left edge of the first displayed column and the top
        /// of the clicked cell.
        /// </summary>
        private int fuweix = 0;
        private int fuweiy = 0;
        /// <summary>
        /// Raw row-property text of the row clicked last. Validating writes back only when this
        /// text is longer than 20 characters.
        /// </summary>
        private string rowjsonchuanti = "";
        /// <summary>
        /// Row the overlay edits. Validating writes into this row even if curRow has moved since.
        /// </summary>
        private int fuweir = 0;

        /// <summary>
        /// Takes over painting only for data cells whose content is non-empty and whose row
        /// property parses with Merge set. Handled is set even when the helper draws nothing, so
        /// every other cell of a merged row is suppressed and the first displayed column's wide
        /// rectangle stands for the whole row.
        /// </summary>
        private void dataGridView_CellPainting(object obj, DataGridViewCellPaintingEventArgs e)
        {
            int rowIndex = e.RowIndex;
            int colIndex = e.ColumnIndex;
            if (rowIndex < 0 || colIndex < 0)
                return;

            // string.Concat turns a null Value into "", so empty and null cells both skip custom
            // painting.
            string content = string.Concat(this[Str(73234), rowIndex].Value);
            if (content == "")
                return;

            string propXml = string.Concat(this[Str(73258), rowIndex].Value);
            // rowProp is a shared field. It is only replaced when the stored text is longer than
            // 10 characters; a shorter text marks an unmerged row, whatever rowProp still holds.
            if (propXml.Length > 10)
                rowProp = (RowProp)RowProp.XmlDeserializeRowProp(propXml);

            if (propXml.Length <= 10 || null == rowProp || !rowProp.Merge)
                return;

            dataGridView_CellPainting_r(e, rowIndex, colIndex, content);
            e.Handled = true;
        }

        private void dataGridView_CellPainting_r(DataGridViewCellPaintingEventArgs e, int rowIndex, int colIndex, string content)
        {
            // Only the column shown first (DisplayIndex 0) draws, and it draws across the full
            // visible width PWidth, not its own width.
            if (Columns[colIndex].DisplayIndex != 0)
                return;

            Rectangle fillRect = new Rectangle(e.CellBounds.X, e.CellBounds.Y, TableSetup.PWidth, e.CellBounds.Height);
            // Shifted up-left by one pixel so the frame lies over the grid lines around the row.
            Rectangle frameRect = new Rectangle(e.CellBounds.X - 1, e.CellBounds.Y - 1, TableSetup.PWidth, e.CellBounds.Height);

            BufferedGraphicsContext buff = BufferedGraphicsManager.Current;
            // Drawing goes to an off-screen buffer the size of fillRect and is rendered in one
            // step. Anything drawn outside fillRect is clipped.
            BufferedGraphics bg = buff.Allocate(e.Graphics, fillRect);

            SolidBrush brush = new SolidBrush(e.CellStyle.BackColor);
            SolidBrush backbrush = new SolidBrush(GridColor);
            Pen framePen = new Pen(backbrush, 1f);

            if ((e.State & DataGridViewElementStates.Selected) == DataGridViewElementStates.Selected)
                bg.Graphics.FillRectangle(Brushes.PaleGreen, fillRect);
            else
                bg.Graphics.FillRectangle(brush, fillRect);

            // Content of up to 200 characters is drawn as text. Longer content is taken as a
            // base64 image, which matches CellMouseDown giving no overlay at 200 characters or
            // more.
            if (content.Length <= 200)
            {
                if (content.Length > 0)
                {
                    Font drawFont = new Font(Str(73366), rowProp.FontSize, FontStyle.Regular);
                    // Centres the text vertically by font size, with integer division. Example: Y
                    // 100, height 40, FontSize 12 gives 100 + 28/2 - 3 = 111. CellMouseDown places
                    // the overlay with the same formula.
                    int posY = e.CellBounds.Y + (e.CellBounds.Height - rowProp.FontSize) / 2 - 3;
                    int posX = e.CellBounds.X + 30;
                    // For this alignment the text is centred on PWidth/2 + 40, measured from the
                    // buffer origin rather than from the cell's X. Other alignments start 30
                    // pixels into the cell.
                    if (rowProp.FontAlign == Str(73374))
                    {
                        posX = TableSetup.PWidth / 2 + 40;
                        StringFormat drawFormat = new StringFormat();
                        drawFormat.Alignment = StringAlignment.Center;
                        bg.Graphics.DrawString(content, drawFont, Brushes.Black, posX, posY, drawFormat);
                    }
                    else
                    {
                        bg.Graphics.DrawString(content, drawFont, Brushes.Black, posX, posY, StringFormat.GenericDefault);
                    }
                }
            }
            else
            {
                try
                {
                    // A bad base64 string or a failed decode jumps to the catch below.
                    Bitmap img = (Bitmap)E_dgv.Base64ToBitmap(content);
                    int posX = 0;
                    // An empty alignment is filled from the setup default. The value stays on
                    // rowProp, so later paints see it as set.
                    if (rowProp.ImageAlign == "")
                        rowProp.ImageAlign = m_setup.Hsx_tpdq;

                    // Everything after the first character is a pixel offset read by TextToInt. A
                    // one-character value means no offset.
                    string offset = rowProp.ImageAlign.Length > 1 ? rowProp.ImageAlign.Substring(1) : "";

                    // The first matching test wins. Example with PWidth 600 and an image 200 wide:
                    // centre with offset "10" gives 210, the second branch with no offset gives
                    // 20, the third gives 380. If none matches, posX stays 0.
                    if (rowProp.ImageAlign.Contains(Str(73284)))
                        posX = (TableSetup.PWidth - img.Width) / 2 + TextToInt(offset);
                    else if (rowProp.ImageAlign.Contains(Str(73290)))
                        posX = offset != "" ? TextToInt(offset) : 20;
                    else if (rowProp.ImageAlign.Contains(Str(73296)))
                        posX = TableSetup.PWidth - img.Width + (offset != "" ? TextToInt(offset) : -20);

                    // The image is drawn at its natural size, one pixel below the cell top, so a
                    // part taller than the row is clipped by the buffer.
                    bg.Graphics.DrawImage(img, e.CellBounds.X + posX, e.CellBounds.Y + 1, img.Width, img.Height);
                    img.Dispose();

                    if (!rowProp.Merge)
                    {
                        rowProp.Merge = true;
                        this[Str(73302), rowIndex].Value = RowProp.Write_RowProp(rowProp, Str(73328));
                    }
                }
                catch
                {
                    // On any failure, a column of this row is overwritten with a fixed string
                    // instead of drawing the image.
                    this[Str(73336), rowIndex].Value = Str(73360);
                }
            }

            // The frame is drawn last so the fill and the content do not cover it. The buffer is
            // then copied to the screen and released.
            bg.Graphics.DrawRectangle(framePen, frameRect);
            bg.Render(e.Graphics);
            bg.Dispose();
        }

        private void dataGridView_CellMouseDown(object obj, DataGridViewCellMouseEventArgs e)
        {
            // After a user click, later row-height and column-width changes are recorded again.
            E_dgv.bool_up = true;
            // The overlay is hidden on every click, including header clicks, before anything else
            // is decided.
            fuweit.Visible = false;
            curRow = e.RowIndex;
            curCol = e.ColumnIndex;
            if (curRow <= -1 || curCol <= -1)
                return;

            // Reset so that a row with property text of 10 characters or fewer counts as unmerged.
            rowProp = null;
            rowjsonchuanti = string.Concat(this[Str(73380), curRow].Value);
            if (rowjsonchuanti.Length > 10)
                rowProp = (RowProp)RowProp.XmlDeserializeRowProp(rowjsonchuanti);

            if (null == rowProp || !rowProp.Merge)
                return;

            // Merged rows become read-only so the grid's own editor never opens. Their text is
            // edited only through fuweit.
            Rows[curRow].ReadOnly = true;

            string rowjson = string.Concat(this[Str(73406), curRow].Value);
            // Image rows (200 characters or more) get no overlay.
            if (rowjson.Length >= 200)
                return;

            // Column order on screen can differ from column index, so the column with DisplayIndex
            // 0 is searched. It falls back to 0.
            int firstCol = 0;
            for (int n = 0; n < ColumnCount; n++)
            {
                if (Columns[n].DisplayIndex == 0)
                {
                    firstCol = n;
                    break;
                }
            }

            // GetCellDisplayRectangle returns an empty rectangle for a cell that is not shown,
            // which gives 0 here.
            fuweix = GetCellDisplayRectangle(firstCol, curRow, true).Left;
            fuweiy = GetCellDisplayRectangle(curCol, curRow, true).Top;

            fuweit.Text = rowjson;
            fuweit.BackColor = Color.White;
            fuweit.Font = new Font(Str(73430), rowProp.FontSize);
            // Centred unless the row's FontAlign equals this value, in which case left-aligned.
            if (rowProp.FontAlign != Str(73438))
                fuweit.TextAlign = HorizontalAlignment.Center;
            else
                fuweit.TextAlign = HorizontalAlignment.Left;

            fuweit.Left = fuweix + 30 + ceiling(rowProp.FontSize / 5f + 0.1, 1);
            // Same vertical formula as the painted text, so the overlay covers it. Its width is 80
            // pixels narrower than the painted row.
            fuweit.Top = fuweiy + (Rows[curRow].Height - rowProp.FontSize) / 2 - 3;
            fuweit.Width = TableSetup.PWidth - 80;
            fuweit.Visible = true;
            fuweit.Focus();
            // Puts the caret at the start without selecting the text.
            fuweit.Select(0, 0);
            fuweir = curRow;
        }

        private void dataGridView_RowHeightChanged(object obj, DataGridViewRowEventArgs e)
        {
            // Ignored while bool_up is false, as during OpenTable's loading, so only heights set
            // after a click or during DataCompute are recorded and mark the table dirty.
            if (!E_dgv.bool_up)
                return;
            shezhihanggeshi(this, e.Row.Index, Str(73444), null, Str(73452));
            TableSetup.bool_save = true;
        }

        private void dataGridView_PreviewKeyDown(object obj, PreviewKeyDownEventArgs e)
        {
            if (e.KeyCode != Keys.Return)
                return;
            // Return only hides the overlay. Its text reaches the cell through Validating.
            fuweit.Visible = false;
        }

        private void dataGridView_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (rowjsonchuanti.Length <= 20 || !rowProp.Merge)
                return;
            // Copies the overlay text into a column of the remembered row fuweir.
            this[Str(73460), fuweir].Value = fuweit.Text;
        }

        private void contextMenu_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            // Acts only after a click on a row header: a valid row with column index -1.
            if (curRow <= -1 || curCol != -1)
                return;

            if (ItemText == Str(73484) || ItemText == Str(73492))
            {
                // Re-applies row heights over the block just pasted or inserted. Example: 3 copied
                // rows at curRow 5 covers rows 5 to 7.
                SetupRowHeight_mb(curRow, curRow + ((System.Collections.ArrayList)TableSetup.copyRow).Count - 1);
            }
            else if (ItemText == Str(73506))
            {
                foreach (DataGridViewRow row in SelectedRows)
                {
                    // Rows are deselected so the new colour shows, and each change goes through
                    // shezhihanggeshi.
                    Rows[row.Index].DefaultCellStyle.BackColor = ColorTranslator.FromHtml(m_setup.Lb_bjys);
                    Rows[row.Index].Selected = false;
                    shezhihanggeshi(this, row.Index, Str(73518), null, Str(73526));
                }
                TableSetup.bool_save = true;
            }
            else if (ItemText == Str(73534))
            {
                foreach (DataGridViewRow row in SelectedRows)
                {
                    // Only rows not already white are passed to shezhihanggeshi, but every
                    // selected row is deselected.
                    if (Rows[row.Index].DefaultCellStyle.BackColor != Color.White)
                    {
                        Rows[row.Index].DefaultCellStyle.BackColor = Color.White;
                        shezhihanggeshi(this, row.Index, Str(73546), null, Str(73554));
                    }
                    Rows[row.Index].Selected = false;
                }
                TableSetup.bool_save = true;
            }
            else if (ItemText == Str(73562))
            {
                string input = InputBox.ShowInputBox(Str(73574), Str(73586), Str(73624));
                if (input == "")
                    return;
                // The height is clamped to 10..200 before scaling by xtxsbl. Example: "250"
                // becomes 200. Empty input cancels without marking the table dirty.
                int height = TextToInt(input);
                if (height > 200)
                    height = 200;
                if (height < 10)
                    height = 10;
                foreach (DataGridViewRow row in SelectedRows)
                {
                    Rows[row.Index].Height = ceiling(height * MB_Setup.xtxsbl, 1);
                    shezhihanggeshi(this, row.Index, Str(73632), null, Str(73640));
                }
                TableSetup.bool_save = true;
            }
            else if (ItemText == Str(73648))
            {
                // Inserts one blank read-only row above the clicked row, formatted with the setup
                // font size.
                Rows.Insert(curRow, 1);
                Rows[curRow].ReadOnly = true;
                shezhihanggeshi(this, curRow, Str(73662), m_setup.Hsx_ztdx, Str(73676));
                TableSetup.bool_save = true;
            }
            else if (ItemText == Str(73684))
            {
                RowSetupForm form = new RowSetupForm(this);
                form.m_setup = m_setup;
                form.ShowDialog();
            }
        }

        public void dataGridView_ColumnWidthChanged(object sender, DataGridViewColumnEventArgs e)
        {
            if (!E_dgv.bool_up)
                return;

            // PWidth is recomputed as the sum of visible column widths, while Lb_lk keeps every
            // column's width in index order. Example: widths 100, 200 (hidden), 150 give Lb_lk
            // [100,200,150] and PWidth 250. Painting uses PWidth for merged rows.
            TableSetup.PWidth = 0;
            MB_Setup.Lb_lk = new List<int>();
            for (int n = 0; n < ColumnCount; n++)
            {
                MB_Setup.Lb_lk.Add(Columns[n].Width);
                if (Columns[n].Visible)
                    TableSetup.PWidth += Columns[n].Width;
            }
            m_setup.Lb_lk_str = jsss.Serialize(MB_Setup.Lb_lk);
            TableSetup.bool_save = true;
        }

        /// <summary>
        /// Gives an empty grid the template's columns; the widths come from MB_Setup.Lb_lk where
        /// it holds one.
        /// </summary>
        public void NewTable(string[] names, string[] H_text)
        {
            // Columns beyond Lb_lk, or all of them when it is null, get width 100. Example: Lb_lk
            // [80,120] with three names gives 80, 120, 100.
            int[] widths = new int[names.Length];
            for (int i = 0; i < names.Length; i++)
                widths[i] = MB_Setup.Lb_lk != null && i < MB_Setup.Lb_lk.Count ? MB_Setup.Lb_lk[i] : 100;
            NewTable(names, H_text, widths);
        }

        public Table OpenTable(DataGridView dgv, string path)
        {
            Table newT = new Table();
            try
            {
                // Without the file, newT stays a fresh Table and goes through the checks below
                // unchanged.
                if (File.Exists(path + Str(73698)))
                {
                    try
                    {
                        newT = (Table)newT.XmlDeserializeTable(path + Str(73710));
                    }
                    catch (Exception ee)
                    {
                        // Only a SerializationException with the alternate file present offers
                        // recovery; any other error is just shown. On Yes the alternate file is
                        // read, and when that gives a table, one suffixed file is deleted and
                        // re-created as a copy of another.
                        if ((ee is System.Runtime.Serialization.SerializationException) && File.Exists(path + Str(73722)))
                        {
                            DialogResult aa1 = MessageBox.Show(Str(73734), Str(73770), MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk);
                            if (aa1 == DialogResult.Yes)
                            {
                                newT = (Table)newT.XmlDeserializeTable(path + Str(73778));
                                if (null != newT)
                                {
                                    File.Delete(path + Str(73790));
                                    File.Copy(path + Str(73802), path + Str(73814));
                                }
                            }
                        }
                        else
                        {
                            MessageBox.Show(ee.Message, Str(73826), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        }
                    }
                }
                if (null != newT)
                {
                    // A Biao of 3 characters or fewer, such as "[]", is treated as no table, and
                    // the grid is left as it is.
                    if (newT.Biao.Length > 3)
                    {
                        // A grid with only one row is not cleared. JsonToDataGridView_mb writes
                        // data row r into grid row r-1, so it needs no earlier data rows.
                        if (dgv.RowCount > 1) { dgv.Rows.Clear(); }
                        // Turns off recording so the widths and heights set while loading do not
                        // mark the table dirty.
                        E_dgv.bool_up = false;

                        textBox_ldbh.Text = newT.Bianhao;
                        textBox_xtcs.Text = newT.Xiangtong ?? "";
                        textBox_bqh.Text = newT.BQH;

                        JsonToDataGridView_mb(dgv, newT.Biao);
                        // Restores the saved scroll row, clamped to the last row.
                        dgv.FirstDisplayedScrollingRowIndex = Math.Min(newT.Shouhang, dgv.RowCount - 1);
                        // After a successful load, one suffixed file is deleted if present and
                        // re-created by copying another.
                        if (File.Exists(path + Str(73834)))
                        {
                            File.Delete(path + Str(73846));
                        }
                        File.Copy(path + Str(73858), path + Str(73870));
                    }
                }
            }
            catch (Exception ex) { MessageBox.Show(ex.Message, Str(73882), MessageBoxButtons.OK, MessageBoxIcon.Exclamation); }
            // On an exception the message is shown, and the Table built so far is still returned.
            return newT;
        }

        public void SaveTable(DataGridView dgv, string open_path, string bc_bf)
        {
            if (dgv == null || dgv.ColumnCount == 0 || open_path == "")
                return;

            try
            {
                string new_path = string.Format(Publics.EssInfo.userPath + Str(73894) + open_path, new object[0]);
                // Example: "a\b\c" gives BHiao "c" and dir "a\b". A path without a backslash makes
                // Substring throw, which the catch shows.
                string[] parts = open_path.Split(new char[] { '\\' });
                string BHiao = parts[parts.Length - 1];
                string dir = open_path.Substring(0, open_path.LastIndexOf('\\'));
                string[] path_save;

                // A normal save (bc_bf empty) needs the target directory to exist. Otherwise a
                // message is shown and nothing is written, so the dirty flag stays set.
                if (bc_bf == "" && !Directory.Exists(Publics.EssInfo.userPath + Str(73908) + dir))
                {
                    path_save = new string[5];
                    path_save[0] = Str(73922);
                    path_save[1] = Publics.EssInfo.userPath;
                    path_save[2] = Str(73934);
                    path_save[3] = dir;
                    path_save[4] = Str(73948);
                    MessageBox.Show(string.Concat(path_save), Str(74006), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return;
                }

                Table t = new Table();
                t.Biao = DataGridViewToJson_mb(dgv);
                if (t.Biao == "")
                    return;

                t.Bianhao = textBox_ldbh.Text;
                t.Xiangtong = textBox_xtcs.Text;
                t.BQH = textBox_bqh.Text;
                // The scroll position is saved as Shouhang, which OpenTable restores.
                t.Shouhang = dgv.FirstDisplayedScrollingRowIndex;
                t.Rq = DateTime.Now.ToString(Str(74018));
                t.BH = Str(74034);

                // A non-empty bc_bf writes a copy named from the directory, BHiao and a timestamp,
                // creating the directory if needed. Its write result is not checked, and the dirty
                // flag is still cleared below.
                if (bc_bf != "")
                {
                    string bf_path = Publics.EssInfo.userPath + Str(74154) + dir;
                    if (!Directory.Exists(bf_path))
                    { Directory.CreateDirectory(bf_path); }

                    path_save = new string[5];
                    path_save[0] = bf_path;
                    path_save[1] = Str(74172);
                    path_save[2] = BHiao;
                    path_save[3] = DateTime.Now.ToString(Str(74178));
                    path_save[4] = Str(74198);
                    t.XmlSerializeTable(string.Concat(path_save), t);

                    // Only this one bc_bf value shows a confirmation.
                    if (bc_bf == Str(74210))
                    {
                        MessageBox.Show(BHiao + Str(74218), Str(74240), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    }
                }
                else if (t.XmlSerializeTable(new_path + Str(74054), t))
                {
                    m_setup.XmlSerialize(Publics.EssInfo.userPath + Str(74068), m_setup);
                    if (File.Exists(new_path + Str(74104)))
                    {
                        File.Delete(new_path + Str(74116));
                    }
                    File.Move(new_path + Str(74128), new_path + Str(74142));
                }
                // A failed write has shown its error and leaves the dirty flag set.
                else
                    return;

                TableSetup.bool_save = false;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Output is [[column names...], [row values...], ...]. The grid's last row is skipped and
        /// null cells become "". Example: columns A, B and one row 1/null give
        /// [["A","B"],["1",""]].
        /// </summary>
        public static string DataGridViewToJson_mb(DataGridView dgv)
        {
            System.Web.Script.Serialization.JavaScriptSerializer jzsy = new System.Web.Script.Serialization.JavaScriptSerializer();
            // Raised from the serializer's default limit so large tables, including base64 images,
            // can be written.
            jzsy.MaxJsonLength = Int32.MaxValue;
            List<string[]> data = new List<string[]>();
            int colcount = dgv.ColumnCount;

            string[] cols = new string[colcount];
            for (int j = 0; j < colcount; j++)
            {
                cols[j] = dgv.Columns[j].Name;
            }
            data.Add(cols);

            for (int i = 0; i < dgv.RowCount - 1; i++)
            {
                cols = new string[colcount];
                for (int j = 0; j < colcount; j++)
                {
                    cols[j] = string.Concat(dgv[j, i].Value);
                }
                data.Add(cols);
            }
            return jzsy.Serialize(data);
        }

        /// <summary>
        /// Same layout as DataGridViewToJson_mb, but every DataTable row is included. DBNull values
        /// come out as "" through string.Concat.
        /// </summary>
        public static string DataTableToJson_mb(System.Data.DataTable dt)
        {
            System.Web.Script.Serialization.JavaScriptSerializer jzsy = new System.Web.Script.Serialization.JavaScriptSerializer();
            jzsy.MaxJsonLength = Int32.MaxValue;
            List<string[]> data = new List<string[]>();
            int colcount = dt.Columns.Count;

            string[] cols = new string[colcount];
            for (int j = 0; j < colcount; j++)
            {
                cols[j] = dt.Columns[j].ColumnName;
            }
            data.Add(cols);

            for (int i = 0; i < dt.Rows.Count; i++)
            {
                cols = new string[colcount];
                for (int j = 0; j < colcount; j++)
                {
                    cols[j] = string.Concat(dt.Rows[i][j]);
                }
                data.Add(cols);
            }
            return jzsy.Serialize(data);
        }

        public void JsonToDataGridView_mb(DataGridView dgv, string json)
        {
            System.Web.Script.Serialization.JavaScriptSerializer jzsy = new System.Web.Script.Serialization.JavaScriptSerializer();
            jzsy.MaxJsonLength = Int32.MaxValue;
            // Values go into columns by position. The header row only limits the count, and extra
            // JSON columns are dropped.
            List<string[]> data = jzsy.Deserialize<List<string[]>>(json);
            // A list holding only the header, or nothing, adds no rows.
            if (data.Count <= 1)
                return;

            int colcount = Math.Min(data[0].Length, dgv.ColumnCount);
            for (int r = 1; r < data.Count; r++)
            {
                dgv.Rows.Add();
                for (int n = 0; n < colcount; n++)
                {
                    string value = data[r][n] ?? "";
                    // Empty strings are skipped, so those cells keep a null Value.
                    if (value != "")
                        dgv[n, r - 1].Value = data[r][n];
                }
            }
            // Row heights are set once, after all rows are in.
            SetupRowHeight_mb();
        }

        public System.Data.DataTable XmlToDataTable_mb(string path)
        {
            System.Data.DataTable dt = new System.Data.DataTable();
            try
            {
                System.Xml.XmlDocument d = new System.Xml.XmlDocument();
                // With no resolver, external references in the file are not fetched.
                d.XmlResolver = null;
                d.Load(path);
                System.Xml.XmlElement root = (System.Xml.XmlElement)d.SelectNodes(Str(74252))[0];
                string content = "";
                // The loop stops after the root's first child, so content is read only when that
                // first child has the expected name.
                foreach (System.Xml.XmlNode node in root)
                {
                    if (node.Name == Str(74266))
                        content = node.InnerText;
                    break;
                }

                if (content != "")
                {
                    System.Web.Script.Serialization.JavaScriptSerializer jzsy = new System.Web.Script.Serialization.JavaScriptSerializer();
                    jzsy.MaxJsonLength = Int32.MaxValue;
                    List<string[]> data = jzsy.Deserialize<List<string[]>>(content);
                    if (data.Count > 1)
                    {
                        string[] header = data[0];
                        for (int s = 0; s < header.Length; s++)
                        {
                            // Column names come from the header row. A data row longer than the
                            // header throws, and the catch returns the partly filled table.
                            dt.Columns.Add(header[s]);
                        }
                        for (int v = 1; v < data.Count; v++)
                        {
                            string[] cols = data[v];
                            System.Data.DataRow row = dt.NewRow();
                            for (int s = 0; s < cols.Length; s++)
                            {
                                row[s] = cols[s];
                            }
                            dt.Rows.Add(row);
                        }
                    }
                }
            }
            catch
            {
            }
            return dt;
        }

        public float[] XmlToNum(string path)
        {
            // nums[0] and nums[1] are running sums, and nums[2] is the multiplier, 1 by default.
            float[] nums = new float[3];
            nums[2] = 1;
            try
            {
                System.Xml.XmlDocument d = new System.Xml.XmlDocument();
                d.XmlResolver = null;
                d.Load(path);
                System.Xml.XmlElement root = (System.Xml.XmlElement)d.SelectNodes(Str(74278))[0];
                string content = "";
                int jb = 1;
                // Every child is read, so if a name appears twice the last one wins. A non-numeric
                // count makes int.Parse throw, which the catch reports.
                foreach (System.Xml.XmlNode n in root)
                {
                    if (n.Name == Str(74292))
                    {
                        content = n.InnerText;
                    }
                    else if (n.Name == Str(74304) && n.InnerText != "")
                    {
                        jb = int.Parse(n.InnerText);
                    }
                }

                if (content != "")
                {
                    System.Web.Script.Serialization.JavaScriptSerializer jzsy = new System.Web.Script.Serialization.JavaScriptSerializer();
                    jzsy.MaxJsonLength = Int32.MaxValue;
                    List<string[]> b = jzsy.Deserialize<List<string[]>>(content);
                    if (b.Count > 1)
                    {
                        for (int i = 1; i < b.Count; i++)
                        {
                            // Only rows with a non-empty value at index 2 count. Fields at 4 and 6
                            // are added through TextToNum.
                            if (b[i][2] != "")
                            {
                                if (b[i][4] != "")
                                { nums[0] = nums[0] + TextToNum(b[i][4]); }

                                if (b[i][6] != "")
                                { nums[1] = nums[1] + TextToNum(b[i][6]); }
                            }
                        }

                        // Example: values 2.5 and 1.5 at index 4 with a count of 3 give nums[0] =
                        // 12 and nums[2] = 3. A count of 0 also multiplies, giving zeros.
                        if (jb != 1)
                        {
                            nums[0] = nums[0] * jb;
                            nums[1] = nums[1] * jb;
                            nums[2] = jb;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, Str(74326), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
            return nums;
        }

        public void DataCompute(DataGridView dgv, int r = -1, int rowH = 30)
        {
            E_dgv.bool_up = true;
            // Characters per line from column width. Example: width 300 gives 300/7 - 6 = 36.
            int limit1 = dgv.Columns[Str(74334)].Width / 7 - 6;
            int limit2 = dgv.Columns[Str(74350)].Width / 7 - 5;
            string factor = Str(74364);
            int start = 0;
            // With r = -1 every row except the last is processed with a default factor. With r >=
            // 0 only that row is processed, with the factor read from one of its columns.
            int end = dgv.RowCount - 1;
            if (r > -1)
            {
                factor = string.Concat(dgv[Str(74370), r].Value);
                start = r;
                end = r + 1;
            }

            for (int i = start; i < end; i++)
            {
                int oldHeight = dgv.Rows[i].Height;
                int newHeight = 0;
                string shi;
                List<string> lines;

                if (string.Concat(dgv[Str(74378), i].Value) != "")
                {
                    shi = dgv[Str(74394), i].Value.ToString();
                    // Text over 1100 characters stops the whole run with a message. This return
                    // also skips resetting E_dgv.bool_up at the end.
                    if (shi.Length > 1100)
                    {
                        object[] ss5 = new object[5];
                        ss5[0] = Str(74410);
                        ss5[1] = dgv[Str(74418), i].Value;
                        ss5[2] = Str(74426);
                        ss5[3] = shi.Length;
                        ss5[4] = Str(74446);
                        MessageBox.Show(string.Concat(ss5), Str(74496), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        return;
                    }
                    shi = shi.Replace(Str(74508), "");
                    if (r > -1)
                    {
                        // Only the single-row call writes the evaluated value, rounded to 3 places
                        // by Eval_mb.
                        dgv[Str(74514), i].Value = Eval_mb(Str(74524) + shi + Str(74530) + factor, 3);
                    }
                    if (shi.Length <= limit1)
                    {
                        dgv[Str(74560), i].Value = shi;
                    }
                    else
                    {
                        // Longer text is wrapped, searching the last limit1 - 10 positions for a
                        // break. Each line adds 15 pixels, so 3 lines give 45.
                        lines = _split_contnet(shi, limit1 - 10, limit1);
                        if (lines.Count > 0)
                        {
                            dgv[Str(74538), i].Value = string.Join(Str(74554), lines);
                            newHeight = lines.Count * 15;
                        }
                    }
                }

                if (string.Concat(dgv[Str(74576), i].Value) != "")
                {
                    shi = string.Concat(dgv[Str(74590), i].Value);
                    shi = shi.Replace(Str(74604), "");
                    if (r > -1)
                    {
                        dgv[Str(74610), i].Value = Eval_mb(Str(74618) + shi + Str(74624) + factor, 3);
                    }
                    if (shi.Length <= limit2)
                    {
                        dgv[Str(74652), i].Value = shi;
                    }
                    else
                    {
                        lines = _split_contnet(shi, limit2 - 10, limit2);
                        if (lines.Count > 0)
                        {
                            dgv[Str(74632), i].Value = string.Join(Str(74646), lines);
                            // The row takes the taller of the two wrapped columns.
                            newHeight = Math.Max(lines.Count * 15, newHeight);
                        }
                    }
                }

                // The height changes only when a column is non-empty and the computed height
                // differs. It is never below rowH, so short text (newHeight 0) gives a 30-pixel
                // row by default.
                if (string.Concat(dgv[Str(74666), i].Value) != "" && oldHeight != newHeight)
                {
                    dgv.Rows[i].Height = Math.Max(newHeight, rowH);
                }
            }
            E_dgv.bool_up = false;
        }

        /// <summary>
        /// Cuts text into pieces of at most startSplitIndex + 1 characters, preferring a break
        /// found by scanning back over sceretLimit positions. At most 50 pieces are produced, and
        /// any text left after that is dropped.
        /// </summary>
        private List<string> _split_contnet(string sourcStr, int sceretLimit, int startSplitIndex)
        {
            List<string> splitResList = new List<string>();
            for (int e1 = 0; e1 < 50; e1++)
            {
                // The remaining text fits, so it becomes the last piece.
                if (sourcStr.Length <= startSplitIndex)
                {
                    splitResList.Add(sourcStr);
                    return splitResList;
                }

                int curIndex = 0;
                // Example: startSplitIndex 36 and sceretLimit 26 scan indices 36 down to 11. A
                // character from the first set ends the piece after itself; one from the second
                // set ends it just before itself.
                for (int s1 = startSplitIndex; s1 > startSplitIndex - sceretLimit; s1--)
                {
                    string s = sourcStr.Substring(s1, 1);
                    if (Str(74682).Contains(s))
                    {
                        curIndex = s1;
                        break;
                    }
                    if (Str(74688).Contains(s))
                    {
                        curIndex = s1 - 1;
                        break;
                    }
                }

                // No break found: a hard cut at startSplitIndex. When startSplitIndex is 0 nothing
                // is ever taken and an empty list comes back, which DataCompute checks for.
                if (curIndex == 0)
                    curIndex = startSplitIndex;
                if (curIndex > 0)
                {
                    splitResList.Add(sourcStr.Substring(0, curIndex + 1));
                    sourcStr = sourcStr.Substring(curIndex + 1);
                }
            }
            return splitResList;
        }

        public void DataToDataGridView(bool dybh, string gjmc, int sl, string mbljss, string tljss, string bz)
        {
            DataGridView dataGridView = this;
            bool flag = false;
            int n;

            // With dybh, every row matching gjmc that has its first tested column filled and its
            // third tested column empty is renumbered n + 1, filled and recomputed. All matches
            // are updated, not just the first.
            if (dybh)
            {
                for (n = 0; n < dataGridView.RowCount - 1; n++)
                {
                    if (string.Concat(dataGridView[Str(74698), n].Value) != ""
                        && gjmc.Equals(string.Concat(dataGridView[Str(74710), n].Value))
                        && string.Concat(dataGridView[Str(74722), n].Value) == "")
                    {
                        dataGridView[Str(74738), n].Value = n + 1;
                        dataGridView[Str(74746), n].Value = mbljss;
                        dataGridView[Str(74762), n].Value = tljss;
                        dataGridView[Str(74776), n].Value = bz;
                        DataCompute(dataGridView, n, 30);
                        flag = true;
                    }
                }
            }

            // With no match, a row is appended. n = RowCount - 2 is that new row, placed before
            // the grid's last row.
            if (!flag)
            {
                dataGridView.Rows.Add();
                n = dataGridView.RowCount - 2;
                int m = 1;
                // Numbering continues from the row above when it holds a positive number, and
                // otherwise from two rows up. It falls back to n + 1 when neither applies.
                // Example: row above 7 gives 8; for the first row m stays 1.
                if (n > 0)
                {
                    if (TextToInt(string.Concat(dataGridView[Str(74784), n - 1].Value)) > 0)
                    {
                        m = TextToInt(string.Concat(dataGridView[Str(74792), n - 1].Value)) + 1;
                    }
                    else if (string.Concat(dataGridView[Str(74800), n - 1].Value) != "" || n < 2
                        || TextToInt(string.Concat(dataGridView[Str(74808), n - 2].Value)) <= 0)
                    {
                        m = n + 1;
                    }
                    else
                    {
                        m = TextToInt(string.Concat(dataGridView[Str(74816), n - 2].Value)) + 1;
                    }
                }

                dataGridView[Str(74824), n].Value = m;
                dataGridView[Str(74832), n].Value = gjmc;
                dataGridView[Str(74844), n].Value = sl;
                dataGridView[Str(74852), n].Value = mbljss;
                dataGridView[Str(74868), n].Value = tljss;
                dataGridView[Str(74882), n].Value = bz;
                DataCompute(dataGridView, n, 30);
            }

            // Both paths mark the table dirty.
            TableSetup.bool_save = true;
        }

        /// <summary>
        /// A column of the row whose number (the first column) reads bianhao: with n = 0 the text
        /// as it stands, with n = 1 its value (Eval, 3 places); "" when no row has that number.
        /// </summary>
        public string GetValue(string bianhao, string column, int n)
        {
            // Only the first row whose first column matches is used, and the last row is included.
            for (int r = 0; r < RowCount; r++)
            {
                if (string.Concat(this[0, r].Value) == bianhao)
                {
                    string text = string.Concat(this[column, r].Value);
                    return n == 1 ? Eval(text, 3) : text;
                }
            }
            return "";
        }

        /// <summary>
        /// The number in a name's text (the first run of digits, 0 for none), by which imported
        /// rows are ordered.
        /// </summary>
        public int getRowImages(string str)
        {
            return TextToInt(str);
        }

        private static string Str(int id)
        {
            // Returns the text for an id. Every column name, file suffix and message in this class
            // comes from here, so changing an id changes which column or file is used.
            return nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(id);
        }
    }
}
