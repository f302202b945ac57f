Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model.DuplicateSlide
    ''' <summary>
    ''' The slides the last applied split proposal created; the proposals of one split share it,
    ''' so trying another proposal first removes what the previous one added.
    ''' </summary>
    Public Class ShapesStore
        Private ReadOnly _createdSlides As New List(Of MsPowerPoint.Slide)

        Public Sub DeleteCreatedSlides()
            For Each slide In _createdSlides
                slide.Delete()
            Next
            _createdSlides.Clear()
        End Sub

        Public Sub AddCreatedSlide(slide As MsPowerPoint.Slide)
            _createdSlides.Add(slide)
        End Sub

        Public ReadOnly Property CreatedSlides As IReadOnlyList(Of MsPowerPoint.Slide)
            Get
                Return _createdSlides
            End Get
        End Property
    End Class
End Namespace
