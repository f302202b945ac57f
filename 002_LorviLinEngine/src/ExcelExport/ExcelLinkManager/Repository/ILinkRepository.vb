' Declares the store of links with their slides. It returns the full list, accepts existing link
' information, processes updates and broken links asynchronously, and raises added, removed and
' updated events that carry the affected items.
Imports System.Threading.Tasks
Imports LorviLin.Engine.ImportExcel.LorviLinLink

Namespace ExcelExport.ExcelLinkManager.Repository
Public Interface ILinkRepository

    Event LinksAdded(links As IList(Of LinkWithAssociatedSlide))
    Event LinksRemoved(links As IList(Of LinkWithAssociatedSlide))
    Event LinksUpdated(updates As IList(Of LinkUpdate))

    Function GetAllLinks() As List(Of LinkWithAssociatedSlide)

    Function SetLinkInformation(existingLinkInformation As List(Of LinkInformation)) As Task

    Function ProcessAsync(updates As IList(Of LinkUpdate)) As Task
    Function ProcessBrokenLinksAsync(links As List(Of LorviLinLinkBase)) As Task

End Interface
End Namespace
