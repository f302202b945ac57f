' Exposes SlideDeleted through its own argument-less handler delegate.
Namespace PowerPoint.UserEvents
    Public Interface ISlideDeletedEventSource
        Delegate Sub SlideDeletedEventHandler()
        Event SlideDeleted As SlideDeletedEventHandler
    End Interface
End Namespace
