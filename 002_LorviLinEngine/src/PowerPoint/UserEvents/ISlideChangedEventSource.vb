Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.UserEvents
    Public Interface ISlideChangedEventSource
        ''' <summary>
        ''' Declares only a handler delegate. The interface itself has no members to implement.
        ''' </summary>
        Delegate Sub SlideChangedEventHandler(lastSlide As Slide)
    End Interface
End Namespace
