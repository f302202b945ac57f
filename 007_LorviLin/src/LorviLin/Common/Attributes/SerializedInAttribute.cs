/*
 * A marker attribute that may be applied several times to types, fields, interfaces and delegates.
 * Its constructors have empty bodies, so no argument is kept for reading at runtime.
 */
using System;

namespace LorviLin.Common.Attributes
{
  [AttributeUsage(AttributeTargets.Class | AttributeTargets.Struct | AttributeTargets.Enum | AttributeTargets.Field | AttributeTargets.Interface | AttributeTargets.Delegate, AllowMultiple = true, Inherited = false)]
  public class SerializedInAttribute : Attribute
  {
    public SerializedInAttribute(string location, Method method, string comment = "")
    {
    }

    public SerializedInAttribute(Method method)
    {
    }

  }
}
