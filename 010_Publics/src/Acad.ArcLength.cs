/*
 * Two selection-driven drawing tasks. PickArcLength reads each picked arc into a DataTable, orders
 * the rows by centre X, writes a numbered length label at each arc's midpoint and returns those
 * lengths in label order. QuantityStatistics reads the text of picked objects and keeps those
 * whose first word passes a filter. It then sorts by that word and folds equal neighbours into one
 * row carrying a count.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Publics;
using ToCAD;

namespace Publics
{
    public partial class Acad : Methods
    {

        /// <summary>
        /// 为选择的圆弧添加圆弧长度注释。
        /// </summary>
        public List<int> PickArcLength(int zdkj, int ydkj, int color, int bzzg, string bhq, int bhh)
        {
            List<int> kjplj = new List<int>();

			#region //选择圆弧
			BoFang("请选择圆弧");
            SelectionSet enSet = BuildSelectionSet("选择圆弧:", "");
            int num = enSet.Count;
            if (num > 0)
            {
                BoFang("请选择写注释的方向");
                CurrentArc = enSet[0];
                AddLayer("蓝色 5号", 5);
				#endregion

				double[] fst = CurrentArc.StartPoint;
				double[] endp = CurrentArc.EndPoint;
				// The first arc's chord angle sets both the label rotation and the sort direction
				// for all arcs.
				double g=Utility.AngleFromXAxis(fst, endp);
                double wz1 = g;
                // wz1 folds the chord direction into [0, π), so chords pointing either way give
                // the same sort order.
                if (wz1 > Math.PI)
				{
					wz1 -= Math.PI;
				}
				string pxff = "Asc";
				if (wz1 > Math.PI / 2)
				{
					pxff = "Desc";
				}
				// Flipping angles between 90° and 270° by π keeps label text from being drawn
				// upside down.
				if (g > Math.PI / 2 && g < Math.PI * 1.5)
				{
					g -= Math.PI;
				}
				DataTable dt = new DataTable();
                dt.Columns.Add("FstPointX", typeof(double));
                dt.Columns.Add("FstPointY", typeof(double));
                dt.Columns.Add("EndPointX", typeof(double));
                dt.Columns.Add("EndPointY", typeof(double));
                dt.Columns.Add("ArcLength", typeof(int));
                dt.Columns.Add("Radius", typeof(double));
                dt.Columns.Add("CenterX", typeof(double));
                dt.Columns.Add("CenterY", typeof(double));

                for (int j = 0; j < num; j++)
                {
                    CurrentArc = enSet[j];

                    DataRow dr = dt.NewRow();
                    dr["FstPointX"] = CurrentArc.StartPoint[0];
                    dr["FstPointY"] = CurrentArc.StartPoint[1];
                    dr["EndPointX"] = CurrentArc.EndPoint[0];
                    dr["EndPointY"] = CurrentArc.EndPoint[1];
                    // The stored length is the arc length minus the zdkj and ydkj offsets, passed
                    // through ceiling with 10 and kept as int.
                    dr["ArcLength"] = ceiling(CurrentArc.ArcLength - zdkj - ydkj, 10);
                    dr["Radius"] = CurrentArc.Radius;
                    dr["CenterX"] = CurrentArc.Center[0];
                    dr["CenterY"] = CurrentArc.Center[1];
                    dt.Rows.Add(dr);
                    CurrentArc.Color = color;
                }
                dt.DefaultView.Sort = "CenterX " + pxff;
                DataTable dt1 = dt.DefaultView.ToTable();
                double[] minpoint = new double[3];
                // Rows are read by column index, so the column order declared above must not
                // change.
                for (int j = 0; j < dt1.Rows.Count; j++)
				{
                    minpoint[0] = ((double)dt1.Rows[j][0] + (double)dt1.Rows[j][2]) / 2;
                    minpoint[1] = ((double)dt1.Rows[j][1] + (double)dt1.Rows[j][3]) / 2;
                    double r = ((double)dt1.Rows[j][5]);
                    double[] c = { (double)dt1.Rows[j][6], (double)dt1.Rows[j][7], 0 };
                    // dz points from the chord midpoint toward the centre, so stepping r back from
                    // the centre along it lands on the arc's midpoint.
                    double dz = Utility.AngleFromXAxis(minpoint, c);
                    double[] sde = { c[0] - Math.Cos(dz) * r, c[1] - Math.Sin(dz) * r, 0 };
                    // Each label number is bhq followed by bhh plus the row's position after
                    // sorting.
                    DimensionText("", bhq + (bhh + j) + ":圆弧:" + dt1.Rows[j][4], sde, bzzg, g);
                    kjplj.Add(int.Parse(dt1.Rows[j][4].ToString()));
                }
            }
            return kjplj;
        }
		/// <summary>
		/// 框选数零件
		/// </summary>
		/// <returns></returns>
		public DataTable QuantityStatistics()
		{
			DataTable dt = new DataTable();
			dt.Columns.Add("mon", typeof(string));
			dt.Columns.Add("X", typeof(double));
			dt.Columns.Add("Y", typeof(double));
			dt.Columns.Add("原始", typeof(string));
			dt.Columns.Add("id", typeof(int));
			dt.Columns.Add("件数", typeof(int));
			string str = "";
			PlayFile("操作失败，对象的mon格式错误。");
			SelectionSet enSet = (SelectionSet)InvokeSelectionMethod("选择要统计的物件", "");
			if (enSet == null)
			{
				return dt;
			}
			int num = enSet.Count;
			if (num > 0)
			{
				str = PromptInputString("输入筛选条件", "");
			}
			for (int j = 0; j < num; j++)
			{
				currentEntity = (Entity)enSet[j];
				string str2 = ((string)GetTextString(currentEntity)).Trim();
				string[] strProgramName = str2.Split(' ');
				// An empty filter keeps every object, and otherwise the first space-separated word
				// must contain it.
				if (!strProgramName[0].Contains(str) && str != "")
				{
					continue;
				}
				DataRow dr = dt.NewRow();
				dr["mon"] = strProgramName[0].Trim();
				double[] o = (double[])GetInsertionPoint(currentEntity);
				dr["X"] = o[0];
				dr["Y"] = o[1];
				string xxjd = @"^\w{2}W";
				Match m = Regex.Match(strProgramName[0], xxjd);
				dr["原始"] = m.Groups[1].Value;
				if (!string.IsNullOrEmpty(m.Groups[2].Value))
				{
					dr["id"] = m.Groups[2].Value;
				}
				else
				{
					dr[4] = 0;
				}
				dr["件数"] = 1;
				dt.Rows.Add(dr);
			}
			dt.DefaultView.Sort = "mon";
			DataTable dt2 = dt.DefaultView.ToTable();
			// Walking backwards lets each run's running count flow down to its first row. For
			// example, counts 1,1,1 for "A" become 2 on row 1, then 3 on row 0, with the later
			// rows removed.
			for (int j = dt2.Rows.Count - 1; j > 0; j--)
			{
				if (string.Equals(dt2.Rows[j][0].ToString(), dt2.Rows[j - 1][0].ToString()))
				{
					int i = (int)dt2.Rows[j][5];
					dt2.Rows[j - 1]["件数"] = i + 1;
					dt2.Rows.RemoveAt(j);
				}
			}
			dt2.DefaultView.Sort = "mon";
			dt = dt2.DefaultView.ToTable();
			return dt;
		}
    }
}
