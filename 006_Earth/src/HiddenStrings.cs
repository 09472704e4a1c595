// Stand-in of the obfuscator's hidden-string table and module start-up, which are not in the
// tree: nothing is decoded, each accessor returns the id as text and the start-up does nothing.
namespace eTx3cVImML9DIa6P9h
{
    internal static class etN7ru9NaY2PIZ7XEE
    {
        internal static string ejmAsiCMZ(int id) { return id.ToString(); }
    }
}

namespace eubSsbdK97gmqXthiQ
{
    internal static class eUc9bjVI2hakELayvm
    {
        internal static void mxikRfZzCsitX() { }
    }
}

namespace Earth
{
    internal static class HiddenText
    {
        internal static string Int(this string id) { return id; }
    }
}
