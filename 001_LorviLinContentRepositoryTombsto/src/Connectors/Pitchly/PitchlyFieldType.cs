namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly
{
    /// <summary>
    /// Field types as Pitchly names them. A name Pitchly sends that is not listed here reads as
    /// Unreal, the default.
    /// </summary>
    public enum PitchlyFieldType
    {
        Unreal,
        Ref,
        RefMultiple,
        Number,
        Currency,
        Date,
        Enum,
        EnumTags,
        Boolean,
        Attachment,
        TextBlock,
        String,
        Lookup,
        Formula,
        CreatedAt,
        UpdatedAt
    }
}
