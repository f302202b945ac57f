using System;

namespace LorviLin.ContentRepository.Tombstone.Connectors
{
    /// <summary>
    /// What a content source lets the pane do.
    /// </summary>
    [Flags]
    public enum DataSourceFeatures
    {
        None = 0,
        Browse = 1,
        InsertAll = 2,
        SortResults = 4,
        SaveSearch = 8,
        EditTemplate = 16,
        StoreSelection = 32,
        RequiresSequentialImagesDownload = 64,
        CanResize = 128,
        // The name the engine's pane uses for StoreSelection.
        Store = StoreSelection
    }
}
