/*
 * Runs the mouse and paint handling of a capture form shown over a screenshot. Before a selection
 * exists, a left drag sizes a rectangle over the screen image. After that, with no draw style, a
 * left drag moves or resizes it by its grips. With a draw style, a left drag records an annotation
 * that is added on release. The handlers share leftButtonDown, start, end and the current draw
 * style, and each left release clears the first two. Painting shows only the selected part of the
 * screen image, then its border, grips and annotations; a left double-click inside builds the
 * image and closes with OK.
 */
#region using

using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Gyc2tX2x4hXg5vx0Hm;

#endregion using

namespace PrireFen.CaptureImage {
    /// <summary>
    /// 캡처 이미지 Tool 대화상자
    /// </summary>
    public partial class CaptureImageTool : Form {
        #region message process

        /// <summary>
        /// WndProc OnMouseMove 메쏘드
        /// </summary>
        /// <param name="e">MouseEventArgs</param>
        protected override void OnMouseMove(MouseEventArgs e) {
            base.OnMouseMove(e);
            // What a held-button drag does depends on the phase: no selection yet, a finished
            // selection with no draw style, or a finished selection with a draw style.
            if (this.leftButtonDown) {
                if (!this.IsSelectionDone()) {
                    // Rebuilds the selection from the current pointer, so the rectangle follows
                    // the drag.
                    this.UpdateSelectRectangle(this.GetCurRectangle(e.Location));
                }
                else if (this.GetDrawStyle() == DrawStyle.None) {
                    // Moves or resizes only when RectanglePointArea reports a grip or area other
                    // than None; otherwise the drag is ignored.
                    if (this.RectanglePointArea() != RectPanCornerDirect.None) {
                        this.Rectangle_move_change(e.Location);
                    }
                }
                else {
                    this.end = e.Location;
                    if (this.GetDrawStyle() == DrawStyle.Line) {
                        // The line style keeps every pointer sample, so a freehand stroke keeps
                        // its full path; other styles only need end.
                        this.GetLinePoints().Add(this.end);
                    }
                    // Repainting lets OnPaint draw the shape that is still being dragged out to
                    // end.
                    this.Invalidate();
                }
            }
            else {
                if (!this.IsSelectionDone()) {
                    this.toolTip.SetToolTip(this, tipText);
                }
                else if (this.GetDrawStyle() == DrawStyle.None) {
                    // The cursor changes only while no operations are recorded, so after
                    // annotating, the selection no longer offers resize cursors.
                    if (this.GetOperationManager().Count == 0) {
                        this.ChangeCursor(e.Location);
                    }
                }
                else {
                    // With a draw style active, the cursor shows whether the pointer can draw,
                    // which is only inside the selection.
                    Rectangle selectRect = this.GetSelectImageRect();
                    if (selectRect.Contains(e.Location)) {
                        this.Cursor = this.DrawCursor;
                    }
                    else {
                        this.Cursor = this.SelectCursor;
                    }
                }
            }
        }

        /// <summary>
        /// WndProc OnMouseUp 메쏘드
        /// </summary>
        /// <param name="e">MouseEventArgs</param>
        protected override void OnMouseUp(MouseEventArgs e) {
            base.OnMouseUp(e);
            if (e.Button == MouseButtons.Left)
            {
                if (!this.IsSelectionDone())
                {
                    // One last update at the release point makes the selection match where the
                    // button was let go. A click with no drag can leave it empty, and then the
                    // tools stay hidden.
                    this.UpdateSelectRectangle(this.GetCurRectangle(e.Location));
                    Rectangle selectRect = this.GetSelectImageRect();
                    if (!selectRect.IsEmpty)
                    {
                        this.SetToolsVisible(true);
                        this.SetDrawToolsLocation();
                    }
                }
                else
                {
                    this.end = e.Location;
                    this.Invalidate();
                    if (this.GetDrawStyle() == DrawStyle.None)
                    {
                        if (this.RectanglePointArea() != RectPanCornerDirect.None)
                        {
                            // Keeps the resized rectangle as dragRect and moves the tools to it,
                            // then resets the grip state to None so the next drag does not go on
                            // resizing.
                            this.dragRect = this.GetSelectImageRect();
                            this.SetDrawToolsLocation();
                            this.InitSelectRectanglePonit(RectPanCornerDirect.None);
                        }
                    }
                    else
                    {
                        this.SetCursorClip(true);
                        // Records the finished shape, which ends at the release point.
                        this.AddDrawOperation(e.Location);
                    }
                }
                // Runs after every left release in every phase, so the next press starts fresh.
                this.leftButtonDown = false;
                this.start = Point.Empty;
            }
            else if (e.Button == MouseButtons.Right)
            {
                // Before a selection exists, a right click cancels the dialog. After that, a right
                // click outside the selection resets the capture and one inside opens the context
                // menu.
                if (!this.IsSelectionDone())
                {
                    base.DialogResult = DialogResult.Cancel;
                }
                else
                {
                    Rectangle selectRect = this.GetSelectImageRect();
                    if (!selectRect.Contains(e.Location))
                    {
                        this.ResetCapture();
                    }
                    else
                    {
                        this.contextMenuStrip1.Show(this, e.Location);
                        this.shiftPress = true;
                    }
                }
            }
        }

