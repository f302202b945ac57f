' Builds one SubsectionBreadcrumbContext for each first-level subsection, meaning one that has a
' parent section and a SubSectionLevel below 2. Subsections with a divider are used if any
' qualify; otherwise subsections without a divider are used, and the two sets are never mixed.
' Each chosen subsection's matching regular slides are paired with its siblings under the same
' section, ordered by currentSlideIndex.
Option Strict Off
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerPoint.TOCV3.Breadcrumb.Context.BreadcrumbTextReplacers

Namespace PowerPoint.TOCV3.Breadcrumb.Context
Friend Class SubsectionBreadcrumbContextProvider
    Inherits BreadcrumbContextProviderBase
    Private ReadOnly _breadcrumbTextReplacer As IBreadcrumbTextReplacer

    Public Sub New(presentationAsTocItem As IPresentationAsTocItem, breadcrumbTextReplacer As IBreadcrumbTextReplacer)
        MyBase.New(presentationAsTocItem)
        Me._breadcrumbTextReplacer = breadcrumbTextReplacer
    End Sub

    Public Overrides Function GetBreadcrumbContexts() As List(Of IBreadcrumbContext)
        Dim subSectionsUnderSections As List(Of KeyValuePair(Of Integer, SubSection)) = GetSubSectionsUnderSections(PresentationAsTocItem.SubSectionsWithDivider)
        ' This fallback runs only when no divider subsection qualifies. A single qualifying
        ' divider subsection is enough to ignore every subsection without a divider.
        If Not subSectionsUnderSections.Any() Then
            subSectionsUnderSections = GetSubSectionsUnderSections(PresentationAsTocItem.SubSectionsWithoutDivider)
        End If
        ' The whole filtered list is passed along so that each context can find its siblings in
        ' it.
        Return subSectionsUnderSections.Where(Function(subSectionEntry) subSectionEntry.Value IsNot Nothing).
            Select(Function(subSectionEntry) GetSubsectionBreadcrumbContextFromSubsection(subSectionsUnderSections, subSectionEntry)).Where(Function(context) context IsNot Nothing).ToList()
    End Function

    Private Shared Function GetSubSectionsUnderSections(subSections As Dictionary(Of Integer, SubSection)) As List(Of KeyValuePair(Of Integer, SubSection))
        Return subSections.Where(Function(s) IsFirstLevelSubSectionInASection(s.Value)).ToList()
    End Function

    Private Shared Function IsFirstLevelSubSectionInASection(subSectionItem As SubSection) As Boolean
        ' For a Nothing item, the ?. chain yields Nothing and the test fails, so null entries are
        ' excluded. Levels 0 and 1 pass; level 2 and deeper do not.
        Return subSectionItem?.ParentSection IsNot Nothing AndAlso subSectionItem.SubSectionLevel < 2
    End Function

    Private Function GetSubsectionBreadcrumbContextFromSubsection(subSectionsUnderSections As List(Of KeyValuePair(Of Integer, SubSection)),
                                                            subSectionEntry As KeyValuePair(Of Integer, SubSection)) As IBreadcrumbContext
        Dim slidesInCurrentSubSection As List(Of SlideAsTocItem) = GetRegularSlides().
                Where(Function(slide) slide.ParentSubSection IsNot Nothing AndAlso
                            slide.ParentSubSection.UID = subSectionEntry.Value.UID).ToList()
        ' Siblings share the parent section's UID and include the subsection itself. For example,
        ' A (section 1, index 3), B (section 1, index 1) and C (section 2) give B, A as the
        ' siblings for A.
        Dim orderedSectionsVisibleFromCurrent As IOrderedEnumerable(Of KeyValuePair(Of Integer, Section)) = subSectionsUnderSections.
            Where(Function(s) s.Value.ParentSection.UID = subSectionEntry.Value.ParentSection.UID).
            Select(Function(kvp) New KeyValuePair(Of Integer, Section)(kvp.Key, kvp.Value)).OrderBy(Function(s) s.Value?.currentSlideIndex)
        Return New SubsectionBreadcrumbContext(orderedSectionsVisibleFromCurrent, slidesInCurrentSubSection, _breadcrumbTextReplacer)
    End Function
End Class
End Namespace
