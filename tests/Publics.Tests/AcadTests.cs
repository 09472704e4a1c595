/*
 * Exercises Acad's drawing, prompting and picking jobs without a running CAD program. Each test
 * calls Start, which installs a drawing read from tab-separated key=value entity lines and a
 * script of user answers as the process-wide current ones, then builds a fresh Acad. Each prompt
 * Acad raises consumes the next script line (int, string, point, pick, select or cancel), so the
 * order of Acad calls in a test must match the order of those lines. Assertions then read
 * Drawing.Current back, either entity by entity or through its text dump. Both currents are
 * static, so these tests depend on the assembly-wide setting that runs tests one at a time.
 */
using System;
using System.Collections;
using System.Data;
using System.IO;
using System.Linq;
using CadCore;
using Xunit;

namespace Publics.Tests
{
    // Acad's CAD jobs on the CAD stand-in: a drawing and a script of what the user picks and types.
    public class AcadTests
    {
        /// <summary>
        /// Replaces both static currents before constructing Acad, so every test starts from its
        /// own drawing and answers; the default empty drawing text gives no entities, which is why
        /// the first entity a test draws gets id 1.
        /// </summary>
        static Acad Start(string script, string drawing = "")
        {
            Drawing.Current = Drawing.Read(new StringReader(drawing));
            CadScript.Current = CadScript.Parse(script);
            return new Acad();
        }

        /// <summary>
        /// Filters by runtime type without casting, so callers still cast the CadEntity elements
        /// themselves, as the rotation check does.
        /// </summary>
        static CadEntity[] Of<T>() => Drawing.Current.Entities.Where(e => e is T).ToArray();

        [Fact]
        public void SessionSetsTextStyleAndLayers()
        {
            Acad acad = Start("");
            // AnnotationColor is a global setting, so its old value is saved here and put back in
            // finally, even when ConnectCAD throws.
            string colour = GlobalSetup.AnnotationColor;
            try
            {
                GlobalSetup.AnnotationColor = "GB";
                Assert.True(acad.ConnectCAD(null));
            }
            finally
            {
                GlobalSetup.AnnotationColor = colour;
            }
            // ConnectCAD is expected to create a text style named after the annotation colour,
            // make it active and give it the chineset.shx font.
            Assert.Equal("GB", Drawing.Current.ActiveTextStyle);
            Assert.Equal("chineset.shx", Drawing.Current.TextStyles.Single(s => s.Name == "GB").FontFile);
            Assert.False(acad.TextTypy("放置", 0.7f));

            acad.AddLayer("Bars", 1);
            acad.AddLayer("Dims");
            // Each AddLayer makes its layer the active one, so Dims, added last, is current; Bars
            // keeps the colour 1 it was given.
            Assert.Equal("Dims", Drawing.Current.ActiveLayer);
            Assert.Equal(1, Drawing.Current.Layer("Bars").Color);
            acad.CloseOtherLayer(new[] { "Bars" }, false);
            // Layers are listed in creation order: the drawing's initial layer, then Bars, then
            // Dims. CloseOtherLayer with false leaves only the listed Bars on and turns the other
            // two off.
            Assert.Equal(new[] { false, true, false }, Drawing.Current.Layers.Select(l => l.On).ToArray());
            // ShowOrOffLayer with true turns the listed Dims back on.
            acad.ShowOrOffLayer(new[] { "Dims" }, true);
            Assert.True(Drawing.Current.Layer("Dims").On);
        }

        [Fact]
        public void InputTakesTypedValuesOrDefaults()
        {
            // Eight answers serve six calls, because the two measuring calls each take two points.
            Acad acad = Start("int 7\nint -1\nstring C25\nstring\npoint 0,0\npoint 300,400\npoint 10,20\npoint 310,60\n");
            Assert.Equal(7, acad.PromptInputNumber("count", 3));
            // A negative count is not accepted, so the default 3 comes back.
            Assert.Equal(3, acad.PromptInputNumber("count", 3));
            Assert.Equal("C25", acad.PromptInputString("grade", "C30"));
            // An empty string line stands for pressing Enter, which yields the default.
            Assert.Equal("C30", acad.PromptInputString("grade", "C30"));
            // From (0,0) to (300,400) the distance is sqrt(300² + 400²) = 500. The next pair,
            // (10,20) to (310,60), spans 300 across and 40 up; the longer span, 300, is along X.
            Assert.Equal(500, acad.MeasuringLength1("first point", true));
            // Without fzjb: the longer span, the direction, and the first point.
            Assert.Equal(new double[] { 300, 0, 10, 20 }, acad.MeasuringLength("first point", false));
        }

        [Fact]
        public void ColumnSizeByPointsWithThePicksCancelledIsZero()
        {
            // One corner is given and the next prompt is cancelled, so the size routine never gets
            // a second corner.
            Acad acad = Start("point 0,0\ncancel\n");
            string warning = "", size = "";
            // warning and size are both ref outputs. Only size is checked, and only at its two
            // ends, so the separator between the two values is left unasserted.
            acad.PickEmbeddedColumnSize_wg(ref warning, ref size, true, 1f);
            // Both sides stay zero: the size reads 0, the separator, 0.
            Assert.StartsWith("0", size);
            Assert.EndsWith("0", size);
        }

