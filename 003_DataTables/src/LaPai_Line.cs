/*
 * Represents a straight line segment between a start and an end point as one drawable, selectable
 * and editable member. The writer stores a type tag of 1 and then the two points, and the stream
 * constructor reads the two points back. Drawing, hit testing and cursor lookup all scale or
 * compare against a tolerance `w`. Dragging an endpoint goes through `GetFunc`, which returns a
 * closure over `change` for that endpoint.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace DataTables
{
    public class LaPai_Line : LaPaiMember
    {
        public LaPai_Line(PointF sp, PointF ep)
            : base(sp, ep)
        { }
        /// <summary>Reads the two points that follow the type tag.</summary>
        public LaPai_Line(FileStream f)
            : base(f.ReadPointF(), f.ReadPointF())
        { }
        public override void Write(FileStream f)
        {
            // The tag comes before the points, so the stream constructor only ever sees the two
            // points that follow it.
            inFile.WriteInt32(f, 1); //线形为1
            f.WritePointF(Spoint);
            f.WritePointF(Epoint);
        }

        public override void SetPoint(PointF sp, PointF ep)
        {
            Spoint = sp; Epoint = ep;
        }

        /// <summary>
        /// 绘制
        /// </summary>
        /// <param name="g"></param>
        /// <param name="z"></param>
        public override void Draw(Graphics g, float z)
        {
            //一般状态
            g.DrawLine(new Pen(Color.Black), Spoint.X * z, Spoint.Y * z, Epoint.X * z, Epoint.Y * z);
            // Handles are drawn only while the line is selected.
            bool select = !Sele;
            if (select)
                return;
            // Each handle is a 6×6 square centred on a scaled endpoint, because the offset of 3 is
            // half its size.
            g.DrawRectangle(new Pen(Color.Black), (float)Spoint.X * z - 3f, (float)Spoint.Y * z - 3f, 6, 6);
            g.DrawRectangle(new Pen(Color.Black), (float)Epoint.X * z - 3f, (float)Epoint.Y * z - 3f, 6, 6);
        }

        //选择
        public override bool Select(PointF pt, float w)
        {
            return find(Spoint, Epoint, pt, w);
        }
        //光标
        public override Cursor GetCursor(PointF pt, float w)
        {
            Cursor cur;
            // Either endpoint within `w` shows the diagonal resize cursor; otherwise the base
            // class decides.
            if (extpoint(Spoint, pt, w))
                return Cursors.SizeNWSE;
            if (extpoint(Epoint, pt, w))
                return Cursors.SizeNWSE;
            cur = base.GetCursor(pt, w);
            return cur;
        }
        //变化
        void change(MPoint e, int f)
        {
            bool near;
            float v, v2;
            if (f == 0) //拖动左点
            {
                v2 = Spoint.X + e.X; //保存改变后参数
                near = (Math.Abs(v2 - Epoint.X) < 10);

                if (near == false)
                    Spoint.X = v2;
                else
                {
                    e.X = Epoint.X - Spoint.X;
                    Spoint.X = Epoint.X;
                }

                v = Spoint.Y + e.Y;  //增量
                near = (Math.Abs(v - Epoint.Y) < 10);

                if (near == false)
                    Spoint.Y = v;
                else
                {
                    e.Y = Epoint.Y - Spoint.Y;
                    Spoint.Y = Epoint.Y;
                }
            }
            else                   //拖动右点
            {
                v2 = Epoint.X + e.X; //保存改变后参数
                near = (Math.Abs(v2 - Spoint.X) < 10);
                if (near == false)
                    Epoint.X = v2;
                else
                {
                    e.X = Spoint.X - Epoint.X;
                    Epoint.X = Spoint.X;
                }

                v = Epoint.Y + e.Y;  //增量
                near = (Math.Abs(v - Spoint.Y) < 10);
                if (near == false)
                    Epoint.Y = v;
                else
                {
                    e.Y = Spoint.Y - Epoint.Y;
                    Epoint.Y = Spoint.Y;
                }
            }
        }

        //函数
        public override Action<MPoint> GetFunc(PointF pt, float w)
        {
            Action<MPoint> act;
            // The start point is tested first, so when both endpoints are within `w`, the start
            // point is the one dragged.
            if ((Math.Abs(pt.X - Spoint.X) < w) && (Math.Abs(pt.Y - Spoint.Y) < w))
            {
                act = (e) => change(e, 0);
                return act;
            }
            if ((Math.Abs(pt.X - Epoint.X) < w) && (Math.Abs(pt.Y - Epoint.Y) < w))
            {
                act = (e) => change(e, 1);
                return act;
            }

            // A point near neither endpoint falls back to the base behaviour.
            return base.GetFunc(pt, w);
        }

        /// <summary>
        /// 平移
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        public override void Move(float x, float y)
        {
            // Both points shift by the same offset, so the length and direction are kept.
            Spoint = new PointF(this.Spoint.X + x, this.Spoint.Y + y);
            Epoint = new PointF(this.Epoint.X + x, this.Epoint.Y + y);
        }
    }
}
