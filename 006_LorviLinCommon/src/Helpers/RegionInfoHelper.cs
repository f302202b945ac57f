using System.Globalization;

namespace LorviLin.Common.Helpers
{
    public static class RegionInfoHelper
    {
        /// <summary>
        /// Whether the user's region measures in centimetres rather than inches.
        /// </summary>
        public static bool IsMetric()
        {
            return RegionInfo.CurrentRegion.IsMetric;
        }
    }
}