        [Fact]
        public void DrawsPolylinesLinesAndTexts()
        {
            Acad acad = Start("");
            // A closed 2000 by 1000 outline on layer Slab with width 20 and colour 3; as the first
            // entity of the empty drawing it takes id 1.
            acad.DrawPolyLine("Slab", new double[] { 0, 0, 2000, 0, 2000, 1000, 0, 1000, 0, 0 }, 20, 3);
            acad.DrawLine("Slab", new double[] { 0, 0, 0 }, new double[] { 0, 500, 0 }, 2);
            acad.DimensionText("Text", "3C12@200", new double[] { 100, 100, 0 }, 250, Math.PI / 2);
            // The outline is 2000 × 1000 = 2,000,000 square drawing units, which the call reports
            // as 2, the area in square metres for millimetre units.
            Assert.Equal(2, acad.MB_DrawPolyLine_GetArea(new double[] { 0, 0, 2000, 0, 2000, 1000, 0, 1000 }, 5));

            // The dump writes entities in the same tab-separated key=value form that Start's
            // drawings are read from.
            string dump = Drawing.Current.ToString();
            Assert.Contains("LWPOLYLINE\tid=1\tlayer=Slab\tcolor=3", dump);
            Assert.Contains("LINE\tid=2\tlayer=Slab\tcolor=2\tstart=0,0,0\tend=0,500,0", dump);
            Assert.Contains("text=3C12@200", dump);
            // Rotation is a double, so it is compared to nine decimal places.
            Assert.Equal(Math.PI / 2, ((CadText)Of<CadText>()[0]).Rotation, 9);
        }

        [Fact]
        public void ReadsRebarAnnotations()
        {
            // The script serves three calls in turn. The first pick of id 1 answers PickText, the
            // second pick answers the first PickReinforcingBars, and the cancel followed by the
            // empty string line answers the second call's pick and then its typed prompt.
            Acad acad = Start("pick #1\npick #1\ncancel\nstring\n",
                "TEXT\tid=1\tat=0,0\theight=250\ttext=10A12@200\n");
            Assert.Equal("10A12@200", acad.PickText("pick the bar text", 2));
            // The picked text takes the colour passed to PickText, 2.
            Assert.Equal(2, Drawing.Current.Entities[0].Color);
            // Count, grade and diameter, the spacing dropped.
            Assert.Equal("10A12", acad.PickReinforcingBars("pick the bar text", "C10"));
            // Nothing picked: the typed answer, here the default.
            Assert.Equal("C10", acad.PickReinforcingBars("pick the bar text", "C10"));
        }

        [Fact]
        public void LabelsPickedLineAndArcLengths()
        {
            Acad acad = Start("select 1 2\nselect 3\n",
                "LINE\tid=1\tstart=1000,0\tend=1000,2500\n"
                + "LINE\tid=2\tstart=0,0\tend=0,3000\n"
                + "ARC\tid=3\tcenter=0,0\tradius=1000\tstart_angle=0\tend_angle=1.5707963267948966\n");
            // Lengths less both end allowances, stepped by 10, numbered from the left.
            Assert.Equal(new[] { 2960, 2460 }, acad.PickLineLength(20, 30, 1, 100, "L", 1).ToArray());
            // Entity 2 at x = 0 is leftmost, so it is numbered first: 3000 − 20 − 30 = 2950, an
            // exact multiple that steps up to 2960. Entity 1 gives 2500 − 50 = 2450, which becomes
            // 2460. The label joins the prefix, the number and the length.
            Assert.Contains(Drawing.Current.Entities, e => e is CadText t && t.Text == "L1,2960");
            // A quarter arc of radius 1000 is 1570.8 long; with both allowances at 0 it steps up
            // to 1580.
            Assert.Equal(new[] { 1580 }, acad.PickArcLength(0, 0, 1, 100, "R", 1).ToArray());
            Assert.Contains(Drawing.Current.Entities, e => e is CadText t && t.Text == "R1:圆弧:1580");
        }

        [Fact]
        public void NumbersArcsFromTheRightWhenTheFirstChordRunsUpLeft()
        {
            // The second arc, a quarter turn of radius 2000, is 3141.6 long and steps up to 3150.
            // Its centre at x = 5000 is further right, so it comes first in the result.
            Acad acad = Start("select 1 2\n",
                "ARC\tid=1\tcenter=0,0\tradius=1000\tstart_angle=0\tend_angle=1.5707963267948966\n"
                + "ARC\tid=2\tcenter=5000,0\tradius=2000\tstart_angle=0\tend_angle=1.5707963267948966\n");
            // The first arc's chord runs up and left, so the numbers follow the centres from the right.
            Assert.Equal(new[] { 3150, 1580 }, acad.PickArcLength(0, 0, 1, 100, "R", 1).ToArray());
        }

