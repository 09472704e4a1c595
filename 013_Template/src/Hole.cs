/*
 * Defines a rectangular hole entity stored as a corner InPt, a direction Angle and side lengths W
 * and H, from which getPoints rebuilds the four corners on demand for drawing, bounds, grips,
 * transforms and export. The marker point mpt, where the Height and BiaoGao labels are drawn, is
 * not saved to file; it is recomputed through BanBox whenever the rectangle is rebuilt or resized.
 * The static command ZhuDong_Fun asks for two points, finds the MBZhu entities touched by that
 * segment, and uses calcHole to turn each one's Area edges into four points for the Hole
 * constructor. ReadFiele and WriteFiele must keep the same field order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Snow;
namespace Template
{
    [Serializable]
    public class Hole : Entity
    {
        /// <summary>
        /// InPt is corner 0. Angle gives the direction of the W side. The H side runs along that
        /// direction after Rotate90.
        /// </summary>
        Point2d InPt;
        double Angle;
        public double W;
        public double H;
        /// <summary>
        /// Anchor for the labels, the small circle and the move grip; it is derived from the
        /// corners, not from InPt directly.
        /// </summary>
        Point2d mpt;
        int biaoGao = 0;
        [System.ComponentModel.DisplayName("洞高(mm)")]
        [System.ComponentModel.Category("模板信息")]
        public int Height
        {
            get { return height; }
            set { height = value; }
        }
        int height = 0;

        [System.ComponentModel.DisplayName("相对高差(mm)")]
        [System.ComponentModel.Category("模板信息")]
        public int BiaoGao
        {
            get { return biaoGao; }
            set { biaoGao = value; }
        }
        [System.ComponentModel.Browsable(false)]
        public Bound2d Bound
        {
            get
            {
                // Built fresh from the corners on every read, so it follows grip edits and
                // transforms.
                return new Bound2d(getPoints());
            }
        }
        public bool IsPrint = false;
        public Hole() { }
        /// <summary>
        /// Needs at least three points: pts[0] to pts[1] is the width side and pts[1] to pts[2] the
        /// height side. Only the length of the height side is kept, so the H side is always rebuilt
        /// on the Rotate90 side of the width direction, whichever side pts[2] was on. The += on W
        /// and H works because both start at zero here.
        /// </summary>
        public Hole(List<Point2d> pts, int h, int bg)
        {
            color = System.Drawing.Color.White;
            biaoGao = bg;
            height = h;
            BanBox box = new BanBox(pts);
            mpt = box.GetModPt();
            setData(pts);
        }
        public override void Draw(Geometry e)
        {
            List<Point2d> oPts = getPoints();
            e.DrawPolyline(oPts, 5, true);
            // The two diagonals draw a cross through the opening.
            e.DrawPolyline(new Point2d[] { oPts[0], oPts[2] }, 3, false);
            e.DrawPolyline(new Point2d[] { oPts[1], oPts[3] }, 3, false);
            e.SetColor(System.Drawing.Color.Lime);
            // Tags the next string as "GD" so an edit of the drawn text reaches ReceiveInput with
            // this tag.
            e.EditText(new object[] { "GD", Height });
            e.DrawString(Height + "", mpt.To3d(), 150, Angle, 0.7, 6);
            e.EditText(new object[] { "BG", BiaoGao });
            e.DrawString(" " + BiaoGao, mpt.To3d(), 150, Angle, 0.7, 4);
            e.DrawCircle(mpt.To3d(), 20);
        }
        public List<Point2d> getPoints()
        {
            // Example: InPt (0,0), Angle 0, W 100, H 50 gives (0,0), (100,0), then those two
            // points shifted 50 along the rotated direction, in that order around the rectangle.
            Vector2d Dir = new Vector2d(Math.Cos(Angle), Math.Sin(Angle));
            Vector2d Dir1 = Dir.Rotate90();
            Point2d pt1 = InPt + Dir1 * H;
            Point2d pt2 = InPt + Dir * W;
            Point2d pt3 = pt2 + Dir1 * H;
            return new List<Point2d>() { InPt, pt2, pt3, pt1 };
        }
        private void setData(List<Point2d> pts)
        {
            InPt = pts[0];
            Angle = (pts[1] - pts[0]).Angle();
            W += (pts[1] - pts[0]).Length();
            H += (pts[1] - pts[2]).Length();
        }
        public override bool ReceiveInput(string txt, object data)
        {
            // The tags "GD" and "BG" come from the EditText calls in Draw. Text that is not an
            // integer keeps the previous value. Unknown tags are ignored but still return true.
            string name = (string)((object[])data)[0];
            int v;
            switch (name)
            {
                case "BG":
                    if (int.TryParse(txt, out v)) BiaoGao = v;
                    break;
                case "GD":
                    if (int.TryParse(txt, out v)) Height = v;
                    break;
            }
            return true;
        }
        public override void GetGripPoints(List<Grip> grips)
        {
            grips.Add(new Grip(this, mpt.To3d(), new object[] { "MPT", 0 }));
            // The two "PT" grips sit at the middles of the two H sides, half of H along the
            // perpendicular from corners 0 and 1.
            double h = H * 0.5;
            Vector2d dir = new Vector2d(Math.Cos(Angle), Math.Sin(Angle)).Rotate90();
            List<Point2d> pts = getPoints();
            grips.Add(new Grip(this, (pts[0] + dir * h).To3d(), new object[] { "PT", 0 }));
            grips.Add(new Grip(this, (pts[1] + dir * h).To3d(), new object[] { "PT", 1 }));
        }
        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            object[] o = (object[])g.Data;
            string name = (string)o[0];
            switch (name)
            {
                case "PT":
                    {
                        Vector2d dir = new Vector2d(Math.Cos(Angle), Math.Sin(Angle));
                        Vector2d dir1 = dir.Rotate90();
                        int num = (int)o[1];
                        // Only the part of the drag along the width direction is used. Example:
                        // dir (1,0), offset (30,5) gives Of 30, so W shrinks by 30 and InPt moves
                        // 30 along dir, leaving the far H side fixed.
                        if (num == 0)
                        {
                            Vector2d of = offset.To2d();
                            double Of = of * dir;
                            W -= Of;
                            InPt += dir * Of;
                        }
                        else if (num == 1)
                        {
                            Vector2d of = offset.To2d();
                            // Moving the far side only changes W; InPt and the other side stay
                            // put.
                            W += dir * of;
                        }
                        else if (num == 3)
                        {
                            Vector2d of = offset.To2d();
                            W -= dir * of;
                            H += dir1 * of;
                            InPt += dir * (dir * of);
                        }
                        else if (num == 2)
                        {
                            Vector2d of = (g.Point + offset).To2d() - InPt;
                            W = dir * of;
                            H = dir1 * of;
                        }
                    }
                    // The label anchor is rebuilt from the new corners after any resize.
                    BanBox box = new BanBox(getPoints());
                    mpt = box.GetModPt();
                    break;
                case "MPT":
                    // Moving the anchor grip translates the whole hole without changing its size.
                    InPt = InPt + offset.To2d();
                    mpt = mpt + offset.To2d();
                    break;
            }
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            // The 16-bit value is read and dropped, matching the 0 that WriteFiele puts before the
            // fields.
            f.ReadInt16();

            biaoGao = f.ReadInt32();
            height = f.ReadInt32();
            InPt = f.ReadPoint2d();
            H = f.ReadDouble();
            W = f.ReadDouble();
            Angle = f.ReadDouble();
            // mpt is not in the file, so it is rebuilt from the loaded rectangle.
            BanBox box = new BanBox(getPoints());
            mpt = box.GetModPt();
        }
        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WriteInt16(0);

            f.WriteInt32(biaoGao);
            f.WriteInt32(height);
            f.WritePoint2d(InPt);
            f.WriteDouble(H);
            f.WriteDouble(W);
            f.WriteDouble(Angle);
        }
        public override void Transform(Matrax3d m)
        {
            // Three corners are enough to recover a rectangle after the matrix is applied.
            List<Point2d> pts = getPoints();
            Point2d p0 = pts[0].Transform(m);
            Point2d p1 = pts[1].Transform(m);
            Point2d p3 = pts[3].Transform(m);
            W = (p1 - p0).Length();
            H = (p3 - p0).Length();
            // A mirroring transform flips which side corner 3 lies on. In that case corner 1
            // becomes InPt and the direction is reversed, so getPoints, which always puts H on the
            // Rotate90 side, rebuilds the same rectangle.
            if ((p1 - p0).Rotate90() * (p3 - p0) >= 0)
            {
                InPt = p0;
                Angle = (p1 - p0).Angle();
            }
            else
            {
                InPt = p1;
                Angle = (p0 - p1).Angle();
            }
            // The anchor is carried through the matrix rather than recomputed with BanBox.
            mpt = mpt.Transform(m);
        }
        public Bound2d To3DData(Bound2d box, ref double Max, ref double Min)
        {
            return new Bound2d();
        }
        public List<Entity> Get3DMian()
        {
            // Works on a copy so the drawn hole is untouched. The copy is shifted 2 back along the
            // H direction and made 4 taller, so it extends 2 past each H edge.
            Hole hole = (Hole)Copy();

            Vector2d dir= new Vector2d(Math.Cos(hole.Angle),Math.Sin(hole.Angle)).Rotate90();
            hole.InPt -= dir * 2;
            hole.H += 4;
            MianDong mian = new MianDong(hole.getPoints(), "柱洞", BiaoGao, Height);
            mian.color = System.Drawing.Color.FromArgb(1, 1, 1);
            return new List<Entity>() { mian };
        }
        public List<Entity> CalcPartLine(List<PLine> Lines, Bound2d box)
        {
            return null;
        }
        static public void ZhuDong_Fun(object obj)
        {
            Editor t = (Editor)obj;
            // Clears the selection before the two points are requested.
            t.ClearSeleEntityS();
            PromptPointResult result = t.GetPoint("指定起点");
            if (result.Status == Snow.PromptStatus.OK)
            {
                Point2d pt = result.Value.To2d();
                Point3d PT = result.Value;
                var result1 = t.GetPoint("指定终点", PT);
                if (result1.Status == Snow.PromptStatus.OK)
                {
                    Point3d PT1 = result1.Value;
                    var sp = t.FindEntityAll(PT, PT1, false, F => F is MBZhu);
                    // No column met the segment, so the command ends without calling Created or
                    // Commit.
                    if (sp.Count == 0) return;
                    ZhuDongLine Line = new ZhuDongLine(PT.To2d(), PT1.To2d());
                    EStep es =EStep.GetModel();
                    sp.ForEach(F =>
                    {
                        // calcHole returns null for columns it cannot cut, and those are skipped.
                        List<Point2d> pts = calcHole((MBZhu)F, Line,t);
                        if (pts != null) t.AddEntity(new Hole(pts, es.ZhuDongGD, es.ZhuDongBG));
                    });
                    t.Created(null);
                    t.Commit(); 
                }
            }
        }
        static List<Point2d> calcHole(MBZhu zhu, ZhuDongLine Line,Editor edit)
        {
            List<ZhuDongLine> ls = new List<ZhuDongLine>();
            for (int i = 0; i < zhu.Area.Count; i++)
            {
                // An Area of exactly two points is never cut: after its single edge is tested,
                // null is returned.
                if (zhu.Area.Count == 2 && i == 1) return null;

                // The last edge wraps back to Area[0], so the polygon is treated as closed.
                Point2d pt1 = i == zhu.Area.Count - 1 ? zhu.Area[0] : zhu.Area[i + 1];
                ZhuDongLine l = new ZhuDongLine(zhu.Area[i], pt1);
                if (l.IsHave(Line))
                {
                    ls.Add(l);
                }
            }
            // At least two edges of the column must be matched by IsHave.
            if (ls.Count < 2)
            {
                return null;
            }
            List<ZhuDongLine> intr = new List<ZhuDongLine>();
            for (int i = 0; i < ls.Count; i++)
            {
                if (ls[i].Tag.Item1 > 0)
                {
                    intr.Add(ls[i]);
                    // The index is stepped back after RemoveAt so the element that slides into
                    // slot i is not skipped.
                    ls.RemoveAt(i--);
                }
            }
            // Both groups must be non-empty: one edge with Tag.Item1 above zero and one without.
            if (intr.Count < 1 || ls.Count < 1) return null;
            if (intr.Count > 1) intr = intr.OrderBy(F => F.Tag.Item1).ToList();
            if (ls.Count > 1) ls = ls.OrderByDescending(F => F.Tag.Item1).ToList();
            // The first two points come from the highest-ranked edge left in ls and the last two
            // from the lowest-ranked edge in intr. The first two points give the hole's corner and
            // width direction, and the third sets its height in the constructor.
            return new List<Point2d>() { ls[0].Tag.Item2, ls[0].Tag.Item3, intr[0].Tag.Item3, intr[0].Tag.Item2 };
        }
    }
}
