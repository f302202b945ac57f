' Represents a whole presentation as a check location. It stores the presentation adapter and uses
' the first entry of its SlidesWithoutToc as the location's slide.
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters

Namespace PowerpointToolbox.SlideCheck.Locations

    Public Class PresentationLocation
        Implements ILocation
        Private ReadOnly _Slide As ISlideAdapter

        Sub New(presentationAdapter As IPresentationAdapter)
            ' FirstOrDefault yields Nothing when SlidesWithoutToc is empty, so Slide can be
            ' Nothing for such a presentation. The slide is picked once here and is not looked up
            ' again later.
            _Slide = presentationAdapter.SlidesWithoutToc.FirstOrDefault()
            Presentation = presentationAdapter
        End Sub

        Public ReadOnly Property Presentation As IPresentationAdapter Implements ILocation.Presentation
        Public ReadOnly Property Slide As ISlideAdapter Implements ILocation.Slide
            Get
                Return _Slide
            End Get
        End Property
        Public ReadOnly Property Rectangle As Tools.Powerpoint.RectangleWithRotation Implements ILocation.Rectangle

        Sub Focus() Implements ILocation.Focus

        End Sub
    End Class
End Namespace
