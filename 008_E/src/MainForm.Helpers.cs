/*
 * Thin static wrappers that the other parts of MainForm call instead of touching framework and
 * project types directly. Each takes its arguments as object, casts them to the concrete type
 * (DataTable, DataGridView, string, MoBan, E_dgv, a service class, the settings class) and makes
 * one call, handing back the result as object or as a value type. Because of the casts, passing
 * the wrong type compiles but throws InvalidCastException when the wrapper runs. The wrappers keep
 * no state of their own; the shared state they reach is the data table, the grid, the static
 * EssInfo and the application settings.
 */
using System;
using System.Data;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using DataTables;
using FilesList;
using Publics;
using E筋模板.serv;

namespace E筋模板
{
    public partial class MainForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// Asks the licence module for the dongle, as IsReady does.
        /// </summary>
        public bool Ck()
        {
            // Ck adds no check of its own, so it and IsReady always give the same answer.
            return IsReady();
        }

        #region data tables
        internal static object GetTableRows(object table) =>
            ((DataTable)table).Rows;

        internal static object GetTableColumns(object table) =>
            ((DataTable)table).Columns;

        internal static void AddColumn(object columns, object name, object type) =>
            ((DataColumnCollection)columns).Add((string)name, (Type)type);

        /// <summary>
        /// Callers take this count minus one as the last row index, so an empty table yields -1 and
        /// a one-row table yields 0.
        /// </summary>
        internal static int GetDataCount(object rows) =>
            ((DataRowCollection)rows).Count;

        /// <summary>
        /// The index must lie in 0 to Count - 1, or DataRowCollection throws
        /// IndexOutOfRangeException.
        /// </summary>
        internal static object GetRowAt(object rows, int index) =>
            ((DataRowCollection)rows)[index];

        /// <summary>
        /// An empty cell comes back as DBNull.Value, whose ToString gives an empty string, so
        /// callers that call ToString on the result get "" rather than an error. An unknown column
        /// name throws ArgumentException.
        /// </summary>
        internal static object GetRowValue(object row, object column) =>
            ((DataRow)row)[(string)column];

        internal static void SetRowValue(object row, object column, object value) =>
            ((DataRow)row)[(string)column] = value;

        /// <summary>
        /// Removing a row moves every later row down one index, so a caller holding a larger index
        /// must account for the shift.
        /// </summary>
        internal static void RemoveDataRow(object rows, object row) =>
            ((DataRowCollection)rows).Remove((DataRow)row);

        internal static void InsertRowAt(object rows, object row, int index) =>
            ((DataRowCollection)rows).InsertAt((DataRow)row, index);

        internal static object CreateNewRow(object table) =>
            ((DataTable)table).NewRow();

        /// <summary>
        /// A table has one DefaultView, so a sort set through it is seen by every other user of
        /// that same view.
        /// </summary>
        internal static object GetDefaultView(object table) =>
            ((DataTable)table).DefaultView;

        /// <summary>
        /// The sort text is column names, each optionally followed by ASC or DESC, separated by
        /// commas; a name the table lacks throws.
        /// </summary>
        internal static void SetViewSort(object view, object sort) =>
            ((DataView)view).Sort = (string)sort;

        /// <summary>
        /// ToTable builds a new DataTable with rows in the view's current sort order, so removing
        /// or editing rows in the result leaves the source table's rows untouched.
        /// </summary>
        internal static object ConvertViewToTable(object view) =>
            ((DataView)view).ToTable();

        internal static Type GetTypeFromHandleValue(RuntimeTypeHandle handle) =>
            Type.GetTypeFromHandle(handle);
        #endregion

        #region grid
        /// <summary>
        /// The indexer takes the column name first and the row index second; a row outside the grid
        /// throws ArgumentOutOfRangeException.
        /// </summary>
        internal static object GetCellByName(object grid, object column, int row) =>
            ((DataGridView)grid)[(string)column, row];

