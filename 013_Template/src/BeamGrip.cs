/*
 * Grip subclass that draws whatever the base grip draws and then, only while the grip is selected,
 * adds a yellow closed square centred on the current mouse point, sized by z.
 */
using System.Collections.Generic;
using System.Drawing;
using Snow;

namespace Template
{
    public class BeamGrip:Grip
    {
        public BeamGrip(Entity e, Point3d pt,object obj)
            : base(e, pt,obj)
        { }
        public override void Draw(Geometry g, double z)
        {
            base.Draw(g, z);
            if (!isSele) return;
            g.SetColor(Color.Yellow);
            // Half-side is 7*z; e.g. z=1 with the mouse at (100,50) gives corners (93,43) to
            // (107,57).
            double cz=7 * z;
            double cz2 = 6.5 * z;
            double cz3 = 6 * z;
            Point3d pt = g.MousePoint();
            double sx=pt.X - cz;
            double sx2=pt.X + cz;
            double sy = pt.Y - cz;
            double sy2 = pt.Y + cz;
            List<Point2d> lis = new List<Point2d>();
            lis.Add(new Point2d(sx, sy));
            lis.Add(new Point2d(sx2, sy));
            lis.Add(new Point2d(sx2, sy2));
            lis.Add(new Point2d(sx, sy2));
            g.DrawPolyline(lis, 2, true);
        }
    }
}
