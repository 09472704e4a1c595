// Stand-in of AutoCAD's Autodesk.AutoCAD.Colors: an index (ACI) or RGB colour.
namespace Autodesk.AutoCAD.Colors
{
    public enum ColorMethod { ByLayer = 192, ByBlock = 193, ByColor = 194, ByAci = 195, None = 200 }

    public struct EntityColor
    {
        public short ColorIndex;
        public EntityColor(short index) { ColorIndex = index; }
    }

    public class Color
    {
        public ColorMethod ColorMethod { get; private set; }
        public short ColorIndex { get; private set; }
        public byte Red { get; private set; }
        public byte Green { get; private set; }
        public byte Blue { get; private set; }
        public static Color FromColorIndex(ColorMethod m, short index) => new Color { ColorMethod = index == 256 ? ColorMethod.ByLayer : index == 0 ? ColorMethod.ByBlock : m, ColorIndex = index };
        public static Color FromRgb(byte r, byte g, byte b) => new Color { ColorMethod = ColorMethod.ByColor, Red = r, Green = g, Blue = b, ColorIndex = Nearest(r, g, b) };
        static short Nearest(byte r, byte g, byte b) => r > 200 && g < 60 && b < 60 ? (short)1 : r > 200 && g > 200 && b < 60 ? (short)2 : g > 200 && r < 60 && b < 60 ? (short)3 : (short)7;
        public override string ToString() => ColorMethod == ColorMethod.ByColor ? $"{Red},{Green},{Blue}" : ColorIndex.ToString();
    }
}
