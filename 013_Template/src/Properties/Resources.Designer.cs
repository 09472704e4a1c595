// Strongly typed access to Properties/Resources.resx (blank placeholder images V0-V4 and
// DefaultKey, whose value is not in the tree: the entry holds its own name).
namespace Template.Properties
{
    using System.Drawing;
    using System.Resources;

    internal static class Resources
    {
        private static ResourceManager resourceMan;

        internal static ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new ResourceManager("Template.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static string DefaultKey { get { return ResourceManager.GetString("DefaultKey"); } }
        internal static Bitmap V0 { get { return (Bitmap)ResourceManager.GetObject("V0"); } }
        internal static Bitmap V1 { get { return (Bitmap)ResourceManager.GetObject("V1"); } }
        internal static Bitmap V2 { get { return (Bitmap)ResourceManager.GetObject("V2"); } }
        internal static Bitmap V3 { get { return (Bitmap)ResourceManager.GetObject("V3"); } }
        internal static Bitmap V4 { get { return (Bitmap)ResourceManager.GetObject("V4"); } }
    }
}
