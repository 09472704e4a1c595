/*
 * Static pass-through helpers for the capture form: each one casts its object arguments to a
 * concrete type and makes one call into GDI+, WinForms, the clipboard, a file dialog, a screen, a
 * cursor or a project type such as OperateManager, ColorSelector or DrawToolsControl. Every helper
 * is marked NoInlining, so the JIT keeps each as its own call instead of merging it into the
 * caller. None of them keeps state; besides the arguments, the only member read is captureImage,
 * through Image. A wrong argument type throws InvalidCastException at the cast, and a null
 * instance argument throws NullReferenceException when its member is called.
 */
using PrireFen.CaptureImage.Properties;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace PrireFen.CaptureImage
{
	public partial class CaptureImageTool : Form
	{
		/// <summary>
		/// Returns the captureImage field itself, not a copy, so a caller that disposes or changes
		/// this image affects the form's own capture.
		/// </summary>
		public Image Image => captureImage;

		/// <summary>
		/// Fills with whatever Brush the caller passes; the rectangle is in the coordinates of that
		/// Graphics.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void FillRectangle(object e, object g, Rectangle o)
		{
			((Graphics)e).FillRectangle((Brush)g, o);
		}

		/// <summary>
		/// Works for any IDisposable; do not pass shared stock objects such as Brushes.Black or the
		/// Cursors values returned below, since those belong to the framework.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void DisposeObject(object e)
		{
			((IDisposable)e).Dispose();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static Color GetBorderColor(object e)
		{
			return ((CaptureImageToolColorTable)e).BorderColor;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void DrawRectangle(object e, object g, Rectangle o)
		{
			((Graphics)e).DrawRectangle((Pen)g, o);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static Color GetBackColorPressed(object e)
		{
			return ((CaptureImageToolColorTable)e).BackColorPressed;
		}

		/// <summary>
		/// OnClosing is protected, and this static member can call it only because it sits inside
		/// CaptureImageTool; it raises the Closing event, and the caller can read Cancel on the
		/// same CancelEventArgs afterwards.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void CallOnClosing(object e, object g)
		{
			((CaptureImageTool)e).OnClosing((CancelEventArgs)g);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void ClearSizeGripRects(object e)
		{
			((Dictionary<SizeGrip, Rectangle>)e).Clear();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void DisposeOperateManager(object e)
		{
			((OperateManager)e).Dispose();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void ClearPoints(object e)
		{
			((List<Point>)e).Clear();
		}

		/// <summary>
		/// Formats with exactly two arguments, so a format string that refers to {2} or higher
		/// throws FormatException.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object FormatString(object e, object g, object o)
		{
			return string.Format((string)e, g, o);
		}

		/// <summary>
		/// Measures with GDI text rendering (TextRenderer), which can give a different size than
		/// GDI+ Graphics.DrawString for the same string and font, so text measured here fits best
		/// when drawn with DrawText below.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static Size MeasureText(object e, object g)
		{
			return TextRenderer.MeasureText((string)e, (Font)g);
		}

		/// <summary>
		/// Returns the bounds of the screen that holds the largest part of the control, which on a
		/// multi-monitor setup can differ from the primary screen used by GetPrimaryScreen.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static Rectangle GetScreenBounds(object e)
		{
			return Screen.GetBounds((System.Windows.Forms.Control)e);
		}

		/// <summary>
		/// Brushes.Black is a shared brush owned by the framework and must not be disposed.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetBlackBrush()
		{
			return Brushes.Black;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static Color GetWhiteColor()
		{
			return Color.White;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void DrawText(object e, object g, object o, Rectangle ac, Color ad)
		{
			TextRenderer.DrawText((IDeviceContext)e, (string)g, (Font)o, ac, ad);
		}

		/// <summary>
		/// Converts edges to origin and size: left 10, top 20, right 50, bottom 60 gives X 10, Y
		/// 20, Width 40, Height 40; right smaller than left gives a negative width.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static Rectangle RectangleFromLTRB(int e, int g, int o, int ac)
		{
			return Rectangle.FromLTRB(e, g, o, ac);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void DrawEllipse(object e, object g, Rectangle o)
		{
			((Graphics)e).DrawEllipse((Pen)g, o);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetEndCap(object e, LineCap g)
		{
			((Pen)e).EndCap = g;
		}

		/// <summary>
		/// Setting CustomEndCap also switches the pen's EndCap to Custom, so a later SetEndCap
		/// replaces the custom cap.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetCustomEndCap(object e, object g)
		{
			((Pen)e).CustomEndCap = (CustomLineCap)g;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void DrawLine(object e, object g, Point o, Point ac)
		{
			((Graphics)e).DrawLine((Pen)g, o, ac);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetDashStyle(object e, DashStyle g)
		{
			((Pen)e).DashStyle = g;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetDashCap(object e, DashCap g)
		{
			((Pen)e).DashCap = g;
		}

		/// <summary>
		/// Copies static data held behind the field handle into the array; the array's element type
		/// and length must match that data, or the runtime throws.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void InitializeArray(object e, RuntimeFieldHandle g)
		{
			RuntimeHelpers.InitializeArray((Array)e, g);
		}

		/// <summary>
		/// Assigning DashPattern switches DashStyle to Custom, so calling SetDashStyle afterwards
		/// discards the pattern; the pattern values are dash and gap lengths in multiples of the
		/// pen width.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetDashPattern(object e, object g)
		{
			((Pen)e).DashPattern = (float[])g;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int GetPointCount(object e)
		{
			return ((List<Point>)e).Count;
		}

		/// <summary>
		/// Copies the list into a new array, so later changes to the list do not affect the array
		/// passed to DrawLines.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object PointsToArray(object e)
		{
			return ((List<Point>)e).ToArray();
		}

		/// <summary>
		/// Graphics.DrawLines needs at least two points; fewer throw ArgumentException, so
		/// GetPointCount can be checked first.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void DrawLines(object e, object g, object o)
		{
			((Graphics)e).DrawLines((Pen)g, (Point[])o);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static Color GetOperateColor(object e)
		{
			return ((OperateObject)e).GetColor();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetTextDataText(object e)
		{
			return ((DrawTextData)e).GetText();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static Rectangle GetTextDataRect(object e)
		{
			return ((DrawTextData)e).GetTextRect();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetTextDataFont(object e)
		{
			return ((DrawTextData)e).GetFont();
		}

		/// <summary>
		/// Uses the implicit Rectangle-to-RectangleF conversion: {1, 2, 30, 40} becomes {1f, 2f,
		/// 30f, 40f} without rounding.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static RectangleF ToRectangleF(Rectangle e)
		{
			return e;
		}

		/// <summary>
		/// Draws with GDI+, unlike DrawText above which uses GDI, so the two can place and wrap the
		/// same text differently.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void DrawString(object e, object g, object o, object ac, RectangleF ad)
		{
			((Graphics)e).DrawString((string)g, (Font)o, (Brush)ac, ad);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int GetControlWidth(object e)
		{
			return ((System.Windows.Forms.Control)e).Width;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int GetControlHeight(object e)
		{
			return ((System.Windows.Forms.Control)e).Height;
		}

		/// <summary>
		/// The caller owns the returned Graphics and must release it with DisposeGraphics;
		/// Graphics.FromImage throws for images with an indexed pixel format.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GraphicsFromImage(object e)
		{
			return Graphics.FromImage((Image)e);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetInterpolationMode(object e, InterpolationMode g)
		{
			((Graphics)e).InterpolationMode = g;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void DrawImageAtPoint(object e, object g, Point o)
		{
			((Graphics)e).DrawImage((Image)g, o);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void FlushGraphics(object e)
		{
			((Graphics)e).Flush();
		}

		/// <summary>
		/// Draws only the source rectangle of the image, with its top-left corner at the given x
		/// and y; the GraphicsUnit states the unit of the source rectangle.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void DrawImagePart(object e, object g, int o, int ac, Rectangle ad, GraphicsUnit ae)
		{
			((Graphics)e).DrawImage((Image)g, o, ac, ad, ae);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void DisposeGraphics(object e)
		{
			((Graphics)e).Dispose();
		}

		/// <summary>
		/// With true as the second argument the data stays on the clipboard after the process
		/// exits; Clipboard calls need an STA thread and throw ThreadStateException otherwise.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetClipboardData(object e, bool g)
		{
			Clipboard.SetDataObject(e, g);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetForeColor(object e, Color g)
		{
			((System.Windows.Forms.Control)e).ForeColor = g;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void ResetColorSelector(object e)
		{
			((ColorSelector)e).Reset();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void ChangeColorSelectorToFontStyle(object e)
		{
			((ColorSelector)e).ChangeToFontStyle();
		}

		/// <summary>
		/// Local time, not UTC.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static DateTime GetNow()
		{
			return DateTime.Now;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetDefaultExt(object e)
		{
			return ((FileDialog)e).DefaultExt;
		}

		/// <summary>
		/// Joins four strings; a null part counts as an empty string rather than throwing.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object ConcatStrings(object e, object g, object o, object ac)
		{
			return string.Concat((string)e, (string)g, (string)o, (string)ac);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetFileName(object e, object g)
		{
			((FileDialog)e).FileName = (string)g;
		}

		/// <summary>
		/// Blocks until the dialog closes; FileName is meaningful to read through GetFileName only
		/// when the result is DialogResult.OK.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static DialogResult ShowFileDialog(object e)
		{
			return ((System.Windows.Forms.CommonDialog)e).ShowDialog();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetFileName(object e)
		{
			return ((FileDialog)e).FileName;
		}

		/// <summary>
		/// Returns -1 when the character is absent. With SubstringOf and GetStringLength this can
		/// cut out an extension: in "shot.PNG", '.' is at 4 and the length is 8, so
		/// SubstringOf(name, 4, 4) gives ".PNG".
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int LastIndexOfChar(object e, char g)
		{
			return ((string)e).LastIndexOf(g);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int GetStringLength(object e)
		{
			return ((string)e).Length;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object SubstringOf(object e, int g, int o)
		{
			return ((string)e).Substring(g, o);
		}

		/// <summary>
		/// Lower-cases with the current culture's rules, so ".PNG" becomes ".png" for comparing
		/// through StringEquals.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object ToLowerString(object e)
		{
			return ((string)e).ToLower();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetBmpFormat()
		{
			return ImageFormat.Bmp;
		}

		/// <summary>
		/// Compares ordinally and case-sensitively; two nulls compare equal.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static bool StringEquals(object e, object g)
		{
			return (string)e == (string)g;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetJpegFormat()
		{
			return ImageFormat.Jpeg;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetPngFormat()
		{
			return ImageFormat.Png;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetGifFormat()
		{
			return ImageFormat.Gif;
		}

		/// <summary>
		/// The ImageFormat passed in, such as one from the Bmp, Jpeg, Png or Gif getters above,
		/// sets the encoding regardless of the file name's extension; GDI+ failures surface as
		/// ExternalException.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SaveImage(object e, object g, object o)
		{
			((Image)e).Save((string)g, (ImageFormat)o);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void CloseForm(object e)
		{
			((Form)e).Close();
		}

		/// <summary>
		/// The first string is the message text and the second the caption.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static DialogResult ShowMessageBox(object e, object g, MessageBoxButtons o)
		{
			return MessageBox.Show((string)e, (string)g, o);
		}

		/// <summary>
		/// SetStyle is protected and reachable here only because this helper is a member of
		/// CaptureImageTool.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetControlStyle(object e, ControlStyles g, bool o)
		{
			((CaptureImageTool)e).SetStyle(g, o);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetVisible(object e, bool g)
		{
			((System.Windows.Forms.Control)e).Visible = g;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetTopMost(object e, bool g)
		{
			((Form)e).TopMost = g;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetShowInTaskbar(object e, bool g)
		{
			((Form)e).ShowInTaskbar = g;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetFormBorderStyle(object e, FormBorderStyle g)
		{
			((Form)e).FormBorderStyle = g;
		}

		/// <summary>
		/// Screen.PrimaryScreen always gives the primary monitor, whatever screen the form is on.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetPrimaryScreen()
		{
			return Screen.PrimaryScreen;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static Rectangle GetBoundsOfScreen(object e)
		{
			return ((Screen)e).Bounds;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetFormBounds(object e, Rectangle g)
		{
			((System.Windows.Forms.Control)e).Bounds = g;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int GetImageWidth(object e)
		{
			return ((Image)e).Width;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int GetImageHeight(object e)
		{
			return ((Image)e).Height;
		}

		/// <summary>
		/// Fills by x, y, width and height; a zero or negative width or height draws nothing.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void FillRectangleArea(object e, object g, int o, int ac, int ad, int ae)
		{
			((Graphics)e).FillRectangle((Brush)g, o, ac, ad, ae);
		}

		/// <summary>
		/// The control keeps a reference to the image, so that image must stay undisposed while the
		/// control shows it.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetBackgroundImage(object e, object g)
		{
			((System.Windows.Forms.Control)e).BackgroundImage = (Image)g;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetResourceIcon()
		{
			return Resources.GetIcon();
		}

		/// <summary>
		/// The handle belongs to the Icon and is valid only until that Icon is disposed.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static nint GetIconHandle(object e)
		{
			return ((Icon)e).Handle;
		}

		/// <summary>
		/// Each call adds another subscription; adding the same handler twice makes it run twice
		/// per event, and this holds for every Add helper below.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void AddLostFocusHandler(object e, object g)
		{
			((System.Windows.Forms.Control)e).LostFocus += (EventHandler)g;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void AddColorChangedHandler(object e, object g)
		{
			((ColorSelector)e).ColorChanged += (EventHandler)g;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void AddButtonExitClickHandler(object e, object g)
		{
			((DrawToolsControl)e).ButtonExitClick += (EventHandler)g;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void AddButtonAcceptClickHandler(object e, object g)
		{
			((DrawToolsControl)e).ButtonAcceptClick += (EventHandler)g;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void AddButtonSaveClickHandler(object e, object g)
		{
			((DrawToolsControl)e).ButtonSaveClick += (EventHandler)g;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void AddButtonRedoClickHandler(object e, object g)
		{
			((DrawToolsControl)e).ButtonRedoClick += (EventHandler)g;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void AddButtonDrawStyleClickHandler(object e, object g)
		{
			((DrawToolsControl)e).ButtonDrawStyleClick += (EventHandler)g;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void AddToolStripItemClickHandler(object e, object g)
		{
			((ToolStripItem)e).Click += (EventHandler)g;
		}

		/// <summary>
		/// Must be paired with ReleaseGraphicsHdc on the same Graphics; until then, GDI+ drawing
		/// calls on that Graphics throw InvalidOperationException.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static nint GetGraphicsHdc(object e)
		{
			return ((Graphics)e).GetHdc();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void ReleaseGraphicsHdc(object e, nint g)
		{
			((Graphics)e).ReleaseHdc(g);
		}

		/// <summary>
		/// These cursor getters return shared framework cursors that must not be disposed.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetSizeNWSECursor()
		{
			return Cursors.SizeNWSE;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetSizeNESWCursor()
		{
			return Cursors.SizeNESW;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetSizeNSCursor()
		{
			return Cursors.SizeNS;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetSizeWECursor()
		{
			return Cursors.SizeWE;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetSizeAllCursor()
		{
			return Cursors.SizeAll;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int MinOf(int e, int g)
		{
			return Math.Min(e, g);
		}

		/// <summary>
		/// Math.Abs throws OverflowException for int.MinValue, because its positive value does not
		/// fit in an int.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int AbsOf(int e)
		{
			return Math.Abs(e);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int MaxOf(int e, int g)
		{
			return Math.Max(e, g);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void RedoOperate(object e)
		{
			((OperateManager)e).RedoOperate();
		}

		/// <summary>
		/// Same as GetControlWidth and works on any Control, not only the tools control.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int GetToolsWidth(object e)
		{
			return ((System.Windows.Forms.Control)e).Width;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int GetToolsHeight(object e)
		{
			return ((System.Windows.Forms.Control)e).Height;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetDrawToolsDockStyle(object e, DrawToolsDockStyle value)
		{
			((DrawToolsControl)e).DrawToolsDockStyle = value;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetLocation(object e, Point g)
		{
			((System.Windows.Forms.Control)e).Location = g;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void ResetToolsDrawStyle(object e)
		{
			((DrawToolsControl)e).ResetDrawStyle();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static Rectangle GetControlBounds(object e)
		{
			return ((System.Windows.Forms.Control)e).Bounds;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static DrawToolsDockStyle GetDrawToolsDockStyle(object e)
		{
			return ((DrawToolsControl)e).DrawToolsDockStyle;
		}

		/// <summary>
		/// Setting Bounds moves and resizes the control in one step, in its parent's client
		/// coordinates.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetToolsBounds(object e, Rectangle g)
		{
			((System.Windows.Forms.Control)e).Bounds = g;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetControlText(object e, object g)
		{
			((System.Windows.Forms.Control)e).Text = (string)g;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetFontFamily(object e)
		{
			return ((Font)e).FontFamily;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetControlFont(object e, object g)
		{
			((System.Windows.Forms.Control)e).Font = (Font)g;
		}

		/// <summary>
		/// Returns false when the control cannot take focus, for example while it is hidden or
		/// disabled.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static bool FocusControl(object e)
		{
			return ((System.Windows.Forms.Control)e).Focus();
		}

		/// <summary>
		/// Forwards the type, color and data object to OperateManager.AddOperate unchanged.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void AddOperate(object e, OperateType g, Color o, object ac)
		{
			((OperateManager)e).AddOperate(g, o, ac);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetControlFont(object e)
		{
			return ((System.Windows.Forms.Control)e).Font;
		}
	}
}
