/*
 * Wraps WinForms, file-system, string and DataTable calls as static methods that mostly take and
 * return plain object and cast each argument inside. Most of the conversion from object to a
 * concrete type therefore happens here. A wrong argument type shows up at run time as an
 * InvalidCastException at the cast, not at compile time. The methods keep no state and do not call
 * one another. Coordinates, enumerators and data rows still need callers to pair calls in the
 * right order, for example converting screen points before hit-testing or adding a new row after
 * filling it.
 */
using System;
using System.Collections;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Microsoft.VisualBasic.FileIO;

using DataTables;

namespace FilesList
{
    public partial class TreeViews : System.Windows.Forms.TreeView
    {
        /// <summary>
        /// MouseEventArgs coordinates are relative to the control that raised the event, so they
        /// can go straight into GetNodeAt2 without conversion.
        /// </summary>
        internal static int GetMouseX(object e) => ((MouseEventArgs)e).X;

        internal static int GetMouseY(object e) => ((MouseEventArgs)e).Y;

        /// <summary>
        /// Hit-tests in the tree's client coordinates and returns null when no node lies under the
        /// point. Screen points from GetMousePosition or GetDragX/GetDragY must pass through
        /// ToClientPoint first.
        /// </summary>
        internal static object GetNodeAt2(object treeView, Point point) => ((System.Windows.Forms.TreeView)treeView).GetNodeAt(point);

        internal static MouseButtons GetMouseButton(object e) => ((MouseEventArgs)e).Button;

        internal static object GetToolStripItems(object toolStrip) => ((ToolStrip)toolStrip).Items;

        internal static void ClearToolStripItems(object items) => ((ToolStripItemCollection)items).Clear();

        internal static void SetToolStripItemText(object item, object text) => ((ToolStripItem)item).Text = (string)text;

        internal static int AddToolStripItem(object items, object item) => ((ToolStripItemCollection)items).Add((ToolStripItem)item);

        /// <summary>
        /// Returns the cursor in screen coordinates, which matches what ShowDropDownAt expects, so
        /// a context menu can open at the pointer without conversion.
        /// </summary>
        internal static Point GetMousePosition()
        {
            return Control.MousePosition;
        }

        internal static void ShowDropDownAt(object dropDown, int x, int y) => ((ToolStripDropDown)dropDown).Show(x, y);

        internal static object GetClickedTreeNode(object e) => ((TreeNodeMouseClickEventArgs)e).Node;

        internal static object GetTreeNodeName(object node) => ((TreeNode)node).Name;

        /// <summary>
        /// Case-sensitive ordinal check; a null text throws NullReferenceException and a null value
        /// throws ArgumentNullException.
        /// </summary>
        internal static bool StringContains(object text, object value) => ((string)text).Contains((string)value);

        /// <summary>
        /// Uses string value inequality after the casts, so two nulls compare equal and a null
        /// never equals an empty string.
        /// </summary>
        internal static bool StringNotEquals(object left, object right)
        {
            return (string)left != (string)right;
        }

        /// <summary>
        /// Null arguments are treated as empty strings by string.Concat, so the result is never
        /// null.
        /// </summary>
        internal static object ConcatFourStrings(object s1, object s2, object s3, object s4)
        {
            return string.Concat((string)s1, (string)s2, (string)s3, (string)s4);
        }

        internal static object GetControlText(object control) => ((Control)control).Text;

        internal static DialogResult ShowMessageBox(object text, object caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            return MessageBox.Show((string)text, (string)caption, buttons, icon);
        }

        /// <summary>
        /// Both paths are passed through unchanged as strings; the cast to DataGridView also
        /// accepts any subclass of it.
        /// </summary>
        internal static void SaveGridTable(object template, object grid, object xmlPath, object savePath) => ((MoBan)template).SaveTable((System.Windows.Forms.DataGridView)grid, (string)xmlPath, (string)savePath);

        /// <summary>
        /// Root nodes report level 0, their children 1, and so on, so a check on the result can
        /// tell top-level entries from nested ones.
        /// </summary>
        internal static int GetTreeNodeLevel(object node) => ((TreeNode)node).Level;

        internal static int GetStringLength(object text) => ((string)text).Length;

        internal static bool StringEquals(object left, object right)
        {
            return (string)left == (string)right;
        }

        internal static object GetCopyCommand()
        {
            return global::Properties.LocalizedResources.复制;
        }

        internal static void SetToolStripItemImage(object item, object image) => ((ToolStripItem)item).Image = (Image)image;

        internal static object GetPasteCommand()
        {
            return global::Properties.LocalizedResources.粘贴;
        }

