/*
 * Fills a DataGridView with one row per entry of a list, choosing each row's handling by the
 * entry's runtime type: a Bitmap, a string, a nested ArrayList or a string array. Rows are either
 * overwritten consecutively from curRow or newly appended, and only the first one gets the picture
 * in tu. Nested lists are turned into a value/code pair by one of several builders, while string
 * arrays are looked up in Publics.GlobalSetup.jiantu0 by their code. Every filled row except
 * headings and failed parses then goes through sheetData, and the grid finally scrolls to the
 * first row.
 */
using Earth;
using Ediagram;
using NPOI.HSSF.Util;
using NPOI.SS.UserModel;
using Publics;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace DataTables
{
	public partial class MingXiBiao : E_dgv
	{
		[MethodImpl(MethodImplOptions.NoInlining)]
		public void ArrayListToDetailTable(DataGridView dgv_gjb, IList arrL, Object tu, int curRow = -1)
		{
			int hh = 0;
			int firstRow = 0;
			// The shared static flag is cleared before any row is written.
			E_dgv.bool_up = false;
			for (int i = 0; i < arrL.Count; i++)
			{
				if (curRow != -1)
				{
					// No rows are added on this path, so the caller must already have them; for
					// example, curRow 5 and i 2 write row 7.
					hh = curRow + i;
				}
				else
				{
					dgv_gjb.Rows.Add();
					// The index is two below the count after adding, so the row before the last
					// one receives this item.
					hh = dgv_gjb.Rows.Count - 2;
				}
				if (i == 0)
				{
					firstRow = hh;
					// Only the first item's row gets the picture.
					if (tu != null) dgv_gjb["colPicture", hh].Value = tu;
				}
				String[] table_x = null;
				Object[] objarr = null;
				if (arrL[i] is Bitmap)	//如果是图片
				{
					insertPic(dgv_gjb, hh, (Bitmap)arrL[i]);
				}
				else if (arrL[i] is String)
				{
					dgv_gjb["colText", hh].Value = (String)arrL[i];
				}
				else if (arrL[i] is ArrayList)
				{
					ArrayList arrL_2 = (ArrayList)arrL[i];
					// The first element holds the descriptor strings, and its entry 1 selects the
					// mode.
					table_x = (String[])arrL_2[0];	//正文
					objarr = null;
					String qmm = table_x[1] ?? "";
					if (qmm == "drag" || qmm == "undrag")
					{
						int[] table_xpb = (int[])arrL_2[1];
						String[] table_wkw = (String[])arrL_2[2];
						String[] table_kj = (String[])arrL_2[3];
						objarr = (Object[])BuildDragValues(table_xpb, table_wkw, table_kj, qmm == "drag");
					}
					else if (qmm == "part")
					{
						int[] table_xpb = (int[])arrL_2[1];
						String[] table_wkw = (String[])arrL_2[2];
						String[] table_kj = (String[])arrL_2[3];
						// The same string array is passed in all three trailing string positions.
						objarr = (Object[])BuildPartValues(table_xpb, table_wkw, table_kj, table_kj, table_kj, false);
					}
					else
					{
						String[] lens;
						String[] rows;
						String[] vals;
						// Lengths, rows and values may arrive as int, int and long arrays, which
						// are turned into strings so that both forms share the code below.
						if (arrL_2[1] is int[])
						{
							int[] intLens = (int[])arrL_2[1];
							lens = new String[intLens.Length];
							for (int j = 0; j < intLens.Length; j++)
							{
								lens[j] = Convert.ToString(intLens[j]);
							}
							int[] intRows = (int[])arrL_2[2];
							rows = new String[intRows.Length];
							for (int j = 0; j < intRows.Length; j++)
							{
								rows[j] = Convert.ToString(intRows[j]);
							}
							long[] longVals = (long[])arrL_2[3];
							vals = new String[longVals.Length];
							for (int j = 0; j < longVals.Length; j++)
							{
								vals[j] = Convert.ToString(longVals[j]);
							}
						}
						else
						{
							lens = (String[])arrL_2[1];
							rows = (String[])arrL_2[2];
							vals = (String[])arrL_2[3];
						}
						bool bool_jt = false;
						int a = TextToInt(lens[0]);
						int b = TextToInt(rows[0]);
						// The settings lookup applies only to a single value whose first length
						// and row numbers are both under 20 and whose flags lack "noText".
						if (vals.Length == 1 && a < 20 && b < 20 && !table_x[3].Contains("noText"))
						{
							String txtter = a.ToString(V7MlUxVQJF) + b.ToString(ri);
							String kkj = "";
							if (lens[0] != "noLen")
							{
								// Index 0 is consumed as the count and marker, so joining starts
								// at 1; for example, lens {"2","10","20"}, vals {"5"} and rows
								// {"noRows"} give "10lenSep20lenSep5".
								for (int j = 1; j < lens.Length; j++)
								{
									kkj = kkj + lens[j] + "lenSep";
								}
							}
							kkj = kkj + vals[0];
							if (rows[0] != "noRows")
							{
								for (int j = 1; j < rows.Length; j++)
								{
									kkj = kkj + "rowSep" + rows[j];
								}
							}
							String[] extras = (String[])arrL_2[4];
							if (extras != null && extras.Length > 0)
							{
								kkj = kkj + "extSep" + String.Join("extJoin", extras);
							}
							objarr = ReturnSetting(txtter, kkj);
							// A non-empty third element means a setting matched; otherwise the
							// value is computed below.
							if ((String)objarr[2] != "") bool_jt = true;
						}
						if (!bool_jt)
						{
							String[] cells = new String[vals.Length];
							for (int j = 0; j < vals.Length; j++)
							{
								// Null values become empty strings before computing.
								cells[j] = vals[j] ?? "";
							}
							String[] table_kj = (String[])arrL_2[4];
							if (Publics.GlobalSetup.ygdbwg && table_x[3].Contains("single") && lens.Length < 3 && rows.Length < 3 && vals.Length == 1)
							{
								objarr = chaxunJiantu(lens, rows, cells[0]);
							}
							else
							{
								objarr = (Object[])zuheJisuan(lens, rows, cells, table_kj, TableSetup.Hbxtfd, false);
							}
						}
					}
					dgv_gjb["colValue", hh].Value = objarr[0];
					dgv_gjb["colCode", hh].Value = objarr[1];
					// Descriptor entries 0 and 3 to 5 are read, so the array needs at least six
					// entries.
					sheetData(dgv_gjb, hh, table_x[0], table_x[3], table_x[4], table_x[5]);
				}
				else
				{
					table_x = (String[])arrL[i];
					// An empty code marks a heading row: only the name is written and sheetData
					// is skipped.
					if (table_x[1] == "")
					{
						dgv_gjb["colName", hh].Value = table_x[0];
						continue;
					}
					if (table_x[3].Contains("convert") && Publics.GlobalSetup.ygdbwg)
					{
						table_x[1] = ConvertCode(table_x[1]);
					}
					// The head is the first character of the five-character codes tested inside.
					if (table_x[1].Substring(0, 1) == "c" && table_x[1].Length == 5)
					{
						if (table_x[1] == "codeA" && table_x[2].Contains("markA"))
						{
							table_x[1] = "codeA2";
						}
						else if (table_x[1] == "codeB" && table_x[2].Contains("markB"))
						{
							// A marker such as "a;b;c" splits into three parts and qualifies.
							if (table_x[2].Split(new char[] { ';' }).Length > 2) table_x[1] = "codeB2";
						}
						else if (table_x[1] != "codeC" && table_x[1] != "codeD" && table_x[1] != "codeE")
						{
							// Dropping the leading "c" leaves four characters, which selects the
							// short filter below.
							table_x[1] = table_x[1].Substring(1);
						}
					}
					String filter = "filterStart" + table_x[1] + "filterEnd";
					if (table_x[1].Length == 4)
					{
						filter = "shortFilterStart" + table_x[1] + "shortFilterEnd";
					}
					DataRow[] sketchRows = Publics.GlobalSetup.jiantu0.Select(filter);
					if (sketchRows.Length >= 1)
					{
						dgv_gjb["colSketch", hh].Value = sketchRows[0]["sketchField"];
						String cn = Regex.Match(table_x[2], "sizePattern").Value;
						if (cn.Length > 1)
						{
							// For a match such as "X12", the text keeps "X" and "12" is prefixed
							// into entry 5.
							table_x[2] = table_x[2].Replace(cn, cn.Substring(0, 1));
							table_x[5] = "sizeStart" + cn.Substring(1) + "sizeEnd" + table_x[5];
						}
						dgv_gjb["colSketchText", hh].Value = sketchRows[0]["sketchTextField"] + table_x[2];
					}
					else
					{
						try
						{
							objarr = fenjieCanshu(table_x[1], table_x[2], table_x[3]);
							dgv_gjb["colCodeValue", hh].Value = objarr[0];
							dgv_gjb["colCodeText", hh].Value = objarr[1];
						}
						catch
						{
							// When parsing throws, the raw code is shown and sheetData is skipped
							// for this row.
							dgv_gjb["txt", hh].Value = table_x[1];
							continue;
						}
					}
					sheetData(dgv_gjb, hh, table_x[0], table_x[3], table_x[4], table_x[5]);
				}
			}
			if (Convert.ToString(dgv_gjb["colFirst", firstRow].Value) == "" && Convert.ToString(dgv_gjb["colSecond", firstRow].Value) != "")
			{
				// If the first row has no colFirst value but does have colSecond, the scroll
				// target moves one row down.
				firstRow++;
			}
			ScrollToRow(dgv_gjb, firstRow);
		}
	}
}
