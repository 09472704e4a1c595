using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;

namespace DataTables
{
    /// <summary>
    /// The type tags a card-template file gives each member, as their Write methods set them.
    /// </summary>
    public enum LaPaiType { Line = 1, Rectangle = 2, String = 3, Image = 4 }

    public partial class LaPai_Rectangle
    {
        /// <summary>Reads the two points that follow the type tag.</summary>
        public LaPai_Rectangle(FileStream f) : base(f.ReadPointF(), f.ReadPointF()) { }

        /// <summary>Draws the frame at zoom z: solid for a rectangle, dashed around a selected text or picture.</summary>
        protected void drawBox(Graphics g, float z, bool solid)
        {
            using (Pen pen = new Pen(Color.Black, 1))
            {
                if (!solid) pen.DashStyle = DashStyle.Dash;
                float x = System.Math.Min(Spoint.X, Epoint.X) * z, y = System.Math.Min(Spoint.Y, Epoint.Y) * z;
                g.DrawRectangle(pen, x, y, System.Math.Abs(Epoint.X - Spoint.X) * z, System.Math.Abs(Epoint.Y - Spoint.Y) * z);
            }
        }
    }
}