        internal static object GetDeleteCommand()
        {
            return global::Properties.LocalizedResources.删除;
        }

        internal static object GetDefaultMenuCommand()
        {
            return global::Properties.LocalizedResources.LoadBitmap48();
        }

        internal static object GetAddBuildingNoCommand()
        {
            return global::Properties.LocalizedResources.新增栋号;
        }

        internal static object GetStatisticsCommand()
        {
            return global::Properties.LocalizedResources.统计;
        }

        internal static object GetTreeViewEventNode(object e) => ((TreeViewEventArgs)e).Node;

        /// <summary>
        /// Label is null when the edit ends without new text, so callers should test for null
        /// before trimming or validating it.
        /// </summary>
        internal static object GetEditLabel(object e) => ((NodeLabelEditEventArgs)e).Label;

        internal static void SetCancelEdit(object e, bool cancel) => ((NodeLabelEditEventArgs)e).CancelEdit = cancel;

        internal static object GetLabelEditNode(object e) => ((NodeLabelEditEventArgs)e).Node;

        internal static object TrimString(object text) => ((string)text).Trim();

        /// <summary>
        /// Returns -1 when none of the characters occur, which a caller can use to accept a name
        /// with no forbidden characters.
        /// </summary>
        internal static int IndexOfAnyChar(object text, object chars) => ((string)text).IndexOfAny((char[])chars);

        /// <summary>
        /// Passing true discards the typed text and restores the previous label; false commits it.
        /// </summary>
        internal static void EndNodeEdit(object node, bool cancel) => ((TreeNode)node).EndEdit(cancel);

        internal static bool DirectoryExists(object path)
        {
            return Directory.Exists((string)path);
        }

        /// <summary>
        /// Directory.Move throws IOException if the destination already exists or lies on a
        /// different volume, so renames across drives fail here.
        /// </summary>
        internal static void MoveDirectory(object source, object destination)
        {
            Directory.Move((string)source, (string)destination);
        }

        /// <summary>
        /// Unlike CopyFileOverwrite, File.Move has no overwrite flag in this call and throws if the
        /// destination file exists.
        /// </summary>
        internal static void MoveFile(object source, object destination)
        {
            File.Move((string)source, (string)destination);
        }

        internal static void CloseDropDown(object dropDown) => ((ToolStripDropDown)dropDown).Close();

        internal static object GetClickedItem(object e) => ((ToolStripItemClickedEventArgs)e).ClickedItem;

        internal static object GetToolStripItemText(object item) => ((ToolStripItem)item).Text;

        internal static object GetSelectedNode(object treeView) => ((System.Windows.Forms.TreeView)treeView).SelectedNode;

        internal static void BeginNodeEdit(object node) => ((TreeNode)node).BeginEdit();

        internal static bool GetCheckBoxes(object treeView) => ((System.Windows.Forms.TreeView)treeView).CheckBoxes;

        internal static void SetCheckBoxes(object treeView, bool value) => ((System.Windows.Forms.TreeView)treeView).CheckBoxes = value;

        internal static object GetGridRows(object grid) => ((System.Windows.Forms.DataGridView)grid).Rows;

        internal static void ClearGridRows(object rows) => ((DataGridViewRowCollection)rows).Clear();

        internal static object GetExceptionMessage(object exception) => ((Exception)exception).Message;

        internal static object GetTreeNodeParent(object node) => ((TreeNode)node).Parent;

        /// <summary>
        /// Process.Start with a file name opens it with its associated program, and it can return
        /// null when no new process is started.
        /// </summary>
        internal static object StartProcess(object fileName)
        {
            return Process.Start((string)fileName);
        }

        /// <summary>
        /// The recycle option decides whether the file goes to the Recycle Bin or is deleted
        /// permanently, and UIOption decides whether shell dialogs appear.
        /// </summary>
        internal static void DeleteFileToRecycleBin(object path, UIOption showUI, RecycleOption recycle)
        {
            FileSystem.DeleteFile((string)path, showUI, recycle);
        }

        internal static void DeleteDirectoryToRecycleBin(object path, UIOption showUI, RecycleOption recycle)
        {
            FileSystem.DeleteDirectory((string)path, showUI, recycle);
        }

        /// <summary>
        /// Remove takes the node out of that collection together with its whole subtree.
        /// </summary>
        internal static void RemoveTreeNode(object nodes, object node) => ((TreeNodeCollection)nodes).Remove((TreeNode)node);

        /// <summary>
        /// Does nothing if the directory already exists and creates any missing parent folders. It
        /// returns the DirectoryInfo either way.
        /// </summary>
        internal static object CreateDirectory(object path)
        {
            return Directory.CreateDirectory((string)path);
        }

