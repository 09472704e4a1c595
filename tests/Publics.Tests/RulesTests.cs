/*
 * Checks the Methods helpers that need no CAD: rounding to rebar steps, stirrup counts, text
 * parsing, range error codes and gzip text, plus the licence and update queries. xUnit builds a
 * new instance of the class for each fact, so each test gets its own Methods. The assembly
 * attribute in this file turns off parallel runs for the whole test assembly. That lets the other
 * classes share static settings, the current drawing and script, and Windows Forms windows one
 * test at a time.
 */
using System.Collections.Generic;
using System.Linq;
using Publics;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Publics.Tests
{
    // Methods' rebar rules and text helpers: no CAD, behind the licence module's answers.
    public class RulesTests
    {
        /// <summary>
        /// A new RulesTests is built for each fact, so met is never shared between tests.
        /// </summary>
        readonly Methods met = new Methods();

        [Fact]
        public void LicenceModuleAnswersUnregistered()
        {
            // getInof runs first, so the queries below read whatever it loaded; with no licence
            // the state, the machine code and the status code all come back zero or empty.
            met.getInof();
            Assert.Equal(0, met.GetRegState());
            Assert.Equal("", met.GetMachineCode());
            Assert.Equal(0, met.ComputeStatusCode());
            // The licence service's URL setting points at this machine, where nothing answers.
            Assert.ThrowsAny<System.Net.WebException>(() => EssInfo.ser.jmsxf("0123456789abcdef"));
        }

        [Fact]
        public void UpdateCheckNamesANewerVersion()
        {
            string now = met.GetProductVersion();
            string later = string.Join(".", now.Split('.').Select(p => "98"));
            // The running version yields an empty string, meaning no update; the newer version is
            // returned as its text.
            Assert.Equal("", met.jianchagengxin(now));
            Assert.Equal(later, met.jianchagengxin(later));
        }

        [Fact]
        public void CeilingPushesExactMultiplesUpAStep()
        {
            // 250 is already a multiple of 10, so it moves up a whole step to 260, while 243
            // rounds up to 250.
            Assert.Equal(260, met.ceiling(250, 10));
            Assert.Equal(250, met.ceiling(243, 10));
            Assert.Equal(1600, met.CeilModulus(1598, new List<int> { 0, 50, 100 }));
            Assert.Equal(8, met.CeilModulus(7.2, new List<int> { 0, 50 }));
        }

        [Fact]
        public void StirrupCountOverUniformAndDenseZones()
        {
            // 3000 at spacing 200 with no dense zones gives 3000 / 200 = 15 spaces, hence 16
            // stirrups.
            Assert.Equal(16, met.LinagGuJin(3000, 0, 0, 200, 200, 0));
            // Dense ends of 600 at 100: 7 stirrups each; their cover (601, a step up) leaves 8 at 200.
            Assert.Equal(7 + 8 + 7, met.LinagGuJin(3000, 600, 600, 100, 200, 0));
        }

        [Fact]
        public void TextToNumbersAndPieces()
        {
            // TextToNum takes the number after the grade letter, 12 from C12@200; empty text gives
            // 0.
            Assert.Equal(12f, met.TextToNum("C12@200"));
            Assert.Equal(0f, met.TextToNum(""));
            // IsNumeric returns 2 for a plain decimal, and 0 for text with a letter, with two
            // points, or with only a sign and a point.
            Assert.Equal(2, met.IsNumeric("1.2"));
            Assert.Equal(0, met.IsNumeric("1a"));
            Assert.Equal(0, met.IsNumeric("1.2.3"));
            Assert.Equal(0, met.IsNumeric("-."));
            // The text is split on any of the listed separator characters and the indexed piece is
            // returned; an index past the last piece gives an empty string.
            Assert.Equal("b", met.TextSplit("a;b", ",;", 1));
            Assert.Equal("", met.TextSplit("a", ",", 1));
            Assert.Equal("a12_x", met.ExtractSecondMatch("a12_x"));
            // The number after a code such as "KZ1-2 ".
            Assert.Equal(1.5f, met.ParseFloatValue("KZ1-2 1.5"));
            // The expected 120 is the number after the comma in "1,120T=2".
            Assert.Equal(120, met.ParseIntValue("1,120T=2"));
            // A beam section after the name: width, then height.
            int kuan = 0, gao = 0;
            met.liangjiemian("KL1 300-600 C8", ref kuan, ref gao);
            Assert.Equal(new[] { 300, 600 }, new[] { kuan, gao });
        }

        [Fact]
        public void HookDeductionsReadOneOrBothEnds()
        {
            // With "0" as the second argument, the single value 12 is used for both ends; a
            // non-integer value throws FormatException instead.
            Assert.Equal(new[] { 12, 12 }, met.BothEndsDeduction_Hook("12", "0"));
            Assert.Throws<System.FormatException>(() => met.BothEndsDeduction_Hook("1.5", "0"));
        }

        [Fact]
        public void ErrorCodesFollowTheSetLimits()
        {
            // The leading digit is one more than the number of limits set; a 2 in the hundreds
            // place marks the first limit and a 2 in the units place marks the second.
            Assert.Equal(30202, met.GetRangeErrorCode("", "", 1, 1));
            Assert.Equal(20200, met.GetRangeErrorCode("", "", 1, 0));
            Assert.Equal(20002, met.GetRangeErrorCode("", "", 0, 2));
            Assert.Equal(10000, met.GetRangeErrorCode("", "", 0, 0));
        }

        [Fact]
        public void GzipTextRoundTrip()
        {
            // Chinese characters survive the round trip, and empty input comes back as an empty
            // string rather than compressed bytes.
            string zipped = met.GZipCompressString("3C12@200 钢筋");
            Assert.Equal("3C12@200 钢筋", met.GZipDecompressString(zipped));
            Assert.Equal("", met.GZipCompressString(""));
        }
    }
}
