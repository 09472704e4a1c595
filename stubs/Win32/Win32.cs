// Stand-in of the user32/gdi32 calls the capture dialog makes (not to be had under Mono):
// the desktop's window and device context stand for the screen, and BitBlt from it copies the
// screen (X11 under Mono) into the device context of a bitmap's Graphics.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace PrireFen.CaptureImage {
    internal static class Win32 {
        internal enum TernaryRasterOperations : uint {
            SRCCOPY = 0x00CC0020
        }

        internal static IntPtr GetDesktopWindow() {
            return IntPtr.Zero;
        }

        internal static IntPtr GetWindowDC(IntPtr hWnd) {
            return hWnd;
        }

        /// <summary>
        /// hdcSrc is the desktop's device context: the screen is copied.
        /// </summary>
        internal static bool BitBlt(IntPtr hdc, int nXDest, int nYDest, int nWidth, int nHeight, IntPtr hdcSrc, int nXSrc, int nYSrc, TernaryRasterOperations dwRop) {
            using (Graphics graphics = Graphics.FromHdc(hdc)) {
                graphics.CopyFromScreen(nXSrc, nYSrc, nXDest, nYDest, new Size(nWidth, nHeight), (CopyPixelOperation)dwRop);
            }
            return true;
        }

        internal static int ReleaseDC(IntPtr hWnd, IntPtr hDC) {
            return 1;
        }
    }

    internal static class NativeMethods {
        internal struct RECT {
            public int Left, Top, Right, Bottom;

            public RECT(Rectangle rect) {
                Left = rect.Left;
                Top = rect.Top;
                Right = rect.Right;
                Bottom = rect.Bottom;
            }
        }

        internal static bool ClipCursor(ref RECT rect) {
            Cursor.Clip = Rectangle.FromLTRB(rect.Left, rect.Top, rect.Right, rect.Bottom);
            return true;
        }
    }
}
