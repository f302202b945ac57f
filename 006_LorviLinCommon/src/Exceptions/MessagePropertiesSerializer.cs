using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace LorviLin.Common.Exceptions
{
    /// <summary>
    /// Carries MessageProperties as an exception's text across the cross-application API, where
    /// only a plain exception message goes through.
    /// </summary>
    public static class MessagePropertiesSerializer
    {
        private const string Marker = "LorviLinMessageProperties";

        public static string Serialize(MessageProperties messageProperties)
        {
            return new JObject { [Marker] = JObject.FromObject(messageProperties) }.ToString(Formatting.None);
        }

        public static bool IsMessage(string text)
        {
            return ReadProperties(text) != null;
        }

        public static MessageProperties Deserialize(string text)
        {
            return ReadProperties(text)?.ToObject<MessageProperties>();
        }

        private static JObject ReadProperties(string text)
        {
            if (string.IsNullOrWhiteSpace(text) || !text.TrimStart().StartsWith("{"))
                return null;
            try
            {
                return JObject.Parse(text)[Marker] as JObject;
            }
            catch (JsonException)
            {
                return null;
            }
        }
    }
}
