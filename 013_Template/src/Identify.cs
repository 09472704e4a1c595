/*
 * Recognises columns and beams from drawing entities and text, then adds the results back to the
 * drawing. Both public entry points end in StartSb. StartSb loads the entities into the shared
 * GetEntity collector, finds rectangular and circular columns, finds beams against those columns,
 * and adds beams and columns in one recorded batch. Column recognition replaces the collector's
 * column edge lines with the outlines of the rectangular columns it found, and beam recognition
 * reads those lines, so columns must be found first. The string array is read by position: index 0
 * is the next column number and is updated in place, index 1 is parsed as the column height, and
 * index 2 is parsed as LHeight for beams.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Snow;


namespace Template
{
    public class Identify
    {
        /// <summary>
        /// Shared collector for the whole recognition run. It is filled by StartGetEntity and then
        /// read and rewritten by both the column and the beam steps.
        /// </summary>
        public GetEntity AllEnt;
        SnowDraw Draw;

        #region 构造函数
        /// <summary>
        /// Both constructors give the collector the same drawing, so geometry it draws and geometry
        /// this class adds go to one target. The second constructor passes the layer list on to
        /// GetEntity.
        /// </summary>
        public Identify(SnowDraw dr)
        {
            AllEnt = new GetEntity();
            Draw = dr;
            AllEnt.draw = dr;
        }
        public Identify(SnowDraw dr, List<object> SBLayers)
        {
            AllEnt = new GetEntity(SBLayers);
            Draw = dr;
            AllEnt.draw = dr;
        }
        #endregion

        #region
        /// <summary>
        /// 开始识别
        /// </summary>
        /// <param name="Data">参数列表</param>
        /// <param name="LineEnts"></param>
        /// <param name="TxtEnts"></param>
        public void StartXuanZe(string[] Data, List<Entity> LineEnts, List<DbText> TxtEnts)
        {
            // The caller has already chosen the line and text entities, so they go straight to the
            // shared pipeline.
            StartSb(Data, LineEnts, TxtEnts);
        }
        /// <summary>
        /// 一键识别
        /// 获取图元来进行识别
        /// </summary>
        /// <param name="Data">参数列表</param>
        public void StartYiJian(string[] Data)
        {
            // Existing MBZhu entities are removed inside a record block before the drawing is
            // read. Without this, rectangular columns from an earlier run would be fed back in as
            // input lines.
            Draw.StartRecord();
            Draw.RemoveAll(F => F is MBZhu);
            Draw.EndRecord();

            // Every remaining entity in the drawing becomes input, and the text entities to match
            // are taken from that same list.
            List<Entity> LineEnts = Draw.ToList();
            List<DbText> TxtEnts = GetEntity.GetShiBieEnts(LineEnts);
            StartSb(Data, LineEnts, TxtEnts);
        }
        #endregion

        #region 初始化及识别柱

        /// <summary>
        /// 以获取图纸的所有信息，开始进行文字框匹配，识别
        /// 进行柱梁的识别
        /// </summary>
        /// <param name="Data">参数列表</param>
        /// <param name="Ents">图元列表</param>
        /// <param name="txtEnts">文字列表</param>
        private void StartSb(string[] data, List<Entity> Ents, List<DbText> txtEnts)
        {
            // This must run first, because ZhuShiBie and LiangShiBie both read the line and point
            // lists it fills.
            AllEnt.StartGetEntity(Ents);

            // ZhuShiBie is called with isAdd false, so it returns the columns without drawing
            // them. It also resets AllEnt.ZhuLine and ZhuLineS, which the beam search below uses
            // as supports.
            List<Entity> zhus = ZhuShiBie(data);            //识别柱

            List<MBZhu> MBZhus = zhus.OfType<MBZhu>().ToList();         //方柱列表
            List<CirZhu> CirZhus = zhus.OfType<CirZhu>().ToList();      //圆柱列表

            List<Entity> Liangs = LiangShiBie(MBZhus, CirZhus, data, txtEnts);   //识别梁

            // Beams come first and columns follow, so all of them are added in a single AddEntity
            // call.
            Liangs.AddRange(zhus);

            AddEntity(Liangs);
        }
        #endregion

        #region 识别柱

        #region 识别柱功能函数
        //方柱识别
        public List<Entity> ZhuShiBie(string[] data, bool isAdd = false)
        {
            /*********************************************************/

            //确定所有可能为柱的轮廓
            List<List<Point2d>> PS = new List<List<Point2d>>();
            // ListCol is only assigned inside the branch with more than two column lines. Outside
            // that branch PS is the collector's own ZhuPoints list, not a copy.
            List<Column> ListCol;
            if (AllEnt.ZhuLine.Count > 2)
            {
                PolygonList pol = null;
                Column allCol = new Column();
                // Column lines from both lists go into one Column so MergeZhu can build closed
                // outlines from them together with the outlines in ZhuPoints.
                AllEnt.ZhuLine.ForEach(F => allCol.AddLine(F.SP, F.EP));
                AllEnt.ZhuLineS.ForEach(F => allCol.AddLine(F.SP, F.EP));
                ListCol = AllEnt.ZhuPoints.Select(F => new Column(F, true)).ToList();
                allCol.MergeZhu(ListCol);
                // Outlines with fewer than three points are dropped from the front only. The loop
                // stops at the first outline that can form a polygon, and later short outlines
                // stay in the list.
                while (allCol.Zhus.Count > 0)
                {
                    if (allCol.Zhus[0].Count > 2) break;
                    if (allCol.Zhus[0].Count < 3) allCol.Zhus.RemoveAt(0);
                }
                if (allCol.Zhus.Count > 0)
                {
                    pol = new Snow.PolygonList();
                    pol.Add(new Polygon(allCol.Zhus[0].ToArray()));
                    // Zhus[0] seeds the list and is then united with itself in the loop.
                    // Overlapping outlines merge into one polygon.
                    allCol.Zhus.ForEach(F => pol += new Polygon(F.ToArray()));
                }
                // When no merged outline is usable, the first raw outline from ZhuPoints seeds the
                // union instead.
                if (pol == null && AllEnt.ZhuPoints.Count > 0)
                {
                    pol = new PolygonList();
                    pol.Add(new Polygon(AllEnt.ZhuPoints[0].ToArray()));
                }
                if (pol != null)
                {
                    AllEnt.ZhuPoints.ForEach(F => pol += new Polygon(F.ToArray()));
                    pol.ForEach(FF => PS.Add(FF.ToList()));
                    // Only the first outline of each point-built Column is added here. The merged
                    // polygons and these outlines can overlap, and the union at the next step
                    // absorbs this.
                    ListCol.ForEach(F => PS.Add(F.Zhus[0].ToList()));
                }
            }
            else PS = AllEnt.ZhuPoints;

            List<MBZhu> listZhus = new List<MBZhu>();

            /****************************************/

            PolygonList pList = new PolygonList();
            // The first polygon with at least three points is added directly and later ones are
            // united in with +=. For example, two overlapping squares end up as one polygon, and
            // two apart stay as two.
            if (PS != null && PS.Count > 0) PS.ForEach(F => { if (F.Count > 2) { if (pList.Count == 0) pList.Add(new Polygon(F.ToArray())); else pList += new Polygon(F.ToArray()); } });
            // Throws if data[1] is not a number, before any column is built.
            double zhugaodu = double.Parse(data[1]);
            List<CirZhu> cZhus = new List<CirZhu>();
            AllEnt.ListCirZhu.ForEach(F =>
            {
                CirZhu ori = new CirZhu(F, "", zhugaodu);
                cZhus.Add(ori);
                // The circle's outline is cut out of the rectangular candidates only when the
                // union holds more than one polygon.
                if (pList.Count > 1) pList -= new Polygon(ori.PS.ToArray());
            });

            if (pList != null) pList.ForEach(FF =>
            {
                // Correction can split one candidate region into several polygons. Each result
                // with at least three points becomes its own rectangular column.
                PolygonList zhus = FF.Correction();
                if (zhus != null && zhus.Count > 0) zhus.ForEach(FN =>
                {
                    if (FN.Count > 2) listZhus.Add(new MBZhu(FN, zhugaodu));
                });
            });

            List<Entity> ListZhuS = listZhus.Select(F => (Entity)F).ToList();
            ListZhuS.AddRange(cZhus.Select(F => (Entity)F).ToList());
            // Rectangular columns are numbered before circular ones in the input order, but
            // ZhuSort reorders the list by position. The next free number is written back to
            // data[0] so a later run continues the sequence.
            data[0] = ZhuSort(ListZhuS, data[0]);

            if (isAdd)
            {
                AddEntity(ListZhuS);
                listZhus = null;
            }
            else
            {
                // The column edge lines are replaced by the edges of the found rectangular
                // columns. LiangShiBie_1 therefore intersects beam axes with clean column outlines
                // rather than raw drawing lines.
                AllEnt.ZhuLineS = new List<IdenLine>();
                AllEnt.ZhuLine = new List<IdenLine>();
                foreach (MBZhu Z in listZhus)
                {
                    AllEnt.ZhuLineS.AddRange(ECommon.PtsToSL(Z.Area).Select(F => new IdenLine(F.StartPoint, F.EndPoint)).ToList());
                }
            }
            return ListZhuS;
        }
        /// <summary>
        /// Numbers columns in columns-of-position order. First it measures each centre from the
        /// corner (NX, NY) of a box grown over all centres, rounding each offset to an int with
        /// ECommon._1. Then it groups centres by X and numbers each group from low to high Y. The
        /// list is rebuilt in numbering order, and the next unused number is returned. An empty or
        /// null list returns str unchanged.
        /// </summary>
        private string ZhuSort(List<Entity> listZhus, string str)
        {
            if (listZhus == null || listZhus.Count == 0) return str;

            BanBox bb = new BanBox();
            for (int i = 0; i < listZhus.Count; i++)
            {
                Point2d pt = new Point2d();
                // Any entity that is not an MBZhu is cast to CirZhu, so the list may hold only
                // these two types.
                if (listZhus[i] is MBZhu) pt = ((MBZhu)listZhus[i]).Zpt.To2d();
                else pt = ((CirZhu)listZhus[i]).MPt;
                bb.Add(pt);
            }
            Point2d origin = new Point2d(bb.NX, bb.NY);
            List<Tuple<Entity, int, int>> zhus = new List<Tuple<Entity, int, int>>();
            foreach (Entity e in listZhus)
            {
                Vector2d v = new Vector2d();
                if (e is MBZhu) v = ((MBZhu)e).Zpt.To2d() - origin;
                else v = ((CirZhu)e).MPt - origin;
                zhus.Add(new Tuple<Entity, int, int>(e, ECommon._1(Vector2d.XAxis * v), ECommon._1(Vector2d.YAxis * v)));
            }
            zhus = zhus.OrderBy(F => F.Item2).ToList();
            listZhus.Clear();
            while (zhus.Count > 0)
            {
                Tuple<Entity, int, int> temp = zhus[0];
                zhus.RemoveAt(0);
                List<Tuple<Entity, int, int>> roz = new List<Tuple<Entity, int, int>>() { temp };
                for (int i = 0; i < zhus.Count; i++)
                {
                    // A group is every remaining column whose X lies within 250 of the group's
                    // first column, not within 250 of its neighbours. For X values 0, 200 and 400,
                    // the groups are {0, 200} and {400}.
                    if (zhus[i].Item2 > temp.Item2 - 251 && zhus[i].Item2 < temp.Item2 + 251)
                    {
                        roz.Add(zhus[i]);
                        zhus.RemoveAt(i--);
                    }
                }
                roz = roz.OrderBy(F => F.Item3).ToList();
                foreach (Tuple<Entity, int, int> tip in roz)
                {
                    if (tip.Item1 is MBZhu)
                    {
                        MBZhu m = (MBZhu)tip.Item1;
                        // The number is assigned without trailing '+' characters. IncreaseFilling
                        // then derives the next number from the untrimmed string.
                        m.BianHao = str.TrimEnd('+');
                    }
                    else
                    {
                        CirZhu m = (CirZhu)tip.Item1;
                        m.BianHao = str.TrimEnd('+');
                    }
                    str = ETemlate.IncreaseFilling(str);
                    listZhus.Add(tip.Item1);
                }
                if (zhus.Count > 2) zhus = zhus.OrderBy(F => F.Item2).ToList();
            }
            return str;
        }

        /// <summary>
        /// Removes columns that IsSame reports as equal to another column, deleting the one at
        /// index j. After each removal the scan restarts from i = 0 through i = -1, so the cost
        /// grows quadratically with repeated passes.
        /// </summary>
        private void delSameZhu(List<Column> zhuList)
        {
            for (int i = 0; i < zhuList.Count; i++)
            {
                for (int j = 0; j < zhuList.Count; j++)
                {
                    if (i == j) continue;//排除相同的索引
                    else
                    {
                        //如果索引不同，比较，如果相同就移除j索引的那个column
                        if (zhuList[i].IsSame(zhuList[j]))
                        {
                            zhuList.RemoveAt(j);
                            i = -1;//重新迭代
                            break;
                        }
                        else//不同则放过
                        {
                            continue;
                        }
                    }
                }
            }
        }
        //对柱进行合并
        private List<List<Point2d>> zhuStep4(List<Column> ListCol)
        {
            // When MergeNew joins two columns, the merged column replaces index i, j is removed,
            // and both indices are reset so pairs are tried again against the grown column.
            for (int i = 0; i < ListCol.Count; i++)
            {
                for (int j = 0; j < ListCol.Count; j++)
                {
                    if (i == j)
                    {
                        continue;
                    }
                    Column c = ListCol[i].MergeNew(ListCol[j]);
                    if (c != null)
                    {
                        ListCol[i] = c;
                        ListCol.RemoveAt(j--);
                        i = 0;
                        j = 0;
                    }
                }
            }
            List<List<Point2d>> ResPoint = new List<List<Point2d>>();
            foreach (Column c in ListCol)
            {
                // Columns left without lines produce no outline.
                if (c.Lines.Count == 0)
                {
                    continue;
                }
                ResPoint.Add(c.JoinPoint());
            }
            return ResPoint;
        }
        #endregion

        #endregion

        #region 识别梁

        #region 识别梁功能函数

        //识别梁--pass
        List<BeamShape> LiangShiBie_1(List<KBox> FindLiang, int LHeight, double WC, bool isBool = true)
        {
            //构造所有可能造成此梁的梁中线
            //遍历所有梁中线
            List<Tuple<object, int, double>> DataLiang = new List<Tuple<object, int, double>>();
            // The axis runs from the first box's start to the last box's end and is extended by
            // 300 at both ends. A column just past either end of the beam can then still be hit.
            IdenLine iline = new IdenLine(FindLiang[0].Sp, FindLiang.Last().Ep);
            iline.SP -= iline.N * 300;
            iline.EP += iline.N * 300;
            SegmentLine2d sl = iline.SL;

            Line2d SLine2d = new Line2d(iline.SL);
            double MaxLen = iline.Len + 600;
            bool FIsAdd = false;
            // Each column edge line is lengthened by 15 and intersected with the unbounded axis. A
            // hit is kept, with type 3, only when its distance from the extended start along N
            // lies between 0 and MaxLen.
            Action<List<IdenLine>, bool> act = (ListLine, show) =>
            {
                foreach (IdenLine line in ListLine)
                {
                    SegmentLine2d sd = ECommon.YanPt(line.SL, 15);
                    Point2d[] iPt = sd.IntersectPoint(SLine2d);
                    if (iPt != null)
                    {
                        double Len = iline.N * (iPt[0] - iline.SP);
                        if (Len < 0 || Len > MaxLen)
                        {
                            continue;
                        }
                        DataLiang.Add(new Tuple<object, int, double>(line, 3, Len));
                        FIsAdd = true;
                    }
                }
            };
            act(AllEnt.ZhuLine, false);
            act(AllEnt.ZhuLineS, false);
            act(AllEnt.LiangTypeZhuLines, true);

            // A circle must cut the axis at two points. The first point is tried, and if its
            // distance is out of range the second one is tried. The hit is stored with type 4.
            foreach (ZhuStu Zhu in AllEnt.ListCirZhu)
            {
                Circle2d circle = new Circle2d(Zhu.Mpt, Zhu.Radius);
                Point2d[] iPt = circle.IntersectPoint(SLine2d);
                if (iPt == null || iPt.Length == 1) continue;
                double Len = iline.N * (iPt[0] - iline.SP);
                if (Len < 0 || Len > MaxLen)
                {
                    Len = iline.N * (iPt[1] - iline.SP);
                    if (Len < 0 || Len > MaxLen)
                    {
                        continue;
                    }
                }
                FIsAdd = true;
                DataLiang.Add(new Tuple<object, int, double>(Zhu, 4, Len));
            }

            // In the first pass (isBool true), a box group that touches no column returns null so
            // the caller can retry it later. The second pass passes false and goes on without any
            // column hits.
            if (isBool && !FIsAdd)
            {//如果没有衬里，那么返回null
                return null;
            }
            //移除同边界的柱
            for (int i = 0; i < DataLiang.Count; i++)
            {
                if (DataLiang[i].Item3 == 1 || DataLiang[i].Item3 == 2)
                {
                    continue;
                }
                for (int j = i + 1; j < DataLiang.Count; j++)
                {
                    if (DataLiang[j].Item3 == 1 || DataLiang[j].Item3 == 2)
                    {
                        continue;
                    }
                    if (DataLiang[i].Item3 > DataLiang[j].Item3 - 5 && DataLiang[i].Item3 < DataLiang[j].Item3 + 5)
                    {
                        DataLiang.RemoveAt(j--);
                    }
                }
            }
            //构造所有可能成为梁的线
            Vector2d N1 = FindLiang[0].N.Rotate90();
            foreach (KBox k in FindLiang)
            {
                IdenLine line1 = new IdenLine(k.Sp + N1 * k.W, k.Ep + N1 * k.W);
                IdenLine line2 = new IdenLine(k.Sp - N1 * k.W, k.Ep - N1 * k.W);
                List<IdenLine> Ls = new List<IdenLine>() { line1, line2 };
                DataLiang.Add(new Tuple<object, int, double>(Ls, 1, k.N * (k.MidPt - iline.SP)));
            }
            return new KLiang()
            {
                Ents = AllEnt,
                Draw = Draw,
            }.ShiBie(DataLiang, FindLiang[0].W * 2, LHeight, WC);
        }

        //梁的识别线
        public List<Entity> LiangShiBie(List<MBZhu> listZhus, List<CirZhu> cZhus, string[] Data, List<DbText> TxtEnts, bool isAdd = false)
        {
            // Section text is matched first, then other components are marked and beam lines are
            // broken. HeLiang groups are built only after these steps, because they read the
            // broken LiangLines.
            AllEnt.SetLiangJieMian(TxtEnts, true);//识别断面

            //标记出其他构建，如柱，墙等
            AllEnt.CalcLiang();

            //打断梁线
            AllEnt.BreakLiangLine();
            List<HeLiang> HeLiangS = AllEnt.LiangLines.Select(F => new HeLiang(F)).ToList();

            //梁线打断合并
            List<KBox> FindPoints = new List<KBox>();
            // Each pair of line groups is tested once for forming a beam within the collector's
            // width limits. Once group i has no segments left, the inner loop stops and its later
            // pairs are skipped.
            for (int i = 0; i < HeLiangS.Count; i++)
            {
                if (HeLiangS[i].LS.Count == 0) continue;
                for (int j = i + 1; j < HeLiangS.Count; j++)
                {
                    if (HeLiangS[j].LS.Count == 0) continue;
                    List<KBox> FineKBox = HeLiangS[i].isBrother(HeLiangS[j], AllEnt.Max_W, AllEnt.Min_W);
                    if (FineKBox != null)
                    {
                        FindPoints.AddRange(FineKBox);

                    }
                    if (HeLiangS[i].LS.Count == 0) break;
                }
            }

            //处理存在衬里现象
            heBingKBox(FindPoints);



            //处理是柱的边界
            for (int i = 0; i < FindPoints.Count; i++)
            {
                // A box is dropped as soon as any rectangular column's IsDelKBox accepts its ends
                // and midpoint. The index is stepped back so the next box is not skipped.
                foreach (MBZhu mz in listZhus)
                {
                    if (mz.IsDelKBox(FindPoints[i].Sp, FindPoints[i].Ep, FindPoints[i].MidPt))
                    {
                        FindPoints.RemoveAt(i--);
                        break;
                    }
                }
            }


            EStep data = EStep.GetModel();
            List<BeamShape> FindBeamCo = new List<BeamShape>();
            List<List<KBox>> NotFindBeamKBox = new List<List<KBox>>();
            // Throws if data[2] is not an integer.
            int LHeight = int.Parse(Data[2]);
            // Nothing else in this loop shrinks FindPoints, so the loop ends only because
            // GetGongXian takes the boxes it returns out of the list.
            while (FindPoints.Count > 0)
            {
                List<KBox> FindLiang = FindPoints[0].GetGongXian(FindPoints);
                List<BeamShape> res = LiangShiBie_1(FindLiang, LHeight, data.WuCha);
                if (res == null || res.Count == 0)
                {
                    NotFindBeamKBox.Add(FindLiang);
                }
                else FindBeamCo.AddRange(res);
            }
            // Beams found so far are registered as support lines. LiangShiBie_1 reads them through
            // LiangTypeZhuLines, so beams left unresolved can end on these beams.
            AllEnt.SetLiangTypeZhuLines(FindBeamCo);

            //从粗到细确定其他梁
            NotFindBeamKBox = NotFindBeamKBox.OrderByDescending(F => F[0].W).OrderByDescending(F => F.Count).ToList();
            foreach (List<KBox> FindLiang in NotFindBeamKBox)
            {
                // With isBool false, the group is recognised even without column hits. Each
                // accepted result is registered as a support right away, so later and smaller
                // groups can end on it.
                List<BeamShape> res = LiangShiBie_1(FindLiang, LHeight, data.WuCha, false);
                if (res == null || res.Count == 0)
                {
                    continue;
                }
                res.RemoveAll(F => F.PointCount < 2);
                FindBeamCo.AddRange(res);
                AllEnt.SetLiangTypeZhuLines(res, false);
            }

            //去除只有两个绘制点且宽度较小的梁

            for (int i = 0; i < FindBeamCo.Count; i++)
            {
                BeamShape pl = FindBeamCo[i];
                // A shape with exactly two points, both narrower than 51, is treated as noise and
                // removed.
                if (pl.PointCount == 2 && pl[0].W < 51 && pl[1].W < 51)
                    FindBeamCo.RemoveAt(i--);
            }

            //处理数据
            LiangShiBie_2(FindBeamCo);
            // Each beam is trimmed against every rectangular column in turn. A beam left with no
            // points is removed and its index stepped back. Circular columns are not used in this
            // trim.
            Action<List<BeamShape>> act = bData =>
              {
                  for (int i = 0; i < bData.Count; i++)
                  {
                      for (int j = 0; j < listZhus.Count; j++)
                      {
                          bData[i].DelCover(listZhus[j]);
                          bData[i].DelZhu();
                          if (bData[i].PointCount == 0)
                          {
                              bData.RemoveAt(i--);
                              break;
                          }
                      }
                  }
              };
            //对数据进行柱的处理
            act(FindBeamCo);
            // Copies are returned, so the BeamShape objects in FindBeamCo are not the ones added
            // to the drawing.
            List<Entity> LiangResult = FindBeamCo.Select(F => F.Copy()).ToList();

            // When isAdd is true the beams are drawn here and null is returned. StartSb relies on
            // the default false so it can add beams and columns together.
            if (isAdd)
            {
                AddEntity(LiangResult);
                LiangResult = null;
            }

            return LiangResult;
        }
        /// <summary>
        /// Tries every ordered pair of boxes. When HeBingLiang merges j into i, or IsDel judges j
        /// redundant, j is removed, i is moved back if j came before it, and the inner scan starts
        /// over.
        /// </summary>
        private void heBingKBox(List<KBox> kbox)
        {
            for (int i = 0; i < kbox.Count; i++)
            {
                for (int j = 0; j < kbox.Count; j++)
                {
                    if (i == j)
                    {
                        continue;
                    }
                    if (kbox[i].HeBingLiang(kbox[j]) || kbox[i].IsDel(kbox[j]))
                    {
                        kbox.RemoveAt(j);
                        if (j < i) i--;
                        j = 0;
                    }
                }
            }
        }



        #endregion
        #endregion

        #region 公共函数
        /// <summary>
        /// Clears the selection, adds the entities as one recorded step, then redraws and commits.
        /// </summary>
        private void AddEntity(List<Entity> ents)
        {
            Draw.ClearSeleEntityS();
            Draw.StartRecord();
            Draw.AddEntityS(ents);
            Draw.EndRecord();
            Draw.Draw();
            Draw.Commit();
        }
        //将断面标注生成到图上
        private List<Entity> JZLine()
        {
            List<Entity> ents = new List<Entity>();
            foreach (IdenJM jm in AllEnt.JieMianText)
            {
                if (jm.SL != null)
                {
                    DbPolyline jLine = new DbPolyline(new Point2d[] { jm.SL[0].StartPoint, jm.SL[0].EndPoint }, 50, false);
                    jLine.color = System.Drawing.Color.Magenta;
                    ents.Add(jLine);
                }
                if (jm.LName != "") ents.Add(new DbText(jm.InPt.To3d(), jm.LName + "  " + jm.W + "X" + jm.H, jm.TH, 0, jm.A, 0.7));
            }

            return ents;
        }

        private void LiangShiBie_2(List<BeamShape> BeamS)
        {
            //对梁的 标号 为空的梁线进行颜色控制
            for (int i = 0; i < BeamS.Count; i++)
            {
                // Beams with no number are drawn gray but still get the break check below.
                if (string.IsNullOrEmpty(BeamS[i].BianHao)) BeamS[i].color = System.Drawing.Color.Gray;
                int Count = BeamS[i].PointCount;
                // Only beams whose first point has width, whose last point has width 0, and whose
                // second-to-last point has width get Calc_TiaoBreak. Reading Count - 2 needs at
                // least two points.
                if (BeamS[i][0].W == 0 || BeamS[i][Count - 1].W != 0 || BeamS[i][Count - 2].W == 0) continue;
                Bound2d OriB = BeamS[i].Bound;
                List<BeamShape> CheckBPS = new List<BeamShape>();
                for (int j = 0; j < BeamS.Count; j++)
                {
                    if (i == j) continue;
                    // Only beams whose bounds overlap this beam's bounds are passed to
                    // Calc_TiaoBreak, so far-away beams are never checked.
                    if (!ECommon.IntersectBound(OriB, BeamS[j].Bound)) continue;
                    CheckBPS.Add(BeamS[j]);
                }
                if (CheckBPS.Count == 0) continue;
                BeamS[i].Calc_TiaoBreak(CheckBPS);
            }
        }

        #endregion
    }
}
