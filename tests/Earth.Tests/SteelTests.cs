/*
 * Exercises the steel bar entities through a real Windows Forms canvas. Canvas hosts a SnowDraw in
 * a shown form, feeds it mouse events and typed characters, and pumps the message loop so queued
 * work runs before each assertion. Print renders a fixed world square into a bitmap, and Ink
 * checks world boxes of that bitmap for non-white pixels. The tests build a bar, draw or edit it,
 * and check its geometry, hooks, splices, undo, and a write-then-read round trip through SnowFile.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Snow;
using Xunit;

namespace Earth.Tests
{
    /// <summary>A canvas in a window, fed the mouse the way Windows Forms feeds it.</summary>
    class Canvas : SnowDraw
    {
        /// <summary>
        /// The canvas gets a window handle and a layout only once it sits in a shown form; Dispose
        /// disposes that form along with the canvas.
        /// </summary>
        Form form = new Form { Width = 640, Height = 480 };

        public Canvas()
        {
            Dock = DockStyle.Fill;
            form.Controls.Add(this);
            form.Show();
            // Show queues handle creation, so the loop runs until IsHandleCreated is true or 50 ms
            // pass; the constructor carries on even if it never becomes true.
            Pump(() => IsHandleCreated, 50);
        }

        /// <summary>
        /// Processes pending window messages until the condition holds or the time runs out,
        /// checking the condition after each pass; the do-while makes one pass even when ms is zero
        /// or negative.
        /// </summary>
        public static void Pump(Func<bool> until, int ms = 3000)
        {
            var end = DateTime.Now.AddMilliseconds(ms);
            do
            {
                Application.DoEvents();
                if (until()) return;
                System.Threading.Thread.Sleep(5);
            } while (DateTime.Now < end);
        }

        /// <summary>
        /// A condition that never holds turns this into a fixed 300 ms wait, so deferred redraws
        /// and command steps get to run.
        /// </summary>
        public void Settle() { Pump(() => false, 300); }
        public void Run(string cmd) { Command(cmd); Settle(); }
        /// <summary>
        /// Maps a world point on the z = 0 plane to a canvas pixel, so clicks land on world
        /// coordinates whatever the current zoom.
        /// </summary>
        public Point At(double x, double y) { return FormPoint(new Point3d(x, y, 0)); }

        public void Click(Point p)
        {
            // The move comes first so the canvas knows the pointer position before the press; down
            // and up then make one left click.
            OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, p.X, p.Y, 0));
            OnMouseDown(new MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0));
            OnMouseUp(new MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0));
            Settle();
        }

        public void Edit(Point p, string txt)
        {
            OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, p.X, p.Y, 0));
            OnMouseDoubleClick(new MouseEventArgs(MouseButtons.Left, 2, p.X, p.Y, 0));
            // Waits up to the default 3 s for the double click to open the in-place text box,
            // which the characters below are typed into.
            Pump(() => textBox != null);
            foreach (char c in txt)
            {
                // 0x102 is the WM_CHAR message, so each character, including a backspace, takes
                // the same path as a typed key; no settle follows, so the caller decides when the
                // edit is committed.
                var m = Message.Create(Handle, 0x102, (IntPtr)c, IntPtr.Zero);
                WndProc(ref m);
            }
        }

        /// <summary>
        /// Zooms to all entities and commits before waiting 600 ms, so At and Print see the final
        /// view.
        /// </summary>
        public void Shown() { ShowAll(); Commit(); Pump(() => false, 600); }

        /// <summary>Prints the world square (-500,-500)-(3500,3500) at 10 units a pixel.</summary>
        public Bitmap Print()
        {
            // 400 pixels across the 4000-unit world span gives the 10 units a pixel that Ink
            // relies on.
            var b = new Bitmap(400, 400);
            using (var g = Graphics.FromImage(b))
            {
                g.Clear(Color.White);
                PrintingEntity(g, null, new Point2d(-500, -500), new Point2d(3500, 3500), new Rectangle(0, 0, 400, 400), false, 0, 1, 1);
            }
            return b;
        }

        /// <summary>Whether anything is printed in the world box.</summary>
        public static bool Ink(Bitmap b, double x1, double y1, double x2, double y2)
        {
            // World x maps to column (x + 500) / 10 and world y to row (3500 - y) / 10, flipping y
            // so that up in the world is up in the bitmap; for example (1500, 0) is pixel (200,
            // 350). Both ranges are inclusive.
            for (int x = (int)(x1 + 500) / 10; x <= (int)(x2 + 500) / 10; x++)
                for (int y = (int)(3500 - y2) / 10; y <= (int)(3500 - y1) / 10; y++)
                    if (b.GetPixel(x, y).ToArgb() != Color.White.ToArgb())
                        return true;
            return false;
        }

        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
            if (disposing) form.Dispose();
        }
    }

    public class SteelTests
    {
        static Steel2D Bar()
        {
            // An L-shaped bar: a 3000 leg along x, then a 2000 leg up from the corner.
            var s = new Steel2D("2C25", new[] { new Point2d(0, 0), new Point2d(3000, 0), new Point2d(3000, 2000) });
            s.Name = "1";
            s.LHook = "90__300";
            return s;
        }

        [Fact]
        public void HookParsesMeasuresPointsAndCopies()
        {
            var h = SteelHook.Creator("90__75+135__135");
            Assert.Equal("90__75+135__135", h.GetText());
            // 75 + 135 less the bend deductions (-2 + 3) × 12
            Assert.Equal(198, h.GetLength(12));
            var pts = new List<Point2d>();
            // Starting at the origin and heading along +x, the 90 bend turns the first leg to +y,
            // ending at (0, 75); the 135 bend then sends the second leg 225° from +x, so x changes
            // by 135·cos 225° = -135·√0.5.
            h.GetPoints(pts, new Point2d(0, 0), new Vector2d(1, 0), false);
            Assert.Equal(0, pts[0].X, 6);
            Assert.Equal(75, pts[0].Y, 6);
            Assert.Equal(-135 * Math.Sqrt(0.5), pts[1].X, 6);
            Assert.Equal("90__75+135__135", h.Clone().GetText());
            // A 20 leg gives no hook at all, while a bare -100 reads as a -90 hook with a leg of
            // 100.
            Assert.Null(SteelHook.Creator("90__20"));
            Assert.Equal("-90__100", SteelHook.Creator("-100").GetText());
        }

        [Fact]
        public void ReadIntReadsZeroAndLeadingZeros()
        {
            int i = 0;
            Assert.Equal(0, Text.ReadInt("0", ref i));
            // A trailing ~0 leaves no trace in the hook's text.
            Assert.Equal("90__100", SteelHook.Creator("90__100~0").GetText());
        }

        [Fact]
        public void BarDrawsGripsEditsAndReadsBack()
        {
            using (var d = new Canvas())
            {
                var s = Bar();
                d.AddEntity(s);
                d.Shown();
                using (var b = d.Print())
                {
                    Assert.True(Canvas.Ink(b, 1500, -20, 1500, 20));       // the bar
                    Assert.True(Canvas.Ink(b, -20, 200, 20, 250));         // its hook
                    Assert.True(Canvas.Ink(b, 2300, 60, 2700, 300));       // the diameter label
                    // The square inside the L, away from the bar, the hook and the label, must
                    // stay blank.
                    Assert.False(Canvas.Ink(b, 1000, 1000, 2000, 2000));
                }
                var grips = new List<Grip>();
                s.GetGripPoints(grips);
                // the label anchor and three vertices
                Assert.Equal(4, grips.Count);
                // retype the first length label: the corner and what follows move along the bar
                d.Click(d.At(1000, 0));
                // Clicking on the first leg selects the bar; the wait lasts until the selection
                // holds it.
                Canvas.Pump(() => d.SeleEntityS.Count > 0);
                // The double click at y -75, below the first leg, lands on its length label; four
                // backspaces clear the old 3000 before 3500 is typed.
                d.Edit(d.At(1500, -75), "\b\b\b\b3500");
                Assert.NotNull(d.textBox);
                // A click elsewhere ends the edit, and the wait lasts until the text box is gone,
                // which is when the new length has been applied.
                d.Click(d.At(1500, 1500));
                Canvas.Pump(() => d.textBox == null);
                // Lengthening the first leg by 500 moves both the corner and the end to x 3500, so
                // the second leg stays 2000 long.
                Assert.Equal(3500, s[1].X, 6);
                Assert.Equal(3500, s[2].X, 6);
                s.JBZJ = "4C12";
                Assert.Equal("4C12", s.JBZJ);
                s.AddJoin(68, 400, 1000);

                // The type is registered on the writing canvas before WriteFile and on the reading
                // canvas before ReadFile, so the bar can be stored and rebuilt.
                d.RegisterType(typeof(Steel2D));
                var f = new SnowFile();
                d.WriteFile(f);
                using (var e = new Canvas())
                {
                    e.RegisterType(typeof(Steel2D));
                    e.ReadFile(new SnowFile(f.ToArray()));
                    var r = (Steel2D)e.ToList().Single();
                    // 5500 is the sum of the edited legs, 3500 + 2000.
                    Assert.Equal(new object[] { "4C12", "90__300", 3, 1, 5500u }, new object[] { r.JBZJ, r.LHook, r.Count, r.JoinCount(), r.GetLength(-1) });
                }
            }
        }

        [Fact]
        public void PlaceJoinAddsASpliceAsOneUndoStep()
        {
            // Commands are registered on the SnowDraw type, not on one canvas.
            SnowDraw.RegisterCommand("placejoin", Steel2D.PlaceJoin);
            using (var d = new Canvas())
            {
                var s = Bar();
                d.AddEntity(s);
                d.Shown();
                d.Run("placejoin");
                d.Click(d.At(1000, 0));
                Canvas.Pump(() => s.JoinCount() > 0);
                d.Settle();
                Assert.Equal(1, s.JoinCount());
                // The first leg starts at x 0, so position 1000 lies under the click; the range
                // allows for the click being rounded to a whole pixel.
                Assert.InRange(s.mJoins[0].Position, 990u, 1010u);
                // After PushRecord the splice count is back to 0, so placing the splice was
                // recorded as a single step.
                d.PushRecord();
                Assert.Equal(0, s.JoinCount());
            }
        }

        [Fact]
        public void BarsReadBackWithOrWithoutSplicesTakeASplice()
        {
            SnowDraw.RegisterCommand("placejoin", Steel2D.PlaceJoin);
            // The file outlives the first canvas: its bytes are read back after that canvas is
            // disposed.
            var f = new SnowFile();
            using (var d = new Canvas())
            {
                var s = Bar();
                s.AddJoin(68, 400, 1000);
                d.AddEntity(s);
                d.AddEntity(new Steel2D("2C25", new[] { new Point2d(0, 1000), new Point2d(2000, 1000) }));
                d.RegisterType(typeof(Steel2D));
                d.WriteFile(f);
            }
            using (var e = new Canvas())
            {
                e.RegisterType(typeof(Steel2D));
                e.ReadFile(new SnowFile(f.ToArray()));
                e.Shown();
                var bars = e.ToList().Cast<Steel2D>().ToArray();
                // (2000, 0) lies on the first leg of the spliced bar and (1000, 1000) on the
                // straight bar; each click needs its own placejoin run.
                foreach (var p in new[] { e.At(2000, 0), e.At(1000, 1000) })
                {
                    e.Run("placejoin");
                    e.Click(p);
                }
                Assert.Equal(new[] { 2, 1 }, bars.Select(b => b.JoinCount()));
            }
        }

        [Fact]
        public void Bar3DDrawsAsATubeAndCuts()
        {
            var s = new Steel3D(new[] { new Point3d(0, 0, 0), new Point3d(1000, 0, 0), new Point3d(1000, 1000, 0), new Point3d(1000, 1000, 1000) }, Vector3d.ZAxis);
            s.RHook = SteelHook.Creator("90__100");
            // Four vertices plus the right hook give five points.
            Assert.Equal(5, s.GetPoints().Count);
            var parts = s.Cut<Steel3D>(2);
            Assert.Equal(2, parts.Length);
            Assert.Equal(new[] { 3, 2 }, parts.Select(p => p.Count));
            // Only the second piece keeps the right hook.
            Assert.Null(parts[0].RHook);
            Assert.Equal("90__100", parts[1].RHook.GetText());
            using (var f = new Form { Width = 300, Height = 300 })
            {
                var v = new SnowDraw3D { Dock = DockStyle.Fill };
                f.Controls.Add(v);
                f.Show();
                v.AddEntityS(new List<Entity> { s });
                v.ShowAll();
                using (var b = new Bitmap(v.Width, v.Height))
                {
                    // DrawToBitmap renders the 3D view off screen at its docked size.
                    v.DrawToBitmap(b, new Rectangle(0, 0, v.Width, v.Height));
                    // seen from above: the first piece runs along the bottom edge
                    Assert.NotEqual(Color.Black.ToArgb(), b.GetPixel(v.Width / 2, v.Height - 10).ToArgb());
                }
            }
        }
    }
}
