/*
 * A polyline entity kept as a list of 2D points and drawn 1.2 wide in dark cyan on a fixed layer.
 * DrawTool picks the points with a rubber-band preview, adds the entity inside an editor record
 * and stretches both ends before committing. Grip edits move one vertex or drop it when it lands
 * on a neighbour. Transform maps every vertex, and ReadFiele and WriteFiele keep points, colour
 * and layer in one fixed order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Snow;
using System.Drawing;
namespace Template
{
    public class BanFuZhu : Entity
    {
        public List<Point2d> Pts = null;
        public BanFuZhu() { }
        public BanFuZhu(List<Point2d> pts)
        {
            this.color = Color.DarkCyan;
            this.Layer = "辅助线";
            this.Pts = pts;
        }
        public override void Draw(Geometry e)
        {
            e.DrawPolyline(this.Pts, 1.2, false);
        }
        public override void GetGripPoints(List<Grip> grips)
        {
            // Each grip carries {own index, previous index, next index}, wrapping at both ends, so
            // three points give {0,2,1}, {1,0,2} and {2,1,0}.
            int _c = this.Pts.Count;
            for (int i = 0; i < _c; i++)
            {
                int li = (i == 0) ? _c - 1 : i - 1;
                int ri = (i == _c - 1) ? 0 : i + 1;
                grips.Add(new Grip(this, this.Pts[i].To3d(), new int[] { i, li, ri }));
            }
        }
        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            // The drop point is the grip position plus the offset; if it lies within 5 units of
            // either neighbour named in the grip data, the dragged vertex is removed instead of
            // moved.
            int[] info = (int[])g.Data;
            int index = info[0];
            Point2d npt = (g.Point + offset).To2d();
            int ti = info[1];
            if (ECommon.PtSame(this.Pts[ti],npt,5)) {
                this.Pts.RemoveAt(index);
                return;
            }
            ti = info[2];
            if (ECommon.PtSame(this.Pts[ti], npt, 5))
            {
                this.Pts.RemoveAt(index);
                return;
            }
            this.Pts[index] =(this.Pts[index].To3d()+ offset).To2d();
        }

        public override void ReadFiele(SnowFile f)
        {
            // Version 0 reads the layer with ReadString and later versions with ReadText;
            // WriteFiele always writes version 1, so saved files take the ReadText branch.
            int Vsion=f.ReadInt16();
            this.Pts = f.ReadPoint2dArray().ToList<Point2d>();
            this.color = f.ReadColor();
            if (Vsion == 0)
                this.Layer = f.ReadString();
            else
                this.Layer = f.ReadText();
        }
        public override void WriteFiele(SnowFile f)
        {
            f.WriteInt16(1);//版本
            f.WritePoint2dArray(this.Pts);
            f.WriteColor(this.color);
            f.WriteText(this.Layer);
        }

        public override void Transform(Matrax3d m)
        {
            for (int i = 0; i < this.Pts.Count; i++)
            {
                this.Pts[i] = this.Pts[i].Transform(m);
            }
        }
        void yanShen()
        {
            // Rebuilds the first and last segments, passes each to ECommon.YanPt with 2, and keeps
            // only the outer end of each result; at least two points are needed.
            SegmentLine2d line = new SegmentLine2d(this.Pts[0], this.Pts[1]);
            line = ECommon.YanPt(line, 2);
            this.Pts[0] = line.StartPoint;

            int _c = this.Pts.Count;
            line = new SegmentLine2d(this.Pts[_c - 2], this.Pts[_c - 1]);
            line = ECommon.YanPt(line, 2);
            this.Pts[_c-1] = line.EndPoint;
        }
        // 得到多边形
        public Polygon Area()
        {
            if (this.Pts.Count < 2) return null;
            // The offsets at plus and minus 1.2 match the drawn width; reversing the second side
            // before appending gives one closed outline, out along one side and back along the
            // other.
            List<Point2d> l1 = SnowTool.OffsetPolyline(this.Pts, 1.2, 0).ToList<Point2d>();
            List<Point2d> l2 = SnowTool.OffsetPolyline(this.Pts, -1.2, 0).ToList<Point2d>();
            l2.Reverse();
            l1.AddRange(l2);
            Polygon polygon = new Polygon(l1.ToArray());
            return polygon.Correction()[0];
        }

        static void dian_MovePolyline(Entity e, Point3d pt)
        {
            DbPolyline poly = (DbPolyline)e;
            int count = poly.PointCount;
            poly.SetPoint(count - 1, pt.To2d());
        }
        public static void DrawTool(object obj)
        {
            Editor editor = (Editor)obj;
            PromptPointResult p1 = editor.GetPoint("请选取点");
            if (p1.Status != PromptStatus.OK) return;
            // The preview starts with two copies of the first pick; the last copy is the vertex
            // that dian_MovePolyline moves to the cursor.
            List<Point2d> pTemp = new List<Point2d>();
            pTemp.Add(p1.Value.To2d());
            pTemp.Add(p1.Value.To2d());
            DbPolyline line = new DbPolyline(pTemp, 1, false);
            line.color = Color.DarkCyan;
            Point2d lastPt = p1.Value.To2d();
            while (true)
            {
                PromptPointResult nPt = editor.GetPoint("指下一点", line, dian_MovePolyline);
                // A non-OK result ends input and drops the trailing preview vertex: picking A,
                // then B, then cancelling goes [A,A], [A,B,B], [A,B].
                if (nPt.Status != PromptStatus.OK)
                {
                    line.RemoveAt(line.PointCount - 1);
                    break;
                }
                //重合点
                if (ECommon.PtSame(nPt.Value.To2d(), lastPt, 10))
                {
                    // A pick within 10 units of the last accepted point is ignored.
                    continue;
                }
                lastPt = nPt.Value.To2d();
                line.SetPoint(line.PointCount - 1, lastPt);
                line.AddPoint(lastPt);
            }
            List<Point2d> _ptList = line.GetPoints().ToList<Point2d>();
            // Cancelling right after the first pick leaves one point, so nothing is added.
            if (_ptList.Count < 2) return;
            BanFuZhu model = new BanFuZhu(_ptList);
            editor.StartRecord();
            editor.AddEntity(model);
            model.yanShen();
            editor.Commit();
            editor.EndRecord();
            editor.Draw();
        }
    }
}