        [Fact]
        public void OneWayLinesDropEveryNearDuplicate()
        {
            // Vertical lines give X values after the axis index 0; each value closer than 10 to the last kept one goes.
            Acad acad = Start("select 1 2\nselect 1 2 3 4\n",
                "LINE\tid=1\tlayer=Pile\tstart=0,0\tend=0,100\n"
                + "LINE\tid=2\tlayer=Pile\tstart=5,0\tend=5,100\n"
                + "LINE\tid=3\tlayer=Pile\tstart=8,0\tend=8,100\n"
                + "LINE\tid=4\tlayer=Pile\tstart=100,0\tend=100,100\n");
            // Of X = 0 and 5, 5 lies within 10 of the kept 0 and is dropped.
            Assert.Equal(new double[] { 0, 0 }, acad.DragSelectLine_OneWay("Pile", 10).ToArray());
            // 8 is measured against 0, the last value kept, not against the dropped 5, so it goes
            // too; 100 stays.
            Assert.Equal(new double[] { 0, 0, 100 }, acad.DragSelectLine_OneWay("Pile", 10).ToArray());
        }

        [Fact]
        public void PicksPolylineAreaAndMeasures()
        {
            // Answers are consumed in order: select 1 takes the outline for GetStrings, int 2
            // chooses PickTool's mode, the two points give one segment of length 500, and cancel
            // answers the next prompt.
            Acad acad = Start("select 1\nint 2\npoint 0,0\npoint 300,400\ncancel\n",
                "LWPOLYLINE\tid=1\tclosed=1\tvertices=0,0;2000,0;2000,1000;0,1000\n");
            // 008's call: area in square metres, the width and colour set on the picked outline.
            string[] areaLengths = acad.GetStrings(1f, 20f, 1, 300f);
            // 2000 × 1000 in square millimetres comes back as "2".
            Assert.Equal("2", areaLengths[0]);
            // The outline's constant width becomes GetStrings' second argument, 20.
            Assert.Equal(20, ((CadPolyline)Drawing.Current.Entities[0]).ConstantWidth);
            // Mode 2: one measured segment, labelled and drawn; the script's end ends the loop.
            Assert.Equal(new[] { "505" }, acad.PickTool(20, 300).ToArray());
            // The measured segment is drawn as the only line in the drawing.
            Assert.Single(Of<CadLine>());
        }

        [Fact]
        public void CountsPartsAndDeletesOverlappingTexts()
        {
            // Texts 1 and 2 sit 2 across and 1 up from each other, and text 3 is far away.
            string texts = "TEXT\tid=1\tat=100,100\theight=10\ttext=A1 x\n"
                + "TEXT\tid=2\tat=102,101\theight=10\ttext=A1\n"
                + "TEXT\tid=3\tat=500,500\theight=10\ttext=B2\n";
            // select 1 2 3 and the empty answer serve QuantityStatistics; the second select serves
            // the first overlap check.
            Acad acad = Start("select 1 2 3\nstring\nselect 1 2 3\n", texts);
            DataTable parts = acad.QuantityStatistics();
            Assert.Equal(new object[] { "A1", "B2" }, parts.Rows.Cast<DataRow>().Select(r => r["mon"]).ToArray());
            // "A1 x" is counted under part A1 together with the plain "A1", giving 2 for A1 and 1
            // for B2.
            Assert.Equal(new object[] { 2, 1 }, parts.Rows.Cast<DataRow>().Select(r => r["件数"]).ToArray());
            // "A1" and "A1 x" differ as texts, so nothing overlaps yet.
            Assert.Equal(0, acad.ShanChuChongDieWenZi());

            // A fresh drawing in which both texts near (100,100) read A1, so they now count as
            // overlapping.
            acad = Start("select 1 2 3\n", texts.Replace("text=A1 x", "text=A1"));
            Assert.Equal(1, acad.ShanChuChongDieWenZi());
            // The later duplicate, id 2, is erased; ids 1 and 3 remain in model space.
            Assert.Equal(new long[] { 1, 3 }, Drawing.Current.ModelSpace.Select(e => e.Id).ToArray());
        }

        [Fact]
        public void DeletesOverlappingTextsNotPickedInARow()
        {
            // The duplicates are ids 1 and 3 with B2 between them in the pick order, so the check
            // must compare texts that are not adjacent.
            Acad acad = Start("select 1 2 3\n", "TEXT\tid=1\tat=100,100\theight=10\ttext=A1\n"
                + "TEXT\tid=2\tat=500,500\theight=10\ttext=B2\n"
                + "TEXT\tid=3\tat=102,101\theight=10\ttext=A1\n");
            Assert.Equal(1, acad.ShanChuChongDieWenZi());
            Assert.Equal(2, Drawing.Current.ModelSpace.Count());
        }
    }
}
