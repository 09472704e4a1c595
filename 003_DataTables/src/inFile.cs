/*
 * Extension methods write and read integers, floats, points, strings and images on a FileStream in
 * a fixed binary layout. Integers and floats take 4 bytes each, and a point is two floats. Strings
 * and images are a 4-byte length followed by that many bytes. No type tags are stored, so values
 * must be read back in exactly the order they were written. Both length-prefixed reads go through
 * ReadLength, which checks the length before any buffer is allocated.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;
using System.Windows.Forms;

namespace DataTables
{
    public static class inFile
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void WriteInt32(this FileStream f, int v)
        {
            // BitConverter uses the machine's byte order, so a file is read back correctly only
            // where that order matches.
            byte[] bb = BitConverter.GetBytes(v);
            f.Write(bb, 0, 4);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static int ReadInt32(this FileStream f)
        {
            byte[] bb = new byte[4];
            f.Read(bb, 0, 4);
            int v = BitConverter.ToInt32(bb, 0);
            return v;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void WriteFloat(this FileStream f, float v)
        {
            byte[] bb = BitConverter.GetBytes(v);
            f.Write(bb, 0, 4);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static float ReadFloat(this FileStream f)
        {
            byte[] bb = new byte[4];
            f.Read(bb, 0, 4); 
            float v= BitConverter.ToSingle(bb, 0);
            return v;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void WritePointF(this FileStream f, PointF p)
        {
            // X is written before Y, and ReadPointF reads them back in the same order.
            f.WriteFloat(p.X);
            f.WriteFloat(p.Y);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static PointF ReadPointF(this FileStream f)
        {
            PointF p = new PointF();
            p.X = f.ReadFloat();
            p.Y = f.ReadFloat();
            return p;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void WriteString(this FileStream f, String s)
        {
            byte[] bb;
            // Null and empty strings both write a length of 0, and ReadString turns 0 into "", so
            // a null string comes back as "". Text is UTF-16, so "ab" is written as a prefix of 4
            // followed by 4 bytes.
            if (String.IsNullOrEmpty(s))
                bb = new byte[] { };
            else
                bb = Encoding.Unicode.GetBytes(s);
            f.WriteInt32(bb.Length);
            f.Write(bb, 0, bb.Length);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static int ReadLength(FileStream f)
        {
            int n = f.ReadInt32();
            // On a seekable stream the length may not exceed the bytes that remain. For example,
            // with Length 100 and Position 10, a length of 95 is larger than the 90 bytes left and
            // throws.
            if (n < 0 || (f.CanSeek && n > f.Length - f.Position))
                throw new InvalidDataException("Invalid length in file.");
            return n;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static String ReadString(this FileStream f)
        {
            int n = ReadLength(f);
            byte[] bb;
            String s;
            if (n != 0)
            {
                bb = new byte[n];
                f.Read(bb, 0, n);
                s = Encoding.Unicode.GetString(bb, 0, n);
            }
            else
                s = "";
            return s;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void WriteImage(this FileStream f, Image img)
        {
            byte[] bb;
            bb = ImageBytes(img);
            // A null image is stored as a length of 0, and ReadImage turns that back into null.
            if (bb != null)
            {
                f.WriteInt32(bb.Length);
                f.Write(bb, 0, bb.Length);
            }
            else
                f.WriteInt32(0);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Image ReadImage(this FileStream f)
        {
            int n = ReadLength(f);
            byte[] bb;
            Image img;
            if (n != 0)
            {
                bb = new byte[n];
                f.Read(bb, 0, n);
                img = BytesImage(bb);
            }
            else
                img = null;
            return img;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static byte[] ImageBytes(object e)
        {
            byte[] bs = null;
            MemoryStream eg = null;
            if (e == null)
                return bs;
            try
            {
                // The image is copied into a new Bitmap and saved as BMP, so every image is stored
                // as BMP whatever its source format.
                Bitmap bh = new Bitmap((Image)e);
                eg = new MemoryStream();
                bh.Save(eg, ImageFormat.Bmp);
                eg.Position = 0;
                bs = new byte[eg.Length];
                eg.Read(bs, 0, Convert.ToInt32(bs.Length));
            }
            finally
            {
                if (eg != null)
                    eg.Dispose();
            }
            return bs;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static Image BytesImage(object e)
        {
            Image img = null;
            MemoryStream eg = null;
            eg = new MemoryStream((byte[])e);
            try
            {
                eg.Write((byte[])e, 0, ((Array)e).Length);
                eg.Position = 0;
                img = Image.FromStream(eg, true);
            }
            finally
            {
                // The stream is disposed only when decoding fails, because a GDI+ image built with
                // Image.FromStream needs its stream to stay open for as long as the image is used.
                if (eg != null && img == null)
                    eg.Dispose();
            }
            return img;
        }
    }
}
