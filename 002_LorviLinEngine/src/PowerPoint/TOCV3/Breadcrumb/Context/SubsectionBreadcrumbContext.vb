' Holds the breadcrumb data for one first-level subsection: its sibling subsections under the same
' section, ordered and typed as Section pairs, the regular slides that belong to it, and the
' shared text replacer. GetParentSlideId returns the UID of a slide's subsection, so slides can be
' matched against the sibling entries.
Option Strict Off
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerPoint.TOCV3.Breadcrumb.Context.BreadcrumbTextReplacers

Namespace PowerPoint.TOCV3.Breadcrumb.Context
Friend Class SubsectionBreadcrumbContext
    Implements IBreadcrumbContext

    Public ReadOnly Property OrderedSectionsOrSubsectionsVisibleFromCurrent As IOrderedEnumerable(Of KeyValuePair(Of Integer, Section)) Implements IBreadcrumbContext.OrderedSectionsOrSubsectionsVisibleFromCurrent
    Public ReadOnly Property SlidesInCurrentSectionOrSubsection As List(Of SlideAsTocItem) Implements IBreadcrumbContext.SlidesInCurrentSectionOrSubsection
    Public ReadOnly Property BreadcrumbTextReplacer As IBreadcrumbTextReplacer Implements IBreadcrumbContext.BreadcrumbTextReplacer

    Public Sub New(orderedSectionsOrSubsectionsVisibleFromCurrent As IOrderedEnumerable(Of KeyValuePair(Of Integer, Section)),
                   slidesInCurrentSectionOrSubsection As List(Of SlideAsTocItem),
                   breadcrumbTextReplacer As IBreadcrumbTextReplacer)
        Me.OrderedSectionsOrSubsectionsVisibleFromCurrent = orderedSectionsOrSubsectionsVisibleFromCurrent
        Me.SlidesInCurrentSectionOrSubsection = slidesInCurrentSectionOrSubsection
        Me.BreadcrumbTextReplacer = breadcrumbTextReplacer
    End Sub

    ''' <summary>
    ''' Reads ParentSubSection, where the section context reads ParentSection. The slide must have
    ''' one, which is true for the slides the provider collects.
    ''' </summary>
    Public Function GetParentSlideId(slideAsTocItem As SlideAsTocItem) As Integer Implements IBreadcrumbContext.GetParentSlideId
        Return slideAsTocItem.ParentSubSection.UID
    End Function
End Class
End Namespace
