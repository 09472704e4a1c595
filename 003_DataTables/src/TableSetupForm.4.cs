using nqpOtXOo470rCyblmb;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;

namespace DataTables
{
	public partial class TableSetupForm : Form
	{
		private void dh7SznESXJ()
		{
			a0rLwNC7vL.Text = TableSetup.Kzdj ?? "";
			oTSLVesXDb.Text = TableSetup.Tqd;
			WvNLtRsOX4.Text = TableSetup.Mgcs;
			gpOLKkihSh.Text = Convert.ToString(TableSetup.Djxs);
			SKbLqfN397.Text = TableSetup.Lb_cddw;
			iQhLsZYRgl.Text = Convert.ToString(TableSetup.Lb_jtcdqz);
			TIcLb8cmWw.Text = Convert.ToString(TableSetup.Lb_xlcdqz);
			tcaLpkbTTK.Text = TableSetup.Gujin;
			yBwLyNH1r4.Text = TableSetup.Yanshenlv;
			Tj6L5D9Tn5.Checked = TableSetup.Kqyybb;
			QhGLWOoCrx.Checked = TableSetup.Xszgs;
			Hx8LPHVqoS.Checked = TableSetup.Xsxh;
			PNcJ8lEqK7.Checked = TableSetup.Xszl;
			yNLLRsAoWf.Checked = TableSetup.Xsjtbh;
			uI7LiZppJ3.Checked = TableSetup.Myybt;
			SbBL9PTDJH.Checked = TableSetup.Dyfm;
			rTfjI6ZYeY.Checked = TableSetup.Dyhzfm;
			VUhLNclbnA.Checked = TableSetup.Dygmz;
			GvTjuCyxy6.Checked = TableSetup.Dycd;
			WVSLFdTI6I.Checked = TableSetup.Dyzl;
			nBlLf7Y342.Checked = TableSetup.Dysj;
			IvjjF376tC.Checked = TableSetup.Sfhx;
			iD5JEj0IuU.Checked = TableSetup.Spjz;
			AWELQ6Trjx.Text = TableSetup.Lb_bt;
			zjILDYqjhW.Text = TableSetup.Lb_yj;
			MKJLX5iMV3.Text = Convert.ToString(TableSetup.Lb_ymsbj);
			utxjagngjT.Text = Convert.ToString(TableSetup.Lb_ymxbj);
			FlBj7ABY6L.Text = Convert.ToString(TableSetup.Lb_ymzbj);
			lptJzh8t1q.Text = Convert.ToString(TableSetup.Lb_ymybj);
			JdvJH2Nfv5.Checked = TableSetup.Fzblgg;
			g7AJO9RhHR.Checked = TableSetup.Fzblgs;
			E5fJBl0GuK.Checked = TableSetup.Blfmbz;
			NpSJrIwQsU.Checked = TableSetup.Hbxtfd;
			ROWJMZeLDi.Checked = TableSetup.Xhmcybz;
			GDEJjfpphu.Checked = TableSetup.Dysjcsj;
			vxJJJ43ndd.Text = Convert.ToString(TableSetup.Dgjzxzj);
			cZ3JSgmduV.Text = Convert.ToString(TableSetup.Dgjzdcd);
			S7XJlNTo0E.Text = Convert.ToString(TableSetup.Dgjzxcd);
			K7PJapeaLk.Text = Convert.ToString(TableSetup.Dgjzdgs);
			fUnJ7v4sfp.Text = Convert.ToString(TableSetup.Xgjzdgs);
			iXtJycsVA3.Text = TableSetup.Jtxs;
			zkZjRYUixK.Checked = TableSetup.Gjfhzh;
			edIjqfQcQr.Text = TableSetup.GjfhzhStr;
			EDNJPIK9G0.Text = TableSetup.Dyhfgx;
			dH5Jx9rvWv.Checked = TableSetup.Crjgbjl;
			MLUj6MM3Th.Checked = TableSetup.Arqjwjj;
			J8mJiQGqHo.Checked = TableSetup.Ykhfghz;
			BYEJfPyyCY.Text = TableSetup.Lb_lpyj;
			lcJJst7t5g.Text = TableSetup.Lb_lpys;
			kQ2jhUuhn4.Text = TableSetup.Lb_lpbj;
			FCDJcHojVV.Checked = TableSetup.Lpxsfgzf;
			LSUJAaRU4p.Checked = TableSetup.Lpxszl;
			UMLj3HREfq.Checked = TableSetup.Hzllbblbz;
			qgIJkKhC26.Checked = TableSetup.Tjbl2xs;
			aMXjS6LCrd.Checked = TableSetup.Tjstsl;
			SL3jCBxsja.Checked = TableSetup.Tjtthst;
			QVsjLXuIdg.Checked = TableSetup.Szsdklbgb;
			ODpjEmKJD0.Checked = TableSetup.Xlcdcycts;
			QQYjYZbCA3.Text = string.Concat(TableSetup.Yslxs1, qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46938), TableSetup.Yslxs2, qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46944), TableSetup.Yslxs3, qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46950), TableSetup.Yslxs4);
			EMejvYNfc9.Text = Convert.ToString(TableSetup.Xczdzj);
			iuUjnc0sKr.Text = TableSetup.Ewmnr;
			lD9SipCmi7(null, null);
			// Column-order boxes are numbered only when the stored order has exactly one entry per
			// grid row. Otherwise they keep their current text.
			if (Publics.GlobalSetup.Lb_lmpl != null && Publics.GlobalSetup.Lb_lmpl.Count == JOoLTJXP8C.RowCount)
			{
				for (int index = 0; index < TvgL1wZs5C.Length; index++)
				{
					// Each box's name without its first three characters is looked up in the
					// stored order. A name not in the list gets IndexOf -1 and shows 0; a name
					// shorter than three characters throws.
					TvgL1wZs5C[index].Text = Convert.ToString(Publics.GlobalSetup.Lb_lmpl.IndexOf(TvgL1wZs5C[index].Name.Substring(3)) + 1);
				}
			}
			// This runs after the boxes set from Gujin and Yanshenlv, so their text is then
			// replaced by the first grid row's values.
			mbyL7JIyKE();
			ae8L0mM2Cr = false;
		}

		private void mbyL7JIyKE()
		{
			// Clearing first keeps a reload from adding a second set of rows.
			k69JXANLPN.Rows.Clear();
			List<float> keys = new List<float>();
			IDictionaryEnumerator enumerator = (IDictionaryEnumerator)TableSetup.Has_gjzl.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					DictionaryEntry entry = (DictionaryEntry)enumerator.Current;
					// Keys are parsed to float so they sort numerically: 5, 10, 20 rather than
					// "10", "20", "5".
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
				k69JXANLPN.Rows.Add();
				// The float is turned back into text to look up each table. A stored key such as
				// "10.0" comes back as "10" and no longer matches its entry.
				string key = Convert.ToString(keys[row]);
				k69JXANLPN[qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46956), row].Value = key;
				k69JXANLPN[qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46964), row].Value = TableSetup.Has_gjzl[key];
				k69JXANLPN[qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46972), row].Value = TableSetup.Has_gkcd[key];
				k69JXANLPN[qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46980), row].Value = TableSetup.Has_lgwg[key];
				k69JXANLPN[qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46988), row].Value = TableSetup.Has_bjwg[key];
				k69JXANLPN[qAu11ncqB4T8O9KPkm.Y1F3i8yoos(46996), row].Value = TableSetup.Has_jsdkj[key];
				k69JXANLPN[qAu11ncqB4T8O9KPkm.Y1F3i8yoos(47004), row].Value = TableSetup.Has_gjsh[key];
				k69JXANLPN[qAu11ncqB4T8O9KPkm.Y1F3i8yoos(47012), row].Value = TableSetup.Has_yccd[key];
			}
			// Columns 2 to 7 of the first row are read by position. With no stored sizes the grid
			// has no row 0, and this throws.
			tcaLpkbTTK.Text = Convert.ToString(k69JXANLPN[2, 0].Value);
			z6ZLBRj6Ur.Text = Convert.ToString(k69JXANLPN[3, 0].Value);
			lKrLMXZDLF.Text = Convert.ToString(k69JXANLPN[4, 0].Value);
			yBwLyNH1r4.Text = Convert.ToString(k69JXANLPN[5, 0].Value);
			oXALAnFgKh.Text = Convert.ToString(k69JXANLPN[6, 0].Value);
			mNijJ0iMmT.Text = Convert.ToString(k69JXANLPN[7, 0].Value);
		}
	}
}
