// Stand-in of the CAD host (AutoCAD): the one in-memory drawing that every surface (ToCAD and the
// AutoCAD .NET stand-in, stubs/AutoCAD) works on: entities, layers, text styles, registered
// applications, block definitions; reading a starting drawing, dumping it as text, window/point
// selection and selection filters. Not AutoCAD code; written for the project's callers.
//
// Drawing file (also the dump's format, so a dump can be read back): one record a line, the
// record name, then tab-separated key=value fields; '#' starts a comment line. Records:
//   LAYER  name= color= on= lock=            STYLE  name= font= bigfont= width=
//   APPID  name=                             ACTIVE layer= style=
//   LINE start= end=   CIRCLE center= radius=   ARC center= radius= start_angle= end_angle=
//   LWPOLYLINE closed= vertices=x,y[,bulge,startwidth,endwidth];...  [width=]
//   TEXT/ATTDEF at= height= rotation= style= text= width= halign= valign= align_at= [tag=]
//   MTEXT at= height= rotation= style= text= width=     INSERT block= at= scale= rotation=
//   ATTRIB owner=<INSERT id> (TEXT's fields) tag= invisible=
//   DIMENSION xline1= xline2= dimline= text_at= rotation= aligned= scale= style= override=
//   HATCH/SOLID/REGION/3DSOLID loops=x,y,z;x,y,z|... [pattern= scale= angle=] [height=]
//   BLOCK name= origin=  then the block's entities, then ENDBLK
// Every entity also takes id= layer= color= (256 by layer) thickness= and xdata items as
// x<code>=value in order (x1001=APP first, then x1000=text, x1040=real, x1070=short,
// x1010=x,y,z...). Points are x,y[,z]; angles in radians; numbers invariant culture.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Globalization;
using System.IO;
using System.Linq;

namespace CadCore
{
    public sealed class CadLayer
    {
        public string Name;
        public int Color = 7;
        public bool On = true, Locked;
    }

    public sealed class CadTextStyle
    {
        public string Name, FontFile = "txt.shx", BigFontFile = "";
        public double Width = 1;
    }

    /// <summary>A block definition: its name, base point and entities (not in model space).</summary>
    public sealed class CadBlock
    {
        public string Name;
        public CadPoint Origin;
        public readonly List<CadEntity> Entities = new List<CadEntity>();
    }

    public sealed class Drawing
    {
        /// <summary>Environment variable (or appSettings key) naming the starting drawing file.</summary>
        public const string DrawingVariable = "CAD_DRAWING";
        /// <summary>Environment variable (or appSettings key) naming the file the drawing is dumped to at exit.</summary>
        public const string DumpVariable = "CAD_DUMP";

        static Drawing current;
        static bool dumpAtExit;

        public readonly List<CadEntity> Entities = new List<CadEntity>();
        public readonly List<CadLayer> Layers = new List<CadLayer>();
        public readonly List<CadTextStyle> TextStyles = new List<CadTextStyle>();
        public readonly List<string> RegApps = new List<string>();
        public readonly List<CadBlock> Blocks = new List<CadBlock>();
        public string ActiveLayer = "0", ActiveTextStyle = "Standard";
        /// <summary>How far (drawing units) a picked point may lie from the entity it picks.</summary>
        public double PickAperture = 10;
        long nextId = 1;

        public Drawing()
        {
            AddLayer("0");
            AddTextStyle("Standard");
        }

        /// <summary>The drawing of this run: read from the file the setting names (empty if none) on first use.</summary>
        public static Drawing Current
        {
            get
            {
                if (current == null)
                {
                    string path = Setting(DrawingVariable);
                    current = string.IsNullOrEmpty(path) ? new Drawing() : Read(path);
                    if (!dumpAtExit && !string.IsNullOrEmpty(Setting(DumpVariable)))
                    {
                        dumpAtExit = true;
                        AppDomain.CurrentDomain.ProcessExit += (s, e) => Dump();
                    }
                }
                return current;
            }
            set { current = value; }
        }

        /// <summary>A setting: the environment variable, else the appSettings key of that name.</summary>
        public static string Setting(string name) =>
            Environment.GetEnvironmentVariable(name) ?? ConfigurationManager.AppSettings[name];

        /// <summary>Writes the current drawing to the file the dump setting names, if it names one.</summary>
        public static void Dump()
        {
            string path = Setting(DumpVariable);
            if (current != null && !string.IsNullOrEmpty(path))
                using (var w = new StreamWriter(path)) current.Write(w);
        }

        public CadLayer Layer(string name) => Layers.FirstOrDefault(l => string.Equals(l.Name, name, StringComparison.OrdinalIgnoreCase));

        /// <summary>The layer of that name, made if missing.</summary>
        public CadLayer AddLayer(string name)
        {
            var l = Layer(name);
            if (l == null) Layers.Add(l = new CadLayer { Name = name });
            return l;
        }

        public CadTextStyle TextStyle(string name) => TextStyles.FirstOrDefault(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase));

