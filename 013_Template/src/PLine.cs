/*
 * Models a 2D segment with its endpoints, direction N and bounding box, and tests it against other
 * segments. The tests cover near-parallel overlap with a minimum gap, duplicate or collinear
 * detection, and strict crossing with an intersection point. Paral is the only method that writes
 * the private Len field, storing the signed perpendicular offset it measured. GetPoint later reads
 * Len from a candidate list, so Paral must have returned true on those candidates first, or their
 * Len is still 0. Draw marks both endpoints with circles in an Editor.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.Collections.Generic;
using Snow;


using System.Linq;

namespace Template
{
    public class PLine
    {
        public Point2d Sp;
        public Point2d Ep;
        public Vector2d N;
        public Bound2d Bound;
        /// <summary>
        /// Signed perpendicular distance to the other segment's start, written by Paral only when
        /// it returns true; 0 until then.
        /// </summary>
        double Len;
        public override string ToString()
        {
            // Projection of the segment vector onto N, that is, the segment's length along its own
            // direction.
            return "" + N * (Ep - Sp);
        }
        public void Draw(Editor doc)
        {
            // Radius-30 markers at both endpoints; only the start marker is colored blue.
            var C1 = new DbCircle(Sp.To3d(), 30);
            C1.color = System.Drawing.Color.Blue;
            var C2 = new DbCircle(Ep.To3d(), 30);


            doc.AddEntity(C1);
            doc.AddEntity(C2);
            C1.Created();
            doc.Draw();
        }
        public PLine()
        {

        }
        public PLine(Point2d sp, Point2d ep)
        {
            Sp = sp;
            Ep = ep;
            N = (Ep - Sp).Normal();
            Bound = new Bound2d(Sp, Ep);
        }
        public PLine(SegmentLine2d SL)
        {
            Sp = SL.StartPoint;
            Ep = SL.EndPoint;
            N = (Ep - Sp).Normal();
            Bound = new Bound2d(Sp, Ep);
        }
        public bool Paral(PLine pl)
        {
            // |N·pl.N| below 0.996 means the directions differ by more than about 5 degrees in
            // either orientation, so the segments are not treated as parallel.
            if (Math.Abs(N * pl.N) < 0.996)
                return false;

            Vector2d Vec1 = pl.Sp - Sp;
            Vector2d vec2 = pl.Ep - Sp;

            // Both endpoints of pl are projected onto this segment's direction, measured from Sp.
            // The shared span is [max(0, min(d1, d2)), min(max(d1, d2), own length)], and it is empty when d3 > d4.
            double d1 = N * Vec1;
            double d2 = N * vec2;
            double v3= N*(Ep-Sp);
            double d3 = Math.Max(0, Math.Min(d1, d2));
            double d4 = Math.Min(Math.Max(d1, d2),v3);

            if (d3 > d4)
                return false;

            // v3 is reused here and now holds pl.Sp's offset across this line. Example: this
            // segment from (0,0) to (100,0) and pl from (20,60) to (80,60) give d3=20 and d4=80,
            // so they overlap, and an offset of size 60, which passes the 50 minimum.
            v3 = this.N.Rotate90() *Vec1;

            if (Math.Abs( v3) < 50)
                return false;

            Len = v3;

            return true;
        }
        public bool IsRemove(PLine pl)
        {
            // The same endpoints in either order, within the tolerances passed to PtSame, count as
            // a duplicate.
            if ((ECommon.PtSame(Sp, pl.Sp, 2) && ECommon.PtSame(Ep, pl.Ep, 2))
                || (ECommon.PtSame(Sp, pl.Ep, 0) && ECommon.PtSame(Ep, pl.Sp, 2)))
                return true;
            if (Math.Abs(N * pl.N) < 0.996)
                return false;
            Vector2d Vec1 = pl.Sp - Sp;
            // Otherwise a nearly parallel segment whose start lies within 5 of this infinite line
            // counts as collinear; overlap along the line is not checked.
            return Math.Abs((N.Rotate90() * Vec1)) <5;
        }
        /// <summary>
        /// Classifies a signed distance as -1, 0 or 1, treating anything within NPoint.TOL as lying
        /// on the line.
        /// </summary>
        int getdist(double v)
        {
            if (Math.Abs(v) < NPoint.TOL)
                return 0;
            if (v < 0)
                return -1;
            return 1;
        }
        public int Intersect(PLine lx, ref Point2d pt)
        {

            Vector2d N1 = N.Rotate90();
            double Dist1 = N1 * (lx.Sp - Sp);
            double Dist2 = N1 * (lx.Ep - Sp);
            int mydir = getdist(Dist1); int lxdir = getdist(Dist2);
            // s1 fails when both lx endpoints lie on this line or strictly on the same side of it;
            // s2 below applies the same test the other way round.
            bool s1 = (mydir != 0 || lxdir != 0) && (mydir <= 0 || lxdir <= 0) && (mydir >= 0 || lxdir >= 0);
            if (!s1)
                return 0;

            N1 = lx.N.Rotate90();
            double Dist3 = N1 * (Sp - lx.Sp);
            double Dist4 = N1 * (Ep - lx.Sp);

            int mydir1 = getdist(Dist3);
            int Lxdir = getdist(Dist4);
            bool s2 =
              (mydir1 != 0 || Lxdir != 0) && (mydir1 <= 0 || Lxdir <= 0) && (mydir1 >= 0 || Lxdir >= 0);
            if (!s2)
            {
                return 0;
            }
            // Returns 0 when the segments touch each other's lines at endpoints in both
            // directions, as at a shared corner.
            if (((mydir == 0 || lxdir == 0)) && ((mydir1 == 0 || Lxdir == 0)))
            {
                return 0;
            }
            // u is the fraction along lx where it meets this line; the earlier checks rule out
            // Dist1 == Dist2. Example: this segment (0,0)-(10,0) and lx (5,-5)-(5,5) give
            // distances of ±5, so u=0.5 and pt=(5,0). pt is written even when the call then
            // returns 0.
            double u = Dist1 / (Dist1 - Dist2);

            pt = lx.Sp + (lx.Ep - lx.Sp) * u;
            bool s3 =
            (mydir > 0 && lxdir < 0) || (mydir < 0 && lxdir > 0);
            bool s4= (mydir1 > 0 && Lxdir < 0) || (mydir1 < 0 && Lxdir > 0);
            // Returns 1 only for a proper crossing, where each segment's endpoints lie strictly on
            // opposite sides of the other.
            if (s3&&s4)
                return 1;
            return 0;
        }
        public Point2d[] GetPoint(List<PLine> LS)
        {
            // Picks the candidate with the smallest |Len|, the nearest parallel measured by Paral;
            // an empty list makes the [0] index throw.
            PLine PL= LS.OrderBy(F => Math.Abs(F.Len)).ToList()[0];
           
            if(PL.Len>0)
            {
                // N with X near 0 or positive puts Sp first when N.Y is positive. A negative X
                // flips that order, and a non-positive Len flips every choice again.
                if (Math.Abs(this.N.X) < 0.0001 || this.N.X >= 0)
                {
                    if (this.N.Y > 0)
                    {
                        return new Point2d[] { Sp, Ep };
                    }
                    else
                    {
                        return new Point2d[] { Ep, Sp };
                    }
                }
                else
                {
                    if (this.N.Y > 0)
                    {
                        return new Point2d[] { Ep, Sp };
                    }
                    else
                    {
                        return new Point2d[] { Sp, Ep };
                    }
                }
            }
            else
            {
                if (Math.Abs(this.N.X) < 0.0001 || this.N.X >= 0)
                {
                    if (this.N.Y > 0)
                    {
                        return new Point2d[] { Ep, Sp };
                    }
                    else
                    {
                        return new Point2d[] { Sp, Ep };
                    }
                }
                else
                {
                    if (this.N.Y > 0)
                    {
                        return new Point2d[] { Sp, Ep };
                    }
                    else
                    {
                        return new Point2d[] { Ep, Sp };
                    }
                }
            }
           
        }
    }

}
