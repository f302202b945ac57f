Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model
    Public Interface ISolution
        Sub Apply(center As Boolean, marginMode As ArrangeMarginModes)
        ''' <summary>
        ''' Lets callers drop solutions that look alike.
        ''' </summary>
        Function IsSimilar(other As ISolution) As Boolean
    End Interface
End Namespace
