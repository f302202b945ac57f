' Keeps a list of open link-manager view models so the one tied to a given presentation can be
' found again.
Imports Microsoft.Office.Interop

Namespace ExcelExport.ExcelLinkManager
    Public Class OpenedExcelLinkManagers

        Private ReadOnly _openedExcelLinkManagers As New List(Of ExcelLinkManagerViewModel)


        Public Function TryGetExcelLinkManagerAssociatedTo(presentation As MsPowerPoint.Presentation) As ExcelLinkManagerViewModel
            ' Compares by reference, so it returns Nothing when no subscribed manager holds this
            ' exact presentation object, and the earliest subscribed one when several do.
            Return _openedExcelLinkManagers.FirstOrDefault(Function(excelLinkManagerViewModel) excelLinkManagerViewModel.Presentation Is presentation)
        End Function


        Public Sub Subscribe(excelLinkManager As ExcelLinkManagerViewModel)
            _openedExcelLinkManagers.Add(excelLinkManager)
        End Sub


        Public Sub Unsubscribe(excelLinkManager As ExcelLinkManagerViewModel)
            _openedExcelLinkManagers.Remove(excelLinkManager)
        End Sub

    End Class
End Namespace
