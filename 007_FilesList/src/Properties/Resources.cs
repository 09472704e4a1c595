using System.Drawing;

namespace Properties
{
    /// <summary>
    /// The right-click menu's icons, in the order of the menu helpers of TreeViews.Helpers.cs: copy,
    /// paste, delete, by face, new building, statistics.
    /// </summary>
    internal static class Resources
    {
        internal static Bitmap MenuIcon1 => LocalizedResources.复制;

        internal static Bitmap MenuIcon2 => LocalizedResources.粘贴;

        internal static Bitmap MenuIcon3 => LocalizedResources.删除;

        internal static Bitmap MenuIcon4 => LocalizedResources.LoadBitmap48();

        internal static Bitmap MenuIcon5 => LocalizedResources.新增栋号;

        internal static Bitmap MenuIcon6 => LocalizedResources.统计;
    }
}
