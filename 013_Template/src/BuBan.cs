/*
 * Creates slab entities (MBEntity) for the regions enclosed by beam, column and other outlines in
 * an editor's drawing. getPolygon gathers those outlines and collects "H=" thickness texts into
 * the shared ListTxt. It then cuts the outlines out of a box enlarged by 100 around them to get
 * the enclosed regions. Calc_Ban turns every region into a slab, numbers the slabs column by
 * column and adds them in one record. Calc_Ban_Dian1 instead creates one slab per point the user
 * picks. Both take the start number and thickness from EStep and report the following number
 * through Num.
 */
namespace Template
{
    using Snow;
    using System.Text.RegularExpressions;
    using System.Collections.Generic;
    using System;
    using System.Linq;
    using System.Windows.Forms;

    public class BuBan
    {
        /// <summary>
        /// Shows the number after the last one assigned. Each entry method writes to it and then
        /// sets it back to null, so a caller must assign it before every call.
        /// </summary>
        public static System.Windows.Forms.TextBox Num = null;

        /// <summary>
        /// dc is cast straight to Editor. Slabs already in the drawing are removed first, because
        /// getPolygon runs with IsRemoveBan at its default of true.
        /// </summary>
        public static void Calc_Ban(object dc)
        {
            Editor Edit = (Editor)dc;

            Bound2d box;//基础板边界

            PolygonList PLL = getPolygon(Edit, null, out box);

            List<Snow.Entity> PL1 = new List<Snow.Entity>();

            EStep m = EStep.GetModel();

            string str = m.BBianHao;
            double v = m.BHouDu;

            foreach (var item in PLL)
            {
                Snow.Point2d[] pots = item.ToArray();

                // Each slab starts with the default thickness v. The first collected text whose
                // point lies strictly inside one of the slab's AreaList polygons replaces that
                // thickness and is dropped from ListTxt, so one text sets at most one slab.
                MBEntity me = new MBEntity(item, v);

                if (ListTxt.Count > 0)
                {
                    for (int j = 0; j < ListTxt.Count; j++)
                    {
                        if (ListTxt[j].SetBanHou(me))
                        {
                            ListTxt.RemoveAt(j);
                            break;
                        }
                    }
                }

                PL1.Add(me);
            }

            // Offsets are measured from the lower-left corner of the outline bounds and rounded
            // with To1u. Item2 and Item3 hold the offset multiplied with the X and Y axis vectors.
            Point2d IT1 = new Point2d(box.X1, box.Y1);

            List<Tuple<Entity, int, int>> list1 = new List<Tuple<Entity, int, int>>();
            foreach (var item in PL1)
            {
                Vector2d v1 = ((MBEntity)item).Mp - IT1;

                list1.Add(new Tuple<Entity, int, int>(item, (Vector2d.XAxis * v1).To1u(), (Vector2d.YAxis * v1).To1u()));
            }
            list1 = list1.OrderBy(F => F.Item2).ToList();
            PL1.Clear();

            // The slab with the smallest remaining X key starts a column, and every slab whose X
            // key is within 250 of it joins that column. The column is then numbered in rising Y.
            // For example, keys 0, 200 and 450 give columns {0, 200} and {450}. The window is
            // measured from the first slab only, so 0, 200, 400 also splits after 200.
            while (list1.Count > 0)
            {
                var item1 = list1[0];
                list1.RemoveAt(0);

                List<Tuple<Entity, int, int>> PLS = new List<Tuple<Entity, int, int>>() { item1 };

                for (int i = 0; i < list1.Count; i++)
                {
                    if (list1[i].Item2 > item1.Item2 - 251 && list1[i].Item2 < item1.Item2 + 251)
                    {
                        PLS.Add(list1[i]);
                        list1.RemoveAt(i--);
                    }
                }          

                PLS = PLS.OrderBy(F => F.Item3).ToList();

                foreach (var _item in PLS)
                {
                    ((MBEntity)_item.Item1).BianHao = str.TrimEnd('+');
                    // The stored number drops trailing '+' characters, while str keeps them. str
                    // is advanced with ETemlate.IncreaseFilling after each slab, so numbers follow
                    // column order.
                    str = ETemlate.IncreaseFilling(str);
                    PL1.Add(_item.Item1);
                }

                if (list1.Count > 2)
                    list1 = list1.OrderBy(F => F.Item2).ToList();
            }
            // After the loop, str already holds the number following the last one used.
            Num.Text = str;

            Edit.StartRecord();
            Edit.AddEntitys(PL1);
            Edit.EndRecord();
            ListTxt = null;

            Num = null;
        }


