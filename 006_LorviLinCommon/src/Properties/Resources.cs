using System.Drawing;
using System.Globalization;
using System.Reflection;
using System.Resources;

namespace LorviLin.Common.Properties
{
    /// <summary>
    /// The assembly's icons, embedded as Properties/NAME.ico and reached by NAME.
    /// </summary>
    public static class Resources
    {
        public static ResourceManager ResourceManager { get; } = new IconResourceManager();

        public static Icon LorviLinOfficeIcon => (Icon)ResourceManager.GetObject(nameof(LorviLinOfficeIcon));

        /// <summary>
        /// GetObject gives the embedded icon of that name, or null when there is none.
        /// </summary>
        private sealed class IconResourceManager : ResourceManager
        {
            public override object GetObject(string name)
            {
                return GetObject(name, null);
            }

            public override object GetObject(string name, CultureInfo culture)
            {
                var stream = Assembly.GetExecutingAssembly().GetManifestResourceStream($"LorviLin.Common.Properties.{name}.ico");
                return stream == null ? null : new Icon(stream);
            }
        }
    }
}
