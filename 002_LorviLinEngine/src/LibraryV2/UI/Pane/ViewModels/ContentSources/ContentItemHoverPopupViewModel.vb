' Holds what a content item's hover popup displays: a thumbnail, title and content type fixed at
' construction, plus a writable flag used to request that the popup close.
Imports LorviLin.Engine.LibraryV2.UI.Pane.Views
Imports LorviLin.Common.Wpf
Imports LorviLin.ContentRepository.Tombstone.Services

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources
Public Class ContentItemHoverPopupViewModel
    Inherits NotifyPropertyChangedBase
    Implements IAttachedPopupViewModel

    Public Sub New(thumbnail As ThumbnailViewModel, title As String, contentType As ContentType)
        Me.Thumbnail = thumbnail
        Me.ContentType = contentType
        Me.Title = title
    End Sub

    Public ReadOnly Property Thumbnail As ThumbnailViewModel
    Public ReadOnly Property ContentType As ContentType
    Public ReadOnly Property Title As String

    ''' <summary>
    ''' Unlike the other properties, this is the only value that can change after construction.
    ''' </summary>
    Property ShouldBeClosed As Boolean Implements IAttachedPopupViewModel.ShouldBeClosed
End Class
End Namespace
