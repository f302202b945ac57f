Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerpointToolbox.TOCV3
    ''' <summary>
    ''' The slide's number as PowerPoint shows it (counting from the presentation's first slide
    ''' number).
    ''' </summary>
    Public Class NativeSlideNumerator
        Implements ISlideNumerator

        Public Function GetSlideNumberAsString(slide As Slide) As String Implements ISlideNumerator.GetSlideNumberAsString
            Return slide.SlideNumber.ToString()
        End Function
    End Class
End Namespace