        internal static object GetCellValue(object cell) =>
            ((DataGridViewCell)cell).Value;

        internal static void SetCellValue(object cell, object value) =>
            ((DataGridViewCell)cell).Value = value;

        internal static object GetCurrentCell(object grid) =>
            ((DataGridView)grid).CurrentCell;

        /// <summary>
        /// When the grid allows user-added rows, RowCount includes the empty new row at the bottom,
        /// so the last data row is at RowCount - 2.
        /// </summary>
        internal static int GetRowCount(object grid) =>
            ((DataGridView)grid).RowCount;

        internal static int GetColumnCount(object grid) =>
            ((DataGridView)grid).ColumnCount;

        internal static object GetGridRows(object grid) =>
            ((DataGridView)grid).Rows;

        internal static int GetGridRowCount(object rows) =>
            ((DataGridViewRowCollection)rows).Count;

        /// <summary>
        /// With a new-row placeholder present, the added row goes in just above it rather than
        /// after it.
        /// </summary>
        internal static void AddGridRow(object rows) =>
            ((DataGridViewRowCollection)rows).Add();

        internal static object GetGridColumns(object grid) =>
            ((DataGridView)grid).Columns;

        internal static object GetGridColumnAt(object columns, int index) =>
            ((DataGridViewColumnCollection)columns)[index];

        internal static object GetColumnHeaderText(object column) =>
            ((DataGridViewColumn)column).HeaderText;

        internal static int GetColumnWidth(object column) =>
            ((DataGridViewColumn)column).Width;

        /// <summary>
        /// This scrolls the grid so the given row is at the top; the index must name an existing,
        /// visible row or the grid throws.
        /// </summary>
        internal static void SetFirstVisibleRow(object grid, int row) =>
            ((DataGridView)grid).FirstDisplayedScrollingRowIndex = row;

        internal static void AddCellEndEditHandler(object grid, object handler) =>
            ((DataGridView)grid).CellEndEdit += (DataGridViewCellEventHandler)handler;

        internal static void AddCellMouseDownHandler(object grid, object handler) =>
            ((DataGridView)grid).CellMouseDown += (DataGridViewCellMouseEventHandler)handler;
        #endregion

        #region the template grid and the tree (003, 007)
        internal static void CreateNewTable(object grid, object names, object headers) =>
            ((MoBan)grid).NewTable((string[])names, (string[])headers);

        /// <summary>
        /// The row is passed through as given: ResetAndMarkSaved passes -1 and FillTemplate passes
        /// a single grid row, both with 30 as the last argument.
        /// </summary>
        internal static void ComputeGridData(object grid, object dgv, int row, int rowHeight) =>
            ((MoBan)grid).DataCompute((DataGridView)dgv, row, rowHeight);

        internal static void SaveGridTable(object grid, object dgv, object path, object backup) =>
            ((MoBan)grid).SaveTable((DataGridView)dgv, (string)path, (string)backup);

        internal static object ConvertGridToTable(object grid, object dgv, object name) =>
            ((E_dgv)grid).DataGridViewToDataTable((DataGridView)dgv, (string)name);

        /// <summary>
        /// The grid must be an E_dgv for this cast; FillTemplate passes the template grid here.
        /// </summary>
        internal static object EvaluateExpression(object grid, object text, int digits) =>
            ((E_dgv)grid).Eval((string)text, digits);

        internal static int ParseTextToInt(object grid, object text) =>
            ((E_dgv)grid).TextToInt((string)text);

        internal static float ParseNumber(object grid, object text, int digits) =>
            ((E_dgv)grid).TextToNum((string)text, digits);

        internal static void UndoChanges(object grid) =>
            ((E_dgv)grid).Undos();

        internal static void RedoChanges(object grid) =>
            ((E_dgv)grid).Rework();

        internal static void SaveTempData(object grid) =>
            ((E_dgv)grid).SaveTemp();

        internal static object DecompressText(object text) =>
            E_dgv.GZipDecompressString((string)text);

