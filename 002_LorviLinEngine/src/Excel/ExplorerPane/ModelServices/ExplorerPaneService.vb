Imports LorviLin.Engine.Excel.ExplorerPane.Models

Namespace Excel.ExplorerPane.ModelServices
    ''' <summary>The workbooks open in Excel, as the explorer pane lists them.</summary>
    Public Class ExplorerPaneService
        Implements IExplorerPaneService

        Public Function GetWorkbooks() As IEnumerable(Of IExplorerPaneWorkbook) Implements IExplorerPaneService.GetWorkbooks
            Dim workbooks As New List(Of IExplorerPaneWorkbook)
            For Each workbook As Microsoft.Office.Interop.Excel.Workbook In Engine.Excel.Application.Workbooks
                workbooks.Add(New ExplorerPaneWorkbook(workbook))
            Next
            Return workbooks
        End Function
    End Class
End Namespace
