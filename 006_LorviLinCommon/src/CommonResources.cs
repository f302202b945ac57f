/*
 * Exposes icons from the assembly's generated resource class and gathers, by reflection, the
 * values of public fields assignable to T from an object and, recursively, from the objects its
 * public fields hold.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using LorviLin.Common.Properties;

namespace LorviLin.Common
{
    public class CommonResources
    {
        public static Icon GetLorviLinOfficeIcon()
        {
            return Properties.Resources.LorviLinOfficeIcon;
        }

        public static Icon GetIconIfExistsOrNothing(string name)
        {
            // ResourceManager.GetObject returns null for an unknown name, and casting null to Icon
            // yields null; a resource of another type makes the cast throw.
            return (Icon) Properties.Resources.ResourceManager.GetObject(name);
        }

        public static IEnumerable<T> GetFieldsOfTypeRecursively<T>(object obj) where T : class
        {
            var list = new List<T>();

            if (obj == null) return list;

            var properties = obj.GetType().GetFields();

            // Nested matches are collected before this object's own fields, so deeper values come
            // first. TryGetVal turns a failing read into null, which the null check above ends
            // with an empty list.
            list.AddRange(properties.SelectMany(prop => GetFieldsOfTypeRecursively<T>(TryGetVal(prop, obj))));

            foreach (var prop in properties)
            {
                if (typeof(T).IsAssignableFrom(prop.FieldType))
                {
                    var property = prop.GetValue(obj) as T;
                    if (property != null)
                        list.Add(property);
                }
            }

            return list;
        }

        private static object TryGetVal(FieldInfo prop, object a)
        {
            try
            {
                return prop.GetValue(a);
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
}
