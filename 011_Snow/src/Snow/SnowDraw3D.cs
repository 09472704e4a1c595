/*
 * Shows a list of entities as a shaded 3D view. Each entity draws itself into a FaceGeometry,
 * which records world-space polygons and polylines as Items, and that list is cached until
 * entities are added. Painting projects every point onto the plane facing eye. It sorts items by
 * mean depth along eye so that nearer ones paint over farther ones, fills faces shaded against a
 * fixed light and strokes the rest. View and ShowAll set eye, centre and zoom, which Paint reads.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Snow
{
    /// <summary>
    /// 三维视图: shows entities' faces (FillFace, FillPolyline, side walls) and lines in a
    /// parallel projection from above or from one of the four corners, far faces first.
    /// </summary>
    public class SnowDraw3D : UserControl
    {
        /// <summary>
        /// Entities in the order added; Items() draws them in this order.
        /// </summary>
        List<Entity> EntityS = new List<Entity>();
        /// <summary>
        /// Cached drawing of EntityS; null means Items() must rebuild it on next use.
        /// </summary>
        List<Item> items;
        /// <summary>
        /// Unit direction from the model toward the viewer; (0,0,1) looks straight down.
        /// </summary>
        Vector3d eye = new Vector3d(0, 0, 1);
        /// <summary>
        /// World units per screen pixel; a larger value shows more of the model.
        /// </summary>
        double zoom = 1.0;
        /// <summary>
        /// Projected screen-plane point that is drawn at the middle of the client area.
        /// </summary>
        Point2d centre;

        /// <summary>
        /// One recorded primitive: a filled polygon when Face is set, otherwise an open polyline.
        /// </summary>
        class Item
        {
            public Point3d[] P;
            public Color C;
            public bool Face;
            /// <summary>
            /// Pen width in world units, divided by zoom when painting; faces leave it 0.
            /// </summary>
            public float W;
        }

        /// <summary>Gathers what the entities draw, in world coordinates.</summary>
        class FaceGeometry : WorldGeometry
        {
            public List<Item> Items = new List<Item>();

            /// <summary>
            /// No dimension styles are passed to the base.
            /// </summary>
            public FaceGeometry() : base(null)
            {
            }

            /// <summary>
            /// Carries a local point through the current transform into world space.
            /// </summary>
            Point3d P(Point3d p) { return worldMatrax * p; }

            protected override void Seg(Point2d a, Point2d b)
            {
                // Base segments arrive already flattened to world 2D, so they are lifted to a z
                // taken from the matrix's Element14.
                double z = worldMatrax.Element14;
                Items.Add(new Item { P = new[] { new Point3d(a.X, a.Y, z), new Point3d(b.X, b.Y, z) }, C = mColor, W = 1 });
            }

            protected override void Fill(Point2d[] ring)
            {
                double z = worldMatrax.Element14;
                Items.Add(new Item { P = ring.Select(p => new Point3d(p.X, p.Y, z)).ToArray(), C = mColor, Face = true });
            }

            /// <summary>
            /// Left empty, so text contributes nothing to this view.
            /// </summary>
            protected override void Words(string txt, Point3d pt, double H, double A, double Xz, int alignment)
            {
            }

            /// <summary>
            /// Overrides the base version, which flattens to 2D, so lines keep their z.
            /// </summary>
            public override void DrawLine(Point3d sp, Point3d ep)
            {
                Items.Add(new Item { P = new[] { P(sp), P(ep) }, C = mColor, W = 1 });
            }

            public override void FillFace(Point3d a, Point3d b, Point3d c)
            {
                Items.Add(new Item { P = new[] { P(a), P(b), P(c) }, C = mColor, Face = true });
            }

            public override void DrawCylinder(Point3d sp, Point3d ep, double sr, double er)
            {
                // A cylinder is kept as a line whose width is its start radius, at least 1; the
                // end radius is unused.
                Items.Add(new Item { P = new[] { P(sp), P(ep) }, C = mColor, W = (float)Math.Max(1, sr) });
            }
        }

        public SnowDraw3D()
        {
            // Every paint clears and redraws all items, so double buffering keeps that from
            // flickering.
            DoubleBuffered = true;
            BackColor = Color.Black;
        }

        /// <summary>The model's size, which sets the first zoom.</summary>
        public void SetShow(double len)
        {
            // Client sizes below 1 count as 1 and zoom never drops below 1e-9. Example: len 800 in
            // a 400 by 300 client gives 800 / 300 ≈ 2.67 units per pixel.
            zoom = Math.Max(1e-9, len / Math.Max(1, Math.Min(ClientSize.Width, ClientSize.Height)));
        }

        public void AddEntityS(List<Entity> es)
        {
            // Appending invalidates the cache but does not repaint; ShowAll or Draw must follow.
            EntityS.AddRange(es);
            Created(null);
        }

        public void ForEach(Action<Entity> f)
        {
            EntityS.ForEach(f);
        }

        public void Created(Entity e)
        {
            // The argument is not used; any call just forces Items() to rebuild.
            items = null;
        }

        /// <summary>0 top, 1 south-west, 2 north-west, 3 north-east, 4 south-east</summary>
        public void View(int n)
        {
            // Each row is the x, y lean of one corner view, and n outside 0 to 4 throws. Example:
            // n 1 gives (-1,-1,1), normalised to about (-0.577,-0.577,0.577).
            double[][] d = { new[] { 0.0, 0.0 }, new[] { -1.0, -1.0 }, new[] { -1.0, 1.0 }, new[] { 1.0, 1.0 }, new[] { 1.0, -1.0 } };
            eye = n == 0 ? new Vector3d(0, 0, 1) : new Vector3d(d[n][0], d[n][1], 1).Normal();
            ShowAll();
        }

        List<Item> Items()
        {
            if (items == null)
            {
                FaceGeometry g = new FaceGeometry();
                foreach (Entity e in EntityS)
                    if (!e.Visible)
                    {
                        // Colour is set before each entity draws, so its primitives take that
                        // colour unless the entity sets another.
                        g.SetColor(e.color);
                        e.Draw(g);
                    }
                items = g.Items;
            }
            return items;
        }

        /// <summary>Screen right, screen up and toward the eye.</summary>
        void Axes(out Vector3d r, out Vector3d u)
        {
            // When eye is within about 2.6° of vertical, its product with the Z axis nearly
            // vanishes, so world X is used as screen right.
            r = Math.Abs(eye.Z) > 0.999 ? new Vector3d(1, 0, 0) : (new Vector3d(0, 0, 1) % eye).Normal();
            u = eye % r;
        }

        Point2d Project(Point3d p, Vector3d r, Vector3d u)
        {
            // Dot products with r and u give screen-plane coordinates and the depth along eye is
            // dropped, which makes this a parallel projection.
            Vector3d v = p.ToVector();
            return new Point2d(v * r, v * u);
        }

        public void ShowAll()
        {
            Vector3d r, u;
            Axes(out r, out u);
            List<Point2d> ps = Items().SelectMany(i => i.P).Select(p => Project(p, r, u)).ToList();
            if (ps.Count > 0)
            {
                Bound2d b = new Bound2d(ps);
                centre = new Point2d((b.X1 + b.X2) * 0.5, (b.Y1 + b.Y2) * 0.5);
                // The larger ratio wins, leaving a 10 pixel margin per side. Example: a 1000 by
                // 400 extent in a 520 by 320 client gives max(1000/500, 400/300) = 2 units per
                // pixel.
                zoom = Math.Max((b.X2 - b.X1) / Math.Max(1, ClientSize.Width - 20), (b.Y2 - b.Y1) / Math.Max(1, ClientSize.Height - 20));
                // A zero extent, such as a single point, gives zoom 0, which is reset to 1 so
                // Paint never divides by it.
                if (zoom <= 0)
                    zoom = 1.0;
            }
            Draw();
        }

        public void Draw()
        {
            // Paints at once, outside the paint cycle, and only when a window handle exists.
            if (IsHandleCreated && !IsDisposed)
                using (Graphics g = CreateGraphics())
                    Paint(g);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Paint(e.Graphics);
        }

        void Paint(Graphics g)
        {
            g.Clear(BackColor);
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            Vector3d r, u;
            Axes(out r, out u);
            Func<Point3d, PointF> S = p =>
            {
                Point2d q = Project(p, r, u);
                // Screen y grows downward, so the projected y offset is subtracted.
                return new PointF((float)(ClientSize.Width * 0.5 + (q.X - centre.X) / zoom), (float)(ClientSize.Height * 0.5 - (q.Y - centre.Y) / zoom));
            };
            // Ascending depth along eye draws the farthest items first so nearer ones cover them.
            foreach (Item i in Items().OrderBy(i => i.P.Average(p => p.ToVector() * eye)))
            {
                PointF[] ps = i.P.Select(S).ToArray();
                if (i.Face && ps.Length > 2)
                {
                    // shade by how squarely the face meets a light from above and the south-west
                    Vector3d n = ((i.P[1] - i.P[0]) % (i.P[2] - i.P[0])).Normal();
                    // k runs from 0.4 to 1, and Abs makes both windings shade the same. Example: a
                    // flat face with normal (0,0,1) gets 0.4 + 0.6 × 0.81 ≈ 0.886, so red 200
                    // becomes 177.
                    double k = 0.4 + 0.6 * Math.Abs(n * new Vector3d(-0.3, -0.5, 0.81));
                    using (Brush b = new SolidBrush(Color.FromArgb((int)(i.C.R * k), (int)(i.C.G * k), (int)(i.C.B * k))))
                        g.FillPolygon(b, ps);
                    // Only faces of four or more points get a dim grey outline; triangles are
                    // filled alone.
                    if (ps.Length > 3)
                        g.DrawPolygon(Pens.DimGray, ps);
                }
                else if (ps.Length > 1)
                    using (Pen p = new Pen(i.C, Math.Max(1f, i.W / (float)zoom)))
                        g.DrawLines(p, ps);
            }
        }
    }
}
