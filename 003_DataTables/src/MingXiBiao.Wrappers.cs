/*
 * Static helpers on MingXiBiao, most of which take loosely typed object arguments, cast them to a
 * concrete WinForms, ADO.NET, GDI+ or string type and forward a single call, returning its result
 * unchanged. They cover grid layout and cell styling, DataTable rows and views, reading and
 * splitting text, buffered cell painting, and calls into Ediagram.List_diagram, RowProp and the
 * E_dgv base class. No state is kept, so the only call order is the one the underlying APIs need,
 * such as allocating a graphics buffer, drawing into it, rendering it and then disposing it. A
 * wrong argument type fails with InvalidCastException at the cast, and a null target fails with
 * NullReferenceException when its member is used.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;
using System.Windows.Forms;

namespace DataTables
{
	public partial class MingXiBiao : E_dgv
	{
		/// <summary>
		/// Subscribes with +=, so passing the same handler twice makes it run twice per text
		/// change; the handler object must be an EventHandler.
		/// </summary>
		internal static void AddTextChangedHandler(object control, object handler)
		{
			((Control)control).TextChanged += (EventHandler)handler;
		}

		/// <summary>
		/// The handler object must be a ToolStripItemClickedEventHandler; a plain EventHandler
		/// fails the cast.
		/// </summary>
		internal static void AddItemClickedHandler(object toolStrip, object handler)
		{
			((ToolStrip)toolStrip).ItemClicked += (ToolStripItemClickedEventHandler)handler;
		}

		internal static bool ReturnTrue()
		{
			return true;
		}

		internal static bool ReturnFalse()
		{
			return false;
		}

		/// <summary>
		/// A null argument is treated as empty by string.Concat, so ("a", null, "c") gives "ac".
		/// </summary>
		internal static object ConcatThreeStrings(object first, object second, object third)
		{
			return string.Concat((string)first, (string)second, (string)third);
		}

		internal static int GetIntListCount(object list)
		{
			return ((List<int>)list).Count;
		}

		/// <summary>
		/// List.CopyTo throws ArgumentException when the array is shorter than the list, so the
		/// array is usually sized with GetIntListCount first; a longer array keeps its extra
		/// trailing elements.
		/// </summary>
		internal static void CopyIntListTo(object list, object array)
		{
			((List<int>)list).CopyTo((int[])array);
		}

		/// <summary>
		/// Fills the existing array in place from the static data the field handle refers to; the
		/// array's element type and length must match that data.
		/// </summary>
		internal static void InitializeArrayFrom(object array, RuntimeFieldHandle fieldHandle)
		{
			RuntimeHelpers.InitializeArray((Array)array, fieldHandle);
		}

		/// <summary>
		/// Values outside the range the grid accepts raise ArgumentOutOfRangeException, which
		/// applies equally to the row header width and row height setters below.
		/// </summary>
		internal static void SetColumnHeadersHeight(object grid, int height)
		{
			((DataGridView)grid).ColumnHeadersHeight = height;
		}

		internal static void SetRowHeadersWidth(object grid, int width)
		{
			((DataGridView)grid).RowHeadersWidth = width;
		}

		internal static void SetRowHeight(object row, int height)
		{
			((DataGridViewRow)row).Height = height;
		}

		internal static void SetColumnName(object column, object name)
		{
			((DataGridViewColumn)column).Name = (string)name;
		}

		internal static void SetColumnHeaderText(object column, object headerText)
		{
			((DataGridViewColumn)column).HeaderText = (string)headerText;
		}

		internal static object GetGridColumns(object grid)
		{
			return ((DataGridView)grid).Columns;
		}

		/// <summary>
		/// Returns the index at which the column was added; a column that already belongs to a grid
		/// is rejected with InvalidOperationException.
		/// </summary>
		internal static int AddGridColumn(object columns, object column)
		{
			return ((DataGridViewColumnCollection)columns).Add((DataGridViewColumn)column);
		}

		internal static object GetColumnAtIndex(object columns, int index)
		{
			return ((DataGridViewColumnCollection)columns)[index];
		}

		internal static void SetColumnSortMode(object column, DataGridViewColumnSortMode sortMode)
		{
			((DataGridViewColumn)column).SortMode = sortMode;
		}

		internal static void SetColumnWidth(object column, int width)
		{
			((DataGridViewColumn)column).Width = width;
		}

		internal static object GetColumnByName(object columns, object name)
		{
			return ((DataGridViewColumnCollection)columns)[(string)name];
		}

		/// <summary>
		/// Takes a DataGridViewBand, so the same helper works for a row or a column; SetBandVisible
		/// and IsBandVisible below share this.
		/// </summary>
		internal static void SetBandReadOnly(object band, bool readOnly)
		{
			((DataGridViewBand)band).ReadOnly = readOnly;
		}

		/// <summary>
		/// Each component must be 0 to 255, otherwise Color.FromArgb throws ArgumentException; the
		/// result is fully opaque.
		/// </summary>
		internal static Color ColorFromRgb(int red, int green, int blue)
		{
			return Color.FromArgb(red, green, blue);
		}

		internal static void SetStyleBackColor(object style, Color color)
		{
			((DataGridViewCellStyle)style).BackColor = color;
		}

		internal static void SetStyleForeColor(object style, Color color)
		{
			((DataGridViewCellStyle)style).ForeColor = color;
		}

		internal static void SetStyleAlignment(object style, DataGridViewContentAlignment alignment)
		{
			((DataGridViewCellStyle)style).Alignment = alignment;
		}

		internal static void SetStyleWrapMode(object style, DataGridViewTriState wrapMode)
		{
			((DataGridViewCellStyle)style).WrapMode = wrapMode;
		}

		internal static int GetStringListCount(object list)
		{
			return ((List<string>)list).Count;
		}

		internal static void SetBandVisible(object band, bool visible)
		{
			((DataGridViewBand)band).Visible = visible;
		}

		/// <summary>
		/// Moves the column's on-screen position; the grid shifts the other columns' display
		/// indexes to keep them unique, while the column's collection index does not change.
		/// </summary>
		internal static void SetColumnDisplayIndex(object column, int displayIndex)
		{
			((DataGridViewColumn)column).DisplayIndex = displayIndex;
		}

		internal static int GetGridColumnCount(object grid)
		{
			return ((DataGridView)grid).ColumnCount;
		}

		internal static bool IsBandVisible(object band)
		{
			return ((DataGridViewBand)band).Visible;
		}

		internal static object ConcatTwoStrings(object first, object second)
		{
			return string.Concat((string)first, (string)second);
		}

		/// <summary>
		/// Returns false rather than throwing for a null, empty or malformed path, or one the
		/// caller may not read.
		/// </summary>
		internal static bool FileExistsAt(object path)
		{
			return File.Exists((string)path);
		}

		internal static object GetUtf8Encoding()
		{
			return Encoding.UTF8;
		}

		/// <summary>
		/// Uses the string != operator, an ordinal, case-sensitive comparison in which two nulls
		/// count as equal; StringsMatch and StringsEqual give the opposite result for the same
		/// inputs.
		/// </summary>
		internal static bool StringsDiffer(object first, object second)
		{
			return (string)first != (string)second;
		}

		internal static object ReadReaderLine(object reader)
		{
			// Returns null once the end of the text is reached, which is how a read loop knows to
			// stop.
			return ((TextReader)reader).ReadLine();
		}

		internal static void CloseReader(object reader)
		{
			((TextReader)reader).Close();
		}

		internal static void DisposeReader(object reader)
		{
			((TextReader)reader).Dispose();
		}

		internal static void DisposeObject(object disposable)
		{
			((IDisposable)disposable).Dispose();
		}

		/// <summary>
		/// A null or empty separator array splits on white space; neighbouring separators yield
		/// empty entries, so "a,,b" split on ',' gives "a", "" and "b".
		/// </summary>
		internal static object SplitText(object text, object separators)
		{
			return ((string)text).Split((char[])separators);
		}

		/// <summary>
		/// Hashtable.Add throws ArgumentException for a key already present and
		/// ArgumentNullException for a null key, unlike the indexer, which overwrites.
		/// </summary>
		internal static void AddToHashtable(object table, object key, object value)
		{
			((Hashtable)table).Add(key, value);
		}

		/// <summary>
		/// Returns null when the grid has no current cell, so GetCellColumnIndex or GetCellRowIndex
		/// on that result throws.
		/// </summary>
		internal static object GetGridCurrentCell(object grid)
		{
			return ((DataGridView)grid).CurrentCell;
		}

		internal static int GetCellColumnIndex(object cell)
		{
			return ((DataGridViewCell)cell).ColumnIndex;
		}

		/// <summary>
		/// The control that hosts the cell editor during editing; paired with SetControlImeMode, it
		/// sets the input method of that editor.
		/// </summary>
		internal static object GetEditingControlOf(object args)
		{
			return ((DataGridViewEditingControlShowingEventArgs)args).Control;
		}

		internal static void SetControlImeMode(object control, ImeMode imeMode)
		{
			((Control)control).ImeMode = imeMode;
		}

		internal static bool StringsMatch(object first, object second)
		{
			return (string)first == (string)second;
		}

		/// <summary>
		/// Null arguments become empty text; other objects contribute their ToString(), so (5, "x")
		/// gives "5x".
		/// </summary>
		internal static object ConcatTwoObjects(object first, object second)
		{
			return string.Concat(first, second);
		}

		internal static object ConcatThreeObjects(object first, object second, object third)
		{
			return string.Concat(first, second, third);
		}

		internal static bool IsCheckBoxChecked(object checkBox)
		{
			return ((CheckBox)checkBox).Checked;
		}

		internal static int GetCellRowIndex(object cell)
		{
			return ((DataGridViewCell)cell).RowIndex;
		}

		internal static object GetColumnNameOf(object column)
		{
			return ((DataGridViewColumn)column).Name;
		}

		/// <summary>
		/// The grid indexer takes the column name first and then the row index, the reverse of the
		/// row-then-name order one might expect.
		/// </summary>
		internal static object GetCellByColumnName(object grid, object columnName, int rowIndex)
		{
			return ((DataGridView)grid)[(string)columnName, rowIndex];
		}

		/// <summary>
		/// Making a cell current can trigger validation of the old cell and throws
		/// InvalidOperationException when the cell is in a hidden row or column.
		/// </summary>
		internal static void SetGridCurrentCell(object grid, object cell)
		{
			((DataGridView)grid).CurrentCell = (DataGridViewCell)cell;
		}

		internal static bool IsControlVisible(object control)
		{
			return ((Control)control).Visible;
		}

		internal static object GetCellValueOf(object cell)
		{
			return ((DataGridViewCell)cell).Value;
		}

		/// <summary>
		/// Returns value.ToString(), or an empty string when the value is null.
		/// </summary>
		internal static object ConcatSingle(object value)
		{
			return string.Concat(value);
		}

		/// <summary>
		/// With cutOverflow true the rectangle is clipped to the visible part of the cell; a cell
		/// that is not displayed gives an empty rectangle.
		/// </summary>
		internal static Rectangle GetCellRectangleOf(object grid, int columnIndex, int rowIndex, bool cutOverflow)
		{
			return ((DataGridView)grid).GetCellDisplayRectangle(columnIndex, rowIndex, cutOverflow);
		}

		/// <summary>
		/// Forwards to the static ExRead of Ediagram.List_diagram; the other Diagram helpers
		/// forward to its static or instance members in the same way, adding only casts.
		/// </summary>
		internal static object DiagramExRead(object data)
		{
			return Ediagram.List_diagram.ExRead(data);
		}

		internal static object GetGridRows(object grid)
		{
			return ((DataGridView)grid).Rows;
		}

		internal static object GetGridRowAt(object rows, int index)
		{
			return ((DataGridViewRowCollection)rows)[index];
		}

		internal static int GetRowHeightOf(object row)
		{
			return ((DataGridViewRow)row).Height;
		}

		internal static int MaxOf(int first, int second)
		{
			return Math.Max(first, second);
		}

		internal static int GetColumnWidthOf(object column)
		{
			return ((DataGridViewColumn)column).Width;
		}

		internal static int DiagramGoToText(object diagram, object textBox, int x, int y, bool flag, object text)
		{
			return ((Ediagram.List_diagram)diagram).GoToText((TextBox)textBox, x, y, flag, (string)text);
		}

		internal static int GetGridRowCount(object rows)
		{
			return ((DataGridViewRowCollection)rows).Count;
		}

		internal static int GetTextLength(object text)
		{
			return ((string)text).Length;
		}

		/// <summary>
		/// Ordinal and case-sensitive, so "A" and "a" differ; two nulls are equal.
		/// </summary>
		internal static bool StringsEqual(object first, object second)
		{
			return string.Equals((string)first, (string)second);
		}

		internal static object DiagramGetAllCdu(object data)
		{
			return Ediagram.List_diagram.GetAllCdu(data);
		}

		/// <summary>
		/// The filter uses DataColumn expression syntax and the result is a DataRow array, which
		/// GetRowField can read from one row at a time.
		/// </summary>
		internal static object SelectTableRows(object table, object filter)
		{
			return ((DataTable)table).Select((string)filter);
		}

		internal static object GetRowField(object row, object columnName)
		{
			return ((DataRow)row)[(string)columnName];
		}

		internal static void SetCellValueOf(object cell, object value)
		{
			((DataGridViewCell)cell).Value = value;
		}

		internal static object JoinTexts(object separator, object values)
		{
			return string.Join((string)separator, (string[])values);
		}

		internal static object DiagramImportData(object data, object text)
		{
			return Ediagram.List_diagram.ImportData(data, (string)text);
		}

		internal static object GetTableRows(object table)
		{
			return ((DataTable)table).Rows;
		}

		/// <summary>
		/// Casts to InternalDataCollectionBase, so the count works for DataRowCollection and the
		/// other ADO.NET data collections alike.
		/// </summary>
		internal static int GetDataCollectionCount(object collection)
		{
			return ((InternalDataCollectionBase)collection).Count;
		}

		internal static object GetDataRowAt(object rows, int index)
		{
			return ((DataRowCollection)rows)[index];
		}

		/// <summary>
		/// Ordinal and case-sensitive; an empty value always gives true, and a null value throws
		/// ArgumentNullException.
		/// </summary>
		internal static bool TextContains(object text, object value)
		{
			return ((string)text).Contains((string)value);
		}

		internal static object DiagramSetAllCdu(object data, object values)
		{
			return Ediagram.List_diagram.SetAllCdu(data, (string[])values);
		}

		/// <summary>
		/// Blocks until the user closes the box and returns the button that was pressed, which the
		/// caller can compare against DialogResult values.
		/// </summary>
		internal static DialogResult ShowMessageBox(object text, object caption, MessageBoxButtons buttons, MessageBoxIcon icon)
		{
			return MessageBox.Show((string)text, (string)caption, buttons, icon);
		}

		internal static object GetGridCellAt(object grid, int columnIndex, int rowIndex)
		{
			return ((DataGridView)grid)[columnIndex, rowIndex];
		}

		internal static int GetPaintingRowIndex(object args)
		{
			return ((DataGridViewCellPaintingEventArgs)args).RowIndex;
		}

		internal static int GetPaintingColumnIndex(object args)
		{
			return ((DataGridViewCellPaintingEventArgs)args).ColumnIndex;
		}

		internal static object ReadRowProp(object data)
		{
			return RowProp.Read_RowProp((byte[])data);
		}

		/// <summary>
		/// Casts to HandledEventArgs, the base of DataGridViewCellPaintingEventArgs; setting
		/// Handled to true makes the grid skip its own painting of that cell.
		/// </summary>
		internal static void SetEventHandled(object args, bool handled)
		{
			((HandledEventArgs)args).Handled = handled;
		}

		internal static object GetPaintingCellStyle(object args)
		{
			return ((DataGridViewCellPaintingEventArgs)args).CellStyle;
		}

		internal static Color GetStyleBackColor(object style)
		{
			return ((DataGridViewCellStyle)style).BackColor;
		}

		internal static Color GetGridLineColor(object grid)
		{
			return ((DataGridView)grid).GridColor;
		}

		internal static object GetBufferedGraphicsContext()
		{
			return BufferedGraphicsManager.Current;
		}

		internal static object GetPaintingGraphics(object args)
		{
			return ((DataGridViewCellPaintingEventArgs)args).Graphics;
		}

		internal static Rectangle GetPaintingCellBounds(object args)
		{
			return ((DataGridViewCellPaintingEventArgs)args).CellBounds;
		}

		/// <summary>
		/// Allocates an off-screen buffer covering the given bounds for the target graphics;
		/// drawing goes through GetBufferGraphics, then RenderBuffer copies the result to the
		/// target and DisposeBuffer releases the buffer.
		/// </summary>
		internal static object AllocateBuffer(object context, object graphics, Rectangle bounds)
		{
			return ((BufferedGraphicsContext)context).Allocate((Graphics)graphics, bounds);
		}

		internal static DataGridViewElementStates GetPaintingState(object args)
		{
			return ((DataGridViewCellPaintingEventArgs)args).State;
		}

		internal static object GetBufferGraphics(object buffer)
		{
			return ((BufferedGraphics)buffer).Graphics;
		}

		/// <summary>
		/// Brushes.PaleGreen is a shared instance owned by the framework, as is Brushes.Black
		/// below.
		/// </summary>
		internal static object GetPaleGreenBrush()
		{
			return Brushes.PaleGreen;
		}

		internal static void FillRectangleWith(object graphics, object brush, Rectangle rectangle)
		{
			((Graphics)graphics).FillRectangle((Brush)brush, rectangle);
		}

		internal static Color GetBlackColor()
		{
			return Color.Black;
		}

		/// <summary>
		/// Keeps the base color's RGB and replaces its alpha, so (128, Color.Black) gives a
		/// half-transparent black; alpha outside 0 to 255 throws ArgumentException.
		/// </summary>
		internal static Color ColorWithAlpha(int alpha, Color baseColor)
		{
			return Color.FromArgb(alpha, baseColor);
		}

		internal static void DrawRectangleWith(object graphics, object pen, Rectangle rectangle)
		{
			((Graphics)graphics).DrawRectangle((Pen)pen, rectangle);
		}

		internal static void DiagramChangeScale(object diagram, double scale)
		{
			((Ediagram.List_diagram)diagram).ChangeBili(scale);
		}

		internal static void DiagramPaintOn(object diagram, object graphics, int x, int y, bool flag)
		{
			((Ediagram.List_diagram)diagram).DiagramPaint((Graphics)graphics, x, y, flag);
		}

		/// <summary>
		/// Throws ArgumentOutOfRangeException when startIndex plus length passes the end, so
		/// ("ABCDE", 1, 3) gives "BCD" but ("ABCDE", 3, 3) throws.
		/// </summary>
		internal static object SubstringRange(object text, int startIndex, int length)
		{
			return ((string)text).Substring(startIndex, length);
		}

		internal static Color GetRedColor()
		{
			return Color.Red;
		}

		internal static void DrawPolyline(object graphics, object pen, object points)
		{
			((Graphics)graphics).DrawLines((Pen)pen, (System.Drawing.Point[])points);
		}

		internal static void RenderBuffer(object buffer, object graphics)
		{
			((BufferedGraphics)buffer).Render((Graphics)graphics);
		}

		internal static void DisposeBuffer(object buffer)
		{
			((BufferedGraphics)buffer).Dispose();
		}

		internal static object GetExceptionMessage(object exception)
		{
			return ((Exception)exception).Message;
		}

		internal static int GetColumnDisplayIndex(object column)
		{
			return ((DataGridViewColumn)column).DisplayIndex;
		}

		/// <summary>
		/// Forwards to E_dgv.Base64ToBitmap of the base class; the result is read back as an Image
		/// by GetImageWidth and GetImageHeight.
		/// </summary>
		internal static object Base64ToImage(object base64)
		{
			return E_dgv.Base64ToBitmap((string)base64);
		}

		/// <summary>
		/// ("ABCDE", 2) gives "CDE"; a start equal to the length gives an empty string.
		/// </summary>
		internal static object SubstringFrom(object text, int startIndex)
		{
			return ((string)text).Substring(startIndex);
		}

		internal static int GetImageWidth(object image)
		{
			return ((Image)image).Width;
		}

		internal static int GetImageHeight(object image)
		{
			return ((Image)image).Height;
		}

		internal static void DrawImageScaled(object graphics, object image, int x, int y, int width, int height)
		{
			((Graphics)graphics).DrawImage((Image)image, x, y, width, height);
		}

		internal static object WriteRowProp(object rowProp, object text)
		{
			return RowProp.Write_RowProp((RowProp)rowProp, (string)text);
		}

		internal static void SetStringAlignment(object format, StringAlignment alignment)
		{
			((StringFormat)format).Alignment = alignment;
		}

		internal static object GetBlackBrush()
		{
			return Brushes.Black;
		}

		internal static void SetRowField(object row, object columnName, object value)
		{
			((DataRow)row)[(string)columnName] = value;
		}

		/// <summary>
		/// Delete only marks an existing row as Deleted until AcceptChanges, and detaches a newly
		/// added row, whereas RemoveDataRowAt removes the row from the collection immediately.
		/// </summary>
		internal static void DeleteDataRow(object row)
		{
			((DataRow)row).Delete();
		}

		internal static object GetDefaultView(object table)
		{
			return ((DataTable)table).DefaultView;
		}

		/// <summary>
		/// The sort string lists column names with optional ASC or DESC, such as "Name DESC";
		/// ViewToTable after this copies the rows into a new DataTable in that sorted order.
		/// </summary>
		internal static void SetViewSort(object view, object sort)
		{
			((DataView)view).Sort = (string)sort;
		}

		internal static object ViewToTable(object view)
		{
			return ((DataView)view).ToTable();
		}

		internal static void RemoveDataRowAt(object rows, int index)
		{
			((DataRowCollection)rows).RemoveAt(index);
		}

		/// <summary>
		/// The parts of a code such as "A-B-C".
		/// </summary>
		internal static object SplitParts(object text)
		{
			// A null value becomes an empty string through Convert.ToString, giving a single empty
			// part; "A--B" gives "A", "" and "B".
			return Convert.ToString(text).Split('-');
		}

		internal static object ScaleNumber(object value, int factor)
		{
			// An empty or null value is replaced by "0", so it scales to 0; otherwise ("2.5", 100)
			// gives 250, parsed with the current culture, and non-numeric text throws
			// FormatException.
			return Convert.ToDouble(Convert.ToString(value) == "" ? "0" : value) * factor;
		}
	}
}
