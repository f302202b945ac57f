using System;
using System.Reflection;

namespace LorviLin.Scripting
{
    /// <summary>
    /// Adds extensions methods that are usually located at the <see cref="Wrappers.ValueWrapper"/> level.
    /// Trying to implement them in <see cref="Wrappers.ValueWrapper"/> would lead to infinite recursive instanciation due to the static context declaring some objects.
    /// </summary>
    public static class ScriptVisibleExtensions
    {
        /// <summary>
        /// Returns null when the member has no ScriptVisible attribute; there is no fallback name.
        /// </summary>
        public static string? GetScriptVisibleName(this MemberInfo member)
        {
            Attribute? attr = Attribute.GetCustomAttribute(member, typeof(ScriptVisible));
            return GetExposedName(attr);
        }

        public static string? GetScriptVisibleName(this Type type)
        {
            Attribute? attr = Attribute.GetCustomAttribute(type, typeof(ScriptVisible));
            // Unlike members, types fall back to their CLR name.
            return GetExposedName(attr) ?? type.Name;
        }

        private static string? GetExposedName(Attribute? attr)
        {
            return (attr as ScriptVisible)?.Name;
        }
    }
}
