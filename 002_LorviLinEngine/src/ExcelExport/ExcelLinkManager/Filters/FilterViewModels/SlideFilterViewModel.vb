' Filter option for a single slide. The slide title is used as its name and a localized slide
' label with its number is used for search. It builds a SlideFilter on the same slide object and
' stays valid only while that slide exists.
Imports Microsoft.Office.Interop
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Tools.Extensions


Namespace ExcelExport.ExcelLinkManager.Filters.FilterViewModels
    Public Class SlideFilterViewModel
        Inherits BaseFilterViewModel

        Private ReadOnly _slide As MsPowerPoint.Slide
        ''' <summary>
        ''' The localized slide word plus the slide number captured at construction; it is not
        ''' updated if slides are renumbered later.
        ''' </summary>
        Public ReadOnly Property SlideWithIndex As String
        Public Overrides ReadOnly Property Name As String

        Public Sub New(slide As MsPowerPoint.Slide)
            _slide = slide
            Name = slide.TitleToDisplay
            SlideWithIndex = Language.ExcelCommonMessages.ExcelLinkManager.Slide & " " & slide.SlideNumber
        End Sub

        Public Overrides Function GetFilter() As IFilter
            Return New SlideFilter(_slide)
        End Function

        Public Overrides Function GetId() As String
            ' SlideIndex is read on every call, so the id follows the slide's current position
            ' rather than its position at construction.
            Return _slide.SlideIndex & "SlideFilterViewModel"
        End Function

        Public Overrides Function IsStillValid() As Boolean
            Return _slide.StillExists
        End Function

        ''' <summary>
        ''' Widens the base search: beyond the title, the search text is also tested against the
        ''' slide label, so a slide can be found by its number even when its title does not match.
        ''' </summary>
        Public Overrides Sub UpdateVisibility(searchText As String)
            IsVisible = String.IsNullOrEmpty(searchText) OrElse Name.ContainsOrIsContainedWithStringComparison(searchText, StringComparison.CurrentCultureIgnoreCase) OrElse
                    searchText.ContainsOrIsContainedWithStringComparison(SlideWithIndex.ToString(), StringComparison.CurrentCultureIgnoreCase)
        End Sub

        Public Overrides Function CompareTo(otherObj As Object) As Integer
            Dim other = TryCast(otherObj, SlideFilterViewModel)
            If other Is Nothing Then Return 1
            ' Orders by each slide's current index, read at compare time.
            Return _slide.TryGetIndex.CompareTo(other._slide.TryGetIndex)
        End Function
    End Class
End Namespace