        /// <summary>
        /// 获取基础板多边形，划分多边形
        /// </summary>
        /// <param name="edit"></param>
        /// <param name="bans">IsRemoveBan为false时，接收图中已有的板</param>
        /// <param name="box"></param>
        /// <param name="IsRemoveBan">是否删除图中已有的板</param>
        /// <returns></returns>
        private static PolygonList getPolygon(Editor edit, List<MBEntity> bans, out Bound2d box, bool IsRemoveBan = true)
        {
            PolygonList pList = new PolygonList();//所有基础板多边形轮廓
            PolygonList zhu_liang_polList = new PolygonList();//用作并集相减
            List<MBEntity> ban = new List<MBEntity>();
            ListTxt = new List<BanTxt>();

            // Beam, CirZhu and MBZhu outlines go into both lists. BanFuZhu areas go only into
            // pList, so they cut regions but are not used later to discard them. Texts with an
            // "H=" value become BanTxt entries.
            edit.ForEach(F =>
            {
                if (F is BeamShape)
                {
                    PolygonList list = ((BeamShape)F).GetPolygonList();

                    zhu_liang_polList.AddRange(list);
                    pList.AddRange(list);
                }
                else if (F is CirZhu)
                {
                    Polygon pol = new Polygon(((CirZhu)F).PS.ToArray());
                    zhu_liang_polList.Add(pol);
                    pList.Add(pol);
                }
                else if (F is MBZhu)
                {
                    Polygon pol = ((MBZhu)F).Area;
                    zhu_liang_polList.Add(pol);
                    pList.Add(pol);
                }
                else if (F is BanFuZhu)
                {
                    Polygon pol = ((BanFuZhu)F).Area();
                    if (pol != null)        pList.Add(pol);
                }
                else if (F is DbText)
                {
                    BanTxt item = BanTxt.CreatTxt((DbText)F);
                    if (item != null)    ListTxt.Add(item);
                }
                else if (F is MBEntity)
                {
                    ban.Add(F as MBEntity);
                }
            });

            if (IsRemoveBan)
            {
                edit.StartRecord();
                foreach (var item in ban)
                    edit.Remove(item);
                edit.EndRecord();
            }
            else { bans.AddRange(ban); }
         

            box = pList.Bound;

            //构建范围外壳轮廓
            double x = box.X2 + 100d;
            double y = box.Y2 + 100d;
            double X = box.X1 - 100d;
            double Y = box.Y1 - 100d;

            Polygon pol1 = new Polygon();
            // The shell is the outline bounds grown by 100 on each side. For X bounds 0..1000 it
            // runs from -100 to 1100.
            pol1 = pol1 << new Point2d(X, Y) << new Point2d(x, Y) << new Point2d(x, y) << new Point2d(X, y);

            PolygonList returnP = new PolygonList();

            returnP.Add(pol1);

            PolygonList SustraceP = returnP - pList;//构建的外壳减去之前的轮廓，获取封闭外壳

            // Pieces under 100 in area are discarded both before and after Correction.
            for (int i = 0; i < SustraceP.Count; i++)
            {
                if (SustraceP[i].Area() < 100d)
                    SustraceP.RemoveAt(i--);
            }

            PolygonList All = new PolygonList();
            SustraceP.ForEach(F =>
            {
                var R = F.Correction();//修正两条边近似重合的问题

                if (R != null && R.Area() > 100d)//删除面积太小的
                {
                    All.AddRange(R);
                }
            });

            // Removes polygons with fewer than three points, and those whose BanBox values pass
            // the outline bounds by more than 5 at X2 or 1 elsewhere. The ring between the shell
            // and the outlines reaches 100 beyond them and is removed here.
            All.RemoveAll(F =>
                {
                //0.删除不足三个点的多边形
                if (F.Count < 3)
                        return true;

                //1.删除包围盒大于原有包围盒轮廓的
                BanBox New_box = new BanBox(F);

                    if (New_box.MX > pList.Bound.X2 + 5 ||

                        New_box.NX < pList.Bound.X1 - 1 ||

                            New_box.MY > pList.Bound.Y2 + 1 ||

                                New_box.NY < pList.Bound.Y1 - 1)

                        return true;

                    return false;
                });


            // A region is dropped when the point BanBox.GetModPt gives for it lies strictly inside
            // any beam or column outline. i-- keeps the index on the region that slid down.
            for (int i = 0; i < All.Count; i++)
            {//删除涵盖竖向构建的多边形

                for (int j = 0; j < zhu_liang_polList.Count; j++)
                {
                    if (ECommon.PolInPol(zhu_liang_polList[j], All[i]))
                    {
                        All.RemoveAt(i--);
                        break;
                    }
                }
            }
            return All;
        }

