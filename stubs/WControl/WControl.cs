// Stand-in of WControl, the toolbar control library that 005_LANMEREX's window is built with; the
// original is not in the repo. Plain working controls with only the members 005 calls: a toolbar
// panel drawn as a row of frames, its frames, and a button that lays out image above text.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace WControl
{
    /// <summary>
    /// How a TooLBoxButton places its image and text.
    /// </summary>
    public enum 布局
    {
        上图下文
    }

    /// <summary>
    /// One frame of a TooLBoxs: a group of tools, as wide as Width.
    /// </summary>
    [Serializable]
    public class newTooLList
    {
        public int Width { get; set; }
    }

    /// <summary>
    /// Toolbar panel: holds the tools and draws its frames side by side, left to right.
    /// </summary>
    public class TooLBoxs : Panel
    {
        public List<newTooLList> 框子 { get; } = new List<newTooLList>();

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            int x = 0;
            foreach (newTooLList frame in 框子)
            {
                if (frame == null) continue;
                e.Graphics.DrawRectangle(SystemPens.ControlDark, x + 2, 2, frame.Width - 4, Height - 5);
                x += frame.Width;
            }
        }
    }

    /// <summary>
    /// Toolbar button.
    /// </summary>
    public class TooLBoxButton : Button
    {
        private 布局 layout;

        public 布局 布局
        {
            get { return layout; }
            set
            {
                layout = value;
                if (value == 布局.上图下文)
                    TextImageRelation = TextImageRelation.ImageAboveText;
            }
        }
    }
}
