' Keeps only the links whose native slide is the very slide object this filter holds. Equality is
' also by slide reference.
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository

Namespace ExcelExport.ExcelLinkManager.Filters
    Public Class SlideFilter
        Implements IFilter

        ''' <summary>
        ''' Not ReadOnly because IsValid clears it when reading a link's slide fails.
        ''' </summary>
        Private _slide As MsPowerPoint.Slide

        Public Sub New(slide As MsPowerPoint.Slide)
            _slide = slide
        End Sub

        Public Function IsValid(linkWithAssociatedSlide As LinkWithAssociatedSlide) As Boolean Implements IFilter.IsValid
            Try
                ' Reference comparison with Is, not a match by index or id, so it depends on
                ' getting the same slide object back.
                Return linkWithAssociatedSlide.NativeSlide Is _slide
            Catch ex As Exception
                ' Any failure here clears the held slide and rejects the link; later calls compare
                ' against Nothing.
                _slide = Nothing
                Return False
            End Try
        End Function

        Public Overrides Function Equals(toCompare As Object) As Boolean
            If toCompare Is Nothing Then Return False
            Dim other = TryCast(toCompare, SlideFilter)
            If other Is Nothing Then Return False
            Return _slide Is other._slide
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' A constant hash stays consistent with the reference-based Equals, since equal
            ' filters always hash alike.
            Return 0
        End Function
    End Class
End Namespace
