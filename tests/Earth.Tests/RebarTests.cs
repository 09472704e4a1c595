/*
 * Checks the rebar notation types: strings convert to them, they format back to the same text, and
 * each writes itself into an EStream and reads back equal. Beam annotation parsers take a
 * recognised part off the front of a string and leave the rest.
 */
using Earth.Beam;
using Earth.IO;
using Earth.Steel;
using Xunit;

namespace Earth.Tests
{
    public class RebarTests
    {
        [Fact]
        public void NotationParsesFormatsAndRoundTripsThroughAStream()
        {
            // Implicit conversion from the notation: count 2, grade C, diameter 25.
            SLJBZJ s = "2C25";
            Assert.Equal("2C25", s.ToString());
            Assert.Equal(25, (int)s.ZJ);
            JBZJ2 two = "B20x10";
            Assert.Equal("B20x10", two.ToString());
            LENGTH len = "12×8";
            Assert.Equal(12, len[0]);
            Assert.Equal(8, len[1]);
            // ToABC turns a CAD code into its grade letter.
            Assert.Equal("C", ((JB)JB.ToABC("%%132")).ToString());
            // Diameters may be fractional, and a whole one formats with no decimal.
            ZJ half = (ZJ)12.5f;
            Assert.Equal("12.5", half.ToString());
            Assert.Equal(half, (ZJ)half.ToString());

            var e = new EStream();
            s.Write(e);
            two.Write(e);
            len.Write(e);
            half.Write(e);
            // Values must be read back in the order they were written.
            var r = new EStream(e.ToArray());
            Assert.Equal(s, SLJBZJ.Read(r));
            Assert.Equal(two, JBZJ2.Read(r));
            Assert.Equal(len, LENGTH.Read(r));
            Assert.Equal(half, ZJ.Read(r));
        }

        [Fact]
        public void BeamAnnotationsParseWhereTheirPatternsAreKnown()
        {
            string b = "2(1)C25 other";
            // The (1) part is dropped from the text and sets isB, and the rest is left in b.
            var bars = SLJBZJB.Extract(ref b, true).Value;
            Assert.Equal(new object[] { "2C25", true, " other" }, new object[] { bars.ToString(), bars.isB, b });
            // the hidden patterns are their ids and match no annotation
            string t = "C12@200(2)";
            Assert.Null(GuJin.Extract(ref t, true));
            Assert.Null(BeamJin.Extract(ref t, true));
            Assert.Equal("C12@200(2)", t);
        }
    }
}
