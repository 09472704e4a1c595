/*
 * Splits one grid row into several child rows inserted directly below it. SplitRowsBySize builds
 * the children from the entries GetSizeRows returns for the row's Define19 value. suochifenjie
 * makes one child per unit of the Cutt_Qty count and spreads each "lo~hi" size range evenly across
 * those children. Both keep any "*..." suffix of the count and recompute every child with
 * Length_WeightCompute and SetupRowHeight. Both then grey out the source row, zero its counts,
 * call SaveTemp and set TableSetup.bool_save.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Collections;
using Publics;
using NPOI.SS.UserModel;
using NPOI.HSSF.UserModel;
using System.Drawing;
using NPOI.Util;
using NPOI.SS.Formula.Functions;
using System.Data.SqlTypes;
using NPOI.HPSF;
using System.Runtime.CompilerServices;

namespace DataTables
{
    public partial class MingXiBiao: E_dgv
    {
        /// <summary>
        /// Returns the index of the last inserted child, so a caller stepping through rows can
        /// resume after the new block. If GetSizeRows gives nothing, it returns f unchanged and
        /// shows a warning only in the default "逐行" mode.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private int SplitRowsBySize(DataGridView e, int f, string g = "逐行") 
        {
			string[] array = e.Rows[f].Cells["Define19"].Value.ToString().Split(new char[]			
			{
				'*'	
			});
			// Only the text before the first '*' is the count. The text after it is kept in g2 and
			// appended to every child's Define19, so "3*2" gives num 3 and g2 "*2".
			int num = Convert.ToInt32(array[0]);
			string g2 = "";
			if (array.Length > 1)
			{
				g2 = "*" + array[1];
			}
			string s = gjjb(Convert.ToString(e.Rows[f].Cells["SizeList"].Value));
			// The last argument is true only when gjjb returns "1" for the SizeList text.
			ArrayList list = this.GetSizeRows(e.Rows[f].Cells["Define19"].Value, num, s == "1");
			if (list.Count <= 0)
			{
				if (g == "逐行")
				{
					MessageBox.Show("Line " + (f + 1) + " Matters Size List maybe has format errors!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				}
				return f;
			}
			E_dgv.bool_up = false;
			e.Rows.Insert(f + 1, list.Count);
			// Part_Name is copied only to the first child. Pid reaches every child only in the
			// grid named dgv1.
			e.Rows[f + 1].Cells["Pid"].Value = e.Rows[f].Cells["Pid"].Value;
			e.Rows[f + 1].Cells["Part_Name"].Value = e.Rows[f].Cells["Part_Name"].Value;
			for (int k = 0; k < list.Count; k++)
			{
				int rowIndex = f + 1 + k;
				if (e.Name == "dgv1")
				{
					e.Rows[rowIndex].Cells["Pid"].Value = e.Rows[f].Cells["Pid"].Value;
				}
				e.Rows[rowIndex].Cells["JG_Weight_g"].Value = e.Rows[f].Cells["JG_Weight_g"].Value;
				// In each entry, element 1 becomes the child's Part_type and element 2 its
				// Define19 count, with the suffix appended.
				object[] item = (object[])list[k];
				e.Rows[rowIndex].Cells["Remark1"].Value = "Split";
				e.Rows[rowIndex].Cells["Part_type"].Value = item[1];
				e.Rows[rowIndex].Cells["Define19"].Value = item[2] + g2;
				this.Length_WeightCompute(e, rowIndex, 0);
				this.SetupRowHeight(rowIndex, rowIndex);
			}
			e.Rows[f].Cells["Stock_Counts"].Value = 0;
			e.Rows[f].Cells["Pack_Counts"].Value = 0;
			e.Rows[f].Cells["Cut_Counts"].Value = 0;
			e.Rows[f].Cells["Qty_g"].Value = "";
			e.Rows[f].DefaultCellStyle.BackColor = Color.LightGray;
			this.shezhihanggeshi(e, f, "拆分", null, "");
			f += list.Count;
			this.SaveTemp();
			TableSetup.bool_save = true;
			return f;
        }

        /// <summary>
        /// Makes one child row per unit of Cutt_Qty. It does nothing unless the row has a name, a
        /// select value containing '*' and a Cutt_Qty other than "0".
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void suochifenjie(DataGridView dgv, int row)
        {
			if (row < 0
				|| Convert.ToString(dgv.Rows[row].Cells["Part_Name"].Value) == ""
				|| dgv.Rows[row].Cells["select"].Value == null
				|| !dgv.Rows[row].Cells["select"].Value.ToString().Contains("*")
				|| Convert.ToString(dgv.Rows[row].Cells["Cutt_Qty"].Value) == "0")
			{
				MessageBox.Show("Nothing to split", "Tips", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				return;
			}
			string[] array = dgv.Rows[row].Cells["Cutt_Qty"].Value.ToString().Split(new char[]
			{
				'*'
			});
			int num = Convert.ToInt32(array[0]);
			string text = "";
			if (array.Length > 1)
			{
				text = "*" + array[1];
			}
			string[] array2 = this.GetSizeRanges(dgv.Rows[row].Cells["SizeList"].Value);
			float[] array4 = new float[array2.Length];
			int[] array3 = new int[array2.Length];
			for (int i = 0; i < array2.Length; i++)
			{
				if (array2[i].Contains("~"))
				{
					string[] array5 = array2[i].Split(new char[]
					{
						'~'
					});
					// The step spreads lo..hi over num children, so "10~20" with num 3 gives a
					// step of 5 and values 10, 15 and 20. Max keeps num 1 from dividing by zero,
					// and that single child gets lo.
					array4[i] = (Convert.ToSingle(array5[1]) - Convert.ToSingle(array5[0])) / (float)Math.Max(num - 1, 1);
					array3[i] = Convert.ToInt32(array5[0]);
				}
			}
			E_dgv.bool_up = false;
			dgv.Rows.Insert(row + 1, num);
			dgv.Rows[row + 1].Cells["Pid"].Value = dgv.Rows[row].Cells["Pid"].Value;
			string s = Convert.ToString(dgv.Rows[row].Cells["Remark1"].Value);
			// The marker is removed from the remark, and what remains becomes the Qty_g text after
			// each child's 1-based number.
			string range = Regex.Match(s, "Sorting By Size Range1").Value;
			if (range != "")
			{
				s = s.Replace(range, "");
			}
			int rowIndex = row + 1;
			for (int i = 0; i < num; i++)
			{
				for (int j = 0; j < array2.Length; j++)
				{
					if (array4[j] != 0f)
					{
						// array3 and array4 keep the starting values, so overwriting array2 on
						// each pass does not accumulate. Entries without '~' keep their text, and
						// Math.Round uses round-half-to-even.
						array2[j] = Convert.ToString(Math.Round(array3[j] + array4[j] * i));
					}
				}
				rowIndex = row + 1 + i;
				dgv.Rows[rowIndex].Cells["JG_Weight_g"].Value = dgv.Rows[row].Cells["JG_Weight_g"].Value;
				dgv.Rows[rowIndex].Cells["Part_Name"].Value = dgv.Rows[row].Cells["Part_Name"].Value;
				dgv.Rows[rowIndex].Cells["Part_type"].Value = dgv.Rows[row].Cells["Part_type"].Value + string.Join("~", array2);
				// Every child gets a count of one plus the parent's suffix.
				dgv.Rows[rowIndex].Cells["Cutt_Qty"].Value = "1" + text;
				dgv.Rows[rowIndex].Cells["Qty_g"].Value = string.Format("{0}*{1}", i + 1, s);
				this.Length_WeightCompute(dgv, rowIndex, 0);
				this.SetupRowHeight(rowIndex, rowIndex);
			}
			dgv.Rows[row].DefaultCellStyle.BackColor = Color.LightGray;
			this.shezhihanggeshi(this, row, "拆分", null, "");
			dgv.Rows[row].Cells["Stock_Counts"].Value = 0;
			dgv.Rows[row].Cells["Pack_Counts"].Value = 0;
			dgv.Rows[row].Cells["Cut_Counts"].Value = 0;
			this.SaveTemp();
			TableSetup.bool_save = true;
        }
    }
}
