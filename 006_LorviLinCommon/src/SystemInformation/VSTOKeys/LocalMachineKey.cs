/*
 * A RegistryKey under HKEY_LOCAL_MACHINE opened through an explicit registry view. FullPath is
 * recomputed so it shows where a 32-bit view lands on a 64-bit system.
 */
using System.IO;
using Microsoft.Win32;

namespace LorviLin.Common.SystemInformation.VSTOKeys;

public class LocalMachineKey : RegistryKey
{
    public LocalMachineKey(RegistryView view, string subPath, bool is64BitOperatingSystem)
        : base(Registry.LocalMachine, subPath)
    {
        // Kept open: SetLoadBehavior opens the subkey from it later.
        BaseKey = Microsoft.Win32.RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, view);
        // Replaces the FullPath the base constructor built from the default LocalMachine key.
        FullPath = GetFullPathForMachineKey(view, SubPath, is64BitOperatingSystem);
    }

    private static string GetFullPathForMachineKey(RegistryView view, string subPath, bool is64BitOperatingSystem)
    {
        var isWow6432Node = view == RegistryView.Registry32 && is64BitOperatingSystem;
        // Replace is case-sensitive, so with view Registry32 on 64-bit
        // "SOFTWARE\Microsoft\Office\Word\Addins" becomes
        // HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Microsoft\Office\Word\Addins, while the inner
        // "Software" of the ClickToRun paths is left as it is.
        return Path.Combine(Registry.LocalMachine.Name, isWow6432Node ? subPath.Replace("SOFTWARE", @"SOFTWARE\Wow6432Node") : subPath);
    }
}
