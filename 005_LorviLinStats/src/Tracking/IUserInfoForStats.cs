/*
 * User, machine and version details for stats. StatsSender uses Mail, CodeClient and
 * UsageStatisticsDeactivated; Session copies the OS, Office, version, machine and computer values.
 */
namespace LorviLin.Stats.Tracking
{
    public interface IUserInfoForStats
    {
        string CodeClient { get; set; }
        string CodeMachine { get; set; }
        string Mail { get; set; }
        bool UsageStatisticsDeactivated { get; set; }
        string ComputerName { get; set; }

        string OSDomain { get; set; }
        string OSUser { get; set; }
        string OSVersion { get; set; }
        string OfficeVersion { get; set; }
        string LorviLinVersion { get; set; }
        string LorviLinSetupVersion { get; set; }
    }
}
