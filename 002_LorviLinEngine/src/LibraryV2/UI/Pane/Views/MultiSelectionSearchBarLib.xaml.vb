' Declares the MultiSelectionSearchBarLib view class; it adds no fields, methods or event handlers
' here.
Namespace LibraryV2.UI.Pane.Views
    Public Class MultiSelectionSearchBarLib

    End Class
End Namespace
