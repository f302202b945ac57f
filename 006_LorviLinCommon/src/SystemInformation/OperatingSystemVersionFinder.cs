/*
 * Queries WMI for the Win32_OperatingSystem instance and joins its trimmed caption, its version
 * and its architecture with single spaces. First throws if the query yields no instance.
 */
using System.Linq;
using System.Management;

namespace LorviLin.Common.SystemInformation
{
    public static class OperatingSystemVersionFinder
    {
        public static string GetOSVersion()
        {
            var mangaementObject = new ManagementObjectSearcher("select * from Win32_OperatingSystem").Get().Cast<ManagementObject>().First();
            var caption = ((string)mangaementObject["Caption"]).Trim();
            var version = (string)mangaementObject["Version"];
            var architecture = mangaementObject["OSArchitecture"].ToString();

            return caption + " " + version + " " + architecture;
        }
    }
}
