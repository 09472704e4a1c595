// Stand-in of AutoCAD's entities (Autodesk.AutoCAD.DatabaseServices): lines, lightweight polylines,
// texts, block references with attributes, hatches, regions, solids, dimensions, each over an entity
// of the CAD stand-in's drawing (CadCore); their own display (recorded), grips, explode and
// transform, and the grip / explode overrules that replace them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Runtime;
using CadCore;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum TextHorizontalMode { TextLeft = 0, TextCenter = 1, TextRight = 2, TextAlign = 3, TextMid = 4, TextFit = 5 }
    public enum TextVerticalMode { TextBase = 0, TextBottom = 1, TextVerticalMid = 2, TextTop = 3 }
    public enum AttachmentPoint { TopLeft = 1, TopCenter = 2, TopRight = 3, MiddleLeft = 4, MiddleCenter = 5, MiddleRight = 6, BottomLeft = 7, BottomCenter = 8, BottomRight = 9 }
    public enum HatchPatternType { UserDefined = 0, PreDefined = 1, CustomDefined = 2 }
    [Flags] public enum HatchLoopTypes { Default = 0, External = 1, Polyline = 2, Outermost = 16 }
    public enum BooleanOperationType { BoolUnite = 0, BoolIntersect = 1, BoolSubtract = 2 }
    public enum Intersect { OnBothOperands = 0, ExtendThis = 1, ExtendArgument = 2, ExtendBoth = 3 }
    public enum LineWeight { ByLayer = -1, ByBlock = -2, ByLineWeightDefault = -3, LineWeight000 = 0 }
    [Flags] public enum GetGripPointsFlags { GripPointsOnly = 1 }
    [Flags] public enum MoveGripPointsFlags { Polar = 1 }

    /// <summary>An entity: its fields and xdata are those of one entity of the CAD stand-in's drawing (C); what CadCore doesn't keep (line type, normal...) is its own.</summary>
    public class Entity : DBObject
    {
        internal CadEntity C;
        internal Entity(CadEntity c) { C = c; }
        internal override List<CadXItem> XItems => C.XData;
        internal override bool Erased { get => C.Erased; set => C.Erase(value); }
        public string Layer
        {
            get => C.Layer;
            set { var db = Database ?? HostApplicationServices.WorkingDatabase; if (db != null && db.Layer(value) == null) throw new Runtime.Exception(ErrorStatus.KeyNotFound); C.Layer = value; }
        }
        public ObjectId LayerId
        {
            get { var db = Database ?? HostApplicationServices.WorkingDatabase; return db?.Layer(C.Layer)?.ObjectId ?? ObjectId.Null; }
            set { C.Layer = ((LayerTableRecord)value.Obj).Name; }
        }
        /// <summary>The colour as the drawing keeps it, an index (a true colour becomes its nearest index).</summary>
        public Color Color { get => Color.FromColorIndex(ColorMethod.ByAci, (short)C.Color); set => C.Color = value.ColorIndex; }
        public short ColorIndex { get => (short)C.Color; set => C.Color = value; }
        public string Linetype { get; set; } = "ByLayer";
        public LineWeight LineWeight { get; set; } = LineWeight.ByLayer;
        public bool Visible { get; set; } = true;
        public ObjectId BlockId => OwnerId;

        /// <summary>The object of this API for an entity of the drawing.</summary>
        internal static Entity Of(CadEntity c)
        {
            switch (c)
            {
                case CadLine l: return new Line(l);
                case CadArc a: return new Arc(a);
                case CadCircle ci: return new Circle(ci);
                case CadPolyline p: return new Polyline(p);
                case CadAttributeDefinition d: return new AttributeDefinition(d);
                case CadAttribute a: return new AttributeReference(a);
                case CadText t: return new DBText(t);
                case CadMText m: return new MText(m);
                case CadInsert i: return new BlockReference(i);
                case CadDimension d: return d.Aligned ? (Entity)new AlignedDimension(d) : new RotatedDimension(d);
                case CadLoops s when s.Kind == "HATCH": return new Hatch(s);
                case CadLoops s when s.Kind == "SOLID": return new Solid(s);
                case CadLoops s when s.Kind == "3DSOLID": return new Solid3d(s);
                case CadLoops s: return new Region(s);
                default: throw new Runtime.Exception(ErrorStatus.NotApplicable);
            }
        }

        public void SetDatabaseDefaults()
        {
            var db = Database ?? HostApplicationServices.WorkingDatabase;
            if (db != null) C.Layer = db.Drawing.ActiveLayer;
            C.Color = 256;
        }

        // An aborted transaction puts back the drawing entity's fields, xdata, erased flag and (a block reference's) attributes.
        internal override object SaveState() { var c = C.Copy(); c.Erased = C.Erased; return Tuple.Create(c, (C as CadInsert)?.Attributes.ToList()); }
        internal override void LoadState(object state)
        {
            var s = (Tuple<CadEntity, List<CadAttribute>>)state;
            C.FromRecord(s.Item1.ToRecord());
            if (C.Erased != s.Item1.Erased) C.Erase(s.Item1.Erased);
            if (s.Item2 != null) { var a = ((CadInsert)C).Attributes; a.Clear(); a.AddRange(s.Item2); }
        }

        // Geometry every entity kind fills in.
        internal virtual IEnumerable<Point3d> Points => Enumerable.Empty<Point3d>();
        internal virtual void Transform(Matrix3d m) { }
        internal virtual void DefaultExplode(DBObjectCollection set) => throw new Runtime.Exception(ErrorStatus.NotApplicable);
        internal virtual List<Point3d> GripPoints => Points.ToList();
        internal virtual void MoveGrip(int index, Vector3d offset) => Transform(Matrix3d.Displacement(offset));

        public Extents3d GeometricExtents
        {
            get { var p = Points.ToList(); if (p.Count == 0) throw new Runtime.Exception(ErrorStatus.InvalidInput); return Extents3d.Of(p); }
        }
        public void TransformBy(Matrix3d m) { Database?.TransactionManager.Touch(this); Transform(m); }
        public Entity GetTransformedCopy(Matrix3d m) { var c = (Entity)Clone(); c.Transform(m); return c; }
        /// <summary>A copy in no database, with a copy of the drawing entity.</summary>
        public virtual object Clone()
        {
            var c = (Entity)MemberwiseClone();
            c.C = C.Copy(); c.ObjectId = ObjectId.Null; c.OwnerId = ObjectId.Null; c.Database = null; c.Handle = default(Handle);
            return c;
        }

        /// <summary>Explodes through the explode overrules registered for the class, then the entity's own.</summary>
        public void Explode(DBObjectCollection set)
        {
            var first = Overrule.Chain<TransformOverrule>(this).FirstOrDefault();
            if (first != null) first.Explode(this, set); else DefaultExplode(set);
        }

        internal override void Show(WorldDraw wd) { }
        internal static string Pt(Point3d p) => p.ToString();

        /// <summary>Straight pieces of the entity (its outline box when it has none of its own).</summary>
        internal virtual IEnumerable<LineSegment3d> Segments
        {
            get
            {
                var p = Points.ToList(); if (p.Count == 0) yield break;
                var e = Extents3d.Of(p); var a = e.MinPoint; var b = e.MaxPoint;
                var c = new[] { a, new Point3d(b.X, a.Y, 0), b, new Point3d(a.X, b.Y, 0) };
                for (int i = 0; i < 4; i++) yield return new LineSegment3d(c[i], c[(i + 1) % 4]);
            }
        }
        /// <summary>Crossing points of the two entities' pieces (in XY).</summary>
        public void IntersectWith(Entity other, Intersect type, Point3dCollection points, long thisGsMarker, long otherGsMarker)
        {
            // The type and both markers are ignored, so nothing is extended. Only the pieces as
            // they stand are crossed, and circles, arcs and texts use their extents box. AutoCAD
            // instead intersects the true curves and extends them as type asks.
            foreach (var a in Segments)
                foreach (var b in other.Segments)
                {
                    var r = new LineSegment2d(new Point2d(a.StartPoint.X, a.StartPoint.Y), new Point2d(a.EndPoint.X, a.EndPoint.Y))
                        .IntersectWith(new LineSegment2d(new Point2d(b.StartPoint.X, b.StartPoint.Y), new Point2d(b.EndPoint.X, b.EndPoint.Y)));
                    if (r != null) points.Add(new Point3d(r[0].X, r[0].Y, 0));
                }
        }
    }

    public class Curve : Entity
    {
        internal Curve(CadEntity c) : base(c) { }
        public virtual Point3d StartPoint { get; set; }
        public virtual Point3d EndPoint { get; set; }
        public virtual bool Closed { get; set; }
        public virtual double Area => 0;
        /// <summary>
        /// Curves that don't override this report 0, so an Arc's Length is 0 here. AutoCAD's
        /// Arc.Length gives the arc's length.
        /// </summary>
        public virtual double Length => 0;
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        public double Thickness { get => C.Thickness; set => C.Thickness = value; }
    }

    public class Line : Curve
    {
        CadLine L => (CadLine)C;
        public Line() : base(new CadLine()) { }
        public Line(Point3d a, Point3d b) : this() { L.Start = a.ToC(); L.End = b.ToC(); }
        internal Line(CadLine l) : base(l) { }
        public override Point3d StartPoint { get => L.Start.ToP(); set => L.Start = value.ToC(); }
        public override Point3d EndPoint { get => L.End.ToP(); set => L.End = value.ToC(); }
        public Vector3d Delta => EndPoint - StartPoint;
        public double Angle => L.Angle;
        public override double Length => L.Length;
        internal override IEnumerable<Point3d> Points => new[] { StartPoint, EndPoint };
        internal override void Transform(Matrix3d m) { StartPoint = m.Apply(StartPoint); EndPoint = m.Apply(EndPoint); }
        internal override List<Point3d> GripPoints { get { Point3d sp = StartPoint, ep = EndPoint; return new List<Point3d> { sp, new Point3d((sp.X + ep.X) / 2, (sp.Y + ep.Y) / 2, (sp.Z + ep.Z) / 2), ep }; } }
        internal override void MoveGrip(int i, Vector3d o) { if (i != 2) StartPoint += o; if (i != 0) EndPoint += o; }
        internal override IEnumerable<LineSegment3d> Segments => new[] { new LineSegment3d(StartPoint, EndPoint) };
        internal override void Show(WorldDraw wd) => wd.Geometry.WorldLine(StartPoint, EndPoint);
    }

    public class Circle : Curve
    {
        CadCircle Ci => (CadCircle)C;
        public Point3d Center { get => Ci.Center.ToP(); set => Ci.Center = value.ToC(); }
        public double Radius { get => Ci.Radius; set => Ci.Radius = value; }
        public Circle() : base(new CadCircle()) { }
        public Circle(Point3d c, Vector3d n, double r) : this() { Center = c; Normal = n; Radius = r; }
        internal Circle(CadCircle c) : base(c) { }
        public override double Area => Math.PI * Radius * Radius;
        internal override IEnumerable<Point3d> Points => new[] { Center - new Vector3d(Radius, Radius, 0), Center + new Vector3d(Radius, Radius, 0) };
        internal override void Transform(Matrix3d m) { Center = m.Apply(Center); Radius *= m.Scale; }
        internal override void Show(WorldDraw wd) => wd.Geometry.Circle(Center, Radius, Normal);
    }

    public class Arc : Curve
    {
        CadArc A => (CadArc)C;
        public Point3d Center { get => A.Center.ToP(); set => A.Center = value.ToC(); }
        public double Radius { get => A.Radius; set => A.Radius = value; }
        public double StartAngle { get => A.StartAngle; set => A.StartAngle = value; }
        public double EndAngle { get => A.EndAngle; set => A.EndAngle = value; }
        public Arc() : base(new CadArc()) { }
        public Arc(Point3d c, double r, double a1, double a2) : this() { Center = c; Radius = r; StartAngle = a1; EndAngle = a2; }
        internal Arc(CadArc a) : base(a) { }
        public override Point3d StartPoint { get => Center + new Vector3d(Radius * Math.Cos(StartAngle), Radius * Math.Sin(StartAngle), 0); set { } }
        public override Point3d EndPoint { get => Center + new Vector3d(Radius * Math.Cos(EndAngle), Radius * Math.Sin(EndAngle), 0); set { } }
        internal override IEnumerable<Point3d> Points => new[] { StartPoint, EndPoint };
        internal override void Transform(Matrix3d m) { var s = m.Apply(StartPoint); Center = m.Apply(Center); Radius *= m.Scale; var d = s - Center; double a = Math.Atan2(d.Y, d.X); EndAngle += a - StartAngle; StartAngle = a; }
        internal override void Show(WorldDraw wd) => wd.Geometry.CircularArc(Center, Radius, Normal, StartPoint - Center, EndAngle - StartAngle, ArcType.ArcSimple);
    }

    /// <summary>Lightweight polyline: 2D vertices with bulges and widths.</summary>
    public class Polyline : Curve
    {
        CadPolyline P => (CadPolyline)C;
        List<CadVertex> Vs => P.Vertices;
        public Polyline() : base(new CadPolyline()) { }
        public Polyline(int vertices) : this() { }
        internal Polyline(CadPolyline p) : base(p) { }
        public int NumberOfVertices => Vs.Count;
        public double Elevation { get; set; }
        public override bool Closed { get => P.IsClosed; set => P.IsClosed = value; }
        public double ConstantWidth
        {
            get => Vs.Count == 0 ? 0 : Vs[0].StartWidth;
            set => P.ConstantWidth = value;
        }
        CadVertex At(int i) { if (i < 0 || i >= Vs.Count) throw new Runtime.Exception(ErrorStatus.InvalidInput); return Vs[i]; }
        public void AddVertexAt(int i, Point2d p, double bulge, double startWidth, double endWidth)
        {
            if (i < 0 || i > Vs.Count) throw new Runtime.Exception(ErrorStatus.InvalidInput);
            Vs.Insert(i, new CadVertex { Point = new CadPoint(p.X, p.Y), Bulge = bulge, StartWidth = startWidth, EndWidth = endWidth });
        }
        public void RemoveVertexAt(int i) { At(i); Vs.RemoveAt(i); }
        public Point2d GetPoint2dAt(int i) { var p = At(i).Point; return new Point2d(p.X, p.Y); }
        public Point3d GetPoint3dAt(int i) { var p = At(i).Point; return new Point3d(p.X, p.Y, Elevation); }
        public void SetPointAt(int i, Point2d p) => At(i).Point = new CadPoint(p.X, p.Y);
        public double GetBulgeAt(int i) => At(i).Bulge;
        public void SetBulgeAt(int i, double b) => At(i).Bulge = b;
        public double GetStartWidthAt(int i) => At(i).StartWidth;
        public double GetEndWidthAt(int i) => At(i).EndWidth;
        public void SetStartWidthAt(int i, double w) => At(i).StartWidth = w;
        public void SetEndWidthAt(int i, double w) => At(i).EndWidth = w;
        public LineSegment2d GetLineSegment2dAt(int i) => new LineSegment2d(GetPoint2dAt(i), GetPoint2dAt((i + 1) % Vs.Count));
        public LineSegment3d GetLineSegmentAt(int i) => new LineSegment3d(GetPoint3dAt(i), GetPoint3dAt((i + 1) % Vs.Count));
        public override Point3d StartPoint { get => Vs.Count == 0 ? Point3d.Origin : GetPoint3dAt(0); set { } }
        public override Point3d EndPoint { get => Vs.Count == 0 ? Point3d.Origin : GetPoint3dAt(Vs.Count - 1); set { } }
        /// <summary>Shoelace area of the vertex polygon (bulges taken as straight).</summary>
        public override double Area
        {
            get { double a = 0; for (int i = 0; i < Vs.Count; i++) { var p = Vs[i].Point; var q = Vs[(i + 1) % Vs.Count].Point; a += p.X * q.Y - q.X * p.Y; } return Math.Abs(a) / 2; }
        }
        public override double Length
        {
            // Bulged segments count as straight chords here. AutoCAD's Polyline.Length measures
            // the arc of each bulged segment.
            get { double l = 0; int n = Closed ? Vs.Count : Vs.Count - 1; for (int i = 0; i < n; i++) l += GetPoint2dAt(i).GetDistanceTo(GetPoint2dAt((i + 1) % Vs.Count)); return l; }
        }
        internal override IEnumerable<Point3d> Points => Enumerable.Range(0, Vs.Count).Select(GetPoint3dAt);
        internal override IEnumerable<LineSegment3d> Segments => Enumerable.Range(0, Math.Max(0, Closed ? Vs.Count : Vs.Count - 1)).Select(GetLineSegmentAt);
        internal override void Transform(Matrix3d m) { foreach (var v in Vs) { var p = m.Apply(new Point3d(v.Point.X, v.Point.Y, Elevation)); v.Point = new CadPoint(p.X, p.Y); } }
        internal override void MoveGrip(int i, Vector3d o) { if (i < Vs.Count) SetPointAt(i, GetPoint2dAt(i) + new Vector2d(o.X, o.Y)); }
        internal override void DefaultExplode(DBObjectCollection set)
        {
            int n = Closed ? Vs.Count : Vs.Count - 1;
            for (int i = 0; i < n; i++) set.Add(new Line(GetPoint3dAt(i), GetPoint3dAt((i + 1) % Vs.Count)) { Layer = Layer, Color = Color });
        }
        internal override void Show(WorldDraw wd) { if (Vs.Count > 0) wd.Geometry.Polyline(this, 0, Closed ? Vs.Count : Vs.Count - 1); }
    }

    /// <summary>Old-style 2D polyline (the drawing keeps it as a lightweight one): its vertices are objects of their own.</summary>
    public class Polyline2d : Curve, IEnumerable<ObjectId>
    {
        List<CadVertex> Vs => ((CadPolyline)C).Vertices;
        public Polyline2d() : base(new CadPolyline()) { }
        public Point3d VertexPosition(Vertex2d v) => v.Position;
        public IEnumerator<ObjectId> GetEnumerator() => Vs.Select(v => new Vertex2d(v).ObjectId).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        internal override IEnumerable<Point3d> Points => Vs.Select(v => v.Point.ToP());
        internal override void Transform(Matrix3d m) { foreach (var v in Vs) v.Point = m.Apply(v.Point.ToP()).ToC(); }
    }

    public class Vertex2d : DBObject
    {
        readonly CadVertex v;
        internal Vertex2d(CadVertex vertex) { v = vertex; ObjectId = new ObjectId(this); }
        public Point3d Position { get => v.Point.ToP(); set => v.Point = value.ToC(); }
    }

    public class DBText : Entity
    {
        CadText T => (CadText)C;
        public DBText() : this(new CadText()) { }
        internal DBText(CadText t) : base(t) { }
        public string TextString { get => T.Text; set => T.Text = value; }
        public Point3d Position { get => T.Position.ToP(); set => T.Position = value.ToC(); }
        public Point3d AlignmentPoint { get => T.AlignmentPoint.ToP(); set => T.AlignmentPoint = value.ToC(); }
        public double Height { get => T.Height; set => T.Height = value; }
        public double Rotation { get => T.Rotation; set => T.Rotation = value; }
        public double WidthFactor { get => T.WidthFactor; set => T.WidthFactor = value; }
        public double Oblique { get; set; }
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        public TextHorizontalMode HorizontalMode { get => (TextHorizontalMode)T.HorizontalMode; set => T.HorizontalMode = (int)value; }
        public TextVerticalMode VerticalMode { get => (TextVerticalMode)T.VerticalMode; set => T.VerticalMode = (int)value; }
        public ObjectId TextStyleId { get => StyleId(Database, T.Style); set => T.Style = ((SymbolTableRecord)value.Obj).Name; }
        internal static ObjectId StyleId(Database db, string name)
        {
            db = db ?? HostApplicationServices.WorkingDatabase;
            var t = db?.Table<TextStyleTable>(db.TextStyleTableId);
            return t != null && t.Has(name) ? t[name] : ObjectId.Null;
        }
        /// <summary>Where the text sits: the alignment point unless it is left/base aligned.</summary>
        internal Point3d Anchor => HorizontalMode == TextHorizontalMode.TextLeft && VerticalMode == TextVerticalMode.TextBase ? Position : AlignmentPoint;
        internal override IEnumerable<Point3d> Points
        {
            get
            {
                var a = Anchor; double w = (TextString ?? "").Sum(c => c < 0x2E80 ? 0.7 : 1.0) * Height * WidthFactor;
                var dir = new Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0); var up = new Vector3d(-dir.Y, dir.X, 0);
                double fx = HorizontalMode == TextHorizontalMode.TextCenter || HorizontalMode == TextHorizontalMode.TextMid ? 0.5 : HorizontalMode == TextHorizontalMode.TextRight ? 1 : 0;
                double fy = VerticalMode == TextVerticalMode.TextVerticalMid || HorizontalMode == TextHorizontalMode.TextMid ? 0.5 : VerticalMode == TextVerticalMode.TextTop ? 1 : 0;
                var o = a - dir * (w * fx) - up * (Height * fy);
                return new[] { o, o + dir * w, o + up * Height, o + dir * w + up * Height };
            }
        }
        internal override void Transform(Matrix3d m)
        {
            var d = m.Apply(new Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0));
            Position = m.Apply(Position); AlignmentPoint = m.Apply(AlignmentPoint); Height *= m.Scale; Rotation = Math.Atan2(d.Y, d.X);
        }
        internal override List<Point3d> GripPoints => new List<Point3d> { Anchor };
        internal override void Show(WorldDraw wd) => wd.Geometry.Text(Anchor, Normal, new Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0), Height, WidthFactor, Oblique, TextString);
    }

    public class MText : Entity
    {
        CadMText M => (CadMText)C;
        public MText() : this(new CadMText()) { }
        internal MText(CadMText m) : base(m) { }
        public string Contents { get => M.Text; set => M.Text = value; }
        /// <summary>The contents less format codes (\P paragraph breaks become line breaks, {\f..;} groups are dropped).</summary>
        public string Text
        {
            get
            {
                var s = System.Text.RegularExpressions.Regex.Replace(Contents ?? "", @"\\[A-OQ-Za-oq-z][^;\\{}]*;", "");
                return s.Replace("\\P", "\r\n").Replace("{", "").Replace("}", "");
            }
        }
        public Point3d Location { get => M.Position.ToP(); set => M.Position = value.ToC(); }
        public double TextHeight { get => M.Height; set => M.Height = value; }
        public double Width { get => M.Width; set => M.Width = value; }
        public double Rotation { get => M.Rotation; set => M.Rotation = value; }
        public AttachmentPoint Attachment { get; set; } = AttachmentPoint.TopLeft;
        public ObjectId TextStyleId { get => DBText.StyleId(Database, M.Style); set => M.Style = ((SymbolTableRecord)value.Obj).Name; }
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        internal override IEnumerable<Point3d> Points
        {
            get
            {
                var lines = Text.Split('\n'); double w = Math.Max(Width, lines.Max(l => l.Sum(c => c < 0x2E80 ? 0.7 : 1.0)) * TextHeight), h = lines.Length * TextHeight * 1.667;
                return new[] { Location, Location + new Vector3d(w, -h, 0) };
            }
        }
        internal override void Transform(Matrix3d m) { Location = m.Apply(Location); TextHeight *= m.Scale; }
        internal override void DefaultExplode(DBObjectCollection set)
        {
            var lines = Text.Replace("\r", "").Split('\n');
            for (int i = 0; i < lines.Length; i++)
                set.Add(new DBText { TextString = lines[i], Height = TextHeight, Position = Location - new Vector3d(0, TextHeight * (1 + 1.667 * i), 0), Layer = Layer, Color = Color });
        }
        internal override void Show(WorldDraw wd) => wd.Geometry.Text(Location, Normal, Vector3d.XAxis, TextHeight, 1, 0, Contents);
    }

    public class AttributeDefinition : DBText
    {
        CadAttributeDefinition D => (CadAttributeDefinition)C;
        public AttributeDefinition() : this(new CadAttributeDefinition()) { }
        internal AttributeDefinition(CadAttributeDefinition d) : base(d) { }
        public string Tag { get => D.Tag; set => D.Tag = value; }
        public string Prompt { get; set; } = "";
        public bool Invisible { get => D.Invisible; set => D.Invisible = value; }
        public bool Constant { get; set; }
    }

    public class AttributeReference : DBText
    {
        internal CadAttribute A => (CadAttribute)C;
        public AttributeReference() : this(new CadAttribute()) { }
        internal AttributeReference(CadAttribute a) : base(a) { }
        public string Tag { get => A.Tag; set => A.Tag = value; }
        public bool Invisible { get => A.Invisible; set => A.Invisible = value; }
        public void SetAttributeFromBlock(AttributeDefinition d, Matrix3d m)
        {
            Tag = d.Tag; Invisible = d.Invisible; TextString = d.TextString; Height = d.Height; Rotation = d.Rotation;
            Position = m.Apply(d.Position); AlignmentPoint = m.Apply(d.AlignmentPoint); HorizontalMode = d.HorizontalMode; VerticalMode = d.VerticalMode; Layer = d.Layer;
        }
    }

    /// <summary>A block reference's attributes: the drawing's ATTRIB entities it owns.</summary>
    public class AttributeCollection : IEnumerable<ObjectId>
    {
        internal BlockReference Owner;
        internal IEnumerable<AttributeReference> Items => Owner.Database == null ? Enumerable.Empty<AttributeReference>()
            : Owner.I.Attributes.Select(a => (AttributeReference)Owner.Database.Wrap(a, Owner));
        public int Count => Owner.I.Attributes.Count;
        /// <summary>Adds the attribute to the reference, which stands in the database already.</summary>
        public ObjectId AppendAttribute(AttributeReference a)
        {
            var db = Owner.Database ?? throw new Runtime.Exception(ErrorStatus.NotInDatabase);
            db.TransactionManager.Touch(Owner);
            Owner.I.Attributes.Add(a.A);
            a.C.Owner = Owner.I;
            db.Drawing.Append(a.C, ((BlockTableRecord)Owner.OwnerId.Obj).List);
            return db.Register(a, Owner, a.C);
        }
        public IEnumerator<ObjectId> GetEnumerator() => Items.Select(a => a.ObjectId).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class BlockReference : Entity
    {
        internal CadInsert I => (CadInsert)C;
        public Point3d Position { get => I.Position.ToP(); set => I.Position = value.ToC(); }
        /// <summary>The block by the name the drawing keeps.</summary>
        public ObjectId BlockTableRecord
        {
            get
            {
                var db = Database ?? HostApplicationServices.WorkingDatabase;
                var t = db?.Table<BlockTable>(db.BlockTableId);
                return t != null && t.Has(I.BlockName) ? t[I.BlockName] : ObjectId.Null;
            }
            set => I.BlockName = ((SymbolTableRecord)value.Obj).Name;
        }
        public double Rotation { get => I.Rotation; set => I.Rotation = value; }
        public Scale3d ScaleFactors { get => new Scale3d(I.Scale.X, I.Scale.Y, I.Scale.Z); set => I.Scale = new CadPoint(value.X, value.Y, value.Z); }
        public AttributeCollection AttributeCollection => new AttributeCollection { Owner = this };
        public BlockReference(Point3d position, ObjectId block) : this(new CadInsert()) { Position = position; BlockTableRecord = block; }
        internal BlockReference(CadInsert i) : base(i) { }
        public string Name => I.BlockName;
        public Matrix3d BlockTransform
        {
            get
            {
                var origin = BlockTableRecord.Obj is BlockTableRecord b ? b.Origin : Point3d.Origin;
                // Scales uniformly by ScaleFactors.X only. AutoCAD's BlockTransform applies the X,
                // Y and Z factors separately.
                return Matrix3d.Displacement(Position - Point3d.Origin) * Matrix3d.Rotation(Rotation, Vector3d.ZAxis, Point3d.Origin)
                    * Matrix3d.Scaling(ScaleFactors.X, Point3d.Origin) * Matrix3d.Displacement(Point3d.Origin - origin);
            }
        }
        IEnumerable<Entity> BlockEntities => BlockTableRecord.Obj is BlockTableRecord b ? b.Entities.Where(e => !e.IsErased && !(e is AttributeDefinition)) : Enumerable.Empty<Entity>();
        internal override IEnumerable<Point3d> Points
        {
            get { var m = BlockTransform; var pts = BlockEntities.SelectMany(e => e.Points).Select(p => m.Apply(p)).ToList(); if (pts.Count == 0) pts.Add(Position); return pts; }
        }
        internal override List<Point3d> GripPoints => new List<Point3d> { Position };
        /// <summary>
        /// Only the position and rotation follow the matrix, so a scaling transform leaves
        /// ScaleFactors unchanged. AutoCAD multiplies the reference's scale factors by the matrix's
        /// scale.
        /// </summary>
        internal override void Transform(Matrix3d m)
        {
            var d = m.Apply(new Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0));
            Position = m.Apply(Position); Rotation = Math.Atan2(d.Y, d.X);
            foreach (var a in AttributeCollection.Items) a.Transform(m);
        }
        internal override void DefaultExplode(DBObjectCollection set)
        {
            var m = BlockTransform;
            foreach (var e in BlockEntities) { var c = (Entity)e.Clone(); c.Transform(m); set.Add(c); }
        }
        internal override void Show(WorldDraw wd)
        {
            var set = new DBObjectCollection(); DefaultExplode(set);
            foreach (Entity e in set) e.Show(wd);
            foreach (var a in AttributeCollection.Items) if (!a.Invisible) a.Show(wd);
        }
    }

    public struct Scale3d
    {
        public double X, Y, Z;
        public Scale3d(double k) { X = Y = Z = k; }
        public Scale3d(double x, double y, double z) { X = x; Y = y; Z = z; }
    }

    /// <summary>A pattern fill of closed boundaries (recorded, not rasterised): the drawing keeps its loops, pattern and scale.</summary>
    public class Hatch : Entity
    {
        CadLoops H => (CadLoops)C;
        public Hatch() : this(new CadLoops { Kind = "HATCH" }) { }
        internal Hatch(CadLoops h) : base(h) { }
        public string PatternName => H.Pattern;
        public HatchPatternType PatternType { get; private set; }
        public double PatternScale { get => H.Scale; set => H.Scale = value; }
        public double PatternAngle { get => H.Angle; set => H.Angle = value; }
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        public int NumberOfLoops => H.Loops.Count;
        public void SetHatchPattern(HatchPatternType t, string name) { PatternType = t; H.Pattern = name; }
        public void AppendLoop(HatchLoopTypes t, ObjectIdCollection ids)
        {
            // Each id becomes a loop of its own, made from that entity's corner or end points.
            // AutoCAD joins all the ids of one call into a single loop that follows the curves'
            // true shape.
            foreach (var id in ids)
            {
                if (!(id.Obj is Entity e)) throw new Runtime.Exception(ErrorStatus.NullObjectId);
                H.Loops.Add(e.Points.Select(p => p.ToC()).ToList());
            }
        }
        /// <summary>
        /// Computes nothing in this stub. AutoCAD's EvaluateHatch generates the hatch's pattern
        /// lines from its loops.
        /// </summary>
        public void EvaluateHatch(bool underEstimate) { }
        internal override IEnumerable<Point3d> Points => H.Loops.SelectMany(l => l).Select(p => p.ToP());
        internal override void Transform(Matrix3d m) { foreach (var l in H.Loops) for (int i = 0; i < l.Count; i++) l[i] = m.Apply(l[i].ToP()).ToC(); }
        internal override void Show(WorldDraw wd) => wd.Lines.Add("hatch " + PatternName + " scale=" + Point2d.Fmt(PatternScale) + " loops=" + NumberOfLoops);
    }

    /// <summary>2D solid (four-corner fill): the drawing keeps its corners as one loop.</summary>
    public class Solid : Entity
    {
        List<CadPoint> Pts => ((CadLoops)C).Loops[0];
        public Solid() : this(new CadLoops { Kind = "SOLID", Loops = { new List<CadPoint>(new CadPoint[4]) } }) { }
        public Solid(Point3d a, Point3d b, Point3d c) : this(a, b, c, c) { }
        public Solid(Point3d a, Point3d b, Point3d c, Point3d d) : this() { Pts[0] = a.ToC(); Pts[1] = b.ToC(); Pts[2] = c.ToC(); Pts[3] = d.ToC(); }
        internal Solid(CadLoops s) : base(s) { }
        public Point3d GetPointAt(short i) => Pts[i].ToP();
        internal override IEnumerable<Point3d> Points => Pts.Select(p => p.ToP());
        internal override void Transform(Matrix3d m) { for (int i = 0; i < 4; i++) Pts[i] = m.Apply(Pts[i].ToP()).ToC(); }
        internal override void Show(WorldDraw wd) => wd.Lines.Add("solid " + string.Join(" ", Points.Select(Pt)));
    }

    /// <summary>Linear dimension: the drawing's DIMENSION, aligned or rotated.</summary>
    public abstract class Dimension : Entity
    {
        internal CadDimension D => (CadDimension)C;
        internal Dimension(CadDimension d) : base(d) { }
        public Point3d TextPosition { get => D.TextPosition.ToP(); set => D.TextPosition = value.ToC(); }
        public string DimensionText { get => D.TextOverride; set => D.TextOverride = value; }
        public ObjectId DimensionStyle { get; set; }
        public double Measurement => D.Measurement;
        public Point3d XLine1Point { get => D.XLine1.ToP(); set => D.XLine1 = value.ToC(); }
        public Point3d XLine2Point { get => D.XLine2.ToP(); set => D.XLine2 = value.ToC(); }
        public Point3d DimLinePoint { get => D.DimLinePoint.ToP(); set => D.DimLinePoint = value.ToC(); }
        internal override IEnumerable<Point3d> Points => new[] { XLine1Point, XLine2Point, DimLinePoint };
        internal override void Transform(Matrix3d m) { XLine1Point = m.Apply(XLine1Point); XLine2Point = m.Apply(XLine2Point); DimLinePoint = m.Apply(DimLinePoint); TextPosition = m.Apply(TextPosition); }
        internal override void Show(WorldDraw wd) => wd.Lines.Add("dimension " + GetType().Name + " " + Point2d.Fmt(Measurement) + " \"" + DimensionText + "\" at " + Pt(TextPosition));
    }

    public class AlignedDimension : Dimension
    {
        public AlignedDimension() : base(new CadDimension { Aligned = true }) { }
        public AlignedDimension(Point3d p1, Point3d p2, Point3d dimLine, string text, ObjectId style) : this() { XLine1Point = p1; XLine2Point = p2; DimLinePoint = dimLine; DimensionText = text; DimensionStyle = style; TextPosition = dimLine; }
        internal AlignedDimension(CadDimension d) : base(d) { }
    }

    public class RotatedDimension : Dimension
    {
        public double Rotation { get => D.Rotation; set => D.Rotation = value; }
        public RotatedDimension() : base(new CadDimension()) { }
        public RotatedDimension(double rotation, Point3d p1, Point3d p2, Point3d dimLine, string text, ObjectId style) : this() { Rotation = rotation; XLine1Point = p1; XLine2Point = p2; DimLinePoint = dimLine; DimensionText = text; DimensionStyle = style; TextPosition = dimLine; }
        internal RotatedDimension(CadDimension d) : base(d) { }
    }

    // ---- grips and the overrules of grips and explode ----

    public class GripData : DisposableWrapper
    {
        public enum DrawType { MainGrip = 0, WarmGrip = 1, HoverGrip = 2, DragImageGrip = 3 }
        public Point3d GripPoint { get; set; }
        public object AppData { get; set; }
        /// <summary>Index of the entity's own grip this stands for; -1 for an overrule's own grip.</summary>
        internal int Own = -1;
        public virtual bool ViewportDraw(ViewportDraw worldDraw, ObjectId entityId, DrawType type, Point3d? imageGripPoint, int gripSizeInPixels) => true;
    }

    public class GripDataCollection : List<GripData> { }

    public class GripOverrule : Overrule
    {
        public virtual void GetGripPoints(Entity entity, GripDataCollection grips, double curViewUnitSize, int gripSize, Vector3d curViewDir, GetGripPointsFlags bitFlags)
        {
            var next = Next<GripOverrule>(entity);
            if (next != null) { next.GetGripPoints(entity, grips, curViewUnitSize, gripSize, curViewDir, bitFlags); return; }
            var pts = entity.GripPoints;
            for (int i = 0; i < pts.Count; i++) grips.Add(new GripData { GripPoint = pts[i], Own = i });
        }
        public virtual void MoveGripPointsAt(Entity entity, GripDataCollection grips, Vector3d offset, MoveGripPointsFlags bitFlags)
        {
            var next = Next<GripOverrule>(entity);
            if (next != null) { next.MoveGripPointsAt(entity, grips, offset, bitFlags); return; }
            foreach (var g in grips) if (g.Own >= 0) entity.MoveGrip(g.Own, offset);
        }
        /// <summary>The host's grip edit: gathers the grips through the overrules, moves grip <paramref name="index"/> by <paramref name="offset"/>.</summary>
        public static GripDataCollection GripsOf(Entity e)
        {
            var grips = new GripDataCollection();
            var first = Chain<GripOverrule>(e).FirstOrDefault();
            if (first != null) first.GetGripPoints(e, grips, 1, 10, Vector3d.ZAxis, GetGripPointsFlags.GripPointsOnly);
            else { var pts = e.GripPoints; for (int i = 0; i < pts.Count; i++) grips.Add(new GripData { GripPoint = pts[i], Own = i }); }
            return grips;
        }
        public static void MoveGrip(Entity e, GripData grip, Vector3d offset)
        {
            var moved = new GripDataCollection { grip };
            e.Database?.TransactionManager.Touch(e);
            var first = Chain<GripOverrule>(e).FirstOrDefault();
            if (first != null) first.MoveGripPointsAt(e, moved, offset, 0);
            else if (grip.Own >= 0) e.MoveGrip(grip.Own, offset);
        }
    }

    public class TransformOverrule : Overrule
    {
        public virtual void Explode(Entity entity, DBObjectCollection entitySet)
        {
            var next = Next<TransformOverrule>(entity);
            if (next != null) next.Explode(entity, entitySet); else entity.DefaultExplode(entitySet);
        }
        public virtual void TransformBy(Entity entity, Matrix3d transform) => entity.Transform(transform);
    }
}
