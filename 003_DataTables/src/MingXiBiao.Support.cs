using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Ediagram;

namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {
        // Editing state of the cell editor: the edited row and cell corner, the offsets of the
        // shape drawing inside the cell, the last painted row and its text, the mouse position
        // for the size tip, the length format and the count of painting errors shown.
        int editCellLeft, editCellTop, editRow, diagramOffsetX, diagramOffsetY, paintedRow, mouseDownX, mouseDownY, paintErrorsShown;
        string paintedRowText = "", V7MlUxVQJF = "";
        /// <summary>Suffix of the column names of the second spec in a split row.</summary>
        string Biaoming = "";
        /// <summary>Length unit factor, joint length and metric flag of the length-weight table, and its interval columns.</summary>
        int lengthUnitFactor = 1, jointLength;
        bool metricUnits = true;
        string intervalText = "", intervalWeights = "";

        /// <summary>
        /// Gives an empty grid the columns of a detail table, as E_Table.CreateDataTable lays
        /// them out; the widths come from GlobalSetup.Lb_lk where it holds one.
        /// </summary>
        public void NewTable()
        {
            DataTable table = E_Table.CreateDataTable();
            string[] names = new string[table.Columns.Count];
            int[] widths = new int[names.Length];
            for (int i = 0; i < names.Length; i++)
            {
                names[i] = table.Columns[i].ColumnName;
                var list = Publics.GlobalSetup.Lb_lk;
                widths[i] = list != null && i < list.Length ? list[i] : 100;
            }
            NewTable(names, names, widths);
        }

        /// <summary>
        /// Shape of two end codes with their parameters: the code "c1-c2" is looked up in the
        /// shape table and its text followed by every parameter, joined by '*'. Returns
        /// {code, shape text, "", "0"} like chaxunJiantu.
        /// </summary>
        object zuheJisuan(string[] canshu1, string[] canshu2, string[] fujia, string[] kong, bool hebing, bool fanxiang)
        {
            string tuhao = canshu1[0] + "-" + canshu2[0];
            IEnumerable<string> values = canshu1.Skip(1).Concat(fujia ?? new string[0]).Concat(canshu2.Skip(1)).Concat(kong ?? new string[0]).Where(v => !string.IsNullOrEmpty(v));
            if (fanxiang) values = values.Reverse();
            DataRow[] rows = Publics.GlobalSetup.jiantu0 == null ? new DataRow[0] : Publics.GlobalSetup.jiantu0.Select("tuhao = '" + tuhao.Replace("'", "''") + "'");
            return new object[] { tuhao, (rows.Length > 0 ? rows[0]["tuxing"] : "") + string.Join("*", values), "", "0" };
        }

        /// <summary>Shape of a dragged or drawn part: its lengths with the names and marks of its pieces.</summary>
        object BuildWidthValues(float[] widths, string[] partsC, string[] partsD, float[] weights, string extraText, string extra)
        {
            return zuheJisuan(new[] { "" }.Concat(widths.Select(w => w.ToString())).ToArray(), new[] { extra }, partsC, partsD, false, false);
        }

        object BuildDragValues(int[] lengths, string[] names, string[] marks, bool drag)
        {
            return zuheJisuan(new[] { "" }.Concat(lengths.Select(w => w.ToString())).ToArray(), new[] { "" }, names, marks, false, !drag);
        }

        object BuildPartValues(int[] lengths, string[] names, string[] marks, string[] marks2, string[] marks3, bool reverse)
        {
            return zuheJisuan(new[] { "" }.Concat(lengths.Select(w => w.ToString())).ToArray(), new[] { "" }, names, marks, false, reverse);
        }

        /// <summary>A code as the current shape table names it; codes are kept as they come.</summary>
        string ConvertCode(string code) => code;

        /// <summary>Scrolls the grid so that row is the first shown.</summary>
        void ScrollToRow(DataGridView dgv, int row)
        {
            if (row >= 0 && row < dgv.RowCount) dgv.FirstDisplayedScrollingRowIndex = row;
        }

        /// <summary>The number in value, or fallback when it holds none.</summary>
        static int returnint(object value, int fallback) => int.TryParse(Convert.ToString(value), out int n) ? n : fallback;

        /// <summary>Whether a shape carries a description.</summary>
        static bool HasSpec(List_diagram diagram) => !string.IsNullOrEmpty(diagram.shuoming);

        /// <summary>Appends the rows of group to target (the first group sets its columns).</summary>
        static void MergeTable(ref DataTable target, DataTable group, string name)
        {
            if (target == null) target = group.Clone();
            foreach (DataRow row in group.Rows) target.ImportRow(row);
        }

        /// <summary>The processing-price table that TableSetup.Jgdj holds when none was set.</summary>
        static string GetDefaultJgdj() => TableSetup.SetJiaGongDanJia();

        /// <summary>The kinds of a shape's joints: its joint marks, each once.</summary>
        static string[] GetJtouFenlei(List_diagram diagram) => diagram.Jtou.Distinct().ToArray();

        /// <summary>The size list of a cell ("a~b,c") as its single sizes.</summary>
        string[] GetSizeRanges(object value) => Convert.ToString(value).Split(new[] { ',', '~', ';' }, StringSplitOptions.RemoveEmptyEntries);

        /// <summary>The sizes of a cell split into groups of count; with whole set, one group holds them all.</summary>
        ArrayList GetSizeRows(object value, int count, bool whole)
        {
            string[] sizes = GetSizeRanges(value);
            ArrayList rows = new ArrayList();
            int step = whole || count <= 0 ? Math.Max(sizes.Length, 1) : count;
            for (int i = 0; i < sizes.Length; i += step)
                rows.Add(sizes.Skip(i).Take(step).ToArray());
            return rows;
        }

        /// <summary>Adds the cut plan rows of one spec and target length to the result table.</summary>
        void CalculateRemnantWheelMaterials(DataTable plan, string spec, int target, ref DataTable result, ref DataTable total)
        {
            if (plan == null || target <= 0) return;
            foreach (DataRow p in plan.Rows)
            {
                DataRow r = result.NewRow();
                r[0] = spec;
                r[1] = target;
                for (int c = 0; c < p.ItemArray.Length && c + 2 < result.Columns.Count; c++)
                    r[c + 2] = p[c];
                result.Rows.Add(r);
            }
        }

        void 清空表格(DataGridView dgv) => dgv.Rows.Clear();

        /// <summary>Shows the cut plan and then the combined cuts in the result grid, cell by cell.</summary>
        void 显示断料结果(DataTable plan, DataTable combined, DataGridView dgv)
        {
            foreach (DataTable t in new[] { plan, combined })
                foreach (DataRow r in t.Rows)
                {
                    int n = dgv.Rows.Add();
                    for (int c = 0; c < t.Columns.Count && c < dgv.ColumnCount; c++)
                        dgv[c, n].Value = Convert.ToString(r[c]);
                }
        }

        void ExportExcel(string path, DataGridView dgv, E_Table table, string title)
        {
            new ExcelHelp().DataGridViewToExcel(path, dgv, title == "" ? table.Biaoming : title, DateTime.Now.ToShortDateString(), "", table.Biaoming);
        }

        /// <summary>The stored joint list of a shape (a serialized string array).</summary>
        static object BytesToObject(byte[] bytes)
        {
            using (MemoryStream ms = new MemoryStream(bytes))
                return new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter { Binder = new AdmittedTypesBinder(AdmittedTypesBinder.NameOf(typeof(string[]))) }.Deserialize(ms);
        }

        static byte[] ImageToBytes(Image image)
        {
            using (MemoryStream ms = new MemoryStream())
            {
                image.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
                return ms.ToArray();
            }
        }

        /// <summary>Evaluates an expression to text with the given decimals.</summary>
        object JiSuanBiaoDaShi(string expression, int start, int digits) => Eval(expression, digits);

        /// <summary>Writes the editor's text into the shape as the length it was opened on; true when it changed.</summary>
        bool TxtLt(List_diagram diagram, TextBox box, string value, int x, int y)
        {
            string old = string.Join(";", diagram.Cdu);
            if (value != "") box.Text = value;
            diagram.Add_edit_row(box, new Point(x, y), x, y, false);
            return old != string.Join(";", diagram.Cdu);
        }

        /// <summary>Shows the lengths of the shape in the editor.</summary>
        void UpdateText(List_diagram diagram, TextBox box)
        {
            if (box.Tag is int i && i < diagram.Cdu.Count) diagram.Cdu[i] = box.Text;
        }

        /// <summary>Selects only row and brings it into view.</summary>
        void SelectRows(DataGridView dgv, int row)
        {
            dgv.ClearSelection();
            dgv.Rows[row].Selected = true;
            ScrollToRow(dgv, row);
        }

        void Length_WeightTable_Setup(int unitFactor, int joint, bool metric)
        {
            lengthUnitFactor = unitFactor;
            jointLength = joint;
            metricUnits = metric;
        }

        void ListDevelopment_PerInterval(string text, string weights)
        {
            intervalText = text;
            intervalWeights = weights;
        }

        static int LJ_ShouHang(int first, int last) => Math.Max(0, Math.Min(first, last));

        /// <summary>Keeps the grid's view on the saved first row.</summary>
        void List_KeepSyn(DataGridView dgv, int first) => ScrollToRow(dgv, first);

        /// <summary>The cut length: the filled-in formula evaluated, plus the joint allowance num.</summary>
        string EvalCutLength(string formula, string bz, float num) => (TextToNum(Eval(formula)) + num).ToString();

        /// <summary>The label text of a card in the exchange form: code, content, spec and size, comma-separated.</summary>
        public string ToGLDData(string code, string content, string spec, string size) => string.Join(",", code, content, spec, size);

        /// <summary>
        /// Imports the Excel table path + ".xls": every row below the three title rows the
        /// exporter writes becomes a detail row, cell by cell.
        /// </summary>
        public void DaoRu(string path)
        {
            using (FileStream fs = File.OpenRead(path + ".xls"))
            {
                NPOI.SS.UserModel.ISheet sheet = new NPOI.HSSF.UserModel.HSSFWorkbook(fs).GetSheetAt(0);
                for (int r = 3; r <= sheet.LastRowNum; r++)
                {
                    NPOI.SS.UserModel.IRow row = sheet.GetRow(r);
                    if (row == null) continue;
                    int n = Rows.Add();
                    for (int c = 0; c < row.LastCellNum && c < ColumnCount; c++)
                        this[c, n].Value = row.GetCell(c)?.ToString();
                }
            }
            TableSetup.bool_save = true;
        }
    }
}
