using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

[assembly: InternalsVisibleTo("Snow.Tests")]

namespace Snow
{
    /// <summary>
    /// 屏幕绘制: the screen half of the canvas. Entities are drawn with GDI+ through a
    /// PrintingGeometry that keeps light colours; the entity layer is kept as a bitmap until
    /// Created() or a change of view, selection or hover asks for a new one (DrawID 0).
    /// </summary>
    public partial class SnowDraw
    {
        static readonly Color BACKCOLOR = Color.Black;
        static readonly Color SELECOLOR = Color.FromArgb(80, 160, 255);
        Bitmap entityLayer;
        string entityKey;

        /// <summary>世界 -> 规范化坐标 for the current zoom and size.</summary>
        internal void Proj()
        {
            int w = Math.Max(1, ClientRectangle.Width), h = Math.Max(1, ClientRectangle.Height);
            projMatrax = Matrax3d.CreateScaled(2.0 / (ZoomNum * w), 2.0 / (ZoomNum * h), 1.0);
        }

        /// <summary>屏幕坐标 -> 世界坐标, the inverse of FormPoint.</summary>
        public Point3d GetPoint(Point pt)
        {
            Proj();
            double w = ClientRectangle.Width, h = ClientRectangle.Height;
            double x = (pt.X - w * 0.5) * ZoomNum, y = (h * 0.5 - pt.Y) * ZoomNum;
            Matrax3d m = modelMatrax;
            x -= m.Element12 + m.Element3;
            y -= m.Element13 + m.Element7;
            double det = m.Element0 * m.Element5 - m.Element4 * m.Element1;
            return new Point3d((m.Element5 * x - m.Element4 * y) / det, (m.Element0 * y - m.Element1 * x) / det, 0);
        }

        /// <summary>选中鼠标下的夹点</summary>
        public bool SeleGrip(Point pt)
        {
            for (int i = Grips.Count - 1; i >= 0; i--)
                if (Grips[i].Pick(pt, FormPoint(Grips[i].Point)))
                {
                    setSeleGrip(Grips[i]);
                    return true;
                }
            return false;
        }

        /// <summary>通知图形已改变</summary>
        public void Created()
        {
            Created(null);
        }

        /// <summary>绘制 the whole canvas now, on the control's thread.</summary>
        public void Draw()
        {
            if (IsDisposed || !IsHandleCreated)
                return;
            if (InvokeRequired)
            {
                // From a refill's pool thread: the canvas may close between the check above and
                // the call, and then there is nothing to draw.
                try { Invoke(new Action(Draw)); } catch (InvalidOperationException) { }
                return;
            }
            if (ClientRectangle.Width <= 0 || ClientRectangle.Height <= 0)
                return;
            using (Bitmap frame = Render())
            using (Graphics g = CreateGraphics())
                g.DrawImageUnscaled(frame, 0, 0);
        }

        ScreenGeometry Screen(Graphics g)
        {
            int w = ClientRectangle.Width, h = ClientRectangle.Height;
            ScreenGeometry s = new ScreenGeometry(g, new Point2d(-ZoomNum * w * 0.5, -ZoomNum * h * 0.5), new Point2d(ZoomNum * w * 0.5, ZoomNum * h * 0.5), 1.0 / ZoomNum, DimTypeS, modelMatrax);
            s.mousePoint = GetPoint(MousePt);
            s._Purpose = 0;
            return s;
        }

