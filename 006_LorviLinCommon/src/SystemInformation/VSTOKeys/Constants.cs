/*
 * Holds the registry value names and key paths used to find and edit Office add-in registrations.
 * The machine-wide list covers Excel, PowerPoint and Word three ways: the plain path, the
 * ClickToRun virtual registry under Wow6432Node, and the ClickToRun path without it. The per-user
 * list has only the three plain paths.
 */
using System.Collections.Generic;

namespace LorviLin.Common.SystemInformation.VSTOKeys;

public static class Constants
{
    /// <summary>
    /// Value names read by RegistryKeyHelper; LoadBehavior is also written by
    /// RegistryKey.SetLoadBehavior.
    /// </summary>
    public const string LoadBehavior = "LoadBehavior";
    public const string FriendlyName = "FriendlyName";

    public static readonly List<string> LocalMachineKeysRelativePathForAddins = new()
    {
        @"SOFTWARE\Microsoft\Office\Excel\Addins",
        @"SOFTWARE\Microsoft\Office\PowerPoint\Addins",
        @"SOFTWARE\Microsoft\Office\Word\Addins",
        @"SOFTWARE\Microsoft\Office\ClickToRun\REGISTRY\MACHINE\Software\Wow6432Node\Microsoft\Office\Excel\Addins",
        @"SOFTWARE\Microsoft\Office\ClickToRun\REGISTRY\MACHINE\Software\Wow6432Node\Microsoft\Office\PowerPoint\Addins",
        @"SOFTWARE\Microsoft\Office\ClickToRun\REGISTRY\MACHINE\Software\Wow6432Node\Microsoft\Office\Word\Addins",
        @"SOFTWARE\Microsoft\Office\ClickToRun\REGISTRY\MACHINE\Software\Microsoft\Office\Excel\Addins",
        @"SOFTWARE\Microsoft\Office\ClickToRun\REGISTRY\MACHINE\Software\Microsoft\Office\PowerPoint\Addins",
        @"SOFTWARE\Microsoft\Office\ClickToRun\REGISTRY\MACHINE\Software\Microsoft\Office\Word\Addins"
    };

    public static readonly List<string> UsersKeysRelativePathForAddins = new()
    {
        @"SOFTWARE\Microsoft\Office\Excel\Addins",
        @"SOFTWARE\Microsoft\Office\PowerPoint\Addins",
        @"SOFTWARE\Microsoft\Office\Word\Addins"
    };

    /// <summary>
    /// {0} is filled by string.Format in RegistryKeyHelper.IsValidOfficeVersion with a version
    /// string such as "16.0", giving for example SOFTWARE\Microsoft\Office\16.0\Excel.
    /// </summary>
    public static readonly List<string> ParentKeysForResiliency = new List<string>
    {
        @"SOFTWARE\Microsoft\Office\{0}\Excel",
        @"SOFTWARE\Microsoft\Office\{0}\PowerPoint",
        @"SOFTWARE\Microsoft\Office\{0}\Word",
    };

    /// <summary>
    /// Two runtime setup key paths.
    /// </summary>
    public static readonly List<string> VstoKeys = new()
    {
        @"SOFTWARE\Microsoft\VSTO Runtime Setup\v4",
        @"SOFTWARE\Microsoft\VSTO Runtime Setup\v4R",
    };
}
