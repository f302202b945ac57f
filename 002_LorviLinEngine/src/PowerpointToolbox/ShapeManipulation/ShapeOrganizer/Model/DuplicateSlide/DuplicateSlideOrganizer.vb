' Lays out the selected shapes several slides at a time: they are split into consecutive groups of
' a fixed size, the standard ShapeOrganizer computes layouts for the first group only, and each
' layout is wrapped in a DuplicateSlideSolution. That solution carries every group through a
' SlideSolutionDuplicator built on the reference slide. All solutions from one ComputeSolutions
' call share a single ShapesStore and the same pane callback.
Imports Microsoft.Office.Interop

Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model.DuplicateSlide
    ''' <summary>
    ''' Algorithms to compute solutions, this solutions organizer can handle
    ''' </summary>
    Public Class DuplicateSlideOrganizer
        Implements IOrganizer

        Private ReadOnly _numberOfShapesPerSlide As Integer
        Private ReadOnly _referenceSlide As MsPowerPoint.Slide
        Private ReadOnly _doNotRefreshPaneNext As Action

        Friend Sub New(ByVal slide As MsPowerPoint.Slide, ByVal numberOfShapesPerSlide As Integer, Optional doNotRefreshPaneNext As Action = Nothing)
            If doNotRefreshPaneNext Is Nothing Then
                ' Replaces a missing callback with a no-op, so the stored field is never Nothing.
                doNotRefreshPaneNext = Sub()
                                       End Sub
            End If

            _doNotRefreshPaneNext = doNotRefreshPaneNext
            _numberOfShapesPerSlide = numberOfShapesPerSlide
            _referenceSlide = slide
        End Sub

        ''' <summary>
        ''' Compute solutions
        ''' </summary>
        ''' <param name="shapes">list of shapes to display</param>
        ''' <param name="container">Parent container to organize shapes against</param>
        ''' <param name="fillmode">Margin fill options</param>
        ''' <returns>solutions</returns>
        Public Function ComputeSolutions(ByVal shapes As List(Of MsPowerPoint.Shape), ByVal container As Container, ByVal fillmode As ArrangeMarginModes) As IEnumerable(Of ISolution) Implements IOrganizer.ComputeSolutions
            ' Runs before grouping, so the order it leaves in the list decides which shapes land
            ' in which group.
            Algorithms.BaseAlgo.OrderShapesLineBased(shapes)

            Dim solutions = New List(Of ISolution)
            Dim shapesInGroups = SplitShapesInGroups(shapes)

            ' The list is empty when no shapes are given or when the group size is zero or
            ' negative.
            If Not shapesInGroups.Any() Then
                Return solutions
            End If

            Dim organizer = New ShapeOrganizer()

            ' Only the first group is laid out; the Any check above guarantees FirstOrDefault is
            ' not Nothing here.
            Dim sols = organizer.ComputeSolutions(shapesInGroups.FirstOrDefault(), container, fillmode)

            ' One store is created per call and handed to every solution built in the loop.
            Dim duplicatedShapeStore = New ShapesStore()
            For Each sol As Solution In sols
                ' The solution that leaves shapes where they already are is not offered as a
                ' duplicate-slide option.
                If sol.IsInitialPosition Then
                    Continue For
                End If

                ' Add the solution of putting the first group of shapes, the next "first line" solution (thats why we use mode = ESolutionType.LineBased, et pas DuplicateSlideSolution)
                Dim duplicator = New SlideSolutionDuplicator(sol, _referenceSlide, shapesInGroups.ToList())
                Dim newSol = New DuplicateSlideSolution(_doNotRefreshPaneNext, duplicator, duplicatedShapeStore)

                solutions.Add(newSol)
            Next

            Return solutions
        End Function

        Private Function SplitShapesInGroups(ByVal shapes As List(Of MsPowerPoint.Shape)) As List(Of List(Of MsPowerPoint.Shape))
            Dim res = New List(Of List(Of MsPowerPoint.Shape))

            ' Returning early here also prevents the Mod below from dividing by zero.
            If _numberOfShapesPerSlide <= 0 Then
                Return res
            End If

            For i = 0 To shapes.Count - 1

                ' A new group starts at every multiple of the size; with 7 shapes and size 3 the
                ' groups are indices 0–2, 3–5 and 6, so the last group may be shorter.
                If i Mod _numberOfShapesPerSlide = 0 Then
                    res.Add(New List(Of MsPowerPoint.Shape))
                End If

                res.Last().Add(shapes.ElementAt(i))
            Next

            Return res
        End Function
    End Class
End Namespace
