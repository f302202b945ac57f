' Creates a SlideConverter configured by a single workOnCopy flag.
Namespace PowerPoint.SlideConverter.Converters
Public Interface ISlideConverterFactory

    Function GetSlideConverter(workOnCopy As Boolean) As SlideConverter

End Interface
End Namespace
