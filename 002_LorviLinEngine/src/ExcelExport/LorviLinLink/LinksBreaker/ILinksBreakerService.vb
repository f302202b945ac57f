' Declares breaking a given link list or the current selection, reading the selected links,
' showing an empty-selection message, and a LinksBroken event.
Imports LorviLin.Engine.ImportExcel.LorviLinLink

Namespace ExcelExport.LorviLinLink.LinksBreaker
Public Interface ILinksBreakerService
    Event LinksBroken(links As List(Of LorviLinLinkBase))

    Sub BreakLinks(links As List(Of LorviLinLinkBase))

    Sub BreakSelectedLinks()
    Function GetSelectedLinks() As List(Of LorviLinLinkBase)

    Sub ShowEmptySelectionErrorMessage()

End Interface
End Namespace
