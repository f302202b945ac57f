/*
 * Applies a function to each registry key and keeps the non-empty results in key order; a null or
 * empty string from the function means that key adds nothing to the list.
 */
using System;
using System.Collections.Generic;
using System.Security.Principal;
using LorviLin.Common.SystemInformation.VSTOKeys;

namespace Support.Reactivation
{
    static class RegistryKeysHelper
    {
        public static List<string> ApplyOnKeys(Func<RegistryKey, string> functionToApply, IEnumerable<RegistryKey> keys)
        {
            var resetKeys = new List<string>();
            foreach (var key in keys)
            {
                var resultOfTreatmentOnKey = functionToApply(key);
                if (string.IsNullOrEmpty(resultOfTreatmentOnKey) == false)
                {
                    resetKeys.Add(resultOfTreatmentOnKey);
                }
            }
            return resetKeys;
        }
    }
}
