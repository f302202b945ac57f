' A content source view model with a name, a source type, a selection flag and an event for
' arrange pane visibility.
Option Strict On
Option Explicit On

Imports LorviLin.Common.Enums

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources
    Public Interface IContentSourceViewModel
        ReadOnly Property FriendlyName As String
        ReadOnly Property ContentSourceType As ContentSourceType
        Property IsSelected As Boolean
        Event DisplayArrangePane(visible As Boolean)
    End Interface
End Namespace
