using System.Drawing;
using System.Windows.Forms;

namespace PrireFen.CaptureImage {
    public partial class CaptureImageTool : Form {
        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
        /// <param name="disposing">如果应释放托管资源，为 true；否则为 false。</param>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void SetDrawToolsLocation() {
            Rectangle selectRect = GetSelectImageRect();
            Rectangle bounds = this.ClientRectangle;

            int X = selectRect.Right - toolImageView.Width - 2;
            int Y = 0;

            // 设定布局风格
            DrawToolsDockStyle dockStyle = DrawToolsDockStyle.None;

            if (selectRect.Bottom + toolImageView.Height + 2 > bounds.Bottom) {
                if (selectRect.Y - toolImageView.Height - 2 < bounds.Top) {
                    Y = selectRect.Bottom - toolImageView.Height - 2;
                    dockStyle = DrawToolsDockStyle.BottomUp;
                } else {
                    Y = selectRect.Y - toolImageView.Height - 2;
                    dockStyle = DrawToolsDockStyle.Top;
                }
            } else {
                Y = selectRect.Bottom + 2;
                dockStyle = DrawToolsDockStyle.Bottom;
            }

            toolImageView.DockStyle = dockStyle;
            toolImageView.Location = new Point(X, Y);
            toolImageView.Visible = true;
        }

        private void HideDrawTools() {
            toolImageView.Visible = false;
            toolImageView.Reset();
            HideColorSelector();
        }

        private void ShowColorSelector() {
            int X = 0;
            int Y = 0;
            Rectangle toolBounds = toolImageView.Bounds;

            switch (toolImageView.DockStyle) {
                case DrawToolsDockStyle.Top:
                case DrawToolsDockStyle.BottomUp:
                    X = toolBounds.X;
                    Y = toolBounds.Y - toolColorSelector.Height - 2;
                    break;
                case DrawToolsDockStyle.Bottom:
                    X = toolBounds.X;
                    Y = toolBounds.Bottom + 2;
                    break;
            }

            toolColorSelector.Location = new Point(X, Y);
            toolColorSelector.Visible = true;
        }

        private void HideColorSelector() {
            if (!toolColorSelector.Visible) {
                return;
            }
            toolColorSelector.Visible = false;
            toolColorSelector.Reset();
        }

        private void ShowTextBox() {
            Rectangle selectRect = GetSelectImageRect();
            if (!selectRect.Contains(start)) {
                return;
            }

            Rectangle textRect = NormalRectangle(Rectangle.FromLTRB(start.X, start.Y, end.X, end.Y));
            textRect.Inflate(-1, -1);

            toolInputBox.Bounds = textRect;
            toolInputBox.Text = "";
            toolInputBox.ForeColor = GetSelectedColor();
            toolInputBox.Font = new Font(toolInputBox.Font.FontFamily, (float)GetFontSize());
            toolInputBox.Visible = true;
            toolInputBox.Focus();
        }

        private void HideTextBox() {
            toolInputBox.Visible = false;
            toolInputBox.Text = string.Empty;
        }

        private void AddDrawOperation(Point point) {
            Rectangle selectRect = GetSelectImageRect();
            if (!selectRect.Contains(start)) {
                return;
            }

            Color color = GetSelectedColor();

            switch (GetDrawStyle()) {
                case DrawStyle.Rectangle:
                    GetOperationManager().AddOperation(
                        DrawToolType.Rectangle,
                        color,
                        (object)NormalRectangle(Rectangle.FromLTRB(start.X, start.Y, point.X, point.Y)));
                    break;
                case DrawStyle.Ellipse:
                    GetOperationManager().AddOperation(
                        DrawToolType.Ellipse,
                        color,
                        (object)NormalRectangle(Rectangle.FromLTRB(start.X, start.Y, point.X, point.Y)));
                    break;
                case DrawStyle.Arrow:
                    Point[] points = new Point[2];
                    points[0] = start;
                    points[1] = point;
                    GetOperationManager().AddOperation(DrawToolType.Arrow, color, points);
                    break;
                case DrawStyle.Text:
                    ShowTextBox();
                    Rectangle textRect = NormalRectangle(Rectangle.FromLTRB(start.X, start.Y, point.X, point.Y));
                    TextSubItem textItem = new TextSubItem(string.Empty, this.Font, textRect);
                    GetOperationManager().AddOperation(DrawToolType.Text, color, textItem);
                    break;
                case DrawStyle.Line:
                    if (GetLinePoints().Count >= 2) {
                        GetOperationManager().AddOperation(DrawToolType.Line, color, GetLinePoints().ToArray());
                        GetLinePoints().Clear();
                    }
                    break;
            }
        }

        private void SetCursorClip(bool useClientRectangle) {
            Rectangle clipRect;
            if (useClientRectangle) {
                clipRect = this.ClientRectangle;
            } else {
                clipRect = GetSelectImageRect();
            }

            NativeMethods.RECT nativeRect = new NativeMethods.RECT(clipRect);
            NativeMethods.ClipCursor(ref nativeRect);
        }

        private void CaptureImageTool_KeyDown(object sender, KeyEventArgs e) {
            if (e.KeyCode != Keys.Escape) {
                return;
            }

            if (shiftPress) {
                contextMenuStrip1.Close();
                shiftPress = false;
            } else {
                this.DialogResult = DialogResult.Cancel;
                this.Close();
            }
        }
    }
}
