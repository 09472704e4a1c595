// Stand-in of AutoCAD's Autodesk.AutoCAD.EditorInput: prompts answered from the host's scripted
// input, selections (window, crossing, polygon, all, picked handles) with SelectionFilter on type
// (0), layer (8), subclass (100), xdata application (1001) and -4 operators; jigs fed queued points.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.EditorInput
{
    /// <summary>
    /// Imitates the AutoCAD editor for scripted runs. Each prompt method takes the next answer from
    /// ScriptedInput and gives Cancel when there is no answer, and an empty or non-numeric answer
    /// can come back as None or Keyword. Most selections gather visible model-space entities and
    /// may narrow them with a SelectionFilter. A jig is sampled once, and only an OK point sends
    /// its preview to Host.
    /// </summary>
    public enum PromptStatus { None = 5000, Modeless = 5027, Other = 5028, OK = 5100, Keyword = -5005, Cancel = -5002, Error = -5001 }
    public enum SamplerStatus { OK = 0, NoChange = 1, Cancel = 2 }
    public enum CursorType { NoSpecialCursor = 0, Crosshair = 1, RectangularCursor = 2, RubberBand = 3 }
    [Flags] public enum UserInputControls { GovernedByOrthoMode = 1, NullResponseAccepted = 2, DontEchoCancelForCtrlC = 4, DontUpdateLastPoint = 8, NoDwgLimitsChecking = 16, NoZeroResponseAccepted = 32, NoNegativeResponseAccepted = 64, Accept3dCoordinates = 128, AcceptMouseUpAsPoint = 256, AnyBlankTerminatesInput = 512, InitialBlankTerminatesInput = 1024, AcceptOtherInputString = 2048 }

    public class PromptOptions
    {
        public string Message { get; set; }
        public bool AllowNone { get; set; }
        public PromptOptions(string message) { Message = message; }
    }
    public class PromptPointOptions : PromptOptions
    {
        public Point3d BasePoint { get; set; }
        public bool UseBasePoint { get; set; }
        public PromptPointOptions(string message) : base(message) { }
    }
    public class PromptStringOptions : PromptOptions
    {
        public string DefaultValue { get; set; } = "";
        public bool AllowSpaces { get; set; }
        public bool UseDefaultValue { get; set; }
        public PromptStringOptions(string message) : base(message) { }
    }
    public class PromptIntegerOptions : PromptOptions
    {
        public int DefaultValue { get; set; }
        public bool UseDefaultValue { get; set; }
        public bool AllowNegative { get; set; } = true;
        public bool AllowZero { get; set; } = true;
        public PromptIntegerOptions(string message) : base(message) { }
    }
    public class PromptDoubleOptions : PromptOptions
    {
        public double DefaultValue { get; set; }
        public bool UseDefaultValue { get; set; }
        public PromptDoubleOptions(string message) : base(message) { }
    }
    public class PromptEntityOptions : PromptOptions
    {
        internal readonly List<Type> Allowed = new List<Type>();
        public PromptEntityOptions(string message) : base(message) { }
        /// <summary>
        /// The message is dropped in this stub, whereas AutoCAD keeps it and shows it when a pick
        /// of a class that is not allowed is rejected.
        /// </summary>
        public void SetRejectMessage(string message) { }
        /// <summary>
        /// exactMatch is ignored here, so subclasses of t are accepted too, whereas in AutoCAD a
        /// true exactMatch accepts only that class.
        /// </summary>
        public void AddAllowedClass(Type t, bool exactMatch) => Allowed.Add(t);
    }
    public class PromptSelectionOptions
    {
        public string MessageForAdding { get; set; }
        public bool SingleOnly { get; set; }
    }

    public class PromptResult
    {
        public PromptStatus Status { get; internal set; }
        public string StringResult { get; internal set; } = "";
        internal PromptResult(PromptStatus s) { Status = s; }
    }
    public class PromptPointResult : PromptResult
    {
        public Point3d Value { get; internal set; }
        internal PromptPointResult(PromptStatus s, Point3d p) : base(s) { Value = p; }
    }
    public class PromptIntegerResult : PromptResult
    {
        public int Value { get; internal set; }
        internal PromptIntegerResult(PromptStatus s, int v) : base(s) { Value = v; }
    }
    public class PromptDoubleResult : PromptResult
    {
        public double Value { get; internal set; }
        internal PromptDoubleResult(PromptStatus s, double v) : base(s) { Value = v; }
    }
    public class PromptEntityResult : PromptResult
    {
        public ObjectId ObjectId { get; internal set; }
        public Point3d PickedPoint { get; internal set; }
        internal PromptEntityResult(PromptStatus s) : base(s) { }
    }
    public class PromptSelectionResult
    {
        public PromptStatus Status { get; internal set; }
        public SelectionSet Value { get; internal set; }
        internal PromptSelectionResult(PromptStatus s, SelectionSet v) { Status = s; Value = v; }
    }

    public class SelectedObject
    {
        public ObjectId ObjectId { get; }
        internal SelectedObject(ObjectId id) { ObjectId = id; }
    }

    public class SelectionSet : IEnumerable<SelectedObject>
    {
        readonly List<SelectedObject> items;
        internal SelectionSet(IEnumerable<ObjectId> ids) { items = ids.Select(i => new SelectedObject(i)).ToList(); }
        public int Count => items.Count;
        public ObjectId[] GetObjectIds() => items.Select(i => i.ObjectId).ToArray();
        public IEnumerator<SelectedObject> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class SelectionFilter
    {
        readonly TypedValue[] values;
        public SelectionFilter(TypedValue[] values) { this.values = values; }
        public TypedValue[] GetFilter() => values;

        internal bool Matches(Entity e)
        {
            int i = 0;
            return All(e, ref i, null);
        }
        // Evaluates items up to the closing operator (or the end): AND of all unless op says OR/NOT/XOR.
        bool All(Entity e, ref int i, string op)
        {
            var results = new List<bool>();
            while (i < values.Length)
            {
                var tv = values[i++];
                if (tv.TypeCode == -4)
                {
                    var s = ((string)tv.Value).Trim().ToUpperInvariant();
                    if (s.StartsWith("<")) { results.Add(All(e, ref i, s.Substring(1))); continue; }
                    break; // closing "OR>" etc.
                }
                results.Add(Test(e, tv));
            }
            switch (op)
            {
                case "OR": return results.Any(b => b);
                case "NOT": return !results.All(b => b);
                case "XOR": return results.Count(b => b) == 1;
                default: return results.All(b => b);
            }
        }
        /// <summary>
        /// Only * and ? are wildcards in this stub, with comma-separated alternatives, whereas
        /// AutoCAD's wildcard matching also handles #, @, ~, brackets and escapes.
        /// </summary>
        static bool Wild(string pattern, string s) =>
            pattern.Split(',').Any(p => System.Text.RegularExpressions.Regex.IsMatch(s ?? "", "^" + System.Text.RegularExpressions.Regex.Escape(p.Trim()).Replace("\\*", ".*").Replace("\\?", ".") + "$", System.Text.RegularExpressions.RegexOptions.IgnoreCase));
        static bool Test(Entity e, TypedValue tv)
        {
            switch (tv.TypeCode)
            {
                case 0: return Wild((string)tv.Value, e.C.DxfName);
                case 8: return Wild((string)tv.Value, e.Layer);
                case 100: return Wild((string)tv.Value, "AcDb" + (e is DBText && !(e is AttributeReference) ? "Text" : e is BlockReference ? "BlockReference" : e.GetType().Name)) || (e is Curve && Wild((string)tv.Value, "AcDbCurve")) || Wild((string)tv.Value, "AcDbEntity");
                case 1001: return e.XItems.Any(x => x.Code == 1001 && Wild((string)tv.Value, (string)x.Value));
                case 62: return e.ColorIndex == Convert.ToInt32(tv.Value);
                // Group codes other than 0, 8, 100, 1001 and 62 match every entity in this stub,
                // whereas AutoCAD filters on them.
                default: return true;
            }
        }
    }

    public class SelectionAddedEventArgs : EventArgs
    {
        public SelectionSet AddedObjects { get; }
        internal SelectionAddedEventArgs(SelectionSet s) { AddedObjects = s; }
    }
    public delegate void SelectionAddedEventHandler(object sender, SelectionAddedEventArgs e);

    public class Editor
    {
        readonly Document doc;
        internal Editor(Document d) { doc = d; }
        public Document Document => doc;
        public event SelectionAddedEventHandler SelectionAdded;
        public Matrix3d CurrentUserCoordinateSystem { get; set; } = Matrix3d.Identity;

        Database Db => doc.Database;
        IEnumerable<Entity> Visible(SelectionFilter f) =>
            Db.ModelSpace.Entities.Where(e => !e.IsErased && !(Db.Layer(e.Layer)?.IsOff ?? false) && (f == null || f.Matches(e)));

        public void WriteMessage(string message) => Host.Log(message.Replace("\n", " ").Trim());
        public void WriteMessage(string format, params object[] args) => WriteMessage(string.Format(format, args));
        public void Regen() => Host.Log("regen");
        public void DrawVector(Point3d from, Point3d to, int color, bool highlighted) => Host.Log("  vector " + from + " " + to + " color " + color);
        /// <summary>
        /// Does nothing in this stub, whereas AutoCAD refreshes the display.
        /// </summary>
        public void UpdateScreen() { }

        public PromptPointResult GetPoint(string message) => GetPoint(new PromptPointOptions(message));
        public PromptPointResult GetPoint(PromptPointOptions o)
        {
            var a = ScriptedInput.Next(o.Message, "point", "string");
            if (a == null) return new PromptPointResult(PromptStatus.Cancel, default(Point3d));
            if (a.Keyword == "string") return new PromptPointResult(a.Argument == "" ? PromptStatus.None : PromptStatus.Keyword, default(Point3d)) { StringResult = a.Argument };
            return new PromptPointResult(PromptStatus.OK, ScriptedInput.Point(a.Argument));
        }
        public PromptResult GetString(string message) => GetString(new PromptStringOptions(message));
        public PromptResult GetString(PromptStringOptions o)
        {
            var a = ScriptedInput.Next(o.Message, "string");
            if (a == null) return new PromptResult(PromptStatus.Cancel);
            var s = o.AllowSpaces ? a.Argument : a.Argument.Split(' ')[0];
            if (s == "" && o.UseDefaultValue) s = o.DefaultValue;
            return new PromptResult(PromptStatus.OK) { StringResult = s };
        }
        public PromptIntegerResult GetInteger(string message) => GetInteger(new PromptIntegerOptions(message));
        public PromptIntegerResult GetInteger(PromptIntegerOptions o)
        {
            var a = ScriptedInput.Next(o.Message, "int", "string");
            if (a == null) return new PromptIntegerResult(PromptStatus.Cancel, 0);
            var s = a.Argument.Trim();
            if (s == "") return o.UseDefaultValue ? new PromptIntegerResult(PromptStatus.OK, o.DefaultValue) : new PromptIntegerResult(PromptStatus.None, 0);
            // AllowNegative and AllowZero are not checked here, so a negative or zero answer
            // returns OK, whereas AutoCAD rejects it and prompts again.
            return int.TryParse(s, out int v) ? new PromptIntegerResult(PromptStatus.OK, v) : new PromptIntegerResult(PromptStatus.Keyword, 0) { StringResult = s };
        }
        public PromptDoubleResult GetDouble(PromptDoubleOptions o)
        {
            var a = ScriptedInput.Next(o.Message, "int", "string");
            if (a == null) return new PromptDoubleResult(PromptStatus.Cancel, 0);
            var s = a.Argument.Trim();
            if (s == "") return o.UseDefaultValue ? new PromptDoubleResult(PromptStatus.OK, o.DefaultValue) : new PromptDoubleResult(PromptStatus.None, 0);
            return double.TryParse(s, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out double v) ? new PromptDoubleResult(PromptStatus.OK, v) : new PromptDoubleResult(PromptStatus.Keyword, 0) { StringResult = s };
        }
        public PromptEntityResult GetEntity(string message) => GetEntity(new PromptEntityOptions(message));
        /// <summary>A pick: the nearest visible entity within the pick box (10 units) of the point, or the entity of that id.</summary>
        public PromptEntityResult GetEntity(PromptEntityOptions o)
        {
            var a = ScriptedInput.Next(o.Message, "pick");
            if (a == null) return new PromptEntityResult(PromptStatus.Cancel);
            var e = Picked(a.Argument);
            var p = e != null && !a.Argument.Trim().StartsWith("#") ? ScriptedInput.Point(a.Argument) : e != null ? e.Points.First() : default(Point3d);
            // A pick of a class that is not allowed returns Error at once in this stub, whereas
            // AutoCAD shows the reject message and prompts again.
            if (e == null || (o.Allowed.Count > 0 && !o.Allowed.Any(t => t.IsInstanceOfType(e)))) return new PromptEntityResult(PromptStatus.Error);
            Added(new[] { e.ObjectId });
            return new PromptEntityResult(PromptStatus.OK) { ObjectId = e.ObjectId, PickedPoint = p };
        }
        internal Entity Picked(string arg) => arg.Trim().StartsWith("#") ? ScriptedInput.ById(Db, arg.Trim()) : ScriptedInput.TryPoint(arg.Trim(), out var p) ? Pick(p) : null;
        internal Entity Pick(Point3d p) =>
            Visible(null).Select(e => new { e, d = ScriptedInput.Distance(e, p) }).Where(x => x.d <= ScriptedInput.PickBox).OrderBy(x => x.d).Select(x => x.e).LastOrDefault();

        public PromptSelectionResult GetSelection() => GetSelection(new PromptSelectionOptions(), null);
        public PromptSelectionResult GetSelection(SelectionFilter f) => GetSelection(new PromptSelectionOptions(), f);
        public PromptSelectionResult GetSelection(PromptSelectionOptions o) => GetSelection(o, null);
        /// <summary>A selection from the script: "window", "crossing", "select" ids, "pick", "all" or "last".</summary>
        public PromptSelectionResult GetSelection(PromptSelectionOptions o, SelectionFilter f)
        {
            var a = ScriptedInput.Next(o?.MessageForAdding ?? "Select objects:", "window", "crossing", "select", "pick", "all", "last");
            if (a == null) return new PromptSelectionResult(PromptStatus.Cancel, null);
            var ids = ScriptedInput.Select(this, a, f);
            if (ids.Count == 0) return new PromptSelectionResult(PromptStatus.Error, null);
            Added(ids);
            return new PromptSelectionResult(PromptStatus.OK, new SelectionSet(ids));
        }
        internal List<ObjectId> Window(Point3d a, Point3d b, bool crossing, SelectionFilter f)
        {
            double x1 = Math.Min(a.X, b.X), x2 = Math.Max(a.X, b.X), y1 = Math.Min(a.Y, b.Y), y2 = Math.Max(a.Y, b.Y);
            return Visible(f).Where(e =>
            {
                var pts = e.Points.ToList(); if (pts.Count == 0) return false;
                bool Inside(Point3d p) => p.X >= x1 && p.X <= x2 && p.Y >= y1 && p.Y <= y2;
                if (!crossing) return pts.All(Inside);
                return pts.Any(Inside) || ScriptedInput.CrossesBox(e, x1, y1, x2, y2);
            }).Select(e => e.ObjectId).ToList();
        }
        internal List<ObjectId> All(SelectionFilter f) => Visible(f).Select(e => e.ObjectId).ToList();
        PromptSelectionResult Result(List<ObjectId> ids) => ids.Count == 0 ? new PromptSelectionResult(PromptStatus.Error, null) : new PromptSelectionResult(PromptStatus.OK, new SelectionSet(ids));
        public PromptSelectionResult SelectCrossingWindow(Point3d a, Point3d b) => Result(Window(a, b, true, null));
        public PromptSelectionResult SelectCrossingWindow(Point3d a, Point3d b, SelectionFilter f) => Result(Window(a, b, true, f));
        public PromptSelectionResult SelectWindow(Point3d a, Point3d b, SelectionFilter f) => Result(Window(a, b, false, f));
        public PromptSelectionResult SelectAll() => Result(All(null));
        public PromptSelectionResult SelectAll(SelectionFilter f) => Result(All(f));
        public PromptSelectionResult SelectCrossingPolygon(Point3dCollection poly) => SelectCrossingPolygon(poly, null);
        /// <summary>Entities with a point inside the polygon or an edge crossing it.</summary>
        public PromptSelectionResult SelectCrossingPolygon(Point3dCollection poly, SelectionFilter f) =>
            Result(Visible(f).Where(e => ScriptedInput.TouchesPolygon(e, poly)).Select(e => e.ObjectId).ToList());
        public PromptSelectionResult SelectLast()
        {
            var e = Db.ModelSpace.Entities.LastOrDefault(x => !x.IsErased);
            return Result(e == null ? new List<ObjectId>() : new List<ObjectId> { e.ObjectId });
        }

        internal void Added(IEnumerable<ObjectId> ids) => SelectionAdded?.Invoke(this, new SelectionAddedEventArgs(new SelectionSet(ids)));

        /// <summary>Runs a jig on queued points: each point is sampled then accepted; a cancel in the script cancels.</summary>
        public PromptResult Drag(Jig jig)
        {
            var prompts = new JigPrompts();
            var st = jig.Sample(prompts);
            if (st == SamplerStatus.Cancel || prompts.Last == null || prompts.Last.Status != PromptStatus.OK)
                return prompts.Last ?? new PromptResult(PromptStatus.Cancel);
            jig.Refresh();
            return prompts.Last;
        }
    }

    public class JigPromptOptions
    {
        public string Message { get; set; }
        public UserInputControls UserInputControls { get; set; }
        public CursorType Cursor { get; set; }
        public JigPromptOptions() { }
        public JigPromptOptions(string message) { Message = message; }
    }
    public class JigPromptPointOptions : JigPromptOptions
    {
        public Point3d BasePoint { get; set; }
        public bool UseBasePoint { get; set; }
        public JigPromptPointOptions() { }
        public JigPromptPointOptions(string message) : base(message) { }
    }
    public class JigPrompts
    {
        internal PromptResult Last;
        public PromptPointResult AcquirePoint(JigPromptPointOptions o)
        {
            var a = ScriptedInput.Next(o.Message, "point", "string");
            PromptPointResult r;
            if (a == null) r = new PromptPointResult(PromptStatus.Cancel, default(Point3d));
            else if (a.Keyword == "point") r = new PromptPointResult(PromptStatus.OK, ScriptedInput.Point(a.Argument));
            else r = new PromptPointResult(PromptStatus.Keyword, default(Point3d)) { StringResult = a.Argument };
            Last = r;
            return r;
        }
        public PromptPointResult AcquirePoint(string message) => AcquirePoint(new JigPromptPointOptions(message));
    }

    public abstract class Jig
    {
        internal abstract SamplerStatus Sample(JigPrompts p);
        internal abstract void Refresh();
    }

    public abstract class DrawJig : Jig
    {
        protected abstract SamplerStatus Sampler(JigPrompts prompts);
        protected abstract bool WorldDraw(WorldDraw draw);
        internal override SamplerStatus Sample(JigPrompts p) => Sampler(p);
        internal override void Refresh() { var wd = new WorldDraw(); WorldDraw(wd); Host.Preview(wd); }
    }

    public abstract class EntityJig : Jig
    {
        protected EntityJig(Entity e) { Entity = e; }
        protected Entity Entity { get; }
        public Entity GetEntityFromJig() => Entity;
        protected abstract SamplerStatus Sampler(JigPrompts prompts);
        protected abstract bool Update();
        internal override SamplerStatus Sample(JigPrompts p) => Sampler(p);
        internal override void Refresh() { Update(); var wd = new WorldDraw(); Drawable.Display(Entity, wd); Host.Preview(wd); }
    }
}
