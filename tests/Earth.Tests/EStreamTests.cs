/*
 * Writes values into an EStream, some packed by bit with the W methods and some as whole bytes
 * with the Write methods, then reads them back in the same order from the Base64-like DataString
 * text and from a saved file. Both readers must give the same values.
 */
using System.IO;
using Earth.IO;
using Xunit;

namespace Earth.Tests
{
    public class EStreamTests
    {
        [Fact]
        public void BitsBytesTextBase64AndFileRoundTrip()
        {
            var e = new EStream();
            e.WBool(true);
            e.W2B(3);
            e.WInt32(-70000);
            e.WText("C25");
            e.WDouble(2.5);
            e.WriteByte(7);            // rounds the bit position up to a whole byte
            e.WriteInt32(123456);
            e.WriteText("钢筋");
            e.WriteBool(true);

            string path = Path.GetTempFileName();
            e.SaveFile(path);
            foreach (var r in new[] { EStream.StringData(e.DataString()), EStream.OpenFile(path) })
            {
                Assert.True(r.RBool());
                Assert.Equal(3, r.R2B());
                Assert.Equal(-70000, r.RInt32());
                Assert.Equal("C25", r.RText());
                Assert.Equal(2.5, r.RDouble());
                Assert.Equal(7, r.ReadByte());
                Assert.Equal(123456, r.ReadInt32());
                Assert.Equal("钢筋", r.ReadText());
                Assert.True(r.ReadBool());
            }
            File.Delete(path);
            // Empty text gives no stream at all, not an empty one.
            Assert.Null(EStream.StringData(""));
        }

        [Fact]
        public void BitsSpillingIntoTheLastByteAreSaved()
        {
            var e = new EStream();
            // The value needs bits past the first byte, and DataString must keep that last, partly
            // used byte.
            e.WInt32(5);               // 1 + 2 + 8 bits: the value runs into a second byte
            Assert.Equal(5, EStream.StringData(e.DataString()).RInt32());
        }
    }
}
