// Stand-in of AutoCAD's Autodesk.AutoCAD.Runtime: command attribute, runtime classes, overrule
// registry (overrules chain per entity class, the head first), the host's exception type.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.Runtime
{
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public class CommandMethodAttribute : Attribute
    {
        public string GlobalName { get; }
        public CommandFlags Flags { get; }
        public CommandMethodAttribute(string globalName) { GlobalName = globalName; }
        public CommandMethodAttribute(string globalName, CommandFlags flags) { GlobalName = globalName; Flags = flags; }
    }

    [Flags] public enum CommandFlags { Modal = 0, Transparent = 1, UsePickSet = 2, Redraw = 4, Session = 0x200000 }

    public enum ErrorStatus { OK = 0, InvalidInput = 5, KeyNotFound = 31, DuplicateRecordName = 76, NullObjectId = 77, WasErased = 86, NotInDatabase = 109, NotApplicable = 3, InvalidDxfCode = 12 }

    public class Exception : System.Exception
    {
        public ErrorStatus ErrorStatus { get; }
        public Exception(ErrorStatus s) : base(s.ToString()) { ErrorStatus = s; }
    }

    public class DisposableWrapper : IDisposable
    {
        public bool IsDisposed { get; private set; }
        /// <summary>
        /// Only sets the flag and releases no underlying object, unlike AutoCAD, where disposing a
        /// wrapper frees or closes the native object it wraps.
        /// </summary>
        public virtual void Dispose() { IsDisposed = true; }
    }

    public class RXClass
    {
        static readonly Dictionary<Type, RXClass> all = new Dictionary<Type, RXClass>();
        public Type Type { get; }
        /// <summary>
        /// The name is built from the .NET type name, so it can differ from AutoCAD's: Solid3d
        /// gives AcDbSolid3d here, where AutoCAD reports AcDb3dSolid.
        /// </summary>
        public string Name => "AcDb" + Type.Name;
        RXClass(Type t) { Type = t; }
        internal static RXClass Of(Type t) { lock (all) { if (!all.TryGetValue(t, out var c)) all[t] = c = new RXClass(t); return c; } }
    }

    public class RXObject : DisposableWrapper
    {
        public static RXClass GetClass(Type t) => RXClass.Of(t);
    }

    public abstract class Overrule : RXObject
    {
        static readonly List<KeyValuePair<RXClass, Overrule>> registry = new List<KeyValuePair<RXClass, Overrule>>();
        public static bool Overruling { get; set; }
        public static void AddOverrule(RXClass cls, Overrule o, bool addAtLast)
        {
            var kv = new KeyValuePair<RXClass, Overrule>(cls, o);
            if (addAtLast) registry.Add(kv); else registry.Insert(0, kv);
        }
        public static void RemoveOverrule(RXClass cls, Overrule o) => registry.RemoveAll(kv => kv.Key == cls && kv.Value == o);
        public virtual bool IsApplicable(RXObject subject) => true;

        /// <summary>The overrules of kind T that apply to the object, in calling order.</summary>
        internal static List<T> Chain<T>(object subject) where T : Overrule
        {
            if (!Overruling) return new List<T>();
            var list = new List<T>();
            for (int i = 0; i < registry.Count; i++)
                if (registry[i].Value is T t && registry[i].Key.Type.IsInstanceOfType(subject) && t.IsApplicable(subject as RXObject)) list.Add(t);
            return list;
        }
        /// <summary>The overrule after this one in the chain, or null when the object's own behaviour comes next.</summary>
        internal T Next<T>(object subject) where T : Overrule
        {
            var c = Chain<T>(subject); int i = c.IndexOf((T)(object)this);
            return i >= 0 && i + 1 < c.Count ? c[i + 1] : null;
        }
    }
}
