// Stand-in of the Java-style com.google.zxing API that 003_DataTables calls (Print_Base, Print_Card1,
// Print_Card3), handing the work to the ZXing.Net package: MultiFormatWriter.encode gives a
// ByteMatrix whose get_Renamed(x, y) is 0 for a dark module and -1 for a light one.
namespace com.google.zxing
{
    using com.google.zxing.common;

    public enum BarcodeFormat { QR_CODE, CODE_39 }

    public class MultiFormatWriter
    {
        public ByteMatrix encode(string contents, BarcodeFormat format, int width, int height)
        {
            var writer = new ZXing.MultiFormatWriter();
            var hints = new System.Collections.Generic.Dictionary<ZXing.EncodeHintType, object> { { ZXing.EncodeHintType.CHARACTER_SET, "UTF-8" } };
            var bits = writer.encode(contents, format == BarcodeFormat.QR_CODE ? ZXing.BarcodeFormat.QR_CODE : ZXing.BarcodeFormat.CODE_39, width, height, hints);
            return new ByteMatrix(bits);
        }
    }
}

namespace com.google.zxing.common
{
    public class ByteMatrix
    {
        readonly ZXing.Common.BitMatrix bits;
        public ByteMatrix(ZXing.Common.BitMatrix bits) { this.bits = bits; }
        public int Width => bits.Width;
        public int Height => bits.Height;
        public int get_Renamed(int x, int y) => bits[x, y] ? 0 : -1;
    }
}

namespace com.google.zxing.qrcode { }
