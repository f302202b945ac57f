' Exposes one argument-less event, FormattingGalleryClickedEvent.
Namespace PowerPoint.UserEvents
    Public Interface IFormattingGalleryClickedEventBearer
        Event FormattingGalleryClickedEvent()
    End Interface
End Namespace
