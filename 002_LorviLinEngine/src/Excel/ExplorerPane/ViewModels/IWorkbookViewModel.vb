' Declares a workbook node of the explorer tree. Its sheet nodes sit in an ObservableCollection,
' which raises change notifications when sheets are added or removed, and a flag tracks whether
' the node holds the selected sheet.
Imports System.Collections.ObjectModel

Namespace Excel.ExplorerPane.ViewModels
Public Interface IWorkbookViewModel
    Inherits ITreeViewItemViewModel

    ReadOnly Property Name As String
    ReadOnly Property SheetViewModels As ObservableCollection(Of ISheetViewModel)
    Property IsParentOfSelectedSheet As Boolean

    Function IsMinimized() As Boolean

    Sub Refresh()
    Function IsInvalid() As Boolean
    Sub RefreshName()

    Event Clicked()

End Interface
End Namespace
