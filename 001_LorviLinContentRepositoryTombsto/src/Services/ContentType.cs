namespace LorviLin.ContentRepository.Tombstone.Services
{
    /// <summary>
    /// What a content source holds, as the server settings name it.
    /// </summary>
    public enum ContentType
    {
        DynamicLibrary,
        Tombstone,
        Image,
        Logo,
        Cv,
        Pictures
    }
}
