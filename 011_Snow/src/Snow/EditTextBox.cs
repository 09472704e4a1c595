/*
 * Works on a private copy of the text and its placement (point, height, angle, width factor,
 * alignment), taken from the GeometryEdit. The selection is two character indices: anchor stays
 * put while caret moves, and equal values mean a bare caret. Local maps a world point into the
 * unrotated, aligned frame that Draw also uses. Index turns that x into a character boundary, and
 * every text edit goes through Replace, which deletes the selection and inserts at its left end.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Snow
{
    /// <summary>
    /// 文字在位编辑: edits the text found by a GeometryEdit where it stands. Typing, Backspace,
    /// Delete, the arrows, mouse selection and Ctrl+C/V/X work on it; isChange() hands the result to
    /// the entity (a DbText takes it as its Text, other entities through ReceiveInput).
    /// </summary>
    public class EditTextBox
    {
        public Entity entity;
        /// <summary>
        /// old is the last text handed to the entity; isChange compares against it and updates it
        /// after each hand-over.
        /// </summary>
        string text, old;
        object data;
        Point3d point;
        double height, angle, xscale;
        int alignment;
        int caret, anchor;

        internal EditTextBox(Entity e, GeometryEdit re)
        {
            entity = e;
            entity.Visible = true;
            old = text = re.Text ?? "";
            data = re.Data;
            point = re.point;
            height = re.height;
            angle = re.text_a;
            xscale = re.xscale == 0 ? 1.0 : re.xscale;
            alignment = re.alignment;
            // The start index is clamped to the text length, so Substring and Remove stay in
            // range.
            caret = anchor = Math.Min(re.text_inde, text.Length);
        }

        public string Text { get { return text; } }

        /// <summary>The point in the text's own frame, from its lower left corner.</summary>
        Point2d Local(Point3d p)
        {
            // Rotating by -angle undoes the text's rotation; subtracting the alignment offset then
            // puts (0, 0) where Draw starts the string.
            Vector2d v = (p.To2d() - point.To2d()).Rotate(-angle);
            double dx, dy;
            Geometry.Align(alignment, Geometry.GetStringWidth(text, height, xscale), height, out dx, out dy);
            return new Point2d(v.X - dx, v.Y - dy);
        }

        int Index(Point3d p)
        {
            double x = Local(p).X;
            // Boundary i is returned when x lies left of the middle of character i. If 'A' and 'B'
            // are each 100 wide, the midpoints are 50 and 150, so x = 30 gives 0, x = 120 gives 1
            // and x = 180 gives 2, the end.
            for (int i = 0; i < text.Length; i++)
                if (x < (Geometry.GetStringWidth(text.Substring(0, i), height, xscale) + Geometry.GetStringWidth(text.Substring(0, i + 1), height, xscale)) * 0.5)
                    return i;
            return text.Length;
        }

        public bool Find(Point3d p)
        {
            Point2d l = Local(p);
            // The hit box matches the frame that Draw outlines: it is padded by 0.2 height left
            // and right and by 0.3 height below and above. It is at least half a height wide, so
            // an empty text can still be hit.
            double w = Math.Max(Geometry.GetStringWidth(text, height, xscale), height * 0.5);
            return l.X >= -height * 0.2 && l.X <= w + height * 0.2 && l.Y >= -height * 0.3 && l.Y <= height * 1.3;
        }

        public void LMouseDown(Point3d p) { caret = anchor = Index(p); }
        public void MouseMove(Point3d p) { caret = Index(p); }

        public void SelectionAll()
        {
            anchor = 0;
            caret = text.Length;
        }

        string Selected { get { return text.Substring(Math.Min(caret, anchor), Math.Abs(caret - anchor)); } }

        void Replace(string s)
        {
            int a = Math.Min(caret, anchor);
            text = text.Remove(a, Math.Abs(caret - anchor)).Insert(a, s);
            caret = anchor = a + s.Length;
        }

        /// <summary>1 copy, 2 paste, 3 cut</summary>
        public void KeyDown(int k)
        {
            try
            {
                // Clipboard failures are swallowed, but the cut at the end sits outside the try,
                // so Ctrl+X still removes the selection.
                if ((k == 1 || k == 3) && Selected != "")
                    Clipboard.SetText(Selected);
                // Line breaks are stripped from pasted text, so the text stays on one line.
                if (k == 2 && Clipboard.ContainsText())
                    Replace(Clipboard.GetText().Replace("\r", "").Replace("\n", ""));
            }
            catch (Exception)
            {
            }
            if (k == 3)
                Replace("");
        }

        /// <summary>Takes the typing messages; true when the text or caret changed.</summary>
        public bool WndProc(ref Message m)
        {
            // 0x102 is WM_CHAR and 0x100 is WM_KEYDOWN.
            if (m.Msg == 0x102)
            {
                char c = (char)m.WParam.ToInt32();
                if (c == '\b')
                {
                    // With no selection, Backspace widens the selection by one character to the
                    // left so that Replace deletes it; at index 0 nothing is removed, but true is
                    // still returned.
                    if (caret == anchor && caret > 0)
                        anchor = caret - 1;
                    Replace("");
                }
                else if (c >= ' ')
                    Replace(c.ToString());
                else
                    return false;
                return true;
            }
            if (m.Msg == 0x100)
            {
                switch ((Keys)m.WParam.ToInt32())
                {
                    // With a selection, Left collapses it to its left end; without one, the caret
                    // moves one place left and stops at 0. Right mirrors this.
                    case Keys.Left: caret = anchor = Math.Max(0, Math.Min(caret, anchor) - (caret == anchor ? 1 : 0)); return true;
                    case Keys.Right: caret = anchor = Math.Min(text.Length, Math.Max(caret, anchor) + (caret == anchor ? 1 : 0)); return true;
                    case Keys.Home: caret = anchor = 0; return true;
                    case Keys.End: caret = anchor = text.Length; return true;
                    case Keys.Delete:
                        if (caret == anchor && caret < text.Length)
                            anchor = caret + 1;
                        Replace("");
                        return true;
                }
            }
            return false;
        }

        /// <summary>Hands a changed text to the entity; true when it changed.</summary>
        public bool isChange()
        {
            if (text == old)
                return false;
            // Without a data tag the text goes straight into a DbText or DbMText; with a tag, or
            // for any other entity, ReceiveInput gets the text and the tag.
            if (data == null && entity is DbText)
                ((DbText)entity).Text = text;
            else if (data == null && entity is DbMText)
                ((DbMText)entity).Text = text;
            else
                entity.ReceiveInput(text, data);
            old = text;
            entity.CreatedEvent();
            return true;
        }

        internal void Draw(Geometry g)
        {
            double w = Geometry.GetStringWidth(text, height, xscale), dx, dy;
            Geometry.Align(alignment, w, height, out dx, out dy);
            g.PushMatrix();
            g.Translated(point);
            g.Rotated(new Vector3d(0, 0, 1), angle);
            g.Translated(new Point3d(dx, dy, 0));
            double x1 = Geometry.GetStringWidth(text.Substring(0, Math.Min(caret, anchor)), height, xscale);
            double x2 = Geometry.GetStringWidth(text.Substring(0, Math.Max(caret, anchor)), height, xscale);
            if (caret != anchor)
            {
                g.SetColor(Color.FromArgb(40, 90, 200));
                g.FillPolyline(new Point2d[] { new Point2d(x1, -height * 0.2), new Point2d(x2, -height * 0.2), new Point2d(x2, height * 1.2), new Point2d(x1, height * 1.2) });
            }
            g.SetColor(Color.White);
            g.DrawString(text, new Point3d(0, 0, 0), height, 0, xscale, 0);
            // The caret bar is drawn at whichever selection end is the caret, so after a drag to
            // the left it stands at x1.
            double xc = caret == Math.Min(caret, anchor) ? x1 : x2;
            g.DrawLine(new Point2d(xc, -height * 0.2), new Point2d(xc, height * 1.2));
            g.DrawPolyline(new Point2d[] { new Point2d(-height * 0.2, -height * 0.3), new Point2d(Math.Max(w, height * 0.5) + height * 0.2, -height * 0.3),
                new Point2d(Math.Max(w, height * 0.5) + height * 0.2, height * 1.3), new Point2d(-height * 0.2, height * 1.3) }, true);
            g.PopMatrix();
        }
    }
}
