// Stand-in of AutoCAD's Autodesk.AutoCAD.DatabaseServices core: an in-memory drawing database with
// object ids, symbol tables, transactions (commit / abort restores what was opened), xdata.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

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
        internal Dictionary<string, List<TypedValue>> Xd = new Dictionary<string, List<TypedValue>>();
        public ObjectId ObjectId { get; internal set; }
        public ObjectId OwnerId { get; internal set; }
        public Database Database { get; internal set; }
        public Handle Handle { get; internal set; }
        public bool IsErased { get; internal set; }
        public bool IsWriteEnabled { get; internal set; } = true;
        public bool IsNewObject => ObjectId.IsNull;

        /// <summary>All xdata, each application's group led by its 1001 name; setting replaces the groups it names.</summary>
        public ResultBuffer XData
        {
            get
            {
                if (Xd.Count == 0) return null;
                var rb = new ResultBuffer();
                foreach (var kv in Xd) { rb.Add(new TypedValue(1001, kv.Key)); foreach (var tv in kv.Value) rb.Add(tv); }
                return rb;
            }
            set
            {
                if (value == null) return;
                List<TypedValue> cur = null;
                foreach (var tv in value)
                {
                    if (tv.TypeCode == 1001) { cur = new List<TypedValue>(); Xd[(string)tv.Value] = cur; }
                    else if (cur == null) throw new Runtime.Exception(ErrorStatus.InvalidInput);
                    else cur.Add(TypedValue.Stored(tv));
                }
                foreach (var k in Xd.Where(kv => kv.Value.Count == 0).Select(kv => kv.Key).ToList()) Xd.Remove(k);
            }
        }

        public ResultBuffer GetXDataForApplication(string app)
        {
            if (!Xd.TryGetValue(app, out var l)) return null;
            var rb = new ResultBuffer(new TypedValue(1001, app));
            foreach (var tv in l) rb.Add(tv);
            return rb;
        }

        public void UpgradeOpen() { IsWriteEnabled = true; Database?.TransactionManager.Touch(this); }
        public void DowngradeOpen() { IsWriteEnabled = false; }
        public void Erase() => Erase(true);
        public void Erase(bool erasing)
        {
            Database?.TransactionManager.Touch(this);
            IsErased = erasing;
        }

        // Snapshot/restore for aborted transactions: a shallow copy with copied collections.
        internal virtual DBObject Snapshot()
        {
            var c = (DBObject)MemberwiseClone();
            c.Xd = Xd.ToDictionary(kv => kv.Key, kv => new List<TypedValue>(kv.Value));
            return c;
        }
        internal void RestoreFrom(DBObject s)
        {
            for (var t = GetType(); t != null && t != typeof(object); t = t.BaseType)
                foreach (var f in t.GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly))
                    f.SetValue(this, f.GetValue(s));
        }
    }

    public class SymbolTableRecord : DBObject
    {
        public string Name { get; set; } = "";
    }

    public class SymbolTable : DBObject, IEnumerable<ObjectId>
    {
        internal List<SymbolTableRecord> Records = new List<SymbolTableRecord>();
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
        public ObjectId Add(SymbolTableRecord r)
        {
            if (Has(r.Name)) throw new Runtime.Exception(ErrorStatus.DuplicateRecordName);
            Database.Register(r, this);
            Records.Add(r);
            Database.TransactionManager.Created(r, () => Records.Remove(r));
            return r.ObjectId;
        }
        public IEnumerator<ObjectId> GetEnumerator() => Records.Where(r => !r.IsErased).Select(r => r.ObjectId).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        internal override DBObject Snapshot() { var s = (SymbolTable)base.Snapshot(); s.Records = new List<SymbolTableRecord>(Records); return s; }
    }

    public class BlockTable : SymbolTable { }
    public class LayerTable : SymbolTable { }
    public class RegAppTable : SymbolTable { }
    public class TextStyleTable : SymbolTable { }

    public class RegAppTableRecord : SymbolTableRecord { }

    public class LayerTableRecord : SymbolTableRecord
    {
        public bool IsOff { get; set; }
        public bool IsFrozen { get; set; }
        public bool IsLocked { get; set; }
        public Colors.Color Color { get; set; } = Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, 7);
    }

    public class TextStyleTableRecord : SymbolTableRecord
    {
        public string FileName { get; set; } = "txt";
        public string BigFontFileName { get; set; } = "";
        public double TextSize { get; set; }
        public double XScale { get; set; } = 1;
    }

    public class BlockTableRecord : SymbolTableRecord, IEnumerable<ObjectId>
    {
        public const string ModelSpace = "*Model_Space";
        public const string PaperSpace = "*Paper_Space";
        internal List<Entity> Entities = new List<Entity>();
        internal DrawOrderTable Order;
        public Point3d Origin { get; set; }
        public bool IsAnonymous => Name.StartsWith("*U");
        public bool HasAttributeDefinitions => Entities.OfType<AttributeDefinition>().Any();
        public ObjectId AppendEntity(Entity e)
        {
            if (Database == null) throw new Runtime.Exception(ErrorStatus.NotInDatabase);
            Database.Register(e, this);
            Entities.Add(e);
            Database.TransactionManager.Created(e, () => Entities.Remove(e));
            return e.ObjectId;
        }
        public ObjectId DrawOrderTableId
        {
            get
            {
                if (Order == null) { Order = new DrawOrderTable { Owner = this }; Database.Register(Order, this); }
                return Order.ObjectId;
            }
        }
        public BlockTableRecordEnumerator GetEnumerator() => new BlockTableRecordEnumerator(Entities.Where(e => !e.IsErased).Select(e => e.ObjectId).ToList());
        IEnumerator<ObjectId> IEnumerable<ObjectId>.GetEnumerator() => GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        internal override DBObject Snapshot() { var s = (BlockTableRecord)base.Snapshot(); s.Entities = new List<Entity>(Entities); return s; }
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

    /// <summary>Draw order of a block: MoveToBottom puts the entities first in the record's list.</summary>
    public class DrawOrderTable : DBObject
    {
        internal BlockTableRecord Owner;
        public void MoveToBottom(ObjectIdCollection ids)
        {
            var moved = ids.Select(i => i.Obj).OfType<Entity>().Where(Owner.Entities.Contains).ToList();
            Owner.Entities.RemoveAll(moved.Contains);
            Owner.Entities.InsertRange(0, moved);
        }
        public void MoveToTop(ObjectIdCollection ids)
        {
            var moved = ids.Select(i => i.Obj).OfType<Entity>().Where(Owner.Entities.Contains).ToList();
            Owner.Entities.RemoveAll(moved.Contains);
            Owner.Entities.AddRange(moved);
        }
    }

    public class Database : IDisposable
    {
        long nextHandle = 0x20;
        internal readonly List<DBObject> Objects = new List<DBObject>();
        public TransactionManager TransactionManager { get; }
        public ObjectId BlockTableId { get; }
        public ObjectId LayerTableId { get; }
        public ObjectId RegAppTableId { get; }
        public ObjectId TextStyleTableId { get; }
        public ObjectId Clayer { get; set; }
        public ObjectId Textstyle { get; set; }
        public Database() : this(true, true) { }
        public Database(bool buildDefaultDrawing, bool noDocument)
        {
            TransactionManager = new TransactionManager(this);
            BlockTableId = Register(new BlockTable(), null);
            LayerTableId = Register(new LayerTable(), null);
            RegAppTableId = Register(new RegAppTable(), null);
            TextStyleTableId = Register(new TextStyleTable(), null);
            Add(BlockTableId, new BlockTableRecord { Name = BlockTableRecord.ModelSpace });
            Add(BlockTableId, new BlockTableRecord { Name = BlockTableRecord.PaperSpace });
            Clayer = Add(LayerTableId, new LayerTableRecord { Name = "0" });
            Add(RegAppTableId, new RegAppTableRecord { Name = "ACAD" });
            Textstyle = Add(TextStyleTableId, new TextStyleTableRecord { Name = "Standard" });
        }
        ObjectId Add(ObjectId table, SymbolTableRecord r) => ((SymbolTable)table.Obj).Add(r);
        internal ObjectId Register(DBObject o, DBObject owner)
        {
            o.Database = this;
            o.Handle = new Handle(nextHandle++);
            o.ObjectId = new ObjectId(o);
            if (owner != null) o.OwnerId = owner.ObjectId;
            Objects.Add(o);
            return o.ObjectId;
        }
        /// <summary>The model space record, where the host keeps what is drawn.</summary>
        public BlockTableRecord ModelSpace => (BlockTableRecord)((BlockTable)BlockTableId.Obj)[BlockTableRecord.ModelSpace].Obj;
        internal T Table<T>(ObjectId id) where T : SymbolTable => (T)id.Obj;
        internal LayerTableRecord Layer(string name) => (LayerTableRecord)Table<LayerTable>(LayerTableId).Records.FirstOrDefault(r => string.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase));
        public ObjectId GetObjectId(bool createIfNotFound, Handle h, int reserved) => Objects.FirstOrDefault(o => o.Handle.Value == h.Value)?.ObjectId ?? ObjectId.Null;
        public void Dispose() { }
    }

    public static class HostApplicationServices
    {
        public static Database WorkingDatabase { get; set; }
    }

    public class TransactionManager
    {
        readonly Database db;
        internal readonly List<Transaction> Open = new List<Transaction>();
        internal TransactionManager(Database d) { db = d; }
        public Transaction StartTransaction() { var t = new Transaction(this); Open.Add(t); return t; }
        public Transaction StartOpenCloseTransaction() => StartTransaction();
        public Transaction TopTransaction => Open.LastOrDefault();
        public int NumberOfActiveTransactions => Open.Count;
        public void AddNewlyCreatedDBObject(DBObject o, bool add) => TopTransaction?.AddNewlyCreatedDBObject(o, add);
        public DBObject GetObject(ObjectId id, OpenMode mode) => TopTransaction != null ? TopTransaction.GetObject(id, mode) : id.GetObject(mode);
        internal void Touch(DBObject o) => TopTransaction?.Remember(o);
        internal void Created(DBObject o, Action undo) => TopTransaction?.Undo.Add(() => { undo(); o.IsErased = true; });
    }

    public class Transaction : IDisposable
    {
        readonly TransactionManager tm;
        readonly Dictionary<DBObject, DBObject> snaps = new Dictionary<DBObject, DBObject>();
        internal readonly List<Action> Undo = new List<Action>();
        bool done;
        internal Transaction(TransactionManager m) { tm = m; }
        public TransactionManager TransactionManager => tm;
        internal void Remember(DBObject o) { if (!done && !snaps.ContainsKey(o)) snaps[o] = o.Snapshot(); }
        public DBObject GetObject(ObjectId id, OpenMode mode) => id.GetObject(mode, false);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased) => id.GetObject(mode, openErased);
        public void AddNewlyCreatedDBObject(DBObject o, bool add) { }
        public void Commit()
        {
            if (done) throw new Runtime.Exception(ErrorStatus.InvalidInput);
            done = true; tm.Open.Remove(this);
            var outer = tm.TopTransaction;
            if (outer != null) { foreach (var kv in snaps) if (!outer.Has(kv.Key)) outer.Keep(kv.Key, kv.Value); outer.Undo.AddRange(Undo); }
        }
        bool Has(DBObject o) => snaps.ContainsKey(o);
        void Keep(DBObject o, DBObject s) => snaps[o] = s;
        public void Abort()
        {
            if (done) return;
            done = true; tm.Open.Remove(this);
            foreach (var kv in snaps) kv.Key.RestoreFrom(kv.Value);
            for (int i = Undo.Count - 1; i >= 0; i--) Undo[i]();
        }
        public void Dispose() => Abort();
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
