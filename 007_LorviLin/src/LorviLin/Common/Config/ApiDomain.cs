namespace LorviLin.Common.Config
{
    /// <summary>
    /// Webservices with routes depending on LorviLin self-hoisted service or FunctionApp
    /// </summary>
    public enum ApiDomain
    {
        /// <summary>
        /// Members take implicit values 0 to 4; reordering changes them.
        /// </summary>
        AutomaticActivation,
        UpdateApi,
        Statistics,
        ActivationPage,
        PublicApi
    }
}
