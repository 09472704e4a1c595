/*
 * Forward-only cursor over a copy of the text for the Analysis parsers: GetChar peeks, GetChar(i)
 * looks i characters ahead, and ReadChar returns the current character and advances Ptr, each
 * giving '\0' past the end.
 */
using System.Text;
using System.Runtime.CompilerServices;

namespace Earth
{
    class LBuilder
    {
        private StringBuilder Text;
        /// <summary>
        /// Ptr is also appended to parser error messages to show where parsing stopped.
        /// </summary>
        internal int Ptr;

        [MethodImpl(MethodImplOptions.NoInlining)]
        public LBuilder(string txt)
        {
            Text = new StringBuilder(txt);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public char GetChar() { return Ptr < Text.Length ? Text[Ptr] : (char)0; }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public char GetChar(int i)
        {
            i += Ptr;
            return i < Text.Length ? Text[i] : (char)0;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public char ReadChar() { return Ptr < Text.Length ? Text[Ptr++] : (char)0; }
    }
}
