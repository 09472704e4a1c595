/*
 * Works out areas for selected template entities and settles overlaps between them. Calc_MianJi
 * lets the user pick entities of the listed types and runs each one's own CalcMian. Step then
 * hands each entity the neighbours whose bounds intersect its own, through the CalcMianJi_
 * methods, before merging with SuanShiHeBing. GetLiaoBiao gathers the entities' rows into a
 * five-column string table.
 */
using Snow;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace Template
{
    public class NewBianCalc
    {
        public static void Calc_MianJi(object dc)
        {
            Editor draw = (Editor)dc;
            draw.ClearSeleEntityS();
            List<Entity> ents = new List<Entity>();
            // The filter accepts only the listed types. Every other entity it sees is rejected and
            // kept in ents, and those are set visible only when the selection succeeds.
            var ret = draw.SelectEntityS("请选择对象", e =>
            {
                if (e is MBBase || e is BeamShape || e is BELine2d || e is PartLine || e is CirZhu || e is Hole)
                    return true;
                ents.Add(e);
                return false;
            });
            if (ret.Status != PromptStatus.Ok)
                return;
            ents.ForEach(F => F.Visible = true);
            List<MBZhu> Zhus = new List<MBZhu>();
            List<BeamShape> Liangs = new List<BeamShape>();
            List<MBEntity> Bans = new List<MBEntity>();
            List<CirZhu> cirzhu = new List<CirZhu>();
            List<Hole> Holes = new List<Hole>();
            // MBZhu and BeamShape are tested before the wider MBEntity branch. BELine2d gets
            // CalcMian but is not passed to Step, holes get no CalcMian, and PartLine, though
            // selectable, matches no branch.
            foreach (var ent in ret.Value)
            {
                if (ent is MBZhu)
                {
                    MBZhu zhu = (MBZhu)ent;
                    zhu.CalcMian(null, null);
                    Zhus.Add(zhu);
                }
                else if (ent is BeamShape)
                {
                    BeamShape liang = (BeamShape)ent;
                    liang.CalcMian(null, null);
                    Liangs.Add(liang);
                }
                else if (ent is MBEntity)
                {
                    MBEntity mbent = (MBEntity)ent;
                    mbent.CalcMian(null, null);
                    Bans.Add(mbent);
                }
                else if (ent is BELine2d)
                {
                    BELine2d bline2d = (BELine2d)ent;
                    bline2d.CalcMian();
                }
                else if (ent is CirZhu)
                {
                    CirZhu czhu = (CirZhu)ent;
                    czhu.CalcMian();
                    cirzhu.Add(czhu);
                }
                else if (ent is Hole)
                {
                    Hole hole = (Hole)ent;
                    Holes.Add(hole);
                }
            }
            Step(Zhus, Liangs, Bans, cirzhu, Holes, draw);
            draw.ClearSeleEntityS();
            draw.Created(null);
            draw.Draw();
            draw.Commit();
        }

        private static void hole(List<MBZhu> Zhus, List<Hole> Holes)
        {
            foreach (MBZhu bline in Zhus)
            {
                foreach (Hole hole in Holes)
                {
                    bline.CalcHole(hole);
                }
            }
        }

        /// <summary>
        /// Entities are first compared with their own kind, then beams with columns, then slabs
        /// with beams and columns, then columns with holes; SuanShiHeBing runs last. An entity
        /// whose listMian is null skips the cross-kind step. zhu, liang and ban always return true,
        /// so the early returns never trigger.
        /// </summary>
        private static void Step(List<MBZhu> Zhus, List<BeamShape> Liangs, List<MBEntity> Bans, List<CirZhu> cirzhu, List<Hole> Holes, Editor t)
        {
            if (!zhu(Zhus, cirzhu)) return;
            if (!liang(Liangs)) return;
            if (!ban(Bans)) return;
            foreach (BeamShape liang in Liangs)
            {
                if (liang.listMian == null) continue;
                liang.CalcMianJi_Zhu(Zhus);
                liang.CalcMianJi_CirZhu(cirzhu);
            }
            foreach (MBEntity bline in Bans)
            {
                if (bline.listMian == null) continue;
                bline.CalcMianJi_Liang(Liangs);
                bline.CalcMianJi_Zhu(Zhus);
                bline.CalcMianJi_CirZhu(cirzhu);
            }
            hole(Zhus, Holes);
            Zhus.ForEach(F => F.SuanShiHeBing());
            Liangs.ForEach(F => F.SuanShiHeBing());
            Bans.ForEach(F => F.SuanShiHeBing());
            cirzhu.ForEach(F => F.SuanShiHeBing());
        }

        private static bool liang(List<BeamShape> Liangs)
        {
            // Each pair is visited once, by its lower index. Example: if beams 0 and 2 have
            // intersecting bounds, beam 0 gets [2] and beam 2 gets no call.
            for (int i = 0; i < Liangs.Count; i++)
            {
                List<BeamShape> Intersects = new List<BeamShape>();
                for (int j = i + 1; j < Liangs.Count; j++)
                {
                    if (Liangs[i].Bound.Intersect(Liangs[j].Bound))
                        Intersects.Add(Liangs[j]);
                }
                if (Intersects.Count > 0)
                {
                    Liangs[i].CalcMianJi_Liang(Intersects);
                }
            }
            return true;
        }

        private static bool zhu(List<MBZhu> Zhus, List<CirZhu> cirzhu)
        {
            for (int i = 0; i < Zhus.Count; i++)
            {
                List<MBZhu> Intersects = new List<MBZhu>();
                List<CirZhu> cirInter = new List<CirZhu>();
                for (int j = i + 1; j < Zhus.Count; j++)
                {
                    if (Zhus[i].Bound.Intersect(Zhus[j].Bound))
                        Intersects.Add(Zhus[j]);
                }
                // Circular columns sit in a separate list, so each one is compared with every
                // rectangular column.
                for (int j = 0; j < cirzhu.Count; j++)
                {
                    if (Zhus[i].Bound.Intersect(cirzhu[j].Bound))
                        cirInter.Add(cirzhu[j]);
                }
                // The calls also run whenever the circular list is non-empty, even if cirInter is
                // empty.
                if (Intersects.Count > 0 || cirzhu.Count > 0)
                {
                    Zhus[i].CalcMianJi_Zhu(Intersects);
                    Zhus[i].CalcMianJi_CirZhu(cirInter);
                }
            }
            return true;
        }

        private static bool ban(List<MBEntity> bans)
        {
            for (int i = 0; i < bans.Count; i++)
            {
                Bound2d bound = bans[i].Bound;
                List<MBEntity> Intersects = new List<MBEntity>();
                for (int j = i + 1; j < bans.Count; j++)
                {
                    //判断，其余将所有与此框相交板框存入intersects 中
                    if (bound.Intersect(bans[j].Bound))
                        Intersects.Add(bans[j]);
                }
                if (Intersects.Count > 0)
                {
                    bans[i].CalcMianJi_Ban(Intersects);
                }
            }
            return true;
        }

        /// <summary>
        /// Rows are added by each entity's ToLiaoBiao in the order Ents, YZhus, Bline2d. All
        /// columns hold strings, and a null list throws.
        /// </summary>
        public static DataTable GetLiaoBiao(List<MBBase> Ents, List<BELine2d> Bline2d, List<CirZhu> YZhus)
        {
            DataTable dt = new DataTable("Datas");
            dt.Columns.Add("EType", Type.GetType("System.String"));
            dt.Columns.Add("EName", Type.GetType("System.String"));
            dt.Columns.Add("EMianJi", Type.GetType("System.String"));
            dt.Columns.Add("ETiJi", Type.GetType("System.String"));
            dt.Columns.Add("EBeiZhu", Type.GetType("System.String"));

            Ents.ForEach(F => F.ToLiaoBiao(dt));
            YZhus.ForEach(F => F.ToLiaoBiao(dt));
            Bline2d.ForEach(F => F.ToLiaoBiao(dt));

            return dt;
        }
    }
}
