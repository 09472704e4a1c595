/*
 * Models a beam as a polyline whose vertices carry a width, a curvature toward the next vertex and
 * an end-cut angle, and turns that into outline geometry. CreatedEvent walks the vertices and
 * emits a plain line for each step that starts at a zero-width vertex. For each run of widened
 * vertices it builds a chain of straight or arc pieces through Get_LINE, joins them at shared
 * corners, seals both ends and traces the result into a polygon. The result is cached in DATS,
 * which Draw, GetPolygonList, GetLines and GetGripPoints read, so the cache must be rebuilt after
 * the points change. Dragging a corner grip only rewrites the Angle2 of the run's end vertex, and
 * the corners follow once CreatedEvent runs again.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Collections;
using System.Drawing;
using Snow;

namespace BeamLib
{
    public class BeamShape : Entity
    {
        /// <summary>
        /// Vertices in drawing order; null stands for "no points", and AddPoint, RemoveAt and
        /// ReadFiele keep it that way rather than holding an empty array.
        /// </summary>
        private IPoint[] m_points;
        /// <summary>
        /// Geometry cache built by CreatedEvent: each element is either a SegmentLine2d for a thin
        /// step or a PolygonData for one widened run. It is null before the first build and
        /// whenever there are fewer than two points.
        /// </summary>
        private object[] DATS;

        /// <summary>
        /// One beam vertex. Position holds x, y and the curvature of the step that leaves this
        /// vertex. Width and Height describe the section, and Angle2 is the end-cut angle in
        /// radians used when this vertex ends a widened run.
        /// </summary>
        public class IPoint
        {
            public PolyPoint Position;
            public short Width;
            public short Height;
            public float Angle2;

            /// <summary>
            /// A vertex made this way has zero width, so CreatedEvent draws the step leaving it as
            /// a thin line.
            /// </summary>
            public IPoint(double x, double y)
            {
                Position = new PolyPoint(x, y);
                Height = Width = 0;
                Angle2 = 0;
            }

            /// <summary>
            /// Copies every field of pt, so the new vertex carries the same section and cut angle.
            /// </summary>
            public IPoint(IPoint pt)
            {
                Position = pt.Position;
                Width = pt.Width;
                Height = pt.Height;
                Angle2 = pt.Angle2;
            }

            public IPoint(double x, double y, double c, short w)
            {
                Position = new PolyPoint(x, y, c);
                Width = w;
                Height = 0;
                Angle2 = 0;
            }

            /// <summary>
            /// A zero value makes Get_LINE build a straight piece to the next vertex, and any other
            /// value makes it try an arc through ArcSegment.Create.
            /// </summary>
            public Double Curvature
            {
                get { return Position.C; }
                set { Position.C = value; }
            }

            public Point2d Point
            {
                get { return Position.Point(); }
                // Only X and Y are replaced, so the curvature stored in Position survives a move.
                set { Position.X = value.X; Position.Y = value.Y; }
            }

            /// <summary>
            /// Record layout is PolyPoint, Int16 width, Int16 height, float angle, and the private
            /// reading constructor must consume the fields in exactly this order.
            /// </summary>
            public void WriteFiele(SnowFile f)
            {
                f.WritePolyPoint(Position);
                f.WriteInt16(Width);
                f.WriteInt16(Height);
                f.WriteFloat(Angle2);
            }

            private IPoint(SnowFile f)
            {
                Position = f.ReadPolyPoint();
                Width = f.ReadInt16();
                Height = f.ReadInt16();
                Angle2 = f.ReadFloat();
            }

            /// <summary>
            /// Writes a count followed by the records. A null or empty list writes count 0, which
            /// ReadFieleS turns back into null, matching the null-for-empty convention of m_points.
            /// </summary>
            public static void WriteFieleS(IList<IPoint> ps, SnowFile f)
            {
                if (ps == null || ps.Count == 0)
                {
                    f.WriteInt32(0);
                }
                else
                {
                    f.WriteInt32(ps.Count);
                    for (int i = 0; i < ps.Count; i++)
                        ps[i].WriteFiele(f);
                }
            }

            /// <summary>
            /// Any count below 1, including a negative one, yields null and reads no records.
            /// </summary>
            public static IPoint[] ReadFieleS(SnowFile f)
            {
                int c = f.ReadInt32();
                if (c < 1) return null;
                IPoint[] Ps = new IPoint[c];
                for (int i = 0; i < c; i++)
                {
                    Ps[i] = new IPoint(f);
                }
                return Ps;
            }
        }

        /// <summary>
        /// Base of the pieces inside a widened run. Each piece keeps its two vertices plus the four
        /// outline corners: the top side is offset one way from the centre path and the bottom side
        /// the other way. Connect, Seal and the grip code move those corners after construction.
        /// </summary>
        abstract class LINE
        {
            public IPoint StartPoint;
            public IPoint EndPoint;
            //TLINE
            public Point2d TopStartPoint;
            public Point2d TopEndPoint;
            //BLINE
            public Point2d BottomStartPoint;
            public Point2d BottomEndPoint;
            /// <summary>
            /// Index into m_points of the piece's start vertex, set from fa + i in Get_LINE.
            /// </summary>
            public int Id;

            public virtual void Connect(LINE k) { }

            public virtual void Seal(float a, bool isF) { }

            public virtual void GetPS(Polygon ps, bool isZ) { }

            public virtual void MoveGPont(Vector2d v, int id) { }

            public virtual void GetPosition(ref Point2d pt, ref Vector2d v) { }

            public virtual void GetLines(List<Linear2d> ls) { }
        }

        /// <summary>
        /// Straight piece of a widened run. Its top and bottom sides are copies of the centre line
        /// shifted along the rotated direction vector.
        /// </summary>
        class SEGMENT : LINE
        {
            public Line2d Line;

            public SEGMENT(IPoint sp, IPoint ep, double w, int id)
            {
                Line = new Line2d(sp.Point, ep.Point);
                StartPoint = sp;
                EndPoint = ep;

                // The perpendicular of the line direction scaled by the half width; adding it
                // gives the top corners and subtracting it gives the bottom corners.
                Vector2d v = Line.Vector.Rotate90() * w;

                TopStartPoint = sp.Point + v;
                TopEndPoint = ep.Point + v;
                BottomStartPoint = sp.Point - v;
                BottomEndPoint = ep.Point - v;
                Id = id;
            }

            /// <summary>
            /// Line with the centre line's direction passing through the current top start corner,
            /// so it follows that corner after Connect or Seal has moved it.
            /// </summary>
            public Line2d TLine
            {
                get
                {
                    Line2d line = Line; line.Point = TopStartPoint;
                    return line;
                }
            }

            public Line2d BLine
            {
                get
                {
                    Line2d line = Line; line.Point = BottomStartPoint;
                    return line;
                }
            }

            /// <summary>
            /// Miter-joins this piece's end to the start of k by moving the shared corners, so both
            /// pieces' outlines meet without gaps. This runs before Seal in Get_LINE.
            /// </summary>
            public override void Connect(LINE k)
            {
                if (k is SEGMENT)
                {
                    SEGMENT w = (SEGMENT)k;
                    // If the centre lines do not intersect (for example, parallel pieces), the
                    // corners are left as built.
                    if (Line.isIntersect(w.Line))
                    {
                        Point2d p = TLine.IntersectPoint(w.TLine);
                        w.TopStartPoint = TopEndPoint = p;

                        p = BLine.IntersectPoint(w.BLine);
                        w.BottomStartPoint = BottomEndPoint = p;
                    }
                }
                else if (k is ArcSegment)
                {
                    ArcSegment af = (ArcSegment)k;
                    int isf = 0;
                    Point2d[] ps = af.Circle.IntersectPoint(Line);
                    if (ps != null)
                    {
                        // When the centre line meets the circle twice and the second hit is this
                        // piece's end vertex, index 1 is used for the offset intersections too, so
                        // the corner is taken near the real joint.
                        if (ps.Length == 2 && ps[1] == EndPoint.Point) isf = 1;
                        ps = af.TCircle.IntersectPoint(TLine);
                        if (ps != null)
                        {
                            Point2d p = ps.Length == 2 ? ps[isf] : ps[0];
                            af.TopStartPoint = TopEndPoint = p;
                        }
                        ps = af.BCircle.IntersectPoint(BLine);
                        if (ps != null)
                        {
                            Point2d p = ps.Length == 2 ? ps[isf] : ps[0];
                            af.BottomStartPoint = BottomEndPoint = p;
                        }
                    }
                }
            }

            /// <summary>
            /// Cuts the start (isF true) or end of the piece along a line turned a radians from
            /// square. An angle of zero keeps the square cut from the constructor.
            /// </summary>
            public override void Seal(float a, bool isF)
            {
                if (a == 0) return;
                Line2d line = Line;
                line.Vector = line.Vector.Rotate90().Rotate(a);
                // The start cut passes through Line's own point, and the end cut is moved to the
                // end vertex.
                if (!isF) line.Point = EndPoint.Point;

                if (!TLine.isIntersect(line)) return;
                Point2d tp = TLine.IntersectPoint(line);
                Point2d bp = BLine.IntersectPoint(line);

                if (isF)
                {
                    // A cut that would push a start corner beyond the matching end corner along
                    // the piece's direction is rejected, and the piece keeps its previous corners.
                    if (Line.Vector * (tp - Line.Point) > Line.Vector * (TopEndPoint - Line.Point)) return;
                    if (Line.Vector * (bp - Line.Point) > Line.Vector * (BottomEndPoint - Line.Point)) return;
                    TopStartPoint = tp;
                    BottomStartPoint = bp;
                }
                else
                {
                    // Mirror check for the end cut: neither new end corner may fall before its
                    // start corner.
                    if (Line.Vector * (tp - Line.Point) < Line.Vector * (TopStartPoint - Line.Point)) return;
                    if (Line.Vector * (bp - Line.Point) < Line.Vector * (BottomStartPoint - Line.Point)) return;
                    TopEndPoint = tp;
                    BottomEndPoint = bp;
                }
            }

            /// <summary>
            /// Top side is added start to end and bottom side end to start. CreatedEvent calls this
            /// forward over all pieces for the top and backward for the bottom, which yields one
            /// closed loop.
            /// </summary>
            public override void GetPS(Polygon ps, bool isZ)
            {
                if (isZ)
                {
                    ps.Add(TopStartPoint);
                    ps.Add(TopEndPoint);
                }
                else
                {
                    ps.Add(BottomEndPoint);
                    ps.Add(BottomStartPoint);
                }
            }

            /// <summary>
            /// Turns a drag of a start (±1) or end (±2) corner grip into a new cut angle on that
            /// vertex. The sign of id picks top or bottom. The corners themselves are not moved
            /// here.
            /// </summary>
            public override void MoveGPont(Vector2d off, int id)
            {
                Vector2d v, w; double a;
                if (id == 1 || id == -1)
                {
                    v = Line.Vector.Rotate90();
                    w = (id == 1 ? TopStartPoint : BottomStartPoint) + off - StartPoint.Point;
                    // The drag is accepted only while the dragged corner stays on its own side of
                    // the centre line: positive v-projection for top, negative for bottom.
                    if (v * w * id > 0)
                    {
                        a = v.Angle(w);
                        // For a bottom corner the angle is measured from the opposite side, so
                        // subtracting π brings it back near zero.
                        if (id < 0) a -= Math.PI;
                        if (v.Rotate90() * w < 0) a = -a;
                        // Angles under 0.0175 rad snap to a square cut, and the result is clamped
                        // to ±1 rad; a drag giving 1.3 is stored as 1.
                        if (Math.Abs(a) < 0.0175) a = 0;
                        if (Math.Abs(a) > 1) a = a < 0 ? -1 : 1;
                        StartPoint.Angle2 = (float)a;
                    }
                }
                else if (id == 2 || id == -2)
                {
                    v = Line.Vector.Rotate90();
                    w = (id == 2 ? TopEndPoint : BottomEndPoint) + off - EndPoint.Point;
                    // Halving maps ±2 to ±1 so the side test and the π shift below work as in the
                    // start branch.
                    id /= 2;
                    if (v * w * id > 0)
                    {
                        a = v.Angle(w);
                        if (id < 0) a -= Math.PI;
                        if (v.Rotate90() * w < 0) a = -a;
                        if (Math.Abs(a) < 0.0175) a = 0;
                        if (Math.Abs(a) > 1) a = a < 0 ? -1 : 1;
                        EndPoint.Angle2 = (float)a;
                    }
                }
            }

            /// <summary>
            /// Label anchor: the midpoint between the midpoints of the top and bottom sides, with
            /// the piece's direction for the text angle.
            /// </summary>
            public override void GetPosition(ref Point2d pt, ref Vector2d v)
            {
                Point2d t = new SegmentLine2d(TopStartPoint, TopEndPoint).MidPoint();
                Point2d b = new SegmentLine2d(BottomStartPoint, BottomEndPoint).MidPoint();
                pt = new SegmentLine2d(t, b).MidPoint();
                v = Line.Vector;
            }

            /// <summary>
            /// A side whose corners coincide after trimming is skipped, so no zero-length segment
            /// is returned.
            /// </summary>
            public override void GetLines(List<Linear2d> ls)
            {
                if (TopStartPoint != TopEndPoint) ls.Add(new SegmentLine2d(TopStartPoint, TopEndPoint));
                if (BottomStartPoint != BottomEndPoint) ls.Add(new SegmentLine2d(BottomStartPoint, BottomEndPoint));
            }
        }

        /// <summary>
        /// Curved piece of a widened run. Its sides are concentric arcs around Origin with radii
        /// Radius ± the signed half width.
        /// </summary>
        class ArcSegment : LINE
        {
            public Point2d Origin;
            public double Radius;
            public double TopRadius;
            public double BottomRadius;

            /// <summary>
            /// Set when the arc produced by Arc2d.CreatorArc starts somewhere other than the start
            /// vertex. TopArc, BottomArc and GetPS then swap their direction so the outline still
            /// runs from start vertex to end vertex.
            /// </summary>
            public bool isFan;

            public override void GetPS(Polygon ps, bool isZ)
            {
                Point2d[] pt;
                int i;
                if (isZ)
                {
                    // The side is sampled into points for the polygon. If subdivision yields
                    // nothing, the chord between the corners is used instead.
                    pt = TopArc.Subdivision(100);
                    if (pt == null)
                    {
                        ps.Add(TopStartPoint);
                        ps.Add(TopEndPoint);
                        return;
                    }
                    // Subdivision runs in the arc's own direction, so a reversed (isFan) arc is
                    // read backwards to keep the top side going start to end.
                    if (isFan)
                    {
                        for (i = pt.Length - 1; i >= 0; i--)
                        {
                            ps.Add(pt[i]);
                        }
                    }
                    else
                    {
                        for (i = 0; i < pt.Length; i++)
                        {
                            ps.Add(pt[i]);
                        }
                    }
                }
                else
                {
                    pt = BottomArc.Subdivision(100);
                    if (pt == null)
                    {
                        ps.Add(BottomEndPoint);
                        ps.Add(BottomStartPoint);
                        return;
                    }
                    // The bottom side must run end to start, so here the reversed arc is read
                    // forwards and the normal one backwards.
                    if (isFan)
                    {
                        for (i = 0; i < pt.Length; i++)
                        {
                            ps.Add(pt[i]);
                        }
                    }
                    else
                    {
                        for (i = pt.Length - 1; i >= 0; i--)
                        {
                            ps.Add(pt[i]);
                        }
                    }
                }
            }

            ArcSegment(IPoint sp, IPoint ep, Point2d o, double r, double w, bool isfan, int id)
            {
                StartPoint = sp;
                EndPoint = ep;
                Origin = o;
                Radius = r;
                TopRadius = r + w;
                BottomRadius = r - w;
                // Corners are pushed radially from Origin by w. Because Create may negate w, the
                // "top" corners can lie on the inner side of the arc.
                Vector2d v = (sp.Point - o).Normal() * w;
                TopStartPoint = sp.Point + v; BottomStartPoint = sp.Point - v;
                v = (ep.Point - o).Normal() * w;
                TopEndPoint = ep.Point + v; BottomEndPoint = ep.Point - v;
                isFan = isfan;
                Id = id;
            }

            public Circle2d Circle
            {
                get { return new Circle2d(Origin, Radius); }
            }

            public Circle2d TCircle
            {
                get { return new Circle2d(Origin, TopRadius); }
            }

            public Circle2d BCircle
            {
                get { return new Circle2d(Origin, BottomRadius); }
            }

            public Arc2d TopArc
            {
                get
                {
                    double a = (TopStartPoint - Origin).Angle();
                    double b = (TopEndPoint - Origin).Angle();
                    return new Arc2d(Origin, isFan ? b : a, isFan ? a : b, TopRadius);
                }
            }

            public Arc2d BottomArc
            {
                get
                {
                    double a = (BottomStartPoint - Origin).Angle();
                    double b = (BottomEndPoint - Origin).Angle();
                    return new Arc2d(Origin, isFan ? b : a, isFan ? a : b, BottomRadius);
                }
            }

            /// <summary>
            /// Builds an arc piece when the two points and the curvature define an arc. Otherwise
            /// it falls back to a straight piece, so a nonzero curvature does not guarantee an
            /// ArcSegment.
            /// </summary>
            public static LINE Create(IPoint sp, IPoint ep, double c, double w, int id)
            {
                object o = Arc2d.CreatorArc(sp.Point, ep.Point, c);
                if (o != null)
                {
                    Arc2d a = (Arc2d)o;
                    bool isf = a.StartPoint() != sp.Point;
                    // With positive curvature the half width is negated, which makes TopRadius the
                    // smaller radius and keeps "top" on the same side of the path as a straight
                    // piece would.
                    if (c > 0) w *= -1;
                    return new ArcSegment(sp, ep, a.Circle, a.Radius, w, isf, id);
                }
                else
                {
                    return new SEGMENT(sp, ep, w, id);
                }
            }

            /// <summary>
            /// Joins this arc's end to the start of k by moving the shared corners onto the
            /// intersections of the matching offset circles, lines or arcs.
            /// </summary>
            public override void Connect(LINE k)
            {
                if (k is SEGMENT)
                {
                    SEGMENT z = (SEGMENT)k;
                    int isf = 0;
                    Point2d[] ps = Circle.IntersectPoint(z.Line);
                    if (ps != null)
                    {
                        // Two hits whose second lies on the next segment's start vertex mean index
                        // 1 is the joint-side intersection for the offset shapes as well.
                        if (ps.Length == 2 && ps[1] == z.StartPoint.Point) isf = 1;
                        ps = TCircle.IntersectPoint(z.TLine);
                        if (ps != null)
                        {
                            Point2d p = ps.Length == 2 ? ps[isf] : ps[0];
                            z.TopStartPoint = TopEndPoint = p;
                        }
                        ps = BCircle.IntersectPoint(z.BLine);
                        if (ps != null)
                        {
                            Point2d p = ps.Length == 2 ? ps[isf] : ps[0];
                            z.BottomStartPoint = BottomEndPoint = p;
                        }
                    }
                }
                else if (k is ArcSegment)
                {
                    ArcSegment q = (ArcSegment)k;
                    Point2d[] ps = TopArc.IntersectPoint(q.TopArc);
                    if (ps != null)
                    {
                        // The first intersection of the offset arcs is used as the shared corner.
                        Point2d p = ps[0];
                        q.TopStartPoint = TopEndPoint = p;
                    }
                    ps = BottomArc.IntersectPoint(q.BottomArc);
                    if (ps != null)
                    {
                        Point2d p = ps[0];
                        q.BottomStartPoint = BottomEndPoint = p;
                    }
                }
            }

            /// <summary>
            /// Cuts an arc end along a line through the vertex, turned a radians from the radial
            /// direction. When either offset circle misses that line, the end keeps its previous
            /// corners.
            /// </summary>
            public override void Seal(float a, bool isF)
            {
                if (a == 0) return;
                if (isF)
                {
                    Line2d line = new Line2d(Origin, StartPoint.Point), line2 = line;
                    line2.Point = StartPoint.Point; line2.Vector = line.Vector.Rotate(a);
                    object o1 = TCircle.IntersectPoint(line2), o2 = BCircle.IntersectPoint(line2);
                    if (o1 == null || o2 == null) return;
                    Point2d[] p1 = (Point2d[])o1, p2 = (Point2d[])o2;
                    // Last() takes the second intersection when the cut line crosses a circle
                    // twice.
                    TopStartPoint = p1.Last();
                    BottomStartPoint = p2.Last();
                }
                else
                {
                    Line2d l1 = new Line2d(Origin, EndPoint.Point), l2 = l1;
                    l2.Point = EndPoint.Point; l2.Vector = l1.Vector.Rotate(a);
                    object o1 = TCircle.IntersectPoint(l2), o2 = BCircle.IntersectPoint(l2);
                    if (o1 == null || o2 == null) return;
                    Point2d[] p1 = (Point2d[])o1, p2 = (Point2d[])o2;
                    TopEndPoint = p1.Last();
                    BottomEndPoint = p2.Last();
                }
            }

            /// <summary>
            /// Same angle rules as the straight piece, but measured from the radial direction at
            /// the vertex. Any id other than ±1 is treated as an end-corner grip.
            /// </summary>
            public override void MoveGPont(Vector2d off, int id)
            {
                Line2d l1; Vector2d v;
                double a;
                if (id == 1 || id == -1)
                {
                    l1 = new Line2d(Origin, StartPoint.Point);
                    l1.Point = StartPoint.Point; v = (id == 1 ? TopStartPoint : BottomStartPoint) + off - StartPoint.Point;
                    a = l1.Vector.Angle(v);
                    // The inner corner lies against the radius: the bottom one, or the top one when a
                    // positive curvature put the top side inside.
                    if ((id < 0) == (TopRadius > BottomRadius)) a -= Math.PI;
                    // A negative projection on the rotated radius flips the sign, so the direction
                    // of the drag decides whether the stored angle is positive or negative.
                    if (l1.Vector.Rotate90() * v < 0) a = -a;
                    if (Math.Abs(a) < 0.0175) a = 0;
                    if (Math.Abs(a) > 1) a = a < 0 ? -1 : 1;
                    StartPoint.Angle2 = (float)a;
                }
                else
                {
                    l1 = new Line2d(Origin, EndPoint.Point);
                    l1.Point = EndPoint.Point; v = (id == 2 ? TopEndPoint : BottomEndPoint) + off - EndPoint.Point;
                    a = l1.Vector.Angle(v);
                    if ((id < 0) == (TopRadius > BottomRadius)) a -= Math.PI;
                    if (l1.Vector.Rotate90() * v < 0) a = -a;
                    if (Math.Abs(a) < 0.0175) a = 0;
                    if (Math.Abs(a) > 1) a = a < 0 ? -1 : 1;
                    EndPoint.Angle2 = (float)a;
                }
            }

            /// <summary>
            /// Label anchor is the midpoint between the two side-arc midpoints. The text direction
            /// is the tangent there, perpendicular to the radius through the anchor.
            /// </summary>
            public override void GetPosition(ref Point2d pt, ref Vector2d v)
            {
                Point2d t = TopArc.MidPoint();
                Point2d b = BottomArc.MidPoint();
                pt = new SegmentLine2d(t, b).MidPoint();
                v = new Line2d(Origin, pt).Vector.Rotate90();
            }

            public override void GetLines(List<Linear2d> ls)
            {
                if (TopStartPoint != TopEndPoint) ls.Add(TopArc);
                if (BottomStartPoint != BottomEndPoint) ls.Add(BottomArc);
            }
        }

        /// <summary>
        /// Result for one widened run: its pieces, kept for labels, grips and outlines, and the
        /// corrected polygons drawn and returned by GetPolygonList.
        /// </summary>
        class PolygonData
        {
            public LINE[] Lines;
            public PolygonList Polygons;

            public PolygonData(LINE[] ls, PolygonList pls)
            {
                Lines = ls;
                Polygons = pls;
            }
        }

        /// <summary>
        /// Grip tag. Kind 0 is a vertex with Index into m_points. Kinds ±1 and ±2 are the
        /// top/bottom start and end corners of a run, with Index into DATS.
        /// </summary>
        struct GripData
        {
            public int Kind;
            public int Index;

            public GripData(int a, int b)
            {
                Kind = a;
                Index = b;
            }
        }

        public BeamShape()
        {
            m_points = null;
            DATS = null;
        }

        /// <summary>
        /// Grows the array by one on every call and does not clear DATS, so the shape stays as last
        /// built until CreatedEvent runs.
        /// </summary>
        public void AddPoint(IPoint pt)
        {
            if (m_points == null)
            {
                m_points = new IPoint[] { pt };
            }
            else
            {
                int c = m_points.Length;
                Array.Resize(ref m_points, c + 1);
                m_points[c] = pt;
            }
        }

        /// <summary>
        /// Out-of-range indexes and a null array are ignored. Removing the last remaining point
        /// sets m_points back to null. DATS is not rebuilt here either.
        /// </summary>
        public void RemoveAt(int index)
        {
            if (m_points == null || index < 0 || index >= m_points.Length) return;
            if (m_points.Length == 1)
            {
                m_points = null;
                return;
            }
            int n = m_points.Length - 1;
            for (int i = index; i < n; i++)
            {
                m_points[i] = m_points[i + 1];
            }
            Array.Resize(ref m_points, n);
        }

        public int PointCount
        {
            get { if (m_points == null) return 0; else return m_points.Length; }
        }

        /// <summary>
        /// Direct array access; with no points m_points is null, so any index throws.
        /// </summary>
        public IPoint this[int i]
        {
            get { return m_points[i]; }
            set { m_points[i] = value; }
        }

        /// <summary>
        /// The cache is built on demand, but only when it is null. Stale geometry after point edits
        /// is drawn as is.
        /// </summary>
        public override void Draw(Geometry g)
        {
            if (DATS == null) CreatedEvent();
            if (DATS == null) return;
            for (int i = 0; i < DATS.Length; i++)
            {
                if (DATS[i] is SegmentLine2d)
                {
                    SegmentLine2d s = (SegmentLine2d)DATS[i];
                    g.DrawLine(s.StartPoint, s.EndPoint);
                }
                else if (DATS[i] is PolygonData)
                {
                    PolygonData p = (PolygonData)DATS[i];
                    g.DrawPolygonList(p.Polygons, 0);

                    // The run's size label is drawn in red, and then the entity's own colour is
                    // restored for the remaining pieces.
                    g.SetColor(255, 0, 0);
                    DrawLINE(g, p.Lines);
                    g.SetColor(mColor);
                }
            }

        }

        /// <summary>
        /// Collects the polygons of every widened run. It reads DATS as it stands and does not
        /// build it itself.
        /// </summary>
        public PolygonList GetPolygonList()
        {
            if (m_points == null || m_points.Length < 2) return null;
            PolygonList pss = new PolygonList();
            for (int i = 0; i < DATS.Length; i++)
            {
                if (DATS[i] is PolygonData)
                {
                    PolygonData d = (PolygonData)DATS[i];
                    if (d.Polygons != null)
                        pss.AddRange(d.Polygons);
                }
            }
            return pss;
        }

        public List<Linear2d> GetLines()
        {
            if (m_points == null || m_points.Length < 2) return null;
            List<Linear2d> ls = new List<Linear2d>();
            for (int i = 0; i < DATS.Length; i++)
            {
                if (DATS[i] is PolygonData)
                {
                    PolygonData d = (PolygonData)DATS[i];
                    for (int j = 0; j < d.Lines.Length; j++)
                    {
                        d.Lines[j].GetLines(ls);
                    }
                    // Besides both side outlines of each piece, every run gets two end caps
                    // joining its first top/bottom start corners and its last end corners.
                    ls.Add(new SegmentLine2d(d.Lines[0].TopStartPoint, d.Lines[0].BottomStartPoint));
                    ls.Add(new SegmentLine2d(d.Lines.Last().TopEndPoint, d.Lines.Last().BottomEndPoint));
                }
            }
            return ls;
        }

        /// <summary>
        /// The cache is cleared first, so fewer than two points leaves it null.
        /// </summary>
        public override void CreatedEvent()
        {
            DATS = null;
            if (m_points == null || m_points.Length < 2) return;
            List<object> ls = new List<object>();
            for (int i = 0; i < m_points.Length - 1; i++)
            {
                // A zero-width vertex gives a thin centre line to the next vertex, whatever the
                // next vertex's width is.
                if (m_points[i].Width == 0)
                    ls.Add(new SegmentLine2d(m_points[i].Position.Point(), m_points[i + 1].Position.Point()));
                else
                {
                    // Only the width of the run's first vertex is used; the nonzero widths that
                    // follow only extend the run.
                    double w = m_points[i].Width;
                    int fa = i;
                    List<IPoint> pts = new List<IPoint>();
                    pts.Add(m_points[i]);
                    // The run swallows following vertices while their width is nonzero, advancing
                    // i with them. For widths 10,10,0 and a fourth point, the run holds vertices
                    // 0–2 and the loop resumes at vertex 2 with a thin line.
                    for (int j = i + 1; j < m_points.Length - 1; j++)
                    {
                        if (m_points[j].Width == 0) break;
                        pts.Add(m_points[j]);
                        i++;
                    }
                    // The vertex after the last widened one closes the run, so each run has at
                    // least two points and Get_LINE returns at least one piece.
                    pts.Add(m_points[i + 1]);
                    LINE[] LS = Get_LINE(pts, w, fa);
                    Polygon p = new Polygon();
                    int k;
                    for (k = 0; k < LS.Length; k++)
                    {
                        LS[k].GetPS(p, true);
                    }
                    for (k = LS.Length - 1; k >= 0; k--)
                    {
                        LS[k].GetPS(p, false);
                    }
                    // The traced outline goes through Polygon.Correction, and the PolygonList it
                    // returns is what gets stored and drawn.
                    PolygonList pl = p.Correction();

                    ls.Add(new PolygonData(LS, pl));
                }
            }
            DATS = ls.ToArray();
        }

        /// <summary>
        /// Builds the pieces for one run from full width w and the run's first vertex index fa.
        /// Each piece is joined to its predecessor as it is made, and the two outer ends are cut
        /// last so their trimming sees the final corners.
        /// </summary>
        private LINE[] Get_LINE(IList<IPoint> ps, double w, int fa)
        {
            // Pieces are built with half width, offset to each side of the centre path.
            w /= 2.0;
            List<LINE> LS = new List<LINE>();
            LINE k = null;
            for (int i = 0; i < ps.Count - 1; i++)
            {
                LINE l;
                if (ps[i].Curvature == 0)
                {
                    l = new SEGMENT(ps[i], ps[i + 1], w, fa + i);
                }
                else
                {
                    l = ArcSegment.Create(ps[i], ps[i + 1], ps[i].Curvature, w, fa + i);
                }
                if (k != null)
                    k.Connect(l);
                LS.Add(l);
                k = l;
            }
            // The start cut uses the first vertex's Angle2 and the end cut the last vertex's, so
            // inner vertex angles of a run have no effect here.
            LS[0].Seal(ps[0].Angle2, true);
            LS[LS.Count - 1].Seal(ps[ps.Count - 1].Angle2, false);
            return LS.ToArray();
        }

        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            // An Int16 placeholder written after the base data; ReadFiele reads and discards the
            // same field, so both must change together.
            f.WriteInt16(0);
            IPoint.WriteFieleS(m_points, f);
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            f.ReadInt16();
            // Only the points are restored. DATS keeps whatever it held until CreatedEvent runs.
            m_points = IPoint.ReadFieleS(f);
        }

        /// <summary>
        /// Adds a grip on every vertex, then four corner grips per widened run. It reads DATS
        /// without building it, so the cache must be current.
        /// </summary>
        public override void GetGripPoints(List<Grip> grips)
        {
            if (m_points == null || m_points.Length < 2) return;
            for (int i = 0; i < m_points.Length; i++)
            {
                grips.Add(new Grip(this, m_points[i].Position.To3d(), new GripData(0, i)));
            }

            for (int i = 0; i < DATS.Length; i++)
            {
                if (DATS[i] is PolygonData)
                {
                    PolygonData p = (PolygonData)DATS[i];
                    grips.Add(new Grip(this, p.Lines[0].TopStartPoint.To3d(), new GripData(1, i)));
                    grips.Add(new Grip(this, p.Lines[0].BottomStartPoint.To3d(), new GripData(-1, i)));
                    grips.Add(new Grip(this, p.Lines[p.Lines.Length - 1].TopEndPoint.To3d(), new GripData(2, i)));
                    grips.Add(new Grip(this, p.Lines[p.Lines.Length - 1].BottomEndPoint.To3d(), new GripData(-2, i)));
                }
            }
        }

        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            GripData gdt = (GripData)g.Data;
            if (gdt.Kind == 0)
            {
                IPoint pt = m_points[gdt.Index];
                Point3d p = pt.Position.To3d() + offset;
                // Only x and y take the offset; curvature, width and cut angle stay on the vertex.
                pt.Position.X = p.X; pt.Position.Y = p.Y;
                m_points[gdt.Index] = pt;
            }
            else if (gdt.Kind == 1 || gdt.Kind == -1 || gdt.Kind == 2 || gdt.Kind == -2)
            {
                // A missing cache is built before use, because the grip index refers to a DATS
                // entry.
                if (DATS == null) CreatedEvent();
                if (DATS == null) return;
                if (DATS[gdt.Index] is PolygonData)
                {
                    PolygonData d = (PolygonData)DATS[gdt.Index];
                    // Start-corner grips (±1) go to the run's first piece and end-corner grips
                    // (±2) to its last piece, which is where Get_LINE applies the cut angles.
                    if (Math.Abs(gdt.Kind) == 1)
                    {
                        d.Lines[0].MoveGPont(offset.To2d(), gdt.Kind);
                    }
                    else
                    {
                        d.Lines[d.Lines.Length - 1].MoveGPont(offset.To2d(), gdt.Kind);
                    }
                }
            }
        }

        /// <summary>
        /// Moves every vertex through the matrix, keeping curvature and section, and then rebuilds
        /// the geometry so DATS matches.
        /// </summary>
        public override void Transform(Matrax3d m)
        {
            if (m_points == null || m_points.Length == 0) return;
            for (int i = 0; i < m_points.Length; i++)
            {
                IPoint pt = m_points[i];
                Point2d p = pt.Point.Transform(m);
                pt.Position.X = p.X; pt.Position.Y = p.Y;
                m_points[i] = pt;
            }
            CreatedEvent();
        }

        /// <summary>
        /// Labels a run with its first vertex's Width×Height. The text is placed on the middle
        /// piece: with 3 pieces index 1, with 4 pieces index 2.
        /// </summary>
        void DrawLINE(Geometry g, LINE[] LS)
        {
            Point2d p = default(Point2d); Vector2d v = default(Vector2d);
            int i = LS.Length / 2;
            LS[i].GetPosition(ref p, ref v);
            g.DrawString("" + LS[0].StartPoint.Width + "×" + LS[0].StartPoint.Height, p.To3d(), 200, v.Angle(), 0.7, 5);
        }
    }
}
