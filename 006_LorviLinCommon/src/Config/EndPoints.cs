using System;

namespace LorviLin.Common.Config
{
    /// <summary>
    /// Addresses of the vendor's services. The back-end addresses follow TargetEnvironment, which the
    /// user settings set; Local points every service at this machine (http://localhost:5080).
    /// Web pages for the user (site, blog, support) do not depend on it.
    /// </summary>
    public static class EndPoints
    {
        public const string LocalAddress = "http://localhost:5080";
        private const string Website = "https://www.lorvilin.example";

        public static TargetEnvironment TargetEnvironment { get; set; } = TargetEnvironment.Production;

        /// <summary>
        /// The root address of a service in the current environment, such as https://testing-updateapi.lorvilin.example.
        /// </summary>
        public static string GetDomain(ApiDomain domain)
        {
            switch (TargetEnvironment)
            {
                case TargetEnvironment.Local:
                    return LocalAddress;
                case TargetEnvironment.Production:
                    return $"https://{domain.ToString().ToLowerInvariant()}.lorvilin.example";
                default:
                    return $"https://{TargetEnvironment.ToString().ToLowerInvariant()}-{domain.ToString().ToLowerInvariant()}.lorvilin.example";
            }
        }

        private static string Escape(string value) => Uri.EscapeDataString(value ?? string.Empty);

        public const string CommonTenant = "common";

        public static string AutomaticUpdateLicenseAddress => GetDomain(ApiDomain.AutomaticActivation) + "/license/update";
        public static string ActivationEndpoint() => GetDomain(ApiDomain.AutomaticActivation) + "/activation/request";
        public static string LibraryAccessEndpoint() => GetDomain(ApiDomain.AutomaticActivation) + "/library-access/request";

        public static string UpdateApiEndPoint(string encryptedUserInfo, int updateChannel, string installedCertificate, bool updateServiceInstalled) =>
            GetDomain(ApiDomain.UpdateApi) + $"/update?userInfo={Escape(encryptedUserInfo)}&channel={updateChannel}&certificate={Escape(installedCertificate)}&serviceInstalled={updateServiceInstalled}";
        public static string ChromiumUpdateEndPoint(string encryptedRequest) => GetDomain(ApiDomain.UpdateApi) + $"/chromium?request={Escape(encryptedRequest)}";
        public static string AllVersionsEndPoint() => GetDomain(ApiDomain.UpdateApi) + "/versions";

        /// <summary>
        /// Azure blob storage of a storage account: the Local target is the storage emulator on this machine.
        /// </summary>
        public static string BlobStorageAddress(string storageName) =>
            TargetEnvironment == TargetEnvironment.Local ? "http://localhost:10000/" + storageName : "https://" + storageName + ".blob.core.windows.net";

        /// <summary>
        /// The Power BI REST API: the Local target is a server on this machine.
        /// </summary>
        public static string PowerBiRestApi =>
            TargetEnvironment == TargetEnvironment.Local ? LocalAddress + "/powerbi" : "https://api.powerbi.com";

        public static string StatisticsSaveAddress => GetDomain(ApiDomain.Statistics) + "/statistics/save";

        public static string PortalPublicApiDomain => GetDomain(ApiDomain.PublicApi);
        public static string AccountSettingsEndPoint(string clientCode, string encryptedMail) =>
            PortalPublicApiDomain + $"/account-settings?client={Escape(clientCode)}&mail={Escape(encryptedMail)}";
        public static string ClientSettings(string clientId) => PortalPublicApiDomain + $"/integrator/clients/{Escape(clientId)}/settings";
        public static string AccountSettings(string accountId) => PortalPublicApiDomain + $"/integrator/accounts/{Escape(accountId)}/settings";
        public static string AllAccountsAndClientsEndPoint() => PortalPublicApiDomain + "/integrator/accounts-and-clients";
        public static string CustomizationCloudReadListEndpoint() => PortalPublicApiDomain + "/customizations/list";
        public static string CustomizationCloudAccessEndpoint(string clientId, string accountId) =>
            PortalPublicApiDomain + $"/customizations/access?client={Escape(clientId)}&account={Escape(accountId)}";
        public static string SetupGenerationEndPoint() => PortalPublicApiDomain + "/setup/generate";
        public static string GetSetupQueueSize(string licenseAuthToken) => PortalPublicApiDomain + $"/setup/queue?token={Escape(licenseAuthToken)}";
        public static string BrandfetchUrl => PortalPublicApiDomain + "/providers/logodatabase";

        public static string PitchlyAuthenticationEndpoint => PitchlyDomain + "/oauth/authorize";
        public static string PitchlyAuthenticationTokenEndpoint => PitchlyDomain + "/oauth/token";
        private static string PitchlyDomain => TargetEnvironment == TargetEnvironment.Local ? LocalAddress + "/pitchly" : "https://platform.pitchly.com";

        public static string LorviLinWebsiteEnglishAddress => Website + "/en";
        public static string LorviLinWebsiteFrenchAddress => Website + "/fr";
        public static string LorviLinBlogEnglishAddress => Website + "/en/blog";
        public static string LorviLinBlogFrenchAddress => Website + "/fr/blog";
        public static string LorviLinSupportAddress => Website + "/support";
        public static string LorviLinSupportBreadcrumbsAddress => Website + "/support/breadcrumbs";
        public static string LorviLinTutorialsAddress => Website + "/tutorials";
        public static string LorviLinUserGuidesAddress => Website + "/user-guides";
        public static string LorviLinWebinarsAddress => Website + "/webinars";
        public static string StatisticsUsageEnglishAddress => Website + "/en/statistics";
        public static string StatisticsUsageFrenchAddress => Website + "/fr/statistics";
        public static string StatisticsUsageHomeAddress => Website + "/statistics";
    }
}
