' Accepts links whose slide lies in a section bounded by a first slide and the first slide of the
' next section. Slide indexes are read at each check, so reordering slides changes the result.
Imports PPT = Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelExport.ExcelLinkManager.Filters
    Public Class SectionFilter
        Implements IFilter

        Private ReadOnly _firstSlide As PPT.Slide
        Private ReadOnly _nextSectionSlide As PPT.Slide

        Public Sub New(firstSlide As PPT.Slide, nextSectionSlide As PPT.Slide)
            _firstSlide = firstSlide
            _nextSectionSlide = nextSectionSlide
        End Sub

        Public Function IsValid(linkWithAssociatedSlide As LinkWithAssociatedSlide) As Boolean Implements IFilter.IsValid
            ' Once the first slide has been deleted, the filter stops restricting and accepts
            ' every link.
            If Not _firstSlide.StillExists() Then Return True
            Dim isGreaterThanFirstInSection As Boolean = linkWithAssociatedSlide.NativeSlide.SlideIndex >= _firstSlide.SlideIndex
            ' A missing next-section slide leaves the range open-ended. For example, with the
            ' first slide at index 4 and the next at 9, indexes 4 to 8 pass; without the next
            ' slide, 4 and above pass.
            Dim isLessThanNextSection As Boolean = Not _nextSectionSlide.StillExists() OrElse linkWithAssociatedSlide.NativeSlide.SlideIndex < _nextSectionSlide.SlideIndex
            If Not isGreaterThanFirstInSection Then Return False
            Return isLessThanNextSection
        End Function

        Public Overrides Function Equals(toCompare As Object) As Boolean
            If toCompare Is Nothing Then Return False

            Dim otherFilter As SectionFilter = TryCast(toCompare, SectionFilter)
            If otherFilter Is Nothing Then Return False

            ' Slides are compared by object reference, and the constant hash of zero stays
            ' consistent with that comparison.
            Return _firstSlide Is otherFilter._firstSlide AndAlso _nextSectionSlide Is otherFilter._nextSectionSlide
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return 0
        End Function
    End Class
End Namespace
