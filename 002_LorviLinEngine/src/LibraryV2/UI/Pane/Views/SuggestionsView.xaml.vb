' Declares the SuggestionsView view class; it adds no fields, methods or event handlers here.
Namespace LibraryV2.UI.Pane.Views
    Public Class SuggestionsView

    End Class
End Namespace
