/*
 * Marks enum fields that count as non-usage actions.
 */
using System;

namespace LorviLin.Stats.Tracking
{
    [AttributeUsage(AttributeTargets.Field)]
    public class NonUsageAttribute : Attribute
    {
    }
}