        /// <summary>
        /// WndProc OnMouseDoubleClick 메쏘드
        /// </summary>
        /// <param name="e">MouseEventArgs</param>
        protected override void OnMouseDoubleClick(MouseEventArgs e) {
            base.OnMouseDoubleClick(e);
            Rectangle selectRect = this.GetSelectImageRect();
            // Worked out once and shared by both button branches.
            bool inside = selectRect.Contains(e.Location);
            if (e.Button == MouseButtons.Left)
            {
                if (inside)
                {
                    // Builds the image before DialogResult is set, because setting it closes a
                    // modal form.
                    this.BuildCaptureImage();
                    base.DialogResult = DialogResult.OK;
                }
            }
            else if (e.Button == MouseButtons.Right)
            {
                if (!inside)
                {
                    base.DialogResult = DialogResult.Cancel;
                }
            }
        }

        /// <summary>
        /// WndProc OnPaint 메쏘드
        /// </summary>
        /// <param name="e">PaintEventArgs</param>
        protected override void OnPaint(PaintEventArgs e) {
            base.OnPaint(e);
            Graphics graphics = e.Graphics;
            // The source and destination rectangles are the same, so only the selected part of
            // screenImage is drawn, at its own screen position.
            graphics.DrawImage(this.screenImage, this.GetSelectImageRect(), this.GetSelectImageRect(), GraphicsUnit.Pixel);
            graphics.SmoothingMode = SmoothingMode.AntiAlias;
            Rectangle selectRect = this.GetSelectImageRect();
            // With zero width or height, nothing more is drawn: no border, grips or annotations. A
            // plain click with no drag gives this case.
            if (selectRect.Width == 0 || selectRect.Height == 0)
                return;
            CaptureImageToolColorTable colorTable = this.ColorTable;
            // The size label shows only while a selection is being dragged out or resized by a
            // grip.
            if (this.leftButtonDown && (!this.IsSelectionDone() || this.RectanglePointArea() != RectPanCornerDirect.None))
            {
                SolidBrush maskBrush = new SolidBrush(Color.FromArgb(0, colorTable.BackColorNormal));
                try {
                    graphics.FillRectangle(maskBrush, selectRect);
                }
                finally {
                    if (maskBrush != null) maskBrush.Dispose();
                }
                this.DrawImageSizeText(graphics, selectRect);
            }
            Pen borderPen = new Pen(colorTable.BorderColor);
            try {
                graphics.DrawRectangle(borderPen, selectRect);
                SolidBrush gripBrush = new SolidBrush(colorTable.BackColorPressed);
                try {
                    foreach (Rectangle gripRect in this.GetSizablePoints().Values) {
                        graphics.FillRectangle(gripBrush, gripRect);
                    }
                }
                finally {
                    if (gripBrush != null) gripBrush.Dispose();
                }
            }
            finally {
                if (borderPen != null) borderPen.Dispose();
            }
            // Stored operations are drawn after the border and grips so they sit on top. The shape
            // still being dragged is drawn last, to end.
            this.DrawOperations(graphics);
            if (this.GetDrawStyle() != DrawStyle.None) {
                this.DrawCurrentOperation(graphics, this.end);
            }
        }

        /// <summary>
        /// WndProc OnClosing 메쏘드
        /// </summary>
        /// <param name="e">CancelEventArgs</param>
        protected override void OnClosing(CancelEventArgs e) {
            base.OnClosing(e);
            // Clears the point collections and the operation list and drops the cursors.
            if (this.sizablePoints != null) {
                this.sizablePoints.Clear();
                this.sizablePoints = null;
            }
            if (this.linePoints != null) {
                this.linePoints.Clear();
                this.linePoints = null;
            }
            if (this.operateManager != null) {
                this.operateManager.Clear();
                this.operateManager = null;
            }
            this.customSelectCursor = null;
            this.customDrawCursor = null;
        }

        #endregion message process

        #region private method

        /// <summary>
        /// OnPaint 그리기 처리
        /// </summary>
        /// <param name="graphics">Graphics</param>
        /// <param name="rect">선택 영역</param>
        private void DrawImageSizeText(Graphics graphics, Rectangle rect) {
            // The format string takes the width and height as arguments 0 and 1.
            string text = string.Format(NqKSeZvUDbV7boU0gJ.WNMTh5H1vG(1304), rect.Width, rect.Height);
            Size textSize = TextRenderer.MeasureText(text, sizeFont);
            Rectangle bounds = this.ClientRectangle;
            int x = 0;
            int y = 0;
            // Puts the label at the left of the selection if it fits 3 px inside the right edge;
            // otherwise it is right-aligned 3 px from that edge. Example: Right 1920, text width
            // 80, rect.X 1850 gives 1930 > 1917, so x = 1837.
            if (rect.X + textSize.Width <= bounds.Right - 3) {
                x = rect.X + 2;
            }
            else {
                x = bounds.Right - textSize.Width - 3;
            }
            // Puts the label above the selection when there is room, else just inside its top.
            // Example: bounds.Y 0, rect.Y 10, height 15 gives -5 < 3, so y = 12.
            if (rect.Y - textSize.Height >= bounds.Y + 3) {
                y = rect.Y - textSize.Height - 2;
            }
            else {
                y = rect.Y + 2;
            }
            Rectangle textRect = new Rectangle(x, y, textSize.Width, textSize.Height);
            // A black box behind white text keeps the label readable over any screen content.
            graphics.FillRectangle(Brushes.Black, textRect);
            TextRenderer.DrawText(graphics, text, sizeFont, textRect, Color.White);
        }

        #endregion private method
    }
}
