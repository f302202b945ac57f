' Declares the expanded, selected and visible flags that explorer tree nodes share.
Namespace Excel.ExplorerPane.ViewModels
Public Interface ITreeViewItemViewModel

    Property IsExpanded As Boolean
    Property IsSelected As Boolean
    Property IsVisible As Boolean

End Interface
End Namespace
