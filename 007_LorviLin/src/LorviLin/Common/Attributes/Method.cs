namespace LorviLin.Common.Attributes
{
    /// <summary>
    /// Diferentes format de sérialisation
    /// </summary>
    public enum Method
    {
        /// <summary>
        /// XML
        /// </summary>
        XML,

        /// <summary>
        /// JSON
        /// </summary>
        JSON,

        /// <summary>
        /// Binaire
        /// </summary>
        Binary,

        /// <summary>
        /// PasDeFormat
        /// </summary>
        AdHoc,

        /// <summary>
        /// CSV
        /// </summary>
        Csv,

        /// <summary>
        /// UI
        /// </summary>
        UI,
    }
}
