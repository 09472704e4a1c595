// Stand-in of the obfuscator runtime that was compiled into 008_E (E.dll): its hidden-string
// accessor, its type-token resolver and its start-up call. The string table is not in the repo
// and is not decoded: the accessor returns the id as text, and the start-up call does nothing and
// grants nothing. Compiled into E.
using System;

namespace CryptoUtilities
{
    internal static class CryptoHelper
    {
        internal static string DecodeString(int id)
        {
            return id.ToString();
        }
    }
}

namespace Bootstrapper
{
    internal static class RuntimeInitializer
    {
        internal static void Initialize()
        {
        }
    }
}

namespace E筋模板
{
    public partial class MainForm
    {
        // The type tokens, by their use: 16777219 a text column, 16777228 a whole-number column.
        internal static RuntimeTypeHandle ResolveTypeHandle(int token)
        {
            return (token == 16777219 ? typeof(string) : typeof(int)).TypeHandle;
        }
    }
}
