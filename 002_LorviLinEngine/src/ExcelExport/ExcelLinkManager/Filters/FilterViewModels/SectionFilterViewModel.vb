' Filter option for an agenda section, defined by the section's first slide and the first slide of
' the next section. The section uid gives a stable id. The option stays valid only while its
' boundary slides still exist.
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelExport.ExcelLinkManager.Filters.FilterViewModels
    Public Class SectionFilterViewModel
        Inherits BaseFilterViewModel

        Private ReadOnly _uid As Integer
        Private ReadOnly _firstSlide As MsPowerPoint.Slide
        ''' <summary>
        ''' Nothing for the last section, meaning the range runs to the end of the presentation.
        ''' </summary>
        Private ReadOnly _nextSectionSlide As MsPowerPoint.Slide
        Public Overrides ReadOnly Property Name As String

        Public Sub New(name As String, uid As Integer, firstSlide As MsPowerPoint.Slide, nextSectionSlide As MsPowerPoint.Slide)
            _uid = uid
            _firstSlide = firstSlide
            _nextSectionSlide = nextSectionSlide
            Me.Name = name
        End Sub

        Public Overrides Function GetFilter() As IFilter
            Return New SectionFilter(_firstSlide, _nextSectionSlide)
        End Function

        Public Overrides Function GetId() As String
            ' The suffix keeps section ids apart from slide option ids; uid 3 gives
            ' "3SectionFilterViewModel".
            Return _uid & "SectionFilterViewModel"
        End Function

        ''' <summary>
        ''' The end slide is checked only when there is one, so the last section depends on its
        ''' first slide alone.
        ''' </summary>
        Public Overrides Function IsStillValid() As Boolean
            Return _firstSlide.StillExists AndAlso
                (_nextSectionSlide Is Nothing OrElse _nextSectionSlide.StillExists)
        End Function

        Public Overrides Function CompareTo(otherObj As Object) As Integer
            Dim other = TryCast(otherObj, SectionFilterViewModel)
            If other Is Nothing Then Return 1
            ' Sorts by the first slide's current index, read at compare time, so moved slides
            ' reorder sections without rebuilding the options.
            Return _firstSlide.TryGetIndex.CompareTo(other._firstSlide.TryGetIndex)
        End Function

    End Class
End Namespace
