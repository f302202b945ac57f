namespace LorviLin.Common.SharePoint.Authentication
{
    /// <summary>
    /// Why a SharePoint library is reached; InteractiveAuthenticationBehavior tells from it whether the user may be asked to sign in.
    /// </summary>
    public enum ReasonType
    {
        Customisation,
        StartupForLibrary,
        StartupForTombstones,
        LibraryPaneLoading,
        Settings,
        SettingsLibrary,
        LibraryRootCreation,
        SlideCheck,
        SlideCheckActivation,
        AutoUpdate,
        ForLoginOnUpSlidStartup
    }
}
