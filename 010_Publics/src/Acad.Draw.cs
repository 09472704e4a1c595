/*
 * Creates polylines, lines and text for a partial Acad class and builds two reinforcement
 * annotation routines from user selections. Each drawing call stores the entity it creates in the
 * shared field CurrentPolyline, CurrentLine or currentEntity, and the colour, width or rotation
 * calls that follow act on that field, so those steps must stay after the create call.
 * DimensionReinforcingBarsLength1 labels each long segment of selected polylines with a length
 * adjusted by their "HDIM1" extended data. PickLineLength numbers the selected lines in sorted
 * order and labels them. DragSelectLine_OneWay reduces the selected lines to sorted, spaced-out
 * positions on one axis.
 */
using System;
using System.Collections.Generic;
using System.Data;
using ICSharpCode.SharpZipLib.Zip;
using ToCAD;



namespace Publics
{
    public partial class Acad : Methods
    {
        /// <summary>
        /// Creates a polyline on an optional layer; an empty layerName skips AddLayer. A colour of
        /// -1 or lower leaves the colour unset. A Thickness above -1 is applied, so 0 still sets a
        /// thickness of 0.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void DrawPolyLine(string layerName, double[] pt, float width, int color = -1, float Thickness = -1)
        {
            if (IsStringDifferent(layerName, ""))
            {
                AddLayer(layerName, color);
            }

            CurrentPolyline = (Entity)AddPolyline(pt);

            SetConstantWidth(CurrentPolyline, width);

            bool flag_nocolor = color <= -1;
            if (!(flag_nocolor))
            {
                SetEntityColor(CurrentPolyline, color);
            }

            if (Thickness > -1)
            {
                SetThickness(CurrentPolyline, Thickness);
            }
        }

        /// <summary>
        /// 绘制直线
        /// </summary>
        /// <param name="ptSt">起点</param>
        /// <param name="ptEd">终点</param>
        /// <param name="color">颜色索引</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void DrawLine(double[] ptSt, double[] ptEd, int color)
        {
            // This overload always sets the colour, even 0; the layer overload below only sets
            // colours above 0.
            CurrentLine = (Entity)CreateLine(ptSt, ptEd);
            SetEntityColor(CurrentLine, color);
        }

        /// <summary>
        /// 绘制直线
        /// </summary>
        /// <param name="layerName">直线图层名</param>
        /// <param name="ptSt">起点</param>
        /// <param name="ptEd">终点</param>
        /// <param name="color">颜色索引</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void DrawLine(string layerName, double[] ptSt, double[] ptEd, int color = 0)
        {
            // The layer is activated before creation so the line is placed on it; the default
            // colour 0 leaves the entity colour unchanged.
            SetActiveLayer(layerName);
            CurrentLine = (Entity)CreateLine(ptSt, ptEd);
            if (color > 0)
            {
                SetEntityColor(CurrentLine, color);
            }
        }

        /// <summary>
        /// 标注文本
        /// </summary>
        /// <param name="layerName">标注图层名</param>
        /// <param name="txt">文本</param>
        /// <param name="pt">插入点</param>
        /// <param name="fontHeight">字高</param>
        /// <param name="radian">旋转角度</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void DimensionText(string layerName, string txt, double[] pt, float fontHeight, double radian)
        {
            // Only a non-empty layer name switches the active layer; otherwise the text goes
            // wherever the current layer is, as PickLineLength relies on when it passes "".
            if (IsStringDifferent(layerName, ""))
            {
                SetActiveLayer(layerName);
            }
            currentEntity = (Entity)CreateText(txt, pt, fontHeight);
            SetRotation(currentEntity, radian);
        }

        /// <summary>
        /// 标注文本
        /// </summary>
        /// <param name="txt">文本</param>
        /// <param name="pt">插入点</param>
        /// <param name="fontHeight">字高</param>
        /// <param name="color">颜色索引</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void DimensionText(string txt, double[] pt, float fontHeight, int color)
        {
            currentEntity = (Entity)CreateText(txt, pt, fontHeight);
            SetEntityColor(currentEntity, color);
        }

