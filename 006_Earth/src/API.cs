/*
 * Wraps Win32 calls from user32 and kernel32. FileOccupy probes a file by opening it for read and
 * write, reports true when that open fails, and otherwise closes the handle and reports false.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace Earth
{
    public static class API
    {
        [DllImport("user32", SetLastError = true)]
        public static extern long SetForegroundWindow(int hwnd);

        public const int OF_READWRITE = 2;
        public const int OF_SHARE_DENY_NONE = 64;
        public static readonly IntPtr HFILE_ERROR = new IntPtr(-1);

        [DllImport("kernel32.dll")]
        public static extern IntPtr _lopen(string lpPathName, int iReadWrite);

        [DllImport("kernel32.dll")]
        public static extern bool CloseHandle(IntPtr hObject);

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool FileOccupy(string filename)
        {
            // Share-deny-none keeps the probe from locking other users out. Any failure, including
            // a missing file or denied access, returns -1 and so also counts as occupied.
            IntPtr vHandle = _lopen(filename, OF_READWRITE | OF_SHARE_DENY_NONE);
            int vFile = unchecked((int)vHandle.ToInt64());
            if (vFile == HFILE_ERROR.ToInt32())
                return true;
            CloseHandle(new IntPtr(vFile));
            return false;
        }
    }
}
