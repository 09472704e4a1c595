/*
 * Editor-driven commands. One picks entities to record their layer names into an attribute.
 * Another builds a 3D preview from the current drawing's entities and shows it in a topmost
 * window. Helpers collect clicked points, add an entity inside a record bracket, and drag a
 * rectangle between two picked corners.
 */
using Snow;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Linq;

namespace Template
{
    public class Xuan
    {
        public static void ShiBie_Line(string layer, string attrName, object dc)
        {
            Editor t = (Editor)dc;
            // Sets visibility for every entity on the named layer, then refreshes and redraws.
            Action<string, bool> FF = (LName, show) => {
                t.ForEach(F => {
                    if (F.Layer == LName) F.Visible = show;
                });
                t.Created(null);
                t.Draw();
            };
            // The filter accepts lines, arcs and polylines, and circles only when the layer string
            // contains 柱. Each accepted entity's layer is made visible while picking.
            PromptEntitySResult re = t.SelectEntityS(layer, e => {
                if(e is DbLine ||e is DbArc || e is DbPolyline)
                { FF(e.Layer, true); return true; }
                else if(layer.Contains("柱") && e is DbCircle)
                { FF(e.Layer, true); return true; }
                else return false;
            });
            if(re.Status == PromptStatus.OK)
            {
                List<string> layers = new List<string>();
                // Each picked entity contributes its layer name, so a layer picked twice appears
                // twice. Its layer is hidden again afterwards.
                foreach(Entity et in re.Value)
                {
                    layers.Add(et.Layer);
                    FF(et.Layer, false);
                }
                string ts = string.Join("\r", layers.ToArray());
                SnowAttribute.Command("addValue", new object[] { attrName, ts });
            }
            // The selection is cleared and the editor committed whether or not the pick succeeded.
            t.ClearSeleEntityS();
            t.Created(null);
            t.Draw();
            t.Commit();
        }

        
        public static string defaultx = "/H";

