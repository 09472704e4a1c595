/*
 * Models an axis-aligned rectangle, defined by a start and an end corner, that can be written to a
 * file stream, drawn, hit-tested, moved and resized through eight handles. GetCursor and GetFunc
 * test the same handle positions: the four corners and the four edge midpoints. Each
 * Action<MPoint> that GetFunc returns passes a fixed handle code to ResizeByHandle. ResizeByHandle
 * shifts Spoint or Epoint by the drag offset, but only while each side stays longer than 10 units.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
namespace DataTables
{
    public partial class LaPai_Rectangle : LaPaiMember
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public LaPai_Rectangle(PointF sp, PointF ep) : base(sp, ep) { }
        [MethodImpl(MethodImplOptions.NoInlining)] public LaPai_Rectangle() { }
        [MethodImpl(MethodImplOptions.NoInlining)] public override void Write(System.IO.FileStream f) { inFile.WriteInt32(f, 2); inFile.WritePointF(f, Spoint); inFile.WritePointF(f, Epoint); }
        /// <summary>
        /// Handles are drawn after the box so they sit on top of its outline, and only while Sele
        /// is set.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)] public override void Draw(Graphics g, float z) { this.drawBox(g, z, true); if (this.Sele) { this.drawPoint(g, z); } }
        /// <summary>
        /// Coordinates are scaled by z. Corners get 6x6 squares and edge midpoints get 4x4 squares,
        /// each centred by subtracting half its size. With Spoint (10,10), Epoint (30,20) and z 2,
        /// the top-left square starts at (17,17) and the left-midpoint square at (18,28).
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)] protected void drawPoint(Graphics g, float z) { float ptx = this.Spoint.X * z, pty = this.Spoint.Y * z; float px = this.Epoint.X * z, py = this.Epoint.Y * z; float mptx = ptx + (px - ptx) * 0.5f, mpty = pty + (py - pty) * 0.5f; { g.DrawRectangle(new Pen(Color.Black, 1), ptx - 3, pty - 3, 6, 6); } { g.DrawRectangle(new Pen(Color.Black, 1), ptx - 3, py - 3, 6, 6); } { g.DrawRectangle(new Pen(Color.Black, 1), px - 3, pty - 3, 6, 6); } { g.DrawRectangle(new Pen(Color.Black, 1), px - 3, py - 3, 6, 6); } { g.DrawRectangle(new Pen(Color.Black, 1), ptx - 2, mpty - 2, 4, 4); } { g.DrawRectangle(new Pen(Color.Black, 1), mptx - 2, py - 2, 4, 4); } { g.DrawRectangle(new Pen(Color.Black, 1), px - 2, mpty - 2, 4, 4); } { g.DrawRectangle(new Pen(Color.Black, 1), mptx - 2, pty - 2, 4, 4); } }
        /// <summary>
        /// Tests the right, top, bottom and left edges in that order with tolerance w. The chain
        /// stops at the first hit, and a hit on any edge returns true.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)] public override bool Select(PointF pt, float w) { bool have = false; if (this.find(this.Epoint, new PointF(this.Epoint.X, this.Spoint.Y), pt, w) || this.find(this.Spoint, new PointF(this.Epoint.X, this.Spoint.Y), pt, w) || this.find(new PointF(this.Spoint.X, this.Epoint.Y), this.Epoint, pt, w) || this.find(this.Spoint, new PointF(this.Spoint.X, this.Epoint.Y), pt, w)) { have = true; } return have; }
        /// <summary>
        /// Corners are checked before midpoints, so on a rectangle small enough for handles to
        /// overlap, the corner cursor wins. The Spoint and Epoint corners get SizeNWSE and the
        /// other two get SizeNESW. A miss falls back to the base cursor.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)] public override Cursor GetCursor(PointF pt, float w) { Cursor c; float midx, midy; if (this.extpoint(this.Epoint, pt, w)) c = Cursors.SizeNWSE; else if (this.extpoint(new PointF(this.Epoint.X, this.Spoint.Y), pt, w)) c = Cursors.SizeNESW; else if (this.extpoint(this.Spoint, pt, w)) c = Cursors.SizeNWSE; else if (this.extpoint(new PointF(this.Spoint.X, this.Epoint.Y), pt, w)) c = Cursors.SizeNESW; else { midx = this.Spoint.X + (this.Epoint.X - this.Spoint.X) * 0.5f; midy = this.Spoint.Y + (this.Epoint.Y - this.Spoint.Y) * 0.5f; if (this.extpoint(new PointF(this.Spoint.X, midy), pt, w)) c = Cursors.SizeWE; else if (this.extpoint(new PointF(midx, this.Epoint.Y), pt, w)) c = Cursors.SizeNS; else if (this.extpoint(new PointF(this.Epoint.X, midy), pt, w)) c = Cursors.SizeWE; else if (this.extpoint(new PointF(midx, this.Spoint.Y), pt, w)) c = Cursors.SizeNS; else return base.GetCursor(pt, w); } return c; }
        /// <summary>
        /// Handle codes choose which coordinates move: 0 top-left, 1 bottom-left, 2 bottom-right, 3
        /// top-right, 4 left, 5 bottom, 6 right, 7 top. A change is applied only if the resulting
        /// width or height stays above 10. Otherwise that component of e is set to 0.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)] private void ResizeByHandle(MPoint e, int f) { float dx, dy; dx = this.Epoint.X - this.Spoint.X; dy = this.Epoint.Y - this.Spoint.Y;
            // Moving the start side shrinks the width by e.X. With width 50 and e.X of 45 only 5
            // would remain, so the move is refused and e.X is zeroed.
            if (f == 0 || f == 1 || f == 4) { if (dx - e.X > 10f) { this.Spoint.X += e.X; } else { e.X = 0; } }
            if (f == 0 || f == 3 || f == 7) { if (dy - e.Y > 10f) { this.Spoint.Y += e.Y; } else { e.Y = 0; } }
            // Moving the end side grows the width by e.X, so a drag of -45 on a width of 50 is
            // refused in the same way.
            if (f == 2 || f == 3 || f == 6) { if (dx + e.X > 10f) { this.Epoint.X += e.X; } else { e.X = 0; } }
            if (f == 1 || f == 2 || f == 5) { if (dy + e.Y > 10f) { this.Epoint.Y += e.Y; } else { e.Y = 0; } } }
        /// <summary>
        /// Uses the same corner-then-midpoint order as GetCursor, except that the Spoint corner is
        /// tested first. The midpoints are recomputed from the current points on each call.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)] public override Action<MPoint> GetFunc(PointF pt, float w) { float midx; float midy; if (this.extpoint(this.Spoint, pt, w)) return new Action<MPoint>(this.ResizeTopLeft); else if (this.extpoint(new PointF(this.Spoint.X, this.Epoint.Y), pt, w)) return new Action<MPoint>(this.ResizeBottomLeft); else if (this.extpoint(this.Epoint, pt, w)) return new Action<MPoint>(this.ResizeBottomRight); else if (this.extpoint(new PointF(this.Epoint.X, this.Spoint.Y), pt, w)) return new Action<MPoint>(this.ResizeTopRight); else { midx = this.Spoint.X + (this.Epoint.X - this.Spoint.X) * 0.5f; midy = this.Spoint.Y + (this.Epoint.Y - this.Spoint.Y) * 0.5f; if (this.extpoint(new PointF(this.Spoint.X, midy), pt, w)) return new Action<MPoint>(this.ResizeLeft); else if (this.extpoint(new PointF(midx, this.Epoint.Y), pt, w)) return new Action<MPoint>(this.ResizeBottom); else if (this.extpoint(new PointF(this.Epoint.X, midy), pt, w)) return new Action<MPoint>(this.ResizeRight); else if (this.extpoint(new PointF(midx, this.Spoint.Y), pt, w)) return new Action<MPoint>(this.ResizeTop); else return base.GetFunc(pt, w); } }
        /// <summary>
        /// Both corners shift by the same offset, so the size is unchanged.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)] public override void Move(float x, float y) { this.Spoint = new PointF(this.Spoint.X + x, this.Spoint.Y + y); this.Epoint = new PointF(this.Epoint.X + x, this.Epoint.Y + y); }
        #region Resize handlers
        /// <summary>
        /// Each handler only forwards its fixed code to ResizeByHandle.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)] private void ResizeTopLeft(MPoint e) { this.ResizeByHandle(e, 0); }
        [MethodImpl(MethodImplOptions.NoInlining)] private void ResizeBottomLeft(MPoint e) { this.ResizeByHandle(e, 1); }
        [MethodImpl(MethodImplOptions.NoInlining)] private void ResizeBottomRight(MPoint e) { this.ResizeByHandle(e, 2); }
        [MethodImpl(MethodImplOptions.NoInlining)] private void ResizeTopRight(MPoint e) { this.ResizeByHandle(e, 3); }
        [MethodImpl(MethodImplOptions.NoInlining)] private void ResizeLeft(MPoint e) { this.ResizeByHandle(e, 4); }
        [MethodImpl(MethodImplOptions.NoInlining)] private void ResizeBottom(MPoint e) { this.ResizeByHandle(e, 5); }
        [MethodImpl(MethodImplOptions.NoInlining)] private void ResizeRight(MPoint e) { this.ResizeByHandle(e, 6); }
        [MethodImpl(MethodImplOptions.NoInlining)] private void ResizeTop(MPoint e) { this.ResizeByHandle(e, 7); }
        #endregion
    }
}
