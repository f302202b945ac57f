/*
 * Picks a WPF data template by item type for the mixed system-information list: registry keys,
 * license information, and any other item as application information. Templates are looked up from
 * the container's resources, and a container that is not a FrameworkElement yields null.
 */
using System.Windows;
using System.Windows.Controls;
using LorviLin.Common.SystemInformation.VSTOKeys;
using LorviLin.Engine.Support;

namespace Support.UI
{
    public class SystemInfosTemplateSelector : DataTemplateSelector
    {
        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            var element = container as FrameworkElement;

            if (item is RegistryKey)
            {
                return element?.FindResource("OfficeAddinsTemplate") as DataTemplate;
            }

            if (item is LicenseInformation)
            {
                return element?.FindResource("LicenseInfosTemplate") as DataTemplate;
            }

            return element?.FindResource("ApplicationInfosTemplate") as DataTemplate;
        }
    }
}
