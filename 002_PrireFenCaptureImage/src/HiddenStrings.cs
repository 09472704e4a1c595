// Stand-in of the obfuscator's hidden-string table, which is not in the tree: nothing is
// decoded, the accessor returns the id as text.
namespace Gyc2tX2x4hXg5vx0Hm {
    internal static class NqKSeZvUDbV7boU0gJ {
        internal static string WNMTh5H1vG(int id) {
            return id.ToString();
        }
    }
}
