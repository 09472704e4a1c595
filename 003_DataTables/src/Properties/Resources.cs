using System.Drawing;

namespace DataTables.Properties
{
    /// <summary>
    /// The menu images of the grid. The original pictures are lost; each is a blank 16×16 placeholder.
    /// </summary>
    internal static class Resources
    {
        static Bitmap Blank() => new Bitmap(16, 16);

        internal static Bitmap 复制 => Blank();
        internal static Bitmap 剪切 => Blank();
        internal static Bitmap 粘贴 => Blank();
        internal static Bitmap 删除 => Blank();
        internal static Bitmap MenuImage1 => Blank();
        internal static Bitmap MenuImage2 => Blank();
        internal static Bitmap MenuImage3 => Blank();
        internal static Bitmap MenuImage4 => Blank();
        internal static Bitmap MenuImage5 => Blank();
        internal static Bitmap 统计 => Blank();
    }
}
