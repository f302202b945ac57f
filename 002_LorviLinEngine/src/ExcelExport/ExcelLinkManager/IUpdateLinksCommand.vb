' Declares a command that updates the given links for a given ViewType.
Imports LorviLin.Engine.ImportExcel.LorviLinLink

Namespace ExcelExport.ExcelLinkManager
Public Interface IUpdateLinksCommand

    Sub Execute(linksToUpdate As IEnumerable(Of ILorviLinLink), viewType As ViewType)

End Interface
End Namespace
