using LorviLin.Common.Attributes;

namespace LorviLin.Common.Config
{
    /// <summary>
    ///     Environments targets
    /// </summary>
    public enum TargetEnvironment
    {
        /// <summary>
        ///     Production: w/ ADFS
        /// </summary>
        Production,

        /// <summary>
        ///     Production2: Azure AD
        /// </summary>
        Production2,

        /// <summary>
        ///     Testing environment
        /// </summary>
        Testing,

        /// <summary>
        ///     Develop w/ ADFS
        /// </summary>
        Develop,

        /// <summary>
        ///     Local environments
        /// </summary>
        Local,
    }
}