        public CadTextStyle AddTextStyle(string name)
        {
            var s = TextStyle(name);
            if (s == null) TextStyles.Add(s = new CadTextStyle { Name = name });
            return s;
        }

        /// <summary>Adds an entity on the active layer (texts in the active style) and gives it the next id.</summary>
        public T Add<T>(T e) where T : CadEntity
        {
            e.Layer = ActiveLayer;
            if (e is CadTextBase t) t.Style = ActiveTextStyle;
            return Append(e);
        }

        /// <summary>Adds an entity as it is (layer and style kept) to model space, or to a block's list, and gives it the next id.</summary>
        public T Append<T>(T e, List<CadEntity> to = null) where T : CadEntity
        {
            e.Drawing = this;
            e.Id = nextId++;
            (to ?? Entities).Add(e);
            return e;
        }

        public CadEntity Find(long id) => Entities.FirstOrDefault(e => e.Id == id && !e.Erased);

        /// <summary>Entities of model space that are not erased (attributes are their block reference's).</summary>
        public IEnumerable<CadEntity> ModelSpace => Entities.Where(e => !e.Erased && e.Owner == null);

        /// <summary>What a user can select: on a layer that is on and not locked.</summary>
        public bool Selectable(CadEntity e)
        {
            var l = Layer(e.Layer);
            return l == null || (l.On && !l.Locked);
        }

        /// <summary>Window selection: the selectable entities lying wholly inside the box of two corners.</summary>
        public List<CadEntity> Window(CadPoint a, CadPoint b)
        {
            double x0 = Math.Min(a.X, b.X), x1 = Math.Max(a.X, b.X), y0 = Math.Min(a.Y, b.Y), y1 = Math.Max(a.Y, b.Y);
            return ModelSpace.Where(e => Selectable(e)).Where(e =>
            {
                var x = e.Extents;
                return !x.IsEmpty && x.Min.X >= x0 && x.Max.X <= x1 && x.Min.Y >= y0 && x.Max.Y <= y1;
            }).ToList();
        }

        /// <summary>The selectable entity nearest to p within the pick aperture, or null.</summary>
        public CadEntity PickAt(CadPoint p) => ModelSpace.Where(e => Selectable(e))
            .Select(e => (e, d: e.DistanceTo(p))).Where(x => x.d <= PickAperture)
            .OrderBy(x => x.d).Select(x => x.e).FirstOrDefault();

        static readonly Dictionary<string, string[]> TypeAliases = new Dictionary<string, string[]>
        {
            { "LWPOLYLINE", new[] { "PLINE" } },
        };

        static bool Wild(string pattern, string name) =>
            System.Text.RegularExpressions.Regex.IsMatch(name, "^" + System.Text.RegularExpressions.Regex.Escape(pattern.Trim())
                .Replace("\\*", ".*").Replace("\\?", ".") + "$", System.Text.RegularExpressions.RegexOptions.IgnoreCase);

        /// <summary>Whether a comma list of wildcard patterns (AutoCAD filter style) matches one of the names.</summary>
        public static bool WildMatch(string patterns, params string[] names) =>
            patterns.Split(',').Any(p => names.Any(n => Wild(p, n)));

        static readonly string[] TypeNames = { "LINE", "ARC", "CIRCLE", "LWPOLYLINE", "PLINE", "TEXT", "MTEXT", "ATTDEF", "INSERT", "DIMENSION", "HATCH", "SOLID", "REGION", "3DSOLID" };

        /// <summary>
        /// Selection filter, all items must hold: 0 type (DXF name or alias, comma list, wildcards;
        /// a value naming no type, such as a prompt text handed in its place, filters nothing),
        /// 8 layer (comma list, wildcards), 1001 has xdata of that application.
        /// </summary>
        public static bool Matches(CadEntity e, IEnumerable<KeyValuePair<int, object>> filter)
        {
            foreach (var f in filter)
            {
                string v = Convert.ToString(f.Value, CultureInfo.InvariantCulture) ?? "";
                switch (f.Key)
                {
                    case 0:
                        if (!TypeNames.Any(t => WildMatch(v, t))) break;
                        var names = new[] { e.DxfName }.Concat(TypeAliases.TryGetValue(e.DxfName, out var a) ? a : new string[0]).ToArray();
                        if (!WildMatch(v, names)) return false;
                        break;
                    case 8:
                        if (!WildMatch(v, e.Layer)) return false;
                        break;
                    case 1001:
                        if (!v.Split(',').Any(app => e.HasXData(app.Trim()))) return false;
                        break;
                    default:
                        throw new NotSupportedException("selection filter code " + f.Key);
                }
            }
            return true;
        }

        public static Drawing Read(string path)
        {
            using (var r = new StreamReader(path)) return Read(r);
        }

