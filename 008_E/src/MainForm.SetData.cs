/*
 * Imports each row of a DataTable into the template grid. For every source row it adds a grid row,
 * copies five named fields into it and runs a computation on it. After the import, rows whose
 * checked cell is non-empty are numbered in order. Rows whose computation threw are reported
 * together in one message, and the grid then scrolls to the last filled row. The method returns
 * early with a message box if the caption check fails, the template is null or it has fewer than
 * five columns.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using CryptoUtilities;

namespace E筋模板
{
    /// <summary>
    /// 主窗口
    /// </summary>
    public partial class MainForm : Form
    {

        #region 自定义方法
        /// <summary>
        /// 将DataTable类型的数据逐行填入模板表格
        /// </summary>
        /// <param name="dt">要导入的DataTable类型的数据源</param>
        public void SetData(DataTable dt)
        {
            //检查模板是否可用
            if (!ContainsText(GetControlCaption(codeLabel), CryptoHelper.DecodeString(1366))
                || template == null
                || GetColumnCount(template) < 5)
            {
                // Nothing is added to the grid in this case, so an unusable template leaves the
                // grid unchanged.
                ShowMessageWithButtons(CryptoHelper.DecodeString(1372), CryptoHelper.DecodeString(1402), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                return;
            }
            //保存计算失败的行号
            List<int> failedRows = new List<int>();
            // Only the first exception's message is kept; later failures add just their row to
            // failedRows.
            string ErrMess1 = "";
            DataTable dt1 = NormalizeTable(dt);
            //逐条将数据导入到模板表格
            for (int n = 0; n < GetDataCount(GetTableRows(dt1)); n++)
            {
                AddGridRow(GetGridRows(template));
                //当前所在的行
                int Row = GetRowCount(template) - 2;
                SetCellValue(GetCellByName(template, CryptoHelper.DecodeString(1414), Row), GetRowValue(GetRowAt(GetTableRows(dt1), n), CryptoHelper.DecodeString(1426)).ToString());
                SetCellValue(GetCellByName(template, CryptoHelper.DecodeString(1440), Row), GetRowValue(GetRowAt(GetTableRows(dt1), n), CryptoHelper.DecodeString(1448)).ToString());
                SetCellValue(GetCellByName(template, CryptoHelper.DecodeString(1456), Row), GetRowValue(GetRowAt(GetTableRows(dt1), n), CryptoHelper.DecodeString(1472)).ToString());
                SetCellValue(GetCellByName(template, CryptoHelper.DecodeString(1490), Row), GetRowValue(GetRowAt(GetTableRows(dt1), n), CryptoHelper.DecodeString(1504)).ToString());
                SetCellValue(GetCellByName(template, CryptoHelper.DecodeString(1518), Row), GetRowValue(GetRowAt(GetTableRows(dt1), n), CryptoHelper.DecodeString(1526)).ToString());
                try
                {
                    // A failure here does not stop the import: the row stays in the grid and is
                    // recorded for the final report.
                    ComputeGridData(template, template, Row, 30);
                }
                catch (Exception err)
                {
                    failedRows.Add(Row);
                    if (IsSameText(ErrMess1, ""))
                        ErrMess1 = (string)GetErrorMessage(err);
                }
            }
            //为有数据的行编号
            int No = 1;
            // The last grid row is excluded from numbering. Empty rows get a blank number, so
            // cells holding "a", "", "b" are numbered 1, blank, 2.
            for (int i = 0; i < GetGridRowCount(GetGridRows(template)) - 1; i++)
            {
                if (!IsDifferentText(JoinValues(GetCellValue(GetCellByName(template, CryptoHelper.DecodeString(1544), i))), ""))
                {
                    SetCellValue(GetCellByName(template, CryptoHelper.DecodeString(1560), i), "");
                }
                else
                {
                    SetCellValue(GetCellByName(template, CryptoHelper.DecodeString(1552), i), No);
                    No++;
                }
            }
            //判断是否有计算失败的行
            if (failedRows.Count > 0)
            {
                // The message starts with the first failed row's cell value. Each further failed
                // row is appended after a separator.
                string ErrMess = (string)JoinValues(GetCellValue(GetCellByName(template, CryptoHelper.DecodeString(1568), failedRows[0])));
                for (int kk = 1; kk < failedRows.Count; kk++)
                {
                    ErrMess = (string)JoinThreeValues(ErrMess, CryptoHelper.DecodeString(1576), GetCellValue(GetCellByName(template, CryptoHelper.DecodeString(1582), failedRows[kk])));
                }
                ShowMessage(JoinFourStrings(CryptoHelper.DecodeString(1590), ErrMess, CryptoHelper.DecodeString(1598), ErrMess1));
            }
            // Scrolls to the last row that was filled.
            SetFirstVisibleRow(template, GetRowCount(template) - 2);
            OpenFile(null, null);
        }
        #endregion
    }
}
