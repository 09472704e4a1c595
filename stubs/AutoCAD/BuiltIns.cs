// Stand-in of the AutoCAD built-in commands that the plug-in sends to the command line or that
// open its edit hooks: PLINE, LAYON/LAYOFF/LAYLCK, EXPLODE, ERASE, grip editing, BPOLY, AREA of an
// object, select (the pick-first set), and
// PROPERTIES/PEDIT/EATTEDIT (these run only the plug-in's handler of the lock event).
using System;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD
{
    static class BuiltIns
    {
        static Editor Ed => Host.Document.Editor;
        static Database Db => Host.Document.Database;

        internal static bool Known(string name) => new[] { "pline", "layon", "layoff", "laylck", "explode", "erase", "grip", "properties", "pedit", "eattedit", "regen", "select", "bpoly", "area" }.Contains(name.ToLowerInvariant());

        internal static bool Run(string name)
        {
            switch (name.ToLowerInvariant())
            {
                case "pline": Pline(); return true;
                case "layon": foreach (LayerTableRecord l in Db.Table<LayerTable>(Db.LayerTableId).Records) l.IsOff = false; return true;
                case "layoff": LayerOf(l => l.IsOff = true); return true;
                case "laylck": LayerOf(l => l.IsLocked = true); return true;
                case "explode": Explode(); return true;
                case "erase": { var r = Ed.GetSelection(); if (r.Status == PromptStatus.OK) foreach (var id in r.Value.GetObjectIds()) id.GetObject(OpenMode.ForWrite).Erase(); return true; }
                case "grip": Grip(); return true;
                case "properties": case "pedit": case "eattedit": return true; // nothing vetoed it: the host's own editor would open here
                case "regen": Ed.Regen(); return true;
                case "select": Ed.GetSelection(); return true; // the pick-first selection a later PROPERTIES/PEDIT/EATTEDIT edits
                case "bpoly": Bpoly(); return true;
                case "area": Area(); return true;
                default: return false;
            }
        }

        /// <summary>PLINE: points until Enter or cancel, PLINEWID wide, on the current layer.</summary>
        static void Pline()
        {
            double w = Convert.ToDouble(Application.GetSystemVariable("PLINEWID"));
            var pl = new Polyline(); pl.SetDatabaseDefaults();
            for (int i = 0; ; i++)
            {
                var r = Ed.GetPoint(i == 0 ? "Specify start point:" : "Specify next point or [Close]:");
                if (r.Status == PromptStatus.Keyword && r.StringResult.StartsWith("c", StringComparison.OrdinalIgnoreCase)) { pl.Closed = true; break; }
                if (r.Status != PromptStatus.OK) break;
                pl.AddVertexAt(i, new Point2d(r.Value.X, r.Value.Y), 0, w, w);
            }
            if (pl.NumberOfVertices > 1) Db.ModelSpace.AppendEntity(pl);
        }

        /// <summary>BPOLY: for each internal point until Enter, a closed polyline on the current layer over the smallest
        /// closed polyline of the drawing that holds the point.</summary>
        static void Bpoly()
        {
            for (PromptPointResult r; (r = Ed.GetPoint("Pick internal point:")).Status == PromptStatus.OK;)
            {
                var around = Db.ModelSpace.Entities.OfType<Polyline>().Where(e => !e.IsErased && (e.Closed || e.NumberOfVertices > 2 && e.StartPoint == e.EndPoint)
                    && ScriptedInput.Inside(e.Points.ToList(), r.Value)).OrderBy(e => e.Area).FirstOrDefault();
                if (around == null) { Host.Log("Valid hatch boundary not found."); continue; }
                var b = new Polyline { Closed = true }; b.SetDatabaseDefaults();
                for (int i = 0; i < around.NumberOfVertices; i++) b.AddVertexAt(i, around.GetPoint2dAt(i), around.GetBulgeAt(i), 0, 0);
                Db.ModelSpace.AppendEntity(b);
                Host.Log("BPOLY created 1 polyline");
            }
        }

        /// <summary>AREA, Object option: the area and perimeter of the picked curve, into the AREA and PERIMETER variables.</summary>
        static void Area()
        {
            var k = Ed.GetPoint("Specify first corner point or [Object/Add/Subtract]:");
            if (k.Status != PromptStatus.Keyword || !k.StringResult.StartsWith("o", StringComparison.OrdinalIgnoreCase)) return;
            var r = Ed.GetEntity("Select objects:");
            if (r.Status != PromptStatus.OK || !(r.ObjectId.GetObject(OpenMode.ForRead) is Curve c)) return;
            Application.SetSystemVariable("AREA", c.Area);
            Application.SetSystemVariable("PERIMETER", c.Length);
            Host.Log("Area = " + Point2d.Fmt(c.Area) + ", Perimeter = " + Point2d.Fmt(c.Length));
        }

        static void LayerOf(Action<LayerTableRecord> act)
        {
            var r = Ed.GetEntity("Select an object on the layer:");
            if (r.Status == PromptStatus.OK) act(Db.Layer(((Entity)r.ObjectId.GetObject(OpenMode.ForRead)).Layer));
        }

        /// <summary>EXPLODE: each selected entity is replaced by what its explode (with the overrules) gives.</summary>
        static void Explode()
        {
            var r = Ed.GetSelection();
            if (r.Status != PromptStatus.OK) return;
            foreach (var id in r.Value.GetObjectIds())
            {
                var e = (Entity)id.GetObject(OpenMode.ForWrite);
                var set = new DBObjectCollection();
                try { e.Explode(set); } catch (Runtime.Exception) { Host.Log("cannot explode " + e.Handle); continue; }
                foreach (Entity p in set) Db.ModelSpace.AppendEntity(p);
                e.Erase();
            }
        }

        /// <summary>Grip edit: pick the entity, give the grip's number (in the order the grips come) and the offset to move it by.</summary>
        static void Grip()
        {
            var r = Ed.GetEntity("Select object:");
            if (r.Status != PromptStatus.OK) return;
            var e = (Entity)r.ObjectId.GetObject(OpenMode.ForWrite);
            var grips = GripOverrule.GripsOf(e);
            for (int i = 0; i < grips.Count; i++) Host.Log("  grip " + i + " " + grips[i].GripPoint + " " + grips[i].GetType().Name);
            var n = Ed.GetInteger("Grip number:");
            if (n.Status != PromptStatus.OK || n.Value < 0 || n.Value >= grips.Count) return;
            var o = Ed.GetPoint("Offset:");
            if (o.Status != PromptStatus.OK) return;
            GripOverrule.MoveGrip(e, grips[n.Value], o.Value - Point3d.Origin);
        }
    }
}
