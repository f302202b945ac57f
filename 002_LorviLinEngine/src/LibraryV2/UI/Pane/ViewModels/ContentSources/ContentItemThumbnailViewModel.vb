Imports System.Threading.Tasks
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.Tombstone.DynamicTombstones

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources
    ''' <summary>
    ''' The picture of a content item: the preview stored with it until the tombstone generator has
    ''' drawn the item, then that drawing.
    ''' </summary>
    Public Class ContentItemThumbnailViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _shapePreview As Byte()
        Private ReadOnly _tombstoneGenerator As ITombstoneGenerator
        Private _generatedImage As Byte()

        Public ReadOnly Property Id As Global.LorviLin.ContentRepository.Tombstone.ITombstoneID
        Public ReadOnly Property Format As String

        Public Sub New(id As Global.LorviLin.ContentRepository.Tombstone.ITombstoneID, shapePreview As Byte(), tombstoneGenerator As ITombstoneGenerator, format As String)
            Me.Id = id
            _shapePreview = shapePreview
            _tombstoneGenerator = tombstoneGenerator
            Me.Format = format
        End Sub

        Public Function GetImageBytes() As Byte()
            Return If(_generatedImage, _shapePreview)
        End Function

        Public Sub ResetThumbnail()
            _generatedImage = Nothing
            NotifyPropertyChanged(NameOf(GetImageBytes))
        End Sub

        Public Async Function LoadPictureAsync() As Task
            Dim image As Byte() = Await _tombstoneGenerator.TryGenerateThumbnailAsync()
            If image Is Nothing Then Return
            _generatedImage = image
            NotifyPropertyChanged(NameOf(GetImageBytes))
        End Function
    End Class
End Namespace
