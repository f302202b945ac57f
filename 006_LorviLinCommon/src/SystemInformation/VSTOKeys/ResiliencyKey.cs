/*
 * A RegistryKey whose fix removes one value from a key under HKEY_USERS. It picks the first value
 * whose binary data, decoded as UTF-16, contains "LORVILIN" ignoring case.
 */
using System;
using System.IO;
using Microsoft.Win32;
using static LorviLin.Common.Extensions.StringsExtensions;

namespace LorviLin.Common.SystemInformation.VSTOKeys;

public class ResiliencyKey : RegistryKey
{
    public ResiliencyKey(Microsoft.Win32.RegistryKey baseKey,
        string subPath) : base(baseKey, subPath)
    {
        FullPath = Path.Combine(BaseKey.Name, SubPath);
    }
    
    public override string FixKeyIfNeeded()
    {
        // Opens from HKEY_USERS with write access, regardless of BaseKey.
        using var key = Microsoft.Win32.Registry.Users.OpenSubKey(SubPath, true);
        if (key == null)
        {
            return "";
        }

        foreach (var keyValue in key.GetValueNames())
        {
            var convertedValue = RegistryKeyHelper.ConvertHexToString((byte[])key.GetValue(keyValue, "")) ?? "";
            if (!convertedValue.ContainsWithStringComparison("LORVILIN", StringComparison.OrdinalIgnoreCase))
            {
                continue;
            }

            // Deletes only the first match and returns at once; further matching values need
            // another call.
            key.DeleteValue(keyValue);
            return $"ResiliencyKey {keyValue}";
        }
        return "";
    }

}
