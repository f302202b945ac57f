' Builds a SlideDecksExtractor whose stored-deck factory uses a new ThumbnailCreator, passing
' through the caller's tagger and outdated-notification flag.
Imports LorviLin.Engine.LibraryV2.Insert.Slides
Imports LorviLin.Engine.LibraryV2.Publish.Thumbnail
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck
    Friend Class SlideDecksExtractorFactory
        Friend Shared Function Build(slideTagger As ISlideTagger, notifyWhenOutdated As Boolean) As SlideDecksExtractor
            Return New SlideDecksExtractor(New StoredSlideDeckFactory(New ThumbnailCreator), slideTagger, notifyWhenOutdated)
        End Function
    End Class
End Namespace