        public static void To3D()
        {
            var draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw", null);
            if (draw == null) return;
            List<MBBase> ListEnts = new List<MBBase>();
            List<CirZhu> ListCirZhu = new List<CirZhu>();
            List<BELine2d> ListBELines = new List<BELine2d>();
            List<Hole> ZhuDong = new List<Hole>();
            // Copies are collected, so the later transforms leave the drawing's own entities
            // unchanged.
            draw.ForEach(F => {
                if (F is MBBase) ListEnts.Add((MBBase)F.Copy());
                else if (F is BELine2d) ListBELines.Add((BELine2d)F.Copy());
                else if (F is CirZhu) ListCirZhu.Add((CirZhu)F.Copy());
                else if(F is Hole) ZhuDong.Add((Hole)F.Copy());
            });
            // Holes alone do not produce a preview.
            if (ListEnts.Count == 0 && ListBELines.Count == 0 && ListCirZhu.Count == 0) return;
            bool hasMB = false;
            double Max = 0, Min = 0;
            Bound2d bd = new Bound2d();
            foreach (MBBase mb in ListEnts)
            {
                bd = mb.To3DData(bd, ref Max, ref Min);
                hasMB = true;
            }
            if (ListCirZhu.Count != 0)
            {
                // Without MBBase entities, the range is seeded from the first column so the
                // starting zeros do not widen it.
                if (!hasMB)
                {
                    Max = ListCirZhu[0].BiaoGao;
                    Min = -ListCirZhu[0].GaoDu;
                }
                for (int i = 0; i < ListCirZhu.Count; i++) {
                    Max = Math.Max(Max, ListCirZhu[i].BiaoGao);
                    Min = Math.Min(Min, -ListCirZhu[i].GaoDu);
                    bd.Merge(ListCirZhu[i].Bound);
                }
                hasMB = true;
            }
            // When any BELine2d exists, bd restarts from their bounds, so the centre then comes
            // from those lines alone.
            if (ListBELines.Count != 0)
            {
                bd = ListBELines[0].Bound();
                for (int i = 1; i < ListBELines.Count; i++)
                {
                    bd.Merge(ListBELines[i].Bound());
                }
            }
            //////////////////////////////
            List<Entity> E3D = new List<Entity>();
            for (int i = 0; i < ListEnts.Count; i++) E3D.AddRange(ListEnts[i].Get3DMian());
            for (int i = 0; i < ZhuDong.Count; i++) E3D.AddRange(ZhuDong[i].Get3DMian());
            foreach (CirZhu cir in ListCirZhu)
            {
                // Each column becomes a face on the 柱面 layer at its BiaoGao, with a quarter of its
                // GaoDu.
                MianLiang mb = new MianLiang(cir.PS, "柱面", cir.BiaoGao, cir.GaoDu*0.25);
                mb.color = cir.color;
                E3D.Add(mb);
            }

            double x = (bd.X2 + bd.X1) * 0.5;
            double y = (bd.Y2 + bd.Y1) * 0.5;
            double z = (Min + Max) * 0.5;

            // The offset uses a quarter of the bounds centre and height midpoint to match the 0.25
            // scale applied to all solids.
            Matrax3d mat = Matrax3d.CreateTranslated(
                new Vector3d(-x*0.25, -y*0.25, -z*0.25));
            mat *= Matrax3d.CreateScaled(0.25, 0.25, 0.25);
            foreach (Entity ent in E3D)
            {
                ent.Transform(mat);
            }
            //////////////////////////////








            //get model line
            Matrax3d mat1 = Matrax3d.CreateTranslated(
                new Vector3d(-x*0.25, -y*0.25, -z*0.5));
            // Line faces get their own translation with no scaling, and each generated face list
            // and sub-list becomes a maroon face.
            foreach (BELine2d bel in ListBELines)
            {
                List<List<Point3d>> Subs = new List<List<Point3d>>();
                List<List<Point3d>> lls = bel.Get3DMian(z,Subs);
                foreach (List<Point3d> ls in lls)
                {
                    List<Point3d> temps = ls;
                    Mian3D1 me = new Mian3D1(temps);
                    me.Transform(mat1);
                    me.color = Color.Maroon;
                    E3D.Add(me);
                }
                foreach (List<Point3d> ls in Subs)
                {
                    List<Point3d> temps = ls;
                    Mian3D1 me = new Mian3D1(temps);
                    me.Transform(mat1);
                    me.color = Color.Maroon;
                    E3D.Add(me);
                }
            }











            Point3d mx = new Point3d(bd.X2, bd.Y2, 0);
            Point3d mn = new Point3d(bd.X1, bd.Y1, -z);
            _3DModel md = new _3DModel();
            md.TopMost = true;
            md.Show();
            // The view extent is the diagonal from the bounds' low corner at depth -z to the high
            // corner at 0, plus 1000.
            md.LoadData(E3D, (mx - mn).Length() + 1000);
        }
        private static List<Point2d> _DianXuan(Editor t)
        {
            List<Point2d> ps = new List<Point2d>();
            // Returns null if the first pick is cancelled. Later picks rubber-band from the
            // previous point until any non-OK status ends the list.
            PromptPointResult pr = t.GetPoint("请选取点");
            if (pr.Status != PromptStatus.OK) return null;
            ps.Add(pr.Value.To2d());
            while (true)
            {
                pr = t.GetPoint("请选取点", ps.Last().To3d());
                if (pr.Status != PromptStatus.OK)
                {
                    break;
                }
                ps.Add(pr.Value.To2d());
            }
            return ps;
        }
        private static void Add(Editor t, Entity ent)
        {
            // The addition is bracketed by StartRecord/EndRecord before committing and redrawing.
            t.StartRecord();
            t.AddEntity(ent);
            t.EndRecord();
            t.Commit();
            t.Draw();
        }
        private static DbPolyline _XianXuan(Editor t, ref Point3d s, ref Point3d e)
        {
            // s is updated as soon as the start is picked, so it changes even when the end prompt
            // is later cancelled.
            PromptPointResult sp = t.GetPoint("指定起点");
            if (sp.Status != PromptStatus.OK) return null;
            s = sp.Value;
            var dynamicReseiveHandle = new Action<Entity, Point3d>(
                (ent, pt) =>
                {
                    DbPolyline alpLine = (DbPolyline)ent;
                    Point2d lastSketchpt = sp.Value.To2d();
                    double maxX = Math.Max(pt.X, lastSketchpt.X);
                    double minX = Math.Min(pt.X, lastSketchpt.X);
                    double maxY = Math.Max(pt.Y, lastSketchpt.Y);
                    double minY = Math.Min(pt.Y, lastSketchpt.Y);
                    // The four vertices are rewritten as an axis-aligned rectangle spanning the
                    // start point and the cursor, whichever corner the cursor is in.
                    alpLine.SetPoint(0, new Point2d(minX, minY));
                    alpLine.SetPoint(1, new Point2d(maxX, minY));
                    alpLine.SetPoint(2, new Point2d(maxX, maxY));
                    alpLine.SetPoint(3, new Point2d(minX, maxY));
                });//动态反馈函数
            Point2d p = sp.Value.To2d();
            // The preview starts as four copies of the start point. The returned polyline keeps
            // the corners from the last cursor update.
            DbPolyline line = new DbPolyline(new List<Point2d>() { p, p, p, p },1, true);
            line.color = Color.Red;
            PromptPointResult pr = t.GetPoint("指定终点", line, dynamicReseiveHandle);
            if (pr.Status != PromptStatus.OK) return null;
            e = pr.Value;
            return line;
        }
    }
}
