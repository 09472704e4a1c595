/*
 * Sorts drawing entities into two groups of geometry by layer, turns them into IdenLine segments,
 * ArcStu arcs, ZhuStu circles and closed point loops, and parses DbText into IdenJM section
 * labels. StartGetEntity or ZhuEnts fill the zhu collections and end in calcZhu, which merges
 * collinear pieces, chains touching segments into loops and hands arcs to ArcClass and NewColumn.
 * LiangEnts, SetLiangJieMian and CalcLiang then build the liang lines and a width range, and
 * BreakLiangLine cuts those lines against the finished zhu lines. State is held in the instance
 * lists, so zhu extraction has to run before the liang steps that read ZhuLine, ZhuLineS or
 * ListJz.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using Snow;
using ThSnowIOMain = Snow;
using CLRObject = System.Object;
using DbEntity = Snow.Entity;
using LineEntity = Snow.DbLine;
using Arc = Snow.DbArc;
using Circle = Snow.DbCircle;
using P3d = Snow.Point3d;
using P2d = Snow.Point2d;
using L2d = Snow.SegmentLine2d;
using MText = Snow.DbText;
namespace Template
{
    /// <summary>
    /// Holds every intermediate list of the extraction, so one instance serves one pass over a
    /// drawing.
    /// </summary>
    public class GetEntity
    {
        /// <summary>
        /// Passed on to each ArcClass and NewColumn this class creates.
        /// </summary>
        public ThSnowIOMain.SnowDraw draw;
        /// <summary>
        /// Layer names that route an entity to zhu extraction; liangLayers must be set before
        /// StartGetEntity, because Liang calls Contains on it.
        /// </summary>
        List<String> zhuLayers;
        List<String> liangLayers;
        /// <summary>
        /// Returns the DbText items of ents in their original order; the line, polyline, circle and
        /// arc items gathered here are not part of the result.
        /// </summary>
        public static List<DbText> GetShiBieEnts(List<DbEntity> ents)
        {
            var list = new List<DbEntity>();
            var txtList = new List<DbText>();
            ents.ForEach(e =>
            {
                if (e is DbLine || e is DbPolyline || e is DbCircle || e is DbArc)
                    list.Add(e);
                else if (e is DbText)
                    txtList.Add((DbText)e);
            });
            ents = list.ToList();
            return txtList;
        }
        /// <summary>
        /// Sorts a single entity into whichever of the caller's two lists matches its type; any
        /// other entity type is dropped.
        /// </summary>
        public static void GetShiBieEnts(DbEntity e, List<DbEntity> ents, List<DbText> txtList)
        {
            //1-1 实体
            if (e is DbLine || e is DbPolyline || e is DbCircle || e is DbArc)
                ents.Add(e);
            else if (e is DbText)
                txtList.Add((DbText)e);
        }
        public GetEntity()
        {

        }
        /// <summary>
        /// Expects element 0 to hold the zhu layers and element 1 the liang layers; any other
        /// element type makes the cast throw.
        /// </summary>
        public GetEntity(List<Object> TuZhiSet)
        {
            zhuLayers = (List<String>)TuZhiSet[0];
            liangLayers = (List<String>)TuZhiSet[1];
        }
        public void SetLyers(List<String> zLayers, List<String> lLayers)
        {
            zhuLayers = zLayers;
            liangLayers = lLayers;
        }
        /// <summary>
        /// -1 marks "no width known yet"; CalcLiang checks for this pair of values.
        /// </summary>
        double max_W = -1;
        double min_W = -1;
        /// <summary>
        /// One array of filtered segments per non-zhu line or polyline, later passed to
        /// IdenJM.BangDingTagLine.
        /// </summary>
        List<IdenLine[]> ListJz = new List<IdenLine[]>();
        /// <summary>
        /// Widens the stored maximum by 51, e.g. after SetW(300) this gives 351 and Min_W gives
        /// 249.
        /// </summary>
        public double Max_W
        {
            get
            {
                return max_W + 51;
            }
        }
        public double Min_W
        {
            get
            {
                return min_W - 51;
            }
        }
        /// <summary>
        /// Sets both bounds to one value, so Max_W and Min_W then form a band of ±51 around it.
        /// </summary>
        public void SetW(double value)
        {
            max_W = value;
            min_W = value;
        }
        /// <summary>
        /// Once EHelp.Data3 passes 10, the step counter is reset to 0 in both the saved model and
        /// EHelp and the config is saved, and false is returned; otherwise it returns true.
        /// </summary>
        public static bool LoadStep()
        {
            if (EHelp.Data3 > 10)
            {
                var step = EStep.GetModel();
                step.Data3 = 0;
                EHelp.Data3 = step.Data3;
                step.SaveConfig();
                return false;
            }
            else
                return true;
        }
        /// <summary>
        /// Round zhu shapes found as circles or as two-vertex polylines whose vertices have
        /// non-zero C.
        /// </summary>
        public List<ZhuStu> ListCirZhu = new List<ZhuStu>();
        public List<ArcStu> listArcZhu = new List<ArcStu>();
        List<ArcHelp> ListArcZhu = new List<ArcHelp>();
        public List<ArcStu> listArcLiang = new List<ArcStu>();
        public List<IdenJM> LLTxt = new List<IdenJM>();
        public List<IdenJM> JieMianText = new List<IdenJM>();
        /// <summary>
        /// Each entry is the vertex list of one closed zhu outline; calcZhu merges them at the end.
        /// </summary>
        public List<List<Point2d>> ZhuPoints = new List<List<Point2d>>();
        public List<IdenLine> ZhuLine = new List<IdenLine>();
        /// <summary>
        /// Segments belonging to closed zhu outlines, kept apart from the open segments in ZhuLine.
        /// </summary>
        public List<IdenLine> ZhuLineS = new List<IdenLine>();
        /// <summary>
        /// Entities on a zhu layer go through getLines in zhu mode; everything else goes through
        /// Liang, which also fills ListJz. calcZhu then runs on the collected zhu geometry.
        /// </summary>
        public void StartGetEntity(List<DbEntity> allEnt)
        {
            foreach (var ent in allEnt)
            {
                if (zhuLayers != null && zhuLayers.Contains(ent.Layer))
                    getLines(ent, ZhuLine, listArcZhu, true);
                else
                    Liang(ent, LiangLines);
            }
            calcZhu();
        }
        /// <summary>
        /// The two fill passes must run before PerfectJM, so that each named label already has both
        /// W and H when it is completed against the other labels and LLTxt.
        /// </summary>
        private void CalcJieMian(bool bangDing)
        {
            setJieMie();
            setJieMie_1();
            var F1 = JieMianText.Where(F => !string.IsNullOrEmpty(F.LName)).ToList();
            for (int i = 0; i < JieMianText.Count; i++)
            {
                if (string.IsNullOrEmpty(JieMianText[i].LName)) continue;
                //计算四类配筋时不绑定标注线 否则执行绑定标注线
                if (bangDing) JieMianText[i].BangDingTagLine(ListJz);
                JieMianText[i].PerfectJM(JieMianText, LLTxt);
            }
            // Drops labels whose width is positive but below 51; zero widths are kept.
            JieMianText.RemoveAll(F =>
            {
                if (F.W > 0 && F.W < 51) return true;
                else return false;
            });
        }
        /// <summary>
        /// 根据 简名 配筋 过滤截面文字
        /// </summary>
        private void setJieMie()
        {
            // Only named labels that lack W or H are filled. Each one takes the sizes of the
            // matching label with the smallest PxJL, and that label is removed so it cannot be
            // used twice.
            var ts = JieMianText.Where(F => !string.IsNullOrEmpty(F.LName) && (F.H == 0 || F.W == 0)).ToList();
            if (ts.Count == 0) return;
            for (int i = 0; i < ts.Count; i++)
            {
                var l = ts[i];
                var list = JieMianText.Where(F => l.GetJm(F))
                    .OrderBy(F => F.PxJL).ToList();
                if (list.Count > 0)
                {
                    var ent = list[0];
                    l.W = ent.W;
                    l.H = ent.H;
                    JieMianText.Remove(ent);
                }
            }
            // PxJL is only meaningful within one pass, so it is cleared before setJieMie_1 orders
            // by it again.
            JieMianText.ForEach(F => F.PxJL = 0);
        }
        /// <summary>
        /// 根据 简名 配筋 过滤截面文字
        /// </summary>
        private void setJieMie_1()
        {
            // Same pass as setJieMie, but the match comes from GetJm_1, so it only sees labels
            // still unfilled after the first pass.
            var ts = JieMianText.Where(F => !string.IsNullOrEmpty(F.LName) && (F.H == 0 || F.W == 0)).ToList();
            if (ts.Count == 0) return;
            for (int i = 0; i < ts.Count; i++)
            {
                var l = ts[i];
                var list = JieMianText.Where(F => l.GetJm_1(F))
                    .OrderBy(F => F.PxJL).ToList();
                if (list.Count > 0)
                {
                    var ent = list[0];
                    l.W = ent.W;
                    l.H = ent.H;
                    JieMianText.Remove(ent);
                }
            }
            JieMianText.ForEach(F => F.PxJL = 0);
        }
        /// <summary>
        /// Converts one entity into segments or arcs. With isz set, round shapes and closed
        /// polylines are routed to the zhu collections instead of the given list.
        /// </summary>
        private void getLines(DbEntity Ent, List<IdenLine> List, List<ArcStu> arcList, bool isz = false)
        {
            //2-1提取饿线
            if (Ent is LineEntity)
            {
                var line = IdenLine.Create((LineEntity)Ent);
                if (line != null)
                    List.Add(line);
            }
            else if (Ent is DbPolyline)
            {
                var pl = (DbPolyline)Ent;
                // Segment count of an open polyline; for a polyline marked closed it is raised by
                // one so the closing segment is also created.
                int k = pl.PointCount - 1;
                // When a three-vertex polyline repeats its first point, the third vertex is used
                // as the far end, so the chord below still spans the shape.
                var P_S = pl.P_Point(0);
                var P_E = pl.P_Point(1);
                //1-1
                if (ECommon.PtSame(P_S.To2d(), P_E.To2d(), 2) && pl.PointCount == 3)
                    P_E = pl.P_Point(2);
                //1-2
                if (isz && pl.PointCount > 1 && P_S.C != 0 && P_E.C != 0)
                {
                    var ss = new L2d(P_S.To2d(), P_E.To2d());
                    // With both C values above 0.99 the chord is taken as a diameter, so the
                    // circle is centred at its midpoint with half its length as radius.
                    if (P_S.C > 0.99 && P_E.C > 0.99)
                    {
                        ListCirZhu.Add(new ZhuStu(ss.MidPoint(), ECommon._1(ss.Length() * 0.5)));
                    }
                    else
                    {
                        // Otherwise a new chord is laid along the normal through the midpoint,
                        // offset by half-length times each end's C, and the circle is built on
                        // that chord instead.
                        var nor = ss.Normal();
                        var ptmid = ss.MidPoint();
                        var LL = ss.Length() * 0.5;
                        var ptS1 = ptmid + nor * (LL * P_E.C);
                        var ptE1 = ptmid - nor * LL * P_S.C;
                        ss = new L2d(ptS1, ptE1);
                        ListCirZhu.Add(new ZhuStu(ss.MidPoint(), ECommon._1(ss.Length() * 0.5)));
                    }
                }
                else
                {
                    var ls = pl.GetPoints().ToList();
                    // A polyline whose first and last points coincide within 3 counts as closed
                    // for routing, but k is not raised, so no extra closing segment is added.
                    var closed = pl.Colsed;
                    if (closed)
                        k++;
                    else
                    {
                        if (ECommon.PtSame(ls[0], ls.Last(), 3))
                            closed = true;
                    }
                    //没有直接闭合 但是删除重复后直接闭合的也要提取为柱
                    Action<List<IdenLine>> ac = ls1 =>
                    {
                        for (int j = 0; j < k; j++)
                        {
                            var line1 = IdenLine.Create(pl.Line(j).StartPoint, pl.Line(j).EndPoint);
                            if (line1 != null) ls1.Add(line1);
                        }
                    };
                    // Closed polylines in zhu mode keep their vertex list as an outline and their
                    // segments go to ZhuLineS; all others add segments to the given list.
                    if (isz && closed)
                    {
                        ZhuPoints.Add(ls);
                        ac(ZhuLineS);
                    }
                    else
                        ac(List);
                }
            }
            else if (Ent is Circle && isz)
            {
                // Circles are only taken in zhu mode; in liang mode a circle yields nothing.
                ListCirZhu.Add(new ZhuStu((Circle)Ent));
            }
            else if (Ent is DbArc)
            {
                // Arcs are kept in both modes, each in the arc list the caller passed in.
                var arc = new ArcStu((Arc)Ent);
                arcList.Add(arc);
            }
        }
        public List<IdenLine> LiangLines = new List<IdenLine>();
        /// <summary>
        /// Adds liang-layer geometry to lls, then for every non-zhu line or polyline stores a
        /// filtered segment group in ListJz.
        /// </summary>
        private void Liang(DbEntity F, List<IdenLine> lls)
        {
            if (liangLayers.Contains(F.Layer))
                getLines(F, lls, listArcLiang, false);
            // Zhu-layer entities reach here only when zhuLayers is null, so this return only fires
            // in that case.
            if (zhuLayers != null && zhuLayers.Contains(F.Layer)) return;
            if (F is DbLine || F is DbPolyline)//线集合
            {
                var ls = new List<IdenLine>();
                getLines(F, ls, listArcLiang, false);
                // With more than two segments, a group whose first and last segments share an
                // endpoint within 5 is treated as a closed figure and is not stored.
                if (ls.Count > 2)
                {
                    if (ECommon.PtSame(ls[0].SP, ls.Last().SP, 5))
                        return;
                    else if (ECommon.PtSame(ls[0].SP, ls.Last().EP, 5))
                        return;
                    else if (ECommon.PtSame(ls[0].EP, ls.Last().SP, 5))
                        return;
                    else if (ECommon.PtSame(ls[0].EP, ls.Last().EP, 5))
                        return;
                }
                if (ls.Count > 0)
                {
                    //过滤小线
                    ls.RemoveAll((fsl) =>
                    {
                        if (fsl == null) throw new ArgumentNullException("fsl");
                        // bw is the squared length, so segments shorter than about 15.84 (251) or
                        // longer than about 12649 (160000000) are removed.
                        var bw = Math.Pow(fsl.SP.X - fsl.EP.X, 2) + Math.Pow(fsl.SP.Y - fsl.EP.Y, 2);
                        if (bw < 251 || bw > 160000000)
                            return true;
                        else
                            return false;
                    });
                }
                // Groups that lost all their segments are not stored.
                if (ls.Count > 0)
                    ListJz.Add(ls.ToArray());
            }
        }
        /// <summary>
        /// 柱提取和处理完成 提取梁筋实体 SnowDraw.Ents
        /// </summary>
        public void LiangEnts(List<DbEntity> allEntitys)
        {
            // Rebuilds the liang lines from scratch, so lines left over from Liang are discarded.
            LiangLines = new List<IdenLine>();
            listArcLiang = new List<ArcStu>();
            foreach (var Ent in allEntitys)
            {
                getLines(Ent, LiangLines, listArcLiang, false);
            }
            // Each pair is offered to IdenLine.HeBing; when it returns true, line j is removed,
            // since line i absorbs it.
            for (int i = 0; i < LiangLines.Count; i++)
            {
                for (int j = 0; j < LiangLines.Count; j++)
                {
                    if (i == j) continue;
                    if (LiangLines[i].HeBing(LiangLines[j]))
                    {
                        LiangLines.RemoveAt(j);
                        // Removing an item before i shifts line i down one place, so i is
                        // decremented to keep pointing at the same line.
                        if (j < i)
                            i--;
                    }
                }
            }
        }
        /// <summary>
        /// 梁截面
        /// </summary>
        public void SetLiangJieMian(List<DbText> txtEnt, bool CalcJM = true)
        {
            // Texts that CEJieMian cannot parse are skipped.
            txtEnt.ForEach(F =>
            {
                var jm = IdenJM.CEJieMian(F);
                if (jm != null)
                    JieMianText.Add(jm);
            });
            CalcJieMian(CalcJM);
            // When CalcJM is false, labels are completed without binding tag lines and no width
            // range is computed.
            if (!CalcJM) return;
            var ls = JieMianText.Where(F => F.W > 0).Select(F => F.W).ToList();
            if (ls == null || ls.Count == 0) return;
            // Both bounds start at the first positive width and are then refined one width at a
            // time.
            min_W = max_W = ls[0];
            Random rd = new Random();
            for (int i = 0; i < ls.Count; i++)
            {
                // Passes the current width, the bounds and a random index below half the count (0
                // when there is a single width); only a four-element result replaces the bounds,
                // from its elements 0 and 2.
                var a = ECommon.NewForm(NewFrom, 2, ls[i],
                    new double[] { max_W, 0, min_W, 0 }, rd.Next(0, ls.Count / 2));
                if (a != null && a.Length == 4)
                {
                    max_W = a[0];
                    min_W = a[2];
                }
            }
        }
        /// <summary>
        /// 计算梁筋 获取梁筋实体数据
        /// </summary>
        public bool CalcLiang()
        {
            // Both bounds still -1 means neither SetW nor SetLiangJieMian produced a width, so
            // there is nothing to merge.
            if (min_W == -1 && max_W == -1) return false;
            var arcClass = new ArcClass() { draw = draw };
            // Uses the range widened by 51 on each side.
            arcClass.MergeLiang(listArcLiang, Max_W, Min_W);
            return true;
        }
        public List<IdenLine> LiangTypeZhuLines = new List<IdenLine>();
        /// <summary>
        /// 连梁梁型转换线模型 用于碰撞计算
        /// </summary>
        public void SetLiangTypeZhuLines(List<BeamShape> ents, bool isNew = true)
        {
            // With isNew false the new lines and arcs are appended to the previous ones.
            if (isNew)
            {
                LiangTypeZhuLines = new List<IdenLine>();
                LiangTypeZhuArcs = new List<Arc2d>();
            }
            foreach (var item in ents)
            {
                var ls = item.GetLines();
                if (ls == null || ls.Count == 0) continue;
                for (int i = 0; i < ls.Count; i++)
                {
                    // Only L2d and Arc2d pieces are kept; other curve types from GetLines are
                    // skipped.
                    if (ls[i] is L2d)
                    {
                        var l2 = (L2d)ls[i];
                        LiangTypeZhuLines.Add(new IdenLine(l2.StartPoint, l2.EndPoint));
                    }
                    else if (ls[i] is Arc2d)
                    {
                        LiangTypeZhuArcs.Add((Arc2d)ls[i]);
                    }
                }
            }
        }
        public List<Arc2d> LiangTypeZhuArcs = new List<Arc2d>();

        /// <summary>
        /// Resets the zhu lines and arc lists but not ZhuPoints or ListCirZhu, so repeated calls
        /// add to those two.
        /// </summary>
        public void ZhuEnts(List<DbEntity> allEntitys, bool isCalc = true)
        {
            ZhuLine = new List<IdenLine>();
            listArcZhu = new List<ArcStu>();
            ListArcZhu = new List<ArcHelp>();
            ZhuLineS = new List<IdenLine>();
            foreach (var Ent in allEntitys)
            {
                getLines(Ent, ZhuLine, listArcZhu, true);
            }
            if (isCalc) calcZhu();
        }
        /// <summary>
        /// 通过圆弧柱计算柱 list中随机长度小于的默认为直线柱，重新提取线并删除 通过圆弧提取出的线为柱实体
        /// </summary>
        private void calcZhu()
        {
            // Arc chains that ArcClass reports as not closed are broken into their SL segments,
            // added to ZhuLine and remembered in lshbing; only closed arc chains stay in
            // ListArcZhu.
            ArcClass arcClass = new ArcClass(listArcZhu);
            arcClass.draw = draw;
            ListArcZhu = arcClass.MergeZhu();
            var lshbing = new List<IdenLine>();
            for (int i = 0; i < ListArcZhu.Count; i++)
            {
                if (!ListArcZhu[i].IsClose)
                {
                    var lss = ListArcZhu[i].SL.Select(F => new IdenLine(F.StartPoint, F.EndPoint)).ToList();
                    ZhuLine.AddRange(lss);
                    lshbing.AddRange(lss);
                    ListArcZhu.RemoveAt(i--);
                }
            }
            // Each successful HeBing lengthens line i in place and deletes line j; the scan
            // restarts from 0 so the longer line can absorb lines it skipped earlier.
            for (int i = 0; i < ZhuLine.Count; i++)
            {
                var lZhu = ZhuLine[i];
                for (int j = i + 1; j < ZhuLine.Count; j++)
                {
                    if (HeBing(lZhu, ZhuLine[j]))
                    {
                        ZhuLine.RemoveAt(j);
                        // Set to -1 so the loop increment brings the scan back to index 0.
                        i = -1;
                        break;
                    }
                }
            }


            var ListLLZhu = new List<IdenLine>();
            // Grows a chain from line i by attaching any line with an endpoint within 3 of the
            // chain's current start or end; attached lines are removed and j restarts so every
            // remaining line is checked against the new ends.
            for (int i = 0; i < ZhuLine.Count; i++)
            {
                var sp = ZhuLine[i].SP;
                var ep = ZhuLine[i].EP;
                var lss = new List<Point2d>() { sp, ep };
                var lss1 = new List<IdenLine>() { ZhuLine[i] };
                for (int j = 0; j < ZhuLine.Count; j++)
                {
                    if (i == j) continue;
                    var sp1 = ZhuLine[j].SP;
                    var ep1 = ZhuLine[j].EP;
                    var bl = false;
                    // A matched line adds its far point at the matching end, e.g. chain A-B
                    // meeting line B-C becomes A-B-C.
                    if (ECommon.PtSame(sp, sp1, 3))
                    {
                        sp = ep1;
                        lss.Insert(0, sp);
                        bl = true;
                    }
                    else if (ECommon.PtSame(sp, ep1, 3))
                    {
                        sp = sp1;
                        lss.Insert(0, sp);
                        bl = true;
                    }
                    else if (ECommon.PtSame(ep, sp1, 3))
                    {
                        ep = ep1;
                        lss.Add(ep);
                        bl = true;
                    }
                    else if (ECommon.PtSame(ep, ep1, 3))
                    {
                        ep = sp1;
                        lss.Add(ep);
                        bl = true;
                    }
                    if (bl)
                    {
                        lss1.Add(ZhuLine[j]);
                        ZhuLine.RemoveAt(j);
                        if (j < i) i--;
                        j = -1;
                    }
                }
                // Line i leaves ZhuLine in both branches, so ZhuLine is empty when this loop ends
                // and is refilled from ListLLZhu.
                if (lss.Count > 2)
                {
                    ZhuLine.RemoveAt(i--);
                    // Chains whose ends meet within 1 become closed outlines; open chains return
                    // to ZhuLine as separate lines.
                    if (ECommon.PtSame(lss[0], lss.Last(), 1))
                    {
                        ZhuPoints.Add(lss);
                        ZhuLineS.AddRange(lss1);
                    }
                    else
                        ListLLZhu.AddRange(lss1);
                    // Restarts because the removals may have moved lines before i.
                    i = -1;
                }
                else
                {
                    ZhuLine.RemoveAt(i--);
                    ListLLZhu.AddRange(lss1);
                    continue;
                }
            }
            ZhuLine.AddRange(ListLLZhu);
            // Segments that came from open arc chains are removed by reference, so they never stay
            // in ZhuLine or ZhuLineS.
            lshbing.ForEach(F => { ZhuLine.Remove(F); ZhuLineS.Remove(F); });
            // Runs after ZhuLine is rebuilt, so outline segments are extended against the final
            // open lines.
            yanShenZhuLine();
            // Each closed arc chain is turned into outlines by NewColumn against the open zhu
            // lines, and every outline is then merged by NewColumn.MergeZhu.
            foreach (var Ent in ListArcZhu)
            {
                var newClmn = new NewColumn(Ent.Pts) { draw = draw };
                ZhuPoints.AddRange(newClmn.ArcZhu(Ent, ZhuLine));
            }
            ZhuPoints = NewColumn.MergeZhu(ZhuPoints);
        }
        /// <summary>
        /// 不规则多段线在矩形柱外部 延申线段合并柱
        /// </summary>
        private bool HeBing(IdenLine L, IdenLine L1)
        {
            // Merges L1 into L only when their N vectors pass the parallel test and they overlap
            // and lie within 1 of each other; L is then stretched in place to cover both.
            var V = L.N;
            var V1 = L1.N;
            var a = V * V1;
            // The value checked against 0.998–1.0002 comes from ECommon.NewForm in mode 3 applied
            // to a.
            var jds = ECommon.NewForm(NewFrom, 3, 0, new double[] { a }, 0);
            var jd = jds[0];
            if (jd < 0)
                return false;
            else if (jd < 0.998 || jd > 1.0002)
                return false;
            else
            {
                // A negative product means L1 runs the other way, so it is reversed before the
                // positions along V are measured.
                if (a < 0)
                    L1 = new IdenLine(L1.EP, L1.SP);
                //1-1 
                var m = V * (L1.SP - L.SP);
                var m1 = V * (L1.EP - L.SP);
                var mEp = V * (L.EP - L.SP);

                // Example: with m=8, m1=20, mEp=10, min is 8 and max is 10, so the lines overlap
                // and the test continues.
                var min = Math.Max(0, m);
                var max = Math.Min(m1, mEp);
                //min 横轴最小值 max 横轴大小值
                if (min > max + 1)
                    return false;
                //2-1 是否共线
                var V1_Normal = V.Rotate90();
                // Both ends of L1 must lie within 1 of L measured along the rotated vector,
                // otherwise they are not treated as collinear.
                var m2 = V1_Normal * (L1.SP - L.SP);
                if (Math.Abs(m2) > 1)
                    return false;
                m2 = V1_Normal * (L1.EP - L.SP);
                if (Math.Abs(m2) > 1)
                    return false;
                // In the same example min1=0 and max1=20, so L runs from its old SP to SP+20·V.
                var min1 = Math.Min(0, m);
                var max1 = Math.Max(mEp, m1);
                //3-1 放大端点
                var snew = L.SP;
                L.SP = snew + V * min1;
                L.EP = snew + V * max1;
                L.ReSet();
                return true;
            }

        }
        /// <summary>
        /// Each closed-outline segment is offered every open zhu line through YanShenZhuLine.
        /// </summary>
        private void yanShenZhuLine()
        {
            if (ZhuLine.Count == 0) return;
            for (int i = 0; i < ZhuLine.Count; i++)
            {
                for (int j = 0; j < ZhuLineS.Count; j++)
                {
                    ZhuLineS[j].YanShenZhuLine(ZhuLine[i]);
                }
            }
        }
        /// <summary>
        /// 新建CAD窗体
        /// </summary>
        private void NewFrom()
        {
            // Handed to ECommon.NewForm as a callback; it creates a MainForm only when none exists
            // or the previous one was disposed.
            if (ECommon.f == null || ECommon.f.IsDisposed)
                ECommon.f = new E筋模板.MainForm();
        }
        /// <summary>
        /// Every zhu segment, closed-outline ones first, is tried against each liang line; a
        /// non-null piece returned by BreakLiangLine is added to the front of LiangLines.
        /// </summary>
        public void BreakLiangLine()
        {
            foreach (var item_zhu in ZhuLineS)
            {
                var minLine = item_zhu;
                for (int j = 0; j < LiangLines.Count; j++)
                {
                    var maxsline = minLine.BreakLiangLine(LiangLines[j]);
                    if (maxsline == null) continue;
                    LiangLines.Insert(0, maxsline);
                    // Inserting at 0 shifts the current line to j+1, so this increment plus the
                    // loop's moves on to the next unchecked line; the inserted piece is not
                    // rechecked against the same zhu line.
                    j++;
                }
            }
            // Open zhu lines then cut the list, which by now includes the pieces inserted above.
            foreach (var item_zhu in ZhuLine)
            {
                var minLine = item_zhu;
                for (int j = 0; j < LiangLines.Count; j++)
                {
                    var maxsline = minLine.BreakLiangLine(LiangLines[j]);
                    if (maxsline == null) continue;
                    LiangLines.Insert(0, maxsline);
                    j++;
                }
            }
        }
    }
}