        internal static object LoadTableSetup(object setup, object path) =>
            ((MB_Setup)setup).XmlDeserialize((string)path);

        internal static void WriteExcel(object excel, object path, object book, object table, object headers, object widths, int rowHeight, object title, object project, object part, object name, bool landscape) =>
            ((ExcelHelp)excel).MoBanBiao((string)path, (NPOI.HSSF.UserModel.HSSFWorkbook)book, (DataTable)table, (string[])headers, (int[])widths, rowHeight, (string)title, (string)project, (string)part, (string)name, landscape);

        internal static void RunPrint(object printer, object grid, object title, object grid3, object texts, object xtcs) =>
            ((Print_Base)printer).PrintPriview((DataGridView)grid, (string)title, (DataGridView)grid3, (string[])texts, (string)xtcs);

        internal static void ReloadTreeView(object tree) =>
            ((TreeViews)tree).RefreshTreeView();

        internal static void ConvertTreeToDataTable(object tree, int n) =>
            ((TreeViews)tree).ToDatatable(n);

        internal static void SetTreeImageList(object tree, object images) =>
            ((TreeView)tree).ImageList = (ImageList)images;
        #endregion

        #region text
        /// <summary>
        /// string.Concat with one object gives "" for null and ToString otherwise, so a null cell
        /// value becomes "" before it is compared with "".
        /// </summary>
        internal static object JoinValues(object value) =>
            string.Concat(value);

        internal static object JoinTwoValues(object first, object second) =>
            string.Concat(first, second);

        internal static object JoinThreeValues(object first, object second, object third) =>
            string.Concat(first, second, third);

        /// <summary>
        /// Null elements add nothing, and numbers are formatted with the current culture, so a
        /// width of 1.5f appears as 1.5 in most cultures and as 1,5 in cultures that use a comma.
        /// </summary>
        internal static object JoinObjectArray(object values) =>
            string.Concat((object[])values);

        internal static object JoinTwoStrings(object first, object second) =>
            string.Concat((string)first, (string)second);

        /// <summary>
        /// Null strings count as empty here, but any argument that is not a string throws
        /// InvalidCastException at the cast.
        /// </summary>
        internal static object JoinThreeStrings(object first, object second, object third) =>
            string.Concat((string)first, (string)second, (string)third);

        internal static object JoinFourStrings(object first, object second, object third, object fourth) =>
            string.Concat((string)first, (string)second, (string)third, (string)fourth);

        internal static object ConcatAll(object values) =>
            string.Concat((string[])values);

        /// <summary>
        /// The string == comparison is ordinal and case-sensitive; two nulls count as equal, and a
        /// non-string argument throws at the cast.
        /// </summary>
        internal static bool IsSameText(object first, object second) =>
            (string)first == (string)second;

        internal static bool IsDifferentText(object first, object second) =>
            (string)first != (string)second;

        internal static bool ContainsText(object text, object value) =>
            ((string)text).Contains((string)value);

        /// <summary>
        /// A null text throws NullReferenceException rather than returning 0.
        /// </summary>
        internal static int GetTextLength(object text) =>
            ((string)text).Length;

        internal static int IndexOfText(object text, object value) =>
            ((string)text).IndexOf((string)value);

        internal static int LastIndexOfText(object text, object value) =>
            ((string)text).LastIndexOf((string)value);

        internal static object SubstringRange(object text, int start, int length) =>
            ((string)text).Substring(start, length);

        /// <summary>
        /// A start past the end throws ArgumentOutOfRangeException; a start equal to the length
        /// gives "", so Substring(1) needs at least one character.
        /// </summary>
        internal static object SubstringFrom(object text, int start) =>
            ((string)text).Substring(start);

        internal static object ReplaceText(object text, object oldValue, object newValue) =>
            ((string)text).Replace((string)oldValue, (string)newValue);

        internal static object SplitText(object text, object separators) =>
            ((string)text).Split((char[])separators);

