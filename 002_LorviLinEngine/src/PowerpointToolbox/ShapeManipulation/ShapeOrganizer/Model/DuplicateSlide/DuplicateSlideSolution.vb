Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model.DuplicateSlide
    ''' <summary>
    ''' A proposal that lays out the first group of shapes on the slide and spreads the others over
    ''' copies of it (see SlideSolutionDuplicator).
    ''' </summary>
    Public Class DuplicateSlideSolution
        Implements ISolution

        Private ReadOnly _doNotRefreshPaneNext As Action
        Private ReadOnly _duplicator As SlideSolutionDuplicator
        Private ReadOnly _store As ShapesStore

        Public Sub New(doNotRefreshPaneNext As Action, duplicator As SlideSolutionDuplicator, store As ShapesStore)
            _doNotRefreshPaneNext = doNotRefreshPaneNext
            _duplicator = duplicator
            _store = store
        End Sub

        ''' <summary>
        ''' The slides change, which would refresh the pane and drop the proposals: the pane is told
        ''' to keep them.
        ''' </summary>
        Public Sub Apply(center As Boolean, marginMode As ArrangeMarginModes) Implements ISolution.Apply
            _doNotRefreshPaneNext()
            _duplicator.Apply(center, marginMode, _store)
        End Sub

        Public Function IsSimilar(other As ISolution) As Boolean Implements ISolution.IsSimilar
            Dim otherDuplicate = TryCast(other, DuplicateSlideSolution)
            Return otherDuplicate IsNot Nothing AndAlso _duplicator.Solution.IsSimilar(otherDuplicate._duplicator.Solution)
        End Function

        Public ReadOnly Property Type As SolutionType Implements ISolution.Type
            Get
                Return _duplicator.Solution.Type
            End Get
        End Property

        Public ReadOnly Property GetLineCount As Integer Implements ISolution.GetLineCount
            Get
                Return _duplicator.Solution.GetLineCount
            End Get
        End Property

        Public ReadOnly Property GetColumnCount As Integer Implements ISolution.GetColumnCount
            Get
                Return _duplicator.Solution.GetColumnCount
            End Get
        End Property

        Public ReadOnly Property NumberOfShapes As Integer Implements ISolution.NumberOfShapes
            Get
                Return _duplicator.Solution.NumberOfShapes
            End Get
        End Property
    End Class
End Namespace
