' Builds one section filter for each agenda section of the presentation, so links can be filtered
' by the slide range of a section. GetFilters drives a lazy iterator: it first refreshes the
' agenda tree, then orders the sections by their current start slide. It pairs each section with
' its own first slide and the first slide of the following section. A missing agenda or a failed
' refresh yields an empty list rather than an error.
Imports Microsoft.Office.Interop
Imports LorviLin.Common
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Filters.FilterViewModels
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelExport.ExcelLinkManager.Filters.FilterViewModelSource
    Public Class SectionFilterViewModelSource
        Implements IFilterViewModelSource

        ''' <summary>
        ''' Supplies the agenda sections; the refresh below must run before Toc is read so the start
        ''' indexes are current.
        ''' </summary>
        Private ReadOnly _tocController As TocController
        Private ReadOnly _presentation As MsPowerPoint.Presentation

        Public Sub New(tocController As TocController, presentation As MsPowerPoint.Presentation)
            _tocController = tocController
            _presentation = presentation
        End Sub

        ''' <summary>
        ''' ToList forces the lazy iterator, so the agenda refresh happens here on every call and
        ''' not when the source is built.
        ''' </summary>
        Public Function GetFilters() As List(Of IFilterViewModel) Implements IFilterViewModelSource.GetFilters
            Return GetSectionNameWithTheirPositions().Select(Function(sectionInformation) New SectionFilterViewModel(sectionInformation.Name, sectionInformation.UID, sectionInformation.FirstSlide, sectionInformation.NextSectionSlide)).Cast(Of IFilterViewModel).ToList
        End Function

        ''' <summary>
        ''' Immutable holder that carries one section's label, id and slide bounds from the iterator
        ''' to GetFilters.
        ''' </summary>
        Private Class SectionInformation
            Public Sub New(name As String, id As Integer, firstSlide As MsPowerPoint.Slide, nextSectionSlide As MsPowerPoint.Slide)
                Me.Name = name
                UID = id
                Me.FirstSlide = firstSlide
                Me.NextSectionSlide = nextSectionSlide
            End Sub
            Public ReadOnly Property Name As String
            Public ReadOnly Property UID As Integer
            Public ReadOnly Property FirstSlide As MsPowerPoint.Slide
            Public ReadOnly Property NextSectionSlide As MsPowerPoint.Slide
        End Class

        ''' <summary>
        ''' Exit Function inside an Iterator ends the sequence, so each early exit yields no
        ''' sections.
        ''' </summary>
        Private Iterator Function GetSectionNameWithTheirPositions() As IEnumerable(Of SectionInformation)

            If Not TryRefreshAgendaTree() Then Exit Function

            ' Sorted by SlideIndex so that position n-1 holds the slide whose index is n, which
            ' the currentSlideIndex - 1 lookups rely on.
            Dim slides = _presentation.SlideList.OrderBy(Function(s) s.SlideIndex)
            Dim sections = _tocController.Toc.Sections.Values.OrderBy(Function(section) section.currentSlideIndex).ToList

            If Not sections.Any() Then Exit Function

            ' Stops at Count - 2 so index + 1 stays in range; with one section the loop is skipped
            ' and only the final yield runs. Example: sections starting at slides 1, 4 and 7 give
            ' (1, 4) and (4, 7) here.
            For index = 0 To sections.Count - 2
                Dim firstSlideOfTheSection = sections(index)
                Dim nextSection = sections(index + 1)
                ' ElementAtOrDefault returns Nothing instead of throwing when a stored index is
                ' past the last slide.
                Dim slideOfFirstSection = slides.ElementAtOrDefault(firstSlideOfTheSection.currentSlideIndex - 1)
                Dim slideOfNextSection = slides.ElementAtOrDefault(nextSection.currentSlideIndex - 1)
                Yield New SectionInformation(firstSlideOfTheSection.Name, firstSlideOfTheSection.UID, slideOfFirstSection, slideOfNextSection)
            Next

            ' The last section has no following section, so its end slide is Nothing, which the
            ' filter treats as running to the end. In the example this yields (7, Nothing).
            Dim latestSection = sections.Last
            Yield New SectionInformation(latestSection.Name, latestSection.UID, slides.ElementAtOrDefault(latestSection.currentSlideIndex - 1), Nothing)
        End Function

        ''' <summary>
        ''' Returns False without refreshing when no agenda is set up. Any exception from the
        ''' refresh is logged as a warning and also returns False, so GetFilters yields no section
        ''' filters.
        ''' </summary>
        Private Function TryRefreshAgendaTree() As Boolean
            If Not _presentation.IsAgendaSetUp Then Return False
            Try
                _tocController?.RefreshAgendaTree()
                Return True
            Catch ex As Exception
                Logging.Log.Warning("Try refresh agenda tree when opening Excel Link Manager", ex)
                Return False
            End Try
        End Function
    End Class
End Namespace
