' An item exposing a settable name used for sorting.
Option Strict On
Option Explicit On

Namespace LibraryV2.UI.Pane.ViewModels
    Public Interface ISortableItem
        Property Name As String
    End Interface
End Namespace
