namespace LorviLin.ContentRepository.Tombstone.Connectors
{
    /// <summary>
    /// How far the current user can reach a content source.
    /// </summary>
    public enum AccessibilityType
    {
        Accessible,
        AccessibleForAdmin,
        View,
        PathNotFound,
        NotExists,
        NoAccess,
        InsufficientReadingRight,
        InsufficientWritingRight,
        ConnectionError,
        NetworkError,
        InvalidConfiguration,
        Inaccessible
    }
}
