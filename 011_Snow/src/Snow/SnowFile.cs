/*
 * A binary reader and writer built on SnowMemoryStream, used here for entity files and undo
 * snapshots. Fixed-width values go through BitConverter, strings and arrays are stored as an Int32
 * length or count followed by the data, and WriteText instead ends its text with a zero byte. Data
 * must be read back with the same methods, in the same order, as it was written, because the
 * stream carries no type markers. Length-prefixed readers pass the stored count to CheckCount
 * before allocating. The static factories build a stream from a file path, from Base64 text, or
 * from a string whose characters are shifted into bytes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Collections;
using System.IO;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;


namespace Snow
{
    public class SnowFile:SnowMemoryStream
    {

        public  SnowFile(byte[] bs):base(bs) {
        }
    
    
    
        public SnowFile() {
        }

        /// <summary>
        /// Loads the whole file into memory; the stream then reads from that byte array.
        /// </summary>
        public static SnowFile OpenFile(string path) {
            
            byte[] bs=null;
            bs = System.IO.File.ReadAllBytes(path);
            SnowFile f = new SnowFile(bs);
            return f;
        }

        /// <summary>
        /// Null or empty text yields null rather than an empty stream. Any other text must be valid
        /// Base64, or Convert throws FormatException.
        /// </summary>
        public static SnowFile StringData(string data) {
            if (data == null || data == "") {
                return null;
            }
            byte[]  bs = System.Convert.FromBase64String(data);
            SnowFile f = new SnowFile(bs);
            return f;
        }

        /// <summary>
        /// Each character is shifted down by a fixed offset and truncated to its low byte, so the
        /// byte count equals the string length. Null or empty text yields null.
        /// </summary>
        public static SnowFile NewFile(string dt)
        {
            if (dt == null || dt == "")
            {
                return null;
            }
            byte[] bs = new byte[dt.Length];
            for (int cc = 0; cc < dt.Length;cc++ )
            {
                bs[cc] = (byte)(dt[cc] - 21000);
            }

            SnowFile f = new SnowFile(bs);
            return f;
        }

        /// <summary>
        /// Writes the whole array. Read(buffer, count) likewise always fills the buffer from index
        /// 0.
        /// </summary>
        public void Write(byte[] buffer) {
            Write(buffer, 0, buffer.Length);
        }

        public int Read(byte[] buffer,int count) {
            return Read(buffer, 0, count);
        }

        /// <summary>
        /// Throws EndOfStreamException when a length read from the stream is negative or would need
        /// more bytes than remain after Position. The product is taken in long so that, for
        /// example, 200,000,000 items of 24 bytes (4.8 billion) cannot overflow int and pass the
        /// check.
        /// </summary>
        private void CheckCount(int count, int size)
        {
            if (count < 0 || (long)count * size > (long)GetBuffer().Length - Position)
            {
                throw new EndOfStreamException();
            }
        }
        /// <summary>
        /// The fixed-width writers emit BitConverter bytes in the machine's byte order, so the
        /// reader must run with the same endianness as the writer.
        /// </summary>
        public void WriteInt16(short i) {
            Write(System.BitConverter.GetBytes(i), 0, 2);
        }
        public void WriteUInt16(UInt16 i)
        {
            Write(System.BitConverter.GetBytes(i), 0, 2);
        }
        public void WriteInt32(int i) {
            Write(System.BitConverter.GetBytes(i), 0, 4);;
        }
        public void WriteUInt32(uint i)
        {
            Write(System.BitConverter.GetBytes(i), 0, 4);
        }
        public void WriteInt64(long i) {
            Write(System.BitConverter.GetBytes(i), 0, 8);
        }

        public void WriteDouble(double i)
        {
            Write(System.BitConverter.GetBytes(i), 0, 8);
        }
        public void WriteFloat(float i)
        {
            Write(System.BitConverter.GetBytes(i), 0, 4);
        }

        /// <summary>
        /// Stored as one byte, 1 for true and 0 for false.
        /// </summary>
        public void WriteBool([MarshalAs(UnmanagedType.U1)] bool i)
        {
            WriteByte((byte)((i == true)?1:0));
        }



        /// <summary>
        /// Null and empty both write a zero length, so ReadString gives an empty string for either.
        /// Otherwise the prefix counts UTF-16 bytes: "ab" writes 4 followed by 4 bytes.
        /// </summary>
        public void WriteString(string s) {
            byte[] bs = null;
            if (string.IsNullOrEmpty(s)) {
                WriteInt32(0);
                return;
            }
            bs = System.Text.Encoding.Unicode.GetBytes(s);
            WriteInt32(bs.Length);
            Write(bs, 0, bs.Length);
        }
        /// <summary>
        /// Uses Encoding.Default with no length prefix and a trailing zero byte, which ReadText
        /// steps over. The bytes therefore depend on the runtime's default encoding.
        /// </summary>
        public void WriteText(string s) {
            byte[] bs = null;
            if (s != null && s.Length > 0)
            {
                bs = System.Text.Encoding.Default.GetBytes(s);
                Write(bs, 0, bs.Length);
            }

            WriteByte(0);
        }

        /// <summary>
        /// The high and low halves of each byte are swapped before writing, so 0x4A becomes 0xA4,
        /// and ReadText2 applies the same swap to restore it. The Int32 prefix is the byte count,
        /// not the character count.
        /// </summary>
        public void WriteText2(string s)
        {
            byte[] bs = null;
            if (string.IsNullOrEmpty(s))
            {
                WriteInt32(0);
                return;
            }
            bs = System.Text.Encoding.Default.GetBytes(s);

            for (int cc = 0; cc < bs.Length; cc ++)
            {
                byte v = bs[cc];
                bs[cc] =(byte)((v>>4) | (v<<4));
            }


            WriteInt32(bs.Length);
            Write(bs, 0, bs.Length);
        }
        public string ReadText2()
        {
            int ll;
            int count;
            byte[] bs = null;
            count = ReadInt32();
            
            if (count == 0)
            {
                return "";
            }
            else
            {
                // The stored length is checked before allocating, so a corrupt count cannot ask
                // for more bytes than the buffer holds.
                CheckCount(count, 1);
                bs = new byte[count];
                for (ll = 0; ll < count; ll ++)
                {
                    byte v = (byte)ReadByte();
                    bs[ll] = (byte)((v<<4) | (v >> 4));
                }
                return System.Text.Encoding.Default.GetString(bs, 0, count);
            }
            
        }
        /// <summary>
        /// Points and vectors are written as consecutive doubles: 24 bytes for the 3d types and 16
        /// for the 2d ones. These are the sizes the array readers pass to CheckCount.
        /// </summary>
        public void WritePoint3d(Point3d pt) {
            WriteDouble(pt.X);
            WriteDouble(pt.Y);
            WriteDouble(pt.Z);
        }
        public void WriteVector3d(Vector3d pt)
        {
            WriteDouble(pt.X);
            WriteDouble(pt.Y);
            WriteDouble(pt.Z);
        }
        public void WriteVector2d(Vector2d pt)
        {
            WriteDouble(pt.X);
            WriteDouble(pt.Y);

        }
        public void WritePoint2d(Point2d pt) {
            WriteDouble(pt.X);
            WriteDouble(pt.Y);
        }
        /// <summary>
        /// Stored as the 32-bit ARGB value, so ReadColor returns a plain ARGB color even if a named
        /// color was written.
        /// </summary>
        public void WriteColor(Color c) {
            WriteInt32(c.ToArgb());
        }
        /// <summary>
        /// Every array writer here writes a count of 0 for both null and empty input. The matching
        /// readers return null for a count of 0, so an empty list comes back as null.
        /// </summary>
        public void WriteInt32Array(IList<int> vs)

       {
           if (vs == null || vs.Count == 0)
           {
               WriteInt32(0);
           }
           else
           {
               WriteInt32(vs.Count);
               for (int cc = 0; cc < vs.Count; cc++) WriteInt32(vs[cc]);
           }
       }

       public void WritePoint2dArray(IList<Point2d> vs)
       {
           if (vs == null || vs.Count == 0)
           {
               WriteInt32(0);
           }
           else
           {
               WriteInt32(vs.Count);
               for (int cc = 0; cc < vs.Count; cc++)
               {
                   Point2d p = vs[cc];

                   WritePoint2d(p);
               }
           }
       }
       public void WritePoint3dArray(IList<Point3d> vs)
       {
           if (vs == null || vs.Count == 0)
           {
               WriteInt32(0);
           }
           else
           {
               WriteInt32(vs.Count);
               for (int cc = 0; cc < vs.Count; cc++)
               {
                   Point3d p = vs[cc];
                   WritePoint3d(p);

               }


           }
       }
       public void WriteVector2dArray(IList<Vector2d> vs)
       {
           if (vs == null || vs.Count == 0)
           {
               WriteInt32(0);
           }
           else
           {
               WriteInt32(vs.Count);
               for (int cc = 0; cc < vs.Count; cc++)
               {
                   Vector2d p = vs[cc];

                   WriteVector2d(p);
               }
           }
       }
       public void WriteVector3dArray(IList<Vector3d> vs)
       {
           if (vs == null || vs.Count == 0)
           {
               WriteInt32(0);
           }
           else
           {
               WriteInt32(vs.Count);
               for (int cc = 0; cc < vs.Count; cc++)
               {
                   Vector3d p = vs[cc];
                   WriteVector3d(p);

               }


           }
       }
       public void WriteByteArray(byte[] bs)
       {
           if (bs == null || bs.Length == 0)
           {
               WriteInt32(0);
           }
           else
           {

               WriteInt32(bs.Length);
               Write(bs);

           }
       }
       /// <summary>
       /// Returns null, not an empty array, when the stored length is 0.
       /// </summary>
       public byte[] ReadByteArray()
       {
           
           int ll;

           ll = ReadInt32();

           if (ll == 0)
           {
               return null;
           }
           else
           {
               CheckCount(ll, 1);
               byte[] bs = new byte[ll];
               Read(bs, 0, ll);
               return bs;

           }
       }
        public short ReadInt16() {
            byte[] bs= null;
            bs = new byte[2];
            Read(bs, 0, 2);
            short  v = System.BitConverter.ToInt16(bs, 0);
            return v;
        }
        public UInt16 ReadUInt16()
        {
            byte[] bs = null;
            bs = new byte[2];
            Read(bs, 0, 2);
            ushort v = System.BitConverter.ToUInt16(bs, 0);
            return v;
        }
        public Int32 ReadInt32() {
            byte[] bs = null;
            bs = new byte[4];
            Read(bs, 0, 4);
            int v= System.BitConverter.ToInt32(bs, 0);
            return v;
        }
        public uint ReadUInt32()
        {
            byte[] bs = null;
            bs = new byte[4];
            Read(bs, 0, 4);
            uint v = System.BitConverter.ToUInt32(bs, 0);
            return v;
        }
        public long ReadInt64()
        {
            byte[] bs = null;
            bs = new byte[8];
            Read(bs, 0, 8);
            long v = System.BitConverter.ToInt64(bs, 0);
            return v;
        }
        public double ReadDouble()
        {
            byte[] bs = null;
            bs = new byte[8];
            Read(bs, 0, 8);
            double v = System.BitConverter.ToDouble(bs, 0);
            return v;
        }
        public float ReadFloat()
        {
            byte[] bs = null;
            bs = new byte[4];
            Read(bs, 0, 4);
            float v = System.BitConverter.ToSingle(bs, 0);
            return v;
        }
        /// <summary>
        /// Only a byte of exactly 1 reads as true; any other value reads as false.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public bool ReadBool() {
            int b;

            if (ReadByte() == 1)
            {
                b = 1;
            }
            else
            {
                b = 0;
            }

            return (b != 0);
        }
        /// <summary>
        /// A zero length gives an empty string. Otherwise the length is checked and that many bytes
        /// are decoded as UTF-16.
        /// </summary>
        public string ReadString() {
            int ll;
            byte[]  bs=null;
            ll= ReadInt32();
            if (ll == 0) {
                return "";
            } else {
                CheckCount(ll, 1);
                bs = new byte[ll];
                Read(bs, 0, ll);
                return System.Text.Encoding.Unicode.GetString(bs, 0, ll);
            }

        }
        /// <summary>
        /// The byte count comes from Find0 and is read directly. After the text, Position moves one
        /// byte further to skip the zero terminator that WriteText writes.
        /// </summary>
        public  string ReadText() {

            int ll, tp, count;

            byte[] bs = null;

             

            count = Find0();

            if (count == 0)
            {
                // Only the terminator is present, so the reader just steps over it.
                tp = Position;
                tp += 1;
                Position = tp;
                return "";
            }
            else
            {


                bs = new byte[count];

                Read(bs, 0, count);

                ll = Position; tp = ll; ll += 1; Position = ll;



                return System.Text.Encoding.Default.GetString(bs, 0, count);

            }
        }
        /// <summary>
        /// C# evaluates constructor arguments left to right, so the three ReadDouble calls return
        /// X, Y and Z in the order WritePoint3d stored them.
        /// </summary>
        public Point3d ReadPoint3d() {
            Point3d pt3;
            Point3d pframe1 =  new Point3d(ReadDouble(), ReadDouble(), ReadDouble());
            pt3 = pframe1;
            return pt3;
        }
        public Vector3d ReadVector3d()
        {

            Vector3d pt3;
            Vector3d pframe1 = new Vector3d(ReadDouble(), ReadDouble(), ReadDouble());
            pt3 = pframe1;
            return pt3;
        }
        public Vector2d ReadVector2d()
        {

            Vector2d pt3;
            Vector2d pframe1 = new Vector2d(ReadDouble(), ReadDouble());
            pt3 = pframe1;
            return pt3;
        }
        public Point2d ReadPoint2d() {
            Point2d pt;
            Point2d pframe =  new Point2d(ReadDouble(), ReadDouble());
            pt = pframe;
            return pt;
        }
        public Color ReadColor() {
            Color c;
            c = System.Drawing.Color.FromArgb(ReadInt32());
            return c;
        }

        /// <summary>
        /// A count of 0 returns null. CheckCount uses 4 bytes per item, the width that each
        /// ReadInt32 consumes.
        /// </summary>
        public int[] ReadInt32Array()
        {
            int cc,  n;
            int[] vs = null;


            n = ReadInt32();

            if (n == 0)
            {
                return null;
            }
            else
            {
                
                CheckCount(n, 4);
                vs =new int[n];
                for (cc = 0; cc < n;cc ++ )
                    vs[cc]= ReadInt32();

                
            }
            
            

            return vs;
        }
        public Point2d[] ReadPoint2dArray()
       {
           int cc, n;
           Point2d[] vs=null;


           n = ReadInt32();

           if (n == 0)
           {
               return null;
           }
           else
           {

               // Each Point2d takes 16 bytes: two doubles.
               CheckCount(n, 16);
               vs =new Point2d[n];
               for (cc = 0; cc < n;cc ++ ) 
               {
                   Point2d p = ReadPoint2d();
                   vs[cc]= p;
               }


           }



           return vs;
       }
        public Point3d[] ReadPoint3dArray()
       {
           int cc, n;
           Point3d[] vs=null;


           n = ReadInt32();

           if (n == 0)
           {
               return null;
           }
           else
           {

               // Each Point3d takes 24 bytes: three doubles.
               CheckCount(n, 24);
               vs = new Point3d[n];
              for (cc = 0; cc < n;cc ++ ) 
              {
                  Point3d p = ReadPoint3d();
                  vs[cc]= p;
              }



           }



           return vs;
       }
        public Vector2d[] ReadVector2dArray()
       {
           int cc, n;
           Vector2d[] vs=null;


           n = ReadInt32();

           if (n == 0)
           {
               return null;
           }
           else
           {

               CheckCount(n, 16);
               vs = new Vector2d[n];
               for (cc = 0; cc < n;cc ++ ) 
               {
                   Vector2d p = ReadVector2d();
                   vs[cc]= p;
               }


           }



           return vs;
       }
        public Vector3d[] ReadVector3dArray()
       {
           int cc, n;
           Vector3d[] vs=null;

           n = ReadInt32();

           if (n == 0)
           {
               return null;
           }
           else
           {

               CheckCount(n, 24);
               vs = new Vector3d[n];
               for (cc = 0; cc < n; cc++)
               {
                   Vector3d p = ReadVector3d();
                   vs[cc] = p;
               }



           }

           return vs;
       }
        /// <summary>
        /// An empty polygon writes a count of 0, which ReadPolygon turns into null.
        /// </summary>
        public void WritePolygon(Polygon ps) {
            WriteInt32(ps.Count);
            for (int cc = 0; cc < ps.Count; cc++) {
                Point2d p = ps[cc];
                WritePoint2d(p);
            }

        }
        public void WritePolygonList(PolygonList ps) {
            WriteInt32(ps.Count);
            for (int cc = 0; cc < ps.Count; cc++) {
                WritePolygon(ps[cc]);
            }
        }

        public Polygon ReadPolygon() {
            int cc,n;
            Point2d[] ps=null;
            n = ReadInt32();
            if (n == 0)
            {
                return null;
            }
            else
            {

                CheckCount(n, 16);
                ps = new Point2d[n];
                for (cc = 0; cc < n;cc ++ ) 
                {
                    Point2d p = ReadPoint2d();
                    ps[cc]= p;
                }

                return new Polygon(ps);
            }

            
        }
        /// <summary>
        /// CheckCount uses 4 bytes per polygon because each polygon holds at least its own Int32
        /// count. Polygons that read back as null (those written with zero points) are dropped, so
        /// the list can be shorter than the stored count.
        /// </summary>
        public PolygonList ReadPolygonList() {
            int cc,n;
            Polygon p;
            PolygonList ps=null;
            p=null;
            n = ReadInt32();
            if (n == 0)
            {
                return null;
            }
            else
            {

                CheckCount(n, 4);
                ps = new PolygonList();

                for (cc = 0; cc < n; cc++)
                {
                    p = ReadPolygon();
                    if (p != null)
                    {
                        ps.Add(p);
                    }

                }
                return ps;
            }
           
        }
        /// <summary>
        /// A PolyPoint is three doubles in the order X, Y, C, 24 bytes in all.
        /// </summary>
        public void WritePolyPoint(PolyPoint pt) {
            WriteDouble(pt.X);
            WriteDouble(pt.Y);
            WriteDouble(pt.C);
        }
        public PolyPoint ReadPolyPoint() {
            
            PolyPoint vtex3;
            PolyPoint vtex2;
            vtex2 = new PolyPoint();
            vtex2.X= ReadDouble(); ;
            vtex2.Y = ReadDouble();
            vtex2.C = ReadDouble();
            vtex3 = vtex2;
            return vtex3;
        }
    }//end of class




    /// <summary>
    /// The host's command dispatcher: a name and any number of arguments (args is null when the
    /// caller passes a single null).
    /// </summary>
    public delegate object SnowCommand(string name, params object[] args);

    /// <summary>
    /// Class-level marker carrying a control name, an image resource name and the IsOutBook flag.
    /// The static Command and CreatorEntity fields are shared hooks that stay null until the host
    /// assigns them.
    /// </summary>
    [AttributeUsageAttribute(AttributeTargets.Class)]
    public class SnowAttribute : Attribute
    {
        public string ControlName;
        public string ImageName; //资源图片名字
        public bool IsOutBook =false;

        /// <summary>
        /// ControlName starts empty while ImageName is left null.
        /// </summary>
        public SnowAttribute() {
            ControlName = "";
            IsOutBook = false;
        }

        public static SnowCommand Command = null;
        public static  Func<string, object[], Entity> CreatorEntity = null;

    }

}//end of namespace
