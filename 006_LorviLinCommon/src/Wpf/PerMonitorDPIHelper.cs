/*
 * Wraps the User32 GetDpiForWindow and GetDpiForSystem calls so callers can get the DPI of a
 * window, passed as an integer handle, or of the whole system.
 */
using System;
using System.Runtime.InteropServices;

namespace LorviLin.Common.Wpf
{
    public static class PerMonitorDPIHelper
    {
        [DllImport("User32", EntryPoint = "GetDpiForWindow")]
        private static extern int GetDpiForWindow(IntPtr hwnd);

        [DllImport("User32", EntryPoint = "GetDpiForSystem")]
        private static extern int GetDpiForSystem();

        public static int GetWindowDpi(int windowHandle)
        {
            return GetDpiForWindow(new IntPtr(windowHandle));
        }

        public static int GetSystemDpi()
        {
            return GetDpiForSystem();
        }
    }
}
