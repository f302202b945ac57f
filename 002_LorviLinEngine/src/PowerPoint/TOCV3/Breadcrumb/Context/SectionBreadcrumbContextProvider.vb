' Builds one SectionBreadcrumbContext for each non-null entry in the presentation's Sections
' dictionary. For each section it collects the regular slides whose parent section has the same
' UID. It pairs them with every section ordered by currentSlideIndex. All contexts share the
' replacer given to the constructor.
Option Strict Off
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerPoint.TOCV3.Breadcrumb.Context.BreadcrumbTextReplacers

Namespace PowerPoint.TOCV3.Breadcrumb.Context
Friend Class SectionBreadcrumbContextProvider
    Inherits BreadcrumbContextProviderBase
    Private ReadOnly _breadcrumbTextReplacer As IBreadcrumbTextReplacer

    Public Sub New(presentationTocItem As IPresentationAsTocItem, breadcrumbTextReplacer As IBreadcrumbTextReplacer)
        MyBase.New(presentationTocItem)
        Me._breadcrumbTextReplacer = breadcrumbTextReplacer
    End Sub

    Public Overrides Function GetBreadcrumbContexts() As List(Of IBreadcrumbContext)
        Dim sections As Dictionary(Of Integer, Section) = PresentationAsTocItem.Sections
        Return sections _
                    .Where(Function(sectionEntry) sectionEntry.Value IsNot Nothing) _
                    .Select(AddressOf GetSectionBreadcrumbContextFromSection) _
                    .Where(Function(context) context IsNot Nothing) _
                    .ToList()
    End Function

    Private Function GetSectionBreadcrumbContextFromSection(sectionEntry As KeyValuePair(Of Integer, Section)) As IBreadcrumbContext
        ' Slides are matched by UID, not by reference. Slides with no parent section are left out,
        ' which lets GetParentSlideId skip its null check.
        Dim slidesInCurrentSection As List(Of SlideAsTocItem) = GetRegularSlides(). _
            Where(Function(slide) slide.ParentSection IsNot Nothing AndAlso slide.ParentSection.UID = sectionEntry.Value.UID).
            ToList()
        ' This is a deferred OrderBy over all sections, not just the current one, so it is
        ' evaluated only when enumerated. A Nothing section gives a Nothing key, which sorts
        ' first: indexes 5, Nothing, 1 come out as Nothing, 1, 5.
        Dim orderedSectionsVisibleFromCurrent As IOrderedEnumerable(Of KeyValuePair(Of Integer, Section)) = PresentationAsTocItem.Sections.OrderBy(Function(s) s.Value?.currentSlideIndex)
        Return New SectionBreadcrumbContext(orderedSectionsVisibleFromCurrent, slidesInCurrentSection, _breadcrumbTextReplacer)
    End Function
End Class
End Namespace
