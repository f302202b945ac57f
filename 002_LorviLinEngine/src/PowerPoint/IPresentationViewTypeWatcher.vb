' Gets the actual view type of a presentation and exposes an event for view type changes.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint
    Public Interface IPresentationViewTypeWatcher
        Function GetActualViewType(presentation As Presentation) As PpViewType
        Event PresentationViewTypeChanged As PresentationViewTypeWatcher.PresentationViewTypeChangedEventHandler
    End Interface
End Namespace
