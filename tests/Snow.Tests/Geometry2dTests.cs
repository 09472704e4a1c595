/*
 * Tests for the 2D geometry library, each building small shapes whose answers can be worked out by
 * hand and checking the result. They cover curve intersections, arcs made from bulge values,
 * parallel and overlap checks, bounds, point-in-polygon, polygon union and difference, splitting a
 * self-crossing polygon, binary round trips through SnowFile, finding faces from loose lines, and
 * expression and pattern parsing. Each test makes its own inputs, so they share no state. Two
 * helpers compare points to six decimal places and build rectangles.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;
using Arith;
using Snow;
using Xunit;

namespace Snow.Tests
{
    public class Geometry2dTests
    {
        /// <summary>
        /// Six decimal places absorb the rounding from trigonometric and intersection arithmetic,
        /// so exact hand values like 2.5 still pass.
        /// </summary>
        static void Near(double x, double y, Point2d p)
        {
            Assert.Equal(x, p.X, 6);
            Assert.Equal(y, p.Y, 6);
        }

        /// <summary>
        /// Corners run (x1,y1), (x2,y1), (x2,y2), (x1,y2). With x1 &lt; x2 and y1 &lt; y2 the
        /// Area() of the result is asserted positive below, e.g. 100 for a 10 x 10 square.
        /// </summary>
        static Polygon Rect(double x1, double y1, double x2, double y2)
        {
            return new Polygon(new[] { new Point2d(x1, y1), new Point2d(x2, y1), new Point2d(x2, y2), new Point2d(x1, y2) });
        }

        [Fact]
        public void CurvesIntersectWhereTheyMeet()
        {
            var s1 = new SegmentLine2d(new Point2d(0, 0), new Point2d(10, 0));
            var s2 = new SegmentLine2d(new Point2d(5, -5), new Point2d(5, 5));
            // The vertical segment x = 5 crosses the horizontal one inside both, giving one point
            // at (5,0).
            Near(5, 0, s1.IntersectPoint(s2).Single());
            // the segments stop short of each other, their lines do not
            var s3 = new SegmentLine2d(new Point2d(20, -5), new Point2d(20, 5));
            // No contact gives null rather than an empty collection.
            Assert.Null(s1.IntersectPoint(s3));
            // Line2d built from a segment is unbounded, and two Line2d return a single point
            // rather than a collection.
            Near(20, 0, new Line2d(s1).IntersectPoint(new Line2d(s3)));
            // Mixed case: s3 meets the unbounded line through s1 at (20,0), which lies on s3
            // itself.
            Near(20, 0, s3.IntersectPoint(new Line2d(s1)).Single());
            // a line through a circle: two points ordered along the line
            var c = new Circle2d(new Point2d(0, 0), 5);
            // On y = 3 with radius 5, x = ±sqrt(25 - 9) = ±4. The line runs towards -x, so (4,3)
            // comes before (-4,3).
            var ps = c.IntersectPoint(new Line2d(new Point2d(0, 3), new Vector2d(-1, 0)));
            Near(4, 3, ps[0]);
            Near(-4, 3, ps[1]);
            // The line y = 6 passes beyond radius 5, which gives null.
            Assert.Null(c.IntersectPoint(new Line2d(new Point2d(0, 6), Vector2d.XAxis)));
            // the upper half arc keeps only the upper crossing
            var arc = new Arc2d(new Point2d(0, 0), 0, Math.PI, 5);
            // The vertical line hits the full circle at (0,5) and (0,-5), and the 0 to pi arc
            // keeps only (0,5).
            Near(0, 5, arc.IntersectPoint(new Line2d(new Point2d(0, 0), Vector2d.YAxis)).Single());
            // Radius-5 circles at (0,0) and (5,0) meet at x = 2.5, y = ±sqrt(25 - 6.25) =
            // ±sqrt(18.75). Only the positive one is on the arc. The cast picks the Linear2d
            // overload.
            var two = arc.IntersectPoint((Linear2d)new Circle2d(new Point2d(5, 0), 5));
            Near(2.5, Math.Sqrt(18.75), two.Single());
            // an arc that runs through 0 degrees
            var wrap = new Arc2d(new Point2d(0, 0), 1.5 * Math.PI, 0.5 * Math.PI, 5);
            Near(5, 0, wrap.IntersectPoint(new Line2d(new Point2d(0, 0), Vector2d.XAxis)).Single());
        }

        [Fact]
        public void BulgeGivesTheArcOnTheRightSide()
        {
            // bulge 1 is a half circle, counter-clockwise from the start: below the chord
            var a = (Arc2d)Arc2d.CreatorArc(new Point2d(0, 0), new Point2d(10, 0), 1);
            Near(5, 0, a.Circle);
            Assert.Equal(5, a.Radius, 6);
            Near(5, -5, a.MidPoint());
            Assert.True(a.StartPoint() == new Point2d(0, 0));
            // a negative bulge runs clockwise: the arc comes back from the end point, above
            var b = (Arc2d)Arc2d.CreatorArc(new Point2d(0, 0), new Point2d(10, 0), -Math.Tan(Math.PI / 8));
            // With a negative bulge, start and end come back swapped relative to the inputs.
            Near(10, 0, b.StartPoint());
            Near(0, 0, b.EndPoint());
            Assert.Equal(Math.PI / 2, b.Sweep(), 6);
            Assert.True(b.MidPoint().Y > 0);
            // Subdivision(4) yields 5 points, the first and last being the arc's own ends.
            var sub = b.Subdivision(4);
            Assert.Equal(5, sub.Length);
            Assert.True(sub[0] == b.StartPoint() && sub[4] == b.EndPoint());
            // Zero bulge is a straight chord, so no arc is made.
            Assert.Null(Arc2d.CreatorArc(new Point2d(0, 0), new Point2d(10, 0), 0));
        }

        [Fact]
        public void ParallelAndBounds()
        {
            var s1 = new SegmentLine2d(new Point2d(0, 0), new Point2d(10, 0));
            // Opposite directions still count as parallel.
            Assert.True(s1.isParallel(new SegmentLine2d(new Point2d(0, 3), new Point2d(-4, 3))));
            Assert.False(s1.isParallel(new SegmentLine2d(new Point2d(0, 3), new Point2d(4, 4))));
            Assert.False(new Line2d(s1).isIntersect(new Line2d(new Point2d(0, 1), Vector2d.XAxis)));
            // isIntersect on segments returns a count-like int: 1 for a collinear overlap (8 to
            // 10), 0 for collinear segments with a gap (10 to 11), and 2 for a crossing at (3,0).
            Assert.Equal(1, s1.isIntersect(new SegmentLine2d(new Point2d(8, 0), new Point2d(15, 0))));
            Assert.Equal(0, s1.isIntersect(new SegmentLine2d(new Point2d(11, 0), new Point2d(15, 0))));
            Assert.Equal(2, s1.isIntersect(new SegmentLine2d(new Point2d(3, -1), new Point2d(3, 1))));
            // A new Bound2d widens with each Add. (3,4) then (-1,2) gives min (-1,2) and max
            // (3,4).
            var b = new Bound2d();
            b.Add(new Point2d(3, 4));
            b.Add(new Point2d(-1, 2));
            Assert.Equal(new[] { -1.0, 2, 3, 4 }, new[] { b.X1, b.Y1, b.X2, b.Y2 });
            // Sharing only the corner (3,4) counts as intersecting, while starting at x 3.1 does
            // not.
            Assert.True(b.Intersect(new Bound2d(new Point2d(3, 4), new Point2d(9, 9))));
            Assert.False(b.Intersect(new Bound2d(new Point2d(3.1, 0), new Point2d(9, 9))));
        }

        [Fact]
        public void PointInPolygonInsideOutsideAndOnTheEdge()
        {
            var p = Rect(0, 0, 10, 10);
            Assert.Equal(PointInPo.InPoint, p.PointInPolygon(new Point2d(5, 5)));
            Assert.Equal(PointInPo.OutPoint, p.PointInPolygon(new Point2d(15, 5)));
            // A point on the boundary returns -1, distinct from the inside and outside results.
            Assert.Equal(-1, p.PointInPolygon(new Point2d(10, 5)));
        }

        [Fact]
        public void UnionAndDifferenceOfRectangles()
        {
            var a = Rect(0, 0, 10, 10);
            var b = Rect(5, 5, 15, 15);
            Assert.Equal(100, a.Area(), 6);
            // The squares overlap in a 5 x 5 corner. Union is 100 + 100 - 25 = 175, as one outline
            // with 8 vertices.
            var u = a + b;
            Assert.Single(u);
            Assert.Equal(8, u[0].Count);
            Assert.Equal(175, u.Area(), 6);
            // The difference is 100 - 25 = 75, one outline with 6 vertices that keeps a's far
            // corner (10,10).
            var d = a - b;
            Assert.Single(d);
            Assert.Equal(6, d[0].Count);
            Assert.Equal(75, d.Area(), 6);
            Assert.True(d.Bound.X2 == 10 && d.Bound.Y2 == 10);
            // touching rectangles join into one outline; a hole comes out of the difference
            var t = a + Rect(10, 0, 20, 10);
            Assert.Single(t);
            Assert.Equal(200, t.Area(), 6);
            var holed = new PolygonList { Rect(0, 0, 30, 30) } - Rect(10, 10, 20, 20);
            // the outline comes back counter-clockwise, the hole clockwise: a negative area
            Assert.Equal(new[] { 900.0, -100 }, holed.Select(p => p.Area()));
            // PolygonList.Area adds signed areas: 900 + (-100) = 800.
            Assert.Equal(800, holed.Area(), 6);
            // cutting everything away leaves nothing
            Assert.Empty(new PolygonList { b } - Rect(0, 0, 20, 20));
            var pl = new PolygonList { a };
            // Compound += and -= on PolygonList: after the union, the covering rectangle removes
            // all area.
            pl += b;
            pl -= Rect(0, 0, 20, 20);
            Assert.Equal(0, pl.Area(), 6);
        }

        [Fact]
        public void CorrectionSplitsABowTie()
        {
            // The edges cross at (5,5), making two triangles of 25 each, 50 in all.
            var bow = new Polygon(new[] { new Point2d(0, 0), new Point2d(10, 10), new Point2d(10, 0), new Point2d(0, 10) });
            var c = bow.Correction();
            Assert.Equal(2, c.Count);
            Assert.Equal(50, c.Area(), 6);
        }

        [Fact]
        public void SnowFileKeepsPointsPolygonsAndBulges()
        {
            // Values are written one after another into one buffer and must be read back in the
            // same order from the byte copy.
            var f = new SnowFile();
            f.WritePoint2dArray(new[] { new Point2d(1.5, -2), new Point2d(3, 4) });
            f.WritePolygonList(new PolygonList { Rect(0, 0, 1, 2), new Polygon() });
            f.WritePolyPoint(new PolyPoint(7, 8, -0.25));
            var r = new SnowFile(f.ToArray());
            var ps = r.ReadPoint2dArray();
            Assert.True(ps[0] == new Point2d(1.5, -2) && ps[1] == new Point2d(3, 4));
            var pl = r.ReadPolygonList();
            Assert.Single(pl);
            Assert.Equal(Rect(0, 0, 1, 2), pl[0]);
            var pp = r.ReadPolyPoint();
            Assert.Equal(new[] { 7.0, 8, -0.25 }, new[] { pp.X, pp.Y, pp.Bulge });
        }

        [Fact]
        public void DivisionPathFindsTheFacesTheLinesClose()
        {
            // Lines are collected first; GetPolygon then returns the closed faces they bound.
            var d = new DivisionPath();
            // a 20 x 10 box split by a middle line, with a loose tail
            d.AddLine(0, 0, 20, 0);
            d.AddLine(20, 0, 20, 10);
            d.AddLine(20, 10, 0, 10);
            d.AddLine(0, 10, 0, 0);
            // This line runs past the box at both ends. The tails (y -5 to 0 and 10 to 15) close
            // nothing, leaving two 10 x 10 faces.
            d.AddLine(10, -5, 10, 15);
            var faces = d.GetPolygon<Point2d>();
            // The faces stay usable after Dispose.
            d.Dispose();
            Assert.Equal(2, faces.Count);
            Assert.All(faces, f => Assert.Equal(100, new Polygon(f).Area(), 6));
        }

        [Fact]
        public void ExpressionsAndRebarPatterns()
        {
            var h = new HandleString();
            // (2.5 + 1.5) * 3 - 1 = 4 * 3 - 1 = 11.
            h.SetExpr("(2.5+1.5)*3-1");
            Assert.Equal(11, h.Eval(), 9);
            // The four pattern builders are joined with the third made optional. For "4C25", group
            // sl is 4, j is C, z is 25, and d comes out empty.
            var m = Regex.Match("4C25", $"^{Snow.Data.Text.RepSL("sl")}{Snow.Data.Text.RepSJD("jd")}{Snow.Data.Text.RepJBP("j")}?{Snow.Data.Text.RepZJP("z")}");
            Assert.Equal(new[] { "4", "C", "25", "" }, new[] { m.Groups["sl"].Value, m.Groups["j"].Value, m.Groups["z"].Value, m.Groups["d"].Value });
        }
    }
}