        /// <summary>The frame: the entity layer, then what moves with the mouse.</summary>
        internal unsafe Bitmap Render()
        {
            Proj();
            int w = ClientRectangle.Width, h = ClientRectangle.Height;
            int sele = 0;
            foreach (Entity e in SeleEntityS)
                sele += RuntimeHelpers.GetHashCode(e);
            string key = string.Join(",", w, h, ZoomNum, modelMatrax.Element12, modelMatrax.Element13, modelMatrax.Element3, modelMatrax.Element7,
                ShowEntityS.Count, SeleEntityS.Count, sele, MouseEntity == null ? 0 : RuntimeHelpers.GetHashCode(MouseEntity), textBox == null);
            if (DrawID == 0 || entityLayer == null || key != entityKey)
            {
                if (entityLayer != null)
                    entityLayer.Dispose();
                entityLayer = new Bitmap(w, h);
                using (Graphics g = Graphics.FromImage(entityLayer))
                {
                    g.Clear(BACKCOLOR);
                    ScreenGeometry s = Screen(g);
                    if (StartDraw != null)
                        StartDraw(s);
                    // Commit2 refills the list on a pool thread: draw a copy, taken again if it changed under us
                    Entity[] es = null;
                    for (int i = 0; es == null && i < 10; i++)
                        try
                        {
                            es = ShowEntityS.ToArray();
                        }
                        catch (ArgumentException)
                        {
                        }
                    foreach (Entity e in es ?? new Entity[0])
                        if (e != null)
                            DrawEntity(e, s);
                    if (EndDraw != null)
                        EndDraw(s);
                }
                Module1.Selected = false;
                entityKey = key;
                DrawID = 1;
            }
            Bitmap frame = new Bitmap(entityLayer);
            using (Graphics g = Graphics.FromImage(frame))
            {
                ScreenGeometry s = Screen(g);
                if (MouseEntity != null && !MouseEntity.Visible)
                {
                    Module1.Selected = true;
                    s.SetColor(MouseEntity.color);
                    MouseEntity.Draw(s);
                    Module1.Selected = false;
                }
                if (DynamicEntity != null)
                {
                    s.SetColor(DynamicEntity.color);
                    DynamicEntity.Draw(s);
                }
                if (DynamicEntityS != null)
                    foreach (Entity e in DynamicEntityS)
                    {
                        s.SetColor(e.color);
                        e.Draw(s);
                    }
                if (textBox != null)
                    textBox.Draw(s);
                Module1.Screen = s;
                foreach (Grip p in Grips)
                    p.Draw(s, ZoomNum);
                Module1.Screen = null;
                if (findPoint != null)
                {
                    Point f = FormPoint(findPoint.getPoint());
                    g.DrawRectangle(Pens.Yellow, f.X - 5, f.Y - 5, 10, 10);
                }
                Paint(g, BitmapData3, BitmapData_W3, BitmapData_H3, MousePt.X + 20, MousePt.Y + 20);
                Paint(g, BitmapData, BitmapData_W, BitmapData_H, MousePt.X + 20, MousePt.Y + 24 + BitmapData_H3);
                Paint(g, BitmapData2, BitmapData_W2, BitmapData_H2, MousePt.X + 20, MousePt.Y - 20 - BitmapData_H2);
            }
            return frame;
        }

        static unsafe void Paint(Graphics g, float* data, int w, int h, int x, int y)
        {
            if (data == null || w <= 0 || h <= 0)
                return;
            using (Bitmap b = new Bitmap(w, h))
            {
                for (int j = 0; j < h; j++)
                    for (int i = 0; i < w; i++)
                    {
                        float* p = data + (j * w + i) * 4;
                        b.SetPixel(i, j, Color.FromArgb((int)(p[3] * 255), (int)(p[0] * 255), (int)(p[1] * 255), (int)(p[2] * 255)));
                    }
                g.DrawImageUnscaled(b, x, y);
            }
        }

        /// <summary>
        /// The screen renderer: PrintingGeometry over the view (model matrix, one pixel per ZoomNum
        /// world units) that keeps the entities' colours, shows selected ones in the selection
        /// colour and fills text.
        /// </summary>
        internal class ScreenGeometry : PrintingGeometry
        {
            public ScreenGeometry(Graphics g, Point2d minPt, Point2d maxPt, double scale, Dictionary<string, DimType> dims, Matrax3d model)
                : base(g, minPt, maxPt, new Point2d(scale, scale), 0, 1f, 1f, dims)
            {
                worldMatrax = model;
                g.SmoothingMode = SmoothingMode.AntiAlias;
                // The screen starts in white, as the OpenGL renderer did; paper keeps black.
                mColor = Color.White;
            }

            // The screen draws in every mode, as WorldGeometry does; only printing hides modes 2 and 3.
            public override void SetMode(int v) { }

            public override void SetColor(byte r, byte g, byte b)
            {
                if (!isPrinting)
                    return;
                Color c = Module1.Selected ? SELECOLOR : Color.FromArgb(r, g, b);
                LastColor_R = c.R;
                LastColor_G = c.G;
                LastColor_B = c.B;
                LastColor_A = 255;
                mColor = c;
            }

            public override void DrawString(string txt, Point3d pt, double H, double A, double Xz, int alignment)
            {
                if (!isPrinting)
                    return;
                using (GraphicsPath p = new GraphicsPath())
                {
                    foreach (Point2d[] ring in TextOutline(txt, pt, H, A, Xz, alignment))
                        p.AddPolygon(Array.ConvertAll(ring, ToScreenPoint));
                    Graphics.FillPath(new SolidBrush(mColor), p);
                }
            }
        }
    }
}
