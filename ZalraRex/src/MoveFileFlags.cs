/*
 * Declares flag values for the Win32 MoveFileEx function and a P/Invoke binding to it in kernel32.
 * Because the enum is marked [Flags] and each value is a single bit, values can be OR-ed; for
 * example, ReplaceExisting | WriteThrough is 0x9.
 */
using System;
using System.Runtime.InteropServices;

namespace ZalraRex
{
    [Flags]
    internal enum MoveFileFlags
    {
        /// <summary>
        /// None is zero, so it sets no flag in Win32.
        /// </summary>
        None = 0x00000000,
        ReplaceExisting = 0x00000001,
        CopyAllowed = 0x00000002,
        DelayUntilReboot = 0x00000004,
        WriteThrough = 0x00000008,
        CreateHardLink = 0x00000010,
        FailIfNotTrackable = 0x00000020,
    }

    internal static class NativeMethods
    {
        /// <summary>
        /// With SetLastError set, a false return can be followed by Marshal.GetLastWin32Error to
        /// read the Win32 error code.
        /// </summary>
        [DllImport("kernel32.dll", SetLastError = true, CharSet = CharSet.Unicode)]
        public static extern bool MoveFileEx(string lpExistingFileName,
            string lpNewFileName, MoveFileFlags dwFlags);
    }
}
