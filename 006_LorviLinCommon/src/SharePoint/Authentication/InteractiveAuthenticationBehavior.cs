namespace LorviLin.Common.SharePoint.Authentication
{
    /// <summary>
    /// The sign-in window may open only when the user is at the origin of the access: not at startup,
    /// in the background (auto-update) or during a check that runs by itself.
    /// </summary>
    public class InteractiveAuthenticationBehavior
    {
        public bool CanInteract(ReasonType reason)
        {
            switch (reason)
            {
                case ReasonType.StartupForLibrary:
                case ReasonType.StartupForTombstones:
                case ReasonType.AutoUpdate:
                case ReasonType.SlideCheck:
                    return false;
                default:
                    return true;
            }
        }
    }
}
