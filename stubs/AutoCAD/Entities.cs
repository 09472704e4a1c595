// Stand-in of AutoCAD's entities (Autodesk.AutoCAD.DatabaseServices): lines, lightweight polylines,
// texts, block references with attributes, hatches, regions, solids, dimensions; their own display
// (recorded), grips, explode and transform, and the grip / explode overrules that replace them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Runtime;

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

    public class Entity : DBObject
    {
        string layer = "0";
        public string Layer
        {
            get => layer;
            set { var db = Database ?? HostApplicationServices.WorkingDatabase; if (db != null && db.Layer(value) == null) throw new Runtime.Exception(ErrorStatus.KeyNotFound); layer = value; }
        }
        public ObjectId LayerId
        {
            get { var db = Database ?? HostApplicationServices.WorkingDatabase; return db?.Layer(layer)?.ObjectId ?? ObjectId.Null; }
            set { layer = ((LayerTableRecord)value.Obj).Name; }
        }
        public Color Color { get; set; } = Color.FromColorIndex(ColorMethod.ByLayer, 256);
        public short ColorIndex { get => Color.ColorIndex; set => Color = Color.FromColorIndex(ColorMethod.ByAci, value); }
        public string Linetype { get; set; } = "ByLayer";
        public LineWeight LineWeight { get; set; } = LineWeight.ByLayer;
        public bool Visible { get; set; } = true;
        public ObjectId BlockId => OwnerId;

        public void SetDatabaseDefaults()
        {
            var db = Database ?? HostApplicationServices.WorkingDatabase;
            if (db != null && db.Clayer.Obj is LayerTableRecord l) layer = l.Name;
            Color = Color.FromColorIndex(ColorMethod.ByLayer, 256);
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
        public virtual object Clone()
        {
            var c = (Entity)Snapshot();
            c.ObjectId = ObjectId.Null; c.OwnerId = ObjectId.Null; c.Database = null; c.Handle = default(Handle); c.IsErased = false;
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
        public virtual Point3d StartPoint { get; set; }
        public virtual Point3d EndPoint { get; set; }
        public virtual bool Closed { get; set; }
        public virtual double Area => 0;
        public virtual double Length => 0;
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        public double Thickness { get; set; }
    }

    public class Line : Curve
    {
        Point3d sp, ep;
        public Line() { }
        public Line(Point3d a, Point3d b) { sp = a; ep = b; }
        public override Point3d StartPoint { get => sp; set => sp = value; }
        public override Point3d EndPoint { get => ep; set => ep = value; }
        public Vector3d Delta => ep - sp;
        public double Angle { get { double a = Math.Atan2(ep.Y - sp.Y, ep.X - sp.X); return a < 0 ? a + 2 * Math.PI : a; } }
        public override double Length => sp.DistanceTo(ep);
        internal override IEnumerable<Point3d> Points => new[] { sp, ep };
        internal override void Transform(Matrix3d m) { sp = m.Apply(sp); ep = m.Apply(ep); }
        internal override List<Point3d> GripPoints => new List<Point3d> { sp, new Point3d((sp.X + ep.X) / 2, (sp.Y + ep.Y) / 2, (sp.Z + ep.Z) / 2), ep };
        internal override void MoveGrip(int i, Vector3d o) { if (i == 0) sp += o; else if (i == 2) ep += o; else { sp += o; ep += o; } }
        internal override IEnumerable<LineSegment3d> Segments => new[] { new LineSegment3d(sp, ep) };
        internal override void Show(WorldDraw wd) => wd.Geometry.WorldLine(sp, ep);
    }

    public class Circle : Curve
    {
        public Point3d Center { get; set; }
        public double Radius { get; set; }
        public Circle() { }
        public Circle(Point3d c, Vector3d n, double r) { Center = c; Normal = n; Radius = r; }
        public override double Area => Math.PI * Radius * Radius;
        internal override IEnumerable<Point3d> Points => new[] { Center - new Vector3d(Radius, Radius, 0), Center + new Vector3d(Radius, Radius, 0) };
        internal override void Transform(Matrix3d m) { Center = m.Apply(Center); Radius *= m.Scale; }
        internal override void Show(WorldDraw wd) => wd.Geometry.Circle(Center, Radius, Normal);
    }

    public class Arc : Curve
    {
        public Point3d Center { get; set; }
        public double Radius { get; set; }
        public double StartAngle { get; set; }
        public double EndAngle { get; set; }
        public Arc() { }
        public Arc(Point3d c, double r, double a1, double a2) { Center = c; Radius = r; StartAngle = a1; EndAngle = a2; }
        public override Point3d StartPoint { get => Center + new Vector3d(Radius * Math.Cos(StartAngle), Radius * Math.Sin(StartAngle), 0); set { } }
        public override Point3d EndPoint { get => Center + new Vector3d(Radius * Math.Cos(EndAngle), Radius * Math.Sin(EndAngle), 0); set { } }
        internal override IEnumerable<Point3d> Points => new[] { StartPoint, EndPoint };
        internal override void Transform(Matrix3d m) { var s = m.Apply(StartPoint); Center = m.Apply(Center); Radius *= m.Scale; var d = s - Center; double a = Math.Atan2(d.Y, d.X); EndAngle += a - StartAngle; StartAngle = a; }
        internal override void Show(WorldDraw wd) => wd.Geometry.CircularArc(Center, Radius, Normal, StartPoint - Center, EndAngle - StartAngle, ArcType.ArcSimple);
    }

    /// <summary>Lightweight polyline: 2D vertices with bulges and widths.</summary>
    public class Polyline : Curve
    {
        internal class V { public Point2d P; public double Bulge, Sw, Ew; }
        internal List<V> Vs = new List<V>();
        public Polyline() { }
        public Polyline(int vertices) { }
        public int NumberOfVertices => Vs.Count;
        public double Elevation { get; set; }
        public override bool Closed { get; set; }
        public double ConstantWidth
        {
            get => Vs.Count == 0 ? 0 : Vs[0].Sw;
            set { foreach (var v in Vs) { v.Sw = value; v.Ew = value; } }
        }
        V At(int i) { if (i < 0 || i >= Vs.Count) throw new Runtime.Exception(ErrorStatus.InvalidInput); return Vs[i]; }
        public void AddVertexAt(int i, Point2d p, double bulge, double startWidth, double endWidth)
        {
            if (i < 0 || i > Vs.Count) throw new Runtime.Exception(ErrorStatus.InvalidInput);
            Vs.Insert(i, new V { P = p, Bulge = bulge, Sw = startWidth, Ew = endWidth });
        }
        public void RemoveVertexAt(int i) { At(i); Vs.RemoveAt(i); }
        public Point2d GetPoint2dAt(int i) => At(i).P;
        public Point3d GetPoint3dAt(int i) { var p = At(i).P; return new Point3d(p.X, p.Y, Elevation); }
        public void SetPointAt(int i, Point2d p) => At(i).P = p;
        public double GetBulgeAt(int i) => At(i).Bulge;
        public void SetBulgeAt(int i, double b) => At(i).Bulge = b;
        public double GetStartWidthAt(int i) => At(i).Sw;
        public double GetEndWidthAt(int i) => At(i).Ew;
        public void SetStartWidthAt(int i, double w) => At(i).Sw = w;
        public void SetEndWidthAt(int i, double w) => At(i).Ew = w;
        public LineSegment2d GetLineSegment2dAt(int i) => new LineSegment2d(At(i).P, Vs[(i + 1) % Vs.Count].P);
        public LineSegment3d GetLineSegmentAt(int i) => new LineSegment3d(GetPoint3dAt(i), GetPoint3dAt((i + 1) % Vs.Count));
        public override Point3d StartPoint { get => Vs.Count == 0 ? Point3d.Origin : GetPoint3dAt(0); set { } }
        public override Point3d EndPoint { get => Vs.Count == 0 ? Point3d.Origin : GetPoint3dAt(Vs.Count - 1); set { } }
        /// <summary>Shoelace area of the vertex polygon (bulges taken as straight).</summary>
        public override double Area
        {
            get { double a = 0; for (int i = 0; i < Vs.Count; i++) { var p = Vs[i].P; var q = Vs[(i + 1) % Vs.Count].P; a += p.X * q.Y - q.X * p.Y; } return Math.Abs(a) / 2; }
        }
        public override double Length
        {
            get { double l = 0; int n = Closed ? Vs.Count : Vs.Count - 1; for (int i = 0; i < n; i++) l += Vs[i].P.GetDistanceTo(Vs[(i + 1) % Vs.Count].P); return l; }
        }
        internal override IEnumerable<Point3d> Points => Enumerable.Range(0, Vs.Count).Select(GetPoint3dAt);
        internal override IEnumerable<LineSegment3d> Segments => Enumerable.Range(0, Math.Max(0, Closed ? Vs.Count : Vs.Count - 1)).Select(GetLineSegmentAt);
        internal override void Transform(Matrix3d m) { foreach (var v in Vs) { var p = m.Apply(new Point3d(v.P.X, v.P.Y, Elevation)); v.P = new Point2d(p.X, p.Y); } }
        internal override void MoveGrip(int i, Vector3d o) { if (i < Vs.Count) Vs[i].P = Vs[i].P + new Vector2d(o.X, o.Y); }
        internal override void DefaultExplode(DBObjectCollection set)
        {
            int n = Closed ? Vs.Count : Vs.Count - 1;
            for (int i = 0; i < n; i++) set.Add(new Line(GetPoint3dAt(i), GetPoint3dAt((i + 1) % Vs.Count)) { Layer = Layer, Color = Color });
        }
        internal override void Show(WorldDraw wd) { if (Vs.Count > 0) wd.Geometry.Polyline(this, 0, Closed ? Vs.Count : Vs.Count - 1); }
        internal override DBObject Snapshot() { var s = (Polyline)base.Snapshot(); s.Vs = Vs.Select(v => new V { P = v.P, Bulge = v.Bulge, Sw = v.Sw, Ew = v.Ew }).ToList(); return s; }
        internal string Widths => string.Join(" ", Vs.Select(v => Point2d.Fmt(v.Sw) + "/" + Point2d.Fmt(v.Ew)));
    }

    /// <summary>Old-style 2D polyline: its vertices are objects of their own.</summary>
    public class Polyline2d : Curve, IEnumerable<ObjectId>
    {
        internal List<Vertex2d> Vertices = new List<Vertex2d>();
        public Point3d VertexPosition(Vertex2d v) => v.Position;
        public IEnumerator<ObjectId> GetEnumerator() => Vertices.Select(v => v.ObjectId).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        internal override IEnumerable<Point3d> Points => Vertices.Select(v => v.Position);
        internal override void Transform(Matrix3d m) { foreach (var v in Vertices) v.Position = m.Apply(v.Position); }
    }

    public class Vertex2d : Entity
    {
        public Point3d Position { get; set; }
    }

    public class DBText : Entity
    {
        public string TextString { get; set; } = "";
        public Point3d Position { get; set; }
        public Point3d AlignmentPoint { get; set; }
        public double Height { get; set; } = 2.5;
        public double Rotation { get; set; }
        public double WidthFactor { get; set; } = 1;
        public double Oblique { get; set; }
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        public TextHorizontalMode HorizontalMode { get; set; }
        public TextVerticalMode VerticalMode { get; set; }
        public ObjectId TextStyleId { get; set; }
        public string TextStyleName => TextStyleId.Obj is SymbolTableRecord r ? r.Name : "Standard";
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
        public string Contents { get; set; } = "";
        /// <summary>The contents less format codes (\P paragraph breaks become line breaks, {\f..;} groups are dropped).</summary>
        public string Text
        {
            get
            {
                var s = System.Text.RegularExpressions.Regex.Replace(Contents ?? "", @"\\[A-OQ-Za-oq-z][^;\\{}]*;", "");
                return s.Replace("\\P", "\r\n").Replace("{", "").Replace("}", "");
            }
        }
        public Point3d Location { get; set; }
        public double TextHeight { get; set; } = 2.5;
        public double Width { get; set; }
        public double Rotation { get; set; }
        public AttachmentPoint Attachment { get; set; } = AttachmentPoint.TopLeft;
        public ObjectId TextStyleId { get; set; }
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
        public string Tag { get; set; } = "";
        public string Prompt { get; set; } = "";
        public bool Invisible { get; set; }
        public bool Constant { get; set; }
    }

    public class AttributeReference : DBText
    {
        public string Tag { get; set; } = "";
        public bool Invisible { get; set; }
        public void SetAttributeFromBlock(AttributeDefinition d, Matrix3d m)
        {
            Tag = d.Tag; Invisible = d.Invisible; TextString = d.TextString; Height = d.Height; Rotation = d.Rotation;
            Position = m.Apply(d.Position); AlignmentPoint = m.Apply(d.AlignmentPoint); HorizontalMode = d.HorizontalMode; VerticalMode = d.VerticalMode; Layer = d.Layer;
        }
    }

    public class AttributeCollection : IEnumerable<ObjectId>
    {
        internal readonly List<AttributeReference> Items = new List<AttributeReference>();
        internal BlockReference Owner;
        public int Count => Items.Count;
        public ObjectId AppendAttribute(AttributeReference a)
        {
            Owner.Database?.Register(a, Owner);
            Items.Add(a);
            return a.ObjectId;
        }
        public IEnumerator<ObjectId> GetEnumerator() => Items.Select(a => a.ObjectId).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class BlockReference : Entity
    {
        public Point3d Position { get; set; }
        public ObjectId BlockTableRecord { get; set; }
        public double Rotation { get; set; }
        public Scale3d ScaleFactors { get; set; } = new Scale3d(1);
        public AttributeCollection AttributeCollection { get; private set; }
        public BlockReference(Point3d position, ObjectId block) { Position = position; BlockTableRecord = block; AttributeCollection = new AttributeCollection { Owner = this }; }
        public string Name => BlockTableRecord.Obj is SymbolTableRecord r ? r.Name : "";
        public Matrix3d BlockTransform
        {
            get
            {
                var origin = BlockTableRecord.Obj is BlockTableRecord b ? b.Origin : Point3d.Origin;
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
        internal override DBObject Snapshot()
        {
            var s = (BlockReference)base.Snapshot();
            s.AttributeCollection = new AttributeCollection { Owner = this };
            s.AttributeCollection.Items.AddRange(AttributeCollection.Items);
            return s;
        }
    }

    public struct Scale3d
    {
        public double X, Y, Z;
        public Scale3d(double k) { X = Y = Z = k; }
        public Scale3d(double x, double y, double z) { X = x; Y = y; Z = z; }
    }

    /// <summary>A pattern fill of closed boundaries (recorded, not rasterised).</summary>
    public class Hatch : Entity
    {
        readonly List<List<Point3d>> loops = new List<List<Point3d>>();
        public string PatternName { get; private set; } = "";
        public HatchPatternType PatternType { get; private set; }
        public double PatternScale { get; set; } = 1;
        public double PatternAngle { get; set; }
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        public int NumberOfLoops => loops.Count;
        public void SetHatchPattern(HatchPatternType t, string name) { PatternType = t; PatternName = name; }
        public void AppendLoop(HatchLoopTypes t, ObjectIdCollection ids)
        {
            foreach (var id in ids)
            {
                if (!(id.Obj is Entity e)) throw new Runtime.Exception(ErrorStatus.NullObjectId);
                loops.Add(e.Points.ToList());
            }
        }
        public void EvaluateHatch(bool underEstimate) { }
        internal override IEnumerable<Point3d> Points => loops.SelectMany(l => l);
        internal override void Show(WorldDraw wd) => wd.Lines.Add("hatch " + PatternName + " scale=" + Point2d.Fmt(PatternScale) + " loops=" + loops.Count);
    }

    /// <summary>2D solid (four-corner fill).</summary>
    public class Solid : Entity
    {
        readonly Point3d[] pts = new Point3d[4];
        public Solid() { }
        public Solid(Point3d a, Point3d b, Point3d c) { pts[0] = a; pts[1] = b; pts[2] = pts[3] = c; }
        public Solid(Point3d a, Point3d b, Point3d c, Point3d d) { pts[0] = a; pts[1] = b; pts[2] = c; pts[3] = d; }
        public Point3d GetPointAt(short i) => pts[i];
        internal override IEnumerable<Point3d> Points => pts;
        internal override void Transform(Matrix3d m) { for (int i = 0; i < 4; i++) pts[i] = m.Apply(pts[i]); }
        internal override void Show(WorldDraw wd) => wd.Lines.Add("solid " + string.Join(" ", pts.Select(Pt)));
    }

    public abstract class Dimension : Entity
    {
        public Point3d TextPosition { get; set; }
        public string DimensionText { get; set; } = "";
        public ObjectId DimensionStyle { get; set; }
        public abstract double Measurement { get; }
        internal override void Show(WorldDraw wd) => wd.Lines.Add("dimension " + GetType().Name + " " + Point2d.Fmt(Measurement) + " \"" + DimensionText + "\" at " + Pt(TextPosition));
    }

    public class AlignedDimension : Dimension
    {
        public Point3d XLine1Point { get; set; }
        public Point3d XLine2Point { get; set; }
        public Point3d DimLinePoint { get; set; }
        public AlignedDimension() { }
        public AlignedDimension(Point3d p1, Point3d p2, Point3d dimLine, string text, ObjectId style) { XLine1Point = p1; XLine2Point = p2; DimLinePoint = dimLine; DimensionText = text; DimensionStyle = style; TextPosition = dimLine; }
        public override double Measurement => XLine1Point.DistanceTo(XLine2Point);
        internal override IEnumerable<Point3d> Points => new[] { XLine1Point, XLine2Point, DimLinePoint };
        internal override void Transform(Matrix3d m) { XLine1Point = m.Apply(XLine1Point); XLine2Point = m.Apply(XLine2Point); DimLinePoint = m.Apply(DimLinePoint); TextPosition = m.Apply(TextPosition); }
    }

    public class RotatedDimension : Dimension
    {
        public double Rotation { get; set; }
        public Point3d XLine1Point { get; set; }
        public Point3d XLine2Point { get; set; }
        public Point3d DimLinePoint { get; set; }
        public RotatedDimension() { }
        public RotatedDimension(double rotation, Point3d p1, Point3d p2, Point3d dimLine, string text, ObjectId style) { Rotation = rotation; XLine1Point = p1; XLine2Point = p2; DimLinePoint = dimLine; DimensionText = text; DimensionStyle = style; TextPosition = dimLine; }
        public override double Measurement => Math.Abs((XLine2Point - XLine1Point).DotProduct(new Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0)));
        internal override IEnumerable<Point3d> Points => new[] { XLine1Point, XLine2Point, DimLinePoint };
        internal override void Transform(Matrix3d m) { XLine1Point = m.Apply(XLine1Point); XLine2Point = m.Apply(XLine2Point); DimLinePoint = m.Apply(DimLinePoint); TextPosition = m.Apply(TextPosition); }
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