        /// <summary>
        /// Returns -1 when value is absent. A caller passing the result plus one to SubstringFrom
        /// then gets the whole string, because -1 + 1 = 0.
        /// </summary>
        internal static int LastIndexOfString(object text, object value) => ((string)text).LastIndexOf((string)value);

        internal static object SubstringFrom(object text, int startIndex) => ((string)text).Substring(startIndex);

        /// <summary>
        /// Returns full paths of both files and subfolders, not only files, in no guaranteed order.
        /// </summary>
        internal static object GetFileSystemEntries(object path)
        {
            return Directory.GetFileSystemEntries((string)path);
        }

        internal static void CopyFileOverwrite(object source, object destination, bool overwrite)
        {
            File.Copy((string)source, (string)destination, overwrite);
        }

        /// <summary>
        /// Without the overwrite flag, File.Copy throws IOException when the destination exists;
        /// CopyFileOverwrite is the variant that can replace it.
        /// </summary>
        internal static void CopyFile(object source, object destination)
        {
            File.Copy((string)source, (string)destination);
        }

        internal static DialogResult ShowMessage(object text)
        {
            return MessageBox.Show((string)text);
        }

        internal static object ConcatObjectArray(object values)
        {
            return string.Concat((object[])values);
        }

        internal static object ConcatTwoObjects(object first, object second)
        {
            return string.Concat(first, second);
        }

        internal static int GetGridRowCount(object grid) => ((System.Windows.Forms.DataGridView)grid).RowCount;

        internal static object ConcatThreeObjects(object first, object second, object third)
        {
            return string.Concat(first, second, third);
        }

        /// <summary>
        /// string.Concat of a single object returns its ToString result, or an empty string for
        /// null, so it serves as a null-tolerant conversion to string.
        /// </summary>
        internal static object ConcatObject(object value)
        {
            return string.Concat(value);
        }

        internal static int TextToInt2(object grid, object text) => ((E_dgv)grid).TextToInt((string)text);

        /// <summary>
        /// Throws ArgumentOutOfRangeException unless startIndex + length is at most the text
        /// length; for example "abcd" with 1 and 3 gives "bcd", but 2 and 3 throws.
        /// </summary>
        internal static object SubstringRange(object text, int startIndex, int length) => ((string)text).Substring(startIndex, length);

        internal static object ConcatStringArray(object values)
        {
            return string.Concat((string[])values);
        }

        /// <summary>
        /// The pattern matches the file name only, and only the top directory is searched.
        /// </summary>
        internal static object GetDirectoryFiles(object directory, object searchPattern) => ((DirectoryInfo)directory).GetFiles((string)searchPattern);

        internal static object GetTreeNodeAt(object nodes, int index) => ((TreeNodeCollection)nodes)[index];

        internal static object ToLowerString(object text) => ((string)text).ToLower();

        internal static bool EndsWithString(object text, object value) => ((string)text).EndsWith((string)value);

        internal static void ExpandNode(object node) => ((TreeNode)node).Expand();

        internal static int GetNodeCollectionCount(object nodes) => ((TreeNodeCollection)nodes).Count;

        /// <summary>
        /// With true the count includes all descendants; for example a node with two children, one
        /// of which has three children, gives 5, while false gives 2.
        /// </summary>
        internal static int GetNodeCount2(object node, bool includeSubTrees) => ((TreeNode)node).GetNodeCount(includeSubTrees);

        internal static object InsertString(object text, int startIndex, object value) => ((string)text).Insert(startIndex, (string)value);

        internal static object GetDataTableRows(object table) => ((DataTable)table).Rows;

        /// <summary>
        /// DataRowCollection and DataColumnCollection both derive from InternalDataCollectionBase,
        /// so this one helper counts either.
        /// </summary>
        internal static int GetDataCollectionCount(object collection) => ((InternalDataCollectionBase)collection).Count;

        internal static int AddToArrayList(object list, object value) => ((ArrayList)list).Add(value);

        /// <summary>
        /// Local time, not UTC.
        /// </summary>
        internal static DateTime GetCurrentDateTime()
        {
            return DateTime.Now;
        }

        /// <summary>
        /// RowCount counts grid rows, which can include the placeholder row for new entries when
        /// the grid lets users add rows.
        /// </summary>
        internal static int GetGridColumnCount(object grid) => ((System.Windows.Forms.DataGridView)grid).ColumnCount;

        internal static object GetGridColumns(object grid) => ((System.Windows.Forms.DataGridView)grid).Columns;

