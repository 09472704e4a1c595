// Stand-in of AutoCAD's Autodesk.AutoCAD.DatabaseServices core: a database over the CAD stand-in's
// in-memory drawing (stubs/CAD, CadCore.Drawing) with object ids, symbol tables, transactions
// (commit / abort restores what was opened and what was added), xdata.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using CadCore;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum OpenMode { ForRead = 0, ForWrite = 1, ForNotify = 2 }

    public enum DxfCode
    {
        Start = 0, Text = 1, XRefPath = 1, LayerName = 8, Subclass = 100, Operator = -4,
        ExtendedDataAsciiString = 1000, ExtendedDataRegAppName = 1001, ExtendedDataControlString = 1002,
        ExtendedDataXCoordinate = 1010, ExtendedDataWorldXCoordinate = 1011, ExtendedDataWorldXDisp = 1012,
        ExtendedDataReal = 1040, ExtendedDataInteger16 = 1070, ExtendedDataInteger32 = 1071,
    }

    public struct Handle
    {
        public long Value { get; }
        public Handle(long v) { Value = v; }
        public override string ToString() => Value.ToString("X");
    }

    public struct ObjectId
    {
        internal DBObject Obj;
        internal ObjectId(DBObject o) { Obj = o; }
        public static ObjectId Null => default(ObjectId);
        public bool IsNull => Obj == null;
        public bool IsValid => Obj != null;
        public bool IsErased => Obj != null && Obj.IsErased;
        public Database Database => Obj?.Database;
        public Handle Handle => Obj == null ? default(Handle) : Obj.Handle;
        public RXClass ObjectClass => Obj == null ? null : RXObject.GetClass(Obj.GetType());
        public DBObject GetObject(OpenMode mode) => GetObject(mode, false);
        /// <summary>
        /// Opening works with no transaction running, and TransactionManager.GetObject falls back
        /// to it when none is open; in AutoCAD both need an active top transaction.
        /// </summary>
        public DBObject GetObject(OpenMode mode, bool openErased)
        {
            if (Obj == null) throw new Runtime.Exception(ErrorStatus.NullObjectId);
            if (Obj.IsErased && !openErased) throw new Runtime.Exception(ErrorStatus.WasErased);
            Obj.Database?.TransactionManager.Touch(Obj);
            Obj.IsWriteEnabled = mode == OpenMode.ForWrite;
            return Obj;
        }
        public static bool operator ==(ObjectId a, ObjectId b) => ReferenceEquals(a.Obj, b.Obj);
        public static bool operator !=(ObjectId a, ObjectId b) => !(a == b);
        public override bool Equals(object o) => o is ObjectId i && i == this;
        public override int GetHashCode() => Obj == null ? 0 : Obj.GetHashCode();
        public override string ToString() => Obj == null ? "(0)" : "(" + Obj.Handle + ")";
    }

    public class ObjectIdCollection : List<ObjectId>
    {
        public ObjectIdCollection() { }
        public ObjectIdCollection(ObjectId[] ids) : base(ids) { }
    }

    public class DBObjectCollection : List<DBObject>
    {
        public DBObjectCollection() { }
        public new void Add(DBObject o) => base.Add(o);
    }

    public class DBObject : GraphicsInterface.Drawable
    {
        List<CadXItem> xitems = new List<CadXItem>();
        bool erased;
        public ObjectId ObjectId { get; internal set; }
        public ObjectId OwnerId { get; internal set; }
        public Database Database { get; internal set; }
        public Handle Handle { get; internal set; }
        public bool IsErased { get => Erased; internal set => Erased = value; }
        /// <summary>
        /// Only a flag here, since none of the setters in these classes checks it, whereas AutoCAD
        /// throws eNotOpenForWrite when an object opened for read is changed.
        /// </summary>
        public bool IsWriteEnabled { get; internal set; } = true;
        public bool IsNewObject => ObjectId.IsNull;

        /// <summary>The xdata items as the drawing keeps them (an entity's are its CadCore entity's).</summary>
        internal virtual List<CadXItem> XItems => xitems;
        internal virtual bool Erased { get => erased; set => erased = value; }

        /// <summary>All xdata, each application's group led by its 1001 name; setting replaces the groups it names.</summary>
        public ResultBuffer XData
        {
            get => XItems.Count == 0 ? null : new ResultBuffer(XItems.Select(FromCad).ToArray());
            // The 1001 names are not checked against the RegAppTable, so xdata is stored for any
            // application name; AutoCAD throws when the application is not registered.
            set
            {
                if (value == null) return;
                var groups = new List<List<CadXItem>>();
                foreach (var tv in value)
                {
                    if (tv.TypeCode == 1001) groups.Add(new List<CadXItem> { new CadXItem(1001, (string)tv.Value) });
                    else if (groups.Count == 0) throw new Runtime.Exception(ErrorStatus.InvalidInput);
                    else groups[groups.Count - 1].Add(ToCad(TypedValue.Stored(tv)));
                }
                foreach (var g in groups)
                {
                    int at = Group(XItems, (string)g[0].Value, out int n);
                    if (at < 0) at = XItems.Count; else XItems.RemoveRange(at, n);
                    if (g.Count > 1) XItems.InsertRange(at, g);
                }
            }
        }

        public ResultBuffer GetXDataForApplication(string app)
        {
            int at = Group(XItems, app, out int n);
            return at < 0 ? null : new ResultBuffer(XItems.Skip(at).Take(n).Select(FromCad).ToArray());
        }

        /// <summary>Where an application's group (its 1001 item and what follows up to the next) starts, -1 if none, and its length.</summary>
        static int Group(List<CadXItem> items, string app, out int n)
        {
            int at = items.FindIndex(x => x.Code == 1001 && string.Equals((string)x.Value, app, StringComparison.OrdinalIgnoreCase));
            n = 0;
            if (at >= 0) do n++; while (at + n < items.Count && items[at + n].Code != 1001);
            return at;
        }
        static CadXItem ToCad(TypedValue tv) => new CadXItem(tv.TypeCode, tv.Value is Point3d p ? p.ToC() : tv.Value is Vector3d v ? new CadPoint(v.X, v.Y, v.Z)
            : tv.Value is Point2d q ? new CadPoint(q.X, q.Y) : tv.Value);
        static TypedValue FromCad(CadXItem x) => new TypedValue(x.Code, x.Value is CadPoint p ? (object)p.ToP() : x.Value);

        public void UpgradeOpen() { IsWriteEnabled = true; Database?.TransactionManager.Touch(this); }
        public void DowngradeOpen() { IsWriteEnabled = false; }
        public void Erase() => Erase(true);
        public void Erase(bool erasing)
        {
            Database?.TransactionManager.Touch(this);
            IsErased = erasing;
        }

        // Snapshot/restore for aborted transactions: a shallow copy of the object, and a copy of the drawing state behind it.
        internal object Saved;
        internal DBObject Snapshot()
        {
            var c = (DBObject)MemberwiseClone();
            c.xitems = new List<CadXItem>(xitems);
            c.Saved = SaveState();
            return c;
        }
        internal void RestoreFrom(DBObject s)
        {
            CopyFields(s, this);
            LoadState(s.Saved);
        }
        /// <summary>The state of the CadCore object behind this one (a layer, style, block record: a shallow copy).</summary>
        internal virtual object SaveState() => Backing == null ? null : typeof(object).GetMethod("MemberwiseClone", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(Backing, null);
        internal virtual void LoadState(object state) { if (state != null) CopyFields(state, Backing); }
        internal virtual object Backing => null;
        static void CopyFields(object from, object to)
        {
            for (var t = to.GetType(); t != null && t != typeof(object); t = t.BaseType)
                foreach (var f in t.GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly))
                    f.SetValue(to, f.GetValue(from));
        }
    }

    public class SymbolTableRecord : DBObject
    {
        public virtual string Name { get; set; } = "";
        /// <summary>What the record stands for in the drawing (and is found by): its CadCore object, a reg-app's name.</summary>
        internal virtual object Key => Name;
    }

    /// <summary>A symbol table: the records of one of the drawing's lists (layers, text styles, reg-apps, blocks).</summary>
    public abstract class SymbolTable : DBObject, IEnumerable<ObjectId>
    {
        internal abstract IEnumerable<SymbolTableRecord> Records { get; }
        /// <summary>Puts the record's CadCore object into the drawing.</summary>
        internal abstract void Insert(SymbolTableRecord r);
        internal IEnumerable<SymbolTableRecord> Wrapped(IEnumerable<object> items) => items.Select(i => (SymbolTableRecord)Database.Wrap(i, this));
        /// <summary>
        /// This lookup and Has(name) skip erased records; AutoCAD's indexer and Has(name) also
        /// match an erased record of that name, so callers there check IsErased.
        /// </summary>
        public ObjectId this[string name]
        {
            get
            {
            var r = Records.FirstOrDefault(x => !x.IsErased && string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase));
            if (r == null) throw new Runtime.Exception(ErrorStatus.KeyNotFound);
            return r.ObjectId;
            }
        }
        public bool Has(string name) => Records.Any(x => !x.IsErased && string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase));
        public bool Has(ObjectId id) => Records.Any(x => x.ObjectId == id);
        /// <summary>Adds the record; a block named "*U" is numbered (*U1, *U2...), and what was appended to a new block becomes its entities.</summary>
        public ObjectId Add(SymbolTableRecord r)
        {
            if (r is BlockTableRecord && r.Name.Equals("*U", StringComparison.OrdinalIgnoreCase))
                for (int n = 1; Has(r.Name = "*U" + n); n++) { }
            if (Has(r.Name)) throw new Runtime.Exception(ErrorStatus.DuplicateRecordName);
            Insert(r);
            var id = Database.Register(r, this, r.Key);
            (r as BlockTableRecord)?.AppendPending();
            return id;
        }
        public IEnumerator<ObjectId> GetEnumerator() => Records.Where(r => !r.IsErased).Select(r => r.ObjectId).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class BlockTable : SymbolTable
    {
        /// <summary>
        /// Only model space and the drawing's blocks are listed, so looking up
        /// BlockTableRecord.PaperSpace throws KeyNotFound here, while every AutoCAD block table has
        /// a paper space record.
        /// </summary>
        internal override IEnumerable<SymbolTableRecord> Records => new[] { Database.Model }.Concat(Wrapped(Database.Drawing.Blocks));
        internal override void Insert(SymbolTableRecord r) => Database.Drawing.Blocks.Add(((BlockTableRecord)r).B);
    }
    public class LayerTable : SymbolTable
    {
        internal override IEnumerable<SymbolTableRecord> Records => Wrapped(Database.Drawing.Layers);
        internal override void Insert(SymbolTableRecord r) => Database.Drawing.Layers.Add(((LayerTableRecord)r).L);
    }
    public class RegAppTable : SymbolTable
    {
        internal override IEnumerable<SymbolTableRecord> Records => Wrapped(Database.Drawing.RegApps);
        internal override void Insert(SymbolTableRecord r) => Database.Drawing.RegApps.Add(r.Name);
    }
    public class TextStyleTable : SymbolTable
    {
        internal override IEnumerable<SymbolTableRecord> Records => Wrapped(Database.Drawing.TextStyles);
        internal override void Insert(SymbolTableRecord r) => Database.Drawing.TextStyles.Add(((TextStyleTableRecord)r).S);
    }

    public class RegAppTableRecord : SymbolTableRecord { }

    /// <summary>A layer: the drawing's CadLayer (frozen is the stand-in's own flag).</summary>
    public class LayerTableRecord : SymbolTableRecord
    {
        internal readonly CadLayer L;
        public LayerTableRecord() : this(new CadLayer { Name = "" }) { }
        internal LayerTableRecord(CadLayer l) { L = l; }
        internal override object Key => L;
        internal override object Backing => L;
        public override string Name { get => L.Name; set => L.Name = value; }
        public bool IsOff { get => !L.On; set => L.On = !value; }
        public bool IsFrozen { get; set; }
        public bool IsLocked { get => L.Locked; set => L.Locked = value; }
        public Colors.Color Color { get => Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, (short)L.Color); set => L.Color = value.ColorIndex; }
    }

    /// <summary>A text style: the drawing's CadTextStyle (the fixed text size is the stand-in's own).</summary>
    public class TextStyleTableRecord : SymbolTableRecord
    {
        internal readonly CadTextStyle S;
        public TextStyleTableRecord() : this(new CadTextStyle { Name = "", FontFile = "txt" }) { }
        internal TextStyleTableRecord(CadTextStyle s) { S = s; }
        internal override object Key => S;
        internal override object Backing => S;
        public override string Name { get => S.Name; set => S.Name = value; }
        public string FileName { get => S.FontFile; set => S.FontFile = value; }
        public string BigFontFileName { get => S.BigFontFile; set => S.BigFontFile = value; }
        public double TextSize { get; set; }
        public double XScale { get => S.Width; set => S.Width = value; }
    }

    /// <summary>Model space (the drawing's entities) or a block definition (a CadBlock of the drawing).</summary>
    public class BlockTableRecord : SymbolTableRecord, IEnumerable<ObjectId>
    {
        public const string ModelSpace = "*Model_Space";
        public const string PaperSpace = "*Paper_Space";
        internal readonly CadBlock B;
        DrawOrderTable order;
        public BlockTableRecord() : this(new CadBlock { Name = "" }) { }
        internal BlockTableRecord(CadBlock b) { B = b; }
        internal override object Key => B;
        internal override object Backing => B;
        public override string Name { get => B?.Name ?? ModelSpace; set { if (B != null) B.Name = value; } }
        public Point3d Origin { get => B?.Origin.ToP() ?? Point3d.Origin; set { if (B != null) B.Origin = value.ToC(); } }
        /// <summary>A block is erased by taking it out of the drawing's blocks.</summary>
        internal override bool Erased
        {
            get => B != null && Database != null && !Database.Drawing.Blocks.Contains(B);
            // Erasing takes the block out of the drawing's list, so the block table no longer
            // yields it at all, unlike AutoCAD, where an erased record stays in its table.
            set { if (Database == null || B == null) return; if (value) Database.Drawing.Blocks.Remove(B); else if (Erased) Database.Drawing.Blocks.Add(B); }
        }
        /// <summary>The drawing's list this record's entities stand in.</summary>
        internal List<CadEntity> List => B?.Entities ?? Database.Drawing.Entities;
        /// <summary>Its entities, erased ones too (attributes are their block reference's).</summary>
        internal IEnumerable<Entity> Entities => Database == null ? Enumerable.Empty<Entity>() : List.Where(c => c.Owner == null).Select(c => (Entity)Database.Wrap(c, this));
        public bool IsAnonymous => Name.StartsWith("*U");
        public bool HasAttributeDefinitions => Entities.OfType<AttributeDefinition>().Any();
        /// <summary>Entities appended to a new block definition before it is added to the block table.</summary>
        readonly List<Entity> pending = new List<Entity>();
        public ObjectId AppendEntity(Entity e)
        {
            if (Database == null) { if (B == null) throw new Runtime.Exception(ErrorStatus.NotInDatabase); pending.Add(e); return ObjectId.Null; }
            Database.Drawing.Append(e.C, List);
            return Database.Register(e, this, e.C);
        }
        internal void AppendPending() { foreach (var e in pending) AppendEntity(e); pending.Clear(); }
        public ObjectId DrawOrderTableId
        {
            get
            {
                if (order == null) { order = new DrawOrderTable { Owner = this }; Database.Register(order, this); }
                return order.ObjectId;
            }
        }
        public BlockTableRecordEnumerator GetEnumerator() => new BlockTableRecordEnumerator(Entities.Where(e => !e.IsErased).Select(e => e.ObjectId).ToList());
        IEnumerator<ObjectId> IEnumerable<ObjectId>.GetEnumerator() => GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public sealed class BlockTableRecordEnumerator : IEnumerator<ObjectId>
    {
        readonly List<ObjectId> ids; int i = -1;
        internal BlockTableRecordEnumerator(List<ObjectId> l) { ids = l; }
        public ObjectId Current => ids[i];
        object IEnumerator.Current => Current;
        public bool MoveNext() => ++i < ids.Count;
        public void Reset() => i = -1;
        public void Dispose() { }
    }

    /// <summary>Draw order of a block: moves the entities (a block reference with its attributes) to the start or the end of the drawing's list.</summary>
    public class DrawOrderTable : DBObject
    {
        internal BlockTableRecord Owner;
        public void MoveToBottom(ObjectIdCollection ids) => Move(ids, false);
        public void MoveToTop(ObjectIdCollection ids) => Move(ids, true);
        /// <summary>
        /// Here the draw order is the order of the list itself, so moving entities also changes the
        /// order a block's entities enumerate in; AutoCAD keeps draw order in a separate sort table
        /// and leaves the block's own order alone.
        /// </summary>
        void Move(ObjectIdCollection ids, bool top)
        {
            var list = Owner.List;
            var moved = ids.Select(i => i.Obj).OfType<Entity>().Select(e => e.C).Where(c => c.Owner == null && list.Contains(c))
                .SelectMany(c => new[] { c }.Concat(c is CadInsert i ? i.Attributes : Enumerable.Empty<CadEntity>())).ToList();
            list.RemoveAll(moved.Contains);
            if (top) list.AddRange(moved); else list.InsertRange(0, moved);
        }
    }

    /// <summary>
    /// The database of a drawing of the CAD stand-in (stubs/CAD, CadCore.Drawing): its layers, text styles,
    /// reg-apps, blocks and model-space entities are the drawing's, each handed out through one object of
    /// this API made on first use. An entity's handle is its drawing id.
    /// </summary>
    public class Database : IDisposable
    {
        long nextHandle = 1L << 32;
        internal readonly Drawing Drawing;
        internal readonly BlockTableRecord Model = new BlockTableRecord(null);
        readonly List<DBObject> objects = new List<DBObject>();
        readonly Dictionary<object, DBObject> wrappers = new Dictionary<object, DBObject>();
        public TransactionManager TransactionManager { get; }
        public ObjectId BlockTableId { get; }
        public ObjectId LayerTableId { get; }
        public ObjectId RegAppTableId { get; }
        public ObjectId TextStyleTableId { get; }
        public ObjectId Clayer { get => Layer(Drawing.ActiveLayer)?.ObjectId ?? ObjectId.Null; set => Drawing.ActiveLayer = ((SymbolTableRecord)value.Obj).Name; }
        public ObjectId Textstyle
        {
            get => Table<TextStyleTable>(TextStyleTableId).Records.FirstOrDefault(r => r.Name == Drawing.ActiveTextStyle)?.ObjectId ?? ObjectId.Null;
            set => Drawing.ActiveTextStyle = ((SymbolTableRecord)value.Obj).Name;
        }
        public Database() : this(true, true) { }
        public Database(bool buildDefaultDrawing, bool noDocument) : this(new Drawing()) { }
        internal Database(Drawing drawing)
        {
            Drawing = drawing;
            TransactionManager = new TransactionManager(this);
            BlockTableId = Register(new BlockTable(), null);
            LayerTableId = Register(new LayerTable(), null);
            RegAppTableId = Register(new RegAppTable(), null);
            TextStyleTableId = Register(new TextStyleTable(), null);
            Register(Model, BlockTableId.Obj);
        }
        /// <summary>Makes the object this database's; <paramref name="key"/> is the CadCore object (or reg-app name) it stands for.</summary>
        internal ObjectId Register(DBObject o, DBObject owner, object key = null)
        {
            o.Database = this;
            o.Handle = new Handle(o is Entity e ? e.C.Id : nextHandle++);
            o.ObjectId = new ObjectId(o);
            if (owner != null) o.OwnerId = owner.ObjectId;
            if (key != null) wrappers[key] = o; else objects.Add(o);
            return o.ObjectId;
        }
        /// <summary>The object of this API standing for a CadCore object of the drawing (or a reg-app name), made on first use.</summary>
        internal DBObject Wrap(object cad, DBObject owner)
        {
            if (wrappers.TryGetValue(cad, out var o)) return o;
            switch (cad)
            {
                case CadLayer l: o = new LayerTableRecord(l); break;
                case CadTextStyle s: o = new TextStyleTableRecord(s); break;
                case CadBlock b: o = new BlockTableRecord(b); break;
                case string app: o = new RegAppTableRecord { Name = app }; break;
                case CadEntity e: o = Entity.Of(e); owner = e.Owner != null ? Wrap(e.Owner, null) : owner ?? Drawing.Blocks.Where(b => b.Entities.Contains(e)).Select(b => Wrap(b, null)).FirstOrDefault() ?? Model; break;
            }
            Register(o, owner, cad);
            return o;
        }
        /// <summary>The model space record, where the host keeps what is drawn.</summary>
        public BlockTableRecord ModelSpace => Model;
        internal T Table<T>(ObjectId id) where T : SymbolTable => (T)id.Obj;
        internal LayerTableRecord Layer(string name) => (LayerTableRecord)Table<LayerTable>(LayerTableId).Records.FirstOrDefault(r => string.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase));
        /// <summary>
        /// createIfNotFound and reserved are ignored, so no id is ever made for an unknown handle,
        /// which gives ObjectId.Null; in AutoCAD, createIfNotFound true makes an id for that
        /// handle.
        /// </summary>
        public ObjectId GetObjectId(bool createIfNotFound, Handle h, int reserved)
        {
            var e = Drawing.Entities.Concat(Drawing.Blocks.SelectMany(b => b.Entities)).FirstOrDefault(c => c.Id == h.Value);
            return e != null ? Wrap(e, null).ObjectId : objects.FirstOrDefault(o => o.Handle.Value == h.Value)?.ObjectId ?? ObjectId.Null;
        }
        /// <summary>
        /// Does nothing here, while disposing an AutoCAD database frees it.
        /// </summary>
        public void Dispose() { }
    }

    public static class HostApplicationServices
    {
        public static Database WorkingDatabase { get; set; }
    }

    public class TransactionManager
    {
        internal readonly Database Db;
        internal readonly List<Transaction> Open = new List<Transaction>();
        internal TransactionManager(Database d) { Db = d; }
        public Transaction StartTransaction() { var t = new Transaction(this); Open.Add(t); return t; }
        public Transaction StartOpenCloseTransaction() => StartTransaction();
        public Transaction TopTransaction => Open.LastOrDefault();
        public int NumberOfActiveTransactions => Open.Count;
        public void AddNewlyCreatedDBObject(DBObject o, bool add) => TopTransaction?.AddNewlyCreatedDBObject(o, add);
        public DBObject GetObject(ObjectId id, OpenMode mode) => TopTransaction != null ? TopTransaction.GetObject(id, mode) : id.GetObject(mode);
        internal void Touch(DBObject o) => TopTransaction?.Remember(o);
    }

    /// <summary>
    /// A transaction: aborting it puts back the drawing's lists (entities, layers, styles, reg-apps, blocks and
    /// their entities) as they stood at its start, and each object opened or changed in it as it was.
    /// </summary>
    public class Transaction : IDisposable
    {
        readonly TransactionManager tm;
        readonly Dictionary<DBObject, DBObject> snaps = new Dictionary<DBObject, DBObject>();
        readonly List<KeyValuePair<IList, object[]>> lists;
        bool done;
        internal Transaction(TransactionManager m)
        {
            tm = m;
            var d = m.Db.Drawing;
            lists = new IList[] { d.Entities, d.Layers, d.TextStyles, d.RegApps, d.Blocks }.Concat(d.Blocks.Select(b => b.Entities))
                .Select(l => new KeyValuePair<IList, object[]>(l, l.Cast<object>().ToArray())).ToList();
        }
        public TransactionManager TransactionManager => tm;
        internal void Remember(DBObject o) { if (!done && !snaps.ContainsKey(o)) snaps[o] = o.Snapshot(); }
        public DBObject GetObject(ObjectId id, OpenMode mode) => id.GetObject(mode, false);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased) => id.GetObject(mode, openErased);
        /// <summary>
        /// Does nothing here, because AppendEntity or SymbolTable.Add has already put the object in
        /// the drawing and Abort undoes that by restoring the lists taken at the start; in AutoCAD
        /// this call is what hands the new object to the transaction.
        /// </summary>
        public void AddNewlyCreatedDBObject(DBObject o, bool add) { }
        public void Commit()
        {
            if (done) throw new Runtime.Exception(ErrorStatus.InvalidInput);
            done = true; tm.Open.Remove(this);
            var outer = tm.TopTransaction;
            if (outer != null) foreach (var kv in snaps) if (!outer.snaps.ContainsKey(kv.Key)) outer.snaps[kv.Key] = kv.Value;
        }
        public void Abort()
        {
            if (done) return;
            done = true; tm.Open.Remove(this);
            foreach (var kv in snaps) kv.Key.RestoreFrom(kv.Value);
            foreach (var kv in lists) { kv.Key.Clear(); foreach (var o in kv.Value) kv.Key.Add(o); }
        }
        public void Dispose() => Abort();
    }

    /// <summary>Points of this API and of the CAD stand-in's drawing.</summary>
    static class CadPoints
    {
        internal static CadPoint ToC(this Point3d p) => new CadPoint(p.X, p.Y, p.Z);
        internal static Point3d ToP(this CadPoint c) => new Point3d(c.X, c.Y, c.Z);
    }

    /// <summary>One xdata / filter / LISP item: a DXF group code and its value.</summary>
    public struct TypedValue
    {
        public short TypeCode { get; }
        public object Value { get; }
        public TypedValue(int typeCode) : this(typeCode, null) { }
        public TypedValue(int typeCode, object value) { TypeCode = (short)typeCode; Value = value; }
        /// <summary>As the database keeps it: 1070 as a 16-bit integer, 1071 as 32-bit, 1040 as a double.</summary>
        internal static TypedValue Stored(TypedValue tv)
        {
            if (tv.Value is IConvertible && !(tv.Value is string))
            {
                if (tv.TypeCode == 1070) return new TypedValue(1070, Convert.ToInt16(tv.Value));
                if (tv.TypeCode == 1071) return new TypedValue(1071, Convert.ToInt32(tv.Value));
                if (tv.TypeCode >= 1040 && tv.TypeCode <= 1042) return new TypedValue(tv.TypeCode, Convert.ToDouble(tv.Value));
            }
            if (tv.TypeCode == 1000 && tv.Value != null && !(tv.Value is string)) return new TypedValue(1000, Convert.ToString(tv.Value));
            return tv;
        }
        public override string ToString() => "(" + TypeCode + "," + (Value is double d ? Point2d.Fmt(d) : Value) + ")";
    }

    public class ResultBuffer : DisposableWrapper, IEnumerable<TypedValue>
    {
        readonly List<TypedValue> items = new List<TypedValue>();
        public ResultBuffer() { }
        public ResultBuffer(params TypedValue[] values) { items.AddRange(values); }
        public void Add(TypedValue v) => items.Add(v);
        public TypedValue[] AsArray() => items.ToArray();
        public IEnumerator<TypedValue> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        public override string ToString() => string.Join(" ", items);
    }
}
