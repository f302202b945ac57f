' Declares an awaitable command that refreshes the link repository.
Imports System.Threading.Tasks

Namespace ExcelExport.ExcelLinkManager
Public Interface IRefreshLinkRepositoryCommand

    Function ExecuteAsync() As Task

End Interface
End Namespace
