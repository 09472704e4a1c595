/*
 * Drives the Snow drawing control the way a user would. Canvas hosts a SnowDraw in a shown form,
 * calls its protected mouse, key and message handlers directly, and then waits with Pump and
 * Settle. Commands can still be running on the thread in Command_Thread, and the visible list is
 * refilled in the background. Tests start commands by name and answer prompts by typing
 * coordinates. They pick and drag at the screen points At computes, then check the entity list,
 * selection, grips, view scale, undo steps, saved files and pixels. Pixel checks treat black as
 * the empty background. The last tests use SnowDraw, SnowDraw3D or the file format without going
 * through commands.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Snow;
using Xunit;

namespace Snow.Tests
{
    /// <summary>A canvas in a window, fed the mouse and keys the way Windows Forms feeds it.</summary>
    class Canvas : SnowDraw
    {
        /// <summary>
        /// The host form is disposed together with the canvas.
        /// </summary>
        public Form Form;

        /// <summary>
        /// The form is shown so the control gets a window handle; Pump then processes messages for
        /// up to 50 ms until the handle exists.
        /// </summary>
        public Canvas()
        {
            Form = new Form { Width = 640, Height = 480 };
            Dock = DockStyle.Fill;
            Form.Controls.Add(this);
            Form.Show();
            Pump(() => IsHandleCreated, 50);
        }

        /// <summary>
        /// Runs the message loop on the test thread until the condition holds or the time runs out,
        /// with a 5 ms sleep between checks. It checks at least once even when ms is 0, and returns
        /// silently on timeout, so callers make their own asserts afterwards.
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

        /// <summary>Waits until a command stands at a prompt (or has ended).</summary>
        public void Settle() { Pump(() => tool is ResultTool || tool.GetType() == typeof(ToolBase) && !Busy, 3000); Pump(() => false, 30); }
        /// <summary>
        /// Reads SnowDraw's private Command_Thread by reflection. The canvas counts as busy while
        /// that thread is alive, unless the current tool is a ResultTool, which Settle treats as a
        /// command waiting at a prompt.
        /// </summary>
        bool Busy { get { var t = typeof(SnowDraw).GetField("Command_Thread", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(this) as System.Threading.Thread; return t != null && t.IsAlive && !(tool is ResultTool); } }

        /// <summary>
        /// Command starts the named command, and Settle waits for it to reach its first prompt.
        /// </summary>
        public void Run(string cmd) { Command(cmd); Settle(); }

        /// <summary>
        /// Comma, period and minus are mapped to their Oem keys. Digits and capital letters pass as
        /// their own key codes, because the Keys values for 0–9 and A–Z equal those characters.
        /// Enter then ends the entry.
        /// </summary>
        public void Type(string txt)
        {
            foreach (char c in txt)
                OnKeyDown(new KeyEventArgs(c == ',' ? Keys.Oemcomma : c == '.' ? Keys.OemPeriod : c == '-' ? Keys.OemMinus : (Keys)c));
            OnKeyDown(new KeyEventArgs(Keys.Enter));
            Settle();
        }

        /// <summary>
        /// Converts world coordinates to client pixels through the view's current scale and offset,
        /// so it must be called after any zoom or pan the test depends on.
        /// </summary>
        public Point At(double x, double y) { return FormPoint(new Point3d(x, y, 0)); }
        public void Move(Point p, MouseButtons b = MouseButtons.None) { OnMouseMove(new MouseEventArgs(b, 0, p.X, p.Y, 0)); }

        /// <summary>
        /// Moves first, so hover-based behaviour such as snapping sees the point, then presses and
        /// releases there.
        /// </summary>
        public void Click(Point p, MouseButtons b = MouseButtons.Left)
        {
            Move(p);
            OnMouseDown(new MouseEventArgs(b, 1, p.X, p.Y, 0));
            OnMouseUp(new MouseEventArgs(b, 1, p.X, p.Y, 0));
            Settle();
        }

        /// <summary>
        /// Presses without releasing, so a following Move with the button held becomes a drag.
        /// </summary>
        public void OnMouseDownPublic(Point p, MouseButtons b) { OnMouseDown(new MouseEventArgs(b, 1, p.X, p.Y, 0)); }
        public void Key(Keys k) { OnKeyDown(new KeyEventArgs(k)); Settle(); }
        public void Wheel(Point p, int delta) { OnMouseWheel(new MouseEventArgs(MouseButtons.None, 0, p.X, p.Y, delta)); }
        public void DoubleClick(Point p) { OnMouseDoubleClick(new MouseEventArgs(MouseButtons.Left, 2, p.X, p.Y, 0)); Settle(); }
        /// <summary>
        /// 0x102 is WM_CHAR; passing it straight to WndProc delivers the character the way the
        /// in-place text box's typing arrives, without posting it to the queue.
        /// </summary>
        public void Char(char c) { var m = Message.Create(Handle, 0x102, (IntPtr)c, IntPtr.Zero); WndProc(ref m); }
        /// <summary>
        /// Fits the view to all entities and commits, then waits until the background thread is
        /// gone and ShowEntityS holds as many entities as there are with Visible false.
        /// </summary>
        public void Shown() { ShowAll(); Commit(); Pump(() => SetShowEntityS_Thread == null && ShowEntityS.Count == ToList().Count(e => !e.Visible), 2000); }

        /// <summary>Whether the screen shows something other than the background around a world point.</summary>
        public bool Lit(double x, double y)
        {
            // Renders the whole control and tests a 5 by 5 pixel square centred on the point, so a
            // thin line a pixel or two off the exact point still counts.
            Point p = At(x, y);
            using (Bitmap b = Render())
                for (int i = -2; i <= 2; i++)
                    for (int j = -2; j <= 2; j++)
                        if (b.GetPixel(p.X + i, p.Y + j).ToArgb() != Color.Black.ToArgb())
                            return true;
            return false;
        }

        protected override void Dispose(bool disposing)
        {
            // The form is disposed after the control itself.
            base.Dispose(disposing);
            if (disposing) Form.Dispose();
        }
    }

    public class CanvasTests
    {
        [Fact]
        public void CommandsDrawFromTypedPoints()
        {
            using (var d = new Canvas())
            {
                // Three points give two segments, and the right click in a corner ends the
                // command; the second segment runs from (1000,0) to (1000,1000).
                d.Run("line");
                d.Type("0,0");
                d.Type("1000,0");
                d.Type("1000,1000");
                d.Click(new Point(5, 5), MouseButtons.Right);
                var lines = d.ToList().OfType<DbLine>().ToList();
                Assert.Equal(2, lines.Count);
                Assert.True(lines[1].StartPoint() == new Point3d(1000, 0, 0) && lines[1].EndPoint() == new Point3d(1000, 1000, 0));

                d.Run("polyline");
                d.Type("0,2000");
                d.Type("500,2500");
                d.Type("1000,2000");
                d.Click(new Point(5, 5), MouseButtons.Right);
                var pl = d.ToList().OfType<DbPolyline>().Single();
                Assert.Equal(new[] { new Point2d(0, 2000), new Point2d(500, 2500), new Point2d(1000, 2000) }, pl.GetPoints());

                // Two opposite corners give a closed outline of 1000 × 500 = 500000.
                d.Run("drawrectangle");
                d.Type("2000,0");
                d.Type("3000,500");
                var rect = d.ToList().OfType<DbPolyline>().Last();
                Assert.True(rect.Colsed);
                Assert.Equal(500000, new Polygon(rect.GetPoints()).Area(), 6);

                // The first two points fix the measured span along X, and the third places the
                // dimension line, so the angle is 0.
                d.Run("drawmeasure");
                d.Type("0,-500");
                d.Type("1000,-500");
                d.Type("500,-800");
                var dim = d.ToList().OfType<DbRotatedDim>().Single();
                Assert.Equal(0, dim.Angle, 9);

                // (500,0) lies on the first segment and (2500,500) on the rectangle's top edge,
                // while nothing passes through (500,1000).
                d.Shown();
                Assert.True(d.Lit(500, 0));
                Assert.True(d.Lit(2500, 500));
                Assert.False(d.Lit(500, 1000));
            }
        }
    
        /// <summary>
        /// Adds a line straight to the drawing without running a command.
        /// </summary>
        static DbLine Line(Canvas d, double x1, double y1, double x2, double y2)
        {
            var l = new DbLine(new Point3d(x1, y1, 0), new Point3d(x2, y2, 0));
            d.AddEntity(l);
            return l;
        }

        [Fact]
        public void SelectMoveCopyRotateDeleteExplode()
        {
            using (var d = new Canvas())
            {
                var a = Line(d, 0, 0, 1000, 0);
                var b = Line(d, 0, 500, 1000, 500);
                var c = Line(d, 2000, 0, 2000, 3000);
                // Shown fits the view and refills the visible list before any screen pick is made.
                d.Shown();
                // pick
                d.Click(d.At(500, 0));
                Assert.Equal(new Entity[] { a }, d.SeleEntityS);
                d.Key(Keys.Escape);
                // a window (dragged right) takes what lies inside it, a crossing (left) what it touches
                d.Click(d.At(-100, -100));
                d.Click(d.At(1500, 1000));
                // The lines are sorted by their place in the drawing, so the order within the
                // selection is not asserted.
                Assert.Equal(new Entity[] { a, b }, d.SeleEntityS.OrderBy(e => d.ToList().IndexOf(e)));
                d.Key(Keys.Escape);
                // Dragged right to left, the crossing runs from x = 900 to 2100 and from y = 1000
                // to 2000. It touches c, which runs up to y = 3000, but not a or b, which lie
                // below y = 1000.
                d.Click(d.At(2100, 1000));
                d.Click(d.At(900, 2000));
                Assert.Equal(new Entity[] { c }, d.SeleEntityS);
                // move what is selected
                d.Run("moveentity");
                d.Type("0,0");
                d.Type("100,0");
                Assert.True(c.StartPoint() == new Point3d(2100, 0, 0));
                Assert.Empty(d.SeleEntityS);
                // copy b twice, then end with the right button
                d.Click(d.At(500, 500));
                d.Run("copyentity");
                d.Type("0,0");
                d.Type("0,1000");
                d.Type("0,2000");
                d.Click(new Point(5, 5), MouseButtons.Right);
                Assert.Equal(5, d.Count());
                Assert.True(((DbLine)d.ToList()[4]).StartPoint() == new Point3d(0, 2500, 0));
                // rotate a a quarter turn about its start
                d.Run("rotateentity");
                d.Click(d.At(500, 0));
                d.Click(new Point(5, 5), MouseButtons.Right);
                d.Type("0,0");
                d.Type("90");
                Assert.Equal(0, a.EndPoint().X, 6);
                Assert.Equal(1000, a.EndPoint().Y, 6);
                // Delete erases the selection
                d.Shown();
                d.Click(d.At(2100, 1500));
                d.Key(Keys.Delete);
                Assert.DoesNotContain(c, d.ToList());
                // a polyline explodes into its lines and arcs
                var p = new DbPolyline(new[] { new Point2d(3000, 0), new Point2d(4000, 0) }, 0, false);
                p.AddPoint(new Point2d(4000, 1000));
                d.AddEntity(p);
                p.SetPoint(0, new Point2d(3000, 0));
                d.Shown();
                d.Run("explodeentity");
                d.Click(d.At(3500, 0));
                d.Click(new Point(5, 5), MouseButtons.Right);
                Assert.DoesNotContain(p, d.ToList());
                // Apart from the exploded ones, every remaining line starts left of x = 3000, so
                // the count of 2 is exactly the polyline's two segments.
                Assert.Equal(2, d.ToList().Count(e => e is DbLine && ((DbLine)e).StartPoint().X >= 3000));
            }
        }

        [Fact]
        public void ClicksNearAnEndOrMiddleSnapToIt()
        {
            using (var d = new Canvas())
            {
                Line(d, 0, 0, 1000, 0);
                d.Shown();
                d.Run("line");
                var near = d.At(1000, 0);
                // The cursor sits 4 pixels right of and 3 above the end, 5 pixels away; the click
                // still lands exactly on (1000,0).
                d.Move(new Point(near.X + 4, near.Y - 3));
                d.Click(new Point(near.X + 4, near.Y - 3));
                var mid = d.At(500, 0);
                d.Move(new Point(mid.X - 3, mid.Y + 4));
                // The second click, 5 pixels from the middle, lands on (500,0); Escape then ends
                // the command after that one segment.
                d.Click(new Point(mid.X - 3, mid.Y + 4));
                d.Key(Keys.Escape);
                var l = d.ToList().OfType<DbLine>().Last();
                Assert.True(l.StartPoint() == new Point3d(1000, 0, 0));
                Assert.True(l.EndPoint() == new Point3d(500, 0, 0));
            }
        }

        [Fact]
        public void View3DPaintsFacesFromEachCorner()
        {
            using (var f = new Form { Width = 300, Height = 300 })
            {
                // A 300 by 300 view showing a red box; for each view n from 0 to 4, the centre
                // pixel must be strongly red and the corner pixel black.
                var v = new SnowDraw3D { Dock = DockStyle.Fill };
                f.Controls.Add(v);
                f.Show();
                var box = new Box3d { color = Color.Red };
                v.SetShow(2000);
                v.AddEntityS(new System.Collections.Generic.List<Entity> { box });
                for (int n = 0; n < 5; n++)
                {
                    v.View(n);
                    using (var bm = new Bitmap(v.Width, v.Height))
                    {
                        v.DrawToBitmap(bm, new Rectangle(0, 0, v.Width, v.Height));
                        Assert.True(bm.GetPixel(v.Width / 2, v.Height / 2).R > 100);
                        Assert.Equal(Color.Black.ToArgb(), bm.GetPixel(2, 2).ToArgb());
                    }
                }
                // hidden entities are left out once the view is told
                box.Visible = true;
                // After the Visible change, Created(null) is the call that makes the view rebuild
                // what it draws.
                v.Created(null);
                using (var bm = new Bitmap(v.Width, v.Height))
                {
                    v.DrawToBitmap(bm, new Rectangle(0, 0, v.Width, v.Height));
                    Assert.Equal(Color.Black.ToArgb(), bm.GetPixel(v.Width / 2, v.Height / 2).ToArgb());
                }
            }
        }

        /// <summary>A 1000 cube drawn as 3D views draw: top and bottom faces, side walls.</summary>
        class Box3d : Entity
        {
            /// <summary>
            /// Fills the bottom face, then the walls raised 1000 from it, then the top face after
            /// moving up 1000. The move sits between PushMatrix and PopMatrix so it does not carry
            /// over to later drawing.
            /// </summary>
            public override void Draw(Geometry g)
            {
                var ps = new[] { new Point2d(0, 0), new Point2d(1000, 0), new Point2d(1000, 1000), new Point2d(0, 1000) };
                g.FillPolyline(ps);
                g.FillPolyline(ps, 1000, true);
                g.PushMatrix();
                g.Translated(new Point3d(0, 0, 1000));
                g.FillPolyline(ps);
                g.PopMatrix();
            }
        }

        [Fact]
        public void QueriesFindCrossingsAndBoxes()
        {
            using (var d = new SnowDraw())
            {
                // a half circle below the chord (0,0)-(1000,0), and a circle round (3000,0)
                var arc = new DbPolyline(new Point2d[0]);
                // Bulge 1 on the first vertex makes the segment to the next vertex a half circle
                // of radius 500 about (500,0).
                arc.AddPoint(new Point2d(0, 0), 1);
                arc.AddPoint(new Point2d(1000, 0));
                var c = new DbCircle(new Point3d(3000, 0, 0), 500);
                var es = new System.Collections.Generic.List<Entity> { arc, c };
                // A vertical line through x = 500 meets the half circle only at its lowest point,
                // y = −500, and misses the circle around (3000,0).
                var down = d.Intersect(es, new Line2d(new Point2d(500, 100), Vector2d.YAxis));
                Assert.Equal(-500, down.Single().Y, 6);
                // Along y = 0 the line hits the arc's two ends and the circle at 3000 ± 500.
                var across = d.Intersect(es, new Line2d(new Point2d(0, 0), Vector2d.XAxis)).OrderBy(p => p.X).ToList();
                Assert.Equal(new[] { 0.0, 1000, 2500, 3500 }, across.Select(p => Math.Round(p.X, 6)));
                Point3d lo = new Point3d(), hi = new Point3d();
                // The box spans x from 0 to 3500, and y from the arc's bottom at −500 to the
                // circle's top at 500.
                SnowDraw.GetListBoundingBox(es, ref lo, ref hi);
                Assert.Equal(new[] { 0.0, -500, 3500, 500 }, new[] { lo.X, lo.Y, hi.X, hi.Y }.Select(v => Math.Round(v, 6)));
                // A single bulged segment explodes into a single DbArc.
                var parts = d.ExplodeEntity(arc);
                Assert.IsType<DbArc>(parts.Single());
            }
        }

        [Fact]
        public void UndoAndRedoStepThroughEdits()
        {
            using (var d = new Canvas())
            {
                d.Run("line");
                d.Type("0,0");
                d.Type("1000,0");
                d.Click(new Point(5, 5), MouseButtons.Right);
                var l = (DbLine)d.ToList().Single();
                d.Shown();
                d.Click(d.At(500, 0));
                d.Run("moveentity");
                d.Type("0,0");
                d.Type("0,300");
                // The line is picked again at its moved place, 300 up, before Delete erases it.
                d.Click(d.At(500, 300));
                d.Key(Keys.Delete);
                Assert.Equal(0, d.Count());
                // Each PushRecord steps back one edit, newest first: the delete, then the move,
                // then the line's creation. The line that returns is the same object.
                d.PushRecord();
                Assert.Same(l, d.ToList().Single());
                Assert.Equal(300, l.StartPoint().Y, 6);
                d.PushRecord();
                Assert.Equal(0, l.StartPoint().Y, 6);
                d.PushRecord();
                Assert.Equal(0, d.Count());
                // PopRecord replays the edits forward: the line, then the move to y = 300, then
                // the delete.
                d.PopRecord();
                d.PopRecord();
                Assert.Equal(300, ((DbLine)d.ToList().Single()).StartPoint().Y, 6);
                d.PopRecord();
                Assert.Equal(0, d.Count());
            }
        }

        [Fact]
        public void GripsDragAndTypeNewEnds()
        {
            using (var d = new Canvas())
            {
                var l = Line(d, 0, 0, 1000, 0);
                var p = new DbPolyline(new[] { new Point2d(0, 1000), new Point2d(1000, 1000), new Point2d(1000, 2000) });
                d.AddEntity(p);
                d.Shown();
                d.Click(d.At(500, 0));
                // Selecting the line shows three grips.
                Assert.Equal(3, d.Grips.Count);
                // pick the end grip, then click where it goes
                d.Click(d.At(1000, 0));
                d.Click(d.At(1000, 500));
                Assert.InRange(l.EndPoint().X, 990, 1010);
                Assert.InRange(l.EndPoint().Y, 490, 510);
                Assert.Equal(0, l.StartPoint().X, 6);
                // a polyline's middle vertex, moved by a typed distance toward the mouse
                d.Key(Keys.Escape);
                // Selects p on its first segment and picks up its middle vertex (1000,1000). With
                // the mouse toward (1000,1500), the typed 200 moves the vertex 200 that way, to y
                // = 1200.
                d.Click(d.At(500, 1000));
                d.Click(d.At(1000, 1000));
                d.Move(d.At(1000, 1500));
                d.Type("200");
                Assert.Equal(1200, p.GetPoints()[1].Y, 6);
                // One undo puts the vertex back at y = 1000.
                d.PushRecord();
                Assert.Equal(1000, p.GetPoints()[1].Y, 6);
            }
        }

        [Fact]
        public void ZoomPanAndFit()
        {
            using (var d = new Canvas())
            {
                Line(d, 0, 0, 10000, 5000);
                d.Shown();
                var r = d.ClientRectangle;
                foreach (var q in new[] { d.At(0, 0), d.At(10000, 5000) })
                    Assert.True(r.Contains(q));
                var p = new Point(100, 120);
                // GetPoint and FormPoint convert back and forth to within one pixel, with the
                // round trip landing on the point or one pixel up and left of it.
                var w = d.GetPoint(p);
                Assert.InRange(d.FormPoint(w).X - p.X, -1, 0);
                Assert.InRange(d.FormPoint(w).Y - p.Y, -1, 0);
                // the wheel zooms about the mouse: the point under it stays
                double z = d.ZoomNum;
                // One wheel notch of +120 multiplies ZoomNum by 0.67, and the world point under
                // the mouse moves by less than twice the new ZoomNum.
                d.Wheel(p, 120);
                Assert.Equal(z * 0.67, d.ZoomNum, 9);
                Assert.True((d.GetPoint(p) - w).Length() < 2 * d.ZoomNum);
                // dragging with the middle button moves the drawing with the mouse
                var before = d.FormPoint(new Point3d(0, 0, 0));
                // The middle button is pressed at (200,200) and moved to (260,230) while held, so
                // the origin's screen position moves 60 right and 30 down, within one pixel.
                d.Move(new Point(200, 200));
                d.OnMouseDownPublic(new Point(200, 200), MouseButtons.Middle);
                d.Move(new Point(260, 230), MouseButtons.Middle);
                var after = d.FormPoint(new Point3d(0, 0, 0));
                Assert.InRange(after.X - before.X, 59, 61);
                Assert.InRange(after.Y - before.Y, 29, 31);
            }
        }

        [Fact]
        public void ShowAllPutsWhatWasJustAddedOnTheScreen()
        {
            using (var d = new Canvas())
            {
                // Lets the new window finish its first messages before anything is added.
                Canvas.Pump(() => false, 300);
                d.AddEntity(new DbLine(new Point3d(0, 0, 0), new Point3d(5000, 3000, 0)));
                d.AddEntity(new DbText(new Point3d(0, -500, 0), "Snow", 300, TextAlign.BottomLeft, 0, 1));
                d.ShowAll();
                // no paint, no mouse: what the window shows once the visible list is refilled
                Func<double, double, double, double, bool> seen = (x1, y1, x2, y2) =>
                {
                    // Screen y grows downward, so the top-left corner takes x1 with y2 and the
                    // bottom-right corner takes x2 with y1.
                    Point a = d.PointToScreen(d.At(x1, y2)), b = d.PointToScreen(d.At(x2, y1));
                    using (var bmp = new Bitmap(b.X - a.X + 1, b.Y - a.Y + 1))
                    {
                        using (var g = Graphics.FromImage(bmp))
                            g.CopyFromScreen(a, Point.Empty, bmp.Size);
                        for (int i = 0; i < bmp.Width; i++)
                            for (int j = 0; j < bmp.Height; j++)
                                if (bmp.GetPixel(i, j).ToArgb() != Color.Black.ToArgb())
                                    return true;
                    }
                    return false;
                };
                // The first box holds the line's middle at (2500,1500) and the second box holds
                // the text; the third box lies right of the text and below the line, so it stays
                // empty.
                Canvas.Pump(() => seen(2400, 1400, 2600, 1600) && seen(0, -500, 1000, -200), 2000);
                Assert.True(seen(2400, 1400, 2600, 1600));
                Assert.True(seen(0, -500, 1000, -200));
                Assert.False(seen(3500, -500, 5000, 500));
            }
        }

        [Fact]
        public void SavedDrawingReadsBackTheSame()
        {
            using (var d = new Canvas())
            {
                var l = Line(d, 1, 2, 3, 4);
                l.color = Color.Red;
                l.Layer = "墙";
                var t = new DbText(new Point3d(5, 6, 0), "文字 A", 250, TextAlign.MiddleCenter, 0.5, 0.7);
                d.AddEntity(t);
                var pl = new DbPolyline(new[] { new Point2d(0, 0), new Point2d(10, 0) }, 3, true);
                pl.AddPoint(new Point2d(10, 10), 0.5);
                d.AddEntity(pl);
                d.AddEntity(new DbArc(new Point3d(1, 1, 0), 5, 0.1, 2.0));
                // WriteFile fills an in-memory SnowFile, and its bytes build a new SnowFile that a
                // second canvas reads.
                var f = new SnowFile();
                d.WriteFile(f);
                using (var e = new Canvas())
                {
                    e.ReadFile(new SnowFile(f.ToArray()));
                    var es = e.ToList();
                    // The entity types come back in the order they were written.
                    Assert.Equal(d.ToList().Select(x => x.GetType()), es.Select(x => x.GetType()));
                    var l2 = (DbLine)es[0];
                    Assert.True(l2.StartPoint() == l.StartPoint() && l2.EndPoint() == l.EndPoint());
                    Assert.Equal(Color.Red.ToArgb(), l2.color.ToArgb());
                    Assert.Equal("墙", l2.Layer);
                    var t2 = (DbText)es[1];
                    Assert.Equal(new object[] { "文字 A", 250.0, 0.5, 0.7, 5 }, new object[] { t2.Text, t2.Height, t2.Angle, t2.XScale, t2.Alignment });
                    var p2 = (DbPolyline)es[2];
                    // P_Point(2).C is the 0.5 passed along with the third vertex.
                    Assert.Equal(new object[] { 3.0, true, 0.5 }, new object[] { p2.Width, p2.Colsed, p2.P_Point(2).C });
                    Assert.Equal(2.0, ((DbArc)es[3]).EndAngle);
                    // Entities that are read back belong to the canvas that read them.
                    Assert.Same(e, l2.Doc());
                }
            }
        }

        class Mark : Entity { }

        [Fact]
        public void ReadingAnUnknownEntityTypeFailsInsteadOfMisreadingTheRest()
        {
            using (var d = new SnowDraw())
            {
                // Mark has no reading support, so reading the file is expected to throw
                // TypeLoadException rather than read the line after it from the wrong place.
                d.AddEntity(new Mark());
                d.AddEntity(new DbLine(new Point3d(1, 2, 0), new Point3d(3, 4, 0)));
                var f = new SnowFile();
                d.WriteFile(f);
                using (var e = new SnowDraw())
                    Assert.Throws<TypeLoadException>(() => e.ReadFile(new SnowFile(f.ToArray())));
            }
        }

        [Fact]
        public void PrintingDrawsTheEntitiesOnABitmap()
        {
            using (var d = new Canvas())
            {
                Line(d, 0, 0, 1000, 0);
                d.AddEntity(new DbText(new Point3d(0, -400, 0), "88", 300, TextAlign.BottomLeft, 0, 1));
                using (var bm = new Bitmap(200, 200))
                {
                    using (var g = Graphics.FromImage(bm))
                    {
                        g.Clear(Color.White);
                        // Maps the world window (0,−500)–(1000,500) onto the 200 by 200 bitmap at
                        // 5 units per pixel. The line at y = 0 falls on row 100, and the text from
                        // y = −400 to −100 covers rows 120 to 180, which include row 150.
                        d.PrintingEntity(g, null, new Point2d(0, -500), new Point2d(1000, 500), new Rectangle(0, 0, 200, 200), false, 0, 1, 1);
                    }
                    // white entities print black: the line across the middle (y = 100), the text below it
                    Assert.Equal(Color.Black.ToArgb(), bm.GetPixel(100, 100).ToArgb());
                    Assert.Contains(Enumerable.Range(0, 60), x => bm.GetPixel(x, 150).ToArgb() == Color.Black.ToArgb());
                    // Row 50 is y = 250 in world units, where nothing is drawn.
                    Assert.Equal(Color.White.ToArgb(), bm.GetPixel(100, 50).ToArgb());
                }
            }
        }

        [Fact]
        public void TextIsEditedInPlace()
        {
            using (var d = new Canvas())
            {
                var t = new DbText(new Point3d(0, 0, 0), "AB", 300, TextAlign.BottomLeft, 0, 1);
                d.AddEntity(t);
                Line(d, 0, -1000, 3000, -1000);
                d.Shown();
                // (100,150) lies inside the text's box, which rises 300 from its baseline at y =
                // 0.
                var at = d.At(100, 150);
                d.Click(at);
                d.DoubleClick(at);
                Assert.NotNull(d.textBox);
                Assert.True(t.Visible);
                // the caret stands at the end
                d.Char('\b');
                d.Char('C');
                d.Char('D');
                Assert.Equal("AB", t.Text);
                // Clicking elsewhere ends the edit: the box goes away and the text takes the new
                // value, and one undo brings back AB.
                d.Click(d.At(2500, -500));
                Assert.Null(d.textBox);
                Assert.False(t.Visible);
                Assert.Equal("ACD", t.Text);
                d.PushRecord();
                Assert.Equal("AB", t.Text);
            }
        }
    }
}
