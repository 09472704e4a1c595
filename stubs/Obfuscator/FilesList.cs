// Stand-in of the obfuscator runtime that was compiled into 007_FilesList (FilesList.dll): its
// hidden-string accessor and its start-up calls. The string table is not in the repo and is not
// decoded: every string accessor returns the id as text, the hidden flag reads true, and the
// start-up calls (the module's, the resources class's and the tree's own) do nothing and grant
// nothing. Compiled into FilesList.
namespace AppStrings
{
    internal static class StringLookup
    {
        internal static string GetString(int id)
        {
            return id.ToString();
        }

        internal static string N0PArKYgxN(int id)
        {
            return id.ToString();
        }

        internal static bool GetFlag(int id)
        {
            return true;
        }
    }
}

namespace AppLauncher
{
    internal static class LicenseInitializer
    {
        internal static void kLjw4iIsCLsZtxc4lksN0j()
        {
        }
    }
}

namespace ApplicationBootstrap
{
    internal static class ControlSetup
    {
        internal static void fMoNlwZzycM84()
        {
        }
    }
}

namespace Properties
{
    internal partial class LocalizedResources
    {
        private static void c7d7iRNf0tCcBObSaC(object instance)
        {
        }
    }
}

namespace FilesList
{
    public partial class TreeViews
    {
        private void InitializeResources()
        {
        }

        private static void InitializeTreeView(object tree)
        {
        }
    }
}
