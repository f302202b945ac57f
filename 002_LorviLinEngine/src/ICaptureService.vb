Imports LorviLin.Engine.PowerBiV2.Model

''' <summary>
''' TShapeType is the document shape type that the returned delegate builds from a ScreenshotResult.
''' </summary>
Public Interface ICaptureService(Of TShapeType)
    ''' <summary>
    '''Return a delegate to insert the capture results into the document at a certain position
    ''' </summary>
    ''' <returns>A function to insert capture result into the document</returns>
    Function Capture() As Func(Of ScreenshotResult, TShapeType)

End Interface
