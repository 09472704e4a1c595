// Stand-in of the obfuscator runtime that was compiled into 010_Publics (Publics.dll): its
// hidden-string accessors, its type-token resolver and its start-up calls. The string table is
// not in the repo and is not decoded: every string accessor returns the id as text, the hidden
// flag reads true, and the start-up calls do nothing and grant nothing. Compiled into Publics.
using System;

namespace StringTable
{
    internal static class StringLookup
    {
        internal static string pIFxCpRCA9(int id)
        {
            return id.ToString();
        }

        internal static string GetString(int id)
        {
            return id.ToString();
        }

        internal static bool VhwxoZCsC4(int id)
        {
            return true;
        }
    }
}

namespace ModuleResolver
{
    internal static class TokenResolver
    {
        // The type tokens, by their use: 16777219 a text column, the others numeric columns.
        internal static RuntimeTypeHandle nH5mLI0yJoitN(int token)
        {
            return (token == 16777219 ? typeof(string) : typeof(double)).TypeHandle;
        }
    }
}

namespace Publics
{
    public partial class Acad
    {
        private static void RunStartup()
        {
        }

        private static void RunShutdown()
        {
        }
    }

    public partial class InputBox1
    {
        private static void LYXk5Icaa2nburaRNbc(object form)
        {
        }
    }

    public partial class wenbenkuang
    {
        private static void uu3l2TK438HLBtgcR4a(object form)
        {
        }
    }
}
