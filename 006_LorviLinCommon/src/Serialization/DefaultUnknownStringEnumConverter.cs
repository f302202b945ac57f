using System;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;

namespace LorviLin.Common.Serialization
{
    /// <summary>
    /// Reads enum values written as names; a name this enum does not know gives its default value
    /// instead of failing, so new values sent by a server do not break reading.
    /// </summary>
    public class DefaultUnknownStringEnumConverter<T> : StringEnumConverter where T : struct
    {
        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            try
            {
                return base.ReadJson(reader, objectType, existingValue, serializer);
            }
            catch (JsonSerializationException)
            {
                return default(T);
            }
        }
    }
}
