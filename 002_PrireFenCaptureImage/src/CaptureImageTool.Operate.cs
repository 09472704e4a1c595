/*
 * Handles the mouse press that starts a drawing, paints saved and in-progress drawings, and runs
 * the toolbar and menu commands that finish, copy, undo, save or cancel. Drawings are kept in
 * operateManager as OperateObject entries in form coordinates. DrawOperation paints one of them
 * and is shared by on-screen painting and by BuildCaptureImage. BuildCaptureImage crops the
 * unmasked screenshot to the selection, replays the drawings on it and stores the result in
 * captureImage; Finish, Copy and Save each rebuild it before use. An open text box is ended before
 * building, undoing or changing tool, so the typed text is settled first.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;

namespace PrireFen.CaptureImage {
    /// <summary>
    /// The selection state, the drawings and the operations of the toolbar and menu.
    /// </summary>
    public partial class CaptureImageTool : Form {
        /// <summary>
        /// Returns the same Image object the form holds, not a copy, so a caller that disposes it
        /// also disposes the form's capture.
        /// </summary>
        public Image Image => captureImage;

        /// <summary>
        /// Only the left button is handled. Both start and end are set to the press point, so a
        /// later drag is measured from here, whether it makes a selection or a drawing.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e) {
            base.OnMouseDown(e);
            if (e.Button != MouseButtons.Left) {
                return;
            }
            // Any press ends a text entry first, so its text box is hidden before a new action
            // begins.
            if (this.toolInputBox.Visible) {
                this.EndTextInput();
            }
            this.leftButtonDown = true;
            this.start = e.Location;
            this.end = e.Location;
            // A drawing starts only when a selection exists, a tool is chosen and the press falls
            // inside the selection. Otherwise the press is left to the selection code.
            if (this.IsSelectionDone() && this.GetDrawStyle() != DrawStyle.None && this.GetSelectImageRect().Contains(this.start)) {
                // A drawing keeps the cursor inside the selection until the button is released.
                this.SetCursorClip(false);
                // Points from the previous freehand stroke are dropped. For the pen tool, the
                // press point becomes the first point of the new stroke.
                this.ClearDrawState();
                if (this.GetDrawStyle() == DrawStyle.Line) {
                    this.GetLinePoints().Add(this.start);
                }
            }
        }

        private bool IsSelectionDone() {
            return this.selectionDone;
        }

        /// <summary>
        /// Passing false also hides the drawing tools; passing true only sets the flag.
        /// </summary>
        private void SetToolsVisible(bool visible) {
            this.selectionDone = visible;
            if (!visible) {
                this.HideDrawTools();
            }
        }

        private Rectangle GetSelectImageRect() {
            return this.selectImageRect;
        }

        /// <summary>
        /// The grips are recomputed from the new rectangle before repainting, so setting the
        /// selection through here keeps the handles in step with it.
        /// </summary>
        private void UpdateSelectRectangle(Rectangle rect) {
            this.selectImageRect = rect;
            this.InitSizablePoints();
            this.Invalidate();
        }

        private Rectangle GetRectangle(int x1, int y1, int x2, int y2) {
            return Rectangle.FromLTRB(x1, y1, x2, y2);
        }

        private Dictionary<RectPanCornerDirect, Rectangle> GetSizablePoints() {
            return this.sizablePoints;
        }

        private RectPanCornerDirect RectanglePointArea() {
            return this.selectRectanglePoint;
        }

        private void InitSelectRectanglePonit(RectPanCornerDirect direct) {
            this.selectRectanglePoint = direct;
        }

        private List<Point> GetLinePoints() {
            return this.linePoints;
        }

        private OperateManager GetOperationManager() {
            return this.operateManager;
        }

        private DrawStyle GetDrawStyle() {
            return this.toolImageView.DrawStyle;
        }

        private Color GetSelectedColor() {
            return this.toolColorSelector.SelectedColor;
        }

        private float GetFontSize() {
            return this.toolColorSelector.FontSize;
        }

        /// <summary>
        /// Falls back to the cross cursor when no cursor icon was loaded.
        /// </summary>
        private Cursor SelectCursor => this.customSelectCursor ?? Cursors.Cross;

        private Cursor DrawCursor => this.customDrawCursor ?? Cursors.Cross;

        private CaptureImageToolColorTable ColorTable { get; } = new CaptureImageToolColorTable();

        private void ClearDrawState() {
            this.GetLinePoints().Clear();
        }

        private void EndTextInput() {
            this.HideTextBox();
            this.Invalidate();
        }

        /// <summary>
        /// Builds the result: the selected part of the screenshot with the drawings on it.
        /// </summary>
        private void BuildCaptureImage() {
            // Ending text input first lets the typed text reach its entry before the drawings are
            // replayed.
            if (this.toolInputBox.Visible) {
                this.EndTextInput();
            }
            Rectangle rect = this.GetSelectImageRect();
            Bitmap bitmap = new Bitmap(rect.Width, rect.Height);
            using (Graphics g = Graphics.FromImage(bitmap)) {
                // Copies the selected area of the unmasked screenshot to the bitmap's origin. The
                // translation then maps form coordinates onto the bitmap: for a selection at
                // (100,50), a rectangle drawn at (120,60) lands at (20,10).
                g.DrawImage(this.screenImage, 0, 0, rect, GraphicsUnit.Pixel);
                g.TranslateTransform(-rect.X, -rect.Y);
                g.SmoothingMode = SmoothingMode.AntiAlias;
                this.DrawOperations(g);
            }
            this.captureImage = bitmap;
        }

        /// <summary>
        /// Paints the saved drawings.
        /// </summary>
        private void DrawOperations(Graphics graphics) {
            // Drawings are replayed in the order they were added, so later ones paint over earlier
            // ones.
            foreach (OperateObject operate in this.GetOperationManager()) {
                DrawOperation(graphics, operate.Type, operate.Color, operate.Data);
            }
        }

        /// <summary>
        /// Paints the drawing under way, from the press point to point.
        /// </summary>
        private void DrawCurrentOperation(Graphics graphics, Point point) {
            // Nothing is shown unless the button is held and the press was inside the selection.
            if (!this.leftButtonDown || !this.GetSelectImageRect().Contains(this.start)) {
                return;
            }
            Color color = this.GetSelectedColor();
            // The rectangle is normalized so that dragging up or left still draws. From start
            // (50,50) to point (30,20), FromLTRB gives width -20 and height -30, which becomes
            // (30,20) with a size of 20 by 30.
            Rectangle rect = this.NormalRectangle(this.GetRectangle(this.start.X, this.start.Y, point.X, point.Y));
            switch (this.GetDrawStyle()) {
                case DrawStyle.Rectangle:
                    DrawOperation(graphics, DrawToolType.Rectangle, color, rect);
                    break;
                case DrawStyle.Ellipse:
                    DrawOperation(graphics, DrawToolType.Ellipse, color, rect);
                    break;
                case DrawStyle.Arrow:
                    DrawOperation(graphics, DrawToolType.Arrow, color, new Point[] { this.start, point });
                    break;
                case DrawStyle.Text:
                    // While dragging, the text tool shows only a dashed outline of the area. The
                    // text itself is drawn from a saved TextSubItem.
                    using (Pen pen = new Pen(color)) {
                        pen.DashStyle = DashStyle.Dash;
                        graphics.DrawRectangle(pen, rect);
                    }
                    break;
                case DrawStyle.Line:
                    // DrawLines is only given two or more collected points, so a stroke holding
                    // just the press point draws nothing yet.
                    if (this.GetLinePoints().Count >= 2) {
                        DrawOperation(graphics, DrawToolType.Line, color, this.GetLinePoints().ToArray());
                    }
                    break;
            }
        }

        /// <summary>
        /// The kind of data depends on type: a Rectangle for rectangle and ellipse, a two-point
        /// array for arrow, a TextSubItem for text and a point array for the pen. Every outline
        /// uses a 2-pixel pen in the given colour.
        /// </summary>
        private static void DrawOperation(Graphics graphics, DrawToolType type, Color color, object data) {
            using (Pen pen = new Pen(color, 2)) {
                switch (type) {
                    case DrawToolType.Rectangle:
                        graphics.DrawRectangle(pen, (Rectangle)data);
                        break;
                    case DrawToolType.Ellipse:
                        graphics.DrawEllipse(pen, (Rectangle)data);
                        break;
                    case DrawToolType.Arrow:
                        Point[] points = (Point[])data;
                        // The arrow head is put on the end cap, so it points at the second point,
                        // where the drag ended.
                        pen.EndCap = LineCap.ArrowAnchor;
                        graphics.DrawLine(pen, points[0], points[1]);
                        break;
                    case DrawToolType.Text:
                        TextSubItem text = (TextSubItem)data;
                        using (Brush brush = new SolidBrush(color)) {
                            graphics.DrawString(text.Text, text.Font, brush, text.Rectangle);
                        }
                        break;
                    case DrawToolType.Line:
                        graphics.DrawLines(pen, (Point[])data);
                        break;
                }
            }
        }

        private void FinishOperate(object sender, EventArgs e) {
            // The result is built before the dialog result is set, so a caller reading Image after
            // OK gets the finished picture.
            this.BuildCaptureImage();
            this.DialogResult = DialogResult.OK;
        }

        private void CancelOperate(object sender, EventArgs e) {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void CopyOperate(object sender, EventArgs e) {
            this.BuildCaptureImage();
            // Passing true asks the clipboard to keep the image after the application exits.
            Clipboard.SetDataObject(this.captureImage, true);
        }

        private void UndoOperate(object sender, EventArgs e) {
            if (this.toolInputBox.Visible) {
                this.EndTextInput();
            }
            // Only the most recent drawing is removed. With none left, the method just repaints.
            OperateManager operations = this.GetOperationManager();
            if (operations.Count > 0) {
                operations.RemoveAt(operations.Count - 1);
            }
            this.Invalidate();
        }

        private void SaveOperate(object sender, EventArgs e) {
            using (SaveFileDialog dialog = new SaveFileDialog()) {
                dialog.Filter = "PNG|*.png|JPEG|*.jpg|BMP|*.bmp|GIF|*.gif";
                dialog.DefaultExt = "png";
                // The suggested name is the current time to the second, with the default png
                // extension.
                dialog.FileName = DateTime.Now.ToString("yyyyMMddHHmmss") + "." + dialog.DefaultExt;
                // Cancelling the save dialog returns without closing, so the user can keep
                // working.
                if (dialog.ShowDialog() != DialogResult.OK) {
                    return;
                }
                this.SaveImage(dialog.FileName);
            }
            this.Close();
        }

        /// <summary>
        /// Saves the result in the format its extension names: bmp, jpg, gif, else png.
        /// </summary>
        private void SaveImage(string fileName) {
            this.BuildCaptureImage();
            ImageFormat format = ImageFormat.Png;
            // The extension is compared in lower case, so "shot.JPG" is saved as JPEG. Any other
            // extension, such as .jpeg or .png, gives PNG.
            switch (Path.GetExtension(fileName).ToLower()) {
                case ".bmp":
                    format = ImageFormat.Bmp;
                    break;
                case ".jpg":
                    format = ImageFormat.Jpeg;
                    break;
                case ".gif":
                    format = ImageFormat.Gif;
                    break;
            }
            this.captureImage.Save(fileName, format);
        }

        private void TextControl_TextChanged(object sender, EventArgs e) {
            OperateManager operations = this.GetOperationManager();
            // Only the last drawing is updated, and only when it is text, so typing changes the
            // entry made for the open text box. The TextSubItem is changed in place, so the stored
            // OperateObject sees the new text and font.
            if (!this.toolInputBox.Visible || operations.Count == 0 || !(operations[operations.Count - 1].Data is TextSubItem text)) {
                return;
            }
            text.Text = this.toolInputBox.Text;
            text.Font = this.toolInputBox.Font;
        }

        private void CurrColor_ColorChanged(object sender, EventArgs e) {
            // The text box colour follows the chosen colour, so typed text looks as it will be
            // drawn.
            this.toolInputBox.ForeColor = this.GetSelectedColor();
        }

        private void DrawPanelControl_BeforeDrawChanged(object sender, EventArgs e) {
            if (this.toolInputBox.Visible) {
                this.EndTextInput();
            }
            // The colour selector is shown while a tool is chosen and hidden when the tool is
            // dropped.
            if (this.GetDrawStyle() == DrawStyle.None) {
                this.HideColorSelector();
            } else {
                this.ShowColorSelector();
            }
        }
    }
}