        private class BanTxt
        {
            private int BanHou { get; set; }
            private Point2d InPt { get; set; }


            public static BanTxt CreatTxt(DbText txt)
            {
                // Uppercasing and removing spaces lets "h = 250" match as H=250. A digit run too
                // long for int makes int.Parse throw.
                string str = txt.Text.ToUpper().Replace(" ", "");
                BanTxt t = new BanTxt();

                if (Regex.IsMatch(str, @"H=\d+"))
                {
                    Match ma = Regex.Match(str, @"H=(?<A>\d+)");
                    t.BanHou = Math.Abs(int.Parse(ma.Groups["A"].Value));

                    t.InPt = txt.Point.To2d();

                    return t;
                }

                return null;
            }


            /// <summary>
            /// Sets HouDu from the first AreaList polygon that holds InPt strictly inside. A point
            /// on a boundary does not count.
            /// </summary>
            public bool SetBanHou(MBEntity ban)
            {
                foreach (var item in ban.AreaList)
                {
                    if (item.PointInPolygon(InPt) == PointInPo.InPoint)
                    {
                        ban.HouDu = this.BanHou;
                        return true;
                    }
                }
                return false;
            }

        }

        private static List<BanTxt> ListTxt = null;

        /// <summary>
        /// Existing slabs are kept and gathered into list. Regions are computed once, and picking
        /// repeats until GetPoint returns a status other than OK.
        /// </summary>
        public static void Calc_Ban_Dian1(object dc)
        {           
            Editor Edit = (Editor)dc;

            Bound2d box;//基础板边界
            List<MBEntity> list = new List<MBEntity>();
            PolygonList PL1 = getPolygon(Edit, list, out box, false);


            while (true)
            {
                // str and v are read again from EStep on every pick rather than carried over.
                EStep m = EStep.GetModel();

                string str = m.BBianHao;
                double v = m.BHouDu;

                PromptPointResult pr1 = Edit.GetPoint("请选取点");

                if (pr1.Status != PromptStatus.OK)
                    break;

                Point2d pt1 = pr1.Value.To2d();

                foreach (var item in PL1)
                {
                    // A pick on a region's boundary counts, and only the first region hit gets a
                    // slab.
                    if (item.PointInPolygon(pt1) != PointInPo.OutPoint)
                    {
                        MBEntity me = new MBEntity(item, v);
                        me.BianHao = str.TrimEnd('+');


                        if (ListTxt.Count > 0)
                        {
                            for (int j = 0; j < ListTxt.Count; j++)
                            {
                                if (ListTxt[j].SetBanHou(me))
                                {
                                    ListTxt.RemoveAt(j);
                                    break;
                                }
                            }
                        }


                        str = ETemlate.IncreaseFilling(str);

                        foreach (var item1 in list)
                        {
                            // Each existing slab is tested by its largest AreaList polygon. A pick
                            // inside or on it colours the new slab SkyBlue.
                            Polygon p1 = item1.AreaList.OrderByDescending(F => F.Area()).ToList()[0];

                            if (p1.PointInPolygon(pt1) != PointInPo.OutPoint)
                            {
                                me.color = System.Drawing.Color.SkyBlue;
                                break;
                            }
                        }


                                // Recording, committing and drawing each slab at once makes it
                                // visible before the next pick.
                                Edit.StartRecord();

                                Edit.AddEntity(me);

                                Edit.EndRecord();

                                Edit.Commit();

                                Edit.Draw();

                        break;
                    }
                }

                Num.Text = str;
            }

            Edit.Created(null);
            Edit.Draw();

            Num = null;
           
        }
    }
}
