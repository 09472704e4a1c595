using System;
using System.Windows.Forms;
using System.Web.Script.Serialization;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Text;
using System.Text.RegularExpressions;
using Ediagram;
using System.Data;
using Cards;
using System.IO;

namespace DataTables
{
  public partial class TableSetupForm : Form
  {
    internal static void SetMaxJsonLength(object obj, int value)
    {
      JavaScriptSerializer javaScriptSerializer = (JavaScriptSerializer)obj;
      javaScriptSerializer.MaxJsonLength = value;
    }

    internal static void AddCellEndEditHandler(object obj, object value)
    {
      DataGridView dataGridView = (DataGridView)obj;
      DataGridViewCellEventHandler dataGridViewCellEventHandler = (DataGridViewCellEventHandler)value;
      dataGridView.CellEndEdit += dataGridViewCellEventHandler;
    }

    internal static void SetParent(object obj, object value)
    {
      Control dataGridView = (Control)obj;
      Control control = (Control)value;
      dataGridView.Parent = control;
    }

    internal static bool ReturnTrue()
    {
      return true;
    }

    internal static bool ReturnFalse()
    {
      return false;
    }

    internal static bool StringEquals(object obj, object value)
    {
      string left = (string)obj;
      string right = (string)value;
      return left == right;
    }

    internal static void SetVisible(object obj, bool value)
    {
      Control control = (Control)obj;
      control.Visible = value;
    }

    internal static void SetChecked(object obj, bool value)
    {
      CheckBox checkBox = (CheckBox)obj;
      checkBox.Checked = value;
    }

    internal static void InitializeArray(object array, RuntimeFieldHandle fldHandle)
    {
      RuntimeHelpers.InitializeArray((Array)array, fldHandle);
    }

    internal static void SetToolTip(object obj, object value, object value2)
    {
      ToolTip toolTip = (ToolTip)obj;
      Control control = (Control)value;
      string caption = (string)value2;
      toolTip.SetToolTip(control, caption);
    }

    internal static object GetExceptionMessage(object obj)
    {
      Exception ex = (Exception)obj;
      return ex.Message;
    }

    internal static DialogResult ShowMessage(object obj)
    {
      string reference = (string)obj;
      return MessageBox.Show(reference);
    }

    internal static object GetText(object obj)
    {
      Control control = (Control)obj;
      return control.Text;
    }

    internal static bool StringNotEquals(object obj, object value)
    {
      string left = (string)obj;
      string right = (string)value;
      return left != right;
    }

    internal static object GetAnchorageParameters(object obj, object value, object value2, object value3)
    {
      Publics.Methods methods = (Publics.Methods)obj;
      string commandText = (string)value;
      string text = (string)value2;
      string text2 = (string)value3;
      return methods.huoqumaogucanshu(commandText, text, text2);
    }

    internal static void SetText(object obj, object value)
    {
      Control control = (Control)obj;
      string text = (string)value;
      control.Text = text;
    }

    internal static object GetGridColumns(object obj)
    {
      DataGridView dataGridView = (DataGridView)obj;
      return dataGridView.Columns;
    }

    internal static object GetColumnByName(object obj, object value)
    {
      DataGridViewColumnCollection dataGridViewColumnCollection = (DataGridViewColumnCollection)obj;
      string key = (string)value;
      return dataGridViewColumnCollection[key];
    }

    internal static bool IsChecked(object obj)
    {
      CheckBox checkBox = (CheckBox)obj;
      return checkBox.Checked;
    }

    internal static void SetBandVisible(object obj, bool value)
    {
      DataGridViewBand dataGridViewBand = (DataGridViewBand)obj;
      dataGridViewBand.Visible = value;
    }

    internal static int GetStringLength(object obj)
    {
      string text = (string)obj;
      return text.Length;
    }

    internal static object Substring(object obj, int startIndex, int length)
    {
      string text = (string)obj;
      return text.Substring(startIndex, length);
    }

    internal static object Concat2(object obj, object value)
    {
      string str = (string)obj;
      string str2 = (string)value;
      return str + str2;
    }

    internal static bool IsNullOrEmpty(object obj)
    {
      string value = (string)obj;
      return string.IsNullOrEmpty(value);
    }

    internal static object GetControlName(object obj)
    {
      Control control = (Control)obj;
      return control.Name;
    }

    internal static bool RegexIsMatch(object obj, object value)
    {
      string input = (string)obj;
      string pattern = (string)value;
      return Regex.IsMatch(input, pattern);
    }

    internal static float TextToNumber(object obj, object value)
    {
      Publics.Methods methods = (Publics.Methods)obj;
      string value2 = (string)value;
      return methods.TextToNum(value2);
    }

