/*
 * Tests how BeamShape turns points into drawable geometry. A point's width and curvature shape the
 * segment that starts at it, and a width of zero leaves that segment as a plain centre line. The
 * tests check the outline polygons from GetPolygonList and the side and end pieces from GetLines
 * for straight, bent and arc beams. They also cover grip drags, a file round trip, a transform and
 * drawing to a bitmap. After building, reading or dragging, the tests call CreatedEvent before
 * they read outlines again.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using BeamLib;
using Snow;
using Xunit;

namespace BeamLib.Tests
{
    public class BeamShapeTests
    {
        static BeamShape Beam(params BeamShape.IPoint[] ps)
        {
            var b = new BeamShape();
            foreach (var p in ps) b.AddPoint(p);
            b.CreatedEvent();
            return b;
        }

        /// <summary>
        /// The arguments reach IPoint in the order x, y, curvature, width, and the defaults give a
        /// widthless, straight point.
        /// </summary>
        static BeamShape.IPoint P(double x, double y, short w = 0, double c = 0) { return new BeamShape.IPoint(x, y, c, w); }

        /// <summary>
        /// Both coordinates must match to 6 decimal places.
        /// </summary>
        static void Near(double x, double y, Point2d p)
        {
            Assert.Equal(x, p.X, 6);
            Assert.Equal(y, p.Y, 6);
        }

        static bool Has(IEnumerable<Point2d> ps, double x, double y)
        {
            // the polygons come through Clipper2 at 4 decimals
            return ps.Any(p => Math.Abs(p.X - x) < 1e-3 && Math.Abs(p.Y - y) < 1e-3);
        }

        /// <summary>
        /// Writes the rounded ends as "x,y x,y", so a list of segments compares as a plain string
        /// array.
        /// </summary>
        static string Str(SegmentLine2d s) { return Math.Round(s.StartPoint.X) + "," + Math.Round(s.StartPoint.Y) + " " + Math.Round(s.EndPoint.X) + "," + Math.Round(s.EndPoint.Y); }

        [Fact]
        public void StraightAndBentBeamsGiveTheirOutlines()
        {
            // 200 wide: each side 100 off the centre line
            var b = Beam(P(0, 0, 200), P(1000, 0));
            // A 200-wide beam over 1000 has 4 corners and an area of 1000 × 200 = 200000.
            var pl = b.GetPolygonList().Single();
            Assert.Equal(4, pl.Count);
            Assert.True(Has(pl, 0, 100) && Has(pl, 1000, 100) && Has(pl, 1000, -100) && Has(pl, 0, -100));
            Assert.Equal(200000, pl.Area(), 6);
            // The two sides come first, then the start end cap and the finishing end cap.
            Assert.Equal(new[] { "0,100 1000,100", "0,-100 1000,-100", "0,100 0,-100", "1000,100 1000,-100" },
                b.GetLines().Cast<SegmentLine2d>().Select(Str).ToArray());

            // an L turning left at (1000,0): the sides meet at (900,100) inside and (1100,-100) outside
            b = Beam(P(0, 0, 200), P(1000, 0, 200), P(1000, 1000));
            pl = b.GetPolygonList().Single();
            Assert.Equal(6, pl.Count);
            foreach (var c in new[] { new[] { 0, 100.0 }, new[] { 900, 100.0 }, new[] { 900, 1000.0 }, new[] { 1100, 1000.0 }, new[] { 1100, -100.0 }, new[] { 0, -100.0 } })
                Assert.True(Has(pl, c[0], c[1]), c[0] + "," + c[1]);
            // The outer leg is 1100 long and the inner leg is 900 high, both 200 wide: 220000 +
            // 180000.
            Assert.Equal(200 * 1100 + 200 * 900.0, pl.Area(), 6);
            // Each side is cut where it meets the other leg's side, and the end caps at x = 0 and
            // y = 1000 come last.
            Assert.Equal(new[] { "0,100 900,100", "0,-100 1100,-100", "900,100 900,1000", "1100,-100 1100,1000", "0,100 0,-100", "900,1000 1100,1000" },
                b.GetLines().Cast<SegmentLine2d>().Select(Str).ToArray());

            // widthless points give centre lines: a line, a beam over 1-2, a line
            b = Beam(P(-500, 0), P(0, 0, 200), P(1000, 0), P(1000, 500));
            // Only the segment from point 1 to point 2 has a width, so the outline holds one
            // polygon.
            Assert.Single(b.GetPolygonList());
            Assert.Equal(4, b.GetLines().Count);
        }

        [Fact]
        public void ArcSegmentGivesAnArcOutline()
        {
            // bulge 1: a half circle round (500,0) of radius 500, below the chord; 200 wide
            var b = Beam(P(0, 0, 200, 1), P(1000, 0));
            var pl = b.GetPolygonList().Single();
            foreach (var p in pl)
            {
                double r = (p - new Point2d(500, 0)).Length();
                // Every corner lies on the inner radius (500 − 100) or the outer radius (500 +
                // 100), and none lies above the chord.
                Assert.True(Math.Abs(r - 400) < 1e-3 || Math.Abs(r - 600) < 1e-3, p.ToString());
                Assert.True(p.Y <= 1e-3);
            }
            Assert.True(Has(pl, 500, -400) && Has(pl, 500, -600) && Has(pl, 100, 0) && Has(pl, 1100, 0));
            // The exact half ring is π(600² − 400²)/2, about 314159. The test lets the polygon's
            // area fall up to 200 short of it, but never above it.
            Assert.InRange(pl.Area(), Math.PI * (600 * 600 - 400 * 400) / 2 - 200, Math.PI * (600 * 600 - 400 * 400) / 2);
            var arcs = b.GetLines().OfType<Arc2d>().ToList();
            // The inner arc comes before the outer one, and both midpoints sit straight below the
            // centre (500,0).
            Assert.Equal(new[] { 400.0, 600.0 }, arcs.Select(a => a.Radius).ToArray());
            Near(500, -400, arcs[0].MidPoint());
            Near(500, -600, arcs[1].MidPoint());

            // a clockwise bulge turns the arc above the chord, and a straight piece after it joins on
            b = Beam(P(0, 0, 200, -1), P(1000, 0, 200), P(1000, -1000));
            pl = b.GetPolygonList().Single();
            // The straight piece running down to (1000,-1000) keeps the 200 width, so it ends at x
            // = 900 and x = 1100.
            Assert.True(Has(pl, 500, 600) && Has(pl, 500, 400) && Has(pl, 1100, -1000) && Has(pl, 900, -1000));
        }

        [Fact]
        public void MovingACornerGripCutsTheEnd()
        {
            var b = Beam(P(0, 0, 200), P(1000, 0));
            var grips = new List<Grip>();
            b.GetGripPoints(grips);
            // Six grips. Among them are the two corners dragged below, and at index 1 a grip that
            // moves point 1 itself.
            Assert.Equal(6, grips.Count);
            // the top end corner (1000,100) dragged 100 along the beam: a 45 degree cut
            var g = grips.Single(x => x.Point == new Point3d(1000, 100, 0));
            // The top corner moves to (1100,100), and the cut through it and the bottom corner
            // (900,-100) is 45 degrees, stored on point 1 as −π/4.
            b.MoveGripPoints(g, new Vector3d(100, 0, 0));
            Assert.Equal(-Math.PI / 4, b[1].Angle2, 5);
            b.CreatedEvent();
            var pl = b.GetPolygonList().Single();
            Assert.True(Has(pl, 1100, 100) && Has(pl, 900, -100) && Has(pl, 0, 100) && Has(pl, 0, -100));
            // a drag to the other side of the centre line is ignored, a steep one is clamped to 1 rad
            b.MoveGripPoints(g, new Vector3d(0, -300, 0));
            Assert.Equal(-Math.PI / 4, b[1].Angle2, 5);
            // Dragging the bottom start corner 1000 back would make a far steeper cut. Its size is
            // held at 1 rad, stored on point 0 as −1.
            b.MoveGripPoints(grips.Single(x => x.Point == new Point3d(0, -100, 0)), new Vector3d(-1000, 0, 0));
            Assert.Equal(-1.0, b[0].Angle2, 5);
            // a point grip moves the point
            b.MoveGripPoints(grips[1], new Vector3d(0, 500, 0));
            Near(1000, 500, b[1].Point);

            // positive curvature puts the top side inside: its start corner (100,0) dragged to
            // (130,30) cuts the end through that point
            b = Beam(P(0, 0, 200, 1), P(1000, 0));
            grips.Clear();
            b.GetGripPoints(grips);
            b.MoveGripPoints(grips.Single(x => x.Point == new Point3d(100, 0, 0)), new Vector3d(30, 30, 0));
            // The cut passes through (0,0) and (130,30), so its angle is atan2(30, 130), about
            // 0.227 rad.
            Assert.Equal(Math.Atan2(30, 130), b[0].Angle2, 5);
            b.CreatedEvent();
            var top = ((Arc2d)b.GetLines()[0]).StartPoint();
            // Together with the radius check below, this places the inner arc's start on the cut
            // line through (130,30), 400 from the centre.
            Assert.Equal(0, (top - new Point2d(0, 0)) % new Vector2d(130, 30), 3);
            Assert.Equal(400, (top - new Point2d(500, 0)).Length(), 6);
        }

        [Fact]
        public void FileRoundTripAndTransform()
        {
            var b = Beam(P(0, 0, 200, 0.5), P(1000, 0, 200), P(1000, 1000));
            // Height, angle and colour are set so that the round trip covers more than the
            // positions.
            b[0].Height = 400; b[2].Angle2 = 0.25f; b.color = Color.Yellow;
            var f = new SnowFile();
            b.WriteFiele(f);
            // The file is rewound to 0 so that reading starts at what was just written.
            f.Position = 0;
            var r = new BeamShape();
            r.ReadFiele(f);
            Assert.Equal(3, r.PointCount);
            Assert.Equal(Color.Yellow.ToArgb(), r.color.ToArgb());
            for (int i = 0; i < 3; i++)
                Assert.Equal(new object[] { b[i].Position, b[i].Width, b[i].Height, b[i].Angle2 }, new object[] { r[i].Position, r[i].Width, r[i].Height, r[i].Angle2 });
            r.CreatedEvent();
            Assert.Equal(b.GetPolygonList().Single().Area(), r.GetPolygonList().Single().Area(), 6);
            // no points write count 0 and read back as none
            f = new SnowFile();
            // An empty shape writes a point count of 0. Reading it into r, which held 3 points,
            // leaves none.
            new BeamShape().WriteFiele(f);
            f.Position = 0;
            r.ReadFiele(f);
            Assert.Equal(0, r.PointCount);

            b = Beam(P(0, 0, 200), P(1000, 0));
            // No CreatedEvent call follows, yet the outline already shows the shift by (50,300).
            b.Transform(Matrax3d.CreateTranslated(new Vector3d(50, 300, 0)));
            Near(50, 300, b[0].Point);
            var pl = b.GetPolygonList().Single();
            Assert.True(Has(pl, 50, 400) && Has(pl, 1050, 200));
        }

        [Fact]
        public void DrawPrintsTheOutlineAndTheRedLabel()
        {
            // Built without the Beam helper, so CreatedEvent is never called. The outline must
            // still come from PrintingEntity.
            var b = new BeamShape();
            b.AddPoint(P(0, 0, 600));
            b.AddPoint(P(3000, 0));
            b[0].Height = 400;
            using (var d = new SnowDraw())
            using (var bm = new Bitmap(400, 300))
            {
                d.AddEntity(b);
                using (var g = Graphics.FromImage(bm))
                {
                    g.Clear(Color.White);
                    // world (-500,-1500)-(3500,1500) onto 400x300: 10 units a pixel, (0,0) at (50,150)
                    d.PrintingEntity(g, null, new Point2d(-500, -1500), new Point2d(3500, 1500), new Rectangle(0, 0, 400, 300), false, 0, 1, 1);
                }
                Func<Color, bool> black = c => c.R < 100 && c.G < 100 && c.B < 100, red = c => c.R > 150 && c.G < 100 && c.B < 100;
                var pixels = Enumerable.Range(0, 400).SelectMany(x => Enumerable.Range(0, 300).Select(y => new { x, y, c = bm.GetPixel(x, y) })).ToList();
                // A point counts as on a line when any black pixel lies within one pixel of it on
                // either axis.
                Func<int, int, bool> line = (x, y) => pixels.Any(p => Math.Abs(p.x - x) <= 1 && Math.Abs(p.y - y) <= 1 && black(p.c));
                // the sides at y = ±300 (rows 120 and 180), the ends at x = 0 and 3000 (columns 50 and 350)
                Assert.True(line(100, 120) && line(300, 180) && line(50, 150) && line(350, 150));
                // (100,100) is world y = 500, above the top side, and (20,150) is world x = −300,
                // before the start. Neither may be black.
                Assert.False(line(100, 100) || line(20, 150));
                // the "600×400" label, 200 high, centred on (1500,0): red, on the beam's middle
                var reds = pixels.Where(p => red(p.c)).ToList();
                // The centre (1500,0) maps to pixel (200,150). The 200-unit label height is 20
                // pixels, so every red pixel stays inside that box.
                Assert.All(reds, p => Assert.True(p.x > 150 && p.x < 250 && p.y > 135 && p.y < 165, p.x + "," + p.y));
                // Red pixels on both sides of column 200 show that the label spans the beam's
                // middle.
                Assert.Contains(reds, p => p.x < 185);
                Assert.Contains(reds, p => p.x > 215);
            }
        }
    }
}