        /// <summary>
        /// Regex.IsMatch throws ArgumentNullException on null text, and an invalid pattern throws
        /// ArgumentException when the call runs.
        /// </summary>
        internal static bool IsPatternMatch(object text, object pattern) =>
            Regex.IsMatch((string)text, (string)pattern);

        internal static object MatchPattern(object text, object pattern) =>
            Regex.Match((string)text, (string)pattern);

        internal static object GetMatchGroups(object match) =>
            ((Match)match).Groups;

        internal static object GetGroupByName(object groups, object name) =>
            ((GroupCollection)groups)[(string)name];

        internal static object GetCaptureValue(object capture) =>
            ((Capture)capture).Value;

        /// <summary>
        /// Math.Round with only digits uses banker's rounding: with 0 digits, 2.5 gives 2 and 3.5
        /// gives 4.
        /// </summary>
        internal static double RoundValue(double value, int digits) =>
            Math.Round(value, digits);

        internal static object GetErrorMessage(object exception) =>
            ((Exception)exception).Message;
        #endregion

        #region dates, files, system
        internal static DateTime GetNow() =>
            DateTime.Now;

        /// <summary>
        /// DateTime.Parse reads the text in the current culture and throws FormatException when it
        /// cannot.
        /// </summary>
        internal static DateTime ParseDateTime(object text) =>
            DateTime.Parse((string)text);

        /// <summary>
        /// Both this comparison and IsBeforeOrEqual include equality, so a time exactly on a bound
        /// passes either test.
        /// </summary>
        internal static bool IsAfterOrEqual(DateTime time, DateTime other) =>
            time >= other;

        internal static bool IsBeforeOrEqual(DateTime time, DateTime other) =>
            time <= other;

        internal static string GetStartupFolder() =>
            Application.StartupPath;

        internal static bool FolderExists(object path) =>
            Directory.Exists((string)path);

        internal static void CreateFolder(object path) =>
            Directory.CreateDirectory((string)path);

        internal static object GetOsVersion() =>
            Environment.OSVersion;

        internal static object GetOsVersionInfo(object os) =>
            ((OperatingSystem)os).Version;

        internal static int GetMajorVersion(object version) =>
            ((Version)version).Major;

        internal static int GetMinorVersion(object version) =>
            ((Version)version).Minor;

        internal static object CreateDrawingSurface(object control) =>
            ((Control)control).CreateGraphics();

        internal static float GetDpiX(object graphics) =>
            ((Graphics)graphics).DpiX;

        /// <summary>
        /// Environment.Exit ends the process at once with the given exit code, without going
        /// through the form's normal close path.
        /// </summary>
        internal static void ExitApplication(int code) =>
            Environment.Exit(code);

        // The licence module travels as a resource of this assembly (stubs/Licence stands in for it).
        internal static object GetEmbeddedResource()
        {
            // GetManifestResourceStream returns null when no resource has exactly this name, and
            // the stream.Length read below then throws NullReferenceException.
            using (Stream stream = typeof(MainForm).Assembly.GetManifestResourceStream("Licence.dll"))
            {
                // A manifest resource stream reports its full length, so the buffer is sized for
                // the whole resource in one step.
                byte[] bytes = new byte[stream.Length];
                stream.Read(bytes, 0, bytes.Length);
                return bytes;
            }
        }

        /// <summary>
        /// Assembly.Load turns the raw bytes into a loaded assembly in the current application
        /// domain; bytes that are not a valid assembly image throw BadImageFormatException.
        /// </summary>
        internal static object LoadAssemblyFromBytes(object bytes) =>
            Assembly.Load((byte[])bytes);

        /// <summary>
        /// EssInfo is used statically here, so loading replaces what SaveEssentialInfo will later
        /// write for the whole program.
        /// </summary>
        internal static void LoadEssentialInfo(object path) =>
            EssInfo.XmlDeserialize((string)path);

