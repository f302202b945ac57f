using System;
using Newtonsoft.Json.Linq;
using LorviLin.Common.Helpers;

namespace LorviLin.Common.Serialization
{
    public static class JsonVersionningHelper
    {
        private const string DefaultMessageFormat = "This file needs a more recent LorviLin version (at least {0}, current version is {1})";

        /// <summary>
        /// Throws InvalidJsonVersionException when the JSON object's MinimumLorviLinVersion is above
        /// the current version; messageFormat gets the needed version as {0} and the current one as {1}.
        /// JSON without that field, or with a value that is no version, is read by any version.
        /// </summary>
        public static void AssertJsonVersionIsCompatible(string json, string messageFormat = DefaultMessageFormat)
        {
            var token = JToken.Parse(json);
            var versionText = (token as JObject)?[nameof(ConfigurationVersionDTO.MinimumLorviLinVersion)]?.ToString();
            if (!Version.TryParse(versionText ?? string.Empty, out var expectedVersion))
            {
                return;
            }
            var currentVersion = VersionHelper.GetCurrentVersion();
            if (expectedVersion > currentVersion)
            {
                throw new InvalidJsonVersionException(string.Format(messageFormat, expectedVersion, currentVersion), expectedVersion);
            }
        }
    }
}
