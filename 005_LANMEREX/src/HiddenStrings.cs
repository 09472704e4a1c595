// Stand-in of the hidden-string store that BeamForm reads (the obfuscator's, not in the repo):
// nothing is decoded, each string is its id as text.
namespace PayloadStore
{
    internal static class ResourceStrings
    {
        public static string Get(int id)
        {
            return id.ToString();
        }
    }
}
