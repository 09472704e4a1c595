/*
 * A segment between two 3D points that gives its direction and midpoint, projects a point onto its
 * line, and intersects two lines by solving in one coordinate projection.
 */
using System;

namespace Snow
{
    /// <summary>
    /// 线段
    /// </summary>
    public struct SegmentLine3d
    {
        public Point3d StartPoint;
        public Point3d EndPoint;

        public SegmentLine3d(Point3d sp, Point3d ep)
        {
            StartPoint = sp;
            EndPoint = ep;
        }

        public Vector3d Vector()
        {
            return EndPoint - StartPoint;
        }

        public Point3d LatelyPoint(Point3d pt)
        {
            // Projects pt onto the infinite line through StartPoint. The unit direction dotted
            // with pt - StartPoint is the signed distance along the line, with no clamping to the
            // ends; for example, (0,0,0)-(2,0,0) with pt (5, 3, 0) gives (5, 0, 0). A zero-length
            // segment yields StartPoint.
            var nm = Vector().Normal();
            var ptba = pt - StartPoint;
            var nma = nm * ptba;
            var psma = nm * nma;
            return StartPoint + psma;
        }

        public Point3d MidPoint()
        {
            return new Point3d(StartPoint.X + (EndPoint.X - StartPoint.X) * 0.5,
                StartPoint.Y + (EndPoint.Y - StartPoint.Y) * 0.5,
                StartPoint.Z + (EndPoint.Z - StartPoint.Z) * 0.5);
        }

        /// <summary>
        /// 获取交点
        /// </summary>
        public bool IntersectPoint(SegmentLine3d L, ref Point3d outpt)
        {
            var lx1 = StartPoint;
            var lqldz = Vector().Normal();
            var lx2 = L.StartPoint;
            var lqlmj = L.Vector().Normal();
            double k;
            // k is the distance along this line's unit direction. It is solved from the XY
            // projection when the 2D cross product of the two directions exceeds 1e-5 in
            // magnitude, else from XZ, else from YZ. For example, (0,0,0)-(2,0,0) against
            // (1,-1,0)-(1,1,0) gives k = -1 / -1 = 1 and the point (1, 0, 0).
            if (Math.Abs(lqldz.Y * lqlmj.X - lqldz.X * lqlmj.Y) > 1.0e-5)
            {
                k = (-StartPoint.Y * lqlmj.X + lx2.Y * lqlmj.X + lqlmj.Y * StartPoint.X - lqlmj.Y * lx2.X) / (lqldz.Y * lqlmj.X - lqldz.X * lqlmj.Y);
            }
            else if (Math.Abs(-lqldz.X * lqlmj.Z + lqldz.Z * lqlmj.X) > 1.0e-5)
            {
                k = -(-lqlmj.Z * StartPoint.X + lqlmj.Z * lx2.X + lqlmj.X * StartPoint.Z - lqlmj.X * lx2.Z) / (-lqldz.X * lqlmj.Z + lqldz.Z * lqlmj.X);
            }
            else if (Math.Abs(-lqldz.Z * lqlmj.Y + lqldz.Y * lqlmj.Z) > 1.0e-5)
            {
                k = (lx1.Z * lqlmj.Y - lx2.Z * lqlmj.Y - lqlmj.Z * lx1.Y + lqlmj.Z * lx2.Y) / (-lqldz.Z * lqlmj.Y + lqldz.Y * lqlmj.Z);
            }
            else
            {
                // The directions are parallel or degenerate in all three projections; outpt is
                // left untouched.
                return false;
            }
            // The result lies on this segment's infinite line, and neither segment's ends bound
            // it.
            var ll = lqldz * k;
            var lxl = StartPoint + ll;
            outpt = lxl;
            return true;
        }
    }
}
