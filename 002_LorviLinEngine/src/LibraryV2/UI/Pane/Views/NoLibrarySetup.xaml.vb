' Declares the NoLibrarySetup view class; it adds no fields, methods or event handlers here.
Namespace LibraryV2.UI.Pane.Views
    Public Class NoLibrarySetup

    End Class
End Namespace
