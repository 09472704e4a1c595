/*
 * Models a 3D polyline with a normal vector, optional hooks at its start and end, and a JBZJ
 * value. The points come from a 3D list, from a 2D list rotated into the normal's plane, or from
 * AddPoint, and they can be edited through a negative-aware indexer. GetPoints puts the left hook
 * points, the body and the right hook points into one list, and Draw renders that list. Cut splits
 * the polyline into pieces of a caller-chosen type. WriteFiele and ReadFiele store the fields in
 * one fixed order that both must share.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using Snow;
using Earth.Steel;

namespace Earth
{
    public class Steel3D : Entity
    {
        Point3d[] mPoints;
        Vector3d mNormal;
        SteelHook mLHook;
        SteelHook mRHook;
        JBZJ mJBZJ;

        [MethodImpl(MethodImplOptions.NoInlining)]
        public Steel3D()
        { }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public Steel3D(IList<Point3d> pts, Vector3d n)
        {
            mNormal = n;
            // With fewer than two points mPoints stays null and Count reports 0.
            if (pts.Count < 2) return;
            mPoints = pts.ToArray();
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public Steel3D(IList<Point2d> pts, Vector3d n)
        {
            mNormal = n;
            if (pts.Count < 2) return;
            // Math.Acos needs n.Z within [-1, 1], so n is expected to be a unit vector; the points
            // are rotated by that angle about an axis built from the Z axis and n.
            var ag = Math.Acos(n.Z);
            var mt = Matrax3d.CreateRotate(Vector3d.ZAxis % n, ag);
            mPoints = new Point3d[pts.Count];
            for (int i = 0; i < pts.Count; i++)
            {
                mPoints[i] = mt * pts[i].To3d();
            }
        }

        public int Count
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return mPoints == null ? 0 : mPoints.Length; }
        }
        public Point3d this[int i]
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                // Negative indices count from the end: -1 is the last point and -2 the one before
                // it.
                if (i < 0) i = mPoints.Length + i;
                return mPoints[i];
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                if (i < 0) i = mPoints.Length + i;
                mPoints[i] = value;
            }
        }
        public Vector3d Normal
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return mNormal; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { mNormal = value; }
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void Draw(Geometry g)
        {
            // Fewer than two points, including a null array, draws nothing.
            if (Count < 2) return;
            Geometry.DrawCylinderPolyline(g, this.GetPoints(), 10, 20);
        }
        public SteelHook LHook
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return mLHook; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { mLHook = value; }
        }
        public SteelHook RHook
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return mRHook; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { mRHook = value; }
        }
        public JBZJ JBZJ
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return mJBZJ; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { mJBZJ = value; }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public T[] Select<T>(Func<Point3d, T> selector)
        {
            var t = new T[Count];
            for (int i = 0; i < Count; i++)
            {
                t[i] = selector(mPoints[i]);
            }
            return t;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public List<Point3d> GetPoints()
        {
            var pts = new List<Point3d>();
            if (mLHook != null)
            {
                // The direction passed to each hook points outward, from the second point to the
                // first here and from the second-to-last to the last point below. Any set hook
                // therefore needs at least two body points.
                mLHook.GetPoints(pts, mPoints[0], (mPoints[0] - mPoints[1]).Normal(), mNormal, true);
            }

            // The left hook's points are appended first, so they come before the body points in
            // the list.
            pts.AddRange(mPoints);

            if (mRHook != null)
            {
                mRHook.GetPoints(pts, this[-1], (this[-1] - this[-2]).Normal(), mNormal, false);
            }
            return pts;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public T[] Cut<T>(params int[] ps)
        {
            // Fewer than three points leaves no interior index to cut at, so null is returned.
            if (mPoints == null || mPoints.Length < 3)
                return null;
            List<T> ss = new List<T>();
            Func<int, int, T> cf = (st, et) =>
            {
                var newpts = new Point3d[et - st + 1];
                Array.Copy(mPoints, st, newpts, 0, (et - st + 1));
                var dt = typeof(T);
                // T must be Steel3D or a type derived from it, since the new object is cast to
                // Steel3D; the true argument also allows a non-public parameterless constructor.
                var old = Activator.CreateInstance(dt, true);
                var n = (Steel3D)old;
                n.mPoints = newpts;
                n.mNormal = mNormal;
                // Only the first piece gets a copy of the left hook and only the last piece a copy
                // of the right hook.
                if (mLHook != null && st == 0) n.mLHook = mLHook.Clone();
                if (mRHook != null && et == mPoints.Length - 1) n.mRHook = mRHook.Clone();
                n.mJBZJ = mJBZJ;
                return (T)old;
            };
            for (int i = 0; i < ps.Length; i++)
            {
                // Negative cut indices count from the end, and the caller's array is changed in
                // place.
                if (ps[i] < 0) ps[i] += mPoints.Length;
            }
            int first = 0;
            for (int i = 1; i < mPoints.Length - 1; i++)
            {
                // Indices are visited in ascending order, so the order of ps and any duplicate
                // indices have no effect; the first and last point are never cut points.
                if (ps.Contains(i) && i > 0 && i < mPoints.Length - 1)
                {
                    // Neighbouring pieces share the cut point: cutting five points at index 2
                    // gives points 0 to 2 and 2 to 4.
                    ss.Add(cf(first, i));
                    first = i;
                }
            }
            if (ss.Count == 0) return null;
            ss.Add(cf(first, mPoints.Length - 1));
            return ss.ToArray();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            // The leading zero byte is read back and not checked by ReadFiele; the fields after it
            // must keep this order.
            f.WriteByte(0);
            f.WritePoint3dArray(mPoints);
            f.WriteVector3d(mNormal);
            mJBZJ.Write(f);
            f.WriteByte((byte)(mLHook == null ? 0 : 1));
            if (mLHook != null) mLHook.Write(f);
            f.WriteByte((byte)(mRHook == null ? 0 : 1));
            if (mRHook != null) mRHook.Write(f);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            var ever = f.ReadByte();
            mPoints = f.ReadPoint3dArray();
            mNormal = f.ReadVector3d();
            mJBZJ = JBZJ.Read(f);
            ever = f.ReadByte();
            // Each hook comes after a presence byte, and a zero there means no hook data follows.
            mLHook = ever == 0 ? null : SteelHook.Read(f);
            ever = f.ReadByte();
            mRHook = ever == 0 ? null : SteelHook.Read(f);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void Transform(Matrax3d m)
        {
            if (mPoints == null || mPoints.Length == 0) return;
            // The tip of the normal is transformed before the first point moves, so the new normal
            // stays correct even when the matrix translates.
            var nt = m * (mPoints[0] + mNormal);
            for (int i = 0; i < mPoints.Length; i++)
            {
                // The points are transformed, and the normal follows them below.
                mPoints[i] = m * mPoints[i];
            }
            mNormal = (nt - mPoints[0]).Normal();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void AddPoint(Point3d pt)
        {
            if (mPoints == null)
            {
                mPoints = new Point3d[1];
            }
            else Array.Resize(ref mPoints, mPoints.Length + 1);
            // The new point takes the last slot through the indexer's -1 index.
            this[-1] = pt;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void AddPoint(IList<Point3d> pt)
        {
            // A null or empty list leaves the points unchanged.
            if (pt == null || pt.Count == 0) return;
            int st = 0;
            if (mPoints == null)
            {
                mPoints = new Point3d[pt.Count];
            }
            else
            {
                st = mPoints.Length;
                Array.Resize(ref mPoints, mPoints.Length + pt.Count);
            }
            for (int i = 0; i < pt.Count; i++)
            {
                mPoints[st++] = pt[i];
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void RemoveAt(int i)
        {
            if (mPoints == null || mPoints.Length == 0) return;
            if (i < 0) i = mPoints.Length + i;
            // An index still out of range after the negative wrap is ignored; removing the only
            // point leaves an empty array rather than null.
            if (i < 0 || i >= mPoints.Length) return;
            for (int j = i; j < mPoints.Length - 1; j++)
            {
                mPoints[j] = mPoints[j + 1];
            }
            Array.Resize(ref mPoints, mPoints.Length - 1);
        }
    }
}
