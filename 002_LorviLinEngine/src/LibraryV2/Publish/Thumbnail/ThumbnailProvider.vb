Imports LorviLin.Engine.LibraryV2.Publish.PowerPointPublisher.SlideDeck

Namespace LibraryV2.Publish.Thumbnail
    ''' <summary>
    ''' Previews for the publish and replace windows: the selected slides as they are now, and the
    ''' library slide each one was inserted from.
    ''' </summary>
    Friend Class ThumbnailProvider
        Implements IThumbnailProvider

        Private ReadOnly _thumbnailCreator As IThumbnailCreator
        Private ReadOnly _sourceSlideHelper As SourceSlideHelper

        Public Sub New(thumbnailCreator As IThumbnailCreator, sourceSlideHelper As SourceSlideHelper)
            _thumbnailCreator = thumbnailCreator
            _sourceSlideHelper = sourceSlideHelper
        End Sub

        Public Function CreateThumbnails(slideList As List(Of MsPowerPoint.Slide)) As List(Of Byte()) Implements IThumbnailProvider.CreateThumbnails
            Return _thumbnailCreator.CreateThumbnails(slideList)
        End Function

        Public Function GetSourceThumbnailOrNothing(slide As MsPowerPoint.Slide) As Byte() Implements IThumbnailProvider.GetSourceThumbnailOrNothing
            Return _sourceSlideHelper.GetSourceSlideOrNothing(slide)?.Thumbnail
        End Function
    End Class
End Namespace
