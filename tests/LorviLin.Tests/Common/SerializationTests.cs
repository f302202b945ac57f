using System;
using System.IO;
using LorviLin.Common.Helpers;
using LorviLin.Common.Serialization;
using Newtonsoft.Json;
using Tools.Licensing;
using System.Security.Cryptography;
using Xunit;

namespace LorviLin.Tests.Common
{
    public class SerializationTests
    {
        private class Settings : ConfigurationVersionDTO
        {
            public string Name { get; set; }
        }

        private enum Shade
        {
            Unknown,
            Blue
        }

        private class Colored
        {
            [JsonConverter(typeof(DefaultUnknownStringEnumConverter<Shade>))]
            public Shade Shade { get; set; }
        }

        [Fact]
        public void AFileWrittenByANewerVersionIsRefused()
        {
            var path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "settings.json");
            var service = new JsonFileSerializationService();
            service.SaveTo(new Settings { Name = "team" }, path);
            Assert.Equal("team", service.LoadVersionedJsonFrom<Settings>(path).Name);

            var newer = new Version(VersionHelper.GetCurrentVersion().Major + 1, 0);
            service.SaveTo(new Settings { Name = "team", MinimumLorviLinVersion = newer.ToString() }, path);
            var refused = Assert.Throws<InvalidJsonVersionException>(() => service.LoadVersionedJsonFrom<Settings>(path));
            Assert.Equal(newer, refused.ExpectedVersion);
            Directory.Delete(Path.GetDirectoryName(path), true);
        }

        [Fact]
        public void AnUnknownEnumNameReadsAsTheDefault()
        {
            Assert.Equal(Shade.Blue, JsonConvert.DeserializeObject<Colored>("{\"Shade\":\"Blue\"}").Shade);
            Assert.Equal(Shade.Unknown, JsonConvert.DeserializeObject<Colored>("{\"Shade\":\"Purple\"}").Shade);
        }

        [Fact]
        public void EncryptedTextDecryptsToItself()
        {
            var encrypted = StringEncryption<AesManaged>.Encrypt("{\"Mail\":\"user@company.example\"}");
            Assert.NotEqual("{\"Mail\":\"user@company.example\"}", encrypted);
            Assert.Equal("{\"Mail\":\"user@company.example\"}", StringEncryption<AesManaged>.Decrypt(encrypted));
        }
    }
}
