namespace LorviLin.Common.Enums
{
    /// <summary>
    /// Office versions
    /// </summary>
    public enum OfficeVersions
    {
        /// <summary>
        /// 2010
        /// </summary>
        v2010 = 14,

        /// <summary>
        /// 2013
        /// </summary>
        v2013 = 15,

        /// <summary>
        /// 2016
        /// </summary>
        v2016 = 16
    }
}
