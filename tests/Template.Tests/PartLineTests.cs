/*
 * Integration tests for the Template commands that split beams and slabs along a line and cut
 * openings in walls. Most tests drive commands by name through Tried, passing typed points and
 * keywords, then inspect entities of a given type in the drawing. The first test sums area and
 * volume formulas before and after a split, so splitting must neither lose nor duplicate quantity.
 * The curved-beam test calls CalcPartLine directly and checks the bulge of each piece.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Snow;
using Xunit;

namespace Template.Tests
{
    public class PartLineTests
    {
        /// <summary>
        /// Joins the formula strings with + and evaluates them with DataTable.Compute. Rounding to
        /// three places keeps floating error in the different pieces' formulas from breaking
        /// equality.
        /// </summary>
        static double Sum(IEnumerable<string> formulas)
        {
            return Math.Round(Convert.ToDouble(new DataTable().Compute(string.Join("+", formulas), "")), 3);
        }

        [Fact]
        public void SplitLine_BeamAndSlabPiecesAddUpToTheWhole()
        {
            using (Tried t = new Tried())
            {
                // A 250x500 beam from x=500 to 4000 between 500x500 columns, a 5000 x 3500 slab.
                ((TextBox)typeof(ETemlate).GetField("TxtLiangGD", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(t.Panel)).Text = "500";
                // Each "end" closes one outline and the last ends the command, so this places two
                // columns.
                t.Run("MB_SBZhuD_Fun", "0,0", "500,0", "500,500", "0,500", "end", "4000,0", "4500,0", "4500,500", "4000,500", "end", "end");
                t.Run("MB_SBLiangD_Fun", "end", "500,125", "4000,125", "4000,375", "500,375", "end", "end");
                t.Run("MB_SBBanD_Fun", "0,0", "5000,0", "5000,3500", "0,3500", "end", "end");
                t.Draw.ShowAll();
                t.Run("MB_SBCalc_Fun", "box -100,-100 5100,3600", "end");
                // Kept as a function so the same three totals can be taken again after the split.
                Func<double[]> sums = () => new[] { Sum(t.All<BeamShape>().Select(b => b.MianJi)), Sum(t.All<BeamShape>().Select(b => b.TiJi)), Sum(t.All<MBEntity>().Select(b => b.TiJi)) };
                double[] whole = sums();
                // A vertical split line at x = 2000, reaching past the slab on both sides.
                t.Run("MB_SBPartLine_Fun", "2000,-200", "2000,3700", "end");
                // The compute button's work behind its dongle check, then the quantities again.
                PartLine pl = t.All<PartLine>().Single();
                List<Entity> parts = new List<Entity>();
                // Each entity's RevokeModify is recorded before CalcPartLine changes it, so the
                // whole split is one recorded step. A null from CalcPartLine adds no pieces.
                t.Draw.StartRecord();
                foreach (MBBase e in t.All<MBBase>())
                {
                    t.Draw.AddRecord(new RevokeModify(e));
                    parts.AddRange(e.CalcPartLine(pl.GetLines(), pl.Bound) ?? new List<Entity>());
                }
                t.Draw.Remove(pl);
                t.Draw.AddEntityS(parts.Concat(new[] { pl }).ToList());
                t.Draw.EndRecord();
                t.Draw.ShowAll();
                t.Run("MB_SBCalc_Fun", "box -100,-100 5100,3600", "end");
                // The 500 to 4000 beam is split at 2000 into pieces 1.5 and 2 long, each with its
                // own area formula.
                Assert.Equal(new[] { "(1.5+1.5)*0.5-1.5*0.1*2-0.25*0.1", "(2+2)*0.5-0.25*0.1-2*0.1*2" }, t.All<BeamShape>().Select(b => b.MianJi));
                // The totals are unchanged by the split.
                Assert.Equal(whole, sums());
            }
        }

        [Fact]
        public void SplitLine_ACurvedBeamsPiecesKeepItsCurve()
        {
            // A 300 wide half circle from (0,0) to (4000,0) bulging up (bulge -1), split at x=1000:
            // 60 degrees of it before the split, 120 after.
            BeamShape beam = new BeamShape();
            // C is read back as the segment's bulge. -1 makes a half circle centred at (2000,0)
            // with radius 2000, arching up.
            beam.AddPoint(new BeamShape.IPoint(0, 0, -1, 300));
            beam.AddPoint(new BeamShape.IPoint(4000, 0, 0, 0));
            beam.CreatedEvent();
            List<PLine> split = new List<PLine> { new PLine(new Point2d(1000, -500), new Point2d(1000, 2500)) };
            // The first piece stays in beam and CalcPartLine returns the rest. At x = 1000, cos =
            // -0.5, so 60° lies before the split and 120° after.
            BeamShape after = (BeamShape)beam.CalcPartLine(split, new Bound2d(new Point2d(1000, -500), new Point2d(1000, 2500))).Single();
            // For 60° the bulge is -tan(60°/4) = -tan(pi/12), and for 120° it is -tan(pi/6).
            Assert.Equal(-Math.Tan(Math.PI / 12), beam[0].C, 6);
            Assert.Equal(-Math.Tan(Math.PI / 6), after[0].C, 6);
        }

        [Fact]
        public void WallOpening_OffTheWallsMiddle_MakesAHole()
        {
            using (Tried t = new Tried())
            {
                // A 4000 x 200 wall.
                t.Run("MB_SBZhuD_Fun", "0,0", "4000,0", "4000,200", "0,200", "end", "end");
                // The opening line lies between the wall's faces, away from its number label.
                t.Run("MB_ZhuDong_Fun", "300,100", "1300,100");
                Hole hole = t.All<Hole>().Single();
                // W is the 1000 length of the opening line, and H equals the 200 wall thickness.
                Assert.Equal(new[] { 1000.0, 200.0 }, new[] { hole.W, hole.H });
            }
        }

        [Fact]
        public void WallOpening_DrawnAslant_MakesAHoleAcrossTheWall()
        {
            using (Tried t = new Tried())
            {
                t.Run("MB_SBZhuD_Fun", "0,0", "4000,0", "4000,200", "0,200", "end", "end");
                // The slanted line runs from y 50 to 150, yet the hole spans y 0 to 200, with x
                // taken from the line's ends.
                t.Run("MB_ZhuDong_Fun", "300,50", "1300,150");
                Hole hole = t.All<Hole>().Single();
                // The corners lie on the wall's faces, across the wall from x 300 to 1300.
                Bound2d b = hole.Bound;
                Assert.Equal(new[] { 300.0, 0, 1300, 200 }, new[] { b.X1, b.Y1, b.X2, b.Y2 }.Select(v => Math.Round(v, 6)));
            }
        }
    }
}
