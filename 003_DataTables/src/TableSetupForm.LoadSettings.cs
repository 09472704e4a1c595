/*
 * Fills the setup form's controls from the values held in TableSetup and Publics.GlobalSetup.
 * LoadSettings copies the text, number and check-box settings into their controls and runs the
 * display handler. It then restores the column order boxes and calls LoadSizeTable, which rebuilds
 * the size grid from several dictionaries keyed alike and copies the grid's first row into text
 * boxes. isChanged is cleared at the very end, so loading does not count as an edit.
 */
using nqpOtXOo470rCyblmb;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;

namespace DataTables
{
	public partial class TableSetupForm : Form
	{
		private void LoadSettings()
		{
			// A null Kzdj is shown as an empty box.
			txtKzdj.Text = TableSetup.Kzdj ?? "";
			txtTqd.Text = TableSetup.Tqd;
			txtMgcs.Text = TableSetup.Mgcs;
			txtDjxs.Text = Convert.ToString(TableSetup.Djxs);
			txtCddw.Text = TableSetup.Lb_cddw;
			txtJtcdqz.Text = Convert.ToString(TableSetup.Lb_jtcdqz);
			txtXlcdqz.Text = Convert.ToString(TableSetup.Lb_xlcdqz);
			txtGujin.Text = TableSetup.Gujin;
			txtYanshenlv.Text = TableSetup.Yanshenlv;
			chkKqyybb.Checked = TableSetup.Kqyybb;
			chkXszgs.Checked = TableSetup.Xszgs;
			chkXsxh.Checked = TableSetup.Xsxh;
			chkXszl.Checked = TableSetup.Xszl;
			chkXsjtbh.Checked = TableSetup.Xsjtbh;
			chkMyybt.Checked = TableSetup.Myybt;
			chkDyfm.Checked = TableSetup.Dyfm;
			chkDyhzfm.Checked = TableSetup.Dyhzfm;
			chkDygmz.Checked = TableSetup.Dygmz;
			chkDycd.Checked = TableSetup.Dycd;
			chkDyzl.Checked = TableSetup.Dyzl;
			chkDysj.Checked = TableSetup.Dysj;
			chkSfhx.Checked = TableSetup.Sfhx;
			chkSpjz.Checked = TableSetup.Spjz;
			txtBt.Text = TableSetup.Lb_bt;
			txtYj.Text = TableSetup.Lb_yj;
			txtYmsbj.Text = Convert.ToString(TableSetup.Lb_ymsbj);
			txtYmxbj.Text = Convert.ToString(TableSetup.Lb_ymxbj);
			txtYmzbj.Text = Convert.ToString(TableSetup.Lb_ymzbj);
			txtYmybj.Text = Convert.ToString(TableSetup.Lb_ymybj);
			chkFzblgg.Checked = TableSetup.Fzblgg;
			chkFzblgs.Checked = TableSetup.Fzblgs;
			chkBlfmbz.Checked = TableSetup.Blfmbz;
			chkHbxtfd.Checked = TableSetup.Hbxtfd;
			chkXhmcybz.Checked = TableSetup.Xhmcybz;
			chkDysjcsj.Checked = TableSetup.Dysjcsj;
			txtDgjzxzj.Text = Convert.ToString(TableSetup.Dgjzxzj);
			txtDgjzdcd.Text = Convert.ToString(TableSetup.Dgjzdcd);
			txtDgjzxcd.Text = Convert.ToString(TableSetup.Dgjzxcd);
			txtDgjzdgs.Text = Convert.ToString(TableSetup.Dgjzdgs);
			txtXgjzdgs.Text = Convert.ToString(TableSetup.Xgjzdgs);
			txtJtxs.Text = TableSetup.Jtxs;
			chkGjfhzh.Checked = TableSetup.Gjfhzh;
			txtGjfhzh.Text = TableSetup.GjfhzhStr;
			txtDyhfgx.Text = TableSetup.Dyhfgx;
			chkCrjgbjl.Checked = TableSetup.Crjgbjl;
			chkArqjwjj.Checked = TableSetup.Arqjwjj;
			chkYkhfghz.Checked = TableSetup.Ykhfghz;
			txtLpyj.Text = TableSetup.Lb_lpyj;
			txtLpys.Text = TableSetup.Lb_lpys;
			txtLpbj.Text = TableSetup.Lb_lpbj;
			chkLpxsfgzf.Checked = TableSetup.Lpxsfgzf;
			chkLpxszl.Checked = TableSetup.Lpxszl;
			chkHzllbblbz.Checked = TableSetup.Hzllbblbz;
			chkTjbl2xs.Checked = TableSetup.Tjbl2xs;
			chkTjstsl.Checked = TableSetup.Tjstsl;
			chkTjtthst.Checked = TableSetup.Tjtthst;
			chkSzsdklbgb.Checked = TableSetup.Szsdklbgb;
			chkXlcdcycts.Checked = TableSetup.Xlcdcycts;
			// Joins the four coefficients into one box, with a separator string between each pair.
			coefficientsTextBox.Text = string.Concat(TableSetup.Yslxs1, qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46938), TableSetup.Yslxs2, qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46944), TableSetup.Yslxs3, qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46950), TableSetup.Yslxs4);
			txtXczdzj.Text = Convert.ToString(TableSetup.Xczdzj);
			txtEwmnr.Text = TableSetup.Ewmnr;
			// Runs the combo-box handler directly, with no sender or event args, once all values
			// above are in place.
			DisplayComboBox_Changed(null, null);
			// The saved column order is applied only when it exists and has one entry per dgv1
			// row; otherwise the order boxes keep their current text.
			if (Publics.GlobalSetup.Lb_lmpl != null && Publics.GlobalSetup.Lb_lmpl.Count == dgv1.RowCount)
			{
				for (int index = 0; index < columnOrderBoxes.Length; index++)
				{
					// The box name minus its first three characters is looked up in the saved
					// order, and the result is made 1-based; for example, a name at index 0 shows
					// as 1.
					columnOrderBoxes[index].Text = Convert.ToString(Publics.GlobalSetup.Lb_lmpl.IndexOf(columnOrderBoxes[index].Name.Substring(3)) + 1);
				}
			}
			LoadSizeTable();
			// Cleared last, after every control is filled, so the form opens as unchanged.
			isChanged = false;
		}

		private void LoadSizeTable()
		{
			// Cleared first so that reloading replaces the rows instead of appending to them.
			tongYongBiao1.Rows.Clear();
			List<float> keys = new List<float>();
			IDictionaryEnumerator enumerator = (IDictionaryEnumerator)TableSetup.Has_gjzl.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					DictionaryEntry entry = (DictionaryEntry)enumerator.Current;
					// Keys are parsed to float so the sort below is numeric: "2.5" comes before
					// "10", where a string sort would put "10" first.
					keys.Add(Convert.ToSingle(Convert.ToString(entry.Key)));
				}
			}
			finally
			{
				IDisposable disposable = enumerator as IDisposable;
				if (disposable != null)
				{
					disposable.Dispose();
				}
			}
			keys.Sort();
			for (int row = 0; row < keys.Count; row++)
			{
				tongYongBiao1.Rows.Add();
				// The sorted number is turned back into a string, and that string is the key used
				// to read each of the eight dictionaries for this row.
				string key = Convert.ToString(keys[row]);
				tongYongBiao1[qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46956), row].Value = key;
				tongYongBiao1[qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46964), row].Value = TableSetup.Has_gjzl[key];
				tongYongBiao1[qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46972), row].Value = TableSetup.Has_gkcd[key];
				tongYongBiao1[qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46980), row].Value = TableSetup.Has_lgwg[key];
				tongYongBiao1[qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46988), row].Value = TableSetup.Has_bjwg[key];
				tongYongBiao1[qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46996), row].Value = TableSetup.Has_jsdkj[key];
				tongYongBiao1[qAu11ncqB4T8O9KPkm.Y1F3i8yoos(47004), row].Value = TableSetup.Has_gjsh[key];
				tongYongBiao1[qAu11ncqB4T8O9KPkm.Y1F3i8yoos(47012), row].Value = TableSetup.Has_yccd[key];
			}
			// Copies columns 2 to 7 of the first row, which holds the smallest key, into text
			// boxes. This overwrites the txtGujin and txtYanshenlv values set earlier in
			// LoadSettings.
			txtGujin.Text = Convert.ToString(tongYongBiao1[2, 0].Value);
			z6ZLBRj6Ur.Text = Convert.ToString(tongYongBiao1[3, 0].Value);
			lKrLMXZDLF.Text = Convert.ToString(tongYongBiao1[4, 0].Value);
			txtYanshenlv.Text = Convert.ToString(tongYongBiao1[5, 0].Value);
			oXALAnFgKh.Text = Convert.ToString(tongYongBiao1[6, 0].Value);
			mNijJ0iMmT.Text = Convert.ToString(tongYongBiao1[7, 0].Value);
		}
	}
}
