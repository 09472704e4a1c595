/*
 * Checks Exp.Eval, which evaluates an expression text with optional name and value pairs and
 * reports failure through its ref error string, and PropertyValue, which keeps typed named
 * settings, saves them to a file with a version number and reads them back. The settings tests
 * also read a file written by hand in the stored text form, in UTF-16.
 */
using System.IO;
using Xunit;

namespace Earth.Tests
{
    public class ExpSettingsTests
    {
        [Fact]
        public void EvalHandlesOrderVariablesFunctionsAndBranches()
        {
            string err = "";
            // Operators of equal rank go left to right: 1 - 2 + 3 is 2, not -4.
            Assert.Equal(2, Exp.Eval("1-2+3", ref err, false));
            Assert.Equal(5, Exp.Eval("10-2-3", ref err, false));
            // The minus after * is the sign of 2: 1 + (6 * -2) = -11.
            Assert.Equal(-11, Exp.Eval("1+6*-2", ref err, false));
            Assert.Equal(3.14159265358, Exp.Eval("3.14159265358", ref err, false), 10);
            // Larger than an int, so the number is not read as a 32-bit integer.
            Assert.Equal(12345678901, Exp.Eval("12345678901", ref err, false));
            // The arguments after false are name, value pairs: 4 * 2 + Max(1, 5) = 13.
            Assert.Equal(13, Exp.Eval("a*2+Max(1, b)", ref err, false, "a", 4, "b", 5.0));
            // A true comparison gives 1; it is done after the sum, 5 > 4.
            Assert.Equal(1, Exp.Eval("2+3>4", ref err, false));
            Assert.Equal(10, Exp.Eval("a>1?10:20", ref err, false, "a", 3));
            Assert.Equal(5, Exp.Eval("1>0?(2+3):4", ref err, false));
            // Member access goes through the object a, so a.b.c is 7, not the outer c, which is 1.
            Assert.Equal(7, Exp.Eval("a.b.c", ref err, false, "a", new { b = new { c = 7 }, c = 1 }));
            Assert.Equal("", err);
            // The error is only reported through err, the value is not checked.
            Exp.Eval("2+#", ref err, false);
            Assert.NotEqual("", err);
        }

        [Fact]
        public void EvalTakesASignRightAfterAComparisonAsTheNextValuesSign()
        {
            string err = "";
            Assert.Equal(1, Exp.Eval("3>-1", ref err, false));
            Assert.Equal(1, Exp.Eval("3>2*-1", ref err, false));
            Assert.Equal("", err);
        }

        [Fact]
        public void EvalKeepsCommasOfANestedCallInsideIt()
        {
            string err = "";
            Assert.Equal(3, Exp.Eval("Max(1, Min(4, 3))", ref err, false));
            Assert.Equal("", err);
        }

        [Fact]
        public void SettingsReopenWithTypedValues()
        {
            string path = Path.GetTempFileName();
            // The file is deleted so that PropertyValue starts with no stored values.
            File.Delete(path);
            var p = new PropertyValue(path);
            p.SetValue("n", 5);
            p.SetValue("d", 2.0);
            p.SetValue("t", 2.0 / 3);
            p.SetValue("b", true);
            p.SetValue("s", "a \"q\"");
            p.SetValue("a", new[] { 1, 2 });
            // The number given to Save comes back as Version when the file is read again.
            p.Save(3);

            var q = new PropertyValue(path);
            Assert.Equal(3, q.Version);
            Assert.Equal(5, q.GetValue<int>("n"));
            Assert.Equal(2.0, q.GetValue<double>("d"));
            Assert.Equal(2.0 / 3, q.GetValue<double>("t"), 14);
            Assert.True(q.GetValue<bool>("b"));
            Assert.Equal("a \"q\"", q.GetValue<string>("s"));
            Assert.Equal(new[] { 1, 2 }, q.GetValue<int[]>("a"));
            File.Delete(path);
        }

        [Fact]
        public void SettingsTakeAValueAgainAfterItWasSetToNull()
        {
            // The folder does not exist and nothing is saved, so values live only in memory.
            var p = new PropertyValue(Path.Combine(Path.GetTempPath(), "none", "x.cfg"));
            p.SetValue("s", "a");
            p.SetValue<string>("s", null);
            Assert.Null(p.GetValue<string>("s"));
            p.SetValue("s", "b");
            Assert.Equal("b", p.GetValue<string>("s"));
        }

        [Fact]
        public void SettingsKeepBackslashesBeforeQuotesAndOldFilesReadTheSame()
        {
            string path = Path.GetTempFileName();
            File.Delete(path);
            var p = new PropertyValue(path);
            p.SetValue("dir", @"C:\work\");
            p.SetValue("s", @"a\""b");
            p.SetValue("n", 7);
            p.Save(1);

            var q = new PropertyValue(path);
            Assert.Equal(@"C:\work\", q.GetValue<string>("dir"));
            Assert.Equal(@"a\""b", q.GetValue<string>("s"));
            Assert.Equal(7, q.GetValue<int>("n"));

            // Strings in this text escape backslashes and quotes with a backslash, and older files
            // read the same way.
            File.WriteAllText(path, @"(""version"" 1)(""u"" 18 ""\\srv\a"")(""q"" 18 ""say \""hi\"""")", System.Text.Encoding.Unicode);
            var o = new PropertyValue(path);
            Assert.Equal(@"\\srv\a", o.GetValue<string>("u"));
            Assert.Equal("say \"hi\"", o.GetValue<string>("q"));
            File.Delete(path);
        }
    }
}
