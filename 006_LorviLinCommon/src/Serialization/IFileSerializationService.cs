namespace LorviLin.Common.Serialization
{
    /// <summary>
    /// Reads and writes objects in files, as the stores of table styles, templates and library
    /// notifications keep them.
    /// </summary>
    public interface IFileSerializationService
    {
        T LoadFrom<T>(string filePath);
        T LoadVersionedJsonFrom<T>(string filePath) where T : ConfigurationVersionDTO;
        void SaveTo<T>(T data, string filePath);
    }
}
