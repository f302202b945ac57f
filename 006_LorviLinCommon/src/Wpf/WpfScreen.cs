using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Interop;

namespace LorviLin.Common.Wpf
{
    /// <summary>
    /// A screen as WPF windows need it: its working area in pixels, and in WPF units once divided by
    /// the screen's scaling (the DPI over 96).
    /// </summary>
    public interface IWpfScreen
    {
        Rect WorkingArea { get; }
        Rect GetScaledWorkingArea();
        (double, double) GetScaling();
        double GetScaleFactor();
    }

    public class WpfScreen : IWpfScreen
    {
        private readonly Screen _screen;

        private WpfScreen(Screen screen)
        {
            _screen = screen;
        }

        public static WpfScreen Primary => new WpfScreen(Screen.PrimaryScreen);

        public static IEnumerable<WpfScreen> AllScreens() => Screen.AllScreens.Select(screen => new WpfScreen(screen));

        public static WpfScreen GetScreenFrom(IntPtr windowHandle) => new WpfScreen(Screen.FromHandle(windowHandle));

        public static WpfScreen GetScreenFrom(Window window) => GetScreenFrom(new WindowInteropHelper(window).Handle);

        public static WpfScreen GetScreenFrom(System.Drawing.Point point) => new WpfScreen(Screen.FromPoint(point));

        public Rect WorkingArea => new Rect(_screen.WorkingArea.X, _screen.WorkingArea.Y, _screen.WorkingArea.Width, _screen.WorkingArea.Height);

        public Rect GetScaledWorkingArea()
        {
            var (x, y) = GetScaling();
            var area = WorkingArea;
            return new Rect(area.X / x, area.Y / y, area.Width / x, area.Height / y);
        }

        /// <summary>
        /// The horizontal and vertical scaling: 1.5 for a screen at 144 DPI.
        /// </summary>
        public (double, double) GetScaling()
        {
            using (var graphics = Graphics.FromHwnd(IntPtr.Zero))
            {
                return (graphics.DpiX / 96.0, graphics.DpiY / 96.0);
            }
        }

        public double GetScaleFactor() => GetScaling().Item1;
    }
}
