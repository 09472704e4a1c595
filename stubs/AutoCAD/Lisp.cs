// Stand-in of the host's AutoLISP evaluator, for the short scripts plug-ins send to the command
// line and the start-up file a drawing loads: lists, setq, defun, entget/entlast/entmod (layer and
// xdata groups), entmake of a TEXT, regapp, entdel, getvar, arithmetic and strings, and command
// for the stand-in's built-ins (its arguments answer their prompts). Anything else stops the script
// with a note in the log, as an error stops it in the host.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD
{
    static class Lisp
    {
        sealed class Sym { public string Name; public override string ToString() => Name; }
        sealed class Pair { public object Car, Cdr; }
        sealed class LispError : System.Exception { public LispError(string m) : base(m) { } }
        static readonly Dictionary<string, object> vars = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        /// <summary>The defun'd functions: each its whole (defun name (args / locals) body...) form.</summary>
        static readonly Dictionary<string, List<object>> funcs = new Dictionary<string, List<object>>(StringComparer.OrdinalIgnoreCase);
        static Database Db => Host.Document.Database;

        /// <summary>A new drawing's LISP: no variables, no functions.</summary>
        internal static void Reset() { vars.Clear(); funcs.Clear(); }

        /// <summary>Evaluates a LISP file (a drawing's start-up file).</summary>
        internal static void Load(string path) => Run(File.ReadAllText(path), "lisp loaded " + path);

        internal static void Run(string text) => Run(text, "lisp: " + Flat(text));
        static void Run(string text, string done)
        {
            try
            {
                int i = 0;
                while (true)
                {
                    Skip(text, ref i);
                    if (i >= text.Length) break;
                    Eval(Read(text, ref i));
                }
                Host.Log(done);
            }
            catch (System.Exception e) when (e is LispError || e is InvalidCastException || e is ArgumentException || e is Runtime.Exception)
            {
                Host.Log("lisp not run (" + e.Message + "): " + Flat(text));
            }
        }
        static string Flat(string s) => s.Replace("\r", " ").Replace("\n", " ");

        /// <summary>Skips white space and ; comments.</summary>
        static void Skip(string s, ref int i)
        {
            while (i < s.Length && (char.IsWhiteSpace(s[i]) || s[i] == ';'))
                if (s[i++] == ';') while (i < s.Length && s[i] != '\n') i++;
        }
        static object Read(string s, ref int i)
        {
            Skip(s, ref i);
            if (i >= s.Length) throw new LispError("unexpected end");
            char c = s[i];
            if (c == '\'') { i++; return new List<object> { new Sym { Name = "quote" }, Read(s, ref i) }; }
            if (c == '(')
            {
                i++; var l = new List<object>();
                while (true) { Skip(s, ref i); if (i >= s.Length) throw new LispError("missing )"); if (s[i] == ')') { i++; return l; } l.Add(Read(s, ref i)); }
            }
            if (c == '"')
            {
                var sb = new StringBuilder(); i++;
                while (i < s.Length && s[i] != '"') { if (s[i] == '\\' && i + 1 < s.Length) i++; sb.Append(s[i++]); }
                i++; return sb.ToString();
            }
            int st = i; while (i < s.Length && !char.IsWhiteSpace(s[i]) && s[i] != '(' && s[i] != ')') i++;
            var tok = s.Substring(st, i - st);
            if (double.TryParse(tok, NumberStyles.Float, CultureInfo.InvariantCulture, out double d)) return d;
            return tok.Equals("nil", StringComparison.OrdinalIgnoreCase) ? null : new Sym { Name = tok };
        }

        static bool True(object v) => v != null && !(v is List<object> l && l.Count == 0);
        static double Num(object v) => Convert.ToDouble(v, CultureInfo.InvariantCulture);
        static bool Same(object a, object b) => a is double x && b is double y ? x == y : Equals(a, b) || (a is ObjectId p && b is ObjectId q && p == q);

        static object Eval(object x)
        {
            if (x is Sym s) return s.Name.Equals("T", StringComparison.OrdinalIgnoreCase) ? (object)true : vars.TryGetValue(s.Name, out var v) ? v : null;
            if (!(x is List<object> l) || l.Count == 0) return x;
            var f = (l[0] as Sym)?.Name.ToLowerInvariant() ?? throw new LispError("bad function");
            switch (f)
            {
                case "quote": return l[1];
                case "setq": object r = null; for (int k = 1; k + 1 < l.Count; k += 2) vars[((Sym)l[k]).Name] = r = Eval(l[k + 1]); return r;
                case "if": return True(Eval(l[1])) ? Eval(l[2]) : l.Count > 3 ? Eval(l[3]) : null;
                case "progn": object p = null; foreach (var e in l.Skip(1)) p = Eval(e); return p;
                case "and": foreach (var e in l.Skip(1)) if (!True(Eval(e))) return null; return true;
                case "or": foreach (var e in l.Skip(1)) if (True(Eval(e))) return true; return null;
                case "defun": funcs[((Sym)l[1]).Name] = l; return l[1];
            }
            var a = l.Skip(1).Select(Eval).ToList();
            switch (f)
            {
                case "list": return a;
                case "append": return a.SelectMany(e => (IEnumerable<object>)(e as List<object> ?? new List<object>())).ToList();
                case "cons": return a[1] is List<object> tl ? new List<object> { a[0] }.Concat(tl).ToList() : (object)new Pair { Car = a[0], Cdr = a[1] };
                case "car": return a[0] is Pair pc ? pc.Car : ((List<object>)a[0]).FirstOrDefault();
                case "cdr": return a[0] is Pair pd ? pd.Cdr : ((List<object>)a[0]).Skip(1).ToList();
                case "assoc": return ((List<object>)a[1]).FirstOrDefault(e => e is Pair q ? Same(q.Car, a[0]) : e is List<object> m && m.Count > 0 && Same(m[0], a[0]));
                case "=": return Same(a[0], a[1]) ? (object)true : null;
                case "/=": return Same(a[0], a[1]) ? null : (object)true;
                case "+": return a.Sum(Num);
                case "-": return a.Count == 1 ? -Num(a[0]) : a.Skip(1).Aggregate(Num(a[0]), (t, e) => t - Num(e));
                case "*": return a.Aggregate(1.0, (t, e) => t * Num(e));
                case "/": return a.Skip(1).Aggregate(Num(a[0]), (t, e) => t / Num(e));
                case "strcat": return string.Concat(a);
                case "chr": return ((char)(int)Num(a[0])).ToString();
                case "rtos": return Num(a[0]).ToString("F" + (a.Count > 2 ? (int)Num(a[2]) : 4), CultureInfo.InvariantCulture);
                case "princ": return a.FirstOrDefault();
                case "getvar": return Application.GetSystemVariable((string)a[0]);
                case "redraw": return null;
                case "regapp":
                    var apps = (RegAppTable)Db.RegAppTableId.GetObject(OpenMode.ForWrite);
                    if (!apps.Has((string)a[0])) apps.Add(new RegAppTableRecord { Name = (string)a[0] });
                    return a[0];
                case "entlast": var last = Db.ModelSpace.Entities.LastOrDefault(e => !e.IsErased); return last == null ? null : (object)last.ObjectId;
                case "entdel": ((ObjectId)a[0]).GetObject(OpenMode.ForWrite).Erase(); return a[0];
                case "entget": return a[0] == null ? null : EntGet((Entity)((ObjectId)a[0]).GetObject(OpenMode.ForRead));
                case "entmod": EntMod((List<object>)a[0]); return a[0];
                case "command": Command(a); return null;
                case "entmake": return EntMake((List<object>)a[0]);
                default: return funcs.TryGetValue(f, out var fn) ? Call(fn, a) : throw new LispError("no function definition: " + f.ToUpperInvariant());
            }
        }

        /// <summary>Calls a defun'd function: its arguments and locals bound (locals to nil) while its body runs, then put back.</summary>
        static object Call(List<object> fn, List<object> a)
        {
            var ps = ((fn[2] as List<object>) ?? new List<object>()).Select(p => ((Sym)p).Name).ToList();
            int slash = ps.IndexOf("/");
            var names = ps.Where(n => n != "/").ToList();
            var saved = names.Select(n => vars.TryGetValue(n, out var v) ? v : null).ToList();
            for (int k = 0; k < names.Count; k++) vars[names[k]] = (slash < 0 || k < slash) && k < a.Count ? a[k] : null;
            try { object r = null; foreach (var e in fn.Skip(3)) r = Eval(e); return r; }
            finally { for (int k = 0; k < names.Count; k++) vars[names[k]] = saved[k]; }
        }

        /// <summary>Makes a TEXT in model space from its groups: 1 text, 8 layer, 10 point, 11 alignment point, 40 height,
        /// 50 rotation, 72/73 justification (the rest are the drawing's defaults).</summary>
        static object EntMake(List<object> data)
        {
            object G(double code)
            {
                var g = data.FirstOrDefault(e => e is Pair p ? Num(p.Car) == code : e is List<object> m && m.Count > 0 && Num(m[0]) == code);
                return g is Pair q ? q.Cdr : (g as List<object>)?.Skip(1).ToList();
            }
            Point3d Pt(object v) { var p = (List<object>)v; return new Point3d(Num(p[0]), Num(p[1]), p.Count > 2 ? Num(p[2]) : 0); }
            if (!"TEXT".Equals(G(0) as string, StringComparison.OrdinalIgnoreCase)) throw new LispError("entmake of " + G(0) + " not run");
            var t = new DBText();
            t.SetDatabaseDefaults();
            if (G(8) is string layer) t.Layer = layer;
            t.TextString = (string)G(1);
            t.Position = Pt(G(10));
            t.AlignmentPoint = G(11) == null ? t.Position : Pt(G(11));
            t.Height = Num(G(40));
            t.Rotation = Num(G(50));
            t.HorizontalMode = (TextHorizontalMode)(int)Num(G(72));
            t.VerticalMode = (TextVerticalMode)(int)Num(G(73));
            Db.ModelSpace.AppendEntity(t);
            return data;
        }

        static List<object> EntGet(Entity e) => new List<object>
        {
            new Pair { Car = -1.0, Cdr = e.ObjectId }, new Pair { Car = 0.0, Cdr = e.C.DxfName },
            new Pair { Car = 8.0, Cdr = e.Layer }, new Pair { Car = 5.0, Cdr = e.Handle.ToString() },
        };

        /// <summary>Writes back the layer (8) and the xdata group (-3 ("APP" (code . value) ...)) of the entity (-1).</summary>
        static void EntMod(List<object> data)
        {
            var pairs = data.OfType<Pair>().ToList();
            var e = (Entity)((ObjectId)pairs.First(q => Num(q.Car) == -1).Cdr).GetObject(OpenMode.ForWrite);
            var layer = pairs.FirstOrDefault(q => Num(q.Car) == 8);
            if (layer != null) e.Layer = (string)layer.Cdr;
            foreach (var x in data.OfType<List<object>>().Where(m => m.Count > 0 && m[0] is double d && d == -3))
                foreach (var app in x.Skip(1).OfType<List<object>>())
                {
                    var rb = new ResultBuffer(new TypedValue(1001, (string)app[0]));
                    foreach (Pair q in app.Skip(1)) rb.Add(new TypedValue((int)Num(q.Car), q.Cdr is double v && (int)Num(q.Car) >= 1060 && (int)Num(q.Car) <= 1071 ? (object)(int)v : q.Cdr));
                    e.XData = rb;
                }
        }

        /// <summary>(command "name" args...): runs a built-in of the stand-in; the arguments answer its prompts first (a point
        /// list a point, an entity name a pick, anything else typed text, "" Enter), then the script does.</summary>
        static void Command(List<object> a)
        {
            var name = ((string)a[0]).TrimStart('_', '.');
            if (!BuiltIns.Known(name)) throw new LispError("unknown command " + name.ToUpperInvariant());
            foreach (var x in a.Skip(1))
                ScriptedInput.Given.Enqueue(x is List<object> p ? new CadCore.CadAnswer { Keyword = "point", Argument = string.Join(",", p.Select(v => Num(v).ToString(CultureInfo.InvariantCulture))) }
                    : x is ObjectId id ? new CadCore.CadAnswer { Keyword = "pick", Argument = "#" + id.Handle.Value }
                    : new CadCore.CadAnswer { Keyword = "string", Argument = Convert.ToString(x, CultureInfo.InvariantCulture) });
            try { Host.Run(name); } finally { ScriptedInput.Given.Clear(); }
        }
    }
}
