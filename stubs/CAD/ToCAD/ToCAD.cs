// Stand-in of the ToCAD library (a wrapper of AutoCAD's COM model that 010_Publics draws and
// picks through): only the members 010 calls, working on the stand-in's in-memory drawing
// (CadCore.Drawing.Current) and scripted input (CadCore.CadScript.Current). Not ToCAD's code.
// A cancelled or missed prompt throws a COMException, as the COM model does on Esc; a
// cancelled selection stays empty.
using System;
using System.Runtime.InteropServices;
using CadCore;

namespace ToCAD
{
    public static class Apption
    {
        /// <summary>Connects to the (stand-in) CAD session: its drawing is read on first use.</summary>
        public static bool Connect(bool doc, bool dlg) => Drawing.Current != null;

        /// <summary>The stand-in has no window to minimize.</summary>
        public static void MinWindow() { }

        /// <summary>The stand-in has no window to maximize.</summary>
        public static void MaxWindow() { }
    }

    public static class Document
    {
        public static Entity AddText(string text, double[] insertionPoint, double height)
        {
            var t = new CadText { Text = text, Position = CadPoint.From(insertionPoint), Height = height };
            t.AlignmentPoint = t.Position;
            return new Entity(Drawing.Current.Add(t));
        }

        public static Entity AddLine(double[] startPoint, double[] endPoint) =>
            new Entity(Drawing.Current.Add(new CadLine { Start = CadPoint.From(startPoint), End = CadPoint.From(endPoint) }));

        /// <summary>Vertices as flat x, y pairs.</summary>
        public static Entity AddLightWeightPolyline(double[] vertices)
        {
            var p = new CadPolyline();
            for (int i = 0; i + 1 < vertices.Length; i += 2) p.Add(vertices[i], vertices[i + 1]);
            return new Entity(Drawing.Current.Add(p));
        }

        public static TextStyle AddTextStyle(string name) => new TextStyle(Drawing.Current.AddTextStyle(name));

        public static void ActiveTextStyle(string name) => Drawing.Current.ActiveTextStyle = Drawing.Current.AddTextStyle(name).Name;

        public static void ActiveLayer(string name) => Drawing.Current.ActiveLayer = Drawing.Current.AddLayer(name).Name;
    }

    public static class Utility
    {
        internal static COMException Cancelled(string prompt) =>
            new COMException("CAD input cancelled: " + prompt, unchecked((int)0x80004004));

        public static double[] GetPoint(string prompt)
        {
            if (!CadScript.Current.GetPoint(prompt, out CadPoint p)) throw Cancelled(prompt);
            return p.ToArray();
        }

        /// <summary>A point asked for from a base point (the rubber band is the user's to see).</summary>
        public static double[] GetPoint(object basePoint, string prompt) => GetPoint(prompt);

        public static int GetInteger(string prompt)
        {
            if (!CadScript.Current.GetInteger(prompt, out int v)) throw Cancelled(prompt);
            return v;
        }

        public static string GetString(bool allowSpaces, string prompt)
        {
            if (!CadScript.Current.GetString(prompt, allowSpaces, out string s)) throw Cancelled(prompt);
            return s;
        }

        public static Entity GetEntity(string prompt)
        {
            if (!CadScript.Current.GetEntity(prompt, Drawing.Current, out CadEntity e, out _)) throw Cancelled(prompt);
            return new Entity(e);
        }

        /// <summary>Angle of the line from the first point to the second, from the X axis, radians in [0, 2π).</summary>
        public static double AngleFromXAxis(double[] startPoint, double[] endPoint) =>
            Geo.Angle(CadPoint.From(startPoint), CadPoint.From(endPoint));
    }

    public static class Layers
    {
        /// <summary>The layer of that name, added if missing.</summary>
        public static Layer Add(string name) => new Layer(Drawing.Current.AddLayer(name));

        public static Layer get_Item(int index) => new Layer(Drawing.Current.Layers[index]);

        public static int Count => Drawing.Current.Layers.Count;
    }

    public class Layer
    {
        readonly CadLayer layer;

        internal Layer(CadLayer layer) { this.layer = layer; }

        public string Name => layer.Name;
        public int Color { get => layer.Color; set => layer.Color = value; }
        public bool LayerOn { get => layer.On; set => layer.On = value; }
    }

    public class FontType
    {
        internal readonly string File;

        public FontType(string file) { File = file; }
    }

    public class TextStyle
    {
        readonly CadTextStyle style;

        internal TextStyle(CadTextStyle style) { this.style = style; }

        public FontType Font { get => new FontType(style.FontFile); set => style.FontFile = value.File; }
        public string FontFile { get => style.FontFile; set => style.FontFile = value; }
        public string BigFontFile { get => style.BigFontFile; set => style.BigFontFile = value; }
        public double Width { get => style.Width; set => style.Width = value; }
    }

    public class SelectionSet
    {
        System.Collections.Generic.List<CadEntity> items = new System.Collections.Generic.List<CadEntity>();

        public int Count => items.Count;

        public Entity this[int index] => new Entity(items[index]);

        /// <summary>Lets the user select, with no filter.</summary>
        public void SelectOnScreen() => SelectOnScreen(new short[0], new object[0]);

        /// <summary>Lets the user select, keeping what passes the filter (group codes and values, see Drawing.Matches).</summary>
        public void SelectOnScreen(short[] filterTypes, object[] filterData)
        {
            var filter = new System.Collections.Generic.List<System.Collections.Generic.KeyValuePair<int, object>>();
            for (int i = 0; i < filterTypes.Length; i++)
                filter.Add(new System.Collections.Generic.KeyValuePair<int, object>(filterTypes[i], filterData[i]));
            if (CadScript.Current.GetSelection("Select objects " + string.Join(",", filterData), Drawing.Current, e => Drawing.Matches(e, filter), out var found))
                items.AddRange(found);
        }
    }
}