        /// <summary>Reads a drawing file (format at the top of this file).</summary>
        public static Drawing Read(TextReader reader)
        {
            var d = new Drawing();
            CadBlock block = null;
            string line;
            int n = 0;
            while ((line = reader.ReadLine()) != null)
            {
                n++;
                if (line.Trim() == "" || line.TrimStart().StartsWith("#")) continue;
                try { block = d.ReadRecord(CadRecord.Parse(line), block); }
                catch (Exception ex) when (!(ex is InvalidDataException)) { throw new InvalidDataException("drawing line " + n + ": " + ex.Message, ex); }
            }
            return d;
        }

        /// <summary>Reads one record; entities between BLOCK and ENDBLK go to that block. Returns the block being read.</summary>
        CadBlock ReadRecord(CadRecord r, CadBlock block)
        {
            switch (r.Name)
            {
                case "LAYER":
                    var l = AddLayer(r["name"]);
                    l.Color = (int)r.Num("color", 7); l.On = r.Flag("on", true); l.Locked = r.Flag("lock", false);
                    return block;
                case "STYLE":
                    var s = AddTextStyle(r["name"]);
                    s.FontFile = r.Get("font", s.FontFile); s.BigFontFile = r.Get("bigfont", ""); s.Width = r.Num("width", 1);
                    return block;
                case "APPID":
                    if (!RegApps.Contains(r["name"])) RegApps.Add(r["name"]);
                    return block;
                case "ACTIVE":
                    ActiveLayer = r.Get("layer", ActiveLayer); ActiveTextStyle = r.Get("style", ActiveTextStyle);
                    return block;
                case "BLOCK":
                    Blocks.Add(block = new CadBlock { Name = r["name"], Origin = r.Point("origin") });
                    return block;
                case "ENDBLK":
                    return null;
            }
            var list = block?.Entities ?? Entities;
            CadEntity e = New(r.Name);
            e.FromRecord(r);
            e.Drawing = this;
            e.Id = r["id"] != null ? long.Parse(r["id"], CultureInfo.InvariantCulture) : nextId;
            nextId = Math.Max(nextId, e.Id + 1);
            AddLayer(e.Layer);
            if (e is CadTextBase t) AddTextStyle(t.Style);
            foreach (var x in e.XData.Where(x => x.Code == 1001 && !RegApps.Contains((string)x.Value))) RegApps.Add((string)x.Value);
            if (r["owner"] != null)
            {
                long owner = long.Parse(r["owner"], CultureInfo.InvariantCulture);
                var insert = list.OfType<CadInsert>().First(i => i.Id == owner);
                e.Owner = insert;
                insert.Attributes.Add((CadAttribute)e);
            }
            list.Add(e);
            return block;
        }

        internal static CadEntity New(string name)
        {
            switch (name)
            {
                case "LINE": return new CadLine();
                case "ARC": return new CadArc();
                case "CIRCLE": return new CadCircle();
                case "LWPOLYLINE": return new CadPolyline();
                case "TEXT": return new CadText();
                case "MTEXT": return new CadMText();
                case "ATTDEF": return new CadAttributeDefinition();
                case "ATTRIB": return new CadAttribute();
                case "INSERT": return new CadInsert();
                case "DIMENSION": return new CadDimension();
                case "HATCH": case "SOLID": case "REGION": case "3DSOLID": return new CadLoops { Kind = name };
                default: throw new FormatException("unknown record " + name);
            }
        }

        /// <summary>
        /// Writes the drawing in the drawing file format (erased entities left out); <paramref name="notes"/>,
        /// when given, adds comment lines ("#  " and the note) under each entity.
        /// </summary>
        public void Write(TextWriter w, Func<CadEntity, IEnumerable<string>> notes = null)
        {
            w.WriteLine("# drawing of the CAD stand-in");
            foreach (var l in Layers)
                w.WriteLine(new CadRecord("LAYER").Add("name", l.Name).Add("color", l.Color.ToString(CultureInfo.InvariantCulture)).Add("on", l.On).Add("lock", l.Locked));
            foreach (var s in TextStyles)
                w.WriteLine(new CadRecord("STYLE").Add("name", s.Name).Add("font", s.FontFile).Add("bigfont", s.BigFontFile).Add("width", s.Width));
            foreach (var a in RegApps) w.WriteLine(new CadRecord("APPID").Add("name", a));
            w.WriteLine(new CadRecord("ACTIVE").Add("layer", ActiveLayer).Add("style", ActiveTextStyle));
            void Write(IEnumerable<CadEntity> list)
            {
                foreach (var e in list.Where(e => !e.Erased))
                {
                    w.WriteLine(e.ToRecord());
                    foreach (var n in notes?.Invoke(e) ?? Enumerable.Empty<string>()) w.WriteLine("#  " + n.Replace("\r", "").Replace("\n", "\\n"));
                }
            }
            foreach (var b in Blocks)
            {
                w.WriteLine(new CadRecord("BLOCK").Add("name", b.Name).Add("origin", b.Origin));
                Write(b.Entities);
                w.WriteLine("ENDBLK");
            }
            Write(Entities);
        }

        public override string ToString()
        {
            var w = new StringWriter();
            Write(w);
            return w.ToString();
        }
    }
}
