namespace LorviLin.Common.Enums
{
    /// <summary>
    /// What the user can do with a content source or library.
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
