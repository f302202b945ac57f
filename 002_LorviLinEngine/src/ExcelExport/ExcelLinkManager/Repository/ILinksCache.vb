' Declares a cache that loads and refreshes asynchronously. Its events report the resulting size
' or the exception that was thrown.
Imports System.Threading.Tasks

Namespace ExcelExport.ExcelLinkManager.Repository
Public Interface ILinksCache
    Function LoadAsync() As Task

    Event Loaded(size As Integer)
    Event ExceptionWhileLoading(ex As Exception)

    Function RefreshAsync() As Task

    Event Refreshing()
    Event Refreshed(size As Integer)
    Event ExceptionWhileRefreshing(ex As Exception)
End Interface
End Namespace
