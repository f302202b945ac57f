' Re-runs the slide converter through one parameterless ReRun call.
Namespace PowerPoint.SlideConverter.Converters
Public Interface ISlideConverterReRunner


    Sub ReRun()

End Interface
End Namespace
