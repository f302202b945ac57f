Namespace LibraryV2.UI.Pane.Views
    ''' <summary>
    ''' The bottom part of the library pane: the items found. Its XAML holds all it shows.
    ''' </summary>
    Public Class PaneBottom
    End Class
End Namespace
