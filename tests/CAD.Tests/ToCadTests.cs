/*
 * These tests drive the ToCAD calls (Apption, Document, Layers, Utility, SelectionSet, Entity)
 * against an in-memory CadCore drawing and a script of prompt answers. Each test first loads both
 * through Start, then checks entity properties or the drawing's tab-separated text dump. The tests
 * expect the script lines to be used in order by successive prompts. A cancel line, or a prompt
 * after the last line, fails with a COMException.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using CadCore;
using ToCAD;
using Xunit;

namespace CAD.Tests
{
    // The drawing and the script are static (one CAD session per run), so all tests stay in this one class.
    public class ToCadTests
    {
        /// <summary>
        /// Replaces both static session objects, so no entities or unread script lines carry over
        /// from an earlier test; it must run before any other call in a test.
        /// </summary>
        static void Start(string script, string drawing = "")
        {
            Drawing.Current = Drawing.Read(new StringReader(drawing));
            CadScript.Current = CadScript.Parse(script);
        }

        [Fact]
        public void DrawsPicksReadsAndDumpsAsPublicsDoes()
        {
            // The order of the lines matters. The pick answers GetEntity, the window answers
            // SelectOnScreen, and cancel answers GetPoint, which leaves nothing for the final
            // GetEntity.
            Start("pick 50,1\nwindow -10,-10 500,500\ncancel\n");
            Assert.True(Apption.Connect(true, true));
            Layers.Add("Bars").Color = 1;
            Document.ActiveLayer("Bars");
            // The line runs from 0,0 to 100,0, so the scripted pick at 50,1 lies one unit from it
            // and far from the polyline, which starts at y 100.
            Entity line = Document.AddLine(new double[] { 0, 0, 0 }, new double[] { 100, 0, 0 });
            // Coordinates are flat x,y pairs: (0,100), (300,100), (300,400). The two sides of 300
            // give the length of 600 checked below.
            Entity pline = Document.AddLightWeightPolyline(new double[] { 0, 100, 300, 100, 300, 400 });
            pline.ConstantWidth = 2;
            // The array alternates group codes and values; GetXData later returns only the two
            // string values, not the numeric codes.
            pline.SetXData("HDIM1", new object[] { 1000, "3", 1000, "B12" });
            Document.AddText("3C12@200", new double[] { 10, 20, 0 }, 30);

            Entity picked = Utility.GetEntity("pick the line");
            Assert.Equal("AcDbLine", picked.ObjectName);
            Assert.Equal(100, picked.Length, 9);
            Assert.Equal("Bars", picked.Layer);

            var set = new SelectionSet();
            // Group code 0 filters by type and 8 by layer, so only the polyline passes, even
            // though the window from -10,-10 to 500,500 encloses everything.
            set.SelectOnScreen(new short[] { 0, 8 }, new object[] { "PLINE", "Bars" });
            Assert.Equal(1, set.Count);
            Assert.Equal("AcDbPolyline", set[0].ObjectName);
            Assert.Equal(600, set[0].Length, 9);
            // The vertex index is zero-based: 2 is the third pair, (300,400).
            Assert.Equal(new double[] { 300, 400 }, set[0].get_Coordinate(2));
            Assert.Equal(new object[] { "3", "B12" }, set[0].GetXData("HDIM1").ToArray());

            Assert.Throws<COMException>(() => Utility.GetPoint("cancelled point"));
            Assert.Throws<COMException>(() => Utility.GetEntity("script ended"));

            string dump = Drawing.Current.ToString();
            // The line's own colour stays 256 in the dump although its layer was given colour 1,
            // because the entity's colour was never set.
            Assert.Contains("LINE\tid=1\tlayer=Bars\tcolor=256\tstart=0,0,0\tend=100,0,0", dump);
            Assert.Contains("x1001=HDIM1\tx1000=3\tx1000=B12", dump);
            Assert.Contains("text=3C12@200", dump);
            line.Delete();
            Assert.DoesNotContain("\tend=100,0,0", Drawing.Current.ToString());
        }

        [Fact]
        public void DumpReadsBackAsTheSameDrawing()
        {
            // Each record is a type followed by tab-separated key=value pairs. ATTRIB owner=8 ties
            // the attribute to INSERT id 8, and the C# literal a\\tb is a backslash and t in the
            // text.
            Start("", "LAYER\tname=Dim\tcolor=3\ton=1\tlock=0\n"
                + "DIMENSION\tid=7\tlayer=Dim\txline1=0,0\txline2=300,40\trotation=0\ttext_at=150,50\n"
                + "INSERT\tid=8\tblock=MARK\tat=5,5\n"
                + "ATTRIB\tid=9\towner=8\tat=5,5\ttag=NO\ttext=a\\tb\n");
            string dump = Drawing.Current.ToString();
            // Writing, reading and writing again must give identical text, so every field that is
            // read back must also be written.
            Assert.Equal(dump, Drawing.Read(new StringReader(dump)).ToString());
            // From xline1 0,0 to xline2 300,40 at rotation 0, the measurement is the horizontal
            // 300, not the straight distance of about 302.65.
            Assert.Equal(300, new Entity(Drawing.Current.Find(7)).Measurement(), 9);
            Assert.Equal("a\tb", ((CadAttribute)Drawing.Current.Find(9)).Text);
        }

        [Fact]
        public void SelectionSkipsHiddenAndLockedLayersAndPromptTypes()
        {
            // Ids 1 and 2 sit on an off layer and a locked layer, so of the three picked ids only
            // the text (id 3) may remain.
            Start("select 1 2 3\nwindow 0,0 10,10\n",
                "LAYER\tname=Off\ton=0\nLAYER\tname=Locked\tlock=1\n"
                + "LINE\tid=1\tlayer=Off\tstart=1,1\tend=2,2\nLINE\tid=2\tlayer=Locked\tstart=1,1\tend=2,2\n"
                + "TEXT\tid=3\tat=1,1\theight=1\ttext=A\nCIRCLE\tid=4\tcenter=5,5\tradius=9\n");
            var set = new SelectionSet();
            // The code-0 value is not an entity type list, yet the test expects only the text to
            // come through.
            set.SelectOnScreen(new short[] { 0 }, new object[] { "选择文字" });
            Assert.Equal(1, set.Count);
            Assert.Equal("A", set[0].TextString);
            set = new SelectionSet();
            // The circle at 5,5 with radius 9 spans -4 to 14, so the 0,0 to 10,10 window does not
            // enclose it, and both lines are excluded by their layers.
            set.SelectOnScreen(new short[] { 0 }, new object[] { "LINE,CIRCLE" });
            Assert.Equal(0, set.Count);
        }
    }
}
