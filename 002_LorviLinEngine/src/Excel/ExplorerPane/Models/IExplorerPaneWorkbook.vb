' Declares the read-only workbook model for the explorer pane: its name, its sheets and its
' minimized state.
Imports LorviLin.Engine.Tools.OfficeWrapper.Sheet

Namespace Excel.ExplorerPane.Models
Public Interface IExplorerPaneWorkbook

    ReadOnly Property Sheets As IEnumerable(Of ISheet)

    ReadOnly Property Name As String
    Function IsMinimized() As Boolean
End Interface
End Namespace
