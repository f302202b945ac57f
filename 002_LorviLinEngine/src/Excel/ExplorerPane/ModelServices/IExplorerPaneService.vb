' Declares the source of the workbook models that the explorer pane lists.
Imports LorviLin.Engine.Excel.ExplorerPane.Models

Namespace Excel.ExplorerPane.ModelServices
Public Interface IExplorerPaneService

    Function GetWorkbooks() As IEnumerable(Of IExplorerPaneWorkbook)

End Interface
End Namespace
