using System.IO;
using System.Text;
using Newtonsoft.Json;

namespace LorviLin.Common.Serialization
{
    /// <summary>
    /// Reads and writes objects as indented UTF-8 JSON files.
    /// </summary>
    public class JsonFileSerializationService : IFileSerializationService
    {
        public T LoadFrom<T>(string filePath)
        {
            return JsonConvert.DeserializeObject<T>(File.ReadAllText(filePath, Encoding.UTF8));
        }

        /// <summary>
        /// Checks the file's minimum version before reading it (see JsonVersionningHelper).
        /// </summary>
        public T LoadVersionedJsonFrom<T>(string filePath) where T : ConfigurationVersionDTO
        {
            var json = File.ReadAllText(filePath, Encoding.UTF8);
            JsonVersionningHelper.AssertJsonVersionIsCompatible(json);
            return JsonConvert.DeserializeObject<T>(json);
        }

        /// <summary>
        /// Creates the folder when missing and replaces the file.
        /// </summary>
        public void SaveTo<T>(T data, string filePath)
        {
            var folder = Path.GetDirectoryName(Path.GetFullPath(filePath));
            Directory.CreateDirectory(folder);
            File.WriteAllText(filePath, JsonConvert.SerializeObject(data, Formatting.Indented), Encoding.UTF8);
        }
    }
}
