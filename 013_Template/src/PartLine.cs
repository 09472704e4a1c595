/*
 * An open polyline entity held as a point list. It is drawn through Pts, edited with one grip per
 * vertex, transformed point by point, and saved as a 16-bit value followed by the points. GetLines
 * splits it into PLine pieces between neighbouring points. Rd1 is separate: it reads values from
 * the shared MainForm and returns 1 or null depending on them.
 */
namespace Template
{
    using E筋模板;
    using Snow;
    using System;
    using System.ComponentModel;
    using System.Linq;
    using System.Collections.Generic;

    /// <summary>
    /// 拼接线
    /// </summary>
    public class PartLine : Entity
    {
        [Browsable(false)]
        public Bound2d Bound
        {
            get
            {
                // The box around the points is padded by 10 on every side.
                Bound2d B = new Bound2d(Pts);
                B.X2 += 10;
                B.Y2 += 10;
                B.X1 -= 10;
                B.Y1 -= 10;

                return B;
            }
        }


        public List<Point2d> Pts = null;
        private List<PLine> pLines = null;

        public PartLine() { }

        public PartLine(List<Point2d> pts)
        {
            this.Layer = "模板分割线";

            this.color = System.Drawing.Color.Yellow;

            this.Pts = pts;
        }

        public override void Draw(Geometry e)
        {
            e.DrawPolyline(Pts, false);
        }

        public override void GetGripPoints(List<Grip> grips)
        {
            for(int i=0;i<Pts.Count;i++)
                grips.Add(new Grip(this, Pts[i].To3d(), new object[] { Layer, i }));

        }

        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            object[] os = g.Data as object[];

            // The vertex index sits in slot 1 of the grip data set in GetGripPoints.
            int num = (int)os[1];

            Pts[num] += offset.To2d();
        }

        public override void Transform(Matrax3d m)
        {
            for(int i=0;i<Pts.Count;i++)
                Pts[i] = Pts[i].Transform(m);
        }
        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);

            // Reads and discards the Int16 that WriteFiele writes as 0. Read and write order must
            // match.
            int v = f.ReadInt16();

            Pts = f.ReadPoint2dArray().ToList();
        }
        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WriteInt16(0);
            f.WritePoint2dArray(Pts);
        }

        public List<PLine> GetLines()
        {
            Point2d p = Pts[0];
            List<PLine> list = new List<PLine>();
            // Pieces join neighbouring points only and do not close back to the start, so one
            // point gives no pieces.
            for(int i =1;i<Pts.Count;i++)
            {
                list.Add(new PLine(p, Pts[i]));
                p = Pts[i];
            }


            return list;
        }

        public static object Rd1()
        {
            string[] arr = new string[4] { "", "", "", "" };

            // stat ends as 0 only when arr[1] is "0" and arr[2] equals the fixed string. Otherwise
            // it stays 3 and Rd1 returns null.
            int stat = 3;

            Action read = new Action(() =>
            {
                arr = ECommon.f.ReadAll();

                if (arr[1] == "0") stat = 0;
                if (arr[2] != "moban1")
                    stat = 3;
            });

            if (ECommon.f == null || ECommon.f.IsDisposed)
                ECommon.f = new MainForm();

            if (ECommon.f.Ck())
            {
                read();
            }
            else
                return null;

            bool s = false;

            // When the first read leaves stat at 3, f.Lian(true) is called, and a true result
            // triggers a second read. An exception from it is shown in a message box.
            try
            {
                if (stat == 3)
                    s = ECommon.f.Lian(true);
            }
            catch (Exception E)
            {
                System.Windows.Forms.MessageBox.Show(E.Message);
            }


            if (s)
                read();

            if (stat == 3) return null;

            return 1;
        }

    }
}