        internal static object GetGridColumnAt(object columns, int index) => ((DataGridViewColumnCollection)columns)[index];

        internal static object GetColumnHeaderText(object column) => ((DataGridViewColumn)column).HeaderText;

        internal static int GetColumnWidth(object column) => ((DataGridViewColumn)column).Width;

        /// <summary>
        /// The enumerator must be advanced with MoveNextEnumerator before GetEnumeratorCurrent is
        /// read. DisposeObject applies only if the enumerator implements IDisposable, or the cast
        /// there throws.
        /// </summary>
        internal static object GetNodeEnumerator(object nodes) => ((TreeNodeCollection)nodes).GetEnumerator();

        internal static object GetEnumeratorCurrent(object enumerator) => ((IEnumerator)enumerator).Current;

        internal static bool IsNodeChecked(object node) => ((TreeNode)node).Checked;

        internal static bool MoveNextEnumerator(object enumerator) => ((IEnumerator)enumerator).MoveNext();

        internal static void DisposeObject(object disposable) => ((IDisposable)disposable).Dispose();

        internal static object GetDataRowAt(object rows, int index) => ((DataRowCollection)rows)[index];

        /// <summary>
        /// Column index is zero-based; a DBNull value comes back as DBNull.Value, not null.
        /// </summary>
        internal static object GetDataRowValue(object row, int columnIndex) => ((DataRow)row)[columnIndex];

        internal static void ExportMoBanToExcel(object excelHelp, object path, object list) => ((ExcelHelp)excelHelp).MoBanToExcel((string)path, (ArrayList)list);

        internal static object ConvertXmlToDataTable(object template, object xmlPath) => ((MoBan)template).XmlToDataTable_mb((string)xmlPath);

        internal static object ConvertXmlToNumber(object template, object xmlPath) => ((MoBan)template).XmlToNum((string)xmlPath);

        /// <summary>
        /// The new row has the table's schema but is not in the table until AddDataRow is called
        /// with it.
        /// </summary>
        internal static object NewDataRow(object table) => ((DataTable)table).NewRow();

        /// <summary>
        /// The column name must exist in the row's table, otherwise an ArgumentException is thrown.
        /// </summary>
        internal static void SetDataRowValue(object row, object columnName, object value) => ((DataRow)row)[(string)columnName] = value;

        /// <summary>
        /// Math.Round uses round-half-to-even by default, so 0.125 with 2 digits gives 0.12 and
        /// 0.375 gives 0.38.
        /// </summary>
        internal static double RoundNumber(double value, int digits)
        {
            return Math.Round(value, digits);
        }

        internal static void AddDataRow(object rows, object row) => ((DataRowCollection)rows).Add((DataRow)row);

        internal static object GetDataTableColumns(object table) => ((DataTable)table).Columns;

        /// <summary>
        /// Adding a column whose name already exists in the table throws DuplicateNameException.
        /// </summary>
        internal static object AddDataColumn(object columns, object columnName, Type type) => ((DataColumnCollection)columns).Add((string)columnName, type);

        internal static void ShowControl(object control) => ((Control)control).Show();

        internal static MouseButtons GetItemDragButton(object e) => ((ItemDragEventArgs)e).Button;

        internal static object GetDraggedItem(object e) => ((ItemDragEventArgs)e).Item;

        /// <summary>
        /// Blocks until the drag ends and returns the effect the drop target chose, or None if the
        /// drop was cancelled.
        /// </summary>
        internal static DragDropEffects StartDragDrop(object control, object data, DragDropEffects allowedEffects) => ((Control)control).DoDragDrop(data, allowedEffects);

        internal static object GetDragData(object e) => ((DragEventArgs)e).Data;

        internal static bool DataPresent(object data, object format) => ((IDataObject)data).GetDataPresent((string)format);

        internal static void SetDragEffect(object e, DragDropEffects effect) => ((DragEventArgs)e).Effect = effect;

        internal static object GetDragDataByFormat(object data, object format) => ((IDataObject)data).GetData((string)format);

        /// <summary>
        /// DragEventArgs coordinates are in screen space, unlike MouseEventArgs, so convert them
        /// with ToClientPoint before hit-testing nodes.
        /// </summary>
        internal static int GetDragX(object e) => ((DragEventArgs)e).X;

        internal static int GetDragY(object e) => ((DragEventArgs)e).Y;

        /// <summary>
        /// Converts a screen point to the control's client coordinates, for example screen (500,
        /// 300) over a control whose client area starts at screen (400, 250) becomes (100, 50).
        /// </summary>
        internal static Point ToClientPoint(object control, Point point) => ((Control)control).PointToClient(point);
    }
}