        /// <summary>
        /// 钢筋长度标注
        /// </summary>
        /// <param name="bzzg">标注字高</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void DimensionReinforcingBarsLength1(float bzzg)
        {
            // For each selected polyline, reads extended data "HDIM1": item 0 is a count, item 1
            // is mapped by LookupBarIndex to a starting segment index, item 4 is an integer added
            // to lengths and item 5 is a label prefix.
            PlayFile(NowfontVersion);
            SelectionSet ss = (SelectionSet)InvokeSelectionMethod("PLINE", "");
            double XLcalc = 0.0;
            double XLcalc1 = 0.0;
            double XLsum = 0.0;

            for (int i = 0; i < GetSelectionCount(ss); i++)
            {
                CurrentPolyline = (Entity)GetSelectionItem(ss, i);
                List<object> ListFirst = (List<object>)GetExtendedData(CurrentPolyline, "HDIM1");
                int xxcirclenum = ParseInt2((string)ListFirst[0]);
                int xhdirections = LookupBarIndex(ParseInt2((string)ListFirst[1]));
                int jldirections = ParseInt2((string)ListFirst[4]);
                string mtext = (string)ListFirst[5];
                string textnum = mtext;
                // A non-empty item 5 gets item 4 appended; an empty one stays empty, so the
                // segment label below is empty text.
                if (IsStringDifferent(mtext, ""))
                {
                    textnum = (string)ConcatObjects(textnum, jldirections);
                }
                double[] pt1 = new double[3];
                double[] pt = new double[3];
                double[] coordinate = (double[])GetCoordinates(CurrentPolyline);
                XLcalc = 0.0;
                XLcalc1 = 0.0;
                // Coordinates are read as flat x,y pairs, so n values give n/2 points and n/2 - 1
                // segments; segment p runs from index 2p to 2p+2.
                for (int p = 0; p < coordinate.Length / 2 - 1; p++)
                {
                    XLcalc = AbsoluteValue(coordinate[p * 2 + 2] - coordinate[p * 2]);
                    XLcalc1 = AbsoluteValue(coordinate[p * 2 + 3] - coordinate[p * 2 + 1]);
                    // XLsum is reassigned for every segment, so additions below never carry over
                    // to the next segment; segments shorter than 500 get no text at all.
                    XLsum = SquareRoot(XLcalc * XLcalc + XLcalc1 * XLcalc1);
                    if (XLsum < 500)
                    {
                        continue;
                    }
                    double[] ptSt = new double[3];
                    ptSt[0] = coordinate[p * 2];
                    ptSt[1] = coordinate[p * 2 + 1];
                    double[] ptEd = new double[3];
                    ptEd[0] = coordinate[p * 2 + 2];
                    ptEd[1] = coordinate[p * 2 + 3];
                    double Angle = GetAngleFromXAxis(ptSt, ptEd);

                    // With a count above 1, segment xhdirections gets half of item 4 and the
                    // following count-1 segments are adjusted and labelled. Example: index 1,
                    // count 3, item 4 = 25 gives p=1: +12 (integer division), p=2: +25, p=3: +12;
                    // only p=2 and p=3 get the label text.
                    if (xxcirclenum > 1)
                    {
                        if (p == xhdirections)
                        {
                            XLsum += jldirections / 2;
                        }
                        else if (p > xhdirections && p < xhdirections + xxcirclenum)
                        {
                            if (p >= xhdirections + xxcirclenum - 1)
                            {
                                XLsum += jldirections / 2;
                            }
                            else
                            {
                                XLsum += jldirections;
                            }
                            int txtlen = GetStringLength(textnum);
                            // Near-vertical segments (Angle in a narrow window around π/2) offset
                            // the label down along y; all others offset it left along x. Both use
                            // 0.35 × text height per character.
                            if (Angle > 1.4707963267948965 && Angle < 1.6707963267948966)
                            {
                                pt1[0] = ptSt[0] - 50;
                                pt1[1] = ptSt[1] - bzzg * 0.35 * txtlen;
                            }
                            else
                            {
                                pt1[0] = ptSt[0] - bzzg * 0.35 * txtlen;
                                pt1[1] = ptSt[1] + 50;
                            }
                            currentEntity = (Entity)CreateText(textnum, pt1, bzzg);
                            RotateEntity(currentEntity, pt1, Angle);
                        }
                    }

                    string lentext = (string)ConcatObject(ceiling(XLsum, 5));
                    int numlen = GetStringLength(lentext);
                    pt[0] = (ptSt[0] + ptEd[0]) / 2;
                    pt[1] = (ptSt[1] + ptEd[1]) / 2;
                    // For angles between π/2 and a bound just above π, both offsets are negated,
                    // so the length text sits on the other side of the segment and is shifted back
                    // along it.
                    if (Angle > Math.PI / 2 && Angle < 3.241592653589793)
                    {
                        pt = CalTranslatedPoint(pt, Angle, -bzzg * 0.25, -numlen * bzzg * 0.3);
                    }
                    else
                    {
                        pt = CalTranslatedPoint(pt, Angle, bzzg * 0.25, numlen * bzzg * 0.3);
                    }
                    currentEntity = (Entity)CreateText(lentext, pt, bzzg);
                    RotateEntity(currentEntity, pt, Angle);
                }
            }
        }

