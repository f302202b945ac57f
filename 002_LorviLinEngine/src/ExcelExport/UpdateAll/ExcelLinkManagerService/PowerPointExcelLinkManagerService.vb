' Opens the Excel link manager from PowerPoint through the injected command, and reports the
' feature as always available.
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager

Namespace ExcelExport.UpdateAll.ExcelLinkManagerService
Public Class PowerPointExcelLinkManagerService
    Implements IExcelLinkManagerService


    Private ReadOnly _openExcelLinkManagerCommand As OpenExcelLinkManagerCommand

    Public Sub New(openExcelLinkManagerCommand As OpenExcelLinkManagerCommand)
        _openExcelLinkManagerCommand = openExcelLinkManagerCommand
    End Sub

    Public Function IsSupported() As Boolean Implements IExcelLinkManagerService.IsSupported
        Return True
    End Function

    Public Sub OpenExcelLinkManager() Implements IExcelLinkManagerService.OpenExcelLinkManager
        ' The builder callback returns the builder unchanged, so the manager opens without extra
        ' configuration.
        _openExcelLinkManagerCommand.ExecuteWithoutEngine(Function(excelLinkManagerBuilder) excelLinkManagerBuilder)
    End Sub
End Class
End Namespace
