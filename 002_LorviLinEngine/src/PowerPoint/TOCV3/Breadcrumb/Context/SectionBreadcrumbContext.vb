' Holds the breadcrumb data for one section: the ordered sections to show, the regular slides that
' belong to that section, and the text replacer to apply. GetParentSlideId returns the UID of a
' slide's section, so a caller can match each slide against entries in the ordered set.
Option Strict Off
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerPoint.TOCV3.Breadcrumb.Context.BreadcrumbTextReplacers

Namespace PowerPoint.TOCV3.Breadcrumb.Context
Friend Class SectionBreadcrumbContext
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
    ''' Reads ParentSection without a null check, so the slide must have a parent section. The
    ''' slides the provider puts in SlidesInCurrentSectionOrSubsection always have one.
    ''' </summary>
    Public Function GetParentSlideId(slideAsTocItem As SlideAsTocItem) As Integer Implements IBreadcrumbContext.GetParentSlideId
        Return slideAsTocItem.ParentSection.UID
    End Function
End Class
End Namespace
