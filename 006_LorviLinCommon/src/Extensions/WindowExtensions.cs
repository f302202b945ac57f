using System;
using System.Windows;
using System.Windows.Interop;

namespace LorviLin.Common.Extensions
{
    public static class WindowExtensions
    {
        public static IntPtr GetWindowHandle(this Window window)
        {
            return new WindowInteropHelper(window).Handle;
        }
    }
}
