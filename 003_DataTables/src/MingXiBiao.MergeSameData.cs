/*
 * Turns grid rows into DataTables, either as one table of data rows or as a list that pairs each
 * section title with a table of that section's rows. It also rewrites several columns of a merge
 * table in place, sorts it on a key built from two of its columns, and passes the sorted copy to
 * ToStatisticalTable. Which merge path runs depends on TableSetup.huizongmoshi.
 */
using System;
using System.Collections;
using System.Data;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace DataTables
{
    public partial class MingXiBiao
    {
		/// <summary>
		/// Table columns take the grid's header texts. Cells are then copied by position, so table
		/// column n always holds grid column n.
		/// </summary>
		public DataTable hzlb_DataGridViewToDataTable(DataGridView dgv)
        {
            DataTable dataTable_4 = new DataTable();
            for (int j = 0; j < dgv.ColumnCount; j++)
            {
                dataTable_4.Columns.Add(dgv.Columns[j].HeaderText);
            }
            // Stops before the grid's last row. Hidden rows are skipped, and so are rows whose
            // looked-up cell is empty or "-".
            for (int k = 0; k < dgv.RowCount - 1; k++)
            {
                bool flag = !dgv.Rows[k].Visible
                    || dgv.Rows[k].Cells[this.QhOCAPTCiEmjqyKxsqU("胐毃汇汀杗捚牙捨兩嵠", 0x5b)].Value.ToString() == ""
                    || dgv.Rows[k].Cells[this.QhOCAPTCiEmjqyKxsqU("胐毃汇汀杗捚牙捨兩嵠", 0x3e4f)].Value.ToString() == "-";
                if (flag)
                {
                    continue;
                }
                DataRow row = dataTable_4.NewRow();
                for (int n = 0; n < dataTable_4.Columns.Count; n++)
                {
                    row[n] = dgv.Rows[k].Cells[n].Value;
                }
                dataTable_4.Rows.Add(row);
            }
            return dataTable_4;
        }

        /// <summary>
        /// The result alternates title string and DataTable. A title row is visible, has an empty
        /// looked-up cell, and its title text has 2 to 30 characters. Each outer pass builds a
        /// fresh table starting from start. The first title seen becomes the current title. The
        /// next title closes the section, which is kept only if it has rows, and that row becomes
        /// the next pass's start and its title. The outer loop runs at most 100 passes.
        /// </summary>
        public ArrayList hzlb_DataGridViewToArrayList(DataGridView dgv)
        {
            ArrayList arrayList_1 = new ArrayList();
            int start = 0;
            for (int k = 0; k < 100; k++)
            {
                string text = "";
                DataTable dataTable_3 = new DataTable();
                for (int j = 0; j < dgv.ColumnCount; j++)
                {
                    dataTable_3.Columns.Add(dgv.Columns[j].HeaderText);
                }
                for (int i = start; i < dgv.RowCount - 1; i++)
                {
                    string title = dgv.Rows[i].Cells[this.QhOCAPTCiEmjqyKxsqU("胐毃汇汀杗捚牙捨兩嵠", 0x2019)].Value.ToString();
                    bool isTitle = dgv.Rows[i].Visible
                        && dgv.Rows[i].Cells[this.QhOCAPTCiEmjqyKxsqU("胐毃汇汀杗捚牙捨兩嵠", 0x3c08)].Value.ToString() == ""
                        && title.Length > 1
                        && title.Length < 31;
                    if (isTitle)
                    {
                        if (text != "")
                        {
                            if (dataTable_3.Rows.Count > 0)
                            {
                                arrayList_1.Add(text);
                                arrayList_1.Add(dataTable_3);
                            }
                            start = i;
                            break;
                        }
                        text = title;
                    }
                    else
                    {
                        bool flag = dgv.Rows[i].Visible
                            && dgv.Rows[i].Cells[this.QhOCAPTCiEmjqyKxsqU("胐毃汇汀杗捚牙捨兩嵠", 0x6264)].Value.ToString() != ""
                            && dgv.Rows[i].Cells[this.QhOCAPTCiEmjqyKxsqU("胐毃汇汀杗捚牙捨兩嵠", 0x63d3)].Value.ToString() != "-";
                        if (flag)
                        {
                            DataRow row = dataTable_3.NewRow();
                            for (int n = 0; n < dataTable_3.Columns.Count; n++)
                            {
                                row[n] = dgv.Rows[i].Cells[n].Value;
                            }
                            dataTable_3.Rows.Add(row);
                        }
                    }
                    // The last scanned row always closes the final section, even an empty one. For
                    // example, with RowCount 5, rows 0 to 3 are scanned and the method returns at
                    // i = 3.
                    if (i == dgv.RowCount - 2)
                    {
                        arrayList_1.Add(text);
                        arrayList_1.Add(dataTable_3);
                        return arrayList_1;
                    }
                }
            }
            return arrayList_1;
        }

		public void MergeSameData(DataTable dt, DataGridView dgv2, string zaihuizong = "")
        {
			if (TableSetup.huizongmoshi != "ARROW")
            { 
				ToStatisticalTable(PrepareMergeTable(dt, zaihuizong), dgv2, zaihuizong); 
			}
            else
            {
				MergeSameData_Beam(dt, dgv2);
			}
		}

		/// <summary>
		/// Each row gets a sort key made of one column plus the default-encoding decoding of a byte
		/// array column. When a row's key column lacks "-", another column gets a prefix plus its
		/// 1-based position, so index 0 gets suffix 1.
		/// </summary>
		private DataTable PrepareMergeTable(DataTable dt2, string zaihuizong = "")
		{
			for (int i = 0; i < dt2.Rows.Count; i++)
			{
				// A failing row only shows a message and the loop moves on. Steps done before the
				// failure stay applied.
				try
				{
					dt2.Rows[i]["胱捄捫捎"] = string.Concat(dt2.Rows[i]["菀汚落组漖菀捷挫市州漌莽"], Encoding.Default.GetString((byte[])dt2.Rows[i]["洒挫镚萘市泸莽"]));
					if (!dt2.Rows[i]["镚莽灭捞萘阀"].ToString().Contains("-"))
					{
						dt2.Rows[i]["捣市莫闰绵莩漌莽"] = string.Concat(dt2.Rows[i]["捎菘灭菀菘贯菀挫"], i + 1);
					}
					string text = dt2.Rows[i]["梭大泸汦茐镚贯菀挫"].ToString();
					if (text.Contains("-") && dt2.Rows[i]["捣市洛薖菀莩钷菀萘"].ToString().Contains("表格"))
					{
						dt2.Rows[i]["捣市洛薖菀莩钷菀萘"] = text;
					}
					if (zaihuizong == "")
					{
						dt2.Rows[i]["镚莽灭捞萘阀"] = "";
					}
					dt2.Rows[i]["梭大泸汦茐镚贯菀挫"] = "";
				}
				catch (Exception ex)
				{
					MessageBox.Show((i + 1).ToString() + "行的数据源中存在未识别的错误项，第一行下标为0，已被忽略：" + ex.Message, "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				}
			}
			// ToTable returns a new table in key order. dt2 keeps its original row order, though
			// its values are already changed.
			dt2.DefaultView.Sort = "胱捄捫捎";
			return dt2.DefaultView.ToTable();
		}
	}
}
