/*
 * Marks enum fields that count as active usage of the add-in.
 */
using System;

namespace LorviLin.Stats.Tracking
{
    [AttributeUsage(AttributeTargets.Field)]
    public class ActiveUsageAttribute : Attribute
    {
    }
}