    internal static DialogResult ShowMessageWithOptions(object obj, object value, MessageBoxButtons value2, MessageBoxIcon value3)
    {
      string reference = (string)obj;
      string text = (string)value;
      MessageBoxButtons mesButtons = value2;
      MessageBoxIcon mesIcon = value3;
      return MessageBox.Show(reference, text, mesButtons, mesIcon);
    }

    internal static object GetCellByIndex(object obj, int index1, int index2)
    {
      DataGridView dataGridView = (DataGridView)obj;
      return dataGridView[index1, index2];
    }

    internal static void SetCellValue(object obj, object value)
    {
      DataGridViewCell dataGridViewCell = (DataGridViewCell)obj;
      dataGridViewCell.Value = value;
    }

    internal static int GetRowCount(object obj)
    {
      DataGridView dataGridView = (DataGridView)obj;
      return dataGridView.RowCount;
    }

    internal static void ClearStringList(object obj)
    {
      List<string> list = (List<string>)obj;
      list.Clear();
    }

    internal static object ConcatObject(object obj)
    {
      return string.Concat(obj);
    }

    internal static object GetColumnByIndex(object obj, int index)
    {
      DataGridViewColumnCollection dataGridViewColumnCollection = (DataGridViewColumnCollection)obj;
      return dataGridViewColumnCollection[index];
    }

    internal static void SetDisplayIndex(object obj, int value)
    {
      DataGridViewColumn dataGridViewColumn = (DataGridViewColumn)obj;
      dataGridViewColumn.DisplayIndex = value;
    }

    internal static object GetColumnName(object obj)
    {
      DataGridViewColumn dataGridViewColumn = (DataGridViewColumn)obj;
      return dataGridViewColumn.Name;
    }

    internal static int GetColumnCount(object obj)
    {
      DataGridView dataGridView = (DataGridView)obj;
      return dataGridView.ColumnCount;
    }

    internal static int GetDisplayIndex(object obj)
    {
      DataGridViewColumn dataGridViewColumn = (DataGridViewColumn)obj;
      return dataGridViewColumn.DisplayIndex;
    }

    internal static object GetTableColumns(object obj)
    {
      DataTable dataTable = (DataTable)obj;
      return dataTable.Columns;
    }

    internal static Type GetTypeFromHandle(RuntimeTypeHandle handle)
    {
      return Type.GetTypeFromHandle(handle);
    }

    internal static object AddTableColumn(object obj, object value, Type type)
    {
      DataColumnCollection dataColumnCollection = (DataColumnCollection)obj;
      string columnName = (string)value;
      return dataColumnCollection.Add(columnName, type);
    }

    internal static object NewRow(object obj)
    {
      DataTable dataTable = (DataTable)obj;
      return dataTable.NewRow();
    }

    internal static void SetRowValue(object obj, object value, object value2)
    {
      DataRow dataRow = (DataRow)obj;
      dataRow[(string)value] = value2;
    }

    internal static object SubstringFrom(object obj, int startIndex)
    {
      string text = (string)obj;
      return text.Substring(startIndex);
    }

    internal static object GetTableRows(object obj)
    {
      DataTable dataTable = (DataTable)obj;
      return dataTable.Rows;
    }

    internal static void AddRow(object obj, object value)
    {
      DataRowCollection dataRowCollection = (DataRowCollection)obj;
      DataRow row = (DataRow)value;
      dataRowCollection.Add(row);
    }

    internal static int GetCollectionCount(object obj)
    {
      InternalDataCollectionBase internalDataCollectionBase = (InternalDataCollectionBase)obj;
      return internalDataCollectionBase.Count;
    }

    internal static object GetDefaultView(object obj)
    {
      DataTable dataTable = (DataTable)obj;
      return dataTable.DefaultView;
    }

    internal static void SetSort(object obj, object value)
    {
      DataView dataView = (DataView)obj;
      dataView.Sort = (string)value;
    }

    internal static object ViewToTable(object obj)
    {
      DataView dataView = (DataView)obj;
      return dataView.ToTable();
    }

    internal static object GetRowAt(object obj, int index)
    {
      DataRowCollection dataRowCollection = (DataRowCollection)obj;
      return dataRowCollection[index];
    }

    internal static object GetRowValue(object obj, object value)
    {
      DataRow dataRow = (DataRow)obj;
      string columnName = (string)value;
      return dataRow[columnName];
    }

    internal static void SetColumnWidth(object obj, int value)
    {
      DataGridViewColumn dataGridViewColumn = (DataGridViewColumn)obj;
      dataGridViewColumn.Width = value;
    }

    internal static object Trim(object obj)
    {
      string text = (string)obj;
      return text.Trim();
    }

    internal static object Split(object obj, object value)
    {
      string text = (string)obj;
      char[] separator = (char[])value;
      return text.Split(separator);
    }

