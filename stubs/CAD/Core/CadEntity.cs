// Stand-in of the CAD host (AutoCAD): the base of every entity of the in-memory drawing, its
// extended data (xdata) and the text record that the drawing file and the dump are made of.
// Not AutoCAD code; written for the project's callers.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace CadCore
{
    /// <summary>One xdata item: a group code (1000 string, 1001 application, 1010 point, 1040 real, 1070 short, 1071 int...) and its value.</summary>
    public struct CadXItem
    {
        public int Code;
        public object Value;

        public CadXItem(int code, object value) { Code = code; Value = value; }

        public static bool IsPoint(int code) => code >= 1010 && code <= 1013;

        /// <summary>The value as the drawing file writes it.</summary>
        public string ValueText => Value is CadPoint p ? p.ToString()
            : Value is double[] a ? CadPoint.From(a).ToString() : Value is double d ? CadPoint.Text(d)
            : Convert.ToString(Value, CultureInfo.InvariantCulture);

        /// <summary>Reads a value written by <see cref="ValueText"/>; the code gives its type.</summary>
        public static CadXItem Parse(int code, string text)
        {
            object v = text;
            if (IsPoint(code)) v = CadPoint.Parse(text);
            else if (code >= 1040 && code <= 1042) v = CadPoint.Num(text);
            else if (code == 1070) v = short.Parse(text, CultureInfo.InvariantCulture);
            else if (code == 1071) v = int.Parse(text, CultureInfo.InvariantCulture);
            return new CadXItem(code, v);
        }
    }

    /// <summary>
    /// One line of a drawing file: a record name and tab-separated key=value fields, in order
    /// (a key may repeat, as xdata items do). Tab, newline and backslash in values are escaped.
    /// </summary>
    public sealed class CadRecord
    {
        public string Name;
        public readonly List<KeyValuePair<string, string>> Fields = new List<KeyValuePair<string, string>>();

        public CadRecord(string name) { Name = name; }

        public string this[string key] => Fields.Where(f => f.Key == key).Select(f => f.Value).FirstOrDefault();

        public string Get(string key, string fallback) => this[key] ?? fallback;
        public double Num(string key, double fallback = 0) => this[key] is string s && s != "" ? CadPoint.Num(s) : fallback;
        public CadPoint Point(string key) => this[key] is string s && s != "" ? CadPoint.Parse(s) : new CadPoint();
        public bool Flag(string key, bool fallback) => this[key] is string s && s != "" ? s == "1" : fallback;

        public CadRecord Add(string key, string value) { Fields.Add(new KeyValuePair<string, string>(key, value ?? "")); return this; }
        public CadRecord Add(string key, double value) => Add(key, CadPoint.Text(value));
        public CadRecord Add(string key, CadPoint value) => Add(key, value.ToString());
        public CadRecord Add(string key, bool value) => Add(key, value ? "1" : "0");

        public static CadRecord Parse(string line)
        {
            string[] parts = line.Split('\t');
            var r = new CadRecord(parts[0].Trim());
            for (int i = 1; i < parts.Length; i++)
            {
                if (parts[i].Trim() == "") continue;
                int eq = parts[i].IndexOf('=');
                if (eq < 0) throw new FormatException("field without '=': " + parts[i]);
                r.Add(parts[i].Substring(0, eq).Trim(), Unescape(parts[i].Substring(eq + 1)));
            }
            return r;
        }

        public override string ToString()
        {
            var sb = new StringBuilder(Name);
            foreach (var f in Fields) sb.Append('\t').Append(f.Key).Append('=').Append(Escape(f.Value));
            return sb.ToString();
        }

        static string Escape(string s) => s.Replace("\\", "\\\\").Replace("\t", "\\t").Replace("\r", "\\r").Replace("\n", "\\n");

        static string Unescape(string s)
        {
            var sb = new StringBuilder();
            for (int i = 0; i < s.Length; i++)
            {
                if (s[i] != '\\' || i + 1 == s.Length) { sb.Append(s[i]); continue; }
                char c = s[++i];
                sb.Append(c == 't' ? '\t' : c == 'n' ? '\n' : c == 'r' ? '\r' : c);
            }
            return sb.ToString();
        }
    }

    /// <summary>
    /// An entity of the drawing. Subclasses hold the geometry; this holds what all share: id
    /// (handle), layer, colour (256 = by layer), thickness, the erased flag, the owner (an
    /// attribute's block reference) and the xdata, kept as AutoCAD keeps it: one list where each
    /// application's items follow a 1001 item naming it.
    /// </summary>
    public abstract class CadEntity
    {
        public long Id;
        public string Layer = "0";
        public int Color = 256;
        public double Thickness;
        public bool Erased;
        public Drawing Drawing;
        public CadEntity Owner;
        public readonly List<CadXItem> XData = new List<CadXItem>();

        /// <summary>Type name as selection filters (group code 0) and the drawing file use it: LINE, LWPOLYLINE, TEXT...</summary>
        public abstract string DxfName { get; }
        /// <summary>Class name as ToCAD's ObjectName gives it: AcDbLine, AcDbPolyline, AcDbText...</summary>
        public abstract string ClassName { get; }
        public abstract CadExtents Extents { get; }
        public abstract void Transform(CadXform t);

        /// <summary>Distance in XY from p, used to pick at a point; the extents box unless the type knows better.</summary>
        public virtual double DistanceTo(CadPoint p) => Extents.DistanceTo(p);

        /// <summary>Erases the entity (and what it owns); <paramref name="erase"/> false brings it back.</summary>
        public virtual void Erase(bool erase = true) => Erased = erase;

        /// <summary>Items of one application, without its 1001 item; empty when it has none.</summary>
        public List<CadXItem> GetXData(string app)
        {
            int at = XData.FindIndex(x => x.Code == 1001 && string.Equals((string)x.Value, app, StringComparison.OrdinalIgnoreCase));
            var list = new List<CadXItem>();
            for (int i = at + 1; at >= 0 && i < XData.Count && XData[i].Code != 1001; i++) list.Add(XData[i]);
            return list;
        }

        /// <summary>Replaces one application's items (none removes them) and registers the application.</summary>
        public void SetXData(string app, IEnumerable<CadXItem> items)
        {
            int at = XData.FindIndex(x => x.Code == 1001 && string.Equals((string)x.Value, app, StringComparison.OrdinalIgnoreCase));
            if (at >= 0)
            {
                int n = GetXData(app).Count + 1;
                XData.RemoveRange(at, n);
            }
            else at = XData.Count;
            var group = items.ToList();
            if (group.Count == 0) return;
            group.Insert(0, new CadXItem(1001, app));
            XData.InsertRange(at, group);
            if (Drawing != null && !Drawing.RegApps.Contains(app)) Drawing.RegApps.Add(app);
        }

        public bool HasXData(string app) => XData.Any(x => x.Code == 1001 && string.Equals((string)x.Value, app, StringComparison.OrdinalIgnoreCase));

        /// <summary>Writes the fields all entities share, then the subclass's, then the xdata.</summary>
        public CadRecord ToRecord()
        {
            var r = new CadRecord(DxfName).Add("id", Id.ToString(CultureInfo.InvariantCulture)).Add("layer", Layer)
                .Add("color", Color.ToString(CultureInfo.InvariantCulture));
            if (Owner != null) r.Add("owner", Owner.Id.ToString(CultureInfo.InvariantCulture));
            if (Thickness != 0) r.Add("thickness", Thickness);
            Write(r);
            foreach (var x in XData) r.Add("x" + x.Code.ToString(CultureInfo.InvariantCulture), x.ValueText);
            return r;
        }

        /// <summary>Reads what <see cref="ToRecord"/> wrote, in place of what the entity held (the owner is joined by the drawing).</summary>
        public void FromRecord(CadRecord r)
        {
            XData.Clear();
            Layer = r.Get("layer", Layer);
            Color = (int)r.Num("color", Color);
            Thickness = r.Num("thickness");
            Read(r);
            foreach (var f in r.Fields)
                if (f.Key.Length > 1 && f.Key[0] == 'x' && int.TryParse(f.Key.Substring(1), out int code))
                    XData.Add(CadXItem.Parse(code, f.Value));
        }

        /// <summary>A copy of the entity's fields and xdata, in no drawing, without id, owner or attributes.</summary>
        public CadEntity Copy()
        {
            var c = Drawing.New(DxfName);
            c.FromRecord(ToRecord());
            return c;
        }

        protected abstract void Write(CadRecord r);
        protected abstract void Read(CadRecord r);
    }
}
