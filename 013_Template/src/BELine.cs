/*
 * Keeps a closed polygon as a list of points, each carrying a flag, and lets the editor draw it,
 * drag its vertices through grips, save and load it, and reshape it when grid cells change size.
 * Edges run from each point to the next, and the last point joins back to the first. A flagged
 * point draws its outgoing edge in green, and GetLine can leave that edge out.
 * ProFileNet.ReceiveInput calls UpdatePt on every polygon in the document when one grid length
 * changes, and drops those that report fewer than three points. ELine turns an edge into start,
 * end, direction, length and midpoint, and myPoint holds the per-point rules for deleting,
 * shifting and scaling coordinates.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Snow;
using System.Drawing;

namespace Template
{
    public class BELine : Entity
    {
        /// <summary>
        /// Point order defines the polygon; myPoint is a struct, so any change to an element must
        /// be made on a copy and written back by index, as SetUse, MovePt and UpdatePt do.
        /// </summary>
        List<myPoint> _pts = new List<myPoint>();
        public List<Point2d> Pts()
        {
            // Returns positions only, dropping the flags.
            return _pts.Select(F => F.PT).ToList();
        }
        public Point2d this[int p]
        {
            get
            {
                return _pts[p].PT;
            }
        }
        public void Add(Point2d P)
        {
            _pts.Add(new myPoint(P));
        }
        public BELine() { }
        public BELine(Point2d sp, Point2d ep)
        {
            Add(sp);
            Add(ep);
            color = Color.White;
        }
        public Bound2d Bound
        {
            get
            {
                // Grows the box from the first vertex, so an empty polygon throws here because
                // _pts[0] is read unconditionally.
                Bound2d b = new Bound2d(_pts[0].PT);
                for (int i = 1; i < _pts.Count; i++)
                    b.Add(_pts[i].PT);
                return b;
            }
        }
        public override void Draw(Geometry g)
        {
            Point2d e = default(Point2d);
            for (int i = 0; i < _pts.Count; i++)
            {
                // The last vertex pairs with the first, so n points draw n edges and close the
                // shape.
                e = i == _pts.Count - 1 ? _pts[0].PT : _pts[i + 1].PT;
                // The flag on the starting vertex decides the colour of its outgoing edge.
                g.SetColor(_pts[i].PP ? Color.Green : color);
                g.DrawLine(_pts[i].PT, e);
            }
        }
        public void DrawGraphics(Graphics g, Vector2d v, float z)
        {
            Point2d e = default(Point2d);
            for (int i = 0; i < _pts.Count; i++)
            {
                e = i == _pts.Count - 1 ? _pts[0].PT : _pts[i + 1].PT;
                // Points are shifted by v, scaled by z and have Y negated; e.g. (100,50) with
                // v=(0,0) and z=0.5 is drawn at (50,-25).
                Point2d p1 = _pts[i].PT - v;
                Point2d p2 = e - v;
                g.DrawLine(_pts[i].PP ? Pens.Green : Pens.Red, (float)p1.X * z, -(float)p1.Y * z,
                 (float)p2.X * z, -(float)p2.Y * z);
            }
        }
        public override void GetGripPoints(List<Grip> grips)
        {
            Point2d e = default(Point2d);
            for (int i = 0; i < _pts.Count; i++)
            {
                e = i == _pts.Count - 1 ? _pts[0].PT : _pts[i + 1].PT;
                Vector2d v = (e - _pts[i].PT) * 0.5;
                Point2d hp = _pts[i].PT + v;
                // Each vertex gives two grips: a ProGrip at the midpoint of its outgoing edge,
                // tagged with the vertex index, and a plain Grip on the vertex whose data array
                // carries the index in slot 1 and that midpoint in slot 2 for MoveGripPoints.
                grips.Add(new ProGrip(this, hp.To3d(), i));
                grips.Add(new Grip(this, _pts[i].PT.To3d(), new object[] { 1, i, hp }));
            }
        }
        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            // Expects the object array built in GetGripPoints; slot 0 is not read.
            object[] o = g.Data as object[];
            int v = (int)o[1];
            myPoint p = _pts[v];
            Point2d sp = (Point2d)o[2];
            // p is a copy of the struct, so moving it does not touch the list until it is written
            // back.
            p.PT += offset.To2d();
            // Dropping the vertex onto its edge midpoint inserts a new vertex there instead; p is
            // not written back in this branch, so the dragged vertex stays where it was.
            if (ECommon.PtSame(p.PT, sp, 3))
            {
                _pts.Insert(v + 1, new myPoint(sp));
            }
            else
            {
                // Otherwise, vertices that now coincide with the moved position are removed, and v
                // is lowered for each removal before it so it still names the dragged vertex.
                var ll = _pts.Where(F => ECommon.PtSame(F.PT, p.PT, 2)).ToList();
                if (ll.Count > 0)
                    foreach (var item in ll)
                    {
                        var n = _pts.IndexOf(ll[0]);
                        if (n > -1 && n != v)
                        {
                            _pts.RemoveAt(n);
                            if (n < v)
                            {
                                v--;
                            }
                        }
                    }
                // Writes the moved copy back at the possibly shifted index.
                _pts[v] = p;
            }
        }
        /// <summary>
        /// Nums holds new length, old length and interval start, as built in
        /// ProFileNet.ReceiveInput; Ints is the interval [start, end] on the axis chosen by IsX. A
        /// new length of zero deletes the interval: points inside are removed, points beyond shift
        /// back by the old length, and true is returned when fewer than three points remain.
        /// Otherwise points are stretched by k = new/old.
        /// </summary>
        public bool UpdatePt(double[] Ints, bool IsX, double[] Nums)
        {
            if (Nums[0] == 0)
            {
                for (int i = 0; i < _pts.Count; i++)
                {
                    myPoint p = _pts[i];
                    // RemoveAt with i-- keeps the loop on the element that slid into slot i; kept
                    // points are written back because IsDel may have shifted them.
                    if (p.IsDel(Ints, IsX, Nums[1])) _pts.RemoveAt(i--);
                    else _pts[i] = p;
                }
                //小于3线无效
                return _pts.Count < 3;
            }
            else
            {
                // Example: interval [500,1000] resized from 500 to 1000 gives k=2, so X=750 moves
                // to (750-500)*2+500=1000 and X=1200 moves by the difference to 1700.
                float k = (float)Nums[0] / (float)Nums[1];
                for (int i = 0; i < _pts.Count; i++)
                {
                    myPoint p = _pts[i];
                    // IsIn returns false only for points at or below the interval start, which
                    // stay unchanged.
                    if (p.IsIn(Ints, IsX, Nums, k))
                        _pts[i] = p;
                }
            }
            return false;
        }
        /// <summary>
        /// Walks each unflagged vertex with the next two, wrapping round. When the directions
        /// meeting at the middle point are almost parallel, it removes that middle point unless it
        /// is flagged. i-- repeats the test from the same vertex, so a run of collinear points
        /// collapses to its ends.
        /// </summary>
        public void SetParal()
        {
            for (int i = 0; i < _pts.Count; i++)
            {
                if (_pts[i].PP) continue;
                Point2d sp = _pts[i].PT;
                Point2d ep = i == _pts.Count - 1 ? _pts[0].PT : _pts[i + 1].PT;
                Point2d pp = default(Point2d);
                // pp is the point after ep: i+2 normally, index 1 when i is the last vertex, and
                // index 0 when i is next to last.
                if (i < _pts.Count - 2) pp = _pts[i + 2].PT;
                else if (i == _pts.Count - 1) pp = _pts[1].PT;
                else pp = _pts[0].PT;
                Vector2d v1 = (ep - sp).Normal();
                Vector2d v2 = (ep - pp).Normal();
                // Above 0.996 for the absolute product of the two Normal() directions, the three
                // points count as lying on one line.
                if (Math.Abs(v2 * v1) > 0.996)
                {
                    //前后重合
                    if (i < _pts.Count - 2 && !_pts[i + 1].PP)
                    {
                        // Each branch removes the vertex that ep came from: i+1, index 0 after
                        // wrap-around, or the last index.
                        _pts.RemoveAt(i + 1);
                        i--;
                    }
                    else if (i == _pts.Count - 1 && !_pts[0].PP)
                    {
                        _pts.RemoveAt(0);
                        i--;
                    }
                    else if (i == _pts.Count - 2 && !_pts[_pts.Count - 1].PP)
                    {
                        _pts.RemoveAt(_pts.Count - 1);
                        i--;
                    }
                }
            }
        }
        /// <summary>
        /// Toggles one vertex's flag; the copy-and-write-back is needed because the list holds
        /// structs.
        /// </summary>
        public void SetUse(int P)
        {
            myPoint pt = _pts[P];
            pt.PP = !pt.PP;
            _pts[P] = pt;
        }
        public void MovePt(int P, Point2d pt)
        {
            myPoint p = _pts[P];
            p.PT = pt;
            _pts[P] = p;
        }
        /// <summary>
        /// Inserts after P, so the new point splits the edge that starts at vertex P.
        /// </summary>
        public void InsertPt(int P, Point2d pt)
        {
            _pts.Insert(P + 1, new myPoint(pt));
        }
        public override void WriteFiele(SnowFile f)
        {
            // Base-class data goes before the polygon so ReadFiele reads both back in the same
            // order.
            base.WriteFiele(f);
            WriteFile(f);
        }
        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            ReadFile(f);
        }
        /// <summary>
        /// Layout: an Int16 zero, the Int32 point count, then each point as written by
        /// myPoint.Write.
        /// </summary>
        public void WriteFile(SnowFile f)
        {
            f.WriteInt16(0);
            f.WriteInt32(_pts.Count);
            _pts.ForEach(F => F.Write(f));
        }
        public void ReadFile(SnowFile f)
        {
            // The leading Int16 is read and discarded.
            f.ReadInt16();
            int n = f.ReadInt32();
            // Replaces the current points rather than appending to them.
            _pts = new List<myPoint>();
            for (int i = 0; i < n; i++)
            {
                _pts.Add(myPoint.Read(f));
            }
        }

        /// <summary>
        /// Moves every vertex whose Y exactly equals the current maximum to height H, e.g. both top
        /// corners of a rectangle; Max throws on an empty polygon.
        /// </summary>
        public void UpdateH(double H)
        {
            //取Y最大值
            double b = _pts.Max(F => F.PT.Y);
            for (int i = 0; i < _pts.Count; i++)
            {
                myPoint p = _pts[i];
                if (p.PT.Y == b)
                {
                    p.PT.Y = H;
                    _pts[i] = p;
                }
            }
        }
        public double GetH()
        {
            // Returns the top Y only for four-point polygons whose every edge passes IsAngle
            // against the following edge, wrapping round; otherwise -1.
            if (_pts.Count != 4) return -1;
            var n = GetLine();
            for (int i = 0; i < n.Count; i++)
            {
                ELine el = i == n.Count - 1 ? n[0] : n[i + 1];
                if (!el.IsAngle(n[i])) return -1;
            }
            return _pts.Max(F => F.PT.Y);
        }
        /// <summary>
        /// Loads only the polygon part written by WriteFile, not base-class data.
        /// </summary>
        public BELine(SnowFile f) 
        {
            color = Color.White;
            ReadFile(f); 
        }
        public List<int> GetInts(double X)
        {
            // One entry per distinct ECommon._1 result of each vertex's X offset from X.
            return _pts.Select(F => ECommon._1(F.PT.X - X)).Distinct().ToList();
        }

        /// <summary>
        /// Builds a stepped polygon starting at the origin: each entry in Xlen adds a flagged point
        /// at height Ylen[0]*(i+1) and one Xlen[0] to its right, flagged only on the last step.
        /// Example: Xlen {300,300} and Ylen {150} give (0,0), (0,150), (300,150), (300,300),
        /// (600,300).
        /// </summary>
        public static BELine CreateBELine(List<double> Xlen, List<double> Ylen, int BanHou)
        {
            List<myPoint> _pts = new List<myPoint> { new myPoint(new Point2d(0, 0), false) };
            for (int i = 0; i < Xlen.Count; i++)
            {
                double y = Ylen[0] * (i + 1);
                double x = Xlen[i] * (i);
                myPoint p1 = new myPoint(new Point2d(x, y), true);
                _pts.Add(p1);
                myPoint p2 = new myPoint(new Point2d(x + Xlen[0], y));
                if (i == Xlen.Count - 1) p2.PP = true;
                _pts.Add(p2);
            }
            //加首尾处理
            SegmentLine2d bline = new SegmentLine2d(_pts[0].PT, _pts.Last().PT);
            // The line from the first to the last point is offset by BanHou along its negated
            // Normal(), and vertical lines through those two points meet the offset line to give
            // the new first and last vertices.
            Vector2d v = bline.Normal() * -BanHou;
            Line2d hsp = new Line2d(bline.StartPoint, Vector2d.YAxis);
            bline = new SegmentLine2d(bline.StartPoint + v, bline.EndPoint + v);
            Point2d sp = hsp.IntersectPoint(new Line2d(bline));
            hsp = new Line2d(_pts.Last().PT, Vector2d.YAxis);
            Point2d ep = hsp.IntersectPoint(new Line2d(bline));

            _pts.Insert(0, new myPoint(sp, true));
            _pts.Add(new myPoint(ep, false));
            // h is the truncated negation of the new start's Y and is inserted at the front of the
            // caller's Ylen list; every point is lifted by h, so for sp.Y = -120 the shape starts
            // at Y = 0.
            int h = (int)-sp.Y;
            Ylen.Insert(0, h);
            for (int i = 0; i < _pts.Count; i++)
            {
                myPoint p = _pts[i];
                p.PT.Y += h;
                _pts[i] = p;
            }

            // The initializer sets the private list directly, bypassing Add.
            return new BELine { _pts = _pts.ToList() };
        }
        /// <summary>
        /// With isP true, edges that start at a flagged vertex are left out; the list includes the
        /// closing edge from the last vertex to the first.
        /// </summary>
        public List<ELine> GetLine(bool isP = false)
        {
            List<ELine> eLines = new List<ELine>();
            Point2d ep = default(Point2d);
            for (int i = 0; i < _pts.Count; i++)
            {
                ep = i == _pts.Count - 1 ? _pts[0].PT : _pts[i + 1].PT;
                if (isP && _pts[i].PP) continue;
                eLines.Add(new ELine(_pts[i].PT, ep));
            }
            return eLines;
        }
        /// <summary>
        /// GetPoint callback: the last vertex follows the cursor.
        /// </summary>
        private static void __MovePolyline(Entity e, Point3d pt)
        {
            BELine spl = (BELine)e;
            int n = spl._pts.Count;

            spl._pts[n - 1] = new myPoint(pt);
        }
        /// <summary>
        /// After a start point, the polygon holds that point twice so the second copy can follow
        /// the cursor, and each accepted point is appended and becomes the new moving point. Any
        /// non-Normal result ends input and drops the moving point. The polygon is added only if
        /// more than two points remain, inside the StartRecord/EndRecord pair.
        /// </summary>
        public static void __DrawBELine(object dc)
        {
            Editor sd = (Editor)dc;
            sd.ClearSeleEntityS();

            PromptPointResult pr = sd.GetPoint("指定起点");
            // Cancelling the first prompt returns before any record is started.
            if (pr.Status != PromptStatus.Normal) return;
            Point2d ptB = pr.Value.To2d();

            BELine spl = new BELine(ptB, ptB);
            sd.StartRecord();
            while (true)
            {
                pr = sd.GetPoint("指下一点", spl, __MovePolyline);
                if (pr.Status == PromptStatus.Normal)
                {
                    spl.Add(pr.Value.To2d());
                }
                else
                {
                    spl._pts.RemoveAt(spl._pts.Count - 1);
                    if (spl._pts.Count > 2)
                    {
                        sd.AddEntity(spl);
                        sd.Commit();
                    }

                    break;
                }
            }
            sd.EndRecord();
            sd.Draw();
        }
    }
    /// <summary>
    /// One edge with its direction, integer length and midpoint.
    /// </summary>
    public class ELine
    {
        public Vector2d N;
        public Point2d Mp;
        public Point2d Sp, Ep;
        private int Len;
        public ELine(Point2d sp, Point2d ep)
        {
            Sp = sp;
            Ep = ep;
            var v = ep - sp;
            N = v.Normal();
            // Len is ECommon._1 applied to the product of N with the edge vector.
            Len = ECommon._1(N * v);
            // Mp lies half of Len along N from Sp, so it uses the stored integer length rather
            // than the exact one.
            this.Mp = sp + N * Len * 0.5;
        }
        /// <summary>
        /// Offsets the points by offX with SnowTool.OffsetPolyline and sums the Len of segments
        /// between consecutive points; no closing segment from the last point back to the first is
        /// counted.
        /// </summary>
        public static double GetPtsLen(List<Point2d> Ps, double offX)
        {
            var ps = SnowTool.OffsetPolyline(Ps, offX, 1).ToList();
            List<ELine> eLines = new List<ELine>();
            Point2d ep = default(Point2d);
            for (int i = 0; i < ps.Count - 1; i++)
            {
                ep = i == ps.Count - 1 ? ps[0] : ps[i + 1];
                eLines.Add(new ELine(ps[i], ep));
            }
            return eLines.Sum(F => F.Len);
        }
        public YunSuan GetYS(List<Point2d> Ps, double X)
        {
            // The offset passed on is this edge's midpoint X minus X.
            double dx = this.Mp.X - X;
            return new YunSuan(Len, GetPtsLen(Ps, dx), 1, true);
        }
        public bool IsAngle(ELine el)
        {
            // True when the absolute product of the two directions is below 0.017, the corner test
            // GetH applies to consecutive edges.
            return Math.Abs(N * el.N) < 0.017;
        }
        public static string defaultx = "LL";
    }

    /// <summary>
    /// A vertex position with a flag; as a struct, its mutating methods change only the copy they
    /// are called on.
    /// </summary>
    public struct myPoint
    {
        public Point2d PT;
        public bool PP;
        public myPoint(Point2d pt)
        {
            this.PT = pt;
            this.PP = false;
        }
        public myPoint(Point2d pt, bool f)
        {
            this.PT = pt;
            this.PP = f;
        }
        public myPoint(Point3d pt)
        {
            this.PT = pt.To2d();
            this.PP = false;
        }
        public void Write(SnowFile f)
        {
            // Each point is an Int16 zero, the position, then the flag; Read discards the Int16.
            f.WriteInt16(0);
            f.WritePoint2d(PT);
            f.WriteBool(PP);
        }
        public static myPoint Read(SnowFile f)
        {
            int v = f.ReadInt16();
            return new myPoint(f.ReadPoint2d(), f.ReadBool());
        }
        /// <summary>
        /// Returns true for a coordinate inside (ints[0]+1, ints[1]], meaning delete; a coordinate
        /// past ints[1] moves back by len and false is returned. Example: with ints [500,1000] and
        /// len 500, 800 is deleted, 1200 becomes 700, and 500 and 501 stay.
        /// </summary>
        public bool IsDel(double[] ints, bool isx, double len)
        {
            double v = isx ? PT.X : PT.Y;
            if (v > ints[0] + 1 && v <= ints[1])
            {
                return true;
            }
            else if (v > ints[1])
            {
                v -= len;
                if (isx) PT.X = v;
                else PT.Y = v;
            }
            return false;
        }
        /// <summary>
        /// Nums is new length, old length and interval start, and z is their difference.
        /// Coordinates inside the open interval are scaled about the start by k, and those at or
        /// past its end shift by z, so a point at the end lands where scaling would put it.
        /// Coordinates at or below the start return false unchanged.
        /// </summary>
        public bool IsIn(double[] ints, bool isx, double[] Nums, double k)
        {
            double v = isx ? PT.X : PT.Y;
            double z = Nums[0] - Nums[1];
            if (v <= ints[0]) return false;
            else if (v > ints[0] && v < ints[1])
            {
                v -= Nums[2];
                v *= k;
                v += Nums[2];
            }
            else
            {
                v += z;
            }
            if (isx) PT.X = v;
            else PT.Y = v;
            return true;
        }
        public void MoveY(double Len)
        {
            PT.Y += Len;
        }
        public override string ToString()
        {
            return ECommon.PtToString(PT);
        }
    }
}
