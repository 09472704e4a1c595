// Stand-in of AutoCAD's late-bound COM model (Autodesk.AutoCAD.Interop), as far as the plug-in
// reaches it: menu groups, menus and toolbars (recorded, nothing else), blocks with attributes and
// lightweight polylines, block insertion, layers. Works on the same in-memory database.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.Interop
{
    public class AcadApplication
    {
        public AcadMenuGroups MenuGroups { get; } = new AcadMenuGroups();
        public AcadMenuBar MenuBar { get; } = new AcadMenuBar();
        public AcadDocument ActiveDocument => (AcadDocument)Application.DocumentManager.MdiActiveDocument.AcadDocument;
    }

    public class AcadMenuGroups
    {
        readonly List<AcadMenuGroup> groups = new List<AcadMenuGroup> { new AcadMenuGroup("ACAD") };
        public int Count => groups.Count;
        public AcadMenuGroup Item(object index) => index is string s ? groups.First(g => g.Name == s) : groups[Convert.ToInt32(index)];
    }

    public class AcadMenuGroup
    {
        public string Name { get; }
        public AcadPopupMenus Menus { get; } = new AcadPopupMenus();
        public AcadToolbars Toolbars { get; } = new AcadToolbars();
        internal AcadMenuGroup(string name) { Name = name; }
    }

    public class AcadMenuBar
    {
        internal readonly List<AcadPopupMenu> Menus = new List<AcadPopupMenu>();
        public int Count => Menus.Count;
    }

    public class AcadPopupMenus
    {
        readonly List<AcadPopupMenu> menus = new List<AcadPopupMenu>();
        public int Count => menus.Count;
        public AcadPopupMenu Add(string name) { var m = new AcadPopupMenu(name); menus.Add(m); Host.Log("menu " + name); return m; }
        public AcadPopupMenu Item(object index) => index is string s ? menus.First(m => m.Name == s) : menus[Convert.ToInt32(index)];
    }

    public class AcadPopupMenu
    {
        readonly List<AcadPopupMenuItem> items = new List<AcadPopupMenuItem>();
        public string Name { get; }
        public int Count => items.Count;
        public bool OnMenuBar { get; private set; }
        internal AcadPopupMenu(string name) { Name = name; }
        AcadPopupMenuItem Insert(object index, AcadPopupMenuItem it)
        {
            int i = Math.Max(0, Math.Min(Convert.ToInt32(index), items.Count));
            items.Insert(i, it);
            Host.Log("menu item " + Name + " / " + it.Label + (it.Macro != null ? " -> " + it.Macro.Trim() : ""));
            return it;
        }
        public AcadPopupMenuItem AddMenuItem(object index, string label, string macro) => Insert(index, new AcadPopupMenuItem { Label = label, Macro = macro });
        public AcadPopupMenu AddSubMenu(object index, string label)
        {
            var sub = new AcadPopupMenu(label);
            Insert(index, new AcadPopupMenuItem { Label = label, SubMenu = sub });
            return sub;
        }
        public AcadPopupMenuItem Item(object index) => items[Convert.ToInt32(index)];
        public void InsertInMenuBar(object index)
        {
            var bar = ((AcadApplication)Application.AcadApplication).MenuBar.Menus;
            bar.Insert(Math.Max(0, Math.Min(Convert.ToInt32(index), bar.Count)), this);
            OnMenuBar = true;
        }
    }

    public class AcadPopupMenuItem
    {
        public string Label { get; set; }
        public string Macro { get; set; }
        public string HelpString { get; set; }
        public AcadPopupMenu SubMenu { get; internal set; }
    }

    public class AcadToolbars
    {
        readonly List<AcadToolbar> bars = new List<AcadToolbar>();
        public int Count => bars.Count;
        public AcadToolbar Add(string name) { var t = new AcadToolbar { Name = name }; bars.Add(t); Host.Log("toolbar " + name); return t; }
        public AcadToolbar Item(object index) => bars[Convert.ToInt32(index)];
    }

    public class AcadToolbar
    {
        readonly List<AcadToolbarItem> items = new List<AcadToolbarItem>();
        public string Name { get; set; }
        public int Count => items.Count;
        public bool Visible { get; set; }
        public int Left { get; set; }
        public int Top { get; set; }
        public int DockStatus { get; private set; } = 4;
        public void Dock(object side) => DockStatus = Convert.ToInt32(side);
        public AcadToolbarItem AddToolbarButton(object index, string name, string helpString, string macro)
        {
            var b = new AcadToolbarItem { Name = name, HelpString = helpString, Macro = macro };
            items.Add(b);
            Host.Log("toolbar button " + Name + " / " + name);
            return b;
        }
    }

    public class AcadToolbarItem
    {
        public string Name { get; set; }
        public string HelpString { get; set; }
        public string Macro { get; set; }
        public string SmallBitmap { get; private set; }
        public void SetBitmaps(string small, string large) => SmallBitmap = small;
    }

    public class AcadDocument
    {
        readonly Document doc;
        internal AcadDocument(Document d) { doc = d; }
        internal Database Db => doc.Database;
        public AcadBlocks Blocks => new AcadBlocks(this);
        public AcadBlock ModelSpace => new AcadBlock(this, Db.ModelSpace);
        public AcadLayers Layers => new AcadLayers(this);
        public void SendCommand(string command) => Host.Send(command);
        internal static Point3d P(object pt) { var a = ((IEnumerable)pt).Cast<object>().Select(Convert.ToDouble).ToArray(); return new Point3d(a[0], a[1], a.Length > 2 ? a[2] : 0); }
    }

    public class AcadBlocks
    {
        readonly AcadDocument doc;
        internal AcadBlocks(AcadDocument d) { doc = d; }
        BlockTable Table => (BlockTable)doc.Db.BlockTableId.GetObject(OpenMode.ForRead);
        public int Count => Table.Count();
        public AcadBlock Add(object insertionPoint, string name)
        {
            var t = Table;
            if (t.Has(name)) return new AcadBlock(doc, (BlockTableRecord)t[name].GetObject(OpenMode.ForWrite));
            var r = new BlockTableRecord { Name = name, Origin = AcadDocument.P(insertionPoint) };
            t.Add(r);
            return new AcadBlock(doc, r);
        }
        public AcadBlock Item(object index) => index is string s ? new AcadBlock(doc, (BlockTableRecord)Table[s].GetObject(OpenMode.ForRead)) : new AcadBlock(doc, (BlockTableRecord)Table.ElementAt(Convert.ToInt32(index)).GetObject(OpenMode.ForRead));
    }

    public class AcadEntity
    {
        internal readonly Entity E;
        internal AcadEntity(Entity e) { E = e; }
        public string Layer { get => E.Layer; set => E.Layer = value; }
        public int color { get => E.ColorIndex; set => E.ColorIndex = (short)value; }
        public string Handle => E.Handle.ToString();
        public string ObjectName => "AcDb" + E.GetType().Name;
        public void Delete() => E.Erase();
        public void Rotate(object basePoint, double angle) => E.TransformBy(Matrix3d.Rotation(angle, Vector3d.ZAxis, AcadDocument.P(basePoint)));
        public void Move(object from, object to) => E.TransformBy(Matrix3d.Displacement(AcadDocument.P(to) - AcadDocument.P(from)));
    }

    /// <summary>Attribute definition: alignments as COM numbers them (horizontal 0 left, 1 center, 2 right; vertical 0 base .. 3 top).</summary>
    public class AcadAttribute : AcadEntity
    {
        AttributeDefinition A => (AttributeDefinition)E;
        internal AcadAttribute(AttributeDefinition a) : base(a) { }
        public string TagString { get => A.Tag; set => A.Tag = value; }
        public string TextString { get => A.TextString; set => A.TextString = value; }
        public bool Invisible { get => A.Invisible; set => A.Invisible = value; }
        public int HorizontalAlignment { get => (int)A.HorizontalMode; set => A.HorizontalMode = (TextHorizontalMode)value; }
        public int VerticalAlignment { get => (int)A.VerticalMode; set => A.VerticalMode = (TextVerticalMode)value; }
        public object TextAlignmentPoint { get => A.AlignmentPoint.ToArray(); set => A.AlignmentPoint = AcadDocument.P(value); }
        public object InsertionPoint { get => A.Position.ToArray(); set => A.Position = AcadDocument.P(value); }
        public double Height { get => A.Height; set => A.Height = value; }
    }

    public class AcadLWPolyline : AcadEntity
    {
        Polyline Pl => (Polyline)E;
        internal AcadLWPolyline(Polyline p) : base(p) { }
        public double ConstantWidth { get => Pl.ConstantWidth; set => Pl.ConstantWidth = value; }
        public bool Closed { get => Pl.Closed; set => Pl.Closed = value; }
    }

    public class AcadBlockReference : AcadEntity
    {
        BlockReference R => (BlockReference)E;
        internal AcadBlockReference(BlockReference r) : base(r) { }
        public string Name => R.Name;
        public object InsertionPoint => R.Position.ToArray();
        /// <summary>Gives the reference its own anonymous copy of the block's definition.</summary>
        public void ConvertToAnonymousBlock()
        {
            var db = R.Database;
            var src = (BlockTableRecord)R.BlockTableRecord.GetObject(OpenMode.ForRead);
            var table = (BlockTable)db.BlockTableId.GetObject(OpenMode.ForWrite);
            int n = 1; while (table.Has("*U" + n)) n++;
            var copy = new BlockTableRecord { Name = "*U" + n, Origin = src.Origin };
            table.Add(copy);
            foreach (var e in src.Entities.Where(x => !x.IsErased)) copy.AppendEntity((Entity)e.Clone());
            R.BlockTableRecord = copy.ObjectId;
        }
    }

    public class AcadBlock : IEnumerable
    {
        readonly AcadDocument doc;
        readonly BlockTableRecord r;
        internal AcadBlock(AcadDocument d, BlockTableRecord rec) { doc = d; r = rec; }
        public string Name => r.Name;
        public int Count => r.Count();
        ObjectId Append(Entity e) => r.AppendEntity(e);
        public AcadAttribute AddAttribute(double height, object mode, string prompt, object insertionPoint, string tag, object value)
        {
            var p = AcadDocument.P(insertionPoint);
            var a = new AttributeDefinition { Height = height, Prompt = prompt, Tag = tag, TextString = Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture), Position = p, AlignmentPoint = p };
            a.SetDatabaseDefaults();
            Append(a);
            return new AcadAttribute(a);
        }
        public AcadLWPolyline AddLightWeightPolyline(object vertices)
        {
            var v = ((IEnumerable)vertices).Cast<object>().Select(Convert.ToDouble).ToArray();
            var pl = new Polyline();
            for (int i = 0; i + 1 < v.Length; i += 2) pl.AddVertexAt(i / 2, new Point2d(v[i], v[i + 1]), 0, 0, 0);
            pl.SetDatabaseDefaults();
            Append(pl);
            return new AcadLWPolyline(pl);
        }
        public AcadEntity AddLine(object a, object b) { var l = new Line(AcadDocument.P(a), AcadDocument.P(b)); l.SetDatabaseDefaults(); Append(l); return new AcadEntity(l); }
        /// <summary>Inserts a block by name, with one attribute per definition in it.</summary>
        public AcadBlockReference InsertBlock(object insertionPoint, string name, double xScale, double yScale, double zScale, double rotation)
        {
            var table = (BlockTable)doc.Db.BlockTableId.GetObject(OpenMode.ForRead);
            var def = (BlockTableRecord)table[name].GetObject(OpenMode.ForRead);
            var br = new BlockReference(AcadDocument.P(insertionPoint), def.ObjectId) { Rotation = rotation, ScaleFactors = new Scale3d(xScale, yScale, zScale) };
            br.SetDatabaseDefaults();
            Append(br);
            var m = br.BlockTransform;
            foreach (var d in def.Entities.OfType<AttributeDefinition>().Where(x => !x.IsErased && !x.Constant))
            {
                var a = new AttributeReference();
                a.SetAttributeFromBlock(d, m);
                br.AttributeCollection.AppendAttribute(a);
            }
            return new AcadBlockReference(br);
        }
        /// <summary>Erases the block definition and what it holds.</summary>
        public void Delete()
        {
            foreach (var e in r.Entities) e.Erase();
            r.Erase();
        }
        public IEnumerator GetEnumerator() => r.Entities.Where(e => !e.IsErased).Select(e => (object)new AcadEntity(e)).GetEnumerator();
    }

    public class AcadLayers : IEnumerable
    {
        readonly AcadDocument doc;
        internal AcadLayers(AcadDocument d) { doc = d; }
        List<LayerTableRecord> All => ((LayerTable)doc.Db.LayerTableId.GetObject(OpenMode.ForRead)).Records.Where(r => !r.IsErased).Cast<LayerTableRecord>().ToList();
        public int Count => All.Count;
        public AcadLayer Item(object index) => new AcadLayer(index is string s ? All.First(l => string.Equals(l.Name, s, StringComparison.OrdinalIgnoreCase)) : All[Convert.ToInt32(index)]);
        public AcadLayer Add(string name)
        {
            var t = (LayerTable)doc.Db.LayerTableId.GetObject(OpenMode.ForWrite);
            if (!t.Has(name)) t.Add(new LayerTableRecord { Name = name });
            return Item(name);
        }
        public IEnumerator GetEnumerator() => All.Select(l => (object)new AcadLayer(l)).GetEnumerator();
    }

    public class AcadLayer
    {
        readonly LayerTableRecord l;
        internal AcadLayer(LayerTableRecord r) { l = r; }
        public string Name => l.Name;
        public bool LayerOn { get => !l.IsOff; set => l.IsOff = !value; }
        public bool Lock { get => l.IsLocked; set => l.IsLocked = value; }
        public bool Freeze { get => l.IsFrozen; set => l.IsFrozen = value; }
        public int color { get => l.Color.ColorIndex; set => l.Color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, (short)value); }
    }
}
