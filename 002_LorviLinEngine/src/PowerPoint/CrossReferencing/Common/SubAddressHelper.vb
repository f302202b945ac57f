Namespace PowerPoint.CrossReferencing.Common
    ''' <summary>
    ''' A link to a slide of the same presentation has the SubAddress "slide ID,slide index,title";
    ''' PowerPoint follows the slide ID.
    ''' </summary>
    Public NotInheritable Class SubAddressHelper
        Private Sub New()
        End Sub

        Public Shared Function Create(slideId As Integer, slideIndex As Integer, title As String) As String
            Return $"{slideId},{slideIndex},{title}"
        End Function

        ''' <summary>0 when the SubAddress names no slide ID.</summary>
        Public Shared Function GetSlideId(subAddress As String) As Integer
            Dim slideId As Integer
            If subAddress Is Nothing OrElse Not Integer.TryParse(subAddress.Split(","c)(0), slideId) Then Return 0
            Return slideId
        End Function

        Public Shared Function ReplaceSlideId(subAddress As String, slideId As Integer) As String
            Dim parts = If(subAddress, String.Empty).Split({","c}, 2)
            Return If(parts.Length = 2, $"{slideId},{parts(1)}", slideId.ToString())
        End Function
    End Class
End Namespace