    internal static int GetStringListCount(object obj)
    {
      List<string> list = (List<string>)obj;
      return list.Count;
    }

    internal static void SetProgressMaximum(object obj, int value)
    {
      ProgressBar progressBar = (ProgressBar)obj;
      progressBar.Maximum = value;
    }

    internal static void SetProgressValue(object obj, int value)
    {
      ProgressBar progressBar = (ProgressBar)obj;
      progressBar.Value = value;
    }

    internal static object Replace(object obj, object value, object value2)
    {
      string oldValue = (string)obj;
      string newValue = (string)value;
      string value3 = (string)value2;
      return oldValue.Replace(newValue, value3);
    }

    internal static void ComputeLengthWeight(object obj, object value)
    {
      MingXiBiao mingXiBiao = (MingXiBiao)obj;
      string strlength = (string)value;
      mingXiBiao.Length_WeightCompute(strlength);
    }

    internal static int GetProgressValue(object obj)
    {
      ProgressBar progressBar = (ProgressBar)obj;
      return progressBar.Value;
    }

    internal static void SetSelectedTab(object obj, object value)
    {
      TabControl tabControl = (TabControl)obj;
      TabPage selectedTab = (TabPage)value;
      tabControl.SelectedTab = selectedTab;
    }

    internal static object GetComboItems(object obj)
    {
      ComboBox comboBox = (ComboBox)obj;
      return comboBox.Items;
    }

    internal static void ClearComboItems(object obj)
    {
      ComboBox.ObjectCollection objectCollection = (ComboBox.ObjectCollection)obj;
      objectCollection.Clear();
    }

    internal static int AddComboItem(object obj, object value)
    {
      ComboBox.ObjectCollection objectCollection = (ComboBox.ObjectCollection)obj;
      return objectCollection.Add(value);
    }

    internal static DialogResult ShowFormDialog(object obj)
    {
      Form form = (Form)obj;
      return form.ShowDialog();
    }

    internal static void ShowControl(object obj)
    {
      Control control = (Control)obj;
      control.Show();
    }

    internal static int GetTextLength(object obj)
    {
      TextBoxBase textBoxBase = (TextBoxBase)obj;
      return textBoxBase.TextLength;
    }

    internal static object RegexMatchInstance(object obj, object value)
    {
      Regex regex = (Regex)obj;
      string input = (string)value;
      return regex.Match(input);
    }

    internal static object GetCaptureValue(object obj)
    {
      Capture capture = (Capture)obj;
      return capture.Value;
    }

    internal static float ParseFloat(object obj)
    {
      string s = (string)obj;
      return float.Parse(s);
    }

    internal static object NextMatch(object obj)
    {
      Match match = (Match)obj;
      return match.NextMatch();
    }

    internal static bool GetGroupSuccess(object obj)
    {
      Group group = (Group)obj;
      return group.Success;
    }

    internal static int GetFloatListCount(object obj)
    {
      List<float> list = (List<float>)obj;
      return list.Count;
    }

    internal static MouseButtons GetMouseButton(object obj)
    {
      MouseEventArgs mouseEventArgs = (MouseEventArgs)obj;
      return mouseEventArgs.Button;
    }

    internal static void LoadInfo(object obj)
    {
      Publics.Methods methods = (Publics.Methods)obj;
      methods.getInof();
    }

    internal static bool IsConnected()
    {
      return Publics.Methods.IsConnected();
    }

    internal static int CallServiceJmsxf(object obj, object value)
    {
      Publics.FW1.EJService eJService = (Publics.FW1.EJService)obj;
      string text = (string)value;
      return eJService.jmsxf(text);
    }

    internal static System.Drawing.Color GetPaleGreen()
    {
      return System.Drawing.Color.PaleGreen;
    }

    internal static void SetForeColor(object obj, System.Drawing.Color value)
    {
      Control control = (Control)obj;
      System.Drawing.Color foreColor = value;
      control.ForeColor = foreColor;
    }

    internal static object ConcatObjects(object argumentValue)
    {
      object[] strings = (object[])argumentValue;
      return string.Concat(strings);
    }

    internal static object GetGridRows(object invariant)
    {
      DataGridView dataGridView = (DataGridView)invariant;
      return dataGridView.Rows;
    }

    internal static void ClearGridRows(object obj)
    {
      DataGridViewRowCollection dataGridViewRowCollection = (DataGridViewRowCollection)obj;
      dataGridViewRowCollection.Clear();
    }

    internal static object GetHashtableEnumerator(object obj)
    {
      Hashtable hashtable = (Hashtable)obj;
      return hashtable.GetEnumerator();
    }

    internal static object GetEnumeratorCurrent(object invariant)
    {
      IEnumerator enumerator = (IEnumerator)invariant;
      return enumerator.Current;
    }