        /// <summary>
        /// 将编号映射为索引
        /// </summary>
        /// <param name="e">编号</param>
        /// <returns>索引</returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private int LookupBarIndex(int e)
        {
            // Maps 1–4 to 1, 5–8 to 2, 9 to 3, 10 to 4 and 11–12 to 2; any other value, including
            // 0 or negatives, yields 0.
            int n = 0;
            if (1 <= e && e <= 4)
            {
                n = 1;
            }
            else if (5 <= e && e <= 8)
            {
                n = 2;
            }
            else if (e == 9)
            {
                n = 3;
            }
            else if (e == 10)
            {
                n = 4;
            }
            else if (e == 11 || e == 12)
            {
                n = 2;
            }
            return n;
        }

        #region 桩基直线单向复选

        /// <summary>
        /// 桩基直线单向复选
        /// </summary>
        /// <param name="lbx">图层名</param>
        /// <param name="gldyxt">过滤距离</param>
        /// <returns>返回直线坐标集合，首项为坐标轴索引</returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public List<double> DragSelectLine_OneWay(string lbx, int gldyxt)
        {
            // Returns an empty list when nothing is selected, so callers must check Count before
            // reading the axis index at position 0.
            List<double> zbs = new List<double>();
            SelectionSet ss;
            BoFang(NowfontVersion);
            ss = BuildSelectionSet("LINE", lbx);
            int sscnt = ss.Count;
            if (sscnt > 0)
            {
                BoFang(NowsexType);
                // The axis is chosen from the first line only: 1 (Y) by default, 0 (X) when that
                // line spans more in Y than in X. Every line then contributes its start point on
                // that axis.
                int wzs = 1;
                CurrentLine = ss[0];
                if (Math.Abs(CurrentLine.StartPoint[0] - CurrentLine.EndPoint[0]) < Math.Abs(CurrentLine.StartPoint[1] - CurrentLine.EndPoint[1]))
                {
                    wzs = 0;
                }
                for (int i = 0; i < sscnt; i++)
                {
                    CurrentLine = ss[i];
                    zbs.Add(CurrentLine.StartPoint[wzs]);
                }
                zbs.Sort();
                int i1 = 0;
                // Each value is compared with the last kept value, not with the removed neighbour.
                // Example: gldyxt 50 and sorted 0, 30, 100, 120, 250 gives 0, 100, 250.
                while (i1 < zbs.Count - 1)
                {
                    if (zbs[i1 + 1] < zbs[i1] + gldyxt)
                    {
                        zbs.RemoveAt(i1 + 1);
                    }
                    else
                    {
                        i1++;
                    }
                }
                // The axis index is prepended last, so it is not sorted or filtered with the
                // coordinates.
                zbs.Insert(0, (double)wzs);
            }
            return zbs;
        }
        #endregion

