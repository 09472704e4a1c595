/*
 * Sets up a borderless form that covers the primary screen and shows a frozen, darkened snapshot
 * of the desktop, then creates, moves and resizes the selection rectangle on it. InitializeForm
 * sets Bounds before it calls GetDesktopImage, because the capture reads the form's size. Three
 * pieces of state are shared: start (the last mouse point), dragRect (the raw rectangle, whose
 * width or height may be negative) and the active handle, which is set through
 * InitSelectRectanglePonit and read through RectanglePointArea. Each change goes through
 * NormalRectangle before UpdateSelectRectangle. InitSizablePoints rebuilds the eight handles that
 * ChangeCursor hit-tests, so it must run after the selection changes.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;

namespace PrireFen.CaptureImage
{
    /// <summary>
    /// 截图功能
    /// </summary>
    public partial class CaptureImageTool : Form
    {
        #region  方法
        /// <summary>
        /// 初始化窗体、工具栏和菜单
        /// </summary>
        private void InitializeForm()
        {
            //设置样式
            this.SetStyle(ControlStyles.OptimizedDoubleBuffer |
                ControlStyles.AllPaintingInWmPaint |
                ControlStyles.UserPaint, true);

            //隐藏绘图工具栏、颜色选择和文字录入
            this.toolImageView.Visible = false;
            // These stay hidden until a selection exists; ResetCapture hides the tools again
            // through SetToolsVisible.
            this.toolColorSelector.Visible = false;
            this.toolInputBox.Visible = false;

            this.DoubleBuffered = true;
            this.ShowInTaskbar = false;
            //移除边框
            this.FormBorderStyle = FormBorderStyle.None;
            //铺满整个屏幕
            this.Bounds = Screen.PrimaryScreen.Bounds;

            //图像截取
            this.screenImage = this.GetDesktopImage();
            // The mask is drawn on a copy, so screenImage keeps the pixels without the darkening.
            Bitmap maskedImage = new Bitmap(this.screenImage);
            //在背景上覆盖一层半透明的遮罩
            Graphics g = Graphics.FromImage(maskedImage);
            // shadeBrush is painted over the whole copy to give the darkened background.
            g.FillRectangle(shadeBrush, 0, 0, maskedImage.Width, maskedImage.Height);
            // The Graphics is disposed before the bitmap becomes the background, so no drawing
            // context stays open on it.
            g.Dispose();
            this.BackgroundImage = maskedImage;

            try
            {
                // The cursor file is loaded from the executable's folder. Any exception is
                // swallowed, so a missing or bad file leaves customSelectCursor unassigned here,
                // and the form still opens.
                this.customSelectCursor = new System.Windows.Forms.Cursor(Application.StartupPath + @"\mouseCursor.ico");
            }
            catch { }
            // This is assigned after the load attempt, so it can use the custom cursor if the load
            // succeeded.
            this.Cursor = this.SelectCursor;

            this.contextMenuStrip1.Renderer = new ToolStripRendererEx();

            //录入文字
            this.toolInputBox.TextChanged += new EventHandler(this.TextControl_TextChanged);
            //改变图像的颜色
            this.toolColorSelector.ColorChanged += new EventHandler(CurrColor_ColorChanged);

            //绘图的工具栏
            this.toolImageView.FinishClick += new EventHandler(FinishOperate);
            // The toolbar and the context menu share the same handlers, so Finish, Cancel, Copy
            // and Undo behave the same from either place.
            this.toolImageView.CancelClick += new EventHandler(CancelOperate);
            this.toolImageView.CopyClick += new EventHandler(CopyOperate);
            this.toolImageView.UndoClick += new EventHandler(UndoOperate);
            this.toolImageView.BeforeDrawChanged += new EventHandler(this.DrawPanelControl_BeforeDrawChanged);

            //菜单设置
            this.menuFinish.Click += new EventHandler(FinishOperate);
            this.menuCancel.Click += new EventHandler(CancelOperate);//取消
            this.menuCopy.Click += new EventHandler(CopyOperate);//复制
            this.menuUndo.Click += new EventHandler(UndoOperate);//撤销
            // Save is wired only to the menu; no toolbar event is hooked to it here.
            this.menuSave.Click += new EventHandler(SaveOperate);//保存
        }
        #endregion
        #region 图形处理事件
        /// <summary>
        /// 获取图像
        /// </summary>
        /// <returns></returns>
        private Image GetDesktopImage()
        {
            Bitmap bitmap = null;
            Graphics graphics = null;

            Image image = null;
            IntPtr desktopWnd = IntPtr.Zero;
            IntPtr deviceContext = IntPtr.Zero;
            IntPtr memDc = IntPtr.Zero;

            //确保屏幕真实大小
            Rectangle rc = this.Bounds;
            // The bitmap takes the form's bounds, which InitializeForm has already set to the
            // primary screen.
            bitmap = new Bitmap(rc.Width, rc.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb);

            //创建一个与硬盘相关的自应内存画板
            graphics = Graphics.FromImage(bitmap);

            // While the HDC is held, the Graphics object cannot be drawn on; it is released only
            // after BitBlt has finished.
            memDc = graphics.GetHdc();

            //获取桌面句柄
            desktopWnd = Win32.GetDesktopWindow();
            // This is the device context of the desktop window; BitBlt copies from its origin
            // (0,0) into the bitmap.
            deviceContext = Win32.GetWindowDC(desktopWnd);

            Win32.BitBlt(memDc, 0, 0, this.Width, this.Height, deviceContext, 0, 0,
             Win32.TernaryRasterOperations.SRCCOPY);

            // The desktop DC is released first, and then the bitmap's HDC is returned to the
            // Graphics, so the bitmap holds the copied pixels.
            Win32.ReleaseDC(desktopWnd, deviceContext);
            graphics.ReleaseHdc(memDc);

            image = bitmap;
            return image;
        }
        /// <summary>
        /// 获取选择的面积
        /// </summary>
        /// <param name="addPoint"></param>
        /// <returns></returns>
        private Rectangle GetCurRectangle(Point addPoint)
        {
            //获取鼠标移动到的点的坐标
            this.dragRect = GetRectangle(this.start.X, this.start.Y, addPoint.X, addPoint.Y);

            //设置名称选择的面积，坐标选择面积的宽和高
            return NormalRectangle(this.dragRect);
        }

        /// <summary>
        /// 重新计算选择区域四周的8个调整点
        /// </summary>
        private void InitSizablePoints()
        {
            // The handles are built from the normalized selection, so they sit on the visible
            // edges even when dragRect has a negative size.
            Rectangle rb;

            //获取当前选择区域
            rb = GetSelectImageRect();
            //设置当前边框的坐标点方向和位置
            int left = rb.Left, top = rb.Top;
            //获取中心的X，Y
            int centerX = left + rb.Width / 2, centerY = top + rb.Height / 2;

            // The dictionary returned by GetSizablePoints is reused. It must be cleared first,
            // because Dictionary.Add throws on a key that is already present.
            Dictionary<RectPanCornerDirect, Rectangle> rectangles = GetSizablePoints();
            // Each handle is a 5x5 square starting 2 pixels before its point, so it is centred on
            // it. Example: left=10, width=100 gives centerX=60, and the TopMid handle spans x 58
            // to 62.
            rectangles.Clear();

            #region 加入8个红色的选择矩形
            //左上角
            rectangles.Add(RectPanCornerDirect.TopLeft, new Rectangle(left - 2, top - 2, 5, 5));
            //右上角
            rectangles.Add(RectPanCornerDirect.TopRight, new Rectangle(rb.Right - 2, rb.Top - 2, 5, 5));
            //左下角
            rectangles.Add(RectPanCornerDirect.BottomLeft, new Rectangle(left - 2, rb.Bottom - 2, 5, 5));
            //右下角
            rectangles.Add(RectPanCornerDirect.BottomRight, new Rectangle(rb.Right - 2, rb.Bottom - 2, 5, 5));
            //上边框的中心点
            rectangles.Add(RectPanCornerDirect.TopMid, new Rectangle(centerX - 2, top - 2, 5, 5));
            //下边框的中心点
            rectangles.Add(RectPanCornerDirect.BottomMid, new Rectangle(centerX - 2, rb.Bottom - 2, 5, 5));
            //左边框的中心点
            rectangles.Add(RectPanCornerDirect.MidLeft, new Rectangle(left - 2, centerY - 2, 5, 5));
            //右边框的中心点
            rectangles.Add(RectPanCornerDirect.MidRight, new Rectangle(rb.Right - 2, centerY - 2, 5, 5));
            #endregion
        }
        /// <summary>
        /// 设定光标的样式
        /// </summary>
        /// <param name="mousePoint"></param>
        private void ChangeCursor(Point mousePoint)
        {
            //默认鼠标不在任何调整点上
            this.InitSelectRectanglePonit(RectPanCornerDirect.None);
            #region 循环判断鼠标位置
            // The first handle that contains the point wins, because of the break. Handles are
            // checked before the selection body, so a point on an edge handle resizes rather than
            // moves.
            foreach (RectPanCornerDirect rectPanCornerDirect in this.GetSizablePoints().Keys)
            {
                //获取调整点的面积
                Rectangle rect = this.GetSizablePoints()[rectPanCornerDirect];
                //判读，鼠标位置是否在调整点外
                if (rect.Contains(mousePoint))
                {
                    //设置选区
                    InitSelectRectanglePonit(rectPanCornerDirect);
                    break;
                }
            }
            #endregion

            //不在调整点上时，判断是否位于选择区域内
            if (this.RectanglePointArea() == RectPanCornerDirect.None)
            {
                // This is reached only when no handle matched. Handles reach 2 pixels outside the
                // selection, but the Move area is only the selection itself.
                Rectangle rectSelect = GetSelectImageRect();
                if (rectSelect.Contains(mousePoint))
                {
                    this.InitSelectRectanglePonit(RectPanCornerDirect.Move);
                }
            }

            // The cursor matches the active handle. With no handle and no Move area, it falls back
            // to SelectCursor.
            switch (RectanglePointArea())
            {
                case RectPanCornerDirect.TopMid:
                case RectPanCornerDirect.BottomMid:
                    this.Cursor = Cursors.SizeNS;
                    break;
                case RectPanCornerDirect.TopRight:
                case RectPanCornerDirect.BottomLeft:
                    this.Cursor = Cursors.SizeNESW;
                    break;
                case RectPanCornerDirect.Move:
                    this.Cursor = Cursors.SizeAll;
                    break;
                case RectPanCornerDirect.TopLeft:
                case RectPanCornerDirect.BottomRight:
                    this.Cursor = Cursors.SizeNWSE;
                    break;
                case RectPanCornerDirect.MidLeft:
                case RectPanCornerDirect.MidRight:
                    this.Cursor = Cursors.SizeWE;
                    break;
                default:
                    this.Cursor = this.SelectCursor;
                    break;
            }
        }

        /// <summary>
        /// 红色框移动处理事件
        /// </summary>
        /// <param name="curPoint"></param>
        private void Rectangle_move_change(Point curPoint)
        {
            //获的当前选中区的坐标
            Rectangle rect = this.dragRect;
            //左右边界
            int left = rect.Left, right = rect.Right;
            //上下边界
            int top = rect.Top, bottom = rect.Bottom;
            //是否整体移动
            bool isMove = false;
            // The active handle was chosen earlier by ChangeCursor, so this drag keeps acting on
            // the same edge or edges.
            switch (this.RectanglePointArea())
            {
                //整体移动选择区域
                case RectPanCornerDirect.Move:
                    // The offset is the change since the last event, because start is reset to
                    // curPoint below. Example: start (50,50) and cur (55,48) moves the rectangle
                    // by (5,-2).
                    rect.Offset(curPoint.X - this.start.X, curPoint.Y - this.start.Y);
                    isMove = true;
                    break;
                //上中，调整上边
                case RectPanCornerDirect.TopMid:
                    top = curPoint.Y;
                    break;
                //左下角，调整左边和下边
                case RectPanCornerDirect.BottomLeft:
                    left = curPoint.X;
                    bottom = curPoint.Y;
                    break;
                //右下角，调整右边和下边
                case RectPanCornerDirect.BottomRight:
                    right = curPoint.X;
                    bottom = curPoint.Y;
                    break;
                //右上角，调整右边和上边
                case RectPanCornerDirect.TopRight:
                    right = curPoint.X;
                    top = curPoint.Y;
                    break;
                //左上角，调整左边和上边
                case RectPanCornerDirect.TopLeft:
                    left = curPoint.X;
                    top = curPoint.Y;
                    break;
                //右中，调整右边
                case RectPanCornerDirect.MidRight:
                    right = curPoint.X;
                    break;
                //下中，调整下边
                case RectPanCornerDirect.BottomMid:
                    bottom = curPoint.Y;
                    break;
                //左中，调整左边
                case RectPanCornerDirect.MidLeft:
                    left = curPoint.X;
                    break;
                default:
                    break;
            }
            // When resizing, the size is rebuilt from the edges and may turn negative if an edge
            // passes the opposite one. Example: rect spanning x 10 to 110 on MidRight with cur.X=5
            // gives X=10, Width=-5.
            if (!isMove)
            {
                rect.X = left;
                rect.Y = top;
                rect.Width = right - left;
                rect.Height = bottom - top;
            }
            //记录本次鼠标位置
            this.start = curPoint;
            // dragRect keeps the raw, possibly negative rectangle, so later moves still track the
            // same edge. Only the normalized copy is shown as the selection.
            this.dragRect = rect;
            //设置选区的区域
            this.UpdateSelectRectangle(this.NormalRectangle(rect));
        }
        /// <summary>
        /// 规范化矩形，使宽高为正
        /// </summary>
        /// <param name="rect"></param>
        /// <returns></returns>
        private Rectangle NormalRectangle(Rectangle rect)
        {
            Rectangle rc = rect;
            // Taking the minimum of the origin and the far edge handles negative sizes. Example:
            // X=10, Width=-5 gives Right=5, left=5, Width=5.
            int left = Math.Min(rc.X, rc.Right);
            int top = Math.Min(rc.Y, rc.Bottom);
            rc.X = left;
            rc.Y = top;
            // The size is clamped to at least 1, so a zero-width drag still yields a 1-pixel
            // selection.
            rc.Width = Math.Max(1, Math.Abs(rc.Width));
            rc.Height = Math.Max(1, Math.Abs(rc.Height));
            return rc;
        }
        /// <summary>
        /// 重置截图区域
        /// </summary>
        private void ResetCapture()
        {
            this.SetToolsVisible(false);
            //清空选择区域
            this.dragRect = Rectangle.Empty;
            // The raw dragRect and the displayed selection are both emptied, so neither can bring
            // back the old area.
            this.UpdateSelectRectangle(Rectangle.Empty);
            // Clearing the active handle makes the next mouse move start a new selection instead
            // of resizing the old one.
            this.InitSelectRectanglePonit(RectPanCornerDirect.None);
            this.ClearDrawState();
            //正在录入文字时先结束录入
            if (this.toolInputBox.Visible)
            {
                // An open text box is closed only while it is visible.
                this.EndTextInput();
            }
            // The operation history is cleared, so Undo after a reset has nothing from the earlier
            // selection to reverse.
            this.GetOperationManager().Clear();
            //重绘
            this.Invalidate();
        }
        #endregion
    }
}
