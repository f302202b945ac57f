' Hides workbook and sheet view models whose names do not contain the search text, ignoring case
' under the current culture. SearchAsync cancels any earlier run and starts Search on a background
' task. Search sets each sheet's visibility, then each workbook's from its sheets, and raises
' SearchFinished only if it is not cancelled.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Threading
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Excel.ExplorerPane.ViewModels
Namespace Excel.ExplorerPane.ViewModelServices
Public Class SearchService
    Private _currentlyRunningSearch As CancellationTokenSource
    Public ReadOnly WorkbookViewModels As ObservableCollection(Of IWorkbookViewModel)

    Public Event SearchFinished As EventHandler
    Public Sub New(workbookViewModels As ObservableCollection(Of IWorkbookViewModel))
        Me.WorkbookViewModels = workbookViewModels
    End Sub
    Public Sub SearchAsync(searchText As String)
        ' A cancelled older search returns at its next check without raising SearchFinished.
        _currentlyRunningSearch?.Cancel()
        _currentlyRunningSearch = New CancellationTokenSource()
        Dim cancellationToken = _currentlyRunningSearch.Token

        Task.Run(Sub() Search(searchText, cancellationToken), cancellationToken)
    End Sub
    Public Sub Search(searchText As String, cancellationToken As CancellationToken)
        For Each workbookViewModel In WorkbookViewModels
            If cancellationToken.IsCancellationRequested Then
                Return
            End If
            Dim sheetViewModels = workbookViewModel.SheetViewModels
            For Each sheet In sheetViewModels
                If cancellationToken.IsCancellationRequested Then
                    Return
                End If
                sheet.IsVisible = sheet.Name.ContainsWithStringComparison(searchText, StringComparison.CurrentCultureIgnoreCase)
            Next
            ' A workbook with no matching sheets, or no sheets at all, is hidden.
            workbookViewModel.IsVisible = sheetViewModels.Any(Function(sheet) sheet.IsVisible)
        Next

        ' When started by SearchAsync, this is raised on a thread-pool thread.
        RaiseEvent SearchFinished(Me, Nothing)
    End Sub

    Public Function HasSearchResults() As Boolean

        Return WorkbookViewModels.Any(Function(workbook) workbook.IsVisible)
    End Function
End Class
End Namespace
