using System;
using System.Linq;
using System.Reflection;

namespace LorviLin.Stats.Tracking
{
    /// <summary>
    /// Lists the LorviLinActions members that carry each category attribute. Reflection runs once,
    /// on first use of the class.
    /// </summary>
    public class ActionCategory
    {
        public static readonly LorviLinActions[] ActiveUsages = GetActionsWithAttribute(typeof(ActiveUsageAttribute));
        public static readonly LorviLinActions[] NonUsages = GetActionsWithAttribute(typeof(NonUsageAttribute));

        /// <summary>
        /// The public static fields of an enum type are its members. A member with neither
        /// attribute lands in neither list.
        /// </summary>
        private static LorviLinActions[] GetActionsWithAttribute(Type attributeType)
        {
            return typeof(LorviLinActions)
                .GetFields(BindingFlags.Public | BindingFlags.Static)
                .Where(field => field.IsDefined(attributeType, inherit: true))
                .Select(field => (LorviLinActions)field.GetValue(null))
                .ToArray();
        }
    }
}
