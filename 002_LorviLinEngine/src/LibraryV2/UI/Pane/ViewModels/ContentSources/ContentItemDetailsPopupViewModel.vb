' Holds what a content item's details popup shows: a thumbnail, title, metadata entries and
' content type, all fixed at construction. Closing is driven by state: CloseCommand sets
' ShouldBeClosed to True, and anything bound to that property learns of it through the change
' notification.
Imports LorviLin.ContentRepository.Tombstone.Services
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools
Namespace LibraryV2.UI.Pane.ViewModels.ContentSources
    Public Class ContentItemDetailsPopupViewModel
        Inherits NotifyPropertyChangedBase
        Private _shouldBeClosed As Boolean
        Public ReadOnly Property Thumbnail As ThumbnailViewModel
        Public ReadOnly Property Title As String
        Public ReadOnly Property Metadata As List(Of MetadataEntryViewModel)
        Public ReadOnly Property ContentType As ContentType
        Public ReadOnly Property CloseCommand As ICommand = New LorviLinTheme.Commands.ActionCommand(Sub() ShouldBeClosed = True, True, "Close tooltip window")

        Public Sub New(thumbnail As ThumbnailViewModel,
                       title As String,
                       metadata As List(Of MetadataEntryViewModel),
                       contentType As ContentType)
            Me.Thumbnail = thumbnail
            Me.Title = title
            Me.Metadata = metadata
            Me.ContentType = contentType
        End Sub

        Public Property ShouldBeClosed As Boolean
            Get
                Return _shouldBeClosed
            End Get
            Set(value As Boolean)
                ' The guard raises the notification only on a real change, so invoking the close
                ' command again after the first time raises nothing further.
                If _shouldBeClosed = value Then Return
                _shouldBeClosed = value
                NotifyPropertyChanged("ShouldBeClosed")
            End Set
        End Property
    End Class
End Namespace
