using LorviLin.Common.Helpers;

namespace LorviLin.Common.Serialization
{
    /// <summary>
    /// Base of the configuration files written as JSON: MinimumLorviLinVersion is the lowest version
    /// that can read the file (by default the version that wrote it). JsonVersionningHelper checks it
    /// before the file is read.
    /// </summary>
    public interface IConfigurationVersion
    {
        string MinimumLorviLinVersion { get; set; }
    }

    [System.Serializable]
    public abstract class ConfigurationVersionDTO : IConfigurationVersion
    {
        public string MinimumLorviLinVersion { get; set; } = VersionHelper.GetCurrentVersion().ToString();
    }
}
