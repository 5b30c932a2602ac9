/*
 * Wraps user32's MessageBox: NativeMethods holds its style flags and return codes,
 * UnsafeNativeMethods the import that takes them.
 */
using System;
using System.Runtime.InteropServices;

namespace aaup_gui
{
    /// <summary>
    /// Flags and results of user32's MessageBox.
    /// </summary>
    internal static class NativeMethods
    {
        /// <summary>
        /// One button set and one icon are OR-ed into the type argument: MB_YESNO | MB_ICONQUESTION
        /// gives 0x24.
        /// </summary>
        internal const uint MB_OKCANCEL = 0x00000001;
        internal const uint MB_YESNOCANCEL = 0x00000003;
        internal const uint MB_YESNO = 0x00000004;
        internal const uint MB_ICONERROR = 0x00000010;
        internal const uint MB_ICONQUESTION = 0x00000020;
        internal const uint MB_ICONWARNING = 0x00000030;
        internal const uint MB_ICONINFORMATION = 0x00000040;

        internal const int IDOK = 1;
        internal const int IDCANCEL = 2;
        internal const int IDYES = 6;
        internal const int IDNO = 7;
    }

    internal static class UnsafeNativeMethods
    {
        /// <summary>
        /// CharSet.Unicode makes the runtime bind the wide-character MessageBoxW entry point.
        /// </summary>
        [DllImport("user32.dll", CharSet = CharSet.Unicode)]
        internal static extern int MessageBox(IntPtr hWnd, string text, string caption, uint type);
    }
}
