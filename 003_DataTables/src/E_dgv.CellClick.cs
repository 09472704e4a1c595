using System.Windows;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace DataTables
{
	public partial class E_dgv : DataGridView
	{
		//根据数据库的类型，在datagridview进行右键菜单操作
		[MethodImplAttribute(MethodImplOptions.NoInlining)]
		private void dataGridView1_CellMouseClick(object sender, DataGridViewCellMouseEventArgs e)
		{
			string cz;
			int i;
			string[] ary;
			string lb;
			string dz;
			string str;
			string name;
			ToolStripMenuItem Item;
			string[] ary1;
			string[] arr;
			int k;

			HideControl(comboBox1);
			// curRow and curCol are stored before any early return, so they hold the last clicked
			// cell even when no menu appears.
			curRow = GetMouseRowIndex(e);
			curCol = GetMouseColumnIndex(e);
			// For this goujian value the grid ignores every click, including the header toggle and
			// the menu.
			if (StringEquals(goujian, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7294)))
			{
				return;
			}
			// A click where both indices are -1 does nothing.
			if (curRow == -1 && curCol == -1)
			{
				return;
			}
			// A header click (curRow is -1) on one particular column toggles the whole column.
			// This runs before the right-button check, so any mouse button triggers it.
			if (curRow == -1 && StringEquals(GetHeaderText(GetColumnAt(GetColumns(this), curCol)), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7308)))
			{
				// The new value is chosen from row 0 alone, so every row ends up with the same
				// value rather than each cell being inverted on its own.
				if (!StringEquals(ConcatToString(GetCellValue(GetCell(this, curCol, 0))), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7336)))
				{
					cz = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7322);
				}
				else
				{
					cz = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7350);
				}
				// The loop stops at the row count minus one, so the last row is never written.
				for (i = 0; i < GetRowCount(this) - 1; i++)
				{
					SetCellValue(GetCell(this, curCol, i), cz);
				}
				return;
			}
			// Only right clicks on a row index of 0 or more go on. Past here, a curCol of -1 means
			// a row header.
			if (GetMouseButton(e) != MouseButtons.Right || GetMouseRowIndex(e) < 0)
			{
				return;
			}

			// Clearing first keeps items from piling up across clicks. A return after this point
			// leaves the menu empty.
			ClearToolStripItems(GetToolStripItems(contextMenuStrip1));
			// If ary is still null at the end, no menu is shown.
			ary = null;
			// Two columns get their own menus, and they are tested before the general cell menu,
			// so they take priority over it.
			if (curRow > -1 && curCol > -1 && StringEquals(GetHeaderText(GetColumnAt(GetColumns(this), curCol)), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7362)))
			{
				arr = new string[]{
					nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7376),
					nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7388)};
				ary = arr;
			}
			else if (curRow > -1 && curCol > -1 && StringEquals(GetHeaderText(GetColumnAt(GetColumns(this), curCol)), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7402)))
			{
				// For goujian values other than the three tested here, ary stays null and no menu
				// opens.
				if (StringEquals(goujian, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7416)))
				{
					arr = new string[]{
						nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7422),
						nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7430),
						nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7438),
						nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7448),
						nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7456),
						nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7464),
						nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7480),
						nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7496),
						nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7512)};
					ary = arr;
				}
				else if (StringEquals(goujian, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7528)))
				{
					arr = new string[]{
						nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7534),
						nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7542),
						nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7550),
						nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7558),
						nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7568),
						nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7578),
						nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7588),
						nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7598),
						nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7608)};
					ary = arr;
				}
				else if (StringEquals(goujian, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7618)))
				{
					arr = new string[]{
						nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7626),
						nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7634)};
					ary = arr;
				}
			}
			else if (curCol != -1)
			{
				if (curRow < GetRowCount(this))
				{
					// When editing is locked, this project type gets only two entries for any
					// cell.
					if (StringEquals(goujian, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7932)) && TableSetup.bool_lock)
					{
						arr = new string[]{
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7942),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7954)};
						ary = arr;
					}
					else if (!StringEquals(goujian, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7966)) && !StringEquals(goujian, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7976)))
					{
						// The last entry is "" unless goujian also matches one more value.
						arr = new string[]{
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8124),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8132),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8140),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8148),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8160),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8176),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8192),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8204),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8216),
							StringEquals(goujian, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8228)) ? nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8242) : ""};
						ary = arr;
					}
					else
					{
						arr = new string[]{
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7986),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7994),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8002),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8010),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8022),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8038),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8054),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8066),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8078),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8090),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8100),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8112)};
						ary = arr;
					}
				}
			}
			else
			{
				// A locked row header on this project type gets a single entry.
				if (StringEquals(goujian, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7642)) && TableSetup.bool_lock)
				{
					arr = new string[]{
						nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7652)};
					ary = arr;
				}
				else
				{
					lb = "";
					dz = "";
					name = "";
					if (StringEquals(goujian, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7660)))
					{
						lb = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7670);
						dz = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7684);
						name = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7696);
					}
					else if (StringEquals(goujian, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7710)))
					{
						lb = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7718);
						name = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7732);
					}

					// The null test must stay first, because && stops before GetArrayListCount
					// is reached with a null copyRow. A non-empty copyRow gives the longer list.
					if (TableSetup.copyRow != null && GetArrayListCount(TableSetup.copyRow) != 0)
					{
						arr = new string[]{
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7828),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7836),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7844),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7852),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7860),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7874),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7882),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7894),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7906),
							lb,
							dz,
							name,
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7918)};
						ary = arr;
					}
					else
					{
						arr = new string[]{
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7746),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7754),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7762),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7770),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7778),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7790),
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7802),
							lb,
							dz,
							name,
							nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(7814)};
						ary = arr;
					}
				}
			}

			ary1 = ary;
			if (ary1 == null)
			{
				return;
			}
			for (k = 0; k < ary1.Length; k++)
			{
				str = ary1[k];
				// Entries for which GetStringLength gives 1 or less make no item. lb, dz and
				// name stay "" when goujian matches neither value above, and dz is set only in the
				// first case.
				if (GetStringLength(str) <= 1)
				{
					continue;
				}
				Item = new ToolStripMenuItem();
				// Entries matching none of these values get text and no image.
				if (StringEquals(str, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8256)))
				{
					SetItemImage(Item, GetCopyImage());
				}
				else if (StringEquals(str, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8264)))
				{
					SetItemImage(Item, GetCutImage());
				}
				else if (StringEquals(str, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8272)))
				{
					SetItemImage(Item, GetPasteImage());
				}
				else if (StringEquals(str, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8280)))
				{
					// This value and the next one get the same image.
					SetItemImage(Item, GetDeleteImage());
				}
				else if (StringEquals(str, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8294)))
				{
					SetItemImage(Item, GetDeleteImage());
				}
				else if (StringEquals(str, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8310)))
				{
					SetItemImage(Item, GetMenuImage1());
				}
				else if (StringEquals(str, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8326)))
				{
					SetItemImage(Item, GetMenuImage2());
				}
				else if (StringEquals(str, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8338)))
				{
					SetItemImage(Item, GetMenuImage3());
				}
				else if (StringEquals(str, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8346)))
				{
					SetItemImage(Item, GetMenuImage4());
				}
				else if (StringEquals(str, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8360)))
				{
					SetItemImage(Item, GetMenuImage5());
				}
				else if (StringEquals(str, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8374)))
				{
					SetItemImage(Item, GetStatisticsImage());
				}
				else if (StringEquals(str, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(8386)))
				{
					SetItemImage(Item, GetStatisticsImage());
				}
				// The entry string becomes the item text.
				SetItemText(Item, str);
				AddToolStripItem(GetToolStripItems(contextMenuStrip1), Item);
			}
			ShowDropDown(contextMenuStrip1, GetMousePosition().X, GetMousePosition().Y);
		}
	}
}
