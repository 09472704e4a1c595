// Stand-in of the ToCAD library's Entity (a wrapper of one AutoCAD COM entity): only the members
// 010_Publics calls, over an entity of the stand-in's in-memory drawing. Not ToCAD's code. A
// member the entity's type does not have throws MissingMemberException, as a late-bound call
// on the COM object would fail.
using System;
using System.Collections.Generic;
using System.Linq;
using CadCore;

namespace ToCAD
{
    public class Entity
    {
        /// <summary>Text alignments (horizontal and vertical mode together).</summary>
        public enum acAlignment
        {
            acAlignmentLeft = 0,
            acAlignmentRight = 2,
            acAlignmentBottomLeft = 12,
            acAlignmentBottomRight = 14,
        }

        /// <summary>The drawing's entity this wraps.</summary>
        public readonly CadEntity Object;

        /// <summary>Wraps a drawing entity, or the same entity as another Entity.</summary>
        public Entity(object entity)
        {
            Object = entity as CadEntity ?? ((Entity)entity).Object;
        }

        T As<T>(string member) where T : class =>
            Object as T ?? throw new MissingMemberException(Object.ClassName, member);

        static double[] Xy(CadPoint p) => new[] { p.X, p.Y };

        public string ObjectName => Object.ClassName;

        public string Layer
        {
            get => Object.Layer;
            set => Object.Layer = (Object.Drawing ?? Drawing.Current).AddLayer(value).Name;
        }

        public int Color { get => Object.Color; set => Object.Color = value; }

        public double Thickness { get => Object.Thickness; set => Object.Thickness = value; }

        public string TextString
        {
            get => As<CadTextBase>(nameof(TextString)).Text;
            set => As<CadTextBase>(nameof(TextString)).Text = value;
        }

        public string StyleName
        {
            get => Object is CadDimension d ? d.Style : As<CadTextBase>(nameof(StyleName)).Style;
            set
            {
                if (Object is CadDimension d) d.Style = value;
                else As<CadTextBase>(nameof(StyleName)).Style = value;
            }
        }

        public string TagString => As<CadAttribute>(nameof(TagString)).Tag;

        public double Height => As<CadTextBase>(nameof(Height)).Height;

        public double Rotation
        {
            get => Object is CadInsert i ? i.Rotation : Object is CadDimension d ? d.Rotation : As<CadTextBase>(nameof(Rotation)).Rotation;
            set
            {
                if (Object is CadInsert i) i.Rotation = value;
                else if (Object is CadDimension d) d.Rotation = value;
                else As<CadTextBase>(nameof(Rotation)).Rotation = value;
            }
        }

        public acAlignment Alignment
        {
            get
            {
                var t = As<CadText>(nameof(Alignment));
                return (acAlignment)(t.VerticalMode == 0 ? t.HorizontalMode : 6 + (3 - t.VerticalMode) * 3 + t.HorizontalMode);
            }
            set
            {
                var t = As<CadText>(nameof(Alignment));
                int v = (int)value;
                t.HorizontalMode = v < 6 ? v : (v - 6) % 3;
                t.VerticalMode = v < 6 ? 0 : 3 - (v - 6) / 3;
                t.AlignmentPoint = t.Position;
            }
        }

        public double[] InsertionPoint =>
            (Object is CadInsert i ? i.Position : As<CadTextBase>(nameof(InsertionPoint)).Position).ToArray();

        public double[] StartPoint => As<CadCurve>(nameof(StartPoint)).StartPoint.ToArray();

        public double[] EndPoint => As<CadCurve>(nameof(EndPoint)).EndPoint.ToArray();

        public double[] Center => As<CadCircle>(nameof(Center)).Center.ToArray();

        public double Radius => As<CadCircle>(nameof(Radius)).Radius;

        public double Angle => As<CadLine>(nameof(Angle)).Angle;

        public double Length => As<CadCurve>(nameof(Length)).Length;

        public double ArcLength => As<CadArc>(nameof(ArcLength)).Length;

        public double Area => As<CadCurve>(nameof(Area)).Area;

        public bool Closed => As<CadCurve>(nameof(Closed)).Closed;

        /// <summary>Polyline vertices as flat x, y pairs.</summary>
        public double[] Coordinates => As<CadPolyline>(nameof(Coordinates)).Vertices.SelectMany(v => Xy(v.Point)).ToArray();

        /// <summary>One polyline vertex as x, y.</summary>
        public double[] get_Coordinate(int index) => Xy(As<CadPolyline>("Coordinate").Vertices[index].Point);

        public double ConstantWidth
        {
            get => As<CadPolyline>(nameof(ConstantWidth)).ConstantWidth;
            set => As<CadPolyline>(nameof(ConstantWidth)).ConstantWidth = value;
        }

        public double[] TextPosition => As<CadDimension>(nameof(TextPosition)).TextPosition.ToArray();

        public string TextOverride => As<CadDimension>(nameof(TextOverride)).TextOverride;

        public double LinearScaleFactor => As<CadDimension>(nameof(LinearScaleFactor)).LinearScaleFactor;

        public double Measurement() => As<CadDimension>(nameof(Measurement)).Measurement;

        public void Delete() => Object.Erase();

        public void Rotate(double[] basePoint, double angle) => Object.Transform(CadXform.Rotation(CadPoint.From(basePoint), angle));

        /// <summary>Bounding box as min x, min y, max x, max y.</summary>
        public double[] GetBoundingBox()
        {
            var e = Object.Extents;
            return new[] { e.Min.X, e.Min.Y, e.Max.X, e.Max.Y };
        }

        /// <summary>The values of one application's xdata, in order (points as arrays).</summary>
        public List<object> GetXData(string appName) =>
            Object.GetXData(appName).Select(x => x.Value is CadPoint p ? p.ToArray() : x.Value).ToList();

        /// <summary>Sets one application's xdata from pairs of group code and value.</summary>
        public void SetXData(string appName, object[] data)
        {
            var items = new List<CadXItem>();
            for (int i = 0; i + 1 < data.Length; i += 2)
            {
                int code = Convert.ToInt32(data[i]);
                object v = data[i + 1];
                items.Add(new CadXItem(code, CadXItem.IsPoint(code) && v is double[] a ? CadPoint.From(a) : v));
            }
            Object.SetXData(appName, items);
        }
    }
}
