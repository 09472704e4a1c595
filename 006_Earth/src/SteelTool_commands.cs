/*
 * Supplies a fixed list of hook preset strings for property editing, and a JOIN record with a type
 * code, a length and a position. SteelHookConverter hands its presets to a
 * StandardValuesCollection. JOIN serializes its fields as byte, UInt16 and UInt32, draws a symbol
 * chosen by the type code, and reports a label and length to a BookOutput.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using Snow;
using Earth.Book;
using Earth.Steel;

namespace Earth
{
    class SteelHookConverter : System.ComponentModel.StringConverter
    {
        /// <summary>
        /// Presets in the angle__length form that SteelHook.GetText writes.
        /// </summary>
        static readonly string[] WGS = new string[] { "90__50", "90__75", "135__135", "180__75", "90__~50" };

        //override stringconverter function
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
        {
            // Enables the preset list; GetStandardValuesExclusive is not overridden, so
            // TypeConverter's default still lets other text be typed.
            return true;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            return new TypeConverter.StandardValuesCollection(WGS);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public SteelHookConverter()
        {
        }
    }

    public struct JOIN
    {
        public byte mType;
        public ushort mLen;
        public uint Position;
        /// <summary>
        /// Static defaults shared by all JOIN values: J_Type is 68, and J_Len is a replaceable
        /// delegate that returns 0 unless reassigned.
        /// </summary>
        public static byte J_Type = 68;
        public static Func<Entity, ushort> J_Len = en => 0;

        [MethodImpl(MethodImplOptions.NoInlining)]
        public JOIN(byte ty, ushort len)
        {
            mType = ty;
            mLen = len;
            // A struct constructor must assign every field, so Position is set to 0.
            Position = 0;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public JOIN(byte ty, ushort len, uint position)
        {
            mType = ty;
            mLen = len;
            Position = position;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Draw(Geometry g, Point2d pt)
        {
            // Plain circle of radius 20 at pt, whatever the type.
            g.DrawCircle(pt.To3d(), 20);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Write(SnowFile f)
        {
            // Seven bytes in all: type, length, position; Read reads them in the same order.
            f.WriteByte(mType);
            f.WriteUInt16(mLen);
            f.WriteUInt32(Position);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static JOIN Read(SnowFile f)
        {
            JOIN js;
            js.mType = (byte)f.ReadByte();
            js.mLen = f.ReadUInt16();
            js.Position = f.ReadUInt32();
            return js;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Draw(Geometry g, Point2d pt, Vector2d n, int lineW)
        {
            // Codes 68, 104, 72 and 84 pick a symbol, with 72 drawn like 104; any other code draws
            // the error circle.
            switch (mType)
            {
                case 68:
                    DrawDaJe(g, pt, n, lineW);
                    break;
                case 104:
                    DrawHan1(g, pt, n, lineW);
                    break;
                case 72:
                    DrawHan2(g, pt, n, lineW);
                    break;
                case 84:
                    DrawTao(g, pt, n, lineW);
                    break;
                default:
                    DrawErr(g, pt, n, lineW);
                    break;
            }
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        void DrawErr(Geometry g, Point2d pt, Vector2d n, int lineW)
        {
            g.DrawCircle(pt.To3d(), 20);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        void DrawDaJe(Geometry g, Point2d pt, Vector2d n, int lineW)
        {
            // A zero length leaves no line to draw, so the error circle is shown instead.
            if (mLen == 0)
            {
                DrawErr(g, pt, n, lineW);
                return;
            }
            // Line of length mLen centred on pt along n, e.g. mLen 100 puts the ends 50 units of n
            // either side; integer division makes an odd mLen one unit shorter.
            int l = mLen / 2;
            Point2d pt1 = pt - n * l;
            Point2d pt2 = pt + n * l;
            g.DrawLine(pt1, pt2, lineW * 2, lineW * 2);
            // n is turned 90 degrees and scaled to 2 * lineW, so each of the three cross ticks, at
            // both ends and the centre, spans 4 * lineW.
            n = n.Rotate90() * (lineW * 2);
            g.DrawLine(pt1 - n, pt1 + n, 10, 10);
            g.DrawLine(pt - n, pt + n, 10, 10);
            g.DrawLine(pt2 - n, pt2 + n, 10, 10);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        void DrawTao(Geometry g, Point2d pt, Vector2d n, int lineW)
        {
            // Short bar of 4 * lineW along n, independent of mLen.
            int l = lineW * 2;
            Point2d pt1 = pt - n * l;
            Point2d pt2 = pt + n * l;
            g.DrawLine(pt1, pt2, lineW * 3, lineW * 3);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        void DrawHan1(Geometry g, Point2d pt, Vector2d n, int lineW)
        {
            if (mLen == 0)
            {
                DrawErr(g, pt, n, lineW);
                return;
            }
            int l = mLen / 2;
            Point2d pt1 = pt - n * l;
            Point2d pt2 = pt + n * l;

            // The ends are pushed half a line width to opposite sides across n, so the line runs
            // slightly skewed through pt.
            float min = lineW * 0.5f;
            n = n.Rotate90();

            Point2d pt0_ext = pt1 - n * min;
            Point2d pt1_ext = pt2 + n * min;
            g.DrawLine(pt0_ext, pt1_ext, lineW * 2, lineW * 2);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        void DrawHan2(Geometry g, Point2d pt, Vector2d n, int lineW)
        {
            // Draws the same symbol as type 104.
            DrawHan1(g, pt, n, lineW);
            return;
        }

        public void GetBook(BookOutput bok)
        {
            // Types 68 and 104 with no length record an empty entry.
            if (mType == 68 || mType == 104)
            {
                if (mLen == 0)
                {
                    bok.AddJentou("", 0);
                    return;
                }
            }
            // Only type 68 passes its length; the others record 0.
            switch (mType)
            {
                case 68: bok.AddJentou("搭接", mLen); break;
                case 72: bok.AddJentou("Han2", 0); break;
                case 104: bok.AddJentou("焊接", 0); break;
                case 84: bok.AddJentou("套筒", 0); break;
                default: bok.AddJentou("", 0); break;
            }
        }
        
    }
}
