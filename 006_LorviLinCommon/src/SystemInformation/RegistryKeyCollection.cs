/*
 * Fills an observable collection, kept by the instance, with the add-in entries that
 * OfficeAddinsFinder reports. For each entry it reads the load behavior and, except for resiliency
 * keys, the friendly name from the registry.
 */
using System.Collections.ObjectModel;
using LorviLin.Common.SystemInformation.VSTOKeys;

namespace LorviLin.Common.SystemInformation
{
    public class RegistryKeyCollection
    {
        private ObservableCollection<RegistryKey> RegistryKeys { get; } = new ObservableCollection<RegistryKey>();

        public ObservableCollection<RegistryKey> GetOfficeAddinsInRegistry()
        {
            var registryKeys = OfficeAddinsFinder.FindAllOfficeAddins();

            foreach (var registryKey in registryKeys)
            {
                registryKey.SetLoadBehaviorFromRegistry();
                // Resiliency keys keep the name the finder already decoded from their binary
                // value.
                if (registryKey is ResiliencyKey == false)
                    registryKey.AddinFriendlyName = RegistryKeyHelper.GetKeyFriendlyName(registryKey.BaseKey, registryKey.SubPath);

                RegistryKeys.Add(registryKey);
            }

            // The collection is never cleared, so a second call appends the keys again after the
            // first set.
            return RegistryKeys;
        }
    }
}
