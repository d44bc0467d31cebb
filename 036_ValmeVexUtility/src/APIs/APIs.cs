/*
 * Win32 interop: the paint message number and user32 imports that make a window active and deliver
 * a message to it synchronously, returning the window procedure's result.
 */
using System;
using System.Runtime.InteropServices;

namespace ValmeVex.Utility.APIs
{
    public static class Constants
    {
        // The PAINT Windows Message.
        public const int WM_PAINT = 0xF;
    }

    public static class Declarations
    {
        [DllImport("user32.dll")]
        public static extern IntPtr SetActiveWindow(IntPtr oHWND);

        [DllImport("user32.dll")]
        public static extern int SendMessage(IntPtr oHWND, int wMsg, int wParam, int lParam);
    }
}
