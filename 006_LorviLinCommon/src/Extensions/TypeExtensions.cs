using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace LorviLin.Common.Extensions
{
    public static class TypeExtensions
    {
        /// <summary>
        /// The public instance properties of the type, those its interfaces declare included (which
        /// GetProperties leaves out for an interface).
        /// </summary>
        public static IEnumerable<PropertyInfo> GetAllProperties(this Type type)
        {
            return type.GetProperties(BindingFlags.Public | BindingFlags.Instance)
                .Concat(type.GetInterfaces().SelectMany(i => i.GetProperties(BindingFlags.Public | BindingFlags.Instance)));
        }
    }
}
