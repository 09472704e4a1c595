/*
 * Builds a key/value table from pasted text, then steps through the grid and, for each row whose
 * key has a pasted value, copies the row and splits the row's number between the original and the
 * copy. ParseButton_Click must run first, since ApplyButton_Click reads the table it fills.
 */
using System;
using System.Collections;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace DataTables
{
	public partial class SimpleCompute : Form
	{
		private void SelectNextVisibleRow(int rowIndex)
		{
			// The index is clamped to RowCount - 2, so the last grid row is never chosen; with
			// RowCount 10 and rowIndex 9, row starts at 8.
			int row = Math.Min(rowIndex + 1, dataGridView.RowCount - 2);
			while (!dataGridView[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(5358), row].Visible)
			{
				row++;
			}
			dataGridView.CurrentCell = dataGridView[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(5374), row];
		}

		private void ParseButton_Click(object sender, EventArgs e)
		{
			// Input shorter than five characters is rejected and the previous table is kept.
			if (textBox2.Text.Length < 5)
			{
				MessageBox.Show(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(5390), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(5426), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				return;
			}
			// Each parse replaces the table, so keys from earlier pastes are dropped.
			table = new Hashtable();
			string term = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(5438);
			Regex regex = new Regex(string.Concat(term, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(5540), term));
			for (Match match = regex.Match(textBox2.Text); match.Success; match = match.NextMatch())
			{
				// Matches without '=' are skipped; with several '=', only the first two pieces
				// count, so "a=b=c" stores a -> b.
				string[] pair = match.Value.Split(new char[] { '=' });
				if (pair.Length > 1)
				{
					// A key pasted twice keeps its last value.
					table[pair[0]] = pair[1];
				}
			}
		}

		private void ApplyButton_Click(object sender, EventArgs e)
		{
			// Handles one row per pass, until the user cancels, no later row has a value, or the
			// cursor reaches the second-last row.
			while (true)
			{
				label5.Text = "";
				int row = dataGridView.CurrentCell.RowIndex;
				string key = Convert.ToString(dataGridView[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(5546), row].Value);
				// A missing key converts to "", so an empty value means the row's key was not
				// pasted.
				string value = Convert.ToString(table[key]);
				if (value == "")
				{
					// Looks ahead for the first later row whose key has a pasted value and moves
					// the cursor there.
					for (int next = row + 1; next < dataGridView.RowCount - 1; next++)
					{
						string nextKey = Convert.ToString(dataGridView[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(5574), next].Value);
						if (Convert.ToString(table[nextKey]) != "")
						{
							dataGridView.CurrentCell = dataGridView[0, next];
							row = dataGridView.CurrentCell.RowIndex;
							key = Convert.ToString(dataGridView[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(5602), row].Value);
							value = Convert.ToString(table[key]);
							break;
						}
					}
					if (value == "")
					{
						label5.Text = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(5630);
						return;
					}
				}

				dataGridView.Rows[row].Selected = true;
				dataGridView.FirstDisplayedScrollingRowIndex = row;
				DialogResult result = MessageBox.Show(string.Concat(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(5652), row + 1, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(5668)), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(5694), MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
				// Cancel moves the cursor one row on, clamped, and ends the loop.
				if (result == DialogResult.Cancel)
				{
					dataGridView.CurrentCell = dataGridView[0, Math.Min(dataGridView.RowCount - 2, row + 1)];
					return;
				}

				if (value.Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(5706)))
				{
					// A value "x/y" becomes key x and value y.
					string[] parts = value.Split(new char[] { '/' });
					key = parts[0];
					value = parts[1];
				}

				string[] values = (string[])DgvSplitNumber(mxb, Convert.ToString(dataGridView[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(5712), row].Value));
				// The row selected above is copied and inserted; the code then treats row + 1 as
				// the copy.
				TableSetup.copyRow = (ArrayList)DgvCopySelectedRows(mxb, dataGridView);
				mxb.dgvInsertCopy(TableSetup.Lb_hg);
				dataGridView[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(5742), row].Value = key;
				// The first split piece stays on the original row and the second goes to the copy,
				// each followed by a weight recompute.
				dataGridView[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(5770), row].Value = values[0];
				DgvWeightCompute(mxb, dataGridView, row);
				dataGridView[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(5800), row + 1].Value = values[1];
				dataGridView[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(5830), row + 1].Value = value;
				dataGridView[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(5858), row + 1].Value = "";
				DgvWeightCompute(mxb, dataGridView, row + 1);
				// Moves past both the original row and its copy.
				dataGridView.CurrentCell = dataGridView[0, Math.Min(dataGridView.RowCount - 2, row + 2)];
				TableSetup.copyRow.Clear();

				if (dataGridView.CurrentCell.RowIndex >= dataGridView.RowCount - 2)
				{
					return;
				}
			}
		}
	}
}
