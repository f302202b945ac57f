' Refreshes a selected item count after a change and unselects the following pages.
Option Strict On
Option Explicit On

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources
    Public Interface ISelectedItemsCount
        Sub RefreshSelectedItemsCount(itemUnselected As Boolean)
        Sub UnselectNextPages()
    End Interface
End Namespace
