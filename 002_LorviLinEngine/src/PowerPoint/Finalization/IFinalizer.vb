' Finalizes the presentation and returns the finalized result.
Namespace PowerPoint.Finalization
    Public Interface IFinalizer
        Function FinalizePresentation() As IFinalizedPresentation
    End Interface
End Namespace
