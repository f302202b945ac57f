/*
 * Deactivates each given registry key through RegistryKeysHelper and returns the non-empty result
 * text of each key.
 */
using System.Collections.Generic;
using System.Security.Principal;
using LorviLin.Common.SystemInformation.VSTOKeys;

namespace Support.Reactivation
{
    static class LorviLinDeactivation
    {
        public static List<string> DeactivateKeys(IEnumerable<RegistryKey> keys)
        {
            return RegistryKeysHelper.ApplyOnKeys((key) => key.DeactivateKeyIfNeeded(), keys);
        }
    }
}
