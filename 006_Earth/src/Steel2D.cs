/*
 * Models a bar as a 2D polyline of vertices, with optional hooks at each end, a JBZJ value, a mark
 * name and joins placed by distance along the bar. JiDat turns the vertex spacing into per-segment
 * and cumulative MDT entries. Drawing, grip editing, in-place text editing and schedule output all
 * walk those entries, mixed with join entries and sorted by distance. Edits that move vertices or
 * joins end by calling ErrorJoin, which drops joins that no longer fit inside a segment or sit too
 * close to a neighbour. WriteFiele and ReadFiele must keep the same field order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Snow;

namespace Earth
{
    /// <summary>
    /// Vertices, hooks and JBZJ are mostly reached through virtual Get/Set accessors so a derived
    /// class can redirect them. WriteFiele, ReadFiele, GetBook_2 and the indexer's wrap-around
    /// touch the fields directly instead.
    /// </summary>
    public class Steel2D : Entity
    {
        #region Model

        /// <summary>
        /// Starts with no vertices, so Count is 0 and every method that needs two points returns
        /// early or must not be called yet.
        /// </summary>
        public Steel2D()
        {
            mJoins = new JoinArray();
            mJBZJ = (Steel.SLJBZJ)"7476".Int();
        }
        /// <summary>
        /// The vertices are copied into a new array, so later changes to the caller's list do not
        /// reach the bar. The JBZJ ends up as jb.
        /// </summary>
        public Steel2D(Steel.SLJBZJ jb, IList<Point2d> pts)
        {
            mJoins = new JoinArray();
            mJBZJ = (Steel.SLJBZJ)"7488".Int();
            mJBZJ = jb;
            mPoints = pts.ToArray();
        }
        #endregion

        #region mPoints

        /// <summary>
        /// Null until a constructor with points or ReadFiele fills it. Count reports 0 in that
        /// state.
        /// </summary>
        Point2d[] mPoints;

        [System.ComponentModel.Browsable(false)]
        public virtual int Count
        {
            get
            {
                if (mPoints == null)
                {
                    return 0;
                }
                else
                {
                    return mPoints.Length;
                }
            }
        }

        [System.ComponentModel.Browsable(false)]
        public Point2d this[int i]
        {
            get
            {
                if (i < 0)
                {
                    i = i + mPoints.Length;
                }
                return GetPoint(i);
            }
            set
            {
                if (i < 0)
                {
                    i = i + mPoints.Length;
                }
                SetPoint(i, value);
            }
        }

        /// <summary>
        /// 返回第i点
        /// </summary>
        /// <param name="i"></param>
        /// <returns></returns>
        protected virtual Point2d GetPoint(int i)
        {
            return mPoints[i];
        }
        /// <summary>
        /// 设置第i点
        /// </summary>
        /// <param name="i"></param>
        /// <param name="pt"></param>
        protected virtual void SetPoint(int i, Point2d pt)
        {
            mPoints[i] = pt;
        }

        #endregion

        #region DrawText
        /// <summary>
        /// Kept within 1..100 by the LineWidth setter and used directly as the polyline width and
        /// in every dStep text offset.
        /// </summary>
        byte mLineWidth = 10;
        [System.ComponentModel.DisplayName("编号")]
        [System.ComponentModel.Category("钢筋")]
        public string Name
        {
            get
            {
                if (mName != null)
                {
                    return mName;
                }
                else
                {
                    return "";
                }
            }
            set
            {
                mName = value.Trim();
            }
        }
        string mName;
        //编号字高 直径字高 长度字高 各占10位
        uint TextHeigth = (100u << 20) | (100u << 10) | 100u;
        /// <summary>
        /// Percentage of the total bar length (0..100) at which JBpoint anchors the JBZJ and name
        /// text. The default of 50 is the midpoint. MoveGripPoints rewrites it when the label grip
        /// is dragged.
        /// </summary>
        byte TextPoint = 50;
        /// <summary>
        /// Height passed to each hook's DrawText. The setter limits it to 10 bits like the packed
        /// heights.
        /// </summary>
        ushort mHookTextHeigth = 50;

        [System.ComponentModel.Category("外观")]
        [System.ComponentModel.DisplayName("线宽")]
        public int LineWidth
        {
            get
            {
                return mLineWidth;
            }
            set
            {
                if (value < 0)
                {
                    value = -value;
                }
                if (value == 0)
                {
                    value = 1;
                }
                if (value > 100)
                {
                    value = 100;
                }
                mLineWidth = (byte)value;
            }
        }

        [System.ComponentModel.DisplayName("编号字高")]
        [System.ComponentModel.Category("外观")]
        public int NumberTextHigh
        {
            get
            {
                return (int)(TextHeigth >> 20);
            }
            set
            {
                if (value < 0)
                {
                    value = -value;
                }
                // Only 10 bits fit, so out-of-range values wrap instead of clamping: 1500 & 1023 =
                // 476.
                value = value & 1023;
                // 1048575 keeps the low 20 bits, which preserves the diameter and length heights
                // before the new number height is ORed in.
                TextHeigth = TextHeigth & (1048575);
                TextHeigth = TextHeigth | (uint)(value << 20);
            }
        }
        [System.ComponentModel.Category("外观")]
        [System.ComponentModel.DisplayName("直径字高")]
        public int DiamTextHigh
        {
            get
            {
                return (int)(TextHeigth >> 10) & 1023;
            }
            set
            {
                if (value < 0)
                {
                    value = -value;
                }
                value = value & 1023;
                // 1072694271 is 0x3FF003FF: it clears bits 10-19 and keeps the number and length
                // heights.
                TextHeigth = TextHeigth & (1072694271);
                TextHeigth = TextHeigth | (uint)(value << 10);
            }
        }
        [System.ComponentModel.Category("外观")]
        [System.ComponentModel.DisplayName("长度字高")]
        public int LengthTextHigh
        {
            get
            {
                return (int)(TextHeigth) & 1023;
            }
            set
            {
                if (value < 0)
                {
                    value = -value;
                }
                value = value & 1023;
                // 1073740800 is 0x3FFFFC00: it clears the low 10 bits and keeps the other two
                // heights.
                TextHeigth = TextHeigth & (1073740800);
                TextHeigth = TextHeigth | (uint)value;
            }
        }

        [System.ComponentModel.Category("外观")]
        [System.ComponentModel.DisplayName("弯钩字高")]
        public int HookTextHeigth
        {
            get
            {
                return mHookTextHeigth;
            }
            set
            {
                if (value < 0)
                {
                    value = -value;
                }
                // Masked rather than clamped, so 1024 becomes 0 and 1100 becomes 76.
                value = value & 1023;
                mHookTextHeigth = (ushort)value;
            }
        }
        #endregion

        #region mLHook

        SteelHook mLHook;
        [System.ComponentModel.Category("钢筋")]
        [System.ComponentModel.DisplayName("起弯钩")]
        [System.ComponentModel.TypeConverter(typeof(SteelHookConverter))]
        public string LHook
        {
            get
            {
                if (GetLHook() == null)
                    return "7500".Int();
                else
                    return GetLHook().GetText();
            }
            set
            {
                SetLHook(SteelHook.Creator(value));
            }
        }

        /// <summary>
        /// 返回左端弯钩
        /// </summary>
        /// <returns></returns>
        protected virtual SteelHook GetLHook()
        {
            return this.mLHook;
        }
        /// <summary>
        /// 设置左端弯钩
        /// </summary>
        /// <param name="value"></param>
        protected virtual void SetLHook(SteelHook value)
        {
            this.mLHook = value;
        }
        #endregion

        #region mRHook

        SteelHook mRHook;
        [System.ComponentModel.TypeConverter(typeof(SteelHookConverter))]
        [System.ComponentModel.DisplayName("止弯钩")]
        [System.ComponentModel.Category("钢筋")]
        public string RHook
        {
            get
            {
                if (GetRHook() == null)
                    return "7506".Int();
                else
                    return GetRHook().GetText(); ;
            }
            set
            {
                SetRHook(SteelHook.Creator(value));
            }
        }

        /// <summary>
        /// 返回右端弯钩
        /// </summary>
        /// <returns></returns>
        protected virtual SteelHook GetRHook()
        {
            return this.mRHook;
        }
        /// <summary>
        /// 设置右端弯钩
        /// </summary>
        /// <param name="value"></param>
        protected virtual void SetRHook(SteelHook value)
        {
            this.mRHook = value;
        }
        #endregion

        #region mJB
        Steel.SLJBZJ mJBZJ;

        protected virtual Steel.SLJBZJ GetJBZJ()
        {
            return mJBZJ;
        }

        protected virtual void SetJBZJ(Steel.SLJBZJ value)
        {
            mJBZJ = value;
        }
        [System.ComponentModel.Category("钢筋")]
        [System.ComponentModel.DisplayName("直径")]
        public string JBZJ
        {
            get
            {
                Steel.SLJBZJ jb = this.GetJBZJ();
                return jb.ToString();
            }
            set
            {
                var jb = Steel.SLJBZJ.Extract(ref value);
                if (jb != null)
                {
                    this.SetJBZJ((Steel.SLJBZJ)jb);
                }
            }
        }
        #endregion

        #region mJoins

        /// <summary>
        /// Each JOIN holds a Position measured as length along the bar from the first vertex, not a
        /// coordinate, plus a type and an mLen extent centred on that position.
        /// </summary>
        public JoinArray mJoins;

        public void AddJoin(byte type, int len, int pt)
        {
            mJoins.Add(type, len, pt);
        }
        #endregion

        #region entity

        /// <summary>
        /// Writes the bar after the base entity data. ReadFiele consumes the same fields in the
        /// same order, so any change here must be mirrored there.
        /// </summary>
        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            // Leading byte written as 0. ReadFiele reads it and ignores it.
            f.WriteByte(0);
            f.WriteByte(mLineWidth);
            f.WriteByte(TextPoint);

            f.WriteUInt32(TextHeigth);
            f.WriteUInt16(mHookTextHeigth);
            mJBZJ.Write(f);
            f.WritePoint2dArray(mPoints);

            // A presence flag byte precedes each hook, so a null hook costs one byte and reads
            // back as null.
            if (mLHook == null)
            {
                f.WriteByte(0);
            }
            else
            {
                f.WriteByte(1);
                mLHook.Write(f);
            }
            if (mRHook == null)
            {
                f.WriteByte(0);
            }
            else
            {
                f.WriteByte(1);
                mRHook.Write(f);
            }
            JoinArray.WriteFiele(mJoins, f);
        }

        /// <summary>
        /// Counterpart of WriteFiele. The order of reads here must match the writes exactly, or
        /// every later field is misread.
        /// </summary>
        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            //主版本号
            f.ReadByte();

            //线宽与文字绘制比例
            mLineWidth = (byte)f.ReadByte();
            TextPoint = (byte)f.ReadByte();

            //钢筋相关
            TextHeigth = f.ReadUInt32();
            mHookTextHeigth = f.ReadUInt16();
            mJBZJ = Steel.SLJBZJ.Read(f);

            //钢筋点序列
            mPoints = f.ReadPoint2dArray();

            //读取弯钩信息
            int isOK;
            isOK = f.ReadByte();
            if (isOK == 0)
            {
                mLHook = null;
            }
            else
            {
                mLHook = SteelHook.Read(f);
            }
            isOK = f.ReadByte();
            if (isOK == 0)
            {
                mRHook = null;
            }
            else
            {
                mRHook = SteelHook.Read(f);
            }

            //连接信息
            mJoins = JoinArray.ReadFiele(f) ?? new JoinArray();
        }

        /// <summary>
        /// Only the vertices are transformed. Join positions are lengths along the bar and are left
        /// as stored, and hooks are rebuilt from the end vertices when drawn.
        /// </summary>
        public override void Transform(Matrax3d m)
        {
            for (int i = 0; i < Count; i++)
            {
                SetPoint(i, m * GetPoint(i));
            }
        }

        /// <summary>
        /// Draws one polyline that runs through the start hook's points, the vertices and the end
        /// hook's points, then the hook texts, then the labels from DrawJoin.
        /// </summary>
        public override void Draw(Geometry g)
        {
            // Needs at least two points: both direction vectors point outward from the bar ends
            // (first minus second, last minus second-to-last).
            var direction = this[0] - this[1];
            var pdir = direction.Normal();//第一点直线方向
            var direction1 = this[-1] - this[-2];
            var pdir1 = direction1.Normal();//最后一点直线方向

            List<Point2d> pts = new List<Point2d>();
            // GetPoints appends to pts, so the start hook's points must be added before the
            // vertices and the end hook's after them to keep one continuous path.
            if (GetLHook() != null)
            {
                GetLHook().GetPoints(pts, this[0], pdir, true);
            }
            for (int i = 0; i < Count; i++)
            {
                pts.Add(this[i]);
            }
            if (GetRHook() != null)
            {
                GetRHook().GetPoints(pts, this[-1], pdir1, false);
            }
            g.DrawPolyline(pts, mLineWidth);


            // Text is offset from the bar line by half the line width plus 20. With LineWidth 10
            // that is 25.
            double dStep = mLineWidth * 0.5 + 20;
            if (GetLHook() != null)
            {
                GetLHook().DrawText(g, mHookTextHeigth, this[0], pdir, true, dStep);
            }
            if (GetRHook() != null)
            {
                GetRHook().DrawText(g, mHookTextHeigth, this[-1], pdir1, false, dStep);
            }

            DrawJoin(g);
        }

        /// <summary>
        /// Builds one MDT per segment. Each entry holds the segment's end vertex, unit direction,
        /// truncated length and ID = -endIndex. dats keeps per-segment lengths in PF. When js is
        /// given, it also receives entries whose PF is the running total.
        /// </summary>
        private void JiDat(out MDT[] dats, List<MDT> js)
        {
            dats = new MDT[Count - 1];
            uint ln = 0;
            for (int i = 1; i < Count; i++)
            {
                var v = GetPoint(i) - GetPoint(i - 1);
                uint len = (uint)v.Length();
                // MDT is a struct, so dats[i-1] keeps the segment length. Changing ml.PF
                // afterwards only affects the copy added to js. Example: segments 1000 and 500
                // give dats PF 1000, 500 and js PF 1000, 1500.
                MDT ml = new MDT(GetPoint(i), v.Normal(), len, 0, -i);
                dats[i - 1] = ml;
                if (js != null)
                {
                    ln += len;
                    ml.PF = ln;
                    js.Add(ml);
                }
            }
        }

        /// <summary>
        /// Returns {x, y, angle} for the JBZJ and name label. It finds the point at TextPoint
        /// percent of the total length, then moves it sideways by dStep plus the diameter text
        /// height.
        /// </summary>
        private double[] JBpoint(List<MDT> js)
        {
            MDT[] dats = new MDT[Count - 1];
            if (js == null)
            {
                js = new List<MDT>();
                JiDat(out dats, js);
            }
            double dStep = mLineWidth * 0.5 + 20;
            float f = 0.01f * TextPoint;
            // The last js entry holds the total length. With a total of 1500 and TextPoint 50, pos
            // is 750.
            uint pos = (uint)(js[js.Count - 1].PF * (double)f);

            for (int i = 0; i < js.Count; i++)
            {
                if (js[i].PF >= pos)
                {
                    // The first entry reaching pos is the end of the segment containing it, so the
                    // code steps back by the excess. With PF 1000 and pos 750, it goes 250 back
                    // from vertex 1.
                    Point2d pp = js[i].PT - js[i].V * (js[i].PF - pos);
                    Vector2d v = js[i].V * Geometry.Reading(js[i].V);
                    pp = pp + v.Rotate90() * (dStep + DiamTextHigh);
                    return new double[] { pp.X, pp.Y, v.Angle() };
                }
            }
            // Used only when no entry reaches pos. The label then falls back to the first
            // segment's end point and direction, with no sideways offset.
            return new double[] { js[0].PT.X, js[0].PT.Y, js[0].V.Angle() };
        }

        /// <summary>
        /// Draws the JBZJ and name label, each join, and a length label for every stretch between
        /// consecutive vertices and joins.
        /// </summary>
        private void DrawJoin(Geometry g)
        {
            if (Count < 2) return;

            float f = 0.01f * TextPoint;
            MDT[] dats = new MDT[Count - 1];
            List<MDT> js = new List<MDT>(JoinCount() + Count);
            JiDat(out dats, js);

            double dStep = mLineWidth * 0.5 + 20;

            // Called before any join entries are appended, so the label position depends only on
            // vertex spacing.
            double[] pt = JBpoint(js);
            g.EditText("7512".Int());
            g.DrawString(Steel.JB.Replace(JBZJ, true), new Point3d(pt[0], pt[1], 0), DiamTextHigh, pt[2], 0.7, 9);

            if (Name != "")
            {
                g.EditText("7518".Int());
                g.DrawString(Name, new Point3d(pt[0], pt[1], 0), NumberTextHigh, pt[2], 0.7, 1);
            }

            int index = 0;
            uint ln = 0;
            //标注连接
            if (JoinCount() > 0)
            {
                for (int i = 0; i < JoinCount(); i++)
                {
                    ln = mJoins[i].Position;
                    index = 0;
                    // Converts the join's along-bar position into a segment index and an offset
                    // within that segment. Example: segments 1000 and 500 with Position 1200 stop
                    // at index 1 with ln = 200.
                    while (index < dats.Length && ln > dats[index].PF)
                    {
                        ln -= dats[index].PF;
                        index++;
                    }
                    // A position beyond the bar's total length stops the loop, so this join and
                    // all later ones in the array are not drawn.
                    if (index == dats.Length)
                    {
                        break;
                    }
                    // ln - PF is at most zero. The point is found by stepping back from the
                    // segment's end vertex. In the example, 200 - 500 = -300 gives the point 200
                    // past vertex 1.
                    Point2d pf = dats[index].PT + dats[index].V * (int)(ln - dats[index].PF);
                    mJoins[i].Draw(g, pf, dats[index].V, mLineWidth);
                    // Join entries carry the join index (0 or more) as ID and the join's extent as
                    // LEN. Vertex entries have negative IDs.
                    js.Add(new MDT(pf, dats[index].V, mJoins[i].Position, mJoins[i].mLen, i));
                }
            }

            // After sorting, vertex ends and joins interleave by distance, so each length label
            // covers the stretch since the previous entry.
            js.Sort(delegate (MDT a, MDT b) { return a.PF.CompareTo(b.PF); });
            ln = 0;
            uint ls = 0;
            var dc = LengthTextHigh;
            // A length text height below 2 suppresses all length labels. Joins and the JBZJ label
            // are still drawn.
            if (dc < 2)
            {
                return;
            }
            for (int i = 0; i < js.Count; i++)
            {
                // Each stretch is labelled at its midpoint, on the opposite side of the bar from
                // the JBZJ text. Half of each neighbouring join's extent is added to the stretch
                // length.
                uint len = js[i].PF - ln;
                Point2d pf = js[i].PT - js[i].V * (len / 2.0);
                ln = js[i].PF;


                Vector2d v = js[i].V * Geometry.Reading(js[i].V);
                pf = pf - v.Rotate90() * (dStep + dc);

                if (ls > 0)
                {
                    // Worked case: segments 1000 and 500 with a join at 1200 of length 400. Sorted
                    // PF values are 1000, 1200, 1500. The labels read 1000, 200 + 200 = 400 and
                    // 300 + 200 = 500.
                    len += ls / 2;
                }
                ls = js[i].LEN;
                if (js[i].LEN > 0)
                {
                    len += js[i].LEN / 2;
                }


                // The copy's PF is replaced by the shown length. ReceiveInput's MDT branch
                // computes the change as the typed value minus this PF.
                MDT mt = js[i];
                mt.PF = len;
                g.EditText(mt);
                g.DrawString(len.ToString(), pf.To3d(), dc, v.Angle(), 0.7, 1);
            }
        }

        /// <summary>
        /// 修正连接 保证标注连接时不溢出
        /// </summary>
        private void ErrorJoin()
        {
            if (Count < 2 || JoinCount() == 0)
            {
                return;
            }
            // The joins are sorted first, so the neighbour test below compares each join with the
            // one kept just before it in array order.
            mJoins.Sort();
            MDT[] dats = new MDT[Count - 1];
            List<MDT> js = new List<MDT>(JoinCount() + Count);
            JiDat(out dats, js);

            // Returns the index of the first cumulative entry whose running length is at least lk.
            // It returns -1 when lk is 0 or past the bar's end, and such joins are removed.
            Func<uint, int> JoinIndex = delegate (uint lk)
            {
                uint start = 0;
                for (int i = 0; i < js.Count; i++)
                {
                    if (lk > start && lk <= js[i].PF)//len>start
                    {
                        return i;
                    }
                }
                return -1;
            };

            // -2 matches no segment index, so the first kept join is never tested for overlap.
            int plast = -2;
            int fst = 0;
            int end = 0;
            for (int i = 0; i < JoinCount(); i++)
            {
                int index = JoinIndex(mJoins[i].Position);

                if (index < 0)
                {
                    // i-- makes the loop re-examine the join that moved into slot i after the
                    // removal.
                    RemoveJoin(i--);
                }
                else
                {
                    // len1 is the segment's length and dc its starting distance along the bar, so
                    // len is the join's position within the segment and p1..p2 its extent.
                    int len1 = (int)dats[index].PF;
                    int dc = (int)(js[index].PF - dats[index].PF);
                    int len = (int)mJoins[i].Position - dc;
                    int p1 = len - mJoins[i].mLen / 2;
                    int p2 = len + mJoins[i].mLen / 2;
                    // A join must sit inside one segment with 50 units clear at both ends.
                    // Example: on a 1000-long segment, a join at 100 of length 200 has p1 = 0, and
                    // 0 - 50 < 0, so it is removed.
                    if (p1 - 50 < 0 || p2 + 50 > len1)
                    {
                        RemoveJoin(i--);
                    }
                    else if (plast == index && Math.Max(p1, fst) < Math.Min(p2, end) + 50)
                    {
                        RemoveJoin(i--);
                    }
                    else
                    {
                        fst = p1; end = p2;
                        plast = index;
                    }
                }
            }

        }

        /// <summary>
        /// 获取位置et处的累计长度 包括et 0 when Count==0
        /// </summary>
        /// <param name="et"></param>
        /// <returns></returns>
        public uint GetLength(int et)
        {
            if (Count == 0)
            {
                return 0;
            }
            // Negative et counts from the end, so -1 means the last vertex. Each segment length is
            // truncated before summing. For (0,0),(300,0),(300,400), both GetLength(2) and
            // GetLength(-1) return 700, and GetLength(0) returns 0.
            if (et < 0)
            {
                et = et + Count;
            }
            uint ln = 0;
            for (int i = 1; i <= et; i++)
            {
                ln += (uint)(GetPoint(i) - GetPoint(i - 1)).Length();
            }
            return ln;
        }

        /// <summary>
        /// 删除标注连接
        /// </summary>
        /// <param name="index"></param>
        public void RemoveJoin(int index)
        {
            if (mJoins == null)
            {
                return;
            }
            mJoins.Remove(index);
        }

        /// <summary>
        /// 返回连接数目
        /// </summary>
        /// <returns></returns>
        public int JoinCount()
        {
            if (mJoins != null)
            {
                return mJoins.Count;
            }
            else
            {
                return 0;
            }
        }

        /// <summary>
        /// Applies in-place edited text. A string tag selects the start hook, end hook, JBZJ or
        /// name by its first character. An MDT tag from a length label changes either a segment
        /// length or a join position.
        /// </summary>
        public override bool ReceiveInput(string txt, object data)
        {
            if (data is string)
            {
                string st = (string)data;
                if (st[0] == 'L')
                {
                    if (GetLHook().ReceiveInput(txt, st[1]))
                    {
                        // The hook is set again after editing so that any SetLHook override sees
                        // the change.
                        SetLHook(GetLHook());
                        return true;
                    }
                    else
                    {
                        return false;
                    }
                }
                else if (st[0] == 'R')
                {
                    if (GetRHook().ReceiveInput(txt, st[1]))
                    {
                        SetRHook(GetRHook());
                        return true;
                    }
                    else
                    {
                        return false;
                    }
                }
                else if (st[0] == 'J')
                {
                    // The text is converted with ToABC before parsing. If nothing parses, control
                    // falls through and the method returns false.
                    txt = Steel.JB.ToABC(txt);
                    var jb = Steel.SLJBZJ.Extract(ref txt);
                    if (jb != null)
                    {
                        SetJBZJ((Steel.SLJBZJ)jb);
                        return true;
                    }
                }
                else if (st[0] == 'N')
                {
                    Name = txt;
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else if (data is MDT)
            {
                // The typed number is compared with the MDT's PF, which DrawJoin set to the length
                // it displayed.
                uint l = (uint)Text.Val(txt);
                MDT mlt = (MDT)data;
                // A negative ID marks a segment end. Lengths under 50 are refused. Otherwise that
                // vertex and all later ones move along the segment direction by the difference.
                if (mlt.ID < 0)
                {
                    if (l < 50)
                    {
                        return false;
                    }
                    mlt.ID = -mlt.ID;
                    int dc = (int)(l - mlt.PF);
                    MovePoint(mlt.ID, mlt.V, dc);
                    ErrorJoin();
                    return true;
                }
                // A join label edit shifts this join and every later one in the array by the same
                // amount, then ErrorJoin drops any that no longer fit.
                if (l != mlt.PF)
                {
                    JOIN joindat = mJoins[mlt.ID];
                    int dc = (int)(l - mlt.PF);
                    for (int i = mlt.ID; i < JoinCount(); i++)
                    {
                        joindat = mJoins[i];
                        // A negative dc cast to uint wraps, and the uint addition wraps back, so
                        // the net effect is subtraction.
                        joindat.Position += (uint)dc;
                        mJoins[i] = joindat;
                    }
                    ErrorJoin();
                    return true;
                }

            }
            return false;
        }

        /// <summary>
        /// Moves vertex t and all after it by len along v. Joins at or beyond vertex t's original
        /// distance shift with them. Example: lengthening the first segment from 1000 to 1200 moves
        /// those joins by 200.
        /// </summary>
        private void MovePoint(int t, Vector2d v, int len)
        {
            uint l = GetLength(t);
            for (int i = 0; i < JoinCount(); i++)
            {
                JOIN j = mJoins[i];
                if (j.Position >= l)
                {
                    j.Position = j.Position + (uint)len;
                    mJoins[i] = j;
                }
            }
            for (int i = t; i < Count; i++)
            {
                SetPoint(i, GetPoint(i) + v * len);
            }
        }

        /// <summary>
        /// The grip order is the label anchor, then one grip per join tagged with its index, then
        /// one per vertex tagged -(index+1). Vertex 0 is therefore -1 and never collides with join
        /// 0.
        /// </summary>
        public override void GetGripPoints(List<Grip> grips)
        {
            if (Count < 2) return;
            var pt = JBpoint(null);
            grips.Add(new Grip(this, new Point3d(pt[0], pt[1], 0), "7524".Int()));
            if (JoinCount() > 0)
            {
                MDT[] dats = new MDT[Count - 1];
                JiDat(out dats, null);
                int index = 0;
                uint ln = 0;
                for (int i = 0; i < JoinCount(); i++)
                {
                    ln = mJoins[i].Position;
                    index = 0;
                    while (index < dats.Length && ln > dats[index].PF)
                    {
                        ln -= dats[index].PF;
                        index++;
                    }
                    if (index == dats.Length)
                    {
                        break;
                    }
                    Point2d pf = dats[index].PT + dats[index].V * (int)(ln - dats[index].PF);
                    // The join point is located with the same segment walk DrawJoin uses. Joins
                    // past the bar's end get no grip.
                    grips.Add(new Grip(this, pf.To3d(), i));
                }
            }
            for (int i = 0; i < Count; i++)
            {
                grips.Add(new Grip(this, GetPoint(i).To3d(), -i - 1));
            }
        }

        /// <summary>
        /// Int tags are handled by sign. A negative tag is a vertex grip, and the vertex takes the
        /// dropped point. A non-negative tag is a join, which snaps to the nearest projection onto
        /// the bar.
        /// </summary>
        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            if (g.Data is Int32)
            {
                int i = (Int32)g.Data;
                if (i < 0)
                {
                    i = -i;
                    Point2d p = (g.Point + offset).To2d();
                    SetPoint(i - 1, p);
                    ErrorJoin();
                    return;
                }
                Point2d pt = (g.Point + offset).To2d();
                LATELY dtt = new LATELY();
                // A return of 0 means the point projects onto no segment, and the join is left
                // unchanged.
                uint ln = LatelyPoint(pt, ref dtt);
                if (ln > 0)
                {
                    JOIN jj = mJoins[i];
                    jj.Position = dtt.Position;
                    mJoins[i] = jj;
                    ErrorJoin();
                    return;
                }
            }
            else if (g.Data is string)
            {
                string st = (string)g.Data;
                if (st[0] == 'J')
                {
                    Point2d pt = (g.Point + offset).To2d();
                    LATELY dtt = new LATELY();
                    uint ln = LatelyPoint(pt, ref dtt);
                    if (ln > 0)
                    {
                        // The dropped point's along-bar distance becomes a percentage of the
                        // total. Example: 1500 on a 3000-long bar gives TextPoint 50.
                        double i = dtt.Position / (double)ln * 100;
                        i = Math.Truncate(i);
                        TextPoint = (byte)i;
                        if (TextPoint < 0)
                        {
                            TextPoint = 1;
                        }
                        if (TextPoint > 100)
                        {
                            TextPoint = 100;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// One candidate projection for LatelyPoint: ID is the segment's end vertex index, Position
        /// the along-bar distance, D the perpendicular distance, PT the foot point and V the unit
        /// direction.
        /// </summary>
        private struct LATELY
        {
            internal int ID;
            internal uint Position;
            internal double D;
            internal Point2d PT;
            internal Vector2d V;

        }

        /// <summary>
        /// Projects pf onto every segment and picks the one with the smallest perpendicular
        /// distance. The result goes into dt. The return value is the truncated total bar length,
        /// or 0 when fewer than two points exist or no segment is hit.
        /// </summary>
        private uint LatelyPoint(Point2d pf, ref LATELY dt)
        {
            if (Count < 2)
            {
                return 0;
            }
            List<LATELY> js = new List<LATELY>();
            double tln = 0;
            for (int i = 1; i < Count; i++)
            {
                Vector2d v = GetPoint(i) - GetPoint(i - 1);
                double len = v.Length();
                v = v.Normal();

                double di = v * (pf - GetPoint(i - 1));
                // The range is half-open, so a point projecting exactly onto a segment's end
                // vertex counts for the next segment, and one beyond the last vertex is not
                // matched.
                if (di >= 0 && di < len)
                {
                    LATELY pp = new LATELY();
                    pp.ID = i;
                    pp.Position = (uint)(tln + di);
                    pp.D = Math.Abs(v.Rotate90() * (pf - GetPoint(i - 1)));
                    // The distance is truncated to whole units before the foot point is placed, so
                    // PT can lie up to one unit short of the exact projection.
                    pp.PT = GetPoint(i - 1) + v * (uint)di;
                    pp.V = v;
                    js.Add(pp);
                }
                tln += len;
            }
            if (js.Count > 0)
            {
                js.Sort(delegate (LATELY a, LATELY b) { return a.D.CompareTo(b.D); });
                dt = js[0];
                return (uint)tln;
            }
            return 0;
        }

        #endregion

        #region 钢筋

        /// <summary>
        /// Axis-aligned box of all vertices. Needs at least one point.
        /// </summary>
        private Bound2d getBound()
        {
            Bound2d bd = new Bound2d(GetPoint(0));
            for (int i = 1; i < Count; i++)
            {
                bd.Add(GetPoint(i));
            }
            return bd;
        }

        /// <summary>
        /// pick line
        /// </summary>
        /// <param name="start"></param>
        /// <param name="v"></param>
        /// <param name="len"></param>
        /// <param name="sp"></param>
        /// <param name="ep"></param>
        /// <returns></returns>
        private bool Pick_1(Point2d start, Vector2d v, double len, Point2d sp, Point2d ep)
        {
            // Tests whether the segment sp-ep lies within 30 units of the line through start along
            // v, and whether its projection overlaps the 0..len stretch of that line.
            Vector2d v1 = v.Rotate90();
            double ab = Math.Abs(v1 * (sp - start));
            if (ab > 30)
            {
                return false;
            }
            double ab1 = Math.Abs(v1 * (ep - start));
            if (ab1 > 30)
            {
                return false;
            }

            ab = v * (sp - start);
            ab1 = v * (ep - start);
            if (ab > ab1)
            {
                Utility.Swap(ref ab, ref ab1);
            }
            if (Math.Max(ab, 0) > Math.Min(ab1, len))
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// 判断是否在一条直线上
        /// </summary>
        /// <param name="steel"></param>
        /// <returns></returns>
        public bool Collinear(Steel2D steel)
        {

            // The bounding boxes must overlap first. After that, any segment of this bar that
            // passes Pick_1 against any segment of the other bar makes the result true.
            Bound2d bd1 = getBound();
            Bound2d bd2 = steel.getBound();
            if (Math.Max(bd1.X1, bd2.X1) > Math.Min(bd1.X2, bd2.X2))
            {
                return false;
            }
            if (Math.Max(bd1.Y1, bd2.Y1) > Math.Min(bd1.Y2, bd2.Y2))
            {
                return false;
            }

            for (int i = 1; i < Count; i++)
            {
                Vector2d v = GetPoint(i) - GetPoint(i - 1);
                Vector2d v1 = v.Normal();
                double len = v.Length();
                for (int j = 1; j < steel.Count; j++)
                {
                    if (Pick_1(GetPoint(i - 1), v1, len, steel.GetPoint(j - 1), steel.GetPoint(j)))
                    {
                        return true;
                    }
                }
            }
            return false;

        }

        /// <summary>
        /// Writes schedule data into bok. A bar without joins is first offered to GetBook_2's
        /// single-shape forms. Otherwise the output lists points, join info and stretch lengths for
        /// the start hook, the bar and the end hook in order.
        /// </summary>
        public void GetBook(Earth.Book.BookOutput bok)
        {
            if (Count < 2)
            {
                return;
            }
            bok.SLJBZJ = GetJBZJ();
            if (this.JoinCount() == 0)
            {
                if (GetBook_2(bok))
                {
                    return;
                }
            }
            MDT[] dats = new MDT[Count - 1];
            List<MDT> js = new List<MDT>(JoinCount() + Count);
            JiDat(out dats, js);
            int index = 0;
            uint len = 0;
            //标注连接
            if (JoinCount() > 0)
            {
                for (int i = 0; i < JoinCount(); i++)
                {
                    len = mJoins[i].Position;
                    index = 0;
                    while (index < dats.Length && len > dats[index].PF)
                    {
                        len -= dats[index].PF;
                        index++;
                    }
                    if (index == dats.Length)
                    {
                        break;
                    }
                    Point2d pf = dats[index].PT + dats[index].V * (int)(len - dats[index].PF);
                    js.Add(new MDT(pf, dats[index].V, mJoins[i].Position, mJoins[i].mLen, i));
                }
            }

            // The same merge and sort as DrawJoin, so the lengths written here match the labels
            // drawn on screen.
            js.Sort(delegate (MDT a, MDT b) { return a.PF.CompareTo(b.PF); });
            List<Point2d> pts;
            if (GetLHook() != null && GetLHook().Count > 0)
            {
                pts = new List<Point2d>();
                GetLHook().GetPoints(pts, this[0], (this[0] - this[1]).Normal(), true);
                if (pts.Count > 0)
                {
                    for (int i = 0; i < pts.Count; i++)
                    {
                        bok.AddPoint(pts[i].X, pts[i].Y);
                        bok.AddJentou("", 0);
                        // Start hook lengths are requested with negative indices -1, -2 and so on,
                        // one per emitted point. The end hook below uses 0, 1 and so on.
                        bok.AddLength(GetLHook().Length(-(i + 1)));
                    }
                }
            }
            len = 0;
            uint ls = 0;
            // The first vertex is written with no length. Each later entry adds a point, an empty
            // join record or the join's own data, and the stretch length.
            Point2d start = this.GetPoint(0);
            bok.AddPoint(start.X, start.Y);
            bok.AddJentou("", 0);
            for (int i = 0; i < js.Count; i++)
            {
                uint rs = js[i].PF - len;
                start = js[i].PT;
                bok.AddPoint(start.X, start.Y);

                len = js[i].PF;
                if (js[i].ID < 0)
                {
                    bok.AddJentou("", 0);
                }
                else
                {
                    mJoins[js[i].ID].GetBook(bok);
                }

                if (ls > 0)
                {
                    rs += ls / 2;
                }
                ls = js[i].LEN;
                if (js[i].LEN > 0)
                {
                    rs += js[i].LEN / 2;
                }
                // The stretch length includes half of each adjoining join's extent, as in
                // DrawJoin's labels.
                bok.AddLength((Steel.LENGTH)(int)rs);
            }
            if (GetRHook() != null && GetRHook().Count > 0)
            {
                Vector2d pdir1 = this[-1] - this[-2];
                pts = new List<Point2d>();
                GetRHook().GetPoints(pts, this[-1], pdir1.Normal(), false);
                if (pts.Count > 0)
                {
                    for (int i = 0; i < pts.Count; i++)
                    {
                        bok.AddPoint(pts[i].X, pts[i].Y);
                        bok.AddJentou("", 0);
                        bok.AddLength(GetRHook().Length(i));
                    }
                }
            }

        }

        /// <summary>
        /// 尝试应用简化规则
        /// </summary>
        /// <param name="bok"></param>
        /// <returns></returns>
        private bool GetBook_2(Earth.Book.BookOutput bok)
        {
            // Hooks with no bends count as absent here.
            SteelHook lhook = this.GetLHook();
            SteelHook rhook = this.GetRHook();
            if (lhook != null && lhook.Count == 0)
                lhook = null;
            if (rhook != null && rhook.Count == 0)
                rhook = null;
            // Only two-point bars qualify. A straight bar with no hooks yields one shape code and
            // its length. A single one-bend hook at one end yields a code chosen by the bend's
            // sign.
            if (this.mPoints.Length == 2)
            {
                int length;
                Vector2d v = this.mPoints[0] - this.mPoints[1];
                length = (int)v.Length();
                if (lhook == null && rhook == null)
                {
                    bok.AddBH("7530".Int());
                    bok.AddLength((Steel.LENGTH)length);
                    return true;
                }
                else if (lhook != null && rhook == null)
                {
                    if (lhook.Count == 1)
                    {
                        // An angle with magnitude strictly between 88 and 92 counts as a
                        // right-angle bend. A magnitude below 89 outside that band is an inclined
                        // bend, and its angle goes into BeiZhu. Exactly 88 is therefore inclined,
                        // and 92 or more returns false.
                        if (Math.Abs(lhook[0].Angle) < 92 && Math.Abs(lhook[0].Angle) > 88)
                        {
                            //90度弯钩
                            bok.AddBH(lhook[0].Angle >= 0 ? "7542".Int() : "7554".Int());
                            bok.AddLength(lhook[0].Length);
                            bok.AddLength(length, 0);
                            return true;
                        }
                        else if (Math.Abs(lhook[0].Angle) < 89)
                        {
                            //斜弯钩
                            bok.AddBH(lhook[0].Angle >= 0 ? "7566".Int() : "7578".Int());
                            bok.AddLength(lhook[0].Length);
                            bok.AddLength(length, 0);
                            bok.BeiZhu = Math.Abs(lhook[0].Angle) + "7590".Int();
                            return true;
                        }
                    }
                }
                else if (lhook == null && rhook != null)
                {
                    if (rhook.Count == 1)
                    {
                        if (Math.Abs(rhook[0].Angle) < 92 && Math.Abs(rhook[0].Angle) > 88)
                        {
                            //90度弯钩
                            bok.AddBH(rhook[0].Angle >= 0 ? "7596".Int() : "7608".Int());
                            bok.AddLength(length, 0);
                            bok.AddLength(rhook[0].Length);
                            return true;
                        }
                        else if (Math.Abs(rhook[0].Angle) < 89)
                        {
                            //斜弯钩
                            bok.AddBH(rhook[0].Angle >= 0 ? "7620".Int() : "7632".Int());
                            bok.AddLength(length, 0);
                            bok.AddLength(rhook[0].Length);
                            bok.BeiZhu = Math.Abs(rhook[0].Angle) + "7644".Int();
                            return true;
                        }
                    }
                }

            }
            return false;
        }

        /// <summary>
        /// 固定接头
        /// </summary>
        /// <param name="dc"></param>
        public static void PlaceJoin(object dc)
        {
            // The edit is bracketed by StartRecord and EndRecord, and a RevokeModify for the bar
            // is added before any change.
            Editor ed = (Editor)dc;
            ed.ClearSeleEntityS();
            var pr = ed.SelectEntity(
                "7650".Int(),
                 delegate (Entity en) { return en is Steel2D; });
            if (pr.Status != PromptStatus.OK)
            {
                return;
            }
            Steel2D steel = (Steel2D)pr.Value;
            LATELY tl = new LATELY();
            // The picked point must project onto the bar and lie within 50 units of its foot
            // point, otherwise nothing changes.
            uint ln = steel.LatelyPoint(pr.Point.To2d(), ref tl);
            if (ln == 0)
            {
                return;
            }
            Vector2d v = tl.PT - pr.Point.To2d();
            if (v.Length() > 50)
            {
                return;
            }
            ushort jlen = JOIN.J_Len(pr.Value);

            ed.StartRecord();
            ed.AddRecord(new RevokeModify(steel));
            bool found = false;
            if (steel.JoinCount() > 0)
            {
                for (int i = 0; i < steel.JoinCount(); i++)
                {
                    // A pick within half a join's length plus 50 of that join re-types the
                    // existing join. Example: a join at 2000 of length 400 accepts picks from 1750
                    // to 2250.
                    int len = steel.mJoins[i].mLen / 2 + 50;
                    int lk = (int)steel.mJoins[i].Position;
                    int lk1 = (int)tl.Position;
                    if (lk1 >= lk - len && lk1 <= lk + len)
                    {
                        JOIN jitem = steel.mJoins[i];
                        jitem.mType = JOIN.J_Type;
                        jitem.mLen = jlen;
                        steel.mJoins[i] = jitem;
                        found = true;
                        break;
                    }
                }
            }
            // A new join goes through ErrorJoin at once, so it may be dropped if it lacks the
            // 50-unit clearance or crowds a neighbour.
            if (!found)
            {
                steel.AddJoin(JOIN.J_Type, jlen, (int)tl.Position);
                steel.ErrorJoin();
            }
            ed.Created(steel);
            ed.Commit();
            ed.EndRecord();
            ed.Draw();
        }

        #endregion

        #region struct MDT

        //单段
        struct MDT
        {
            internal Point2d PT;//钢筋段节点坐标
            internal Vector2d V;//线段长度方向
            internal uint PF;//线段累计长度
            internal uint LEN;//连接长度
            internal int ID;//标注连接ID ID<0 本段线段的结束端

            /// <summary>
            /// len is widened from ushort to uint. Vertex entries pass 0, so only join entries add
            /// extent halves to length labels.
            /// </summary>
            internal MDT(Point2d pt, Vector2d v, uint pf, ushort len, int id)
            {
                this.PT = pt;
                this.V = v;
                this.PF = pf;
                this.LEN = len;
                this.ID = id;
            }
        }
        #endregion
    }
}
