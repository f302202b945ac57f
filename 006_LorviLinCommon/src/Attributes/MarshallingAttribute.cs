using LorviLin.Common.Logging;
using Attribute = System.Attribute;
using AttributeTargets = System.AttributeTargets;

namespace LorviLin.Common.Attributes
{
    /// <summary>
    /// Item is a value to be used only during marshaling of data between processes.
    /// Arises from:
    ///     1) inability of the .Net framework ability to support by default serialization of a given type
    ///     2) existing code/data source having to be supported
    ///     3) inability to change to a common, LorviLin-native data format due to customer contracts
    ///     4) client or server needing independent representation due to inability to change the other
    ///     5) service limitation or protocol for interactions that must be followed
    ///     6) any data structure required to complete a cross-application task
    /// </summary>
    public class MarshallingAttribute : NonPublicSerializableAttribute { }

    /// <summary>
    /// A pure marker whose constructor arguments are not stored, so location, method and comment
    /// cannot be read back. AllowMultiple lets one type list every place it is serialized.
    /// </summary>
    [System.AttributeUsage(
        AttributeTargets.Class |
        AttributeTargets.Struct |
        AttributeTargets.Enum |
        AttributeTargets.Field |
        AttributeTargets.Interface |
        AttributeTargets.Delegate,
        AllowMultiple = true, Inherited = false)]
    public class SerializedInAttribute : Attribute
    {
        public SerializedInAttribute(string location, Method method, string comment = "")
        {
        }
        public SerializedInAttribute(Method method)
        {
        }
        public SerializedInAttribute(string location)
        {
        }
        public SerializedInAttribute() { }
        public string ID { get; set; }
        public Method Method { get; set; }
        public string Details { get; set; }
    }

    /// <summary>
    /// Base of the marker attributes below. They inherit this AttributeUsage, so they too can go on
    /// any target.
    /// </summary>
    [System.AttributeUsage(AttributeTargets.All)]
    public class NonPublicSerializableAttribute : Attribute { }

    public class LegacyAttribute : NonPublicSerializableAttribute { }

    public class UiSerializationAttribute : NonPublicSerializableAttribute { }
}
