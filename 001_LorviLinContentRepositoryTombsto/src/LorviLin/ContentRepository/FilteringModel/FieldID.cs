namespace LorviLin.ContentRepository.FilteringModel
{
    /// <summary>
    /// A field known only by its display name and type, as a user enters it.
    /// </summary>
    public class FieldID : IFieldID
    {
        public FieldID(string friendlyName, FieldType type)
        {
            FriendlyName = friendlyName;
            Type = type;
        }

        public string FriendlyName { get; }
        public FieldType Type { get; }
    }
}
