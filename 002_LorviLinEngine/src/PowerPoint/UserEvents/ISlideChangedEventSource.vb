Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.UserEvents
    Public Interface ISlideChangedEventSource
        ''' <summary>
        ''' Handlers receive the slide being left.
        ''' </summary>
        Delegate Sub SlideChangedEventHandler(lastSlide As Slide)
        Event SlideChanged As SlideChangedEventHandler
    End Interface
End Namespace
