/*
 * Wraps a late-bound CAD drawing object as C_Entity, reading and writing its named COM properties
 * and methods through the base class helpers and NewLateBinding, and converting results into
 * Point3D, Point2D, Bound2D and EntityColor values. Each entity keeps the C_Document it came from.
 * Color needs that document to resolve a layer's color. DimPoint and DimRotation send a Lisp
 * command to it and then read a drawing variable back. Explode passes it on to every child entity.
 * Properties fit only some entity kinds, and the CAD object decides whether a given name exists.
 */
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Earth.Arith;
namespace Earth.COM.CAD
{
    public class C_Entity : C_Object
    {
        /// <summary>
        /// Owning document, fixed at construction and shared with every entity that Explode
        /// produces.
        /// </summary>
        private C_Document _Document;
        /// <summary>
        /// Only code in this assembly can create entities; the raw COM object is stored in the
        /// inherited CadObj, which every late-bound call targets.
        /// </summary>
        internal C_Entity(object c, C_Document doc)
            : base()
        {
            this.CadObj = c;
            this._Document = doc;
        }
        public string Layer
        {
            get { return Conversions.ToString(LateGet("Layer")); }
        }
        public string ObjectName
        {
            get { return Conversions.ToString(LateGet("ObjectName")); }
        }
        public C_Document Document
        {
            get { return _Document; }
        }
        public Point3D StartPoint
        {
            get { double[] p = (double[])GetObject("StartPoint"); return new Point3D(p); }
        }
        public Point3D EndPoint
        {
            get { double[] p = (double[])GetObject("EndPoint"); return new Point3D(p); }
        }
        public Point3D InsertionPoint
        {
            get { double[] p = (double[])GetObject("InsertionPoint"); return new Point3D(p); }
        }
        public Point3D TextAlignmentPoint
        {
            get { double[] p = (double[])GetObject("TextAlignmentPoint"); return new Point3D(p); }
        }
        public bool Visible
        {
            get { return Conversions.ToBoolean(LateGet("Visible")); }
        }
    #region Text properties
        public string TextString
        {
            get { return Conversions.ToString(LateGet("TextString")); }
        }
        public string StyleName
        {
            get { return Conversions.ToString(LateGet("StyleName")); }
        }
        public int Alignment
        {
            get { return Conversions.ToInteger(LateGet("Alignment")); }
        }
        public double Height
        {
            get { return Conversions.ToDouble(LateGet("Height")); }
        }
        public double Rotation
        {
            get { return Conversions.ToDouble(LateGet("Rotation")); }
            set { LateSet("Rotation", value); }
        }
        public double ScaleFactor
        {
            get { return Conversions.ToDouble(LateGet("ScaleFactor")); }
            set { LateSet("ScaleFactor", value); }
        }
    #endregion
    #region Polyline properties
        /// <summary>Is the polyline closed or not</summary>
        /// <remarks>This property can be set.</remarks>
        public bool Closed
        {
            get { return Conversions.ToBoolean(LateGet("Closed")); }
            set { LateSet("Closed", value); }
        }
        public double GetBulge(int index)
        {
            return Conversions.ToDouble(LateGet("GetBulge", index));
        }
        public double Length { get { return Conversions.ToDouble(LateGet("Length")); } }
        public void SetBulge(int index, double value)
        {
            LateCall("SetBulge", index, value);
        }
        public double ConstantWidth
        {
            get { return Conversions.ToDouble(LateGet("ConstantWidth")); }
            set { LateSet("ConstantWidth", value); }
        }
    #endregion
        public void Delete() { LateCall("Delete"); }
        /// <summary>
        /// Calls the COM method with two by-reference output slots. Both copy-back flags are true,
        /// so the binder writes the minimum and maximum corner arrays back into o. Only X and Y of
        /// each corner are kept, so the Z values are dropped.
        /// </summary>
        public Bound2D GetBoundingBox()
        {
            double[] a, b;
            object o1 = null, o2 = null;
            object[] o = new object[] { o1, o2 };
            bool[] r = new bool[] { true, true };
            NewLateBinding.LateCall(CadObj, null, "GetBoundingBox", o, null, null, r, true);
            // A slot is read only when its flag is still set after the call; otherwise o1 or o2
            // stays null.
            if (r[0]) o1 = o[0]; if (r[1]) o2 = o[1];
            a = (double[])o1; b = (double[])o2;
            return new Bound2D(new Point2D(a[0], a[1]), new Point2D(b[0], b[1]));
        }
        /// <summary>
        /// The index goes in by value (flag false), while the start and end widths come back by
        /// reference. The result packs start width as X and end width as Y, so a segment running
        /// from width 2 to width 5 gives (2, 5).
        /// </summary>
        public Point2D GetWidth(int index)
        {
            double startWidth = 0.0, endWidth = 0;
            object[] o = new object[] { index, startWidth, endWidth };
            bool[] r = new bool[] { false, true, true };
            NewLateBinding.LateCall(CadObj, null, "GetWidth", o, null, null, r, true);
            if (r[1]) startWidth = (double)o[1]; if (r[2]) endWidth = (double)o[2];
            return new Point2D(startWidth, endWidth);
        }
        public double[] Coordinates()
        {
            double[] r = (double[])LateGet("Coordinates");
            return r;
        }
        public Point3D GetCoordinate(int index)
        {
            double[] pnt = (double[])LateGet("GetCoordinate", index);
            return new Point3D(pnt);
        }
        /// <summary>
        /// The point is converted to a double array and set through the indexed SetCoordinate
        /// property, with the vertex index as its first argument.
        /// </summary>
        public void SetCoordinate(int index, Point3D pt)
        {
            double[] p = (double[])pt;
            LateSet("SetCoordinate", index, p);
        }
        /// <summary>
        /// Reads the CAD color object and branches on its ColorMethod. For 192 the color is taken
        /// from the entity's own layer through the owning document. For 195 the ColorIndex is
        /// mapped through C_Utility.ColorIndexes. Every other method returns the raw Color value
        /// narrowed from long to int.
        /// </summary>
        public EntityColor Color
        {
            get
            {
                object c = GetObject("Color");
                int v = Conversions.ToInteger(NewLateBinding.LateGet(c, null, "ColorMethod", null, null, null, null));
                long l = Conversions.ToLong(NewLateBinding.LateGet(c, null, "Color", null, null, null, null));
                switch (v)
                {
                    case 192: return Document.Layers[Layer].Color;
                    case 193: return new EntityColor(v, (int)l);
                    case 194: return new EntityColor(v, (int)l);
                    case 195:
                        int index = Conversions.ToInteger(NewLateBinding.LateGet(c, null, "ColorIndex", null, null, null, null));
                        return new EntityColor(195, C_Utility.ColorIndexes[index]);
                    default: return new EntityColor(v, (int)l);
                }
            }
        }
        public Point3D Center
        {
            get { double[] p = (double[])LateGet("Center"); return new Point3D(p); }
            set { LateSet("Center", (double[])value); }
        }
        /// <summary>
        /// These getters use direct casts rather than Conversions, so they throw unless the COM
        /// result is already a boxed double.
        /// </summary>
        public double Radius
        {
            get { return (double)LateGet("Radius"); }
            set { LateSet("Radius", value); }
        }
        public double StartAngle
        {
            get { return (double)LateGet("StartAngle"); }
            set { LateSet("StartAngle", value); }
        }
        public double EndAngle
        {
            get { return (double)LateGet("EndAngle"); }
            set { LateSet("EndAngle", value); }
        }
        public double ArcLength
        {
            get { return (double)LateGet("ArcLength"); }
            set { LateSet("ArcLength", value); }
        }