        internal static void SaveEssentialInfo(object path) =>
            EssInfo.XmlSerialize((string)path);

        internal static bool CheckConnection() =>
            Methods.IsConnected();

        internal static object GetMacAddress() =>
            Methods.GetMacID();

        internal static object EncryptText(object text) =>
            new Methods().Encrypt((string)text);
        #endregion

        #region controls and dialogs
        internal static object GetControlCaption(object control) =>
            ((Control)control).Text;

        internal static void SetControlCaption(object control, object text) =>
            ((Control)control).Text = (string)text;

        /// <summary>
        /// The cast is to ToolStripItem, so SaveButton and the other tool strip buttons can be
        /// passed, but an ordinary Control cannot.
        /// </summary>
        internal static void SetItemEnabled(object item, bool enabled) =>
            ((ToolStripItem)item).Enabled = enabled;

        internal static void DisplayWindow(object form) =>
            ((Form)form).Show();

        /// <summary>
        /// ShowDialog blocks until the form closes and returns the DialogResult set by the button
        /// that closed it, such as OK from an AcceptButton.
        /// </summary>
        internal static DialogResult ShowModalDialog(object form) =>
            ((Form)form).ShowDialog();

        /// <summary>
        /// MessageBox.Show blocks the calling thread until the user dismisses the box.
        /// </summary>
        internal static DialogResult ShowMessage(object text) =>
            MessageBox.Show((string)text);

        internal static DialogResult ShowMessageWithTitle(object text, object caption) =>
            MessageBox.Show((string)text, (string)caption);

        internal static DialogResult ShowMessageWithButtons(object text, object caption, MessageBoxButtons buttons, MessageBoxIcon icon) =>
            MessageBox.Show((string)text, (string)caption, buttons, icon);
        #endregion

        #region web service and settings
        internal static object GetServiceHeader(object service) =>
            ((EJService)service).EHeaderValue;

        /// <summary>
        /// The header must be an EHeader and the service an EJService, or the casts throw before
        /// the assignment.
        /// </summary>
        internal static void SetServiceHeader(object service, object header) =>
            ((EJService)service).EHeaderValue = (EHeader)header;

        internal static void SetHeaderUserName(object header, object name) =>
            ((EHeader)header).UserName = (string)name;

        internal static void SetHeaderPassword(object header, object password) =>
            ((EHeader)header).PassWord = (string)password;

        internal static object InvokeServiceCall(object service, object name) =>
            ((EJService)service).hqgxxx_85((string)name);

        internal static object GetServiceData(object service) =>
            ((EJService)service).hqmbxx();

        internal static object SendServiceRequest(object service, object name, object mac, object ip, object address, object version, int count) =>
            ((EJService)service).fwjl_85((string)name, (string)mac, (string)ip, (string)address, (string)version, count);

        /// <summary>
        /// This casts to the EJService in Publics.FW1, not the EJService used by the other service
        /// wrappers, so it needs an instance of that type.
        /// </summary>
        internal static DateTime GetServerTime(object service) =>
            ((Publics.FW1.EJService)service).sjksj();

        /// <summary>
        /// Settings.Default is a single shared instance, so every settings wrapper below reads and
        /// writes the same object.
        /// </summary>
        internal static object GetDefaultSettings() =>
            Properties.Settings.Default;

        internal static object GetSettingsEntry(object settings) =>
            ((Properties.Settings)settings).UserName;

        internal static object GetSettingsAlternate(object settings) =>
            ((Properties.Settings)settings).PassWord;

        internal static int GetSettingsNumber(object settings) =>
            ((Properties.Settings)settings).Count;

        /// <summary>
        /// The new count stays in memory only; SaveSettings must be called afterwards for it to
        /// persist.
        /// </summary>
        internal static void SetSettingsNumber(object settings, int number) =>
            ((Properties.Settings)settings).Count = number;

        internal static void SaveSettings(object settings) =>
            ((Properties.Settings)settings).Save();
        #endregion
    }
}
