' A text range adapter that also carries a font style and can clear its highlight.
Namespace PowerpointToolbox.SlideCheck.Adapters
    Public Interface IRunAdapter
        Inherits ITextRangeAdapter

        Sub ClearHighlight()

        Property Font As LorviLin.Common.Style.FontStyle

    End Interface
End Namespace
