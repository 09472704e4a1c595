/*
 * Holds a handle point tied to a Snow.Entity, with a selection flag, a payload object and a
 * MoveGripPoints callback that the constructor leaves null. Draw renders it as two nested squares
 * centred on Point, and Pick does the hit test. MouseDown and MouseMove are empty hooks for
 * subclasses to override.
 */
using System;
using System.Drawing;

namespace Snow
{
    public class Grip
    {
        public Point3d Point;
        public object Data;
        public bool isSele;
        public Snow.Entity entity;
        public bool isButton;
        public Func<Entity, Grip, Vector3d, bool> MoveGripPoints;

        public Grip(Snow.Entity e, Point3d pt, object obj)
        {
            Point = pt;
            this.entity = e;
            Data = obj;
            MoveGripPoints = null;
            isButton = false;
        }

        /// <summary>
        /// The outer square has half-width 6*z and is gray, or red when isSele is set. The inner
        /// square has half-width 5*z and is blue only when unselected, because otherwise the red
        /// colour stays in effect. With z = 0.5 the half-widths are 3 and 2.5.
        /// </summary>
        public virtual void Draw(Geometry g, double z)
        {
            double d = 6 * z;
            if (!isSele)
            {
                Module1.glColor3ub(91, 91, 91);
            }
            else
            {
                Module1.glColor3ub(255, 0, 0);
            }
            Module1.glBegin(7u);
            Module1.glVertex2d(Point.X - d, Point.Y - d);
            Module1.glVertex2d(Point.X - d, Point.Y + d);
            Module1.glVertex2d(Point.X + d, Point.Y + d);
            Module1.glVertex2d(Point.X + d, Point.Y - d);
            Module1.glEnd();
            d = 5 * z;
            if (!isSele)
            {
                Module1.glColor3ub(0, 127, 255);
            }
            Module1.glBegin(7u);
            Module1.glVertex2d(Point.X - d, Point.Y - d);
            Module1.glVertex2d(Point.X - d, Point.Y + d);
            Module1.glVertex2d(Point.X + d, Point.Y + d);
            Module1.glVertex2d(Point.X + d, Point.Y - d);
            Module1.glEnd();
        }
        /// <summary>
        /// The base version reacts to nothing and returns false.
        /// </summary>
        public virtual bool MouseDown(System.Drawing.Point mpt, System.Drawing.Point gpt)
        {
            bool value = false;
            return value;
        }
        public virtual void MouseMove(System.Drawing.Point mpt, System.Drawing.Point gpt)
        {
        }
        /// <summary>
        /// True when mpt lies strictly within 8 units of gpt on both axes, a 16-by-16 box; a
        /// distance of exactly 8 is a miss.
        /// </summary>
        public virtual bool Pick(System.Drawing.Point mpt, System.Drawing.Point gpt)
        {
            return (Module1.abs(mpt.X - gpt.X) < 8 && Module1.abs(mpt.Y - gpt.Y) < 8);
        }
    }
}