        #region 桩基筋笔标注 

        /// <summary>
        /// 拾取直线长度并标注编号
        /// </summary>
        /// <param name="zdkj">左端扣减</param>
        /// <param name="ydkj">右端扣减</param>
        /// <param name="color">直线颜色</param>
        /// <param name="bzzg">标注字高</param>
        /// <param name="bhq">编号前</param>
        /// <param name="bhh">编号后</param>
        /// <returns>返回各直线计算长度</returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public List<int> PickLineLength(int zdkj, int ydkj, int color, int bzzg, string bhq, int bhh)
        {
            List<int> zbs = new List<int>();
            SelectionSet ss;
            BoFang(NowfontVersion);
            ss = BuildSelectionSet("LINE", "");
            int sscnt = ss.Count;
            if (sscnt > 0)
            {
                BoFang(NowsexType);
                // Orientation comes from the first selected line. If it is more vertical, labels
                // go to layer 标注竖向 with colour 6 and rows sort by start X. Otherwise they go to
                // 标注横向 with colour 4 and rows sort by start Y. Either way the lines are ordered
                // across their direction.
                string str0 = "STx";
                CurrentLine = ss[0];
                if (Math.Abs(CurrentLine.StartPoint[0] - CurrentLine.EndPoint[0]) < Math.Abs(CurrentLine.StartPoint[1] - CurrentLine.EndPoint[1]))
                {
                    AddLayer("标注竖向", 6);
                }
                else
                {
                    str0 = "STy";
                    AddLayer("标注横向", 4);
                }
                // The first line's angle rotates every label, so mixed directions in one selection
                // are labelled with that single angle.
                double jd = CurrentLine.Angle;
                DataTable dt = new DataTable();
                dt.Columns.Add("STx", typeof(double));
                dt.Columns.Add("STy", typeof(double));
                dt.Columns.Add("ENx", typeof(double));
                dt.Columns.Add("ENy", typeof(double));
                dt.Columns.Add("Len", typeof(int));
                for (int i = 0; i < sscnt; i++)
                {
                    CurrentLine = ss[i];
                    DataRow dr = dt.NewRow();
                    dr["STx"] = CurrentLine.StartPoint[0];
                    dr["STy"] = CurrentLine.StartPoint[1];
                    dr["ENx"] = CurrentLine.EndPoint[0];
                    dr["ENy"] = CurrentLine.EndPoint[1];
                    // Both end deductions are subtracted from the raw length before ceiling is
                    // applied. Each selected line is also recoloured here, before sorting.
                    dr["Len"] = ceiling(CurrentLine.Length - zdkj - ydkj, 10);
                    dt.Rows.Add(dr);
                    CurrentLine.Color = color;
                }
                // DefaultView.ToTable returns a sorted copy; the column indexes used below follow
                // the order in which the columns were added: 0 STx, 1 STy, 2 ENx, 3 ENy, 4 Len.
                dt.DefaultView.Sort = str0 + " asc";
                DataTable dt1 = dt.DefaultView.ToTable();
                double[] pt1 = new double[3];
                for (int i = 0; i < dt1.Rows.Count; i++)
                {
                    pt1[0] = ((double)dt1.Rows[i][0] + (double)dt1.Rows[i][2]) / 2;
                    pt1[1] = ((double)dt1.Rows[i][1] + (double)dt1.Rows[i][3]) / 2;
                    // bhh + i is added as integers before concatenation. Example: bhq "A", bhh 1,
                    // Len 1200 gives "A1,1200" for the first sorted line and "A2,…" for the next.
                    DimensionText("", bhq + (bhh + i) + "," + dt1.Rows[i][4].ToString(), pt1, bzzg, jd);
                    // The returned lengths follow the sorted order, matching the numbering written
                    // into the labels, not the selection order.
                    zbs.Add((int)dt1.Rows[i][4]);
                }
            }
            return zbs;
        }
        #endregion


    }
}
