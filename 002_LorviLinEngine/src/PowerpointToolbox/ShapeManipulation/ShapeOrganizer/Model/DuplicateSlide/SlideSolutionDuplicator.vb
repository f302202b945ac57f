Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model.DuplicateSlide
    ''' <summary>
    ''' Spreads groups of shapes over copies of their slide: the first group stays and is laid out
    ''' by the solution; each other group goes to its own copy of the slide, placed after it, where
    ''' its shapes take the places of the first group's, in order.
    ''' </summary>
    Public Class SlideSolutionDuplicator
        Public ReadOnly Property Solution As Solution
        Private ReadOnly _referenceSlide As MsPowerPoint.Slide
        Private ReadOnly _groups As List(Of List(Of MsPowerPoint.Shape))

        Public Sub New(solution As Solution, referenceSlide As MsPowerPoint.Slide, groups As List(Of List(Of MsPowerPoint.Shape)))
            Me.Solution = solution
            _referenceSlide = referenceSlide
            _groups = groups
        End Sub

        Public Sub Apply(center As Boolean, marginMode As ArrangeMarginModes, store As ShapesStore)
            store.DeleteCreatedSlides()
            Solution.Apply(center, marginMode)
            Dim places = _groups(0).Select(Function(s) (s.Left, s.Top)).ToList()
            Dim allShapes = _referenceSlide.Shapes.Cast(Of MsPowerPoint.Shape)().ToList()

            For groupIndex = 1 To _groups.Count - 1
                Dim copy = _referenceSlide.Duplicate()(1)
                copy.MoveTo(_referenceSlide.SlideIndex + groupIndex)
                Dim copiedShapes = copy.Shapes.Cast(Of MsPowerPoint.Shape)().ToList()
                Dim group = _groups(groupIndex)
                For shapeIndex = allShapes.Count - 1 To 0 Step -1
                    Dim rank = group.IndexOf(allShapes(shapeIndex))
                    Dim copied = copiedShapes(shapeIndex)
                    If rank < 0 Then
                        If _groups.Any(Function(g) g.Contains(allShapes(shapeIndex))) Then copied.Delete()
                    Else
                        copied.Left = places(rank).Left
                        copied.Top = places(rank).Top
                    End If
                Next
                store.AddCreatedSlide(copy)
            Next

            For Each shape In _groups.Skip(1).SelectMany(Function(g) g)
                shape.Delete()
            Next
        End Sub
    End Class
End Namespace
