' Slide width and height as single-precision values.
Namespace PowerpointToolbox.SlideCheck.Adapters
    Public Interface IPageSetupAdapter
        ReadOnly Property SlideWidth As Single
        ReadOnly Property SlideHeight As Single
    End Interface
End Namespace
