' Code-behind for a user control that adds no behavior of its own.
Imports System.Windows.Controls

Namespace LibraryV2.UI.Pane.Views.ContentSources

Public Class MessageArea
    Inherits UserControl

End Class

End Namespace
