' One candidate arrangement: it applies itself with optional centering and a margin mode, compares
' itself with another, and reports its type and its line, column and shape counts.
Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model
    Public Interface ISolution
        Sub Apply(center As Boolean, marginMode As ArrangeMarginModes)
        Function IsSimilar(other As ISolution) As Boolean
        ReadOnly Property Type As SolutionType
        ReadOnly Property GetLineCount As Integer
        ReadOnly Property GetColumnCount As Integer
        ReadOnly Property NumberOfShapes As Integer
    End Interface
End Namespace
