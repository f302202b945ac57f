using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using Newtonsoft.Json;

namespace LorviLin.Common.Serialization
{
    /// <summary>
    /// Writes an image as the Base64 text of its PNG form, and reads it back.
    /// </summary>
    public class JsonImageConverter : JsonConverter
    {
        public override bool CanConvert(Type objectType)
        {
            return typeof(Image).IsAssignableFrom(objectType);
        }

        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            var base64 = reader.Value as string;
            if (string.IsNullOrEmpty(base64))
            {
                return null;
            }
            return new Bitmap(new MemoryStream(Convert.FromBase64String(base64)));
        }

        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            using (var stream = new MemoryStream())
            {
                ((Image)value).Save(stream, ImageFormat.Png);
                writer.WriteValue(Convert.ToBase64String(stream.ToArray()));
            }
        }
    }
}
