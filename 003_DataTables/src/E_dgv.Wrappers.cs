/*
 * Static forwarding helpers: each takes its targets as plain object, casts them to a concrete
 * WinForms, drawing, threading, collection or string type, and performs one member access,
 * assignment, event subscription or library call. A getter's result is meant to be passed back
 * into a matching setter, for example GetGridDefaultCellStyle feeding SetStyleFont or
 * SetAlignment, or GetColumns feeding AddColumn and GetColumnAt. An argument of the wrong runtime
 * type fails at the cast with InvalidCastException. A null target passes the cast and then fails
 * on the member access.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using DataTables.Properties;
using Ediagram;
using Publics;

namespace DataTables
{
    public partial class E_dgv : DataGridView
    {
        /// <summary>
        /// Returns the live Control.ControlCollection, which is the type AddControl casts its first
        /// argument to, so the two are used as a pair.
        /// </summary>
        internal static object GetControls(object control) => ((Control)control).Controls;

        internal static void AddControl(object controls, object control) => ((Control.ControlCollection)controls).Add((Control)control);

        /// <summary>
        /// AutoSize is assigned directly. A control that sizes itself may then override a size set
        /// later through SetSize.
        /// </summary>
        internal static void SetAutoSize(object control, bool value) => ((Control)control).AutoSize = value;

        /// <summary>
        /// Color.White is fixed, while the SystemColors getters below follow the current Windows
        /// color scheme.
        /// </summary>
        internal static Color GetWhiteColor()
        {
            return Color.White;
        }

        internal static void SetBackColor(object control, Color value) => ((Control)control).BackColor = value;

        /// <summary>
        /// Setting Checked also changes CheckState, and SetCheckState can additionally set
        /// Indeterminate, so the last of the two calls decides the box's state.
        /// </summary>
        internal static void SetChecked(object checkBox, bool value) => ((CheckBox)checkBox).Checked = value;

        internal static void SetCheckState(object checkBox, CheckState value) => ((CheckBox)checkBox).CheckState = value;

        internal static Color GetControlTextColor()
        {
            return SystemColors.ControlText;
        }

        internal static void SetForeColor(object control, Color value) => ((Control)control).ForeColor = value;

        internal static void SetLocation(object control, Point value) => ((Control)control).Location = value;

        internal static void SetControlName(object control, object value) => ((Control)control).Name = (string)value;

        internal static void SetSize(object control, Size value) => ((Control)control).Size = value;

        internal static void HideControl(object control) => ((Control)control).Hide();

        /// <summary>
        /// ButtonBase covers Button, CheckBox and RadioButton, so any of them can be passed here.
        /// </summary>
        internal static void SetUseVisualStyleBackColor(object button, bool value) => ((ButtonBase)button).UseVisualStyleBackColor = value;

        /// <summary>
        /// Every call adds another subscription with +=, so passing the same handler twice makes it
        /// run twice per click. The same holds for all the Add...Handler helpers.
        /// </summary>
        internal static void AddClickHandler(object control, object handler) => ((Control)control).Click += (EventHandler)handler;

        /// <summary>
        /// ListControl is the common base of ComboBox and ListBox.
        /// </summary>
        internal static void SetFormattingEnabled(object listControl, bool value) => ((ListControl)listControl).FormattingEnabled = value;

        internal static void AddSelectedIndexChangedHandler(object comboBox, object handler) => ((ComboBox)comboBox).SelectedIndexChanged += (EventHandler)handler;

        internal static void SetAnchor(object control, AnchorStyles value) => ((Control)control).Anchor = value;

        internal static Color GetWindowColor()
        {
            return SystemColors.Window;
        }

        internal static void SetBackgroundColor(object grid, Color value) => ((DataGridView)grid).BackgroundColor = value;

        internal static void SetColumnHeadersHeightSizeMode(object grid, DataGridViewColumnHeadersHeightSizeMode value) => ((DataGridView)grid).ColumnHeadersHeightSizeMode = value;

        internal static void SetImeMode(object control, ImeMode value) => ((Control)control).ImeMode = value;

        /// <summary>
        /// The row template is a DataGridViewRow, which derives from DataGridViewBand, so its
        /// result can go straight into GetBandDefaultCellStyle to style new rows.
        /// </summary>
        internal static object GetRowTemplate(object grid) => ((DataGridView)grid).RowTemplate;

        internal static object GetBandDefaultCellStyle(object band) => ((DataGridViewBand)band).DefaultCellStyle;

        internal static Color GetBlackColor()
        {
            return Color.Black;
        }

        internal static void SetSelectionForeColor(object style, Color value) => ((DataGridViewCellStyle)style).SelectionForeColor = value;

        internal static object GetGridDefaultCellStyle(object grid) => ((DataGridView)grid).DefaultCellStyle;

        internal static void SetAlignment(object style, DataGridViewContentAlignment value) => ((DataGridViewCellStyle)style).Alignment = value;

        internal static object GetColumnHeadersDefaultCellStyle(object grid) => ((DataGridView)grid).ColumnHeadersDefaultCellStyle;

        internal static void SetWrapMode(object style, DataGridViewTriState value) => ((DataGridViewCellStyle)style).WrapMode = value;

        internal static Color GetControlColor()
        {
            return SystemColors.Control;
        }

        internal static void SetStyleBackColor(object style, Color value) => ((DataGridViewCellStyle)style).BackColor = value;

        internal static void SetStyleFont(object style, object font) => ((DataGridViewCellStyle)style).Font = (Font)font;

        internal static Color GetWindowTextColor()
        {
            return SystemColors.WindowText;
        }

        internal static void SetStyleForeColor(object style, Color value) => ((DataGridViewCellStyle)style).ForeColor = value;

        internal static Color GetHighlightColor()
        {
            return SystemColors.Highlight;
        }

        internal static void SetSelectionBackColor(object style, Color value) => ((DataGridViewCellStyle)style).SelectionBackColor = value;

        internal static Color GetHighlightTextColor()
        {
            return SystemColors.HighlightText;
        }

        /// <summary>
        /// Unlike the style setters, this replaces the grid's whole row-header style object with
        /// the one passed in, rather than changing properties on the existing one.
        /// </summary>
        internal static void SetRowHeadersDefaultCellStyle(object grid, object style) => ((DataGridView)grid).RowHeadersDefaultCellStyle = (DataGridViewCellStyle)style;

        internal static void AddRowPostPaintHandler(object grid, object handler) => ((DataGridView)grid).RowPostPaint += (DataGridViewRowPostPaintEventHandler)handler;

        internal static void AddCellMouseDownHandler(object grid, object handler) => ((DataGridView)grid).CellMouseDown += (DataGridViewCellMouseEventHandler)handler;

        internal static void AddColumnHeaderMouseClickHandler(object grid, object handler) => ((DataGridView)grid).ColumnHeaderMouseClick += (DataGridViewCellMouseEventHandler)handler;

        internal static void AddItemClickedHandler(object toolStrip, object handler) => ((ToolStrip)toolStrip).ItemClicked += (ToolStripItemClickedEventHandler)handler;

        /// <summary>
        /// A background thread does not keep the process running once all foreground threads have
        /// ended.
        /// </summary>
        internal static void SetIsBackground(object thread, bool value) => ((Thread)thread).IsBackground = value;

        /// <summary>
        /// Starting a thread that has already been started throws ThreadStateException.
        /// </summary>
        internal static void StartThread(object thread) => ((Thread)thread).Start();

        /// <summary>
        /// Because both operands are cast to string first, == compares string contents ordinally
        /// rather than object references; two nulls compare equal, and a non-string argument throws
        /// at the cast.
        /// </summary>
        internal static bool StringEquals(object left, object right)
        {
            return (string)left == (string)right;
        }

        /// <summary>
        /// Constant results; these read no state and take no arguments.
        /// </summary>
        internal static bool AlwaysTrue() => true;

        internal static bool AlwaysFalse() => false;

        internal static void SetColumnName(object column, object value) => ((DataGridViewColumn)column).Name = (string)value;

        internal static void SetHeaderText(object column, object value) => ((DataGridViewColumn)column).HeaderText = (string)value;

        internal static object GetColumns(object grid) => ((DataGridView)grid).Columns;

        /// <summary>
        /// Returns the index at which the column was placed in the collection.
        /// </summary>
        internal static int AddColumn(object columns, object column) => ((DataGridViewColumnCollection)columns).Add((DataGridViewColumn)column);

        /// <summary>
        /// An index outside 0 to Count-1 throws ArgumentOutOfRangeException.
        /// </summary>
        internal static object GetColumnAt(object columns, int index) => ((DataGridViewColumnCollection)columns)[index];

        internal static void SetSortMode(object column, DataGridViewColumnSortMode value) => ((DataGridViewColumn)column).SortMode = value;

        internal static void SetColumnWidth(object column, int value) => ((DataGridViewColumn)column).Width = value;

        /// <summary>
        /// RowBounds is in grid client coordinates and covers the whole row, including the row
        /// header area whose width GetRowHeadersWidth returns.
        /// </summary>
        internal static Rectangle GetRowBounds(object args) => ((DataGridViewRowPostPaintEventArgs)args).RowBounds;

        internal static int GetRowHeadersWidth(object grid) => ((DataGridView)grid).RowHeadersWidth;

        internal static object GetRowHeadersDefaultCellStyle(object grid) => ((DataGridView)grid).RowHeadersDefaultCellStyle;

        internal static Color GetStyleForeColor(object style) => ((DataGridViewCellStyle)style).ForeColor;

        internal static object GetPaintGraphics(object args) => ((DataGridViewRowPostPaintEventArgs)args).Graphics;

        internal static int GetPaintRowIndex(object args) => ((DataGridViewRowPostPaintEventArgs)args).RowIndex;

        /// <summary>
        /// string.Concat with a single object returns an empty string for null and the value's
        /// ToString() otherwise, so a null value never yields a null result.
        /// </summary>
        internal static object ConcatToString(object value)
        {
            return string.Concat(value);
        }

        /// <summary>
        /// Draws with GDI via TextRenderer. The Graphics from GetPaintGraphics satisfies the
        /// IDeviceContext cast, and the text argument must already be a string, for example one
        /// produced by ConcatToString.
        /// </summary>
        internal static void DrawText(object deviceContext, object text, object font, Rectangle bounds, Color foreColor, TextFormatFlags flags)
        {
            TextRenderer.DrawText((IDeviceContext)deviceContext, (string)text, (Font)font, bounds, foreColor, flags);
        }

        /// <summary>
        /// RowIndex is -1 when the mouse event is on the column header row, and ColumnIndex is -1
        /// on the row header column.
        /// </summary>
        internal static int GetMouseRowIndex(object args) => ((DataGridViewCellMouseEventArgs)args).RowIndex;

        internal static int GetMouseColumnIndex(object args) => ((DataGridViewCellMouseEventArgs)args).ColumnIndex;

        internal static object GetHeaderText(object column) => ((DataGridViewColumn)column).HeaderText;

        /// <summary>
        /// The indexer takes the column first and the row second, the reverse of the usual row,
        /// column order.
        /// </summary>
        internal static object GetCell(object grid, int columnIndex, int rowIndex) => ((DataGridView)grid)[columnIndex, rowIndex];

        internal static object GetCellValue(object cell) => ((DataGridViewCell)cell).Value;

        internal static void SetCellValue(object cell, object value) => ((DataGridViewCell)cell).Value = value;

        internal static int GetRowCount(object grid) => ((DataGridView)grid).RowCount;

        /// <summary>
        /// DataGridViewCellMouseEventArgs derives from MouseEventArgs, so the arguments of the
        /// grid's cell mouse events pass this cast.
        /// </summary>
        internal static MouseButtons GetMouseButton(object args) => ((MouseEventArgs)args).Button;

        internal static object GetToolStripItems(object toolStrip) => ((ToolStrip)toolStrip).Items;

        internal static void ClearToolStripItems(object items) => ((ToolStripItemCollection)items).Clear();

        internal static int GetArrayListCount(object list) => ((ArrayList)list).Count;

        internal static int GetStringLength(object text) => ((string)text).Length;

        /// <summary>
        /// Each image getter below returns one property of the generated Resources class unchanged,
        /// typed as object so it can go into SetItemImage.
        /// </summary>
        internal static object GetCopyImage()
        {
            return Resources.复制;
        }

        internal static void SetItemImage(object item, object image) => ((ToolStripItem)item).Image = (Image)image;

        internal static object GetCutImage()
        {
            return Resources.剪切;
        }

        internal static object GetPasteImage()
        {
            return Resources.粘贴;
        }

        internal static object GetDeleteImage()
        {
            return Resources.删除;
        }

        internal static object GetMenuImage1()
        {
            return Resources.MenuImage1;
        }

        internal static object GetMenuImage2()
        {
            return Resources.MenuImage2;
        }

        internal static object GetMenuImage3()
        {
            return Resources.MenuImage3;
        }

        internal static object GetMenuImage4()
        {
            return Resources.MenuImage4;
        }

        internal static object GetMenuImage5()
        {
            return Resources.MenuImage5;
        }

        internal static object GetStatisticsImage()
        {
            return Resources.统计;
        }

        internal static void SetItemText(object item, object text) => ((ToolStripItem)item).Text = (string)text;

        internal static int AddToolStripItem(object items, object item) => ((ToolStripItemCollection)items).Add((ToolStripItem)item);

        /// <summary>
        /// Control.MousePosition is in screen coordinates, matching what ToolStripDropDown.Show(x,
        /// y) in ShowDropDown expects, so the two can be chained to open a menu at the cursor.
        /// </summary>
        internal static Point GetMousePosition()
        {
            return Control.MousePosition;
        }

        internal static void ShowDropDown(object dropDown, int x, int y) => ((ToolStripDropDown)dropDown).Show(x, y);

        internal static int GetColumnCount(object grid) => ((DataGridView)grid).ColumnCount;

        /// <summary>
        /// With cutOverflow true, the rectangle is clipped to the part of the cell that is shown. A
        /// cell that is not displayed yields Rectangle.Empty.
        /// </summary>
        internal static Rectangle GetDisplayRectangle(object grid, int columnIndex, int rowIndex, bool cutOverflow) => ((DataGridView)grid).GetCellDisplayRectangle(columnIndex, rowIndex, cutOverflow);

        internal static void SetControlBounds(object control, int x, int y, int width, int height) => ((Control)control).SetBounds(x, y, width, height);

        internal static object GetComboItems(object comboBox) => ((ComboBox)comboBox).Items;

        internal static void ClearComboItems(object items) => ((ComboBox.ObjectCollection)items).Clear();

        internal static void SetDropDownStyle(object comboBox, ComboBoxStyle value) => ((ComboBox)comboBox).DropDownStyle = value;

        /// <summary>
        /// Returns the index of the added item; the item is stored as the object passed, and the
        /// combo box displays its ToString() text.
        /// </summary>
        internal static int AddComboItem(object items, object item) => ((ComboBox.ObjectCollection)items).Add(item);

        internal static bool IsCellVisible(object cell) => ((DataGridViewCell)cell).Visible;

        /// <summary>
        /// Value inequality on string contents, the negation of StringEquals.
        /// </summary>
        internal static bool StringNotEquals(object left, object right)
        {
            return (string)left != (string)right;
        }

        /// <summary>
        /// The object must be a HashSet&lt;string&gt; exactly. Its count is needed to size the
        /// string array that CopyHashSetTo fills.
        /// </summary>
        internal static int GetHashSetCount(object set) => ((HashSet<string>)set).Count;

        /// <summary>
        /// CopyTo writes from index 0 and throws ArgumentException if the array is shorter than the
        /// set's count; the order of the copied strings follows the set's enumeration, not
        /// insertion or sort order.
        /// </summary>
        internal static void CopyHashSetTo(object set, object array) => ((HashSet<string>)set).CopyTo((string[])array);

        internal static object GetColumnName(object column) => ((DataGridViewColumn)column).Name;

        /// <summary>
        /// Arguments are input first, pattern second. A null input or pattern throws
        /// ArgumentNullException, and an invalid pattern throws ArgumentException.
        /// </summary>
        internal static bool RegexIsMatch(object input, object pattern)
        {
            return Regex.IsMatch((string)input, (string)pattern);
        }

        /// <summary>
        /// float.Parse uses the current culture, so the decimal separator depends on the machine's
        /// settings. Non-numeric text throws FormatException, and null throws
        /// ArgumentNullException.
        /// </summary>
        internal static float ParseFloat(object text)
        {
            return float.Parse((string)text);
        }

        /// <summary>
        /// Sorts the list in place in ascending order.
        /// </summary>
        internal static void SortFloats(object list) => ((List<float>)list).Sort();

        internal static void SetControlText(object control, object text) => ((Control)control).Text = (string)text;

        internal static void ShowControl(object control) => ((Control)control).Show();

        internal static object GetSelectedItem(object comboBox) => ((ComboBox)comboBox).SelectedItem;

        /// <summary>
        /// All three arguments must be strings or null. The InputBox result is returned as object
        /// without conversion.
        /// </summary>
        internal static object ShowInputBox(object prompt, object title, object defaultValue)
        {
            return InputBox.ShowInputBox((string)prompt, (string)title, (string)defaultValue);
        }

        /// <summary>
        /// String.Contains is an ordinal, case-sensitive search. An empty value matches any text,
        /// and a null value throws ArgumentNullException.
        /// </summary>
        internal static bool StringContains(object text, object value) => ((string)text).Contains((string)value);
    }
}
