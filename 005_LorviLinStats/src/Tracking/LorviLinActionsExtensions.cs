/*
 * Lets code ask whether an action is tagged as active usage.
 */
using System.Linq;

namespace LorviLin.Stats.Tracking
{
    public static class LorviLinActionsExtensions
    {
        /// <summary>
        /// Looks the action up in the array that ActionCategory builds by reflection over fields
        /// marked ActiveUsageAttribute.
        /// </summary>
        public static bool IsActiveUsage(this LorviLinActions action)
        {
            return ActionCategory.ActiveUsages.Contains(action);
        }
    }
}
