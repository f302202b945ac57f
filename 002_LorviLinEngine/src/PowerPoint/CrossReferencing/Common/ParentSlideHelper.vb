Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.CrossReferencing.Common
    ''' <summary>
    ''' The slide a text range lies on: text range, text frame, shape, slide.
    ''' </summary>
    Public NotInheritable Class ParentSlideHelper
        Private Sub New()
        End Sub

        ''' <summary>0 when the text is not on a slide (a master, a layout, a removed shape).</summary>
        Public Shared Function GetParentSlideIndexOrZero(textRange As TextRange) As Integer
            Try
                Dim textFrame = TryCast(textRange.Parent, TextFrame)
                Dim shape = TryCast(textFrame?.Parent, Shape)
                Dim slide = TryCast(shape?.Parent, Slide)
                Return If(slide Is Nothing, 0, slide.SlideIndex)
            Catch ex As Runtime.InteropServices.COMException
                Return 0
            End Try
        End Function
    End Class
End Namespace