        public double TotalAngle { get { return (double)LateGet("TotalAngle"); } }
    #region Text properties
        public double LinearScaleFactor
        {
            get { return (double)LateGet("LinearScaleFactor"); }
            set { LateSet("LinearScaleFactor", value); }
        }
        public double TextHeight
        {
            get { return (double)LateGet("TextHeight"); }
            set { LateSet("TextHeight", value); }
        }
        public string TextOverride
        {
            get { return (string)LateGet("TextOverride"); }
            set { LateSet("TextOverride", value); }
        }
        public double Measurement { get { return (double)LateGet("Measurement"); } }
        /// <summary>
        /// Builds one Lisp expression from CAD_Lisp.dimpoint for this handle, clears the selection
        /// and redraws the entity. It sends the command, then reads the LDP variable at once, so
        /// the result is whatever LDP holds at that moment.
        /// </summary>
        public Point2D[] DimPoint()
        {
            string cmd = "(progn" + CAD_Lisp.dimpoint(Handle);
            cmd += "(sssetfirst nil)";
            cmd += "(redraw (list (handent \"" + Handle + "\")))";
            cmd += "(redraw)";
            Document.SendCommand(cmd);
            string varValue = (string)Document.GetVariable("LDP");
            // An empty or missing value, or fewer than six comma-separated parts, yields null
            // rather than points.
            if (varValue == null || varValue == "") return null;
            string[] aV = varValue.Split(',');
            if (aV.Length < 6) return null;
            Point2D[] p = new Point2D[3];
            // Conversion.Val parses the leading number of each part. For "1,2,3,4,5,6" the result
            // is (1,2), (3,4), (5,6), and any parts after the sixth are ignored.
            p[0] = new Point2D(Conversion.Val(aV[0]), Conversion.Val(aV[1]));
            p[1] = new Point2D(Conversion.Val(aV[2]), Conversion.Val(aV[3]));
            p[2] = new Point2D(Conversion.Val(aV[4]), Conversion.Val(aV[5]));
            return p;
        }
        /// <summary>
        /// Works like DimPoint but reads LDR, which must come back as a boxed double or the cast
        /// throws.
        /// </summary>
        public double DimRotation()
        {
            string cmd = "(progn" + CAD_Lisp.dimrotation(Handle);
            cmd += "(sssetfirst nil)";
            Document.SendCommand(cmd);
            return (double)Document.GetVariable("LDR");
        }
    #endregion
    #region Polyline
        public int NumberOfLoops { get { return (int)LateGet("NumberOfLoops"); } }
        public double Area { get { return (double)LateGet("Area"); } }
#endregion
        /// <summary>
        /// Each exploded piece is wrapped as a new C_Entity that shares this entity's document; a
        /// null COM result gives null rather than an empty array.
        /// </summary>
        public C_Entity[] Explode()
        {
            object[] o = (object[])LateGet("Explode");
            if (o == null) return null;
            C_Entity[] e = new C_Entity[o.Length];
            for (int i = 0; i < o.Length; i++) e[i] = new C_Entity(o[i], _Document);
            return e;
        }

        /// <summary>
        /// Passes the index through unchanged and returns the raw COM object without wrapping it.
        /// </summary>
        public object Item(object index)
        {
            object[] o = new object[] { index };
            return NewLateBinding.LateCall(CadObj, null, "Item", o, null, null, null, false);
        }
    }
    /// <summary>
    /// ColorMethod holds the CAD color method code. Color holds the raw color value, or for method
    /// 195 the entry from C_Utility.ColorIndexes.
    /// </summary>
    public struct EntityColor
    {
        public int ColorMethod;
        public int Color;
        public EntityColor(int t, int v)
        {
            ColorMethod = t;
            Color = v;
        }
    }
}
