Imports System.Threading.Tasks
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository

Namespace ExcelExport.ExcelLinkManager
    ''' <summary>
    ''' Reads the links of the presentation again into the cache.
    ''' </summary>
    Public Class RefreshLinkRepositoryCommand
        Implements IRefreshLinkRepositoryCommand

        Private ReadOnly _linksCache As ILinksCache

        Public Sub New(linksCache As ILinksCache)
            _linksCache = linksCache
        End Sub

        Public Function ExecuteAsync() As Task Implements IRefreshLinkRepositoryCommand.ExecuteAsync
            Return _linksCache.RefreshAsync()
        End Function
    End Class
End Namespace
