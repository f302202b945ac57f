' Declares an awaitable command that breaks a given list of links.
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports System.Threading.Tasks

Namespace ExcelExport.ExcelLinkManager
Public Interface IBreakLinksCommand

    Function ExecuteAsync(linksToBreak As List(Of LorviLinLinkBase)) As Task

End Interface
End Namespace
