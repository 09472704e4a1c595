// Stand-in of the CAD host (AutoCAD): the entity types of the in-memory drawing (line, arc,
// circle, lightweight polyline, text, mtext, attribute definition, block reference with
// attributes, dimension, and what is kept of hatches, 2D solids, regions and extruded solids).
// Plain geometry only; not AutoCAD code.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace CadCore
{
    /// <summary>Line, arc, circle and polyline: what has a length, ends and an area.</summary>
    public abstract class CadCurve : CadEntity
    {
        public abstract CadPoint StartPoint { get; }
        public abstract CadPoint EndPoint { get; }
        public abstract double Length { get; }
        public virtual double Area => 0;
        public virtual bool Closed => false;
    }

    public sealed class CadLine : CadCurve
    {
        public CadPoint Start, End;

        public override string DxfName => "LINE";
        public override string ClassName => "AcDbLine";
        public override CadPoint StartPoint => Start;
        public override CadPoint EndPoint => End;
        public override double Length => Start.DistanceTo(End);
        public double Angle => Geo.Angle(Start, End);

        public override CadExtents Extents { get { var e = CadExtents.Empty; e.Add(Start); e.Add(End); return e; } }
        public override double DistanceTo(CadPoint p) => Geo.DistanceToSegment(p, Start, End);
        public override void Transform(CadXform t) { Start = t.Apply(Start); End = t.Apply(End); }
        protected override void Write(CadRecord r) => r.Add("start", Start).Add("end", End);
        protected override void Read(CadRecord r) { Start = r.Point("start"); End = r.Point("end"); }
    }

    public class CadCircle : CadCurve
    {
        public CadPoint Center;
        public double Radius;

        public override string DxfName => "CIRCLE";
        public override string ClassName => "AcDbCircle";
        public override CadPoint StartPoint => Geo.Polar(Center, 0, Radius);
        public override CadPoint EndPoint => StartPoint;
        public override double Length => Geo.TwoPi * Radius;
        public override double Area => Math.PI * Radius * Radius;
        public override bool Closed => true;

        public override CadExtents Extents
        {
            get { var e = CadExtents.Empty; Geo.AddArc(ref e, Center, Radius, 0, Geo.TwoPi); return e; }
        }
        public override double DistanceTo(CadPoint p) => Math.Abs(new CadPoint(p.X, p.Y, Center.Z).DistanceTo(Center) - Radius);
        public override void Transform(CadXform t) { Center = t.Apply(Center); Radius *= t.Scale; }
        protected override void Write(CadRecord r) => r.Add("center", Center).Add("radius", Radius);
        protected override void Read(CadRecord r) { Center = r.Point("center"); Radius = r.Num("radius"); }
    }

    /// <summary>Arc from StartAngle counter-clockwise to EndAngle (radians).</summary>
    public sealed class CadArc : CadCircle
    {
        public double StartAngle, EndAngle;

        public override string DxfName => "ARC";
        public override string ClassName => "AcDbArc";
        public override CadPoint StartPoint => Geo.Polar(Center, StartAngle, Radius);
        public override CadPoint EndPoint => Geo.Polar(Center, EndAngle, Radius);
        public double Sweep => Geo.Sweep(StartAngle, EndAngle);
        public override double Length => Radius * Sweep;
        /// <summary>Area between the arc and its chord.</summary>
        public override double Area => Radius * Radius / 2 * (Sweep - Math.Sin(Sweep));
        public override bool Closed => false;

        public override CadExtents Extents
        {
            get { var e = CadExtents.Empty; Geo.AddArc(ref e, Center, Radius, StartAngle, EndAngle); return e; }
        }
        public override double DistanceTo(CadPoint p) => Geo.DistanceToArc(p, Center, Radius, StartAngle, EndAngle);

        public override void Transform(CadXform t)
        {
            CadPoint s = t.Apply(StartPoint), e = t.Apply(EndPoint);
            base.Transform(t);
            StartAngle = Geo.Angle(Center, t.Mirrored ? e : s);
            EndAngle = Geo.Angle(Center, t.Mirrored ? s : e);
        }

        protected override void Write(CadRecord r) { base.Write(r); r.Add("start_angle", StartAngle).Add("end_angle", EndAngle); }
        protected override void Read(CadRecord r) { base.Read(r); StartAngle = r.Num("start_angle"); EndAngle = r.Num("end_angle"); }
    }

    /// <summary>A vertex of a lightweight polyline: the bulge and widths are of the segment that starts here.</summary>
    public sealed class CadVertex
    {
        public CadPoint Point;
        public double Bulge, StartWidth, EndWidth;
    }

    public sealed class CadPolyline : CadCurve
    {
        public readonly List<CadVertex> Vertices = new List<CadVertex>();
        public bool IsClosed;

        public override string DxfName => "LWPOLYLINE";
        public override string ClassName => "AcDbPolyline";
        public override bool Closed => IsClosed;
        public override CadPoint StartPoint => Vertices[0].Point;
        public override CadPoint EndPoint => IsClosed ? Vertices[0].Point : Vertices[Vertices.Count - 1].Point;

        public CadVertex Add(double x, double y, double bulge = 0, double startWidth = 0, double endWidth = 0)
        {
            var v = new CadVertex { Point = new CadPoint(x, y), Bulge = bulge, StartWidth = startWidth, EndWidth = endWidth };
            Vertices.Add(v);
            return v;
        }

        /// <summary>The width all segments share; NaN when they differ.</summary>
        public double ConstantWidth
        {
            get
            {
                double w = Vertices.Count == 0 ? 0 : Vertices[0].StartWidth;
                return Vertices.All(v => v.StartWidth == w && v.EndWidth == w) ? w : double.NaN;
            }
            set { foreach (var v in Vertices) v.StartWidth = v.EndWidth = value; }
        }

        int SegmentCount => IsClosed ? Vertices.Count : Math.Max(0, Vertices.Count - 1);

        IEnumerable<(CadPoint p, CadPoint q, double bulge)> Segments()
        {
            for (int i = 0; i < SegmentCount; i++)
                yield return (Vertices[i].Point, Vertices[(i + 1) % Vertices.Count].Point, Vertices[i].Bulge);
        }

        public override double Length => Segments().Sum(s =>
        {
            if (s.bulge == 0) return s.p.DistanceTo(s.q);
            Geo.BulgeArc(s.p, s.q, s.bulge, out _, out double r, out _, out _);
            return r * Math.Abs(4 * Math.Atan(s.bulge));
        });

        /// <summary>Area enclosed, as if closed: straight sides plus each bulge's arc segment.</summary>
        public override double Area
        {
            get
            {
                double a = 0;
                for (int i = 0; i < Vertices.Count; i++)
                {
                    CadPoint p = Vertices[i].Point, q = Vertices[(i + 1) % Vertices.Count].Point;
                    a += (p.X * q.Y - q.X * p.Y) / 2;
                }
                foreach (var s in Segments().Where(s => s.bulge != 0))
                {
                    double theta = 4 * Math.Atan(s.bulge);
                    Geo.BulgeArc(s.p, s.q, s.bulge, out _, out double r, out _, out _);
                    a += r * r / 2 * (theta - Math.Sin(theta));
                }
                return Math.Abs(a);
            }
        }

        public override CadExtents Extents
        {
            get
            {
                var e = CadExtents.Empty;
                foreach (var v in Vertices) e.Add(v.Point);
                foreach (var s in Segments().Where(s => s.bulge != 0))
                {
                    Geo.BulgeArc(s.p, s.q, s.bulge, out CadPoint c, out double r, out double a0, out double a1);
                    Geo.AddArc(ref e, c, r, a0, a1);
                }
                return e;
            }
        }

        public override double DistanceTo(CadPoint p)
        {
            if (Vertices.Count == 1) return p.DistanceTo(Vertices[0].Point);
            return Segments().Select(s =>
            {
                if (s.bulge == 0) return Geo.DistanceToSegment(p, s.p, s.q);
                Geo.BulgeArc(s.p, s.q, s.bulge, out CadPoint c, out double r, out double a0, out double a1);
                return Geo.DistanceToArc(p, c, r, a0, a1);
            }).DefaultIfEmpty(double.MaxValue).Min();
        }

        public override void Transform(CadXform t)
        {
            foreach (var v in Vertices)
            {
                v.Point = t.Apply(v.Point);
                v.StartWidth *= t.Scale;
                v.EndWidth *= t.Scale;
                if (t.Mirrored) v.Bulge = -v.Bulge;
            }
        }

        /// <summary>vertices=x,y,bulge,startwidth,endwidth;... (trailing zeros may be left out).</summary>
        protected override void Write(CadRecord r) => r.Add("closed", IsClosed).Add("vertices", string.Join(";", Vertices.Select(v =>
            string.Join(",", new[] { v.Point.X, v.Point.Y, v.Bulge, v.StartWidth, v.EndWidth }.Select(CadPoint.Text)))));

        protected override void Read(CadRecord r)
        {
            IsClosed = r.Flag("closed", false);
            Vertices.Clear();
            foreach (string v in r.Get("vertices", "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
            {
                double[] n = v.Split(',').Select(CadPoint.Num).Concat(new double[3]).ToArray();
                Add(n[0], n[1], n[2], n[3], n[4]);
            }
            if (r["width"] != null) ConstantWidth = r.Num("width");
        }
    }

    /// <summary>What texts and mtexts share: insertion point, height, rotation, style, contents.</summary>
    public abstract class CadTextBase : CadEntity
    {
        public CadPoint Position;
        public double Height = 2.5, Rotation;
        public string Style = "Standard", Text = "";

        /// <summary>Rough size of the text: width and height of its box before rotation.</summary>
        protected abstract (double w, double h, double down) Box { get; }

        public override CadExtents Extents
        {
            get
            {
                var (w, h, down) = Box;
                var e = CadExtents.Empty;
                var rot = CadXform.Rotation(Position, Rotation);
                foreach (var (x, y) in new[] { (0.0, -down), (w, -down), (w, h - down), (0.0, h - down) })
                    e.Add(rot.Apply(new CadPoint(Position.X + x, Position.Y + y, Position.Z)));
                return e;
            }
        }

        public override void Transform(CadXform t)
        {
            Position = t.Apply(Position);
            Rotation = Geo.Normalize(Rotation + t.Angle);
            Height *= t.Scale;
        }

        protected override void Write(CadRecord r) => r.Add("at", Position).Add("height", Height).Add("rotation", Rotation).Add("style", Style).Add("text", Text);

        protected override void Read(CadRecord r)
        {
            Position = r.Point("at");
            Height = r.Num("height", Height);
            Rotation = r.Num("rotation");
            Style = r.Get("style", Style);
            Text = r.Get("text", "");
        }
    }

    /// <summary>
    /// Single-line text. Horizontal mode 0 left, 1 center, 2 right, 3 aligned, 4 middle, 5 fit;
    /// vertical 0 baseline, 1 bottom, 2 middle, 3 top. Position is the lower left; the
    /// alignment point is kept as given (the stand-in does not re-lay text out).
    /// </summary>
    public class CadText : CadTextBase
    {
        public double WidthFactor = 1;
        public int HorizontalMode, VerticalMode;
        public CadPoint AlignmentPoint;

        public override string DxfName => "TEXT";
        public override string ClassName => "AcDbText";
        /// <summary>
        /// Width is estimated at 0.8 heights per character, scaled by WidthFactor, with nothing
        /// below the baseline; for example, five characters at height 2.5 give a box 10 wide.
        /// AutoCAD instead measures extents from the font's glyphs.
        /// </summary>
        protected override (double w, double h, double down) Box => (Text.Length * Height * WidthFactor * 0.8, Height, 0);

        public override void Transform(CadXform t) { base.Transform(t); AlignmentPoint = t.Apply(AlignmentPoint); }

        protected override void Write(CadRecord r)
        {
            base.Write(r);
            r.Add("width", WidthFactor).Add("halign", HorizontalMode.ToString(CultureInfo.InvariantCulture))
             .Add("valign", VerticalMode.ToString(CultureInfo.InvariantCulture)).Add("align_at", AlignmentPoint);
        }

        protected override void Read(CadRecord r)
        {
            base.Read(r);
            WidthFactor = r.Num("width", 1);
            HorizontalMode = (int)r.Num("halign");
            VerticalMode = (int)r.Num("valign");
            AlignmentPoint = r["align_at"] != null ? r.Point("align_at") : Position;
        }
    }

    /// <summary>Multi-line text; Position is the top left corner, Width the box width (0 = none), "\P" breaks lines.</summary>
    public sealed class CadMText : CadTextBase
    {
        public double Width;

        public override string DxfName => "MTEXT";
        public override string ClassName => "AcDbMText";

        protected override (double w, double h, double down) Box
        {
            get
            {
                string[] lines = Text.Split(new[] { "\\P" }, StringSplitOptions.None);
                // Lines split only at \P and are never wrapped to Width, unlike AutoCAD, which
                // wraps words to the box width. Each extra line adds 1.667 heights, so three lines
                // at height 2.5 are 2.5 × (1.667 × 2 + 1) ≈ 10.84 tall. With Width 0, the widest
                // line is estimated at 0.8 heights per character.
                double h = Height * (1.667 * (lines.Length - 1) + 1);
                return (Width > 0 ? Width : lines.Max(l => l.Length) * Height * 0.8, h, h);
            }
        }

        protected override void Write(CadRecord r) { base.Write(r); r.Add("width", Width); }
        protected override void Read(CadRecord r) { base.Read(r); Width = r.Num("width"); }
    }

    /// <summary>Attribute of a block reference (ATTRIB, owned by a <see cref="CadInsert"/>).</summary>
    public class CadAttribute : CadText
    {
        public string Tag = "";
        public bool Invisible;

        public override string DxfName => "ATTRIB";
        public override string ClassName => "AcDbAttribute";

        protected override void Write(CadRecord r) { base.Write(r); r.Add("tag", Tag).Add("invisible", Invisible); }
        protected override void Read(CadRecord r) { base.Read(r); Tag = r.Get("tag", ""); Invisible = r.Flag("invisible", false); }
    }

    /// <summary>Attribute definition standing in model space (ATTDEF): a text with a tag.</summary>
    public sealed class CadAttributeDefinition : CadAttribute
    {
        public override string DxfName => "ATTDEF";
        public override string ClassName => "AcDbAttributeDefinition";
    }

    /// <summary>Block reference (INSERT) by block name, with its attributes.</summary>
    public sealed class CadInsert : CadEntity
    {
        public string BlockName = "";
        public CadPoint Position, Scale = new CadPoint(1, 1, 1);
        public double Rotation;
        public readonly List<CadAttribute> Attributes = new List<CadAttribute>();

        public override string DxfName => "INSERT";
        public override string ClassName => "AcDbBlockReference";

        /// <summary>
        /// Extents cover only the insertion point and the visible, unerased attributes, not the
        /// geometry of the block definition, which AutoCAD's block reference extents include.
        /// </summary>
        public override CadExtents Extents
        {
            get
            {
                var e = CadExtents.Empty;
                e.Add(Position);
                foreach (var a in Attributes.Where(a => !a.Erased && !a.Invisible)) e.Add(a.Extents);
                return e;
            }
        }

        public override void Erase(bool erase = true)
        {
            base.Erase(erase);
            foreach (var a in Attributes) a.Erased = erase;
        }

        public override void Transform(CadXform t)
        {
            Position = t.Apply(Position);
            Rotation = Geo.Normalize(Rotation + t.Angle);
            Scale = new CadPoint(Scale.X * t.Scale, Scale.Y * t.Scale, Scale.Z * t.Scale);
            foreach (var a in Attributes) a.Transform(t);
        }

        protected override void Write(CadRecord r) => r.Add("block", BlockName).Add("at", Position).Add("scale", Scale).Add("rotation", Rotation);

        protected override void Read(CadRecord r)
        {
            BlockName = r.Get("block", "");
            Position = r.Point("at");
            if (r["scale"] != null) Scale = r.Point("scale");
            Rotation = r.Num("rotation");
        }
    }

    /// <summary>
    /// Linear dimension between two extension-line points. Rotated: measured along Rotation;
    /// aligned: the distance between the points. Measurement is times LinearScaleFactor; a
    /// non-empty TextOverride replaces the shown text.
    /// </summary>
    public sealed class CadDimension : CadEntity
    {
        public CadPoint XLine1, XLine2, DimLinePoint, TextPosition;
        public double Rotation, LinearScaleFactor = 1;
        public bool Aligned;
        public string TextOverride = "", Style = "Standard";

        public override string DxfName => "DIMENSION";
        public override string ClassName => Aligned ? "AcDbAlignedDimension" : "AcDbRotatedDimension";

        public double Measurement => LinearScaleFactor * (Aligned ? XLine1.DistanceTo(XLine2)
            : Math.Abs((XLine2.X - XLine1.X) * Math.Cos(Rotation) + (XLine2.Y - XLine1.Y) * Math.Sin(Rotation)));

        /// <summary>
        /// Extents are just the four defining points, with no text box or arrowheads added, unlike
        /// AutoCAD, whose dimension extents cover the drawn text and arrows.
        /// </summary>
        public override CadExtents Extents
        {
            get { var e = CadExtents.Empty; e.Add(XLine1); e.Add(XLine2); e.Add(DimLinePoint); e.Add(TextPosition); return e; }
        }

        public override void Transform(CadXform t)
        {
            XLine1 = t.Apply(XLine1); XLine2 = t.Apply(XLine2);
            DimLinePoint = t.Apply(DimLinePoint); TextPosition = t.Apply(TextPosition);
            Rotation = Geo.Normalize(Rotation + t.Angle);
        }

        protected override void Write(CadRecord r) => r.Add("xline1", XLine1).Add("xline2", XLine2).Add("dimline", DimLinePoint)
            .Add("text_at", TextPosition).Add("rotation", Rotation).Add("aligned", Aligned).Add("scale", LinearScaleFactor)
            .Add("style", Style).Add("override", TextOverride).Add("measurement", Measurement);

        protected override void Read(CadRecord r)
        {
            XLine1 = r.Point("xline1"); XLine2 = r.Point("xline2");
            DimLinePoint = r.Point("dimline"); TextPosition = r.Point("text_at");
            Rotation = r.Num("rotation");
            Aligned = r.Flag("aligned", false);
            LinearScaleFactor = r.Num("scale", 1);
            Style = r.Get("style", Style);
            TextOverride = r.Get("override", "");
        }
    }

    /// <summary>
    /// Hatch, 2D solid, region or extruded solid (Kind: HATCH, SOLID, REGION, 3DSOLID): what the
    /// stand-in keeps of them, their closed loops of points, a hatch's pattern, a solid's height.
    /// </summary>
    public sealed class CadLoops : CadEntity
    {
        public string Kind = "REGION", Pattern = "";
        public readonly List<List<CadPoint>> Loops = new List<List<CadPoint>>();
        public double Scale = 1, Angle, Height;

        public override string DxfName => Kind;
        public override string ClassName => Kind == "3DSOLID" ? "AcDb3dSolid" : "AcDb" + Kind.Substring(0, 1) + Kind.Substring(1).ToLowerInvariant();

        public override CadExtents Extents
        {
            get { var e = CadExtents.Empty; foreach (var p in Loops.SelectMany(l => l)) e.Add(p); return e; }
        }

        /// <summary>
        /// Only the loop points move, so a hatch's Scale and Angle and a solid's Height stay as
        /// they were. In AutoCAD, by contrast, rotating or scaling a hatch turns or scales its
        /// pattern with it, and scaling a solid scales its height.
        /// </summary>
        public override void Transform(CadXform t)
        {
            foreach (var l in Loops) for (int i = 0; i < l.Count; i++) l[i] = t.Apply(l[i]);
        }

        protected override void Write(CadRecord r)
        {
            r.Add("loops", string.Join("|", Loops.Select(l => string.Join(";", l))));
            if (Kind == "HATCH") r.Add("pattern", Pattern).Add("scale", Scale).Add("angle", Angle);
            if (Kind == "3DSOLID") r.Add("height", Height);
        }

        protected override void Read(CadRecord r)
        {
            Loops.Clear();
            foreach (string l in r.Get("loops", "").Split(new[] { '|' }, StringSplitOptions.RemoveEmptyEntries))
                Loops.Add(l.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries).Select(CadPoint.Parse).ToList());
            Pattern = r.Get("pattern", "");
            Scale = r.Num("scale", 1);
            Angle = r.Num("angle");
            Height = r.Num("height");
        }
    }
}
