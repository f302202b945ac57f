/*
 * A marker attribute with no data, allowed on methods only.
 */
using System;

namespace LorviLin.Common.Wpf
{
    [AttributeUsage(AttributeTargets.Method)]
    public class AsyncVoidEventHandlerAttribute : Attribute
    {
    }
}
