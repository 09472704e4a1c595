using System;
using System.Windows.Forms;

namespace DataTables
{
    /// <summary>
    /// Text tests used by the row-format code of E_dgv.
    /// </summary>
    public static class MyString
    {
        public static int Text_Length(string text) => text == null ? 0 : text.Length;

        /// <summary>True when text holds mark.</summary>
        public static bool YES(string text, string mark) => text != null && text.Contains(mark);
    }

    /// <summary>
    /// Shared state of the grids: while on_up is set, the sum commands do nothing.
    /// </summary>
    public static class Party
    {
        public static bool on_up;
    }

    public static class Mymethod
    {
        public static void MessageboxELTAVIA(string text)
        {
            MessageBox.Show(text, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }
    }
}

namespace DataTables
{
    /// <summary>
    /// The type table ExcelHelp builds once and keeps for every later cell.
    /// </summary>
    internal static class h
    {
        internal static System.Collections.Generic.Dictionary<string, int> bl;
    }
}

namespace DataTables
{
    /// <summary>
    /// Messages of the find-and-replace dialog.
    /// </summary>
    internal static class I18N_STRING
    {
        internal const string Chazhao = "请输入查找内容！";
        internal const string Tihuan = "请输入替换内容！";
    }
}

namespace DataTables
{
    /// <summary>File names of a project table folder.</summary>
    public static class Data
    {
        public const string MingXiBiaoXml = "明细表.xml";
        public const string ShuJuFenXiXml = "数据分析.xml";
        public const string BinAnFenXi = "备案分析.xml";
    }

    public static class Common_ExceptionMessage
    {
        public static string GetMessage(Exception ex) => ex.Message;
    }

    public static class Readin_Button
    {
        /// <summary>Shows the reminder button in the colour of its state.</summary>
        public static void Visibility(Button button, System.Drawing.Color color)
        {
            if (button == null) return;
            button.Visible = true;
            button.BackColor = color;
        }
    }

    /// <summary>Column keys of the planning table.</summary>
    public static class In_plan
    {
        public const string OK_DATE_1 = "OK_DATE_1";
    }

    public static class Global
    {
        public static void WriteLine(string text) => System.Diagnostics.Trace.WriteLine(text);
    }

    public static class DataGridviewAdjust
    {
        public static void RowsToDel(DataGridView dgv, int row)
        {
            if (row >= 0 && row < dgv.Rows.Count && !dgv.Rows[row].IsNewRow) dgv.Rows.RemoveAt(row);
        }
    }

    public static class G_Function
    {
        public static void DirPath_Delete(string path)
        {
            if (System.IO.Directory.Exists(path)) System.IO.Directory.Delete(path, true);
        }
    }

    public static class GridExtensions
    {
        /// <summary>Sets a row's height, never below minimum.</summary>
        public static void Updata_DataGridViewRowSTEP2Only(this DataGridViewRow row, int height, int minimum) => row.Height = Math.Max(height, minimum);

        /// <summary>The text of an interval column of the length-weight settings.</summary>
        public static string TX_TableSetup(this DataGridView dgv, string column) => dgv.Columns.Contains(column) ? dgv.Columns[column].HeaderText : "";

        /// <summary>The interval setting of a unit.</summary>
        public static string JG_TableSetup(this DataGridView dgv, string unit, string column) => unit + dgv.TX_TableSetup(column);

        /// <summary>The picture as Base64 image bytes, the form Base64ToBitmap and the merged-row painter read.</summary>
        public static string ToBase64(this System.Drawing.Bitmap image) => E_dgv.BitmapToBase64(image);
    }
}

namespace DataTables
{
    /// <summary>Unit weights of profiles and cables from their length formula.</summary>
    public static class Length_CalculationNew
    {
        /// <summary>
        /// The formula (its first character, the marker, dropped) evaluated and multiplied by the
        /// density, to three decimals; "" when the formula does not evaluate.
        /// </summary>
        public static string WeightCompute(string section, string formula, object density)
        {
            try
            {
                double value = Convert.ToDouble(new System.Data.DataTable().Compute(formula.Substring(1), ""));
                double d = Convert.ToString(density) == "" ? 1 : Convert.ToDouble(density);
                return Math.Round(value * d, 3).ToString();
            }
            catch (Exception)
            {
                return "";
            }
        }
    }

    /// <summary>The CAD layer a part of the given kind is drawn on.</summary>
    public class LayerInfo
    {
        public string laye;
        public int colo;
        public string line;
    }

    public static class DataTable_Factory
    {
        /// <summary>A layer named after the kind, in the default colour (7) and a continuous line.</summary>
        public static LayerInfo GetCurrentLayerInfo(string kind) => new LayerInfo { laye = kind, colo = 7, line = "Continuous" };
    }

    public static class ShouhangExtensions
    {
        /// <summary>The first row shown in the grid.</summary>
        public static int Sl_ShouhangJi(this DataGridView dgv) => Math.Max(dgv.FirstDisplayedScrollingRowIndex, 0);
    }
}
