/*
 * Runs the main form's menu commands on the shared template grid: exporting it to a spreadsheet
 * file, appending a totals row, showing a help message, printing it, and opening the setup and
 * capture dialogs. Export and print build file names and titles from setup.Open_path or from
 * on-screen captions. Every column key and fixed text comes from CryptoHelper.DecodeString
 * lookups.
 */
using System;
using System.Windows.Forms;

using CryptoUtilities;
using DataTables;

namespace E筋模板
{
    public partial class MainForm : Form
    {
        #region 导出
        void ExportExcel(object sender, EventArgs e)
        {
            // The table, headers and widths are all read from the same grid in column order, so
            // index i in each array refers to the same column.
            System.Data.DataTable dt = (System.Data.DataTable)ConvertGridToTable(template, template, "");
            string[] headers = new string[GetColumnCount(template)];
            int[] widths = new int[GetColumnCount(template)];
            for (int i = 0; i < GetColumnCount(template); ++i)
            {
                headers[i] = (string)GetColumnHeaderText(GetGridColumnAt(GetGridColumns(template), i));
                widths[i] = GetColumnWidth(GetGridColumnAt(GetGridColumns(template), i));
            }

            DataTables.ExcelHelp excel = new DataTables.ExcelHelp();
            // When the first separator is missing, first is -1, so prefix is the whole path and
            // middle starts at index 0.
            int first = IndexOfText(setup.Open_path, CryptoHelper.DecodeString(2606));
            int last = LastIndexOfText(setup.Open_path, CryptoHelper.DecodeString(2612));
            string prefix = (string)(first < 0 ? setup.Open_path : SubstringRange(setup.Open_path, 0, first));
            string middle = (string)SubstringFrom(setup.Open_path, first + 1);
            string excelName = (string)SubstringFrom(setup.Open_path, last + 1);

            string temp_path = (string)JoinTwoStrings(GetStartupFolder(), CryptoHelper.DecodeString(2618));
            // The output folder under the startup folder is created first so that the file write
            // has a directory to go into.
            if (!FolderExists(temp_path))
            {
                CreateFolder(temp_path);
            }

            string[] names2 = new string[5];
            names2[0] = temp_path;
            names2[1] = excelName;
            names2[2] = CryptoHelper.DecodeString(2640);
            names2[3] = GetNow().ToString(CryptoHelper.DecodeString(2646));
            names2[4] = CryptoHelper.DecodeString(2676);
            // The file path is the folder, excelName, a fixed text, the current time in a fixed
            // format, and a fixed ending, joined in that order.
            string xlsPath = (string)ConcatAll(names2);

            WriteExcel(excel, xlsPath, null, dt, headers, widths, 30,
                JoinTwoStrings(excelName, CryptoHelper.DecodeString(2688)),
                prefix,
                ReplaceText(middle, CryptoHelper.DecodeString(2706), CryptoHelper.DecodeString(2712)),
                excelName,
                setup.Hxdy);
        }
        #endregion

        #region 初始计算

        void ProcessRows(object sender, EventArgs e)
        {
            float sum1 = 0.0f;
            float sum2 = 0.0f;

            // With fewer than three rows nothing is totalled or added.
            if (GetRowCount(template) < 3)
            {
                return;
            }

            // The loop stops before index iEnd, and the totals are later written at that index.
            // For example, with 5 rows, rows 0 to 3 are summed and row 4 gets the totals.
            int iEnd = GetRowCount(template) - 1;
            for (int i = 0; i < iEnd; ++i)
            {
                // A row whose first checked cell is empty is skipped. Otherwise each sum takes the
                // parsed number only when its own condition cell is non-empty.
                if (!IsDifferentText(JoinValues(GetCellValue(GetCellByName(template, CryptoHelper.DecodeString(2718), i))), ""))
                    continue;
                if (IsDifferentText(JoinValues(GetCellValue(GetCellByName(template, CryptoHelper.DecodeString(2726), i))), ""))
                    sum1 += ParseNumber(template, JoinValues(GetCellValue(GetCellByName(template, CryptoHelper.DecodeString(2736), i))), 3);
                if (IsDifferentText(JoinValues(GetCellValue(GetCellByName(template, CryptoHelper.DecodeString(2746), i))), ""))
                    sum2 += ParseNumber(template, JoinValues(GetCellValue(GetCellByName(template, CryptoHelper.DecodeString(2754), i))), 3);
            }

            // A row is added before the totals are written into row iEnd.
            AddGridRow(GetGridRows(template));
            SetCellValue(GetCellByName(template, CryptoHelper.DecodeString(2762), iEnd), CryptoHelper.DecodeString(2774));
            // 总和
            SetCellValue(GetCellByName(template, CryptoHelper.DecodeString(2786), iEnd), RoundValue(sum1, 3));
            SetCellValue(GetCellByName(template, CryptoHelper.DecodeString(2796), iEnd), RoundValue(sum2, 3));
            SetFirstVisibleRow(template, iEnd);
        }
        #endregion

        #region 关于
        void ShowHelp(object sender, EventArgs e)
        {

              ShowMessage(CryptoHelper.DecodeString(2804));
        }
        #endregion

        #region 打印
        void PrintTemplate(object sender, EventArgs e)
        {
            // The printer is set up before the row-count check, so with fewer than two rows it is
            // built but never used.
            Print_MoBan printer = new Print_MoBan();
            printer.m_setup = setup;
            printer.goujian = CryptoHelper.DecodeString(2832);
            printer.names = names;
            printer.H_text = headerTexts;

            if (GetRowCount(template) < 2)
            {
                return;
            }

            // parts[1] is read with no length check, so the caption needs at least one '》'. For
            // "A》B》C", parts[0] is "A" and suffix is "B", a fixed text, then "C". For "A》B",
            // suffix is just "B".
            string[] parts = (string[])SplitText(GetControlCaption(codeLabel), new char[] { '》' });
            string suffix = (string)JoinTwoStrings(parts[1], parts.Length > 2 ? JoinTwoStrings(CryptoHelper.DecodeString(2840), parts[2]) : "");

            string[] title = new string[5];
            title[0] = (string)GetControlCaption(nameTextBox);
            title[1] = CryptoHelper.DecodeString(2846);
            title[2] = parts[0];
            title[3] = CryptoHelper.DecodeString(2852);
            title[4] = suffix;
            RunPrint(printer, template, ConcatAll(title), null, null, "");
        }
        #endregion

        #region 设置
        void OpenSetup(object sender, EventArgs e)
        {
            // ResultGrid and moban both receive the same template grid.
            SetupForm dlg = new SetupForm();
            dlg.ResultGrid = template;
            dlg.m_setup = setup;
            dlg.moban = template;
            DisplayWindow(dlg);
        }

        void OpenCaptureDemo(object sender, EventArgs e)
        {
            // The capture dialog gets the template grid as dgv and a fixed decoded text as xm.
            CaptureImageToolDemo.FormCSharpWinDemo dlg = new CaptureImageToolDemo.FormCSharpWinDemo();
            dlg.dgv = template;
            dlg.xm = CryptoHelper.DecodeString(2858);
            DisplayWindow(dlg);
        }
        #endregion
    }
}
