/*
 * Sets up the grid's columns, loads a device-group file into lookup tables, picks the input mode
 * for cell editors and builds a cost name from a code and a diameter. zhidingliexu_liekuan hides
 * optional columns, orders the columns and sizes them from global settings, and it recomputes
 * sum_length along the way. chuliaoshezhizhi fills the four Hashtables and sets ia, so lookups in
 * those tables depend on it having run first. duanbuwanzhe reads no shared state and builds its
 * result only from its two arguments.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using System.Data.OleDb;
using System.Text;

using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;

using Publics;

namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {
        #region 变量区域
        JavaScriptSerializer jss = new JavaScriptSerializer();

        private TextBox txt_input;

        public ComboBox comboBox_szgl;//疏通的设备组合
        public TextBox textBox_ldbh;
        public TextBox textBox_xtcs;
        public TextBox textBox_ydy;
        public CheckBox checkBox_lock;

        public Button button_remind;

        int sum_length_live = 0;
        int sum_bhsl = 0;
        int sum_an = 0;
        int sum_sj = 0;
        /// <summary>
        /// Sum of the widths of the visible columns, set from zero by zhidingliexu_liekuan.
        /// </summary>
        int sum_length = 0;
        int sum_wsj = 0;
        int sum_t = 0;
        string sum_gcmj = "0";
        string jj_now;
        int qd1;
        int qd2;

        private ToolTip tip1 = new ToolTip();

        /// <summary>
        /// Each table is keyed by the first field of a line in the device-group file and holds one
        /// of that line's fields at indices 2 to 5.
        /// </summary>
        private Hashtable Ejsons = new Hashtable();
        private Hashtable Hitils = new Hashtable();
        private Hashtable TCDMap = new Hashtable();
        private Hashtable TCD2Map = new Hashtable();

        /// <summary>
        /// Becomes true once chuliaoshezhizhi parses a non-empty file, and a missing or empty file
        /// leaves it as it was.
        /// </summary>
        bool ia = false;
        public bool bool_cljs;//超链接删除线

        int plyj;
        string bgstr;
        #endregion
        #region 分页显示数据
        public void zhidingliexu_liekuan()
        {
            // Each optional column is hidden only when its TableSetup flag is off, while the two
            // columns below are always hidden.
            if (!TableSetup.Xsjtbh)
                this.Columns[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(15182)].Visible = false;

            if (!TableSetup.Xsxh)
                this.Columns[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(15200)].Visible = false;

            if (!TableSetup.Xszgs)
                this.Columns[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(15214)].Visible = false;

            if (!TableSetup.Xszl)
                this.Columns[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(15238)].Visible = false;

            this.Columns[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(15262)].Visible = false;
            this.Columns[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(15288)].Visible = false;

            // 显示列
            for (int i = 0; i < this.ColumnCount; ++i)
            {
                // Lb_lmpl is read by display position, so it needs at least ColumnCount entries,
                // or the indexing throws.
                this.Columns[Publics.GlobalSetup.Lb_lmpl[i]].DisplayIndex = i;
            }

            sum_length = 0;
            // Lb_lk is indexed by column index, not by display position, and hidden columns keep
            // their width without being counted. With visible widths of 80 and 120, sum_length
            // ends at 200.
            for (int i = 0; i < this.ColumnCount; ++i)
            {
                if (this.Columns[i].Visible)
                {
                    this.Columns[i].Width = Publics.GlobalSetup.Lb_lk[i];
                    sum_length += Publics.GlobalSetup.Lb_lk[i];
                }
            }
        }
		#endregion
		
		#region 根据设备组分析
        public void chuliaoshezhizhi()
        {
            string path = Publics.EssInfo.szPath + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(15312);
            List<string> templist = new List<string>();
            // Returning here skips the reset below, so tables from an earlier load stay in place.
            if (!File.Exists(path))
            {
                return;
            }
            else
            {
                using (StreamReader sr = new StreamReader(path, Encoding.Default))
                {
                    string line;
                    while ((line = sr.ReadLine()) != null)
                    {
                        // Only truly empty lines are skipped here, and short lines are dropped
                        // later by the field count check.
                        if (line != "")
                        {
                            templist.Add(line);
                        }
                    }
                    sr.Close();
                    sr.Dispose();
                }
            }

            // The tables are replaced before parsing, so an existing but empty file clears them.
            Ejsons = new Hashtable();
            Hitils = new Hashtable();
            TCDMap = new Hashtable();
            TCD2Map = new Hashtable();

            if (templist.Count <= 0)
            {
                return;
            }

            int i = 0;
            while (i < templist.Count)
            {
                string[] a = templist[i].Split(new char[] { ',' });
                // A line needs at least six fields, and field 1 is ignored. For "K,x,a,b,c,d",
                // Ejsons["K"] is "a" and TCD2Map["K"] is "d". A repeated first field makes
                // Hashtable.Add throw ArgumentException.
                if (a.Length > 5)
                {
                    Ejsons.Add(a[0], a[2]);
                    Hitils.Add(a[0], a[3]);
                    TCDMap.Add(a[0], a[4]);
                    TCD2Map.Add(a[0], a[5]);
                }

                i++;
            }

            ia = true;
        }
		#endregion

        private void MingXiBiao_EditingControlShowing(object sender, System.Windows.Forms.DataGridViewEditingControlShowingEventArgs e)
        {
            TextBox tb = null;
            int col = this.CurrentCell.ColumnIndex;

            // Only columns 2 to 6 with a TextBox editor reach the else branch and get
            // ImeMode.Close. Any other TextBox editor gets OnHalf, and editors that are not
            // TextBoxes are left alone.
            if ((col >= 7) || (col <= 1) || !(e.Control is TextBox))
            {
                tb = e.Control as TextBox;
                if (tb != null)
                {
                    tb.ImeMode = System.Windows.Forms.ImeMode.OnHalf;
                }
            }
            else
            {
                tb = e.Control as TextBox;
                tb.ImeMode = System.Windows.Forms.ImeMode.Close;
            }
        }

        #region 结束点判断费用名称
        public string duanbuwanzhe(string bianhao, string zhijing)
        {
            string n = "";
            // If TextToInt gives 300, t is 4500.
            int t = TextToInt(zhijing) * 15;
            // The prefix groups are checked in order and the first match wins. The first group
            // puts t before a suffix, the second puts it after a prefix, and the third puts it on
            // both sides of an infix, while a code that matches none returns an empty string.
            if (bianhao.StartsWith(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(15338))
                || bianhao.StartsWith(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(15352))
                || bianhao.StartsWith(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(15366))
                || bianhao.StartsWith(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(15380)))
            {
                n = t + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(15394);
            }
            else if (bianhao.StartsWith(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(15400))
                || bianhao.StartsWith(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(15414))
                || bianhao.StartsWith(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(15428)))
            {
                n = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(15442) + t;
            }
            else if (bianhao.StartsWith(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(15448))
                || bianhao.StartsWith(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(15462))
                || bianhao.StartsWith(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(15476))
                || bianhao.StartsWith(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(15490)))
            {
                n = t + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(15504) + t;
            }

            return n;
        }
		#endregion
    }
}