    internal static bool MoveNext(object obj)
    {
      IEnumerator enumerator = (IEnumerator)obj;
      return enumerator.MoveNext();
    }

    internal static void DisposeObject(object obj)
    {
      IDisposable disposable = (IDisposable)obj;
      disposable.Dispose();
    }

    internal static void SortFloatList(object obj)
    {
      List<float> list = (List<float>)obj;
      list.Sort();
    }

    internal static int AddGridRow(object obj)
    {
      DataGridViewRowCollection dataGridViewRowCollection = (DataGridViewRowCollection)obj;
      return dataGridViewRowCollection.Add();
    }

    internal static object GetCellByName(object obj, object value, int index)
    {
      DataGridView dataGridView = (DataGridView)obj;
      string columnName = (string)value;
      return dataGridView[columnName, index];
    }

    internal static object GetHashtableValue(object obj, object value)
    {
      Hashtable hashtable = (Hashtable)obj;
      object key = value;
      return hashtable[key];
    }

    internal static object GetCellValue(object obj)
    {
      DataGridViewCell dataGridViewCell = (DataGridViewCell)obj;
      return dataGridViewCell.Value;
    }

    internal static bool FocusControl(object obj)
    {
      Control control = (Control)obj;
      return control.Focus();
    }

    internal static int ParseInt(object obj)
    {
      string s = (string)obj;
      return int.Parse(s);
    }

    internal static object ConcatStrings(object argumentValue)
    {
      string[] strings = (string[])argumentValue;
      return string.Concat(strings);
    }

    internal static object CallLbszxr(object obj, object value)
    {
      Publics.Methods methods = (Publics.Methods)obj;
      string value2 = (string)value;
      return methods.lbszxr(value2);
    }

    internal static object RegexMatch(object obj, object value)
    {
      string input = (string)obj;
      string pattern = (string)value;
      return Regex.Match(input, pattern);
    }

    internal static object GetGroups(object obj)
    {
      Match match = (Match)obj;
      return match.Groups;
    }

    internal static object GetGroupByName(object obj, object value)
    {
      GroupCollection groupCollection = (GroupCollection)obj;
      string groupname = (string)value;
      return groupCollection[groupname];
    }

    internal static object GridToJson(object obj)
    {
      DataGridView dataView = (DataGridView)obj;
      return E_dgv.DataGridViewToJson(dataView);
    }

    internal static void XmlSerializeSetup(object obj)
    {
      string value = (string)obj;
      TableSetup.XmlSerialize(value);
    }

    internal static object Concat3(object value, object value2, object value3)
    {
      string str = (string)value;
      string str2 = (string)value2;
      string str3 = (string)value3;
      return str + str2 + str3;
    }

    internal static void SetHeaderText(object obj, object value)
    {
      DataGridViewColumn dataGridViewColumn = (DataGridViewColumn)obj;
      dataGridViewColumn.HeaderText = (string)value;
    }

    internal static void SetUnit(int ID, int Type, bool Style)
    {
      List_diagram.SetDanwei(ID, Type, Style);
    }

    internal static void SetTableValue()
    {
      TableSetup.SetValue();
    }

    internal static void CloseForm(object obj)
    {
      Form form = (Form)obj;
      form.Close();
    }

    internal static void XmlDeserializeSetup(object obj)
    {
      string value = (string)obj;
      TableSetup.XmlDeserialize(value);
    }

    internal static object GetHeaderText(object obj)
    {
      DataGridViewColumn dataGridViewColumn = (DataGridViewColumn)obj;
      return dataGridViewColumn.HeaderText;
    }

    internal static bool StringContains(object obj, object value)
    {
      string text = (string)obj;
      string text2 = (string)value;
      return text.Contains(text2);
    }

    internal static object JoinStrings(object value, object value2)
    {
      string str = (string)value;
      string[] array = (string[])value2;
      return string.Join(str, array);
    }

    internal static object GetUtf8Encoding()
    {
      return Encoding.UTF8;
    }

    internal static void WriteLine(object obj, object value)
    {
      TextWriter textWriter = (TextWriter)obj;
      string value2 = (string)value;
      textWriter.WriteLine(value2);
    }

    internal static void CloseWriter(object obj)
    {
      TextWriter textWriter = (TextWriter)obj;
      textWriter.Close();
    }

    internal static void DisposeForm(object obj, bool value)
    {
      TableSetupForm form = (TableSetupForm)obj;
      form.Dispose(value);
    }

    internal static void SuspendControlLayout(object obj)
    {
      Control control = (Control)obj;
      control.SuspendLayout();
    }

    internal static void BeginInitialize(object obj)
    {
      ISupportInitialize supportInitialize = (ISupportInitialize)obj;
      supportInitialize.BeginInit();
    }
  }
}
