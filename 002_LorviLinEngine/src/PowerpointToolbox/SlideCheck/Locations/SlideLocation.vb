' Wraps a single slide adapter as a check location. The presentation is taken from the slide
' itself, so the two always belong together. Focusing the location is handed on to the slide.
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters

Namespace PowerpointToolbox.SlideCheck.Locations

    Public Class SlideLocation
        Implements ILocation
        Private ReadOnly _Slide As ISlideAdapter

        Sub New(slideAdapter As ISlideAdapter)
            _Slide = slideAdapter
            ' The slide's Presentation is read once at construction and is stored in the
            ' auto-property.
            Presentation = slideAdapter.Presentation
        End Sub

        Public ReadOnly Property Presentation As IPresentationAdapter Implements ILocation.Presentation
        Public ReadOnly Property Slide As ISlideAdapter Implements ILocation.Slide
            Get
                Return _Slide
            End Get
        End Property
        Public ReadOnly Property Rectangle As Tools.Powerpoint.RectangleWithRotation Implements ILocation.Rectangle

        Sub Focus() Implements ILocation.Focus
            ' Focus relies entirely on the wrapped slide adapter's own Focus.
            Me.Slide.Focus
        End Sub
    End Class
End Namespace
