Namespace ExcelExport.ExcelLinkManager.Repository
''' <summary>
''' The links of the presentation, kept in memory: loaded once, refreshed on demand, and kept in
''' step with updates and breaks.
''' </summary>
Public Interface ICachingLinkRepository
    Inherits ILinkRepository, ILinksCache, IDisposable
End Interface
End Namespace
