Imports LorviLin.Engine.LibraryV2.Publish.Publisher

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck
    ''' <summary>
    ''' Builds the publisher of a slide range once the presentation and the slides to publish are
    ''' known, so a window can choose among several ways of publishing before any is built.
    ''' </summary>
    Public Class SlidePublisherFactory
        Private ReadOnly _buildPublisher As Func(Of MsPowerPoint.Presentation, MsPowerPoint.SlideRange, IPublisherWithParameters)

        Public Sub New(buildPublisher As Func(Of MsPowerPoint.Presentation, MsPowerPoint.SlideRange, IPublisherWithParameters))
            _buildPublisher = buildPublisher
        End Sub

        Public Function GetPublisher(presentation As MsPowerPoint.Presentation, slideRange As MsPowerPoint.SlideRange) As IPublisherWithParameters
            Return _buildPublisher(presentation, slideRange)
        End Function
    End Class
End Namespace
