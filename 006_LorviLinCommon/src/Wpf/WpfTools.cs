using System.Windows;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace LorviLin.Common.Wpf
{
    public static class WpfTools
    {
        /// <summary>
        /// The suite's icon, for the windows' Icon.
        /// </summary>
        public static ImageSource LorviLinLogo { get; } =
            Imaging.CreateBitmapSourceFromHIcon(Properties.Resources.LorviLinOfficeIcon.Handle, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions());
    }
}
