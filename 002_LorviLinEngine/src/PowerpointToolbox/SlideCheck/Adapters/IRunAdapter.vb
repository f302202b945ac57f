Namespace PowerpointToolbox.SlideCheck.Adapters
    Public Interface IRunAdapter
        Inherits ITextRangeAdapter

        ''' <summary>
        ''' A text range whose highlight can also be cleared.
        ''' </summary>
        Sub ClearHighlight()

    End Interface
End Namespace
