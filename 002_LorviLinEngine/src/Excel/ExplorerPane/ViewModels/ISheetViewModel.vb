' Declares a sheet node of the explorer tree, adding its name, refresh methods, a deletion check
' and two click-related events.
Namespace Excel.ExplorerPane.ViewModels
Public Interface ISheetViewModel
    Inherits ITreeViewItemViewModel

    ReadOnly Property Name As String

    Sub RefreshName()
    Sub RefreshVisibility()
    Function IsDeleted() As Boolean

    Event Clicked()
    Event SheetFromAnotherWorkbookSelected()

End Interface
End Namespace
