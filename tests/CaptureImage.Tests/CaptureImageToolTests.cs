/*
 * These tests drive a screen-region capture dialog with synthetic mouse and key events over a
 * known backdrop: a 400x300 borderless window, green with a blue right half starting at x 200.
 * Driven calls the dialog's protected handlers directly. Run performs the steps from the Shown
 * event, so they happen inside ShowDialog's modal loop, and then returns the dialog's result. The
 * tests check the captured or saved image's size and the colours on either side of the x 200 edge,
 * which shows the offset of the captured pixels. They also count red pixels to see drawn marks.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using PrireFen.CaptureImage;
using Xunit;

public class CaptureImageToolTests {
    /// <summary>
    /// Drag sends down, a midway move, the end move and up, so the dialog sees a move with the
    /// button held, as a real drag would produce.
    /// </summary>
    class Driven : CaptureImageTool {
        public void Down(int x, int y) => OnMouseDown(new MouseEventArgs(MouseButtons.Left, 1, x, y, 0));
        public void Hover(int x, int y) => OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, x, y, 0));
        public void Drag(int x1, int y1, int x2, int y2) {
            Down(x1, y1);
            OnMouseMove(new MouseEventArgs(MouseButtons.Left, 0, (x1 + x2) / 2, (y1 + y2) / 2, 0));
            OnMouseMove(new MouseEventArgs(MouseButtons.Left, 0, x2, y2, 0));
            OnMouseUp(new MouseEventArgs(MouseButtons.Left, 1, x2, y2, 0));
        }
        public void RightClick(int x, int y) => OnMouseUp(new MouseEventArgs(MouseButtons.Right, 1, x, y, 0));
        public void DoubleClick(int x, int y) => OnMouseDoubleClick(new MouseEventArgs(MouseButtons.Left, 2, x, y, 0));
        public void Escape() => OnKeyDown(new KeyEventArgs(Keys.Escape));
        /// <summary>
        /// Searches the items of every tool strip for an exact text match; First throws if no item
        /// carries that text.
        /// </summary>
        public void Tool(string text) => Controls.OfType<ToolStrip>().SelectMany(t => t.Items.Cast<ToolStripItem>()).First(i => i.Text == text).PerformClick();
        /// <summary>
        /// Single throws unless the dialog holds exactly one TextBox when this is read.
        /// </summary>
        public TextBox Input => Controls.OfType<TextBox>().Single();
    }

    static readonly Color Green = Color.FromArgb(0, 200, 0), Blue = Color.FromArgb(0, 0, 200);

    /// <summary>
    /// Puts a green window with a blue right half at the screen's top left, then runs the dialog
    /// over it with the given steps.
    /// </summary>
    static DialogResult Run(Action<Driven> steps, out Driven dialog) {
        // The tests treat dialog coordinates as screen coordinates, so placing the backdrop at 0,0
        // puts the colour edge at x 200 in both.
        using (Form backdrop = new Form { FormBorderStyle = FormBorderStyle.None, StartPosition = FormStartPosition.Manual, Bounds = new Rectangle(0, 0, 400, 300), BackColor = Green }) {
            backdrop.Controls.Add(new Panel { Bounds = new Rectangle(200, 0, 200, 300), BackColor = Blue });
            backdrop.Show();
            // Pumps messages for about 300 ms so the backdrop is painted on screen before the
            // dialog captures it.
            for (int i = 0; i < 10; i++) { Application.DoEvents(); Thread.Sleep(30); }
            Driven f = dialog = new Driven();
            Exception error = null;
            // An exception from the steps is stored and rethrown, wrapped, after ShowDialog
            // returns, instead of escaping the modal loop.
            f.Shown += (s, e) => {
                try { steps(f); } catch (Exception ex) { error = ex; }
                // If the steps did not close the dialog, Abort closes it so ShowDialog returns.
                if (f.DialogResult == DialogResult.None) f.DialogResult = DialogResult.Abort;
            };
            DialogResult result = f.ShowDialog();
            if (error != null) throw new Exception("steps failed", error);
            return result;
        }
    }

    static bool IsRed(Color c) => c.R > 150 && c.G < 120 && c.B < 120;

    /// <summary>
    /// Reads the bitmap pixel by pixel, so the area must lie inside the image.
    /// </summary>
    static int RedPixels(Image image, Rectangle area) {
        Bitmap b = (Bitmap)image;
        int n = 0;
        for (int x = area.Left; x < area.Right; x++)
            for (int y = area.Top; y < area.Bottom; y++)
                if (IsRed(b.GetPixel(x, y))) n++;
        return n;
    }

    [Fact]
    public void DragResizeMoveAndDoubleClickReturnTheRegionsPixels() {
        // The first drag selects (150,50) to (250,100). Grabbing the corner grip and dragging by
        // (+20,+20) makes it 120x70. Dragging from inside moves it by (-10,+10).
        DialogResult result = Run(f => {
            f.Drag(150, 50, 250, 100);          // 100 x 50
            f.Hover(250, 100);                  // bottom-right grip
            f.Drag(250, 100, 270, 120);         // 120 x 70
            f.Hover(200, 80);                   // inside: move
            f.Drag(200, 80, 190, 90);           // by (-10, +10): (140, 60) - (260, 130)
            f.DoubleClick(200, 90);
        }, out Driven dialog);
        Assert.Equal(DialogResult.OK, result);
        Bitmap image = (Bitmap)dialog.Image;
        Assert.Equal(new Size(120, 70), image.Size);
        // The selection starts at screen x 140, so image x 59 is screen 199 (green) and image x 60
        // is screen 200 (blue); image y 35 is screen y 95.
        Assert.Equal(Green.ToArgb(), image.GetPixel(59, 35).ToArgb());   // screen x 199
        Assert.Equal(Blue.ToArgb(), image.GetPixel(60, 35).ToArgb());    // screen x 200, not darkened
    }

    [Fact]
    public void EscapeAndRightClicksCancel() {
        // Escape cancels even while a selection exists.
        Assert.Equal(DialogResult.Cancel, Run(f => { f.Drag(10, 10, 50, 50); f.Escape(); }, out _));
        // The first right click outside the selection drops it; the second, with none, cancels.
        Assert.Equal(DialogResult.Cancel, Run(f => { f.Drag(10, 10, 50, 50); f.RightClick(100, 100); f.RightClick(100, 100); }, out _));
    }

    [Fact]
    public void RectangleAndTextAreDrawnAndUndoRemovesTheText() {
        Image copied = null;
        DialogResult result = Run(f => {
            // The selection begins at (10,10), so image coordinates are screen coordinates minus
            // 10.
            f.Drag(10, 10, 190, 150);
            f.Tool("矩形");
            // The rectangle from (20,20) to (60,60) lands at image x 10 to 50; rectangleSide
            // covers image x 9 to 11 and y 15 to 44, over its left side.
            f.Drag(20, 20, 60, 60);
            f.Tool("文字");
            // The text box from (100,40) to (180,100) lands at image (90,30) with size 80x60,
            // which is exactly textArea.
            f.Drag(100, 40, 180, 100);
            f.Input.Text = "Hi";
            f.Tool("复制");                      // builds the image that goes to the clipboard
            // Captured before the undo, so this copy still holds the text; the final Image, taken
            // after the undo, must keep only the rectangle.
            copied = f.Image;
            f.Tool("撤销");
            f.Tool("完成");
        }, out Driven dialog);
        Assert.Equal(DialogResult.OK, result);
        Rectangle textArea = new Rectangle(90, 30, 80, 60), rectangleSide = new Rectangle(9, 15, 3, 30);
        Assert.True(RedPixels(copied, textArea) > 5);
        Assert.True(RedPixels(copied, rectangleSide) > 20);
        Assert.Equal(0, RedPixels(dialog.Image, textArea));
        Assert.True(RedPixels(dialog.Image, rectangleSide) > 20);
    }

    [Fact]
    public void SaveWritesTheSelectionInTheFormatOfItsExtension() {
        string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
        Directory.CreateDirectory(dir);
        // SaveImage is not public and is reached through reflection; GetMethod returns null if it
        // is missing, and the Invoke below then fails.
        MethodInfo save = typeof(CaptureImageTool).GetMethod("SaveImage", BindingFlags.Instance | BindingFlags.NonPublic);
        Run(f => {
            // The selection is 40x20 and straddles x 200: image x 9 is screen 199 (green) and
            // image x 10 is screen 200 (blue).
            f.Drag(190, 10, 230, 30);
            save.Invoke(f, new object[] { Path.Combine(dir, "a.png") });
            // The upper-case extension must still produce a BMP file, so the format is expected to
            // be chosen regardless of case.
            save.Invoke(f, new object[] { Path.Combine(dir, "a.BMP") });
            // Escape closes the dialog so Run returns; its result is not checked here.
            f.Escape();
        }, out _);
        using (Bitmap png = new Bitmap(Path.Combine(dir, "a.png")), bmp = new Bitmap(Path.Combine(dir, "a.BMP"))) {
            Assert.Equal(ImageFormat.Png.Guid, png.RawFormat.Guid);
            Assert.Equal(ImageFormat.Bmp.Guid, bmp.RawFormat.Guid);
            Assert.Equal(new Size(40, 20), png.Size);
            Assert.Equal(Green.ToArgb(), png.GetPixel(9, 5).ToArgb());
            Assert.Equal(Blue.ToArgb(), png.GetPixel(10, 5).ToArgb());
        }
        // Reached only if every assertion passes; otherwise the temporary folder stays.
        Directory.Delete(dir, true);
    }
}
