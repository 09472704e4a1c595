/*
 * Handles the table setup form's controls: confirming reads JSON rows into TableSetup and may
 * apply them to the table, saving writes the tongYongBiao1 grid to a file, and the width checkbox
 * sets TableSetup.Xswlsj.
 */
using Earth;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Web.Script.Serialization;
using System.Windows.Forms;

namespace DataTables
{
	public partial class TableSetupForm : Form
	{
		private void ConfirmButton_Click(object e, EventArgs f)
		{
			// Without formReady the form just closes, and nothing is read or applied.
			if (!this.formReady)
			{
				this.Close();
				return;
			}
			TableSetup.ReadLlzl(Publics.EssInfo.dqszPath + TableSetup.Llzl);
			List<string[]> list = this.JsonO.Deserialize<List<string[]>>(TableSetup.Llzl);
			TableSetup.gangjinzhongliang(list);
			// Lb_hg values under 30 are raised to 45: for example, 20 becomes 45, while 30 stays
			// 30.
			if (TableSetup.Lb_hg < 30)
			{
				TableSetup.Lb_hg = 45;
			}
			this.ApplyColumnOrder(null, null);
			// ApplyToTable runs only when the 今可交 header differs from Lb_cddw.
			bool flag = this.dgv1.Columns["今可交"].HeaderText == TableSetup.Lb_cddw;
			if (!flag)
			{
				this.ApplyToTable();
			}
			this.Close();
		}

		private void SaveButton_Click(object e, EventArgs f)
		{
			List<string> list = new List<string>();
			int num = this.tongYongBiao1.ColumnCount;
			string[] array = new string[num];
			// The grid's last row is left out of the file.
			for (int num2 = 0; num2 < this.tongYongBiao1.RowCount - 1; num2++)
			{
				array = new string[num];
				for (int i = 0; i < num; i++)
				{
					array[i] = Convert.ToString(this.tongYongBiao1[i, num2].Value);
				}
				// The separator is the extension of Mb, dot included.
				list.Add(string.Join(Path.GetExtension(TableSetup.Mb), array));
			}
			// The file is overwritten each time, not appended to.
			StreamWriter streamWriter = new StreamWriter(Publics.EssInfo.szPath + TableSetup.Mbm, false, Encoding.UTF8);
			foreach (string text in list)
			{
				streamWriter.WriteLine(text);
			}
			streamWriter.Close();
			MessageBox.Show("请先给该打印样式添加一个样式内容！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
		}

		private void LimitWidthCheckBox_CheckedChanged(object e, EventArgs f)
		{
			bool flag = this.tongYongBiao1.ColumnCount >= 5;
			if (!flag)
			{
				return;
			}
			if (!this.limitWidthCheckBox.Checked)
			{
				TableSetup.Xswlsj = false;
				return;
			}
			DialogResult dialogResult = MessageBox.Show("增加后的数据列太宽，不能完整的显示在打印样式的列宽内，是否自动限制增加后的列宽度？", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk);
			// Answering No leaves Xswlsj unchanged even though the box stays checked.
			if (dialogResult == DialogResult.Yes)
			{
				TableSetup.Xswlsj = true;
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}
	}
}
