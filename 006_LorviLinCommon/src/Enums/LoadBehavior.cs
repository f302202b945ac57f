namespace LorviLin.Common.Enums
{
    /// <summary>
    /// The LoadBehavior registry value of an Office add-in, as Office documents it.
    /// </summary>
    public enum LoadBehavior
    {
        Unloaded_DoNotLoadAutomatically = 0,
        Loaded_DoNotLoadAutomatically = 1,
        Unloaded_LoadAtStartup = 2,
        Loaded_LoadAtStartup = 3,
        Unloaded_LoadOnDemand = 8,
        Loaded_LoadOnDemand = 9,
        Loaded_LoadAtNextStartupThenOnDemand = 16
    }
}
